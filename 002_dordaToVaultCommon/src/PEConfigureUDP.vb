' Lists the display names of the Vault property definitions for an entity type in a window placed
' against the left edge of the main configuration form. Double-clicking a name creates a label
' definition for that property, records it in the main form's current view and shows a matching
' label on its selected tab.
Imports Autodesk.Connectivity.WebServices
Imports dordaTo.Common

Public Class PEConfigureUDP
    Private PEConfigureMain As PEConfigureMain

    Sub New(entType As Enums.VaultEntityType, ByRef parentForm As PEConfigureMain)
        InitializeComponent()

        Me.PEConfigureMain = parentForm

        'Set Form Location
        Me.Location = New Point(Me.PEConfigureMain.Location.X - Me.Size.Width, Me.PEConfigureMain.Location.Y)
        Me.StartPosition = FormStartPosition.Manual

        PEConfigureMain.VaultUtils(entType).ForEach(Sub(pd As PropDef)
                                                        lstUDPs.Items.Add(pd.DispName)
                                                    End Sub)

        AddHandler lstUDPs.MouseDoubleClick, AddressOf ListBox_MouseDoubleClick
    End Sub

    Private Sub ListBox_MouseDoubleClick(sender As Object, e As MouseEventArgs)
        Dim selectedUDP As String = lstUDPs.SelectedItem
        ' A double-click on empty space leaves no selection, so nothing is created.
        If selectedUDP Is Nothing Then Return

        'Associate a new PEgui which points to the Vault UDP
        Dim newPEgui = New Global.dordaTo.Common.Settings.PEgui()

        newPEgui.Control.Name = selectedUDP
        newPEgui.Label.Text = selectedUDP
        ' The value type follows the property's data type; text and other types keep StringType.
        Select Case Me.PEConfigureMain.VaultUtils(Me.PEConfigureMain.currentEntity.Type).First(Function(pd) pd.DispName = selectedUDP).Typ
            Case DataType.DateTime
                newPEgui.Control.ValueType = Global.dordaTo.Common.Enums.ValueType.DateValue
            Case DataType.Numeric
                newPEgui.Control.ValueType = Global.dordaTo.Common.Enums.ValueType.DoubleType
            Case DataType.Bool
                newPEgui.Control.ValueType = Global.dordaTo.Common.Enums.ValueType.BooleanType
        End Select
        newPEgui.Control.Type = Global.dordaTo.Common.Enums.ControlType.Label
        ' This is the centre of the parent form, with halves rounded to even, so a width of 801
        ' gives X 400.
        newPEgui.Control.Location = New Point(Me.PEConfigureMain.Size.Width / 2, Me.PEConfigureMain.Size.Height / 2)

        'Create a Control from the Definition
        Dim newLabel = New PEControls.PEguiLabel(newPEgui, True)
        newLabel.Location = newPEgui.Control.Location

        Me.PEConfigureMain.currentPEView.PEguis.Add(newPEgui)
        AddHandler newLabel.Click, AddressOf Me.PEConfigureMain.Label_MouseClick
        Me.PEConfigureMain.currentTabControl.SelectedTab.Controls.Add(newLabel)
    End Sub
End Class
