''' <summary>
''' SdoDeviceSurface は グラフィックデバイス（デバイスコンテキスト）を表すサーフェスです。
''' </summary>
<Serializable()>
Public NotInheritable Class SdoDeviceSurface
    Implements IDisposable

    ''' <summary>
    ''' This is the bitmap behind the surface; it stays Nothing when the surface wraps an external
    ''' Graphics.
    ''' </summary>
    Private _bitmap As System.Drawing.Bitmap = Nothing
    Private _gdiDc As System.IntPtr = IntPtr.Zero            ' System.Drawing.Graphics の GDI デバイスコンテキスト
    Private _gdiBmp As System.IntPtr = IntPtr.Zero           ' System.Drawing.Graphics が生成した GDI Bitmap デバイスコンテキスト
    ''' <summary>
    ''' Saved when the GDI bitmap is selected, so it can be put back before the DC is deleted.
    ''' </summary>
    Private _gdiPreObj As System.IntPtr = IntPtr.Zero        ' System.Drawing.Graphics が選択している直前の GDI オジェクト
    Private _graphics As System.Drawing.Graphics = Nothing   ' イメージ描画用の Graphics オブジェクト
    ''' <summary>
    ''' For bitmap surfaces it is taken from the bitmap in CreateGraphics; for Graphics surfaces it
    ''' is given by the caller.
    ''' </summary>
    Private _surfaceSize As System.Drawing.Size = Nothing

    ' 普通ビットマップが渡される。
    Public Sub New(ByVal bmp As System.Drawing.Bitmap)
        MyBase.New()
        _bitmap = bmp
        ' A Graphics is created over the bitmap and tuned for speed, and the size is taken from
        ' the bitmap.
        _graphics = CreateGraphics(bmp)
    End Sub
    ' ウィンドウの座標系の Graphics が渡される。
    Public Sub New(ByVal g As System.Drawing.Graphics, ByVal surfaceSize As System.Drawing.Size)
        MyBase.New()
        ' The caller's Graphics is wrapped without a bitmap, so CreateScreenGdiBitmap does
        ' nothing, and Dispose still disposes this Graphics.
        _graphics = g
        _surfaceSize = surfaceSize
    End Sub
    Public Sub New(ByVal g As System.Drawing.Graphics, ByVal surfaceSize As System.Drawing.SizeF)
        MyBase.New()
        _graphics = g
        _surfaceSize = surfaceSize.ToSize()
    End Sub
    ''' <summary>
    ''' Both cleanups run whatever the value of disposing; the GDI copy is released before the
    ''' Graphics.
    ''' </summary>
    Protected Sub [Dispose](ByVal disposing As Boolean)
        If Not _isDisposed Then
            If disposing Then
                ' dispose code
            End If
            ' dispose unmanaged code

            DisposeScreenGdiBitmap()
            DisposeGraphics()

            _isDisposed = True
        End If
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        [Dispose](True)

        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' For Nothing it returns Nothing and leaves the recorded size unchanged.
    ''' </summary>
    Private Function CreateGraphics(ByVal bmp As System.Drawing.Bitmap) As System.Drawing.Graphics
        Dim g As System.Drawing.Graphics = Nothing
        If bmp IsNot Nothing Then
            g = System.Drawing.Graphics.FromImage(bmp)
            _surfaceSize = bmp.Size
            InitializeGraphics(g)
        End If
        Return g
    End Function

    '----------------------------------------------------------------------
    ' プロパティ
    '----------------------------------------------------------------------
    Friend Property Bitmap As System.Drawing.Bitmap
        Get
            Return _bitmap
        End Get
        Set(value As System.Drawing.Bitmap)
            ' Assigning the same reference is a no-op. Otherwise the GDI copy and Graphics of the
            ' old bitmap are released before the new one gets its own Graphics and size.
            If _bitmap IsNot value Then
                DisposeScreenGdiBitmap()
                DisposeGraphics()
                _bitmap = value
                _graphics = CreateGraphics(_bitmap)
            End If
        End Set
    End Property
    Public ReadOnly Property Size As System.Drawing.Size
        Get
            Return _surfaceSize
        End Get
    End Property
    Friend ReadOnly Property Graph As System.Drawing.Graphics
        Get
            Return _graphics
        End Get
    End Property

    Public ReadOnly Property GdiDc As System.IntPtr
        Get
            Return _gdiDc
        End Get
    End Property
    Public ReadOnly Property GdiBmp As System.IntPtr
        Get
            Return _gdiBmp
        End Get
    End Property

    ''' <summary>
    ''' Graphics を初期設定する。
    ''' </summary>
    Private Sub InitializeGraphics(ByVal g As System.Drawing.Graphics)
        g.RenderingOrigin = New System.Drawing.Point(0, 0)
        ' These settings favour speed: no antialiasing, fast compositing and pixel offset, and
        ' nearest-neighbor scaling of images.
        g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighSpeed     ' アンチエイリアス（^^;
        g.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighSpeed
        g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.SystemDefault
        g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor
        g.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighSpeed
    End Sub
    Private Sub DisposeGraphics()
        If _graphics IsNot Nothing Then
            _graphics.Dispose()
            _graphics = Nothing
        End If
    End Sub
    Private _isDisposed As Boolean = False

    '----------------------------------------------------------------------
    ' Graphics との実装会話
    '----------------------------------------------------------------------
    ''' <summary>
    ''' ビットマップに GDI+ の画面を作成します。
    ''' </summary>
    Friend Sub CreateScreenGdiBitmap()
        ' The previous copy is released first, so repeated calls do not pile up handles.
        ' GetHbitmap returns a separate GDI bitmap copy, and it is selected into a memory DC
        ' compatible with the screen.
        If _bitmap IsNot Nothing Then
            DisposeScreenGdiBitmap()
            _gdiBmp = _bitmap.GetHbitmap()
            _gdiDc = Gdi32.CreateCompatibleDC(IntPtr.Zero)
            _gdiPreObj = Gdi32.SelectObject(_gdiDc, _gdiBmp)
        End If
    End Sub
    Private Sub DisposeScreenGdiBitmap()
        If _gdiDc <> IntPtr.Zero Then
            ' The original object is reselected before the DC is deleted, so the bitmap is no
            ' longer selected when it is deleted. The handles are then zeroed so later calls skip
            ' this block.
            Gdi32.SelectObject(_gdiDc, _gdiPreObj)
            Gdi32.DeleteDC(_gdiDc)
            Gdi32.DeleteObject(_gdiBmp)
            _gdiPreObj = IntPtr.Zero
            _gdiBmp = IntPtr.Zero
            _gdiDc = IntPtr.Zero
        End If
    End Sub

End Class
