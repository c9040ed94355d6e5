' Serializable icon reference that pairs a short display name with a full file path.
Namespace dordaTo.Common.Settings
#Region "Class Icon"
<Serializable()> Public Class Icon
#Region "Properties"
    Property DisplayName As String = "MyIcon.ico"
    Property FullName As String = "C:\MyIcon.ico"
#End Region
#Region "Methods"
    ''' <summary>
    ''' Returning DisplayName makes string conversions, such as list box items, show the short name
    ''' instead of the type name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.DisplayName
    End Function
#End Region
End Class
#End Region
End Namespace
