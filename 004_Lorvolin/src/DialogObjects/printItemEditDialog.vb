' Lets the user build system-diagram print items for the active document and place copies of
' tubing-system drawings on a page sized in blocks. The left tree lists each tubing system that is
' not in 平面図 mode, with one child node per input mode. The right tree mirrors
' _doc.SystemDiagramPrintItems and each item's PrintItemDetail entries. Clicking a mode node
' copies that system's shapes on the mode's layers into a paste group on _sdoPage. When the
' wrapper raises SystemPasted, a detail is stored at the drop point and the print tree is rebuilt.
' _activePrintItem is the shared state: OnPrintItemTreeView_NodeClick sets it, and the title, size
' box and page are all redrawn from it.
Imports Belnedex.DrawingObjects
Imports Lorvolin.DocumentObjects

Namespace DialogObjects
Partial Friend Class printItemEditDialog
	Inherits System.Windows.Forms.Form

	' Type Definitions of Member
	Private Enum ImageIndexes
		''' <summary>
		''' These values are used as positions in workImageList, so their order must match the Add
		''' order in InitializeImageList.
		''' </summary>
		System
		Refregerant
		ControlWiring
		PoweSupplyWiring
        PrintItem
    End Enum

	''' <summary>
	''' Entry of the zoom list: a zoom in percent shown as "150%", or, with a value of 0, the
	''' fit-all entry shown with its own text.
	''' </summary>
	Private Class ZoomItem
		Public ReadOnly ZoomValue As Double
		Private ReadOnly _text As String

		Public Sub New(ByVal zoomValue As Double, ByVal text As String)
			Me.ZoomValue = zoomValue
			_text = text
		End Sub

		Public ReadOnly Property ZoomAll As Boolean
			Get
				Return ZoomValue = 0.0
			End Get
		End Property

		Public Overrides Function ToString() As String
			' Percentage entries are built with an empty text, so _text is only shown for the
			' zero-valued fit-all entry.
			Return If(ZoomAll, _text, ZoomValue.ToString("0") & "%")
		End Function
	End Class

	' Member Variable
	Protected _root As Root = Nothing				'ファームウェアのルートオブジェクト
	Protected _document As Document = Nothing		'ドキュメントオブジェクト
	''' <summary>
	''' Holds the designer size, captured in InitializeForm before any stored size is applied;
	''' this_Load later uses it as MinimumSize.
	''' </summary>
	Private _saveSize As System.Drawing.Size = Nothing	' Saves initial size of dialog
	''' <summary>
	''' Every tree and edit handler reads and writes _doc, which is taken from ActiveDocument once
	''' in the constructor. _document, by contrast, can be replaced later by InitializeOfDialog.
	''' </summary>
	Private _doc As Document = Nothing
	' System Diagram
	Private WithEvents _sdo As SdoRoot = Nothing
	Private WithEvents _sdoPage As SdoPage = Nothing
	Private WithEvents _sdoWrapper As PrintItemEditSdoWrapper = Nothing
	Private workPage As SdoPage = Nothing
	''' <summary>
	''' The print item whose page is shown and whose BlockCount drives the size box and title;
	''' Nothing hides the drawing.
	''' </summary>
	Private _activePrintItem As SystemDiaglamPrintItem = Nothing
	''' <summary>
	''' The last input-mode node clicked in systemTreeView. _sdoWrapper_SystemPasted reads its Tag
	''' for the mode and its Parent.Tag for the system.
	''' </summary>
	Private _pasteSourceNode As TreeNode = Nothing
	''' <summary>
	''' Base window title; RefreshWindowTitle appends the active item's name and size to it.
	''' </summary>
	Private _saveDialogTitle As String = ""
	Private _defaultPrintItemName As String = ""

	' Constructor
	Public Sub New(root As Root)
		MyBase.New()

		'フォームを表示する前にカーソルを砂時計型にする
		root.MainWindow.Cursor = Cursors.WaitCursor
		_root = root
		_document = root.ActiveDocument
		' this_Load restores the wait cursor set just above, and this_FormClosed stores the bounds
		' for sizable borders.
		AddHandler Me.Load, AddressOf this_Load
		AddHandler Me.FormClosed, AddressOf this_FormClosed
		' この呼び出しは Windows フォーム デザイナで必要です。
		InitializeComponent()

		' InitializeComponent() 呼び出しの後で初期化を追加します。
		InitializeForm()

		' Initializes Window Name of This
		root.TextManager.InitializeWindow(Me)
        _defaultPrintItemName = _root.TextManager.GetText(TextResourceKeys._General) ' "新しい印刷項目"
        _saveDialogTitle = _root.TextManager.GetText(TextResourceKeys.系統図印刷項目の編集)

		' Initializes Data of form
		_doc = _root.ActiveDocument

		' Initializes System Diagram 
		_sdoWrapper = New PrintItemEditSdoWrapper(root)
		' The page must exist before ReadPrintItem runs further down, because that method ends in
		' RefreshPage, which clears and refills _sdoPage.
		_sdoPage = _sdoWrapper.AddSdoPage(sdoPictureBox)
		_sdoPage.Activate()
		_sdoWrapper.ActivePage = _sdoPage
		_sdoWrapper.RefreshDrawArea(_sdoPage)
		_sdoPage.ZoomAll()
		_sdoPage.Draw()

		' Initializes Zoom Box of System Diagram
		With zoomToolStripComboBox
			Dim item As ZoomItem = Nothing
			Dim z As Double

			' 200% ～ 50% まで25%毎に生成
			z = 200.0
			' Starts at 200 and steps down by 25 while the value is at least 50, giving seven
			' entries: 200, 175, 150, 125, 100, 75 and 50. Multiples of 25 are exact in a Double,
			' so the equality test against 100 reliably preselects that entry.
			Do
				item = New ZoomItem(z, "")
				.Items.Add(item)
				If z = 100.0 Then .SelectedItem = item
				z -= 25.0
			Loop While z >= 50.0

			' [全体を表示]を生成
			.Items.Add(New ZoomItem(0.0, _root.TextManager.GetText(TextResourceKeys.全体表示)))
		End With

		' Initializes Size Control
		With Me.sizeToolStripComboBox
			' Block counts 5 to 20 are stored as strings. RefreshPrintItemProperty matches them
			' against BlockCount.ToString(), and sizeToolStripComboBox_SelectedIndexChanged
			' converts them back with CInt.
			For i As Integer = 5 To 20
				.Items.Add(i.ToString())
			Next
		End With

		' Initializes Image List
		InitializeImageList()

		' Read System TreeView from Document
		ReadSystemTreeView()

		' Read Print Item from Document
		ReadPrintItem()

        root.SetHelpTopic(Me, HelpPageKeys.印刷_系統図印刷項目の編集)
    End Sub

	Private Sub InitializeImageList()
		With workImageList.Images
			.Clear()
			.Add(My.Resources.Document)						' ImageIndexes.System
			.Add(My.Resources.Input_Tube)					' ImageIndexes.Refregerant
			.Add(My.Resources.Input_ControlWire)			' ImageIndexes.ControlWiring
			.Add(My.Resources.Input_PowerSupplyWire)		' ImageIndexes.PoweSupplyWiring
			.Add(My.Resources.print_item)					' ImageIndexes.PrintItem
		End With

		systemTreeView.ImageList = workImageList
		printItemTreeView.ImageList = workImageList
	End Sub

	''' <summary>
	''' Systems in 平面図 drawing mode are left out. Each child node's Tag holds an InputModeTypes
	''' value that systemTreeView_NodeMouseClick casts back to choose layers. The 電源配線 child is only
	''' added when PowerWiringSupported is True.
	''' </summary>
	Private Sub ReadSystemTreeView()
		Dim system As TubingSystem
		Dim systemNode As TreeNode
		Dim childNode As TreeNode

		' ドキュメントからシステム一覧を生成する。
		systemTreeView.Nodes.Clear()
		For Each system In _doc.TubingSystems
			If system.DrawingMode <> DrawingModeKeys.平面図 Then
				' システムノードを追加する。
				systemNode = systemTreeView.Nodes.Add(system.Text)
				systemNode.Tag = system
				systemNode.ImageIndex = ImageIndexes.System
				systemNode.SelectedImageIndex = systemNode.ImageIndex

				' 冷媒配管ノードを追加する
				childNode = systemNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.画面_入力モード, 1)) ' "冷媒配管")
				childNode.Tag = InputModeTypes.冷媒配管
				childNode.ImageIndex = ImageIndexes.Refregerant
				childNode.SelectedImageIndex = childNode.ImageIndex

				' 操作配線ノードを追加する
				childNode = systemNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.画面_入力モード, 2)) ' "操作配線")
				childNode.Tag = InputModeTypes.操作配線
				childNode.ImageIndex = ImageIndexes.ControlWiring
				childNode.SelectedImageIndex = childNode.ImageIndex

				' 電源配線
				If _root.PowerWiringSupported = True Then
					' 電源配線ノードを追加する
					childNode = systemNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.画面_入力モード, 3)) ' "電源配線")
					childNode.Tag = InputModeTypes.電源配線
					childNode.ImageIndex = ImageIndexes.PoweSupplyWiring
					childNode.SelectedImageIndex = childNode.ImageIndex
				End If

				' システムノードを開く
				systemNode.Expand()
			End If
		Next
	End Sub

	''' <summary>
	''' Rebuilds the print tree from _doc while keeping the same print item selected, matched by
	''' reference. For example, if a detail under item B was selected, B's top-level node is
	''' selected after the rebuild. Otherwise the first item is selected, or nothing if the list is
	''' empty. BeginUpdate and EndUpdate suppress repainting during the rebuild.
	''' </summary>
	Private Sub ReadPrintItem()
		Dim selectedPrintItem As SystemDiaglamPrintItem = Nothing
		Dim selectedNode As TreeNode = Nothing
		With printItemTreeView
			Dim printItem As SystemDiaglamPrintItem
			Dim node As TreeNode
			Dim parentNode As TreeNode

			.BeginUpdate()
			' The selection has to be read before Nodes.Clear, because clearing discards it.
			If .SelectedNode IsNot Nothing Then
				If .SelectedNode.Level = 0 Then
					parentNode = .SelectedNode
				Else
					parentNode = .SelectedNode.Parent
				End If
				If TypeOf parentNode.Tag Is SystemDiaglamPrintItem Then selectedPrintItem = CType(parentNode.Tag, SystemDiaglamPrintItem)
			End If

			' ドキュメントからプリントアイテムの一覧を生成する。
			.Nodes.Clear()
			For Each printItem In _doc.SystemDiagramPrintItems
				node = .Nodes.Add(printItem.Text)
				node.Tag = printItem
				If printItem Is selectedPrintItem Then selectedNode = node
				node.ImageIndex = ImageIndexes.PrintItem
				node.SelectedImageIndex = node.ImageIndex

				With printItem
					For Each detail As PrintItemDetail In .Details
						Dim childNode As TreeNode = node.Nodes.Add(detail.Text)
						childNode.Tag = detail
						' Detail types other than the three listed leave ImageIndex at its
						' default.
						Select Case detail.Type
							Case InputModeTypes.冷媒配管
								childNode.ImageIndex = ImageIndexes.Refregerant
							Case InputModeTypes.操作配線
								childNode.ImageIndex = ImageIndexes.ControlWiring
							Case InputModeTypes.電源配線
								childNode.ImageIndex = ImageIndexes.PoweSupplyWiring
						End Select
						childNode.SelectedImageIndex = childNode.ImageIndex
					Next
				End With

				' プリントアイテムノードを開く
				node.Expand()
			Next

			' プリントアイテムを選択する。
			If selectedNode IsNot Nothing Then .SelectedNode = selectedNode
			If .SelectedNode Is Nothing And .Nodes.Count > 0 Then .SelectedNode = .Nodes(0)
			' Called even when the tree is empty. A Nothing node clears _activePrintItem and hides
			' the drawing.
			OnPrintItemTreeView_NodeClick(.SelectedNode)
			.EndUpdate()

		End With
	End Sub

	'ダイアログが閉じられるとき
	Private Sub printItemEditDialog_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		'ダイアログの位置を保存する
		_root.AppConfig.SetFormBounds(Me)
	End Sub

	' Event Procedures
	Private Sub newItemToolStripButton_Click(sender As Object, e As EventArgs) Handles newItemToolStripButton.Click
		' 新規のノードを追加する
		Dim printItem = _doc.SystemDiagramPrintItems.Add(_doc.SystemDiagramPrintItems.GetUniqueText(_defaultPrintItemName))	' "新しい印刷項目"
		' 印刷項目ダイアログを表示する
		Dim dialog = New PrintItemProperty(_root, printItem)
		' The item is added to the document under a unique name before the property dialog opens.
		' The cancel branch removes it again, so a cancelled dialog leaves the collection
		' unchanged.
		Dim dlgResult = dialog.ShowDialog()
        If dlgResult = Windows.Forms.DialogResult.OK Then
            ' Dialog で入力した情報を印刷項目に反映する。
			dialog.ReflectionInputData(printItem)

			' ツリービューにノードを追加する。
			Dim node = printItemTreeView.Nodes.Add(printItem.Text)
			' A freshly added item has no details yet, so the node gets no children.
			node.Tag = printItem
			node.ImageIndex = ImageIndexes.PrintItem
			node.SelectedImageIndex = node.ImageIndex

			' 新しく追加された印刷項目が選択されるようにする。
			printItemTreeView.SelectedNode = node
			OnPrintItemTreeView_NodeClick(node)
		Else
			' 印刷項目の追加をキャンセルする場合
			_doc.SystemDiagramPrintItems.Remove(printItem)
		End If
	End Sub

	''' <summary>
	''' The confirmation defaults to No (Button2). A top-level node removes its print item from the
	''' document, and a child node removes its detail from the parent item's Details.
	''' </summary>
	Private Sub removeItemToolStripButton_Click(sender As Object, e As EventArgs) Handles removeItemToolStripButton.Click
		If printItemTreeView.SelectedNode IsNot Nothing Then
			If MessageBox.Show(
						_root.TextManager.GetFormattedText(23470, New String() {printItemTreeView.SelectedNode.Text}),
						Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
				If TypeOf printItemTreeView.SelectedNode.Tag Is SystemDiaglamPrintItem Then
					Dim printItem As SystemDiaglamPrintItem = CType(printItemTreeView.SelectedNode.Tag, SystemDiaglamPrintItem)
					If _doc.SystemDiagramPrintItems.Contains(printItem.Key) Then _doc.SystemDiagramPrintItems.Remove(printItem)
					' Clearing the active item stops RefreshPage from drawing a removed item.
					If printItem Is _activePrintItem Then _activePrintItem = Nothing
				ElseIf TypeOf printItemTreeView.SelectedNode.Tag Is PrintItemDetail AndAlso printItemTreeView.SelectedNode.Parent IsNot Nothing Then
					CType(printItemTreeView.SelectedNode.Parent.Tag, SystemDiaglamPrintItem).Details.Remove(CType(printItemTreeView.SelectedNode.Tag, PrintItemDetail))
				End If
				' After the node is removed, the view is refreshed from whatever the tree now
				' reports as selected, which may be Nothing.
				printItemTreeView.SelectedNode.Remove()
				OnPrintItemTreeView_NodeClick(printItemTreeView.SelectedNode)
			End If
		End If
	End Sub

	''' <summary>
	''' A Nothing label means the edit ended without a change. An empty label is rejected, so an
	''' item's Text never becomes empty through this path.
	''' </summary>
	Private Sub printItemTreeView_AfterLabelEdit(sender As System.Object, e As System.Windows.Forms.NodeLabelEditEventArgs) Handles printItemTreeView.AfterLabelEdit
		If e.Label IsNot Nothing Then
			If e.Label.Length = 0 Then
				e.CancelEdit = True
			Else
				CType(e.Node.Tag, SystemDiaglamPrintItem).Text = e.Label
			End If
		End If
	End Sub

	Private Sub printItemTreeView_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles printItemTreeView.NodeMouseClick
		OnPrintItemTreeView_NodeClick(e.Node)
	End Sub

	''' <summary>
	''' A top-level node supplies its own Tag, and a child node supplies its parent's. If that Tag
	''' is not a print item, _activePrintItem keeps its previous value. The size box, title and page
	''' are refreshed in every case.
	''' </summary>
	Private Sub OnPrintItemTreeView_NodeClick(ByVal node As TreeNode)
		With printItemTreeView
			If node IsNot Nothing Then
				Dim parentNode As TreeNode = Nothing
				If node.Level = 0 Then parentNode = node Else parentNode = node.Parent
				If TypeOf parentNode.Tag Is SystemDiaglamPrintItem Then
					_activePrintItem = CType(parentNode.Tag, SystemDiaglamPrintItem)
				End If
			Else
				_activePrintItem = Nothing
			End If
			RefreshPrintItemProperty()
			RefreshPage(_activePrintItem)
		End With
	End Sub

	''' <summary>
	''' For example, a BlockCount of 8 selects the "8" entry. The SelectedIndexChanged event this
	''' raises changes nothing, because the value already equals BlockCount. A count outside 5 to 20
	''' finds no entry and leaves the previous selection in place.
	''' </summary>
	Private Sub RefreshPrintItemProperty()
		RefreshWindowTitle()
		If _activePrintItem IsNot Nothing Then
			sizeToolStripComboBox.Enabled = True
			For Each sizeItem As Object In sizeToolStripComboBox.Items
				If sizeItem.ToString() = _activePrintItem.BlockCount.ToString() Then
					sizeToolStripComboBox.SelectedItem = sizeItem
					Exit For
				End If
			Next
		Else
			sizeToolStripComboBox.Enabled = False
			sizeToolStripComboBox.SelectedItem = Nothing
		End If
	End Sub

	Private Sub systemTreeView_NodeMouseClick(sender As System.Object, e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles systemTreeView.NodeMouseClick
		Dim system As TubingSystem
		Dim pasteTargetLayers As List(Of ReservedLayerKeys)
		Dim pasteSdoList As SdoShapeCollection
		Dim pasteGroupList As SdoShapeList
		Dim inputMode As InputModeTypes

		' Only level-1 nodes, the input-mode children of a system, start a paste; clicks on system
		' nodes are ignored.
		If e.Node IsNot Nothing AndAlso e.Node.Level <> 0 AndAlso e.Node.Level = 1 Then
			' ペースト対象となるシステムを取得
			system = CType(e.Node.Parent.Tag, TubingSystem)
			_pasteSourceNode = e.Node

			' 選択された入力モードと対応する形状オブジェクトを取得するレイヤー一覧を生成
			pasteTargetLayers = New List(Of ReservedLayerKeys)
			' The four layers added before the Select Case are copied for every mode; each mode
			' then adds its own tubing or wiring layers.
			pasteTargetLayers.Add(ReservedLayerKeys.Unit)
			pasteTargetLayers.Add(ReservedLayerKeys.UnitComment)
			pasteTargetLayers.Add(ReservedLayerKeys.Information)
			pasteTargetLayers.Add(ReservedLayerKeys.FreeText)
			inputMode = CType(e.Node.Tag, InputModeTypes)
			Select Case inputMode
				Case InputModeTypes.冷媒配管
					pasteTargetLayers.Add(ReservedLayerKeys.RefrigerantTubing)
					pasteTargetLayers.Add(ReservedLayerKeys.TubingLength)
					pasteTargetLayers.Add(ReservedLayerKeys.Accessories)
					pasteTargetLayers.Add(ReservedLayerKeys.Branch)
					pasteTargetLayers.Add(ReservedLayerKeys.RefrigerantInformation)
					pasteTargetLayers.Add(ReservedLayerKeys.TubeAccessories)
					pasteTargetLayers.Add(ReservedLayerKeys.DrawingSchematicBalanceTube)
					pasteTargetLayers.Add(ReservedLayerKeys.FreeText_RefrigerantTubing)
					pasteTargetLayers.Add(ReservedLayerKeys.DrawingCaptureBalanceTube)
					pasteTargetLayers.Add(ReservedLayerKeys.BranchInfomation)
				Case InputModeTypes.操作配線
					pasteTargetLayers.Add(ReservedLayerKeys.ControlWiring)
					pasteTargetLayers.Add(ReservedLayerKeys.Controllers)
					pasteTargetLayers.Add(ReservedLayerKeys.GroupControlWire)
					pasteTargetLayers.Add(ReservedLayerKeys.ControlWiringDecoration)
					pasteTargetLayers.Add(ReservedLayerKeys.FreeText_ControlWiring)
				Case InputModeTypes.電源配線
					pasteTargetLayers.Add(ReservedLayerKeys.PowerSupplyWiring)
					pasteTargetLayers.Add(ReservedLayerKeys.PowerSupplyWiringDecoration)
					pasteTargetLayers.Add(ReservedLayerKeys.FreeText_PowerSupplyWiring)
			End Select

			' SDOオブジェクトを生成
			pasteSdoList = New SdoShapeCollection(CType(Nothing, SdoPage))
			pasteGroupList = New SdoShapeList()
			' Each shape on a listed layer is copied into a collection not attached to any page,
			' via Import and Refresh; shapes on other layers are skipped. All the copies are then
			' joined into one group, which is handed to the page as a pending paste.
			For Each shape As SdoShape In system.SdoPage.Shapes
				If pasteTargetLayers.Contains(CType(shape.LayerKey, ReservedLayerKeys)) Then
					Dim newShape = pasteSdoList.Add(shape.ShapeType, -1, -1)
					newShape.Import(shape)
					newShape.Refresh()
					pasteGroupList.Add(newShape)
				End If
			Next
			pasteSdoList.AddGroup(pasteGroupList, -1)

			_sdoPage.SetPasteAction(pasteSdoList, False, False)
		End If
	End Sub

	''' <summary>
	''' When the user selects a shape that carries a PrintItemDetail, the tree node with the same
	''' Tag is selected. Only the second level of the tree is searched.
	''' </summary>
	Private Sub _sdoWrapper_ShapeSelected(shape As SdoShape) Handles _sdoWrapper.ShapeSelected
		If TypeOf shape.Tag Is PrintItemDetail Then
			Dim detail As PrintItemDetail = CType(shape.Tag, PrintItemDetail)
			For Each parentNode As TreeNode In printItemTreeView.Nodes
				For Each node As TreeNode In parentNode.Nodes
					If node.Tag Is detail Then
						printItemTreeView.SelectedNode = node
						Exit For
					End If
				Next
			Next
		End If
	End Sub

	Private Sub _sdoWrapper_ShowPopupMenu(point As System.Drawing.Point) Handles _sdoWrapper.ShowPopupMenu
		' The context menu opens at the reported point, relative to the active page's window.
		popupContextMenuStrip.Show(_sdoWrapper.ActivePage.Window, point)
	End Sub

	Private Sub _sdoWrapper_SystemPasted(point As SdoPoint) Handles _sdoWrapper.SystemPasted
		If printItemTreeView.SelectedNode IsNot Nothing Then
			Dim targetPrintItem As SystemDiaglamPrintItem = Nothing
			' The target item is the selected node itself at level 0, or otherwise its parent
			' item.
			If printItemTreeView.SelectedNode.Level = 0 Then
				targetPrintItem = CType(printItemTreeView.SelectedNode.Tag, SystemDiaglamPrintItem)
			Else
				targetPrintItem = CType(printItemTreeView.SelectedNode.Parent.Tag, SystemDiaglamPrintItem)
			End If
			' This uses the mode node whose parent is a system node, recorded when the paste was
			' started from systemTreeView_NodeMouseClick.
			Dim system As TubingSystem = CType(_pasteSourceNode.Parent.Tag, TubingSystem)
			Dim inputMode As InputModeTypes = CType(_pasteSourceNode.Tag, InputModeTypes)

            ' SDO座標系とモデル座標系はY軸の方向が逆なので注意する
			point.Y = targetPrintItem.BlockCount * 200 - point.Y

			Dim detail As New PrintItemDetail(system, inputMode, point)

			targetPrintItem.Details.Add(detail)

			' Rebuilding the tree also redraws the page through OnPrintItemTreeView_NodeClick, so
			' the new detail appears at once with its item still selected.
			ReadPrintItem()
		End If
	End Sub

	'-------------------------------------------------------------------------------
	'   name    : RefreshWindowTitle
	'   function: Refreshes Title Name of the Dialog
	'-------------------------------------------------------------------------------
	Private Sub RefreshWindowTitle()
		If _activePrintItem IsNot Nothing Then
			' For example, an item named A with BlockCount 8 gives the title "<base title> - [A] 8
			' x 8".
			Text = _saveDialogTitle & " - [" & _activePrintItem.Text & "] " &
				_activePrintItem.BlockCount.ToString & " x " & _activePrintItem.BlockCount.ToString
		Else
			Text = _saveDialogTitle
		End If
	End Sub

	''' <summary>
	''' With no item the picture box is hidden. Otherwise the page is emptied, and BlockCount is
	''' passed to the wrapper before InitializeSdoPage, so the page is laid out for the new size.
	''' The item then adds its shapes, and the view is fitted.
	''' </summary>
	Private Sub RefreshPage(pi As SystemDiaglamPrintItem)
		If pi Is Nothing Then
			sdoPictureBox.Visible = False
			Exit Sub
		End If

		With _sdoPage
			Dim currentZoom = .Zoom

			sdoPictureBox.Visible = True
			.Selection.Clear()
			.Shapes.Clear()
			_sdoWrapper.BlockCount = pi.BlockCount

			_sdoWrapper.InitializeSdoPage(_sdoPage)
			pi.InitShapes(_sdoPage.Shapes, _sdoPage, 0)
			.ZoomAll()
		End With
	End Sub

	''' <summary>
	''' For each selected shape that carries a detail, the matching tree node and the detail in its
	''' print item are removed. Setting detail to Nothing marks the match so the outer loop can
	''' stop. _sdoPage.Delete then removes the selected shapes from the page.
	''' </summary>
	Private Sub popupDeleteMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles popupDeleteMenuItem.Click
		If _sdoPage.Selection.Count > 0 Then
			For Each shape As SdoShape In _sdoPage.Selection
				If TypeOf shape.Tag Is PrintItemDetail Then
					Dim detail As PrintItemDetail = CType(shape.Tag, PrintItemDetail)
					For Each parentNode As TreeNode In printItemTreeView.Nodes
						Dim printItem As SystemDiaglamPrintItem = CType(parentNode.Tag, SystemDiaglamPrintItem)
						For Each node As TreeNode In parentNode.Nodes
							If node.Tag Is detail Then
								parentNode.Nodes.Remove(node)
								printItem.Details.Remove(detail)
								detail = Nothing
								Exit For
							End If
						Next
						If detail Is Nothing Then Exit For
					Next
				End If
			Next
			_sdoPage.Delete()
		End If
	End Sub

	Private Sub propertyToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles propertyToolStripButton.Click
		Dim selectedNode As TreeNode = printItemTreeView.SelectedNode

		If selectedNode Is Nothing Then Exit Sub
		' A level-1 node is a detail, so its parent print item is edited instead.
		If selectedNode.Level = 1 Then selectedNode = selectedNode.Parent
		If TypeOf selectedNode.Tag Is SystemDiaglamPrintItem Then
			Dim printItem As SystemDiaglamPrintItem = CType(selectedNode.Tag, SystemDiaglamPrintItem)
			' 印刷項目ダイアログを表示する
			Dim dialog = New PrintItemProperty(_root, printItem)
			If dialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
				' Dialog で入力した情報を印刷項目に反映する。
				Dim blockCount As Integer = printItem.BlockCount
				dialog.ReflectionInputData(printItem)
				selectedNode.Text = printItem.Text
				If printItem.BlockCount <> blockCount Then RefreshPage(printItem)
				OnPrintItemTreeView_NodeClick(selectedNode)
			End If
		End If
	End Sub

	Private Sub printItemTreeView_NodeMouseDoubleClick(sender As System.Object, e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles printItemTreeView.NodeMouseDoubleClick
		e.Node.Expand()
		' A double-click opens the same property dialog as the toolbar button.
		propertyToolStripButton.PerformClick()
	End Sub

	Private Sub _sdoWrapper_ZoomChanged(sender As Object, e As EventArgs) Handles _sdoWrapper.ZoomChanged
		' The current zoom is rounded to a whole number for display, so 87.6 is shown as "88%".
		zoomToolStripComboBox.Text = _sdoPage.Zoom.ToString("0") & "%"
	End Sub

	Private Sub zoomToolStripComboBox_KeyDown(sender As Object, e As KeyEventArgs) Handles zoomToolStripComboBox.KeyDown
		' Together with the KeyPress handler below, this keeps the keyboard from editing the zoom
		' text, so only the listed entries apply.
		If e.KeyCode = Keys.Delete Then
			e.Handled = True
		End If
	End Sub

	Private Sub zoomToolStripComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles zoomToolStripComboBox.SelectedIndexChanged
		Dim item As ZoomItem = CType(zoomToolStripComboBox.SelectedItem, ZoomItem)
		If _sdoPage IsNot Nothing Then
			' 全体表示のとき
			If item.ZoomAll Then _sdoPage.ZoomAll() Else _sdoPage.SetZoom(item.ZoomValue, New System.Drawing.Point(0, 0))
		End If
	End Sub

	Private Sub zoomToolStripComboBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles zoomToolStripComboBox.KeyPress
		' Clearing KeyChar discards every typed character.
		e.KeyChar = Nothing
	End Sub

	Private Sub printItemEditDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' ダイアログの位置を復元する
		Size = _root.AppConfig.GetFormSize(Me)
		Location = _root.AppConfig.GetFormLocation(Me)
		_root.AppConfig.SetFormPosInScreen(Me)
	End Sub

	Private Sub printItemEditDialog_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
		If zoomToolStripComboBox.SelectedItem IsNot Nothing Then
			Dim item = CType(zoomToolStripComboBox.SelectedItem, ZoomItem)
			' Only the fit-all choice is re-fitted when the form is resized; fixed percentages
			' keep their scale.
			If item.ZoomAll Then _sdoPage.ZoomAll()
		End If
	End Sub

	Private Sub sizeToolStripComboBox_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles sizeToolStripComboBox.SelectedIndexChanged
		If _activePrintItem IsNot Nothing AndAlso sizeToolStripComboBox.SelectedItem IsNot Nothing Then
			' For example, choosing "12" while BlockCount is 10 sets BlockCount to 12, updates the
			' title and rebuilds the page. Choosing the current value does nothing.
			Dim blockCount As Integer = CInt(sizeToolStripComboBox.SelectedItem)
			If blockCount <> _activePrintItem.BlockCount Then
				_activePrintItem.BlockCount = blockCount
				RefreshPrintItemProperty()
				RefreshPage(_activePrintItem)
				_sdoWrapper.ActivePage.Draw()
			End If
		End If
	End Sub

	' Initializes the form
	Public Sub InitializeForm()
		' The designer size is saved before the stored size is applied. The stored size and the
		' on-screen correction are applied only for sizable borders.
		If Not Me.DesignMode Then
			_saveSize = New System.Drawing.Size(Size.Width, Size.Height)
			If FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
				Size = _root.AppConfig.GetFormSize(Me)
				_root.AppConfig.SetFormPosInScreen(Me)
			End If
		End If
	End Sub

	Private Sub this_Load(sender As Object, e As EventArgs)
		If Not Me.DesignMode Then
			' The window cannot shrink below the designer size saved in InitializeForm. The cursor
			' set in the constructor is restored here.
			MinimumSize = _saveSize
			'カーソルを元に戻す
			_root.MainWindow.Cursor = Cursors.Default
		End If
	End Sub

	Private Sub this_FormClosed(sender As Object, e As FormClosedEventArgs)
		' Bounds are stored only for sizable borders, matching the check in InitializeForm.
		If FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
			_root.AppConfig.SetFormBounds(Me)
		End If
	End Sub

	Public Function InitializeOfDialog() As Boolean
		If Me.DesignMode Then
			InitializeOfDialog = False
		Else
			' Passing Nothing makes the overload below fall back to the root's active document.
			InitializeOfDialog = InitializeOfDialog(CType(Nothing, Document))
		End If
	End Function

	''' <summary>
	''' Returns False in design mode or when the root has no main window. Otherwise it starts a wait
	''' cursor, chooses the document, pins MinimumSize to the current size and returns True.
	''' </summary>
	Public Function InitializeOfDialog(document As Document) As Boolean
		If Me.DesignMode Then
			InitializeOfDialog = False
		Else
			Dim result As Boolean = False
			If _root.MainWindow IsNot Nothing Then
				_root.BeginWaitCursor()
				_document = document
				If _document Is Nothing Then _document = _root.ActiveDocument
				MinimumSize = Size
				result = True
			End If
			InitializeOfDialog = result
		End If
	End Function
End Class
End Namespace
