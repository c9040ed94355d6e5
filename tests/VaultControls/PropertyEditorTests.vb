Imports dordaTo.Common.Enums
Imports dordaTo.Common.Settings
Imports dordaTo.Vault.Common.Controls.PE
Imports dordaTo.Vault.Common.Settings.PE

Namespace Global.dordaTo.Vault.Common.Tests
    ''' <summary>Activated by PETabControl.LoadPlugins; notes in the control's Tag each create and save event it hears.</summary>
    Public Class PEPlugIn
        Implements PETabControl.IiToolsVaultExplorerPEPlugIn
        ''' <summary>
        ''' The list is created and stored in Tag before the handlers are attached, so a test reads
        ''' every create and save event in the order raised; ByRef follows the interface's
        ''' signature.
        ''' </summary>
        Public Sub Activate(ByRef control As PETabControl) Implements PETabControl.IiToolsVaultExplorerPEPlugIn.Activate
            Dim heard As New List(Of String)
            control.Tag = heard
            ' Records the page name and the stage, e.g. "create Main Before", then "create Main
            ' After".
            AddHandler control.OnPEViewCreate, Sub(ByRef page As PETabPage, stage As BeforeOrAfter) heard.Add("create " & page.Name & " " & stage.ToString())
            AddHandler control.OnPEViewSave, Sub(ByRef tc As PETabControl, stage As BeforeOrAfter) heard.Add("save " & stage.ToString())
        End Sub
        ''' <summary>
        ''' Nothing to undo, as Activate only attached handlers and set Tag.
        ''' </summary>
        Public Sub DeActivate() Implements PETabControl.IiToolsVaultExplorerPEPlugIn.DeActivate
        End Sub
    End Class

    ''' <summary>
    ''' Runs one at a time with the other VaultControls classes, since these tests show forms and
    ''' write local files.
    ''' </summary>
    <Collection("VaultControls")>
    Public Class PropertyEditorTests
        ''' <summary>
        ''' Friend so the configuration tests can share this seed through their Editor field.
        ''' </summary>
        Friend ReadOnly S As New VaultControlsSeed
        Private ReadOnly Ui As New UiSteps

        ''' <summary>
        ''' Builds one control definition at x 140 and the given y; its Name is the property it
        ''' edits and also its label text, and StringType is the value type unless another is
        ''' passed.
        ''' </summary>
        Shared Function G(type As ControlType, name As String, y As Integer, Optional valueType As ValueType = ValueType.StringType) As PEgui
            Dim pg As New PEgui
            pg.Control.Type = type : pg.Control.Name = name : pg.Control.Location = New Point(140, y) : pg.Control.ValueType = valueType
            pg.Label.Text = name
            Return pg
        End Function

        ''' <summary>A configuration "Edit" for the entity type: views Main and More, and Drawings for drawings only.</summary>
        Function Sett(type As Enums.VaultEntityType) As Settings.PE.Settings
            ' Main holds one control of each type; the indexes used below are 1 Material, 3
            ' Weight, 7 Drawing and 8 Logo.
            Dim main As New PEView With {.Name = "Main"}
            main.PEguis.AddRange({G(ControlType.TextBox, "Part Number", 40), G(ControlType.ComboBox, "Material", 70, ValueType.PickList),
                                  G(ControlType.CheckBox, "Checked", 100), G(ControlType.NumericUpDown, "Weight", 130),
                                  G(ControlType.DateTimePicker, "Due", 160), G(ControlType.PictureBox, "Thumbnail", 190), G(ControlType.Label, "Header", 10),
                                  G(ControlType.Hyperlink, "Drawing", 260), G(ControlType.Image, "Logo", 290)})
            ' Unlocking Material's list gives its combo box an add-value button, the one
            ' PEAddListValues the editor test looks for.
            main.PEguis(1).Control.DefaultValuesListLocked = False
            ' The hyperlink takes its target from the Drawing property, which Part sets to the
            ' drawing's vault path.
            main.PEguis(7).Control.LinkTarget = "Drawing"
            Dim logo = S.Local("logo.png")
            Using bmp As New Bitmap(8, 8) : bmp.Save(logo) : End Using
            ' The image control is pointed at a local file, so an 8 by 8 bitmap is written there
            ' first for it to load.
            main.PEguis(8).Control.LinkTarget = logo
            Dim more As New PEView With {.Name = "More"}
            more.PEguis.Add(G(ControlType.TextBox, "Description", 40))
            ' Drawings is shown only when Category Name is Drawing; Part puts the file in category
            ' Part, so the editor shows Main and More while the configuration keeps all three.
            Dim drawings As New PEView With {.Name = "Drawings", .PropertyConditionLists = VaultSeed.Condition("Category Name", "Drawing")}
            drawings.PEguis.Add(G(ControlType.TextBox, "Description", 40))
            ' The single tab is named Edit, the name every test passes to the editor, and bound to
            ' the given entity type.
            Dim t As New PETab With {.Name = "Edit", .EntityType = type}
            t.PEViews.AddRange({main, more, drawings})
            Return New Settings.PE.Settings With {.PETabs = New List(Of PETab) From {t}}
        End Function

        ''' <summary>A part A.ipt in category Part with a value for each control, and its drawing A.idw.</summary>
        Function Part() As Autodesk.Connectivity.WebServices.File
            Dim f = S.File("$/D/A.ipt", "P-1")
            ' The drawing only has to exist so the Drawing property can point at it.
            S.File("$/D/A.idw")
            Dim cat = S.V.AddCategory("FILE", "Part")
            ' UpdateFileCategories returns the new version, so f is replaced and its Id is the
            ' current one when the properties are set.
            f = S.U.Connection.WebServiceManager.DocumentServiceExtensions.UpdateFileCategories({f.MasterId}, {cat}, "").Single()
            Dim png As New IO.MemoryStream
            Using bmp As New Bitmap(8, 8) : bmp.Save(png, Imaging.ImageFormat.Png) : End Using
            ' One value for each property a control of Main or More reads; Part Number was already
            ' set when the file was created.
            Dim values As New Dictionary(Of String, Object) From {{"Material", "Steel"}, {"Checked", True}, {"Weight", 2.5}, {"Due", New Date(2026, 5, 1)}, {"Thumbnail", png.ToArray()}, {"Drawing", "$/D/A.idw"}, {"Description", "Bolt"}}
            For Each v In values
                S.V.SetProperty("FILE", f.Id, v.Key, v.Value)
            Next
            Return f
        End Function

        ''' <summary>
        ''' Reads from the latest version by master id, because a save creates a new version and
        ''' f.Id keeps pointing at the old one.
        ''' </summary>
        Function Latest(f As Autodesk.Connectivity.WebServices.File, name As String) As Object
            Return S.V.GetProperty("FILE", S.Latest(f.MasterId).Id, name)
        End Function

        ''' <summary>
        ''' Only direct children of the page are searched; First throws when no control has that
        ''' name.
        ''' </summary>
        Shared Function Ctl(Of T As Control)(page As TabPage, name As String) As T
            Return page.Controls.OfType(Of T).First(Function(c) c.Name = name)
        End Function

        ''' <summary>A managed program that writes "ran" to the given file: built with Reflection.Emit, as no VB compiler runs here.</summary>
        Shared Function Program(marker As String) As Byte()
            ' The assembly is saved into the marker's folder, so Hello.exe is written there and
            ' then read back as bytes.
            Dim folder = IO.Path.GetDirectoryName(marker)
            Dim asm = AppDomain.CurrentDomain.DefineDynamicAssembly(New Reflection.AssemblyName("Hello"), Reflection.Emit.AssemblyBuilderAccess.Save, folder)
            Dim type = asm.DefineDynamicModule("Hello", "Hello.exe").DefineType("Hello", Reflection.TypeAttributes.Public)
            Dim main = type.DefineMethod("Main", Reflection.MethodAttributes.Public Or Reflection.MethodAttributes.Static)
            Dim il = main.GetILGenerator()
            ' Main pushes the marker path and "ran" and calls File.WriteAllText(String, String);
            ' that returns nothing, so the stack is empty at Ret.
            il.Emit(Reflection.Emit.OpCodes.Ldstr, marker) : il.Emit(Reflection.Emit.OpCodes.Ldstr, "ran")
            il.Emit(Reflection.Emit.OpCodes.Call, GetType(IO.File).GetMethod("WriteAllText", {GetType(String), GetType(String)}))
            il.Emit(Reflection.Emit.OpCodes.Ret)
            ' CreateType has to run before Save, and SetEntryPoint makes Main the start of the
            ' exe.
            type.CreateType() : asm.SetEntryPoint(main) : asm.Save("Hello.exe")
            Return IO.File.ReadAllBytes(IO.Path.Combine(folder, "Hello.exe"))
        End Function

        <Fact> Public Sub FileEditorShowsItsViewsBindsTheVaultAndSaves()
            Dim f = Part()
            ' Uploads the program and repoints Drawing at it, so the hyperlink click later
            ' downloads and runs it, and ran.txt shows it ran.
            S.V.AddFile("$/D", "Hello.exe", Program(S.Local("ran.txt")))
            S.V.SetProperty("FILE", f.Id, "Drawing", "$/D/Hello.exe")
            ' The plug-in folder loads PEPlugIn, whose list of heard events is read from Tag
            ' below.
            Dim pe As New PETabControl(S.U, New Entitys.VaultEntity(S.U, f), "Edit", Sett(Enums.VaultEntityType.FILE), New Size(700, 450), S.PlugInFolder(), S.Local("pe.xml"), False)
            Using frm As New Form With {.Size = New Size(720, 480)}
                frm.Controls.Add(pe) : frm.Show() : VaultControlsSeed.Pump()
                ' Drawings is absent because its condition fails for category Part.
                Assert.Equal({"Main", "More"}, pe.TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
                Dim main = pe.TabPages(0), heard = DirectCast(pe.Tag, List(Of String))
                ' Only Main is built at first, so only its create events have been heard.
                Assert.Equal({"create Main Before", "create Main After"}, heard)
                Assert.Equal("P-1", Ctl(Of PETextBox)(main, "Part Number").Text)
                Dim combo = Ctl(Of PEComboBox)(main, "Material")
                ' The current value Steel comes first, then the property's list values Steel and
                ' Wood, so Steel appears twice.
                Assert.Equal({"Steel", "Steel", "Wood"}, combo.Items.Cast(Of Object))
                Assert.True(Ctl(Of PECheckBox)(main, "Checked").Checked)
                ' NumericUpDown.Value is a Decimal, hence 2.5D.
                Assert.Equal(2.5D, Ctl(Of PENumericUpDown)(main, "Weight").Value)
                Assert.Equal(New Date(2026, 5, 1), Ctl(Of PEDateTimePicker)(main, "Due").Value)
                Assert.NotNull(Ctl(Of PEPictureBox)(main, "Thumbnail").Image)
                Assert.Contains("Header", main.Controls.OfType(Of Label).Select(Function(l) l.Text))
                ' The Logo image control is a plain PictureBox, told apart from the Thumbnail
                ' control by its type.
                Assert.NotNull(main.Controls.OfType(Of PictureBox).Single(Function(p) Not TypeOf p Is PEPictureBox).Image)
                Dim addValue = main.Controls.OfType(Of PEAddListValues).Single()
                Assert.True(addValue.Enabled)
                ' The second view is built when it is first shown.
                Assert.Empty(pe.TabPages(1).Controls.OfType(Of PETextBox))
                pe.SelectedIndex = 1
                ' Selecting the second tab builds it, filling Description with Bolt.
                Assert.Equal("Bolt", Ctl(Of PETextBox)(pe.TabPages(1), "Description").Text)

                Ctl(Of PETextBox)(main, "Part Number").Text = "P-2"
                Ctl(Of PECheckBox)(main, "Checked").Checked = False
                Ctl(Of PENumericUpDown)(main, "Weight").Value = 3
                Ctl(Of PETextBox)(pe.TabPages(1), "Description").Text = "Nut"
                ' True means values were written; Material, left unchanged, still reads Steel
                ' afterwards.
                Assert.True(pe.SaveViews())
                Assert.Equal({"P-2", False, 3D, "Nut", "Steel"}, {"Part Number", "Checked", "Weight", "Description", "Material"}.Select(Function(n) Latest(f, n)))
                ' Nothing changed since the last save, so nothing is written and False comes back.
                Assert.False(pe.SaveViews())
                ' More was created when it was selected, and each SaveViews call raises both save
                ' events, including the call that wrote nothing.
                Assert.Equal({"create More Before", "create More After", "save Before", "save After", "save Before", "save After"}, heard.Skip(2))

                ' A typed value is added to the property's list values on the server.
                combo.Text = "Wood"
                ' Wood is already a list value, so the button is disabled; Oak is new, so it is
                ' enabled again.
                Assert.False(addValue.Enabled)
                combo.Text = "Oak"
                Assert.True(addValue.Enabled)
                pe.SelectedIndex = 0
                Assert.Equal(0, Ui.Run(Sub() addValue.PerformClick(), Ui.Answer(DialogResult.OK)))
                Assert.Equal("Successfully added value: Oak to default values list for property: Material", Ui.Said.Last())
                Dim matId = S.U(Enums.VaultEntityType.FILE).First(Function(d) d.DispName = "Material").Id
                ' Oak is appended after the existing values.
                Assert.Equal({"Steel", "Wood", "Oak"}, S.U.Connection.WebServiceManager.PropertyService.GetPropertyDefinitionInfosByEntityClassId("FILE", {matId}).Single().ListValArray)

                ' A hyperlink to a vault path downloads the file and starts the downloaded copy.
                Dim link = main.Controls.OfType(Of LinkLabel).Single()
                ' OnLinkClicked is protected, so the click on the first link is raised through
                ' reflection.
                Dim clicked = GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                Assert.Equal(1, Ui.Run(Sub() clicked.Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))}), Ui.Answer(DialogResult.OK)))
                ' The program runs apart from the test, so the test polls every 100 ms for up to
                ' 10 seconds for its marker before reading it.
                Dim deadline = Now.AddSeconds(10)
                Do Until IO.File.Exists(S.Local("ran.txt")) OrElse Now > deadline
                    Threading.Thread.Sleep(100)
                Loop
                Assert.Equal("ran", IO.File.ReadAllText(S.Local("ran.txt")))
            End Using
        End Sub
        <Fact> Public Sub AddListValueTakesOnlyANewValueOfThePropertysType()
            ' Length is a numeric property with list values 1.0 and 2.0.
            S.V.AddPropertyDefinition({"FILE"}, "Length", "Length", Autodesk.Connectivity.WebServices.DataType.Numeric, True, 1.0, 2.0)
            Dim f = Part()
            S.V.SetProperty("FILE", f.Id, "Length", 1.0)
            Dim conf = Sett(Enums.VaultEntityType.FILE), main = conf.PETabs(0).PEViews(0).PEguis
            ' Adds Length as a pick list and Description as a list box; all of Main is then
            ' unlocked so each combo box has an add button.
            main.AddRange({G(ControlType.ComboBox, "Length", 320, ValueType.PickList), G(ControlType.ComboBox, "Description", 350, ValueType.ListBox)})
            main.ForEach(Sub(g) g.Control.DefaultValuesListLocked = False)
            Dim pe As New PETabControl(S.U, New Entitys.VaultEntity(S.U, f), "Edit", conf, New Size(700, 450), Nothing, Nothing, False)
            Using frm As New Form
                frm.Controls.Add(pe) : frm.Show()
                Dim page = DirectCast(pe.TabPages(0), PETabPage)
                page.CreateView()
                ' Sets a combo box's text and returns whether its add button is enabled
                ' afterwards.
                Dim add = Function(name As String, text As String)
                              Dim b = page.Controls.OfType(Of PEAddListValues).Single(Function(c) c.PEParentComboBox.Name = name)
                              b.PEParentComboBox.Text = text
                              Return b.Enabled
                          End Function
                ' Cleared text, a value already listed and a number not yet whole add nothing.
                Assert.Equal({True, False, True, False, False, False, True}, {add("Material", "Oak"), add("Material", ""), add("Description", "Nut"), add("Description", ""), add("Length", "-"), add("Length", "2"), add("Length", "3")})
                ' The Length box still holds "3", so the click adds 3.0 as a number to the list.
                Assert.Equal(0, Ui.Run(Sub() page.Controls.OfType(Of PEAddListValues).Single(Function(c) c.PEParentComboBox.Name = "Length").PerformClick(), Ui.Answer(DialogResult.OK)))
                Dim id = S.U(Enums.VaultEntityType.FILE).First(Function(d) d.DispName = "Length").Id
                Assert.Equal(New Object() {1.0, 2.0, 3.0}, S.U.Connection.WebServiceManager.PropertyService.GetPropertyDefinitionInfosByEntityClassId("FILE", {id}).Single().ListValArray)
            End Using
        End Sub

        ''' <summary>Acts on the edit properties window: its editor and the named toolbar button.</summary>
        Shared Function EditForm(partNumber As String, button As String) As Func(Of Form, Action)
            ' Acts only on the window titled " Edit", leading space included, and returns Nothing
            ' for all others; it types the part number on the first tab and clicks the named
            ' button.
            Return Function(f) If(f.Text <> " Edit", Nothing,
                                  Sub()
                                      Dim tc = f.Controls.OfType(Of PETabControl).Single()
                                      Ctl(Of PETextBox)(tc.TabPages(0), "Part Number").Text = partNumber
                                      ' SaveAndEdit ends by starting the downloaded file, which
                                      ' can throw a Win32Exception; its message is kept in the
                                      ' form's Tag so the step still completes.
                                      Try
                                          DirectCast(tc.TabPages(0), PETabPage).MainToolbar.Items(button).PerformClick()
                                      Catch ex As ComponentModel.Win32Exception
                                          f.Tag = ex.Message
                                      End Try
                                  End Sub)
        End Function

        ''' <summary>
        ''' The form returns True only when closed by SaveAndClose or SaveAndEdit; SaveAndStay saves
        ''' and keeps it open, so Cancel afterwards returns False while the saved P-5 remains.
        ''' </summary>
        <Fact> Public Sub EditPropertiesFormSavesStaysClosesEditsOrCancels()
            Dim f = Part()
            Dim pe As New PETabControl(S.U, New Entitys.VaultEntity(S.U, f), "Edit", Sett(Enums.VaultEntityType.FILE), New Size(700, 450), Nothing, S.Local("pe.xml"), False)
            Dim res As Boolean
            Assert.Equal(0, Ui.Run(Sub() res = pe.CreateEditPropertiesForm(), EditForm("P-5", "SaveAndStay"), Ui.Answer(DialogResult.OK), EditForm("P-5", "Cancel")))
            Assert.False(res)
            Assert.Equal({"All changes saved"}, Ui.Said)
            Assert.Equal("P-5", Latest(f, "Part Number"))
            Assert.Equal(0, Ui.Run(Sub() res = pe.CreateEditPropertiesForm(), EditForm("P-6", "SaveAndClose")))
            Assert.True(res)
            Assert.Equal(0, Ui.Run(Sub() res = pe.CreateEditPropertiesForm(), EditForm("P-7", "Cancel")))
            Assert.False(res)
            ' Cancel discarded P-7, so the last saved value P-6 is still there.
            Assert.Equal("P-6", Latest(f, "Part Number"))
            ' Save and edit saves, checks the file out to its working folder and downloads it there; the open is the desktop's.
            Assert.Equal(0, Ui.Run(Sub() res = pe.CreateEditPropertiesForm(), EditForm("P-8", "SaveAndEdit")))
            Assert.True(res)
            Assert.Equal("P-8", Latest(f, "Part Number"))
            ' SaveAndEdit leaves the latest version checked out.
            Assert.True(S.Latest(f.MasterId).CheckedOut)
            Assert.Equal("$/D/A.ipt", IO.File.ReadAllText(S.Local("work", "D", "A.ipt")))
        End Sub

        ''' <summary>
        ''' The same configuration, built for each entity type, must save Part Number on a folder,
        ''' an item, a change order and a custom entity.
        ''' </summary>
        <Fact> Public Sub FolderItemChangeOrderAndCustomObjectEditorsSave()
            Dim ws = S.U.Connection.WebServiceManager
            Dim defId = S.V.AddCustomEntityDefinition("Machine")
            Dim ents = {New Entitys.VaultEntity(S.U, Enums.VaultEntityType.FLDR, S.V.AddFolder("$/P")),
                        New Entitys.VaultEntity(S.U, S.V.AddItem("100")),
                        New Entitys.VaultEntity(S.U, S.V.AddChangeOrder("CO-1")),
                        New Entitys.VaultEntity(S.U, ws.CustomEntityService.AddCustomEntity(defId, "M1"))}
            For Each e In ents
                S.V.SetProperty(e.Type.ToString(), e.ID, "Part Number", "old")
                Dim pe As New PETabControl(S.U, e, "Edit", Sett(e.Type), New Size(700, 450), Nothing, Nothing, False)
                Ctl(Of PETextBox)(pe.TabPages(0), "Part Number").Text = "new " & e.Type.ToString()
                Assert.True(pe.SaveViews())
                ' An item's saved value is read from its latest committed version; the other
                ' entities keep their id.
                Dim id = If(e.Type = Enums.VaultEntityType.ITEM, ws.ItemService.GetItemsByIds({e.ID}).Single().MaxCommittedId, e.ID)
                Assert.Equal("new " & e.Type.ToString(), S.V.GetProperty(e.Type.ToString(), id, "Part Number"))
            Next
        End Sub

        <Fact> Public Sub SaveViewsWritesOnlyChangedValues()
            Dim f = Part()
            Dim pe As New PETabControl(S.U, New Entitys.VaultEntity(S.U, f), "Edit", Sett(Enums.VaultEntityType.FILE), New Size(700, 450), Nothing, Nothing, False)
            Dim main = pe.TabPages(0)
            ' A text changed only in case counts as unchanged; a pick list value is written.
            Ctl(Of PETextBox)(main, "Part Number").Text = "p-1"
            Assert.False(pe.SaveViews())
            Ctl(Of PEComboBox)(main, "Material").Text = "Wood"
            Ctl(Of PETextBox)(main, "Part Number").Text = "P-3"
            ' validateOnly reports that there are changes but writes nothing, so the latest
            ' version id is still the original.
            Assert.True(pe.SaveViews(validateOnly:=True))
            Assert.Equal(f.Id, S.Latest(f.MasterId).Id)
            ' Without validateOnly both values are written.
            Assert.True(pe.SaveViews())
            Assert.Equal({"P-3", "Wood"}, {"Part Number", "Material"}.Select(Function(n) Latest(f, n)))
            ' A locked file is not written: the error is shown and nothing is saved.
            S.V.SetFileLocked(S.Latest(f.MasterId).Id, True)
            Ctl(Of PETextBox)(main, "Part Number").Text = "P-4"
            Dim saved As Boolean = True
            Assert.Equal(0, Ui.Run(Sub() saved = pe.SaveViews(), Ui.Answer(DialogResult.OK)))
            Assert.False(saved)
            Assert.Equal("File locked, failed update properties", Ui.Said.Single())
        End Sub

        <Fact> Public Sub LockedReleasedAndWriteProtectedAreReadOnly()
            Dim f = Part()
            Dim conf = Sett(Enums.VaultEntityType.FILE)
            ' Index 3 is Weight, so only that control is write protected.
            conf.PETabs(0).PEViews(0).PEguis(3).Control.WriteProtect = True
            ' The last argument is the locked flag; each call builds a fresh editor on the latest
            ' version with conf as it is at that moment.
            Dim open = Function(locked As Boolean) New PETabControl(S.U, New Entitys.VaultEntity(S.U, S.Latest(f.MasterId)), "Edit", conf, New Size(700, 450), Nothing, Nothing, locked)
            Dim page = DirectCast(open(False).TabPages(0), PETabPage)
            ' Main has a single text box, Part Number.
            Assert.True(page.Controls.OfType(Of PETextBox).Single().Enabled)
            Assert.False(Ctl(Of PENumericUpDown)(page, "Weight").Enabled)
            Assert.True(page.MainToolbar.Enabled)
            ' With the locked flag the text box and the add-value button are disabled.
            page = DirectCast(open(True).TabPages(0), PETabPage)
            Assert.False(page.Controls.OfType(Of PETextBox).Single().Enabled)
            Assert.False(page.Controls.OfType(Of PEAddListValues).Single().Enabled)
            ' A released file locks the menus only while LockRelease is on; a locked file always does.
            Dim lc = S.V.AddLifeCycleDefinition("Flow", "Work", "*Released")
            S.U.Connection.WebServiceManager.DocumentServiceExtensions.UpdateFileLifeCycleDefinitions({f.MasterId}, {lc.Id}, {lc.StateArray(1).Id}, "")
            ' The file is released, but LockRelease is off, so the toolbar stays enabled.
            Assert.True(DirectCast(open(False).TabPages(0), PETabPage).MainToolbar.Enabled)
            conf.LockRelease = True
            ' conf is read when each editor is built, so setting LockRelease before opening takes
            ' effect.
            Assert.False(DirectCast(open(False).TabPages(0), PETabPage).MainToolbar.Enabled)
            conf.LockRelease = False
            S.V.SetFileLocked(S.Latest(f.MasterId).Id, True)
            ' LockRelease is off again, yet the locked file still disables the menu.
            Assert.False(DirectCast(open(False).TabPages(0), PETabPage).MainMenu.Enabled)
        End Sub
    End Class
End Namespace
