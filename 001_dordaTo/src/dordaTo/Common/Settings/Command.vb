' Serializable command entry holding an internal name, the text shown for it and a relative icon
' path; new instances start with the same name and display text.
Namespace dordaTo.Common.Settings
#Region "Class Command"
<Serializable()> Public Class Command
#Region "Properties"
    Property Name As String = "New Project 2015"
    Property DisplayName As String = "New Project 2015"
    Property IconName As String = "Icons\pdf_16x16.ico"
#End Region
#Region "Constructor"
#End Region
End Class
#End Region
End Namespace
