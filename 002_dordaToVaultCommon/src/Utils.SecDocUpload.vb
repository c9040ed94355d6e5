' Uploads a locally saved secondary document into a vault folder, applies the follow-up steps
' configured on an uploader, and copies mapped properties onto the uploaded file. UploadSecDoc
' first checks the document type and the parent file's property conditions. It then adds a new
' file, or checks in a new version when a file of that name already exists in the target folder.
' After each server-side change it re-reads the latest version, so the next step works on current
' IDs. TagSecDoc takes the File returned by an upload and collects every mapped value before
' writing them in one property update.
Imports System.Text
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports dordaTo.Vault.Common.Enums
Imports dordaTo.Vault.Common.Entitys
Imports dordaTo.Vault.Common.Settings.SD

Partial Public Class Utils

    ''' <summary>
    ''' Returns the latest version of the uploaded file after all configured steps, or Nothing when
    ''' the document-type check or the parent property conditions reject the document.
    ''' </summary>
    Public Function UploadSecDoc(ByVal SecDoc As SecDoc, ByVal DocUploader As SDUploader, Optional ByVal jobParams As Dictionary(Of String, String) = Nothing) As File
        Dim PrimaryRestrics As ProductRestric() = Nothing
        Dim OptionalRestrics As ProductRestric() = Nothing
        Dim Warnings As ProductRestric() = Nothing
        Try
            ' The file name of this local copy is both the name searched for in the target folder
            ' and the name of the file uploaded.
            Dim sdPath As String = SecDoc.SaveCopyAs.FileFullName
            If DocUploader.ValidateDocumentType Then
                ' When type validation is on, the document must match at least one configured
                ' type; with an empty type list nothing is uploaded.
                If Not DocUploader.DocumentTypes.Any(AddressOf SecDoc.IsDocumentType) Then
                    Return Nothing
                End If
            End If

            ' Parent conditions that fail fall through to the final Return Nothing, so nothing is
            ' uploaded.
            If ValidatePropertyConditions(SecDoc.VaultParentFileID, VaultEntityType.FILE, DocUploader.ParentPropertyConditionLists) Then
                Dim addToFolder As Folder = Nothing
                If DocUploader.AddToSpecifiedFolder Then
                    ' Configured paths may use backslashes, so they are turned into the forward
                    ' slashes used in vault paths: "$\Docs\PDF" becomes "$/Docs/PDF".
                    addToFolder = Connection.WebServiceManager.DocumentService.GetFoldersByPaths(New String() {DocUploader.AddToSpecifiedFolderFullName.Replace("\", "/")}).First()
                Else
                    ' By default the target is the parent's folder: GetDirectoryName on
                    ' "$/Proj/A.ipt" gives "$\Proj", and the Replace turns it back into "$/Proj".
                    addToFolder = Connection.WebServiceManager.DocumentService.GetFoldersByPaths(New String() {IO.Path.GetDirectoryName(SecDoc.VaultParentFileFullName).Replace("\", "/")}).First()
                End If

                ' The code reads a result whose Name is Nothing as meaning that no file exists at
                ' that path, and it tests this in the three checks below.
                Dim ufile As File = Connection.WebServiceManager.DocumentService.FindLatestFilesByPaths(New String() {addToFolder.FullName & "/" & IO.Path.GetFileName(sdPath)}).First()

                If Not ufile.Name Is Nothing Then
                    If DocUploader.DeleteFileBeforeUpload Then
                        ' Clearing Name after the delete sends the flow down the add-new-file
                        ' branch, so the document comes back under a new master.
                        Connection.WebServiceManager.DocumentService.DeleteFileFromFolderUnconditional(ufile.MasterId, addToFolder.Id)
                        ufile.Name = Nothing
                    End If
                End If

                If Not ufile.Name Is Nothing Then
                    If DocUploader.SetFileLifeCycleStateBeforeUpload Then
                        ' First throws when no schema or state has the configured display name;
                        ' the outer Catch passes that on to the caller.
                        Dim fileLcDef As LfCycDef = lcDefs.Where(Function(def As LfCycDef) def.DispName = DocUploader.SetFileLifeCycleStateBeforeUploadLifeCycleSchemaName).First()
                        Dim state As LfCycState = fileLcDef.StateArray.Where(Function(s As LfCycState) s.DispName = DocUploader.SetFileLifeCycleStateBeforeUploadLifeCycleStateName).First()
                        Connection.WebServiceManager.DocumentServiceExtensions.UpdateFileLifeCycleStates(New Long() {ufile.MasterId}, New Long() {state.Id}, "")
                        ' The state change leaves a newer version; the check-out below needs it.
                        ufile = Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(ufile.MasterId)
                    End If
                End If

                Dim classification As FileClassification
                ' Design-visualization classification is used only when the file will be attached
                ' to its parent as a visualization.
                If DocUploader.AttachToParent Then classification = FileClassification.DesignVisualization Else classification = FileClassification.None

                If Not ufile.Name Is Nothing Then
                    If Not ufile.CheckedOut Then
                        ' The check-out target is the working folder mapped to the vault folder
                        ' plus the document's file name.
                        ufile = Connection.WebServiceManager.DocumentService.CheckoutFile(ufile.Id, CheckoutFileOptions.None, Environment.MachineName, IO.Path.Combine(Connection.WorkingFoldersManager.GetWorkingFolder(addToFolder.FullName).FullPath, IO.Path.GetFileName(sdPath)), "", Nothing)
                    End If
                    ' The file manager uploads the file to the filestore and checks its ticket in
                    ' under the existing name.
                    ufile = Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(Connection.FileManager.CheckinFile(New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration(Connection, ufile), "", False, Nothing, Nothing, False, ufile.Name, classification, DocUploader.AddAsHidden, New Autodesk.DataManagement.Client.Framework.Currency.FilePathAbsolute(sdPath)).EntityMasterId)
                Else
                    ' The new file goes into the resolved folder; its master ID is then used to
                    ' fetch the web-service File that later steps need.
                    Dim UploadedFile As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration = Connection.FileManager.AddFile(New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder(Connection, addToFolder), "", Nothing, Nothing, classification, DocUploader.AddAsHidden, New Autodesk.DataManagement.Client.Framework.Currency.FilePathAbsolute(sdPath))
                    ufile = Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(UploadedFile.EntityMasterId)
                End If

                If DocUploader.AddToCategory Then
                    ' The category is looked up by name among the cached file categories; no match
                    ' throws.
                    Dim category As Cat = cats(VaultEntityType.FILE).Where(Function(c As Cat) c.Name = DocUploader.AddToCategoryName).First
                    Connection.WebServiceManager.DocumentServiceExtensions.UpdateFileCategories(New Long() {ufile.MasterId}, New Long() {category.Id}, "")
                    ufile = Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(ufile.MasterId)
                End If

                If DocUploader.UpdatePartNumber Then
                    Dim partnumberDef As PropDef = Me(VaultEntityType.FILE).Where(Function(pd As PropDef) pd.DispName = DocUploader.UpdatePartNumberName).First()
                    Dim updatedProperties As New Dictionary(Of PropDef, Object)
                    ' The part number becomes the parent's physical file name without extension,
                    ' for example "C:\Work\A-100.iam" gives "A-100".
                    updatedProperties.Add(partnumberDef, IO.Path.GetFileNameWithoutExtension(SecDoc.PhysicalParentFileFullName))
                    ExplorerUtils.UpdateFileProperties(ufile, updatedProperties)
                    ufile = Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(ufile.MasterId)
                End If

                If DocUploader.SetFileLifeCycleStateAfterUpload Then
                    Dim afterUploadLcDef As LfCycDef = lcDefs.Where(Function(def As LfCycDef) def.DispName = DocUploader.SetFileLifeCycleStateAfterUploadLifeCycleSchemaName).First()
                    Dim afterUploadState As LfCycState = afterUploadLcDef.StateArray.Where(Function(s As LfCycState) s.DispName = DocUploader.SetFileLifeCycleStateAfterUploadLifeCycleStateName).First()
                    Connection.WebServiceManager.DocumentServiceExtensions.UpdateFileLifeCycleStates(New Long() {ufile.MasterId}, New Long() {afterUploadState.Id}, "")
                    ufile = Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(ufile.MasterId)
                End If

                If DocUploader.AttachToParent Then
                    Dim attachFile As New FileAssocParam
                    attachFile.Typ = AssociationType.Dependency
                    attachFile.CldFileId = ufile.Id
                    ' Links the upload to the parent file as a dependency-type visualization
                    ' attachment.
                    Connection.WebServiceManager.DocumentService.AddDesignVisualizationFileAttachment(SecDoc.VaultParentFileID, attachFile)
                    If DocUploader.AddAsSystemControlled Then
                        Connection.WebServiceManager.DocumentService.SetDesignVisualizationAttachmentStatusById(SecDoc.VaultParentFileID, DesignVisualizationAttachmentStatus.SystemControlled)
                    End If
                End If

                If DocUploader.AttachToParentItem Then
                    Dim parentItem As Item
                    Dim itemId As Long

                    If DocUploader.AttachToParentItemGetItemByFile Then
                        Try
                            ' When the parent file has no item, First throws and the GoTo skips
                            ' the whole item step without an error.
                            parentItem = Connection.WebServiceManager.ItemService.GetItemsByFileId(SecDoc.VaultParentFileID).First()
                            itemId = parentItem.Id
                        Catch ex As Exception
                            GoTo exit_item_attach
                        End Try
                    Else
                        If jobParams Is Nothing Then
                            Throw New Exception("Failed attatch file: " & ufile.Name & " to item, item ID missing")
                        Else
                            ' The item ID comes from the job parameters; a missing key or a
                            ' non-numeric value throws here.
                            itemId = Long.Parse(jobParams(JobParamID_ItemID))
                            parentItem = Connection.WebServiceManager.ItemService.GetItemsByIds(New Long() {itemId}).First()
                        End If
                    End If

                    ' A non-latest item ID is replaced by the latest committed version, so the
                    ' edit starts from current data.
                    If itemId <> parentItem.MaxCommittedId Then
                        parentItem = Connection.WebServiceManager.ItemService.GetItemsByIds(New Long() {parentItem.MaxCommittedId}).First()
                    End If

                    Try
                        ' The attachment list is rebuilt from scratch because UpdateAttachments
                        ' below replaces the whole set.
                        Dim attachmentArray As ItemAttmt() = Connection.WebServiceManager.ItemService.GetAttachmentsByItemIds(New Long() {parentItem.Id})
                        Dim presentAttachments As New List(Of Attmt)
                        If Not attachmentArray Is Nothing Then
                            For Each attachment As ItemAttmt In attachmentArray
                                If Not attachment.AttmtArray Is Nothing Then
                                    For Each att As Attmt In attachment.AttmtArray
                                        ' Attachments that are any version of the uploaded file
                                        ' (same master ID) are dropped, so a re-upload replaces
                                        ' the old link and does not add a second one. Each check
                                        ' costs one server call per attachment.
                                        If Connection.WebServiceManager.DocumentService.GetFileById(att.FileId).MasterId <> ufile.MasterId Then
                                            presentAttachments.Add(att)
                                        End If
                                    Next
                                End If
                            Next
                        End If

                        Dim newAttachment As New Attmt
                        newAttachment.FileId = ufile.Id
                        newAttachment.Pin = DocUploader.AttachToParentItemPin

                        presentAttachments.Add(newAttachment)
                        ' The item must be opened for edit before its attachments can change;
                        ' UpdateAndCommitItems then saves and commits it.
                        parentItem = Connection.WebServiceManager.ItemService.EditItems(New Long() {parentItem.RevId}).First()
                        parentItem = Connection.WebServiceManager.ItemService.UpdateAttachments(parentItem.RevId, presentAttachments.ToArray())
                        Connection.WebServiceManager.ItemService.UpdateAndCommitItems(New Item() {parentItem})
                    Catch ex As Exception
                        ' On any failure the pending edit is undone before the error is rethrown,
                        ' its message joined with any restriction codes.
                        Connection.WebServiceManager.ItemService.UndoEditItems(New Long() {parentItem.Id})
                        Throw New Exception("Error while editing item: " & ex.Message & vbNewLine & CollectRestrictions(PrimaryRestrics, OptionalRestrics, Warnings))
                    End Try

exit_item_attach:
                End If

                ' Configured jobs are queued against the final version, after all property, state
                ' and attachment changes.
                QueJobs(DocUploader.Jobs.ToArray, New VaultEntity(Me, ufile))

                Return ufile
            End If

            Return Nothing
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Joins the three restriction arrays, skipping the null ones, and writes one "Restriction
    ''' code:" line per entry; with all three null it returns an empty string.
    ''' </summary>
    Private Function CollectRestrictions(ByVal primaryRestrics As ProductRestric(), ByVal optionalRestrics As ProductRestric(), ByVal warnings As ProductRestric()) As String
        Dim restrics As New List(Of ProductRestric)
        If Not primaryRestrics Is Nothing Then restrics.AddRange(primaryRestrics)
        If Not optionalRestrics Is Nothing Then restrics.AddRange(optionalRestrics)
        If Not warnings Is Nothing Then restrics.AddRange(warnings)

        Dim msgbuilder As New StringBuilder
        For Each restrict As ProductRestric In restrics
            msgbuilder.AppendLine("Restriction code: " & restrict.Code)
        Next

        Return msgbuilder.ToString()
    End Function
    ''' <summary>
    ''' A tagger is applied only when both its condition lists pass, one checked on the uploaded
    ''' file and one on the parent file. The values from all applied taggers are written in a single
    ''' update.
    ''' </summary>
    Public Sub TagSecDoc(ByVal SDTaggers As SDTagger(), ByVal SecDoc As SecDoc, ByRef UploadedSecDoc As File)
        Dim newProperties As New Dictionary(Of PropDef, Object)

        For Each tagger As SDTagger In SDTaggers
            If Not ValidatePropertyConditions(UploadedSecDoc, tagger.SDPropertyConditionLists) Then Continue For
            If Not ValidatePropertyConditions(New VaultEntity(Me, VaultEntityType.FILE, SecDoc.VaultParentFileID), tagger.ParentPropertyConditionLists) Then Continue For
            For Each pm As dordaTo.Common.Settings.PropertyMapping In tagger.PropertyMappings
                Try
                    Dim value As Object = Nothing
                    ' The parent's property is read only for non-static mappings; a static mapping
                    ' sets the value from configuration instead.
                    If Not (pm.SetStaticValue) Then
                        Dim sourcePropDef As PropDef = Me(VaultEntityType.FILE).Where(Function(pd As PropDef) pd.DispName = pm.FromProperty).First()
                        ' A null or absent parent value leaves value as Nothing, which is still
                        ' written to the destination.
                        Dim sourcePropInst As PropInst = Connection.WebServiceManager.PropertyService.GetProperties("FILE", New Long() {SecDoc.VaultParentFileID}, New Long() {sourcePropDef.Id}).FirstOrDefault()
                        If sourcePropInst IsNot Nothing AndAlso Not sourcePropInst.Val Is Nothing Then
                            value = sourcePropInst.Val
                        End If
                    End If

                    If pm.SetStaticValue Then
                        value = pm.StaticValue
                    End If

                    Dim destPropDef As PropDef = Me(VaultEntityType.FILE).Where(Function(pd As PropDef) pd.DispName = pm.ToProperty).First()
                    ' The destination is read from the uploaded file's current version so its
                    ' existing value can be checked.
                    Dim destPropInst As PropInst = Connection.WebServiceManager.PropertyService.GetProperties("FILE", New Long() {UploadedSecDoc.Id}, New Long() {destPropDef.Id}).FirstOrDefault()

                    ' The GoTo leaves the whole tagger and not just this mapping. With mappings A,
                    ' B and C, a filled destination for B that may not be overwritten means C is
                    ' skipped for that tagger.
                    If destPropInst IsNot Nothing AndAlso Not destPropInst.Val Is Nothing AndAlso Not pm.OverwriteExistingValue Then GoTo continue_with_next_tagger
                    ' An unknown property name, a failed lookup or a destination mapped twice
                    ' reaches the caller, and nothing is written.
                    newProperties.Add(destPropDef, value)
                Catch ex As Exception
                    Throw ex
                End Try
            Next
continue_with_next_tagger:
        Next

        ' No write call is made when no mapping produced a value.
        If newProperties.Count <> 0 Then
            ExplorerUtils.UpdateFileProperties(UploadedSecDoc, newProperties)
        End If
    End Sub
End Class
