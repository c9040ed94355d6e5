Partial Class PEMenusAndToolbars
    Inherits System.ComponentModel.Component

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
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

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PEMenusAndToolbars))
        Me.MainToolbar = New System.Windows.Forms.ToolStrip()
        Me.EditProperties = New System.Windows.Forms.ToolStripButton()
        Me.EditConfiguration = New System.Windows.Forms.ToolStripButton()
        Me.SaveAndStay = New System.Windows.Forms.ToolStripButton()
        Me.SaveAndEdit = New System.Windows.Forms.ToolStripButton()
        Me.SaveAndClose = New System.Windows.Forms.ToolStripButton()
        Me.Cancel = New System.Windows.Forms.ToolStripButton()
        Me.MainMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EditPropertiesMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditConfigurationMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveAndStayMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveAndEditMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveAndCloseMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.CancelMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.MainToolbar.SuspendLayout()
        Me.MainMenu.SuspendLayout()
        '
        'MainToolbar
        '
        Me.MainToolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditProperties, Me.EditConfiguration, Me.SaveAndStay, Me.SaveAndEdit, Me.SaveAndClose, Me.Cancel})
        Me.MainToolbar.Location = New System.Drawing.Point(0, 0)
        Me.MainToolbar.Name = "MainToolbar"
        Me.MainToolbar.Size = New System.Drawing.Size(100, 25)
        Me.MainToolbar.TabIndex = 0
        Me.MainToolbar.Text = "MainMenu"
        '
        'EditProperties
        '
        Me.EditProperties.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.EditProperties.Image = CType(resources.GetObject("EditProperties.Image"),System.Drawing.Image)
        Me.EditProperties.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.EditProperties.Name = "EditProperties"
        Me.EditProperties.Size = New System.Drawing.Size(23, 22)
        Me.EditProperties.Text = "Edit Properties"
        '
        'EditConfiguration
        '
        Me.EditConfiguration.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.EditConfiguration.Image = CType(resources.GetObject("EditConfiguration.Image"),System.Drawing.Image)
        Me.EditConfiguration.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.EditConfiguration.Name = "EditConfiguration"
        Me.EditConfiguration.Size = New System.Drawing.Size(23, 22)
        Me.EditConfiguration.Text = "Edit Configuration"
        '
        'SaveAndStay
        '
        Me.SaveAndStay.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SaveAndStay.Image = CType(resources.GetObject("SaveAndStay.Image"),System.Drawing.Image)
        Me.SaveAndStay.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveAndStay.Name = "SaveAndStay"
        Me.SaveAndStay.Size = New System.Drawing.Size(23, 22)
        Me.SaveAndStay.Text = "Save"
        Me.SaveAndStay.Visible = false
        '
        'SaveAndEdit
        '
        Me.SaveAndEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SaveAndEdit.Image = CType(resources.GetObject("SaveAndEdit.Image"),System.Drawing.Image)
        Me.SaveAndEdit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveAndEdit.Name = "SaveAndEdit"
        Me.SaveAndEdit.Size = New System.Drawing.Size(23, 20)
        Me.SaveAndEdit.Text = "Save And Edit"
        Me.SaveAndEdit.Visible = false
        '
        'SaveAndClose
        '
        Me.SaveAndClose.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SaveAndClose.Image = CType(resources.GetObject("SaveAndClose.Image"),System.Drawing.Image)
        Me.SaveAndClose.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveAndClose.Name = "SaveAndClose"
        Me.SaveAndClose.Size = New System.Drawing.Size(23, 20)
        Me.SaveAndClose.Text = "Save And Close"
        Me.SaveAndClose.Visible = false
        '
        'Cancel
        '
        Me.Cancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Cancel.Image = CType(resources.GetObject("Cancel.Image"),System.Drawing.Image)
        Me.Cancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(23, 20)
        Me.Cancel.Text = "Cancel"
        Me.Cancel.Visible = false
        '
        'MainMenu
        '
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditPropertiesMenu, Me.EditConfigurationMenu, Me.SaveAndStayMenu, Me.SaveAndEditMenu, Me.SaveAndCloseMenu, Me.CancelMenu})
        Me.MainMenu.Name = "MainMenu"
        Me.MainMenu.Size = New System.Drawing.Size(161, 136)
        '
        'EditPropertiesMenu
        '
        Me.EditPropertiesMenu.Image = CType(resources.GetObject("EditPropertiesMenu.Image"),System.Drawing.Image)
        Me.EditPropertiesMenu.Name = "EditPropertiesMenu"
        Me.EditPropertiesMenu.Size = New System.Drawing.Size(160, 22)
        Me.EditPropertiesMenu.Text = "Edit Properties"
        '
        'EditConfigurationMenu
        '
        Me.EditConfigurationMenu.Image = CType(resources.GetObject("EditConfigurationMenu.Image"),System.Drawing.Image)
        Me.EditConfigurationMenu.Name = "EditConfigurationMenu"
        Me.EditConfigurationMenu.Size = New System.Drawing.Size(160, 22)
        Me.EditConfigurationMenu.Text = "Edit Configuration"
        '
        'SaveAndStayMenu
        '
        Me.SaveAndStayMenu.Image = CType(resources.GetObject("SaveAndStayMenu.Image"),System.Drawing.Image)
        Me.SaveAndStayMenu.Name = "SaveAndStayMenu"
        Me.SaveAndStayMenu.Size = New System.Drawing.Size(160, 22)
        Me.SaveAndStayMenu.Text = "Save"
        Me.SaveAndStayMenu.ToolTipText = "Save"
        Me.SaveAndStayMenu.Visible = false
        '
        'SaveAndEditMenu
        '
        Me.SaveAndEditMenu.Image = CType(resources.GetObject("SaveAndEditMenu.Image"),System.Drawing.Image)
        Me.SaveAndEditMenu.Name = "SaveAndEditMenu"
        Me.SaveAndEditMenu.Size = New System.Drawing.Size(160, 22)
        Me.SaveAndEditMenu.Text = "Save And Edit"
        Me.SaveAndEditMenu.Visible = false
        '
        'SaveAndCloseMenu
        '
        Me.SaveAndCloseMenu.Image = CType(resources.GetObject("SaveAndCloseMenu.Image"),System.Drawing.Image)
        Me.SaveAndCloseMenu.Name = "SaveAndCloseMenu"
        Me.SaveAndCloseMenu.Size = New System.Drawing.Size(160, 22)
        Me.SaveAndCloseMenu.Text = "Save And Close"
        Me.SaveAndCloseMenu.Visible = false
        '
        'CancelMenu
        '
        Me.CancelMenu.Image = CType(resources.GetObject("CancelMenu.Image"),System.Drawing.Image)
        Me.CancelMenu.Name = "CancelMenu"
        Me.CancelMenu.Size = New System.Drawing.Size(160, 22)
        Me.CancelMenu.Text = "Cancel"
        Me.CancelMenu.Visible = false
        Me.MainToolbar.ResumeLayout(false)
        Me.MainToolbar.PerformLayout
        Me.MainMenu.ResumeLayout(false)

End Sub

    Public WithEvents EditPropertiesMenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents EditConfigurationMenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SaveAndStay As System.Windows.Forms.ToolStripButton
    Public WithEvents SaveAndClose As System.Windows.Forms.ToolStripButton
    Public WithEvents EditProperties As System.Windows.Forms.ToolStripButton
    Public WithEvents EditConfiguration As System.Windows.Forms.ToolStripButton
    Public WithEvents MainToolbar As System.Windows.Forms.ToolStrip
    Public WithEvents MainMenu As System.Windows.Forms.ContextMenuStrip
    Public WithEvents SaveAndStayMenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SaveAndCloseMenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SaveAndEdit As System.Windows.Forms.ToolStripButton
    Public WithEvents SaveAndEditMenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Cancel As System.Windows.Forms.ToolStripButton
    Public WithEvents CancelMenu As System.Windows.Forms.ToolStripMenuItem

End Class
