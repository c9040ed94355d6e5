' Edits the pre- and post-script settings of a sync setting: each script's Vault path, its
' timeout, and the names of processes to kill on timeout. The constructor loads the current values
' into the controls and wires the events. Path and timeout edits are written into Settings
' immediately, while the two process lists are copied back only when the form closes. Script paths
' come from a Vault file picker, and process names are added through a separate processes form
' docked to this form's right edge.
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Settings
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Results

Public Class ScriptForm

#Region "Variables"
    ''' <summary>
    ''' The setting object edited by this form; the handlers below write into it, so it holds the
    ''' edited values once the form has closed.
    ''' </summary>
    Public Settings As SyncSetting = Nothing
    Dim VaultUtils As Common.Utils = Nothing
#End Region

    ''' <summary>
    ''' The utilities supply the Vault connection used by the file picker and by the document
    ''' service lookups.
    ''' </summary>
    Sub New(ByVal _vltUtils As Common.Utils, ByRef _syncSetts As SyncSetting)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Settings = _syncSetts
        VaultUtils = _vltUtils

        ' fill in the form with the current values
        txtScriptPre.Text = Settings.ScriptPre.Path
        ' NumericUpDown throws if the stored timeout lies outside the control's Minimum and
        ' Maximum, so saved timeouts must fit that range.
        numScriptTimeoutPre.Value = CDec(Settings.ScriptPre.TimeOut)
        txtScriptPost.Text = Settings.ScriptPost.Path
        numScriptTimeoutPost.Value = CDec(Settings.ScriptPost.TimeOut)

#Region "Script Changes"
        ' Handlers are attached only after the controls are filled, so loading the stored values
        ' does not trigger any write-backs.
        AddHandler txtScriptPre.TextChanged, AddressOf ScriptPreChanged
        AddHandler txtScriptPost.TextChanged, AddressOf ScriptPostChanged

        AddHandler numScriptTimeoutPre.ValueChanged, AddressOf TimeoutPreChanged
        AddHandler numScriptTimeoutPost.ValueChanged, AddressOf TimeoutPostChanged
#End Region

        ' Add Any Pre Processes to the List Box
        For Each proc As Process In _syncSetts.ScriptPre.TimeOutKillProcesses
            ' List items are plain name strings; FormClose turns them back into Process objects
            ' with that Name.
            lstProcessesPre.Items.Add(proc.Name)
        Next

        ' Add Any Post Processes to the List Box 
        For Each proc As Process In _syncSetts.ScriptPost.TimeOutKillProcesses
            lstProcessesPost.Items.Add(proc.Name)
        Next

#Region "Process Addition Removal"
        AddHandler cmdRemoveProcessPre.Click, AddressOf RemoveProcessPreSelected
        AddHandler cmdRemoveProcessPost.Click, AddressOf RemoveProcessPostSelected

        ' Removes the selected entry and does nothing when no entry is selected.
        Dim RemoveProcessSelection = Sub(_lstBox As System.Windows.Forms.ListBox)
                                         If _lstBox.SelectedItem IsNot Nothing Then
                                             _lstBox.Items.Remove(_lstBox.SelectedItem)
                                         End If
                                     End Sub
        AddHandler cmdAddProcessPre.Click, Sub() AddProcess(lstProcessesPre)
        AddHandler cmdRemoveProcessPre.Click, Sub() RemoveProcessSelection(lstProcessesPre)
        AddHandler cmdAddProcessPost.Click, Sub() AddProcess(lstProcessesPost)
        AddHandler cmdRemoveProcessPost.Click, Sub() RemoveProcessSelection(lstProcessesPost)
#End Region

#Region "Script Browse Load"
        ' Lets the user pick one Vault file and writes its full Vault path into the given text
        ' box; a cancelled dialog or an empty selection leaves the text unchanged.
        Dim ScriptSelection = Sub(txtBox As System.Windows.Forms.TextBox)
                                  ' Some Settings for the Dialog
                                  Dim selection = New SelectEntitySettings
                                  ' The persistence key lets the Vault selection dialog keep its
                                  ' state between openings.
                                  selection.PersistenceKey = "CC_WFSync"
                                  selection.MultipleSelect = False
                                  selection.ActionableEntityClassIds.Add("FILE")
                                  Dim res = Autodesk.DataManagement.Client.Framework.Vault.Forms.Library.SelectEntity(VaultUtils.Connection, selection)
                                  ' Processes pending window messages so the form repaints after
                                  ' the modal dialog closes and before the web service calls run.
                                  System.Windows.Forms.Application.DoEvents()
                                  If Not res Is Nothing Then
                                      If res.SelectedEntities.Any() Then
                                          Dim sel_file = res.SelectedEntities.First()
                                          ' The entity's iteration id is used as the file id to
                                          ' fetch the file record with its folder id.
                                          Dim file As Autodesk.Connectivity.WebServices.File = VaultUtils.Connection.WebServiceManager.DocumentService.GetFileById(sel_file.EntityIterationId)
                                          ' The path joins the folder's full name and the file
                                          ' name with a slash, so folder $/Tools and file Run.ps1
                                          ' give $/Tools/Run.ps1.
                                          txtBox.Text = VaultUtils.Connection.WebServiceManager.DocumentService.GetFolderById(file.FolderId).FullName + "/" + file.Name
                                      End If
                                  End If
                              End Sub
        AddHandler cmdBrowsePre.Click, Sub() ScriptSelection(txtScriptPre)
        AddHandler cmdBrowsePost.Click, Sub() ScriptSelection(txtScriptPost)
#End Region

#Region "Form Closing"
        ' The process lists are persisted only in this handler, so edits to them reach Settings
        ' only when the form closes.
        AddHandler Me.FormClosing, AddressOf FormClose
#End Region

    End Sub

#Region "Script Changes"
    Private Sub ScriptPreChanged()
        Settings.ScriptPre.Path = txtScriptPre.Text
    End Sub

    Private Sub ScriptPostChanged()
        Settings.ScriptPost.Path = txtScriptPost.Text
    End Sub

    Private Sub TimeoutPreChanged()
        ' CInt rounds the Decimal to the nearest integer and sends halves to the even value, so
        ' 2.5 becomes 2.
        Settings.ScriptPre.TimeOut = CInt(Me.numScriptTimeoutPre.Value)
    End Sub

    Private Sub TimeoutPostChanged()
        Settings.ScriptPost.TimeOut = CInt(Me.numScriptTimeoutPost.Value)
    End Sub


    ''' <summary>
    ''' Removes only the first selected item and returns early when nothing is selected.
    ''' </summary>
    Private Sub RemoveProcessPreSelected()
        If lstProcessesPre.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        lstProcessesPre.Items.Remove(lstProcessesPre.SelectedItems(0))
    End Sub

    Private Sub RemoveProcessPostSelected()
        If lstProcessesPost.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        lstProcessesPost.Items.Remove(lstProcessesPost.SelectedItems(0))
    End Sub

    Private Sub AddProcess(ByVal _lstBox As ListBox)
        Dim frmProcesses As New ProcessesForm(Me)
        frmProcesses.StartPosition = FormStartPosition.Manual
        frmProcesses.Height = Me.Height
        ' Opens the processes form beside this one: with this form at (100, 50) and 400 wide, it
        ' appears at (500, 50) with the same height.
        frmProcesses.Location = New Point(Me.Location.X + Me.Width, Me.Location.Y)
        ' Keeps the processes form docked to the right edge of this form while it moves, until it
        ' closes.
        Dim dockProcesses As EventHandler = Sub() frmProcesses.Location = New Point(Me.Location.X + Me.Width, Me.Location.Y)
        AddHandler Me.Move, dockProcesses
        ' Unhooks the Move handler once the processes form closes, so moving this form no longer
        ' repositions a closed window.
        AddHandler frmProcesses.FormClosed, Sub() RemoveHandler Me.Move, dockProcesses
        ' Shown modeless with this form as owner, so both forms stay usable and the processes form
        ' stays above this one.
        frmProcesses.Show(Me)
    End Sub
#End Region

#Region "Load Script Paths"
    ''' <summary>
    ''' Performs the same Vault file selection as the constructor's ScriptSelection and fills the
    ''' given text box with the folder path and file name.
    ''' </summary>
    Private Sub SelectScript(ByVal txtBox As System.Windows.Forms.TextBox)
        ' Some Settings for the Dialog
        Dim selection = New SelectEntitySettings
        selection.PersistenceKey = "CC_WFSync"
        selection.MultipleSelect = False
        selection.ActionableEntityClassIds.Add("FILE")
        Dim res = Autodesk.DataManagement.Client.Framework.Vault.Forms.Library.SelectEntity(VaultUtils.Connection, selection)
        System.Windows.Forms.Application.DoEvents()
        If Not res Is Nothing Then
            If res.SelectedEntities.Any() Then
                Dim sel_file = res.SelectedEntities.First()
                Dim file As Autodesk.Connectivity.WebServices.File = VaultUtils.Connection.WebServiceManager.DocumentService.GetFileById(sel_file.EntityIterationId)
                txtBox.Text = VaultUtils.Connection.WebServiceManager.DocumentService.GetFolderById(file.FolderId).FullName + "/" + file.Name
            End If
        End If
    End Sub

#End Region

#Region "Form Closing"
    ''' <summary>
    ''' Just synchronizes all Processes in Listboxes with one datatype
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FormClose()
        'Save the preprocesses again
        Settings.ScriptPre.TimeOutKillProcesses.Clear()

        ' Clearing first makes the stored list mirror the list box exactly, so repeated open and
        ' close cycles do not duplicate entries, and an empty list box leaves an empty list.
        For Each _proc In lstProcessesPre.Items
            Settings.ScriptPre.TimeOutKillProcesses.Add(New Process() With {.Name = _proc})
        Next

        'Save the post processes again
        Settings.ScriptPost.TimeOutKillProcesses.Clear()

        For Each _proc In lstProcessesPost.Items
            Settings.ScriptPost.TimeOutKillProcesses.Add(New Process() With {.Name = _proc})
        Next

    End Sub

#End Region

End Class
