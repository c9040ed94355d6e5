' Evaluates configured property conditions against vault entities, lists the latest files under
' folders, and queues server jobs for entities whose conditions pass. It also runs the client's
' sync-properties and revision-block job handlers in-process through reflection, and collects
' secondary documents that are then downloaded to a zip or the clipboard. All members share the
' Connection web service manager, the Me(entityType) property-definition lookup and the CancelWork
' flag. The usual flows are GetVaultedFiles then QueJobs, and GetSecDocCollector then GetSecDocs
' then DownloadSecDocs. Option Compare Text makes every string comparison here case-insensitive,
' including the "%EntityId%", "Provider" and "Inventor DWG" tests.
Option Compare Text

Imports System.IO

Partial Public Class Utils

    ''' <summary>
    ''' Finds the property definition for the condition's display name among those known for the
    ''' entity's type, then reads that one property for that one entity. The value is flattened to a
    ''' string before Misc.ValidateCondition judges it against the condition.
    ''' </summary>
    Public Function ValidatePropertyCondition(ByVal vEnt As Entitys.VaultEntity, ByVal pCond As dordaTo.Common.Settings.PropertyCondition) As Boolean

        Dim vPropDef As Autodesk.Connectivity.WebServices.PropDef = Nothing
        Try
            ' Option Compare Text makes this match case-insensitive. If no definition has this
            ' display name, First throws and the caller gets an error naming the property.
            vPropDef = (From pd As Autodesk.Connectivity.WebServices.PropDef In Me(vEnt.Type) Where pd.DispName = pCond.Name Select pd).First
        Catch ex As Exception
            ' The replacement exception carries only the property name; the original exception is
            ' not attached.
            Throw New Exception("Property not found: " & pCond.Name)
        End Try

        Dim vPropInst As Autodesk.Connectivity.WebServices.PropInst = Nothing
        Try
            ' A value the entity does not hold is tested as an empty string; a failed read
            ' throws.
            vPropInst = Connection.WebServiceManager.PropertyService.GetProperties(vEnt.Type.ToString, New Long() {vEnt.ID}, New Long() {vPropDef.Id}).FirstOrDefault
        Catch ex As Exception
            Throw ex
        End Try

        Dim vPropVal As String = String.Empty
        ' A missing instance and an instance whose value is Nothing both end up testing against
        ' String.Empty.
        If vPropInst IsNot Nothing AndAlso vPropInst.Val IsNot Nothing Then vPropVal = vPropInst.Val.ToString

        Return dordaTo.Common.Misc.ValidateCondition(vPropVal, pCond)
    End Function

    ''' <summary>
    ''' Each overload below wraps its input in a VaultEntity and forwards it to the VaultEntity
    ''' overload, so the condition logic lives in one place.
    ''' </summary>
    Public Function ValidatePropertyConditions(ByVal vEntID As Long, ByVal vEntType As Enums.VaultEntityType, ByVal pConds As List(Of dordaTo.Common.Settings.PropertyConditionList)) As Boolean
        Return ValidatePropertyConditions(New Entitys.VaultEntity(Me, vEntType, vEntID), pConds)
    End Function
    Public Function ValidatePropertyConditions(ByVal ent As Autodesk.Connectivity.WebServices.File, ByVal pConds As List(Of dordaTo.Common.Settings.PropertyConditionList)) As Boolean
        Return ValidatePropertyConditions(New Entitys.VaultEntity(Me, ent), pConds)
    End Function
    Public Function ValidatePropertyConditions(ByVal ent As Autodesk.Connectivity.WebServices.Item, ByVal pConds As List(Of dordaTo.Common.Settings.PropertyConditionList)) As Boolean
        Return ValidatePropertyConditions(New Entitys.VaultEntity(Me, ent), pConds)
    End Function
    Public Function ValidatePropertyConditions(ByVal ent As Autodesk.Connectivity.WebServices.Folder, ByVal pConds As List(Of dordaTo.Common.Settings.PropertyConditionList)) As Boolean
        Return ValidatePropertyConditions(New Entitys.VaultEntity(Me, ent), pConds)
    End Function
    Public Function ValidatePropertyConditions(ByVal ent As Autodesk.Connectivity.WebServices.CustEnt, ByVal pConds As List(Of dordaTo.Common.Settings.PropertyConditionList)) As Boolean
        Return ValidatePropertyConditions(New Entitys.VaultEntity(Me, ent), pConds)
    End Function


    ''' <summary>
    ''' Resolves the folder from its vault path first; the folder overload does the actual scan.
    ''' </summary>
    Public Function GetVaultedFiles(ByVal rootFolder As String, ByVal IncludeSubFolders As Boolean) As List(Of Entitys.VaultEntity)
        Return GetVaultedFiles(Connection.WebServiceManager.DocumentService.GetFolderByPath(rootFolder), IncludeSubFolders)
    End Function
    ''' <summary>
    ''' Collects the root folder's latest files first, then, when asked, those of every descendant
    ''' folder in the order the service returns them. Each file raises ScanVaultEvent for progress
    ''' display, and Application.DoEvents lets the UI process input such as a cancel request between
    ''' files.
    ''' </summary>
    Public Function GetVaultedFiles(ByVal rootFolder As Autodesk.Connectivity.WebServices.Folder, ByVal IncludeSubFolders As Boolean) As List(Of Entitys.VaultEntity)

        Dim vfs As New List(Of Entitys.VaultEntity)

        Dim fldrFiles() As Autodesk.Connectivity.WebServices.File = Connection.WebServiceManager.DocumentService.GetLatestFilesByFolderId(rootFolder.Id, False)
        If fldrFiles IsNot Nothing Then
            For Each fil As Autodesk.Connectivity.WebServices.File In fldrFiles
                Application.DoEvents()
                Dim vfEnt As New Entitys.VaultEntity(Me, fil)
                vfs.Add(vfEnt)

                RaiseEvent ScanVaultEvent(vfEnt.VaultFullName)

                ' On cancel the partial list is returned, and it already holds the file just
                ' reported.
                If CancelWork Then Return vfs
            Next
        End If

        If IncludeSubFolders Then
            ' The True argument asks for descendants at all depths, so this single flat loop
            ' covers the whole tree and needs no recursion of its own.
            Dim subFldrs() As Autodesk.Connectivity.WebServices.Folder = Connection.WebServiceManager.DocumentService.GetFoldersByParentId(rootFolder.Id, True)
            If subFldrs IsNot Nothing Then
                For Each sFld As Autodesk.Connectivity.WebServices.Folder In subFldrs
                    fldrFiles = Connection.WebServiceManager.DocumentService.GetLatestFilesByFolderId(sFld.Id, False)
                    If fldrFiles IsNot Nothing Then
                        For Each fil As Autodesk.Connectivity.WebServices.File In fldrFiles
                            Application.DoEvents()
                            Dim vfEnt As New Entitys.VaultEntity(Me, fil)
                            vfs.Add(vfEnt)

                            RaiseEvent ScanVaultEvent(vfEnt.VaultFullName)

                            If CancelWork Then Return vfs
                        Next
                    End If
                Next
            End If
        End If

        Return vfs
    End Function
    ''' <summary>
    ''' Returns False when no "Provider" definition exists for files. When one exists, its value for
    ''' the file decides the result, e.g. "inventor dwg" also matches because of Option Compare
    ''' Text.
    ''' </summary>
    Public Function IsInventorDWG(ByVal fileID As Long) As Boolean
        Try
            Dim result As Boolean = False
            For Each pd As Autodesk.Connectivity.WebServices.PropDef In Me(Enums.VaultEntityType.FILE)
                If pd.DispName = "Provider" Then
                    ' If the service returns no instance, First throws; a value of Nothing fails
                    ' in ToString. In both cases the exception reaches the caller.
                    Dim providerProp As Autodesk.Connectivity.WebServices.PropInst = Connection.WebServiceManager.PropertyService.GetProperties("FILE", New Long() {fileID}, New Long() {pd.Id}).First
                    result = (providerProp.Val.ToString = "Inventor DWG")
                    Exit For
                End If
            Next

            Return result
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' For each job whose condition lists pass for the entity, builds the parameter list and adds
    ''' the job to the server queue. Jobs that fail their conditions are skipped silently, so a call
    ''' can queue none of the given jobs.
    ''' </summary>
    Public Sub QueJobs(ByVal jbs() As Settings.Job, ByVal vEnt As Entitys.VaultEntity)
        For Each job As Settings.Job In jbs

            If Not ValidatePropertyConditions(vEnt, job.PropertyConditionLists) Then Continue For

            Dim parObjs As New List(Of Autodesk.Connectivity.WebServices.JobParam)
            For Each jbPar As Settings.JobParameter In job.JobParameters
                ' The placeholder is replaced by the entity's ID, e.g. a parameter with value
                ' "%EntityId%" on entity 42 is sent as "42"; any other value is sent unchanged.
                If jbPar.Value = "%EntityId%" Then
                    parObjs.Add(New Autodesk.Connectivity.WebServices.JobParam() With {.Name = jbPar.Name, .Val = vEnt.ID.ToString})
                Else
                    parObjs.Add(New Autodesk.Connectivity.WebServices.JobParam() With {.Name = jbPar.Name, .Val = jbPar.Value})
                End If
            Next
            ' A fresh GUID is added on every call, so two queued jobs for the same job and entity
            ' never carry identical parameter sets.
            parObjs.Add(New Autodesk.Connectivity.WebServices.JobParam() With {.Name = "GUID", .Val = Guid.NewGuid.ToString})

            ' The job name is used as the job type, and the description is the job name plus the
            ' entity's file name, e.g. "MyJob: part.ipt".
            Connection.WebServiceManager.JobService.AddJob(job.Name, job.Name & ": " & IO.Path.GetFileName(vEnt.VaultFullName), parObjs.ToArray, job.Priority)
        Next
    End Sub
    Public Sub QueJobs(ByVal jb As Settings.Job, ByVal vEnt As Entitys.VaultEntity)
        QueJobs(New Settings.Job() {jb}, vEnt)
    End Sub
    ''' <summary>
    ''' The whole folder scan, including any cancel, finishes before the first job is queued. If the
    ''' scan is cancelled, only the files gathered so far get jobs.
    ''' </summary>
    Public Sub QueFileJobsByFolder(ByVal jb As Settings.Job, ByVal rootFolder As Autodesk.Connectivity.WebServices.Folder, ByVal includeSubFolder As Boolean)
        For Each vEnt In GetVaultedFiles(rootFolder, includeSubFolder)
            QueJobs(jb, vEnt)
        Next
    End Sub
    ''' <summary>
    ''' Only file entities are accepted. The jobs are queued for the files returned by
    ''' GetLatestFileAssociations for this file, each one checked against its own conditions.
    ''' </summary>
    Public Sub QueJobsForAssociations(ByVal jbs() As Settings.Job, ByVal vEnt As Entitys.VaultEntity)
        If vEnt.Type <> Enums.VaultEntityType.FILE Then Throw New Exception("Can't queue file job for ent type: " & vEnt.Type.ToString)

        For Each fil As Autodesk.Connectivity.WebServices.File In GetLatestFileAssociations(vEnt.Ent, False, False)
            QueJobs(jbs, New Entitys.VaultEntity(Me, fil))
        Next
    End Sub
    ''' <summary>
    ''' Builds a one-off job named JobNameJobPreProcessor that carries the file's ID and its class
    ''' name as parameters. The omitted optional argument is a default KeyValuePair whose Key is
    ''' Nothing, so the custom parameter is added only when a caller passes one.
    ''' </summary>
    Public Sub QueFilePreProcessJob(ByVal fileID As Long, ByVal prio As Integer, Optional ByVal custParamVal As KeyValuePair(Of String, String) = Nothing)
        Dim jb As New Settings.Job With {.Priority = prio}
        jb.JobParameters.Add(New Settings.JobParameter With {.Name = "EntityId", .Value = fileID.ToString})
        jb.JobParameters.Add(New Settings.JobParameter With {.Name = "EntityClassId", .Value = Enums.VaultEntityType.FILE.ToString})
        If custParamVal.Key IsNot Nothing Then jb.JobParameters.Add(New Settings.JobParameter With {.Name = custParamVal.Key, .Value = custParamVal.Value})
        jb.Name = JobNameJobPreProcessor
        QueJobs(jb, New Entitys.VaultEntity(Me, Enums.VaultEntityType.FILE, fileID))
    End Sub
    ''' <summary>
    ''' Same as the file variant, but tagged with the ITEM class and with no custom parameter.
    ''' </summary>
    Public Sub QueItemPreProcessJob(ByVal itID As Long, ByVal prio As Integer)
        Dim jb As New Settings.Job With {.Priority = prio}
        jb.JobParameters.Add(New Settings.JobParameter With {.Name = "EntityId", .Value = itID.ToString})
        jb.JobParameters.Add(New Settings.JobParameter With {.Name = "EntityClassId", .Value = Enums.VaultEntityType.ITEM.ToString})
        jb.Name = JobNameJobPreProcessor
        QueJobs(jb, New Entitys.VaultEntity(Me, Enums.VaultEntityType.ITEM, itID))
    End Sub
    ''' <summary>
    ''' Runs the client's property-sync handler inside the current job context rather than queuing
    ''' it. The job object is built from the client's job assembly with the vault connection, file
    ''' ID, file name and False as constructor arguments, then handed to the handler's Execute. Both
    ''' assemblies are loaded from the Explorer folder under vltClientInstallPath, so that path must
    ''' point at a client install.
    ''' </summary>
    Public Sub SyncronizeProperties(ByRef vEnt As Entitys.VaultEntity, ByVal context As Autodesk.Connectivity.JobProcessor.Extensibility.IJobProcessorServices, ByVal vltClientInstallPath As String)

        Try
            Dim file As Autodesk.Connectivity.WebServices.File = Connection.WebServiceManager.DocumentService.GetFileById(vEnt.ID)
            Dim jobAssembly As Reflection.Assembly = Reflection.Assembly.LoadFile(IO.Path.Combine(vltClientInstallPath, "Explorer\Connectivity.Services.Job.dll"))
            Dim propJob As Object = jobAssembly.CreateInstance("Connectivity.Services.Job.SyncPropertiesJob", False, Reflection.BindingFlags.Default, Nothing, New Object() {Connection.Vault, file.Id, file.Name, False}, Nothing, Nothing)
            Dim handlerAssembly As Reflection.Assembly = Reflection.Assembly.LoadFrom(IO.Path.Combine(vltClientInstallPath, "Explorer\Connectivity.Explorer.JobHandlerSyncProperties.dll"))
            Dim jobHan As Autodesk.Connectivity.JobProcessor.Extensibility.IJobHandler = handlerAssembly.CreateInstance("Connectivity.Explorer.JobHandler.SyncProperties.ExtHandlerSyncPropertiesJobHandler")
            jobHan.Execute(context, propJob)
            ' After the handler runs, the ID is moved to the latest version under the same master.
            ' Callers that keep using vEnt therefore follow any version the handler created rather
            ' than the one passed in.
            vEnt.ID = Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(file.MasterId).Id
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Uses the same in-process handler pattern as SyncronizeProperties for the revision block job,
    ''' passing updateView through to the job's constructor. There is no Try block here, so load,
    ''' creation and Execute failures reach the caller unwrapped.
    ''' </summary>
    Public Sub UpdateRevisionTable(ByRef vEnt As Entitys.VaultEntity, ByVal context As Autodesk.Connectivity.JobProcessor.Extensibility.IJobProcessorServices, ByVal vltClientInstallPath As String, ByVal updateView As Boolean)
        Dim file As Autodesk.Connectivity.WebServices.File = Connection.WebServiceManager.DocumentService.GetFileById(vEnt.ID)

        Dim jobAssembly As Reflection.Assembly = Reflection.Assembly.LoadFile(vltClientInstallPath & "\Explorer\Connectivity.Services.Job.dll")
        Dim revisionBlockJob As Object = jobAssembly.CreateInstance("Connectivity.Services.Job.UpdateRevisionBlockJob", False, Reflection.BindingFlags.Default, Nothing, New Object() {Connection.Vault, file.Id, updateView, file.Name}, Nothing, Nothing)

        Dim handlerAssembly As Reflection.Assembly = Reflection.Assembly.LoadFrom(IO.Path.Combine(vltClientInstallPath, "Explorer\Connectivity.Explorer.JobHandlerUpdateRevisionBlock.dll"))
        Dim jobHan As Autodesk.Connectivity.JobProcessor.Extensibility.IJobHandler = handlerAssembly.CreateInstance("Connectivity.Explorer.JobHandlerUpdateRevisionBlock.UpdateRevisionBlockJobHandler")
        jobHan.Execute(context, revisionBlockJob)

        ' As in SyncronizeProperties, re-points vEnt to the newest version of the file after the
        ' handler has run.
        vEnt.ID = Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(file.MasterId).Id
    End Sub
    ''' <summary>
    ''' Returns the first collector whose display name matches and whose enabled entity list
    ''' contains the entity kind converted from the selection type. When no collector matches, it
    ''' throws rather than returning Nothing.
    ''' </summary>
    Public Function GetSecDocCollector(ByVal dispName As String, ByVal secDocCollectors As List(Of Settings.SD.SDCollector), ByVal selType As Autodesk.Connectivity.Explorer.Extensibility.SelectionTypeId) As Settings.SD.SDCollector
        For Each sdc As Settings.SD.SDCollector In secDocCollectors
            Dim selEnt = ConvertEntity(selType)

            If dispName = sdc.DisplayName AndAlso sdc.EnableCommandForEntitys.Any(Function(ent) selEnt = ent) Then
                Return sdc
            End If
        Next
        Throw New Exception("Sec Doc Collector not found")
    End Function
    ''' <summary>
    ''' Dispatches each entity to the typed overload for its kind and concatenates the results in
    ''' input order. Entity kinds other than file, folder and item add nothing, and duplicates
    ''' across entities are kept.
    ''' </summary>
    Public Function GetSecDocs(ByVal ents() As Entitys.VaultEntity, ByVal SDC As Settings.SD.SDCollector, Optional ByVal activeOnly As Boolean = True) As List(Of Autodesk.Connectivity.WebServices.File)

        Dim retSecDocs As New List(Of Autodesk.Connectivity.WebServices.File)

        For Each ent As Entitys.VaultEntity In ents
            Select Case ent.Type
                Case Enums.VaultEntityType.FILE
                    retSecDocs.AddRange(GetSecDocs(New Autodesk.Connectivity.WebServices.File() {ent.Ent}, SDC, activeOnly))
                Case Enums.VaultEntityType.FLDR
                    retSecDocs.AddRange(GetSecDocs(New Autodesk.Connectivity.WebServices.Folder() {ent.Ent}, SDC, activeOnly))
                Case Enums.VaultEntityType.ITEM
                    retSecDocs.AddRange(GetSecDocs(New Autodesk.Connectivity.WebServices.Item() {ent.Ent}, SDC, activeOnly))
            End Select
        Next

        Return retSecDocs
    End Function
    ''' <summary>
    ''' For each folder, gathers the design-viz associations of its latest files, then of every
    ''' descendant folder's files when Recurce is set. When IncludeLinks is set, it also adds those
    ''' of linked files, with the link search recursing only under the same flag. A file reached
    ''' twice, such as one that is both in the folder and linked, contributes its results twice
    ''' here.
    ''' </summary>
    Public Function GetSecDocs(ByVal ents() As Autodesk.Connectivity.WebServices.Folder, ByVal SDC As Settings.SD.SDCollector, Optional ByVal activeOnly As Boolean = True) As List(Of Autodesk.Connectivity.WebServices.File)

        Dim retSecDocs As New List(Of Autodesk.Connectivity.WebServices.File)

        For Each fldr As Autodesk.Connectivity.WebServices.Folder In ents
            Dim fldrFiles() As Autodesk.Connectivity.WebServices.File = Connection.WebServiceManager.DocumentService.GetLatestFilesByFolderId(fldr.Id, False)
            If fldrFiles IsNot Nothing Then
                For Each fil As Autodesk.Connectivity.WebServices.File In fldrFiles
                    retSecDocs.AddRange(GetDesignVizAssoc(fil, SDC.ParentPropertyConditionLists, SDC.SDPropertyConditionLists, activeOnly).ToArray)
                Next
            End If

            If SDC.Recurce Then
                Dim subFldrs() As Autodesk.Connectivity.WebServices.Folder = Connection.WebServiceManager.DocumentService.GetFoldersByParentId(fldr.Id, True)
                If subFldrs IsNot Nothing Then
                    For Each sFld As Autodesk.Connectivity.WebServices.Folder In subFldrs
                        fldrFiles = Connection.WebServiceManager.DocumentService.GetLatestFilesByFolderId(sFld.Id, False)
                        If fldrFiles IsNot Nothing Then
                            For Each fil As Autodesk.Connectivity.WebServices.File In fldrFiles
                                retSecDocs.AddRange(GetDesignVizAssoc(fil, SDC.ParentPropertyConditionLists, SDC.SDPropertyConditionLists, activeOnly).ToArray)
                            Next
                        End If
                    Next
                End If
            End If

            If SDC.IncludeLinks Then
                For Each lnk As Autodesk.Connectivity.WebServices.Lnk In GetLinks(New Entitys.VaultEntity(Me, fldr), Enums.VaultEntityType.FILE, SDC.Recurce)
                    Dim file As Autodesk.Connectivity.WebServices.File = Connection.WebServiceManager.DocumentService.GetFileById(lnk.ToEntId)
                    retSecDocs.AddRange(GetDesignVizAssoc(file, SDC.ParentPropertyConditionLists, SDC.SDPropertyConditionLists, activeOnly).ToArray)
                Next
            End If
        Next

        Return retSecDocs
    End Function

    ''' <summary>
    ''' Item flow has two phases. First it gathers the IDs of files associated with each item and,
    ''' when Recurce is set, with every BOM child across all levels. Then it resolves their
    ''' design-viz associations while dropping repeats.
    ''' </summary>
    Public Function GetSecDocs(ByVal ents() As Autodesk.Connectivity.WebServices.Item, ByVal SDC As Settings.SD.SDCollector, Optional ByVal activeOnly As Boolean = True) As List(Of Autodesk.Connectivity.WebServices.File)

        Dim retSecDocs As New List(Of Autodesk.Connectivity.WebServices.File)

        Dim allFileIDs As New List(Of Long)
        For Each itm As Autodesk.Connectivity.WebServices.Item In ents
            For Each fid As Long In GetFileIDsAssociatedWithItem(itm.Id)
                allFileIDs.Add(fid)
            Next

            If SDC.Recurce Then
                Dim bomAsscs() As Autodesk.Connectivity.WebServices.ItemAssoc = Connection.WebServiceManager.ItemService.GetItemBOMAssociationsByItemIds(New Long() {itm.Id}, True)
                If bomAsscs IsNot Nothing Then
                    For Each bomAssc As Autodesk.Connectivity.WebServices.ItemAssoc In bomAsscs
                        For Each fid As Long In GetFileIDsAssociatedWithItem(bomAssc.CldItemID)
                            allFileIDs.Add(fid)
                        Next
                    Next
                End If
            End If
        Next

        For Each fId As Long In allFileIDs
            For Each f In GetDesignVizAssoc(fId, SDC.ParentPropertyConditionLists, SDC.SDPropertyConditionLists, activeOnly)
                ' Deduplicates by File.Id. If two items share file 7, allFileIDs holds 7 twice and
                ' its associations are looked up twice, but each resulting file is added only
                ' once.
                If Not retSecDocs.Any(Function(doc As Autodesk.Connectivity.WebServices.File) doc.Id = f.Id) Then
                    retSecDocs.Add(f)
                End If
            Next
        Next

        Return retSecDocs
    End Function

    ''' <summary>
    ''' With Recurce set, the associations are taken from the files that GetLatestFileAssociations
    ''' returns for each input file. Without it, only the input file itself is examined.
    ''' </summary>
    Public Function GetSecDocs(ByVal ents() As Autodesk.Connectivity.WebServices.File, ByVal SDC As Settings.SD.SDCollector, Optional ByVal activeOnly As Boolean = True) As List(Of Autodesk.Connectivity.WebServices.File)

        Dim retSecDocs As New List(Of Autodesk.Connectivity.WebServices.File)

        For Each file As Autodesk.Connectivity.WebServices.File In ents
            If SDC.Recurce Then
                For Each f As Autodesk.Connectivity.WebServices.File In GetLatestFileAssociations(file, False, False)
                    retSecDocs.AddRange(GetDesignVizAssoc(f, SDC.ParentPropertyConditionLists, SDC.SDPropertyConditionLists, activeOnly).ToArray)
                Next
            Else
                retSecDocs.AddRange(GetDesignVizAssoc(file, SDC.ParentPropertyConditionLists, SDC.SDPropertyConditionLists, activeOnly).ToArray)
            End If
        Next

        Return retSecDocs
    End Function

    ''' <summary>
    ''' Downloads the given files to the temp folder and then either zips them or places them on the
    ''' clipboard. It can also report a count and print. The returned list holds the downloaded file
    ''' paths, not the zip path, and is empty when ents is empty.
    ''' </summary>
    Public Function DownloadSecDocs(ByVal ents() As Autodesk.Connectivity.WebServices.File, ByVal SDC As Settings.SD.SDCollector, Optional ByVal zipPackageName As String = Nothing, Optional ByVal displayStat As Boolean = False) As List(Of String)

        Dim downloadedDocs As New List(Of String)

        If ents.Count <> 0 Then
            DownloadFile(ents, True, True, My.Computer.FileSystem.SpecialDirectories.Temp).ForEach(Sub(dlF As String) downloadedDocs.Add(dlF))

            If SDC.ZipIT Then
                ' The default package name comes from the first file, e.g. "A.idw" becomes
                ' "A.idw.zip".
                If zipPackageName Is Nothing Then zipPackageName = ents(0).Name & ".zip"
                Dim buildZipPath As String = IO.Path.Combine(IO.Path.GetTempPath, zipPackageName)
                ' Any earlier package of the same name is deleted first, so the zip is built fresh
                ' from this download only.
                dordaTo.Common.Misc.DeleteFile(buildZipPath)
                dordaTo.Common.Misc.ZipFiles(downloadedDocs, buildZipPath, True)
            Else
                dordaTo.Common.Misc.AddFilesToClipboard(downloadedDocs.ToArray)
            End If

            If displayStat Then
                MsgBox("Done collecting secondary documents. " & downloadedDocs.Count & " found.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Secondary Document Search Result")
            End If

            ' AndAlso means the user is asked only when the collector has printing enabled. Every
            ' downloaded path is then passed to PrintPDF with the collector's printer, whatever
            ' its extension.
            If SDC.PrintIT AndAlso MsgBox("Continue with print?", MsgBoxStyle.OkCancel, "") = MsgBoxResult.Ok Then
                downloadedDocs.ForEach(Sub(f As String) dordaTo.Common.Misc.PrintPDF(f, SDC.PrintITPrinter))
            End If
        End If

        ' Covers the case where nothing was downloaded, including an empty ents array that skipped
        ' the block above, so the user still sees a zero count.
        If displayStat AndAlso downloadedDocs.Count = 0 Then
            MsgBox("Done collecting secondary documents. " & downloadedDocs.Count & " found.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Secondary Document Search Result")
        End If

        Return downloadedDocs
    End Function

End Class
