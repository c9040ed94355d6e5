' Item pre-process condition holding a flag for linked files, a list of file jobs and a list of
' item-file sync mappings.
Namespace Settings.PP
<Serializable()>
Public Class ItemPreProcessCondition
    Inherits PreProcessConditionBase
    Public Property QuePreProcessJobsForFilesLinkedToItem As Boolean = False
    Public Property FileJobs As New List(Of Job)
    Public Property ItemFileSyncs As New List(Of ItemFileSync)
End Class
End Namespace
