Namespace Global.dordaTo.Vault.Common.Tests
    ''' <summary>
    ''' What the list view, property editor and configuration tests share: the vault seed with file
    ''' properties of each kind, and files holding their vault path.
    ''' </summary>
    Friend Class VaultControlsSeed
        Inherits VaultSeed

        Sub New()
            Dim all = {"FILE", "FLDR", "ITEM", "CO", "CUSTENT"}
            V.AddPropertyDefinition(all, "File Name", "Name", isSystem:=True)
            V.AddPropertyDefinition(all, "Category Name", "CategoryName", isSystem:=True)
            V.AddPropertyDefinition(all, "Part Number", "PartNumber", isSystem:=True)
            V.AddPropertyDefinition(all, "Description", "Description", isSystem:=True)
            V.AddPropertyDefinition(all, "Checked", "Checked", Autodesk.Connectivity.WebServices.DataType.Bool, True)
            V.AddPropertyDefinition(all, "Weight", "Weight", Autodesk.Connectivity.WebServices.DataType.Numeric, True)
            V.AddPropertyDefinition(all, "Due", "Due", Autodesk.Connectivity.WebServices.DataType.DateTime, True)
            V.AddPropertyDefinition(all, "Material", "Material", Autodesk.Connectivity.WebServices.DataType.String, True, "Steel", "Wood")
            V.AddPropertyDefinition(all, "Thumbnail", "Thumbnail", Autodesk.Connectivity.WebServices.DataType.Image, True)
            V.AddPropertyDefinition(all, "Drawing", "Drawing", isSystem:=True)
        End Sub

        ''' <summary>Adds a file by vault path ("$/D/A.ipt") with its folders and a part number.</summary>
        Function File(vaultPath As String, Optional partNumber As String = Nothing) As Autodesk.Connectivity.WebServices.File
            Dim f = AddFile(vaultPath, Text.Encoding.UTF8.GetBytes(vaultPath))
            If partNumber IsNot Nothing Then V.SetProperty("FILE", f.Id, "Part Number", partNumber)
            Return f
        End Function

        Shared Function Columns(ParamArray names() As String) As List(Of dordaTo.Common.Settings.Column)
            Return names.Select(Function(n) New dordaTo.Common.Settings.Column With {.Text = n}).ToList()
        End Function

        ''' <summary>A plug-in folder whose path passes PlugInManager's "*:\*" test, holding this test assembly.</summary>
        Function PlugInFolder() As String
            Dim folder = IO.Directory.CreateDirectory(Local("central:", "PlugIns")).FullName
            IO.File.Copy(GetType(VaultControlsSeed).Assembly.Location, IO.Path.Combine(folder, "dordaTo.Tests.dll"))
            Return Local("central:") & "\PlugIns"
        End Function

        ''' <summary>Lets the windows draw and handle their messages for a while.</summary>
        Shared Sub Pump(Optional ms As Integer = 200)
            Dim until = Now.AddMilliseconds(ms)
            Do While Now < until
                Application.DoEvents() : Threading.Thread.Sleep(10)
            Loop
        End Sub
    End Class

    ''' <summary>
    ''' Answers the windows a control opens, as its user would: while an action runs, a timer looks for
    ''' the window of each step in turn and posts the step's act to it (so an act that opens a modal
    ''' window lets the next steps run). The texts of the message boxes answered go to Said.
    ''' </summary>
    Friend Class UiSteps
        Public ReadOnly Said As New List(Of String)

        ''' <summary>Runs the action with the steps; returns how many steps found no window.</summary>
        Function Run(action As Action, ParamArray todo() As Func(Of Form, Action)) As Integer
            Dim steps As New Queue(Of Func(Of Form, Action))(todo)
            Dim posted = False
            Using t As New Timer With {.Interval = 100}
                AddHandler t.Tick, Sub()
                                       If steps.Count = 0 OrElse posted Then Return
                                       For Each f In Application.OpenForms.Cast(Of Form).ToList()
                                           Dim act = If(f.Visible, steps.Peek()(f), Nothing)
                                           If act Is Nothing Then Continue For
                                           steps.Dequeue() : posted = True
                                           f.BeginInvoke(Sub()
                                                             posted = False
                                                             Try
                                                                 act()
                                                             Catch ex As Exception
                                                                 Said.Add(ex.GetType().Name & ": " & ex.Message)
                                                             End Try
                                                         End Sub)
                                           Return
                                       Next
                                   End Sub
                t.Start()
                action()
            End Using
            Return steps.Count
        End Function

        ''' <summary>Closes the next message box with the given answer.</summary>
        Function Answer(result As DialogResult) As Func(Of Form, Action)
            Return Function(f) If(f.GetType().Name <> "MessageBoxForm", Nothing,
                                  Sub()
                                      Said.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f)))
                                      f.DialogResult = result : f.Close()
                                  End Sub)
        End Function

        ''' <summary>Types the text into the next input box and presses OK.</summary>
        Shared Function Type(text As String) As Func(Of Form, Action)
            Return Function(f)
                       Dim box = f.Controls.OfType(Of TextBox)().FirstOrDefault()
                       If box Is Nothing OrElse f.AcceptButton Is Nothing Then Return Nothing
                       Return Sub()
                                  box.Text = text : f.AcceptButton.PerformClick()
                              End Sub
                   End Function
        End Function

        ''' <summary>Acts on the next open window of type T.</summary>
        Shared Function [On](Of T As Form)(act As Action(Of T)) As Func(Of Form, Action)
            Return Function(f) If(TypeOf f Is T, Sub() act(DirectCast(f, T)), Nothing)
        End Function
    End Class
End Namespace
