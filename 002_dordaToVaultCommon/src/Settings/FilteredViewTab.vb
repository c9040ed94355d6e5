' Serializable settings for a filtered view: a named TabControl holds tabs, and each tab filters
' one entity type by property condition lists and shows chosen columns.
Imports dordaTo.Common.Settings

Namespace Settings
<Serializable()>
Public Class Tab
    Public Property Name As String = "Uses Filtered View"
    Public Property EntityType As Enums.VaultEntityType = Enums.VaultEntityType.FILE
    Public Property PropertyConditionLists As New List(Of PropertyConditionList)
    Public Property Columns As New List(Of Column)
End Class

<Serializable()>
Public Class TabControl
    Public Property Name As String = "Filtered View"
    ''' <summary>
    ''' Default size in pixels, 500 wide by 300 high.
    ''' </summary>
    Public Property Size As New Drawing.Size(500, 300)
    Public Property Tabs As New List(Of Tab)
End Class
End Namespace
