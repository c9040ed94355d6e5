' Serializable tab descriptor that holds only a display name.
Namespace dordaTo.Common.Settings
<Serializable()> Public Class Tab
#Region "Properties"
    Property Name As String = "Inventor Drawings"
#End Region
#Region "Methods"
#End Region
End Class
End Namespace
