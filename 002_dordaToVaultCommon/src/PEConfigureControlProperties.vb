''' <summary>
''' Edits the label and control settings of the caption clicked in the configuration window, and
''' shows each change on that caption at once.
''' </summary>
Public Class PEConfigureControlProperties
    Public PeguiLabel As dordaTo.Common.PEControls.PEguiLabel
    Private PEConfigureMain As PEConfigureMain

    Sub New(ByVal pl As dordaTo.Common.PEControls.PEguiLabel, ByVal parentForm As PEConfigureMain)
        InitializeComponent()

        Me.PeguiLabel = pl
        Me.PEConfigureMain = parentForm

        ' Flush against the configuration window's right edge, where its Move handler keeps it.
        Me.Location = New Point(Me.PEConfigureMain.Location.X + Me.PEConfigureMain.Width, Me.PEConfigureMain.Location.Y)
        Me.StartPosition = FormStartPosition.Manual
        Me.Text = " " & pl.PEgui.Label.Text

        grdLabel.SelectedObject = pl.PEgui.Label
        grdControl.SelectedObject = pl.PEgui.Control
    End Sub

    Private Sub Grid_PropertyValueChanged(s As Object, e As PropertyValueChangedEventArgs) Handles grdLabel.PropertyValueChanged, grdControl.PropertyValueChanged
        ' Text, location and colour show on every caption; size and font only where
        ' SetLabelProps applies them.
        PeguiLabel.Text = PeguiLabel.PEgui.Label.Text
        PeguiLabel.Location = PeguiLabel.PEgui.Control.Location
        If PeguiLabel.PEgui.Label.Color <> 0 Then PeguiLabel.ForeColor = Color.FromArgb(PeguiLabel.PEgui.Label.Color)
        PEConfigureMain.SetLabelProps(PeguiLabel)
    End Sub
End Class
