Namespace Global.dordaTo.Vault.Common.Tests
    <Collection("Vault")>
    Public Class ScanAndQueueTests
        Inherits EntityVaultSeed

        ''' <summary>
        ''' Looks up a folder by its vault path for the overloads that take a folder.
        ''' </summary>
        Private Function Folder(path As String) As Autodesk.Connectivity.WebServices.Folder
            Return U.Connection.WebServiceManager.DocumentService.GetFolderByPath(path)
        End Function

        ''' <summary>
        ''' Only the job descriptions are returned, in queue order.
        ''' </summary>
        Private Function Queued() As IEnumerable(Of String)
            Return V.Jobs.Select(Function(j) j.Description)
        End Function

        ''' <summary>The folder's files, then those of its sub-folders at any depth; hidden ones stay out; each file found is reported.</summary>
        <Fact> Public Sub GetVaultedFilesWithAndWithoutSubFolders()
            NewFile("$/P/A.ipt") : NewFile("$/P/S/B.ipt") : NewFile("$/P/S/T/C.ipt") : NewFile("$/Q/D.ipt")
            V.AddFile("$/P", "Hidden.ipt", {1}, hidden:=True)
            Dim scanned As New List(Of String)
            ' Each reported path is added. The first scan reports A.ipt and the second reports all
            ' three files, so A.ipt appears twice.
            AddHandler U.ScanVaultEvent, AddressOf scanned.Add
            ' With False, only the folder's own files are returned, not those in S or S/T.
            Assert.Equal({"A.ipt"}, U.GetVaultedFiles("$/P", False).Select(Function(e) CStr(e.Ent.Name)))
            Assert.Equal({"$/P/A.ipt", "$/P/S/B.ipt", "$/P/S/T/C.ipt"}, U.GetVaultedFiles(Folder("$/P"), True).Select(Function(e) e.VaultFullName))
            Assert.Equal({"$/P/A.ipt", "$/P/A.ipt", "$/P/S/B.ipt", "$/P/S/T/C.ipt"}, scanned)
        End Sub

        ''' <summary>CancelWork set while scanning stops the scan after the current file, in the folder or a sub-folder.</summary>
        <Fact> Public Sub CancelWorkStopsTheScan()
            NewFile("$/P/A.ipt") : NewFile("$/P/B.ipt") : NewFile("$/P/S/C.ipt") : NewFile("$/P/S/D.ipt")
            Dim stopAt = "B.ipt"
            ' The lambda reads stopAt each time it runs, so changing stopAt later moves the stop
            ' point.
            AddHandler U.ScanVaultEvent, Sub(n) U.CancelWork = n.EndsWith(stopAt)
            Assert.Equal({"A.ipt", "B.ipt"}, U.GetVaultedFiles("$/P", True).Select(Function(e) CStr(e.Ent.Name)))
            stopAt = "C.ipt"
            ' CancelWork, left set by the first scan, does not stop this scan from starting, as
            ' the result shows.
            Assert.Equal({"A.ipt", "B.ipt", "C.ipt"}, U.GetVaultedFiles("$/P", True).Select(Function(e) CStr(e.Ent.Name)))
            ' Queuing by folder scans the same way, so the C.ipt stop leaves D.ipt unqueued.
            U.QueFileJobsByFolder(Job("Print"), Folder("$/P"), True)
            Assert.Equal({"Print: A.ipt", "Print: B.ipt", "Print: C.ipt"}, Queued())
        End Sub

        ''' <summary>
        ''' Each job whose conditions the file meets is queued: "%EntityId%" becomes the file's ID, a
        ''' GUID is added, and the job is named "&lt;job&gt;: &lt;file name&gt;".
        ''' </summary>
        <Fact> Public Sub QueJobsQueuesTheJobsWhoseConditionsHold()
            Dim f = NewFile("$/D/A.ipt")
            V.SetProperty("FILE", f.Id, "Title", "pdf")
            ' The uppercase %ENTITYID% is still replaced by the file id, as the parameter check
            ' shows.
            Dim pdf = Job("Export PDF", "FileId", "%ENTITYID%", "Format", "pdf"), dwf = Job("Export DWF")
            pdf.PropertyConditionLists = Condition("Title", "pdf") : pdf.Priority = 5
            dwf.PropertyConditionLists = Condition("Title", "dwf")
            ' dwf fails its condition. pdf is queued once from the array and once from the
            ' single-job overload, which gives two jobs.
            U.QueJobs({pdf, dwf}, Ent(FILE, f.Id))
            U.QueJobs(pdf, Ent(FILE, f.Id))
            Assert.Equal({"Export PDF: A.ipt", "Export PDF: A.ipt"}, Queued())
            Dim j = V.Jobs(0)
            Assert.Equal({"Export PDF", "5"}, {j.JobType, CStr(j.Priority)})
            ' GUID follows the given parameters.
            Assert.Equal({"FileId", "Format", "GUID"}, j.Params.Keys)
            Assert.Equal({CStr(f.Id), "pdf"}, {j.Params("FileId"), j.Params("Format")})
            Assert.True(Guid.TryParse(j.Params("GUID"), Nothing))
            ' Every queued job gets a GUID of its own.
            Assert.NotEqual(j.Params("GUID"), V.Jobs(1).Params("GUID"))
        End Sub

        <Fact> Public Sub QueFileJobsByFolderAndForAssociations()
            Dim a = NewFile("$/P/A.iam"), b = NewFile("$/P/S/B.ipt"), c = NewFile("$/Lib/C.ipt")
            ' A depends on B, and B depends on C, which lies outside $/P.
            V.AddFileDependency(a.Id, b.Id) : V.AddFileDependency(b.Id, c.Id)
            U.QueFileJobsByFolder(Job("Print"), Folder("$/P"), False)
            U.QueFileJobsByFolder(Job("Check"), Folder("$/P"), True)
            ' Associations are followed through the chain, so A, B and C each get the job.
            U.QueJobsForAssociations({Job("Pack")}, Ent(FILE, a.Id))
            Assert.Equal({"Print: A.iam", "Check: A.iam", "Check: B.ipt", "Pack: A.iam", "Pack: B.ipt", "Pack: C.ipt"}, Queued())
            ' A folder entity has no associations to queue, so the call throws.
            Assert.Throws(Of Exception)(Sub() U.QueJobsForAssociations({Job("Pack")}, Ent(FLDR, 1)))
        End Sub

        ''' <summary>Pre-process jobs go to the pre-processor with the entity's ID and class, and the caller's parameter when given.</summary>
        <Fact> Public Sub PreProcessJobsCarryTheEntity()
            Dim f = NewFile("$/D/A.ipt"), itm = V.AddItem("I-1")
            ' The caller's parameter comes after EntityId and EntityClassId.
            U.QueFilePreProcessJob(f.Id, 3, New KeyValuePair(Of String, String)("ItemID", "7"))
            U.QueFilePreProcessJob(f.Id, 1)
            U.QueItemPreProcessJob(itm.Id, 2)
            Assert.All(V.Jobs, Sub(j) Assert.Equal("dordaTo.Vault.JobHandler.JobPreProcessor", j.JobType))
            Assert.Equal({"A.ipt", "A.ipt", "I-1"}.Select(Function(n) "dordaTo.Vault.JobHandler.JobPreProcessor: " & n), Queued())
            Assert.Equal({"EntityId=" & f.Id & ",EntityClassId=FILE,ItemID=7", "EntityId=" & f.Id & ",EntityClassId=FILE", "EntityId=" & itm.Id & ",EntityClassId=ITEM"},
                         V.Jobs.Select(Function(j) String.Join(",", j.Params.Where(Function(p) p.Key <> "GUID").Select(Function(p) p.Key & "=" & p.Value))))
            Assert.Equal({3, 1, 2}, V.Jobs.Select(Function(j) j.Priority))
        End Sub
    End Class
End Namespace
