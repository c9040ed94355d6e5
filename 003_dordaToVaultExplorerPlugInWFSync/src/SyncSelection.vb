''' <summary>
''' Edits the plug-in's Settings: the profiles with their options, users and groups, scripts, files and
''' folders, and the admin mode. Saving raises the LastConfigChangeID of each changed profile and writes
''' the settings file.
''' </summary>
Public Class SyncSelection

    ''' <summary>
    ''' Column texts of the file list that show a profile setting instead of a vault property.
    ''' </summary>
    Public Const SyncOnceText As String = "Sync once"
    Public Const PathOverrideText As String = "Path override"

#Region "Variables"
    Dim Loader As Main = Nothing
    Dim VaultUtils As Common.Utils = Nothing
    Dim Settings As Settings = Nothing
    Dim ActiveSettings As SyncSetting = Nothing
    Dim lstFiles As ListView = Nothing
    ''' <summary>
    ''' Each profile as it was read, so that saving can tell the changed ones.
    ''' </summary>
    Dim ReadProfiles As New Dictionary(Of SyncSetting, String)
    ''' <summary>
    ''' Set while a profile is shown, so that filling the fields does not write them back.
    ''' </summary>
    Dim Loading As Boolean = False
#End Region

    Public Sub New(ByVal _loader As Main)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Loader = _loader
        VaultUtils = _loader.VaultUtils
        Settings = _loader.Settings

        For Each setts As SyncSetting In Settings.SyncSettings
            ReadProfiles.Add(setts, ProfileXML(setts))
            lstProfiles.Items.Add(setts)
        Next
        chkAdminMode.Checked = Settings.AdminMode

#Region "Profiles"
        AddHandler lstProfiles.SelectedIndexChanged, Sub() If Not Loading Then ShowProfile(lstProfiles.SelectedItem)
        AddHandler cmdAddProfile.Click, AddressOf AddProfile
        AddHandler cmdRemoveProfile.Click, AddressOf RemoveProfile
        AddHandler cmdRenameProfile.Click, AddressOf RenameProfile
        AddHandler chkAdminMode.CheckedChanged, Sub() Settings.AdminMode = chkAdminMode.Checked
        AddHandler cmdAdminUsers.Click, Sub()
                                            ' UserAndGroups reads the Name of the profile it gets, even for the admin users.
                                            Dim frm As New UserAndGroups(VaultUtils, New SyncSetting With {.Name = "Admin users"}, True, Settings)
                                            frm.ShowDialog(Me)
                                        End Sub
#End Region

#Region "Options"
        AddHandler chkSyncOnLogOn.CheckedChanged, Sub() If Not Loading Then ActiveSettings.SyncOnLogOn = chkSyncOnLogOn.Checked
        AddHandler chkSyncOnLogOnAlways.CheckedChanged, Sub() If Not Loading Then ActiveSettings.SyncOnLogOnAlways = chkSyncOnLogOnAlways.Checked
        AddHandler chkSupressSyncSuccessDialog.CheckedChanged, Sub() If Not Loading Then ActiveSettings.SupressSyncSuccessDialog = chkSupressSyncSuccessDialog.Checked
        AddHandler cmdUsersAndGroups.Click, Sub()
                                                Dim frm As New UserAndGroups(VaultUtils, ActiveSettings)
                                                frm.ShowDialog(Me)
                                            End Sub
        AddHandler cmdScripts.Click, Sub()
                                         Dim frm As New ScriptForm(VaultUtils, ActiveSettings)
                                         frm.ShowDialog(Me)
                                     End Sub
#End Region

#Region "Files and Folders"
        AddHandler cmdAddFiles.Click, AddressOf AddFiles
        AddHandler cmdRemoveFiles.Click, AddressOf RemoveFiles
        AddHandler cmdSyncOnce.Click, AddressOf SyncOnceChecked
        AddHandler cmdAddFolders.Click, AddressOf AddFolders
        AddHandler cmdRemoveFolders.Click, AddressOf RemoveFolders
        AddHandler cmdPathOverride.Click, AddressOf PathOverrideChecked
#End Region

        AddHandler cmdSave.Click, AddressOf Save

        If lstProfiles.Items.Count > 0 Then lstProfiles.SelectedIndex = 0
    End Sub

#Region "Profiles"
    Private Sub ShowProfile(ByVal setts As SyncSetting)
        Loading = True
        ActiveSettings = setts
        grpProfile.Enabled = setts IsNot Nothing
        pnlFiles.Controls.Clear()
        lstFolders.Items.Clear()
        If setts IsNot Nothing Then
            txtProfileName.Text = setts.Name
            chkSyncOnLogOn.Checked = setts.SyncOnLogOn
            chkSyncOnLogOnAlways.Checked = setts.SyncOnLogOnAlways
            chkSupressSyncSuccessDialog.Checked = setts.SupressSyncSuccessDialog
            FillFiles()
            FillFolders()
        End If
        Loading = False
    End Sub

    ''' <summary>
    ''' Adds a profile named by the name box, or "Default" when it is empty.
    ''' </summary>
    Private Sub AddProfile()
        Dim setts As New SyncSetting
        If txtProfileName.Text.Trim <> String.Empty Then setts.Name = txtProfileName.Text.Trim
        Settings.SyncSettings.Add(setts)
        lstProfiles.Items.Add(setts)
        lstProfiles.SelectedItem = setts
    End Sub

    Private Sub RemoveProfile()
        If ActiveSettings Is Nothing Then Exit Sub
        Settings.SyncSettings.Remove(ActiveSettings)
        lstProfiles.Items.Remove(ActiveSettings)
        If lstProfiles.Items.Count > 0 Then lstProfiles.SelectedIndex = 0 Else ShowProfile(Nothing)
    End Sub

    Private Sub RenameProfile()
        If ActiveSettings Is Nothing OrElse txtProfileName.Text.Trim = String.Empty Then Exit Sub
        ActiveSettings.Name = txtProfileName.Text.Trim
        ' Setting the item again makes the list show the new name.
        Loading = True
        lstProfiles.Items(lstProfiles.Items.IndexOf(ActiveSettings)) = ActiveSettings
        lstProfiles.SelectedItem = ActiveSettings
        Loading = False
    End Sub
#End Region

#Region "Files and Folders"
    ''' <summary>
    ''' The file list: its name, then whether it syncs once and where it goes instead of the working
    ''' folder.
    ''' </summary>
    Private Sub FillFiles()
        Dim cols As New List(Of dordaTo.Common.Settings.Column)
        cols.Add(New dordaTo.Common.Settings.Column With {.Text = "Name", .Width = 250})
        cols.Add(New dordaTo.Common.Settings.Column With {.Text = SyncOnceText, .Width = 80})
        cols.Add(New dordaTo.Common.Settings.Column With {.Text = PathOverrideText, .Width = 280})
        lstFiles = New ListView(VaultUtils, ActiveSettings, cols, Common.Enums.VaultEntityType.FILE)
        lstFiles.Name = "lstFiles"
        lstFiles.Loader = Loader
        pnlFiles.Controls.Clear()
        pnlFiles.Controls.Add(lstFiles)
        If ActiveSettings.Files.Count > 0 Then lstFiles.AddItems(ActiveSettings.Files.ToArray)
    End Sub

    Private Sub FillFolders()
        lstFolders.Items.Clear()
        For Each fldr As Autodesk.Connectivity.WebServices.Folder In ActiveSettings.Folders
            Dim item As New ListViewItem(fldr.FullName) With {.Tag = fldr}
            Dim ovr As FolderOverride = ActiveSettings.FolderOverrides.FirstOrDefault(Function(fo) fo.Folder.Id = fldr.Id)
            item.SubItems.Add(If(ovr Is Nothing, String.Empty, ovr.TargetFolder))
            lstFolders.Items.Add(item)
        Next
    End Sub

    Private Function CheckedFiles() As List(Of Autodesk.Connectivity.WebServices.File)
        Return (From item As ListViewItem In lstFiles.CheckedItems Select CType(CType(item.Tag, Common.Entitys.VaultEntity).Ent, Autodesk.Connectivity.WebServices.File)).ToList
    End Function

    Private Function CheckedFolders() As List(Of Autodesk.Connectivity.WebServices.Folder)
        Return (From item As ListViewItem In lstFolders.CheckedItems Select CType(item.Tag, Autodesk.Connectivity.WebServices.Folder)).ToList
    End Function

    ''' <summary>
    ''' Shows the vault's picker for one entity class and returns the ids of what was chosen.
    ''' </summary>
    Private Function SelectEntities(ByVal entClassId As String) As List(Of Long)
        ' Some Settings for the Dialog
        Dim selection = New Autodesk.DataManagement.Client.Framework.Vault.Forms.Settings.SelectEntitySettings
        selection.PersistenceKey = "CC_WFSync"
        selection.MultipleSelect = True
        selection.ActionableEntityClassIds.Add(entClassId)
        Dim res = Autodesk.DataManagement.Client.Framework.Vault.Forms.Library.SelectEntity(VaultUtils.Connection, selection)
        System.Windows.Forms.Application.DoEvents()
        If res Is Nothing Then Return New List(Of Long)
        Return (From sel In res.SelectedEntities Select sel.EntityIterationId).ToList
    End Function

    Private Sub AddFiles()
        For Each id As Long In SelectEntities("FILE")
            Dim fil As Autodesk.Connectivity.WebServices.File = VaultUtils.Connection.WebServiceManager.DocumentService.GetFileById(id)
            If Not ActiveSettings.Files.Any(Function(f) f.MasterId = fil.MasterId) Then ActiveSettings.Files.Add(fil)
        Next
        FillFiles()
    End Sub

    Private Sub RemoveFiles()
        For Each fil In CheckedFiles()
            ActiveSettings.Files.RemoveAll(Function(f) f.MasterId = fil.MasterId)
            ActiveSettings.SyncOnce.RemoveAll(Function(f) f.MasterId = fil.MasterId)
            ActiveSettings.FileOverrides.RemoveAll(Function(fo) fo.File.MasterId = fil.MasterId)
        Next
        FillFiles()
    End Sub

    ''' <summary>
    ''' Turns sync-once on for each checked file that does not have it, and off for each that does.
    ''' </summary>
    Private Sub SyncOnceChecked()
        For Each fil In CheckedFiles()
            If ActiveSettings.SyncOnce.RemoveAll(Function(f) f.MasterId = fil.MasterId) = 0 Then ActiveSettings.SyncOnce.Add(fil)
        Next
        FillFiles()
    End Sub

    Private Sub AddFolders()
        For Each id As Long In SelectEntities("FLDR")
            Dim fldr As Autodesk.Connectivity.WebServices.Folder = VaultUtils.Connection.WebServiceManager.DocumentService.GetFolderById(id)
            If Not ActiveSettings.Folders.Any(Function(f) f.Id = fldr.Id) Then ActiveSettings.Folders.Add(fldr)
        Next
        FillFolders()
    End Sub

    Private Sub RemoveFolders()
        For Each fldr In CheckedFolders()
            ActiveSettings.Folders.RemoveAll(Function(f) f.Id = fldr.Id)
            ActiveSettings.FolderOverrides.RemoveAll(Function(fo) fo.Folder.Id = fldr.Id)
        Next
        FillFolders()
    End Sub

    ''' <summary>
    ''' Sets the override box's folder as the target of each checked file and folder; an empty box
    ''' sends them back to their working folder.
    ''' </summary>
    Private Sub PathOverrideChecked()
        Dim target As String = txtPathOverride.Text.Trim
        For Each fil In CheckedFiles()
            ActiveSettings.FileOverrides.RemoveAll(Function(fo) fo.File.MasterId = fil.MasterId)
            If target <> String.Empty Then ActiveSettings.FileOverrides.Add(New FileOverride With {.File = fil, .TargetFolder = target})
        Next
        For Each fldr In CheckedFolders()
            ActiveSettings.FolderOverrides.RemoveAll(Function(fo) fo.Folder.Id = fldr.Id)
            If target <> String.Empty Then ActiveSettings.FolderOverrides.Add(New FolderOverride With {.Folder = fldr, .TargetFolder = target})
        Next
        FillFiles()
        FillFolders()
    End Sub
#End Region

#Region "Save"
    Private Shared Function ProfileXML(ByVal setts As SyncSetting) As String
        Dim writer As New IO.StringWriter
        Dim xs As New System.Xml.Serialization.XmlSerializer(GetType(SyncSetting))
        xs.Serialize(writer, setts)
        Return writer.ToString
    End Function

    ''' <summary>
    ''' A new or changed profile gets a higher LastConfigChangeID, so every computer syncs it again.
    ''' </summary>
    Private Sub Save()
        For Each setts As SyncSetting In Settings.SyncSettings
            Dim readXML As String = Nothing
            If Not ReadProfiles.TryGetValue(setts, readXML) OrElse readXML <> ProfileXML(setts) Then setts.LastConfigChangeID += 1
        Next
        Settings.SerializeToXML(Of Settings)(Settings, Loader.SettingsFile)
        DialogResult = DialogResult.OK
    End Sub
#End Region

End Class
