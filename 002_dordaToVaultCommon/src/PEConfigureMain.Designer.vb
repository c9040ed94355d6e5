<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PEConfigureMain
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PEConfigureMain))
        Me.MainMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddTabButton = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveTabToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RenameTabToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddControlsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveControlToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RegisterCustomObjectsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PreviewEditPropertiesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MainToolbar = New System.Windows.Forms.ToolStrip()
        Me.AddTab = New System.Windows.Forms.ToolStripButton()
        Me.RemoveTab = New System.Windows.Forms.ToolStripButton()
        Me.RenameTab = New System.Windows.Forms.ToolStripButton()
        Me.AddControls = New System.Windows.Forms.ToolStripButton()
        Me.RemoveControl = New System.Windows.Forms.ToolStripButton()
        Me.AddCustomControl = New System.Windows.Forms.ToolStripButton()
        Me.RegisterCustomObj = New System.Windows.Forms.ToolStripButton()
        Me.EditProperties = New System.Windows.Forms.ToolStripButton()
        Me.MainMenu.SuspendLayout()
        Me.MainToolbar.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu
        '
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddTabButton, Me.RemoveTabToolStripMenuItem, Me.RenameTabToolStripMenuItem, Me.AddControlsToolStripMenuItem, Me.RemoveControlToolStripMenuItem, Me.RegisterCustomObjectsToolStripMenuItem, Me.PreviewEditPropertiesToolStripMenuItem})
        Me.MainMenu.Name = "ContextMenuStrip1"
        Me.MainMenu.Size = New System.Drawing.Size(190, 158)
        '
        'AddTabButton
        '
        Me.AddTabButton.Image = CType(resources.GetObject("AddTabButton.Image"), System.Drawing.Image)
        Me.AddTabButton.Name = "AddTabButton"
        Me.AddTabButton.Size = New System.Drawing.Size(189, 22)
        Me.AddTabButton.Text = "Add tab"
        '
        'RemoveTabToolStripMenuItem
        '
        Me.RemoveTabToolStripMenuItem.Image = CType(resources.GetObject("RemoveTabToolStripMenuItem.Image"), System.Drawing.Image)
        Me.RemoveTabToolStripMenuItem.Name = "RemoveTabToolStripMenuItem"
        Me.RemoveTabToolStripMenuItem.Size = New System.Drawing.Size(189, 22)
        Me.RemoveTabToolStripMenuItem.Text = "Remove tab"
        '
        'RenameTabToolStripMenuItem
        '
        Me.RenameTabToolStripMenuItem.Image = CType(resources.GetObject("RenameTabToolStripMenuItem.Image"), System.Drawing.Image)
        Me.RenameTabToolStripMenuItem.Name = "RenameTabToolStripMenuItem"
        Me.RenameTabToolStripMenuItem.Size = New System.Drawing.Size(189, 22)
        Me.RenameTabToolStripMenuItem.Text = "Rename tab"
        '
        'AddControlsToolStripMenuItem
        '
        Me.AddControlsToolStripMenuItem.Image = CType(resources.GetObject("AddControlsToolStripMenuItem.Image"), System.Drawing.Image)
        Me.AddControlsToolStripMenuItem.Name = "AddControlsToolStripMenuItem"
        Me.AddControlsToolStripMenuItem.Size = New System.Drawing.Size(189, 22)
        Me.AddControlsToolStripMenuItem.Text = "Add control"
        '
        'RemoveControlToolStripMenuItem
        '
        Me.RemoveControlToolStripMenuItem.Image = CType(resources.GetObject("RemoveControlToolStripMenuItem.Image"), System.Drawing.Image)
        Me.RemoveControlToolStripMenuItem.Name = "RemoveControlToolStripMenuItem"
        Me.RemoveControlToolStripMenuItem.Size = New System.Drawing.Size(189, 22)
        Me.RemoveControlToolStripMenuItem.Text = "Remove Control"
        '
        'RegisterCustomObjectsToolStripMenuItem
        '
        Me.RegisterCustomObjectsToolStripMenuItem.Image = CType(resources.GetObject("RegisterCustomObjectsToolStripMenuItem.Image"), System.Drawing.Image)
        Me.RegisterCustomObjectsToolStripMenuItem.Name = "RegisterCustomObjectsToolStripMenuItem"
        Me.RegisterCustomObjectsToolStripMenuItem.Size = New System.Drawing.Size(189, 22)
        Me.RegisterCustomObjectsToolStripMenuItem.Text = "Register custom objects"
        '
        'PreviewEditPropertiesToolStripMenuItem
        '
        Me.PreviewEditPropertiesToolStripMenuItem.Image = CType(resources.GetObject("PreviewEditPropertiesToolStripMenuItem.Image"), System.Drawing.Image)
        Me.PreviewEditPropertiesToolStripMenuItem.Name = "PreviewEditPropertiesToolStripMenuItem"
        Me.PreviewEditPropertiesToolStripMenuItem.Size = New System.Drawing.Size(189, 22)
        Me.PreviewEditPropertiesToolStripMenuItem.Text = "Preview edit properties"
        '
        'MainToolbar
        '
        Me.MainToolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddTab, Me.RemoveTab, Me.RenameTab, Me.AddControls, Me.RemoveControl, Me.AddCustomControl, Me.RegisterCustomObj, Me.EditProperties})
        Me.MainToolbar.Location = New System.Drawing.Point(0, 0)
        Me.MainToolbar.Name = "MainToolbar"
        Me.MainToolbar.Size = New System.Drawing.Size(960, 25)
        Me.MainToolbar.TabIndex = 1
        Me.MainToolbar.Text = "ToolStrip1"
        '
        'AddTab
        '
        Me.AddTab.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AddTab.Image = CType(resources.GetObject("AddTab.Image"), System.Drawing.Image)
        Me.AddTab.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AddTab.Name = "AddTab"
        Me.AddTab.Size = New System.Drawing.Size(23, 22)
        Me.AddTab.Text = "Add Tab"
        '
        'RemoveTab
        '
        Me.RemoveTab.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RemoveTab.Image = CType(resources.GetObject("RemoveTab.Image"), System.Drawing.Image)
        Me.RemoveTab.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RemoveTab.Name = "RemoveTab"
        Me.RemoveTab.Size = New System.Drawing.Size(23, 22)
        Me.RemoveTab.Text = "Remove Tab"
        '
        'RenameTab
        '
        Me.RenameTab.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RenameTab.Image = CType(resources.GetObject("RenameTab.Image"), System.Drawing.Image)
        Me.RenameTab.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RenameTab.Name = "RenameTab"
        Me.RenameTab.Size = New System.Drawing.Size(23, 22)
        Me.RenameTab.Text = "Rename Tab"
        '
        'AddControls
        '
        Me.AddControls.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AddControls.Image = CType(resources.GetObject("AddControls.Image"), System.Drawing.Image)
        Me.AddControls.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AddControls.Name = "AddControls"
        Me.AddControls.Size = New System.Drawing.Size(23, 22)
        Me.AddControls.Text = "Add Control"
        '
        'RemoveControl
        '
        Me.RemoveControl.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RemoveControl.Image = CType(resources.GetObject("RemoveControl.Image"), System.Drawing.Image)
        Me.RemoveControl.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RemoveControl.Name = "RemoveControl"
        Me.RemoveControl.Size = New System.Drawing.Size(23, 22)
        Me.RemoveControl.Text = "Remove Control"
        '
        'AddCustomControl
        '
        Me.AddCustomControl.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AddCustomControl.Image = CType(resources.GetObject("AddCustomControl.Image"), System.Drawing.Image)
        Me.AddCustomControl.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AddCustomControl.Name = "AddCustomControl"
        Me.AddCustomControl.Size = New System.Drawing.Size(23, 22)
        Me.AddCustomControl.Text = "Add Custom Control"
        '
        'RegisterCustomObj
        '
        Me.RegisterCustomObj.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RegisterCustomObj.Image = CType(resources.GetObject("RegisterCustomObj.Image"), System.Drawing.Image)
        Me.RegisterCustomObj.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RegisterCustomObj.Name = "RegisterCustomObj"
        Me.RegisterCustomObj.Size = New System.Drawing.Size(23, 22)
        Me.RegisterCustomObj.Text = "Register Custom Objects"
        '
        'EditProperties
        '
        Me.EditProperties.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.EditProperties.Image = CType(resources.GetObject("EditProperties.Image"), System.Drawing.Image)
        Me.EditProperties.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.EditProperties.Name = "EditProperties"
        Me.EditProperties.Size = New System.Drawing.Size(23, 22)
        Me.EditProperties.Text = "Preview Edit Properties"
        '
        'PEConfigureMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(960, 410)
        Me.ContextMenuStrip = Me.MainMenu
        Me.Controls.Add(Me.MainToolbar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "PEConfigureMain"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.MainMenu.ResumeLayout(False)
        Me.MainToolbar.ResumeLayout(False)
        Me.MainToolbar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AddTabButton As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveTabToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RenameTabToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RegisterCustomObjectsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddControlsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MainToolbar As System.Windows.Forms.ToolStrip
    Friend WithEvents AddTab As System.Windows.Forms.ToolStripButton
    Friend WithEvents RemoveTab As System.Windows.Forms.ToolStripButton
    Friend WithEvents RenameTab As System.Windows.Forms.ToolStripButton
    Friend WithEvents AddControls As System.Windows.Forms.ToolStripButton
    Friend WithEvents RegisterCustomObj As System.Windows.Forms.ToolStripButton
    Friend WithEvents EditProperties As System.Windows.Forms.ToolStripButton
    Friend WithEvents RemoveControlToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveControl As System.Windows.Forms.ToolStripButton
    Friend WithEvents PreviewEditPropertiesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddCustomControl As System.Windows.Forms.ToolStripButton
End Class
