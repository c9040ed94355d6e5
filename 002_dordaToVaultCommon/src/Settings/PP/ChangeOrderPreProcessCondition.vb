' Change-order pre-process condition that adds two flags, both off by default, for files and items
' linked to the change order.
Namespace Settings.PP
<Serializable()>
Public Class ChangeOrderPreProcessCondition
    Inherits PreProcessConditionBase
    Public Property QuePreProcessJobsForFilesLinkedToChangeOrder As Boolean = False
    Public Property QuePreProcessJobsForItemsLinkedToChangeOrder As Boolean = False
End Class
End Namespace
