' Provides the base class for commands attached to ToolStrip items through the item's Tag.
' Subclasses override state members such as Text, Enabled, Visible, Checked, CheckState and Image,
' and the Click, SelectedItem and InitializeComboBox hooks. The shared helpers all work on a flat
' item list. GetToolStripItems builds that list from a control's menus and toolbars.
' RecreateCommandToolStripItems removes items whose command is not runtime-supported and returns
' the command-bound ones. RemoveUnnecessaryToolStripSeparator drops separators left dangling by
' such removals. AddToolStripItemEventHandler wires Click and SelectedIndexChanged by item kind,
' and RefreshToolStripItems copies each command's current state onto its item.
Imports Belnedex.DrawingObjects
''' <summary>
''' コマンドの基底クラス。
''' </summary>
''' <remarks></remarks>
Public MustInherit Class CommandBase
	Private Shared _isRefreshed As Boolean = False

	''' <summary>
	''' 画像
	''' </summary>
	''' <remarks></remarks>
	Protected _image As Image = Nothing
	Protected _showLocation As New Point()
	''' <summary>
	''' クリック可能状態
	''' </summary>
	''' <remarks></remarks>
	Protected _clickStatus As Boolean = True
	Protected _root As Lorvolin.Root = Nothing

	''' <summary>
	''' コンストラクタ。
	''' </summary>
	''' <param name="root"><see cref="Lorvolin.Root">Root</see>オブジェクト</param>
	''' <param name="image">Image</param>
	''' <remarks></remarks>
	Public Sub New(ByVal root As Lorvolin.Root, ByVal image As Image)
		_root = root
		_image = image
	End Sub

	''' <summary>
	''' ドキュメントに依存するリソースを解放
	''' </summary>
	''' <remarks></remarks>
	Public Overridable Sub DisposeDocumentResource()

	End Sub

	''' <summary>
	''' ルートオブジェクト
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property Root() As Lorvolin.Root
		Get
			Return _root
		End Get
	End Property

	''' <summary>
	''' ランタイムコマンドとしてサポートするか。
	''' </summary>
	''' <value></value>
	''' <returns>サポートする場合はTrue 、それ以外ならFalse。初期時はTrue 。</returns>
	''' <remarks></remarks>
	Public Overridable ReadOnly Property RuntimeSupported() As Boolean
		Get
			Return True
		End Get
	End Property

	'''<summary>
	'''機能の名称。
	'''</summary>
	'''<value></value>
	'''<returns>機能の名称</returns>
	'''<remarks></remarks>
	Public Overridable ReadOnly Property Text() As String
		Get
			' Returning Nothing makes RefreshToolStripItems leave the menu item's and label's
			' existing text untouched.
			Return Nothing
		End Get
	End Property

	''' <summary>
	''' ボタンのテキスト
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overridable ReadOnly Property ButtonText() As String
		Get
			' Nothing leaves a ToolStripButton's text as it is during refresh.
			Return Nothing
		End Get
	End Property

	'''<summary>
	'''機能の説明。
	'''</summary>
	'''<value></value>
	'''<returns>機能の説明</returns>
	'''<remarks>Textの値を返す。</remarks>
	Public Overridable ReadOnly Property ToolTipText() As String
		Get
			' Defaults to Text, so a subclass that overrides only Text gets the same string as its
			' tooltip. Refresh applies tooltips only to items that are not menu items.
			Return Text
		End Get
	End Property

	'''<summary>
	'''機能の利用が可能な状態にあるか。
	'''</summary>
	'''<value></value>
	'''<returns>常にTrue。</returns>
	'''<remarks></remarks>
	Public Overridable ReadOnly Property Enabled() As Boolean
		Get
			Return True
		End Get
	End Property

	''' <summary>
	''' 機能が表示状態にあるか。
	''' </summary>
	''' <value></value>
	''' <returns>The default value is True.</returns>
	''' <remarks></remarks>
	Public Overridable ReadOnly Property Visible() As Boolean
		Get
			Return True
		End Get
	End Property

	''' <summary>
	''' チェック状態のサポート可否を返す。
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overridable Function CheckedSupported() As Boolean
		' Consulted only when CheckStateSupported returns False. If both return True, CheckState
		' takes precedence and Checked is ignored.
		Return False
	End Function

	''' <summary>
	''' 機能がチェック状態にあるか。
	''' </summary>
	''' <value></value>
	''' <returns>The default value is False.</returns>
	''' <remarks></remarks>
	Public Overridable ReadOnly Property Checked() As Boolean
		Get
			Return False
		End Get
	End Property

	''' <summary>
	''' CheckState のサポート可否を返す。
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overridable Function CheckStateSupported() As Boolean
		' When True, RefreshToolStripItems applies CheckState to menu items and buttons instead of
		' Checked.
		Return False
	End Function

	Public Overridable ReadOnly Property CheckState() As System.Windows.Forms.CheckState
		Get
			Return System.Windows.Forms.CheckState.Unchecked
		End Get
	End Property

	''' <summary>
	''' 初期化を行うコンボボックスを受けとる。
	''' </summary>
	''' <param name="comboBox">初期化するコンボボックス。</param>
	''' <remarks></remarks>
	Public Overridable Sub InitializeComboBox(ByVal comboBox As ToolStripComboBox)

	End Sub

	''' <summary>
	''' スプリットボタンの内のドロップダウンをクリックした時のテキスト
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overridable ReadOnly Property SplitButtonText() As String
		Get
			' Nothing keeps the split button's current text during refresh.
			Return Nothing
		End Get
	End Property

	'''<summary>
	'''機能に関連付けるイメージ。
	'''</summary>
	'''<value></value>
	'''<returns>イメージオブジェクト</returns>
	'''<remarks></remarks>
	Public Overridable Property Image() As Image
		Get
			Return _image
		End Get
		Set(ByVal Value As Image)
			_image = Value
		End Set
	End Property

	'''<summary>
	'''機能がクリックされた時の処理。
	'''</summary>
	'''<remarks></remarks>
	Public Overridable Sub Click()

	End Sub

	Public Overridable ReadOnly Property ClickStatus() As Boolean
		Get
			Return _clickStatus
		End Get
	End Property

	'''<summary>
	'''項目にて選択された場合の処理。
	'''</summary>
	'''<param name="item">複数の内部項目を持つ機能を選択した場合に与えられるオブジェクト。</param>
	'''<remarks></remarks>
	Public Overridable Sub SelectedItem(ByVal item As Object)

	End Sub

	''' <summary>
	''' 指定したツールバーに含まれるすべての ToolStripItem オブジェクトを返す。
	''' </summary>
	''' <param name="topControl">検索対象のツールバー。</param>
	''' <returns>検出された ToolStripItem オブジェクトを含む List。</returns>
	''' <remarks></remarks>
	Public Shared Function GetToolStripItems( _
		ByVal topControl As Control) As List(Of ToolStripItem)

		Dim items As New List(Of ToolStripItem)()

		' A ContextMenuStrip is searched through its own Items. Any other control is searched
		' through its child Controls.
		Dim menuStrip As ContextMenuStrip = TryCast(topControl, ContextMenuStrip)
		If Not menuStrip Is Nothing Then
			For Each item As ToolStripItem In DirectCast(menuStrip, ToolStrip).Items
				items.AddRange(CommandBase.GetToolStripItems(item))
			Next
		Else
			For Each control As Control In topControl.Controls
				Dim menu As MenuStrip = TryCast(control, MenuStrip)
				If Not menu Is Nothing Then
					For Each item As ToolStripItem In menu.Items
						items.AddRange(CommandBase.GetToolStripItems(item))
					Next
					Continue For
				End If

				Dim toolbar As ToolStrip = TryCast(control, ToolStrip)
				If Not toolbar Is Nothing Then
					For Each item As ToolStripItem In toolbar.Items
						items.AddRange(CommandBase.GetToolStripItems(item))
					Next
					Continue For
				End If

				' Nested Forms are not descended into. Only the menus and toolbars of the given
				' control and of its non-form children, at any depth, are collected.
				If TypeOf control Is Form = False Then
					items.AddRange(CommandBase.GetToolStripItems(control))
				End If
			Next
		End If

		Return items
	End Function

	''' <summary>
	''' 指定した ToolStripItem 以下に含まれるすべての ToolStripItem オブジェクトを再帰的に返す。
	''' </summary>
	''' <param name="topItem">検索対象のオブジェクト。</param>
	''' <returns>検出された ToolStripItem オブジェクトを含む List。</returns>
	''' <remarks></remarks>
	Private Shared Function GetToolStripItems( _
		ByVal topItem As ToolStripItem) As List(Of ToolStripItem)

		Dim items As New List(Of ToolStripItem)()
		' The item comes first, followed by its descendants depth-first. A File menu holding Open
		' and Save therefore yields File, Open, Save, in strip order.
		items.Add(topItem)

		Dim menuItem As ToolStripMenuItem = TryCast(topItem, ToolStripMenuItem)
		If Not menuItem Is Nothing Then
			For Each item As ToolStripItem In menuItem.DropDownItems
				items.AddRange(CommandBase.GetToolStripItems(item))
			Next
		Else
			' Only ToolStripMenuItem and ToolStripDropDownButton children are walked. Other
			' drop-down items, such as ToolStripSplitButton, are returned without their drop-down
			' entries.
			Dim dropDownButton As ToolStripDropDownButton _
				= TryCast(topItem, ToolStripDropDownButton)
			If Not dropDownButton Is Nothing Then
				For Each item As ToolStripItem In dropDownButton.DropDownItems
					items.AddRange(CommandBase.GetToolStripItems(item))
				Next
			End If
		End If

		Return items
	End Function

	''' <summary>
	''' CommandBase に関連付けられている ToolStripItem を返す。
	''' </summary>
	''' <param name="toolStripItems">検索対象。</param>
	''' <returns>ToolStripItem を含む List。</returns>
	''' <remarks></remarks>
	Public Shared Function RecreateCommandToolStripItems( _
		ByVal toolStripItems As List(Of ToolStripItem)) As List(Of ToolStripItem)

		Dim commandItems As New List(Of ToolStripItem)()

		For Each stripItem As ToolStripItem In toolStripItems
			' Items whose Tag is not a CommandBase stay on their strip but are left out of the
			' result, so the later wiring and refresh see only command-bound items.
			Dim command As CommandBase = TryCast(stripItem.Tag, CommandBase)
			If Not command Is Nothing Then
				If command.RuntimeSupported Then
					commandItems.Add(stripItem)
				Else
					' The item is hidden and detached from its owner, but it stays in the caller's
					' input list.
					stripItem.Visible = False
					Dim owner As ToolStrip = stripItem.Owner
					If Not owner Is Nothing Then
						owner.Items.Remove(stripItem)
					End If
				End If

			End If
		Next

		Return commandItems
	End Function

	''' <summary>
	''' 不用な ToolStripSeparator を ToolStrip から除去する。
	''' </summary>
	''' <param name="allToolStripItems">検索対象。</param>
	''' <remarks></remarks>
	Public Shared Sub RemoveUnnecessaryToolStripSeparator(
		ByVal allToolStripItems As List(Of ToolStripItem))

		' The loop walks the given list rather than owner.Items, so removing from the owner does
		' not disturb enumeration. A separator is removed when it is first on its strip, last on
		' it, or directly followed by another separator. With the list in strip order, [Sep, A,
		' Sep, Sep, B] becomes [A, Sep, Sep, B] and then [A, Sep, B].
		For Each stripItem As ToolStripItem In allToolStripItems
			Dim separator As ToolStripSeparator = TryCast(stripItem, ToolStripSeparator)
			If Not separator Is Nothing Then
				Dim owner As ToolStrip = separator.Owner
				If Not owner Is Nothing Then
					Dim index As Integer = owner.Items.IndexOf(separator)
					' IndexOf returns -1 when the separator is no longer among its owner's items;
					' such a separator is skipped.
					If index >= 0 Then
						If index = 0 OrElse index + 1 >= owner.Items.Count OrElse _
							TypeOf owner.Items(index + 1) Is ToolStripSeparator Then
							owner.Items.Remove(separator)
						End If
					End If
				End If
			End If
		Next

	End Sub

	''' <summary>
	''' ToolStripItem の Click、SelectedIndexChanged イベントに
	''' EventHandler を追加する。
	''' </summary>
	''' <param name="toolStripItems">追加するアイテム。List を使用</param>
	''' <param name="menuItemClickEventHandler">
	''' menuItemClickEventHandler = New System.EventHandler(AddressOf EventHandlerMethod)
	''' </param>
	''' <param name="toolButtonClickEventHandler">
	''' toolButtonClickEventHandler = New System.EventHandler(AddressOf EventHandlerMethod)
	''' </param>
	''' <param name="toolComboBoxSelectedIndexChangedEventHandler">
	''' toolComboBoxSelectedIndexChangedEventHandler 
	''' = New System.EventHandler(AddressOf EventHandlerMethod)
	''' </param>
	''' <remarks></remarks>
	Public Shared Sub AddToolStripItemEventHandler( _
		ByVal toolStripItems As List(Of ToolStripItem), _
		ByVal menuItemClickEventHandler As System.EventHandler, _
		ByVal toolButtonClickEventHandler As System.EventHandler, _
		ByVal toolComboBoxSelectedIndexChangedEventHandler As System.EventHandler)

		' Split buttons share the button Click handler, and a Nothing handler skips that kind of
		' item. Each call adds subscriptions without removing earlier ones, so running it twice on
		' the same items makes each handler fire twice.
		For Each toolStripItem As ToolStripItem In toolStripItems
			Dim menuItem As ToolStripMenuItem = TryCast(toolStripItem, ToolStripMenuItem)
			Dim toolButton As ToolStripButton = TryCast(toolStripItem, ToolStripButton)
			Dim splitButton As ToolStripSplitButton = TryCast(toolStripItem, ToolStripSplitButton)
			Dim toolComboBox As ToolStripComboBox = TryCast(toolStripItem, ToolStripComboBox)

			If Not menuItem Is Nothing Then
				If Not menuItemClickEventHandler Is Nothing Then
					AddHandler menuItem.Click, menuItemClickEventHandler
				End If

			ElseIf Not toolButton Is Nothing OrElse Not splitButton Is Nothing Then
				If Not toolButtonClickEventHandler Is Nothing Then
					AddHandler toolStripItem.Click, toolButtonClickEventHandler
				End If

			ElseIf Not toolComboBox Is Nothing Then
				If Not toolComboBoxSelectedIndexChangedEventHandler Is Nothing Then
					AddHandler toolComboBox.SelectedIndexChanged, toolComboBoxSelectedIndexChangedEventHandler
				End If

			End If
		Next

	End Sub

	''' <summary>
	''' ToolStripItem の状態を更新する。
	''' </summary>
	''' <param name="toolStripItems">更新するアイテム。List を使用</param>
	''' <remarks></remarks>
	Public Shared Sub RefreshToolStripItems( _
		ByVal toolStripItems As List(Of ToolStripItem))

		' The menu-text rebuild below runs only while this is True.
		Dim first As Boolean = True
		For Each toolStripItem As ToolStripItem In toolStripItems

			If Not toolStripItem.Tag Is Nothing Then
				'情報を取得する
				Dim command As CommandBase = TryCast(toolStripItem.Tag, CommandBase)
				If Not command Is Nothing Then
					' Visible is reapplied on every refresh. A hidden item skips all other updates
					' and only has its text cleared.
					toolStripItem.Visible = command.Visible

					If command.Visible Then
						Dim menuItem As ToolStripMenuItem = TryCast(toolStripItem, ToolStripMenuItem)
						Dim toolButton As ToolStripButton = TryCast(toolStripItem, ToolStripButton)
						Dim toolComboBox As ToolStripComboBox = TryCast(toolStripItem, ToolStripComboBox)
						Dim splitButton As ToolStripSplitButton = TryCast(toolStripItem, ToolStripSplitButton)
						Dim toolLabel As ToolStripLabel = TryCast(toolStripItem, ToolStripLabel)

						'画像にセット
						If toolStripItem.Image IsNot command.Image Then
							toolStripItem.Image = command.Image
						End If

						'メニューアイテム関連
						If first = True Then
							' Examples of the menu-text rebuild: "(&E)Edit" has "(&" at index 0,
							' so "(&E)" is kept and the command text appended. "Edit(&E)" has it
							' at index 4, giving text & "(&E)". "Save..." becomes text & "...".
							' Anything else is replaced outright.
							Dim text As String = command.Text
							If Not text Is Nothing AndAlso Not menuItem Is Nothing Then
								Dim index As Integer = toolStripItem.Text.LastIndexOf("(&")
								If index = 0 Then
									Dim index2 As Integer = toolStripItem.Text.LastIndexOf(")")
									toolStripItem.Text = toolStripItem.Text.Substring(0, index2 + 1) & text
								ElseIf index > 0 Then
									toolStripItem.Text = text & toolStripItem.Text.Substring(index)
								Else
									If toolStripItem.Text.LastIndexOf("...") >= 0 Then
										toolStripItem.Text = text & "..."
									Else
										toolStripItem.Text = text
									End If
								End If

							End If
						End If

						'ボタン関連
						If toolButton IsNot Nothing Then
							Dim buttonText As String = command.ButtonText
							If Not buttonText Is Nothing Then
								If toolButton.Text <> buttonText Then toolButton.Text = buttonText
							End If
						End If

						'アイコンが存在している場合にはアイコン付きのメニューとする
						If toolLabel IsNot Nothing Then
							Dim text As String = command.Text
							If text IsNot Nothing Then
								If toolLabel.Text <> text Then
									toolLabel.Text = text
								End If
								toolLabel.Image = command.Image
							End If
						End If

						' Menu items keep whatever tooltip they already have.
						If menuItem Is Nothing Then
							Dim text As String = command.ToolTipText
							If Not text Is Nothing AndAlso toolStripItem.ToolTipText <> text Then
								toolStripItem.ToolTipText = text
							End If
						End If

						'チェック状態を反映し、チェックマークを表示する
						If command.CheckStateSupported Then
							' Each state is assigned only when it differs from the current one, so
							' unchanged items are not touched on every refresh.
							Dim state As CheckState = command.CheckState
							If Not menuItem Is Nothing Then
								If menuItem.CheckState <> state Then menuItem.CheckState = state
							ElseIf Not toolButton Is Nothing Then
								If toolButton.CheckState <> state Then toolButton.CheckState = state
							End If

						ElseIf command.CheckedSupported Then
							Dim checked As Boolean = command.Checked
							If Not menuItem Is Nothing Then
								If menuItem.Checked <> checked Then menuItem.Checked = checked
							ElseIf Not toolButton Is Nothing Then
								If toolButton.Checked <> checked Then toolButton.Checked = checked
							End If
						End If

						'コンボボックス関連
						If Not toolComboBox Is Nothing Then
							' The combo box contents are delegated to the command on every
							' refresh; ActiveLayerCommand uses this to rebuild its layer list.
							command.InitializeComboBox(toolComboBox)
						End If

						'スプリットボタン関連
						If Not splitButton Is Nothing Then
							Dim text As String = command.SplitButtonText
							If Not text Is Nothing Then
								splitButton.Text = text
							End If
						End If

						'使用可能状態を取得する
						Dim enabled As Boolean = command.Enabled
						'現在の状態と異なっていれば変更する
						If toolStripItem.Enabled <> enabled Then toolStripItem.Enabled = enabled

					Else
						' A hidden command's item also loses its text, so none of the command's
						' current Text or menu text remains on it.
						toolStripItem.Text = ""

					End If
				End If
			End If
		Next

	End Sub

End Class
