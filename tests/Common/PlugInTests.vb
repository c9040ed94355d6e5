Namespace Global.dordaTo.Common.Tests
    <Collection("001")>
    Public Class PlugInTests
        ''' <summary>
        ''' Each test gets its own fresh folder, because xUnit builds a new instance for each test.
        ''' </summary>
        Private ReadOnly Folder As String = NewFolder()

        ''' <summary>A folder named with a colon, given as Windows would write it: "...\central:\PlugIns".</summary>
        Private Function PlugInFolder(name As String, ParamArray files As String()) As String
            ' The real folder is name: and then PlugIns; the returned path joins them with a
            ' backslash, and each file is written through that form, holding its own name as
            ' content.
            IO.Directory.CreateDirectory(IO.Path.Combine(Folder, name & ":", "PlugIns"))
            Dim path = IO.Path.Combine(Folder, name & ":\PlugIns")
            For Each file In files
                IO.File.WriteAllText(path & "\" & file, file)
            Next
            Return path
        End Function

        <Fact> Public Sub PlugInsAreUpdatedAndLoadedFromTheirFolder()
            Dim central = PlugInFolder("central"), local = PlugInFolder("local")
            ' The test assembly holds the Greeting types, so a copy of it serves as the central
            ' plug-in DLL.
            IO.File.Copy(GetType(dordaTo.Tests.PlugIn.Greeting).Assembly.Location, central & "\Greeting.dll")
            PlugInManager.UpdatePlugIns(local, central)
            Assert.True(PlugInManager.IsSameFile(central & "\Greeting.dll", local & "\Greeting.dll"))

            ' The DLL also holds an abstract base and a derived interface of IGreeting: no plug-ins.
            Dim plugIns = PlugInManager.GetPlugIns(local, "IGreeting", "dordaTo.Tests.PlugIn")
            ' Single shows that exactly one type was loaded, the concrete Greeting.
            Assert.Equal("Hello from a plug-in", DirectCast(plugIns.Single(), dordaTo.Tests.PlugIn.IGreeting).Greet())
            Assert.Empty(PlugInManager.GetPlugIns(local, "IGreeting", "Other"))
            ' The same folder given with forward slashes yields nothing, per this assert.
            Assert.Empty(PlugInManager.GetPlugIns(IO.Path.Combine(Folder, "local:", "PlugIns"), "IGreeting", "dordaTo.Tests.PlugIn"))
        End Sub

        <Fact> Public Sub UpdatePlugInsIgnoresAndRemoves()
            Dim central = PlugInFolder("central", "a.dll", "b.dll", "c.dll"), local = PlugInFolder("local", "old.dll", "c.dll")
            IO.File.WriteAllText(local & "\a.dll", "outdated")
            ' Without removal, a.dll is replaced by the central copy, the ignored b.dll is skipped
            ' and old.dll stays; with removal, old.dll goes too.
            PlugInManager.UpdatePlugIns(local, central, False, {"b.dll"})
            Assert.Equal({"a.dll", "c.dll", "old.dll"}, IO.Directory.GetFiles(local).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f))
            Assert.Equal("a.dll", IO.File.ReadAllText(local & "\a.dll"))
            PlugInManager.UpdatePlugIns(local, central, True, {"b.dll"})
            Assert.Equal({"a.dll", "c.dll"}, IO.Directory.GetFiles(local).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f))

            ' A central path that differs only in case is taken as the same folder: no message box
            ' is shown, and all three files stay.
            Assert.Equal(0, Answering(Sub() PlugInManager.UpdatePlugIns(central, central.ToUpper())))
            Assert.Equal(3, IO.Directory.GetFiles(central).Length)
            ' A missing central folder shows one message box and leaves the local files alone.
            Assert.Equal(1, Answering(Sub() PlugInManager.UpdatePlugIns(local, IO.Path.Combine(Folder, "missing"))))
            Assert.Equal(2, IO.Directory.GetFiles(local).Length)
        End Sub

        <Fact> Public Sub IsSameFileComparesContent()
            Dim path = PlugInFolder("files", "a.dll", "b.dll", "abc.dll")
            Assert.True(PlugInManager.IsSameFile(path & "\a.dll", path & "\a.dll"))
            IO.File.WriteAllText(path & "\b.dll", "a.dll")
            ' b.dll rewritten to hold "a.dll" matches a.dll byte for byte, although the names
            ' differ.
            Assert.True(PlugInManager.IsSameFile(path & "\a.dll", path & "\b.dll"))
            ' A file that another reader holds, as the loader holds a DLL, compares too.
            Using reader As New IO.FileStream(path & "\a.dll", IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
                Assert.True(PlugInManager.IsSameFile(path & "\a.dll", path & "\b.dll"))
            End Using
            IO.File.WriteAllText(path & "\b.dll", "a.dlx")
            ' Content of the same length with one differing byte, and content that is longer, both
            ' compare as different.
            Assert.False(PlugInManager.IsSameFile(path & "\a.dll", path & "\b.dll"))
            Assert.False(PlugInManager.IsSameFile(path & "\a.dll", path & "\abc.dll"))
        End Sub
    End Class
End Namespace
