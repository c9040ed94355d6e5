<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PEConfigureControlProperties
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.grpLabel = New System.Windows.Forms.GroupBox()
        Me.grdLabel = New System.Windows.Forms.PropertyGrid()
        Me.grpControl = New System.Windows.Forms.GroupBox()
        Me.grdControl = New System.Windows.Forms.PropertyGrid()
        Me.grpLabel.SuspendLayout()
        Me.grpControl.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpLabel
        '
        Me.grpLabel.Controls.Add(Me.grdLabel)
        Me.grpLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpLabel.Location = New System.Drawing.Point(0, 0)
        Me.grpLabel.Name = "grpLabel"
        Me.grpLabel.Size = New System.Drawing.Size(303, 200)
        Me.grpLabel.TabIndex = 0
        Me.grpLabel.TabStop = False
        Me.grpLabel.Text = "Label"
        '
        'grdLabel
        '
        Me.grdLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdLabel.HelpVisible = False
        Me.grdLabel.Location = New System.Drawing.Point(3, 16)
        Me.grdLabel.Name = "grdLabel"
        Me.grdLabel.Size = New System.Drawing.Size(297, 181)
        Me.grdLabel.TabIndex = 0
        Me.grdLabel.ToolbarVisible = False
        '
        'grpControl
        '
        Me.grpControl.Controls.Add(Me.grdControl)
        Me.grpControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpControl.Location = New System.Drawing.Point(0, 200)
        Me.grpControl.Name = "grpControl"
        Me.grpControl.Size = New System.Drawing.Size(303, 253)
        Me.grpControl.TabIndex = 1
        Me.grpControl.TabStop = False
        Me.grpControl.Text = "Control"
        '
        'grdControl
        '
        Me.grdControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdControl.HelpVisible = False
        Me.grdControl.Location = New System.Drawing.Point(3, 16)
        Me.grdControl.Name = "grdControl"
        Me.grdControl.Size = New System.Drawing.Size(297, 234)
        Me.grdControl.TabIndex = 0
        Me.grdControl.ToolbarVisible = False
        '
        'PEConfigureControlProperties
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(303, 453)
        Me.Controls.Add(Me.grpControl)
        Me.Controls.Add(Me.grpLabel)
        Me.Name = "PEConfigureControlProperties"
        Me.ShowInTaskbar = False
        Me.Text = " Control Properties"
        Me.grpLabel.ResumeLayout(False)
        Me.grpControl.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents grpLabel As System.Windows.Forms.GroupBox
    Friend WithEvents grdLabel As System.Windows.Forms.PropertyGrid
    Friend WithEvents grpControl As System.Windows.Forms.GroupBox
    Friend WithEvents grdControl As System.Windows.Forms.PropertyGrid
End Class
