' Test collections run one after another: under Mono all threads share one X11 driver, the
' clipboard and Application.OpenForms, and WinForms tests run side by side hang or answer each
' other's dialogs.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Namespace Global.dordaTo.Common.Tests
    ''' <summary>What the 001 tests share: answering dialogs, a fresh folder, a mail receiver.</summary>
    Friend Module Helpers
        ''' <summary>
        ''' Runs action while a timer answers each message box it shows (on this thread) with result,
        ''' as its user would; returns how many were answered.
        ''' </summary>
        Function Answering(action As Action, Optional result As DialogResult = DialogResult.OK) As Integer
            Dim answered = 0
            Using t As New Timer With {.Interval = 100}
                AddHandler t.Tick, Sub()
                                       For Each f In Application.OpenForms.Cast(Of Form).ToList()
                                           If f.GetType().Name = "MessageBoxForm" AndAlso Not f.InvokeRequired Then f.DialogResult = result : f.Close() : answered += 1
                                       Next
                                   End Sub
                t.Start()
                action()
            End Using
            Return answered
        End Function

        Function NewFolder() As String
            Return IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "t001", Guid.NewGuid().ToString("N"))).FullName
        End Function

        ''' <summary>
        ''' Takes one SMTP session on the listener and returns the lines the client sent. (netDumbster
        ''' 3.1.1 drops every message with an attachment under Mono: it reads Attachment.ContentId,
        ''' which Mono leaves Nothing.)
        ''' </summary>
        Function ReceiveMail(listener As Net.Sockets.TcpListener) As Task(Of List(Of String))
            Return Task.Run(Function()
                                Dim received As New List(Of String), inData = False
                                Using client = listener.AcceptTcpClient(), reader As New IO.StreamReader(client.GetStream()),
                                      writer As New IO.StreamWriter(client.GetStream()) With {.AutoFlush = True, .NewLine = vbCrLf}
                                    writer.WriteLine("220 ready")
                                    Dim line = reader.ReadLine()
                                    Do Until line Is Nothing OrElse line = "QUIT"
                                        received.Add(line)
                                        If inData Then
                                            If line = "." Then inData = False : writer.WriteLine("250 queued")
                                        Else
                                            inData = line = "DATA"
                                            writer.WriteLine(If(inData, "354 go on", "250 OK"))
                                        End If
                                        line = reader.ReadLine()
                                    Loop
                                    writer.WriteLine("221 bye")
                                End Using
                                Return received
                            End Function)
        End Function

        ''' <summary>Sets how this process and the processes it starts take SIGTERM.</summary>
        Declare Function signal Lib "libc" (signum As Integer, handler As IntPtr) As IntPtr
    End Module
End Namespace
