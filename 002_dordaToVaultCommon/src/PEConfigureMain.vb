' Hosts a window for designing property-edit layouts of a vault entity: the pages of a tab control
' mirror the views of one PETab inside the shared Settings object, and the labels on each page
' mirror that view's PEgui entries. The constructor either creates a new PETab or rebuilds pages
' and labels from an existing one, then routes the menu and toolbar clicks to
' ConfigButton_Clicked, which dispatches on the item's text. Clicking a label opens a properties
' window, and the add-control command opens a second helper window; both are tracked in fields and
' follow this form when it moves. On closing, Settings is either written back to the XML file or
' reloaded from it.
Option Compare Text
Imports dordaTo.Common
Imports dordaTo.Vault.Common.Entitys
Imports dordaTo.Vault.Common.Enums
Imports System.IO
Imports dordaTo.Common.Enums
Imports dordaTo.Common.PEControls
Imports dordaTo.Common.Settings
Imports dordaTo.Vault.Common.Controls.PE
Imports dordaTo.Vault.Common.Settings.PE

Public Class PEConfigureMain

#Region " Fields "
  ''' <summary>
  ''' The save path serializes Settings to this temp file first and then moves the result onto
  ''' currentXMLFileFullName.
  ''' </summary>
  Public SavedSettingsTempFullName As String = IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, "newSettings.Config")
  Public Settings As Settings.PE.Settings
  Public currentPETab As PETab
  Public currentPEView As PEView
  ''' <summary>
  ''' At most one properties window and one add-control window are tracked at a time; reopening
  ''' either closes the previous one, and Nothing means none is open.
  ''' </summary>
  Public currentPEConfigureControlProperties As PEConfigureControlProperties = Nothing
  Public currentPEConfigureUDP As PEConfigureUDP = Nothing
  Public currentTabControl As TabControl = Nothing
  Public currentEntity As VaultEntity
  Public currentXMLFileFullName As String
  Public VaultUtils As Utils
#End Region 'Fields

#Region " Methods "
  Public Sub New(ByVal vltUtils As Utils, ByVal vEnt As VaultEntity, ByRef sett As Settings.PE.Settings, ByVal xmlFileName As String, Optional ByVal MainViewName As String = Nothing)

    InitializeComponent()
    VaultUtils = vltUtils
    currentEntity = vEnt
    Settings = sett
    currentXMLFileFullName = xmlFileName

    ' A missing MainViewName starts a new configuration; otherwise it must name an existing PETab
    ' of the entity's type, because First throws when nothing matches.
    If MainViewName Is Nothing Then
      Dim newConfigName As String = InputBox("Enter name of new property edit configuration")
      ' An empty or cancelled input falls back to a timestamped name, so the new tab always has a
      ' name.
      If String.IsNullOrEmpty(newConfigName) Then
        newConfigName = "property edit config: " & Date.Now.ToString
      End If
      Me.Text = " " & newConfigName
      Dim newPETab As New PETab
      newPETab.EntityType = vEnt.Type
      newPETab.Name = newConfigName
      ' For custom entities, the entity is fetched by ID and its CustEntDefId is matched against
      ' VaultUtils.custEntDefs; First throws if either lookup finds nothing.
      If newPETab.EntityType = VaultEntityType.CUSTENT Then
        Dim vaultCustEnt As Autodesk.Connectivity.WebServices.CustEnt = (From ce As Autodesk.Connectivity.WebServices.CustEnt In VaultUtils.Connection.WebServiceManager.CustomEntityService.GetCustomEntitiesByIds(New Long() {vEnt.ID}) Select ce).First
        Dim vaultCustEntDef As Autodesk.Connectivity.WebServices.CustEntDef = (From ce As Autodesk.Connectivity.WebServices.CustEntDef In VaultUtils.custEntDefs Where ce.Id = vaultCustEnt.CustEntDefId Select ce).First
        newPETab.EntityTypeCustomID = vaultCustEntDef.Name
      End If
      ' The new PETab is added to Settings right away, so it is saved even if no pages are ever
      ' added.
      Settings.PETabs.Add(newPETab)
      currentPETab = newPETab
      ' A new configuration starts with no pages, so currentPEView stays Nothing until a tab is
      ' added.
      currentTabControl = New TabControl With {.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles), .Name = newConfigName}
    Else
      currentPETab = (From tb As PETab In Settings.PETabs Where tb.EntityType = vEnt.Type AndAlso tb.Name = MainViewName Select tb).First
      Me.Text = " " & MainViewName
      currentTabControl = New TabControl With {.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles), .Name = MainViewName}

      For Each pv As PEView In currentPETab.PEViews
        currentTabControl.TabPages.Add(pv.Name)
        For Each pgui As PEgui In pv.PEguis
          ' Each label is added to the page created just above, which is always the last page.
          Dim newLabel As New PEguiLabel(pgui, True)
          AddHandler newLabel.Click, AddressOf Label_MouseClick
          SetLabelProps(newLabel)
          currentTabControl.TabPages(currentTabControl.TabPages.Count - 1).Controls.Add(newLabel)
        Next
      Next
      currentTabControl.SelectedIndex = 0
      ' The selection handler is attached below, so the first tab's view is looked up here.
      TabPageActivate(currentTabControl, EventArgs.Empty)
    End If

    currentTabControl.ContextMenuStrip = MainMenu
    ' The tab control leaves a 25-pixel strip at the top; for a 600x400 form it is 592x348 at y
    ' 25, and its anchors let it grow with the form.
    currentTabControl.Size = New Size(Size.Width - 8, Size.Height - 52)
    currentTabControl.Location = New Point(0, 25)
    Controls.Add(currentTabControl)
    AddHandler currentTabControl.SelectedIndexChanged, AddressOf TabPageActivate

    ' These loops cast every item, so the menu may hold only ToolStripMenuItem entries and the
    ' toolbar only ToolStripButton entries.
    For Each mmi As ToolStripMenuItem In MainMenu.Items
      AddHandler mmi.Click, AddressOf ConfigButton_Clicked
    Next

    For Each tsb As ToolStripButton In MainToolbar.Items
      AddHandler tsb.Click, AddressOf ConfigButton_Clicked
    Next

  End Sub
  Public Sub SetLabelProps(ByRef pl As PEguiLabel)
    ' Only LABEL and NumericUpDown controls take their size and font from the stored label
    ' settings; other types keep the label's defaults.
    If pl.PEgui.Control.Type = ControlType.LABEL OrElse pl.PEgui.Control.Type = ControlType.NumericUpDown Then
      pl.Size = pl.PEgui.Label.Size
      pl.Font = New Font(pl.PEgui.Label.Font, pl.PEgui.Label.FontSize, pl.PEgui.Label.FontStyle)
    End If
  End Sub
  Public Sub Label_MouseClick(sender As Object, e As MouseEventArgs)
    If currentPEConfigureControlProperties IsNot Nothing Then
      currentPEConfigureControlProperties.Close()
      currentPEConfigureControlProperties = Nothing
    End If
    ' The clicked label is passed on, so edits in the properties window act on that label and its
    ' PEgui.
    currentPEConfigureControlProperties = New PEConfigureControlProperties(CType(sender, PEguiLabel), Me)
    currentPEConfigureControlProperties.Show(Me)
  End Sub

  Private Sub PEConfigureMain_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
    Try
      ' Yes writes the in-memory Settings to disk; No reloads the file, discarding unsaved
      ' changes.
      If MsgBox("Save changes?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
        Settings.SerializeToXML(Of Settings.PE.Settings)(Settings, SavedSettingsTempFullName)
        Misc.MoveFileToTargetFolder(SavedSettingsTempFullName, currentXMLFileFullName)
      Else
        Settings = Settings.DeserializeFromXML(Of Settings.PE.Settings)(currentXMLFileFullName)
      End If
      Me.Close()
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical)
    End Try
  End Sub
  Private Sub PEConfigureMain_Move(sender As Object, e As EventArgs) Handles Me.Move
    If currentPEConfigureControlProperties IsNot Nothing Then
      ' The properties window docks to the right and the add-control window to the left; at X 300,
      ' a 600-wide form puts them at X 900 and, for a 250-wide window, at X 50.
      currentPEConfigureControlProperties.Location = New Point(Location.X + Me.Width, Location.Y)
    End If
    If currentPEConfigureUDP IsNot Nothing Then
      currentPEConfigureUDP.Location = New Point(Location.X - currentPEConfigureUDP.Size.Width, Location.Y)
    End If
  End Sub
  Private Sub PEConfigure_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
    ' The stored size is reused as the size of the preview form.
    Settings.EditPropertiesFormSize = Me.Size
  End Sub
  Private Sub TabPageActivate(sender As Object, e As EventArgs)
    If currentTabControl.SelectedTab IsNot Nothing Then
      ' Views are found by the page's text, so page text and view name must stay identical; RENAME
      ' TAB updates both.
      currentPEView = (From pv As PEView In currentPETab.PEViews Where pv.Name = currentTabControl.SelectedTab.Text Select pv).First
    Else
      currentPEView = Nothing
    End If
  End Sub
  Private Sub ConfigButton_Clicked(sender As Object, e As EventArgs)
    Select Case True
      ' Dispatch compares the upper-cased start of the item's text, and the first matching case
      ' wins.
      Case sender.ToString.ToUpper.StartsWith("Add Custom Control".ToUpper)
        Dim controlName As String = InputBox("Enter name/text", "Enter name/text")
        If String.IsNullOrEmpty(controlName) Then
          Return
        End If
        Dim newPEgui As New PEgui
        newPEgui.Control.Name = controlName
        newPEgui.Label.Text = controlName
        newPEgui.Control.ValueType = dordaTo.Common.Enums.ValueType.StringType
        newPEgui.Control.Type = ControlType.LABEL
        ' A new control is placed at the form's centre; an 800x600 form gives (400, 300).
        newPEgui.Control.Location = New Point(Size.Width / 2, Size.Height / 2)
        Dim newPeguiLabel As New PEguiLabel(newPEgui, True)
        newPeguiLabel.Location = newPEgui.Control.Location
        ' This needs an active view and a selected tab, so on a new configuration a tab must be
        ' added first.
        currentPEView.PEguis.Add(newPEgui)
        AddHandler newPeguiLabel.Click, AddressOf Label_MouseClick
        currentTabControl.SelectedTab.Controls.Add(newPeguiLabel)
      Case sender.ToString.ToUpper.StartsWith("ADD TAB")
        Dim newPageName As String = InputBox("Enter new tab name")
        If newPageName IsNot Nothing AndAlso newPageName <> "" Then
          Dim NewTabPage As New TabPage(newPageName)
          NewTabPage.Name = newPageName
          Me.currentPEView = New PEView With {.Name = newPageName}
          ' Views for entities other than CO get a condition matching the entity's current
          ' category name.
          If Me.currentEntity.Type <> Enums.VaultEntityType.CO Then
            Dim categoryCondition As New PropertyConditionList
            categoryCondition.PropertyConditions.Add(New PropertyCondition With {.Name = "Category Name", .Value = Me.currentEntity.CategoryName})
            Me.currentPEView.PropertyConditionLists.Add(categoryCondition)
          End If
          Me.currentPETab.PEViews.Add(Me.currentPEView)
          ' Added after its view: the first page of a new configuration selects itself, and
          ' TabPageActivate then looks the view up by the page's text.
          Me.currentTabControl.TabPages.Add(NewTabPage)
          Me.currentTabControl.SelectedTab = NewTabPage
        End If
      Case sender.ToString.ToUpper.StartsWith("REMOVE TAB")
        If Me.currentTabControl.SelectedTab IsNot Nothing Then
          ' The view removed is the one tracked as current, which matches the selected page
          ' through TabPageActivate.
          Me.currentPETab.PEViews.Remove(Me.currentPEView)
          Me.currentTabControl.TabPages.Remove(Me.currentTabControl.SelectedTab)
          ' The page that takes the removed one's place is selected without always raising
          ' SelectedIndexChanged, so its view is looked up here.
          TabPageActivate(Me.currentTabControl, EventArgs.Empty)
        End If
      Case sender.ToString.ToUpper.StartsWith("RENAME TAB")
        Dim newPageName As String = InputBox("Enter new name for tab")
        If newPageName IsNot Nothing AndAlso newPageName <> "" Then
          ' The view and the page are renamed together so the name lookup in TabPageActivate keeps
          ' working.
          Me.currentPEView.Name = newPageName
          Me.currentTabControl.SelectedTab.Text = newPageName
          Me.currentTabControl.SelectedTab.Name = newPageName
        End If
      Case sender.ToString.ToUpper.StartsWith("ADD CONTROL")
        If Me.currentPEConfigureUDP IsNot Nothing Then
          Me.currentPEConfigureUDP.Close()
          Me.currentPEConfigureUDP = Nothing
        End If
        ' The helper window receives the entity type and this form, so it can reach the current
        ' view and tab.
        Me.currentPEConfigureUDP = New PEConfigureUDP(Me.currentEntity.Type, Me)
        Me.currentPEConfigureUDP.Show(Me)
      Case sender.ToString.ToUpper.StartsWith("REMOVE CONTROL")
        If Me.currentPEConfigureControlProperties IsNot Nothing Then
          ' The control removed is the one whose properties window is open; without that window
          ' this command does nothing.
          Me.currentPEView.PEguis.Remove(Me.currentPEConfigureControlProperties.PeguiLabel.PEgui)
          Me.currentTabControl.SelectedTab.Controls.Remove(Me.currentPEConfigureControlProperties.PeguiLabel)
          Me.currentPEConfigureControlProperties.Close()
          Me.currentPEConfigureControlProperties = Nothing
        End If
      Case sender.ToString.ToUpper.StartsWith("REGISTER CUSTOM")
        ' The list is rebuilt from scratch, so repeated registration never duplicates entries and
        ' always matches the loaded definitions.
        Settings.CustomEntitys.Clear()
        For Each ce As Autodesk.Connectivity.WebServices.CustEntDef In VaultUtils.custEntDefs
          Settings.CustomEntitys.Add(New Settings.CustomEntity() With {.DisplayName = ce.DispName, .InternalName = ce.Name})
        Next
        MsgBox("Number of custom objects registred for property management [restart vault explorer for any registrations to take effect]: " & Settings.CustomEntitys.Count, MsgBoxStyle.Information)
      Case sender.ToString.ToUpper.StartsWith("PREVIEW EDIT PROPERTIES")
        Dim previewForm As New Form With {.Size = Settings.EditPropertiesFormSize, .StartPosition = FormStartPosition.CenterParent}
        ' The preview is built by PETab name from the in-memory Settings, so it shows unsaved
        ' edits; page toolbars and menus are disabled to keep it read-only.
        Dim previewTabControl As New PETabControl(VaultUtils, Me.currentEntity, currentPETab.Name, Settings, previewForm.Size, Nothing, Nothing, False, Nothing)
        previewTabControl.Dock = DockStyle.Fill
        For Each page As PETabPage In previewTabControl.TabPages
          page.MainToolbar.Enabled = False
          page.MainMenu.Enabled = False
        Next
        previewForm.Controls.Add(previewTabControl)
        previewForm.ShowDialog()
        ' ShowDialog does not dispose the form when it closes, so it is disposed explicitly.
        previewForm.Dispose()
    End Select
  End Sub
#End Region 'Methods

End Class
