' Extends the WinForms list view to show Vault entities as rows, with one column per configured
' property, and to act on the selected rows. The constructor places the list under a toolbar in
' the parent control. It maps each configured column to a property definition by display name and
' records those definition IDs in pDefIDsColumns in column order. AddItem and AddRow then fetch
' property values for those IDs from the property service and build one row per entity. Each row
' is tagged with its VaultEntity so menu and toolbar actions can open, download, copy, zip or
' delete it. Clicking a column header re-sorts the rows by that column's text.
Option Compare Text
Option Explicit On
Option Infer Off

Imports System.Drawing
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault

Namespace Controls

    ''' <summary>
    ''' Rows are built in AddRow. Each row's Tag holds its VaultEntity and each column header's Tag
    ''' holds its PropDef, and most methods below rely on both.
    ''' </summary>
    Public Class ListView
        Inherits System.Windows.Forms.ListView

        ''' <summary>
        ''' Guards AddHandlers so the menu and toolbar handlers are wired once per instance.
        ''' </summary>
        Private HandlersAdded As Boolean = False

        ''' <summary>
        ''' Entity type passed as the type name to every PropertyService.GetProperties call here,
        ''' and used to pick property definitions and menus.
        ''' </summary>
        Public EntType As Enums.VaultEntityType

        Private MenuAndToolbar As LVMenusAndToolbars

        Public MainMenu As ContextMenuStrip
        Public MainToolbar As ToolStrip
        Public MainToolbarActionsFlyOut As ToolStripDropDownButton

        Public VaultUtils As Utils
        ''' <summary>
        ''' Separator written after every header and cell when rows are copied as text; defaults to
        ''' a semicolon.
        ''' </summary>
        Public DataDelimiter As String

        ''' <summary>
        ''' When set, AddRow drops files and folders whose lifecycle Consume flag is false; other
        ''' entity types are not filtered.
        ''' </summary>
        Public ShowReleasedEntitysOnly As Boolean

#Region "Constructors"
        ''' <summary>
        ''' Any exception, for example a column with no matching property definition, is shown in a
        ''' message box, and the control is left only partly built.
        ''' </summary>
        Public Sub New(_vaultUtils As Utils, _columns As List(Of dordaTo.Common.Settings.Column), _entType As Enums.VaultEntityType, _parentCtrl As Control, _
                       Optional _dataDelimiter As String = ";", Optional addStandardHandlers As Boolean = True, Optional _ShowReleasedEntitysOnly As Boolean = False)
            Try
                ShowReleasedEntitysOnly = _ShowReleasedEntitysOnly
                VaultUtils = _vaultUtils
                EntType = _entType
                DataDelimiter = _dataDelimiter

                '--- Set the location limits, edit here if the number of controls in the form changes, I could automate this but decided not to
                Me.Width = _parentCtrl.Width
                ' The list fills the parent below a 28-pixel band kept for the toolbar, which is
                ' placed at y = 2. A 400-pixel-high parent gives a 372-pixel list at y = 28.
                Me.Height = _parentCtrl.Height - 28
                Me.Location = New Point(0, 28)

                Me.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right

                Me.SmallImageList = New ImageList    '--- Set up the thumbnail image list
                Me.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
                Me.FullRowSelect = True
                Me.HideSelection = False

                Me.Margin = New Padding(3, 3, 3, 3)
                Me.View = System.Windows.Forms.View.Details

                MenuAndToolbar = New LVMenusAndToolbars(EntType)
                MenuAndToolbar.Actions.Location = New Point(0, 2)

                MainToolbar = MenuAndToolbar.Actions
                ' The toolbar is added to the parent, not to this list; the list itself is not
                ' added to the parent here.
                _parentCtrl.Controls.Add(MainToolbar)

                MainMenu = MenuAndToolbar.MainMenu
                ' ListView_MouseUp enables or disables this menu on every mouse-up.
                Me.ContextMenuStrip = MainMenu

                MainToolbarActionsFlyOut = MenuAndToolbar.StandardFlyOut

                '--- set the column headers
                For Each col As dordaTo.Common.Settings.Column In _columns
                    ' New headers start with ascending True, so the first click on a header flips
                    ' it to False and sorts descending.
                    Dim ch As ColHeader = New ColHeader(col.Text, col.Width, System.Windows.Forms.HorizontalAlignment.Left, True)
                    ' Under Option Compare Text the display-name match is case-insensitive. First
                    ' throws when no definition matches, and the Catch turns that into a message
                    ' box.
                    Dim pDef As PropDef = (From pd As PropDef In VaultUtils(EntType) Where pd.DispName = col.Text Select pd).First
                    ' The ID list is built in the same order as Columns, so the batch property
                    ' request in AddItem asks for every column's value.
                    pDefIDsColumns.Add(pDef.Id)
                    ' AddRow reads this Tag to match each column to its property value.
                    ch.Tag = pDef
                    Me.Columns.Add(ch)
                Next
                If HandlersAdded = False Then
                    '--- If we derive the class and add our own event handlers then they need to call us with the addStandardHandler param set to false
                    AddHandlers(addStandardHandlers)
                    HandlersAdded = True
                End If

            Catch ex As Exception
                MsgBox(ex.Message, vbCritical, "")
            End Try
        End Sub
#End Region

        ''' <summary>
        ''' Wraps each item with the clicked column index and sorts the wrappers. It then clears the
        ''' list and re-adds the items in sorted order between BeginUpdate and EndUpdate, so the
        ''' list repaints once.
        ''' </summary>
        Private Sub ListViewAllFiles_ColumnClick(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.ColumnClickEventArgs) _
            Handles Me.ColumnClick

            Dim lvw As System.Windows.Forms.ListView = CType(sender, System.Windows.Forms.ListView)
            Dim clickedCol As ListView.ColHeader = CType(lvw.Columns(e.Column), ListView.ColHeader)
            ' The flag lives on the header, so each column remembers its own direction and
            ' successive clicks alternate it.
            clickedCol.ascending = Not (clickedCol.ascending)
            Dim numItems As Integer = lvw.Items.Count()

            lvw.BeginUpdate()

            Dim SortArray As ArrayList = New ArrayList()
            Dim i As Integer
            For i = 0 To numItems - 1
                SortArray.Add(New SortWrapper(lvw.Items(i), e.Column))
            Next
            ' CompareTo is a culture-aware text comparison, so numbers sort as text: ascending
            ' puts "10" before "9".
            SortArray.Sort(0, SortArray.Count, New SortWrapper.SortComparer(clickedCol.ascending))
            lvw.Items.Clear()
            Dim l As Integer
            For l = 0 To numItems - 1
                lvw.Items.Add(CType(SortArray(l), SortWrapper).sortItem)
            Next

            lvw.EndUpdate()
        End Sub

        ''' <summary>
        ''' Column header carrying its own sort direction; its Tag holds the column's PropDef.
        ''' </summary>
        Private Class ColHeader
            Inherits ColumnHeader

            Public ascending As Boolean

            Public Sub New(ByVal text As String, ByVal width As Integer, ByVal align As HorizontalAlignment, ByVal asc As Boolean)
                Me.Text = text
                Me.Width = width
                Me.TextAlign = align
                Me.ascending = asc
            End Sub
        End Class

        Private Sub AddHandlers(addStandardHandler As Boolean)
            If addStandardHandler Then
                AddHandler MenuAndToolbar.OpenFilesToolStripMenuItem.Click, AddressOf ContextMenuStripControl_Click
                AddHandler MenuAndToolbar.CopyFilesToolStripMenuItem.Click, AddressOf ContextMenuStripControl_Click
                AddHandler MenuAndToolbar.CopyFilesAndZipToolStripMenuItem.Click, AddressOf ContextMenuStripControl_Click
            End If

            AddHandler Me.MouseDoubleClick, AddressOf ListView_MouseDoubleClick

            AddHandler MenuAndToolbar.PreviewToolStripMenuItem.Click, AddressOf ContextMenuStripControl_Click
            AddHandler MenuAndToolbar.CopyDataRowsToolStripMenuItem.Click, AddressOf ContextMenuStripControl_Click
            AddHandler MenuAndToolbar.CopyDataViewToolStripMenuItem.Click, AddressOf ContextMenuStripControl_Click
            AddHandler MenuAndToolbar.DeleteMenuItem.Click, AddressOf ContextMenuStripControl_Click

            If addStandardHandler Then
                AddHandler MenuAndToolbar.OpenFilesbtn.Click, AddressOf ContextMenuStripControl_Click
                AddHandler MenuAndToolbar.CopyFilesbtn.Click, AddressOf ContextMenuStripControl_Click
                AddHandler MenuAndToolbar.CopyFilesAndZipbtn.Click, AddressOf ContextMenuStripControl_Click
            End If

            AddHandler MenuAndToolbar.Previewbtn.Click, AddressOf ContextMenuStripControl_Click
            AddHandler MenuAndToolbar.CopyDataRowsbtn.Click, AddressOf ContextMenuStripControl_Click
            AddHandler MenuAndToolbar.CopyDataViewbtn.Click, AddressOf ContextMenuStripControl_Click
            AddHandler MenuAndToolbar.Deletebtn.Click, AddressOf ContextMenuStripControl_Click
        End Sub

        ''' <summary>
        ''' Dispatches on the sender's Name, so a menu item and a toolbar button whose names share a
        ''' prefix run the same action.
        ''' </summary>
        Private Sub ContextMenuStripControl_Click(sender As Object, e As System.EventArgs)
            Try
                Select Case True
                    ' Like is case-insensitive under Option Compare Text, and Select Case True
                    ' runs only the first matching case.
                    Case sender.name Like "Preview*"
                        If NothingSelected() Then Exit Sub

                    Case sender.name Like "OpenFiles*"
                        If NothingSelected() Then Exit Sub
                        OpenSelectedEntity()

                    ' This case must stay above CopyFiles*, since a name starting with
                    ' CopyFilesAndZip also matches CopyFiles*.
                    Case sender.name Like "CopyFilesAndZip*"
                        If NothingSelected() Then Exit Sub
                        ' The returned paths go on the clipboard as a file drop list, so they can
                        ' be pasted as files.
                        Clipboard.SetFileDropList(DownloadSelectedFiles(True))

                    Case sender.name Like "CopyFiles*"
                        If NothingSelected() Then Exit Sub
                        Clipboard.SetFileDropList(DownloadSelectedFiles(False))

                    Case sender.name Like "CopyDataRow*"
                        If NothingSelected() Then Exit Sub
                        Dim rowItems As List(Of ListViewItem) = New List(Of ListViewItem)
                        For Each selectedItem As ListViewItem In SelectedItems
                            rowItems.Add(selectedItem)
                        Next
                        Clipboard.SetText(GetColumnMetaData(rowItems))

                    ' Unlike the other copy actions, this one needs no selection and takes every
                    ' row.
                    Case sender.name Like "CopyDataView*"
                        Dim listViewItems As List(Of ListViewItem) = New List(Of ListViewItem)
                        For Each item As ListViewItem In Items
                            listViewItems.Add(item)
                        Next
                        Clipboard.SetText(GetColumnMetaData(listViewItems))

                    Case sender.name Like "Delete*"
                        DeleteSelectedEntitys()

                    Case sender.name Like "GoToFolder*"
                End Select
            Catch ex As Exception
                MsgBox(ex.Message, vbCritical, "")
            End Try
        End Sub

        ''' <summary>
        ''' Only the first selected item is used. It must be tagged with a VaultEntity, and at least
        ''' one item must be selected, which the menu click checks.
        ''' </summary>
        Public Sub OpenSelectedEntity()
            '--- just handle a single entity for now
            Dim vEnt As Entitys.VaultEntity = SelectedItems(0).Tag

            '--- obtain any local copys but dont overwrite any read/write files
            VaultUtils.DownloadFile(vEnt.Ent, OverWriteExistingFile:=True, OverWriteExistingFileSilent:=False)

            ' Opens the downloaded local path with the default program for that file type.
            System.Diagnostics.Process.Start(vEnt.PhysicalFullName)
        End Sub

        Public Sub DeleteSelectedEntitys()
            ' Only Yes proceeds; No and Cancel both leave the vault and the list untouched.
            If MsgBox("Unconditionally delete all selected files from vault [they will be permanently deleted]?", vbYesNoCancel, "") = MsgBoxResult.Yes Then
                '--- This completely removes the entity from the vault *BE CAREFULL*
                For Each selectedItem As ListViewItem In SelectedItems
                    Dim vEnt As Entitys.VaultEntity = selectedItem.Tag

                    ' The file is deleted from the first folder returned for its master ID. The
                    ' entity must be a File for the DirectCast to succeed.
                    Dim folder As Folder = (VaultUtils.Connection.WebServiceManager.DocumentService.GetFoldersByFileMasterId(DirectCast(vEnt.Ent, File).MasterId)).First
                    VaultUtils.Connection.WebServiceManager.DocumentService.DeleteFileFromFolderUnconditional(vEnt.Ent.MasterId, folder.Id)
                Next
                ' Rows are removed from the list only after every vault deletion has been sent.
                BeginUpdate()
                For Each selectedItem As ListViewItem In SelectedItems
                    Items.Remove(selectedItem)
                Next
                EndUpdate()
            End If
        End Sub

        Public Function NothingSelected() As Boolean
            ' Checked by every action that needs a selection.
            Return SelectedItems Is Nothing OrElse SelectedItems.Count = 0
        End Function

        ''' <summary>
        ''' Builds delimited text: a header line from GetColumnNames, then one line per item, with
        ''' each cell trimmed and followed by DataDelimiter. With columns Name and Revision and the
        ''' default delimiter, an item " a.ipt" / "B" gives "Name;Revision;", a newline, then
        ''' "a.ipt;B;" and a newline.
        ''' </summary>
        Public Function GetColumnMetaData(listViewItems As List(Of ListViewItem)) As String
            Dim data As String = GetColumnNames()
            For Each item As ListViewItem In listViewItems
                For Each subItem As ListViewItem.ListViewSubItem In item.SubItems
                    data += subItem.Text.Trim + DataDelimiter
                Next
                data += Environment.NewLine
            Next
            Return data
        End Function

        Public Function GetColumnNames() As String
            Dim ColumnList As String = String.Empty
            ' Each column is cast to ColHeader, so columns must be the ones the constructor
            ' creates.
            For Each item As ListView.ColHeader In Columns
                ColumnList += item.Text.Trim + DataDelimiter
            Next
            Return ColumnList + Environment.NewLine
        End Function

        ''' <summary>
        ''' Downloads each selected entity and returns the local paths, or a single zip path when
        ''' zip is True.
        ''' </summary>
        Public Function DownloadSelectedFiles(zip As Boolean) As Specialized.StringCollection
            '--- Obtain local copys of selected files
            If SelectedItems Is Nothing Then Return Nothing
            Dim results As Specialized.StringCollection = New Specialized.StringCollection
            Dim filePaths As List(Of String) = New List(Of String)

            For Each selectedItem As ListViewItem In SelectedItems
                filePaths.Add(VaultUtils.DownloadFile(DirectCast(selectedItem.Tag, Entitys.VaultEntity).Ent, OverWriteExistingFile:=True, OverWriteExistingFileSilent:=False))
            Next

            If zip Then
                ' The zip is named after the first selected entity's local path, so part.ipt
                ' becomes part.ipt.zip beside it.
                Dim zipName As String = DirectCast(SelectedItems(0).Tag, Entitys.VaultEntity).PhysicalFullName + ".zip"
                dordaTo.Common.Misc.ZipFiles(filePaths, zipName, True)
                results.Add(zipName)
            Else
                results.AddRange(filePaths.ToArray)
            End If
            Return results
        End Function

        Private Sub ListView_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs)

        End Sub

        ''' <summary>
        ''' Builds the VaultEntity from its ID and adds it with AddRow, which fetches its properties
        ''' with its own service call.
        ''' </summary>
        Public Sub AddItem(entID As Long, entType As Enums.VaultEntityType, Optional validateIsInList As Boolean = True)
            BeginUpdate()
            AddRow(New Entitys.VaultEntity(VaultUtils, entType, entID), validateIsInList)
            EndUpdate()
        End Sub

        ''' <summary>
        ''' Property definition IDs of the columns, in column order. The field initializer runs
        ''' before the constructor body fills it.
        ''' </summary>
        Private pDefIDsColumns As List(Of Long) = New List(Of Long)
        ''' <summary>
        ''' Fetches properties for all entities and all column definitions in one service call. It
        ''' then hands each entity only its own PropInst records, matched by EntityId, so AddRow
        ''' makes no further calls when every column has a value. The request uses the list's
        ''' EntType, not each entity's type.
        ''' </summary>
        Public Sub AddItem(ents() As Entitys.VaultEntity, Optional validateIsInList As Boolean = True)
            '--- Get back all the property values
            Dim props As PropInst() = VaultUtils.Connection.WebServiceManager.PropertyService.GetProperties(EntType.ToString, (From ent As Entitys.VaultEntity In ents Select ent.ID).ToArray, pDefIDsColumns.ToArray)

            BeginUpdate()
            For Each ent As Entitys.VaultEntity In ents
                Dim allPropsForEntity As List(Of PropInst) = New List(Of PropInst)
                allPropsForEntity.AddRange(From pi As PropInst In props Where pi.EntityId = ent.ID Select pi)
                AddRow(ent, validateIsInList, allPropsForEntity.ToArray)
            Next
            EndUpdate()
        End Sub

        ''' <summary>
        ''' Wraps raw File objects as VaultEntity instances and defers to the array overload.
        ''' </summary>
        Public Sub AddItem(ents() As File, Optional validateIsInList As Boolean = True)
            Dim vEnts As List(Of Entitys.VaultEntity) = New List(Of Entitys.VaultEntity)
            For Each ent As File In ents
                Dim vEnt As Entitys.VaultEntity = New Entitys.VaultEntity(VaultUtils, ent)
                vEnts.Add(vEnt)
            Next
            AddItem(vEnts.ToArray, validateIsInList)
        End Sub

        ''' <summary>
        ''' Builds one row: column 0 becomes the item text with an icon, and later columns become
        ''' subitems in column order.
        ''' </summary>
        Public Sub AddRow(vEnt As Entitys.VaultEntity, Optional validateIsInList As Boolean = True, Optional pInsts() As PropInst = Nothing)
            ' Duplicate check by entity ID. Pass False to skip the scan when the caller knows the
            ' entities are new.
            If validateIsInList AndAlso IsInList(vEnt) Then Exit Sub

            If ShowReleasedEntitysOnly Then
                Select Case vEnt.Type
                    Case Enums.VaultEntityType.FILE
                        If Not CType(vEnt.Ent, File).FileLfCyc.Consume Then Exit Sub
                    Case Enums.VaultEntityType.FLDR
                        If Not CType(vEnt.Ent, Folder).LfCyc.Consume Then Exit Sub
                End Select
            End If

            '--- pInsts may be passed to us if AddRow is called from another function where PropertyService.GetProperties should be called once for all added properties of the entity collection, if not then this is done here
            If pInsts Is Nothing Then
                pInsts = VaultUtils.Connection.WebServiceManager.PropertyService.GetProperties(EntType.ToString, New Long() {vEnt.ID}, pDefIDsColumns.ToArray)
            End If

            '--- Declare dependant Vars
            Dim item As ListViewItem = Nothing

            '--- Cycle through the column headers and obtain the props required for each ithe order in which the columns were added
            For c As Integer = 0 To Columns.Count - 1
                Dim pInst As PropInst = Nothing
                Try
                    ' The supplied records are used only when their count equals the column count,
                    ' such as 5 records for 5 columns. Otherwise each column makes its own
                    ' GetProperties call for one definition.
                    If pInsts.Count = Columns.Count Then
                        pInst = (From pi As PropInst In pInsts Where pi.PropDefId = DirectCast(Columns(c).Tag, PropDef).Id Select pi).First
                    Else
                        pInst = (VaultUtils.Connection.WebServiceManager.PropertyService.GetProperties(EntType.ToString, New Long() {vEnt.ID}, New Long() {DirectCast(Columns(c).Tag, PropDef).Id})).First
                    End If
                Catch ex As Exception
                End Try
                ' A missing record, a failed call or a null value all leave the cell as an empty
                ' string, since the exception above is swallowed.
                Dim val As Object = String.Empty
                If Not pInst Is Nothing AndAlso Not pInst.Val Is Nothing Then val = pInst.Val

                ' Column 0 creates the item, so later columns always have an item to add subitems
                ' to. With no columns, no row is added.
                If c = 0 Then
                    '--- This is the name column add to caption field so that it will display a columnIndex = -1 property value returned by the search
                    Dim key As Object = GetKey(vEnt)
                    ' Icons are cached by the key from GetKey, so entities that share a key reuse
                    ' the first icon added under it.
                    If Not SmallImageList.Images.Keys.Contains(key) Then SmallImageList.Images.Add(key, vEnt.Icon)
                    ' The leading space is part of the item text. Copying trims it, but sorting
                    ' compares it as is.
                    item = Items.Add(" " & val, key)
                    item.Tag = vEnt
                Else
                    item.SubItems.Add(val)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Builds the icon cache key. A file's key is its file class name followed by its
        ''' extension, such as ".ipt". A folder's key joins its category name, library flag, locked
        ''' flag and whether its name is "$", giving keys like "FolderFalseFalseTrue". Other entity
        ''' types get an empty key.
        ''' </summary>
        Private Function GetKey(vEnt As Entitys.VaultEntity) As Object
            Dim key As String = String.Empty
            If vEnt.Type = Enums.VaultEntityType.FILE Then
                With DirectCast(vEnt.Ent, File)
                    key = .FileClass.ToString + IO.Path.GetExtension(.Name)
                End With
            End If
            If vEnt.Type = Enums.VaultEntityType.FLDR Then
                With DirectCast(vEnt.Ent, Folder)
                    Dim cat As String = String.Empty
                    If Not .Cat Is Nothing Then cat = .Cat.CatName
                    key = cat & .IsLib & .Locked.ToString & (.Name = "$").ToString
                End With
            End If
            Return key
        End Function

        Private Sub ListView_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
            ' A nonzero count converts to True, so the context menu is enabled only while at least
            ' one row is selected.
            If Me.SelectedItems.Count Then
                Me.ContextMenuStrip.Enabled = True
            Else
                Me.ContextMenuStrip.Enabled = False
            End If
        End Sub

        ''' <summary>
        ''' Scans every row comparing entity IDs, so each row added with validation costs one pass
        ''' over the list.
        ''' </summary>
        Public Function IsInList(vEnt As Entitys.VaultEntity) As Boolean
            Dim result As Boolean = False
            For Each lvItem As ListViewItem In Items
                If CType(lvItem.Tag, Entitys.VaultEntity).ID = vEnt.ID Then
                    result = True
                    Exit For
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Pairs an item with the clicked column index so the comparer can read that column's text.
        ''' </summary>
        Private Class SortWrapper
            Friend sortItem As ListViewItem
            Friend sortColumn As Integer

            Public Sub New(ByVal Item As ListViewItem, ByVal iColumn As Integer)
                sortItem = Item
                sortColumn = iColumn
            End Sub

            Public ReadOnly Property Text() As String
                Get
                    Return sortItem.SubItems(sortColumn).Text
                End Get
            End Property

            Public Class SortComparer
                Implements System.Collections.IComparer

                Private ascending As Boolean

                Public Sub New(ByVal asc As Boolean)
                    ascending = asc
                End Sub

                ''' <summary>
                ''' Compares the two subitem texts and negates the result for descending order.
                ''' </summary>
                Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
                    Dim wrap1 As SortWrapper = CType(x, SortWrapper)
                    Dim wrap2 As SortWrapper = CType(y, SortWrapper)

                    Dim sub1 As String = wrap1.sortItem.SubItems(wrap1.sortColumn).Text
                    Dim sub2 As String = wrap2.sortItem.SubItems(wrap2.sortColumn).Text

                    Return sub1.CompareTo(sub2) * IIf(ascending, 1, -1)
                End Function
            End Class
        End Class

    End Class

End Namespace
