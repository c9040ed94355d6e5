' Serializable pairing of a From and a To name, with a direction that defaults to item-to-file.
Namespace Settings
<Serializable()>
Public Class ItemFileSync
    Public Property From As String = String.Empty
    Public Property [To] As String = String.Empty
    Public Property Direction As Enums.ItemFileSyncDirection = Enums.ItemFileSyncDirection.ItemToFile
End Class
End Namespace
