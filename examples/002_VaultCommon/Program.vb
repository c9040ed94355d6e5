''' <summary>
''' A host program of dordaTo.Vault.Common: lays out a small vault through the stand-in, opens a
''' TabControl list of its files and then the property editor for one file. Both windows close by
''' themselves after the seconds given as the first argument (default 3).
''' </summary>
Module Program
    Sub Main(args As String())
        Dim seconds = If(args.Length > 0, Integer.Parse(args(0)), 3)
        Dim root = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "dordaTo-vault-example", Guid.NewGuid().ToString("N"))).FullName

        ' The vault: two parts and a drawing with part numbers and descriptions.
        Dim vault As New VaultStandIn.StandInVault("localhost", "Example") With {.WorkingRoot = IO.Path.Combine(root, "work")}
        vault.AddUser("demo", "pw")
        vault.AddPropertyDefinition("FILE", "File Name", "Name", isSystem:=True)
        vault.AddPropertyDefinition("FILE", "Part Number", "PartNumber", isSystem:=True)
        vault.AddPropertyDefinition("FILE", "Description", "Description", isSystem:=True)
        vault.AddFolder("$/Designs")
        Dim files As New List(Of Autodesk.Connectivity.WebServices.File)
        For Each f In {({"Bracket.ipt", "P-100", "Steel bracket"}), ({"Plate.ipt", "P-200", "Base plate"}), ({"Bracket.idw", "D-100", "Bracket drawing"})}
            Dim file = vault.AddFile("$/Designs", f(0), System.Text.Encoding.UTF8.GetBytes(f(0)))
            vault.SetProperty("FILE", file.Id, "Part Number", f(1))
            vault.SetProperty("FILE", file.Id, "Description", f(2))
            files.Add(file)
        Next
        Dim vaultUtils As New Utils("localhost", "Example", "demo", "pw")

        ' The list: a TabControl built from its settings, in the form it creates.
        Dim listSettings As New Settings.TabControl With {.Name = "Designs view", .Size = New Size(520, 240)}
        listSettings.Tabs.Add(New Settings.Tab With {.Name = "Designs", .Columns = New List(Of Column) From {
            New Column With {.Text = "File Name", .Width = 120}, New Column With {.Text = "Part Number"}, New Column With {.Text = "Description", .Width = 160}}})
        Dim tabForm = New Controls.TabControl(vaultUtils, listSettings, listSettings.Size, Nothing, Nothing).CreateTabForm()
        tabForm.Text = " Designs"
        tabForm.StartPosition = FormStartPosition.Manual : tabForm.Location = New Point(20, 20)
        Dim list = DirectCast(tabForm.Controls.OfType(Of Controls.TabControl).Single().TabPages(0), Controls.TabPage).ListView
        list.AddItem(files.ToArray())
        tabForm.Show()
        For Each row As ListViewItem In list.Items
            Console.WriteLine("Listed: " & String.Join(" | ", row.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text.Trim())))
        Next

        ' The property editor for the first file, as its Edit properties window.
        Dim view As New PEView With {.Name = "Properties"}
        For Each name In {"Part Number", "Description"}
            Dim gui As New PEgui
            gui.Control.Name = name : gui.Label.Text = name
            gui.Control.Location = New Point(120, 40 + 30 * view.PEguis.Count)
            view.PEguis.Add(gui)
        Next
        Dim editTab As New Settings.PE.PETab With {.Name = "Edit"}
        editTab.PEViews.Add(view)
        Dim editSettings As New Settings.PE.Settings With {.PETabs = New List(Of Settings.PE.PETab) From {editTab}}
        Dim editor As New Controls.PE.PETabControl(vaultUtils, New Entitys.VaultEntity(vaultUtils, files(0)), "Edit", editSettings, New Size(400, 300), Nothing, IO.Path.Combine(root, "pe.xml"), False)
        For Each box In editor.TabPages(0).Controls.OfType(Of Controls.PE.PETextBox)()
            Console.WriteLine("Editor for " & files(0).Name & ": " & box.Name & " = " & box.Text)
        Next

        Dim closer As New Timer With {.Interval = seconds * 1000}
        AddHandler closer.Tick, Sub()
                                    For Each f In Application.OpenForms.Cast(Of Form).ToList()
                                        If f IsNot tabForm Then f.Close()
                                    Next
                                End Sub
        closer.Start()
        Console.WriteLine("Edit properties saved: " & editor.CreateEditPropertiesForm())
        tabForm.Close()
    End Sub
End Module
