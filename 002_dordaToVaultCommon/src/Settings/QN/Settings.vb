' Defines serializable setting objects for creating files, custom entities and folders, plus
' job-queue definitions. Every field has a default, so a newly constructed object is usable
' without loading anything. QNBase holds the fields the three creation kinds share, and each kind
' adds its own options. JobQuer groups Job entries, and each Job has its own condition lists,
' parameters and priority. The partial Utils adds two delegate types, one carrying a text string
' and one for property-setting callbacks.
Imports Autodesk.Connectivity.WebServices
Imports dordaTo.Common.Enums
Imports dordaTo.Common.Settings
Imports dordaTo.Vault.Common.Entitys

Namespace Settings.QN
    <Serializable()> Public Class QNBase
        Implements ICloneable
        Public Property Name As String = "Get PDF's"
        Public Property DisplayName As String = "Get PDF's"
        Public Property Icon As dordaTo.Common.Settings.Icon = New dordaTo.Common.Settings.Icon
        Public Property Category As String = String.Empty
        Public Property LifeCycleSchema As String = String.Empty
        Public Property LifeCycleSchemaInitialState As String = String.Empty
        Public Property NumberScheme As String = String.Empty
        Public Property CustomNameScheme As String = String.Empty
        Public Property AskForName As Boolean = False
        Public Property EditProperties As Boolean = False
        Public Property EditPropertiesPETabName As String = "Property Edit Test File"
        Public Property SilentCreation As Boolean = True
        ''' <summary>
        ''' Excluded from XML serialization, so a value set at runtime is not written to saved XML
        ''' settings and reads back as empty.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> Public Property StaticNameWithoutExtension As String = String.Empty
        ''' <summary>
        ''' This is a shallow copy. MemberwiseClone keeps the runtime type, so cloning a QNFile
        ''' yields a QNFile. Reference fields such as Icon, Template or Entity stay shared with the
        ''' original, so editing them through the clone changes both.
        ''' </summary>
        Public Overloads Function Clone() As Object Implements ICloneable.Clone
            Return Me.MemberwiseClone()
        End Function
    End Class

    <Serializable()> Public Class QNFile
        Inherits QNBase
        Public Property Template As dordaTo.Common.Settings.Template = New dordaTo.Common.Settings.Template
        Public Property UseFileTypeIcon As Boolean = False
        Public Property PartNumberPropertyName As String = String.Empty
        Public Property OpenAndCheckOutAfterCreation As Boolean = False
        Public Property AskFileOpen As Boolean = False
    End Class

    <Serializable()> Public Class QNCustomEntity
        Inherits QNBase
        Public Property Entity As CustomEntity = New CustomEntity
    End Class

    <Serializable()> Public Class QNFolder
        Inherits QNBase
        Public Property IsLibrary As Boolean = False
    End Class
End Namespace

Namespace Settings
    <Serializable()> Public Class CustomEntity
        Public Property DisplayName As String = "Office"
        Public Property InternalName As String = "Office"
    End Class
    <Serializable()> Public Class JobQuer
        Public Property DisplayName As String = "Que Create PDF Jobs for dordaTo Jobserver"
        Public Property Recurse As Boolean = False
        ''' <summary>
        ''' Starts as an empty list rather than Nothing, so a new object's Jobs can be iterated or
        ''' appended to directly.
        ''' </summary>
        Public Property Jobs As List(Of Settings.Job) = New List(Of Settings.Job)
        Public Property MultiSelectEnabled As Boolean = True
        Public Property IconName As String = "MyIcon.ico"
    End Class
    <Serializable()> Public Class Job
        Public Property Name As String = "Part Number"
        Public Property PropertyConditionLists As List(Of PropertyConditionList) = New List(Of PropertyConditionList)
        Public Property JobParameters As List(Of Settings.JobParameter) = New List(Of Settings.JobParameter)
        Public Property Priority As Integer = 1
    End Class
    <Serializable()> Public Class JobParameter
        Public Property Name As String = "Part Number"
        Public Property Value As String = "1234"
    End Class

    <Serializable()> Public Class LifeCycleState
        Public Property Name As String = "Part Number"
    End Class
End Namespace

Partial Public Class Utils
    Public Delegate Sub ScanVaultEventEventHandler(ByVal str As String)
    ''' <summary>
    ''' ByRef on vEnt and vals lets a handler replace the entity or the dictionary itself, and the
    ''' caller then sees the new reference rather than only changes made inside the old objects.
    ''' </summary>
    Public Delegate Sub OnSetPropsEventHandler(ByRef vEnt As VaultEntity, ByRef vals As Dictionary(Of PropDef, Object), _vaultUtils As Utils, BeforeOrAfter As BeforeOrAfter)
End Class
