' Holds the configuration for changing file names, removing file types, adding property values and
' changing target folders, as serializable data classes with no logic of their own. The top-level
' Settings class extends the shared settings base and keeps one list per feature. Each list entry
' pairs file-type extensions with property-condition lists or property names. Defaults come only
' from constructors and initializers, so an object filled in later keeps whatever values it is
' given.
Imports System.Collections.Generic


Namespace Settings.FNC
    <Serializable> _
    Public Class Settings
        Inherits dordaTo.Common.Settings.SettingsBase

        ''' <summary>
        ''' None of the four lists in this class is created here, so each one stays Nothing until a
        ''' caller or a loader assigns it.
        ''' </summary>
        Public Property FileNameChangers() As List(Of FileNameChanger)

        Public Property FileTypeRemovers() As List(Of dordaTo.Common.Settings.Extension)

        Public Property AddPropertyValueConditions() As List(Of AddPropertyValueCondition)

        Public Property TargetFolderChangers() As List(Of TargetFolderChanger)

    End Class

    <Serializable> _
    Public Class FileNameChanger
        ''' <summary>
        ''' This initializer runs before the constructor body and starts the condition lists empty,
        ''' while FileTypes below stays Nothing.
        ''' </summary>
        Property ParentPropertyConditionLists As List(Of dordaTo.Common.Settings.PropertyConditionList) = New List(Of dordaTo.Common.Settings.PropertyConditionList)()
        Property FileTypes As List(Of dordaTo.Common.Settings.Extension)

        Public Sub New()
            Me.GetValueFromProperty = "Part Number"
        End Sub
        Property GetValueFromProperty As String
    End Class

    <Serializable> _
    Public Class TargetFolderChanger
        Public Sub New()
            Me.TargetFolder = "C:\MyCentralLocation\SecondaryDocuments\AllaAllaAlla\Engineering"
            Me.ParentPropertyConditionLists = New List(Of dordaTo.Common.Settings.PropertyConditionList)()
            Me.FileTypes = New List(Of dordaTo.Common.Settings.Extension)()
        End Sub
        Property TargetFolder As String
        Property ParentPropertyConditionLists As List(Of dordaTo.Common.Settings.PropertyConditionList)
        Property FileTypes As List(Of dordaTo.Common.Settings.Extension)
    End Class


    ''' <summary>
    ''' There is no constructor here, so FileTypes and GetValueFromPropertys both start as Nothing.
    ''' </summary>
    <Serializable> _
    Public Class AddPropertyValueCondition
        Property FileTypes As List(Of dordaTo.Common.Settings.Extension)
        Property GetValueFromPropertys As List(Of GetValueFromProperty)
    End Class


    <Serializable> _
    Public Class GetValueFromProperty
        Inherits dordaTo.Common.Settings.PropertyCondition

        Public Sub New()

            ' Each new instance uses a hyphen as its delimiter, and the inherited condition
            ' members keep the values the base class gives them.
            Delimiter = "-"

        End Sub
        Public Property Delimiter As String

    End Class
End Namespace
