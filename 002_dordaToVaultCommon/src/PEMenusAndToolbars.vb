''' <summary>
''' Handles clicks on the main toolbar's items without taking any action.
''' </summary>
Public Class PEMenusAndToolbars
    Private Sub MainToolbar_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles MainToolbar.ItemClicked
    End Sub
End Class
