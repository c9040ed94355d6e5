' Describes one removal rule that links parent file extensions to secondary-document extensions,
' together with a target path and two output options.
Imports System.Collections.Generic

Namespace Settings.SD
    <Serializable> _
    Public Class SDRemoverDisc

        ''' <summary>
        ''' Both extension lists start empty, and duplicating the folder structure and removing the
        ''' file-type extension both start off.
        ''' </summary>
        Public Sub New()
            ParentExtensions = New List(Of dordaTo.Common.Settings.Extension)()
            SDExtensions = New List(Of dordaTo.Common.Settings.Extension)()
            TargetPath = "C:\MyCentralLocation\SecondaryDocuments\PDF"
            DuplicateFolderStructure = False
            RemoveFileTypeExtension = False
        End Sub

        Property ParentExtensions As List(Of dordaTo.Common.Settings.Extension)
        Property SDExtensions As List(Of dordaTo.Common.Settings.Extension)
        Property TargetPath As String
        Property DuplicateFolderStructure As Boolean
        Property RemoveFileTypeExtension As Boolean

    End Class
End Namespace
