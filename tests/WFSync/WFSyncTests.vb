Imports WS = Autodesk.Connectivity.WebServices
Imports SWF = System.Windows.Forms

Namespace Global.dordaTo.Vault.Explorer.PlugIn.WFSync.Tests
    ''' <summary>What the host hands the plug-in: the signed-in connection.</summary>
    Friend Class HostApplication
        Implements Autodesk.Connectivity.Explorer.Extensibility.IApplication
        Public Sub New(con As Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.Connection)
            Connection = con
        End Sub
        ''' <summary>
        ''' Read-only and set only in the constructor; LogOn and the sync-once test each build a new
        ''' host around a fresh connection rather than changing this one.
        ''' </summary>
        Public ReadOnly Property Connection As Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.Connection Implements Autodesk.Connectivity.Explorer.Extensibility.IApplication.Connection
    End Class

    ''' <summary>
    ''' The plug-in's jobs through Main as the host joins it (start-up, log-on, its command), dialogs
    ''' answered as a user would, over a vault with users ann (group Design) and bob,
    ''' $/Designs/Bracket.ipt, $/Designs/Parts/Bolt.ipt and $/Std/Template.idw.
    ''' </summary>
    <Collection("WFSync")>
    Public Class WFSyncTests
        Private ReadOnly V As New VaultStandIn.StandInVault("localhost", "WFSync")
        ''' <summary>
        ''' A new folder under the temp directory with a GUID name per instance, so working folders,
        ''' sync state, script logs and sleeper copies of one test never meet another test's files
        ''' or leftovers.
        ''' </summary>
        Private ReadOnly Dir As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "t003", Guid.NewGuid().ToString("N"))).FullName
        ''' <summary>
        ''' The users' ids as the vault returns them; profiles and admin lists refer to users by
        ''' these ids as well as by name.
        ''' </summary>
        Private ReadOnly Ann, Bob As Long
        Private ReadOnly Bracket, Bolt, Template As WS.File

        ''' <summary>
        ''' The steps run in order: the config variable is set before any plug-in starts, and the
        ''' working root is set before the tests call Local.
        ''' </summary>
        Public Sub New()
            ' This computer's sync state goes to the user's application-data folder.
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", IO.Path.Combine(Dir, "config"))
            ' Local joins paths to this root, and the tests expect a synced vault file at the same
            ' relative path here: $/Designs/Bracket.ipt ends up as Designs/Bracket.ipt under it.
            V.WorkingRoot = IO.Path.Combine(Dir, "wf")
            Ann = V.AddUser("ann") : Bob = V.AddUser("bob")
            ' Only ann is in Design, so a profile that names just this group applies to ann but
            ' not to bob.
            V.AddGroup("Design", Ann)
            ' The Name property is what the plug-in's list view shows under a "Name" column, as
            ' the column test expects "Bracket.ipt" there.
            V.AddPropertyDefinition("FILE", "Name", "Name", WS.DataType.String, True)
            ' $/Scripts is where the Script helper puts the shell scripts that profiles run before
            ' and after a sync.
            V.AddFolder("$/Designs/Parts") : V.AddFolder("$/Std") : V.AddFolder("$/Scripts")
            ' Each file holds a single distinct byte; the tests only check whether a file was
            ' fetched and where it went, never what it contains.
            Bracket = V.AddFile("$/Designs", "Bracket.ipt", {1})
            Bolt = V.AddFile("$/Designs/Parts", "Bolt.ipt", {2})
            Template = V.AddFile("$/Std", "Template.idw", {3})
        End Sub

#Region "Helpers"
        ''' <summary>A profile for ann that syncs at every log-on, silently.</summary>
        Private Function Profile(name As String, ParamArray files() As WS.File) As SyncSetting
            ' SyncOnLogOnAlways makes the profile sync at each log-on whatever the stored sync
            ' state is. Suppressing the success dialog keeps a message box from stopping LogOn
            ' with no one to answer it; the script test turns it back on and answers the box.
            Dim p As New SyncSetting With {.Name = name, .SyncOnLogOn = True, .SyncOnLogOnAlways = True, .SupressSyncSuccessDialog = True}
            ' ann is the only user, so tests that clear Users or replace Users(0) leave the
            ' profile with no user or with bob alone.
            p.Users.Add(New User With {.Name = "ann", .ID = Ann})
            ' With no files given, for example Profile("P"), the profile has no file to sync,
            ' which the dialog tests rely on.
            p.Files.AddRange(files)
            Return p
        End Function

        ''' <summary>Starts the plug-in as the host does, with these settings (and sync state) in place, and logs the user on.</summary>
        Private Function LogOn(user As String, setts As Settings, Optional syncState As SettingsLocal = Nothing) As Main
            Dim app As New HostApplication(V.Connect(user))
            Dim plug As New Main
            ' OnStartup must come first, because SettingsFile and SettingsLocalFile are read from
            ' the plug-in only after it has started.
            plug.OnStartup(app)
            ' The settings go to the plug-in's own settings file before log-on, so the sync at
            ' log-on reads exactly these profiles. Any file an earlier log-on in the same test
            ' wrote there is replaced.
            setts.SerializeToXML(Of Settings)(setts, plug.SettingsFile)
            If syncState IsNot Nothing Then
                ' The sync-state file lives under the fresh config folder from the constructor,
                ' which may not exist yet, so its directory is created before writing.
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(plug.SettingsLocalFile))
                syncState.SerializeToXML(Of SettingsLocal)(syncState, plug.SettingsLocalFile)
            End If
            ' Log-on is where profiles with SyncOnLogOn run. The tests check files right after
            ' this returns, so the syncs must have finished by then.
            plug.OnLogOn(app)
            Return plug
        End Function

        ''' <summary>
        ''' With no profiles this gives empty settings, as the dialog tests start from.
        ''' </summary>
        Private Function Setts(ParamArray profiles() As SyncSetting) As Settings
            Dim s As New Settings
            s.SyncSettings.AddRange(profiles)
            Return s
        End Function

        ''' <summary>
        ''' Relative paths use "/" between names, as in "Designs/Bracket.ipt", so the path works as
        ''' written on Linux.
        ''' </summary>
        Private Function Local(path As String) As String
            Return IO.Path.Combine(V.WorkingRoot, path)
        End Function

        ''' <summary>A shell script in $/Scripts. Under Linux a fetched file starts only when executable: this
        ''' computer's copy is, and the fetch keeps that while it writes the vault's content.</summary>
        Private Function Script(name As String, body As String) As String
            ' Lines end in vbLf so that sh reads "#!/bin/sh" with no trailing carriage return; the
            ' body is the script's only other line.
            V.AddFile("$/Scripts", name, Text.Encoding.UTF8.GetBytes("#!/bin/sh" & vbLf & body & vbLf))
            IO.Directory.CreateDirectory(Local("Scripts"))
            ' An empty local file stands for this computer's copy; only its executable mode
            ' matters, since the sync writes the vault's content over it.
            IO.File.WriteAllText(Local("Scripts/" & name), "")
            ' WaitForExit makes sure the mode is set before a sync could run the script.
            Diagnostics.Process.Start("chmod", "+x " & Local("Scripts/" & name)).WaitForExit()
            ' The vault path is returned because profiles store scripts by vault path and the
            ' picker expects one.
            Return "$/Scripts/" & name
        End Function

        ''' <summary>Answers the next shown form of that name or type (several split by "|") from a timer, while the code
        ''' after this call shows it.</summary>
        Private Shared Sub Answer(name As String, answerIt As Action(Of Form))
            ' Tick fires on the UI thread and only while a message loop runs, such as the modal
            ' dialog the following call opens. Answer must therefore be called before the code
            ' that shows the form, never after it.
            Dim t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   ' A form counts when it is visible and either its Name or its
                                   ' type name equals one of the "|"-separated parts. For example,
                                   ' "MessageBoxForm|SyncSelection" matches whichever of the two
                                   ' opens first.
                                   Dim frm = Application.OpenForms.Cast(Of Form).ToList().FirstOrDefault(Function(f) f.Visible AndAlso (name.Split("|"c).Contains(f.Name) OrElse name.Split("|"c).Contains(f.GetType().Name)))
                                   If frm Is Nothing Then Exit Sub
                                   ' The timer is stopped before answerIt runs. Each Answer then
                                   ' handles exactly one form, even when answerIt opens further
                                   ' modal windows or sets up a nested Answer, as the
                                   ' users-and-groups test does.
                                   t.Stop() : t.Dispose()
                                   answerIt(frm)
                               End Sub
            t.Start()
        End Sub

        ''' <summary>Picks these entries in the stand-in's SelectEntity picker.</summary>
        Private Shared Sub Pick(ParamArray entries() As String)
            ' Like Answer, this must be set up before the click that opens the picker, for example
            ' Pick at 295 before cmdAddFiles at 296.
            Answer("SelectEntity", Sub(f)
                                       Dim lst = CType(f.Controls("Entities"), ListBox)
                                       ' The entries are vault paths and are added as given, so
                                       ' each must equal an item in the picker's list.
                                       For Each e In entries : lst.SelectedItems.Add(e) : Next
                                       ' Setting DialogResult on a modal form closes it, so the
                                       ' picker returns OK with these entries selected.
                                       f.DialogResult = DialogResult.OK
                                   End Sub)
        End Sub

        Private Shared Function Ctl(Of T As Control)(f As Form, name As String) As T
            ' The search includes nested controls. Single fails the test if the name matches no
            ' control or more than one, so a renamed or duplicated control shows up at once.
            Return CType(f.Controls.Find(name, True).Single(), T)
        End Function

        Private Shared Sub Click(f As Form, name As String)
            Ctl(Of Button)(f, name).PerformClick()
        End Sub

        Private Shared Function Item(lv As SWF.ListView, text As String) As ListViewItem
            ' Trim lets "True" match the " True" text the plug-in's list puts in a cell (see the
            ' column test), and Single fails on a missing or repeated item.
            Return lv.Items.Cast(Of ListViewItem).Single(Function(i) i.Text.Trim() = text)
        End Function

        ''' <summary>Runs the plug-in's one command, as the host's menu does.</summary>
        Private Shared Sub RunCommand(plug As Main)
            ' Single asserts that the plug-in offers exactly one command site with exactly one
            ' command, and that it sits on the Tools menu.
            Dim site = plug.CommandSites().Single()
            Assert.Equal(Autodesk.Connectivity.Explorer.Extensibility.CommandSiteLocation.ToolsMenu, site.Location)
            site.Commands.Single().Run()
        End Sub

        Private Shared Function Saved(plug As Main) As Settings
            ' Reads back the same settings file that LogOn wrote and the dialog's Save rewrote.
            Return New Settings().DeserializeFromXML(Of Settings)(plug.SettingsFile)
        End Function
#End Region

        <Fact> Public Sub HostStartsThePlugInWhichSyncsAtLogOnAndOffersItsCommand()
            ' The profile syncs at log-on, so Bracket is already under the working root before the
            ' command is run.
            Dim plug = LogOn("ann", Setts(Profile("P", Bracket)))
            Assert.True(IO.File.Exists(Local("Designs/Bracket.ipt")))

            Dim shown As String = Nothing
            Answer("SyncSelection", Sub(f)
                                        shown = Ctl(Of ListBox)(f, "lstProfiles").Items(0).ToString()
                                        ' Cancel closes the dialog without saving anything.
                                        Click(f, "cmdCancel")
                                    End Sub)
            RunCommand(plug)
            Assert.Equal("P", shown)
        End Sub

        <Fact> Public Sub SyncRunsScriptsBringsFilesAndFoldersRecordsAndReports()
            Dim log = IO.Path.Combine(Dir, "scripts.log")
            ' Each script appends "pre:…" or "post:…" to the log, with "after" if Bolt.ipt already
            ' exists under the folder override and "before" if not. The expected log thus shows
            ' the pre-script runs before files are fetched and the post-script after, and that the
            ' subfolder Parts lands in out/Parts.
            Dim check = "[ -f " & IO.Path.Combine(Dir, "out", "Parts", "Bolt.ipt") & " ] && echo {0}:after >> " & log & " || echo {0}:before >> " & log
            Dim p = Profile("P", Template)
            p.Users.Clear()
            ' With the user list cleared, the profile reaches ann only through her membership in
            ' Design.
            p.Groups.Add(New Group With {.Name = "Design", .ID = V.Connect("ann").WebServiceManager.AdminService.GetGroupByName("Design").Id})
            p.SupressSyncSuccessDialog = False
            ' The profile's change id is 3, and after the sync it is recorded as this computer's
            ' last sync id (checked at 282).
            p.LastConfigChangeID = 3
            p.ScriptPre.Path = Script("pre.sh", String.Format(check, "pre"))
            p.ScriptPost.Path = Script("post.sh", String.Format(check, "post"))
            ' The override sends Template.idw to the tpl folder instead of the working root.
            p.FileOverrides.Add(New FileOverride With {.File = Template, .TargetFolder = IO.Path.Combine(Dir, "tpl")})
            Dim designs = V.Connect("ann").WebServiceManager.DocumentService.GetFolderByPath("$/Designs")
            p.Folders.Add(designs)
            ' Files under $/Designs go to the out folder, so Bracket.ipt is found there and not
            ' under Designs in the working root (279).
            p.FolderOverrides.Add(New FolderOverride With {.Folder = designs, .TargetFolder = IO.Path.Combine(Dir, "out")})

            Dim report As String = Nothing
            ' The success report appears during OnLogOn, so its answer has to be in place before
            ' LogOn is called.
            Answer("MessageBoxForm", Sub(f)
                                         report = f.Text
                                         f.DialogResult = DialogResult.OK : f.Close()
                                     End Sub)
            Dim plug = LogOn("ann", Setts(p))

            Assert.Equal({"pre:before", "post:after"}, IO.File.ReadAllLines(log))
            Assert.True(IO.File.Exists(IO.Path.Combine(Dir, "tpl", "Template.idw")))
            Assert.True(IO.File.Exists(IO.Path.Combine(Dir, "out", "Bracket.ipt")))
            Assert.False(IO.File.Exists(Local("Designs/Bracket.ipt")))
            Assert.Equal("Working folder sync", report)
            ' Single: only the one profile that ran has a sync state stored.
            Dim state = New SettingsLocal().DeserializeFromXML(Of SettingsLocal)(plug.SettingsLocalFile).SyncStates.Single()
            Assert.Equal({"P", "3"}, {state.Name, state.LastSyncID.ToString()})
        End Sub

        <Fact> Public Sub SyncSelectionEditsProfilesFilesAndFoldersAndSavesThem()
            Dim plug = LogOn("ann", Setts())
            Dim ovr = IO.Path.Combine(Dir, "ovr")
            Answer("SyncSelection", Sub(f)
                                        Ctl(Of TextBox)(f, "txtProfileName").Text = "Tmp"
                                        Click(f, "cmdAddProfile")
                                        ' The profile added just before is removed again, so only
                                        ' "Parts", later renamed, is left to save.
                                        Click(f, "cmdRemoveProfile")
                                        Ctl(Of TextBox)(f, "txtProfileName").Text = "Parts"
                                        Click(f, "cmdAddProfile")
                                        Ctl(Of CheckBox)(f, "chkSyncOnLogOn").Checked = True
                                        Pick("$/Designs/Bracket.ipt", "$/Std/Template.idw")
                                        Click(f, "cmdAddFiles")
                                        Item(Ctl(Of ListView)(f, "lstFiles"), "Bracket.ipt").Checked = True
                                        ' The checked file is marked sync-once; the list then
                                        ' shows "True" for Bracket in the sync-once column.
                                        Click(f, "cmdSyncOnce")
                                        Item(Ctl(Of ListView)(f, "lstFiles"), "Template.idw").Checked = True
                                        Ctl(Of TextBox)(f, "txtPathOverride").Text = ovr
                                        ' The override is set to the folder in the text box; the
                                        ' list then shows it for Template and an empty cell for
                                        ' Bracket.
                                        Click(f, "cmdPathOverride")
                                        Dim lv = Ctl(Of ListView)(f, "lstFiles")
                                        ' Columns 1 and 2 are headed with the dialog's sync-once
                                        ' and path-override texts.
                                        Assert.Equal({SyncSelection.SyncOnceText, SyncSelection.PathOverrideText}, {lv.Columns(1).Text, lv.Columns(2).Text})
                                        Assert.Equal({"True", ""}, {Item(lv, "Bracket.ipt").SubItems(1).Text, Item(lv, "Bracket.ipt").SubItems(2).Text})
                                        Assert.Equal({"False", ovr}, {Item(lv, "Template.idw").SubItems(1).Text, Item(lv, "Template.idw").SubItems(2).Text})
                                        Pick("$/Designs/Parts")
                                        Click(f, "cmdAddFolders")
                                        Ctl(Of TextBox)(f, "txtProfileName").Text = "Designs"
                                        Click(f, "cmdRenameProfile")
                                        Click(f, "cmdSave")
                                    End Sub)
            RunCommand(plug)

            Dim p = Saved(plug).SyncSettings.Single()
            ' A profile created and saved once has change id 1; SyncOnLogOn comes from the
            ' checkbox ticked at 294.
            Assert.Equal({"Designs", "1", "True"}, {p.Name, p.LastConfigChangeID.ToString(), p.SyncOnLogOn.ToString()})
            Assert.Equal({"Bracket.ipt", "Template.idw"}, p.Files.Select(Function(x) x.Name))
            Assert.Equal(Bracket.MasterId, p.SyncOnce.Single().MasterId)
            Assert.Equal({"Template.idw", ovr}, {p.FileOverrides.Single().File.Name, p.FileOverrides.Single().TargetFolder})
            Assert.Equal("$/Designs/Parts", p.Folders.Single().FullName)

            ' Saving an unchanged profile keeps its change id; a changed one raises it.
            Answer("SyncSelection", Sub(f) Click(f, "cmdSave"))
            RunCommand(plug)
            ' Nothing changed in this Save, so the id stays at 1; the next Save changes a checkbox
            ' and raises it to 2.
            Assert.Equal(1, Saved(plug).SyncSettings.Single().LastConfigChangeID)
            Answer("SyncSelection", Sub(f)
                                        Ctl(Of CheckBox)(f, "chkSupressSyncSuccessDialog").Checked = True
                                        Click(f, "cmdSave")
                                    End Sub)
            RunCommand(plug)
            Assert.Equal(2, Saved(plug).SyncSettings.Single().LastConfigChangeID)
        End Sub

        <Fact> Public Sub SyncOnceAndPathOverrideColumnsBeforeAPropertyColumnLeaveItsValueInPlace()
            Dim p = Profile("P", Bracket)
            p.SyncOnce.Add(Bracket)
            Dim cols = {SyncSelection.SyncOnceText, SyncSelection.PathOverrideText, "Name"}.Select(Function(t) New dordaTo.Common.Settings.Column With {.Text = t}).ToList()
            ' The plug-in's own ListView, not the Windows Forms one, is built from the profile,
            ' the columns and the entity type, using the VaultUtils of a logged-on plug-in that
            ' has no profiles.
            Dim lv As New ListView(LogOn("ann", Setts()).VaultUtils, p, cols, Common.Enums.VaultEntityType.FILE)
            lv.AddItems({Bracket})
            ' The sync-once cell reads " True" with a leading space, the override cell is empty,
            ' and the Name value stays in the third column.
            Assert.Equal({" True", "", "Bracket.ipt"}, lv.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(x) x.Text))
        End Sub

        <Fact> Public Sub UserAndGroupsWritesAProfilesUsersAndGroupsAndTheAdminUsers()
            Dim plug = LogOn("ann", Setts(Profile("P")))
            Answer("SyncSelection", Sub(f)
                                        Answer("UserAndGroups", Sub(ug)
                                                                    Dim groups = Ctl(Of SWF.ListView)(ug, "lstGroups"), users = Ctl(Of SWF.ListView)(ug, "lstUsers")
                                                                    ' ann starts out checked because the profile lists
                                                                    ' her as its user.
                                                                    Assert.True(Item(users, "ann").Checked)
                                                                    Item(users, "ann").Checked = False
                                                                    Item(users, "bob").Checked = True
                                                                    Item(groups, "Design").Checked = True
                                                                    ' "Check users in group" checks the group's members.
                                                                    Item(groups, "Design").Selected = True
                                                                    groups.ContextMenuStrip.Items("mnuCheckUsersInGroup").PerformClick()
                                                                    ' This Answer was registered before the click at 356
                                                                    ' that opens the dialog; the next one is likewise
                                                                    ' registered before cmdAdminUsers.
                                                                    ug.Close()
                                                                End Sub)
                                        Click(f, "cmdUsersAndGroups")
                                        Answer("UserAndGroups", Sub(ug)
                                                                    ' The admin-user dialog lists no groups, only users.
                                                                    Assert.Equal(0, Ctl(Of SWF.ListView)(ug, "lstGroups").Items.Count)
                                                                    Item(Ctl(Of SWF.ListView)(ug, "lstUsers"), "bob").Checked = True
                                                                    ug.Close()
                                                                End Sub)
                                        Click(f, "cmdAdminUsers")
                                        Ctl(Of CheckBox)(f, "chkAdminMode").Checked = True
                                        Click(f, "cmdSave")
                                    End Sub)
            RunCommand(plug)

            Dim s = Saved(plug), p = s.SyncSettings.Single()
            ' bob comes first, being checked directly; ann comes back only through "Check users in
            ' group" on Design.
            Assert.Equal({"bob", "ann"}, p.Users.Select(Function(u) u.Name))
            Assert.Equal({"Design"}, p.Groups.Select(Function(g) g.Name))
            Assert.True(s.AdminMode)
            Assert.Equal({Bob}, s.AdminUsers.Select(Function(u) CLng(u.ID)))
        End Sub

        <Fact> Public Sub ScriptFormWithProcessesFormWritesTheScriptsBack()
            Dim pre = Script("pre.sh", "true")
            Dim plug = LogOn("ann", Setts(Profile("P")))
            Dim proc As String = Nothing
            Answer("SyncSelection", Sub(f)
                                        Answer("ScriptForm", Sub(sf)
                                                                 ' The picker opens from cmdBrowsePre, and the picked
                                                                 ' vault path becomes ScriptPre.Path (checked at
                                                                 ' 399).
                                                                 Pick(pre)
                                                                 Click(sf, "cmdBrowsePre")
                                                                 Ctl(Of NumericUpDown)(sf, "numScriptTimeoutPost").Value = 30
                                                                 Click(sf, "cmdAddProcessPre")
                                                                 ' The form is looked up right after the click
                                                                 ' returns, so the click must show ProcessesForm
                                                                 ' without blocking.
                                                                 Dim pf = Application.OpenForms("ProcessesForm")
                                                                 Dim lst = Ctl(Of ListBox)(pf, "lstProcesses")
                                                                 ' The first listed process is taken, whatever it is;
                                                                 ' its text is kept so it can be compared with the
                                                                 ' saved kill list.
                                                                 lst.SelectedIndex = 0
                                                                 proc = lst.SelectedItem.ToString()
                                                                 lst.ContextMenuStrip.Items("mnuAddToPre").PerformClick()
                                                                 Assert.Equal({proc}, Ctl(Of ListBox)(sf, "lstProcessesPre").Items.Cast(Of String))
                                                                 pf.Close() : sf.Close()
                                                             End Sub)
                                        Click(f, "cmdScripts")
                                        Click(f, "cmdSave")
                                    End Sub)
            RunCommand(plug)

            Dim p = Saved(plug).SyncSettings.Single()
            ' The pre-script's timeout is never set here, so the expected 10 is the value it gets
            ' by default; only the post timeout is changed to 30.
            Assert.Equal({pre, "10", "30"}, {p.ScriptPre.Path, p.ScriptPre.TimeOut.ToString(), p.ScriptPost.TimeOut.ToString()})
            Assert.Equal({proc}, p.ScriptPre.TimeOutKillProcesses.Select(Function(x) x.Name))
            Assert.Empty(p.ScriptPost.TimeOutKillProcesses)
        End Sub

        <Fact> Public Sub AProfileAppliesToItsUsersAndTheMembersOfItsGroupsOnly()
            Dim byGroup = Profile("ByGroup", Bolt), neither = Profile("Neither", Template)
            byGroup.Users.Clear()
            ' The group id is looked up through bob's connection; it is the same group ann belongs
            ' to.
            byGroup.Groups.Add(New Group With {.Name = "Design", .ID = V.Connect("bob").WebServiceManager.AdminService.GetGroupByName("Design").Id})
            ' This profile now names only bob, so ann's log-on must leave Template unfetched.
            neither.Users(0) = New User With {.Name = "bob", .ID = Bob}
            LogOn("ann", Setts(Profile("ByUser", Bracket), byGroup, neither))
            Assert.Equal({True, True, False}, {IO.File.Exists(Local("Designs/Bracket.ipt")), IO.File.Exists(Local("Designs/Parts/Bolt.ipt")), IO.File.Exists(Local("Std/Template.idw"))})
        End Sub

        <Fact> Public Sub AProfileSyncsAlwaysOrWhenChangedSinceThisComputersLastSync()
            Dim always = Profile("Always", Bracket), changed = Profile("Changed", Bolt), unchanged = Profile("Unchanged", Template)
            ' Always has change id 1 while its stored sync id is 2, yet it syncs because
            ' SyncOnLogOnAlways is still True.
            always.LastConfigChangeID = 1 : changed.LastConfigChangeID = 2 : unchanged.LastConfigChangeID = 2
            changed.SyncOnLogOnAlways = False : unchanged.SyncOnLogOnAlways = False
            Dim syncState As New SettingsLocal
            For Each p In {always, changed, unchanged}
                ' Changed gets stored id 1 against change id 2, so it has changed since the last
                ' sync and runs; Unchanged has 2 against 2 and does not.
                syncState.SyncStates.Add(New SyncState With {.Name = p.Name, .LastSyncID = If(p Is changed, 1, 2)})
            Next
            Dim off = Profile("Off", Template)
            ' With SyncOnLogOn off, this profile never fetches Template, so Template can only come
            ' from Unchanged, and it must not.
            off.SyncOnLogOn = False
            Dim plug = LogOn("ann", Setts(always, changed, unchanged, off), syncState)

            Assert.Equal({True, True, False}, {IO.File.Exists(Local("Designs/Bracket.ipt")), IO.File.Exists(Local("Designs/Parts/Bolt.ipt")), IO.File.Exists(Local("Std/Template.idw"))})
            Dim states = New SettingsLocal().DeserializeFromXML(Of SettingsLocal)(plug.SettingsLocalFile).SyncStates
            ' After it runs, Changed's stored id moves up to its change id, 2.
            Assert.Equal(2, states.Single(Function(s) s.Name = "Changed").LastSyncID)
        End Sub

        <Fact> Public Sub ASyncOnceFileComesOnlyAtThisComputersFirstSync()
            Dim p = Profile("P", Bracket, Bolt)
            p.SyncOnce.Add(Bracket)
            Dim plug = LogOn("ann", Setts(p))
            IO.File.Delete(Local("Designs/Bracket.ipt")) : IO.File.Delete(Local("Designs/Parts/Bolt.ipt"))

            Dim app As New HostApplication(V.Connect("ann"))
            ' The same plug-in logs off and on again with both local copies deleted. Only Bolt
            ' comes back, because Bracket is sync-once and has already been fetched by this
            ' computer.
            plug.OnLogOff(app) : plug.OnLogOn(app)
            Assert.Equal({False, True}, {IO.File.Exists(Local("Designs/Bracket.ipt")), IO.File.Exists(Local("Designs/Parts/Bolt.ipt"))})
        End Sub

        <Fact> Public Sub AScriptThatOverrunsItsTimeoutIsEndedThroughTheKillList()
            ' Mono names a native process by its full path: a copy of sleep under this test's folder is this
            ' test's own process.
            Dim sleeper = IO.Path.Combine(Dir, "wfsleeper")
            IO.File.Copy("/bin/sleep", sleeper)
            Diagnostics.Process.Start("chmod", "+x " & sleeper).WaitForExit()
            Dim p = Profile("P", Bracket)
            ' exec replaces the shell with the sleeper, so the script's process is the 30-second
            ' sleep, and a 1-second timeout is long overrun.
            p.ScriptPre = New Script With {.Path = Script("slow.sh", "exec " & sleeper & " 30"), .TimeOut = 1}
            ' The kill list holds the sleeper's full path, the name its process goes by.
            p.ScriptPre.TimeOutKillProcesses.Add(New Process With {.Name = sleeper})

            Dim watch = Diagnostics.Stopwatch.StartNew()
            LogOn("ann", Setts(p))
            ' At least the timeout passed, but far less than the sleeper's 30 seconds, so the wait
            ' was cut short.
            Assert.InRange(watch.Elapsed.TotalSeconds, 1, 20)
            Assert.Empty(Diagnostics.Process.GetProcessesByName(sleeper))
            ' The sync goes on after the pre-script is ended and still fetches Bracket.
            Assert.True(IO.File.Exists(Local("Designs/Bracket.ipt")))
        End Sub

        <Fact> Public Sub InAdminModeOnlyTheAdminUsersMayConfigure()
            Dim s = Setts(Profile("P"))
            s.AdminMode = True
            s.AdminUsers.Add(New User With {.Name = "ann", .ID = Ann})
            Dim opened As New List(Of String)
            For Each user In {"bob", "ann"}
                ' Each pass writes the same settings again and logs on as the next user.
                Dim plug = LogOn(user, s)
                ' Both outcomes are caught by one Answer: bob is expected to get a message box and
                ' ann the configuration dialog, and Cancel closes either.
                Answer("MessageBoxForm|SyncSelection", Sub(f)
                                                           opened.Add(user & ": " & f.GetType().Name)
                                                           f.DialogResult = DialogResult.Cancel : f.Close()
                                                       End Sub)
                RunCommand(plug)
            Next
            Assert.Equal({"bob: MessageBoxForm", "ann: SyncSelection"}, opened)
        End Sub
    End Class
End Namespace
