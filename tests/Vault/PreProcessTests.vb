Namespace Global.dordaTo.Vault.Common.Tests
    <Collection("Vault")>
    Public Class PreProcessTests
        Inherits EntityVaultSeed

        Private ReadOnly setts As New Settings.PP.JobPreProcessSettings With {.VaultClientInstallPath = VaultStandIn.StandInVault.VaultClientInstallPath}

        Private Sub Run(ParamArray ents() As Entitys.VaultEntity)
            U.ValidatePreProcessConditions(ents, New VaultStandIn.StandInJobProcessorServices(U.Connection), setts)
        End Sub

        ''' <summary>Each queued job as "description|parameters" (the GUID left out).</summary>
        Private Function Queued() As IEnumerable(Of String)
            Return V.Jobs.Select(Function(j) j.Description.Replace(Utils.JobNameJobPreProcessor, "pre") & "|" & String.Join(",", j.Params.Where(Function(p) p.Key <> "GUID").Select(Function(p) p.Key & "=" & p.Value)))
        End Function

        ''' <summary>
        ''' A file that meets the condition gets its copied and set values, its folder's values, the
        ''' property sync and revision block of the Vault client's job DLLs (each a new version), and
        ''' then its jobs, queued for the last version.
        ''' </summary>
        <Fact> Public Sub FilePreProcessingRunsEveryStepThenQueuesItsJobs()
            Dim f = NewFile("$/Projects/P1/Drawings/A.idw")
            Dim p1 = Ent(FLDR, V.AddFolder("$/Projects/P1"))
            SetProp(p1, "Title", "project") : SetProp(p1, "Project", "P-100")
            Dim e = Ent(FILE, f.Id)
            SetProp(e, "Title", "drawing") : SetProp(e, "Description", "D")
            Dim pc As New Settings.PP.FilePreProcessCondition With {.PropertyConditionLists = Condition("Title", "drawing"), .SyncProperties = True, .UpdateRevisionBlock = True}
            pc.CopyPropertyValues.Add(Mapping("Description", "Thumbnail"))
            pc.SetPropertyValues.Add(Cond("Title", "%USERNAME%"))
            pc.FolderToFilePropertySyncConditions.Add(New Settings.FolderToFilePropertySyncCondition With {.FolderPropertyConditionLists = Condition("Title", "project"), .PropertyMappings = {Mapping("Project", "Project")}.ToList()})
            pc.Jobs.Add(Job("Export PDF", "FileId", "%EntityId%"))
            setts.FilePreProcessConditions.Add(pc)
            Run(e)
            Dim last = Latest(f.MasterId)
            Assert.Equal({6, last.Id}, {CLng(last.VerNum), e.ID})
            Assert.Equal("Revision block updated", last.Comm)
            Assert.Equal({"D", "anna", "P-100"}, {Prop(e, "Thumbnail"), Prop(e, "Title"), Prop(e, "Project")})
            Assert.Equal({"Export PDF: A.idw|FileId=" & last.Id}, Queued())
        End Sub

        ''' <summary>Each step runs only when asked, and a file that fails the condition is left alone.</summary>
        <Fact> Public Sub FileStepsRunOnlyWhenAskedAndConditionsHold()
            Dim a = NewFile("$/D/A.idw"), b = NewFile("$/D/B.idw")
            V.SetProperty("FILE", a.Id, "Title", "go")
            setts.FilePreProcessConditions.Add(New Settings.PP.FilePreProcessCondition With {.PropertyConditionLists = Condition("Title", "go"), .SyncProperties = True})
            setts.FilePreProcessConditions(0).Jobs.Add(Job("Export"))
            Run(Ent(FILE, a.Id), Ent(FILE, b.Id))
            Assert.Equal("Properties synchronized", Latest(a.MasterId).Comm)
            Assert.Equal(2, Latest(a.MasterId).VerNum)
            Assert.Equal(1, Latest(b.MasterId).VerNum)
            Assert.Equal({"Export: A.idw|"}, Queued())
        End Sub

        Private Shared Function Sync(fileTitle As String, folderTitle As String, ParamArray maps() As dordaTo.Common.Settings.PropertyMapping) As Settings.FolderToFilePropertySyncCondition
            Return New Settings.FolderToFilePropertySyncCondition With {.FilePropertyConditionLists = Condition("Title", fileTitle), .FolderPropertyConditionLists = Condition("Title", folderTitle), .PropertyMappings = maps.ToList()}
        End Function

        ''' <summary>
        ''' The first condition that the file and a folder above it (below the root) meet is applied:
        ''' values of that folder or static ones, an existing value kept unless overwritten.
        ''' </summary>
        <Fact> Public Sub SyncronizeFolderToFilePropertys()
            V.AddPropertyDefinition(AllClasses, "Stage", "Stage", isSystem:=True)
            Dim e = Ent(FILE, NewFile("$/Projects/P1/Sub/A.ipt").Id)
            Dim p1 = Ent(FLDR, V.AddFolder("$/Projects/P1"))
            SetProp(p1, "Title", "project") : SetProp(p1, "Project", "P-100") : SetProp(p1, "Description", "from P1")
            SetProp(Ent(FLDR, V.AddFolder("$/Projects/P1/Sub")), "Title", "sub")
            SetProp(e, "Title", "part") : SetProp(e, "Description", "kept")
            U.SyncronizeFolderToFilePropertys(e, {Sync("drawing", "sub", Mapping("", "Stage", staticValue:="c0")),
                Sync("part", "project", Mapping("Project", "Project"), Mapping("Description", "Description", False), Mapping("", "Stage", False, "fixed")),
                Sync("part", "sub", Mapping("", "Title", staticValue:="c2"))}.ToList())
            Assert.Equal({"part", "P-100", "kept", "fixed"}, {"Title", "Project", "Description", "Stage"}.Select(Function(n) Prop(e, n)))
            Assert.Equal(2, e.Ent.VerNum)
            SetProp(Ent(FLDR, 1), "Title", "root")
            U.SyncronizeFolderToFilePropertys(e, {Sync("part", "root", Mapping("", "Stage", staticValue:="root"))}.ToList())
            Assert.Equal({2, "fixed"}, {e.Ent.VerNum, Prop(e, "Stage")})
            ' A file in the root, whose root fails the folder conditions, is left alone.
            Dim r = Ent(FILE, NewFile("$/R.ipt").Id)
            SetProp(r, "Title", "part")
            U.SyncronizeFolderToFilePropertys(r, {Sync("part", "project", Mapping("", "Stage", staticValue:="x"))}.ToList())
            Assert.Equal({1, Nothing}, {r.Ent.VerNum, Prop(r, "Stage")})
        End Sub

        ''' <summary>
        ''' An item that meets the condition gets its values and jobs; its primary and secondary files
        ''' are queued for pre-processing with ItemID at their latest version, and as linked, without
        ''' ItemID, for its file jobs. Before that, its item-to-file sync writes its Title into their latest versions.
        ''' </summary>
        <Fact> Public Sub ItemQueuesItsLinkedFiles()
            Dim itm = V.AddItem("I-1"), a = NewFile("$/D/A.ipt"), b = NewFile("$/D/B.idw"), c = NewFile("$/D/C.pdf")
            V.LinkFileToItem(itm.Id, a.Id) : V.LinkFileToItem(itm.Id, b.Id, Autodesk.Connectivity.WebServices.ItemFileLnkTypOpt.Secondary) : V.LinkFileToItem(itm.Id, c.Id, Autodesk.Connectivity.WebServices.ItemFileLnkTypOpt.Tertiary)
            Dim a2 = U.Connection.WebServiceManager.DocumentServiceExtensions.UpdateFileCategories({a.MasterId}, {V.AddCategory("FILE", "Part")}, "")(0)
            V.SetProperty("ITEM", itm.Id, "Title", "go")
            Dim pc As New Settings.PP.ItemPreProcessCondition With {.PropertyConditionLists = Condition("Title", "go"), .QuePreProcessJobsForFilesLinkedToItem = True}
            pc.SetPropertyValues.Add(Cond("Project", "P-1")) : pc.Jobs.Add(Job("Item job")) : pc.FileJobs.Add(Job("File job"))
            pc.ItemFileSyncs.Add(New Settings.ItemFileSync With {.From = "Title", .To = "Description"})
            setts.ItemPreProcessConditions.Add(pc)
            Run(Ent(ITEM, itm.Id), Ent(ITEM, V.AddItem("I-2").Id))
            Assert.Equal("P-1", V.GetProperty("ITEM", U.Connection.WebServiceManager.ItemService.GetItemsByIds({itm.Id})(0).MaxCommittedId, "Project"))
            Dim pre = Function(f As Autodesk.Connectivity.WebServices.File, more As String) "pre: " & f.Name & "|EntityId=" & f.Id & ",EntityClassId=FILE" & more
            Dim a3 = Latest(a.MasterId), b2 = Latest(b.MasterId)
            Assert.Equal({"go", "go", Nothing}, {a3, b2, Latest(c.MasterId)}.Select(Function(f) V.GetProperty("FILE", f.Id, "Description")))
            Assert.Equal({"Item job: I-1|", pre(a3, ",ItemID=" & itm.Id), pre(b2, ",ItemID=" & itm.Id), pre(a, ""), pre(b, "")}, Queued())
        End Sub

        ''' <summary>A change order that meets the condition queues its jobs, then its items and its files (with ChangeOrderID).</summary>
        <Fact> Public Sub ChangeOrderQueuesItsItemsAndFiles()
            Dim c = V.AddChangeOrder("CO-1"), itm = V.AddItem("I-1"), f = NewFile("$/D/A.ipt")
            V.AssociateWithChangeOrder(c.Id, "ITEM", itm.Id) : V.AssociateWithChangeOrder(c.Id, "FILE", f.Id)
            V.SetProperty("CO", c.Id, "Title", "T")
            Dim pc As New Settings.PP.ChangeOrderPreProcessCondition With {.QuePreProcessJobsForItemsLinkedToChangeOrder = True, .QuePreProcessJobsForFilesLinkedToChangeOrder = True}
            pc.CopyPropertyValues.Add(Mapping("Title", "Description")) : pc.Jobs.Add(Job("CO job"))
            setts.ChangeOrderPreProcessConditions.Add(pc)
            Run(Ent(CO, c.Id))
            Assert.Equal("T", V.GetProperty("CO", c.Id, "Description"))
            Assert.Equal({"CO job: CO-1|", "pre: I-1|EntityId=" & itm.Id & ",EntityClassId=ITEM", "pre: A.ipt|EntityId=" & f.Id & ",EntityClassId=FILE,ChangeOrderID=" & c.Id}, Queued())
        End Sub

        ''' <summary>A folder that meets the condition queues its jobs, then its files (and its sub-folders' when asked) with their FolderID.</summary>
        <Fact> Public Sub FolderQueuesItsFiles()
            Dim a = NewFile("$/P/A.ipt"), b = NewFile("$/P/S/B.ipt")
            Dim p = Ent(FLDR, a.FolderId)
            Dim pc As New Settings.PP.FolderPreProcessCondition With {.QuePreProcessJobsForFilesInFolder = True}
            pc.SetPropertyValues.Add(Cond("Project", "P-1")) : pc.Jobs.Add(Job("Folder job"))
            setts.FolderPreProcessConditions.Add(pc)
            Run(p)
            pc.IncludeSubfolders = True
            Run(p)
            Dim pre = Function(f As Autodesk.Connectivity.WebServices.File) "pre: " & f.Name & "|EntityId=" & f.Id & ",EntityClassId=FILE,FolderID=" & f.FolderId
            Assert.Equal({"Folder job: P|", pre(a), "Folder job: P|", pre(a), pre(b)}, Queued())
            Assert.Equal("P-1", Prop(p, "Project"))
        End Sub

        ''' <summary>A custom object that meets the condition gets its values and jobs; a locked one stops the run before its jobs.</summary>
        <Fact> Public Sub CustomObjectGetsItsValuesAndJobs()
            Dim a = Ent(CUSTENT, NewCustEnt("Office", "Room 1").Id), b = Ent(CUSTENT, NewCustEnt("Desk", "Desk 1").Id)
            SetProp(a, "Title", "go") : SetProp(b, "Title", "no")
            Dim pc As New Settings.PP.CustomObjectPreProcessCondition With {.PropertyConditionLists = Condition("Title", "go")}
            pc.CopyPropertyValues.Add(Mapping("Title", "Description")) : pc.SetPropertyValues.Add(Cond("Project", "%USERNAME%")) : pc.Jobs.Add(Job("Office job"))
            setts.CustomObjectPreProcessConditions.Add(pc)
            Run(a, b)
            Assert.Equal({"go", "anna", Nothing, Nothing}, {Prop(a, "Description"), Prop(a, "Project"), Prop(b, "Description"), Prop(b, "Project")})
            Assert.Equal({"Office job: Room 1|"}, Queued())
            V.SetLocked("CUSTENT", a.ID, True)
            Assert.Throws(Of Exception)(Sub() Run(Ent(CUSTENT, a.ID)))
            Assert.Single(V.Jobs)
        End Sub
    End Class
End Namespace
