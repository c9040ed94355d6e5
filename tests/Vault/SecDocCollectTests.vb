Namespace Global.dordaTo.Vault.Common.Tests
    ''' <summary>
    ''' xUnit runs the tests of one collection one after another, which these tests need because
    ''' several of them assert on the shared system clipboard and on fixed names in the temp folder.
    ''' </summary>
    <Collection("Vault")>
    Public Class SecDocCollectTests
        ''' <summary>
        ''' xUnit creates a new class instance for each test, so each test gets its own seed vault
        ''' and its own root folder.
        ''' </summary>
        Private ReadOnly S As New FileVaultSeed
        ''' <summary>
        ''' Gives the tests direct calls to the document and item services, next to the Utils
        ''' methods under test.
        ''' </summary>
        Private ReadOnly ws As Autodesk.Connectivity.WebServicesTools.WebServiceManager = S.U.Connection.WebServiceManager

        ''' <summary>A model file with its secondary document (a design-visualization attachment).</summary>
        Private Function Model(vaultPath As String) As Autodesk.Connectivity.WebServices.File
            ' The attachment takes the model's full name plus ".pdf", so "$/D/A.iam" yields
            ' "A.iam.pdf". The name assertions in every test below depend on this naming.
            Dim f = S.File(vaultPath), d = S.File(vaultPath & ".pdf")
            S.Attach(f, d)
            ' The model is returned, not its attachment, because callers pass it as the parent
            ' whose secondary documents are collected.
            Return f
        End Function

        ''' <summary>
        ''' Names keeps the enumeration order, so the Assert.Equal calls on these arrays check order
        ''' as well as membership.
        ''' </summary>
        Private Shared Function Names(files As IEnumerable(Of Autodesk.Connectivity.WebServices.File)) As String()
            Return files.Select(Function(f) f.Name).ToArray()
        End Function

        ''' <summary>
        ''' Every test starts from this collector: it is not recursive and is enabled for files,
        ''' folders and items, so any of those can be passed as a selection. Properties are spelled
        ''' as they stand in the settings class.
        ''' </summary>
        Private Shared Function Collector(Optional recurse As Boolean = False) As Settings.SD.SDCollector
            Return New Settings.SD.SDCollector With {.DisplayName = "Get PDFs", .Recurce = recurse,
                .EnableCommandForEntitys = New List(Of Enums.VaultEntityType) From {Enums.VaultEntityType.FILE, Enums.VaultEntityType.FLDR, Enums.VaultEntityType.ITEM}}
        End Function

        <Fact> Public Sub SecondaryDocumentsOfTheSelectionAreCollectedToTheClipboard()
            Dim p = Model("$/D/Selected.ipt")
            ' The lookup uses "get pdfs" in lower case but still finds the collector named "Get
            ' PDFs", so the name match ignores case.
            Dim sdc = S.U.GetSecDocCollector("get pdfs", New List(Of Settings.SD.SDCollector) From {Collector()}, Autodesk.Connectivity.Explorer.Extensibility.SelectionTypeId.File)
            Dim docs = S.U.GetSecDocs({New Entitys.VaultEntity(S.U, p)}, sdc)
            Assert.Equal({"Selected.ipt.pdf"}, Names(docs))
            ' Each document is downloaded into the user's temp folder under its own file name.
            Dim local = S.U.DownloadSecDocs(docs.ToArray(), sdc)
            Assert.Equal({IO.Path.Combine(Global.Microsoft.VisualBasic.FileIO.SpecialDirectories.Temp, "Selected.ipt.pdf")}, local)
            Assert.Equal("Selected.ipt.pdf", IO.File.ReadAllText(local(0)))
            ' With ZipIT off, the downloaded paths themselves end up on the clipboard as a
            ' file-drop list.
            Assert.Equal(local, Clipboard.GetFileDropList().Cast(Of String))
        End Sub

        ''' <summary>
        ''' The first collector that matches both the name and the selection type is returned. For
        ''' Item, list(0) is folder-only and list(1) has another name, so list(2) wins. For Folder,
        ''' list(0) already matches. No collector enables change orders, so that lookup throws.
        ''' </summary>
        <Fact> Public Sub CollectorIsFoundByNameAndEntityTypeOrNotAtAll()
            Dim folderOnly = Collector() : folderOnly.EnableCommandForEntitys = New List(Of Enums.VaultEntityType) From {Enums.VaultEntityType.FLDR}
            Dim other = Collector() : other.DisplayName = "Other"
            Dim list = New List(Of Settings.SD.SDCollector) From {folderOnly, other, Collector()}
            Assert.Same(list(2), S.U.GetSecDocCollector("Get PDFs", list, Autodesk.Connectivity.Explorer.Extensibility.SelectionTypeId.Item))
            Assert.Same(list(0), S.U.GetSecDocCollector("Get PDFs", list, Autodesk.Connectivity.Explorer.Extensibility.SelectionTypeId.Folder))
            Assert.Equal("Sec Doc Collector not found", Assert.Throws(Of Exception)(Function() S.U.GetSecDocCollector("Get PDFs", list, Autodesk.Connectivity.Explorer.Extensibility.SelectionTypeId.ChangeOrder)).Message)
        End Sub

        <Fact> Public Sub FromFilesRecurseIntoAssociationsUnderParentAndDocumentConditions()
            Dim a = Model("$/D/A.iam"), b = Model("$/D/B.ipt")
            S.V.AddFileDependency(a.Id, b.Id)
            Dim sdc = Collector()
            ' Without Recurce only the selected file's own attachment is returned, even though A
            ' depends on B.
            Assert.Equal({"A.iam.pdf"}, Names(S.U.GetSecDocs({a}, sdc)))
            sdc.Recurce = True
            ' With Recurce the dependency is followed, and the parent's document comes before the
            ' child's.
            Assert.Equal({"A.iam.pdf", "B.ipt.pdf"}, Names(S.U.GetSecDocs({a}, sdc)))
            S.V.SetProperty("FILE", b.Id, "Description", "Released")
            ' The parent condition is checked against each parent file. Only B has Description
            ' "Released", so A.iam.pdf drops out while B is still reached through A.
            sdc.ParentPropertyConditionLists = VaultSeed.Condition("Description", "Released")
            Assert.Equal({"B.ipt.pdf"}, Names(S.U.GetSecDocs({a}, sdc)))
            ' The document condition is checked against the secondary document's own properties.
            ' Neither PDF has Description "Checked", so nothing is left.
            sdc.SDPropertyConditionLists = VaultSeed.Condition("Description", "Checked")
            Assert.Empty(S.U.GetSecDocs({a}, sdc))
        End Sub

        <Fact> Public Sub FromFoldersRecurseAndFollowLinks()
            Model("$/D/P.ipt") : Model("$/D/S/Q.ipt")
            Dim l = Model("$/X/L.ipt"), ls = Model("$/X/LS.ipt")
            ' L and LS live in $/X but are linked into $/D and $/D/S, so they can only be reached
            ' through links.
            S.V.AddLink(S.V.AddFolder("$/D"), "FILE", l.Id) : S.V.AddLink(S.V.AddFolder("$/D/S"), "FILE", ls.Id)
            Dim d = ws.DocumentService.GetFolderByPath("$/D"), sdc = Collector()
            ' Only files directly in $/D count at first: Q sits in a subfolder, and L is only a
            ' link.
            Assert.Equal({"P.ipt.pdf"}, Names(S.U.GetSecDocs({d}, sdc)))
            sdc.IncludeLinks = True
            ' The folder is passed wrapped in a VaultEntity this time, so GetSecDocs accepts both
            ' the raw folder and the wrapper.
            Assert.Equal({"P.ipt.pdf", "L.ipt.pdf"}, Names(S.U.GetSecDocs({New Entitys.VaultEntity(S.U, d)}, sdc)))
            sdc.Recurce = True
            ' With both links and recursion on, the asserted order is P, Q, then L, LS.
            Assert.Equal({"P.ipt.pdf", "Q.ipt.pdf", "L.ipt.pdf", "LS.ipt.pdf"}, Names(S.U.GetSecDocs({d}, sdc)))
            ' Only the link placed directly on $/D is returned. LS is linked under the subfolder,
            ' so it is not.
            Assert.Equal({l.Id}, S.U.GetLinks(New Entitys.VaultEntity(S.U, d), Enums.VaultEntityType.FILE).Select(Function(k) k.ToEntId))
            ' No folder-type links exist, so asking for FLDR links with the extra flag gives an
            ' empty result.
            Assert.Empty(S.U.GetLinks(New Entitys.VaultEntity(S.U, d), Enums.VaultEntityType.FLDR, True))
        End Sub

        <Fact> Public Sub FromItemsAllLinkTypesAttachmentsAndBomOnceEach()
            Dim p = Model("$/D/P.ipt"), q = Model("$/D/Q.ipt"), r = Model("$/D/R.ipt"), c = Model("$/D/C.ipt")
            Dim item = S.V.AddItem("100"), child = S.V.AddItem("200")
            S.V.LinkFileToItem(item.Id, p.Id)
            S.V.LinkFileToItem(item.Id, q.Id, Autodesk.Connectivity.WebServices.ItemFileLnkTypOpt.Tertiary)
            S.V.LinkFileToItem(child.Id, c.Id, Autodesk.Connectivity.WebServices.ItemFileLnkTypOpt.Secondary)
            S.V.LinkFileToItem(child.Id, p.Id, Autodesk.Connectivity.WebServices.ItemFileLnkTypOpt.StandardComponent)
            S.V.AddBomChild(item.Id, child.Id)
            ' Attachments can only be changed on an item opened for edit. The committed result
            ' replaces item, so later calls use the ID that the commit returns.
            Dim edit = ws.ItemService.EditItems({item.RevId})(0)
            ws.ItemService.UpdateAttachments(edit.RevId, {New Autodesk.Connectivity.WebServices.Attmt With {.FileId = r.Id}, New Autodesk.Connectivity.WebServices.Attmt With {.FileId = p.Id}})
            item = ws.ItemService.UpdateAndCommitItems({edit})(0)
            ' P is reported twice, once as the linked file and once as an attachment.
            Assert.Equal({p.Id, q.Id, r.Id, p.Id}, S.U.GetFileIDsAssociatedWithItem(item.Id))
            Dim sdc = Collector()
            ' GetSecDocs returns P's document once even though P is associated twice. The child's
            ' files need recursion.
            Assert.Equal({"P.ipt.pdf", "Q.ipt.pdf", "R.ipt.pdf"}, Names(S.U.GetSecDocs({item}, sdc)))
            sdc.Recurce = True
            ' Recursion follows the BOM row to the child and adds C. P, which the child also
            ' links, does not appear a second time.
            Assert.Equal({"P.ipt.pdf", "Q.ipt.pdf", "R.ipt.pdf", "C.ipt.pdf"}, Names(S.U.GetSecDocs({New Entitys.VaultEntity(S.U, item)}, sdc)))
        End Sub

        <Fact> Public Sub DesignVizAssocOfActiveVersionOnlyOrAll()
            Dim p = Model("$/D/P.ipt"), old = S.File("$/D/Old.pdf")
            Dim p2 = S.NewVersion(p, "v2")
            ' The extra attachment goes on version 1, after version 2 already exists.
            S.Attach(p, old)
            ' Asking by ID gives only the attachments of the version asked for, so Old.pdf, which
            ' sits on version 1, is missing.
            Assert.Equal({"P.ipt.pdf"}, Names(S.U.GetDesignVizAssoc(p2.Id)))
            ' With False, the attachments of every version are listed. P.ipt.pdf appears once per
            ' version, followed by Old.pdf.
            Assert.Equal({"P.ipt.pdf", "P.ipt.pdf", "Old.pdf"}, Names(S.U.GetDesignVizAssoc(p2, False)))
        End Sub

        <Fact> Public Sub DownloadSecDocsZipsPrintsAndReports()
            Dim docs = {S.File("$/D/PrintedA.pdf", "a"), S.File("$/D/PrintedB.pdf", "b")}
            Dim sdc = Collector() : sdc.ZipIT = True : sdc.PrintIT = True : sdc.PrintITPrinter = "Plotter 2"
            ' The log is deleted first so the polling below only sees print requests made by this
            ' test.
            Dim log = IO.Path.Combine(Environment.GetEnvironmentVariable("TEMP"), "AcroRd32.log")
            IO.File.Delete(log)
            Dim local As List(Of String) = Nothing
            ' The previous value is kept and restored in Finally so that a failing assertion
            ' cannot leave it changed for later tests.
            Dim previous = dordaTo.Common.Tests.Helpers.signal(15, New IntPtr(1))
            Dim shown As List(Of String)
            Try
                ' Answering replies OK to the dialogs in turn and returns each shown message as
                ' "caption|text".
                shown = FileVaultSeed.Answering(Sub() local = S.U.DownloadSecDocs(docs, sdc, displayStat:=True), DialogResult.OK, DialogResult.OK)
            Finally
                dordaTo.Common.Tests.Helpers.signal(15, previous)
            End Try
            Assert.Equal(2, shown.Count)
            ' The first dialog reports the count. The print question follows with an empty
            ' caption.
            Assert.Equal({"Secondary Document Search Result|Done collecting secondary documents. 2 found.", "|Continue with print?"}, shown)
            Dim zip = IO.Path.Combine(IO.Path.GetTempPath(), "PrintedA.pdf.zip")
            ' With ZipIT on, the clipboard holds only the archive, named after the first document
            ' plus ".zip".
            Assert.Equal({zip}, Clipboard.GetFileDropList().Cast(Of String))
            Using package = IO.Packaging.Package.Open(zip, IO.FileMode.Open, IO.FileAccess.Read)
                Assert.Equal({"/PrintedA.pdf", "/PrintedB.pdf"}, package.GetParts().Select(Function(x) x.Uri.ToString()).OrderBy(Function(x) x))
            End Using
            Dim deadline = Now.AddSeconds(10)
            ' Printing finishes on its own time, so the log is polled every 100 ms for up to 10
            ' seconds until every downloaded path is in it.
            Do Until (IO.File.Exists(log) AndAlso local.All(Function(x) IO.File.ReadAllText(log).Contains(x))) OrElse Now > deadline
                Threading.Thread.Sleep(100)
            Loop
            ' Each log line is the printed path and the printer name, separated by a tab.
            Assert.Contains(local(0) & vbTab & "Plotter 2", IO.File.ReadAllLines(log))
            Assert.Contains(local(1) & vbTab & "Plotter 2", IO.File.ReadAllLines(log))
            ' Print declined, no zip: the downloaded files go to the clipboard; nothing found is reported too.
            sdc.ZipIT = False
            FileVaultSeed.Answering(Sub() local = S.U.DownloadSecDocs(docs, sdc), DialogResult.Cancel)
            Assert.Equal(local, Clipboard.GetFileDropList().Cast(Of String))
            ' An empty selection still shows a single dialog with the count and asks nothing about
            ' printing.
            shown = FileVaultSeed.Answering(Sub() S.U.DownloadSecDocs({}, sdc, displayStat:=True), DialogResult.OK)
            Assert.Contains("0 found", Assert.Single(shown))
        End Sub
    End Class
End Namespace
