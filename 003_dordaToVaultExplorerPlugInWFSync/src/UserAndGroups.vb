''' <summary>
''' A dialog that lets the user pick which active Vault groups and users belong to a sync setting,
''' or, in admin mode, which users are admin users. It loads every group and user from the admin
''' service, drops inactive ones, and pre-checks each list item whose name is already stored in the
''' matching settings list. From then on, the ItemChecked handlers write each check or uncheck
''' straight into those same settings lists, so the caller's objects change while the dialog is
''' open. Context-menu commands check or uncheck all listed users that are members of the selected
''' group. Those commands work by raising the same ItemChecked handlers, so the settings change too.
''' </summary>
Public Class UserAndGroups

    Public VaultUtils As dordaTo.Vault.Common.Utils

    ''' <summary>
    ''' Active Setting
    ''' </summary>
    Dim ActiveSettings As dordaTo.Vault.Explorer.PlugIn.WFSync.SyncSetting = Nothing

    Dim ActiveAdminSetts As dordaTo.Vault.Explorer.PlugIn.WFSync.Settings = Nothing

    Public Sub New(ByRef _utils As dordaTo.Vault.Common.Utils, ByRef _activeSetts As dordaTo.Vault.Explorer.PlugIn.WFSync.SyncSetting, Optional ByVal IsAdmin As Boolean = False, Optional ByRef _adminSetts As dordaTo.Vault.Explorer.PlugIn.WFSync.Settings = Nothing)

        ' This call is required by the designer.
        Call InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        VaultUtils = _utils
        ActiveSettings = _activeSetts
        ' ActiveSettings is read here in admin mode as well, so a sync setting must be passed even
        ' when only admin users are edited.
        Me.Text = Me.Text & " - " & ActiveSettings.Name

        ' When IsAdmin is True, this must not be Nothing, because its AdminUsers list is read and
        ' changed below.
        ActiveAdminSetts = _adminSetts

        Dim AllGroups() As Autodesk.Connectivity.WebServices.Group = VaultUtils.Connection.WebServiceManager.AdminService.GetAllGroups()
        Dim AllUsers() As Autodesk.Connectivity.WebServices.User = VaultUtils.Connection.WebServiceManager.AdminService.GetAllUsers()

        ' Each Tag holds the Vault Id, which is later copied into the stored entries. Image index
        ' 0 marks groups and 1 marks users.
        Dim GroupListViewItems As List(Of ListViewItem) = (From g As Autodesk.Connectivity.WebServices.Group In AllGroups Where g.IsActive = True Select New ListViewItem(g.Name, 0) With {.Tag = g.Id}).ToList()

        Dim UserListViewItems As List(Of ListViewItem) = (From u As Autodesk.Connectivity.WebServices.User In AllUsers Where u.IsActive = True Select New ListViewItem(u.Name, 1) With {.Tag = u.Id}).ToList()

        'Now add the listviewitems
        If IsAdmin = False Then
            For Each item In GroupListViewItems
                ' Items are matched to stored settings by name only, not by Id. The Checked state
                ' is set before the handlers are attached, so this pre-checking does not change
                ' the settings.
                item.Checked = (From g As Group In ActiveSettings.Groups Where item.Text = g.Name).Any
                lstGroups.Items.Add(item)
            Next
        End If

        For Each item In UserListViewItems

            If IsAdmin = False Then
                item.Checked = (From u As User In ActiveSettings.Users Where item.Text = u.Name).Any
                lstUsers.Items.Add(item)
            Else
                item.Checked = (From u As User In ActiveAdminSetts.AdminUsers Where item.Text = u.Name).Any
                lstUsers.Items.Add(item)
            End If

        Next

        Dim CheckUncheckUserLVByGroup As ProcAsParam(Of Boolean) = Sub(check As Boolean)
                                                                       ' Only the first selected group is used. With no
                                                                       ' selection, the menu commands do nothing.
                                                                       If lstGroups.SelectedItems.Count = 0 OrElse lstGroups.SelectedItems(0) Is Nothing Then Exit Sub

                                                                       Dim SelGroup As ListViewItem = lstGroups.SelectedItems(0)

                                                                       ' The group is fetched again by its displayed name
                                                                       ' to get its Id for the member query. It is not
                                                                       ' taken from the item's Tag.
                                                                       Dim vaultGroup As Autodesk.Connectivity.WebServices.Group = VaultUtils.Connection.WebServiceManager.AdminService.GetGroupByName(SelGroup.Text)

                                                                       Dim MemberUsers() = VaultUtils.Connection.WebServiceManager.AdminService.GetMemberUsersByGroupId(vaultGroup.Id)

                                                                       For Each item As ListViewItem In lstUsers.Items
                                                                           ' Only users shown in the list can be affected, so
                                                                           ' inactive members are ignored. Each Checked change
                                                                           ' raises lstUsers.ItemChecked, which updates the
                                                                           ' stored user list.
                                                                           If (From u As Autodesk.Connectivity.WebServices.User In MemberUsers Where u.Name = item.Text).Any Then item.Checked = check
                                                                       Next

                                                                   End Sub

        AddHandler mnuCheckUsersInGroup.Click, Sub() CheckUncheckUserLVByGroup(True)
        AddHandler mnuUncheckUsersInGroup.Click, Sub() CheckUncheckUserLVByGroup(False)

        AddHandler lstGroups.ItemChecked, Sub(sender As Object, e As ItemCheckedEventArgs)
                                              If e.Item.Checked = True Then
                                                  ' Showing the list raises this event again for each
                                                  ' checked item, so a name already listed is not added.
                                                  If Not ActiveSettings.Groups.Any(Function(g1 As Group) g1.Name = e.Item.Text) Then ActiveSettings.Groups.Add(New Group() With {.Name = e.Item.Text, .ID = e.Item.Tag})
                                              Else
                                                  ' RemoveAll drops every entry with this name,
                                                  ' including any duplicates already in the settings.
                                                  ActiveSettings.Groups.RemoveAll(Function(g1 As Group) g1.Name = e.Item.Text)
                                              End If

                                          End Sub

        AddHandler lstUsers.ItemChecked, Sub(sender As Object, e As ItemCheckedEventArgs)
                                             If e.Item.Checked = True Then

                                                 If IsAdmin = True Then
                                                     If Not ActiveAdminSetts.AdminUsers.Any(Function(u As User) u.Name = e.Item.Text) Then ActiveAdminSetts.AdminUsers.Add(New User() With {.Name = e.Item.Text, .ID = e.Item.Tag})
                                                 Else
                                                     If Not ActiveSettings.Users.Any(Function(u As User) u.Name = e.Item.Text) Then ActiveSettings.Users.Add(New User() With {.Name = e.Item.Text, .ID = e.Item.Tag})
                                                 End If

                                             Else
                                                 If IsAdmin = True Then
                                                     ' Admin mode edits only AdminUsers and never touches
                                                     ' the sync setting's Users list.
                                                     ActiveAdminSetts.AdminUsers.RemoveAll(Function(u As User) u.Name = e.Item.Text)
                                                 Else
                                                     ActiveSettings.Users.RemoveAll(Function(u As User) u.Name = e.Item.Text)
                                                 End If
                                             End If
                                         End Sub

        ' In admin mode the group list was never filled, and disabling it keeps its group menu
        ' commands from selecting anything.
        If IsAdmin = True Then lstGroups.Enabled = False

    End Sub

End Class
