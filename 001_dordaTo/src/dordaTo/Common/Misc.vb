Option Compare Text

Imports Cadcraft.CLS
Imports System.Windows.Forms
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Net.Mail
Imports System.Net

Namespace dordaTo.Common
    ''' <summary>
    ''' Shared helpers with no fields, so each call depends only on its arguments and on the files,
    ''' processes or controls it touches.
    ''' </summary>
    Public Class Misc
        ''' <summary>
        ''' Turns a byte array into a thumbnail of the given size. Any other object, Nothing or an
        ''' empty array gives Nothing. The leading 32-bit value picks the decoder: one branch reads
        ''' the buffer as a Metafile, the other as an ordinary image.
        ''' </summary>
        Public Shared Function RenderThumbnailToImage(img As Object, width As Integer, height As Integer) As Image
            Dim bytes As Byte() = TryCast(img, Byte())

            If bytes Is Nothing OrElse bytes.Length = 0 Then
                Return Nothing
            End If

            Dim thumbnail As Image = Nothing

            Using stream As MemoryStream = New MemoryStream(bytes), reader As BinaryReader = New BinaryReader(stream)
                ' A leading Int32 of 3 or 14 sends the bytes down the metafile branch; any other
                ' value is decoded as a normal image.
                Dim firstSignature As Integer = 3
                Dim secondSignature As Integer = 14

                ' A buffer shorter than four bytes makes ReadInt32 throw here, outside the Try
                ' below, so that exception reaches the caller.
                Dim signature As Integer = reader.ReadInt32()
                Dim isMetafile As Boolean = signature = firstSignature OrElse signature = secondSignature

                ' A decoding failure in either branch is swallowed, and thumbnail stays Nothing.
                Try

                    If isMetafile Then
                        ' The four Int16 reads skip eight more bytes, so the Metafile starts
                        ' reading at byte 12 of the buffer: 4 for the signature plus 8.
                        reader.ReadInt16()
                        reader.ReadInt16()
                        reader.ReadInt16()
                        reader.ReadInt16()
                        Using meta As Metafile = New Metafile(reader.BaseStream)
                            thumbnail = meta.GetThumbnailImage(width, height, New Image.GetThumbnailImageAbort(AddressOf getThumbnailImageAbort), IntPtr.Zero)
                        End Using
                    Else
                        ' Rewinds past the four bytes ReadInt32 consumed, because FromStream must
                        ' see the image from its first byte.
                        stream.Seek(0, SeekOrigin.Begin)
                        ' The arguments ask FromStream to use embedded color management and to
                        ' skip image data validation.
                        Using preview As Image = Image.FromStream(stream, True, False)
                            thumbnail = preview.GetThumbnailImage(width, height, New Image.GetThumbnailImageAbort(AddressOf getThumbnailImageAbort), IntPtr.Zero)
                        End Using
                    End If

                Catch ex As Exception
                End Try
            End Using

            Return thumbnail
        End Function


        ''' <summary>
        ''' GetThumbnailImage requires an abort callback. Returning False means the thumbnail is
        ''' never cancelled.
        ''' </summary>
        Private Shared Function getThumbnailImageAbort() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Builds one message to every address in email.Adresses, with each path in
        ''' email.Attachements attached, and sends it through the configured SMTP server. An invalid
        ''' address or a missing attachment file throws before anything is sent.
        ''' </summary>
        Public Shared Sub SendEmail(emailServerSettings As dordaTo.Common.Settings.EmailServerSettings, email As dordaTo.Common.Settings.Email)

            ' The attachments are named too, as Mono's MailMessage.Dispose leaves their files open.
            Using EmailMessage As MailMessage = New MailMessage(), EmailAttachments As AttachmentCollection = EmailMessage.Attachments


                For Each emailAdress As dordaTo.Common.Settings.EmailAdress In email.Adresses
                    EmailMessage.[To].Add(New MailAddress(emailAdress.Adress))
                Next

                For Each attachement As String In email.Attachements
                    EmailMessage.Attachments.Add(New Attachment(attachement))
                Next

                ' The sender address is the SMTP login name, so ServerUserName must be a valid
                ' mail address or MailAddress throws.
                EmailMessage.From = New MailAddress(emailServerSettings.ServerUserName)
                EmailMessage.Subject = email.Subject
                ' The body always starts with a line break before the caller's text.
                EmailMessage.Body = Environment.NewLine & email.Body
                ' The client is disposed after Send. The timeout set below is 30000 ms, so the
                ' send fails after 30 seconds without an answer.
                Using mySmtpClient As SmtpClient = New SmtpClient(emailServerSettings.ServerName)

                    ' Set Smtp UseDefaultCredentials to false to use custom credentials 
                    ' or use Smtp client default credentials
                    mySmtpClient.UseDefaultCredentials = False

                    ' Set your credentials 
                    mySmtpClient.Credentials = New NetworkCredential(emailServerSettings.ServerUserName, emailServerSettings.ServerPassword)

                    ' Assign SSL
                    mySmtpClient.EnableSsl = emailServerSettings.ServerEnableSSL

                    ' Add port to Smtp Client
                    mySmtpClient.Port = emailServerSettings.ServerPort

                    ' Set Time-Out
                    mySmtpClient.Timeout = 30000

                    ' Send
                    mySmtpClient.Send(EmailMessage)
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Starts the reader executable with its /t switch, which prints the file to the named
        ''' printer. The method returns once the reader's window has been asked to close and does
        ''' not wait for printing to finish.
        ''' </summary>
        Public Shared Sub PrintPDF(fileFullName As String, printerName As String)

            Dim printPDFProcess As New Process()

            ' Both values are quoted so that spaces survive. For example, C:\a b.pdf and printer P
            ' give: /t "C:\a b.pdf" "P".
            Dim printArguments As String = "/t " & ControlChars.Quote & fileFullName & ControlChars.Quote & " " & ControlChars.Quote & printerName & ControlChars.Quote
            Dim automaticallyPrint As New ProcessStartInfo("AcroRd32.exe", printArguments)

            printPDFProcess.StartInfo = automaticallyPrint
            printPDFProcess.Start()

            ' Hide your application from ever being seen
            printPDFProcess.WaitForInputIdle()
            ' WaitForInputIdle above blocks until the process is ready for input; only then is its
            ' main window asked to close.
            printPDFProcess.CloseMainWindow()

        End Sub

        ''' <summary>
        ''' Returns the ImageList index of the icon for FileName's extension, using the extension
        ''' text (for example ".pdf") as the image key. The first call for an extension extracts the
        ''' icon and adds it to the list; later calls reuse it.
        ''' </summary>
        Public Shared Function GetIconIndex(ByRef imgList As ImageList, FileName As String) As Integer
            Try
                Dim ext As String = Path.GetExtension(FileName)

                If imgList.Images.Keys.Contains(ext) Then
                    Return imgList.Images.IndexOfKey(ext)
                Else
                    ' ExtractAssociatedIcon needs an existing file. An empty file named temp plus
                    ' the extension is created in the TEMP folder, so the icon returned is the one
                    ' the shell associates with that extension.
                    Dim tempFilePath As String = Path.Combine(Environment.GetEnvironmentVariable("TEMP"), "temp" & ext)
                    If Not File.Exists(tempFilePath) Then
                        File.Create(tempFilePath).Dispose()
                    End If
                    If Not imgList.Images.Keys.Contains(ext) Then
                        imgList.Images.Add(ext, Drawing.Icon.ExtractAssociatedIcon(tempFilePath))
                        Return imgList.Images.IndexOfKey(ext)
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Same temp-file technique as GetIconIndex, but it returns the icon directly without
        ''' caching it.
        ''' </summary>
        Public Shared Function GetIconFromFile(FullFileName As String) As Icon
            Try
                Dim ext As String = Path.GetExtension(FullFileName)

                Dim tempFilePath As String = Path.Combine(Environment.GetEnvironmentVariable("TEMP"), "temp" & ext)
                If Not File.Exists(tempFilePath) Then
                    File.Create(tempFilePath).Dispose()
                End If

                Return Drawing.Icon.ExtractAssociatedIcon(tempFilePath)

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Validates the current license and allows the user to update it
        ''' </summary>
        ''' <param name="ProductName"></param>
        ''' <param name="ProductKey"></param>
        ''' <param name="ProductDescription"></param>
        ''' <returns></returns>
        Public Shared Function ValidateLicense(ProductName As String, ProductKey As String, ProductDescription As String) As Boolean
            ' Each call unregisters the product and registers it again with the given key and
            ' description before validating. So the key passed in is the one that gets checked.
            Protect.UnRegisterProduct(ProductName)
            Protect.RegisterProduct(ProductName, ProductKey, ProductDescription, False)

            ' With a single ValidResult argument, this resolves to the private overload that maps
            ' the result to a Boolean.
            If Not ValidateLicense(Protect.Validate(ProductName)) Then
                MsgBox("No valid license for " & ProductName & " present, please register your product and then restart", MsgBoxStyle.Information)

                ' The caller gets the result of one more validation, made after the license dialog
                ' has been shown.
                Return RegisterLicense(ProductName)
            Else

                Return True
            End If

        End Function

        ''' <summary>
        ''' Shows the license information dialog, then validates again once. No retry loop follows.
        ''' </summary>
        Private Shared Function RegisterLicense(ProductName As String) As Boolean
            Protect.ShowLicenseInfo()
            Return ValidateLicense(Protect.Validate(ProductName))
        End Function

        ''' <summary>
        ''' Full, Pro and Std count as valid; every other result returns False.
        ''' </summary>
        Private Shared Function ValidateLicense(result As Cadcraft.CLS.Code.ValidResult) As Boolean

            Select Case result
                Case Cadcraft.CLS.Code.ValidResult.Full
                    Return True
                Case Cadcraft.CLS.Code.ValidResult.Pro
                    Return True
                Case Cadcraft.CLS.Code.ValidResult.Std
                    Return True

            End Select

            Return False

        End Function

        ''' <summary>
        ''' Does nothing when the file is absent. The attributes are reset to Normal first, because
        ''' File.Delete refuses read-only files.
        ''' </summary>
        Public Shared Sub DeleteFile(PhysicalFileFullName As String)
            Try
                If File.Exists(PhysicalFileFullName) Then
                    'Set target file to read write
                    File.SetAttributes(PhysicalFileFullName, FileAttributes.Normal)
                    File.Delete(PhysicalFileFullName)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        Public Shared Sub MoveFileToTargetFolder(SourceFile As String, TargetFile As String)
            Try

                ' Under Option Compare Text this comparison ignores case. Returning here keeps
                ' DeleteFile below from deleting the source itself.
                If SourceFile = TargetFile Then Return
                ' This will override the file in target if it exists
                If Not Directory.Exists(Path.GetDirectoryName(TargetFile)) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(TargetFile))
                End If
                ' Clears any existing target first, since File.Move fails when the destination
                ' exists.
                DeleteFile(TargetFile)
                File.SetAttributes(SourceFile, FileAttributes.Normal)

                ' This will move the file from source to target 
                File.Move(SourceFile, TargetFile)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Normalizes the path in place, so the caller's variable receives the cleaned value, and
        ''' then creates the folder if it is missing.
        ''' </summary>
        Public Shared Sub CreateDir(ByRef DirToCreate As String)
            Try
                DirToCreate = DirToCreate.Replace("$", "")
                DirToCreate = DirToCreate.Replace("/", "\")
                DirToCreate = DirToCreate.Replace("\\\", "\")
                ' A leading double backslash is kept. For example, //srv/share$/x becomes
                ' \\srv\share\x, while C:\\a\\\b becomes C:\a\b.
                DirToCreate = If(DirToCreate.StartsWith("\\"), "\", "") & DirToCreate.Replace("\\", "\")

                If Not Directory.Exists(DirToCreate) Then Directory.CreateDirectory(DirToCreate)

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Lets the current user request be proceded
        ''' </summary>
        ''' <param name="PauseInSeconds"></param>
        Public Shared Sub ProcessUserequests(PauseInSeconds As Long)
            ' The parameter is reused to hold ticks: 2 seconds becomes 20,000,000 ticks.
            PauseInSeconds = PauseInSeconds * TimeSpan.TicksPerSecond
            Dim currentTicks As Long = Now.Ticks

            ' A busy wait that keeps the UI pumping messages. A pause of zero or less exits before
            ' any DoEvents call.
            Do Until Now.Ticks >= PauseInSeconds + currentTicks
                Application.DoEvents()
            Loop
        End Sub

        ''' <summary>
        ''' Kills every running process whose name matches. The first failure stops the loop and is
        ''' rethrown with the process name added.
        ''' </summary>
        Public Shared Sub ProcessKillAll(processName As String)
            Try

                Dim processesByName() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessesByName(processName)

                If processesByName IsNot Nothing Then
                    For Each Proc As System.Diagnostics.Process In processesByName

                        Proc.Kill()

                    Next
                End If

            Catch ex As Exception
                Throw New Exception("Failed kill process all: " & processName & " " & ex.Message)
            End Try
        End Sub


        ''' <summary>
        ''' Checks value against the condition using case-insensitive Contains, EndsWith, Equals or
        ''' StartsWith.
        ''' </summary>
        Public Shared Function ValidateCondition(value As String, pCond As dordaTo.Common.Settings.PropertyCondition) As Boolean
            Try

                ' A Nothing value matches only when the condition's own value is empty or blank.
                If value Is Nothing Then

                    If String.IsNullOrEmpty(pCond.Value) OrElse String.IsNullOrWhiteSpace(pCond.Value) Then
                        Return True
                    Else
                        Return False
                    End If

                End If

                ' An operator not listed here returns False.
                Select Case pCond.ConditionOperator
                    Case Enums.ConditionOperator.Contains
                        Return value.ToUpper.Contains(pCond.Value.ToUpper)

                    Case Enums.ConditionOperator.EndsWith
                        Return value.ToUpper.EndsWith(pCond.Value.ToUpper)

                    Case Enums.ConditionOperator.Equals
                        Return value.ToUpper = pCond.Value.ToUpper

                    Case Enums.ConditionOperator.StartsWith
                        Return value.ToUpper.StartsWith(pCond.Value.ToUpper)

                    Case Else
                        Return False
                End Select
            Catch
                ' Any exception, such as pCond.Value being Nothing while value is not, makes the
                ' condition fail instead of propagating.
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Zip files into package
        ''' </summary>
        ''' <param name="filesToCompress"></param>
        ''' <param name="outFileFullName">Package full name</param>
        ''' <param name="addToClipboard">indicates if the zip file should be added to the clipboard ready for pasting</param>
        ''' <remarks></remarks>
        Public Shared Sub ZipFiles(filesToCompress As List(Of String), ByVal outFileFullName As String, ByVal addToClipboard As Boolean)
            ' Any failure is rethrown as a new exception whose text starts with "Failed zip:".
            Try

                ' Delete spool file before creating new one
                DeleteFile(outFileFullName)
                ' Create or open a package with sufficient access and create a part in the package
                Using zipPackage As Packaging.Package = Packaging.Package.Open(outFileFullName, FileMode.OpenOrCreate, FileAccess.ReadWrite)

                    ' Each file becomes a part named after its file name with spaces replaced by
                    ' underscores. For example, "my file.pdf" becomes /my_file.pdf.
                    For Each fileToCompress As String In filesToCompress
                        ' Create the URI to specify the part to create (the name of the file in the package)
                        Dim relPath As String = "/" & Path.GetFileName(fileToCompress).Replace(" ", "_").Replace("  ", "_")
                        Dim zipURI As New Uri(relPath, UriKind.Relative)

                        ' Determine the MIME type of the part to create
                        Dim contentType As String = System.Net.Mime.MediaTypeNames.Application.Zip

                        ' Create the part to add to the Package, unless a part with the same name already exists
                        If Not zipPackage.PartExists(zipURI) Then
                            ' Files that map to a part name already present are skipped, so only
                            ' the first of them is stored.
                            Dim zipPackagePart As Packaging.PackagePart = zipPackage.CreatePart(zipURI, contentType, Packaging.CompressionOption.Normal)

                            ' Copy into package
                            Dim bytes As Byte() = File.ReadAllBytes(fileToCompress)
                            ' The whole file is read into memory and written to the part in one
                            ' call.
                            zipPackagePart.GetStream().Write(bytes, 0, bytes.Length)
                        End If
                    Next
                End Using

                ' Add to clipboard
                If addToClipboard Then
                    ' Runs after the Using block has closed the package, so the clipboard points
                    ' at a finished file.
                    AddFilesToClipboard({outFileFullName})
                End If

            Catch ex As Exception

                Throw New Exception("Failed zip: " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Puts the paths on the clipboard as a file drop list, so a paste in a file window copies
        ''' those files. The Clipboard class must be called from an STA thread.
        ''' </summary>
        Public Shared Sub AddFilesToClipboard(filesToAdd As String())
            Dim fileList As New Specialized.StringCollection()
            fileList.AddRange(filesToAdd)
            Clipboard.SetFileDropList(fileList)
        End Sub

    End Class


End Namespace
