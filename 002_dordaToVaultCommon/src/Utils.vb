' Wraps a Vault connection, set by one of the constructors, and reads server-side definitions
' (property definitions, categories, lifecycles, numbering schemes, custom entity and revision
' definitions) from it once, keeping them for later reads. The shared ConvertEntity overloads
' translate between the project's entity type enum, web-service objects, framework entities,
' explorer selection types and context-menu locations. EntityIcon builds a key with GetIconKey,
' turns the entity into a framework entity with ConvertEntity, reads its EntityIcon property and
' keeps one image per key. DownloadFile works out a target folder, decides from its overwrite
' flags whether to fetch, and acquires the file through the framework. Option Compare Text makes
' every `=` on strings here ignore case, including the user-name match in the constructors and the
' root-folder test in GetIconKey.
Option Compare Text

Imports Autodesk.Connectivity.WebServices
Imports dordaTo.Common
Imports dordaTo.Vault.Common.Mapping
Imports Autodesk.Connectivity.Explorer
Imports System.ComponentModel
Imports Autodesk.Connectivity.JobProcessor
Imports dordaTo.Vault.Common.Entitys
Imports dordaTo.Vault.Common.Settings
Imports System.IO
Imports Autodesk.DataManagement.Client
Imports Autodesk.DataManagement.Client.Framework.Vault
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms
Imports Autodesk.Connectivity.Explorer.ExtensibilityTools
Imports Autodesk.Connectivity.JobProcessor.Extensibility
Imports [Enum] = System.Enum
Imports File = Autodesk.Connectivity.WebServices.File
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Autodesk.Connectivity.Explorer.Extensibility


Partial Public Class Utils

    ''' <summary>
    ''' Job parameter names kept as string constants, so a job that reads a parameter by one of
    ''' these names must use the same text.
    ''' </summary>
    Public Const JobParamID_ChangeOrderID As String = "ChangeOrderID"
    Public Const JobParamID_ItemID As String = "ItemID"
    Public Const JobParamID_FolderID As String = "FolderID"


    ''' <summary>
    ''' Every lazy property, EntityIcon and DownloadFile read this connection, so it must be set
    ''' before any of them is used. Replacing it later does not clear definitions already read
    ''' through the old one.
    ''' </summary>
    Public Connection As Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.Connection = Nothing

    ''' <summary>
    ''' Property definitions and categories are kept per entity type and fetched one type at a time.
    ''' The other lists are fetched whole on first read. Nothing clears these caches, so server
    ''' changes made after the first read are seen only by a new Utils.
    ''' </summary>
    Private _pDefs As Dictionary(Of Enums.VaultEntityType, List(Of PropDef)) = Nothing
    Private _cats As Dictionary(Of Enums.VaultEntityType, List(Of Cat)) = Nothing
    Private _lcDefs As List(Of LfCycDef) = Nothing
    Private _numSchms As List(Of NumSchm) = Nothing
    Private _custEntDefs As List(Of CustEntDef) = Nothing
    Private _revDefs As List(Of RevDef) = Nothing

    Public Const JobNameJobPreProcessor As String = "dordaTo.Vault.JobHandler.JobPreProcessor"


    ''' <summary>
    ''' _ExplorerApp is set only by the IApplication constructor. Whether it is set decides how
    ''' ExplorerUtils gets its instance.
    ''' </summary>
    Private _ExplorerUtils As IExplorerUtil = Nothing
    Private _ExplorerApp As Autodesk.Connectivity.Explorer.Extensibility.IApplication = Nothing


    Public Event ScanVaultEvent As ScanVaultEventEventHandler
    Public Shared Event OnSetProps As OnSetPropsEventHandler
    Public CancelWork As Boolean = False


    ''' <summary>
    ''' Framework property definitions, the EntityIcon definition and an image list keyed by
    ''' GetIconKey. These back EntityIcon and are filled on first use.
    ''' </summary>
    Private _pDefsFramework As Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties.PropertyDefinitionDictionary = Nothing
    Private _pDefEntIcon As PropertyDefinition = Nothing
    Private _EntityIcons As ImageList = Nothing

    Public ReadOnly Property pDefsVDF As Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties.PropertyDefinitionDictionary
        Get
            If _pDefsFramework Is Nothing Then
                ' Passing Nothing for both entity filters with IncludeAll asks for the definitions
                ' of every entity class in one call.
                _pDefsFramework = Connection.PropertyManager.GetPropertyDefinitions(Nothing, Nothing, Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties.PropertyDefinitionFilter.IncludeAll)
            End If
            Return _pDefsFramework
        End Get
    End Property

    ''' <summary>
    ''' No As clause, so the property is typed Object. EntityIcon passes the value straight to
    ''' GetPropertyValue.
    ''' </summary>
    Public ReadOnly Property pDefEntIcon
        Get
            If _pDefEntIcon Is Nothing Then
                ' Looked up by the definition's system name "EntityIcon" in the framework
                ' dictionary, then kept for later calls.
                _pDefEntIcon = pDefsVDF("EntityIcon")
            End If
            Return _pDefEntIcon
        End Get

    End Property

    Public ReadOnly Property revDefs As List(Of RevDef)
        Get
            If _revDefs Is Nothing Then
                _revDefs = New List(Of RevDef)
                ' The service returns an info object; only its RevDefArray is kept.
                _revDefs.AddRange(Connection.WebServiceManager.RevisionService.GetAllRevisionDefinitionInfo.RevDefArray)
            End If
            Return _revDefs
        End Get
    End Property

    Public ReadOnly Property custEntDefs As List(Of CustEntDef)
        Get
            If _custEntDefs Is Nothing Then
                _custEntDefs = New List(Of CustEntDef)
                _custEntDefs.AddRange(Connection.WebServiceManager.CustomEntityService.GetAllCustomEntityDefinitions)
            End If
            Return _custEntDefs
        End Get
    End Property

    Public ReadOnly Property numSchms As List(Of NumSchm)
        Get
            If _numSchms Is Nothing Then
                _numSchms = New List(Of NumSchm)
                ' Only activated numbering schemes are fetched, so deactivated schemes never
                ' appear in this list.
                _numSchms.AddRange(Connection.WebServiceManager.DocumentService.GetNumberingSchemesByType(NumSchmType.Activated))
            End If
            Return _numSchms
        End Get
    End Property

    Public ReadOnly Property lcDefs As List(Of LfCycDef)
        Get
            If _lcDefs Is Nothing Then
                _lcDefs = New List(Of LfCycDef)
                _lcDefs.AddRange(Connection.WebServiceManager.DocumentServiceExtensions.GetAllLifeCycleDefinitions)
            End If
            Return _lcDefs
        End Get
    End Property

    ''' <summary>
    ''' Default property, so `utils(entType)` returns the definitions for that type. The enum name,
    ''' e.g. FILE, FLDR or ITEM, is sent as the entity class id, so the enum member names must match
    ''' the server's class ids.
    ''' </summary>
    Default Public ReadOnly Property pDefs(ByVal entType As Enums.VaultEntityType) As List(Of PropDef)
        Get
            If _pDefs Is Nothing Then _pDefs = New Dictionary(Of Enums.VaultEntityType, List(Of PropDef))
            If Not _pDefs.ContainsKey(entType) Then
                Dim pDefsLocal As New List(Of PropDef)
                pDefsLocal.AddRange(Connection.WebServiceManager.PropertyService.GetPropertyDefinitionsByEntityClassId(entType.ToString).ToArray)
                _pDefs.Add(entType, pDefsLocal)
            End If
            Return _pDefs.Item(entType)
        End Get
    End Property

    Public ReadOnly Property cats(ByVal entType As Enums.VaultEntityType) As List(Of Cat)
        Get
            ' Same per-type caching as pDefs. The enum name is again used as the entity class id
            ' for the category query.
            If _cats Is Nothing Then _cats = New Dictionary(Of Enums.VaultEntityType, List(Of Cat))
            If Not _cats.ContainsKey(entType) Then
                Dim catsLocal As New List(Of Cat)
                catsLocal.AddRange(Connection.WebServiceManager.CategoryService.GetCategoriesByEntityClassId(entType.ToString, True).ToArray)
                _cats.Add(entType, catsLocal)
            End If
            Return _cats.Item(entType)
        End Get
    End Property

    Public ReadOnly Property ExplorerUtils() As IExplorerUtil
        Get
            ' Inside Explorer the existing application supplies the utility. Standalone, one is
            ' loaded from the connection's server, vault, user id and ticket. Either way it is
            ' created once.
            If _ExplorerUtils Is Nothing Then
                If _ExplorerApp Is Nothing Then
                    _ExplorerUtils = ExplorerLoader.LoadExplorerUtil(Connection.Server, Connection.Vault, Connection.UserID, Connection.Ticket)
                Else
                    _ExplorerUtils = ExplorerLoader.GetExplorerUtil(_ExplorerApp)
                End If
            End If
            Return _ExplorerUtils
        End Get
    End Property

    Public Sub New()
        ' InteractiveLogin lets the framework login dialog run, so this constructor needs a
        ' desktop session with a user present.
        Dim login As New Autodesk.DataManagement.Client.Framework.Vault.Forms.Settings.LoginSettings
        login.AutoLoginMode = Autodesk.DataManagement.Client.Framework.Vault.Forms.Settings.LoginSettings.AutoLoginModeValues.InteractiveLogin
        Connection = Autodesk.DataManagement.Client.Framework.Vault.Forms.Library.Login(login)
    End Sub

    Public Sub New(ByVal con As Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.Connection)
        Connection = con
    End Sub

    Public Sub New(ByVal _app As Autodesk.Connectivity.Explorer.Extensibility.IApplication)
        _ExplorerApp = _app
        Connection = _app.Connection
    End Sub

    ''' <summary>
    ''' Signs in with the web-service credentials first, then looks the user id up by name, because
    ''' the framework connection needs it. First throws if no user has that name, and under Option
    ''' Compare Text the name match ignores case.
    ''' </summary>
    Public Sub New(ByVal serverName As String, ByVal vaultName As String, ByVal userName As String, ByVal password As String, Optional ByVal authFlag As Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.AuthenticationFlags = Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.AuthenticationFlags.Standard)
        Dim Credentials As New Autodesk.Connectivity.WebServicesTools.UserPasswordCredentials(serverName, vaultName, userName, password)
        Dim WebServiceManager As New Autodesk.Connectivity.WebServicesTools.WebServiceManager(Credentials)
        Dim userID As Long = (From user In WebServiceManager.AdminService.GetAllUsers Where user.Name = userName Select user).First.Id
        Connection = New Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.Connection(WebServiceManager, vaultName, userID, serverName, authFlag)
    End Sub

    Public Sub New(ByVal logInInfo As LogInInfo)
        Dim authFlag As Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.AuthenticationFlags = Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.AuthenticationFlags.Standard
        ' OnlyRead opens the connection with the ReadOnly authentication flag. Otherwise the flag
        ' stays Standard.
        If logInInfo.OnlyRead Then authFlag = Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.AuthenticationFlags.ReadOnly
        Dim Credentials As New Autodesk.Connectivity.WebServicesTools.UserPasswordCredentials(logInInfo.Server, logInInfo.Vault, logInInfo.UserName, logInInfo.Password)
        Dim WebServiceManager As New Autodesk.Connectivity.WebServicesTools.WebServiceManager(Credentials)
        Dim userID As Long = (From user In WebServiceManager.AdminService.GetAllUsers Where user.Name = logInInfo.UserName Select user).First.Id
        Connection = New Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.Connection(WebServiceManager, logInInfo.Vault, userID, logInInfo.Server, authFlag)
    End Sub

    ''' <summary>
    ''' Builds an icon cache key from the visible state of the entity, so entities that would show
    ''' the same icon share one image. For a file of class DesignDocument named a.ipt the key is
    ''' "DesignDocument.ipt". For an unlocked, non-library folder in category Base that is not the
    ''' root "$" it is "BaseFalseFalseFalse". Change orders and any other type return an empty
    ''' string.
    ''' </summary>
    Public Shared Function GetIconKey(ByVal vEnt As VaultEntity)
        Dim retVal As String = String.Empty
        If vEnt.Type = Enums.VaultEntityType.FILE Then
            Dim vFile = CType(vEnt.Ent, File)
            retVal = String.Concat(vFile.FileClass.ToString, IO.Path.GetExtension(vFile.Name))
        End If
        If vEnt.Type = Enums.VaultEntityType.FLDR Then
            Dim vFolder = CType(vEnt.Ent, Folder)
            Dim catName As String = String.Empty
            If Not vFolder.Cat Is Nothing Then catName = vFolder.Cat.CatName
            ' The last part is True only for the root folder "$", so the root gets its own icon
            ' even when it has the same category and flags as another folder.
            retVal = String.Concat(catName, CStr(vFolder.IsLib), vFolder.Locked.ToString, (vFolder.Name = "$").ToString)
        End If
        If vEnt.Type = Enums.VaultEntityType.ITEM Then
            Dim vItem = CType(vEnt.Ent, Item)
            Dim catName As String = String.Empty
            If Not vItem.Cat Is Nothing Then catName = vItem.Cat.CatName
            retVal = String.Concat(catName, vItem.Locked.ToString)
        End If
        If vEnt.Type = Enums.VaultEntityType.CUSTENT Then
            Dim ce = CType(vEnt.Ent, CustEnt)
            ' Custom objects are keyed by definition id plus lock state, e.g. "12False", not by
            ' category.
            retVal = String.Concat(CStr(ce.CustEntDefId), ce.Locked.ToString)
        End If
        Return retVal
    End Function

    Public ReadOnly Property EntityIcon(ByVal vEnt As VaultEntity) As Image
        Get
            ' The key is computed before the cache check, so the server is asked for an icon only
            ' the first time a key is seen.
            Dim EntityIconKey = GetIconKey(vEnt)
            If _EntityIcons Is Nothing Then
                _EntityIcons = New ImageList
            End If
            If Not _EntityIcons.Images.Keys.Contains(EntityIconKey) Then
                Dim ent = ConvertEntity(Connection, vEnt)
                ' The icon property value comes back as an ImageInfo; GetImage turns it into the
                ' Image that is stored under the key.
                Dim iRet = CType(Connection.PropertyManager.GetPropertyValue(ent, pDefEntIcon, Nothing), ImageInfo)
                _EntityIcons.Images.Add(EntityIconKey, iRet.GetImage)
            End If

            ' Looked up by position, since the image list finds nothing by an empty key.
            Return _EntityIcons.Images.Item(_EntityIcons.Images.Keys.IndexOf(EntityIconKey))
        End Get
    End Property

    ''' <summary>
    ''' Wraps the raw web-service object in the framework entity of the matching type, bound to the
    ''' given connection. Items become ItemRevision and files become FileIteration. Any other type
    ''' throws.
    ''' </summary>
    Public Shared Function ConvertEntity(ByVal con As Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.Connection, ByVal vEnt As VaultEntity) As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity
        Dim ret As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity = Nothing

        Select Case vEnt.Type
            Case Enums.VaultEntityType.CO
                ret = New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.ChangeOrder(con, CType(vEnt.Ent, Autodesk.Connectivity.WebServices.ChangeOrder))
            Case Enums.VaultEntityType.CUSTENT
                ret = New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.CustomObject(con, CType(vEnt.Ent, CustEnt))
            Case Enums.VaultEntityType.ITEM
                ret = New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.ItemRevision(con, CType(vEnt.Ent, Item))
            Case Enums.VaultEntityType.FLDR
                ret = New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder(con, CType(vEnt.Ent, Autodesk.Connectivity.WebServices.Folder))
            Case Enums.VaultEntityType.FILE
                ret = New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration(con, CType(vEnt.Ent, File))
            Case Else
                Throw New Exception("Unknow entity, illegal convert")
        End Select
        Return ret
    End Function

    ''' <summary>
    ''' Maps an explorer selection type to the project enum. Only File, Folder, ChangeOrder and Item
    ''' map, and any other selection type throws with its class id.
    ''' </summary>
    Public Shared Function ConvertEntity(ByVal tp As SelectionTypeId) As Enums.VaultEntityType
        Select Case tp
            Case SelectionTypeId.File
                Return Enums.VaultEntityType.FILE
            Case SelectionTypeId.Folder
                Return Enums.VaultEntityType.FLDR
            Case SelectionTypeId.ChangeOrder
                Return Enums.VaultEntityType.CO
            Case SelectionTypeId.Item
                Return Enums.VaultEntityType.ITEM
            Case Else
                Throw New Exception("Failed convert entity: " & tp.EntityClassId)
        End Select
    End Function

    ''' <summary>
    ''' Reverse of the overload above, for the same four types. Any other enum value throws.
    ''' </summary>
    Public Shared Function ConvertEntity(ByVal tp As Enums.VaultEntityType) As SelectionTypeId
        Select Case tp
            Case Enums.VaultEntityType.FILE
                Return SelectionTypeId.File
            Case Enums.VaultEntityType.CO
                Return SelectionTypeId.ChangeOrder
            Case Enums.VaultEntityType.FLDR
                Return SelectionTypeId.Folder
            Case Enums.VaultEntityType.ITEM
                Return SelectionTypeId.Item
            Case Else
                Throw New Exception("Failed convert entity: " & tp.ToString)
        End Select
    End Function

    ''' <summary>
    ''' The unused optional argument gives this overload a different parameter list, since VB cannot
    ''' overload on return type alone. Callers must pass a second argument, even Nothing, to reach
    ''' it.
    ''' </summary>
    Public Shared Function ConvertEntity(ByVal tp As Enums.VaultEntityType, Optional NotInUse As String = Nothing) As CommandSiteLocation
        Select Case tp
            Case Enums.VaultEntityType.FILE
                Return CommandSiteLocation.FileContextMenu
            Case Enums.VaultEntityType.CO
                Return CommandSiteLocation.ChangeOrderContextMenu
            Case Enums.VaultEntityType.FLDR
                Return CommandSiteLocation.FolderContextMenu
            Case Enums.VaultEntityType.ITEM
                Return CommandSiteLocation.ItemContextMenu
            Case Else
                Throw New Exception("Failed convert entity: " & tp.ToString)
        End Select
    End Function

    ''' <summary>
    ''' Downloads each file in order and returns one entry per input: the local path, or an empty
    ''' string where a file was skipped. Silent overwrite defaults to True here but False in the
    ''' single-file overload, and the arguments are reordered when passed on.
    ''' </summary>
    Public Function DownloadFile(ByVal ents() As Autodesk.Connectivity.WebServices.File, Optional ByVal OverWriteExistingFile As Boolean = True, Optional ByVal OverWriteExistingFileSilent As Boolean = True, Optional ByVal targetFolder As String = Nothing) As List(Of String)
        Dim retv As New List(Of String)
        For Each ent In ents
            retv.Add(DownloadFile(ent, targetFolder, OverWriteExistingFile, OverWriteExistingFileSilent))
        Next
        Return retv
    End Function


    Public Function DownloadFile(ByVal f As Autodesk.Connectivity.WebServices.File, Optional ByVal targetFolder As String = Nothing, Optional ByVal OverWriteExistingFile As Boolean = True, Optional ByVal OverWriteExistingFileSilent As Boolean = False) As String

        ' With no target given, the file goes to the working folder mapped to the Vault folder
        ' that contains it, found through its FolderId.
        If targetFolder Is Nothing Then
            targetFolder = Connection.WorkingFoldersManager.GetWorkingFolder(Connection.WebServiceManager.DocumentService.GetFolderById(f.FolderId).FullName).FullPath
        End If

        Dim dInfo As New DirectoryInfo(targetFolder)
        ' The target folder is created if missing, so the acquire and the later existence check
        ' have a real directory.
        If Not dInfo.Exists Then dInfo.Create()


        Dim _settings = New Autodesk.DataManagement.Client.Framework.Vault.Settings.AcquireFilesSettings(Connection, True)
        _settings.LocalPath = New Autodesk.DataManagement.Client.Framework.Currency.FolderPathAbsolute(dInfo.FullName) 'line optional
        ' The framework is told to overwrite unconditionally; whether to download at all is
        ' decided below through doIt.
        _settings.OptionsResolution.OverwriteOption = Autodesk.DataManagement.Client.Framework.Vault.Settings.AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions.ForceOverwriteAll
        _settings.OptionsResolution.SyncWithRemoteSiteSetting = Autodesk.DataManagement.Client.Framework.Vault.Settings.AcquireFilesSettings.SyncWithRemoteSite.Download  'line optional

        '    And add the file (this can be done multiple times if more than one file is being added).
        Dim fileIteration As New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration(Connection, f)
        ' The file is added with the Download option, so the acquire only fetches it and does not
        ' check it out.
        _settings.AddFileToAcquire(fileIteration, Autodesk.DataManagement.Client.Framework.Vault.Settings.AcquireFilesSettings.AcquisitionOption.Download)

        ' Full local path used both for the overwrite decision and as the return value.
        Dim destFile As String = IO.Path.Combine(dInfo.FullName, f.Name)
        Dim doIt = False

        ' Without overwrite the file is fetched only if no local copy exists. With overwrite and
        ' silent it is always fetched. With overwrite but not silent, the user is asked only when
        ' a local copy exists.
        If OverWriteExistingFile = False Then
            If Not IO.File.Exists(destFile) Then  'File wont be acquired if the file is checked out, a local file can't be deleted so there nothing we can do but try to download it.
                doIt = True
            End If
        End If
        If OverWriteExistingFile = True Then
            If OverWriteExistingFileSilent = True Then
                doIt = True
            Else ' Ask
                If IO.File.Exists(destFile) Then
                    If MsgBox("File exist in working folder: " & destFile & ", overwrite local copy with the one in vault?", MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes Then doIt = True
                Else
                    doIt = True
                End If
            End If
        End If

        If doIt Then
            ' The destination goes to Misc.DeleteFile before acquiring, so a missing file
            ' afterwards points to a failed download rather than a leftover copy being mistaken
            ' for success.
            Misc.DeleteFile(destFile)
            Dim aResults = Connection.FileManager.AcquireFiles(_settings)
            ' Throws when the file is still absent after acquiring. A skipped download returns an
            ' empty string instead of a path.
            If Not IO.File.Exists(destFile) Then
                Throw New Exception("File failed download: " & destFile)
            Else
                Return destFile
            End If
        Else
            Return String.Empty
        End If
    End Function

End Class
