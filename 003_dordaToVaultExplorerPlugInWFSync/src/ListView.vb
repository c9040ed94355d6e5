Imports System.Windows.Forms

Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties

Imports dordaTo.Vault.Common
Imports dordaTo.Vault.Common.Enums
Imports dordaTo.Common.Settings
Imports dordaTo.Vault.Common.Entitys

Public Class ListView
	Inherits System.Windows.Forms.ListView

#Region "Objects"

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
			Implements IComparer

			Private ascending As Boolean
			Public Sub New(ByVal asc As Boolean)
				ascending = asc
			End Sub

			Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
				Dim wrp1 As SortWrapper = x
				Dim wrp2 As SortWrapper = y
				Dim str1 As String = wrp1.sortItem.SubItems(wrp1.sortColumn).Text
				Dim str2 As String = wrp2.sortItem.SubItems(wrp2.sortColumn).Text
				' This is a text comparison, so numbers sort as strings, for example "10" before
				' "9". Descending order negates the result.
				Return str1.CompareTo(str2) * IIf(ascending, 1, -1)
			End Function
		End Class
	End Class

	Private Class ColHeader
		Inherits ColumnHeader

		Public ascending As Boolean

		Public Sub New(ByVal text As String, ByVal width As Integer,
					   ByVal align As HorizontalAlignment, ByVal asc As Boolean)
			Me.Text = text
			Me.Width = width
			Me.TextAlign = align
			ascending = asc
		End Sub
	End Class

#End Region ' Objects

#Region "Properties"

	Public EntType As VaultEntityType
	Public VaultUtils As Common.Utils
	Public Loader As Main
	Private pDefIDsColumns As List(Of Long) = New List(Of Long)
	Private Shared ImageList As ImageList
	Private Shared _imgKeys As Dictionary(Of String, String) = New Dictionary(Of String, String)
	Private ActiveSettings As SyncSetting = Nothing ' allow the list view to get the settings if required

#End Region ' Properties


#Region "Constructor"

	Public Sub New(ByVal _vltUtils As Common.Utils, ByVal _setts As SyncSetting, ByVal _columns As List(Of Column), ByVal _entType As VaultEntityType)
		Try
			VaultUtils = _vltUtils
			EntType = _entType
			ActiveSettings = _setts

			CheckBoxes = True

			' The image list and key dictionary are shared by every instance, so icons loaded by
			' one list are reused by later ones.
			If ImageList Is Nothing Then
				ImageList = New ImageList()
				ImageList.ImageSize = New Size(16, 16)
				ImageList.ColorDepth = ColorDepth.Depth32Bit
			End If

			SmallImageList = ImageList

			Dock = DockStyle.Fill
			BorderStyle = BorderStyle.Fixed3D
			FullRowSelect = True
			HideSelection = False
			View = View.Details
			For Each col As Column In _columns
				Dim hdr As New ColHeader(col.Text, col.Width, HorizontalAlignment.Left, True)

				If col.Text <> SyncSelection.SyncOnceText AndAlso col.Text <> SyncSelection.PathOverrideText Then
					' First throws when no property definition has this display name, and the
					' catch below then shows the message and adds no further columns.
					Dim pDef = (From pd As PropDef In VaultUtils.pDefs(EntType) Where pd.DispName = col.Text Select pd).First

					' Sync-once and path-override columns add no ID here, so this list holds only
					' property-column IDs in column order.
					pDefIDsColumns.Add(pDef.Id)

					hdr.Tag = pDef
				End If

				Columns.Add(hdr)
			Next

		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical, "")
		End Try
	End Sub

#End Region ' Constructor

#Region "Methods"

	Public Sub AddItems(ByVal ents() As File)
		Dim lst As New List(Of VaultEntity)
		For Each en As File In ents
			lst.Add(New VaultEntity(VaultUtils, en))
		Next
		AddItems(lst.ToArray)
	End Sub

	Public Sub AddItems(ByVal ents() As VaultEntity)
		BeginUpdate()
		'Find propertys for entity
		Dim ipr() As PropInst = VaultUtils.Connection.WebServiceManager.PropertyService.GetProperties(EntType.ToString,
																									  ents.Select(Function(e) e.ID).ToArray,
																									  pDefIDsColumns.ToArray)


		' get all of the icons
		LoadIcons(ents)

		' LoadIcons has to run before the rows are built, because ImgKey reads the keys it adds to
		' _imgKeys.
		Dim lstItems As List(Of ListViewItem) = New List(Of ListViewItem)

		For Each ent In ents
			Dim newItem As ListViewItem = Nothing
			For cIndex As Integer = 0 To Columns.Count - 1
				Dim cVal As Object = String.Empty
				Dim pval As PropInst = Nothing

				If Columns(cIndex).Text <> SyncSelection.SyncOnceText AndAlso Columns(cIndex).Text <> SyncSelection.PathOverrideText Then
					' is normal property
					pval = (From pi As PropInst In ipr Where pi.PropDefId = CType(Columns(cIndex).Tag, PropDef).Id AndAlso pi.EntityId = ent.ID Select pi).FirstOrDefault

					' A missing property or a null value leaves the cell as an empty string.
					If pval IsNot Nothing AndAlso pval.Val IsNot Nothing Then cVal = pval.Val
				Else
					' is a setting in the activesetting object
					If Columns(cIndex).Text = SyncSelection.SyncOnceText Then cVal = ActiveSettings.SyncOnce.Any(Function(so) so.MasterId = CType(ent.Ent, File).MasterId)
					If Columns(cIndex).Text = SyncSelection.PathOverrideText Then
						Dim ovr As FileOverride = ActiveSettings.FileOverrides.FirstOrDefault(Function(fo) fo.File.MasterId = CType(ent.Ent, File).MasterId)
						If ovr IsNot Nothing Then cVal = ovr.TargetFolder
					End If

				End If

				If cIndex = 0 Then
					' adding the item
					newItem = New ListViewItem(" " & cVal.ToString, Me.ImgKey(ent.Ent))
					newItem.Tag = ent
				Else
					' modifying an existing item
					newItem.SubItems.Add(cVal)
				End If
			Next

			lstItems.Add(newItem)
		Next

		Items.AddRange(lstItems.ToArray)

		EndUpdate()

	End Sub

	' return the image key of the file type to set the icon on the list view item
	Default Public ReadOnly Property ImgKey(ByVal f As File) As String
		Get
			Dim ky As String = String.Concat(f.FileClass.ToString, IO.Path.GetExtension(f.Name))
			' The key is the file class plus the extension, for example class None and "part.ipt"
			' give "None.ipt". A key never loaded throws KeyNotFoundException.
			Return _imgKeys(ky)
		End Get
	End Property

	Private Sub LoadIcons(ByVal ents() As VaultEntity)
		' entity icons look up, pulling icons form vault
		' first generate a list of unique icons and classes for all of the items
		' for each item add all of the icons to image list
		Dim missingIconEnts = (From ent As VaultEntity In ents Select ent, f = CType(ent.Ent, File)).Select(Function(e)
																									 ' These keys only decide whether to fetch. Once any
																									 ' key is missing, icons are fetched for every File
																									 ' entity in the batch.
																									 Dim kyName = String.Concat(e.f.FileClass.ToString(), IO.Path.GetExtension(e.f.Name))
																									 Return New With {.e = e, .key = kyName}
																								 End Function).Where(Function(e) Not _imgKeys.ContainsKey(e.key)).Select(Function(e) e.e.ent).ToArray
		' do we need to try to get icons
		If missingIconEnts.Count = 0 Then Return

		' get all of the icon property instances
		' need to organise the items by type
		Dim lst As List(Of FileIteration) = New List(Of FileIteration)
		For Each en In ents
			Select Case en.Type
				Case VaultEntityType.File
					lst.Add(New FileIteration(VaultUtils.Connection, en.Ent))
			End Select
		Next

		Dim filePropVals As PropertyValues = VaultUtils.Connection.PropertyManager.GetPropertyValues(lst.ToArray, ({VaultUtils.pDefEntIcon}), Nothing)

		For Each fil In lst
			Dim img = CType(filePropVals.GetValue(fil, VaultUtils.pDefEntIcon), ImageInfo)
			' Images are stored by the icon tag, so several file-type keys can share one image.
			If Not ImageList.Images.Keys.Contains(img.Tag) Then ImageList.Images.Add(img.Tag, img.GetImage)

			' update the dictionary
			Dim kyName = String.Concat(fil.FileClassification.ToString(), IO.Path.GetExtension(fil.EntityName))
			' The first tag stored for a key is kept, and later ones are ignored.
			If Not _imgKeys.ContainsKey(kyName) Then _imgKeys.Add(kyName, img.Tag)
		Next
	End Sub

	' Specify the comparer that should sort the listview rows.
	Private Sub ListViewAllFiles_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles Me.ColumnClick
		' Get the new sorting column.
		Dim lvw As System.Windows.Forms.ListView = CType(sender, System.Windows.Forms.ListView)
		' The cast holds because the constructor adds only ColHeader columns.
		Dim new_sorting_header As ColHeader = CType(lvw.Columns(e.Column), ColHeader)

		' Headers start with ascending True, so the first click on a column sorts it descending.
		new_sorting_header.ascending = Not new_sorting_header.ascending
		' Get the number of items in the list.
		Dim num_items As Integer = lvw.Items.Count
		lvw.BeginUpdate()
		' Copy the ListView items into an array of SortWrapper.
		Dim sort_array As New ArrayList()
		For i As Integer = 0 To num_items - 1
			sort_array.Add(New SortWrapper(lvw.Items(i), e.Column))
		Next i
		' Sort the items.
		sort_array.Sort(0, sort_array.Count, New SortWrapper.SortComparer(new_sorting_header.ascending))

		' Remove the items from the ListView.
		lvw.Items.Clear()
		' Add the items to the ListView in the new order.
		For i As Integer = 0 To num_items - 1
			' Items.Clear drops rows from the control only. The same item objects are added back,
			' so their check state and Tag are kept.
			lvw.Items.Add(CType(sort_array(i), SortWrapper).sortItem)
		Next i
		lvw.EndUpdate()
	End Sub
#End Region ' Methods

End Class
