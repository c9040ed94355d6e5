' Holds the property-condition lists for folders and files and the property mappings used to sync
' folder properties to files. All three lists are created inline, so a new instance starts with
' empty, non-null collections.
Imports dordaTo.Vault.Common.Enums
Imports System.Xml.Serialization
Imports dordaTo.Common.Settings

Namespace Settings
<Serializable()> _
Public Class FolderToFilePropertySyncCondition

    Sub New()
        MyBase.New()
    End Sub

    Public Property FilePropertyConditionLists() As List(Of PropertyConditionList) = New List(Of PropertyConditionList)

    Public Property FolderPropertyConditionLists() As List(Of PropertyConditionList) = New List(Of PropertyConditionList)

    Public Property PropertyMappings() As List(Of PropertyMapping) = New List(Of PropertyMapping)

End Class
End Namespace
