' A tab control that shows one tab page for each configured property-editing view of a Vault
' entity, and only for the views whose property conditions hold for that entity. The constructor
' finds the matching view list in the settings, adds the pages, selects the first one, activates
' plugins and builds only that page's view. Other pages build their views the first time they are
' selected. SaveViews collects every changed control value by property definition, writes the
' values through VaultUtils and makes the saved values the controls' new source values.
' CreateEditPropertiesForm places an unlocked copy in a modal form with save and cancel actions.
' Option Compare Text makes the string comparisons here ignore case.
Option Compare Text

Imports System.Drawing
Imports System.Windows.Forms

Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework
Imports Autodesk.DataManagement.Client.Framework.Vault
Imports Autodesk.DataManagement.Client.Framework.Vault.Settings
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Autodesk.DataManagement.Client.Framework.Forms
Imports Autodesk.DataManagement.Client.Framework.Forms.Library

Imports dordaTo.Common
Imports dordaTo.Common.Enums

Imports dordaTo.Vault.Common.Enums
Imports dordaTo.Vault.Common.Entitys
Imports dordaTo.Vault.Common.Settings.PE
Imports Microsoft.VisualBasic.CompilerServices

Namespace Controls.PE

Public Class PETabControl
    Inherits System.Windows.Forms.TabControl

#Region " Declarations "
#Region " Variables "
    ''' <summary>
    ''' Optional detail-tab context of the host. When it is set, SaveViews calls Refresh on it after
    ''' a real write.
    ''' </summary>
    Public PEContext As IDetailTabContext = Nothing

    Public PlugInDllLocalPath As String = String.Empty
    ''' <summary>
    ''' The page currently selected. The constructor sets it to the first page and TabPageActivate
    ''' updates it. It stays Nothing when no view passed its conditions.
    ''' </summary>
    Public PEActiveTab As PETabPage
    Public PEViews As New List(Of dordaTo.Common.Settings.PEView)

    ''' <summary>
    ''' Passed to each page's LockUnlockControls when that page's view is built.
    ''' </summary>
    Public Locked As Boolean
    Public VaultUtils As Utils
    Public Entity As VaultEntity
    Public PEMainViewName As String
    Public Settings As dordaTo.Vault.Common.Settings.PE.Settings
    Public SettingsXMLFullFileName As String

    ''' <summary>
    ''' Filled by LoadPlugins. PlugInsLoaded stops a second load, and UnloadPlugIns clears it so
    ''' plugins can load again.
    ''' </summary>
    Public PlugIns As New List(Of Object)
    Public PlugInsLoaded As Boolean = False
#End Region
#End Region

#Region " Events "
    ''' <summary>
    ''' Raised before and after a page builds its view, and only for the first build of that page.
    ''' </summary>
    Public Event OnPEViewCreate(ByRef page As PETabPage, ByVal BeforeOrAfter As BeforeOrAfter)
    ''' <summary>
    ''' Raised Before values are collected and After they are written, even when nothing changed. An
    ''' exception skips the After call.
    ''' </summary>
    Public Event OnPEViewSave(ByRef tabControl As PETabControl, ByVal BeforeOrAfter As BeforeOrAfter)
#End Region

#Region " New "
    ''' <summary>
    ''' The settings and entity decide which pages exist. Locked sets whether their controls are
    ''' editable, and peContext is only needed if the host should refresh after a save.
    ''' </summary>
    Public Sub New(ByVal vltUtils As Utils, ByVal vEnt As VaultEntity, ByVal mainViewName As String, ByVal sett As dordaTo.Vault.Common.Settings.PE.Settings, ByVal ctrlSize As System.Drawing.Size, ByVal plugInLocalPath As String, ByVal SettingsXML As String, ByVal locked As Boolean, Optional ByVal peContext As Autodesk.Connectivity.Explorer.Extensibility.IDetailTabContext = Nothing)
        MyBase.New()

        PEContext = peContext

        Me.Name = mainViewName
        Me.SettingsXMLFullFileName = SettingsXML

        Me.PlugInDllLocalPath = plugInLocalPath

        Me.Locked = locked
        Me.Size = ctrlSize
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right))

        Me.ImageList = New ImageList

        VaultUtils = vltUtils
        Entity = vEnt
        PEMainViewName = mainViewName
        Settings = sett

        ' First throws when no PETab has this name and entity type. Because of Option Compare
        ' Text, a name of "Main" also matches a tab called "MAIN".
        PEViews = (From tab In Settings.PETabs Where tab.Name = PEMainViewName AndAlso tab.EntityType = Entity.Type Select tab).First.PEViews

        For Each pev As dordaTo.Common.Settings.PEView In PEViews
            'check if view is to be shown
            If VaultUtils.ValidatePropertyConditions(Entity, pev.PropertyConditionLists) Then
                Dim tabPage As New PETabPage(Me, pev) With {.AutoScroll = True}
                Me.TabPages.Add(tabPage)
            End If
        Next

        'When having no Views Return 
        If Me.TabPages.Count = 0 Then
            Exit Sub
        End If

        ' The first page becomes the active one so that createView below has a target.
        If PEActiveTab Is Nothing Then
            Me.SelectedTab = Me.TabPages(0)
            PEActiveTab = CType(Me.SelectedTab, PETabPage)
        End If

        ' Plugins are activated before the first view is built. A plugin that subscribes to
        ' OnPEViewCreate in Activate therefore also receives the events for the first page.
        LoadPlugins()

        ' The handler is attached only after the first page is chosen. That initial choice is
        ' handled by the direct createView call below.
        AddHandler Me.SelectedIndexChanged, AddressOf Me.TabPageActivate

        createView()
    End Sub

    ''' <summary>
    ''' Runs at most once while PlugInsLoaded is False. A Nothing path skips loading, but an empty
    ''' string is still passed to GetPlugIns.
    ''' </summary>
    Private Sub LoadPlugins()
        If PlugInsLoaded = False Then
            If Not PlugInDllLocalPath Is Nothing Then
                PlugIns = dordaTo.Common.PlugInManager.GetPlugIns(PlugInDllLocalPath, "IiToolsVaultExplorerPEPlugIn", "dordaTo.Vault.Common.Controls.PE")

                ' The typed loop variable casts each loaded object, so an object that does not
                ' implement the interface raises InvalidCastException.
                For Each plugin As IiToolsVaultExplorerPEPlugIn In PlugIns
                    plugin.Activate(Me)
                Next

                PlugInsLoaded = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Calls DeActivate on each plugin, then empties the list and resets the flag.
    ''' </summary>
    Private Sub UnloadPlugIns()
        For Each plugin As IiToolsVaultExplorerPEPlugIn In PlugIns
            plugin.DeActivate()
        Next
        PlugIns.Clear()
        PlugInsLoaded = False
    End Sub

    ''' <summary>
    ''' Without arguments, this builds a centred form sized from Settings.EditPropertiesFormSize and
    ''' an editable copy of this control. It returns the Res set by the last action clicked. For
    ''' example, Save-and-stay that saves something sets True, and a later Cancel turns it back to
    ''' False. On an exception it shows the error and returns False.
    ''' </summary>
    Public Function CreateEditPropertiesForm(Optional ByVal frm As Form = Nothing, Optional ByVal PETabCtrl As PETabControl = Nothing) As Boolean

        Try
            Dim PEForm As Form = frm
            Dim PETab As PETabControl = PETabCtrl

            Dim Res As Boolean = False
            If PEForm Is Nothing Then
                PEForm = New Form
                PEForm.Size = Settings.EditPropertiesFormSize
                PEForm.StartPosition = FormStartPosition.CenterScreen
                PEForm.Text = " " & PEMainViewName
                PEForm.Icon = My.Resources.iproperty
            End If


            If PETab Is Nothing Then
                ' The copy gets this control's entity, settings and plugin path but is always
                ' unlocked. Its own constructor builds its pages and activates its own plugins.
                PETab = New PETabControl(VaultUtils, Entity, PEMainViewName, Settings, PEForm.Size, PlugInDllLocalPath, SettingsXMLFullFileName, False)
                PETab.Dock = System.Windows.Forms.DockStyle.Fill
            End If

            ' Inside the dialog, each page's edit entries are disabled and the save and cancel
            ' entries are shown.
            For Each tp As System.Windows.Forms.TabPage In PETab.TabPages
                If TypeOf tp Is PETabPage Then
                    Dim PETP As PETabPage = CType(tp, PETabPage)
                    PETP.MenuAndToolbar.EditConfiguration.Enabled = False
                    PETP.MenuAndToolbar.EditProperties.Enabled = False
                    PETP.MenuAndToolbar.EditConfigurationMenu.Enabled = False
                    PETP.MenuAndToolbar.EditPropertiesMenu.Enabled = False

                    PETP.MenuAndToolbar.SaveAndStay.Visible = True
                    PETP.MenuAndToolbar.SaveAndStayMenu.Visible = True


                    PETP.MenuAndToolbar.Cancel.Visible = True

                    PETP.MenuAndToolbar.SaveAndClose.Visible = True
                    PETP.MenuAndToolbar.SaveAndCloseMenu.Visible = True


                    PETP.MenuAndToolbar.CancelMenu.Visible = True

                    ' Save-and-edit is offered only for FILE entities, because it checks out and
                    ' opens the file.
                    PETP.MenuAndToolbar.SaveAndEdit.Visible = (Me.PEActiveTab.PEParentTabControl.Entity.Type = VaultEntityType.FILE)
                    PETP.MenuAndToolbar.SaveAndEditMenu.Visible = (Me.PEActiveTab.PEParentTabControl.Entity.Type = VaultEntityType.FILE)

                    ' Each toolbar button and its menu twin run the same handler body. Res comes
                    ' from SaveViews, so it is True only if a changed value was found and no
                    ' exception occurred.
                    AddHandler PETP.MenuAndToolbar.SaveAndClose.Click, Sub()
                                                                           Res = PETab.SaveViews()
                                                                           PEForm.Close()
                                                                       End Sub
                    AddHandler PETP.MenuAndToolbar.SaveAndCloseMenu.Click, Sub()
                                                                               Res = PETab.SaveViews()
                                                                               PEForm.Close()
                                                                           End Sub

                    ' Keeps the dialog open. The message and Res = True only follow when SaveViews
                    ' found changes.
                    AddHandler PETP.MenuAndToolbar.SaveAndStay.Click, Sub()

                                                                          If PETab.SaveViews() = True Then
                                                                              MsgBox("All changes saved", MsgBoxStyle.Information, "Save result")
                                                                              Res = True
                                                                          End If

                                                                      End Sub
                    AddHandler PETP.MenuAndToolbar.SaveAndStayMenu.Click, Sub()

                                                                              If PETab.SaveViews() = True Then
                                                                                  MsgBox("All changes saved", MsgBoxStyle.Information, "Save result")
                                                                                  Res = True
                                                                              End If

                                                                          End Sub

                    AddHandler PETP.MenuAndToolbar.SaveAndEditMenu.Click, Sub()
                                                                              Res = PETab.SaveViews()
                                                                              PEForm.Close()
                                                                              ' The file is opened only after the dialog closes,
                                                                              ' whatever the save returned.
                                                                              EditFile(Me.PEActiveTab.PEParentTabControl.Entity)
                                                                          End Sub
                    AddHandler PETP.MenuAndToolbar.SaveAndEdit.Click, Sub()
                                                                          Res = PETab.SaveViews()
                                                                          PEForm.Close()
                                                                          EditFile(Me.PEActiveTab.PEParentTabControl.Entity)
                                                                      End Sub

                    ' Cancel closes without saving and forces the result to False.
                    AddHandler PETP.MenuAndToolbar.Cancel.Click, Sub()
                                                                     Res = False
                                                                     PEForm.Close()
                                                                 End Sub
                    AddHandler PETP.MenuAndToolbar.CancelMenu.Click, Sub()
                                                                         Res = False
                                                                         PEForm.Close()
                                                                     End Sub
                End If
            Next


            PEForm.Controls.Add(PETab)
            ' ShowDialog blocks until one of the handlers above calls Close.
            PEForm.ShowDialog()
            ' A form made here ends with its dialog; an editor the caller passed in is taken out first.
            If frm Is Nothing Then
                PEForm.Controls.Remove(PETabCtrl)
                PEForm.Dispose()
            End If
            Return Res
        Catch ex As Exception
            ShowError(ex, Me.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Reads the file record and checks it out to this machine at the entity's physical path if it
    ''' is not already checked out. It then downloads the file and opens that path with its
    ''' associated program.
    ''' </summary>
    Private Sub EditFile(ByVal vEnt As VaultEntity)

        Dim vFile As File = VaultUtils.Connection.WebServiceManager.DocumentService.GetFileById(vEnt.ID)

        If vFile.CheckedOut = False Then
            vFile = VaultUtils.Connection.WebServiceManager.DocumentService.CheckoutFile(PEActiveTab.PEParentTabControl.Entity.ID, CheckoutFileOptions.None, System.Environment.MachineName, vEnt.PhysicalFullName, "", New ByteArray)
        End If
        VaultUtils.DownloadFile(vFile, Nothing, True, False)
        System.Diagnostics.Process.Start(vEnt.PhysicalFullName)
    End Sub

    ''' <summary>
    ''' With validateOnly, it only reports whether any control changed and writes nothing. It
    ''' returns False on any exception, after showing the error.
    ''' </summary>
    Public Function SaveViews(Optional ByVal validateOnly As Boolean = False) As Boolean
        Try
            ' Dictionary.Add throws when a key repeats. Two changed controls bound to the same
            ' property definition therefore make the whole save fail before anything is written.
            Dim propsValues As New Dictionary(Of PropDef, Object)  'Dictionary propdef to value
            Dim controlValues As New Dictionary(Of Object, Object)  'just for states

            RaiseEvent OnPEViewSave(Me, BeforeOrAfter.Before)
            For Each tp As System.Windows.Forms.TabPage In TabPages
                If TypeOf (tp) Is PETabPage Then
                    Dim pvt As PETabPage = CType(tp, PETabPage)
                    With pvt
                        ' Only the direct child controls of each page are inspected. Controls
                        ' nested inside other containers are not collected.
                        For Each c As Control In .Controls
                            ' The nested Select Case TypeOf chain works as a type dispatch.
                            ' Controls that match none of the five types are ignored.
                            Select Case TypeOf c Is PECheckBox
                                Case True
                                    Dim pevc As PECheckBox = CType(c, PECheckBox)
                                    If pevc.ValueHasChanged = True Then

                                        propsValues.Add(pevc.VaultProp.Def, pevc.Checked)
                                        controlValues.Add(pevc, pevc.Checked)

                                    End If
                                Case Else
                                    Select Case TypeOf c Is PEComboBox
                                        Case True
                                            Dim pevCb As PEComboBox = CType(c, PEComboBox)
                                            If pevCb.ValueHasChanged = True Then
                                                'should get converted to the value type! if property type is boolean an conversion issue !!
                                                Select Case pevCb.ValType
                                                    Case ValueType.BooleanType
                                                        propsValues.Add(pevCb.VaultProp.Def, Boolean.Parse(pevCb.Text))
                                                        controlValues.Add(pevCb, Boolean.Parse(pevCb.Text))
                                                    Case ValueType.DoubleType
                                                        propsValues.Add(pevCb.VaultProp.Def, Double.Parse(pevCb.Text))
                                                        controlValues.Add(pevCb, Double.Parse(pevCb.Text))
                                                    Case ValueType.StringType, ValueType.ListBox, ValueType.PickList
                                                        propsValues.Add(pevCb.VaultProp.Def, pevCb.Text)
                                                        controlValues.Add(pevCb, pevCb.Text)
                                                End Select

                                            End If
                                        Case Else
                                            Select Case TypeOf c Is PEDateTimePicker
                                                Case True
                                                    Dim pevdt As PEDateTimePicker = CType(c, PEDateTimePicker)
                                                    If pevdt.ValueHasChanged = True Then
                                                        propsValues.Add(pevdt.VaultProp.Def, pevdt.Value)
                                                        controlValues.Add(pevdt, pevdt.Value)
                                                    End If
                                                Case Else
                                                    Select Case TypeOf c Is PENumericUpDown
                                                        Case True
                                                            Dim pevNud As PENumericUpDown = CType(c, PENumericUpDown)
                                                            If pevNud.ValueHasChanged = True Then
                                                                propsValues.Add(pevNud.VaultProp.Def, pevNud.Value)
                                                                controlValues.Add(pevNud, pevNud.Value)
                                                            End If
                                                        Case Else
                                                            Select Case TypeOf c Is PETextBox
                                                                Case True
                                                                    Dim pevt As PETextBox = CType(c, PETextBox)
                                                                    If pevt.ValueHasChanged = True Then
                                                                        propsValues.Add(pevt.VaultProp.Def, pevt.Text)
                                                                        controlValues.Add(pevt, pevt.Text)
                                                                    End If
                                                                Case Else
                                                            End Select
                                                    End Select
                                            End Select
                                    End Select
                            End Select
                        Next
                    End With
                End If
            Next

            ' Nothing is written, and no source values are reset, when no value changed or only
            ' validation was asked for.
            If propsValues.Count > 0 Then
                If validateOnly = False Then
                    'property update
                    VaultUtils.SetPropertyValues(Entity, propsValues)

                    'update the value check state!
                    For Each entry As KeyValuePair(Of Object, Object) In controlValues
                        ' The key is typed as Object, so SourceValue is set by late binding. The
                        ' saved value becomes the control's new source value.
                        entry.Key.SourceValue = entry.Value
                    Next
                    ' Refreshes the host's detail view so it shows the written values.
                    If PEActiveTab.PEParentTabControl.PEContext Is Nothing = False Then
                        PEActiveTab.PEParentTabControl.PEContext.Refresh()
                    End If
                End If
            End If
            RaiseEvent OnPEViewSave(Me, BeforeOrAfter.After)
            ' True whenever at least one changed value was collected, even in validate-only mode.
            Return propsValues.Count > 0
        Catch ex As Exception
            ShowError(ex, Me.ToString)
            Return False
        End Try
    End Function
#End Region

#Region " Methods "
    ''' <summary>
    ''' Builds the active page's view, raises the create events around it and applies the lock
    ''' state. ViewCreated keeps a page from being built twice.
    ''' </summary>
    Private Sub createView()
        If PEActiveTab.ViewCreated = False Then

            RaiseEvent OnPEViewCreate(PEActiveTab, BeforeOrAfter.Before)

            PEActiveTab.CreateView()
            PEActiveTab.LockUnlockControls(Locked)

            RaiseEvent OnPEViewCreate(PEActiveTab, BeforeOrAfter.After)

            PEActiveTab.ViewCreated = True
        End If
    End Sub
#End Region

#Region "Tab page activation"

    ''' <summary>
    ''' Each newly selected PETabPage becomes the active tab, and its view is built on this first
    ''' visit.
    ''' </summary>
    Private Sub TabPageActivate(ByVal sender As Object, ByVal e As System.EventArgs)
        If TypeOf Me.SelectedTab Is PETabPage Then
            PEActiveTab = CType(Me.SelectedTab, PETabPage)
            createView()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' PlugInManager looks plugins up by this interface name. Activate receives the tab control, so
    ''' a plugin can subscribe to its events.
    ''' </summary>
    Public Interface IiToolsVaultExplorerPEPlugIn
        Sub Activate(ByRef control As PETabControl)

        Sub DeActivate()
    End Interface
End Class
End Namespace
