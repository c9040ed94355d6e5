Namespace Global.dordaTo.Vault.Common.Tests
    ''' <summary>
    ''' What the file, secondary document and quick-new tests share: the vault seed with their text
    ''' properties, files whose content defaults to their name, new versions, and answering dialogs.
    ''' </summary>
    Friend Class FileVaultSeed
        Inherits VaultSeed

        Sub New()
            AddTextProperties({"FILE", "FLDR", "ITEM", "CUSTENT"}, "Part Number", "Description", "Provider", "Revision", "Project")
        End Sub

        ''' <summary>Adds a file by vault path ("$/D/A.iam"), with its folders; content defaults to its name.</summary>
        Function File(vaultPath As String, Optional content As String = Nothing) As Autodesk.Connectivity.WebServices.File
            Return AddFile(vaultPath, Text.Encoding.UTF8.GetBytes(If(content, IO.Path.GetFileName(vaultPath))))
        End Function

        ''' <summary>Checks in new content from a local file as the next version of the file, as a client does.</summary>
        Function NewVersion(f As Autodesk.Connectivity.WebServices.File, content As String) As Autodesk.Connectivity.WebServices.File
            Dim ds = U.Connection.WebServiceManager.DocumentService
            Dim latest = ds.GetLatestFileByMasterId(f.MasterId), path = IO.Path.Combine(IO.Directory.CreateDirectory(Local("new")).FullName, latest.Name)
            IO.File.WriteAllText(path, content)
            ds.CheckoutFile(latest.Id, Autodesk.Connectivity.WebServices.CheckoutFileOptions.None, "pc", "", "", Nothing)
            Return U.Connection.FileManager.CheckinFile(New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration(U.Connection, latest), "", False, Nothing, Nothing, False, latest.Name, latest.FileClass, False, New Autodesk.DataManagement.Client.Framework.Currency.FilePathAbsolute(path))
        End Function

        Sub Attach(parent As Autodesk.Connectivity.WebServices.File, child As Autodesk.Connectivity.WebServices.File)
            U.Connection.WebServiceManager.DocumentService.AddDesignVisualizationFileAttachment(parent.Id, New Autodesk.Connectivity.WebServices.FileAssocParam With {.CldFileId = child.Id})
        End Sub

        Function Content(fileId As Long) As String
            Return Text.Encoding.UTF8.GetString(V.GetFileContent(fileId))
        End Function

        ''' <summary>
        ''' Runs action while a timer answers the dialogs it shows, in turn, as its user would: each
        ''' answer sets the dialog's result (and, for the quick-new name dialog, a typed name). Returns
        ''' the message of each answered dialog, or the proposed name of a name dialog.
        ''' </summary>
        Shared Function Answering(action As Action, ParamArray answers() As Object) As List(Of String)
            Dim seen As New List(Of String), queue As New Queue(Of Object)(answers)
            Using t As New Timer With {.Interval = 100}
                AddHandler t.Tick, Sub()
                                       For Each f In Application.OpenForms.Cast(Of Form).ToList()
                                           If queue.Count = 0 Then Exit For
                                           If f.GetType().Name = "MessageBoxForm" Then
                                               seen.Add(f.Text & "|" & CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                                           ElseIf TypeOf f Is QNName Then
                                               seen.Add(f.Controls.Find("txtName", True)(0).Text)
                                           Else
                                               Continue For
                                           End If
                                           Dim answer = queue.Dequeue()
                                           If TypeOf answer Is String Then f.Controls.Find("txtName", True)(0).Text = CStr(answer) : answer = DialogResult.OK
                                           f.DialogResult = CType(answer, DialogResult) : f.Close()
                                       Next
                                   End Sub
                t.Start()
                action()
            End Using
            Return seen
        End Function
    End Class

    ''' <summary>The caller's export type: a PDF copy of an Inventor file, or another type given.</summary>
    Friend Class PdfCopy
        Inherits dordaTo.Common.Settings.SaveCopyAsBase
        Public Type As dordaTo.Common.Enums.FileType = dordaTo.Common.Enums.FileType.IDW
        Public Ext As String = ".pdf"
        Public Overrides ReadOnly Property SourceApplication As dordaTo.Common.Enums.SourceApplication
            Get
                Return dordaTo.Common.Enums.SourceApplication.Inventor
            End Get
        End Property
        Public Overrides ReadOnly Property FileType As dordaTo.Common.Enums.FileType
            Get
                Return Type
            End Get
        End Property
        Public Overrides ReadOnly Property FileExtention As String
            Get
                Return Ext
            End Get
        End Property
    End Class
End Namespace
