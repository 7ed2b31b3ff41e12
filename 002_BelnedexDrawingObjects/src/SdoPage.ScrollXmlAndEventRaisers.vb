' Handles three concerns for the drawing page: snapping a dragged point to horizontal, vertical or
' 45-degree lines; keeping the window's scroll bars, focus, painting and auto-scroll timer in step
' with the back device's view; and reading and writing the page's settings, layers and shapes as
' XML. Scroll bar values reach the view through SetWindowHScrollBarScroll and
' SetWindowVScrollBarScroll, which set the world view origin and redraw. AdjustScrollBarPos works
' the other way, pushing the view's pixel position back into the bars and into
' ScrollBarSettingChanged. A bar's Tag is a guard: it is non-empty while AdjustScrollBarPos writes
' to the bar, so the change handlers do not scroll the view back. The remaining members are thin
' raisers for the page's events, and several of them also raise ActivePageStatusChanged.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Xml

Imports Belnedex.DrawingObjects.Observers
Imports Belnedex.DrawingObjects.Utilities

Partial Public NotInheritable Class SdoPage
    Implements IDisposable '缓冲设备的释放

#Region "Search Methods"

    ''' <summary>
    ''' Snaps searchEndPoint to a horizontal or vertical line through searchStartPoint, writing the
    ''' result to foundPoint and returning True when a snap happened. The tolerance is
    ''' HitTestPoleMarginPixel converted to world units by the back device. Horizontal wins over
    ''' vertical, because Y is tested first and the X test runs only when no Y snap was made.
    ''' Example with a 5-unit margin, start (0,0) and end (100,3): X differs and dy 3 &lt; 5, so
    ''' foundPoint becomes (100,0).
    ''' </summary>
    Private Function SearchPoleLine(ByRef searchStartPoint As SdoPoint, ByRef searchEndPoint As SdoPoint, ByRef foundPoint As SdoPoint) As Boolean

        Dim ret As Boolean = False
        ' Starts as the unsnapped end, so foundPoint still holds a usable point when the method
        ' returns False.
        foundPoint = searchEndPoint

        Dim wDistanceX As Double
        Dim wDistanceY As Double
        wDistanceX = Math.Abs(searchStartPoint.X - searchEndPoint.X)
        wDistanceY = Math.Abs(searchStartPoint.Y - searchEndPoint.Y)

        '如果原点与新坐标在容差范围之内(栅格捕捉点的容差）
        If (wDistanceX <= _backDevice.GetWorldWidth(SdoConstants.HitTestPoleMarginPixel)) AndAlso (wDistanceY <= _backDevice.GetWorldHeight(SdoConstants.HitTestPoleMarginPixel)) Then
            ' Both offsets inside the margin mean the segment is too short to have a direction, so
            ' no snap is attempted.
            Return False
        End If

        '垂直/水平捕捉
        Dim wValidMarginWorld As Double = Math.Abs(_backDevice.GetWorldWidth(SdoConstants.HitTestPoleMarginPixel)) '方便推算的
        Dim wValidMarginHeightWorld As Double = Math.Abs(_backDevice.GetWorldHeight(SdoConstants.HitTestPoleMarginPixel)) '方便推算的
        Dim vhEnablePole As Integer = 0

        If Not SdoPoint.IdenticalPointValue(searchStartPoint.X, searchEndPoint.X) Then         '说明X不等
            ' A small Y offset means a near-horizontal line only when the ends differ in X; the
            ' end then takes the start's Y.
            If wDistanceY < wValidMarginHeightWorld Then      'Y
                foundPoint.Y = searchStartPoint.Y
                vhEnablePole = 1
                ret = True
            End If
        End If

        ' The X snap is tried only when the Y snap did not apply, so a point near both lines snaps
        ' horizontally.
        If vhEnablePole = 0 AndAlso Not SdoPoint.IdenticalPointValue(searchStartPoint.Y, searchEndPoint.Y) Then   '说明Y不等
            If wDistanceX < wValidMarginWorld Then      'X
                foundPoint.X = searchStartPoint.X
                vhEnablePole = 2
                ret = True
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Reports whether the segment is already exactly horizontal or vertical, as judged by
    ''' SdoPoint.IdenticalPointValue rather than by the pixel margin. It returns False for a segment
    ''' whose ends lie within the margin of each other on both axes, and also for one where both X
    ''' and Y differ.
    ''' </summary>
    Private Function IsPoleLine(ByRef searchStartPoint As SdoPoint, ByRef searchEndPoint As SdoPoint) As Boolean

        If (Math.Abs(searchStartPoint.X - searchEndPoint.X) <= _backDevice.GetWorldWidth(SdoConstants.HitTestPoleMarginPixel)) Then
            If (Math.Abs(searchStartPoint.Y - searchEndPoint.Y) <= _backDevice.GetWorldHeight(SdoConstants.HitTestPoleMarginPixel)) Then
                Return False
            End If
        End If

        If Not SdoPoint.IdenticalPointValue(searchStartPoint.X, searchEndPoint.X) Then
            If Not SdoPoint.IdenticalPointValue(searchStartPoint.Y, searchEndPoint.Y) Then
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Tries to rotate searchStartPoint about centerPt by a whole number of 45-degree steps so that
    ''' it lands on the ray from centerPt through searchEndPoint. On success, foundPoint is that
    ''' rotated start and True is returned; otherwise foundPoint stays the unsnapped end and False
    ''' is returned. The too-short rule is the same as in SearchPoleLine.
    ''' </summary>
    Private Function SearchAngleSnapLine(centerPt As SdoPoint, ByRef searchStartPoint As SdoPoint, ByRef searchEndPoint As SdoPoint, ByRef foundPoint As SdoPoint) As Boolean

        foundPoint = searchEndPoint

        If (Math.Abs(searchStartPoint.X - searchEndPoint.X) <= _backDevice.GetWorldWidth(SdoConstants.HitTestPoleMarginPixel)) Then
            If (Math.Abs(searchStartPoint.Y - searchEndPoint.Y) <= _backDevice.GetWorldHeight(SdoConstants.HitTestPoleMarginPixel)) Then
                Return False
            End If
        End If

        '求原点到3个点的覘
        Dim startAngle As Double
        Dim endAngle As Double
        Dim snapAngle As Double

        ' Both angles are normalised with RepairRadians so that their difference can be normalised
        ' the same way below.
        startAngle = SdoMath.RepairRadians(SdoTools.GetLineAngle(centerPt, searchStartPoint))
        endAngle = SdoMath.RepairRadians(SdoTools.GetLineAngle(centerPt, searchEndPoint))

        '要转动的度数
        Dim SdoAngleStep As Integer = CInt(Math.Round(SdoMath.RepairRadians(endAngle - startAngle) / 0.7853981633974483))
        Dim rollAngle As Double
        rollAngle = 0.7853981633974483 * SdoAngleStep

        Dim rollStartPt As SdoPoint = searchStartPoint.ToRotation(centerPt, rollAngle)
        ' The end and the rotated start are both turned by -endAngle, which brings the end's ray
        ' to a fixed direction. A small Y difference between the two results then means the
        ' rotated start lies close to that ray.
        Dim rollEndPt As SdoPoint = searchEndPoint.ToRotation(centerPt, -endAngle)

        Dim rotateSamePt As SdoPoint = rollStartPt.ToRotation(centerPt, -endAngle)

        '垂直/水平捕捉
        Dim wValidMarginHeightWorld As Double = Math.Abs(_backDevice.GetWorldHeight(SdoConstants.HitTestPoleMarginPixel)) '方便推算的

        ' Only the height margin is used, since after the rotation the gap across the ray is
        ' measured along Y.
        If (Math.Abs(rollEndPt.Y - rotateSamePt.Y) < wValidMarginHeightWorld) Then      'Y
            foundPoint = rollStartPt
            Return True
        End If

        Return False
    End Function

#End Region


#Region "UI 系列"

    ''' <summary>
    ''' Rebuilds the range, position and step sizes of both scroll bars from the page's pixel size,
    ''' the paper margin and the back device's current view. It then raises ScrollBarSettingChanged
    ''' for vertical and then horizontal, even when the page has no scroll bars of its own, so a
    ''' host can drive its own bars.
    ''' </summary>
    Public Sub AdjustScrollBarPos()
        ' Default property of the page, giving the page's size in pixels for the given device.
        Dim actualSize As System.Drawing.Size = Me(_backDevice) '得到象素值

        Dim preenMarginWidth As Integer = 0
        Dim preenMarginHgt As Integer = 0

        ' Width and Height of this rectangle are used as the maximum X and Y, not as extents.
        ' Example: a 1000x800 pixel page with a 20-pixel margin gives X -20, Y -820, Width 1020
        ' and Height 20, so the bars run from -20 to 1020 and from -820 to 20 before the view is
        ' taken into account.
        Dim totleRect As New Rectangle(New Point(-_paperMarginPixel.X - preenMarginWidth, -actualSize.Height - _paperMarginPixel.Y + preenMarginHgt), New System.Drawing.Size(actualSize.Width + _paperMarginPixel.X - preenMarginWidth, _paperMarginPixel.Y + preenMarginHgt))

        Dim vp1 As System.Drawing.Point = New Point(Me._backDevice.ViewPixelLeft, Me._backDevice.ViewPixelTop)
        Dim vp2 As System.Drawing.Point = New Point(Me._backDevice.ViewPixelLeft + Me._backDevice.ViewDeviceWidth, Me._backDevice.ViewPixelTop + Me._backDevice.ViewDeviceHeight)

        ' Widens the range so the current view fits inside it, letting the user scroll back from a
        ' view that lies outside the page.
        If vp1.X < totleRect.X Then totleRect.X = vp1.X
        If vp1.Y < totleRect.Y Then totleRect.Y = vp1.Y
        If vp2.X > totleRect.Width Then totleRect.Width = vp2.X
        If vp2.Y > totleRect.Height Then totleRect.Height = vp2.Y


        Dim hmin As Integer
        Dim hmax As Integer
        Dim hper As Integer

        Dim hsm As Integer = 16
        Dim hlm As Integer

        hmin = totleRect.X
        hmax = totleRect.Width
        hper = Me._backDevice.ViewPixelLeft
        ' LargeChange is the visible width in pixels, so one large step moves by one screenful.
        hlm = Me._backDevice.ViewDeviceWidth
        ' Clamped into Minimum..Maximum because assigning a WinForms ScrollBar.Value outside that
        ' range throws.
        If hper < hmin Then hper = hmin
        If hper > hmax Then hper = hmax


        Dim vmin As Integer
        Dim vmax As Integer
        Dim vper As Integer
        Dim vsm As Integer = 16
        Dim vlm As Integer


        vmin = totleRect.Y
        vmax = totleRect.Height
        vper = Me._backDevice.ViewPixelTop
        vlm = Me._backDevice.ViewDeviceHeight
        If vper < vmin Then vper = vmin
        If vper > vmax Then vper = vmax

        If Me._windowHScrollBar IsNot Nothing Then
            With Me._windowHScrollBar
                ' The non-empty Tag marks these writes as coming from code. The ValueChanged and
                ' Scroll handlers check Len(Tag) = 0 and ignore them, so setting Value here does
                ' not move the view again.
                .Tag = "1"
                .Minimum = hmin
                .Maximum = hmax
                .Value = hper
                .SmallChange = hsm
                .LargeChange = hlm
                .Tag = ""
            End With
        End If

        If Me._windowVScrollBar IsNot Nothing Then
            With Me._windowVScrollBar
                .Tag = "1"
                .Minimum = vmin
                .Maximum = vmax
                .Value = vper
                .SmallChange = vsm
                .LargeChange = vlm
                .Tag = ""
            End With
        End If

        Dim lFVScroll As Boolean = True
        Dim lFVscrEventArgs As SdoScrollBarSettingChangedEventArgs = New SdoScrollBarSettingChangedEventArgs(SdoScrollBarSettingChangedEventArgs.Orientations.Vertical, vmin, vmax, vper, vsm, vlm)
        RaiseEvent ScrollBarSettingChanged(Me, lFVscrEventArgs)

        Dim lFHScroll As Boolean = True
        Dim lFHscrEventArgs As SdoScrollBarSettingChangedEventArgs = New SdoScrollBarSettingChangedEventArgs(SdoScrollBarSettingChangedEventArgs.Orientations.Horizontal, hmin, hmax, hper, hsm, hlm)
        RaiseEvent ScrollBarSettingChanged(Me, lFHscrEventArgs)
    End Sub

    ''' <summary>
    ''' Mirrors the auto-scroll timer's state. The setter only takes effect when the root object
    ''' allows auto-scrolling; otherwise the assignment is ignored.
    ''' </summary>
    Public Property AutoScroll() As Boolean
        Get
            Return _autoScrollTimer.Enabled
        End Get
        Set(Value As Boolean)
            If _root.AutoScroll Then
                _autoScrollTimer.Enabled = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting True also selects the picture box at once, and SetWindowFocus reads the same flag to
    ''' take focus when the mouse enters.
    ''' </summary>
    Public Property WindowEnterFocus() As Boolean
        Get
            Return _windowEnterFocus
        End Get
        Set(ByVal Value As Boolean)
            _windowEnterFocus = Value
            If _windowEnterFocus Then
                _windowPictureBox.Select()
            End If
        End Set
    End Property


    ''' <summary>
    ''' Converts a horizontal bar value in pixels to world units for the view's left edge, then
    ''' redraws.
    ''' </summary>
    Public Sub SetWindowHScrollBarScroll(ByVal newValue As Integer)
        Me.ScreenViewWorldLeft = Me._backDevice.GetWorldWidth(newValue)

        Draw()
    End Sub

    ''' <summary>
    ''' The value is negated for the world top, which matches the negative vertical range built in
    ''' AdjustScrollBarPos.
    ''' </summary>
    Public Sub SetWindowVScrollBarScroll(ByVal newValue As Integer)
        Me.ScreenViewWorldTop = -Me._backDevice.GetWorldHeight(newValue)

        Draw()
    End Sub

    ''' <summary>
    ''' Keeps the page filling the owner container, and skips a client area with zero width or
    ''' height. The order matters: the window is resized first and the view scale is recomputed at
    ''' the current zoom. Only then are the scroll bars adjusted and the page drawn, because both
    ''' depend on the new view size.
    ''' </summary>
    Private Sub _ownerContainer_Resize(sender As Object, e As EventArgs)
        If _windowPanel IsNot Nothing Then
            Dim screenClientBound As Rectangle
            Dim size As Size
            Dim screenClientLoc As System.Drawing.Point

            screenClientBound = _ownerContainer.ClientRectangle
            size = screenClientBound.Size
            If size.Width = 0 OrElse size.Height = 0 Then Exit Sub

            screenClientLoc = screenClientBound.Location
            size = _ownerContainer.ClientRectangle.Size

            ResizeWindow(screenClientLoc, size, False)
            screenClientBound.Size = size
            screenClientBound.Location = screenClientLoc

            RefreshViewScale(_zoom)
            AdjustScrollBarPos()
            Draw()

            OnResize(EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' WindowPictureBoxFocus is the flag that the auto-scroll timer and SetWindowFocus read.
    ''' </summary>
    Public Sub _windowPictureBox_GotFocus(sender As Object, e As EventArgs) Handles _windowPictureBox.GotFocus
        WindowPictureBoxFocus = True
        OnWindowClientGotFocus(e)
    End Sub

    Public Sub _windowPictureBox_LostFocus(sender As Object, e As EventArgs) Handles _windowPictureBox.LostFocus
        '本SdoRichPictureBox失去鼠标焦点和键盘焦点后，修改部分属性值。比如WindowPictureBoxFocus，WinapiEventMouseDownContainerLostFocus
        '这些属性值仅仅表示是否在本Control中按下了鼠标或者键盘。
        '失去焦点之后，修改较MouseDown按下有关的标记为False，以备重新进入焦点后不能工作。
        WindowPictureBoxFocus = False
        ' When InitializeMouseEventArgsOnContainerLostFocus is set, a press or drag in progress is
        ' abandoned, so stale mouse-down state cannot carry over once focus returns.
        If InitializeMouseEventArgsOnContainerLostFocus Then
            ReleaseMouseDown()
        End If

        OnWindowClientLostFocus(e)
    End Sub

    ''' <summary>
    ''' Clears the saved mouse-down, mouse-move and double-click state and the selection-drag flags,
    ''' returning mouse handling to idle.
    ''' </summary>
    Private Sub ReleaseMouseDown()
        _mouseDownEventArgs = Nothing
        _mouseMoveEventArgs = Nothing
        _mouseDoubleClicked = False

        _actionMouseDownButton = MouseButtons.None
        _actionSelectionMouseDownd = False
        _actionSelectionMouseMoving = False
        _actionSelectionMouseMoved = False
    End Sub

    ''' <summary>设置窗体的焦点.在鼠标进入窗体时得到焦点.
    ''' </summary>
    ''' <remarks>在移动鼠标进入窗体时，鼠标滚轮、键盘可以用于放大、缩小视图，无须按左键选中窗体。</remarks>
    Private Sub SetWindowFocus()
        If _windowEnterFocus Then
            ' Focus is taken only if the box does not already have it; Focus is a second attempt
            ' for when Select did not succeed.
            If Not WindowPictureBoxFocus Then
                _windowPictureBox.Select()
                If Not _windowPictureBox.Focused Then
                    _windowPictureBox.Focus()
                End If
            End If
        End If
    End Sub

    Public Sub _windowPictureBox_MouseEnter(sender As Object, e As EventArgs) Handles _windowPictureBox.MouseEnter
        SetWindowFocus()
        OnMouseEnter(e)
    End Sub

    Public Sub _windowPictureBox_MouseLeave(sender As Object, e As EventArgs) Handles _windowPictureBox.MouseLeave
        OnMouseLeave(e)
    End Sub

    Public Sub _windowPictureBox_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles _windowPictureBox.Paint

        ' Brings the screen device up to date first, so the copy below shows current content; only
        ' the clip rectangle is copied.
        UpdateScreenDevice()  '这里使用Paint事件，立刻使用页面控件进行刷新！

        ' After an active refresh the front device is shown once and the flag is reset. Every
        ' later paint uses the back buffer until the next active refresh.
        If _isFrontDeviceActive Then
            '主动刷新完毕时，拷贝缓冲设备到前台设备。由于.NET的Paint消息2次发生，暂时先如此设置，一般不会间断闪烁的。
            _frontDevice.CopySurface(e.Graphics, e.ClipRectangle)
            _isFrontDeviceActive = False
        Else
            _backDevice.CopySurface(e.Graphics, e.ClipRectangle)
        End If

    End Sub

    ''' <summary>
    ''' Hands focus straight back to the picture box, so keyboard and wheel input keep going to the
    ''' drawing surface rather than the bar.
    ''' </summary>
    Private Sub _windowHScrollBar_GotFocus(sender As Object, e As EventArgs) Handles _windowHScrollBar.GotFocus
        _windowPictureBox.Select()
    End Sub

    Private Sub _windowHScrollBar_ValueChanged(sender As Object, e As EventArgs) Handles _windowHScrollBar.ValueChanged
        Dim scrollBar As HScrollBar = DirectCast(sender, HScrollBar)
        ' Ignores code-driven changes (Tag set by AdjustScrollBarPos) and bars whose range is
        ' empty.
        If Len(scrollBar.Tag) = 0 AndAlso Not (scrollBar.Maximum = scrollBar.Minimum) Then
            SetWindowHScrollBarScroll(scrollBar.Value)
        End If
    End Sub

    Private Sub _windowHScrollBar_Scroll(sender As Object, e As ScrollEventArgs) Handles _windowHScrollBar.Scroll
        Dim scrollBar As HScrollBar = DirectCast(sender, HScrollBar)
        ' Scroll reports the proposed NewValue, which lets the view follow a drag; a value equal
        ' to the current one is skipped.
        If Len(scrollBar.Tag) = 0 AndAlso scrollBar.Maximum <> scrollBar.Minimum AndAlso Not (scrollBar.Value = e.NewValue) Then
            SetWindowHScrollBarScroll(e.NewValue)
        End If
    End Sub

    Private Sub _windowVScrollBar_GotFocus(sender As Object, e As EventArgs) Handles _windowVScrollBar.GotFocus
        ' Same hand-back of focus as for the horizontal bar.
        _windowPictureBox.Select()
    End Sub

    Private Sub _windowVScrollBar_ValueChanged(sender As Object, e As EventArgs) Handles _windowVScrollBar.ValueChanged
        Dim scrollBar As VScrollBar = DirectCast(sender, VScrollBar)
        ' Same guard as for the horizontal bar: code-driven and empty-range changes are ignored.
        If Len(scrollBar.Tag) = 0 AndAlso Not (scrollBar.Maximum = scrollBar.Minimum) Then
            SetWindowVScrollBarScroll(scrollBar.Value)
        End If
    End Sub

    Private Sub _windowVScrollBar_Scroll(sender As Object, e As ScrollEventArgs) Handles _windowVScrollBar.Scroll
        Dim scrollBar As VScrollBar = DirectCast(sender, VScrollBar)
        ' Same rules as the horizontal Scroll handler, applied to the vertical view top.
        If Len(scrollBar.Tag) = 0 AndAlso scrollBar.Maximum <> scrollBar.Minimum AndAlso Not (scrollBar.Value = e.NewValue) Then
            SetWindowVScrollBarScroll(e.NewValue)
        End If
    End Sub

    Private Sub _autoScrollTimer_Tick(eventSender As Object, eventArgs As EventArgs) Handles _autoScrollTimer.Tick
        ' Runs only while the picture box has focus. Moving past the right or bottom edge, or to 0
        ' or less on the left or top, steps by SmallChange.
        ' A page made without its own scroll bars (WindowScrollbarVisible False at creation) has none to step.
        If AutoScroll AndAlso WindowPictureBoxFocus AndAlso _windowHScrollBar IsNot Nothing Then
            Dim mousePt As System.Drawing.Point = _windowPictureBox.PointToClient(Control.MousePosition)

            With _windowHScrollBar
                Dim hValue As Integer
                If .Visible Then
                    hValue = .Value
                    If mousePt.X > _windowPictureBox.ClientSize.Width Then
                        ' Steps forward only while Value + LargeChange is below Maximum, and caps
                        ' the new value at Maximum - LargeChange. Example: Value 890, SmallChange
                        ' 16, LargeChange 600, Maximum 1500 gives 906; 906 + 600 exceeds 1500, so
                        ' the value becomes 900.
                        If hValue + .LargeChange < .Maximum Then
                            hValue = hValue + .SmallChange
                            If hValue + .LargeChange > .Maximum Then hValue = .Maximum - .LargeChange
                        End If
                    ElseIf Not (mousePt.X > 0) Then
                        If hValue > .Minimum Then
                            hValue = hValue - .SmallChange
                            If hValue < .Minimum Then hValue = .Minimum
                        End If
                    End If
                    ' Assigning Value raises ValueChanged with an empty Tag, and that handler
                    ' moves the view and redraws.
                    If Not (hValue = .Value) Then .Value = hValue
                End If
            End With

            With _windowVScrollBar
                If .Visible Then
                    Dim vValue As Integer = .Value
                    If mousePt.Y > _windowPictureBox.ClientSize.Height Then
                        ' Same forward step and cap as the horizontal bar, using the picture box
                        ' height.
                        If vValue + .LargeChange < .Maximum Then
                            vValue = vValue + .SmallChange
                            If vValue + .LargeChange > .Maximum Then vValue = .Maximum - .LargeChange
                        End If
                    ElseIf Not (mousePt.Y > 0) Then
                        If vValue > .Minimum Then
                            vValue = vValue - .SmallChange
                            If vValue < .Minimum Then vValue = .Minimum
                        End If
                    End If
                    If Not (vValue = .Value) Then .Value = vValue
                End If
            End With
        End If
    End Sub

#Region "文件处理"

    ''' <summary>
    ''' Restores page settings, layers and shapes from an element written by WriteXml. The
    ''' line-width and paper attributes are read without a fallback. The grid attributes pass their
    ''' current field values as defaults, so a missing grid attribute leaves that setting unchanged.
    ''' </summary>
    Public Sub LoadXml(parent As System.Xml.XmlElement, args As SdoReadXmlIOArgs)

        '基本属性
        _lineWidthDraw = XmlTools.GetAttributeValueBoolean(parent, "LineWidthDraw")
        _lineWidthEdgeDraw = XmlTools.GetAttributeValueBoolean(parent, "LineWidthEdgeDraw")

        Dim paperKey As SdoPaperKeys = CType(XmlTools.GetAttributeValueInteger(parent, "PaperKey"), SdoPaperKeys)
        ' PaperKey is cast to SdoPaperKeys and looked up in SdoConstants.Papers, so the stored
        ' integer must be a key that table holds.
        _paper = SdoConstants.Papers(paperKey)
        _paperOrientation = CType(XmlTools.GetAttributeValueInteger(parent, "PaperOrientation"), SdoPaperOrientations)
        _paperScale = XmlTools.GetAttributeValueDouble(parent, "PaperScale")
        Dim oldWidth As Integer = XmlTools.GetAttributeValueInteger(parent, "PaperOriginalWidth")
        Dim oldHeight As Integer = XmlTools.GetAttributeValueInteger(parent, "PaperOriginalHeight")
        _paperOriginalSize = New Size(oldWidth, oldHeight)
        _paperVisible = XmlTools.GetAttributeValueBoolean(parent, "PaperVisible")


        _gridVisible = XmlTools.GetAttributeValue(parent, "GridVisible", _gridVisible)
        _gridHorizonInterval = XmlTools.GetAttributeValue(parent, "GridHorizonInterval", _gridHorizonInterval)
        _gridVerticalInterval = XmlTools.GetAttributeValue(parent, "GridVerticalInterval", _gridVerticalInterval)
        _gridLineColor = XmlTools.GetAttributeValue(parent, "GridLineColor", _gridLineColor)
        _gridLineStyle = CType(XmlTools.GetAttributeValue(parent, "GridLineStyle", CInt(_gridLineStyle)), System.Drawing.Drawing2D.DashStyle)
        _gridLineWidth = XmlTools.GetAttributeValue(parent, "GridLineWidth", _gridLineWidth)
        _gridStartingPointType = CType(XmlTools.GetAttributeValue(parent, "GridStartingPointType", CInt(_gridStartingPointType)), GridStartingPointTypes)

        '图层
        _layers.Clear()
        ' Layers are cleared even when the element is absent, which matches WriteXmlElement
        ' leaving the element out for an empty collection. Only when layers are loaded is the
        ' active layer reset to the first layer (or -1 if there are none) and the region-find keys
        ' emptied.
        If XmlTools.ContainsChildElement(parent, "Layers") Then
            _layers.LoadXml(parent("Layers"), args)
            _activeLayerKey = -1
            If _layers.Count > 0 Then _activeLayerKey = _layers.ItemAt(0).Key
            _activeRegionFindLayerKeys.Clear()
        End If

        ' Shapes are handled the same way: cleared first, so a missing element means a page with
        ' no shapes.
        _shapes.Clear()
        If XmlTools.ContainsChildElement(parent, "Shapes") Then
            Me._shapes.LoadXml(parent("Shapes"), args)
        End If

    End Sub

    ''' <summary>
    ''' Attributes are written before child elements because XmlWriter accepts no attributes once
    ''' element content has started.
    ''' </summary>
    Public Sub WriteXml(writer As System.Xml.XmlWriter, args As SdoWriteXmlIOArgs)

        WriteXmlAttribute(writer, args)
        WriteXmlElement(writer, args)

    End Sub

    Public Sub WriteXmlAttribute(writer As System.Xml.XmlWriter, args As SdoWriteXmlIOArgs)
        ' Writes DataVersion and the settings that LoadXml reads back, as attributes of the
        ' element the caller has already opened.
        XmlTools.WriteAttribute(writer, "DataVersion", _xmlDataVersion.ToString)

        '步骤1：写比较高级的组对象
        XmlTools.WriteAttribute(writer, "LineWidthDraw", _lineWidthDraw, True)
        XmlTools.WriteAttribute(writer, "LineWidthEdgeDraw", _lineWidthEdgeDraw)

        XmlTools.WriteAttribute(writer, "PaperKey", CInt(_paper.Key), True)
        XmlTools.WriteAttribute(writer, "PaperOrientation", CInt(_paperOrientation))
        XmlTools.WriteAttribute(writer, "PaperScale", _paperScale)
        XmlTools.WriteAttribute(writer, "PaperOriginalWidth", _paperOriginalSize.Width)
        XmlTools.WriteAttribute(writer, "PaperOriginalHeight", _paperOriginalSize.Height)

        XmlTools.WriteAttribute(writer, "PaperVisible", _paperVisible, True)

        XmlTools.WriteAttribute(writer, "GridVisible", _gridVisible, True)
        XmlTools.WriteAttribute(writer, "GridHorizonInterval", _gridHorizonInterval, True)
        XmlTools.WriteAttribute(writer, "GridVerticalInterval", _gridVerticalInterval, True)
        XmlTools.WriteAttribute(writer, "GridLineColor", _gridLineColor, True)
        XmlTools.WriteAttribute(writer, "GridLineStyle", CInt(_gridLineStyle), True)
        XmlTools.WriteAttribute(writer, "GridLineWidth", _gridLineWidth, True)
        XmlTools.WriteAttribute(writer, "GridStartingPointType", CInt(_gridStartingPointType), True)

    End Sub

    Public Sub WriteXmlElement(writer As System.Xml.XmlWriter, args As SdoWriteXmlIOArgs)

        '步骤3: 写图层
        If Me._layers.Count > 0 Then
            ' Each collection gets its own element only when it has items.
            writer.WriteStartElement("Layers")
            _layers.WriteXml(writer, args)
            writer.WriteEndElement()
        End If

        '有对象时写入<Shapes>节点。
        If Me._shapes.Count > 0 Then
            writer.WriteStartElement("Shapes")
            Me._shapes.WriteXml(writer, args)
            writer.WriteEndElement()
        End If

    End Sub

#End Region

    Public ReadOnly Property DebugFrontGraphics As SdoDevice
        Get
            ' Exposes the front device for debugging; the next property does the same for the
            ' mouse-action drawing arguments.
            Return _frontDevice
        End Get
    End Property

    Public ReadOnly Property DebugMouseActionDrawArgs As SdoMouseActionDrawArgs
        Get
            Return _mouseActionDrawArgs
        End Get
    End Property

#End Region

#Region "Events"

#Region "事件定义"

    Private Sub OnActivePageStatusChanged(e As EventArgs)
        ' Raised after operation and action mode changes and after shape add, delete, move,
        ' restore and select.
        RaiseEvent ActivePageStatusChanged(Me, e)
    End Sub

    Private Sub OnZoomChanged(e As EventArgs)
        RaiseEvent ZoomChanged(Me, e)
    End Sub
    Private Sub OnActiveLayerChanged(e As EventArgs)
        RaiseEvent ActiveLayerChanged(Me, e)
    End Sub
    Private Sub OnActiveRegionFindLayersChanged(e As EventArgs)
        RaiseEvent ActiveRegionFindLayersChanged(Me, e)
    End Sub

    Private Sub OnOperationModeChange(e As EventArgs)
        ' Raises the specific event first and ActivePageStatusChanged after it, so status
        ' listeners see the specific change before the general one.
        RaiseEvent OperationModeChange(Me, e)
        Me.OnActivePageStatusChanged(EventArgs.Empty)
    End Sub

    Private Sub OnActionModeChanged(e As EventArgs)
        RaiseEvent ActionModeChanged(Me, e)
        OnActivePageStatusChanged(EventArgs.Empty)
    End Sub
    Private Sub OnWindowClientGotFocus(e As EventArgs)
        RaiseEvent WindowClientGotFocus(Me, e)
    End Sub

    Private Sub OnWindowClientLostFocus(e As EventArgs)
        RaiseEvent WindowClientLostFocus(Me, e)
    End Sub

    '对象数组管理
    Private Sub OnShapeAdding(e As SdoCancelShapesEventArgs)
        RaiseEvent ShapeAdding(Me, e)
    End Sub

    Public Sub OnShapeAdded(e As SdoShapesEventArgs)
        RaiseEvent ShapeAdded(Me, e)
    End Sub

    Private Sub OnShapeAddOperated(e As EventArgs)
        RaiseEvent ShapeAddOperated(Me, e)
        OnActivePageStatusChanged(EventArgs.Empty)
    End Sub

    Private Sub OnShapeDeleting(e As SdoCancelShapesEventArgs)
        RaiseEvent ShapeDeleting(Me, e)
    End Sub

    Public Sub OnShapeDeleted(e As SdoShapesEventArgs)
        RaiseEvent ShapeDeleted(Me, e)
        OnActivePageStatusChanged(EventArgs.Empty)
    End Sub

    Private Sub OnShapeMoving(e As SdoOffsetCancelShapesEventArgs)
        RaiseEvent ShapeMoving(Me, e)
    End Sub

    Private Sub OnShapeMoved(e As SdoShapesEventArgs)
        RaiseEvent ShapeMoved(Me, e)
        OnActivePageStatusChanged(EventArgs.Empty)
    End Sub

    '编辑手柄移动时，仅仅是移动了鼠标，但手柄可能是移动某些点，调整大小，等等
    Private Sub OnShapeEditHandleMovingDraw(e As SdoShapeEditHandleDrawEventArgs)
        RaiseEvent ShapeEditHandleMovingDraw(Me, e)
    End Sub

    Private Sub OnShapeEditHandleMoving(e As SdoCancelShapeEditHandleEventArgs)
        RaiseEvent ShapeEditHandleMoving(Me, e)
    End Sub

    Private Sub OnShapeEditHandleMoved(e As SdoShapeEditHandleEventArgs)
        RaiseEvent ShapeEditHandleMoved(Me, e)
    End Sub

    Private Sub OnShapeRestoring(e As SdoShapesEventArgs)
        ' Debug.Assert checks Draw mode only in debug builds; release builds raise the event in
        ' any mode.
        Debug.Assert(_root.OperationMode = SdoOperationModes.Draw)
        RaiseEvent ShapeRestoring(Me, e)
        OnActivePageStatusChanged(EventArgs.Empty)
    End Sub

    Public Sub OnShapeSelected(e As EventArgs)
        Debug.Assert(_root.OperationMode = SdoOperationModes.Draw)
        RaiseEvent ShapeSelected(Me, e)
        OnActivePageStatusChanged(EventArgs.Empty)
    End Sub

    Private Sub OnShapePointSearching(e As SdoPointSearchingEventArgs)
        RaiseEvent ShapePointSearching(Me, e)
    End Sub

    Private Sub OnShapeQueryContinueInput(e As SdoShapeQueryContinueInputEventArgs)
        RaiseEvent ShapeQueryContinueInput(Me, e)
    End Sub

    Private Sub OnShapeVertexEditing(e As SdoCancelShapeEventArgs)
        RaiseEvent ShapeVertexEditing(Me, e)
    End Sub

    Private Sub OnShapeRegionCreating(e As SdoRegionCreatingEventArgs)
        RaiseEvent ShapeRegionCreating(Me, e)
    End Sub

    Private Sub OnShapeActionException(e As SdoShapeActionExceptionEventArgs)
        RaiseEvent ShapeActionException(Me, e)
    End Sub

    Private Sub OnMouseDoubleClick(e As SdoMouseEventArgs)
        RaiseEvent MouseDoubleClick(Me, e)
    End Sub

    Private Sub OnMouseDown(e As SdoMouseEventArgs)
        RaiseEvent MouseDown(Me, e)
    End Sub

    Private Sub OnMouseMove(e As SdoMouseEventArgs)
        RaiseEvent MouseMove(Me, e)
    End Sub

    Private Sub OnMouseUp(e As SdoMouseEventArgs)
        RaiseEvent MouseUp(Me, e)
    End Sub

    Private Sub OnMouseEnter(e As EventArgs)
        RaiseEvent MouseEnter(Me, e)
    End Sub

    Private Sub OnMouseLeave(e As EventArgs)
        RaiseEvent MouseLeave(Me, e)
    End Sub

    Private Sub OnMouseZoom(e As SdoCancelMouseEventArgs)
        RaiseEvent MouseZoom(Me, e)
    End Sub

    Private Sub OnPreviewKeyDown(ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs)
        RaiseEvent PreviewKeyDown(Me, e)
    End Sub

    '存储型日志事件,需要有详细的LogLevel设置在Application Infomation 里面

    Private Sub OnConnectPointHited(e As SdoConnectPointHitEventArgs)
        RaiseEvent ConnectPointHited(Me, e)
    End Sub
    Private Sub OnConnectPointNon(e As EventArgs)
        RaiseEvent ConnectPointNon(Me, e)
    End Sub
    Private Sub OnResize(e As EventArgs)
        RaiseEvent Resize(Me, e)
    End Sub

    '一般消息事件,需要有详细的MessageLevel设置在Application Infomation 里面
    Private Sub OnShowMessage(ByVal e As SdoMessageEventArgs)
        RaiseEvent ShowMessage(Me, e)
    End Sub

    Private Sub OnMeasured(ByVal e As SdoMeasuredEventArgs)
        RaiseEvent Measured(Me, e)
    End Sub

    Private Sub OnProgress(ByVal e As SdoProgressEventArgs)
        RaiseEvent Progress(Me, e)
    End Sub

    Public Sub OnPaperInfoChanged(e As EventArgs)
        RaiseEvent PaperInfoChanged(Me, e)
    End Sub

    Friend Sub OnUndoBufferAdded(e As EventArgs)
        RaiseEvent UndoBufferAdded(Me, e)
    End Sub

    Public Sub OnDrawArgsInitialized(e As EventArgs)
        RaiseEvent DrawArgsInitialized(Me, e)
    End Sub

#End Region

    ''' <summary>
    ''' Keeps layer references valid after the layer collection changes. An active layer that no
    ''' longer exists is reset to -1, and ActiveLayerChanged is raised only if the key was not
    ''' already -1.
    ''' </summary>
    Private Sub _layers_Changed(sender As Object, e As EventArgs) Handles _layers.Changed 'Verified 1.13.10.0
        If Not _layers.Contains(_activeLayerKey) Then
            If _activeLayerKey <> -1 Then
                _activeLayerKey = -1
                Me.OnActiveLayerChanged(New EventArgs)
            End If
        End If

        Dim changed As Boolean = False
        ' Walks backwards so that RemoveAt does not shift items still to be checked; the change
        ' event is raised once for the whole pass.
        For i As Integer = Me._activeRegionFindLayerKeys.Count - 1 To 0 Step -1
            If Not Me._layers.Contains(Me._activeRegionFindLayerKeys(i)) Then
                Me._activeRegionFindLayerKeys.RemoveAt(i)
                changed = True
            End If
        Next

        If changed Then Me.OnActiveRegionFindLayersChanged(New EventArgs)
    End Sub


#End Region 'end Events

End Class
