' Stores the login name, password, server and vault name, and defaults to an administrator on the
' local machine with read-only access.
Namespace Settings
    <Serializable> _
    Public Class LogInInfo
        Property UserName As String = "Administrator"
        Property Password As String = ""
        Property Server As String = "localhost"
        Property Vault As String = "Vault"
        Property OnlyRead As Boolean = True
    End Class
End Namespace
