Imports dordaTo.Vault.Common.Controls

Namespace Global.dordaTo.Vault.Common.Tests
    ''' <summary>Activated by TabControl.LoadPlugins from the plug-in folder; marks the control it was handed.</summary>
    Public Class ListPlugIn
        Implements TabControl.IiToolsVaultExplorerTabControlListViewPlugIn
        ''' <summary>
        ''' Sets a marker in the control's Tag, which the list test checks after the form is built
        ''' with the plug-in folder.
        ''' </summary>
        Public Sub Activate(ByRef TabCtrl As TabControl) Implements TabControl.IiToolsVaultExplorerTabControlListViewPlugIn.Activate
            TabCtrl.Tag = "plug-in active"
        End Sub
        ''' <summary>
        ''' Nothing is undone here, as Activate only set a Tag.
        ''' </summary>
        Public Sub DeActivate() Implements TabControl.IiToolsVaultExplorerTabControlListViewPlugIn.DeActivate
        End Sub
    End Class

    ''' <summary>
    ''' Runs one at a time with the other VaultControls classes, since these tests share the
    ''' clipboard and open forms.
    ''' </summary>
    <Collection("VaultControls")>
    Public Class ListViewTests
        ''' <summary>
        ''' xUnit builds a new class instance for each test, so each test gets a fresh seed.
        ''' </summary>
        Private ReadOnly S As New VaultControlsSeed
        Private ReadOnly Ui As New UiSteps

        ''' <summary>
        ''' Searches the top-level items and one level of drop-down items, so menu entries under a
        ''' top menu can be clicked by Name; First throws for a name not found at either level.
        ''' </summary>
        Private Shared Sub Click(strip As ToolStrip, name As String)
            Dim all = strip.Items.Cast(Of ToolStripItem).Concat(strip.Items.OfType(Of ToolStripDropDownItem).SelectMany(Function(d) d.DropDownItems.Cast(Of ToolStripItem)))
            all.First(Function(i) i.Name = name).PerformClick()
        End Sub

        ''' <summary>
        ''' OnColumnClick is protected, so it is invoked through reflection, taking the same path as
        ''' a click on that column's header.
        ''' </summary>
        Private Shared Sub ClickColumn(lv As ListView, column As Integer)
            GetType(System.Windows.Forms.ListView).GetMethod("OnColumnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(lv, {New ColumnClickEventArgs(column)})
        End Sub

        ''' <summary>
        ''' Item texts are trimmed so comparisons ignore surrounding spaces.
        ''' </summary>
        Private Shared Function Names(lv As ListView) As String()
            Return lv.Items.Cast(Of ListViewItem).Select(Function(i) i.Text.Trim()).ToArray()
        End Function

        ''' <summary>
        ''' One tab named Parts with File Name and Part Number columns, the layout the list test
        ''' asserts.
        ''' </summary>
        Private Function Parts() As Settings.TabControl
            Dim sett As New Settings.TabControl With {.Name = "Parts view"}
            sett.Tabs.Add(New Settings.Tab With {.Name = "Parts", .Columns = VaultControlsSeed.Columns("File Name", "Part Number")})
            Return sett
        End Function

        <Fact> Public Sub TabControlListsTheVaultAndItsActionsWork()
            ' The part numbers sort differently as text than as numbers: by text, P-10 comes
            ' before P-100, which comes before P-9.
            Dim a = S.File("$/D/A.ipt", "P-10"), b = S.File("$/D/B.ipt", "P-9"), c = S.File("$/D/C.idw", "P-100")
            Dim frm = New TabControl(S.U, Parts(), New Size(600, 300), S.PlugInFolder(), "").CreateTabForm()
            frm.Show()
            Dim tc = frm.Controls.OfType(Of TabControl).Single()
            Assert.Equal("plug-in active", tc.Tag)
            Dim lv = DirectCast(tc.TabPages("Parts"), TabPage).ListView
            Assert.Equal({"File Name", "Part Number"}, lv.Columns.Cast(Of ColumnHeader).Select(Function(h) h.Text))
            ' Three ways of adding; re-adding A through a VaultEntity does not make a fourth row,
            ' so a duplicate is skipped.
            lv.AddItem({a, b})
            lv.AddItem(c.Id, Enums.VaultEntityType.FILE)
            lv.AddItem({New Entitys.VaultEntity(S.U, a)})
            Assert.Equal({"A.ipt", "B.ipt", "C.idw"}, Names(lv))
            Assert.Equal("P-9", lv.Items(1).SubItems(1).Text)
            Assert.Equal(2, lv.SmallImageList.Images.Count)
            VaultControlsSeed.Pump()

            ' A column click sorts it by text, descending first.
            ClickColumn(lv, 1)
            ' The first click sorts column 1 descending by text: P-9, P-100, P-10 gives B, C, A;
            ' the second click reverses it to A, C, B.
            Assert.Equal({"B.ipt", "C.idw", "A.ipt"}, Names(lv))
            ClickColumn(lv, 1)
            Assert.Equal({"A.ipt", "C.idw", "B.ipt"}, Names(lv))

            lv.Items(0).Selected = True
            ' One selected row copies the header line and then that row, each value followed by a
            ' semicolon and each line by a line feed.
            Click(lv.MainMenu, "CopyDataRowsToolStripMenuItem")
            Assert.Equal("File Name;Part Number;" & vbLf & "A.ipt;P-10;" & vbLf, Clipboard.GetText())
            Click(lv.MainToolbar, "CopyDataViewbtn")
            ' The whole view is copied in its current sorted order A, C, B, not just the
            ' selection.
            Assert.Equal("File Name;Part Number;" & vbLf & "A.ipt;P-10;" & vbLf & "C.idw;P-100;" & vbLf & "B.ipt;P-9;" & vbLf, Clipboard.GetText())
            ' Only clicked; the step passes as long as it does not throw.
            Click(lv.MainToolbar, "Previewbtn")

            ' Downloads mirror the vault folder under the working folder, so A.ipt in folder D
            ' lands in work/D/A.ipt.
            Dim local = S.Local("work", "D", "A.ipt")
            Click(lv.MainMenu, "CopyFilesToolStripMenuItem")
            Assert.Equal({local}, Clipboard.GetFileDropList().Cast(Of String))
            ' Seeded files hold their vault path as content, which shows the local copy came from
            ' the vault.
            Assert.Equal("$/D/A.ipt", IO.File.ReadAllText(local))
            ' With rows 0 and 1 selected, A and C go into one archive named after the first
            ' selected file's local path plus .zip.
            lv.Items(1).Selected = True
            Assert.Equal(0, Ui.Run(Sub() Click(lv.MainToolbar, "CopyFilesAndZipbtn"), Ui.Answer(DialogResult.Yes)))
            Assert.Equal({local & ".zip"}, Clipboard.GetFileDropList().Cast(Of String))
            Using zip = IO.Packaging.Package.Open(local & ".zip", IO.FileMode.Open)
                ' OrderBy makes the check independent of the order of parts in the archive.
                Assert.Equal({"/A.ipt", "/C.idw"}, zip.GetParts().Select(Function(p) p.Uri.ToString()).OrderBy(Function(n) n))
            End Using

            ' Open downloads the first selected file, asking before it overwrites the local copy; the
            ' open itself is the desktop's, which Mono doesn't reach here (its error is shown).
            IO.File.WriteAllText(local, "changed")
            Assert.Equal(0, Ui.Run(Sub() Click(lv.MainToolbar, "OpenFilesbtn"), Ui.Answer(DialogResult.Yes), Ui.Answer(DialogResult.OK)))
            Assert.Equal("$/D/A.ipt", IO.File.ReadAllText(local))
            Assert.StartsWith("File exist in working folder: " & local, Ui.Said(1))
            Assert.Equal("Access denied", Ui.Said(2))

            ' Delete asks; No keeps everything, Yes removes the selected files from the vault and the list.
            Assert.Equal(0, Ui.Run(Sub() Click(lv.MainMenu, "DeleteMenuItem"), Ui.Answer(DialogResult.No)))
            ' No leaves all three rows in place.
            Assert.Equal(3, lv.Items.Count)
            ' Rows A and C are still selected, so Yes deletes those two and only B remains, both
            ' in the list and in the vault folder.
            Assert.Equal(0, Ui.Run(Sub() Click(lv.MainToolbar, "Deletebtn"), Ui.Answer(DialogResult.Yes)))
            Assert.Equal({"B.ipt"}, Names(lv))
            Assert.Equal({"B.ipt"}, S.U.Connection.WebServiceManager.DocumentService.GetLatestFilesByFolderId(b.FolderId, True).Select(Function(f) f.Name))
            frm.Close()
        End Sub

        ''' <summary>
        ''' The unknown column Nope brings up the empty-sequence message from LINQ, and building
        ''' columns stops there: Part Number, though valid, is not added after it.
        ''' </summary>
        <Fact> Public Sub UnknownColumnShowsTheCodesErrorAndStopsTheColumns()
            Using host As New Panel With {.Size = New Size(400, 200)}
                Dim lv As ListView = Nothing
                Assert.Equal(0, Ui.Run(Sub() lv = New ListView(S.U, VaultControlsSeed.Columns("File Name", "Nope", "Part Number"), Enums.VaultEntityType.FILE, host), Ui.Answer(DialogResult.OK)))
                Assert.Equal("Sequence contains no elements", Ui.Said.Single())
                Assert.Equal({"File Name"}, lv.Columns.Cast(Of ColumnHeader).Select(Function(h) h.Text))
            End Using
        End Sub

        <Fact> Public Sub SecondaryDocumentsAreListedOpenedCopiedAndZipped()
            Dim a = S.File("$/D/A.ipt"), dwg = S.File("$/D/A.dwf"), pdf = S.File("$/D/A.pdf")
            For Each child In {dwg, pdf}
                ' Attaches the dwf and pdf to A.ipt as design visualization files; these are what
                ' the secondary document list shows for A.ipt.
                S.U.Connection.WebServiceManager.DocumentService.AddDesignVisualizationFileAttachment(a.Id, New Autodesk.Connectivity.WebServices.FileAssocParam With {.CldFileId = child.Id})
            Next
            Using frm As New Form With {.Size = New Size(500, 300)}
                Dim sd As New Controls.SD.SDListView(S.U, VaultControlsSeed.Columns("File Name"), frm)
                frm.Controls.Add(sd)
                frm.Show()
                sd.AddSecDocsToListView(a, New List(Of dordaTo.Common.Settings.PropertyConditionList))
                Assert.Equal({"A.dwf", "A.pdf"}, Names(sd))
                ' Every row is selected so both files take part in copy, zip and open.
                For Each it As ListViewItem In sd.Items : it.Selected = True : Next
                Dim temp = IO.Path.GetTempPath()
                Click(sd.MainMenu, "CopyFilesToolStripMenuItem")
                ' Secondary documents are copied to the temp folder, not to a working folder.
                Assert.Equal({IO.Path.Combine(temp, "A.dwf"), IO.Path.Combine(temp, "A.pdf")}, Clipboard.GetFileDropList().Cast(Of String))
                Click(sd.MainToolbar, "CopyFilesAndZipbtn")
                ' Both files go into one archive named after the first, A.dwf.
                Assert.Equal({IO.Path.Combine(temp, "A.dwf.zip")}, Clipboard.GetFileDropList().Cast(Of String))
                ' Deleting the copy makes the open download it again; starting the file then
                ' throws a Win32Exception, yet the restored content shows the download happened
                ' first.
                IO.File.Delete(IO.Path.Combine(temp, "A.dwf"))
                Assert.Throws(Of ComponentModel.Win32Exception)(Sub() Click(sd.MainMenu, "OpenFilesToolStripMenuItem"))
                Assert.Equal("$/D/A.dwf", IO.File.ReadAllText(IO.Path.Combine(temp, "A.dwf")))
            End Using
        End Sub
    End Class
End Namespace
