' Named, serializable view that groups condition lists and label-control pairs. Both lists start
' empty, not Nothing, when an instance is constructed.
Namespace dordaTo.Common.Settings
<Serializable()> Public Class PEView
#Region "Propertys"
    Property PropertyConditionLists As New List(Of PropertyConditionList)
    Property Name As String = "My Props"
    Property Icon As String = String.Empty
    Property PEguis As New List(Of PEgui)
#End Region
End Class
End Namespace
