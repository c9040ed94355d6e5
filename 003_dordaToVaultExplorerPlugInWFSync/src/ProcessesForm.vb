''' <summary>
''' Fills lstProcesses with the names of running processes when the form is built, skipping any
''' process that ends before its name can be read. Two context-menu items copy the selected name
''' into the pre or post process list of the ScriptForm passed to the constructor. Nothing is added
''' when no entry is selected, and the same name can be added more than once.
''' </summary>
Public Class ProcessesForm
    Private ScriptForm As ScriptForm
    Public Sub New(ByVal _ScriptForm As ScriptForm)
        MyBase.New()
        InitializeComponent()
        Me.ScriptForm = _ScriptForm

        'fill available processes
        Dim theProcesses = System.Diagnostics.Process.GetProcesses()

        If theProcesses IsNot Nothing Then
            For Each proc As System.Diagnostics.Process In theProcesses
                Try
                    lstProcesses.Items.Add(proc.ProcessName)
                Catch ex As InvalidOperationException
                    ' The process ended after the list was taken, so it has no name to show.
                End Try
            Next
        End If


        AddHandler mnuAddToPost.Click,
        Sub()
            If lstProcesses.SelectedItem IsNot Nothing Then
                Me.ScriptForm.lstProcessesPost.Items.Add(lstProcesses.SelectedItem)
            End If
        End Sub

        AddHandler mnuAddToPre.Click,
        Sub()
            If lstProcesses.SelectedItem IsNot Nothing Then
                Me.ScriptForm.lstProcessesPre.Items.Add(lstProcesses.SelectedItem)
            End If
        End Sub
    End Sub
End Class
