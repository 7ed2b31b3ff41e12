' Drives a toolbar combo box that lists the active page's layers and changes layers through it.
' InitializeComboBox fills the list in group-name order, owner-draws it and keeps its selection on
' the layer that GetUILayer picks. SelectedItem applies the user's choice back to the page. With
' no shapes selected, the choice becomes the active layer. With shapes selected, those shapes are
' moved to the chosen layer and the move is recorded in one undo buffer.
Imports Belnedex.DrawingObjects
''' <summary>
''' アクティブレイヤーコマンド。
''' </summary>
''' <remarks></remarks>
Public Class ActiveLayerCommand : Inherits CommandBase
	'アイコンの幅
	Protected Const IconWidth As Integer = 16

	''' <summary>
	''' Set while InitializeComboBox runs, so any call made before it finishes returns at once
	''' without touching the combo box. Such a call could come from an event raised by clearing the
	''' items or changing the selection.
	''' </summary>
	Protected _isInitializing As Boolean = False

	''' <summary>
	''' コンストラクタ。
	''' </summary>
	''' <param name="root"><see cref="Lorvolin.Root">Root</see>オブジェクト</param>
	''' <param name="image">Image</param>
	''' <remarks></remarks>
	Public Sub New(ByVal root As Lorvolin.Root, ByVal image As Image)
		MyBase.New(root, image)
	End Sub

	''' <summary>
	''' ランタイムコマンドとしてサポートするか。
	''' </summary>
	''' <value></value>
	''' <returns>常にFalse</returns>
	''' <remarks></remarks>
	Public Overrides ReadOnly Property RuntimeSupported() As Boolean
		Get
			' Because this is False, RecreateCommandToolStripItems hides this command's item and
			' removes it from its strip.
			Return False
		End Get
	End Property

	''' <summary>
	''' 機能の名称。
	''' </summary>
	''' <value></value>
	''' <returns>機能の名称</returns>
	''' <remarks></remarks>
	Public Overrides ReadOnly Property Text() As String
		Get
			Return "図形レイヤ"
		End Get
	End Property

	'''<summary>
	'''機能の利用が可能な状態にあるか。
	'''</summary>
	'''<value></value>
	'''<returns></returns>
	'''<remarks></remarks>
	Public Overrides ReadOnly Property Enabled() As Boolean
		Get
			Dim ret As Boolean = False

			Dim page As SdoPage = _root.ActiveSdoPage
			' Enabled only when a page is active and its operation mode is None. A UI layer whose
			' OwnerData is -1 disables the command; a page with no UI layer leaves it enabled.
			If Not page Is Nothing AndAlso page.OperationMode = SdoOperationModes.None Then
				Dim uiLayer As SdoLayer = GetUILayer(page)
				If Not uiLayer Is Nothing Then
					ret = (uiLayer.OwnerData <> -1)
				Else
					ret = True
				End If
			End If
			Return ret
		End Get
	End Property

	'''<summary>
	'''初期化を行うコンボボックスを受けとる。
	'''</summary>
	'''<param name="comboBox">初期化するコンボボックス。</param>
	'''<remarks></remarks>
	Public Overrides Sub InitializeComboBox(ByVal comboBox As ToolStripComboBox)

		If Not comboBox.ComboBox Is Nothing AndAlso Not _isInitializing Then
			_isInitializing = True

			If Enabled Then
				Dim layers As SdoLayerCollection = _root.ActiveSdoPage.Layers
				' The items are rebuilt only when the page's layers differ from the listed ones,
				' so a routine refresh does not clear the list or drop the selection.
				If Not CompComboBoxItems(comboBox, layers) Then
					Dim maxWidth As Integer = comboBox.DropDownWidth

					Dim g As Graphics = Graphics.FromHwnd(comboBox.ComboBox.Handle)
					comboBox.Items.Clear()

					Dim layer As SdoLayer
					For Each layer In layers.GetLayerListOfGroupNameOrder
						comboBox.Items.Add(layer)

						Dim size As SizeF = g.MeasureString(layer.Text, comboBox.Font, Screen.PrimaryScreen.WorkingArea.Width)
						' The width is a 1px margin, the 16px icon, a 1px gap, the text and 4px of
						' padding. For example, text measured at 70.4 gives 1+16+1+70+4 = 92.
						Dim reqWidth As Integer = 1 + IconWidth + 1 + CInt(size.Width) + 4
						If reqWidth > maxWidth Then maxWidth = reqWidth
					Next
					g.Dispose()

					' The drop-down width only grows here; it is never narrowed when layer names
					' get shorter.
					If maxWidth > comboBox.DropDownWidth Then
						comboBox.DropDownWidth = maxWidth
					End If
				End If

				' Removing the handler before adding it keeps exactly one DrawItem subscription,
				' however often the refresh runs.
				RemoveHandler comboBox.ComboBox.DrawItem, AddressOf ComboBoxDrawItem
				AddHandler comboBox.ComboBox.DrawItem, AddressOf ComboBoxDrawItem

				If comboBox.ComboBox.DrawMode <> System.Windows.Forms.DrawMode.OwnerDrawFixed Then
					comboBox.ComboBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
				End If

				' The selection follows the current UI layer. It is assigned only when the
				' reference differs.
				Dim nextItem As SdoLayer = GetUILayer(_root.ActiveSdoPage)
				If nextItem IsNot comboBox.SelectedItem Then
					comboBox.SelectedItem = nextItem
				End If

			Else
				'非表示時
				If comboBox.ComboBox.SelectedIndex <> -1 Then
					' When disabled, the list keeps its items and only loses its selection.
					comboBox.ComboBox.SelectedIndex = -1
				End If
			End If

			_isInitializing = False
		End If
	End Sub

	Protected Overridable Function CompComboBoxItems(ByVal comboBox As ToolStripComboBox, ByVal layers As SdoLayerCollection) As Boolean
		Dim same As Boolean = True

		If comboBox.Items.Count = layers.Count Then
			Dim list As List(Of SdoLayer) = layers.GetLayerListOfGroupNameOrder

			Dim i As Integer
			For i = 0 To comboBox.Items.Count - 1
				Dim item As SdoLayer = DirectCast(comboBox.Items.Item(i), SdoLayer)
				Dim layer As SdoLayer = list.Item(i)

				' Items are compared by position against the same group-name order used when
				' adding them. Any added, removed, reordered or renamed layer makes this return
				' False and forces a rebuild.
				If item IsNot layer OrElse item.Text <> layer.Text Then
					same = False
					Exit For
				End If
			Next
		Else
			same = False
		End If

		Return same
	End Function

	Protected Overridable Sub ComboBoxDrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs)
		If e.Index >= 0 Then
			Dim layer As SdoLayer = DirectCast(DirectCast(sender, ComboBox).Items.Item(e.Index), SdoLayer)
			Dim pen As New Pen(Color.Black)
			Dim brush As Brush = New SolidBrush(e.ForeColor)

			e.DrawBackground()

			Dim img As Image = Nothing

			'アイコンの描画
			If img IsNot Nothing Then
				e.Graphics.DrawImage(img, e.Bounds.X + 1, e.Bounds.Y, img.Width, img.Height)
			End If

			'要素の描画
			e.Graphics.DrawString(layer.Text, e.Font, brush, e.Bounds.X + 1 + IconWidth + 1, e.Bounds.Y + 1, StringFormat.GenericDefault)

			'描画
			e.DrawFocusRectangle()

			brush.Dispose()
			pen.Dispose()
		End If
	End Sub

	Protected Overridable Function GetUILayer(ByVal page As SdoPage) As SdoLayer
		Dim targetLayer As SdoLayer = Nothing

		' With nothing selected the page's active layer is shown; otherwise the layer reported for
		' the selected shapes is shown.
		If page.Selection.Count = 0 Then
			targetLayer = page.ActiveLayer
		Else
			targetLayer = page.GetSelectedShapeLayer
		End If

		Return targetLayer
	End Function

	Public Overrides Sub SelectedItem(ByVal item As Object)
		Dim layer As SdoLayer = TryCast(item, SdoLayer)
		If Not layer Is Nothing Then
			Dim page As SdoPage = _root.ActiveSdoPage

			' With no selection, only the active layer key changes and no undo entry is recorded.
			If page.Selection.Count = 0 Then
				If page.ActiveLayerKey <> layer.Key Then
					page.ActiveLayerKey = layer.Key
				End If
			Else
				Dim undoBuffer As SdoUndoBuffer = page.UndoBuffers.Create
				Dim select_ As SdoShapeSelection = page.Selection
				Dim shape As SdoShape

				For Each shape In page.Shapes
					' A shape qualifies when its TopParentKey or TopMostKey is in the selection,
					' not only when its own key is. Each qualifying shape is added to the undo
					' buffer before its LayerKey changes, so the buffer sees the pre-move state.
					If select_.Contains(shape.TopParentKey) OrElse select_.Contains(shape.TopMostKey) Then
						'図面で使用されているレイヤーに変更する場合はUndoデータを作成する。（保護レイヤーの場合は作成しない）
						If shape.LayerKey <> layer.Key AndAlso shape.Layer.OwnerData <> -1 Then

							'shapeはundoBufferで管理されています。削除しないで下さい。
							undoBuffer.AddShape(SdoUndoActionTypes.Edit, shape.Key, False, False)

							shape.LayerKey = layer.Key
						End If
					End If
				Next

				' The buffer is registered, and the active layer switched, only when at least one
				' shape moved. If every qualifying shape is already on that layer or on a layer
				' with OwnerData -1, the page is left unchanged.
				If undoBuffer.Count <> 0 Then
					page.UndoBuffers.Add(undoBuffer)
					If page.ActiveLayerKey <> layer.Key Then
						page.ActiveLayerKey = layer.Key
					End If
				End If
			End If
		End If
	End Sub

End Class
