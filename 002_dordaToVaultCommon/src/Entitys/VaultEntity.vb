' Wraps one Vault entity (file, folder, item, change order or custom entity), known by its Type
' and ID, and reads its data from the server only when first asked for it. Ent loads the
' web-service object through the shared Utils connection. The other properties cast Ent according
' to Type and cache what they derive in private fields, so the server is normally asked once per
' value. Every lazy getter needs vaultUtils, which the constructors set and which is not
' serialized. Option Compare Text makes the string comparisons here case-insensitive, including
' the "Category Name" match in CategoryName.
Option Compare Text

Imports Autodesk.Connectivity.WebServices
Imports VDFEntities = Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports System.IO.Path
Imports dordaTo.Common
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties

Namespace Entitys
<Serializable>
Public Class VaultEntity
    ''' <summary>
    ''' Excluded from serialization; every getter that contacts the server goes through this
    ''' reference.
    ''' </summary>
    <NonSerialized>
    Private vaultUtils As Utils
    ''' <summary>
    ''' Selects both the service used to load Ent and the type each getter casts Ent to.
    ''' </summary>
    Public Type As Enums.VaultEntityType
    Public ID As Long

    ''' <summary>
    ''' Untyped holder for the web-service object; its real type depends on Type.
    ''' </summary>
    Private _Ent = Nothing
    Private _ParentFolder As Folder = Nothing
    Private _CategoryName As String = Nothing
    Private _PhysicalFullName As String = Nothing
    Private _VaultFullName As String = Nothing
    Private _Locked As Boolean = False
    Private _Thumbnail As Image = Nothing
    ''' <summary>
    ''' The server is queried again only while the cached value is False, so once True is read it
    ''' stays True. An unknown Type caches True before throwing, so later reads return True without
    ''' throwing.
    ''' </summary>
    Public ReadOnly Property Locked As Boolean 'Buggy if the user unlocks or locks an entity
        Get
            If _Locked = False Then
                Select Case Type
                    Case Enums.VaultEntityType.FILE
                        _Locked = CType(Ent, File).Locked
                    Case Enums.VaultEntityType.FLDR
                        _Locked = CType(Ent, Folder).Locked
                    Case Enums.VaultEntityType.ITEM
                        _Locked = CType(Ent, Item).Locked
                    Case Enums.VaultEntityType.CO
                        _Locked = CType(Ent, ChangeOrder).Locked
                    Case Enums.VaultEntityType.CUSTENT
                        _Locked = CType(Ent, CustEnt).Locked
                    Case Else
                        _Locked = True
                        Throw New Exception("Unknow VaultEntityType for locked check")
                End Select
            End If

            Return _Locked
        End Get
    End Property

    <NonSerialized>
    Private _Status As EntityStatusImageInfo = Nothing
    ''' <summary>
    ''' Converts this wrapper to a framework entity, looks up the "File!VaultStatus" definition in
    ''' pDefsVDF, and caches the value. The cache is not serialized.
    ''' </summary>
    Public ReadOnly Property Status() As EntityStatusImageInfo
        Get
            If _Status Is Nothing Then
                Dim l_vdfEntity As VDFEntities.IEntity = Utils.ConvertEntity(vaultUtils.Connection, Me)
                Dim l_vdfStatusPDef As PropertyDefinition = vaultUtils.pDefsVDF.Item("File!VaultStatus")
                Dim l_vdfStatus As EntityStatusImageInfo = vaultUtils.Connection.PropertyManager.GetPropertyValue(l_vdfEntity, l_vdfStatusPDef, Nothing)
                _Status = l_vdfStatus
            End If

            Return _Status
        End Get
    End Property

    ''' <summary>
    ''' Default indexed property. Width and height are used only on the first successful render;
    ''' later calls return the cached image whatever size they pass. Any exception is swallowed and
    ''' Nothing is returned, and because the cache stays empty the next call tries again.
    ''' </summary>
    Default Public ReadOnly Property Thumbnail(width As Integer, height As Integer) As Image
        Get
            If _Thumbnail Is Nothing Then
                Try
                    Dim ThumbnailRaw = vaultUtils.GetPropertyValue(Me, New dordaTo.Common.Settings.PropertyCondition With {.Name = "Thumbnail"})
                    If ThumbnailRaw IsNot Nothing Then
                        _Thumbnail = Misc.RenderThumbnailToImage(ThumbnailRaw, width, height)
                    End If
                Catch ex As Exception
                End Try
            End If

            Return _Thumbnail
        End Get
    End Property

    Private _Icon As Image
    Public ReadOnly Property Icon() As Image
        Get
            If _Icon Is Nothing Then
                ' Fetched once through Utils and then reused for the life of this instance.
                _Icon = vaultUtils.EntityIcon(Me)
            End If

            Return _Icon
        End Get
    End Property

    ''' <summary>
    ''' A file's path is built from its parent folder, e.g. "$/Designs" &amp; "/" &amp; "part.ipt"
    ''' gives "$/Designs/part.ipt". Items, change orders and custom entities yield a number or name
    ''' rather than a path.
    ''' </summary>
    Public ReadOnly Property VaultFullName() As String
        Get
            If _VaultFullName Is Nothing Then
                Select Case Type
                    Case Enums.VaultEntityType.FILE
                        _VaultFullName = ParentFolder.FullName & "/" & CType(Ent, File).Name
                    Case Enums.VaultEntityType.FLDR
                        _VaultFullName = CType(Ent, Folder).FullName
                    Case Enums.VaultEntityType.ITEM
                        _VaultFullName = CType(Ent, Item).ItemNum
                    Case Enums.VaultEntityType.CO
                        _VaultFullName = CType(Ent, ChangeOrder).Num
                    Case Enums.VaultEntityType.CUSTENT
                        _VaultFullName = CType(Ent, CustEnt).Name
                    Case Else
                        Throw New Exception("Unknow VaultEntityType for vault full name")
                End Select
            End If

            Return _VaultFullName
        End Get
    End Property

    ''' <summary>
    ''' Extension of the vault name with its dot, e.g. ".ipt" for "$/Designs/part.ipt".
    ''' </summary>
    Public ReadOnly Property Extension() As String
        Get
            ' Path.GetExtension returns an empty string when the name has no dot, such as a
            ' typical item number.
            Return GetExtension(VaultFullName)
        End Get
    End Property

    ''' <summary>
    ''' Local working-folder path, defined only for files and folders. A file's path is its parent
    ''' folder's working folder combined with the framework entity's name; a folder's path is its
    ''' own working folder.
    ''' </summary>
    Public ReadOnly Property PhysicalFullName() As String
        Get
            If _PhysicalFullName Is Nothing Then
                Select Case Type
                    Case Enums.VaultEntityType.FILE
                        Dim lFileIter As VDFEntities.FileIteration = Utils.ConvertEntity(vaultUtils.Connection, Me)
                        _PhysicalFullName = Combine(vaultUtils.Connection.WorkingFoldersManager.GetWorkingFolder(ParentFolder.FullName).FullPath, lFileIter.EntityName)
                    Case Enums.VaultEntityType.FLDR
                        _PhysicalFullName = vaultUtils.Connection.WorkingFoldersManager.GetWorkingFolder(CType(Ent, Folder).FullName).FullPath
                    Case Else
                        Throw New Exception("VaultEntityType has no physical full name")
                End Select
            End If

            Return _PhysicalFullName
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other getters, unsupported types get a placeholder text cached instead of an
    ''' exception.
    ''' </summary>
    Public ReadOnly Property CategoryName() As String
        Get
            If _CategoryName Is Nothing Then
                Select Case Type
                    Case Enums.VaultEntityType.FILE
                        _CategoryName = CType(Ent, File).Cat.CatName
                    Case Enums.VaultEntityType.FLDR
                        _CategoryName = CType(Ent, Folder).Cat.CatName
                    Case Enums.VaultEntityType.ITEM
                        ' Items carry no category object here, so the category is read as a
                        ' property. First throws if no property definition has this display name.
                        Dim lCatNamePDef As PropDef = (From pd In vaultUtils.pDefs(Enums.VaultEntityType.ITEM) Where pd.DispName = "Category Name" Select pd).First
                        ' Asks for one property of one item and takes the first returned value as
                        ' text.
                        _CategoryName = vaultUtils.Connection.WebServiceManager.PropertyService.GetProperties("ITEM", New Long() {CType(Ent, Item).Id}, New Long() {lCatNamePDef.Id}).First.Val.ToString
                    Case Enums.VaultEntityType.CUSTENT
                        ' Custom entities carry only a category id, so the name is fetched from
                        ' the category service.
                        _CategoryName = vaultUtils.Connection.WebServiceManager.CategoryService.GetCategoryById(CType(Ent, CustEnt).Cat.CatId).Name
                    Case Else
                        _CategoryName = "VaultEntityType has no category"
                End Select
            End If

            Return _CategoryName
        End Get
    End Property

    Public ReadOnly Property ParentFolder() As Folder
        Get
            If _ParentFolder Is Nothing Then
                Select Case Type
                    Case Enums.VaultEntityType.FILE
                        ' Files point to their folder by FolderId and folders to their parent by
                        ' ParId; other types throw.
                        _ParentFolder = vaultUtils.Connection.WebServiceManager.DocumentService.GetFolderById(CType(Ent, File).FolderId)
                    Case Enums.VaultEntityType.FLDR
                        _ParentFolder = vaultUtils.Connection.WebServiceManager.DocumentService.GetFolderById(CType(Ent, Folder).ParId)
                    Case Else
                        Throw New Exception("VaultEntityType has no parent folder")
                End Select
            End If

            Return _ParentFolder
        End Get
    End Property

    ''' <summary>
    ''' On first access, loads the object matching Type and ID. Array-based services receive a
    ''' one-element ID array and the first result is taken.
    ''' </summary>
    Public ReadOnly Property Ent() As Object
        Get
            If _Ent Is Nothing Then
                Select Case Type
                    Case Enums.VaultEntityType.FILE
                        _Ent = vaultUtils.Connection.WebServiceManager.DocumentService.GetFileById(ID)
                    Case Enums.VaultEntityType.FLDR
                        _Ent = vaultUtils.Connection.WebServiceManager.DocumentService.GetFolderById(ID)
                    Case Enums.VaultEntityType.ITEM
                        _Ent = vaultUtils.Connection.WebServiceManager.ItemService.GetItemsByIds(New Long() {ID}).First
                    Case Enums.VaultEntityType.CO
                        _Ent = vaultUtils.Connection.WebServiceManager.ChangeOrderService.GetChangeOrdersByIds(New Long() {ID}).First
                    Case Enums.VaultEntityType.CUSTENT
                        _Ent = vaultUtils.Connection.WebServiceManager.CustomEntityService.GetCustomEntitiesByIds(New Long() {ID}).First
                    Case Else
                        Throw New Exception("Unknow VaultEntityType")
                End Select
            End If

            ' ID is a public field and can change after loading, so for files, items, change
            ' orders and custom entities the cached object is reloaded when its Id no longer
            ' matches ID.
            Select Case Type
                Case Enums.VaultEntityType.FILE
                    If Not CType(_Ent, File).Id = ID Then _Ent = vaultUtils.Connection.WebServiceManager.DocumentService.GetFileById(ID)
                Case Enums.VaultEntityType.ITEM
                    If Not CType(_Ent, Item).Id = ID Then _Ent = vaultUtils.Connection.WebServiceManager.ItemService.GetItemsByIds(New Long() {ID}).First
                Case Enums.VaultEntityType.CO
                    If Not CType(_Ent, ChangeOrder).Id = ID Then _Ent = vaultUtils.Connection.WebServiceManager.ChangeOrderService.GetChangeOrdersByIds(New Long() {ID}).First
                Case Enums.VaultEntityType.CUSTENT
                    If Not CType(_Ent, CustEnt).Id = ID Then _Ent = vaultUtils.Connection.WebServiceManager.CustomEntityService.GetCustomEntitiesByIds(New Long() {ID}).First
            End Select

            Return _Ent
        End Get
    End Property

    ''' <summary>
    ''' Stores only the type and ID; nothing is fetched until Ent or another lazy property is read.
    ''' </summary>
    Public Sub New(ByRef _vaultUtils As Utils, entType As Enums.VaultEntityType, entID As Long)
        Type = entType
        ID = entID
        vaultUtils = _vaultUtils
    End Sub

    ''' <summary>
    ''' Takes an already loaded object, so Ent needs no server call; ID and Type come from the
    ''' object's own Id and class.
    ''' </summary>
    Public Sub New(ByRef _vaultUtils As Utils, l_ent As File)
        Type = Enums.VaultEntityType.FILE
        ID = l_ent.Id
        _Ent = l_ent
        vaultUtils = _vaultUtils
    End Sub

    Public Sub New(ByRef _vaultUtils As Utils, l_ent As Folder)
        Type = Enums.VaultEntityType.FLDR
        ID = l_ent.Id
        _Ent = l_ent
        vaultUtils = _vaultUtils
    End Sub

    Public Sub New(ByRef _vaultUtils As Utils, l_ent As Item)
        Type = Enums.VaultEntityType.ITEM
        ID = l_ent.Id
        _Ent = l_ent
        vaultUtils = _vaultUtils
    End Sub

    Public Sub New(ByRef _vaultUtils As Utils, l_ent As ChangeOrder)
        Type = Enums.VaultEntityType.CO
        ID = l_ent.Id
        _Ent = l_ent
        vaultUtils = _vaultUtils
    End Sub

    Public Sub New(ByRef _vaultUtils As Utils, l_ent As CustEnt)
        Type = Enums.VaultEntityType.CUSTENT
        ID = l_ent.Id
        _Ent = l_ent
        vaultUtils = _vaultUtils
    End Sub
End Class
End Namespace
