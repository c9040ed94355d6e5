' Global settings root that inherits XML load and save from SettingsBase; Paths has no
' initializer, so it stays Nothing until it is set or loaded.
Namespace dordaTo.Common.Settings
<Serializable()> Public Class GlobalSettings
    Inherits SettingsBase

#Region "Properties"
    Property Paths As Paths
#End Region
#Region "Methods"
#End Region

End Class
End Namespace
