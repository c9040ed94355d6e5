Imports dordaTo.Common.PEControls
Imports dordaTo.Vault.Common.Controls.PE

Namespace Global.dordaTo.Vault.Common.Tests
    ''' <summary>
    ''' Tests in the VaultControls collection run one at a time under xUnit, so these tests, which
    ''' open forms, type into dialogs and read back files, never overlap with the other classes of
    ''' that collection.
    ''' </summary>
    <Collection("VaultControls")>
    Public Class ConfigureTests
        ''' <summary>
        ''' An instance of the property editor tests is kept for its Part and Sett helpers, so the
        ''' configuration window is tested against the same part and the same three-view
        ''' configuration the editor tests use.
        ''' </summary>
        Private ReadOnly Editor As New PropertyEditorTests
        ''' <summary>
        ''' Taken from Editor rather than created here, so the helpers on Editor and the steps in
        ''' this class work on one seed.
        ''' </summary>
        Private ReadOnly S As VaultControlsSeed = Editor.S
        Private ReadOnly Ui As New UiSteps

        Private Shared Function Act(Of T As Form)(todo As Action(Of T, ToolStrip, System.Windows.Forms.TabControl)) As Func(Of Form, Action)
            Return UiSteps.On(Of T)(Sub(f) todo(f, f.Controls.OfType(Of ToolStrip).FirstOrDefault(), f.Controls.OfType(Of System.Windows.Forms.TabControl).FirstOrDefault()))
        End Function

        ''' <summary>
        ''' Clicks a toolbar button of the configuration main window by its Name; the ToolStrip
        ''' indexer returns Nothing for an unknown name, so a misspelt name fails with a
        ''' NullReferenceException rather than a lookup error.
        ''' </summary>
        Private Shared Function Tool(name As String) As Func(Of Form, Action)
            Return Act(Of PEConfigureMain)(Sub(f, bar, tc) bar.Items(name).PerformClick())
        End Function

        ''' <summary>
        ''' Clicks the label with exactly the given text on the selected tab; First throws when no
        ''' such label is there, so a wrongly selected tab fails here.
        ''' </summary>
        Private Shared Sub ClickLabel(tc As System.Windows.Forms.TabControl, text As String)
            Dim lbl = tc.SelectedTab.Controls.OfType(Of PEguiLabel).First(Function(l) l.Text = text)
            ' OnClick is protected, so it is reached through reflection; a left single-click
            ' MouseEventArgs is passed so the handler gets mouse arguments like a real click.
            GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(lbl, {New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)})
        End Sub

        ''' <summary>
        ''' Reads back the configuration file the window wrote, so the assertions check what was
        ''' persisted rather than the objects still in memory.
        ''' </summary>
        Private Function Load(xml As String) As Settings.PE.Settings
            Return New Settings.PE.Settings().DeserializeFromXML(Of Settings.PE.Settings)(xml)
        End Function

        ''' <summary>
        ''' The steps run in the order the windows appear: add tab Extra and put Description on it,
        ''' rename it Extra2, add and then remove a custom control Note, retitle Description to
        ''' Desc, register custom objects, preview, remove the second tab, and close with Yes to
        ''' saving.
        ''' </summary>
        <Fact> Public Sub ExistingConfigurationIsEditedAndSavedOnClose()
            Dim f = Editor.Part()
            ' This one custom entity definition is what registration counts, giving the 1 in the
            ' expected message and the Machine entry in the saved file.
            S.V.AddCustomEntityDefinition("Machine")
            Dim xml = S.Local("pe.xml"), sett = Editor.Sett(Enums.VaultEntityType.FILE)
            ' No plug-in folder is given, and the final False is the same flag the read-only test
            ' passes as locked, which leaves the editor's toolbar and its EditConfiguration button
            ' enabled.
            Dim pe As New PETabControl(S.U, New Entitys.VaultEntity(S.U, f), "Edit", sett, New Size(700, 450), Nothing, xml, False)
            Dim preview As String() = Nothing, caption As String = Nothing, shown As String = Nothing
            Assert.Equal(0, Ui.Run(Sub() DirectCast(pe.TabPages(0), PETabPage).MainToolbar.Items("EditConfiguration").PerformClick(),
                Tool("AddTab"), UiSteps.Type("Extra"),
                Tool("AddControls"), UiSteps.On(Of PEConfigureUDP)(Sub(u)
                                                                      ' The property is picked in the list and double
                                                                      ' clicked through the protected OnMouseDoubleClick,
                                                                      ' which adds it to the current view; closing the
                                                                      ' picker hands the next step back to the main
                                                                      ' window.
                                                                      Dim lst = DirectCast(u.Controls("lstUDPs"), ListBox)
                                                                      lst.SelectedItem = "Description"
                                                                      GetType(Control).GetMethod("OnMouseDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(lst, {New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0)})
                                                                      u.Close()
                                                                  End Sub),
                Act(Of PEConfigureMain)(Sub(c, bar, tc) shown = tc.SelectedTab.Text & ": " & String.Join(", ", tc.SelectedTab.Controls.OfType(Of PEguiLabel).Select(Function(l) l.Text))),
                Tool("RenameTab"), UiSteps.Type("Extra2"),
                Tool("AddCustomControl"), UiSteps.Type("Note"),
                Act(Of PEConfigureMain)(Sub(c, bar, tc) ClickLabel(tc, "Description")),
                UiSteps.On(Of PEConfigureControlProperties)(Sub(p)
                                                                ' Find with True also searches nested containers,
                                                                ' and Single fails if the grid is missing or there
                                                                ' are two.
                                                                Dim grid = DirectCast(p.Controls.Find("grdLabel", True).Single(), PropertyGrid)
                                                                ' Setting Text through its property descriptor
                                                                ' changes the object the grid shows, but a change
                                                                ' made in code does not raise PropertyValueChanged,
                                                                ' so the event is raised by hand next.
                                                                ComponentModel.TypeDescriptor.GetProperties(grid.SelectedObject)("Text").SetValue(grid.SelectedObject, "Desc")
                                                                GetType(PropertyGrid).GetMethod("OnPropertyValueChanged", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(grid, {New PropertyValueChangedEventArgs(Nothing, "Description")})
                                                                ' The caption is read from the form's label after
                                                                ' the event, so "Desc" proves the handler copied the
                                                                ' grid value onto the label.
                                                                caption = p.PeguiLabel.Text
                                                            End Sub),
                Act(Of PEConfigureMain)(Sub(c, bar, tc) ClickLabel(tc, "Note")), Tool("RemoveControl"),
                Tool("RegisterCustomObj"), Ui.Answer(DialogResult.OK),
                Tool("EditProperties"), Function(p) If(Not p.Controls.OfType(Of PETabControl).Any(), Nothing,
                                                       Sub()
                                                           preview = p.Controls.OfType(Of PETabControl).Single().TabPages.Cast(Of TabPage).Select(Function(t) t.Text).ToArray()
                                                           p.Close()
                                                       End Sub),
                Act(Of PEConfigureMain)(Sub(c, bar, tc) tc.SelectedIndex = 1), Tool("RemoveTab"),
                UiSteps.On(Of PEConfigureMain)(Sub(c) c.Close()), Ui.Answer(DialogResult.Yes)))
            ' Read right after the property was added, while the new tab held only the Description
            ' label.
            Assert.Equal("Extra: Description", shown)
            Assert.Equal("Desc", caption)
            ' The preview was taken before More was removed, and it leaves out Drawings because
            ' that view's condition asks for category Drawing while the part is in category Part.
            Assert.Equal({"Main", "More", "Extra2"}, preview)
            ' The registration message counts the one Machine definition, and the save prompt
            ' comes last, on closing.
            Assert.Equal({"Number of custom objects registred for property management [restart vault explorer for any registrations to take effect]: 1", "Save changes?"}, Ui.Said)
            Dim saved = Load(xml)
            ' Drawings stays in the saved file although the preview hid it: its condition only
            ' decides whether it is shown.
            Assert.Equal({"Main", "Drawings", "Extra2"}, saved.PETabs.Single().PEViews.Select(Function(v) v.Name))
            Dim extra = saved.PETabs.Single().PEViews(2)
            ' The new view got a condition whose value is the edited part's category, Part.
            Assert.Equal("Part", extra.PropertyConditionLists.Single().PropertyConditions.Single().Value)
            ' Note was removed, so Description is the only control left, carrying the caption set
            ' in the property grid.
            Assert.Equal({"Description"}, extra.PEguis.Select(Function(g) g.Control.Name))
            Assert.Equal("Desc", extra.PEguis.Single().Label.Text)
            Assert.Equal("Machine", saved.CustomEntitys.Single().InternalName)
        End Sub

        ''' <summary>
        ''' Each rename, add and remove must act on the view behind the selected tab; the tab names
        ''' captured at the end must match the saved view names, and the first view keeps the name
        ''' First and the Note control it got while selected.
        ''' </summary>
        <Fact> Public Sub TabEditsActOnTheSelectedTabsView()
            Dim xml = S.Local("pe.xml"), cfg As New PEConfigureMain(S.U, New Entitys.VaultEntity(S.U, Editor.Part()), Editor.Sett(Enums.VaultEntityType.FILE), xml, "Edit")
            Dim tabs As String() = Nothing
            Assert.Equal(0, Ui.Run(Sub() cfg.ShowDialog(), Tool("RenameTab"), UiSteps.Type("First"), Tool("AddCustomControl"), UiSteps.Type("Note"),
                Tool("AddTab"), UiSteps.Type("Extra"), Act(Of PEConfigureMain)(Sub(c, bar, tc) tc.SelectedIndex = 1), Tool("RemoveTab"),
                Tool("RenameTab"), UiSteps.Type("Renamed"), Tool("RemoveTab"),
                Act(Of PEConfigureMain)(Sub(c, bar, tc) tabs = tc.TabPages.Cast(Of TabPage).Select(Function(t) t.Text).ToArray()),
                UiSteps.On(Of PEConfigureMain)(Sub(c) c.Close()), Ui.Answer(DialogResult.Yes)))
            Assert.Equal({"Save changes?"}, Ui.Said)
            Dim views = Load(xml).PETabs.Single().PEViews
            Assert.Equal(tabs, views.Select(Function(v) v.Name))
            ' Note was added while the first tab was selected, so it must be the last control of
            ' the first view.
            Assert.Equal({"First", "Note"}, {views(0).Name, views(0).PEguis.Last().Label.Text})
        End Sub

        <Fact> Public Sub AddedPropertyTakesItsValueType()
            ' The picker is built directly on the configuration window without showing either, and
            ' Using disposes both when done.
            Using cfg As New PEConfigureMain(S.U, New Entitys.VaultEntity(S.U, Editor.Part()), Editor.Sett(Enums.VaultEntityType.FILE), S.Local("pe.xml"), "Edit"), udp As New PEConfigureUDP(Enums.VaultEntityType.FILE, cfg)
                Dim lst = DirectCast(udp.Controls("lstUDPs"), ListBox)
                For Each name In {"Weight", "Checked", "Due", "Description"}
                    lst.SelectedItem = name
                    GetType(Control).GetMethod("OnMouseDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(lst, {New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0)})
                Next
                ' Main already holds nine controls from Sett, so Skip(9) leaves the four just
                ' added, each mapped from its property: Weight to DoubleType, Checked to
                ' BooleanType, Due to DateValue and Description to StringType.
                Assert.Equal({"DoubleType", "BooleanType", "DateValue", "StringType"}, cfg.currentPEView.PEguis.Skip(9).Select(Function(g) g.Control.ValueType.ToString()))
            End Using
        End Sub

        ''' <summary>
        ''' Opening the configuration for a custom entity whose type has no tab yet asks for a tab
        ''' name; answering No on close must leave both the window's configuration and the saved
        ''' file as they were.
        ''' </summary>
        <Fact> Public Sub NewConfigurationIsNamedAndDroppedOnNo()
            Dim defId = S.V.AddCustomEntityDefinition("Machine")
            Dim ce = S.U.Connection.WebServiceManager.CustomEntityService.AddCustomEntity(defId, "M1")
            ce = S.U.Connection.WebServiceManager.CustomEntityService.UpdateCustomEntityCategories({ce.Id}, {S.V.AddCategory("CUSTENT", "Machines")}).Single()
            Dim xml = S.Local("pe.xml"), sett = Editor.Sett(Enums.VaultEntityType.FILE)
            ' The original configuration is written first, so the file can be compared after the
            ' No answer.
            sett.SerializeToXML(Of Settings.PE.Settings)(sett, xml)
            Dim cfg As PEConfigureMain = Nothing
            ' Only the constructor runs here: it asks for the new tab's name, and Machines is
            ' typed in.
            Assert.Equal(0, Ui.Run(Sub() cfg = New PEConfigureMain(S.U, New Entitys.VaultEntity(S.U, ce), sett, xml), UiSteps.Type("Machines")))
            Dim added = sett.PETabs.Last()
            ' The new tab is appended with the typed name, the CUSTENT entity type and the
            ' definition name Machine as its custom id.
            Assert.Equal({"Machines", "CUSTENT", "Machine"}, {added.Name, added.EntityType.ToString(), added.EntityTypeCustomID})
            Assert.Equal(0, Ui.Run(Sub() cfg.ShowDialog(), Tool("AddTab"), UiSteps.Type("First"), UiSteps.On(Of PEConfigureMain)(Sub(c) c.Close()), Ui.Answer(DialogResult.No)))
            Assert.Equal({"Save changes?"}, Ui.Said)
            ' AddTab changed the new tab object in place, which is why First is still on it after
            ' No.
            Assert.Equal({"First"}, added.PEViews.Select(Function(v) v.Name))
            ' Yet the window's own configuration and the file hold only the Edit tab, so the new
            ' tab was dropped on No.
            Assert.Equal({"Edit"}, cfg.Settings.PETabs.Select(Function(t) t.Name))
            Assert.Equal({"Edit"}, Load(xml).PETabs.Select(Function(t) t.Name))
        End Sub
    End Class
End Namespace
