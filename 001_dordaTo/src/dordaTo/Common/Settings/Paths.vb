' Serializable set of central locations: the plug-in folder, the config folder and the active
' profile file. The default profile path lies inside the default config folder.
Namespace dordaTo.Common.Settings
<Serializable()> Public Class Paths
#Region "Properties"
    Property PlugIns As String = "C:\MyCentralLocation\dordaToInv\PlugIns"
    Property ConfigFiles As String = "C:\MyCentralLocation\dordaToInv\ConfigFiles"
    Property ActiveProfile As String = "C:\MyCentralLocation\dordaToInv\ConfigFiles\dordaToInventor_Fenlatra_TestProfil.config"
#End Region
#Region "Methods"
#End Region
End Class
End Namespace
