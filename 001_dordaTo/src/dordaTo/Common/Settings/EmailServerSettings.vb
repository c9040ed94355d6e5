' Serializable outgoing mail server connection settings: host, login name, password, port and SSL
' flag. The defaults pair port 587 with SSL enabled.
Namespace dordaTo.Common.Settings
<Serializable()> Public Class EmailServerSettings
#Region "Properties"
    Property ServerName As String = "smtp.gmail.com"
    Property ServerUserName As String = "sender@mail.example"
    Property ServerPassword As String = "YOUR_SMTP_PASSWORD"
    Property ServerPort As Integer = 587
    Property ServerEnableSSL As Boolean = True
#End Region
#Region "Methods"
#End Region
End Class
End Namespace
