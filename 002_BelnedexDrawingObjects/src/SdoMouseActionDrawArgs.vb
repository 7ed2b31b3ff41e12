'------------------------------------------------------------------------------
'　クラス　SdoMouseActionDrawArgs
'
'・内容
'　マウスアクション時に必要な描画パラメータを定義するクラスです
'
'------------------------------------------------------------------------------
''' <summary>
''' マウスアクション時に必要な描画パラメータを定義するクラスです
''' </summary>
Public Class SdoMouseActionDrawArgs
	Inherits SdoShapeDrawArgs

	''' <summary>
	''' コンストラクタ
	''' </summary>
	Public Sub New(ByVal device As SdoDevice, ByVal shapeDrawArgs As SdoShapeDrawArgs)
		' The base copy constructor disposes its own default connect-point and location-point pens
		' and brush, then takes the same instances from shapeDrawArgs, so both objects share them.
		MyBase.New(device, shapeDrawArgs)
	End Sub

	''' <summary>
	''' 描画用ペン
	''' </summary>
	Public DrawPen As Pen = Nothing

	''' <summary>
	''' 補助描画用ペン
	''' </summary>
	Public SupportDrawPen As Pen = Nothing

	''' <summary>
	''' 交点を求めるための無限極線分を描画するペン
	''' </summary>
	Public PoleLinePen As Pen = Nothing

	''' <summary>
	''' 範囲を示す矩形を描画するペン
	''' </summary>
	Public SelectionRectPen As Pen = Nothing

	''' <summary>
	''' Like the pens above, these snap pens are only referenced here; Dispose sets them to Nothing
	''' and does not call Dispose on them.
	''' </summary>
	Public SnapGridPen As Pen = Nothing
	Public SnapIntersectPointPen As Pen = Nothing
	Public SnapTipPointPen As Pen = Nothing
	Public SnapMiddlePointPen As Pen = Nothing
	Public SnapOnLinePointPen As Pen = Nothing
	Public SnapConnectPointPen As Pen = Nothing
	Public SnapConnectPointShapePen As Pen = Nothing
	Public SnapRightAngleNearConnectPointPen As Pen = Nothing
	Public SnapLineIntervalPointPen As Pen = Nothing
	Public SnapPoleLineOnPointPen As Pen = Nothing

	''' <summary>
	''' 接続できる接続点を示すブラシ
	''' </summary>
	Public FitConnectPointBrush As Brush = Nothing
	''' <summary>
	''' アクティブな編集ハンドルを描画するブラシ
	''' </summary>
	Public ActiveEditHandleBrush As Brush = Nothing

	''' <summary>
	''' デストラクタ
	''' </summary>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		' Uses the base class's protected _isDisposed flag, which the base Dispose sets, so a
		' second call skips both this body and the base call.
		If Not _isDisposed Then

			' This branch is empty, so the pens and brushes held here are not disposed; the code
			' that created them keeps that job.
			If disposing Then
				'Release managed Objects
			End If

			' Dropping the references keeps a disposed instance from holding objects that may
			' already be disposed elsewhere.
			Me.DrawPen = Nothing
			Me.SupportDrawPen = Nothing
			Me.PoleLinePen = Nothing
			Me.SelectionRectPen = Nothing

			Me.SnapGridPen = Nothing
			Me.SnapIntersectPointPen = Nothing
			Me.SnapTipPointPen = Nothing
			Me.SnapMiddlePointPen = Nothing
			Me.SnapOnLinePointPen = Nothing
			Me.SnapConnectPointPen = Nothing
			Me.SnapConnectPointShapePen = Nothing
			Me.SnapRightAngleNearConnectPointPen = Nothing
			Me.SnapLineIntervalPointPen = Nothing
			Me.SnapPoleLineOnPointPen = Nothing

			Me.FitConnectPointBrush = Nothing
			Me.ActiveEditHandleBrush = Nothing

			' The base call comes last inside the guard; it clears Device and the shared
			' connect-point and location-point objects and sets the flag.
			MyBase.Dispose(disposing)
		End If
	End Sub

End Class

''' <summary>
''' 図形を選択表示するときに必要な描画パラメータを定義するクラスです
''' </summary>
Public Class SdoShapeSelectionDrawArgs
	Implements IDisposable

	''' <summary>
	''' DisposeBase が呼ばれて破棄済みかどうかのフラグ取得
	''' </summary>
	Protected _disposed As Boolean = False

	''' <summary>
	''' Only Device is set; every pen and brush stays Nothing until a caller assigns it.
	''' </summary>
	Public Sub New(ByVal device As SdoDevice)
		Me.Device = device
	End Sub

	''' <summary>
	''' コピーコンストラクタ
	''' </summary>
	Public Sub New(ByVal d As SdoShapeSelectionDrawArgs)
		' Copies references only, so the copy and d share the same Pen and Brush objects, and
		' disposing one of them through either instance affects both.
		MyBase.New()
		Me.Device = d.Device
		Me.DrawPenOfBase = d.DrawPenOfBase
		Me.DrawPen = d.DrawPen
		Me.RegionBrush = d.RegionBrush
		Me.EditHandleOuterPen = d.EditHandleOuterPen
		Me.EditHandlePinPen = d.EditHandlePinPen
		Me.EditHandleMovePen = d.EditHandleMovePen
		Me.EditHandleDeformPen = d.EditHandleDeformPen
		Me.EditHandleAdjustPen = d.EditHandleAdjustPen
		Me.EditHandleLockedBrush = d.EditHandleLockedBrush
	End Sub

	''' <summary>
	''' コンストラクタ
	''' </summary>
	Public Sub New( _
			ByVal d As SdoShapeDrawArgs, _
			ByVal shapeDrawArgs As SdoShapeDrawArgs, _
			ByVal drawPenOfBase As Pen, _
			ByVal drawPen As Pen, _
			ByVal regionBrush As Brush, _
			ByVal editHandleOuterPen As Pen, _
			ByVal editHandlePinPen As Pen, _
			ByVal editHandleMovePen As Pen, _
			ByVal editHandleDeformPen As Pen, _
			ByVal editHandleAdjustPen As Pen, _
			ByVal editHandleLockedBrash As Brush _
	)
		MyBase.New()

		' Only Device is taken from d; the pens and brushes come from the arguments as given.
		Me.Device = d.Device
		Me.DrawPen = drawPen
		Me.DrawPenOfBase = drawPenOfBase
		Me.RegionBrush = regionBrush
		Me.EditHandleOuterPen = editHandleOuterPen
		Me.EditHandlePinPen = editHandlePinPen
		Me.EditHandleMovePen = editHandleMovePen
		Me.EditHandleDeformPen = editHandleDeformPen
		Me.EditHandleAdjustPen = editHandleAdjustPen
		Me.EditHandleLockedBrush = editHandleLockedBrash
	End Sub

	''' <summary>
	''' 描画デバイスクラス
	''' </summary>
	Public Device As SdoDevice = Nothing

	''' <summary>
	''' 描画用ペン（ベース）
	''' </summary>
	Public DrawPenOfBase As Pen = Nothing

	''' <summary>
	''' 描画用ペン
	''' </summary>
	Public DrawPen As Pen = Nothing

	''' <summary>
	''' 範囲描画用ブラシ
	''' </summary>
	Public RegionBrush As Brush = Nothing

	''' <summary>
	''' アウター編集ハンドル描画用ペン
	''' </summary>
	Public EditHandleOuterPen As Pen = Nothing
	''' <summary>
	''' ピン編集ハンドル描画用ペン
	''' </summary>
	Public EditHandlePinPen As Pen = Nothing
	''' <summary>
	''' 移動編集ハンドル描画用ペン
	''' </summary>
	Public EditHandleMovePen As Pen = Nothing
	''' <summary>
	''' 変形編集ハンドル描画用ペン
	''' </summary>
	Public EditHandleDeformPen As Pen = Nothing
	''' <summary>
	''' 調整編集ハンドル描画用ペン
	''' </summary>
	Public EditHandleAdjustPen As Pen = Nothing
	''' <summary>
	''' ロック編集ハンドル描画用ブラシ
	''' </summary>
	Public EditHandleLockedBrush As Brush = Nothing

	''' <summary>
	''' GC により開放
	''' </summary>
	Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
		' Runs the release path once, then suppresses finalization.
		Me.Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

	''' <summary>
	''' デストラクタ
	''' </summary>
	Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
		' Same one-time guard pattern; the disposing branch is empty, so the fields below are
		' cleared without being disposed.
		If Me._disposed = False Then
			If disposing = True Then
				' Release managed resources
			End If

			Me.Device = Nothing
			Me.DrawPenOfBase = Nothing
			Me.DrawPen = Nothing
			Me.RegionBrush = Nothing
			Me.EditHandleOuterPen = Nothing
			Me.EditHandlePinPen = Nothing
			Me.EditHandleMovePen = Nothing
			Me.EditHandleDeformPen = Nothing
			Me.EditHandleAdjustPen = Nothing
			Me.EditHandleLockedBrush = Nothing

			' Set last so a repeated Dispose call leaves the already-cleared fields alone.
			Me._disposed = True
		End If
	End Sub

End Class
