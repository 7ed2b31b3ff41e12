''' <summary>
''' ページイベント引数を定義します
''' </summary>
<System.Serializable()> _
Public Class SdoPageEventArgs
	Inherits System.EventArgs

	''' <summary>
	''' コンストラクタ
	''' </summary>
	''' <param name="page">対象ページ</param>
	Public Sub New(ByVal page As SdoPage)
		MyBase.New()
		Me.Page = page
	End Sub

	''' <summary>
	''' 対象ページを取得します
	''' </summary>
	Public ReadOnly Page As SdoPage = Nothing
End Class

''' <summary>
''' レイヤーイベント引数を定義します
''' </summary>
<System.Serializable()> _
Public Class SdoLayerEventArgs
	Inherits System.EventArgs

	''' <summary>
	''' コンストラクタ
	''' </summary>
	''' <param name="layer">対象レイヤー</param>
	Public Sub New(ByVal layer As SdoLayer)
		MyBase.New()
		Me.Layer = layer
	End Sub

	''' <summary>
	''' 対象レイヤーを取得します
	''' </summary>
	Public ReadOnly Layer As SdoLayer = Nothing
End Class

''' <summary>
''' マウスアクションイベント引数を定義します
''' </summary>
<System.Serializable()> _
Public Class SdoMouseEventArgs
	Inherits System.Windows.Forms.MouseEventArgs

	''' <summary>
	''' コンストラクタ
	''' </summary>
	Public Sub New(ByVal e As MouseEventArgs, ByVal worldLocation As SdoPoint)
		' Copies the button, clicks, X, Y and delta from e, which must not be Nothing. X and Y
		' stay in device units, and the world position is held separately.
		MyBase.New(e.Button, e.Clicks, e.X, e.Y, e.Delta)
		' This replaces the default point. If worldLocation is Nothing it is stored as
		' Nothing, and WorldX and WorldY then have no point to read.
		Me.WorldLocation = worldLocation
	End Sub

	''' <summary>
	''' 世界座標系でのマウスの位置を取得します
	''' </summary>
	Public ReadOnly WorldLocation As New SdoPoint()
	''' <summary>
	''' 世界座標系でのマウスのＸ座標値を取得します
	''' </summary>
	Public ReadOnly Property WorldX() As Double
		Get
			Return Me.WorldLocation.X
		End Get
	End Property
	''' <summary>
	''' 世界座標系でのマウスのＹ座標値を取得します
	''' </summary>
	Public ReadOnly Property WorldY() As Double
		Get
			Return Me.WorldLocation.Y
		End Get
	End Property

	''' <summary>
	''' ハンドスクロールイベントのときTrue
	''' </summary>
	Public Property IsHandScroll() As Boolean
		Get
			Return _isHandScroll
		End Get

		Friend Set(ByVal value As Boolean)
			' Only code in the same assembly can set this.
			_isHandScroll = value
		End Set
	End Property
	Private _isHandScroll As Boolean = False

End Class

''' <summary>
''' キャンセルできるマウスアクションイベント引数を定義します
''' </summary>
<System.Serializable()> _
Public Class SdoCancelMouseEventArgs
	Inherits SdoMouseEventArgs

	''' <summary>
	''' コンストラクタ
	''' </summary>
	Public Sub New(ByVal e As MouseEventArgs, ByVal worldLocation As SdoPoint)
		MyBase.New(e, worldLocation)
	End Sub

	''' <summary>
	''' イベントのキャンセルが行われた場合 True が設定されます
	''' </summary>
	Public Cancel As Boolean = False
End Class

''' <summary>
''' マウス移動により検索するためのイベント引数を定義します
''' </summary>
<System.Serializable()> _
Public Class SdoPointSearchingEventArgs
	Inherits SdoMouseEventArgs

	''' <summary>
	''' 検索指示
	''' </summary>
	Public ReadOnly SearchPointDatas As SdoSearchPointDatas = Nothing

	''' <summary>
	''' 検索領域
	''' </summary>
	Public SearchFoundPointDatas As New SdoSearchFoundPointDatas()

	''' <summary>
	''' イベントのキャンセルが行われた場合 True が設定されます
	''' </summary>
	Public Cancel As Boolean = False

	''' <summary>
	''' コンストラクタ
	''' </summary>
	Public Sub New(ByVal mouseEventArgs As MouseEventArgs, ByVal worldLocation As SdoPoint, _
			ByVal searchPointDatas As SdoSearchPointDatas, ByVal cancel As Boolean)
		' FoundPoint starts at the mouse's world position and stays there unless a handler
		' replaces it.
		MyBase.New(mouseEventArgs, worldLocation)
		Me.SearchPointDatas = searchPointDatas
		Me.SearchFoundPointDatas.FoundPoint = worldLocation
		' Cancel is taken from the caller here rather than starting False.
		Me.Cancel = cancel
	End Sub

End Class

''' <summary>
''' コネクトポイントがヒットした時のイベント引数を定義します
''' </summary>
<System.Serializable()> _
Public Class SdoConnectPointHitEventArgs
	Inherits System.EventArgs

	''' <summary>
	''' コンストラクタ
	''' </summary>
	''' <param name="shape">コネクトポイントを持つ対象Shape</param>
	''' <param name="connecterIndex">コネクトポイントのインデックス</param>
	Public Sub New(ByVal shape As SdoShape, ByVal connecterIndex As Integer, ByRef location As SdoPoint)
		MyBase.New()
		Me.Shape = shape
		Me.ConnecterIndex = connecterIndex
		Me.Location = location
	End Sub

	''' <summary>
	''' コネクトポイントを持つ対象Shapeを取得します
	''' </summary>
	Public ReadOnly Shape As SdoShape = Nothing

	''' <summary>
	''' コネクトポイントのインデックスを取得します
	''' </summary>
	Public ReadOnly ConnecterIndex As Integer = 0

	''' <summary>
	'''　コネクトポイントの位置を返します
	''' </summary>
	Public ReadOnly Location As SdoPoint = New SdoPoint(0, 0)


End Class

''' <summary>
''' SdoCanvasのイベント通知に使用するイベント引数を定義します
''' </summary>
<System.Serializable()> _
Public Class SdoActionEventArgs
	Inherits System.EventArgs

	''' <summary>
	''' コンストラクタ
	''' </summary>
	Public Sub New(ByVal actionType As ShapeEventActionTypes, ByVal argument As Object)
		MyBase.New()
		Me.ActionType = actionType
		' Argument stays writable after construction, while ActionType does not.
		Me.Argument = argument
	End Sub

	''' <summary>
	''' イベントによるアクションのタイプを取得します
	''' </summary>
	Public ReadOnly ActionType As ShapeEventActionTypes

	''' <summary>
	''' イベントへの引数を取得します
	''' </summary>
	Public Argument As Object = Nothing
End Class

''' <summary>
''' Shape に対するイベント引数を定義します
''' </summary>
<System.Serializable()> _
Public Class SdoShapeEventArgs
	Inherits SdoActionEventArgs

	''' <summary>
	''' コンストラクタ
	''' </summary>
	Public Sub New(ByVal actionType As ShapeEventActionTypes, ByVal shape As SdoShape, ByVal argument As Object)
		MyBase.New(actionType, argument)
		Me.Shape = shape
	End Sub

	''' <summary>
	''' イベントが報告され操作が行われた対象 Shape を取得します
	''' </summary>
	Public ReadOnly Shape As SdoShape = Nothing
End Class

''' <summary>
''' キャンセルできる Shape に対するイベント引数を定義します
''' </summary>
<System.Serializable()> _
Public Class SdoCancelShapeEventArgs
	Inherits SdoShapeEventArgs

	''' <summary>
	''' コンストラクタ
	''' </summary>
	Public Sub New(ByVal actionType As ShapeEventActionTypes, ByVal shape As SdoShape, ByVal argument As Object)
		MyBase.New(actionType, shape, argument)
	End Sub

	''' <summary>
	''' イベントのキャンセルが行われた場合 True
	''' </summary>
	Public Cancel As Boolean = False
End Class

''' <summary>
''' Shapeの作図をユーザーに継続するか問い合わせるイベント引数を定義します
''' </summary>
<System.Serializable()> _
Public Class SdoShapeQueryContinueInputEventArgs
	Inherits System.EventArgs


	''' <summary>
	''' コンストラクタ
	''' </summary>
	''' <param name="lastLocation">直近の入力頂点位置</param>
	Public Sub New(ByVal lastLocation As SdoPoint)
		' Continue starts True, so input goes on unless a handler sets it to False.
		MyBase.New()
		Me.LastLocation = lastLocation
	End Sub

	''' <summary>
	''' 作成継続する場合 True が設定されます
	''' </summary>
	Public [Continue] As Boolean = True

	''' <summary>
	''' 直近の頂点位置
	''' </summary>
	Public LastLocation As SdoPoint
End Class

''' <summary>
''' 切取り矩形を作図するイベント引数を定義します
''' </summary>
<System.Serializable()> _
Public Class SdoRegionCreatingEventArgs
	Inherits SdoActionEventArgs

	''' <summary>
	''' コンストラクタ
	''' </summary>
	Public Sub New(ByVal actionType As ShapeEventActionTypes, ByVal shapeList As SdoShapeList, ByVal argument As Object, ByVal worldLocation As SdoPoint)
		MyBase.New(actionType, argument)
		Me.ShapeList = shapeList
		Me.WorldLocation = worldLocation
		' When a shape list is given, Cancel starts True, and handlers see a cancelled event
		' unless they reset it. Without a list, Cancel starts False.
		If shapeList IsNot Nothing Then
			Me.Cancel = True
		End If
	End Sub

	''' <summary>
	''' イベントが報告され操作が行われた対象 Shape を取得します
	''' </summary>
	Public ReadOnly ShapeList As SdoShapeList = Nothing

	''' <summary>
	''' イベントのキャンセルが行われた場合 True
	''' </summary>
	Public Cancel As Boolean = False

	Public ReadOnly WorldLocation As New SdoPoint()

End Class

''' <summary>
''' Shape の操作があったことを通知するイベント引数を定義します
''' </summary>
<System.Serializable()> _
Public Class SdoShapesEventArgs
	Inherits SdoActionEventArgs

	''' <summary>
	''' コンストラクタ
	''' </summary>
	Public Sub New(ByVal actionType As ShapeEventActionTypes, ByVal undoBuffer As SdoUndoBuffer, ByVal shape As SdoShape, ByVal argument As Object)
		MyBase.New(actionType, argument)
		Me.UndoBuffer = undoBuffer
		' A Nothing shape leaves ShapeList empty instead of adding a Nothing entry.
		If shape IsNot Nothing Then
			Me.ShapeList.Add(shape)
		End If
	End Sub

	''' <summary>
	''' コンストラクタ
	''' </summary>
	Public Sub New(ByVal actionType As ShapeEventActionTypes, ByVal undoBuffer As SdoUndoBuffer, ByVal shapeList As SdoShapeList, ByVal argument As Object)
		MyBase.New(actionType, argument)
		Me.UndoBuffer = undoBuffer
		If shapeList IsNot Nothing Then
			' The shapes go into this event's own list. If shapeList is Nothing, the list is
			' left empty.
			Me.ShapeList.AddRange(shapeList)
		End If
	End Sub

	''' <summary>
	''' UNDO バッファを取得します
	''' </summary>
	Public ReadOnly UndoBuffer As SdoUndoBuffer

	''' <summary>
	''' イベントが報告され操作が行われた対象 Shape を取得します
	''' </summary>
	Public ReadOnly ShapeList As New SdoShapeList()
End Class

''' <summary>
''' キャンセルできる Shape の操作を通知するイベント引数を定義します
''' </summary>
<System.Serializable()> _
Public Class SdoCancelShapesEventArgs
	Inherits SdoActionEventArgs


	''' <summary>
	''' コンストラクタ
	''' </summary>
	Public Sub New(ByVal actionType As ShapeEventActionTypes, ByVal undoBuffer As SdoUndoBuffer, ByVal shape As SdoShape, ByVal argument As Object)
		MyBase.New(actionType, argument)
		Me.UndoBuffer = undoBuffer
		If shape IsNot Nothing Then
			Me.ShapeList.Add(shape)
		End If
	End Sub

	''' <summary>
	''' コンストラクタ
	''' </summary>
	Public Sub New(ByVal actionType As ShapeEventActionTypes, ByVal undoBuffer As SdoUndoBuffer, ByVal shapeList As SdoShapeList, ByVal argument As Object)
		MyBase.New(actionType, argument)
		Me.UndoBuffer = undoBuffer
		If shapeList IsNot Nothing Then
			Me.ShapeList.AddRange(shapeList)
		End If
	End Sub

	''' <summary>
	''' コンストラクタ
	''' </summary>
	Public Sub New(ByVal actionType As ShapeEventActionTypes, ByVal undoBuffer As SdoUndoBuffer _
			, ByVal layerList As System.Collections.Generic.List(Of SdoLayer), ByVal shapeList As SdoShapeList _
			, ByVal argument As Object)

		MyBase.New(actionType, argument)
		Me.UndoBuffer = undoBuffer
		' Either list may be Nothing and is then left empty. Here LayerList and ShapeList are
		' writable fields, unlike the read-only ShapeList in SdoShapesEventArgs.
		If layerList IsNot Nothing Then
			Me.LayerList.AddRange(layerList)
		End If
		If shapeList IsNot Nothing Then
			Me.ShapeList.AddRange(shapeList)
		End If

	End Sub

	''' <summary>
	''' UNDO バッファを取得します
	''' </summary>
	Public ReadOnly UndoBuffer As SdoUndoBuffer

	''' <summary>
	''' 操作対象の属するColorLayerのリストを取得します
	''' </summary>
	Public LayerList As New System.Collections.Generic.List(Of SdoLayer)

	''' <summary>
	''' イベントが報告され操作が行われた対象 Shape を取得します
	''' </summary>
	Public ShapeList As New SdoShapeList()


	''' <summary>
	''' イベントのキャンセルが行われた場合 True
	''' </summary>
	Public Cancel As Boolean = False

End Class

''' <summary>
''' Shape を移動する X,Y オフセットがあることを通知するイベント引数を定義します
''' </summary>
<System.Serializable()> _
Public Class SdoOffsetCancelShapesEventArgs
	Inherits SdoCancelShapesEventArgs


	''' <summary>
	''' コンストラクタ
	''' </summary>
	Public Sub New(ByVal actionType As ShapeEventActionTypes, ByVal undoBuffer As SdoUndoBuffer, ByVal offset As SdoPoint, ByVal shape As SdoShape, ByVal argument As Object)
		MyBase.New(actionType, undoBuffer, shape, argument)
		' The offset is stored as passed and may be Nothing.
		Me.Offset = offset
	End Sub

	''' <summary>
	''' コンストラクタ
	''' </summary>
	Public Sub New(ByVal actionType As ShapeEventActionTypes, ByVal undoBuffer As SdoUndoBuffer, ByVal offset As SdoPoint, ByVal shapeList As SdoShapeList, ByVal argument As Object)
		MyBase.New(actionType, undoBuffer, shapeList, argument)
		Me.Offset = offset
	End Sub

	''' <summary>
	''' コンストラクタ
	''' </summary>
	Public Sub New(ByVal actionType As ShapeEventActionTypes, ByVal undoBuffer As SdoUndoBuffer, ByVal offset As SdoPoint, ByVal layerList As System.Collections.Generic.List(Of SdoLayer), ByVal shapeList As SdoShapeList, ByVal argument As Object)
		MyBase.New(actionType, undoBuffer, layerList, shapeList, argument)
		Me.Offset = offset
	End Sub

	''' <summary>
	''' オフセットを取得します
	''' </summary>
	Public Offset As SdoPoint
End Class

''' <summary>
''' SdoShapeEditHandleに対するイベント引数
''' </summary>
<System.Serializable()> _
Public Class SdoShapeEditHandleEventArgs
	Inherits SdoShapeEventArgs

	''' <summary>
	''' コンストラクタ
	''' </summary>
	Public Sub New(ByVal shape As SdoShape, ByVal editHandle As SdoShapeEditHandle, ByVal offsetX As Double, ByVal offsetY As Double, ByVal argument As Object)
		' The action type is always EditHandleMove, whatever handle was moved.
		MyBase.New(ShapeEventActionTypes.EditHandleMove, shape, argument)
		Me.EditHandle = editHandle
		Me.OffsetX = offsetX
		Me.OffsetY = offsetY
	End Sub

	''' <summary>
	''' 操作された編集ハンドルを取得します
	''' </summary>
	Public ReadOnly EditHandle As SdoShapeEditHandle

	''' <summary>
	''' 編集ハンドルの移動量(X)
	''' </summary>
	Public ReadOnly OffsetX As Double = 0

	''' <summary>
	''' 編集ハンドルの移動量(Y)
	''' </summary>
	Public ReadOnly OffsetY As Double = 0
End Class

''' <summary>
''' SdoShapeEditHandleに対するイベント引数
''' </summary>
<System.Serializable()> _
Public Class SdoShapeEditHandleDrawEventArgs
	Inherits SdoShapeEditHandleEventArgs

	''' <summary>
	''' コンストラクタ
	''' </summary>
	Public Sub New(ByVal drawArgs As SdoMouseActionDrawArgs, ByVal shape As SdoShape, ByVal editHandle As SdoShapeEditHandle, ByVal offsetX As Double, ByVal offsetY As Double, ByVal argument As Object)
		MyBase.New(shape, editHandle, offsetX, offsetY, argument)
		Me.DrawArgs = drawArgs
	End Sub

	''' <summary>
	''' 描画処理に必要な情報が格納されています
	''' </summary>
	Public ReadOnly DrawArgs As SdoMouseActionDrawArgs = Nothing
End Class

''' <summary>
''' キャンセルできるSdoShapeEditHandleに対するイベント引数
''' </summary>
<System.Serializable()> _
Public Class SdoCancelShapeEditHandleEventArgs
	Inherits SdoShapeEditHandleEventArgs

	''' <summary>
	''' コンストラクタ
	''' </summary>
	Public Sub New(ByVal undoBuffer As SdoUndoBuffer, ByVal shape As SdoShape, ByVal editHandle As SdoShapeEditHandle, ByVal offsetX As Double, ByVal offsetY As Double, ByVal beforePin As SdoPoint, ByVal argument As Object)
		MyBase.New(shape, editHandle, offsetX, offsetY, argument)
		Me.UndoBuffer = undoBuffer
		' This replaces the default point with beforePin as passed.
		Me.BeforePin = beforePin
	End Sub

	''' <summary>
	''' UNDO バッファを取得します
	''' </summary>
	Public ReadOnly UndoBuffer As SdoUndoBuffer

	''' <summary>
	''' イベントのキャンセルが行われた場合 True
	''' </summary>
	Public Cancel As Boolean = False

	''' <summary>
	''' 移動する前のピン座標
	''' </summary>
	Public BeforePin As New SdoPoint()
End Class

''' <summary>
''' メッセージイベント引数を定義します
''' </summary>
<System.Serializable()> _
Public Class SdoMessageEventArgs
	Inherits System.EventArgs

	''' <summary>
	''' コンストラクタ
	''' </summary>
	Public Sub New(ByVal text As String)
		Me.text = text
	End Sub

	''' <summary>
	''' メッセージ
	''' </summary>
	Public text As String = ""

End Class

''' <summary>
''' 距離や距離を表す図形外形サイズの測定結果イベント引数を定義します
''' </summary>
<System.Serializable()> _
Public Class SdoMeasuredEventArgs
	Inherits System.EventArgs


	''' <summary>
	''' コンストラクタ
	''' </summary>
	''' <param name="startLocation">開始位置</param>
	''' <param name="endLocation">終了位置</param>
	Public Sub New(ByVal startLocation As SdoPoint, ByVal endLocation As SdoPoint)
		MyBase.New()
		' Both locations are kept as passed, and a Nothing argument replaces the default
		' point.
		Me.StartLocation = startLocation
		Me.EndLocation = endLocation
	End Sub

	''' <summary>
	''' 距離や外形サイズを測定する開始位置
	''' </summary>
	Public StartLocation As New SdoPoint()

	''' <summary>
	''' 距離や外形サイズを測定する終了位置
	''' </summary>
	Public EndLocation As New SdoPoint()
End Class

''' <summary>
''' 処理状況の通告イベント引数を定義します
''' </summary>
<System.Serializable()> _
Public Class SdoProgressEventArgs
	Inherits System.EventArgs


	''' <summary>
	''' コンストラクタ
	''' </summary>
	''' <param name="value">値</param>
	Public Sub New(ByVal value As Integer)
		MyBase.New()
		Me.Value = value
	End Sub

	''' <summary>
	''' 処理の値
	''' </summary>
	Public ReadOnly Value As Integer = 0
End Class

''' <summary>
''' Shape操作で発生した例外情報を定義します
''' </summary>
<System.Serializable()> _
Public Class SdoShapeActionExceptionEventArgs
	Inherits EventArgs

	''' <summary>
	''' コンストラクタ
	''' </summary>
	''' <param name="exceptionType">例外種類</param>
	Public Sub New(ByVal exceptionType As SdoShapeActionExceptionTypes)
		' exceptionType can only be set here. The None default applies only until this
		' constructor runs.
		Me._exceptionType = exceptionType
	End Sub


	''' <summary>
	''' 例外種類
	''' </summary>
	Public ReadOnly Property exceptionType() As SdoShapeActionExceptionTypes
		Get
			Return Me._exceptionType
		End Get
	End Property
	Private _exceptionType As SdoShapeActionExceptionTypes = SdoShapeActionExceptionTypes.None

End Class

''' <summary>
''' スクロールバー表示設定変更イベント引数を定義します
''' </summary>
<System.Serializable()> _
Public Class SdoScrollBarSettingChangedEventArgs
	Inherits EventArgs

	''' <summary>
	''' スクロールバーの配置方向を指定します
	''' </summary>
	Public Enum Orientations
		''' <summary>
		''' Vertical is 0, so it is also the default value of Orientation.
		''' </summary>
		Vertical   '垂直方向
		Horizontal '水平方向
	End Enum

	''' <summary>
	''' コンストラクタ
	''' </summary>
	''' <param name="orientation">スクロールバーの配置方向</param>
	''' <param name="minimum">設定の最小値</param>
	''' <param name="maximum">設定の最大値</param>
	''' <param name="value">現在値</param>
	''' <param name="smallChange">矢印ボタンがクリックされた時の量</param>
	''' <param name="largeChange">スクロールバー本体がクリックされた時の量</param>
	Public Sub New(ByVal orientation As Orientations, ByVal minimum As Integer, ByVal maximum As Integer, ByVal value As Integer, ByVal smallChange As Integer, ByVal largeChange As Integer)
		' The values are stored without range checks, so Minimum <= Value <= Maximum is not
		' enforced.
		MyBase.New()
		Me.Orientation = orientation
		Me.Minimum = minimum
		Me.Maximum = maximum
		Me.Value = value
		Me.SmallChange = smallChange
		Me.LargeChange = largeChange
	End Sub

	''' <summary>
	''' スクロールバーの配置方向
	''' </summary>
	Public ReadOnly Orientation As Orientations = Orientations.Vertical

	''' <summary>
	''' スクロールバー設定値の最小値
	''' </summary>
	Public ReadOnly Minimum As Integer = 0

	''' <summary>
	''' スクロールバー設定値の最大値
	''' </summary>
	Public ReadOnly Maximum As Integer = 0

	''' <summary>
	''' 現在値(スクロールバーのスライダの位置に対応)
	''' </summary>
	Public ReadOnly Value As Integer = 0

	''' <summary>
	''' 小変化量（スクロールバーの矢印ボタンがクリックされた時のバーの変化値）
	''' </summary>
	Public ReadOnly SmallChange As Integer = 0

	''' <summary>
	''' 大変化量（スクロールバーのバー本体がクリックされた時のバーの変化値）
	''' </summary>
	Public ReadOnly LargeChange As Integer = 0

	''' <summary>
	''' 表示用文字列の取得
	''' </summary>
	Public Overrides Function ToString() As String
		' The orientation prints by enum name, for example "Orientation=Horizontal Minimum=0
		' Maximum=100 Value=10 SmallChange=1 LargeChange=20".
		Return String.Format("Orientation={0} Minimum={1} Maximum={2} Value={3} SmallChange={4} LargeChange={5}", _
			Orientation, Minimum, Maximum, Value, SmallChange, LargeChange)
	End Function
End Class
