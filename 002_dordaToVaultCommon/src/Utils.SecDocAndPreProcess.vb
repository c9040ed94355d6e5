' Computes output file names for secondary documents produced from Vault entities and runs the
' pre-processing stage of job-processor work. RenameSecDoc applies four kinds of naming settings
' in a fixed order, and each stage works on the name the previous one produced. The
' ValidatePreProcessConditions overload that takes JobPreProcessSettings picks a condition list by
' entity type, and the item, change order and folder overloads fan out into more queued
' pre-process jobs for linked files or items. The DeleteSecDoc overloads remove secondary
' documents, either from Vault design-visualization attachments or from a disk folder. Option
' Compare Text makes = and <> string comparisons here ignore case, while EndsWith and
' String.Replace stay case-sensitive, hence the ToUpper calls.
Option Compare Text
Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml.Serialization
Imports dordaTo.Common
Imports dordaTo.Vault.Common.Settings.PP
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Library
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Settings
Imports dordaTo.Common.Settings
Imports Autodesk.DataManagement.Client.Framework.Vault
Imports System.Linq
Imports System.Windows.Forms
Imports Autodesk.DataManagement.Client.Framework.Forms.Controls
Imports Autodesk.Connectivity.JobProcessor.Extensibility
Imports Autodesk.DataManagement.Client.Framework
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms

Partial Public Class Utils

#Region "Job Processor related"

#Region "Create PreProcess Job"

#Region "SD"


    ''' <summary>
    ''' Builds a secondary document's output path from its default path by running, in order, file
    ''' name changers, file type removers, property suffix adders and target folder changers.
    ''' SecDocFileFullName is ByRef, so the caller's variable ends up holding the same value that is
    ''' returned.
    ''' </summary>
    Public Function RenameSecDoc(ByRef _SecDoc As SecDoc, ByRef SecDocFileFullName As String, settings As Settings.FNC.Settings, vEnt As Entitys.VaultEntity) As String

        'Loop thru all settings
        For Each changer In settings.FileNameChangers
            'Is the parent property condition fullfilled?
            If ValidatePropertyConditions(vEnt, changer.ParentPropertyConditionLists) = True Then
                ' Upper-casing both sides makes the extension test ignore case, since EndsWith is
                ' not governed by Option Compare Text.
                Dim UpperFileName = SecDocFileFullName.ToUpper
                'Does the package ends with a file extention listed in changer?
                If changer.FileTypes.Any(Function(n) UpperFileName.EndsWith(n.Extension.ToUpper)) Then

                    Dim NewName As String
                    ' Any failure in this block reaches the caller as the single "Unable to
                    ' extract" exception naming the property. That covers a missing property
                    ' definition, a value that cannot be read and the empty check below.
                    Try

                        ' Finds the file property definition whose display name equals the
                        ' configured name; under Option Compare Text the match ignores case, and
                        ' First throws when nothing matches.
                        Dim pDef = (From n As PropDef In Me(Enums.VaultEntityType.FILE)
                              Where n.DispName = changer.GetValueFromProperty).First
                        ' Reads the property for this one file ID and uses the first value
                        ' returned.
                        NewName = Connection.WebServiceManager.PropertyService.GetProperties("FILE", {vEnt.ID}, {pDef.Id}).First.Val.ToString()


                        If NewName Is Nothing OrElse String.IsNullOrEmpty(NewName.ToString()) Then
                            Throw New Exception($"Property for filename change is empty: {changer.GetValueFromProperty}")
                        End If


                    Catch ex As Exception
                        Throw New Exception($"Unable to extract new filename from property: {changer.GetValueFromProperty}")

                    End Try

                    Dim ofn = IO.Path.GetFileNameWithoutExtension(SecDocFileFullName)
                    ' Stripping twice gives the base name of a double-extension name:
                    ' "C:\Out\Part1.ipt.pdf" gives "Part1", and with property value "P-100" the
                    ' file becomes "P-100.ipt.pdf". A name with a single extension loses only that
                    ' one.
                    ofn = IO.Path.GetFileNameWithoutExtension(ofn)

                    ' Only the file name is changed; folder names that contain the base name are
                    ' kept.
                    SecDocFileFullName = IO.Path.Combine(IO.Path.GetDirectoryName(SecDocFileFullName), IO.Path.GetFileName(SecDocFileFullName).Replace(ofn, NewName))

                End If
            End If
        Next
        ' Records whether the next stage cut the name down to one extension, so the suffix stage
        ' knows whether a second extension must be kept.
        Dim ExtensionRemoved As Boolean = False

#Region "Remove extention from filename"
        ' Only the first remover whose extension matches is applied. "C:\Out\Part1.ipt.pdf" with a
        ' ".pdf" remover becomes "Part1" followed by SaveCopyAs.FileExtention, which is appended
        ' directly, giving "C:\Out\Part1.pdf" when that value is ".pdf".
        For Each fType In settings.FileTypeRemovers
            If SecDocFileFullName.ToUpper.EndsWith(fType.Extension.ToUpper) Then
                Dim ShortSecDocFilename = IO.Path.GetFileNameWithoutExtension(SecDocFileFullName)    'remove last extention
                ShortSecDocFilename = IO.Path.GetFileNameWithoutExtension(ShortSecDocFilename)       'remove 2nd last extention
                ShortSecDocFilename = ShortSecDocFilename & _SecDoc.SaveCopyAs.FileExtention
                SecDocFileFullName = IO.Path.Combine(IO.Path.GetDirectoryName(SecDocFileFullName), ShortSecDocFilename)
                ExtensionRemoved = True
                Exit For
            End If
        Next
#End Region

#Region "Add Property fromPropertys"

        ' Unlike the other stages, these changers have no parent property condition. Every changer
        ' whose file type matches appends values, and a later changer tests the name an earlier
        ' one has already extended.
        For Each changer In settings.AddPropertyValueConditions
            Dim UpperFileName = SecDocFileFullName.ToUpper

            If changer.FileTypes.Any(Function(n) UpperFileName.EndsWith(n.Extension.ToUpper)) Then
                ' Splits the name so values go in before the extensions. With no removal,
                ' "Part1.ipt.pdf" gives ofn "Part1", tempExt ".ipt" and ext ".pdf"; after a
                ' removal, "Part1.pdf" gives ofn "Part1" and no tempExt.
                Dim ext As String = IO.Path.GetExtension(SecDocFileFullName)
                Dim ofn = IO.Path.GetFileNameWithoutExtension(SecDocFileFullName)
                Dim tempExt As String = String.Empty
                If ExtensionRemoved = False Then
                    tempExt = IO.Path.GetExtension(ofn)
                    ofn = IO.Path.GetFileNameWithoutExtension(ofn)
                End If

                For Each changerProp In changer.GetValueFromPropertys
                    Dim PropValue As String

                    PropValue = GetPropertyValue(vEnt, changerProp)

                    ' Null or empty values are skipped together with their delimiter. Revision "A"
                    ' with delimiter "_" yields "Part1_A.ipt.pdf", while an empty revision leaves
                    ' "Part1.ipt.pdf".
                    If PropValue IsNot Nothing AndAlso PropValue <> String.Empty Then
                        ofn &= changerProp.Delimiter & PropValue
                    End If
                Next
                ofn &= tempExt & ext
                ofn = IO.Path.Combine(IO.Path.GetDirectoryName(SecDocFileFullName), ofn)
                SecDocFileFullName = ofn
            End If


        Next
#End Region

#Region "Change Folder"
        ' The folder is swapped by replacing the text of SaveCopyAs.TargetFolder inside the path,
        ' for example "C:\Out\Part1.pdf" with "C:\Out" and changer folder "D:\Pdf" becomes
        ' "D:\Pdf\Part1.pdf". String.Replace is case-sensitive, so a path that spells the folder
        ' with different case stays unchanged.
        For Each changer In settings.TargetFolderChangers
            'Is the parent property condition fullfilled?
            If ValidatePropertyConditions(vEnt, changer.ParentPropertyConditionLists) = True Then
                Dim UpperFileName = SecDocFileFullName.ToUpper
                'Does the package ends with a file extention listed in changer?
                If changer.FileTypes.Any(Function(n) UpperFileName.EndsWith(n.Extension.ToUpper)) Then
                    SecDocFileFullName = SecDocFileFullName.Replace(_SecDoc.SaveCopyAs.TargetFolder, changer.TargetFolder)
                    ' Only the changer's target folder itself is created; subfolders carried over
                    ' in the path after it, such as "Sub" in "D:\Pdf\Sub\Part1.pdf", are not
                    ' created here.
                    If Directory.Exists(changer.TargetFolder) = False Then
                        Directory.CreateDirectory(changer.TargetFolder)
                    End If
                End If
            End If
        Next
#End Region

        Return SecDocFileFullName
    End Function
#End Region

#Region "Pre Processing"


    ''' <summary>
    ''' Passes each entity, as a one-element array, to the overload for its type. Files also get the
    ''' job context and client install path, and entity types without a case are skipped.
    ''' </summary>
    Public Sub ValidatePreProcessConditions(ByRef ents As Entitys.VaultEntity(),
                                                   Context As IJobProcessorServices, setts As JobPreProcessSettings)

        For Each ent In ents
            Select Case ent.Type

                Case Enums.VaultEntityType.FILE
                    ValidatePreProcessConditions({ent}, setts.FilePreProcessConditions.ToArray, Context, setts.VaultClientInstallPath)

                Case Enums.VaultEntityType.ITEM
                    ValidatePreProcessConditions({ent}, setts.ItemPreProcessConditions.ToArray)

                Case Enums.VaultEntityType.CO
                    ValidatePreProcessConditions({ent}, setts.ChangeOrderPreProcessConditions.ToArray)

                Case Enums.VaultEntityType.FLDR
                    ValidatePreProcessConditions({ent}, setts.FolderPreProcessConditions.ToArray)

                Case Enums.VaultEntityType.CUSTENT
                    ValidatePreProcessConditions({ent}, setts.CustomObjectPreProcessConditions.ToArray)


            End Select


        Next
    End Sub


#Region "Validate Item Condition"
    ''' <summary>
    ''' For each item that meets a condition, the common step has already set properties and queued
    ''' the condition's jobs. The item's primary and secondary linked files are then collected for
    ''' property sync and further job queuing.
    ''' </summary>
    Public Sub ValidatePreProcessConditions(ByRef ents As Entitys.VaultEntity(),
                                                   conds As ItemPreProcessCondition())

        For Each ent In ents
            For Each cond In conds
                If ValidateCommonPreProcessConditions(ent, cond) = False Then Continue For

                Dim LinkedFileIds As New List(Of Long)

                ' Primary and secondary links are fetched by separate calls and added to one list,
                ' one entry per returned association.
                For Each fileAssoc In Connection.WebServiceManager.ItemService.GetItemFileAssociationsByItemIds({ent.ID}, ItemFileLnkTypOpt.Primary)

                    LinkedFileIds.Add(fileAssoc.CldFileId)

                Next
                For Each fileAssoc In Connection.WebServiceManager.ItemService.GetItemFileAssociationsByItemIds({ent.ID}, ItemFileLnkTypOpt.Secondary)

                    LinkedFileIds.Add(fileAssoc.CldFileId)

                Next

                'Loop thru all files linked to item with file link types set in filesyncs
                cond.ItemFileSyncs.ForEach(Sub(fs)
                                               ' For each sync, the item's From value is read once
                                               ' and written to the To property of the latest
                                               ' version of every linked file, resolved through
                                               ' GetLatestFileIdsByIds.
                                               With fs
                                                   Dim value As Object = GetPropertyValue(ent, .From)
                                                   For Each fileId In LinkedFileIds
                                                       Dim latestFile As New Entitys.VaultEntity(Me, Enums.VaultEntityType.FILE, Connection.WebServiceManager.DocumentService.GetLatestFileIdsByIds({fileId}).First)
                                                       SetPropertyValues(latestFile, New Dictionary(Of String, Object) From {{.To, value}})
                                                   Next
                                               End With
                                           End Sub)


                ' Queues a file pre-process job on the latest version of each linked file, with
                ' the item ID passed as a job parameter.
                If cond.QuePreProcessJobsForFilesLinkedToItem = True Then
                    For Each fileAssoc In Connection.WebServiceManager.ItemService.GetItemFileAssociationsByItemIds({ent.ID}, ItemFileLnkTypOpt.Primary)
                        Dim fileId = Connection.WebServiceManager.DocumentService.GetLatestFileIdsByIds({fileAssoc.CldFileId}).First

                        QueFilePreProcessJob(fileId, 1, New KeyValuePair(Of String, String)(JobParamID_ItemID, ent.ID))

                    Next
                    For Each fileAssoc In Connection.WebServiceManager.ItemService.GetItemFileAssociationsByItemIds({ent.ID}, ItemFileLnkTypOpt.Secondary)
                        Dim fileId = Connection.WebServiceManager.DocumentService.GetLatestFileIdsByIds({fileAssoc.CldFileId}).First

                        QueFilePreProcessJob(fileId, 1, New KeyValuePair(Of String, String)(JobParamID_ItemID, ent.ID))

                    Next
                End If

                ' Only the count of FileJobs is checked here; the list itself is not passed. These
                ' jobs go to the associated file IDs as stored, with no latest-version lookup or
                ' item parameter, so with both flags set a file can be queued twice.
                If cond.FileJobs.Count > 0 Then

                    For Each fileAssoc In Connection.WebServiceManager.ItemService.GetItemFileAssociationsByItemIds({ent.ID}, ItemFileLnkTypOpt.Primary)
                        QueFilePreProcessJob(fileAssoc.CldFileId, 1)
                    Next
                    For Each fileAssoc In Connection.WebServiceManager.ItemService.GetItemFileAssociationsByItemIds({ent.ID}, ItemFileLnkTypOpt.Secondary)
                        QueFilePreProcessJob(fileAssoc.CldFileId, 1)
                    Next
                End If

            Next
        Next

    End Sub

#End Region
#Region "Validate ChangeOrder Condition"
    ''' <summary>
    ''' Fans change orders out to pre-process jobs for their linked items and files, and skips
    ''' association lookups that return Nothing. File jobs carry the change order ID; item jobs
    ''' carry no extra parameter.
    ''' </summary>
    Public Sub ValidatePreProcessConditions(ByRef ents As Entitys.VaultEntity(), conds As ChangeOrderPreProcessCondition())

        For Each ent In ents
            For Each cond In conds
                If ValidateCommonPreProcessConditions(ent, cond) = False Then Continue For

                If cond.QuePreProcessJobsForItemsLinkedToChangeOrder = True Then
                    Dim LinkedItems = Connection.WebServiceManager.ChangeOrderService.GetAssociationsByChangeOrderIDs({ent.ID}, "ITEM")
                    If LinkedItems IsNot Nothing Then
                        For Each assoc In LinkedItems
                            Dim items = Connection.WebServiceManager.ItemService.GetItemsByIds(assoc.EntIdArray)
                            For Each itm In items
                                QueItemPreProcessJob(itm.Id, 1)
                            Next
                        Next
                    End If
                End If

                If cond.QuePreProcessJobsForFilesLinkedToChangeOrder = True Then

                    Dim LinkedFiles = Connection.WebServiceManager.ChangeOrderService.GetAssociationsByChangeOrderIDs({ent.ID}, "FILE")
                    If LinkedFiles IsNot Nothing Then
                        For Each assoc In LinkedFiles
                            Dim files = Connection.WebServiceManager.DocumentService.GetFilesByIds(assoc.EntIdArray)
                            For Each fil In files
                                QueFilePreProcessJob(fil.Id, 1, New KeyValuePair(Of String, String)(JobParamID_ChangeOrderID, ent.ID))
                            Next
                        Next
                    End If
                End If
            Next
        Next

    End Sub


#End Region
#Region "Validate Folder Condition"
    Public Sub ValidatePreProcessConditions(ByRef ents As Entitys.VaultEntity(), conds As FolderPreProcessCondition())

        For Each ent In ents
            For Each cond In conds
                If ValidateCommonPreProcessConditions(ent, cond) = False Then Continue For

                If cond.QuePreProcessJobsForFilesInFolder = True Then
                    ' Includes subfolders when IncludeSubfolders is set. The folder parameter is
                    ' each file's own parent folder, so a file in a subfolder carries the
                    ' subfolder's ID, not the ID of the folder the condition matched.
                    For Each VaultFile In GetVaultedFiles(CType(ent.Ent, Folder), cond.IncludeSubfolders)
                        QueFilePreProcessJob(VaultFile.ID, 1, New KeyValuePair(Of String, String)(JobParamID_FolderID, VaultFile.ParentFolder.Id))
                    Next
                End If

            Next
        Next

    End Sub
#End Region
#Region "Validate CustomEnt Condition"
    ''' <summary>
    ''' Custom objects get only the common step, and its result is ignored because nothing follows
    ''' it.
    ''' </summary>
    Public Sub ValidatePreProcessConditions(ByRef ents As Entitys.VaultEntity(), conds As CustomObjectPreProcessCondition())

        For Each ent In ents
            For Each cond In conds
                ValidateCommonPreProcessConditions(ent, cond)
            Next
        Next

    End Sub
#End Region

#Region "Validate File Condition"
    ''' <summary>
    ''' File conditions skip the common step. After the property check they copy and set properties,
    ''' sync folder properties onto the file, then optionally run the property sync and revision
    ''' table update through the job context. Jobs are queued last, after every edit for that
    ''' condition.
    ''' </summary>
    Public Sub ValidatePreProcessConditions(ByRef ents As Entitys.VaultEntity(),
                                                   conds As FilePreProcessCondition(),
                                                   Context As IJobProcessorServices, VaultClientInstallPath As String)

        For Each ent In ents
            For Each cond In conds
                If ValidatePropertyConditions(ent, cond.PropertyConditionLists) = False Then Continue For 'Used for validating that the file is OK for the set of conditions.

                'Set property values and save.
                CopyProperties(ent, cond.CopyPropertyValues)
                SetPropertyValues(ent, cond.SetPropertyValues)

                'Loop thru FolderToFileProperty sync conditions and apply.
                SyncronizeFolderToFilePropertys(ent, cond.FolderToFilePropertySyncConditions)

                'Synchronize properties, AutoCad style
                If cond.SyncProperties = True Then
                    SyncronizeProperties(ent, Context, VaultClientInstallPath)
                End If

                'Update revision table
                If cond.UpdateRevisionBlock = True Then
                    UpdateRevisionTable(ent, Context, VaultClientInstallPath, False)
                End If


                QueJobs(cond.Jobs.ToArray(), ent)
            Next
        Next

    End Sub
#End Region


#End Region


#End Region


#Region "Common Job methods"

#Region "Validate Common Condition"
    ''' <summary>
    ''' Returns False only when the property conditions fail; otherwise it copies and sets
    ''' properties, queues the condition's jobs and returns True. An exception from the property
    ''' edits goes to the caller, and the jobs are then not queued.
    ''' </summary>
    Public Function ValidateCommonPreProcessConditions(ByRef ent As Entitys.VaultEntity, cond As PreProcessConditionBase) As Boolean
        Try

            If ValidatePropertyConditions(ent, cond.PropertyConditionLists) = False Then Return False 'Used for validating that the file is OK for the set of conditions.


            'Set property values and save.
            CopyProperties(ent, cond.CopyPropertyValues)
            SetPropertyValues(ent, cond.SetPropertyValues)
        Catch ex As Exception
            Throw ex
        End Try

        QueJobs(cond.Jobs.ToArray(), ent)


        Return True
    End Function
#End Region

#End Region

#Region "SecondaryDoc"

    ''' <summary>
    ''' Removed files with given Filetype(s) from specific location
    ''' </summary>
    ''' <param name="vEnt"></param>
    ''' <param name="SDRemovers"></param>
    Public Sub DeleteSecDoc(vEnt As Entitys.VaultEntity, SDRemovers As Settings.SD.SDRemover())

        ' For each remover whose parent conditions match, goes through the design-visualization
        ' files attached to the entity. Those meeting the remover's file conditions are deleted
        ' from the first folder Vault reports for them, and the first exception stops every
        ' remaining file and remover.
        For Each remover As Settings.SD.SDRemover In SDRemovers
            'Is the parent property condition fullfilled?
            If ValidatePropertyConditions(vEnt, remover.ParentPropertyConditionLists) = True Then

                'Load files from design viz attachments, we dont care if they are under lifecycle control
                For Each f As Autodesk.Connectivity.WebServices.File In Me.GetDesignVizAssoc(vEnt.Ent, False)                    'Get all SecDoc related files to designViz


                    Try
                        'Is the file property condition fullfilled?
                        If ValidatePropertyConditions(New Entitys.VaultEntity(Me, Enums.VaultEntityType.FILE, f.Id), remover.SDPropertyConditionLists) = True Then

                            'Unlink file from Design Viz
                            Dim folder = Connection.WebServiceManager.DocumentService.GetFoldersByFileMasterId(f.MasterId).First
                            Connection.WebServiceManager.DocumentService.DeleteFileFromFolderUnconditional(f.MasterId, folder.Id)

                        End If

                    Catch ex As Exception
                        Throw ex
                    End Try
                Next
            End If


        Next
    End Sub


    ''' <summary>
    ''' Removed files with given filetype(s) from specific location
    ''' </summary>
    ''' <param name="vEnt"></param>
    ''' <param name="SDRemovers"></param>
    Public Sub DeleteSecDoc(vEnt As Entitys.VaultEntity, SDRemovers As Settings.SD.SDRemoverDisc())

        ' Deletes secondary documents from disk. The parent extension test uses =, which ignores
        ' case under Option Compare Text.
        For Each remover As Settings.SD.SDRemoverDisc In SDRemovers
            'Is the parent extention condition fullfilled?
            If remover.ParentExtensions.Any(Function(n) n.Extension = vEnt.Extension) = True Then

                Dim TargetPath = remover.TargetPath
                ' For vault name "$/Designs/Part1.ipt", the "$" is dropped and the directory part
                ' "/Designs" is appended straight to TargetPath. After the slash replacement
                ' below, "C:\Out" becomes "C:\Out\Designs".
                If remover.DuplicateFolderStructure = True Then
                    Dim FldrStructure = Replace(vEnt.VaultFullName, "$", "",,, CompareMethod.Text)
                    FldrStructure = IO.Path.GetDirectoryName(FldrStructure)
                    TargetPath = remover.TargetPath & FldrStructure
                End If
                TargetPath = TargetPath.Replace("/", "\")

                Dim allFilesInFolder As New List(Of String)
                ' A missing folder leaves the list empty, so nothing is deleted. Otherwise files
                ' are gathered for each configured secondary extension in turn.
                If IO.Directory.Exists(TargetPath) Then           'Does folder exists

                    For Each sdExt In remover.SDExtensions
                        allFilesInFolder.AddRange(IO.Directory.GetFiles(TargetPath, "*" & sdExt.Extension)) 'add all files with given extentions
                    Next
                End If

                'find all files related to secondary doc and delete them
                Dim fname = IO.Path.GetFileNameWithoutExtension(vEnt.PhysicalFullName)
                ' fname is the entity's physical file name with one extension removed, so
                ' "Part1.ipt" gives "Part1".
                For Each foundFile In allFilesInFolder
                    ' The base name must be followed by the extension dot, so for "Part1" the
                    ' files "Part1.ipt.pdf" and "Part1.pdf" match but "Part10.pdf" does not.
                    If IO.Path.GetFileName(foundFile).ToUpper.StartsWith(fname.ToUpper & ".") Then
                        ' With RemoveFileTypeExtension, the deleted path is rebuilt from the found
                        ' one. A found "Part1.ipt.pdf" leads to deleting "Part1.pdf" in the same
                        ' folder, while a found "Part1.pdf" stays "Part1.pdf".
                        If remover.RemoveFileTypeExtension = True Then 'remove filetype extentions
                            Dim ext = IO.Path.GetExtension(foundFile)
                            Dim filename = IO.Path.GetFileNameWithoutExtension(foundFile)
                            filename = IO.Path.GetFileNameWithoutExtension(filename)
                            filename = filename & ext
                            foundFile = IO.Path.Combine(IO.Path.GetDirectoryName(foundFile), filename)

                        End If

                        Global.dordaTo.Common.Misc.DeleteFile(foundFile)
                    End If


                Next

            End If

        Next

    End Sub

#End Region

#End Region

End Class
