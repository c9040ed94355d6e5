' Describes one exported copy of a Vault file, recording the parent file's local path, Vault ID
' and Vault path. At construction it works out where the copy goes, writes that path into the
' SaveCopyAs settings and creates its folder. DuplicateFolderStructure decides whether the target
' mirrors the parent's Vault folder under the target folder or sits directly in it. Other members
' read that path to test the file extension or to pick an Inventor translator ID for the export
' format.
Option Compare Text

Imports dordaTo.Common

Public Class SecDoc

    Public Property VaultUtils As Utils
    Public Property PhysicalParentFileFullName As String
    Public Property StaticFileFullName As String = ""
    Public Property UseStaticFileName As Boolean = False
    Public Property SaveCopyAs As dordaTo.Common.Settings.SaveCopyAsBase
    Public Property VaultParentFileID As Long
    Public Property VaultParentFileFullName As String


    Public Sub New(ByVal SaveCopyAsBase As dordaTo.Common.Settings.SaveCopyAsBase, _
                   ByVal PhysicalParentFileFullName As String, _
                   ByVal ParentVaultFile As Autodesk.Connectivity.WebServices.File, _
                   ByRef VaultUtils As Utils, Optional ByVal StaticFileFullName As String = "")

        Me.VaultUtils = VaultUtils
        Me.VaultParentFileID = ParentVaultFile.Id
        Me.PhysicalParentFileFullName = PhysicalParentFileFullName
        Me.StaticFileFullName = StaticFileFullName
        ' The parent's Vault path joins the first folder the document service returns for its
        ' master ID with the file name, then turns backslashes into forward slashes; for example,
        ' folder $/Designs/Parts and file a.ipt give $/Designs/Parts/a.ipt.
        Me.VaultParentFileFullName = System.IO.Path.Combine((Me.VaultUtils.Connection.WebServiceManager.DocumentService.GetFoldersByFileMasterId(ParentVaultFile.MasterId).First).FullName, ParentVaultFile.Name).Replace("\", "/")
        Me.SaveCopyAs = SaveCopyAsBase
        ' This must run last, because CreateNewFileName reads both SaveCopyAs and
        ' VaultParentFileFullName, which are set above.
        Me.SaveCopyAs.FileFullName = Me.CreateNewFileName()
    End Sub

    Public ReadOnly Property InventorTranslatorAddInID As String
        Get
            Dim translatorAddIn As String = ""
            ' Non-Inventor sources and file types not listed return an empty string, while IPT
            ' returns Nothing, so callers see two different empty results.
            If SaveCopyAs.SourceApplication = dordaTo.Common.Enums.SourceApplication.Inventor Then
                Select Case SaveCopyAs.FileType
                    Case dordaTo.Common.Enums.FileType.IDW
                        translatorAddIn = "{0AC6FD96-2F4D-42CE-8BE0-8AEA580399E4}"

                    Case dordaTo.Common.Enums.FileType.IPT
                        translatorAddIn = Nothing

                    Case dordaTo.Common.Enums.FileType.JT
                        translatorAddIn = "{C24E3AC4-122E-11D5-8E91-0010B541CD80}"

                    Case dordaTo.Common.Enums.FileType.DWF
                        translatorAddIn = "{0AC6FD97-2F4D-42CE-8BE0-8AEA580399E4}"

                    Case dordaTo.Common.Enums.FileType.PRT
                        translatorAddIn = "{C24E3AC2-122E-11D5-8E91-0010B541CD80}"

                    Case dordaTo.Common.Enums.FileType.DWG
                        translatorAddIn = "{0AC6FD95-2F4D-42CE-8BE0-8AEA580399E4}"

                    Case dordaTo.Common.Enums.FileType.ACAD
                        translatorAddIn = "{90AF7F40-0C01-11D5-8E83-0010B541CD80}"

                    Case dordaTo.Common.Enums.FileType.STEP
                        translatorAddIn = "{90AF7F44-0C01-11D5-8E83-0010B541CD80}"

                    Case dordaTo.Common.Enums.FileType.IGES
                        translatorAddIn = "{89162634-02B6-11D5-8E80-0010B541CD80}"

                    Case dordaTo.Common.Enums.FileType.SKEX
                        translatorAddIn = "{16625A0E-F58C-4488-A969-E7EC4F99CACD}"

                End Select
            End If
            Return translatorAddIn
        End Get
    End Property

    ''' <summary>
    ''' True when the exported file ends with the given extension, ignoring case; the uploader
    ''' filters its document types with it.
    ''' </summary>
    Public Function IsDocumentType(ByVal docType As dordaTo.Common.Settings.Extension) As Boolean
        Return SaveCopyAs.FileFullName.ToUpper.EndsWith(docType.Extension.ToUpper)
    End Function

    Private Function CreateNewFileName() As String
        Try

            Dim tarFileFullName As String = ""

            If SaveCopyAs.DuplicateFolderStructure Then

                ' Removing $ leaves a rooted path such as /Designs/Parts/a.ipt, whose folder part
                ' supplies the leading separator that joins it to TargetFolder.
                Dim parentFolder As String = Replace(Me.VaultParentFileFullName, "$", "")
                parentFolder = System.IO.Path.GetDirectoryName(parentFolder)
                ' The parent's file name keeps its own extension and the export extension is
                ' appended. For example, target C:\Export, Vault folder $/Designs/Parts, file
                ' a.ipt and FileExtention .stp give C:\Export\Designs\Parts\a.ipt.stp once the
                ' slashes are replaced below.
                tarFileFullName = SaveCopyAs.TargetFolder & parentFolder & "\" & System.IO.Path.GetFileName(Me.PhysicalParentFileFullName) & SaveCopyAs.FileExtention

            Else

                tarFileFullName = SaveCopyAs.TargetFolder & "\" & System.IO.Path.GetFileName(Me.PhysicalParentFileFullName) & SaveCopyAs.FileExtention

            End If

            tarFileFullName = Replace(tarFileFullName, "/", "\")

            Dim tarFolderName As String = System.IO.Path.GetDirectoryName(tarFileFullName)
            If Not System.IO.Directory.Exists(tarFolderName) Then
                ' CreateDirectory also creates any missing parent folders, so a mirrored structure
                ' several levels deep appears in one call.
                System.IO.Directory.CreateDirectory(tarFolderName)
            End If

            Return tarFileFullName

        Catch ex As Exception
            ' Failures propagate out of the constructor, so no SecDoc is created when the target
            ' path or folder cannot be made.
            Throw ex
        End Try
    End Function
End Class
