' Folder pre-process condition with flags for files in the folder and whether subfolders are
' included.
Namespace Settings.PP
<Serializable()>
Public Class FolderPreProcessCondition
    Inherits PreProcessConditionBase
    Public Property QuePreProcessJobsForFilesInFolder As Boolean = False
    Public Property IncludeSubfolders As Boolean = False
End Class
End Namespace
