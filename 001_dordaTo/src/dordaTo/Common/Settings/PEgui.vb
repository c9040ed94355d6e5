' Pairs a caption description with an input control description, and each new PEgui creates its
' own instance of both.
Namespace dordaTo.Common.Settings
<Serializable()> Public Class PEgui
#Region "Propertys"
    Public Property Label As New PElabel
    Public Property Control As New PEcontrol
#End Region
End Class
End Namespace
