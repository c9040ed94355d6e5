' Serializable text template reference that pairs a short display name with its full file path.
Imports System.Xml.Serialization
Namespace dordaTo.Common.Settings
<Serializable()> Public Class Template
#Region "Properties"
    Property DisplayName As String = "MyTextTemplate.txt"
    Property FullName As String = "C:\MyTemplate.txt"
#End Region
#Region "Methods"
    ''' <summary>
    ''' List boxes and other string conversions show DisplayName instead of the type name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.DisplayName
    End Function
#End Region
End Class
End Namespace
