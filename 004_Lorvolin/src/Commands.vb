Imports Belnedex.DrawingObjects
''' <summary>
''' コマンドオブジェクト一覧を保持するクラス。
''' </summary>
''' <remarks></remarks>
Public Class Commands
	''' <summary>
	''' 描画用紙設定ダイアログの初期設定値を設定するコマンド。
	''' </summary>
	''' <remarks></remarks>
	Public ReadOnly DrawingPaperSize As DrawingPaperSizeCommand = Nothing
	''' <summary>
	''' Undoコマンド。
	''' </summary>
	''' <remarks></remarks>
	Public ReadOnly Undo As UndoCommand = Nothing
	''' <summary>
	''' Redoコマンド。
	''' </summary>
	''' <remarks></remarks>
	Public ReadOnly Redo As RedoCommand = Nothing
	''' <summary>
	''' 削除コマンド。
	''' </summary>
	''' <remarks></remarks>
	Public ReadOnly Delete As DeleteCommand = Nothing
	''' <summary>
	''' 全て選択コマンド。
	''' </summary>
	''' <remarks></remarks>
	Public ReadOnly SelectAll As SelectAllCommand = Nothing
	''' <summary>
	''' レイヤー設定コマンド。
	''' </summary>
	''' <remarks></remarks>
	Public ReadOnly LayersProperty As LayersPropertyCommand = Nothing
	''' <summary>
	''' グリッドラインの表示コマンド。
	''' </summary>
	''' <remarks></remarks>
	Public ReadOnly GridlineView As GridlineViewCommand = Nothing
	'''<summary>
	'''グリッドの設定コマンド。
	'''</summary>
	'''<remarks></remarks>
	Public ReadOnly GridProperty As GridPropertyCommand = Nothing
	''' <summary>
	''' 図形のプロパティを設定するコマンド。
	''' </summary>
	Public ReadOnly ShapeProperty As ShapePropertyCommand = Nothing
	''' <summary>
	''' 全体表示のモードに変更するコマンド。
	''' </summary>
	Public ReadOnly ZoomAll As ZoomAllCommand = Nothing
	''' <summary>
	''' ズームインを開始するコマンド。
	''' </summary>
	Public ReadOnly ZoomIn As ZoomInCommand = Nothing
	''' <summary>
	''' ズームアウトを開始するコマンド。
	''' </summary>
	Public ReadOnly ZoomOut As ZoomOutCommand = Nothing
	''' <summary>
	''' 領域のズームを開始するコマンド。
	''' </summary>
	Public ReadOnly ZoomArea As ZoomAreaCommand = Nothing
	''' <summary>
	''' パンモードへ遷移するコマンド。
	''' </summary>
	Public ReadOnly GripScroll As GripScrollCommand = Nothing

	''' <summary>
	''' Although not ReadOnly, this field is public and so is still picked up by Items.
	''' </summary>
	Public RotationCommand As RotationShapesCommand = Nothing

	Private _items As List(Of CommandBase) = Nothing
	Private ReadOnly Property Items() As List(Of CommandBase)
		Get
			' The list is built once on first use. A command assigned to a field afterwards is not
			' included.
			If _items Is Nothing Then
				_items = New List(Of CommandBase)

				' Type.GetFields() returns only public fields, so _items and _root are never
				' included. Fields left Nothing are skipped by the TryCast check.
				Dim infos() As System.Reflection.FieldInfo = Me.GetType.GetFields

				Dim info As System.Reflection.FieldInfo
				For Each info In infos
					Dim command As CommandBase = TryCast(info.GetValue(Me), CommandBase)
					If Not command Is Nothing Then
						_items.Add(command)
					End If
				Next
			End If
			Return _items
		End Get
	End Property

	Private _root As Lorvolin.Root = Nothing

	''' <summary>
	''' コンストラクタ。
	''' </summary>
	''' <param name="root"><see cref="Lorvolin.Root">Root</see>オブジェクト</param>
	''' <remarks></remarks>
	Public Sub New(ByVal root As Lorvolin.Root)
		_root = root
		' ReadOnly fields can be assigned only here. Commands given Nothing as the second
		' argument are created without an image.
		DrawingPaperSize = New DrawingPaperSizeCommand(_root, Nothing)
		Undo = New UndoCommand(_root, Lorvolin.Properties.Resources.Edit_Undo)
		Redo = New RedoCommand(_root, Lorvolin.Properties.Resources.Edit_Redo)
		Delete = New DeleteCommand(_root, Lorvolin.Properties.Resources.Delete)
		ShapeProperty = New ShapePropertyCommand(_root, Lorvolin.Properties.Resources.Properties)
		ZoomAll = New ZoomAllCommand(_root, Lorvolin.Properties.Resources.toolbox_zoomall)
		ZoomIn = New ZoomInCommand(_root, Lorvolin.Properties.Resources.toolbox_zoomin)
		ZoomOut = New ZoomOutCommand(_root, Lorvolin.Properties.Resources.toolbox_zoomout)
		SelectAll = New SelectAllCommand(_root, Nothing)
		LayersProperty = New LayersPropertyCommand(_root, Nothing)
		GridlineView = New GridlineViewCommand(_root, Nothing)
		GridProperty = New GridPropertyCommand(_root, Nothing)
		ZoomArea = New ZoomAreaCommand(_root, Nothing)
		GripScroll = New GripScrollCommand(_root, Nothing)
		RotationCommand = New RotationShapesCommand(root, Nothing)
	End Sub

	''' <summary>
	''' ドキュメントに依存するリソースを解放
	''' </summary>
	''' <remarks></remarks>
	Public Sub DisposeDocumentResource()

		Dim item As CommandBase
		' Calls DisposeDocumentResource on every command held in a public field.
		For Each item In Me.Items

			'ドキュメントリソースの解放
			item.DisposeDocumentResource()
		Next
	End Sub
End Class
