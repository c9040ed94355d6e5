' Serializable caption description: text, size, color, font family name, point size, style and
' visibility, with defaults for all of them.
Imports System.Drawing
Namespace dordaTo.Common.Settings
<Serializable()> Public Class PElabel
#Region "Properties"
    Property Text As String = "Part Number"
    Property Size As Size = New Size(100, 23)
    ''' <summary>
    ''' Color is kept as a plain Integer, so it serializes as a number; the default is 0.
    ''' </summary>
    Property Color As Integer = 0
    Property Font As String = "Microsoft Sans Serif"
    Property FontSize As Single = 8.25
    Property FontStyle As FontStyle = System.Drawing.FontStyle.Regular
    Property Visible As Boolean = True
#End Region
#Region "Methods"
#End Region
End Class
End Namespace
