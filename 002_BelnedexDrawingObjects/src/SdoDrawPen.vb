''' <summary>
''' 描画用ペンを定義するクラスです
''' </summary>
<System.Serializable()> _
Public Class SdoDrawPen
	Implements IDisposable

	''' <summary>
	''' Stores the pen and caps without copying them, so this instance owns them and Dispose
	''' releases all three; either cap may be Nothing when FromParam kept a built-in line cap.
	''' </summary>
	Public Sub New(ByVal pen As Pen, ByVal newCustomStartCap As Drawing2D.CustomLineCap, ByVal newCustomEndCap As Drawing2D.CustomLineCap)
		MyBase.New()
		Me.Pen = pen
		Me._newCustomStartCap = newCustomStartCap
		Me._newCustomEndCap = newCustomEndCap
	End Sub

	''' <summary>
	''' ペン
	''' </summary>
	Public Pen As Pen = Nothing

#Region " カスタムキャップ "

	''' <summary>
	''' Dispose disposes the caps and then drops these references.
	''' </summary>
	Private _newCustomStartCap As Drawing2D.CustomLineCap = Nothing
	''' <summary>
	''' Stays Nothing unless FromParam built an arrow cap for the end point, and Dispose checks for
	''' Nothing before releasing it.
	''' </summary>
	Private _newCustomEndCap As Drawing2D.CustomLineCap = Nothing

#End Region

	''' <summary>
	''' DisposeBase が呼ばれて破棄済みかどうかのフラグ取得
	''' </summary>
	Private _isDisposed As Boolean = False

	''' <summary>
	''' デストラクタ
	''' </summary>
	Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
		' Guard so a second Dispose call does nothing, and the pen and caps are never disposed
		' twice.
		If Not _isDisposed Then

			' Only when disposing is True are the pen and caps disposed; with False only the
			' references below are dropped.
			If disposing Then
				'Release managed Objects
				If Me.Pen IsNot Nothing Then Me.Pen.Dispose()
				' The caps are separate GDI+ objects from the pen they were assigned to, so each
				' one needs its own Dispose after the pen is released.
				If Me._newCustomStartCap IsNot Nothing Then Me._newCustomStartCap.Dispose()
				If Me._newCustomEndCap IsNot Nothing Then Me._newCustomEndCap.Dispose()
			End If

			' References are cleared whether or not disposing is True, so later use of Pen on a
			' disposed instance sees Nothing.
			Me.Pen = Nothing
			Me._newCustomStartCap = Nothing
			Me._newCustomEndCap = Nothing

			_isDisposed = True
		End If
	End Sub

	''' <summary>
	''' GC により開放
	''' </summary>
	Public Overloads Sub Dispose() Implements IDisposable.Dispose
		' Runs the full release path, then suppresses finalization because nothing is left for it
		' to free.
		Me.Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

	''' <summary>
	''' ペン幅を得ます
	''' </summary>
	Public Shared Function GetDrawPenWidth(ByVal lineWidth As Single, ByVal d As SdoShapeDrawArgs) _
			As Single
		' Width stays 0 when d is Nothing or LineWidthDraw is False; a GDI+ pen of width 0 draws
		' one device pixel wide.
		Dim drawPenWidth As Single = 0
		If d IsNot Nothing Then
			If d.LineWidthDraw Then
				' Converts a world-unit width by the device scale, e.g. lineWidth 0.5 with
				' ViewWorldPerDeviceX 4 gives 2.0.
				drawPenWidth = CSng(lineWidth * d.Device.ViewWorldPerDeviceX)
			End If
		End If
		Return drawPenWidth
	End Function

	''' <summary>
	''' 描画ペンを作成します
	''' </summary>
	''' <param name="d">描画用パラメータ</param>
	''' <param name="layer">描画レイヤー</param>
	''' <param name="lineColor">ペン色値</param>
	''' <param name="lineStyle">ペンスタイル</param>
	''' <param name="lineWidth">ペン幅</param>
	''' <param name="lineWidthIsPixel">ペン幅はピクセル数値か否か</param>
	Public Shared Function FromParam( _
			ByVal d As SdoShapeDrawArgs, ByVal layer As SdoLayer, _
			ByVal lineColor As Color, ByVal lineStyle As Drawing2D.DashStyle, _
			ByVal lineWidth As Single, ByVal lineWidthIsPixel As Boolean) As SdoDrawPen

		' Passes Nothing for both tip styles, so the returned pen keeps the round start and end
		' caps and owns no custom caps.
		Return SdoDrawPen.FromParam(d, layer, lineColor, lineStyle, lineWidth, lineWidthIsPixel, _
			Nothing, Nothing)
	End Function

	''' <summary>
	''' 描画ペンを作成します
	''' </summary>
	''' <param name="d">描画用パラメータ</param>
	''' <param name="layer">描画レイヤー</param>
	''' <param name="lineColor">ペン色値</param>
	''' <param name="lineStyle">ペンスタイル</param>
	''' <param name="lineWidth">ペン幅</param>
	''' <param name="lineWidthIsPixel">ペン幅はピクセル数値か否か</param>
	''' <param name="lineStartTipPointStyleInfo">線端点の図形スタイル(開始点)</param>
	''' <param name="lineEndTipPointStyleInfo">線端点の図形スタイル(終了点)</param>
	Public Shared Function FromParam( _
			ByVal d As SdoShapeDrawArgs, _
			ByVal layer As SdoLayer, _
			ByVal lineColor As Color, _
			ByVal lineStyle As Drawing2D.DashStyle, _
			ByVal lineWidth As Single, _
			ByVal lineWidthIsPixel As Boolean, _
			ByVal lineStartTipPointStyleInfo As SdoLineTipPointStyleInfo, _
			ByVal lineEndTipPointStyleInfo As SdoLineTipPointStyleInfo) _
			As SdoDrawPen

		' Colour priority: a non-empty d.ShapeColor wins, then a non-empty layer.DrawColor, then
		' lineColor; d must not be Nothing because d.ShapeColor is read directly.
		Dim drawLineColor As Color = lineColor
		If Not SdoTools.IsColorEmpty(d.ShapeColor) Then
			drawLineColor = d.ShapeColor
		Else
			If layer IsNot Nothing AndAlso Not SdoTools.IsColorEmpty(layer.DrawColor) Then
				drawLineColor = layer.DrawColor
			End If
		End If
		' Grey conversion runs before the black and white check below, so that check sees the
		' converted colour.
		If d.Monochrome Then
			drawLineColor = SdoTools.ConvGrayScaleColor(drawLineColor)
		End If

		' Comparing ARGB integers ignores colour names, so FromArgb(255,0,0,0) matches
		' Color.Black, while a semi-transparent black does not.
		Dim i As Integer = drawLineColor.ToArgb
		If i = Color.Black.ToArgb Then
			' Black becomes White on dark paper and White becomes Black on light paper, keeping
			' lines visible; every other colour is left as it is.
			If d.PaperColorRightDarkMode = SdoColorRightDarkModes.Dark Then
				drawLineColor = Color.White
			End If
		ElseIf i = Color.White.ToArgb Then
			If d.PaperColorRightDarkMode = SdoColorRightDarkModes.Light Then
				drawLineColor = Color.Black
			End If
		End If

		Dim outputPen As Pen = Nothing

		' A zero width or LineWidthDraw = False gives New Pen(color), which GDI+ creates one unit
		' wide.
		If d.LineWidthDraw AndAlso Not _
				(lineWidth = 0) Then
			' A pixel width is used as given; otherwise the world width is scaled by
			' GetDrawPenWidth, e.g. 3 world units at scale 0.5 gives 1.5.
			If lineWidthIsPixel Then
				outputPen = New Pen(drawLineColor, lineWidth)
			Else
				outputPen = New Pen(drawLineColor, GetDrawPenWidth(lineWidth, d))
			End If
		Else
			outputPen = New Pen(drawLineColor)
		End If
		' Round joins and caps are the defaults, and the tip styles below may replace the start
		' and end caps.
		outputPen.DashStyle = lineStyle
		outputPen.LineJoin = Drawing2D.LineJoin.Round
		outputPen.StartCap = Drawing2D.LineCap.Round
		outputPen.EndCap = Drawing2D.LineCap.Round

		Dim newCustomStartCap As Drawing2D.CustomLineCap = Nothing
		Dim newCustomEndCap As Drawing2D.CustomLineCap = Nothing

		' Measured after the width is set; e.g. a width of exactly 1.0 gives False, so a style
		' asking for an arrow cap falls back to its plain LineCap.
		Dim isPenWidthOverOne As Boolean = outputPen.Width > 1.0F

		If Not lineStartTipPointStyleInfo Is Nothing Then
			Dim style As SdoLineTipPointStyle = lineStartTipPointStyleInfo.LineTipPointStyle
			If Not style Is Nothing Then
				If isPenWidthOverOne AndAlso _
						style.AdjustableArrowCapUse Then
					' AdjustableArrowCap width and height are multiples of the pen width, so the
					' drawn arrow grows with the line.
					newCustomStartCap = New System.Drawing.Drawing2D.AdjustableArrowCap( _
						Convert.ToSingle(lineStartTipPointStyleInfo.ScaleWidth), _
						Convert.ToSingle(lineStartTipPointStyleInfo.ScaleHeight))
					' The new cap is also kept in a local so the returned SdoDrawPen can dispose
					' it later.
					outputPen.CustomStartCap = newCustomStartCap
				Else
					' The style's built-in LineCap replaces the Round default set above.
					outputPen.StartCap = style.LineCap
				End If
			End If
		End If

		' The end point follows the same rules as the start point, using the end style info and
		' the pen's end cap.
		If Not lineEndTipPointStyleInfo Is Nothing Then
			Dim style As SdoLineTipPointStyle = lineEndTipPointStyleInfo.LineTipPointStyle
			If Not style Is Nothing Then
				If isPenWidthOverOne AndAlso _
						style.AdjustableArrowCapUse Then
					newCustomEndCap = New System.Drawing.Drawing2D.AdjustableArrowCap( _
						Convert.ToSingle(lineEndTipPointStyleInfo.ScaleWidth), _
						Convert.ToSingle(lineEndTipPointStyleInfo.ScaleHeight))
					outputPen.CustomEndCap = newCustomEndCap
				Else
					outputPen.EndCap = style.LineCap
				End If
			End If
		End If

		' Disposing the returned SdoDrawPen also disposes the pen and its caps.
		Return New SdoDrawPen(outputPen, newCustomStartCap, newCustomEndCap)
	End Function
End Class

''' <summary>
''' 環境定義で指定できる各部色を定義します
''' </summary>
<System.Serializable()> _
Public Class SdoEnvironmentColors
	''' <summary>
	''' デフォルトコンストラクタ
	''' </summary>
	Public Sub New()
	End Sub

	''' <summary>
	''' コピーコンストラクタ
	''' </summary>
	Public Sub New(ByVal environmentColors As SdoEnvironmentColors)
		Me.Background = environmentColors.Background
		Me.BackgroundLayer = environmentColors.BackgroundLayer
		Me.ReferenceViewLayer = environmentColors.ReferenceViewLayer
		Me.Paper = environmentColors.Paper
		Me.PaperBorder = environmentColors.PaperBorder
		Me.PaperHeader = environmentColors.PaperHeader
		Me.PaperHardMargin = environmentColors.PaperHardMargin
		Me.PageOrigin = environmentColors.PageOrigin
	End Sub

	''' <summary>
	''' 背景色を取得／設定します
	''' </summary>
	Public Background As Color = Color.Wheat
	''' <summary>
	''' 背景レイヤー色を取得／設定します
	''' </summary>
	Public BackgroundLayer As Color = Color.FromArgb(192, 192, 192)
	''' <summary>
	''' 参照ビューレイヤー色を取得／設定します
	''' </summary>
	Public ReferenceViewLayer As Color = Color.FromArgb(192, 192, 192)
	''' <summary>
	''' 用紙色を取得／設定します
	''' </summary>
	Public Paper As Color = Color.White
	''' <summary>
	''' 用紙枠色を取得／設定します
	''' </summary>
	Public PaperBorder As Color = Color.Black
	''' <summary>
	''' ページヘッダー色を取得／設定します
	''' </summary>
	Public PaperHeader As Color = Color.Black
	''' <summary>
	''' 用紙ハードマージン色を取得／設定します
	''' </summary>
	Public PaperHardMargin As Color = Color.White
	''' <summary>
	''' ページの原点色を取得／設定します
	''' </summary>
	Public PageOrigin As Color = Color.Red

End Class
