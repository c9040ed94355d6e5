Option Compare Text

Imports dordaTo.Common.Settings
Imports dordaTo.Common.Enums
Imports dordaTo.Vault.Common.Controls.Main
Imports dordaTo.Vault.Common.Controls.PE
Imports dordaTo.Vault.Common.Entitys
Imports dordaTo.Vault.Common.Enums
Imports dordaTo.Vault.Common.Forms
Imports dordaTo.Vault.Common.My
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault
Imports Autodesk.DataManagement.Client.Framework.Forms


Namespace Controls.PE


''' <summary>
''' A tab page that shows one PEView's property editors for the Vault entity held by the parent
''' PETabControl, with a toolbar and context menu for editing properties or the view configuration.
''' The constructor sets up the tab's own menu and toolbar, and CreateView builds the page.
''' CreateView clears earlier property controls and works out a lock state from the lifecycle
''' release flag and the entity's Locked flag. It then reads property definitions and values,
''' attaches missing definitions when unlocked, and builds controls in two passes: property editors
''' first, then images, labels and hyperlinks. Hyperlink clicks either download a vaulted file to
''' the temp folder or start the target directly.
''' </summary>
Public Class PETabPage
    Inherits System.Windows.Forms.TabPage
    Public PEParentTabControl As PETabControl
    Public PEView As PEView
    Public ViewCreated As Boolean = False
    ''' <summary>
    ''' Guards AddHandlers so the click handlers are attached only once for this instance; each tab
    ''' owns a separate PEMenusAndToolbars, so handlers are never shared between tabs.
    ''' </summary>
    Dim HandlersAdded As Boolean = False
    ''' <summary>
    ''' Each tab page gets its own menu and toolbar instance, so enabling or disabling them on one
    ''' tab leaves the other tabs alone.
    ''' </summary>
    Public MenuAndToolbar As New PEMenusAndToolbars
    Public MainMenu As ContextMenuStrip
    Public MainToolbar As ToolStrip
    Public Sub New(peTabControl As PETabControl, peView As PEView)

        PEParentTabControl = peTabControl
        Me.PEView = peView

        Me.Name = peView.Name
        Me.Text = peView.Name
        MenuAndToolbar.MainToolbar.Location = New Point(0, 2)
        ' Both configuration entries, on the toolbar and in the menu, are usable only when the
        ' parent's settings allow configuration editing.
        MenuAndToolbar.EditConfiguration.Enabled = PEParentTabControl.Settings.EnableConfiguration
        MenuAndToolbar.EditConfigurationMenu.Enabled = PEParentTabControl.Settings.EnableConfiguration
        MainToolbar = MenuAndToolbar.MainToolbar
        Me.Controls.Add(MainToolbar)

        MainMenu = MenuAndToolbar.MainMenu
        Me.ContextMenuStrip = MainMenu

        If HandlersAdded = False Then
            AddHandlers()
            HandlersAdded = True
        End If

    End Sub
    Private Sub AddHandlers()

        ' All four entries share one handler, which decides what to do from the clicked item's
        ' text rather than from which object raised the event.
        AddHandler MenuAndToolbar.EditProperties.Click, AddressOf Me.ContextMenuStripControl_Click
        AddHandler MenuAndToolbar.EditConfiguration.Click, AddressOf Me.ContextMenuStripControl_Click
        AddHandler MenuAndToolbar.EditPropertiesMenu.Click, AddressOf Me.ContextMenuStripControl_Click
        AddHandler MenuAndToolbar.EditConfigurationMenu.Click, AddressOf Me.ContextMenuStripControl_Click

    End Sub
    ''' <summary>
    ''' Dispatches on the upper-cased text of the sender; for a ToolStripItem, ToString returns its
    ''' Text, so any item whose caption starts with "Edit properties" or "Edit configuration"
    ''' matches, whatever its case.
    ''' </summary>
    Private Sub ContextMenuStripControl_Click(sender As Object, e As EventArgs)
        Select Case (True)
            Case sender.ToString.ToUpper.StartsWith("EDIT PROPERTIES")
                ' CreateEditPropertiesForm reports whether anything was changed; the context is
                ' refreshed only when there was an edit and a context exists.
                Dim edited As Boolean = PEParentTabControl.CreateEditPropertiesForm(Nothing, Nothing)

                'Refresh entity and form
                If PEParentTabControl.PEContext IsNot Nothing Then
                    If edited = True Then
                        PEParentTabControl.PEContext.Refresh()
                    End If
                End If
                Exit Select

            Case sender.ToString.ToUpper.StartsWith("EDIT CONFIGURATION")
                ' The configuration dialog gets the parent's utilities, entity, settings, settings
                ' file and main view name so it can edit the same configuration this tab control
                ' was built from.
                Dim configureForm As New PEConfigureMain(PEParentTabControl.VaultUtils, PEParentTabControl.Entity, PEParentTabControl.Settings, PEParentTabControl.SettingsXMLFullFileName, PEParentTabControl.PEMainViewName)

                ' Preselects the dialog tab whose text equals the parent's selected tab; First
                ' throws if currentPETab has no PEView with that name.
                For Each tb As System.Windows.Forms.TabPage In configureForm.currentTabControl.TabPages
                    If tb.Text = PEParentTabControl.SelectedTab.Text Then
                        configureForm.currentTabControl.SelectedTab = tb
                        configureForm.currentPEView = (From pv As PEView In configureForm.currentPETab.PEViews Where pv.Name = tb.Text Select pv).First
                        Exit For
                    End If
                Next
                configureForm.StartPosition = FormStartPosition.CenterScreen
                ' Shown modally; this handler does not rebuild the view after the dialog closes.
                configureForm.ShowDialog()

                Exit Select
        End Select
    End Sub
    ''' <summary>
    ''' Removes the generated property, label, link, picture and list-value controls while leaving
    ''' the toolbar in place; CreateView calls it first so that a rebuild never stacks new controls
    ''' on top of old ones.
    ''' </summary>
    Public Sub RemovePropertyControls()
        Dim ctrl As Control
        Dim ctrls As New List(Of Control)
        ' Matches are collected first and removed afterwards, because removing from Controls while
        ' enumerating it would break the For Each.
        For Each ctrl In MyBase.Controls
            Select Case (True)
                Case TypeOf ctrl Is PECheckBox
                    ctrls.Add(ctrl)
                Case TypeOf ctrl Is PEComboBox
                    ctrls.Add(ctrl)
                Case TypeOf ctrl Is PEDateTimePicker
                    ctrls.Add(ctrl)
                Case TypeOf ctrl Is PENumericUpDown
                    ctrls.Add(ctrl)
                Case TypeOf ctrl Is PETextBox
                    ctrls.Add(ctrl)
                Case TypeOf ctrl Is System.Windows.Forms.Label
                    ctrls.Add(ctrl)
                Case TypeOf ctrl Is System.Windows.Forms.LinkLabel
                    ctrls.Add(ctrl)
                Case TypeOf ctrl Is PictureBox
                    ctrls.Add(ctrl)
                Case TypeOf ctrl Is PEAddListValues
                    ctrls.Add(ctrl)
            End Select
        Next
        If ctrls.Count > 0 Then
            ctrls.ForEach(Sub(ct)
                              Me.Controls.Remove(ct)
                              ' Images are disposed explicitly; an image from Image.FromFile keeps
                              ' its file open until it is disposed.
                              If TypeOf ct Is PictureBox AndAlso DirectCast(ct, PictureBox).Image IsNot Nothing Then DirectCast(ct, PictureBox).Image.Dispose()
                              ct.Dispose()
                          End Sub)
        End If

    End Sub
    ''' <summary>
    ''' An editor is enabled only when the page is unlocked and its PEgui is not write-protected;
    ''' PEAddListValues follows the lock alone, and labels and pictures are not touched.
    ''' </summary>
    Public Sub LockUnlockControls(locked As Boolean)
        Dim ctrl As Control
        For Each ctrl In MyBase.Controls
            Select Case (True)
                Case TypeOf ctrl Is PECheckBox
                    ctrl.Enabled = Not locked AndAlso Not DirectCast(ctrl, PECheckBox).PEgui.Control.WriteProtect
                Case TypeOf ctrl Is PEComboBox
                    ctrl.Enabled = Not locked AndAlso Not DirectCast(ctrl, PEComboBox).PEgui.Control.WriteProtect
                Case TypeOf ctrl Is PEDateTimePicker
                    ctrl.Enabled = Not locked AndAlso Not DirectCast(ctrl, PEDateTimePicker).PEgui.Control.WriteProtect
                Case TypeOf ctrl Is PENumericUpDown
                    ctrl.Enabled = Not locked AndAlso Not DirectCast(ctrl, PENumericUpDown).PEgui.Control.WriteProtect
                Case TypeOf ctrl Is PETextBox
                    ctrl.Enabled = Not locked AndAlso Not DirectCast(ctrl, PETextBox).PEgui.Control.WriteProtect
                Case TypeOf ctrl Is PEAddListValues
                    ctrl.Enabled = Not locked
            End Select

        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the page from the PEView passed to the constructor.
    ''' </summary>
    Public Sub CreateView()
        CreateView(PEView)
    End Sub
    ''' <summary>
    ''' Fully rebuilds the page for the given view: it clears the old controls, works out the lock
    ''' state, loads property values and creates the controls.
    ''' </summary>
    Public Sub CreateView(peView As PEView)
        RemovePropertyControls()
        Dim locked As Boolean = False
        ' With LockRelease on, an entity whose lifecycle state has Consume set counts as locked;
        ' change orders are not checked here. The active tab's menu and toolbar follow the result.
        If PEParentTabControl.Settings.LockRelease = True Then
            Select Case PEParentTabControl.Entity.Type
                Case VaultEntityType.CUSTENT
                    If DirectCast(PEParentTabControl.Entity.Ent, CustEnt).LfCyc IsNot Nothing Then
                        locked = DirectCast(PEParentTabControl.Entity.Ent, CustEnt).LfCyc.Consume
                    End If
                Case VaultEntityType.FILE
                    If DirectCast(PEParentTabControl.Entity.Ent, File).FileLfCyc IsNot Nothing Then
                        locked = DirectCast(PEParentTabControl.Entity.Ent, File).FileLfCyc.Consume
                    End If
                Case VaultEntityType.FLDR
                    If DirectCast(PEParentTabControl.Entity.Ent, Folder).LfCyc IsNot Nothing Then
                        locked = DirectCast(PEParentTabControl.Entity.Ent, Folder).LfCyc.Consume
                    End If
                Case VaultEntityType.ITEM
                    If DirectCast(PEParentTabControl.Entity.Ent, Item).LfCyc IsNot Nothing Then
                        locked = DirectCast(PEParentTabControl.Entity.Ent, Item).LfCyc.Consume
                    End If
            End Select
            PEParentTabControl.PEActiveTab.MainMenu.Enabled = Not locked
            PEParentTabControl.PEActiveTab.MainToolbar.Enabled = Not locked
        End If

        ' Only when the release check did not lock the page, the entity's own Locked flag decides.
        ' For example, a released file with LockRelease on stays locked, and this block is
        ' skipped.
        If Not locked Then
            Select Case PEParentTabControl.Entity.Type
                Case VaultEntityType.CUSTENT
                    locked = DirectCast(PEParentTabControl.Entity.Ent, CustEnt).Locked
                Case VaultEntityType.FILE
                    locked = DirectCast(PEParentTabControl.Entity.Ent, File).Locked
                Case VaultEntityType.FLDR
                    locked = DirectCast(PEParentTabControl.Entity.Ent, Folder).Locked
                Case VaultEntityType.ITEM
                    locked = DirectCast(PEParentTabControl.Entity.Ent, Item).Locked
                Case VaultEntityType.CO
                    locked = DirectCast(PEParentTabControl.Entity.Ent, ChangeOrder).Locked
            End Select
            PEParentTabControl.PEActiveTab.MainMenu.Enabled = Not locked
            PEParentTabControl.PEActiveTab.MainToolbar.Enabled = Not locked
        End If
        ' The definitions for the entity type are narrowed to those whose display name equals a
        ' PEgui control name, so configured names must match Vault display names exactly.
        Dim propDefs As PropDef() = (From p In PEParentTabControl.VaultUtils(PEParentTabControl.Entity.Type) Where (From c In peView.PEguis Where c.Control.Name = p.DispName).Any).ToArray

        ' One call fetches the values of every matched definition for this single entity, using
        ' the enum name as the entity class id.
        Dim propInst = PEParentTabControl.VaultUtils.Connection.WebServiceManager.PropertyService.GetProperties(PEParentTabControl.Entity.Type.ToString, {PEParentTabControl.Entity.ID}, (From propDef As PropDef In propDefs Select propDef.Id).ToArray)

        If locked = False Then
            ' A definition with no returned property instance is not yet attached to the entity;
            ' such definitions are added only when the page is unlocked.
            Dim propDefsMissing As PropDef() = (From pd In propDefs
                                                Where Not (From pi In propInst Where pi.PropDefId = pd.Id).Any()).ToArray()
            If propDefsMissing.Count > 0 Then
                Try
                    ' For files, the entity id is moved to the latest file id and the values are
                    ' fetched again; other types keep the first result. Any failure is swallowed,
                    ' and the still-missing properties are then skipped in the loop below.
                    PEParentTabControl.VaultUtils.UpdatePropertyDefinitions({PEParentTabControl.Entity}, propDefsMissing, {})
                    If PEParentTabControl.Entity.Type = VaultEntityType.FILE Then
                        PEParentTabControl.Entity.ID = PEParentTabControl.VaultUtils.Connection.WebServiceManager.DocumentService.GetLatestFileIdsByIds({PEParentTabControl.Entity.ID}).First
                        propInst = PEParentTabControl.VaultUtils.Connection.WebServiceManager.PropertyService.GetProperties(PEParentTabControl.Entity.Type.ToString, {PEParentTabControl.Entity.ID}, (From propDef As PropDef In propDefs Select propDef.Id).ToArray)
                    End If
                Catch ex As Exception
                End Try
            End If
        End If


        ' Gives each control a tooltip when one is configured; the ToolTip is disposed together
        ' with its control so that rebuilds do not leak tooltip components.
        Dim setAttributes As Action(Of Control, PEgui) = New Action(Of Control, PEgui)(Sub(ctrl As Control, pg As PEgui)
                                                                                           If Not String.IsNullOrWhiteSpace(pg.Control.ToolTip) Then
                                                                                               Dim tip As New ToolTip
                                                                                               tip.SetToolTip(ctrl, pg.Control.ToolTip)
                                                                                               AddHandler ctrl.Disposed, Sub() tip.Dispose()
                                                                                           End If
                                                                                       End Sub)

        Dim setLabelAttributes As Action(Of System.Windows.Forms.Label, PEgui) = New Action(Of System.Windows.Forms.Label, PEgui)(Sub(lb As System.Windows.Forms.Label, pg As PEgui)
                                                                                                                                       ' A colour of zero keeps the default; any other
                                                                                                                                       ' value is read as a packed ARGB integer, for
                                                                                                                                       ' example -65536 gives opaque red.
                                                                                                                                       If pg.Label.Color <> 0 Then
                                                                                                                                           lb.ForeColor = Drawing.Color.FromArgb(pg.Label.Color)
                                                                                                                                       End If
                                                                                                                                   End Sub)

        ' First pass: one editor per PEgui that is bound to a property. Static elements are
        ' created in the second pass.
        For Each peg As PEgui In peView.PEguis

            'Special case in that this property doesn't have a propdef
            Select Case peg.Control.Type
                ' Labels and hyperlinks have no property definition and are skipped here.
                Case ControlType.LABEL,
                         ControlType.HYPERLINK

                Case Else
                    ' A PEgui without a matching definition, or whose definition returned no
                    ' value, produces no control.
                    Dim propDef As PropDef = (From p As PropDef In propDefs Where p.DispName = peg.Control.Name).FirstOrDefault
                    If propDef Is Nothing Then
                        Continue For
                    End If

                    If (From pi As PropInst In propInst Where pi.PropDefId = propDef.Id).Any = False Then
                        Continue For
                    End If


                    Dim vp As VaultProperty
                    Try
                        ' If the property wrapper cannot be built for this entity, the element is
                        ' silently left out.
                        vp = New VaultProperty(PEParentTabControl.VaultUtils, PEParentTabControl.Entity, peg, propInst)

                    Catch ex As Exception
                        Continue For
                    End Try

                    ' pc is typed Object, so pc.PEguiLabel below is resolved late-bound; control
                    ' types not listed here, such as IMAGE, leave pc Nothing.
                    Dim pc As Object = Nothing
                    Select Case peg.Control.Type
                        Case ControlType.CHECKBOX
                            pc = New PECheckBox(peg, vp)
                            Exit Select
                        Case ControlType.COMBOBOX
                            pc = New PEComboBox(peg, vp)
                            If peg.Control.DefaultValuesListLocked = False Then
                                ' When the combo's value list is not locked, a PEAddListValues
                                ' helper is added for it, before the combo itself.
                                Me.Controls.Add(New PEAddListValues(pc, PEParentTabControl.VaultUtils))
                            End If
                            Exit Select
                        Case ControlType.DATETIMEPICKER
                            ' If the date picker cannot be created, pc stays Nothing and the
                            ' property is not shown.
                            Try
                                pc = New PEDateTimePicker(peg, vp)
                            Catch ex As Exception
                            End Try

                            Exit Select
                        Case ControlType.NUMERICUPDOWN
                            pc = New PENumericUpDown(peg, vp)
                            Exit Select
                        Case ControlType.PICTUREBOX
                            pc = New PEPictureBox(peg, vp)
                            Exit Select
                        Case ControlType.TEXTBOX
                            pc = New PETextBox(peg, vp)
                            Exit Select
                    End Select


                    If pc IsNot Nothing Then
                        Me.Controls.Add(pc)
                        ' The editor's own caption label is added only when the PEgui marks its
                        ' label as visible.
                        If peg.Label.Visible = True Then Me.Controls.Add(pc.PEguiLabel)
                        setAttributes(pc, peg)
                    End If
            End Select


        Next


        ' Second pass: images, labels and hyperlinks, added after all the property editors.
        For Each peg As PEgui In peView.PEguis
            Select Case peg.Control.Type
                Case ControlType.IMAGE
                    Dim pbx As New PictureBox
                    pbx.Location = peg.Control.Location
                    pbx.Size = peg.Control.Size
                    ' LinkTarget is used as an image file path; a load failure is not caught here
                    ' and ends CreateView.
                    pbx.Image = Image.FromFile(peg.Control.LinkTarget)
                    pbx.SizeMode = PictureBoxSizeMode.Zoom
                    setAttributes(pbx, peg)
                    Me.Controls.Add(pbx)
                    Exit Select

                Case ControlType.LABEL
                    Dim lbl As New System.Windows.Forms.Label
                    ' The font is built from the configured family name, size and style.
                    lbl.Font = New Drawing.Font(peg.Label.Font, peg.Label.FontSize, peg.Label.FontStyle)
                    lbl.Location = peg.Control.Location
                    lbl.Text = peg.Label.Text
                    lbl.Size = peg.Label.Size
                    setAttributes(lbl, peg)
                    setLabelAttributes(lbl, peg)
                    Me.Controls.Add(lbl)
                    Exit Select

                Case ControlType.HYPERLINK

                    Dim linkLabel As New LinkLabel
                    linkLabel.Font = New Drawing.Font(peg.Label.Font, peg.Label.FontSize, peg.Label.FontStyle)
                    linkLabel.Location = peg.Control.Location
                    linkLabel.Text = peg.Label.Text
                    linkLabel.Size = peg.Label.Size
                    linkLabel.LinkBehavior = LinkBehavior.HoverUnderline
                    ' LinkTarget is either a literal target or the display name of a property; a
                    ' property match, which ignores case, replaces it with that property's current
                    ' value.
                    Dim linkTarget As String = peg.Control.LinkTarget
                    Dim pd As PropDef = (From p As PropDef In PEParentTabControl.VaultUtils.pDefs(PEParentTabControl.Entity.Type)
                                         Where p.DispName.ToUpper = linkTarget.ToUpper).FirstOrDefault
                    If pd IsNot Nothing Then
                        Dim pv = PEParentTabControl.VaultUtils.GetPropertyValue(PEParentTabControl.Entity, pd)
                        If pv IsNot Nothing Then
                            linkTarget = pv.ToString
                        End If
                    End If

                    ' A single link covering the whole label carries the resolved target to the
                    ' click handler.
                    linkLabel.Links.Add(New LinkLabel.Link With {.LinkData = linkTarget})
                    ' Without a configured tooltip, a non-blank resolved target becomes the
                    ' tooltip; the value is written back onto the PEgui, so it persists across
                    ' rebuilds.
                    If String.IsNullOrEmpty(peg.Control.ToolTip) Then
                        If Not String.IsNullOrWhiteSpace(linkTarget) Then
                            peg.Control.ToolTip = linkTarget
                        End If
                    End If

                    ' For property-driven links, the tooltip is always overwritten with the
                    ' resolved value, even when one was configured.
                    If pd IsNot Nothing Then
                        peg.Control.ToolTip = linkTarget
                    End If

                    setAttributes(linkLabel, peg)
                    ' A non-zero colour is applied to both the text and the link colour so that
                    ' the link does not keep the default blue.
                    If peg.Label.Color <> 0 Then
                        linkLabel.ForeColor = Drawing.Color.FromArgb(peg.Label.Color)
                        linkLabel.LinkColor = Drawing.Color.FromArgb(peg.Label.Color)
                    End If

                    AddHandler linkLabel.LinkClicked, AddressOf LinkLabel_LinkClicked

                    Me.Controls.Add(linkLabel)
            End Select


        Next
    End Sub

    ''' <summary>
    ''' Marks the clicked link as visited, then opens its target.
    ''' </summary>
    Private Sub LinkLabel_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        Dim linkLabel As LinkLabel = CType(sender, LinkLabel)
        linkLabel.Links(linkLabel.Links.IndexOf(e.Link)).Visited = True

        Dim target As String = CStr(e.Link.LinkData)
        If Not String.IsNullOrWhiteSpace(target) Then
            ' Targets starting with "$/" are treated as Vault paths; the latest version is looked
            ' up, and a result without a name counts as not found.
            If target.StartsWith("$/") Then
                Dim f As File = PEParentTabControl.VaultUtils.Connection.WebServiceManager.DocumentService.FindLatestFilesByPaths({target}).First
                If f IsNot Nothing AndAlso f.Name IsNot Nothing Then
                    ' The vaulted file is downloaded to the user's temp folder, and the local path
                    ' returned by DownloadFile becomes the target that is opened.
                    target = PEParentTabControl.VaultUtils.DownloadFile(f, My.Computer.FileSystem.SpecialDirectories.Temp, True, True)
                Else
                    MsgBox("Vaulted file not found " & target, MsgBoxStyle.Critical, "")
                    Return
                End If
            End If

            Try
                ' Process.Start hands the target to the shell, so URLs and local files open in
                ' their associated application; any failure is shown to the user instead of being
                ' thrown.
                System.Diagnostics.Process.Start(target)
            Catch ex As Exception
                MsgBox("Link error: " & ex.Message, MsgBoxStyle.Critical, "")
            End Try

        Else
            MsgBox("No target set for link", MsgBoxStyle.Critical)
        End If

    End Sub

End Class
End Namespace
