' Maps a world coordinate system onto a pixel surface and draws on it with GDI+. The view is set
' by its world left/top corner and its world width/height. These values, with the pixel size
' recorded by Allocate, give the per-axis scales and the offsets that every Get* conversion uses.
' Drawing methods turn world points into clamped integer device points and pass them to the
' surface's Graphics. CopySurface then transfers the surface to another Graphics, either through a
' GDI copy made by DrawScreenGdiBitmap or through GDI+ DrawImage. Callers should allocate first,
' then set ViewWorldSize and ViewWorldLeftTop, before any conversion or drawing.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

''' <summary>
''' SdoDevice は グラフィックデバイス（デバイスコンテキスト）を表すクラスです。
''' </summary>
''' <remarks>
''' SdoDevice は グラフィックデバイス（デバイスコンテキスト）を表すクラスです。
''' 「OS→.NET Framework→＜この層＞→ハードウェアドライバ」は薄くなければならないので、
''' それぞれデバイス依存の処理でスレッドセーフであることは保証しない。
''' </remarks>
<Serializable()>
Public NotInheritable Class SdoDevice
    Implements IDisposable

    ''' <summary>
    ''' These bounds limit the device coordinates produced by GetDevicePoint and GetDevicePointReal,
    ''' so world points far outside the view are clamped to ±8388607 pixels instead of overflowing
    ''' the Int32 conversion.
    ''' </summary>
    Private Const _deviceMaxValue As Integer = 8388607
    Private Const _deviceMinValue As Integer = -8388607

    ''' <summary>
    ''' Creates a new 24-bit surface of the given pixel size that this device owns. The flag only
    ''' decides whether Dispose disposes the surface or just drops the reference.
    ''' </summary>
    Public Sub New(ByVal size As System.Drawing.Size, ByVal isSharedSurface As Boolean)
        MyBase.New()
        _isSharedSurface = isSharedSurface
        Allocate(size)
    End Sub
    ''' <summary>
    ''' ToSize truncates the fractions, so 640.7 x 480.2 allocates 640 x 480 pixels.
    ''' </summary>
    Public Sub New(ByVal size As System.Drawing.SizeF, ByVal isSharedSurface As Boolean)
        MyBase.New()
        _isSharedSurface = isSharedSurface
        Allocate(size.ToSize())
    End Sub
    ''' <summary>
    ''' Adopts an existing surface; with isSharedSurface True the caller keeps ownership and must
    ''' dispose it. deviceSurface must not be Nothing, because Allocate ignores Nothing and _surface
    ''' then stays Nothing.
    ''' </summary>
    Public Sub New(ByVal deviceSurface As SdoDeviceSurface, ByVal isSharedSurface As Boolean)
        MyBase.New()
        _isSharedSurface = isSharedSurface
        Allocate(deviceSurface)
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        [Dispose](True)

        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' The guard makes repeated calls harmless. With disposing False only the flag is set, because
    ''' this class holds no unmanaged handle itself.
    ''' </summary>
    Private Sub [Dispose](ByVal disposing As Boolean)
        If Not _isDisposed Then
            If disposing Then
                ' dispose code
                If _isSharedSurface Then
                    ' A shared surface belongs to its creator, so only the reference is dropped.
                    _surface = Nothing
                Else
                    ' An owned surface releases its Graphics and any GDI copy of its bitmap.
                    DisposeImage()
                End If
            End If
            _isDisposed = True
        End If
    End Sub
    Private _isDisposed As Boolean = False

    Public ReadOnly Property Surface As SdoDeviceSurface
        Get
            Return _surface
        End Get
    End Property
    Public ReadOnly Property Bitmap As System.Drawing.Bitmap
        Get
            Return _surface.Bitmap
        End Get
    End Property
    Public ReadOnly Property Graph As System.Drawing.Graphics
        Get
            Return _surface.Graph
        End Get
    End Property
    ''' <summary>
    ''' Writes the process id, name, base priority, working set and virtual memory size under a
    ''' banner line. Debug.Print calls are compiled only when DEBUG is defined.
    ''' </summary>
    Public Shared Sub DebugProcessInfo(ByVal title As String)
        Dim process As System.Diagnostics.Process = System.Diagnostics.Process.GetCurrentProcess()
        ' Refresh discards cached process data, so the memory figures reflect the moment of the
        ' call.
        process.Refresh()
        System.Diagnostics.Debug.Print("----------------" & title & "----------------")
        System.Diagnostics.Debug.Print("プロセスID      : {0}", process.Id)
        System.Diagnostics.Debug.Print("プロセス名      : {0}", process.ProcessName)
        System.Diagnostics.Debug.Print("基本優先度      : {0}", process.BasePriority)
        System.Diagnostics.Debug.Print("物理メモリ使用量: {0}", process.WorkingSet64)
        System.Diagnostics.Debug.Print("仮想メモリ使用量: {0}", process.VirtualMemorySize64)
    End Sub

    Private _isSharedSurface As Boolean = False

    Private _surface As SdoDeviceSurface = Nothing
    ''' <summary>
    ''' Reallocates only when there is no surface yet or the size differs, so a repeated call with
    ''' the same size is a no-op. The existing surface object is reused; its Bitmap setter releases
    ''' the old GDI copy and Graphics. The scale factors are not recomputed here, so set
    ''' ViewWorldSize again after a resize.
    ''' </summary>
    Public Sub Allocate(ByVal size As System.Drawing.Size)
        If _surface Is Nothing OrElse _surface.Size <> size Then
            Dim bmp As System.Drawing.Bitmap = New System.Drawing.Bitmap(size.Width, size.Height, PixelFormat.Format24bppRgb)
            If _surface Is Nothing Then
                _surface = New SdoDeviceSurface(bmp)
            Else
                _surface.Bitmap = bmp
            End If
            ' _graphicsSize is the pixel denominator of every world/device conversion, and the
            ' cached view rectangle is marked stale because its corners depend on it.
            _graphicsSize = size
            _isViewWorldRectRegionEmpty = True
        End If
    End Sub
    ''' <summary>
    ''' Takes the surface and its recorded size as they are; Nothing is ignored and the previous
    ''' surface stays.
    ''' </summary>
    Public Sub Allocate(ByVal deviceSurface As SdoDeviceSurface)
        If deviceSurface IsNot Nothing Then
            _surface = deviceSurface
            _graphicsSize = deviceSurface.Size
            _isViewWorldRectRegionEmpty = True
        End If
    End Sub
    Private Sub DisposeImage()
        If _surface IsNot Nothing Then
            _surface.Dispose()
            _surface = Nothing
        End If
    End Sub

    '----------------------------------------------------------------------
    ' Graphics との実装会話
    '----------------------------------------------------------------------
    ''' <summary>
    ''' イメージにGDI+の Graphics画面を作成します。
    ''' </summary>
    Public Sub DrawScreenGdiBitmap()
        ' The GDI copy is taken at this moment, so anything drawn through Graph afterwards is
        ' missing from GdiDc until this is called again.
        _surface.CreateScreenGdiBitmap()
    End Sub
    ''' <summary>
    ''' Copies the destRect area from the same coordinates of the surface to destGraphics. A GDI
    ''' copy, when one exists, takes precedence over the bitmap; with neither, nothing is drawn.
    ''' </summary>
    Public Sub CopySurface(ByVal destGraphics As System.Drawing.Graphics, ByVal destRect As System.Drawing.Rectangle)
        If _surface.GdiDc <> System.IntPtr.Zero Then
            ' GetHdc locks destGraphics for GDI use; it must not be used for GDI+ drawing until
            ' ReleaseHdc below.
            Dim hdc As System.IntPtr = destGraphics.GetHdc()
            Gdi32.BitBlt(hdc, destRect.X, destRect.Y, destRect.Width, destRect.Height, _surface.GdiDc, destRect.X, destRect.Y, Gdi32.Rops.SRCCOPY)
            destGraphics.ReleaseHdc(hdc)
        ElseIf _surface.Bitmap IsNot Nothing Then
            ' The same rectangle is used for source and destination with unit Pixel, so pixels
            ' land at their own positions without scaling.
            destGraphics.DrawImage(_surface.Bitmap, destRect, destRect, System.Drawing.GraphicsUnit.Pixel)
        End If
    End Sub

    ''' <summary>
    ''' These hold the world coordinates of the view's top-left corner and its world extent. World Y
    ''' grows upward, so the bottom edge is top minus height.
    ''' </summary>
    Private _viewWorldLeft As Double = 0, _viewWorldTop As Double = 0, _viewWorldWidth As Double = 0, _viewWorldHeight As Double = 0
    Private _graphicsSize As System.Drawing.Size
    ''' <summary>
    ''' These hold device pixels per world unit. Y is negative because device Y grows downward; for
    ''' example, 800x600 pixels showing 200x300 world units gives 4 and -2.
    ''' </summary>
    Private _viewWorldPerDeviceX As Double = 1, _viewWorldPerDeviceY As Double = 1

    '----------------------------------------------------------------------
    ' ビュー（表示する範囲）を設定する
    '----------------------------------------------------------------------
    Public Property ViewWorldLeft() As Double
        Get
            Return _viewWorldLeft
        End Get
        Set(value As Double)
            ' NaN is replaced by 0 so the view origin and every conversion derived from it stay
            ' finite.
            If Double.IsNaN(value) Then
                value = 0
            End If
            ' An unchanged value skips the work. On a change the cached region is invalidated and
            ' RenderingOrigin moves to the device position of world (0,0), keeping hatch and
            ' dither patterns anchored to the world while panning.
            If value <> _viewWorldLeft Then
                _viewWorldLeft = value
                _isViewWorldRectRegionEmpty = True
                '----------------------------------------
                ' GDI+ 機能 - 描画の原点の設定
                ' http://www.radnet.co.jp/SakuraWiki/index.php?GDI%2B%20%BB%C8%A4%A4%CA%FD%20-%20%C9%C1%B2%E8%A4%CE%B8%B6%C5%C0%A4%CE%C0%DF%C4%EA
                '----------------------------------------
                _surface.Graph.RenderingOrigin = GetDevicePoint(0, 0)
            End If
        End Set
    End Property
    Public Property ViewWorldTop() As Double
        Get
            Return _viewWorldTop
        End Get
        Set(value As Double)
            If Double.IsNaN(value) Then
                value = 0
            End If
            ' As for ViewWorldLeft: NaN becomes 0 above, an equal value does nothing, and a change
            ' invalidates the cache and re-anchors the rendering origin.
            If value <> _viewWorldTop Then
                _viewWorldTop = value
                _isViewWorldRectRegionEmpty = True
                '----------------------------------------
                ' GDI+ 機能 - 描画の原点の設定
                ' http://www.radnet.co.jp/SakuraWiki/index.php?GDI%2B%20%BB%C8%A4%A4%CA%FD%20-%20%C9%C1%B2%E8%A4%CE%B8%B6%C5%C0%A4%CE%C0%DF%C4%EA
                '----------------------------------------
                _surface.Graph.RenderingOrigin = GetDevicePoint(0, 0)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Left is applied before top, and each may move the rendering origin on its own.
    ''' </summary>
    Public WriteOnly Property ViewWorldLeftTop() As SdoPoint
        Set(value As SdoPoint)
            ViewWorldLeft = value.X
            ViewWorldTop = value.Y
        End Set
    End Property
    ''' <summary>
    ''' The left offset in pixels is the world left times the horizontal scale; left 100 at 4 px per
    ''' unit gives 400.
    ''' </summary>
    Public ReadOnly Property ViewPixelLeft() As Integer  ' デバイス X座標 - 左側余白
        Get
            Return GetDeviceWidth(_viewWorldLeft)
        End Get
    End Property
    ''' <summary>
    ''' The result is never positive because of Abs followed by negation; top 500 at 2 px per unit
    ''' gives -1000.
    ''' </summary>
    Public ReadOnly Property ViewPixelTop() As Integer   ' デバイス Y座標 - 上側余白
        Get
            Return -System.Math.Abs(GetDeviceHeight(_viewWorldTop))
        End Get
    End Property

    Public Property ViewWorldWidth() As Double   ' ワールド X座標 - 幅 
        Get
            Return _viewWorldWidth
        End Get
        Set(value As Double)
            _viewWorldWidth = value
            '----------------------------------------
            ' GDI+ 機能 - 描画の原点の設定
            ' http://www.radnet.co.jp/SakuraWiki/index.php?GDI%2B%20%BB%C8%A4%A4%CA%FD%20-%20%C9%C1%B2%E8%A4%CE%B8%B6%C5%C0%A4%CE%C0%DF%C4%EA
            '----------------------------------------
            _surface.Graph.RenderingOrigin = GetDevicePoint(0, 0)
            ' With a device width of 800 and a world width of 200 the scale becomes 4 pixels per
            ' world unit.
            _viewWorldPerDeviceX = _graphicsSize.Width / value
            _isViewWorldRectRegionEmpty = True
        End Set
    End Property
    Public Property ViewWorldHeight() As Double  ' ワールド Y座標 - 高さ
        Get
            Return _viewWorldHeight
        End Get
        Set(value As Double)
            _viewWorldHeight = value
            '----------------------------------------
            ' GDI+ 機能 - 描画の原点の設定
            ' http://www.radnet.co.jp/SakuraWiki/index.php?GDI%2B%20%BB%C8%A4%A4%CA%FD%20-%20%C9%C1%B2%E8%A4%CE%B8%B6%C5%C0%A4%CE%C0%DF%C4%EA
            '----------------------------------------
            _surface.Graph.RenderingOrigin = GetDevicePoint(0, 0)
            ' The sign flip maps upward world Y to downward device Y; a height of 600 pixels for
            ' 300 world units gives -2.
            _viewWorldPerDeviceY = -(_graphicsSize.Height / value)
            _isViewWorldRectRegionEmpty = True
        End Set
    End Property
    ''' <summary>
    ''' Setting applies width, then height, each updating its own scale and the rendering origin.
    ''' </summary>
    Public Property ViewWorldSize() As SdoSize  ' ワールド サイズ
        Get
            Dim size As New SdoSize(_viewWorldWidth, _viewWorldHeight)
            Return size
        End Get
        Set(value As SdoSize)
            ViewWorldWidth = value.Width
            ViewWorldHeight = value.Height
        End Set
    End Property
    ''' <summary>
    ''' This is the cached world rectangle of the whole view. The flag below forces a rebuild on the
    ''' next read, and every setter that moves or scales the view sets it, as do both Allocate
    ''' methods.
    ''' </summary>
    Private _viewWorldRectRegion As SdoRectRegion = New SdoRectRegion(0, 0, 0, 0)
    Private _isViewWorldRectRegionEmpty As Boolean = True
    Public ReadOnly Property ViewWorldPerDeviceX() As Double ' デバイス座標をワールド座標へ変換するコンバート倍率 X座標
        Get
            Return _viewWorldPerDeviceX
        End Get
    End Property
    Public ReadOnly Property ViewWorldPerDeviceY() As Double ' デバイス座標をワールド座標へ変換するコンバート倍率 Y座標
        Get
            Return _viewWorldPerDeviceY
        End Get
    End Property

    Public ReadOnly Property ViewDeviceWidth() As Integer    ' デバイス X座標 - 幅
        Get
            Return _graphicsSize.Width
        End Get
    End Property
    Public ReadOnly Property ViewDeviceHeight() As Integer   ' デバイス Y座標 - 高さ
        Get
            Return _graphicsSize.Height
        End Get
    End Property

    Public ReadOnly Property ViewWorldRectRegion() As SdoRectRegion  ' 現在のビューのワールド座標エリアを返します
        Get
            ' Rebuilt lazily from the device corners; with left 100, top 500, world size 200x300
            ' and 800x600 pixels this gives (100,500) to (300,200).
            If _isViewWorldRectRegionEmpty Then
                _isViewWorldRectRegionEmpty = False
                _viewWorldRectRegion = New SdoRectRegion(GetWorldPoint(0, 0), GetWorldPoint(ViewDeviceWidth, ViewDeviceHeight))
            End If
            Return _viewWorldRectRegion
        End Get
    End Property
    Public ReadOnly Property ViewWorldCenter() As SdoPoint   ' ビューの中心をワールド座標で返す。
        Get
            ' The center pixel is mapped back through GetWorldPoint, so it follows the current
            ' offset and scale.
            Return GetWorldPoint(ViewDeviceCenter)
        End Get
    End Property
    Public ReadOnly Property ViewDeviceCenter() As System.Drawing.Point   ' ビューの中心をデバイス座標で返す。
        Get
            ' CInt rounds halves to even, so a width of 801 gives 400.5, which becomes 400.
            Return New System.Drawing.Point(CInt(ViewDeviceWidth / 2), CInt(ViewDeviceHeight / 2))
        End Get
    End Property
    '----------------------------------------------------------------------
    ' デバイス座標とワールド座標の相互変換
    '----------------------------------------------------------------------

    ''' <summary>
    ''' デバイス座標をワールド座標へ変換します。 X座標専用です。
    ''' </summary>
    Public Function GetWorldWidth(ByVal width As Integer) As Double
        ' Uses the world/pixel ratio directly instead of the stored scale, and adds no offset; 40
        ' pixels at 200 world units over 800 pixels gives 10.
        Return width * _viewWorldWidth / _graphicsSize.Width
    End Function
    Public Function GetWorldWidth(ByVal width As Single) As Double
        Return width * _viewWorldWidth / _graphicsSize.Width
    End Function
    ''' <summary>
    ''' デバイス座標をワールド座標へ変換します。 Y座標専用です。
    ''' </summary>
    Public Function GetWorldHeight(ByVal height As Integer) As Double
        ' The result keeps the sign of the input because no Y flip is applied; 60 pixels at 300
        ' over 600 gives 30.
        Return height * _viewWorldHeight / _graphicsSize.Height
    End Function
    Public Function GetWorldHeight(ByVal height As Single) As Double
        Return height * _viewWorldHeight / _graphicsSize.Height
    End Function
    ''' <summary>
    ''' ワールド座標をデバイス座標へ変換します（サイズ）。
    ''' </summary>
    Public Function GetDeviceSize(ByVal width As Double, ByVal height As Double) As System.Drawing.Size
        Return New System.Drawing.Size(GetDeviceWidth(width), GetDeviceHeight(height))
    End Function
    Public Function GetDeviceSize(ByRef size As SdoSize) As System.Drawing.Size
        Return New System.Drawing.Size(GetDeviceWidth(size.Width), GetDeviceHeight(size.Height))
    End Function
    ''' <summary>
    ''' ワールド座標をデバイス座標へ変換します。X座標専用です。
    ''' </summary>
    Public Function GetDeviceWidth(ByVal width As Double) As Integer
        ' Abs keeps sizes positive even though the Y scale is negative. CType to Int32 rounds to
        ' nearest, with ties to even, and no view offset is applied.
        Return CType(width * System.Math.Abs(_viewWorldPerDeviceX), Int32)
    End Function
    ''' <summary>
    ''' ワールド座標をデバイス座標へ変換します。Y座標専用です。
    ''' </summary>
    Public Function GetDeviceHeight(ByVal height As Double) As Integer
        Return CType(height * System.Math.Abs(_viewWorldPerDeviceY), Int32)
    End Function
    ''' <summary>
    ''' デバイス座標をワールド座標へ変換します（座標）。
    ''' </summary>
    Public Function GetWorldPoint(ByRef dp As System.Drawing.Point) As SdoPoint
        Return GetWorldPoint(dp.X, dp.Y)
    End Function
    Public Function GetWorldPoint(ByVal dx As Integer, ByVal dy As Integer) As SdoPoint
        ' This is the inverse of GetDevicePoint. X adds the scaled pixels and Y subtracts them;
        ' with left 100, top 500, world 200x300 on 800x600, pixel (200,100) gives world (150,450).
        Return New SdoPoint(_viewWorldLeft + dx * _viewWorldWidth / _graphicsSize.Width, _viewWorldTop - dy * _viewWorldHeight / _graphicsSize.Height)
    End Function
    ''' <summary>
    ''' ワールド座標をデバイス座標へ変換します。
    ''' </summary>
    Public Function GetPixelPoint(ByRef wp As SdoPoint) As System.Drawing.Point
        ' Only scales the coordinates, without subtracting the view offset, so the result is in
        ' pixels measured from world (0,0) with Y positive upward.
        Return New System.Drawing.Point(GetDeviceWidth(wp.X), GetDeviceHeight(wp.Y))
    End Function
    Public Function GetPixelPoint(ByRef dp As System.Drawing.Point) As System.Drawing.Point
        ' Device → world → scaled pixels gives the device point shifted by the view offset; with
        ' left 100 and top 500, (200,100) becomes (600,900).
        Return GetPixelPoint(GetWorldPoint(dp))
    End Function
    Public Function GetDevicePoint(ByRef wp As SdoPoint) As System.Drawing.Point
        Return GetDevicePoint(wp.X, wp.Y)
    End Function
    Public Function GetDevicePoint(ByVal wx As Double, ByVal wy As Double) As System.Drawing.Point
        ' Offset from the view corner, then scaled; with left 100, top 500 and scales 4 and -2,
        ' world (150,450) becomes (200,100).
        Dim dx As Double = (wx - _viewWorldLeft) * _viewWorldPerDeviceX
        Dim dy As Double = (wy - _viewWorldTop) * _viewWorldPerDeviceY
        ' A NaN value fails both comparisons, so it reaches the third branch and becomes 0;
        ' infinities are clamped.
        If dx > _deviceMaxValue Then
            dx = _deviceMaxValue
        ElseIf dx < _deviceMinValue Then
            dx = _deviceMinValue
        ElseIf Double.IsNaN(dx) Then
            dx = 0
        End If
        If dy > _deviceMaxValue Then
            dy = _deviceMaxValue
        ElseIf dy < _deviceMinValue Then
            dy = _deviceMinValue
        ElseIf Double.IsNaN(dy) Then
            dy = 0
        End If
        ' CInt rounds halves to even, so 2.5 gives 2 and 3.5 gives 4.
        Return New System.Drawing.Point(CInt(dx), CInt(dy))
    End Function
    ''' <summary>
    ''' Same mapping and clamping as GetDevicePoint, but fractional pixels are kept.
    ''' </summary>
    Public Function GetDevicePointReal(ByVal wp As SdoPoint) As SdoPoint
        Return GetDevicePointReal(wp.X, wp.Y)
    End Function
    Public Function GetDevicePointReal(ByVal wx As Double, ByVal wy As Double) As SdoPoint
        Dim dx As Double = (wx - _viewWorldLeft) * _viewWorldPerDeviceX
        Dim dy As Double = (wy - _viewWorldTop) * _viewWorldPerDeviceY
        If dx > _deviceMaxValue Then
            dx = _deviceMaxValue
        ElseIf dx < _deviceMinValue Then
            dx = _deviceMinValue
        End If
        If dy > _deviceMaxValue Then
            dy = _deviceMaxValue
        ElseIf dy < _deviceMinValue Then
            dy = _deviceMinValue
        End If
        Return New SdoPoint(dx, dy)
    End Function
    ''' <summary>
    ''' For an empty collection the result is Nothing rather than an empty array.
    ''' </summary>
    Public Function GetDevicePoints(ByVal ps As SdoPointCollection) As System.Drawing.Point()
        Dim result() As System.Drawing.Point = Nothing
        If ps.Count > 0 Then
            ReDim result(ps.Count - 1)
            For i As Integer = 0 To ps.Count - 1
                result(i) = GetDevicePoint(ps.Item(i).X, ps.Item(i).Y)
            Next
        End If
        Return result
    End Function
    ''' <summary>
    ''' The offsets are added in world units before mapping, so a shape can be drawn translated
    ''' without copying its points.
    ''' </summary>
    Public Function GetDevicePoints(ByVal ps As SdoPointCollection, ByVal offsetX As Double, ByVal offsetY As Double) As System.Drawing.Point()
        Dim result() As System.Drawing.Point = Nothing
        If ps.Count > 0 Then
            ReDim result(ps.Count - 1)
            For i As Integer = 0 To ps.Count - 1
                result(i) = GetDevicePoint(ps.Item(i).X + offsetX, ps.Item(i).Y + offsetY)
            Next
        End If
        Return result
    End Function
    Public Function AdjustWorldPoint(ByRef wp As SdoPoint) As SdoPoint
        Dim result As New SdoPoint(AdjustWorldX(wp.X), AdjustWorldY(wp.Y))
        Return result
    End Function
    ''' <summary>
    ''' Snaps to the pixel grid by a round trip; 10.3 at 4 px per unit gives 41.2, then 41, then
    ''' 10.25.
    ''' </summary>
    Public Function AdjustWorldX(ByVal wx As Double) As Double
        Return GetWorldWidth(GetDeviceWidth(wx))
    End Function
    ''' <summary>
    ''' With 300 world units on 600 pixels, 10.3 gives 20.6, then 21, then 10.5.
    ''' </summary>
    Public Function AdjustWorldY(ByVal wy As Double) As Double
        Return GetWorldHeight(GetDeviceHeight(wy))
    End Function

    ''' <summary>
    ''' Built from the integer rectangle, so it carries no sub-pixel precision.
    ''' </summary>
    Public Function GetDeviceRectangleF(ByRef p1 As SdoPoint, ByRef p2 As SdoPoint) As System.Drawing.RectangleF
        Dim dp1 As System.Drawing.Point = GetDevicePoint(p1)
        Dim dp2 As System.Drawing.Point = GetDevicePoint(p2)
        Dim r As System.Drawing.Rectangle = GetDeviceRectangle(dp1, dp2)
        Dim result As New System.Drawing.RectangleF(r.X, r.Y, r.Width, r.Height)
        Return result
    End Function
    Public Function GetDeviceRectangle(ByRef p1 As SdoPoint, ByRef p2 As SdoPoint) As System.Drawing.Rectangle
        Dim dp1 As System.Drawing.Point = GetDevicePoint(p1)
        Dim dp2 As System.Drawing.Point = GetDevicePoint(p2)
        Return GetDeviceRectangle(dp1, dp2)
    End Function
    Public Function GetDeviceRectangle(ByRef a As SdoRectRegion) As System.Drawing.Rectangle
        Return GetDeviceRectangle(a.X1, a.Y1, a.X2, a.Y2)
    End Function
    Public Function GetDeviceRectangle(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As System.Drawing.Rectangle
        Dim p1 As System.Drawing.Point = GetDevicePoint(x1, y1)
        Dim p2 As System.Drawing.Point = GetDevicePoint(x2, y2)
        Return GetDeviceRectangle(p1, p2)
    End Function
    ''' <summary>
    ''' Orders the corners and widens any zero extent to 1 pixel, so degenerate shapes still draw.
    ''' For example, (10,40) and (4,40) give X 4, Width 6, Y 40, Height 1.
    ''' </summary>
    Public Function GetDeviceRectangle(ByRef p1 As System.Drawing.Point, ByRef p2 As System.Drawing.Point) As System.Drawing.Rectangle
        Dim result As New System.Drawing.Rectangle
        If p1.X <= p2.X Then
            result.X = p1.X
            result.Width = p2.X - p1.X
        Else
            result.X = p2.X
            result.Width = p1.X - p2.X
        End If
        If p1.Y <= p2.Y Then
            result.Y = p1.Y
            result.Height = p2.Y - p1.Y
        Else
            result.Y = p2.Y
            result.Height = p1.Y - p2.Y
        End If
        If (result.Width <= 0) Then
            result.Width = 1
        End If
        If (result.Height <= 0) Then
            result.Height = 1
        End If
        Return result
    End Function
    '----------------------------------------------------------------------
    ' 各種描画処理
    '----------------------------------------------------------------------

    ''' <summary>
    ''' Graphicsの色クリア
    ''' </summary>
    Public Sub Clear(ByVal color As System.Drawing.Color)
        _surface.Graph.Clear(color)
    End Sub
    '''------------------------------------------------------------------------------
    ''' <summary>
    ''' 拡大表示判定
    ''' </summary>
    Public Function IsZoomIn() As Boolean
        ' True when one world unit spans more than 0.1 device pixels horizontally.
        Return System.Math.Abs(_viewWorldPerDeviceX) > 0.1
    End Function

    ''' <summary>
    ''' ワールド座標上にラインを描画する。
    ''' </summary>
    Public Sub DrawLine(ByVal pen As System.Drawing.Pen, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        Me.DrawLineDevice(pen, GetDevicePoint(x1, y1), GetDevicePoint(x2, y2))
    End Sub
    Public Sub DrawLine(ByVal pen As System.Drawing.Pen, ByRef p1 As SdoPoint, ByRef p2 As SdoPoint)
        Me.DrawLineDevice(pen, GetDevicePoint(p1), GetDevicePoint(p2))
    End Sub
    Public Sub DrawLines(ByVal pen As System.Drawing.Pen, ByVal ps As SdoPointCollection) ' デバイス座標上に多角形ピクセルを描画する。
        Dim ptArray() As System.Drawing.Point = GetDevicePoints(ps)
        ' Exactly two points go through DrawLineDevice, so a coincident pair still shows as a dot;
        ' any other count goes straight to GDI+.
        If ptArray.Length = 2 Then
            Me.DrawLineDevice(pen, ptArray(0), ptArray(1))
        Else
            _surface.Graph.DrawLines(pen, ptArray)
        End If
    End Sub
    Public Sub DrawLineDevice(ByVal pen As System.Drawing.Pen, ByVal dp1 As System.Drawing.Point, ByVal dp2 As System.Drawing.Point) ' デバイス座標上にピクセルを描画する。
        ' A zero-length segment is drawn as a filled circle whose diameter is the pen width, so a
        ' single point stays visible. The temporary brush is disposed right after use.
        If dp1 = dp2 Then
            Dim brush As New System.Drawing.SolidBrush(pen.Color)
            Dim radius As Single = pen.Width / 2
            _surface.Graph.FillEllipse(brush, dp1.X - radius, dp1.Y - radius, radius * 2, radius * 2)
            brush.Dispose()
        Else
            _surface.Graph.DrawLine(pen, dp1, dp2)
        End If
    End Sub

    Public Sub DrawPolygon(ByVal pen As System.Drawing.Pen, ByVal region As SdoRegion)    ' ポリゴンを描画する。
        ' The outer ring and then each child ring are drawn as open polylines; a ring is closed
        ' only if its last point repeats its first.
        _surface.Graph.DrawLines(pen, GetDevicePoints(region.Points))
        For i As Integer = 0 To region.ChildPointCount - 1
            _surface.Graph.DrawLines(pen, GetDevicePoints(region.ChildPoints(i)))
        Next
    End Sub
    Public Sub DrawPolygon(ByVal pen As System.Drawing.Pen, ByVal region As SdoRegion, ByVal offsetX As Double, ByVal offsetY As Double)
        ' The offset is applied in world units to the outer ring and to every child ring alike.
        _surface.Graph.DrawLines(pen, GetDevicePoints(region.Points, offsetX, offsetY))
        For i As Integer = 0 To region.ChildPointCount - 1
            _surface.Graph.DrawLines(pen, GetDevicePoints(region.ChildPoints(i), offsetX, offsetY))
        Next
    End Sub

    Public Sub DrawRectangle(ByVal pen As System.Drawing.Pen, ByRef p1 As SdoPoint, ByRef p2 As SdoPoint)
        _surface.Graph.DrawRectangle(pen, GetDeviceRectangle(p1, p2))
    End Sub
    Public Sub DrawRectangle(ByVal pen As System.Drawing.Pen, ByVal rectRegion As SdoRectRegion)
        _surface.Graph.DrawRectangle(pen, GetDeviceRectangle(rectRegion))
    End Sub
    Public Sub DrawRectangle(ByVal pen As System.Drawing.Pen, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        _surface.Graph.DrawRectangle(pen, GetDeviceRectangle(x1, y1, x2, y2))
    End Sub
    Public Sub DrawEllipse(ByVal pen As System.Drawing.Pen, ByRef p1 As SdoPoint, ByRef p2 As SdoPoint)
        _surface.Graph.DrawEllipse(pen, GetDeviceRectangle(p1, p2))
    End Sub

    Public Sub DrawEllipse(ByVal pen As System.Drawing.Pen, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        _surface.Graph.DrawEllipse(pen, GetDeviceRectangle(x1, y1, x2, y2))
    End Sub

    Public Sub DrawCircle(ByVal pen As System.Drawing.Pen, ByRef center As SdoPoint, ByVal radius As Double)
        ' The bounding square is computed in world units, so with unequal X and Y scales the
        ' circle appears as an ellipse on the device.
        _surface.Graph.DrawEllipse(pen, GetDeviceRectangle(center.X - radius, center.Y - radius, center.X + radius, center.Y + radius))
    End Sub
    Public Sub DrawCircle(ByVal pen As System.Drawing.Pen, ByVal centerX As Double, ByVal centerY As Double, ByVal radius As Double)
        _surface.Graph.DrawEllipse(pen, GetDeviceRectangle(centerX - radius, centerY - radius, centerX + radius, centerY + radius))
    End Sub

    Public Sub FillRectangle(ByVal brush As System.Drawing.Brush, ByRef p1 As SdoPoint, ByRef p2 As SdoPoint)
        _surface.Graph.FillRectangle(brush, GetDeviceRectangle(p1, p2))
    End Sub

    Public Sub FillRectangle(ByVal brush As System.Drawing.Brush, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        _surface.Graph.FillRectangle(brush, GetDeviceRectangle(x1, y1, x2, y2))
    End Sub

    Public Sub FillCircle(ByVal brush As System.Drawing.Brush, ByRef center As SdoPoint, ByVal radius As Double)
        Me.FillCircle(brush, center.X, center.Y, radius)
    End Sub
    Public Sub FillCircle(ByVal brush As System.Drawing.Brush, ByVal x As Double, ByVal y As Double, ByVal radius As Double)
        ' Same square as DrawCircle; the one-pixel minimum from GetDeviceRectangle keeps tiny
        ' radii visible.
        _surface.Graph.FillEllipse(brush, GetDeviceRectangle(x - radius, y - radius, x + radius, y + radius))
    End Sub
    Public Sub FillEllipse(ByVal brush As System.Drawing.Brush, ByRef p1 As SdoPoint, ByRef p2 As SdoPoint)
        _surface.Graph.FillEllipse(brush, GetDeviceRectangle(p1, p2))
    End Sub

    Public Sub FillEllipse(ByVal brush As System.Drawing.Brush, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        _surface.Graph.FillEllipse(brush, GetDeviceRectangle(x1, y1, x2, y2))
    End Sub
    Public Sub FillPolygon(ByVal brush As System.Drawing.Brush, ByVal ps As SdoPointCollection)
        ' GDI+ FillPolygon closes the outline itself, so the first point need not be repeated.
        _surface.Graph.FillPolygon(brush, GetDevicePoints(ps))
    End Sub

    Public Sub DrawString(ByVal s As String, ByVal font As System.Drawing.Font, ByVal brush As System.Drawing.Brush, ByRef p As SdoPoint)
        ' The integer device point becomes the top-left corner of the text layout.
        _surface.Graph.DrawString(s, font, brush, CType(GetDevicePoint(p), System.Drawing.PointF))
    End Sub
    Public Function MeasureString(ByVal text As String, ByVal font As System.Drawing.Font) As System.Drawing.SizeF
        ' The size is in device pixels of the surface's Graphics; use GetWorldWidth and
        ' GetWorldHeight to get world units.
        Return _surface.Graph.MeasureString(text, font)
    End Function

End Class
