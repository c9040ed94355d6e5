Namespace Global.dordaTo.Vault.Common.Tests
    <Collection("Vault")>
    Public Class FilesTests
        ''' <summary>
        ''' Field initializers run in order, so S and its connection exist before ws is read from
        ''' it.
        ''' </summary>
        Private ReadOnly S As New FileVaultSeed
        Private ReadOnly ws As Autodesk.Connectivity.WebServicesTools.WebServiceManager = S.U.Connection.WebServiceManager

        ''' <summary>An assembly on two parts, the second part also used by the first.</summary>
        Private Function Assembly() As Autodesk.Connectivity.WebServices.File()
            ' C sits in another folder and is used by both A and B. This tests that a file reached
            ' twice is gathered once.
            Dim a = S.File("$/D/A.iam"), b = S.File("$/D/B.ipt"), c = S.File("$/Lib/C.ipt")
            S.V.AddFileDependency(a.Id, b.Id) : S.V.AddFileDependency(a.Id, c.Id) : S.V.AddFileDependency(b.Id, c.Id)
            Return {a, b, c}
        End Function

        <Fact> Public Sub AssemblyFilesAreGatheredAndWritten()
            Dim f = Assembly()
            ' The top file comes first, and C appears once although A and B both reference it.
            Assert.Equal({"A.iam", "B.ipt", "C.ipt"}, S.U.GetLatestFileAssociations(f(0)).Select(Function(x) x.Name))
            Dim target = S.Local("out")
            Dim written = S.U.AcquireFilesLatest(f(0), Autodesk.DataManagement.Client.Framework.Vault.Settings.AcquireFilesSettings.AcquisitionOption.Download, targetFolder:=target)
            Assert.Equal(3, written.Count)
            ' File content defaults to the file's name, so C.ipt's text is "C.ipt".
            Assert.Equal("C.ipt", IO.File.ReadAllText(IO.Path.Combine(target, "C.ipt")))
        End Sub

        <Fact> Public Sub AssociationsLatestAndRevisionTopFirstWithoutDuplicates()
            Dim f = Assembly()
            ' A file that uses the top file stays out.
            Dim user = S.File("$/D/Top.iam") : S.V.AddFileDependency(user.Id, f(0).Id)
            ' After B gets a new version, the latest associations return that version's ID. The
            ' revision associations still return B's first ID.
            Dim b2 = S.NewVersion(f(1), "b2")
            Dim latest = S.U.GetLatestFileAssociations(f(0))
            Assert.Equal({f(0).Id, b2.Id, f(2).Id}, latest.Select(Function(x) x.Id))
            Assert.Equal({f(0).Id, f(1).Id, f(2).Id}, S.U.GetLatestRevisionFileAssociations(f(0)).Select(Function(x) x.Id))
            ' Take(2) checks only that A comes first and B next at the first level.
            Assert.Equal({"A.iam", "B.ipt"}, S.U.GetLatestFileAssociations(f(0), FirstLevelOnly:=True).Select(Function(x) x.Name).Take(2))
        End Sub

        <Fact> Public Sub IsInventorDwgReadsTheProvider()
            Dim d = S.File("$/D/A.dwg"), c = S.File("$/D/B.dwg")
            S.V.SetProperty("FILE", d.Id, "Provider", "Inventor DWG") : S.V.SetProperty("FILE", c.Id, "Provider", "AutoCAD")
            Assert.True(S.U.IsInventorDWG(d.Id))
            Assert.False(S.U.IsInventorDWG(c.Id))
        End Sub

        <Fact> Public Sub DownloadFileSkipsOverwritesSilentlyOrAsks()
            Dim f = S.File("$/D/A.ipt", "vault"), folder = S.Local("dl"), local = IO.Path.Combine(folder, "A.ipt")
            IO.Directory.CreateDirectory(folder)
            IO.File.WriteAllText(local, "local")
            ' Without asking, an existing local file is kept and the result is an empty string.
            Assert.Equal("", S.U.DownloadFile(f, folder, False))
            Assert.Equal("local", IO.File.ReadAllText(local))
            Dim result As String = Nothing
            ' Answering No to the one dialog keeps the local file and again returns an empty
            ' string.
            Dim asked = FileVaultSeed.Answering(Sub() result = S.U.DownloadFile(f, folder, True, False), DialogResult.No)
            Assert.Equal("", result)
            Assert.Single(asked)
            Assert.Equal("local", IO.File.ReadAllText(local))
            ' Answering Yes overwrites the local file with the vault content and returns its path.
            FileVaultSeed.Answering(Sub() result = S.U.DownloadFile(f, folder, True, False), DialogResult.Yes)
            Assert.Equal(local, result)
            Assert.Equal("vault", IO.File.ReadAllText(local))
            IO.File.WriteAllText(local, "local")
            ' The array overload with a target folder overwrites without any dialog being answered
            ' and returns the local paths.
            Assert.Equal({local}, S.U.DownloadFile({f}, targetFolder:=folder))
            Assert.Equal("vault", IO.File.ReadAllText(local))
            ' Without a folder the file goes to the working folder of its vault folder.
            Assert.Equal(S.Local("work", "D", "A.ipt"), S.U.DownloadFile(f))
        End Sub

        <Fact> Public Sub AcquireRevisionLatestAndActualPickTheirVersions()
            ' A references B while B holds "b1". B then gets "b2", a lifecycle definition and
            ' state change, and finally "b5".
            Dim a = S.File("$/D/A.iam"), b = S.File("$/D/B.ipt", "b1")
            S.V.AddFileDependency(a.Id, b.Id)
            S.NewVersion(b, "b2")
            Dim lc = S.V.AddLifeCycleDefinition("Release", "Work", "*Released")
            Dim ext = ws.DocumentServiceExtensions
            ext.UpdateFileLifeCycleDefinitions({b.MasterId}, {lc.Id}, {lc.StateArray(1).Id}, "")
            ext.UpdateFileLifeCycleStates({b.MasterId}, {lc.StateArray(0).Id}, "")
            S.NewVersion(b, "b5")
            Dim opt = Autodesk.DataManagement.Client.Framework.Vault.Settings.AcquireFilesSettings.AcquisitionOption.Download
            Dim read = Function(folder As String) IO.File.ReadAllText(IO.Path.Combine(folder, "B.ipt"))
            S.U.AcquireFilesActual(a, opt, targetFolder:=S.Local("actual"))
            S.U.AcquireFilesRevision(a, opt, targetFolder:=S.Local("revision"))
            S.U.AcquireFilesLatest(a, opt, targetFolder:=S.Local("latest"))
            ' Actual takes the version A's reference was recorded on (b1), Latest takes the newest
            ' (b5), and Revision takes b2, B's content when its lifecycle was changed.
            Assert.Equal({"b1", "b2", "b5"}, {read(S.Local("actual")), read(S.Local("revision")), read(S.Local("latest"))})
        End Sub

        <Fact> Public Sub ReplicateFolderStructureCreatesTheSubfoldersUnderTheRootWorkingFolder()
            S.V.AddFolder("$/P/A/B") : S.V.AddFolder("$/Q")
            ' Only the subtree of the given folder is created under the working folder, so $/Q
            ' gets no local folder.
            S.U.ReplicateFolderStructureToWorkarea(ws.DocumentService.GetFolderByPath("$/P"))
            Assert.True(IO.Directory.Exists(S.Local("work", "P", "A", "B")))
            Assert.False(IO.Directory.Exists(S.Local("work", "Q")))
        End Sub

        <Fact> Public Sub VaultFileLinkEncodesSpacesDollarAndSlashes()
            Dim f = S.File("$/My Designs/A 1.ipt")
            ' In the object path, "$" becomes %24, "/" becomes %2F and spaces become %20. The
            ' server and vault names are inserted as given.
            Assert.Equal("http://srv/AutodeskDM/Services/EntityDataCommandRequest.aspx?Vault=Vault&ObjectId=%24%2FMy%20Designs%2FA%201.ipt&ObjectType=File&Command=Select",
                         S.U.GetVaultFileFullLink(f, "srv", "Vault"))
        End Sub
    End Class
End Namespace
