' Gathers a Vault file's associated files, downloads or acquires files through the framework, and
' reads, writes, copies and checks properties on Vault entities, using the shared connection and
' the per-type property definitions reached through Me(type). The three Acquire variants only fill
' an AcquireFilesSettings and pass it to AcquireFiles, which does the download and turns any
' failed file into an exception. Every GetPropertyValue overload ends in the PropertyCondition
' overload, which finds the definition by display name and asks the property service for one
' value. Every SetPropertyValues overload turns names into PropDef keys and ends in the PropDef
' dictionary overload, which raises OnSetProps before and after writing through the service that
' fits the entity type. CopyProperties and ValidatePropertyConditions are built only on these read
' and write methods.
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework
Imports Autodesk.DataManagement.Client.Framework.Currency
Imports Autodesk.DataManagement.Client.Framework.Currency.Extensions
Imports Autodesk.DataManagement.Client.Framework.Vault
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Results
Imports Autodesk.DataManagement.Client.Framework.Vault.Settings
Imports Autodesk.Connectivity.Explorer.ExtensibilityTools
Imports dordaTo.Common
Imports dordaTo.Common.Enums
Imports dordaTo.Common.Settings
Imports dordaTo.Vault.Common.Entitys
Imports dordaTo.Vault.Common.Enums
Imports dordaTo.Vault.Common.Settings

Partial Public Class Utils

#Region "File Associations"
    ''' <summary>
    ''' Returns the top file first, then every other associated file once, deduplicated by Id in
    ''' order of first appearance. The query is keyed by this file version's Id and passes True as
    ''' its last argument, where GetLatestFileAssociations passes False.
    ''' </summary>
    Public Function GetLatestRevisionFileAssociations(Topfile As File, Optional includeHiddenDocuments As Boolean = False, Optional FirstLevelOnly As Boolean = False) As List(Of File)
        Dim ResList As New List(Of File)
        ResList.Add(Topfile)
        Dim ResIDList As New List(Of Long)
        ResIDList.Add(Topfile.Id)

        Dim associationType As FileAssociationTypeEnum = Nothing
        ' With FirstLevelOnly, parents are asked for with association type None and all recursion
        ' flags off, so only direct dependency children come back. Otherwise dependency parents
        ' and children are both followed recursively.
        If FirstLevelOnly Then
            associationType = FileAssociationTypeEnum.None
        Else
            associationType = FileAssociationTypeEnum.Dependency
        End If
        Dim FileAssocArr() As FileAssocArray = connection.WebServiceManager.DocumentService.GetRevisionFileAssociationsByIds(New Long() {Topfile.Id}, associationType, Not FirstLevelOnly, FileAssociationTypeEnum.Dependency, Not FirstLevelOnly, Not FirstLevelOnly, includeHiddenDocuments, True)
        ' With no associations returned, the result is just the top file.
        If FileAssocArr IsNot Nothing AndAlso FileAssocArr.Length > 0 AndAlso FileAssocArr(0).FileAssocs IsNot Nothing AndAlso FileAssocArr(0).FileAssocs.Length > 0 Then
            For Each fileassoc In FileAssocArr(0).FileAssocs
                If Not ResIDList.Contains(fileassoc.CldFile.Id) Then
                    ResIDList.Add(fileassoc.CldFile.Id)
                    ResList.Add(fileassoc.CldFile)
                End If
                ' A link whose child is the top file adds nothing on the parent side, so direct
                ' parents of the top file are not added here. Parents met in other links are added
                ' once.
                If Not Topfile.Id = fileassoc.CldFile.Id Then
                    If Not ResIDList.Contains(fileassoc.ParFile.Id) Then
                        If Not ResList.Any(Function(file) file.Id = fileassoc.ParFile.Id) Then
                            ResIDList.Add(fileassoc.ParFile.Id)
                            ResList.Add(fileassoc.ParFile)
                        End If
                    End If
                End If
            Next
        End If

        Return ResList
    End Function

    ''' <summary>
    ''' Same walk as GetLatestRevisionFileAssociations, but keyed by MasterId, so associations come
    ''' from the latest version. The first list entry is still the File object passed in. If it is
    ''' an older version, its Id may differ from the latest one's.
    ''' </summary>
    Public Function GetLatestFileAssociations(Topfile As File, Optional includeHiddenDocuments As Boolean = False, Optional FirstLevelOnly As Boolean = False) As List(Of File)
        Dim ResList As New List(Of File)
        ResList.Add(Topfile)
        Dim ResIDList As New List(Of Long)
        ResIDList.Add(Topfile.Id)

        Dim associationType As FileAssociationTypeEnum = Nothing
        If FirstLevelOnly Then
            associationType = FileAssociationTypeEnum.None
        Else
            associationType = FileAssociationTypeEnum.Dependency
        End If
        Dim FileAssocArr() As FileAssocArray = connection.WebServiceManager.DocumentService.GetLatestFileAssociationsByMasterIds(New Long() {Topfile.MasterId}, associationType, Not FirstLevelOnly, FileAssociationTypeEnum.Dependency, Not FirstLevelOnly, Not FirstLevelOnly, includeHiddenDocuments, False)
        If FileAssocArr IsNot Nothing AndAlso FileAssocArr.Length > 0 AndAlso FileAssocArr(0).FileAssocs IsNot Nothing AndAlso FileAssocArr(0).FileAssocs.Length > 0 Then
            For Each fileassoc In FileAssocArr(0).FileAssocs
                If Not ResIDList.Contains(fileassoc.CldFile.Id) Then
                    ResIDList.Add(fileassoc.CldFile.Id)
                    ResList.Add(fileassoc.CldFile)
                End If
                If Not Topfile.Id = fileassoc.CldFile.Id Then
                    If Not ResIDList.Contains(fileassoc.ParFile.Id) Then
                        If Not ResList.Any(Function(file) file.Id = fileassoc.ParFile.Id) Then
                            ResIDList.Add(fileassoc.ParFile.Id)
                            ResList.Add(fileassoc.ParFile)
                        End If
                    End If
                End If
            Next
        End If

        Return ResList
    End Function
#End Region

#Region "Acquisition of file (VaultUIHelper)"

#Region "Acquisition of file"

    ''' <summary>
    ''' The three Acquire variants differ only in ReleaseBiased and VersionGatheringOption. This one
    ''' uses release-biased Revision gathering. Children, library contents and recursion are always
    ''' on, while parents and related documentation follow the arguments.
    ''' </summary>
    Public Function AcquireFilesRevision(topFile As File, action As AcquireFilesSettings.AcquisitionOption, Optional includeParents As Boolean = False, Optional includeRelatedDocs As Boolean = False, Optional targetFolder As String = Nothing) As List(Of FileAcquisitionResult)
        Dim settings As AcquireFilesSettings = New AcquireFilesSettings(Connection, True)
        'Options for resoultion tab
        settings.OptionsResolution.SyncWithRemoteSiteSetting = AcquireFilesSettings.SyncWithRemoteSite.Force
        ' Local files are overwritten only under the IfModified rule, and sync with a remote site
        ' is forced.
        settings.OptionsResolution.OverwriteOption = AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions.IfModified

        'Options for Relationship Gathering tab
        settings.OptionsRelationshipGathering.FileRelationshipSettings.IncludeChildren = True
        settings.OptionsRelationshipGathering.FileRelationshipSettings.IncludeLibraryContents = True
        settings.OptionsRelationshipGathering.FileRelationshipSettings.IncludeParents = includeParents
        settings.OptionsRelationshipGathering.FileRelationshipSettings.IncludeRelatedDocumentation = includeRelatedDocs
        settings.OptionsRelationshipGathering.FileRelationshipSettings.RecurseChildren = True
        settings.OptionsRelationshipGathering.FileRelationshipSettings.RecurseParents = True
        settings.OptionsRelationshipGathering.FileRelationshipSettings.ReleaseBiased = True
        settings.OptionsRelationshipGathering.FileRelationshipSettings.VersionGatheringOption = Autodesk.DataManagement.Client.Framework.Vault.Currency.VersionGatheringOption.Revision
        Return AcquireFiles(topFile, settings, action, targetFolder)
    End Function

    ''' <summary>
    ''' Same settings as AcquireFilesRevision, but with Latest version gathering and no release
    ''' bias.
    ''' </summary>
    Public Function AcquireFilesLatest(topFile As File, action As AcquireFilesSettings.AcquisitionOption, Optional includeParents As Boolean = False, Optional includeRelatedDocs As Boolean = False, Optional targetFolder As String = Nothing) As List(Of FileAcquisitionResult)
        Dim settings As AcquireFilesSettings = New AcquireFilesSettings(Connection, True)
        'Options for resoultion tab
        settings.OptionsResolution.SyncWithRemoteSiteSetting = AcquireFilesSettings.SyncWithRemoteSite.Force
        settings.OptionsResolution.OverwriteOption = AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions.IfModified

        'Options for Relationship Gathering tab
        settings.OptionsRelationshipGathering.FileRelationshipSettings.IncludeChildren = True
        settings.OptionsRelationshipGathering.FileRelationshipSettings.IncludeLibraryContents = True
        settings.OptionsRelationshipGathering.FileRelationshipSettings.IncludeParents = includeParents
        settings.OptionsRelationshipGathering.FileRelationshipSettings.IncludeRelatedDocumentation = includeRelatedDocs
        settings.OptionsRelationshipGathering.FileRelationshipSettings.RecurseChildren = True
        settings.OptionsRelationshipGathering.FileRelationshipSettings.RecurseParents = True
        settings.OptionsRelationshipGathering.FileRelationshipSettings.ReleaseBiased = False
        settings.OptionsRelationshipGathering.FileRelationshipSettings.VersionGatheringOption = Autodesk.DataManagement.Client.Framework.Vault.Currency.VersionGatheringOption.Latest

        Return AcquireFiles(topFile, settings, action, targetFolder)
    End Function

    ''' <summary>
    ''' Same settings as AcquireFilesLatest, but with Actual version gathering.
    ''' </summary>
    Public Function AcquireFilesActual(topFile As File, action As AcquireFilesSettings.AcquisitionOption, Optional includeParents As Boolean = False, Optional includeRelatedDocs As Boolean = False, Optional targetFolder As String = Nothing) As List(Of FileAcquisitionResult)
        Dim settings As AcquireFilesSettings = New AcquireFilesSettings(Connection, True)
        'Options for resoultion tab
        settings.OptionsResolution.SyncWithRemoteSiteSetting = AcquireFilesSettings.SyncWithRemoteSite.Force
        settings.OptionsResolution.OverwriteOption = AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions.IfModified

        'Options for Relationship Gathering tab
        settings.OptionsRelationshipGathering.FileRelationshipSettings.IncludeChildren = True
        settings.OptionsRelationshipGathering.FileRelationshipSettings.IncludeLibraryContents = True
        settings.OptionsRelationshipGathering.FileRelationshipSettings.IncludeParents = includeParents
        settings.OptionsRelationshipGathering.FileRelationshipSettings.IncludeRelatedDocumentation = includeRelatedDocs
        settings.OptionsRelationshipGathering.FileRelationshipSettings.RecurseChildren = True
        settings.OptionsRelationshipGathering.FileRelationshipSettings.RecurseParents = True
        settings.OptionsRelationshipGathering.FileRelationshipSettings.ReleaseBiased = False
        settings.OptionsRelationshipGathering.FileRelationshipSettings.VersionGatheringOption = Autodesk.DataManagement.Client.Framework.Vault.Currency.VersionGatheringOption.Actual

        Return AcquireFiles(topFile, settings, action, targetFolder)
    End Function

    ''' <summary>
    ''' Used by the three variants above and callable with custom settings. A given targetFolder is
    ''' created if missing and becomes the local path. Without one, the settings keep their own
    ''' local path.
    ''' </summary>
    Public Function AcquireFiles(topFile As File, setts As AcquireFilesSettings, action As AcquireFilesSettings.AcquisitionOption, Optional targetFolder As String = Nothing) As List(Of FileAcquisitionResult)

        'Target directory
        If targetFolder IsNot Nothing Then
            Dim targetdir As New System.IO.DirectoryInfo(targetFolder)
            If Not targetdir.Exists Then
                targetdir.Create()
            End If
            setts.LocalPath = New Autodesk.DataManagement.Client.Framework.Currency.FolderPathAbsolute(targetdir.FullName)
        End If

        Dim fileIter = New FileIteration(Connection, topFile)

        'Options for acquisition tab
        setts.DefaultAcquisitionOption = action
        ' Only the top file is added explicitly. Its related files come from the relationship
        ' options already set in setts.
        setts.AddFileToAcquire(fileIter, action)

        'Acquire now!
        Dim results = connection.FileManager.AcquireFiles(setts)

        Dim resultFiles As New List(Of FileAcquisitionResult)
        ' The first result that is not Success throws. Results collected so far are dropped, so a
        ' returned list means every file succeeded.
        For Each _result In results.FileResults
            If _result.Status <> FileAcquisitionResult.AcquisitionStatus.Success Then

                Dim message As String = String.Empty
                If _result.Exception IsNot Nothing AndAlso _result.Exception.Message IsNot Nothing Then
                    message = _result.Exception.Message
                End If

                ' The message holds the local path plus the exception text, or just the path when
                ' the result carries no exception message.
                Throw New Exception("File failed download: " & _result.LocalPath.FullPath & System.Environment.NewLine & message)
            Else
                resultFiles.Add(_result)
            End If
        Next
        Return resultFiles
    End Function

#End Region

#End Region

#Region "Get PropertyValue"

    ''' <summary>
    ''' The name is wrapped in a PropertyCondition, so the lookup is by display name.
    ''' </summary>
    Public Function GetPropertyValue(ByRef vEnt As VaultEntity, propName As String) As Object
        Return GetPropertyValue(vEnt, New PropertyCondition() With {.Name = propName})
    End Function

    ''' <summary>
    ''' A PropDef is looked up again by its display name. If two definitions share that name, the
    ''' first one in Me(vEnt.Type) is used, not necessarily pDef.
    ''' </summary>
    Public Function GetPropertyValue(ByRef vEnt As VaultEntity, pDef As PropDef) As Object
        Return GetPropertyValue(vEnt, New PropertyCondition() With {.Name = pDef.DispName})
    End Function

    ''' <summary>
    ''' A missing value, or a definition the entity does not hold, ends in Nothing. An unknown
    ''' display name or a failing service call throws.
    ''' </summary>
    Public Function GetPropertyValue(ByRef vEnt As VaultEntity, pCond As PropertyCondition) As Object


        Dim vaultPropDef As PropDef = Nothing
        Try

            ' Property definitions are matched by display name; the first match wins. If there is
            ' no match, First throws and the caller gets an error naming the property.
            vaultPropDef = (From pd In Me(vEnt.Type)
                                Where pd.DispName = pCond.Name
                                Select pd).First
        Catch ex As Exception
            ' The original exception is replaced by one naming only the property.
            Throw New Exception("Property not found: " & pCond.Name)
        End Try

        Dim propInst As PropInst = Nothing
        Try

            ' An entity that holds no value of the definition gets no instance and reads as Nothing.
            propInst = connection.WebServiceManager.PropertyService.GetProperties(vEnt.Type.ToString, {vEnt.Id}, {vaultPropDef.Id}).FirstOrDefault
        Catch ex As Exception
            Throw ex
        End Try

        Dim valProp As Object = Nothing
        ' With no instance, or an instance with no value, the result is Nothing, which callers
        ' such as CopyProperties read as empty.
        If propInst IsNot Nothing AndAlso propInst.Val IsNot Nothing Then
            valProp = propInst.Val
        End If

        Return valProp

    End Function

    ''' <summary>
    ''' Wraps the type and Id in a new VaultEntity built with this Utils, then reads through the
    ''' entity overload.
    ''' </summary>
    Public Function GetPropertyValue(ByRef vEntType As VaultEntityType, vEntID As Long, pCond As PropertyCondition) As Object
        Dim vaultEntity As New VaultEntity(Me, vEntType, vEntID)
        Return GetPropertyValue(vaultEntity, pCond)
    End Function

    Public Function GetPropertyValue(ByRef vEntType As VaultEntityType, vEntID As Long, propName As String) As Object
        Dim vaultEntity As New VaultEntity(Me, vEntType, vEntID)
        Return GetPropertyValue(vaultEntity, propName)
    End Function

#End Region

#Region "Set PropertyValue"

    ''' <summary>
    ''' A Nothing value is passed through and clears the property. An unknown name, or a second
    ''' condition for a PropDef already added, throws and no property is written.
    ''' </summary>
    Public Sub SetPropertyValues(ByRef vEnt As VaultEntity, pConds As List(Of PropertyCondition))
        ' Keys are PropDef objects, so two conditions with the same display name resolve to the
        ' same definition and make Add throw.
        Dim PropsToUpdate As New Dictionary(Of PropDef, Object)
        For Each pc In pConds
            Try
                ' A value equal to the text "%USERNAME%" becomes the connection's user name. This
                ' writes back into the caller's condition, so the passed list keeps the user name
                ' afterwards.
                If pc.Value IsNot Nothing AndAlso pc.Value.Equals("%USERNAME%") Then
                    pc.Value = Connection.UserName
                End If
                Dim vaultPropDef As PropDef = (From pd In Me(vEnt.Type)
                                Where pd.DispName = pc.Name
                                Select pd).First

                PropsToUpdate.Add(vaultPropDef, pc.Value)
            Catch ex As Exception
                Throw ex
            End Try

        Next

        ' Nothing has been written up to here. Every name must resolve before the entity is
        ' touched.
        SetPropertyValues(vEnt, PropsToUpdate)
    End Sub

    Public Sub SetPropertyValues(ByRef vEntType As VaultEntityType, vEntID As Long, pConds As List(Of PropertyCondition))
        Dim vaultEntity As New VaultEntity(Me, vEntType, vEntID)
        SetPropertyValues(vaultEntity, pConds)
    End Sub

    ''' <summary>
    ''' As in the condition list overload, an unknown name throws here and no property is written.
    ''' A Nothing value is passed through and clears the property.
    ''' </summary>
    Public Sub SetPropertyValues(ByRef vEnt As VaultEntity, PropsToUpdate As Dictionary(Of String, Object))
        Dim myPropsToUpdate As New Dictionary(Of PropDef, Object)
        For Each propToUpdate In PropsToUpdate
            Dim value As Object = propToUpdate.Value
            ' Same token replacement as in the condition overload, but on a local copy, so the
            ' caller's dictionary is left unchanged.
            If value IsNot Nothing AndAlso value.Equals("%USERNAME%") Then
                value = Connection.UserName
            End If
            Dim vaultPropDef As PropDef = (From pd In Me(vEnt.Type)
                            Where pd.DispName = propToUpdate.Key
                            Select pd).First
            myPropsToUpdate.Add(vaultPropDef, value)
        Next
        ' Every key has been resolved before this one call, so a bad name stops everything ahead
        ' of any write.
        SetPropertyValues(vEnt, myPropsToUpdate)
    End Sub

    ''' <summary>
    ''' The dictionary is the single place where values reach Vault. An empty dictionary does
    ''' nothing and raises no events.
    ''' </summary>
    Public Sub SetPropertyValues(ByRef vEnt As VaultEntity, PropsToUpdate As Dictionary(Of PropDef, Object))
        If PropsToUpdate.Count > 0 Then
            Dim oParams() As PropInstParamArray
            ' The Before event fires ahead of the lock checks. Listeners can therefore see Before
            ' with no After when the update throws, since After fires only on success.
            RaiseEvent OnSetProps(vEnt, PropsToUpdate, Me, BeforeOrAfter.Before)

            Dim pparam = New List(Of Autodesk.Connectivity.WebServices.PropInstParam)
            PropsToUpdate.ToList.ForEach(Sub(prop)
                                             pparam.Add(New PropInstParam() With {.PropDefId = prop.Key.Id, .Val = prop.Value})
                                         End Sub)

            ' One PropInstParamArray for the one entity, with one PropInstParam per definition.
            ' The file branch does not use it.
            oParams = {New PropInstParamArray With {.Items = pparam.ToArray}}

            Select Case vEnt.Type
                Case VaultEntityType.FILE
                    Dim file As File = vEnt.Ent

                    ' Files that are locked or checked out are refused before anything is written.
                    If file.Locked OrElse file.CheckedOut Then
                        Throw New Exception("File locked, failed update properties")
                    End If

                    ExplorerUtils.UpdateFileProperties(file, PropsToUpdate)
                    ' After the update, vEnt.Id is moved to the latest version of the same master.
                    ' The caller's entity then points at the version the update left, and later
                    ' reads and writes address it.
                    vEnt.Id = connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(file.MasterId).Id

                Case VaultEntityType.ITEM
                    Dim item As Item = vEnt.Ent
                    If item.Locked Then
                        Throw New Exception("Item locked, failed update properties")
                    End If
                    Try
                        ' Items are written in three steps: open for edit to get the editable
                        ' revision, write the properties on its RevId, then commit that item.
                        item = connection.WebServiceManager.ItemService.EditItems({item.RevId}).FirstOrDefault
                        connection.WebServiceManager.ItemService.UpdateItemProperties({item.RevId}, oParams)
                        connection.WebServiceManager.ItemService.UpdateAndCommitItems({item})
                    Catch ex As Exception
                        ' Any failure in the three steps undoes the edit before rethrowing, so the
                        ' item is not left in edit.
                        connection.WebServiceManager.ItemService.UndoEditItems({item.Id})
                        Throw New Exception("Error while editing item: " & ex.Message)
                    End Try
                Case VaultEntityType.CO
                    If vEnt.Ent.Locked Then
                        Throw New Exception("Change Order locked, failed update properties")
                    End If
                    ' Change orders, folders and custom entities are updated by Id with the same
                    ' parameter array, each after its own lock check.
                    connection.WebServiceManager.ChangeOrderService.UpdateChangeOrderProperties({vEnt.Id}, oParams)
                Case VaultEntityType.FLDR
                    If vEnt.Ent.Locked Then
                        Throw New Exception("Folder locked, failed update properties")
                    End If
                    connection.WebServiceManager.DocumentServiceExtensions.UpdateFolderProperties({vEnt.Id}, oParams)
                Case VaultEntityType.CUSTENT
                    If vEnt.Ent.Locked Then
                        Throw New Exception("Custom entity locked, failed update properties")
                    End If
                    connection.WebServiceManager.CustomEntityService.UpdateCustomEntityProperties({vEnt.Id}, oParams)
                Case Else
                    ' Reached after the Before event has fired, so listeners see Before for an
                    ' entity type that is never written.
                    Throw New Exception("Failed property update, unknown entity: " & vEnt.Type.ToString)
            End Select
            RaiseEvent OnSetProps(vEnt, PropsToUpdate, Me, BeforeOrAfter.After)
        End If
    End Sub

#End Region

#Region "Copy properties"

    ''' <summary>
    ''' Builds a name-to-value dictionary from the mappings and writes it in one call. No target is
    ''' written unless every read succeeds first. Empty mappings write nothing and raise no events.
    ''' </summary>
    Public Sub CopyProperties(ByRef vEnt As VaultEntity, pMapps As List(Of PropertyMapping))
        Try
            Dim propValuesToSet As New Dictionary(Of String, Object)
            For Each pMapping In pMapps
                If pMapping.OverwriteExistingValue Then
                    ' A source without a value gives Nothing, which clears the target when
                    ' overwriting; an unknown source name throws. Two mappings with the same
                    ' ToProperty make Add throw.
                    propValuesToSet.Add(pMapping.ToProperty, GetPropertyValue(vEnt, pMapping.FromProperty))
                Else
                    ' A target is only filled when it reads as Nothing. An unknown target name
                    ' throws.
                    If GetPropertyValue(vEnt, pMapping.ToProperty) Is Nothing Then
                        propValuesToSet.Add(pMapping.ToProperty, GetPropertyValue(vEnt, pMapping.FromProperty))
                    End If
                End If

            Next
            Try
                ' Goes through the string dictionary overload, so a source value equal to
                ' "%USERNAME%" is also replaced by the user name.
                SetPropertyValues(vEnt, propValuesToSet)
            Catch ex As Exception
                Throw New Exception("Failed set propertys in copy properties: " & ex.Message)
            End Try

        Catch ex As Exception
            ' A write failure is wrapped twice, so its message reads "Failed copy properties:
            ' Failed set propertys in copy properties: " followed by the cause.
            Throw New Exception("Failed copy properties: " & ex.Message)
        End Try
    End Sub
#End Region

#Region "Validate property conditions"

    ''' <summary>
    ''' Every condition list must pass. An empty list of lists gives True.
    ''' </summary>
    Public Function ValidatePropertyConditions(vEnt As VaultEntity, pCondLists As List(Of PropertyConditionList)) As Boolean
        Return pCondLists.All(Function(pCondList) ValidatePropertyConditions(vEnt, pCondList))
    End Function

    Public Function ValidatePropertyConditions(vEnt As VaultEntity, pCondList As PropertyConditionList) As Boolean
        'Get vault property value for each property condition in lis
        Dim propCheckOK As Boolean
        ' The mode sets how the results combine. All stops at the first failing condition and Any
        ' at the first match, so later conditions' values are not read. With an empty condition
        ' list, All gives True, Any gives False and None gives True.
        If pCondList.AllOrAny = AllOrAny.All Then
            propCheckOK = pCondList.PropertyConditions.All(Function(pCond) pCond.CheckPropertyCondition(GetPropertyValue(vEnt, pCond)))
        ElseIf pCondList.AllOrAny = AllOrAny.Any Then
            propCheckOK = pCondList.PropertyConditions.Any(Function(pCond) pCond.CheckPropertyCondition(GetPropertyValue(vEnt, pCond)))
        ElseIf pCondList.AllOrAny = AllOrAny.None Then
            ' None passes only when no condition matches. For example, with two conditions where
            ' the second matches, Any returns True and the result is False.
            propCheckOK = Not pCondList.PropertyConditions.Any(Function(pCond) pCond.CheckPropertyCondition(GetPropertyValue(vEnt, pCond)))
        End If

        ' An AllOrAny value outside the three cases leaves propCheckOK at its default, False.
        Return propCheckOK
    End Function
#End Region

End Class
