' Collects pre-process conditions for each entity kind, namely files, items, change orders,
' folders and custom objects, each in its own typed list, and also stores the client install path.
' The constructor creates every list empty, so code reading these settings can loop over them
' without null checks unless something later sets a list to Nothing.
Imports System.Collections.Generic

Namespace Settings.PP
    <Serializable> _
    Public Class JobPreProcessSettings
        Inherits dordaTo.Common.Settings.SettingsBase

        Public Sub New()
            ' This path is only a starting value, and the property is writable so callers can
            ' replace it.
            VaultClientInstallPath = "C:\CAD\Vault Professional 2014"
            FilePreProcessConditions = New List(Of FilePreProcessCondition)()
            ItemPreProcessConditions = New List(Of ItemPreProcessCondition)()
            ChangeOrderPreProcessConditions = New List(Of ChangeOrderPreProcessCondition)()
            FolderPreProcessConditions = New List(Of FolderPreProcessCondition)()
            CustomObjectPreProcessConditions = New List(Of CustomObjectPreProcessCondition)()
        End Sub

        Public Property VaultClientInstallPath() As String

        Public Property FilePreProcessConditions() As List(Of FilePreProcessCondition)

        Public Property ItemPreProcessConditions() As List(Of ItemPreProcessCondition)

        Public Property ChangeOrderPreProcessConditions() As List(Of ChangeOrderPreProcessCondition)

        Public Property FolderPreProcessConditions() As List(Of FolderPreProcessCondition)

        Public Property CustomObjectPreProcessConditions() As List(Of CustomObjectPreProcessCondition)


    End Class
End Namespace
