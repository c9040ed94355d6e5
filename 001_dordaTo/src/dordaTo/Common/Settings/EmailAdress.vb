' Serializable wrapper holding one recipient address string; Email keeps a list of these.
Namespace dordaTo.Common.Settings
<Serializable()> Public Class EmailAdress
#Region "Properties"
    Property Adress As String = "user@company.example"
#End Region
#Region "Methods"
#End Region
End Class
End Namespace
