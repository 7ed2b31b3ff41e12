''' <summary>
''' Shape を描画するためのパラメータを表します
''' </summary>
<System.Serializable()> _
Public Class SdoShapeDrawArgs
	Implements IDisposable

	''' <summary>
	''' Leaves every setting at its field default. Device is not serialized, so a deserialized
	''' copy has no device until one is assigned.
	''' </summary>
	Public Sub New(ByVal device As SdoDevice)
		Me.Device = device
	End Sub

	''' <summary>
	''' Copies the display settings from d onto another device, and d must not be Nothing. The
	''' pens and the brush are shared with d, not cloned, so a change to one is seen through
	''' both.
	''' </summary>
	Public Sub New(ByVal device As SdoDevice, ByVal d As SdoShapeDrawArgs)
		Me.Device = device
		Me.ConnectPointDrawPen.Dispose()
		Me.ConnectPointBackPen.Dispose()
		Me.LocationPointDrawPen.Dispose()
		Me.LocationPointFillBrash.Dispose()
		Me.ConnectPointDrawPen = d.ConnectPointDrawPen
		Me.ConnectPointBackPen = d.ConnectPointBackPen
		Me.LocationPointDrawPen = d.LocationPointDrawPen
		Me.LocationPointFillBrash = d.LocationPointFillBrash
		Me.PaperDraw = d.PaperDraw
		Me.OriginDraw = d.OriginDraw
		Me.GridDraw = d.GridDraw
		Me.PrintMode = d.PrintMode
		Me.ShapeColor = d.ShapeColor
		Me.LineWidthDraw = d.LineWidthDraw
		Me.LineWidthEdgeDraw = d.LineWidthEdgeDraw
		Me.FillDraw = d.FillDraw
		Me.StartingPointDraw = d.StartingPointDraw
		Me.FunctionPointsDraw = d.FunctionPointsDraw
		Me.PaperColorRightDarkMode = d.PaperColorRightDarkMode
		Me.Monochrome = d.Monochrome
		Me.CheckDivideImageInViewClipBounds = d.CheckDivideImageInViewClipBounds
		' Unlike the pens, the zoom quality gets its own instance built from the one in d.
		Me.ImageZoomQuality = New ImageZoomQuality(d.ImageZoomQuality)
	End Sub

	''' <summary>
	''' 描画デバイスクラス
	''' </summary>
	<System.NonSerialized()> _
	Public Device As SdoDevice = Nothing

	''' <summary>
	''' 接続点を描画するペンを取得／設定します
	''' </summary>
	Public ConnectPointDrawPen As New Pen(Color.Blue, 0)
	''' <summary>
	''' 接続点を描画する下地のペンを取得／設定します
	''' </summary>
	Public ConnectPointBackPen As New Pen(Color.White, 3)

	''' <summary>
	''' 座標点の描画に用いるペンを取得／設定します
	''' </summary>
	Public LocationPointDrawPen As New Pen(Color.Red, 0)
	''' <summary>
	''' 座標点の描画に用いるブラシを取得／設定します
	''' </summary>
	Public LocationPointFillBrash As Brush = New SolidBrush(Color.Red)

	''' <summary>
	''' 用紙を描画するかどうかを設定します
	''' </summary>
	Public PaperDraw As Boolean = True
	''' <summary>
	''' 座標原点を描画するかどうかを設定します
	''' </summary>
	Public OriginDraw As Boolean = True
	''' <summary>
	''' グリッドを描画するかどうかを設定します
	''' </summary>
	Public GridDraw As Boolean = True

	''' <summary>
	''' 印刷モードです
	''' </summary>
	Public PrintMode As Boolean = False

	''' <summary>
	''' Shape 描画色で、すべて優先的に使用されます
	''' </summary>
	Public ShapeColor As Color = Color.Empty
	''' <summary>
	''' 線幅の有無を指示します
	''' </summary>
	Public LineWidthDraw As Boolean = True
	''' <summary>
	''' 外形線を描画するのかを指示します
	''' </summary>
	Public LineWidthEdgeDraw As Boolean = False
	''' <summary>
	''' ベタ塗りを描画するのかを指示します
	''' </summary>
	Public FillDraw As Boolean = True
	''' <summary>
	''' 開始点の有無を指示します
	''' </summary>
	Public StartingPointDraw As Boolean = True
	''' <summary>
	''' ファンクション描画点(Shape.FunctionPoint)の描画の有無を指示します
	''' </summary>
	Public FunctionPointsDraw As Boolean = True

	''' <summary>
	''' 背景色の明暗
	''' </summary>
	Public PaperColorRightDarkMode As SdoColorRightDarkModes = SdoColorRightDarkModes.Dark
	''' <summary>
	''' モノクロモード
	''' </summary>
	Public Monochrome As Boolean = False

	''' <summary>
	''' イメージ描画時の品質(0が超低品質から99までの値)
	''' </summary>
	Public ImageZoomQuality As New ImageZoomQuality()

	''' <summary>
	''' イメージをビュー外クリッピング境界で分割するかどうかのフラグ
	''' </summary>
	Public CheckDivideImageInViewClipBounds As Boolean = True

	''' <summary>
	''' DisposeBase が呼ばれて破棄済みかどうかのフラグ取得
	''' </summary>
	Protected _isDisposed As Boolean = False

	''' <summary>
	''' デストラクタ
	''' </summary>
	Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
		' Runs only once, and later calls do nothing. The pens and the brush are not disposed
		' here, only dropped, because copies made by the copy constructor may still hold them.
		If Not _isDisposed Then

			If disposing Then
				'Release managed Objects
			End If

			Me.Device = Nothing
			Me.ConnectPointBackPen = Nothing
			Me.ConnectPointDrawPen = Nothing
			Me.LocationPointDrawPen = Nothing
			Me.LocationPointFillBrash = Nothing

			_isDisposed = True
		End If
	End Sub

	''' <summary>
	''' GC により開放
	''' </summary>
	Public Overloads Sub Dispose() Implements IDisposable.Dispose
		Me.Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

End Class
