' Serializable layout and behavior description of one input control: its name, position and size,
' control kind, link target, tooltip and value type, plus required, write-protect and default-list
' lock flags.
Namespace dordaTo.Common.Settings
<Serializable()> Public Class PEcontrol
#Region "Properties"
    Property Name As String = "Part Number"
    ''' <summary>
    ''' Location and Size are structures, so each instance holds its own copy; by default they place
    ''' a 200 by 21 box at (100, 100).
    ''' </summary>
    Property Location As Drawing.Point = New Drawing.Point(100, 100)
    Property Size As Drawing.Size = New Drawing.Size(200, 21)
    Property Type As Enums.ControlType = Enums.ControlType.TextBox
    Property LinkTarget As String = String.Empty
    Property ToolTip As String = String.Empty
    Property ValueType As Enums.ValueType = Enums.ValueType.StringType
    Property Required As Boolean = False
    Property WriteProtect As Boolean = False
    Property DefaultValuesListLocked As Boolean = True
#End Region
#Region "Methods"
#End Region
End Class
End Namespace
