' Serializable wrapper holding a single folder path string, which defaults to the C drive root.
Namespace dordaTo.Common.Settings
<Serializable()> Public Class Path
#Region "Properties"
    Property Path As String = "C:\"
#End Region
#Region "Methods"
#End Region
End Class
End Namespace
