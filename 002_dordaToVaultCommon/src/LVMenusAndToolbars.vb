Imports Autodesk.Connectivity.Explorer.Extensibility
Imports System.Windows.Forms
Imports dordaTo.Vault.Common.Enums

Public Class LVMenusAndToolbars

    Public Sub New(entType As VaultEntityType)
        InitializeComponent()

        ' this works because both behave very similar
        Dim showFileItems As Boolean = entType = VaultEntityType.File OrElse entType = VaultEntityType.LINK
        MainMenu.Items.
            OfType(Of ToolStripMenuItem).
            ToList.
            ForEach(
                Sub(mi As ToolStripMenuItem)
                    ' Only names with a capital F (Open, Copy and Zip file items) follow showFileItems, so
                    ' renaming an item can change whether it shows.
                    If mi.Name.ToArray.Contains("F"c) Then mi.Visible = showFileItems
                End Sub)
        'the separate buttons
        Actions.Items.
            OfType(Of ToolStripDropDownButton).
            ToList.ForEach(
                    Sub(dropDown As ToolStripDropDownButton)
                        ' Only drop-downs named Standard... are scanned; items named with FILES,
                        ' in any case, follow showFileItems.
                        If dropDown.Name.ToUpper.StartsWith("STANDARD") Then
                            dropDown.DropDownItems.
                                OfType(Of ToolStripMenuItem).
                                ToList.ForEach(
                                    Sub(ti As ToolStripMenuItem)
                                        If ti.Name.ToUpper.Contains("FILES") Then ti.Visible = showFileItems
                                    End Sub)
                    End If
                    End Sub)
    End Sub

End Class
