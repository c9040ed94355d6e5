' Keeps sync progress apart from Settings: SettingsLocal holds a list of SyncState entries, each
' named Default by default, with LastSyncID starting at 0 and an empty SyncOnce file list.
Imports Autodesk.Connectivity.WebServices

<Serializable()> _
Public Class SettingsLocal
    Inherits dordaTo.Common.Settings.SettingsBase
    Public Sub New()
        MyBase.New()
        SyncStates = New List(Of SyncState)
    End Sub
    Public Property SyncStates As List(Of SyncState)
End Class
<Serializable()> _
Public Class SyncState
    Public Sub New()
        Name = "Default"
        LastSyncID = 0
        SyncOnce = New List(Of File)
    End Sub
    Public Property Name As String
    Public Property LastSyncID As Integer
    Public Property SyncOnce As List(Of File)
End Class
