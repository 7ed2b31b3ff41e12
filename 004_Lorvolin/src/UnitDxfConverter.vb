' Renders a list of drawing shapes to a bitmap cropped to the drawn content, and loads a DXF file
' into a drawing page. CreateBitmap builds a temporary root and page and adds the shapes to it. It
' shifts them to the origin and zooms so the page holds the scaled extent. It then crops the
' screen bitmap with GetMinRect24Bit and turns white transparent before applying an optional fill.
' GetLayer finds a page layer by upper-cased name, and CreateDxfShapePage returns a page under the
' caller's root, or Nothing when loading fails. The pixel scans treat only exact matches of one
' background colour as empty.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports Belnedex.DrawingObjects

Public Class UnitDxfConverter
    Private Sub New()

    End Sub

    ''' <summary>
    ''' SdoShapeListからBitmapを作成する
    ''' </summary>
    ''' <param name="backFillColor">図形データに背景の色は含まれていないため、単色で塗り潰す場合は色を指定する</param>
    Public Shared Function CreateBitmap(shapeList As SdoShapeList, millimeterParPixcel As Double, backFillColor As Color) As Bitmap
        Dim rangeRect = shapeList.GetRangeRect()
        ' Page size in pixels is the shape extent times millimeterParPixcel, rounded up, plus one
        ' pixel; e.g. a width of 100.2 at 2 gives Ceiling(200.4) = 201, then 202.
        Dim pageSize = New Size(CInt(Math.Ceiling(rangeRect.Width * millimeterParPixcel)) + 1, CInt(Math.Ceiling(rangeRect.Height * millimeterParPixcel)) + 1)

        Dim root As New SdoRoot()
        Dim colors = root.EnvironmentColors
        ' White here matches both the crop colour passed to GetMinRect24Bit and the colour made
        ' transparent later, so changing one means changing all three.
        colors.Background = Color.White      ' 背景色も2値判定しているため白固定
        root.EnvironmentColors = colors
        Dim page = New SdoPage(root, pageSize)
        page.PaperVisible = False
        page.PaperMarginPixel = New Point(0, 0)
        page.PaperKey = SdoPaperKeys.Original
        page.PaperOriginalSize = pageSize
        page.PaperScale = 1
        page.GridVisible = False
        page.LineWidthDraw = False       ' 【指摘323】明細表より添付された機種図の紐図形が太く描画される不具合対応（顧客専用の機能を無効）
        page.Layers.ItemAt(0).FunctionPointsVisible = False     ' レイヤー1は点として描画する図形が入っているので描画しない
        page.Activate()          ' これを呼ばないとZoom処理やDraw処理が正しく動作しない
        page.ScreenDevice.Graph.InterpolationMode = InterpolationMode.NearestNeighbor        ' 品質を落としてでも高速化優先

        ' The shapes go onto this temporary page, which is disposed with the root at the end.
        page.Shapes.AddShapesCopy(shapeList, Nothing, Nothing)
        page.Shapes.RefreshAll()     ' デフォルト値が変更される事があるため

        ' Shift every shape by the negated top-left of their combined extent so drawing starts at
        ' the page origin, wherever the source coordinates lay.
        Dim rect2 = New SdoRectRegion(page.Shapes.GetAllRangeRect())
        page.Shapes.MoveOffset(-rect2.X1, -rect2.Y1)

        ' ズームするエリアを作成する
        Dim zoomArea = page.Shapes.GetAllRangeRect()
        ' The zoom area spans exactly pageSize pixels at the scale: with scale 2 and height 202,
        ' Y1 = -0.5 and Y2 = 100.5, a 101 mm span whose -1 pixel adds a one-pixel margin above the
        ' shapes; X1 is kept from the shifted extent.
        zoomArea.X2 = pageSize.Width / millimeterParPixcel
        zoomArea.Y1 = -1 / millimeterParPixcel
        zoomArea.Y2 = (pageSize.Height - 1) / millimeterParPixcel
        page.ZoomArea(zoomArea)

        ' 実イメージを切り出す
        Dim rect = GetMinRect24Bit(page.ScreenDevice.Bitmap, Color.White)
        Dim bmp = New Bitmap(rect.Width, rect.Height)
        Dim g = Graphics.FromImage(bmp)
        g.InterpolationMode = InterpolationMode.Low
        ' Copies only the cropped source rectangle to the new bitmap's origin.
        g.DrawImage(page.ScreenDevice.Bitmap, 0, 0, rect, GraphicsUnit.Pixel)
        g.Dispose()
        ' Every remaining white pixel becomes transparent, including white areas inside shapes.
        bmp.MakeTransparent(Color.White)
        ' Color.Empty means no fill, so the transparent bitmap is returned as it is.
        If Not backFillColor.IsEmpty Then
            ' 背景色を描画する
            Dim bmp2 = New Bitmap(rect.Width, rect.Height)
            Dim g2 = Graphics.FromImage(bmp2)
            Dim fillBrush As New SolidBrush(backFillColor)
            g2.FillRectangle(fillBrush, 0, 0, rect.Width, rect.Height)
            fillBrush.Dispose()
            ' The transparent image is drawn over the fill, so the fill shows wherever white was
            ' removed.
            g2.DrawImage(bmp, 0, 0)
            g2.Dispose()

            bmp.Dispose()
            bmp = bmp2
        End If

        ' The page and root are released only after their screen bitmap has been copied; the
        ' returned bitmap is a separate image that the caller must dispose.
        page.Dispose()
        root.Dispose()

        Return bmp
    End Function

    ''' <summary>
    ''' 背景色以外の図形がある最小範囲を求める（24bit用）
    ''' </summary>
    Private Shared Function GetMinRect24Bit(bmp As Bitmap, backgroundColor As Color) As Rectangle
        ' Defaults to the whole bitmap, which is what is returned for non-24-bit formats and when
        ' every pixel equals the background.
        Dim minRect = New Rectangle(0, 0, bmp.Width, bmp.Height)
        Dim pixelSize = Image.GetPixelFormatSize(bmp.PixelFormat) \ 8
        ' Only formats of exactly three bytes per pixel are scanned; their bytes lie in blue,
        ' green, red order, which the comparisons below follow.
        If pixelSize = 3 Then
            ' 背景色を検索してMinRectを求める
            Dim bmpData As BitmapData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, bmp.PixelFormat)
            Dim ptr As IntPtr = bmpData.Scan0
            ' VB array bounds are inclusive, so this holds Height × Stride bytes, each row padded to
            ' a multiple of four. For example, 202 × 608 = 122816.
            Dim byteData(bmpData.Height * bmpData.Stride - 1) As Byte
            ' Copies the locked pixels, padding included, into managed memory so they can be
            ' indexed without pointer code.
            System.Runtime.InteropServices.Marshal.Copy(ptr, byteData, 0, byteData.Length)

            Dim minX = -1
            Dim minY = -1
            Dim maxX = -1
            Dim maxY = -1
            ' Four scans each stop at the first non-background pixel: top row downward, bottom row
            ' upward, left column rightward, right column leftward.
            For y As Integer = 0 To bmpData.Height - 1
                Dim ofs1 = y * bmpData.Stride
                For x As Integer = 0 To bmpData.Width - 1
                    If byteData(ofs1 + 0) <> backgroundColor.B OrElse byteData(ofs1 + 1) <> backgroundColor.G OrElse byteData(ofs1 + 2) <> backgroundColor.R Then
                        ' 図形がある場合
                        minY = y
                        ' Setting y past its last value and leaving the inner loop ends the outer
                        ' For as well, once Next increments y.
                        y = bmpData.Height
                        Exit For
                    End If
                    ofs1 += pixelSize
                Next
            Next
            ' A found top row proves that content exists, so the other three scans are each sure
            ' to find a pixel and never leave -1.
            If minY >= 0 Then
                For y As Integer = bmpData.Height - 1 To 0 Step -1
                    Dim ofs1 = y * bmpData.Stride
                    For x As Integer = 0 To bmpData.Width - 1
                        If byteData(ofs1 + 0) <> backgroundColor.B OrElse byteData(ofs1 + 1) <> backgroundColor.G OrElse byteData(ofs1 + 2) <> backgroundColor.R Then
                            ' 図形がある場合
                            maxY = y
                            y = 0
                            Exit For
                        End If
                        ofs1 += pixelSize
                    Next
                Next
                For x As Integer = 0 To bmpData.Width - 1
                    ' Column scans start at the column's byte offset in row 0 and step by Stride
                    ' to reach the same column in each following row.
                    Dim ofs1 = x * pixelSize
                    For y As Integer = 0 To bmpData.Height - 1
                        If byteData(ofs1 + 0) <> backgroundColor.B OrElse byteData(ofs1 + 1) <> backgroundColor.G OrElse byteData(ofs1 + 2) <> backgroundColor.R Then
                            ' 図形がある場合
                            minX = x
                            x = bmpData.Width
                            Exit For
                        End If
                        ofs1 += bmpData.Stride
                    Next
                Next
                For x As Integer = bmpData.Width - 1 To 0 Step -1
                    Dim ofs1 = x * pixelSize
                    For y As Integer = 0 To bmpData.Height - 1
                        If byteData(ofs1 + 0) <> backgroundColor.B OrElse byteData(ofs1 + 1) <> backgroundColor.G OrElse byteData(ofs1 + 2) <> backgroundColor.R Then
                            ' 図形がある場合
                            maxX = x
                            x = 0
                            Exit For
                        End If
                        ofs1 += bmpData.Stride
                    Next
                Next

                ' Bounds are inclusive, so one is added; e.g. minX 10 and maxX 19 give a width of
                ' 10.
                minRect = New Rectangle(minX, minY, maxX - minX + 1, maxY - minY + 1)
            End If
            bmp.UnlockBits(bmpData)
        End If
        Return minRect
    End Function

    ''' <summary>
    ''' 背景色以外の図形がある最小範囲を求める（32bit用、透過色の場合はアルファ値のみで判定する）
    ''' </summary>
    Private Shared Function GetMinRect32Bit(bmp As Bitmap, backgroundColor As Color) As Rectangle
        ' Same four-sided scan as the 24-bit version, but for four bytes per pixel. When the
        ' background alpha is zero, any pixel whose alpha byte (offset 3) is nonzero counts as
        ' content whatever its colour. Otherwise all four bytes must match for a pixel to count as
        ' background.
        Dim minRect = New Rectangle(0, 0, bmp.Width, bmp.Height)
        Dim pixelSize = Image.GetPixelFormatSize(bmp.PixelFormat) \ 8
        If pixelSize = 4 Then
            ' 背景色を検索してMinRectを求める
            Dim bmpData As BitmapData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, bmp.PixelFormat)
            Dim ptr As IntPtr = bmpData.Scan0
            Dim byteData(bmpData.Height * bmpData.Width * pixelSize) As Byte
            System.Runtime.InteropServices.Marshal.Copy(ptr, byteData, 0, byteData.Length)

            Dim minX = -1
            Dim minY = -1
            Dim maxX = -1
            Dim maxY = -1
            For y As Integer = 0 To bmpData.Height - 1
                Dim ofs1 = y * bmpData.Width * pixelSize
                For x As Integer = 0 To bmpData.Width - 1
                    If backgroundColor.A = 0 Then
                        If byteData(ofs1 + 3) <> 0 Then
                            ' 図形がある場合
                            minY = y
                            y = bmpData.Height
                            Exit For
                        End If
                    Else
                        If byteData(ofs1 + 0) <> backgroundColor.B OrElse byteData(ofs1 + 1) <> backgroundColor.G OrElse byteData(ofs1 + 2) <> backgroundColor.R OrElse byteData(ofs1 + 3) <> backgroundColor.A Then
                            ' 図形がある場合
                            minY = y
                            y = bmpData.Height
                            Exit For
                        End If
                    End If
                    ofs1 += pixelSize
                Next
            Next
            If minY >= 0 Then
                For y As Integer = bmpData.Height - 1 To 0 Step -1
                    Dim ofs1 = y * bmpData.Width * pixelSize
                    For x As Integer = 0 To bmpData.Width - 1
                        If backgroundColor.A = 0 Then
                            If byteData(ofs1 + 3) <> 0 Then
                                ' 図形がある場合
                                maxY = y
                                y = 0
                                Exit For
                            End If
                        Else
                            If byteData(ofs1 + 0) <> backgroundColor.B OrElse byteData(ofs1 + 1) <> backgroundColor.G OrElse byteData(ofs1 + 2) <> backgroundColor.R OrElse byteData(ofs1 + 3) <> backgroundColor.A Then
                                ' 図形がある場合
                                maxY = y
                                y = 0
                                Exit For
                            End If
                        End If
                        ofs1 += pixelSize
                    Next
                Next
                For x As Integer = 0 To bmpData.Width - 1
                    Dim ofs1 = x * pixelSize
                    For y As Integer = 0 To bmpData.Height - 1
                        If backgroundColor.A = 0 Then
                            If byteData(ofs1 + 3) <> 0 Then
                                ' 図形がある場合
                                minX = x
                                x = bmpData.Width
                                Exit For
                            End If
                        Else
                            If byteData(ofs1 + 0) <> backgroundColor.B OrElse byteData(ofs1 + 1) <> backgroundColor.G OrElse byteData(ofs1 + 2) <> backgroundColor.R OrElse byteData(ofs1 + 3) <> backgroundColor.A Then
                                ' 図形がある場合
                                minX = x
                                x = bmpData.Width
                                Exit For
                            End If
                        End If
                        ofs1 += bmpData.Width * pixelSize
                    Next
                Next
                For x As Integer = bmpData.Width - 1 To 0 Step -1
                    Dim ofs1 = x * pixelSize
                    For y As Integer = 0 To bmpData.Height - 1
                        If backgroundColor.A = 0 Then
                            If byteData(ofs1 + 3) <> 0 Then
                                ' 図形がある場合
                                maxX = x
                                x = 0
                                Exit For
                            End If
                        Else
                            If byteData(ofs1 + 0) <> backgroundColor.B OrElse byteData(ofs1 + 1) <> backgroundColor.G OrElse byteData(ofs1 + 2) <> backgroundColor.R OrElse byteData(ofs1 + 3) <> backgroundColor.A Then
                                ' 図形がある場合
                                maxX = x
                                x = 0
                                Exit For
                            End If
                        End If
                        ofs1 += bmpData.Width * pixelSize
                    Next
                Next
                minRect = New Rectangle(minX, minY, maxX - minX + 1, maxY - minY + 1)
            End If
            bmp.UnlockBits(bmpData)
        End If
        Return minRect
    End Function


    ''' <summary>
    ''' 指定されたName（大文字小文字複数可）のレイヤーに対応する内部データを返却する（無い場合はNothing）
    ''' </summary>
    Public Shared Function GetLayer(page As SdoPage, layerName As String) As SdoLayer
        ' Returns Nothing when no layer name matches, including when the page has no layers.
        Dim layer As SdoLayer = Nothing
        For Each obj In page.Layers
            ' Both the layer text and layerName are upper-cased before comparing. The first
            ' matching layer wins.
            If obj.Text.ToUpper = UCase(layerName) Then
                layer = obj
                Exit For
            End If
        Next
        Return layer
    End Function
    ''' <summary>
    ''' Returns a new page under root holding the DXF contents, or Nothing if the file cannot be
    ''' read or the page loader returns 0; the caller owns any returned page.
    ''' </summary>
    Public Shared Function CreateDxfShapePage(dxfFilePath As String, root As SdoRoot) As SdoPage
        Dim page As SdoPage = Nothing

        ' DXFファイルを読み込む（読み込みに失敗した場合はNothing）
        Dim directDxf As New DirectDXFStream()
        If directDxf.LoadFile(dxfFilePath, Nothing) Then
            page = New SdoPage(root)
            Dim dxfPage As New DirectDXFforPage()
            ' A result of 0 is taken as failure, so the partly loaded page is disposed instead of
            ' returned.
            If dxfPage.Load(page, Nothing, "", -1, directDxf, False, 0, 0) = 0 Then
                page.Dispose()
                page = Nothing
            End If
        End If

        Return page
    End Function
End Class
