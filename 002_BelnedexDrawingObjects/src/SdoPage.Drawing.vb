' Renders a page onto a drawing device and keeps the view scrolled to areas of interest.
' EnsureVisible and CenterVisible move the world view origin of both the back and front devices
' together, resync the scroll bars and can redraw. Draw either paints at once (printing, or when
' there is no window picture box) or, for the back screen device, clears the updated flags and
' asks the window to refresh, after which UpdateScreenDevice repaints. UpdateDevice stacks every
' layer in a fixed back-to-front order, so a later layer covers an earlier one. The page's
' _isDeviceUpdated flag and the root's IsSharedUpdateDeviceSurface flag together decide whether a
' repaint is needed.
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Partial Public NotInheritable Class SdoPage
    Implements IDisposable

#Region "Fields"

#End Region

#Region "View"

    ''' <summary>
    ''' Scrolls by the smallest amount that brings the region, grown by pixelMargin on every side,
    ''' into the view, and returns True only when the view moved and isDraw caused a redraw.
    ''' </summary>
    Public Function EnsureVisible(ByVal rectRegion As SdoRectRegion, ByVal pixelMargin As Int32, ByVal isDraw As Boolean) As Boolean
        Dim isDrawn As Boolean = False
        Dim reg = New SdoRectRegion(rectRegion)
        ' The pixel margin is converted to world units by the back device, so the margin looks the
        ' same on screen at any zoom.
        Dim ma = _backDevice.GetWorldWidth(pixelMargin)
        reg.X1 -= ma
        reg.Y1 -= ma
        reg.X2 += ma
        reg.Y2 += ma
        Dim left = _backDevice.ViewWorldLeft
        ' Horizontal view spans left to left+ViewWorldWidth; if the right edge falls short of X2
        ' it is shifted right. Example: width 100, left 0, X1 150, X2 180 gives left 80, so the
        ' view is 80..180.
        If left < (reg.X2 - _backDevice.ViewWorldWidth) Then
            left = reg.X2 - _backDevice.ViewWorldWidth
        End If
        ' Checked second so that, when the region is wider than the view, its left edge wins over
        ' its right edge.
        If left > reg.X1 Then
            left = reg.X1
        End If
        Dim top = _backDevice.ViewWorldTop
        ' World Y grows upward: the view spans top-height to top. If the bottom edge sits above Y1
        ' the view moves down so the bottom meets Y1.
        If top > (reg.Y1 + _backDevice.ViewWorldHeight) Then
            top = reg.Y1 + _backDevice.ViewWorldHeight
        End If
        ' Checked second so the region's top edge wins when the region is taller than the view.
        If top < reg.Y2 Then
            top = reg.Y2
        End If
        ' Both devices get the same origin so that back and front surfaces stay aligned; nothing
        ' is redrawn when the view is already in place.
        If (_backDevice.ViewWorldLeft <> left) OrElse (_backDevice.ViewWorldTop <> top) Then
            _backDevice.ViewWorldLeft = left
            _backDevice.ViewWorldTop = top
            _frontDevice.ViewWorldLeft = left
            _frontDevice.ViewWorldTop = top
            Me.AdjustScrollBarPos()
            If isDraw Then
                Draw()
                isDrawn = True
            End If
        End If
        Return isDrawn
    End Function

    Public Function CenterVisible(ByVal rectRegion As SdoRectRegion) As Boolean
        Return CenterVisible(rectRegion, True)
    End Function
    ''' <summary>
    ''' Puts the region's center at the middle of the view. Example: center (50,40), view 100 by 60
    ''' gives left 0 and top 70, since Y grows upward. Returns True only when it redrew.
    ''' </summary>
    Public Function CenterVisible(ByVal rectRegion As SdoRectRegion, ByVal isDraw As Boolean) As Boolean
        Dim isDrawn As Boolean = False
        Dim p0 = rectRegion.Center
        Dim left = p0.X - _backDevice.ViewWorldWidth / 2
        Dim top = p0.Y + _backDevice.ViewWorldHeight / 2
        If (_backDevice.ViewWorldLeft <> left) OrElse (_backDevice.ViewWorldTop <> top) Then
            _backDevice.ViewWorldLeft = left
            _backDevice.ViewWorldTop = top
            _frontDevice.ViewWorldLeft = left
            _frontDevice.ViewWorldTop = top
            Me.AdjustScrollBarPos()
            If isDraw Then
                Draw()
                isDrawn = True
            End If
        End If
        Return isDrawn
    End Function

    ''' <summary>
    ''' True once UpdateScreenDevice has repainted the surface, False after Draw has marked the back
    ''' device stale.
    ''' </summary>
    Public ReadOnly Property IsDeviceUpdated() As Boolean
        Get
            Return _isDeviceUpdated
        End Get
    End Property

#End Region

#Region "Draw"

    Public Sub Draw()
        ' Does nothing until screen draw arguments have been set.
        If Not (_screenDrawArgs Is Nothing) Then
            Me.Draw(_screenDrawArgs)
        End If
    End Sub
    ''' <summary>
    ''' Printing, or having no window, paints straight to the given device. On screen, only the back
    ''' device is handled here: flags are cleared and the window is refreshed, leaving the actual
    ''' painting to UpdateScreenDevice.
    ''' </summary>
    Public Sub Draw(ByVal d As SdoShapeDrawArgs)
        If (d.PrintMode = True) OrElse (_windowPictureBox Is Nothing) Then
            UpdateDevice(d)
        Else
            If (d.Device Is _backDevice) Then
                _isDeviceUpdated = False
                _root.IsSharedUpdateDeviceSurface = False
                RefreshWindowSurface()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Needs the window picture box. The device is reallocated to the client size on every call,
    ''' but the layers are repainted only when this page or the shared root surface is stale.
    ''' </summary>
    Public Sub UpdateScreenDevice()
        AllocateDevice(_windowPictureBox.ClientSize)
        If (_isDeviceUpdated = False) OrElse (_root.IsSharedUpdateDeviceSurface = False) Then
            UpdateDevice(_screenDrawArgs)
            ' Setting both flags lets later refreshes reuse the painted surface until Draw clears
            ' them again.
            _isDeviceUpdated = True
            _root.IsSharedUpdateDeviceSurface = True
        End If
    End Sub

    ''' <summary>
    ''' Paints all layers in order onto d.Device. Each optional layer is gated by a flag in d or by
    ''' a non-empty collection.
    ''' </summary>
    Private Sub UpdateDevice(ByVal d As SdoShapeDrawArgs)
        ' Printing skips the clear so nothing is painted over the paper.
        If (d.PrintMode = False) Then
            d.Device.Clear(EnvironmentColors.Background)
        End If

        If (d.PaperDraw) Then
            DrawPaperFace(d)
        End If

        If _viewBackShapes.Count <> 0 Then
            _viewBackShapes.Draw(d)
        End If
        _shapes.DrawBackground(d)

        If d.GridDraw Then
            DrawGrid(d)
        End If
        If d.OriginDraw Then
            DrawOrigin(d)
        End If

        If _viewMidShapes.Count <> 0 Then
            _viewMidShapes.Draw(d)
        End If

        ' Connect points of linked pages are drawn twice around this page's shapes: once with
        ' shapeOnly True beneath them and once with False above them.
        If (d.FunctionPointsDraw) Then
            If Not (_connectPointLinkPages Is Nothing) Then
                DrawOutPageLinkConnectPoint(_connectPointLinkPages, d, True)
            End If
        End If

        _shapes.Draw(d)

        If (d.FunctionPointsDraw) Then
            If Not (_connectPointLinkPages Is Nothing) Then
                DrawOutPageLinkConnectPoint(_connectPointLinkPages, d, False)
            End If
        End If

        If (d.FunctionPointsDraw) Then
            _shapes.DrawFunctionPoints(d)
        End If

        If (d.PaperDraw) Then
            DrawPrinterHardMargins(d)
            DrawPaperBorder(d)
            If Not (_paperHeaderText Is Nothing) Then
                If (_paperHeaderText.Length <> 0) Then
                    DrawPaperHeaderText(d)
                End If
            End If
        End If

        ' Selection uses its own draw arguments, not d, and is drawn above the paper decorations.
        If _selection.Count <> 0 Then
            _selection.Draw(_shapeSelectionDrawArgs)
        End If

        If _viewFrontShapes.Count <> 0 Then
            _viewFrontShapes.Draw(d)
        End If

        ' Only on screen, and only when the root supports GDI screen drawing, is the back device's
        ' GDI bitmap pushed out as the final step.
        If (d.PrintMode = False) Then
            If (_root.IsGdiScreemDrawingSupported = True) Then
                _backDevice.DrawScreenGdiBitmap()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws a horizontal line along the paper rectangle's bottom edge and a vertical line along
    ''' its left edge, each reaching out to the primary screen's working area size in device pixels.
    ''' </summary>
    Private Sub DrawOrigin(ByVal d As SdoShapeDrawArgs)
        Using p = New Pen(If(d.Monochrome, SdoTools.ConvGrayScaleColor(EnvironmentColors.PageOrigin), EnvironmentColors.PageOrigin), 0)
            Dim world = GetDrawPaperRectRegion()
            Dim dev = d.Device.GetDeviceRectangle(world)
            Dim p0 = New Point(0, dev.Y + dev.Height)
            Dim p1 = New Point(Screen.PrimaryScreen.WorkingArea.Width, dev.Y + dev.Height)
            d.Device.Graph.DrawLine(p, p0, p1)
            p0 = New Point(dev.X, 0)
            p1 = New Point(dev.X, Screen.PrimaryScreen.WorkingArea.Height)
            d.Device.Graph.DrawLine(p, p0, p1)
        End Using
    End Sub

    Private Sub DrawPaperFace(ByVal d As SdoShapeDrawArgs)
        Dim sb = New SolidBrush(If(d.Monochrome, SdoTools.ConvGrayScaleColor(EnvironmentColors.Paper), EnvironmentColors.Paper))
        Dim rect = Me.GetDrawPaperRectangle(d.Device)
        d.Device.Graph.FillRectangle(sb, rect)
        sb.Dispose()
    End Sub

    ''' <summary>
    ''' Shades the non-printable border of the paper with half-transparent bands; nothing is drawn
    ''' when the margins are empty.
    ''' </summary>
    Private Sub DrawPrinterHardMargins(ByVal d As SdoShapeDrawArgs)
        If Not Me.PrinterHardMarginsWorldScale.IsEmpty Then
            Const ALPHA As Int32 = 128
            Dim col = If(d.Monochrome, SdoTools.ConvGrayScaleColor(EnvironmentColors.PaperHardMargin), EnvironmentColors.PaperHardMargin)
            col = Color.FromArgb(ALPHA, col)
            Dim sb = New SolidBrush(col)
            Dim dev = Me.GetDrawPaperRectangle(d.Device)
            Dim zero As New SdoPoint
            With Me.PrinterHardMarginsWorldScale
                ' World margins are scaled by the absolute device factor and rounded up, so a band
                ' never falls short of a partial pixel. Example: 3.2 at factor 2 gives 6.4, so 7
                ' pixels.
                Dim leftOff As Int32 = CInt(Math.Ceiling(.Left * Math.Abs(d.Device.ViewWorldPerDeviceX)))
                Dim rightOff As Int32 = CInt(Math.Ceiling(.Right * Math.Abs(d.Device.ViewWorldPerDeviceX)))
                Dim topOff As Int32 = CInt(Math.Ceiling(.Top * Math.Abs(d.Device.ViewWorldPerDeviceY)))
                Dim bottomOff As Int32 = CInt(Math.Ceiling(.Bottom * Math.Abs(d.Device.ViewWorldPerDeviceY)))
                With d.Device.Graph
                    .FillRectangle(sb, dev.X, dev.Y, dev.Width, topOff)
                    .FillRectangle(sb, dev.X, dev.Y + dev.Height - bottomOff, dev.Width, bottomOff)
                    ' Side bands fit between the top and bottom bands so the corners are not
                    ' painted twice, which with alpha 128 would make them darker.
                    .FillRectangle(sb, dev.X, dev.Y + topOff, leftOff, dev.Height - (topOff + bottomOff))
                    .FillRectangle(sb, dev.X + dev.Width - rightOff, dev.Y + topOff, rightOff, dev.Height - (topOff + bottomOff))
                End With
            End With
            sb.Dispose()
        End If
    End Sub

    Private Sub DrawPaperBorder(ByVal d As SdoShapeDrawArgs)
        Dim p = New Pen(If(d.Monochrome, SdoTools.ConvGrayScaleColor(EnvironmentColors.PaperBorder), EnvironmentColors.PaperBorder), 0)
        Dim rect = Me.GetDrawPaperRectangle(d.Device)
        ' One is subtracted because DrawRectangle also draws the pixel at X+Width and Y+Height,
        ' and that would put the outline just outside the filled paper.
        d.Device.Graph.DrawRectangle(p, rect.X, rect.Y, rect.Width - 1, rect.Height - 1)
        p.Dispose()
    End Sub

    Public Function GetDrawPaperRectangle(ByVal g As SdoDevice) As Rectangle
        Dim world = Me.GetDrawPaperRectRegion()
        Return g.GetDeviceRectangle(world)
    End Function

    ''' <summary>
    ''' With the hard-margin offset, the paper is shifted by -Left and -Bottom so world (0,0) falls
    ''' on the printable area's lower-left corner. Example: paper 210 by 297 with Left 5 and Bottom
    ''' 4 gives (-5,-4) to (205,293).
    ''' </summary>
    Public Function GetDrawPaperRectRegion() As SdoRectRegion
        Dim ws = Me.PaperWorldSize
        Dim world As SdoRectRegion
        If Root.IsPrinterHardMarginOffset Then
            Dim pLT = New SdoPoint(-Me.PrinterHardMarginsWorldScale.Left, -Me.PrinterHardMarginsWorldScale.Bottom)
            Dim pRB = New SdoPoint(ws.Width - Me.PrinterHardMarginsWorldScale.Left, ws.Height - Me.PrinterHardMarginsWorldScale.Bottom)
            world = New SdoRectRegion(pLT, pRB)
        Else
            world = New SdoRectRegion(0.0, 0.0, ws.Width, ws.Height)
        End If
        Return world
    End Function

    Private Sub DrawPaperHeaderText(ByVal d As SdoShapeDrawArgs)
        Dim device = d.Device
        Dim sb = New SolidBrush(If(d.Monochrome, SdoTools.ConvGrayScaleColor(EnvironmentColors.PaperHeader), EnvironmentColors.PaperHeader))
        Dim p As Point
        ' The anchor is the paper's top-left corner, using the same hard-margin shift as
        ' GetDrawPaperRectRegion.
        If Not Me.Root.IsPrinterHardMarginOffset Then
            p = device.GetDevicePoint(0.0, Me.PaperWorldSize.Height)
        Else
            p = device.GetDevicePoint(-Me.PrinterHardMarginsWorldScale.Left, Me.PaperWorldSize.Height - Me.PrinterHardMarginsWorldScale.Bottom)
        End If
        ' Moves the anchor up by the measured text height less one, so the header sits just above
        ' the paper's top edge. It is then converted back to a world point for device.DrawString.
        p.Y -= CInt(device.Graph.MeasureString(_paperHeaderText, _root.PaperHeaderFont).Height) - 1
        device.DrawString(_paperHeaderText, _root.PaperHeaderFont, sb, device.GetWorldPoint(p))
        sb.Dispose()
    End Sub

    ''' <summary>
    ''' Draws grid lines within the paper, clipped to the visible device area. Smoothing is turned
    ''' off for crisp one-pixel lines and restored at the end.
    ''' </summary>
    Private Sub DrawGrid(ByVal d As SdoShapeDrawArgs)
        Dim device = d.Device

        Const WIDTH As Single = 1
        Dim col = If(d.Monochrome, SdoTools.ConvGrayScaleColor(_gridLineColor), _gridLineColor)
        Dim sm = device.Graph.SmoothingMode
        device.Graph.SmoothingMode = SmoothingMode.None
        Dim p As New Pen(col, WIDTH)
        p.DashStyle = _gridLineStyle
        Dim gridOrg = Me.GridStartingPoint
        Dim size = Me.PaperWorldSize
        Dim p0 As Point
        If Not Root.IsPrinterHardMarginOffset Then
            p0 = device.GetDevicePoint(0.0, size.Height)
        Else
            p0 = device.GetDevicePoint(0.0, size.Height - (Me.PrinterHardMarginsWorldScale.Top + Me.PrinterHardMarginsWorldScale.Bottom))
        End If
        ' p0 is the top-left clip corner in pixels, clamped to the view. The +1 keeps lines off
        ' the paper border's top row.
        If p0.X < 0 Then
            p0.X = 0
        End If
        If p0.Y < 0 Then
            p0.Y = 0
        Else
            p0.Y += 1
        End If
        Dim p1 As Point
        If Not Root.IsPrinterHardMarginOffset Then
            p1 = device.GetDevicePoint(size.Width, 0.0)
        Else
            p1 = device.GetDevicePoint(size.Width - (Me.PrinterHardMarginsWorldScale.Left + Me.PrinterHardMarginsWorldScale.Right), 0.0)
        End If
        ' p1 is the bottom-right clip corner, clamped to the view size, or pulled in one pixel to
        ' stay inside the border.
        If p1.X > device.ViewDeviceWidth Then
            p1.X = device.ViewDeviceWidth
        Else
            p1.X -= 1
        End If
        If p1.Y > device.ViewDeviceHeight Then
            p1.Y = device.ViewDeviceHeight
        End If
        ' The positive-interval guard matters because with an interval of zero y never changes and
        ' the loops below would never end.
        If _gridHorizonInterval > 0 Then
            If p0.X <= p1.X Then
                Dim index As Int32 = 0
                ' Walks upward from the grid origin, drawing each line with 0 < y < height and
                ' stopping at the first y at or beyond the paper height. Example: origin 5,
                ' interval 10, height 30 draws 5, 15, 25 and stops at 35.
                Do
                    Const TOLERANCE As Double = 0
                    Dim y = gridOrg.Y + (index * _gridHorizonInterval)
                    If y > TOLERANCE Then
                        If y < size.Height Then
                            Dim pt = device.GetDevicePoint(0.0, y)
                            If (pt.Y >= p0.Y) AndAlso (pt.Y <= p1.Y) Then
                                device.Graph.DrawLine(p, p0.X, pt.Y, p1.X, pt.Y)
                            End If
                        Else
                            Exit Do
                        End If
                    End If
                    index += 1
                Loop
                index = -1
                ' Walks downward from one interval below the origin, stopping once y drops below
                ' zero. This loop also accepts y = 0, unlike the upward loop.
                Do
                    Const TOLERANCE As Double = 0
                    Dim y = gridOrg.Y + (index * _gridHorizonInterval)
                    If y < (size.Height) Then
                        If y >= TOLERANCE Then
                            Dim pt = device.GetDevicePoint(0.0, y)
                            If (pt.Y >= p0.Y) AndAlso (pt.Y <= p1.Y) Then
                                device.Graph.DrawLine(p, p0.X, pt.Y, p1.X, pt.Y)
                            End If
                        Else
                            Exit Do
                        End If
                    End If
                    index -= 1
                Loop
            End If
        End If
        If _gridVerticalInterval > 0 Then
            If p0.Y <= p1.Y Then
                Dim index As Int32 = 0
                ' Same two-way walk for vertical lines across the paper width. Here both loops
                ' need x > 0, so no line is drawn at x = 0.
                Do
                    Const TOLERANCE As Double = 0
                    Dim xc = gridOrg.X + (index * _gridVerticalInterval)
                    If xc > TOLERANCE Then
                        If xc < size.Width Then
                            Dim pt = device.GetDevicePoint(xc, 0.0)
                            If (pt.X >= p0.X) AndAlso (pt.X <= p1.X) Then
                                device.Graph.DrawLine(p, pt.X, p0.Y, pt.X, p1.Y)
                            End If
                        Else
                            Exit Do
                        End If
                    End If
                    index += 1
                Loop
                index = -1
                Do
                    Const TOLERANCE As Double = 0
                    Dim xc = gridOrg.X + (index * _gridVerticalInterval)
                    If xc < (size.Width) Then
                        If xc > TOLERANCE Then
                            Dim pt = device.GetDevicePoint(xc, 0.0)
                            If (pt.X >= p0.X) AndAlso (pt.X <= p1.X) Then
                                device.Graph.DrawLine(p, pt.X, p0.Y, pt.X, p1.Y)
                            End If
                        Else
                            Exit Do
                        End If
                    End If
                    index -= 1
                Loop
            End If
        End If
        p.Dispose()
        device.Graph.SmoothingMode = sm
    End Sub

    ''' <summary>
    ''' Draws connect points of every other linked page that has function-point shapes. When both
    ''' pages have starting points that differ, the view is temporarily offset by their difference
    ''' so the linked page's points line up with this page. The pass with the last argument False
    ''' uses that shifted view, and the pass with True uses the original view.
    ''' </summary>
    Private Sub DrawOutPageLinkConnectPoint(ByVal linkPages As ICollection(Of SdoPage), ByVal d As SdoShapeDrawArgs, ByVal shapeOnly As Boolean)
        Dim device = d.Device
        Dim shapesIsStartingPoint = _shapes.IsStartingPoint()
        Dim shapesStartingPoint = _shapes.StartingPoint
        Dim orgLeft = device.ViewWorldLeft            ' ViewWorldLeft は変更される可能性があるためページ単位で退避
        Dim orgTop = device.ViewWorldTop              ' ViewWorldTop も同上
        For Each p In linkPages
            If Not (p Is Me) Then
                If Not (p.Shapes.FunctionPointShapeKeys.Count = 0) Then                       ' 接続点を持たないページは除外
                    Dim linkpageShapes = p.Shapes
                    Dim isAdjust As Boolean = False
                    Dim adjX As Double = 0.0
                    Dim adjY As Double = 0.0
                    If shapesIsStartingPoint Then
                        If linkpageShapes.IsStartingPoint() Then
                            Dim linkpageStartingPoint = linkpageShapes.StartingPoint
                            If Not linkpageStartingPoint.Identical(shapesStartingPoint) Then
                                adjX = linkpageStartingPoint.X - shapesStartingPoint.X
                                adjY = linkpageStartingPoint.Y - shapesStartingPoint.Y
                                isAdjust = True
                            End If
                        End If
                    End If
                    If isAdjust Then
                        device.ViewWorldLeft = orgLeft + adjX           ' adjX, adjY を足す
                        device.ViewWorldTop = orgTop + adjY
                    End If
                    linkpageShapes.DrawPageLinkConnectPoints(d, shapeOnly, False)
                    If isAdjust Then
                        device.ViewWorldLeft = orgLeft
                        device.ViewWorldTop = orgTop
                    End If
                    linkpageShapes.DrawPageLinkConnectPoints(d, shapeOnly, True)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Both overloads forward to the full overload, using the page's current mouse-action state:
    ''' the active action shapes, paste pin, mouse location and line-tip connection map.
    ''' </summary>
    Public Function DrawMovingPasteShapes() As Boolean
        Return DrawMovingPasteShapes(_mouseActionDrawArgs, _activeActionShapes, _pasteShapesPin, _actionMouseMoveLocation, _actionMouseMoveLineTipConnectionInfoDic)
    End Function
    Public Function DrawMovingPasteShapes(ByVal d As SdoMouseActionDrawArgs) As Boolean
        Return DrawMovingPasteShapes(d, _activeActionShapes, _pasteShapesPin, _actionMouseMoveLocation, _actionMouseMoveLineTipConnectionInfoDic)
    End Function

#End Region

End Class
