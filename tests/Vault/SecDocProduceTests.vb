Namespace Global.dordaTo.Vault.Common.Tests
    ''' <summary>
    ''' Tests in this collection run one after another, since they share fixed local folder names
    ''' under each seed.
    ''' </summary>
    <Collection("Vault")>
    Public Class SecDocProduceTests
        ''' <summary>
        ''' Each test gets a new instance, so Parent is created fresh in a new vault every time.
        ''' </summary>
        Private ReadOnly S As New FileVaultSeed
        Private ReadOnly ws As Autodesk.Connectivity.WebServicesTools.WebServiceManager = S.U.Connection.WebServiceManager
        ''' <summary>
        ''' Parent is the model that every SecDoc in this class belongs to. Its vault folder "$/D"
        ''' is what DuplicateFolderStructure mirrors on disk.
        ''' </summary>
        Private ReadOnly Parent As Autodesk.Connectivity.WebServices.File = S.File("$/D/Bracket.ipt")

        ''' <summary>The PDF the converter wrote for the parent, as the secondary document to handle.</summary>
        Private Function Exported(Optional content As String = "pdf", Optional duplicate As Boolean = False) As SecDoc
            ' The target name comes from the parent: "Bracket.ipt" becomes "Bracket.ipt.pdf" in
            ' the "sd" folder. With duplicate on, the vault folder "D" is inserted between the
            ' target folder and the file name.
            Dim sd As New SecDoc(New PdfCopy With {.TargetFolder = S.Local("sd"), .DuplicateFolderStructure = duplicate}, S.Local("work", "D", "Bracket.ipt"), Parent, S.U)
            ' The content differs per call so that tests can tell which export reached the vault.
            IO.File.WriteAllText(sd.SaveCopyAs.FileFullName, content)
            Return sd
        End Function

        Private Function Released() As Autodesk.Connectivity.WebServices.LfCycDef
            ' The second state is the one the uploader sets after upload. It is read back later as
            ' "Released".
            Dim lc = S.V.AddLifeCycleDefinition("Flexible Release Process", "Work In Progress", "*Released")
            S.V.AddCategory("FILE", "Engineering", lc.Id)
            Return lc
        End Function

        Private Shared Function Mapping(from As String, [to] As String, Optional value As String = Nothing, Optional overwrite As Boolean = True) As dordaTo.Common.Settings.PropertyMapping
            ' A static value is used exactly when one is passed. Nothing means the value is copied
            ' from the "from" property.
            Return New dordaTo.Common.Settings.PropertyMapping With {.FromProperty = from, .ToProperty = [to], .SetStaticValue = value IsNot Nothing, .StaticValue = value, .OverwriteExistingValue = overwrite}
        End Function

        <Fact> Public Sub ExportedDocumentIsUploadedAttachedAndTagged()
            S.V.SetProperty("FILE", Parent.Id, "Description", "Bracket 40")
            Dim sd = Exported()
            ' AttachToParent puts the upload next to the parent in "$/D" and makes it the parent's
            ' design-visualization attachment.
            Dim up = S.U.UploadSecDoc(sd, New Settings.SD.SDUploader With {.AttachToParent = True})
            Assert.Equal("$/D/Bracket.ipt.pdf", New Entitys.VaultEntity(S.U, up).VaultFullName)
            Assert.Equal({up.Id}, S.U.GetDesignVizAssoc(Parent).Select(Function(f) f.Id))
            S.U.TagSecDoc({New Settings.SD.SDTagger With {.PropertyMappings = New List(Of dordaTo.Common.Settings.PropertyMapping) From {Mapping("Description", "Description")}}}, sd, up)
            ' Tagging creates a newer version, so the property is read from the latest version
            ' rather than from up.
            Assert.Equal("Bracket 40", S.V.GetProperty("FILE", S.Latest(up.MasterId).Id, "Description"))
            Assert.Equal("pdf", S.Content(up.Id))
        End Sub

        <Fact> Public Sub TargetNameWithAndWithoutFolderStructureAndTranslator()
            Dim flat = Exported()
            ' The flat target is the parent name plus ".pdf" directly in the target folder.
            Assert.Equal(S.Local("sd", "Bracket.ipt.pdf"), flat.SaveCopyAs.FileFullName.Replace("\", "/"))
            Dim deep = Exported(duplicate:=True)
            Assert.Equal(S.Local("sd", "D", "Bracket.ipt.pdf"), deep.SaveCopyAs.FileFullName.Replace("\", "/"))
            ' Building the SecDoc with duplicate on also creates the mirrored "D" folder.
            Assert.True(IO.File.Exists(S.Local("sd", "D", "Bracket.ipt.pdf")))
            Assert.Equal("$/D/Bracket.ipt", deep.VaultParentFileFullName)
            Assert.Equal("{0AC6FD96-2F4D-42CE-8BE0-8AEA580399E4}", deep.InventorTranslatorAddInID)
            ' The translator ID follows the copy's Type and is recomputed after Type changes.
            CType(deep.SaveCopyAs, PdfCopy).Type = dordaTo.Common.Enums.FileType.STEP
            Assert.Equal("{90AF7F44-0C01-11D5-8E83-0010B541CD80}", deep.InventorTranslatorAddInID)
            CType(deep.SaveCopyAs, PdfCopy).Type = dordaTo.Common.Enums.FileType.IPT
            ' IPT has no translator, so the ID is Nothing.
            Assert.Null(deep.InventorTranslatorAddInID)
        End Sub

        <Fact> Public Sub RenameSecDocRenamesDropsExtensionAppendsValuesAndMovesInOrder()
            S.V.SetProperty("FILE", Parent.Id, "Part Number", "PN-1") : S.V.SetProperty("FILE", Parent.Id, "Revision", "A")
            ' The extension is written in upper case yet matches "Bracket.ipt.pdf", so extension
            ' matching ignores case.
            Dim pdf = New List(Of dordaTo.Common.Settings.Extension) From {New dordaTo.Common.Settings.Extension With {.Extension = ".PDF"}}
            Dim fnc As New Settings.FNC.Settings With {
                .FileNameChangers = New List(Of Settings.FNC.FileNameChanger) From {New Settings.FNC.FileNameChanger With {.FileTypes = pdf}},
                .FileTypeRemovers = pdf,
                .AddPropertyValueConditions = New List(Of Settings.FNC.AddPropertyValueCondition) From {New Settings.FNC.AddPropertyValueCondition With {.FileTypes = pdf,
                    .GetValueFromPropertys = New List(Of Settings.FNC.GetValueFromProperty) From {New Settings.FNC.GetValueFromProperty With {.Name = "Revision", .Delimiter = "_"}, New Settings.FNC.GetValueFromProperty With {.Name = "Project"}}}},
                .TargetFolderChangers = New List(Of Settings.FNC.TargetFolderChanger) From {New Settings.FNC.TargetFolderChanger With {.TargetFolder = S.Local("moved"), .FileTypes = pdf}}}
            Dim sd = Exported(), name = sd.SaveCopyAs.FileFullName, vEnt = New Entitys.VaultEntity(S.U, Parent)
            ' The steps run in this order: the name becomes the Part Number "PN-1", the remover
            ' drops the inner ".ipt", Revision is appended with "_" (empty Project adds nothing),
            ' and the file moves to "moved". The result is "PN-1_A.pdf".
            Assert.Equal(S.Local("moved", "PN-1_A.pdf"), S.U.RenameSecDoc(sd, name, fnc, vEnt).Replace("\", "/"))
            ' name is passed by reference and comes back holding the new path.
            Assert.Equal(S.Local("moved", "PN-1_A.pdf"), name.Replace("\", "/"))
            Assert.True(IO.Directory.Exists(S.Local("moved")))
            ' Without the remover the values go before the inner extension; a failed parent condition keeps the name.
            fnc.FileTypeRemovers = New List(Of dordaTo.Common.Settings.Extension)
            ' Project is not "X", so the folder changer is skipped and the file stays in "sd".
            fnc.TargetFolderChangers(0).ParentPropertyConditionLists = VaultSeed.Condition("Project", "X")
            name = sd.SaveCopyAs.FileFullName
            ' Appended values go in front of the last extension: "PN-1" + "_A" + ".ipt.pdf".
            Assert.Equal(S.Local("sd", "PN-1_A.ipt.pdf"), S.U.RenameSecDoc(sd, name, fnc, vEnt).Replace("\", "/"))
            ' A folder whose name holds the base name keeps its name.
            Dim inFolder As New SecDoc(New PdfCopy With {.TargetFolder = S.Local("Bracket")}, S.Local("work", "D", "Bracket.ipt"), Parent, S.U)
            ' The target folder "Bracket" contains the base name but is not renamed. Only the file
            ' name changes.
            Assert.Equal(S.Local("Bracket", "PN-1_A.ipt.pdf"), S.U.RenameSecDoc(inFolder, inFolder.SaveCopyAs.FileFullName, fnc, vEnt).Replace("\", "/"))
            S.V.SetProperty("FILE", Parent.Id, "Part Number", "")
            ' An empty Part Number cannot give a file name, so the rename throws instead of
            ' producing an empty name.
            Assert.Equal("Unable to extract new filename from property: Part Number", Assert.Throws(Of Exception)(Function() S.U.RenameSecDoc(sd, sd.SaveCopyAs.FileFullName, fnc, vEnt)).Message)
        End Sub

        <Fact> Public Sub UploadAddsThenChecksInWithCategoryPartNumberAndLifecycle()
            Dim lc = Released()
            S.V.AddFolder("$/SD")
            ' The folder is given with a backslash, "$\SD", yet the file lands in "$/SD".
            Dim uploader As New Settings.SD.SDUploader With {.AddToSpecifiedFolder = True, .AddToSpecifiedFolderFullName = "$\SD", .AddToCategory = True, .UpdatePartNumber = True, .SetFileLifeCycleStateAfterUpload = True}
            Dim first = S.U.UploadSecDoc(Exported("one"), uploader)
            Assert.Equal("$/SD", ws.DocumentService.GetFolderById(first.FolderId).FullName)
            ' The Part Number written is the parent's base name, "Bracket", with no extension.
            Assert.Equal({"Engineering", "Released", "Bracket"}, {first.Cat.CatName, first.FileLfCyc.LfCycStateName, CStr(S.V.GetProperty("FILE", first.Id, "Part Number"))})
            ' The next upload sets the lifecycle state before the check-in instead of after it,
            ' and writes the part number into Project.
            uploader.SetFileLifeCycleStateAfterUpload = False : uploader.SetFileLifeCycleStateBeforeUpload = True : uploader.UpdatePartNumberName = "Project"
            Dim second = S.U.UploadSecDoc(Exported("two"), uploader)
            Assert.Equal("Bracket", S.V.GetProperty("FILE", second.Id, "Project"))
            ' An existing file of the same name is checked in as a new version of the same master.
            Assert.Equal(first.MasterId, second.MasterId)
            Assert.Equal("two", S.Content(second.Id))
            ' With the state set before upload, the new version ends in "Work In Progress".
            Assert.Equal("Work In Progress", second.FileLfCyc.LfCycStateName)
            uploader.DeleteFileBeforeUpload = True
            Dim third = S.U.UploadSecDoc(Exported("three"), uploader)
            ' DeleteFileBeforeUpload removes the earlier file, so the upload starts a new master.
            Assert.NotEqual(first.MasterId, third.MasterId)
        End Sub

        <Fact> Public Sub UploadOverAnExistingFileChecksInTheExportedContent()
            Dim first = S.U.UploadSecDoc(Exported("one"), New Settings.SD.SDUploader)
            Dim second = S.U.UploadSecDoc(Exported("two"), New Settings.SD.SDUploader)
            ' Even with default settings, a repeated upload becomes version 2 of the same master
            ' and carries the new content.
            Assert.Equal({first.MasterId.ToString(), "2", "two"}, {second.MasterId.ToString(), second.VerNum.ToString(), S.Content(second.Id)})
        End Sub

        <Fact> Public Sub UploadAttachesToParentFileAndItemAndQueuesJobs()
            Dim item = S.V.AddItem("100")
            S.V.LinkFileToItem(item.Id, Parent.Id)
            Dim job As New Settings.Job With {.Name = "Publish"}
            job.JobParameters.Add(New Settings.JobParameter With {.Name = "FileId", .Value = "%entityid%"})
            Dim uploader As New Settings.SD.SDUploader With {.AttachToParent = True, .AddAsSystemControlled = True, .AttachToParentItem = True, .AttachToParentItemGetItemByFile = True, .AttachToParentItemPin = True, .Jobs = New List(Of Settings.Job) From {job}}
            Dim up = S.U.UploadSecDoc(Exported(), uploader)
            ' AddAsSystemControlled stores the upload as a design-visualization file.
            Assert.Equal(Autodesk.Connectivity.WebServices.FileClassification.DesignVisualization, up.FileClass)
            Assert.Equal(Autodesk.Connectivity.WebServices.DesignVisualizationAttachmentStatus.SystemControlled, S.V.GetAttachmentStatus(Parent.Id))
            ' Attaching to the item creates a newer item version, so the item is looked up again
            ' by the parent file instead of reusing item.Id.
            Dim latestItem = ws.ItemService.GetItemsByFileId(Parent.Id)(0)
            Dim att = Assert.Single(ws.ItemService.GetAttachmentsByItemIds({latestItem.Id})(0).AttmtArray)
            Assert.Equal({up.Id.ToString(), "True"}, {att.FileId.ToString(), att.Pin.ToString()})
            Dim queued = Assert.Single(S.V.Jobs)
            ' The job type is the job name. The description is "name: file name", and "%entityid%"
            ' is replaced by the uploaded file's ID.
            Assert.Equal({"Publish", "Publish: Bracket.ipt.pdf", up.Id.ToString()}, {queued.JobType, queued.Description, queued.Params("FileId")})
            ' By ItemID from the job: the new version replaces the old one; without the ID the upload fails.
            uploader.AttachToParentItemGetItemByFile = False : uploader.AttachToParent = False : uploader.Jobs.Clear()
            Dim again = S.U.UploadSecDoc(Exported("2"), uploader, New Dictionary(Of String, String) From {{"ItemID", item.Id.ToString()}})
            latestItem = ws.ItemService.GetItemsByFileId(Parent.Id)(0)
            ' The new upload replaces the earlier attachment, so only again.Id is left on the
            ' item.
            Assert.Equal({again.Id}, ws.ItemService.GetAttachmentsByItemIds({latestItem.Id})(0).AttmtArray.Select(Function(a) a.FileId))
            ' With lookup by file off and no ItemID given, the item cannot be found and the upload
            ' throws.
            Assert.StartsWith("Failed attatch file: Bracket.ipt.pdf to item", Assert.Throws(Of Exception)(Function() S.U.UploadSecDoc(Exported("3"), uploader)).Message)
        End Sub

        <Fact> Public Sub UploadGivesNothingForRejectedTypeOrParent()
            Dim uploader As New Settings.SD.SDUploader With {.ValidateDocumentType = True, .DocumentTypes = New List(Of dordaTo.Common.Settings.Extension) From {New dordaTo.Common.Settings.Extension With {.Extension = ".dwf"}}}
            ' Only ".dwf" is allowed, so the PDF is rejected and Nothing is returned.
            Assert.Null(S.U.UploadSecDoc(Exported(), uploader))
            uploader.DocumentTypes.Add(New dordaTo.Common.Settings.Extension With {.Extension = ".pdf"})
            uploader.ParentPropertyConditionLists = VaultSeed.Condition("Description", "Released")
            ' The type now passes, but Parent has no Description "Released", so the upload is
            ' refused again.
            Assert.Null(S.U.UploadSecDoc(Exported(), uploader))
            ' Neither rejected call left a PDF in the parent's folder.
            Assert.Null(ws.DocumentService.GetLatestFilesByFolderId(Parent.FolderId, True).FirstOrDefault(Function(f) f.Name.EndsWith(".pdf")))
        End Sub

        <Fact> Public Sub TagSecDocCopiesOrSetsStaticValuesAndKeepsExistingOnes()
            S.V.SetProperty("FILE", Parent.Id, "Description", "Bracket 40")
            Dim sd = Exported(), up = S.U.UploadSecDoc(sd, New Settings.SD.SDUploader)
            ' The first mapping copies Description into Project. The second writes the static "A"
            ' into Revision.
            Dim tagger As New Settings.SD.SDTagger With {.PropertyMappings = New List(Of dordaTo.Common.Settings.PropertyMapping) From {Mapping("Description", "Project"), Mapping("", "Revision", "A")}}
            S.U.TagSecDoc({tagger}, sd, up)
            up = S.Latest(up.MasterId)
            Assert.Equal({"Bracket 40", "A"}, {S.V.GetProperty("FILE", up.Id, "Project"), S.V.GetProperty("FILE", up.Id, "Revision")})
            ' A value present and no overwrite: this tagger's remaining mappings are skipped too.
            tagger.PropertyMappings = New List(Of dordaTo.Common.Settings.PropertyMapping) From {Mapping("", "Project", "P", False), Mapping("", "Revision", "B")}
            S.U.TagSecDoc({tagger}, sd, up)
            ' Project already holds a value and overwrite is off, so the tagger stops. Revision is
            ' not set to "B" and no new version appears.
            Assert.Equal(up.Id, S.Latest(up.MasterId).Id)
            tagger.ParentPropertyConditionLists = VaultSeed.Condition("Description", "Other")
            tagger.PropertyMappings(0).OverwriteExistingValue = True
            S.U.TagSecDoc({tagger}, sd, up)
            ' With overwrite on, the failed parent condition still stops the tagger before it
            ' writes anything.
            Assert.Equal(up.Id, S.Latest(up.MasterId).Id)
        End Sub

        <Fact> Public Sub DeleteSecDocFromVaultByDocumentCondition()
            Dim pdf = S.File("$/D/Bracket.ipt.pdf"), dwf = S.File("$/D/Bracket.ipt.dwf")
            S.Attach(Parent, pdf) : S.Attach(Parent, dwf)
            S.V.SetProperty("FILE", pdf.Id, "Description", "PDF")
            ' The remover deletes only attachments whose own Description matches. The .dwf has
            ' none, so it stays.
            S.U.DeleteSecDoc(New Entitys.VaultEntity(S.U, Parent), {New Settings.SD.SDRemover With {.SDPropertyConditionLists = VaultSeed.Condition("Description", "PDF")}})
            ' The parent is listed because only the matching secondary document is deleted, never
            ' the parent.
            Assert.Equal({"Bracket.ipt", "Bracket.ipt.dwf"}, ws.DocumentService.GetLatestFilesByFolderId(Parent.FolderId, True).Select(Function(f) f.Name))
        End Sub

        <Fact> Public Sub DeleteSecDocFromDiscByBaseNameWithFolderStructureAndExtensionRemoval()
            Dim target = S.Local("disc"), deep = S.Local("disc", "D")
            IO.Directory.CreateDirectory(deep)
            For Each n In {"Bracket.ipt.pdf", "Bracket2.ipt.pdf", "Bracket.ipt.dwf", "Other.ipt.pdf"}
                IO.File.WriteAllText(IO.Path.Combine(deep, n), n)
            Next
            Dim ext = Function(e As String) New List(Of dordaTo.Common.Settings.Extension) From {New dordaTo.Common.Settings.Extension With {.Extension = e}}
            ' With DuplicateFolderStructure on, the remover looks in "disc/D", mirroring the
            ' parent's vault folder "$/D".
            Dim remover As New Settings.SD.SDRemoverDisc With {.ParentExtensions = ext(".ipt"), .SDExtensions = ext(".pdf"), .TargetPath = target, .DuplicateFolderStructure = True}
            S.U.DeleteSecDoc(New Entitys.VaultEntity(S.U, Parent), {remover})
            ' Only a file named exactly after the parent plus a listed extension is deleted.
            ' "Bracket2", ".dwf" and "Other" are kept.
            Assert.Equal({"Bracket.ipt.dwf", "Bracket2.ipt.pdf", "Other.ipt.pdf"}, IO.Directory.GetFiles(deep).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f))
            ' Removal of the inner extension deletes "Bracket.pdf" for a found "Bracket.ipt.pdf"; other parent types are left.
            IO.File.WriteAllText(IO.Path.Combine(deep, "Bracket.ipt.pdf"), "") : IO.File.WriteAllText(IO.Path.Combine(deep, "Bracket.pdf"), "")
            remover.RemoveFileTypeExtension = True
            ' The ".iam" remover does not match an ".ipt" parent, so it deletes nothing, and the
            ' remover list goes on to the next entry.
            S.U.DeleteSecDoc(New Entitys.VaultEntity(S.U, Parent), {New Settings.SD.SDRemoverDisc With {.ParentExtensions = ext(".iam"), .SDExtensions = ext(".pdf"), .TargetPath = target, .DuplicateFolderStructure = True}, remover})
            ' With RemoveFileTypeExtension on, "Bracket.pdf" is deleted while "Bracket.ipt.pdf"
            ' stays.
            Assert.Equal({"Bracket.ipt.dwf", "Bracket.ipt.pdf", "Bracket2.ipt.pdf", "Other.ipt.pdf"}, IO.Directory.GetFiles(deep).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f))
        End Sub
    End Class
End Namespace
