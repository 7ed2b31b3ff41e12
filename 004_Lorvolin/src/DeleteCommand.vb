''' <summary>
''' 削除コマンド。
''' </summary>
''' <remarks></remarks>
Public Class DeleteCommand : Inherits CommandBase
	''' <summary>
	''' Assigned only by the three-argument constructor. After the two-argument constructor it stays
	''' Nothing, and Enabled then returns False.
	''' </summary>
	Private _page As Belnedex.DrawingObjects.SdoPage = Nothing

	''' <summary>
	''' コンストラクタ。
	''' </summary>
	''' <param name="root"><see cref="Lorvolin.Root">Root</see>オブジェクト</param>
	''' <param name="image">Image</param>
	''' <remarks></remarks>
	Public Sub New(ByVal root As Lorvolin.Root, ByVal image As Image)
		MyBase.New(root, image)
	End Sub

	Public Sub New(ByVal root As Lorvolin.Root, ByVal page As Belnedex.DrawingObjects.SdoPage, ByVal image As Image)
		MyBase.New(root, image)
		_page = page
	End Sub

	'''<summary>
	'''機能の名称。
	'''</summary>
	'''<value></value>
	'''<returns>機能の名称</returns>
	'''<remarks></remarks>
	Public Overrides ReadOnly Property Text() As String
		Get
			' Resolved from TextManager on every read, using the shown key with index 19.
			' ToolTipText uses the same key with index 20.
			Return _root.TextManager.GetText(Lorvolin.TextResourceKeys.画面_背景図のインポート, 19)
		End Get
	End Property

	'''<summary>
	'''機能の説明。
	'''</summary>
	'''<value></value>
	'''<returns>機能の説明</returns>
	'''<remarks></remarks>
	Public Overrides ReadOnly Property ToolTipText() As String
		Get
			Return _root.TextManager.GetText(Lorvolin.TextResourceKeys.画面_背景図のインポート, 20)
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
			If _page Is Nothing = False Then
				' True only when exactly one shape is selected and its ShapeType is イメージ or
				' CADページ. An empty selection or a multi-shape selection disables the command.
				If 1 = _page.Selection.Count Then
					If Belnedex.DrawingObjects.SdoShapeTypes.イメージ = _page.Selection.Item(0).ShapeType Then
						ret = True
					ElseIf Belnedex.DrawingObjects.SdoShapeTypes.CADページ = _page.Selection.Item(0).ShapeType Then
						ret = True
					ElseIf Belnedex.DrawingObjects.SdoShapeTypes.イメージ = _page.Selection.Item(0).ShapeType Then
						ret = True
					End If
				End If
			End If
			Return ret
		End Get
	End Property

	'''<summary>
	'''機能がクリックされた時の処理。
	'''</summary>
	'''<remarks></remarks>
	Public Overrides Sub Click()
		' Asks a Yes/No question whose text comes from TextManager with index 21. Only on Yes is
		' the single selected shape removed.
		Dim dr As DialogResult = MessageBox.Show(_root.TextManager.GetText(Lorvolin.TextResourceKeys.画面_背景図のインポート, 21), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Information)
		If dr = DialogResult.Yes Then
			' The shape is taken from Selection.Item(0), so the removal has to happen before Clear
			' empties the selection. Saved is set to False afterwards so the page counts as
			' modified.
			_page.Shapes.Remove(_page.Selection.Item(0), True)
			_page.Selection.Clear()
			_page.Draw()
			_page.Saved = False
		End If
	End Sub
End Class
