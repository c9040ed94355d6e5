Namespace Global.dordaTo.Common.Tests
    ''' <summary>
    ''' Joins the 001 collection with the other test classes here, so its tests never run at the
    ''' same time as theirs.
    ''' </summary>
    <Collection("001")>
    Public Class MiscTests
        ''' <summary>
        ''' xUnit builds a new instance for each test, so each test writes into its own fresh folder
        ''' under the temp path.
        ''' </summary>
        Private ReadOnly Folder As String = NewFolder()

        Private Function NewFile(name As String, Optional content As String = "data") As String
            Dim file = IO.Path.Combine(Folder, name)
            IO.File.WriteAllText(file, content)
            Return file
        End Function

        ''' <summary>
        ''' Only the operator and value are set; ValidateCondition is given the text to test
        ''' separately.
        ''' </summary>
        Private Shared Function Condition(op As Enums.ConditionOperator, value As String) As Settings.PropertyCondition
            Return New Settings.PropertyCondition With {.ConditionOperator = op, .Value = value}
        End Function

        <Fact> Public Sub PropertyConditionChecksAValue()
            Dim material As New Settings.PropertyCondition With {.Name = "Material", .Value = "steel"}
            ' The asserts expect a whole-value match that ignores case: "steel" matches "Steel"
            ' but not a longer value that starts with it.
            Assert.True(material.CheckPropertyCondition("Steel"))
            Assert.False(material.CheckPropertyCondition("Steel S235"))
        End Sub

        <Fact> Public Sub ValidateConditionOperatorsIgnoreCase()
            Assert.True(Misc.ValidateCondition("xAbCx", Condition(Enums.ConditionOperator.Contains, "abc")))
            Assert.False(Misc.ValidateCondition("xAbx", Condition(Enums.ConditionOperator.Contains, "abc")))
            Assert.True(Misc.ValidateCondition("abcX", Condition(Enums.ConditionOperator.StartsWith, "ABC")))
            Assert.False(Misc.ValidateCondition("Xabc", Condition(Enums.ConditionOperator.StartsWith, "ABC")))
            Assert.True(Misc.ValidateCondition("Xabc", Condition(Enums.ConditionOperator.EndsWith, "ABC")))
            Assert.False(Misc.ValidateCondition("abcX", Condition(Enums.ConditionOperator.EndsWith, "ABC")))
            ' Nine cast to the operator enum is expected to match nothing, not even an equal
            ' string.
            Assert.False(Misc.ValidateCondition("abc", Condition(CType(9, Enums.ConditionOperator), "abc")))
        End Sub

        <Fact> Public Sub ValidateConditionNothingAndEmptyRules()
            ' Per these asserts a Nothing value counts as empty: it passes an empty or blank
            ' Equals or Contains condition, and "abc" fails a condition whose value is Nothing.
            Assert.True(Misc.ValidateCondition(Nothing, Condition(Enums.ConditionOperator.Equals, "")))
            Assert.True(Misc.ValidateCondition(Nothing, Condition(Enums.ConditionOperator.Contains, "  ")))
            Assert.False(Misc.ValidateCondition(Nothing, Condition(Enums.ConditionOperator.Equals, "abc")))
            Assert.True(Misc.ValidateCondition("", Condition(Enums.ConditionOperator.Equals, "")))
            Assert.True(Misc.ValidateCondition("abc", Condition(Enums.ConditionOperator.Contains, "")))
            Assert.False(Misc.ValidateCondition("abc", Condition(Enums.ConditionOperator.Equals, Nothing)))
        End Sub

        <Fact> Public Sub SendEmailDeliversToTheServer()
            ' Port 0 lets the system pick a free loopback port, which is read back from
            ' LocalEndpoint for the server settings.
            Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            listener.Start()
            Dim received = ReceiveMail(listener)
            Dim settings As New Settings.EmailServerSettings With {.ServerName = "127.0.0.1", .ServerPort = CType(listener.LocalEndpoint, Net.IPEndPoint).Port, .ServerEnableSSL = False}
            Dim mail As New Settings.Email With {.Subject = "P-100 released"}
            mail.Adresses.Add(New Settings.EmailAdress With {.Adress = "design@company.example"})
            mail.Adresses.Add(New Settings.EmailAdress With {.Adress = "shop@company.example"})
            mail.Attachements.Add(NewFile("P-100.pdf", "%PDF"))
            Misc.SendEmail(settings, mail)
            ' Stopping the listener closes only the listening socket; the session already accepted
            ' runs on until the client quits.
            listener.Stop()
            ' The attachment is released once sent.
            IO.File.WriteAllText(mail.Attachements(0), "%PDF-2")

            Dim lines = received.Result
            ' Skip(1) passes over the client's opening greeting; the test sets no sender, so the
            ' expected MAIL FROM comes from SendEmail or its settings, and each address gets its
            ' own RCPT TO, in order.
            Assert.Equal({"MAIL FROM:<sender@mail.example>", "RCPT TO:<design@company.example>", "RCPT TO:<shop@company.example>"}, lines.Skip(1).Take(3))
            Assert.Contains("Subject: P-100 released", lines)
            Assert.Contains(lines, Function(l) l.Contains("filename=P-100.pdf"))
            ' Four bytes encode to eight base64 characters, so the whole attachment body arrives
            ' as one received line.
            Assert.Contains(Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("%PDF")), lines)
        End Sub

        <Fact> Public Sub PrintPdfHandsFileAndPrinterToTheReader()
            ' The reader writes its log under the TEMP variable, one line per job: the file path,
            ' a tab and the printer.
            Dim file = NewFile("P-100.pdf"), log = IO.Path.Combine(Environment.GetEnvironmentVariable("TEMP"), "AcroRd32.log")
            ' Mono's CloseMainWindow ends the reader at once with SIGTERM. The reader finishes its
            ' print job first; so that the stand-in can too, it starts with SIGTERM ignored.
            Dim previous = signal(15, New IntPtr(1))
            Try
                Misc.PrintPDF(file, "Plotter A0")
            Finally
                ' Restoring the earlier handler keeps the test process from ignoring SIGTERM once
                ' PrintPDF returns.
                signal(15, previous)
            End Try
            ' The reader may finish after PrintPDF returns, so the log is polled every 100 ms for
            ' up to ten seconds.
            Dim deadline = Now.AddSeconds(10)
            Do Until (IO.File.Exists(log) AndAlso IO.File.ReadAllText(log).Contains(file)) OrElse Now > deadline
                Threading.Thread.Sleep(100)
            Loop
            Assert.Contains(file & vbTab & "Plotter A0", IO.File.ReadAllLines(log))
        End Sub

        <Fact> Public Sub ZipFilesPacksAndPutsThePackageOnTheClipboard()
            Dim zip = IO.Path.Combine(Folder, "out.zip")
            Misc.ZipFiles(New List(Of String) From {NewFile("a.txt", "first"), NewFile("b c.txt", "second")}, zip, True)
            Using package = IO.Packaging.Package.Open(zip, IO.FileMode.Open, IO.FileAccess.Read)
                ' Part names come from file names with the space written as an underscore, so "b
                ' c.txt" becomes /b_c.txt.
                Using reader As New IO.StreamReader(package.GetPart(New Uri("/b_c.txt", UriKind.Relative)).GetStream())
                    Assert.Equal("second", reader.ReadToEnd())
                End Using
                Assert.True(package.PartExists(New Uri("/a.txt", UriKind.Relative)))
            End Using
            ' The clipboard's file drop list holds the package path and nothing else.
            Assert.Equal({zip}, Clipboard.GetFileDropList().Cast(Of String))
        End Sub

        <Fact> Public Sub RenderThumbnailToImageScalesTheImage()
            Using picture As New Bitmap(64, 32), stream As New IO.MemoryStream()
                picture.Save(stream, Imaging.ImageFormat.Png)
                ' A 64 by 32 image asked for at 16 by 8 comes back at exactly that size.
                Assert.Equal(New Size(16, 8), Misc.RenderThumbnailToImage(stream.ToArray(), 16, 8).Size)
            End Using
        End Sub

        <Fact> Public Sub RenderThumbnailToImageGivesNothingForNoImage()
            ' A value that is no byte array, an empty array and bytes that form no image each give
            ' Nothing.
            Assert.Null(Misc.RenderThumbnailToImage("not bytes", 16, 8))
            Assert.Null(Misc.RenderThumbnailToImage(New Byte() {}, 16, 8))
            Assert.Null(Misc.RenderThumbnailToImage(New Byte() {1, 2, 3, 4, 5, 6, 7, 8}, 16, 8))
        End Sub

        <Fact> Public Sub FileTypeIconsAreKeptOncePerExtension()
            Using images As New ImageList()
                ' Indexes follow the order in which extensions are first seen: .ipt gets 0, .idw
                ' gets 1, and a second .ipt file reuses 0 without adding an image.
                Assert.Equal(0, Misc.GetIconIndex(images, "P-100.ipt"))
                Assert.Equal(1, Misc.GetIconIndex(images, "P-100.idw"))
                Assert.Equal(0, Misc.GetIconIndex(images, "P-200.ipt"))
                Assert.Equal({".ipt", ".idw"}, images.Images.Keys.Cast(Of String))
            End Using
            Assert.NotNull(Misc.GetIconFromFile("/vault/P-100.dwg"))
        End Sub

        <Fact> Public Sub ValidateLicenseRefusesWithoutALicence()
            Dim valid = True
            ' valid starts True, so the assert below shows ValidateLicense returned False;
            ' Answering confirms that exactly one message box was shown and closed.
            Assert.Equal(1, Answering(Sub() valid = Misc.ValidateLicense("dordaTo Test", "no-key", "Test product")))
            Assert.False(valid)
        End Sub

        <Fact> Public Sub FilesAreDeletedMovedAndFoldersCreated()
            Dim source = NewFile("P-100.ipt", "new"), target = IO.Path.Combine(Folder, "archive", "P-100.ipt")
            ' The first move has to create the archive folder; the second replaces a read-only
            ' target with the newer source.
            Misc.MoveFileToTargetFolder(source, target)
            IO.File.WriteAllText(source, "newer")
            IO.File.SetAttributes(target, IO.FileAttributes.ReadOnly)
            Misc.MoveFileToTargetFolder(source, target)
            Assert.False(IO.File.Exists(source))
            Assert.Equal("newer", IO.File.ReadAllText(target))

            IO.File.SetAttributes(target, IO.FileAttributes.ReadOnly)
            ' A read-only file is still deleted.
            Misc.DeleteFile(target)
            Assert.False(IO.File.Exists(target))

            Dim folderToCreate = Folder & "/new//$sub"
            ' The doubled slash and the dollar sign are dropped, so the folder made is new/sub.
            Misc.CreateDir(folderToCreate)
            Assert.True(IO.Directory.Exists(Folder & "/new/sub"))
            ' A share path keeps its leading "\\" (Mono reads "\\tmp\..." as /tmp/...).
            Dim share = "\\" & Folder.Substring(1).Replace("/", "\")
            ' With Folder at /tmp/t001/x, share is \\tmp\t001\x; CreateDir rewrites its argument,
            ' collapsing the doubled backslash after the share.
            folderToCreate = share & "\\unc"
            Misc.CreateDir(folderToCreate)
            Assert.Equal(share & "\unc", folderToCreate)
        End Sub

        <Fact> Public Sub ProcessesAreWaitedForAndKilledByName()
            Dim ticks = 0
            Using t As New Timer With {.Interval = 50}
                AddHandler t.Tick, Sub() ticks += 1
                t.Start()
                Dim started = Now
                ' A WinForms timer ticks only while this thread pumps messages, so ticks above
                ' zero show that the one-second wait keeps the message loop running; the range
                ' allows some slack.
                Misc.ProcessUserequests(1)
                Assert.InRange((Now - started).TotalSeconds, 1, 3)
            End Using
            Assert.True(ticks > 0)

            ' Mod binds before &, so a process id of 123456 gives t001sleep3456; a copy of sleep
            ' under that name lets ProcessKillAll find it by name.
            Dim name = "t001sleep" & Process.GetCurrentProcess().Id Mod 10000, exe = IO.Path.Combine(Folder, name)
            IO.File.Copy("/bin/sleep", exe)
            Using sleeper = Process.Start(exe, "30")
                Misc.ProcessKillAll(name)
                ' Exiting within five seconds of a thirty-second sleep shows that the process was
                ' killed.
                Assert.True(sleeper.WaitForExit(5000))
            End Using
        End Sub
    End Class
End Namespace
