' Wraps Vault web service calls for several tasks: collecting a file's design visualization
' attachments, a parent's links, and all file IDs tied to an item; copying folder property values
' onto a file's properties; mirroring a folder tree into the local working folder; and the "quick
' new" flow that builds a name and then creates or reuses a folder, custom entity or file. The
' filtered attachment overload and the property sync rely on ValidatePropertyConditions,
' GetPropertyValue and SetPropertyValues elsewhere in the class. Because of Option Compare Text,
' every string "=" and "<>" here is case-insensitive, including the number scheme, lifecycle and
' state name lookups.
Option Compare Text
Imports System.Text.RegularExpressions
Imports System.Transactions
Imports System.Xml.Serialization
Imports Autodesk.Connectivity.Explorer.ExtensibilityTools
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.Connectivity.WebServicesTools
Imports Autodesk.DataManagement.Client.Framework
Imports Autodesk.DataManagement.Client.Framework.Vault
Imports Autodesk.DataManagement.Client.Framework.Vault.Settings
Partial Public Class Utils

    ''' <summary>
    ''' Resolves the ID to a File with GetFileById and defers to the filtered overload, so the same
    ''' rules apply to both.
    ''' </summary>
    Public Function GetDesignVizAssoc(ByVal parentID As Long, ByVal parentPropertyConditionLists As List(Of dordaTo.Common.Settings.PropertyConditionList), ByVal secDocPropertyConditionLists As List(Of dordaTo.Common.Settings.PropertyConditionList), Optional ByVal activeOnly As Boolean = True) As List(Of File)
        Return GetDesignVizAssoc(Connection.WebServiceManager.DocumentService.GetFileById(parentID), parentPropertyConditionLists, secDocPropertyConditionLists, activeOnly)
    End Function
    ''' <summary>
    ''' If the parent fails its conditions the result is an empty list without querying attachments;
    ''' otherwise each attachment is kept only if it passes the secondary conditions.
    ''' </summary>
    Public Function GetDesignVizAssoc(ByVal f As File, ByVal parentPropertyConditionLists As List(Of dordaTo.Common.Settings.PropertyConditionList), ByVal secDocPropertyConditionLists As List(Of dordaTo.Common.Settings.PropertyConditionList), Optional ByVal activeOnly As Boolean = True) As List(Of File)
        Dim result As New List(Of File)
        If ValidatePropertyConditions(f, parentPropertyConditionLists) = True Then
            For Each attachment In GetDesignVizAssoc(f, activeOnly)
                If ValidatePropertyConditions(attachment, secDocPropertyConditionLists) = True Then result.Add(attachment)
            Next
        End If
        Return result
    End Function
    Public Function GetDesignVizAssoc(ByVal parentID As Long, Optional ByVal activeOnly As Boolean = True) As List(Of File)
        Return GetDesignVizAssoc(Connection.WebServiceManager.DocumentService.GetFileById(parentID), activeOnly)
    End Function
    ''' <summary>
    ''' Attachments are fetched by master ID, so associations from every version of the file come
    ''' back; with activeOnly only those whose parent is exactly the version passed in (ParFile.Id =
    ''' f.Id) are kept, and with activeOnly False the same child can appear once per version.
    ''' </summary>
    Public Function GetDesignVizAssoc(ByVal f As File, Optional ByVal activeOnly As Boolean = True) As List(Of File)
        Dim fileLnksToChildsArr = Connection.WebServiceManager.DocumentService.GetDesignVisualizationAttachmentsByFileMasterIds(New Long() {f.MasterId})
        Dim result As New List(Of File)
        ' Each level (result array, entry, FileAssocs) can be Nothing when nothing is attached, so
        ' each is checked before iterating.
        If Not fileLnksToChildsArr Is Nothing Then
            For Each fileLnksToChilds In fileLnksToChildsArr
                If Not fileLnksToChilds Is Nothing Then
                    If Not fileLnksToChilds.FileAssocs Is Nothing Then
                        For Each fileLnkChild In fileLnksToChilds.FileAssocs
                            If activeOnly = True Then
                                If fileLnkChild.ParFile.Id = f.Id Then
                                    result.Add(fileLnkChild.CldFile)
                                End If
                            Else
                                result.Add(fileLnkChild.CldFile)
                            End If
                        Next
                    End If
                End If
            Next
        End If
        Return result
    End Function
    ''' <summary>
    ''' The link type is sent as the enum member's name, so the enum names must match the entity
    ''' class names the service expects.
    ''' </summary>
    Public Function GetLinks(ByVal vEnt As Entitys.VaultEntity, ByVal linkType As Common.Enums.VaultEntityType, Optional ByVal includeSubEntitys As Boolean = False) As List(Of Lnk)
        Dim result As New List(Of Lnk)
        Dim lnksArr = Connection.WebServiceManager.DocumentService.GetLinksByParentIds(New Long() {vEnt.ID}, New String() {linkType.ToString})
        If Not lnksArr Is Nothing Then
            For Each link In lnksArr
                result.Add(link)
            Next
        End If
        ' For non-folder entities the flag is ignored; for folders the True argument makes
        ' GetFoldersByParentId return all descendant folders, not only direct children.
        If includeSubEntitys = True AndAlso vEnt.Type = Enums.VaultEntityType.FLDR Then
            Dim folderArray = Connection.WebServiceManager.DocumentService.GetFoldersByParentId(vEnt.ID, True)
            If Not folderArray Is Nothing Then
                For Each subFolder In folderArray
                    ' Links are requested one subfolder at a time, so a deep tree costs one server
                    ' call per folder.
                    Dim lnksArr2 = Connection.WebServiceManager.DocumentService.GetLinksByParentIds(New Long() {subFolder.Id}, New String() {linkType.ToString})
                    If Not lnksArr2 Is Nothing Then
                        For Each link2 In lnksArr2
                            result.Add(link2)
                        Next
                    End If
                Next
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Makes six separate association queries, one per link type, then adds attachments; results
    ''' are appended in that order and duplicates are not removed, so a file tied to the item in two
    ''' ways appears twice.
    ''' </summary>
    Public Function GetFileIDsAssociatedWithItem(ByVal itemID As Long) As List(Of Long)
        Dim result As New List(Of Long)

        'get files associated with item
        result.AddRange((From ia In Connection.WebServiceManager.ItemService.GetItemFileAssociationsByItemIds(New Long() {itemID}, ItemFileLnkTypOpt.Primary) Select ia.CldFileId))

        result.AddRange((From ia In Connection.WebServiceManager.ItemService.GetItemFileAssociationsByItemIds(New Long() {itemID}, ItemFileLnkTypOpt.StandardComponent) Select ia.CldFileId))

        result.AddRange((From ia In Connection.WebServiceManager.ItemService.GetItemFileAssociationsByItemIds(New Long() {itemID}, ItemFileLnkTypOpt.PrimarySub) Select ia.CldFileId))

        result.AddRange((From ia In Connection.WebServiceManager.ItemService.GetItemFileAssociationsByItemIds(New Long() {itemID}, ItemFileLnkTypOpt.Tertiary) Select ia.CldFileId))

        result.AddRange((From ia In Connection.WebServiceManager.ItemService.GetItemFileAssociationsByItemIds(New Long() {itemID}, ItemFileLnkTypOpt.SecondarySub) Select ia.CldFileId))

        result.AddRange((From ia In Connection.WebServiceManager.ItemService.GetItemFileAssociationsByItemIds(New Long() {itemID}, ItemFileLnkTypOpt.Secondary) Select ia.CldFileId))

        'get attachmts
        Dim attmtArry = Connection.WebServiceManager.ItemService.GetAttachmentsByItemIds(New Long() {itemID})
        ' Items without attachments may give Nothing for the array or for an entry's AttmtArray,
        ' hence both checks.
        If Not attmtArry Is Nothing Then
            For Each itemAttmt In attmtArry
                If Not itemAttmt.AttmtArray Is Nothing Then
                    For Each attmt In itemAttmt.AttmtArray
                        result.Add(attmt.FileId)
                    Next
                End If
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Conditions are tried in list order, and only the first one whose file and folder conditions
    ''' both match is applied (Exit For below); later conditions are then ignored even if they would
    ''' also match.
    ''' </summary>
    Public Sub SyncronizeFolderToFilePropertys(ByVal vEnt As Entitys.VaultEntity, ByVal ftfConds As List(Of Common.Settings.FolderToFilePropertySyncCondition))
        For Each cond In ftfConds
            'if property syncconditions are not satisfied, continue script on searching the conditions that are satisfied
            If ValidatePropertyConditions(vEnt, cond.FilePropertyConditionLists) = False Then
                Continue For
            End If
            'when conditions are satisfied, search for parentfolder until root folder is reached, to match folder conditions
            Dim f As Folder = vEnt.ParentFolder
            Dim conditionMatch As Boolean = False
            'check if conditions match folder
            If ValidatePropertyConditions(f, cond.FolderPropertyConditionLists) = True Then
                conditionMatch = True
            Else
                ' The walk stops once the current folder's parent is the root (id 1), so the root
                ' is never tested itself, or once it is the root (no parent id above 1).
                While f.ParId > 1 AndAlso conditionMatch = False
                    ' Each step up costs one GetFolderById call; when the loop ends with a match,
                    ' f holds the nearest matching ancestor.
                    f = Connection.WebServiceManager.DocumentService.GetFolderById(f.ParId)
                    'check if conditions match folder
                    conditionMatch = ValidatePropertyConditions(f, cond.FolderPropertyConditionLists)
                End While
            End If

            'if folderconditions and fileconditions are both satisfied, syncronize propertys
            If conditionMatch = True Then
                ' All mappings of the matched condition are gathered first so they can be written
                ' in a single SetPropertyValues call.
                Dim propsToSet As New List(Of dordaTo.Common.Settings.PropertyCondition)
                For Each pMap In cond.PropertyMappings
                    'if property is not overwritable and already set, pls continue with other propertys of the current condition
                    Dim currentValue As Object = GetPropertyValue(vEnt, New dordaTo.Common.Settings.PropertyCondition() With {.Name = pMap.ToProperty})
                    ' Any non-Nothing current value counts as already set, so with
                    ' OverwriteExistingValue False an existing value is kept.
                    If pMap.OverwriteExistingValue = False AndAlso currentValue Is Nothing = False Then
                        Continue For
                    End If
                    'if setstaticValue true, propertys get overwritten using static value
                    If pMap.SetStaticValue = True Then
                        Dim staticCond = New dordaTo.Common.Settings.PropertyCondition() With {.Name = pMap.ToProperty}
                        staticCond.Value = pMap.StaticValue
                        propsToSet.Add(staticCond)
                    Else
                        'else set the source folder value to targetfile
                        Dim propCon As dordaTo.Common.Settings.PropertyCondition = New dordaTo.Common.Settings.PropertyCondition() With {.Name = pMap.FromProperty}
                        ' The source value is read from the matched folder f, which may be an
                        ' ancestor several levels above the direct parent.
                        Dim sourcePropValue = GetPropertyValue(Enums.VaultEntityType.FLDR, f.Id, propCon)
                        propCon.Value = sourcePropValue
                        ' The condition object is reused: it is queried under the source name,
                        ' then renamed to the target property before being queued.
                        propCon.Name = pMap.ToProperty
                        propsToSet.Add(propCon)
                    End If
                Next
                ' Exit For follows only a match, so an entity that matches no condition leaves the
                ' loop with nothing written.
                If propsToSet.Count > 0 Then SetPropertyValues(vEnt, propsToSet)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds local directories for every descendant folder (recursive lookup) by combining the
    ''' root's working folder path with each folder's full Vault name.
    ''' </summary>
    Public Sub ReplicateFolderStructureToWorkarea(ByVal parentFolder As Folder)
        Dim wf As String = Connection.WorkingFoldersManager.GetWorkingFolder(Connection.FolderManager.RootFolder.FullName).FullPath
        Dim subFolderArray = Connection.WebServiceManager.DocumentService.GetFoldersByParentId(parentFolder.Id, True)
        If Not subFolderArray Is Nothing AndAlso subFolderArray.Length > 0 Then
            For Each sub_f In subFolderArray
                dordaTo.Common.Misc.CreateDir(IO.Path.Combine(wf, sub_f.FullName))
            Next
        End If
    End Sub
    ''' <summary>
    ''' Naming precedence: a configured number scheme wins; a custom scheme is used only when no
    ''' static name is set; a static name then overrides anything generated; and finally the user
    ''' may edit it in a dialog.
    ''' </summary>
    Public Function QNCreate(ByVal qn As Common.Settings.QN.QNBase, Optional ByVal rootFolder As Folder = Nothing) As Common.Entitys.VaultEntity
        Dim newName As String = ""
        If qn.NumberScheme <> String.Empty Then
            ' First throws if no scheme has this name, so a misspelt NumberScheme setting fails
            ' here.
            Dim nSch = (From s In numSchms Where s.Name = qn.NumberScheme).First
            newName = Connection.WebServiceManager.DocumentService.GenerateFileNumber(nSch.SchmID, Nothing)
        ElseIf qn.StaticNameWithoutExtension = String.Empty AndAlso String.IsNullOrWhiteSpace(qn.CustomNameScheme) = False Then
            ' Parts are separated by ";" and each part either starts with Scheme, Folder or
            ' Template or is literal text; for example "Scheme%Std;-;Folder%Project" gives a
            ' generated number, then "-", then the folder's Project value.
            Dim nameSchemaArray = qn.CustomNameScheme.Split(";")
            For Each namePart In nameSchemaArray
                Select Case True
                    ' Prefixes are compared after ToUpper, so "scheme%..." and "SCHEME%..." both
                    ' match.
                    Case namePart.ToUpper.StartsWith("Scheme".ToUpper)
                        'create name using autodesk numbering scheme
                        Dim valueArr = namePart.Split("%")
                        ' The name after the first "%" selects the scheme; a part without "%"
                        ' throws an index error here.
                        Dim nSch = (From s In numSchms Where s.Name = valueArr(1)).First
                        newName = newName & Connection.WebServiceManager.DocumentService.GenerateFileNumber(nSch.SchmID, Nothing)
                    Case namePart.ToUpper.StartsWith("Folder".ToUpper)
                        If TypeOf qn Is Common.Settings.QN.QNFile = False AndAlso TypeOf qn Is Common.Settings.QN.QNFolder = False Then
                            Throw New Exception("Can't use folder for custom naming schema in quick new of other type than file and folder")
                        Else
                            Dim valueArr = namePart.Split("%")
                            ' The folder value is read from rootFolder, so a Folder part needs a
                            ' non-Nothing rootFolder to be passed in.
                            newName = newName & GetPropertyValue(Enums.VaultEntityType.FLDR, rootFolder.Id, valueArr(1))
                        End If
                    Case namePart.ToUpper.StartsWith("Template".ToUpper)
                        If TypeOf qn Is Common.Settings.QN.QNFile = False Then
                            Throw New Exception("Can't use template for custom naming schema in quick new of other type than file")
                        Else
                            ' Only the template's file name without extension is appended, e.g.
                            ' "Part.ipt" adds "Part".
                            newName = newName & System.IO.Path.GetFileNameWithoutExtension(DirectCast(qn, Common.Settings.QN.QNFile).Template.FullName)
                        End If
                    Case Else
                        ' Any part that matches no prefix is appended verbatim, which allows
                        ' separators such as "-".
                        newName = newName & namePart
                End Select
            Next
        End If
        If qn.StaticNameWithoutExtension <> String.Empty Then newName = qn.StaticNameWithoutExtension
        ' Cancelling the dialog or confirming a blank name returns Nothing, so nothing is created
        ' in Vault.
        If qn.AskForName Then
            Dim dlg As New QNName
            dlg.txtName.Text = newName
            If TypeOf qn Is Common.Settings.QN.QNFile Then
                dlg.lblTemplateStatic.Visible = True
                dlg.lblTemplateName.Visible = True
                dlg.lblTemplateName.Text = IO.Path.GetFileName(DirectCast(qn, Common.Settings.QN.QNFile).Template.FullName)
            End If
            If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                If String.IsNullOrWhiteSpace(dlg.txtName.Text) = False Then
                    newName = dlg.txtName.Text
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End If

        ' Dispatches on the runtime type to the private overloads; a QN type matching none of the
        ' three cases returns Nothing.
        Select Case True
            Case TypeOf qn Is Common.Settings.QN.QNFolder
                Return QNCreate(CType(qn, Common.Settings.QN.QNFolder), rootFolder, newName)
            Case TypeOf qn Is Common.Settings.QN.QNCustomEntity
                Return QNCreate(CType(qn, Common.Settings.QN.QNCustomEntity), newName)
            Case TypeOf qn Is Common.Settings.QN.QNFile
                Return QNCreate(CType(qn, Common.Settings.QN.QNFile), rootFolder, newName)
        End Select

        Return Nothing
    End Function
    ''' <summary>
    ''' Reuses an existing folder of that name under rootFolder; otherwise creates it, and the
    ''' returned entity is the new or existing child, not rootFolder.
    ''' </summary>
    Private Function QNCreate(ByVal qn As Common.Settings.QN.QNFolder, ByVal rootFolder As Folder, ByVal newFolderName As String) As Common.Entitys.VaultEntity
        'check if folder already exists in rootFolder
        Try
            ' GetFolderByPath throws when the path does not exist, and that exception is what
            ' triggers creation.
            rootFolder = Connection.WebServiceManager.DocumentService.GetFolderByPath(rootFolder.FullName & "/" & newFolderName)
        Catch ex As Exception
            ' The new folder gets the first folder category whose EntClassId is "FLDR"; First
            ' throws if none is configured.
            rootFolder = Connection.WebServiceManager.DocumentServiceExtensions.AddFolderWithCategory(newFolderName, rootFolder.Id, qn.IsLibrary, (From cat In cats(Enums.VaultEntityType.FLDR) Where cat.EntClassId = Enums.VaultEntityType.FLDR.ToString()).Select(Function(c) c.Id).First)
        End Try

        'Setting lifecycle
        If qn.LifeCycleSchema <> String.Empty AndAlso qn.LifeCycleSchemaInitialState <> String.Empty Then
            Dim lcDef = (From lc In lcDefs Where lc.DispName = qn.LifeCycleSchema).First
            Dim initialSt = (From st In lcDef.StateArray Where st.DispName = qn.LifeCycleSchemaInitialState).First
            If Not rootFolder.LfCyc Is Nothing Then
                If rootFolder.LfCyc.LfCycDefId <> lcDef.Id Then
                    ' Changing the definition also passes the initial state, and the returned
                    ' folder replaces rootFolder so the state check below sees the updated values.
                    rootFolder = Connection.WebServiceManager.DocumentServiceExtensions.UpdateFolderLifeCycleDefinitions(New Long() {rootFolder.Id}, New Long() {lcDef.Id}, New Long() {initialSt.Id}, "").First
                End If
                If rootFolder.LfCyc.LfCycStateId <> initialSt.Id Then
                    rootFolder = Connection.WebServiceManager.DocumentServiceExtensions.UpdateFolderLifeCycleStates(New Long() {rootFolder.Id}, New Long() {initialSt.Id}, "").First
                End If
            End If
        End If

        ' The wrapper is built from the latest folder object returned by the service calls above.
        Return New Common.Entitys.VaultEntity(Me, rootFolder)
    End Function

End Class
