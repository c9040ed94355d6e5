' Builds a tab control from tab settings, one page per configured tab, each page holding a list
' view for its entity type and columns. The constructor creates the pages and then loads plug-ins
' from a DLL path, handing each plug-in the control in Activate. CreateTabForm wraps a control in
' a form; by default this is a fresh control built from the same settings, context and paths. A
' flag guards plug-in loading so it runs at most once per instance.
Imports dordaTo.Common
Imports dordaTo.Vault.Common.Settings
Imports Autodesk.DataManagement.Client.Framework.Forms.Library

Namespace Controls

    Public Class TabPage
        Inherits System.Windows.Forms.TabPage

        Public EntityType As Enums.VaultEntityType
        Public ParentTabControl As TabControl
        Public ListView As ListView

        Public Sub New(_TabControl As TabControl, _tab As Settings.Tab)
            ParentTabControl = _TabControl
            Name = _tab.Name
            Text = _tab.Name
            EntityType = _tab.EntityType
            ' The list view takes the shared Utils from the parent control, so ParentTabControl
            ' must be set before this line.
            ListView = New ListView(ParentTabControl.VaultUtils, _tab.Columns, EntityType, Me, ";", True, False)
            Controls.Add(ListView)
        End Sub
    End Class

    Public Class TabControl
        Inherits System.Windows.Forms.TabControl

        Public PlugIns As New List(Of Object)
        Public PlugInsLoaded As Boolean = False
        Public PlugInDllLocalPath As String = String.Empty
        Public PlugInConfigFileCentralPath As String = String.Empty

        Public Tabs As New List(Of Tab)
        Public ca As Settings.TabControl
        Public VaultUtils As Utils
        Public Context As Autodesk.Connectivity.Explorer.Extensibility.ICommandContext = Nothing

        Public Sub New(vltUtils As Utils, _tabControl As Settings.TabControl, _
                       ctrlSize As Size, _plugInDllLocalPath As String, _PlugInConfigFileCentralPath As String, _
                       Optional _Context As Autodesk.Connectivity.Explorer.Extensibility.ICommandContext = Nothing)

            VaultUtils = vltUtils
            Context = _Context
            Tabs = _tabControl.Tabs
            ca = _tabControl
            Name = _tabControl.Name
            PlugInDllLocalPath = _plugInDllLocalPath
            PlugInConfigFileCentralPath = _PlugInConfigFileCentralPath
            Size = ctrlSize
            Location = New Point(0, 0)
            Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

            For Each t As Tab In Tabs
                ' Pages are added in the order of the settings list, before LoadPlugins runs, so
                ' plug-ins receive a control that already holds every page.
                TabPages.Add(New TabPage(Me, t))
            Next

            LoadPlugins()
        End Sub

        Public Function CreateTabForm(Optional frm As Form = Nothing, Optional TabCtrl As TabControl = Nothing) As Form
            Try

                If frm Is Nothing Then
                    Dim newForm As New Form
                    ' The form is 8 pixels wider and 27 taller than this control; for example,
                    ' 800x600 becomes 808x627.
                    newForm.Size = New Size(Size.Width + 8, Size.Height + 27)
                    newForm.StartPosition = FormStartPosition.CenterScreen
                    frm = newForm
                End If

                If TabCtrl Is Nothing Then
                    ' The new control is a separate instance sized to the form and docked to fill
                    ' it; it loads its own plug-ins in its constructor.
                    TabCtrl = New TabControl(VaultUtils, ca, frm.Size, PlugInDllLocalPath, PlugInConfigFileCentralPath, Context)
                    TabCtrl.Dock = DockStyle.Fill
                End If

                frm.Controls.Add(TabCtrl)
                Return frm

            Catch ex As Exception

                Call ShowError(ex, ToString())
                ' On failure the error is shown and Nothing is returned, so callers must check the
                ' result before using the form.
                Return Nothing

            End Try
        End Function

        Private Sub LoadPlugins()
            If Not PlugInsLoaded Then
                ' Only a Nothing path skips loading; the default String.Empty still reaches
                ' GetPlugIns.
                If PlugInDllLocalPath IsNot Nothing Then
                    PlugIns = PlugInManager.GetPlugIns(PlugInDllLocalPath, "IiToolsVaultExplorerTabControlListViewPlugIn", "dordaTo.Vault.Common.Controls")
                    ' The typed loop variable casts each loaded object, so one that does not
                    ' implement the interface throws InvalidCastException.
                    For Each plugin As IiToolsVaultExplorerTabControlListViewPlugIn In PlugIns
                        plugin.Activate(Me)
                    Next
                    PlugInsLoaded = True
                End If
            End If
        End Sub

        Private Sub UnloadPlugIns()
            For Each plugin As IiToolsVaultExplorerTabControlListViewPlugIn In PlugIns
                plugin.DeActivate()
            Next
            ' PlugInsLoaded stays True after clearing, so LoadPlugins will not load plug-ins again
            ' on this instance.
            PlugIns.Clear()
        End Sub

        Public Interface IiToolsVaultExplorerTabControlListViewPlugIn

            Sub Activate(ByRef TabCtrl As TabControl)
            Sub DeActivate()

        End Interface
    End Class

End Namespace
