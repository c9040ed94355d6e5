' Serializable settings record for one list column: caption, width, height and position index,
' each with a default used when nothing is loaded.
Imports System.Xml.Serialization

Namespace dordaTo.Common.Settings
<Serializable()> Public Class Column
#Region "Properties"
    Property Text As String = "File Name"
    Property Width As Integer = 100
    Property Height As Integer = 15
    Property Index As Integer = 1
#End Region
#Region "Methods"
#End Region
End Class
End Namespace
