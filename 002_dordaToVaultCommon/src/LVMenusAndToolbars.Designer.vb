Imports System.ComponentModel
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LVMenusAndToolbars
    Inherits System.ComponentModel.Component

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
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

    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LVMenusAndToolbars))
        Me.Actions = New System.Windows.Forms.ToolStrip()
        Me.StandardFlyOut = New System.Windows.Forms.ToolStripDropDownButton()
        Me.Previewbtn = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenFilesbtn = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyFilesbtn = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyFilesAndZipbtn = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyDataRowsbtn = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyDataViewbtn = New System.Windows.Forms.ToolStripMenuItem()
        Me.GoTotn = New System.Windows.Forms.ToolStripMenuItem()
        Me.Deletebtn = New System.Windows.Forms.ToolStripMenuItem()
        Me.MainMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PreviewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenFilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyFilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyFilesAndZipToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyDataRowsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyDataViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GoToToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Actions.SuspendLayout()
        Me.MainMenu.SuspendLayout()
        '
        'Actions
        '
        Me.Actions.Dock = System.Windows.Forms.DockStyle.None
        Me.Actions.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StandardFlyOut})
        Me.Actions.Location = New System.Drawing.Point(0, 0)
        Me.Actions.Name = "Actions"
        Me.Actions.Size = New System.Drawing.Size(319, 25)
        Me.Actions.TabIndex = 4
        Me.Actions.Text = "ToolStrip1"
        '
        'StandardFlyOut
        '
        Me.StandardFlyOut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.StandardFlyOut.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Previewbtn, Me.OpenFilesbtn, Me.CopyFilesbtn, Me.CopyFilesAndZipbtn, Me.CopyDataRowsbtn, Me.CopyDataViewbtn, Me.GoTotn, Me.Deletebtn})
        Me.StandardFlyOut.Image = CType(resources.GetObject("StandardFlyOut.Image"), System.Drawing.Image)
        Me.StandardFlyOut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.StandardFlyOut.Name = "StandardFlyOut"
        Me.StandardFlyOut.Size = New System.Drawing.Size(55, 22)
        Me.StandardFlyOut.Text = "Actions"
        '
        'Previewbtn
        '
        Me.Previewbtn.Image = CType(resources.GetObject("Previewbtn.Image"), System.Drawing.Image)
        Me.Previewbtn.Name = "Previewbtn"
        Me.Previewbtn.Size = New System.Drawing.Size(170, 22)
        Me.Previewbtn.Text = "Preview"
        Me.Previewbtn.Visible = False
        '
        'OpenFilesbtn
        '
        Me.OpenFilesbtn.Image = CType(resources.GetObject("OpenFilesbtn.Image"), System.Drawing.Image)
        Me.OpenFilesbtn.Name = "OpenFilesbtn"
        Me.OpenFilesbtn.Size = New System.Drawing.Size(170, 22)
        Me.OpenFilesbtn.Text = "Open File(s)"
        '
        'CopyFilesbtn
        '
        Me.CopyFilesbtn.Image = CType(resources.GetObject("CopyFilesbtn.Image"), System.Drawing.Image)
        Me.CopyFilesbtn.Name = "CopyFilesbtn"
        Me.CopyFilesbtn.Size = New System.Drawing.Size(170, 22)
        Me.CopyFilesbtn.Text = "Copy File(s)"
        '
        'CopyFilesAndZipbtn
        '
        Me.CopyFilesAndZipbtn.Image = CType(resources.GetObject("CopyFilesAndZipbtn.Image"), System.Drawing.Image)
        Me.CopyFilesAndZipbtn.Name = "CopyFilesAndZipbtn"
        Me.CopyFilesAndZipbtn.Size = New System.Drawing.Size(170, 22)
        Me.CopyFilesAndZipbtn.Text = "Copy File(s) And Zip"
        '
        'CopyDataRowsbtn
        '
        Me.CopyDataRowsbtn.Image = CType(resources.GetObject("CopyDataRowsbtn.Image"), System.Drawing.Image)
        Me.CopyDataRowsbtn.Name = "CopyDataRowsbtn"
        Me.CopyDataRowsbtn.Size = New System.Drawing.Size(170, 22)
        Me.CopyDataRowsbtn.Text = "Copy Data Row(s)"
        '
        'CopyDataViewbtn
        '
        Me.CopyDataViewbtn.Image = CType(resources.GetObject("CopyDataViewbtn.Image"), System.Drawing.Image)
        Me.CopyDataViewbtn.Name = "CopyDataViewbtn"
        Me.CopyDataViewbtn.Size = New System.Drawing.Size(170, 22)
        Me.CopyDataViewbtn.Text = "Copy View"
        '
        'GoTotn
        '
        Me.GoTotn.Image = CType(resources.GetObject("GoTotn.Image"), System.Drawing.Image)
        Me.GoTotn.Name = "GoTotn"
        Me.GoTotn.Size = New System.Drawing.Size(170, 22)
        Me.GoTotn.Text = "Go To"
        Me.GoTotn.Visible = False
        '
        'Deletebtn
        '
        Me.Deletebtn.Image = CType(resources.GetObject("Deletebtn.Image"), System.Drawing.Image)
        Me.Deletebtn.Name = "Deletebtn"
        Me.Deletebtn.Size = New System.Drawing.Size(170, 22)
        Me.Deletebtn.Text = "Delete"
        Me.Deletebtn.Visible = False
        '
        'MainMenu
        '
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PreviewToolStripMenuItem, Me.OpenFilesToolStripMenuItem, Me.CopyFilesToolStripMenuItem, Me.CopyFilesAndZipToolStripMenuItem, Me.CopyDataRowsToolStripMenuItem, Me.CopyDataViewToolStripMenuItem, Me.GoToToolStripMenuItem, Me.DeleteMenuItem})
        Me.MainMenu.Name = "ContextMenuStrip"
        Me.MainMenu.Size = New System.Drawing.Size(171, 180)
        '
        'PreviewToolStripMenuItem
        '
        Me.PreviewToolStripMenuItem.Image = CType(resources.GetObject("PreviewToolStripMenuItem.Image"), System.Drawing.Image)
        Me.PreviewToolStripMenuItem.Name = "PreviewToolStripMenuItem"
        Me.PreviewToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.PreviewToolStripMenuItem.Text = "Preview"
        Me.PreviewToolStripMenuItem.Visible = False
        '
        'OpenFilesToolStripMenuItem
        '
        Me.OpenFilesToolStripMenuItem.Image = CType(resources.GetObject("OpenFilesToolStripMenuItem.Image"), System.Drawing.Image)
        Me.OpenFilesToolStripMenuItem.Name = "OpenFilesToolStripMenuItem"
        Me.OpenFilesToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.OpenFilesToolStripMenuItem.Text = "Open"
        '
        'CopyFilesToolStripMenuItem
        '
        Me.CopyFilesToolStripMenuItem.Image = CType(resources.GetObject("CopyFilesToolStripMenuItem.Image"), System.Drawing.Image)
        Me.CopyFilesToolStripMenuItem.Name = "CopyFilesToolStripMenuItem"
        Me.CopyFilesToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.CopyFilesToolStripMenuItem.Text = "Copy File(s)"
        '
        'CopyFilesAndZipToolStripMenuItem
        '
        Me.CopyFilesAndZipToolStripMenuItem.Image = CType(resources.GetObject("CopyFilesAndZipToolStripMenuItem.Image"), System.Drawing.Image)
        Me.CopyFilesAndZipToolStripMenuItem.Name = "CopyFilesAndZipToolStripMenuItem"
        Me.CopyFilesAndZipToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.CopyFilesAndZipToolStripMenuItem.Text = "Copy File(s) And Zip"
        '
        'CopyDataRowsToolStripMenuItem
        '
        Me.CopyDataRowsToolStripMenuItem.Image = CType(resources.GetObject("CopyDataRowsToolStripMenuItem.Image"), System.Drawing.Image)
        Me.CopyDataRowsToolStripMenuItem.Name = "CopyDataRowsToolStripMenuItem"
        Me.CopyDataRowsToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.CopyDataRowsToolStripMenuItem.Text = "Copy Data Row(s)"
        '
        'CopyDataViewToolStripMenuItem
        '
        Me.CopyDataViewToolStripMenuItem.Image = CType(resources.GetObject("CopyDataViewToolStripMenuItem.Image"), System.Drawing.Image)
        Me.CopyDataViewToolStripMenuItem.Name = "CopyDataViewToolStripMenuItem"
        Me.CopyDataViewToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.CopyDataViewToolStripMenuItem.Text = "Copy Data View"
        '
        'GoToToolStripMenuItem
        '
        Me.GoToToolStripMenuItem.Image = CType(resources.GetObject("GoToToolStripMenuItem.Image"), System.Drawing.Image)
        Me.GoToToolStripMenuItem.Name = "GoToToolStripMenuItem"
        Me.GoToToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.GoToToolStripMenuItem.Text = "Go To"
        Me.GoToToolStripMenuItem.Visible = False
        '
        'DeleteMenuItem
        '
        Me.DeleteMenuItem.Image = CType(resources.GetObject("DeleteMenuItem.Image"), System.Drawing.Image)
        Me.DeleteMenuItem.Name = "DeleteMenuItem"
        Me.DeleteMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.DeleteMenuItem.Text = "Delete"
        Me.DeleteMenuItem.Visible = False
        '
        'LVMenusAndToolbars
        '
        Me.Actions.ResumeLayout(False)
        Me.Actions.PerformLayout()
        Me.MainMenu.ResumeLayout(False)

    End Sub
    Friend WithEvents Actions As System.Windows.Forms.ToolStrip
    Friend WithEvents MainMenu As System.Windows.Forms.ContextMenuStrip
    Public WithEvents StandardFlyOut As System.Windows.Forms.ToolStripDropDownButton
    Public WithEvents CopyFilesbtn As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents CopyFilesAndZipbtn As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents CopyDataRowsbtn As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents CopyDataViewbtn As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents OpenFilesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents CopyFilesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents CopyFilesAndZipToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents CopyDataRowsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents CopyDataViewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents OpenFilesbtn As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents GoTotn As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents GoToToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Previewbtn As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents PreviewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Deletebtn As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents DeleteMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
