' A file list view whose items are tagged with VaultEntity objects. It is filled with the files
' that Vault reports as associated with a given file. Its menu and toolbar commands download the
' selected entries to the user's temp folder, then either open one, zip them, or place them on the
' clipboard. All commands go through one click handler that picks an action from the sender's name
' prefix.
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.Drawing
Imports System.Diagnostics
Imports System.Windows.Forms

Imports Autodesk.Connectivity.Explorer.ExtensibilityTools
Imports Autodesk.Connectivity.WebServices
Imports dordaTo.Common.Settings
Imports dordaTo.Vault.Common.Entitys

Namespace Controls.SD
	Public Class SDListView
		Inherits ListView

		Public Sub New(_vaultUtils As Utils, _columns As List(Of Column), _parentCtrl As Control)
			' The entity type is always FILE, with ";" and two False flags passed as the remaining
			' base arguments.
			MyBase.New(_vaultUtils, _columns, Enums.VaultEntityType.FILE, _parentCtrl, ";", False, False)

			' Only items already present in the base menu and flyout at this point get the click
			' handler.
			MainMenu.Items.OfType(Of ToolStripMenuItem)().ToList().
				ForEach(Sub(b As ToolStripMenuItem)
							AddHandler b.Click, AddressOf ContextMenuStripControl_Click
						End Sub)

			MainToolbarActionsFlyOut.DropDownItems.OfType(Of ToolStripMenuItem)().ToList().
				ForEach(Sub(mi As ToolStripMenuItem)
							AddHandler mi.Click, AddressOf ContextMenuStripControl_Click
						End Sub)
		End Sub

#Region "Command Button Functions"
		Private Sub ContextMenuStripControl_Click(ByVal sender As Object, ByVal e As System.EventArgs)

			If NothingSelected() Then
				Return
			End If

			' Cases are tested in order, so the "CopyFilesAndZ" case must stay ahead of
			' "CopyFiles". Any name that starts with "CopyFilesAndZ" also starts with "CopyFiles".
			Select Case True
				Case sender.Name.StartsWith("Open")
					OpenSecDoc(SelectedItems(0))
				Case sender.Name.StartsWith("CopyFilesAndZ")
					Dim files As List(Of String) = DownloadSecDocs()
					If files.Count <> 0 Then
						' The zip is named after the first selected entity. For example, a
						' selection starting with "A.idw" produces Temp\A.idw.zip.
						dordaTo.Common.Misc.ZipFiles(files, IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, DirectCast(SelectedItems(0).Tag, VaultEntity).Ent.Name & ".zip"), True)
					End If
				Case sender.Name.StartsWith("CopyFiles")
					Dim files As New StringCollection
					files.AddRange(DownloadSecDocs().ToArray)
					If files.Count <> 0 Then
						System.Windows.Forms.Clipboard.SetFileDropList(files)
					End If
			End Select
		End Sub
#End Region

		Public Sub AddSecDocsToListView(f As Autodesk.Connectivity.WebServices.File, secDocPropConds As List(Of dordaTo.Common.Settings.PropertyConditionList))
			' An empty condition list is passed as the first condition argument, and the
			' second-list conditions come from the caller.
			Dim secDocs As List(Of Autodesk.Connectivity.WebServices.File) = VaultUtils.GetDesignVizAssoc(f.Id, New List(Of PropertyConditionList), secDocPropConds, True)
			Me.AddItem(secDocs.ToArray, True)
		End Sub

		Public Sub ListView_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
			OpenSecDoc(DirectCast(sender, ListView).SelectedItems(0))
		End Sub

		Private Sub OpenSecDoc(ListItem As ListViewItem, Optional DownloadOnly As Boolean = False)
			Dim FileEntity As VaultEntity = DirectCast(ListItem.Tag, VaultEntity)

			' The file is downloaded into temp, and the returned local path is launched with its
			' associated application.
			Dim file As String = VaultUtils.DownloadFile(FileEntity.Ent, My.Computer.FileSystem.SpecialDirectories.Temp, True, True)
			System.Diagnostics.Process.Start(file)
		End Sub

		Private Function DownloadSecDocs() As List(Of String)
			Dim files As New List(Of String)
			' Paths are collected in selection order and shared by both copy commands.
			For Each it As ListViewItem In Me.SelectedItems()
				Dim FileEntity As VaultEntity = DirectCast(it.Tag, VaultEntity)

				files.Add(VaultUtils.DownloadFile(FileEntity.Ent, My.Computer.FileSystem.SpecialDirectories.Temp, True, True))
			Next

			Return files
		End Function
	End Class
End Namespace
