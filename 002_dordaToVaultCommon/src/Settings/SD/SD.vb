' Defines serializable SD settings objects: a root Settings holding one SDTab and a list of
' SDCollector entries, plus standalone SDUploader, SDTagger and SDRemover option sets. The classes
' hold no logic. They pair entity-type or property-condition lists with boolean switches, and many
' switches come with name or path strings that already hold defaults. Every list except
' SDTagger.PropertyMappings is initialized inline, so new instances start with empty rather than
' Nothing collections.
Imports System.Xml.Serialization
Imports dordaTo.Common.Settings

Namespace Settings.SD
<Serializable()> _
Public Class Settings
    Inherits SettingsBase

    Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The tab is created inline, so a new Settings already holds an SDTab object to fill.
    ''' </summary>
    Public Property SDTab() As SDTab = New SDTab
    Public Property SDCollectors() As List(Of SDCollector) = New List(Of SDCollector)

End Class

<Serializable()> _
Public Class SDTab

    Sub New()
        MyBase.New()
    End Sub

    Public Property EnableTabForEntitys() As List(Of dordaTo.Vault.Common.Enums.VaultEntityType) = New List(Of dordaTo.Vault.Common.Enums.VaultEntityType)
    Public Property Columns() As List(Of Column) = New List(Of Column)
    Public Property SDPropertyConditionLists() As List(Of PropertyConditionList) = New List(Of PropertyConditionList)

End Class

<Serializable()> _
Public Class SDCollector
    Inherits Command

    Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' SDCollector repeats the parent and SD condition-list pair seen on SDTagger and SDRemover,
    ''' and adds its own entity-type list.
    ''' </summary>
    Public Property EnableCommandForEntitys() As List(Of dordaTo.Vault.Common.Enums.VaultEntityType) = New List(Of dordaTo.Vault.Common.Enums.VaultEntityType)
    Public Property ParentPropertyConditionLists() As List(Of PropertyConditionList) = New List(Of PropertyConditionList)
    Public Property SDPropertyConditionLists() As List(Of PropertyConditionList) = New List(Of PropertyConditionList)
    ''' <summary>
    ''' MultiSelectEnabled is the only collector switch that defaults to True; Recurce, ZipIT,
    ''' PrintIT, IncludeLinks and Delete all start False.
    ''' </summary>
    Public Property MultiSelectEnabled() As Boolean = True
    Public Property Recurce() As Boolean = False
    Public Property ZipIT() As Boolean = False
    Public Property PrintIT() As Boolean = False
    ''' <summary>
    ''' The printer name holds a default string even though PrintIT starts False.
    ''' </summary>
    Public Property PrintITPrinter() As String = "Microsoft XPS Document Writer"
    Public Property IncludeLinks() As Boolean = False
    Public Property Delete() As Boolean = False
    Public Property Tags() As List(Of Tag) = New List(Of Tag)

End Class

<Serializable()> _
Public Class Tag

    Sub New()
        MyBase.New()

        ' Value is set here rather than by an initializer, so a new Tag never exposes Nothing.
        Value = String.Empty
    End Sub


    Property Value() As String

End Class

<Serializable()> _
Public Class SDUploader

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The As New form here works the same as the = New initializers used elsewhere.
    ''' </summary>
    Public Property ParentPropertyConditionLists() As New List(Of PropertyConditionList)
    Public Property ValidateDocumentType() As Boolean = False
    Public Property DocumentTypes() As New List(Of Extension)
    Public Property DeleteFileBeforeUpload() As Boolean = False
    ''' <summary>
    ''' Each before-upload and after-upload lifecycle switch is paired with schema and state name
    ''' strings. Those strings keep their defaults while the switch is False, and the after-upload
    ''' pair defaults to a different state name.
    ''' </summary>
    Public Property SetFileLifeCycleStateBeforeUpload() As Boolean = False
    Public Property SetFileLifeCycleStateBeforeUploadLifeCycleSchemaName() As String = "Flexible Release Process"
    Public Property SetFileLifeCycleStateBeforeUploadLifeCycleStateName() As String = "Work In Progress"
    Public Property AttachToParent() As Boolean = False
    Public Property AddAsHidden() As Boolean = False
    Public Property AddAsSystemControlled() As Boolean = False
    ''' <summary>
    ''' The folder full name and category name carry defaults independent of their switches, which
    ''' both start False.
    ''' </summary>
    Public Property AddToSpecifiedFolder() As Boolean = False
    Public Property AddToSpecifiedFolderFullName() As String = "$/Design/SecondaryDocs"
    Public Property AddToCategory() As Boolean = False
    Public Property AddToCategoryName() As String = "Engineering"
    Public Property UpdatePartNumber() As Boolean = False
    Public Property UpdatePartNumberName() As String = "Part Number"
    Public Property SetFileLifeCycleStateAfterUpload() As Boolean = False
    Public Property SetFileLifeCycleStateAfterUploadLifeCycleSchemaName() As String = "Flexible Release Process"
    Public Property SetFileLifeCycleStateAfterUploadLifeCycleStateName() As String = "Released"
    Public Property AttachToParentItem() As Boolean = False
    Public Property AttachToParentItemGetItemByFile() As Boolean = False 'Wenn True nicht CheckOut des Parents sondern ITem wird gesucht
    Public Property AttachToParentItemPin() As Boolean = False
    Public Property Jobs() As List(Of Job) = New List(Of Job)

End Class

<Serializable()> _
Public Class SDTagger

    Sub New()
        MyBase.New()
    End Sub

    Public Property ParentPropertyConditionLists() As List(Of PropertyConditionList) = New List(Of PropertyConditionList)
    Public Property SDPropertyConditionLists() As List(Of PropertyConditionList) = New List(Of PropertyConditionList)
    ''' <summary>
    ''' Unlike the two condition lists above it, this list has no initializer and is Nothing after
    ''' construction. Code reading it must assign or check it first.
    ''' </summary>
    Public Property PropertyMappings() As List(Of PropertyMapping)

End Class

<Serializable()> _
Public Class SDRemover

    Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' SDRemover carries only the parent and SD condition-list pair, each starting empty.
    ''' </summary>
    Public Property ParentPropertyConditionLists() As List(Of PropertyConditionList) = New List(Of PropertyConditionList)
    Public Property SDPropertyConditionLists() As List(Of PropertyConditionList) = New List(Of PropertyConditionList)

End Class
End Namespace
