<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SyncSelection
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lstProfiles = New System.Windows.Forms.ListBox()
        Me.txtProfileName = New System.Windows.Forms.TextBox()
        Me.cmdAddProfile = New System.Windows.Forms.Button()
        Me.cmdRemoveProfile = New System.Windows.Forms.Button()
        Me.cmdRenameProfile = New System.Windows.Forms.Button()
        Me.chkAdminMode = New System.Windows.Forms.CheckBox()
        Me.cmdAdminUsers = New System.Windows.Forms.Button()
        Me.grpProfile = New System.Windows.Forms.GroupBox()
        Me.chkSyncOnLogOn = New System.Windows.Forms.CheckBox()
        Me.chkSyncOnLogOnAlways = New System.Windows.Forms.CheckBox()
        Me.chkSupressSyncSuccessDialog = New System.Windows.Forms.CheckBox()
        Me.cmdUsersAndGroups = New System.Windows.Forms.Button()
        Me.cmdScripts = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.pnlFiles = New System.Windows.Forms.Panel()
        Me.cmdAddFiles = New System.Windows.Forms.Button()
        Me.cmdRemoveFiles = New System.Windows.Forms.Button()
        Me.cmdSyncOnce = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lstFolders = New System.Windows.Forms.ListView()
        Me.colFolder = New System.Windows.Forms.ColumnHeader()
        Me.colFolderOverride = New System.Windows.Forms.ColumnHeader()
        Me.cmdAddFolders = New System.Windows.Forms.Button()
        Me.cmdRemoveFolders = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtPathOverride = New System.Windows.Forms.TextBox()
        Me.cmdPathOverride = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.grpProfile.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Profiles"
        '
        'lstProfiles
        '
        Me.lstProfiles.FormattingEnabled = True
        Me.lstProfiles.Location = New System.Drawing.Point(12, 30)
        Me.lstProfiles.Name = "lstProfiles"
        Me.lstProfiles.Size = New System.Drawing.Size(200, 368)
        Me.lstProfiles.TabIndex = 0
        '
        'txtProfileName
        '
        Me.txtProfileName.Location = New System.Drawing.Point(12, 406)
        Me.txtProfileName.Name = "txtProfileName"
        Me.txtProfileName.Size = New System.Drawing.Size(200, 20)
        Me.txtProfileName.TabIndex = 1
        '
        'cmdAddProfile
        '
        Me.cmdAddProfile.Location = New System.Drawing.Point(12, 432)
        Me.cmdAddProfile.Name = "cmdAddProfile"
        Me.cmdAddProfile.Size = New System.Drawing.Size(64, 23)
        Me.cmdAddProfile.TabIndex = 2
        Me.cmdAddProfile.Text = "Add"
        Me.cmdAddProfile.UseVisualStyleBackColor = True
        '
        'cmdRemoveProfile
        '
        Me.cmdRemoveProfile.Location = New System.Drawing.Point(80, 432)
        Me.cmdRemoveProfile.Name = "cmdRemoveProfile"
        Me.cmdRemoveProfile.Size = New System.Drawing.Size(64, 23)
        Me.cmdRemoveProfile.TabIndex = 3
        Me.cmdRemoveProfile.Text = "Remove"
        Me.cmdRemoveProfile.UseVisualStyleBackColor = True
        '
        'cmdRenameProfile
        '
        Me.cmdRenameProfile.Location = New System.Drawing.Point(148, 432)
        Me.cmdRenameProfile.Name = "cmdRenameProfile"
        Me.cmdRenameProfile.Size = New System.Drawing.Size(64, 23)
        Me.cmdRenameProfile.TabIndex = 4
        Me.cmdRenameProfile.Text = "Rename"
        Me.cmdRenameProfile.UseVisualStyleBackColor = True
        '
        'chkAdminMode
        '
        Me.chkAdminMode.AutoSize = True
        Me.chkAdminMode.Location = New System.Drawing.Point(12, 470)
        Me.chkAdminMode.Name = "chkAdminMode"
        Me.chkAdminMode.TabIndex = 5
        Me.chkAdminMode.Text = "Admin mode"
        Me.chkAdminMode.UseVisualStyleBackColor = True
        '
        'cmdAdminUsers
        '
        Me.cmdAdminUsers.Location = New System.Drawing.Point(12, 494)
        Me.cmdAdminUsers.Name = "cmdAdminUsers"
        Me.cmdAdminUsers.Size = New System.Drawing.Size(200, 23)
        Me.cmdAdminUsers.TabIndex = 6
        Me.cmdAdminUsers.Text = "Admin users..."
        Me.cmdAdminUsers.UseVisualStyleBackColor = True
        '
        'grpProfile
        '
        Me.grpProfile.Controls.Add(Me.chkSyncOnLogOn)
        Me.grpProfile.Controls.Add(Me.chkSyncOnLogOnAlways)
        Me.grpProfile.Controls.Add(Me.chkSupressSyncSuccessDialog)
        Me.grpProfile.Controls.Add(Me.cmdUsersAndGroups)
        Me.grpProfile.Controls.Add(Me.cmdScripts)
        Me.grpProfile.Controls.Add(Me.Label2)
        Me.grpProfile.Controls.Add(Me.pnlFiles)
        Me.grpProfile.Controls.Add(Me.cmdAddFiles)
        Me.grpProfile.Controls.Add(Me.cmdRemoveFiles)
        Me.grpProfile.Controls.Add(Me.cmdSyncOnce)
        Me.grpProfile.Controls.Add(Me.Label3)
        Me.grpProfile.Controls.Add(Me.lstFolders)
        Me.grpProfile.Controls.Add(Me.cmdAddFolders)
        Me.grpProfile.Controls.Add(Me.cmdRemoveFolders)
        Me.grpProfile.Controls.Add(Me.Label4)
        Me.grpProfile.Controls.Add(Me.txtPathOverride)
        Me.grpProfile.Controls.Add(Me.cmdPathOverride)
        Me.grpProfile.Enabled = False
        Me.grpProfile.Location = New System.Drawing.Point(224, 12)
        Me.grpProfile.Name = "grpProfile"
        Me.grpProfile.Size = New System.Drawing.Size(660, 505)
        Me.grpProfile.TabIndex = 7
        Me.grpProfile.TabStop = False
        Me.grpProfile.Text = "Profile"
        '
        'chkSyncOnLogOn
        '
        Me.chkSyncOnLogOn.AutoSize = True
        Me.chkSyncOnLogOn.Location = New System.Drawing.Point(12, 22)
        Me.chkSyncOnLogOn.Name = "chkSyncOnLogOn"
        Me.chkSyncOnLogOn.TabIndex = 0
        Me.chkSyncOnLogOn.Text = "Sync on log on"
        Me.chkSyncOnLogOn.UseVisualStyleBackColor = True
        '
        'chkSyncOnLogOnAlways
        '
        Me.chkSyncOnLogOnAlways.AutoSize = True
        Me.chkSyncOnLogOnAlways.Location = New System.Drawing.Point(150, 22)
        Me.chkSyncOnLogOnAlways.Name = "chkSyncOnLogOnAlways"
        Me.chkSyncOnLogOnAlways.TabIndex = 1
        Me.chkSyncOnLogOnAlways.Text = "Sync on every log on"
        Me.chkSyncOnLogOnAlways.UseVisualStyleBackColor = True
        '
        'chkSupressSyncSuccessDialog
        '
        Me.chkSupressSyncSuccessDialog.AutoSize = True
        Me.chkSupressSyncSuccessDialog.Location = New System.Drawing.Point(310, 22)
        Me.chkSupressSyncSuccessDialog.Name = "chkSupressSyncSuccessDialog"
        Me.chkSupressSyncSuccessDialog.TabIndex = 2
        Me.chkSupressSyncSuccessDialog.Text = "No success message"
        Me.chkSupressSyncSuccessDialog.UseVisualStyleBackColor = True
        '
        'cmdUsersAndGroups
        '
        Me.cmdUsersAndGroups.Location = New System.Drawing.Point(12, 48)
        Me.cmdUsersAndGroups.Name = "cmdUsersAndGroups"
        Me.cmdUsersAndGroups.Size = New System.Drawing.Size(130, 23)
        Me.cmdUsersAndGroups.TabIndex = 3
        Me.cmdUsersAndGroups.Text = "Users and groups..."
        Me.cmdUsersAndGroups.UseVisualStyleBackColor = True
        '
        'cmdScripts
        '
        Me.cmdScripts.Location = New System.Drawing.Point(150, 48)
        Me.cmdScripts.Name = "cmdScripts"
        Me.cmdScripts.Size = New System.Drawing.Size(130, 23)
        Me.cmdScripts.TabIndex = 4
        Me.cmdScripts.Text = "Scripts..."
        Me.cmdScripts.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 80)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Files"
        '
        'pnlFiles
        '
        Me.pnlFiles.Location = New System.Drawing.Point(12, 96)
        Me.pnlFiles.Name = "pnlFiles"
        Me.pnlFiles.Size = New System.Drawing.Size(636, 190)
        Me.pnlFiles.TabIndex = 5
        '
        'cmdAddFiles
        '
        Me.cmdAddFiles.Location = New System.Drawing.Point(12, 290)
        Me.cmdAddFiles.Name = "cmdAddFiles"
        Me.cmdAddFiles.Size = New System.Drawing.Size(100, 23)
        Me.cmdAddFiles.TabIndex = 6
        Me.cmdAddFiles.Text = "Add files..."
        Me.cmdAddFiles.UseVisualStyleBackColor = True
        '
        'cmdRemoveFiles
        '
        Me.cmdRemoveFiles.Location = New System.Drawing.Point(118, 290)
        Me.cmdRemoveFiles.Name = "cmdRemoveFiles"
        Me.cmdRemoveFiles.Size = New System.Drawing.Size(100, 23)
        Me.cmdRemoveFiles.TabIndex = 7
        Me.cmdRemoveFiles.Text = "Remove"
        Me.cmdRemoveFiles.UseVisualStyleBackColor = True
        '
        'cmdSyncOnce
        '
        Me.cmdSyncOnce.Location = New System.Drawing.Point(224, 290)
        Me.cmdSyncOnce.Name = "cmdSyncOnce"
        Me.cmdSyncOnce.Size = New System.Drawing.Size(100, 23)
        Me.cmdSyncOnce.TabIndex = 8
        Me.cmdSyncOnce.Text = "Sync once"
        Me.cmdSyncOnce.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 322)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Folders"
        '
        'lstFolders
        '
        Me.lstFolders.CheckBoxes = True
        Me.lstFolders.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colFolder, Me.colFolderOverride})
        Me.lstFolders.FullRowSelect = True
        Me.lstFolders.Location = New System.Drawing.Point(12, 338)
        Me.lstFolders.Name = "lstFolders"
        Me.lstFolders.Size = New System.Drawing.Size(636, 100)
        Me.lstFolders.TabIndex = 9
        Me.lstFolders.UseCompatibleStateImageBehavior = False
        Me.lstFolders.View = System.Windows.Forms.View.Details
        '
        'colFolder
        '
        Me.colFolder.Text = "Folder"
        Me.colFolder.Width = 300
        '
        'colFolderOverride
        '
        Me.colFolderOverride.Text = "Path override"
        Me.colFolderOverride.Width = 300
        '
        'cmdAddFolders
        '
        Me.cmdAddFolders.Location = New System.Drawing.Point(12, 442)
        Me.cmdAddFolders.Name = "cmdAddFolders"
        Me.cmdAddFolders.Size = New System.Drawing.Size(100, 23)
        Me.cmdAddFolders.TabIndex = 10
        Me.cmdAddFolders.Text = "Add folders..."
        Me.cmdAddFolders.UseVisualStyleBackColor = True
        '
        'cmdRemoveFolders
        '
        Me.cmdRemoveFolders.Location = New System.Drawing.Point(118, 442)
        Me.cmdRemoveFolders.Name = "cmdRemoveFolders"
        Me.cmdRemoveFolders.Size = New System.Drawing.Size(100, 23)
        Me.cmdRemoveFolders.TabIndex = 11
        Me.cmdRemoveFolders.Text = "Remove"
        Me.cmdRemoveFolders.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 477)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Path override"
        '
        'txtPathOverride
        '
        Me.txtPathOverride.Location = New System.Drawing.Point(100, 474)
        Me.txtPathOverride.Name = "txtPathOverride"
        Me.txtPathOverride.Size = New System.Drawing.Size(400, 20)
        Me.txtPathOverride.TabIndex = 12
        '
        'cmdPathOverride
        '
        Me.cmdPathOverride.Location = New System.Drawing.Point(508, 472)
        Me.cmdPathOverride.Name = "cmdPathOverride"
        Me.cmdPathOverride.Size = New System.Drawing.Size(140, 23)
        Me.cmdPathOverride.TabIndex = 13
        Me.cmdPathOverride.Text = "Set for checked"
        Me.cmdPathOverride.UseVisualStyleBackColor = True
        '
        'cmdSave
        '
        Me.cmdSave.Location = New System.Drawing.Point(728, 528)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(75, 23)
        Me.cmdSave.TabIndex = 8
        Me.cmdSave.Text = "Save"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(809, 528)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 9
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'SyncSelection
        '
        Me.AcceptButton = Me.cmdSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(896, 563)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lstProfiles)
        Me.Controls.Add(Me.txtProfileName)
        Me.Controls.Add(Me.cmdAddProfile)
        Me.Controls.Add(Me.cmdRemoveProfile)
        Me.Controls.Add(Me.cmdRenameProfile)
        Me.Controls.Add(Me.chkAdminMode)
        Me.Controls.Add(Me.cmdAdminUsers)
        Me.Controls.Add(Me.grpProfile)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SyncSelection"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " Working Folder Sync"
        Me.grpProfile.ResumeLayout(False)
        Me.grpProfile.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lstProfiles As System.Windows.Forms.ListBox
    Friend WithEvents txtProfileName As System.Windows.Forms.TextBox
    Friend WithEvents cmdAddProfile As System.Windows.Forms.Button
    Friend WithEvents cmdRemoveProfile As System.Windows.Forms.Button
    Friend WithEvents cmdRenameProfile As System.Windows.Forms.Button
    Friend WithEvents chkAdminMode As System.Windows.Forms.CheckBox
    Friend WithEvents cmdAdminUsers As System.Windows.Forms.Button
    Friend WithEvents grpProfile As System.Windows.Forms.GroupBox
    Friend WithEvents chkSyncOnLogOn As System.Windows.Forms.CheckBox
    Friend WithEvents chkSyncOnLogOnAlways As System.Windows.Forms.CheckBox
    Friend WithEvents chkSupressSyncSuccessDialog As System.Windows.Forms.CheckBox
    Friend WithEvents cmdUsersAndGroups As System.Windows.Forms.Button
    Friend WithEvents cmdScripts As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pnlFiles As System.Windows.Forms.Panel
    Friend WithEvents cmdAddFiles As System.Windows.Forms.Button
    Friend WithEvents cmdRemoveFiles As System.Windows.Forms.Button
    Friend WithEvents cmdSyncOnce As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lstFolders As System.Windows.Forms.ListView
    Friend WithEvents colFolder As System.Windows.Forms.ColumnHeader
    Friend WithEvents colFolderOverride As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdAddFolders As System.Windows.Forms.Button
    Friend WithEvents cmdRemoveFolders As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtPathOverride As System.Windows.Forms.TextBox
    Friend WithEvents cmdPathOverride As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
