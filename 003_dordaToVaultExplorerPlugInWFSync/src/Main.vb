''' <summary>
''' The plug-in's start class: Vault Explorer creates it, calls it at start-up and log-on, and shows its
''' command. At log-on it reads the settings and brings each profile that applies to the user into the
''' working folders.
''' </summary>
Public Class Main
    Implements Autodesk.Connectivity.Explorer.Extensibility.IExplorerExtension

#Region "Variables"
    Public VaultUtils As Common.Utils = Nothing
    Public Settings As Settings = Nothing
    Public SettingsLocal As SettingsLocal = Nothing
    ''' <summary>
    ''' The profiles, an XML file beside the plug-in's assembly, shared by everyone who loads it.
    ''' </summary>
    Public SettingsFile As String = String.Empty
    ''' <summary>
    ''' This computer's sync state, an XML file in the user's application-data folder.
    ''' </summary>
    Public SettingsLocalFile As String = String.Empty
#End Region

#Region "Explorer Extension"
    Public Sub OnStartup(ByVal application As Autodesk.Connectivity.Explorer.Extensibility.IApplication) Implements Autodesk.Connectivity.Explorer.Extensibility.IExplorerExtension.OnStartup
        Dim asm As Reflection.Assembly = GetType(Main).Assembly
        SettingsFile = IO.Path.ChangeExtension(asm.Location, ".xml")
        SettingsLocalFile = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), asm.GetName.Name & ".xml")
    End Sub

    Public Sub OnLogOn(ByVal application As Autodesk.Connectivity.Explorer.Extensibility.IApplication) Implements Autodesk.Connectivity.Explorer.Extensibility.IExplorerExtension.OnLogOn
        VaultUtils = New Common.Utils(application)
        LoadSettings()
        Sync()
    End Sub

    Public Sub OnLogOff(ByVal application As Autodesk.Connectivity.Explorer.Extensibility.IApplication) Implements Autodesk.Connectivity.Explorer.Extensibility.IExplorerExtension.OnLogOff
        VaultUtils = Nothing
    End Sub

    Public Sub OnShutdown(ByVal application As Autodesk.Connectivity.Explorer.Extensibility.IApplication) Implements Autodesk.Connectivity.Explorer.Extensibility.IExplorerExtension.OnShutdown
    End Sub

    ''' <summary>
    ''' One command, in the Tools menu, that opens SyncSelection.
    ''' </summary>
    Public Function CommandSites() As IEnumerable(Of Autodesk.Connectivity.Explorer.Extensibility.CommandSite) Implements Autodesk.Connectivity.Explorer.Extensibility.IExplorerExtension.CommandSites
        Dim cmd As New Autodesk.Connectivity.Explorer.Extensibility.CommandItem("WFSync.Configure", "Working folder sync...")
        AddHandler cmd.Execute, AddressOf ConfigureCommand
        Dim site As New Autodesk.Connectivity.Explorer.Extensibility.CommandSite("WFSync.Tools", "Working folder sync")
        site.Location = Autodesk.Connectivity.Explorer.Extensibility.CommandSiteLocation.ToolsMenu
        site.AddCommand(cmd)
        Return New Autodesk.Connectivity.Explorer.Extensibility.CommandSite() {site}
    End Function
#End Region

#Region "Settings"
    Public Sub LoadSettings()
        Settings = New Settings
        If IO.File.Exists(SettingsFile) Then Settings = Settings.DeserializeFromXML(Of Settings)(SettingsFile)
        SettingsLocal = New SettingsLocal
        If IO.File.Exists(SettingsLocalFile) Then SettingsLocal = SettingsLocal.DeserializeFromXML(Of SettingsLocal)(SettingsLocalFile)
    End Sub

    Public Sub SaveSettingsLocal()
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(SettingsLocalFile))
        SettingsLocal.SerializeToXML(Of SettingsLocal)(SettingsLocal, SettingsLocalFile)
    End Sub
#End Region

#Region "Command"
    ''' <summary>
    ''' In admin mode only the admin users may open the configuration.
    ''' </summary>
    Private Sub ConfigureCommand(ByVal sender As Object, ByVal e As Autodesk.Connectivity.Explorer.Extensibility.CommandItemEventArgs)
        If Settings.AdminMode AndAlso Not Settings.AdminUsers.Any(Function(u As User) u.ID = VaultUtils.Connection.UserID) Then
            MsgBox("Only the admin users may configure the working folder sync.", MsgBoxStyle.Exclamation, "")
            Exit Sub
        End If

        Dim frm As New SyncSelection(Me)
        ' A dialog closed without saving leaves the file as it was, so its edits are dropped.
        If frm.ShowDialog() <> DialogResult.OK Then LoadSettings()
    End Sub
#End Region

#Region "Sync"
    ''' <summary>
    ''' A profile applies when its Users hold the logged-on user or its Groups hold a group the user
    ''' is a member of.
    ''' </summary>
    Public Function IsUsersSetting(ByVal setts As SyncSetting) As Boolean
        Dim userID As Long = VaultUtils.Connection.UserID
        If setts.Users.Any(Function(u As User) u.ID = userID) Then Return True
        For Each grp As Group In setts.Groups
            Dim members() As Autodesk.Connectivity.WebServices.User = VaultUtils.Connection.WebServiceManager.AdminService.GetMemberUsersByGroupId(grp.ID)
            If members IsNot Nothing AndAlso members.Any(Function(u) u.Id = userID) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Syncs each profile of the user that syncs on log-on, always or when its configuration changed
    ''' since this computer's last sync of it.
    ''' </summary>
    Public Sub Sync()
        For Each setts As SyncSetting In Settings.SyncSettings
            If Not IsUsersSetting(setts) OrElse Not setts.SyncOnLogOn Then Continue For

            Dim state As SyncState = SettingsLocal.SyncStates.FirstOrDefault(Function(s) s.Name = setts.Name)
            If state Is Nothing Then
                state = New SyncState With {.Name = setts.Name}
                SettingsLocal.SyncStates.Add(state)
            End If
            If Not setts.SyncOnLogOnAlways AndAlso setts.LastConfigChangeID <= state.LastSyncID Then Continue For

            RunScript(setts.ScriptPre)
            Dim count As Integer = SyncFiles(setts, state)
            RunScript(setts.ScriptPost)

            state.LastSyncID = setts.LastConfigChangeID
            SaveSettingsLocal()

            If Not setts.SupressSyncSuccessDialog Then MsgBox(count & " files synchronized (" & setts.Name & ").", MsgBoxStyle.Information, "Working folder sync")
        Next
    End Sub

    ''' <summary>
    ''' Brings the latest version of each file, and of each file in the folders and their sub-folders,
    ''' into its working folder or the override target. Returns the number of files brought.
    ''' </summary>
    Private Function SyncFiles(ByVal setts As SyncSetting, ByVal state As SyncState) As Integer
        Dim count As Integer = 0
        Dim docSvc = VaultUtils.Connection.WebServiceManager.DocumentService

        For Each fil As Autodesk.Connectivity.WebServices.File In setts.Files
            Dim target As String = Nothing
            Dim ovr As FileOverride = setts.FileOverrides.FirstOrDefault(Function(fo) fo.File.MasterId = fil.MasterId)
            If ovr IsNot Nothing Then target = ovr.TargetFolder
            If SyncFile(docSvc.GetLatestFileByMasterId(fil.MasterId), target, setts, state) Then count += 1
        Next

        For Each fldr As Autodesk.Connectivity.WebServices.Folder In setts.Folders
            Dim ovr As FolderOverride = setts.FolderOverrides.FirstOrDefault(Function(fo) fo.Folder.Id = fldr.Id)
            For Each vEnt As Common.Entitys.VaultEntity In VaultUtils.GetVaultedFiles(fldr, True)
                Dim target As String = Nothing
                ' A file of a sub-folder keeps its place below the override target, so "$/A/B/x.ipt" of
                ' folder "$/A" goes to "<target>/B".
                If ovr IsNot Nothing Then target = IO.Path.Combine(ovr.TargetFolder, vEnt.ParentFolder.FullName.Substring(fldr.FullName.Length).TrimStart("/"c))
                If SyncFile(CType(vEnt.Ent, Autodesk.Connectivity.WebServices.File), target, setts, state) Then count += 1
            Next
        Next
        Return count
    End Function

    ''' <summary>
    ''' A sync-once file is brought only while this computer has not synced it yet.
    ''' </summary>
    Private Function SyncFile(ByVal fil As Autodesk.Connectivity.WebServices.File, ByVal target As String, ByVal setts As SyncSetting, ByVal state As SyncState) As Boolean
        Dim once As Boolean = setts.SyncOnce.Any(Function(f) f.MasterId = fil.MasterId)
        If once AndAlso state.SyncOnce.Any(Function(f) f.MasterId = fil.MasterId) Then Return False

        VaultUtils.DownloadFile(fil, target, True, True)

        If once Then state.SyncOnce.Add(fil)
        Return True
    End Function

    ''' <summary>
    ''' Fetches the script from its vault path and starts it. When it has not finished after TimeOut
    ''' seconds, the kill list's processes are ended.
    ''' </summary>
    Private Sub RunScript(ByVal script As Script)
        If String.IsNullOrEmpty(script.Path) Then Exit Sub

        Dim docSvc = VaultUtils.Connection.WebServiceManager.DocumentService
        Dim fldr As Autodesk.Connectivity.WebServices.Folder = docSvc.GetFolderByPath(script.Path.Substring(0, script.Path.LastIndexOf("/")))
        Dim fileName As String = script.Path.Substring(script.Path.LastIndexOf("/") + 1)
        Dim fil As Autodesk.Connectivity.WebServices.File = docSvc.GetLatestFilesByFolderId(fldr.Id, False).First(Function(f) f.Name = fileName)

        ' The latest version is written over this computer's copy in its working folder.
        Dim localPath As String = VaultUtils.AcquireFilesLatest(fil, Autodesk.DataManagement.Client.Framework.Vault.Settings.AcquireFilesSettings.AcquisitionOption.Download).First.LocalPath.FullPath
        Dim proc As System.Diagnostics.Process = System.Diagnostics.Process.Start(localPath)
        If proc Is Nothing OrElse proc.WaitForExit(script.TimeOut * 1000) Then Exit Sub

        For Each kp As Process In script.TimeOutKillProcesses
            dordaTo.Common.Misc.ProcessKillAll(kp.Name)
        Next
    End Sub
#End Region

End Class
