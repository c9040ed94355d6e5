<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UserAndGroups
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UserAndGroups))
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.lstUsers = New System.Windows.Forms.ListView()
        Me.lstGroups = New System.Windows.Forms.ListView()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuCheckUsersInGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUncheckUsersInGroup = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "group.ico")
        Me.ImageList1.Images.SetKeyName(1, "user.ico")
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.lstUsers)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.lstGroups)
        Me.SplitContainer1.Size = New System.Drawing.Size(906, 471)
        Me.SplitContainer1.SplitterDistance = 440
        Me.SplitContainer1.TabIndex = 0
        '
        'lstUsers
        '
        Me.lstUsers.CheckBoxes = True
        Me.lstUsers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstUsers.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lstUsers.LargeImageList = Me.ImageList1
        Me.lstUsers.Location = New System.Drawing.Point(0, 0)
        Me.lstUsers.MultiSelect = False
        Me.lstUsers.Name = "lstUsers"
        Me.lstUsers.ShowGroups = False
        Me.lstUsers.Size = New System.Drawing.Size(440, 471)
        Me.lstUsers.SmallImageList = Me.ImageList1
        Me.lstUsers.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lstUsers.TabIndex = 0
        Me.lstUsers.UseCompatibleStateImageBehavior = False
        Me.lstUsers.View = System.Windows.Forms.View.List
        '
        'lstGroups
        '
        Me.lstGroups.CheckBoxes = True
        Me.lstGroups.ContextMenuStrip = Me.ContextMenuStrip1
        Me.lstGroups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstGroups.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lstGroups.LargeImageList = Me.ImageList1
        Me.lstGroups.Location = New System.Drawing.Point(0, 0)
        Me.lstGroups.MultiSelect = False
        Me.lstGroups.Name = "lstGroups"
        Me.lstGroups.ShowGroups = False
        Me.lstGroups.Size = New System.Drawing.Size(462, 471)
        Me.lstGroups.SmallImageList = Me.ImageList1
        Me.lstGroups.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lstGroups.TabIndex = 1
        Me.lstGroups.UseCompatibleStateImageBehavior = False
        Me.lstGroups.View = System.Windows.Forms.View.List
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCheckUsersInGroup, Me.mnuUncheckUsersInGroup})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(186, 48)
        '
        'mnuCheckUsersInGroup
        '
        Me.mnuCheckUsersInGroup.Image = My.Resources.Resources._1298456688_client
        Me.mnuCheckUsersInGroup.Name = "mnuCheckUsersInGroup"
        Me.mnuCheckUsersInGroup.Size = New System.Drawing.Size(185, 22)
        Me.mnuCheckUsersInGroup.Text = "Check users in group"
        '
        'mnuUncheckUsersInGroup
        '
        Me.mnuUncheckUsersInGroup.Image = My.Resources.Resources._1298456688_client
        Me.mnuUncheckUsersInGroup.Name = "mnuUncheckUsersInGroup"
        Me.mnuUncheckUsersInGroup.Size = New System.Drawing.Size(185, 22)
        Me.mnuUncheckUsersInGroup.Text = "Uncheck users in group"
        '
        'UserAndGroups
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(906, 471)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "UserAndGroups"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " Users and Groups"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents lstUsers As System.Windows.Forms.ListView
    Friend WithEvents lstGroups As System.Windows.Forms.ListView
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuCheckUsersInGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuUncheckUsersInGroup As System.Windows.Forms.ToolStripMenuItem
End Class
