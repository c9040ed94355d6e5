' Extends the pre-process condition base with folder-to-file property sync conditions and two
' on/off flags.
Imports System.Collections.Generic

Namespace Settings.PP
    <Serializable> _
    Public Class FilePreProcessCondition
        Inherits PreProcessConditionBase

        ''' <summary>
        ''' The base constructor runs first, so each instance has the four base lists plus an empty
        ''' sync list, with both flags off.
        ''' </summary>
        Public Sub New()
            FolderToFilePropertySyncConditions = New List(Of FolderToFilePropertySyncCondition)()
            SyncProperties = False
            UpdateRevisionBlock = False
        End Sub

        Public Property FolderToFilePropertySyncConditions() As List(Of FolderToFilePropertySyncCondition)

        Public Property SyncProperties() As Boolean

        Public Property UpdateRevisionBlock() As Boolean
    End Class
End Namespace
