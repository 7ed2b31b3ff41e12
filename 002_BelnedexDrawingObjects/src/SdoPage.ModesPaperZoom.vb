' Tears down the page's window controls and drawing devices, exposes its operation and action
' modes, keeps paper, grid and printer settings, and maps the world view onto the screen for
' zooming. Two devices are kept in step: the back device (ScreenDevice) and the front device
' (ActionDevice) always get the same view through the private ScreenViewWorld setters, which also
' clamp the view to the paper anchor. A zoom change runs ZoomLimitFilter, records the world point
' under the focus pixel, rescales the view, moves it so that point stays under the same pixel,
' then adjusts the scroll bars, redraws and raises OnZoomChanged. Paste and synchronisation-point
' actions fake a mouse move at the current cursor so their preview shows at once.
Option Strict On
Imports System
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms

Partial Public NotInheritable Class SdoPage
    Implements IDisposable

    ''' <summary>
    ''' Device resources are released on every call, but the WinForms controls only when disposing
    ''' is True. Each child control is removed from the panel before it is disposed, and the panel
    ''' is removed from the owner container before its own disposal. Any exception inside the Try
    ''' ends the rest of the control teardown silently. Fields are set to Nothing, so a second call
    ''' finds nothing left to release.
    ''' </summary>
    Private Sub DisposeWindow(ByVal disposing As Boolean)
        DisposeDevice()

        If disposing = True Then
            Try
                'ウィンドウ関連
                If Not _windowCornerPanel Is Nothing Then
                    If Not _windowPanel Is Nothing AndAlso _windowPanel.Controls.Contains(_windowCornerPanel) Then _windowPanel.Controls.Remove(_windowCornerPanel)
                    _windowCornerPanel.Dispose()
                    _windowCornerPanel = Nothing
                End If

                If Not _windowVScrollBar Is Nothing Then
                    If Not _windowPanel Is Nothing AndAlso _windowPanel.Controls.Contains(_windowVScrollBar) Then _windowPanel.Controls.Remove(_windowVScrollBar)
                    _windowVScrollBar.Dispose()
                    _windowVScrollBar = Nothing
                End If

                If Not _windowHScrollBar Is Nothing Then
                    If Not _windowPanel Is Nothing AndAlso _windowPanel.Controls.Contains(_windowHScrollBar) Then _windowPanel.Controls.Remove(_windowHScrollBar)
                    _windowHScrollBar.Dispose()
                    _windowHScrollBar = Nothing
                End If

                If Not _windowPictureBox Is Nothing Then
                    If Not _windowPanel Is Nothing AndAlso _windowPanel.Controls.Contains(_windowPictureBox) Then _windowPanel.Controls.Remove(_windowPictureBox)
                    _windowPictureBox.Dispose()
                    _windowPictureBox = Nothing
                End If

                ' The focus flag is cleared together with the controls, so no later code sees
                ' focus on a picture box that no longer exists.
                WindowPictureBoxFocus = False
                If Not _autoScrollTimer Is Nothing Then
                    _autoScrollTimer.Dispose()
                    _autoScrollTimer = Nothing
                End If

                If Not _windowPanel Is Nothing Then
                    If Not _ownerContainer Is Nothing Then
                        If _ownerContainer.Controls.Contains(_windowPanel) Then _ownerContainer.Controls.Remove(_windowPanel)
                    End If
                    _windowPanel.Dispose()
                    _windowPanel = Nothing
                End If

                ' The owner container is not disposed here. Only the Resize handler attached to it
                ' is detached, so it stops calling back into this page.
                If Not _ownerContainer Is Nothing Then
                    RemoveHandler _ownerContainer.Resize, AddressOf _ownerContainer_Resize
                End If

            Catch ex As Exception
                '対処しない
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Draw args are released first, then the front and back devices. Each field is nulled, so
    ''' repeated calls are no-ops.
    ''' </summary>
    Private Sub DisposeDevice()
        DisposeDrawArgs()

        If Not _frontDevice Is Nothing Then
            _frontDevice.Dispose()
            _frontDevice = Nothing
        End If

        If Not _backDevice Is Nothing Then
            _backDevice.Dispose()
            _backDevice = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Releases the three cached draw-argument sets (screen, selection, mouse action). Each one is
    ''' released only if it is allocated, and the field is then cleared.
    ''' </summary>
    Private Sub DisposeDrawArgs()
        If Not _screenDrawArgs Is Nothing Then
            _screenDrawArgs.Dispose()
            _screenDrawArgs = Nothing
        End If
        If Not _shapeSelectionDrawArgs Is Nothing Then
            _shapeSelectionDrawArgs.Dispose()
            _shapeSelectionDrawArgs = Nothing
        End If
        If Not _mouseActionDrawArgs Is Nothing Then
            _mouseActionDrawArgs.Dispose()
            _mouseActionDrawArgs = Nothing
        End If
    End Sub

    Public ReadOnly Property Window As Panel
        Get
            Return _windowPanel
        End Get
    End Property
    Public ReadOnly Property WindowClient As PictureBox
        Get
            Return _windowPictureBox
        End Get
    End Property
    Public ReadOnly Property WindowHScrollBar As HScrollBar
        Get
            Return _windowHScrollBar
        End Get
    End Property
    Public ReadOnly Property WindowVScrollBar As VScrollBar
        Get
            Return _windowVScrollBar
        End Get
    End Property
    ''' <summary>
    ''' The value is always stored. It reaches the scroll bars only once the page is attached to an
    ''' owner container; before that it is just remembered. After a change, the picture box is
    ''' resized to take or give back the space the bars use.
    ''' </summary>
    Public Property WindowScrollbarVisible As Boolean
        Get
            Return _windowScrollbarVisible
        End Get
        Set(value As Boolean)
            _windowScrollbarVisible = value

            If Not _ownerContainer Is Nothing Then
                _windowHScrollBar.Visible = value
                _windowVScrollBar.Visible = value
                ResizeWindowPictureBox()
            End If
        End Set
    End Property
    ''' <summary>
    ''' The screen (committed drawing) is served by the back device, while ActionDevice below
    ''' returns the front device used for interactive feedback.
    ''' </summary>
    Public ReadOnly Property ScreenDevice As SdoDevice
        Get
            Return _backDevice
        End Get
    End Property
    Public ReadOnly Property ScreenDrawArgs As SdoShapeDrawArgs
        Get
            Return _screenDrawArgs
        End Get
    End Property
    Public ReadOnly Property ActionDevice As SdoDevice
        Get
            Return _frontDevice
        End Get
    End Property
    Public ReadOnly Property ActionDrawArgs As SdoShapeDrawArgs
        Get
            Return _mouseActionDrawArgs
        End Get
    End Property
    ''' <summary>
    ''' Changes only inside the OperationMode setter, and only when the mode actually changes, so it
    ''' holds the mode in force just before the latest real switch.
    ''' </summary>
    Public ReadOnly Property PreOperationMode As SdoOperationModes
        Get
            Return _prePperationMode
        End Get
    End Property
    ''' <summary>
    ''' Setting the current mode again does nothing. A real change records the old mode and cancels
    ''' any hand-scroll or area-zoom drag in progress, so a half-finished gesture cannot carry over
    ''' into the new mode. Then, if the picture box exists, it picks the cursor and repaints.
    ''' OnOperationModeChange fires even when there is no window yet.
    ''' </summary>
    Public Property OperationMode As SdoOperationModes
        Get
            Return _operationMode
        End Get
        Set(value As SdoOperationModes)
            If value <> _operationMode Then
                _prePperationMode = _operationMode
                _operationMode = value

                _handScrolling = False
                _areaZooming = False
                If Not _windowPictureBox Is Nothing Then
                    Select Case _operationMode
                        Case SdoOperationModes.HandScroll : _windowPictureBox.Cursor = SdoConstants.HandOpenCursor
                        Case SdoOperationModes.AreaZoom : _windowPictureBox.Cursor = SdoConstants.AreaZoomCursor
                        Case Else : _windowPictureBox.Cursor = SdoConstants.DefaultCursor
                    End Select
                    ClearWindowSurface()
                    RefreshWindowSurface()
                End If
                OnOperationModeChange(EventArgs.Empty)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Only stored here; nothing in this file reads it.
    ''' </summary>
    Private _IsHandScrollEnabled As Boolean = True
    Public Property IsHandScrollEnabled As Boolean
        Get
            Return _IsHandScrollEnabled
        End Get
        Set(value As Boolean)
            _IsHandScrollEnabled = value
        End Set
    End Property
    ''' <summary>
    ''' マウスダウン時点
    ''' </summary>
    Public ReadOnly Property OperationModeOfMouseDownTime As SdoOperationModes
        Get
            Return _operationModeOfMouseDownTime
        End Get
    End Property
    ''' <summary>
    ''' Goes through SetActionMode with a Nothing argument, so setting this property always clears
    ''' ActiveActionArgument, even when the mode is unchanged.
    ''' </summary>
    Public Property ActionMode As SdoActionModes
        Get
            Return _actionMode
        End Get
        Set(value As SdoActionModes)
            SetActionMode(value, Nothing)
        End Set
    End Property
    ''' <summary>
    ''' Stored only when different. No event or repaint follows.
    ''' </summary>
    Public Property ActionModeEnabled As Boolean
        Get
            Return _actionModeEnabled
        End Get
        Set(value As Boolean)
            If Not value = _actionModeEnabled Then
                _actionModeEnabled = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Drops every active action shape, disposing both the items and their collection, and starts a
    ''' fresh empty collection owned by this page. It also forgets the pressed mouse button.
    ''' Afterwards IsActionOperating is False until new shapes are added.
    ''' </summary>
    Public Sub ActionModeRestart()
        If Not _activeActionShapes Is Nothing Then
            _activeActionShapes.DisposeItems()
            _activeActionShapes.Dispose()
        End If
        _activeActionShape = Nothing
        _activeActionShapes = New SdoShapeCollection(Me)
        _actionMouseDownButton = MouseButtons.None

        ClearWindowSurface()
        RefreshWindowSurface()
    End Sub
    ''' <summary>
    ''' マウスダウン時点
    ''' </summary>
    Public ReadOnly Property ActionModeOfMouseDownTime As SdoActionModes
        Get
            Return _actionModeOfMouseDownTime
        End Get
    End Property
    ''' <summary>
    ''' 操作ごとの任意のオブジェクトへの参照
    ''' </summary>
    Public ReadOnly Property ActiveActionArgument As Object
        Get
            Return _activeActionArgument
        End Get
    End Property
    ''' <summary>
    ''' アクションモードの継続状態
    ''' </summary>
    Public Property IsActionModeContinue As Boolean
        Get
            Return _isActionModeContinue
        End Get
        Set(value As Boolean)
            _isActionModeContinue = value
        End Set
    End Property
    ''' <summary>
    ''' The argument is stored on every call; everything else runs only when the mode changes. A
    ''' change restarts the action state, turns AutoScroll on for any mode except None, resets the
    ''' cursor, and re-enables action mode and point searching. OnActionModeChanged is raised last.
    ''' </summary>
    Public Sub SetActionMode(ByVal actionMode As SdoActionModes, ByVal argument As Object)
        _activeActionArgument = argument

        If Not actionMode = _actionMode Then
            _actionSelectionMouseDownd = False
            _actionMode = actionMode

            ActionModeRestart()

            'カーソル
            Select Case actionMode
                Case SdoActionModes.None : Me.AutoScroll = False
                Case Else : Me.AutoScroll = True
            End Select
            If Not _windowPictureBox Is Nothing Then
                _windowPictureBox.Cursor = SdoConstants.DefaultCursor
            End If

            ActionModeEnabled = True
            ActionSearchPointEnabled = True

            'オート開始
            If actionMode = SdoActionModes.図面間表示位置同期点 Then
                _activeActionShape = _activeActionShapes.Add(SdoShapeTypes.図面間表示位置同期点, -1, -1)
                ' The new shape's Pin becomes the paste pin, the same field SetPasteAction fills,
                ' so the later mouse handling can treat this shape like a pasted group.
                _pasteShapesPin = _activeActionShape.Pin

                Dim keepWindowEnterFocus As Boolean = True
                Dim keepEnterFocus As Boolean = _windowEnterFocus
                ' _windowEnterFocus is switched off only for the synthetic move and restored right
                ' after, so the fake event cannot change the real focus state.
                _windowEnterFocus = False
                ' The screen cursor position is converted into picture-box client coordinates. The
                ' fake MouseEventArgs has no button, zero clicks and zero wheel delta, so the move
                ' handler only positions the new shape under the pointer.
                Dim pMousePosition As Point = _windowPictureBox.PointToClient(Control.MousePosition)
                _windowPictureBox_MouseMove(_windowPictureBox, New MouseEventArgs(Windows.Forms.MouseButtons.None, 0, pMousePosition.X, pMousePosition.Y, 0))
                _windowEnterFocus = keepEnterFocus
            End If

            OnActionModeChanged(EventArgs.Empty)
        End If
    End Sub
    ''' <summary>
    ''' Only the two paste-Js modes depend on state: they are allowed only when exactly one shape is
    ''' selected. For example, a selection of 2 gives False. Every other mode returns True.
    ''' </summary>
    Public Function CanActionMode(actionMode As SdoActionModes) As Boolean
        Dim returnValue As Boolean = False

        Select Case actionMode
            Case SdoActionModes.選択 : returnValue = True
            Case SdoActionModes.貼り付け : returnValue = True
            Case SdoActionModes.貼り付け_JsArea,
                    SdoActionModes.貼り付け_JsShape
                If _selection.Count = 1 Then returnValue = True
            Case Else : returnValue = True
        End Select

        Return returnValue
    End Function
    Public Function IsStartingPoint() As Boolean
        Return _shapes.IsStartingPoint
    End Function
    Public ReadOnly Property StartingPoint As SdoPoint
        Get
            Return _shapes.StartingPoint
        End Get
    End Property
    ''' <summary>
    ''' Returns how far the other page's starting point lies from this page's. Example: self (10,
    ''' 20) and other (15, 5) give (5, -15). The result is (0, 0) when the page is this page, when
    ''' either page has no starting point, or when the two points are identical.
    ''' </summary>
    Public Function GetPageOffset(ByVal page As SdoPage) As SdoPoint
        Dim returnValue As New SdoPoint(0, 0)
        If Not page Is Me Then
            If IsStartingPoint() AndAlso page.IsStartingPoint() Then
                Dim pSelfStartingPointShape As SdoPoint = Me.StartingPoint
                Dim pOtherStartingPointShape As SdoPoint = page.StartingPoint
                If Not pSelfStartingPointShape.Identical(pOtherStartingPointShape) Then
                    returnValue.X = pOtherStartingPointShape.X - pSelfStartingPointShape.X
                    returnValue.Y = pOtherStartingPointShape.Y - pSelfStartingPointShape.Y
                End If
            End If
        End If
        Return returnValue
    End Function
    ''' <summary>
    ''' The short overloads use the Pin of the first shape's TopMost as the paste anchor, -1 for
    ''' both intervals, and Nothing as the argument unless one is given, then forward to the full
    ''' overload.
    ''' </summary>
    Public Overloads Sub SetPasteAction(ByVal pasteShapes As SdoShapeCollection)
        SetPasteAction(pasteShapes, pasteShapes.First.TopMost.Pin, False, False, -1, -1, Nothing)
    End Sub
    Public Overloads Sub SetPasteAction(ByVal pasteShapes As SdoShapeCollection, ByVal argument As Object)
        SetPasteAction(pasteShapes, pasteShapes.First.TopMost.Pin, False, False, -1, -1, argument)
    End Sub
    Public Overloads Sub SetPasteAction(ByVal pasteShapes As SdoShapeCollection, ByVal extensionOperationX As Boolean, ByVal extensionOperationY As Boolean)
        SetPasteAction(pasteShapes, pasteShapes.First.TopMost.Pin, extensionOperationX, extensionOperationY, -1, -1, Nothing)
    End Sub
    Public Overloads Sub SetPasteAction(ByVal pasteShapes As SdoShapeCollection, ByVal extensionOperationX As Boolean, ByVal extensionOperationY As Boolean,
        ByVal argument As Object)
        SetPasteAction(pasteShapes, pasteShapes.First.TopMost.Pin, extensionOperationX, extensionOperationY, -1, -1, argument)
    End Sub
    Public Overloads Sub SetPasteAction(ByVal pasteShapes As SdoShapeCollection, ByVal pasteShapesPin As SdoPoint,
        ByVal extensionOperationX As Boolean, ByVal extensionOperationY As Boolean)
        SetPasteAction(pasteShapes, pasteShapesPin, extensionOperationX, extensionOperationY, -1, -1, Nothing)
    End Sub
    Public Overloads Sub SetPasteAction(ByVal pasteShapes As SdoShapeCollection, ByVal pasteShapesPin As SdoPoint,
        ByVal extensionOperationX As Boolean, ByVal extensionOperationY As Boolean,
        ByVal argument As Object)
        SetPasteAction(pasteShapes, pasteShapesPin, extensionOperationX, extensionOperationY, -1, -1, argument)
    End Sub
    Public Overloads Sub SetPasteAction(ByVal pasteShapes As SdoShapeCollection, ByVal pasteShapesPin As SdoPoint,
        ByVal extensionOperationX As Boolean, ByVal extensionOperationY As Boolean, ByVal intervalX As Double, ByVal intervalY As Double)
        SetPasteAction(pasteShapes, pasteShapesPin, extensionOperationX, extensionOperationY, intervalX, intervalY, Nothing)
    End Sub
    ''' <summary>
    ''' A Nothing or empty collection leaves everything as it is. Otherwise the page switches to
    ''' paste mode, drops any selection (redrawing only if something was selected) and replaces the
    ''' action shapes with an imported copy of pasteShapes. The old action collection is disposed
    ''' here even when paste mode was already active and SetActionMode did not restart it.
    ''' </summary>
    Public Overloads Sub SetPasteAction(ByVal pasteShapes As SdoShapeCollection, ByVal pasteShapesPin As SdoPoint,
        ByVal extensionOperationX As Boolean, ByVal extensionOperationY As Boolean, ByVal intervalX As Double, ByVal intervalY As Double,
        ByVal argument As Object)
        If Not pasteShapes Is Nothing AndAlso pasteShapes.Count > 0 Then
            SetActionMode(SdoActionModes.貼り付け, argument)

            'クリア
            If _selection.Count > 0 Then
                _selection.Clear()
                Draw()
            End If
            _activeActionShape = Nothing
            If Not _activeActionShapes Is Nothing Then
                _activeActionShapes.DisposeItems()
                _activeActionShapes.Dispose()
            End If
            ' The new collection belongs to pasteShapes.Page, which may be a different page from
            ' this one, before the shapes are imported into it.
            _activeActionShapes = New SdoShapeCollection(pasteShapes.Page)
            _activeActionShapes.Import(pasteShapes)
            _pasteShapesPin = pasteShapesPin
            _pasteShapesExtensionOperationX = extensionOperationX
            _pasteShapesExtensionOperationY = extensionOperationY
            _pasteShapesIntervalX = intervalX
            _pasteShapesIntervalY = intervalY

            'オート開始
            Dim keepWindowEnterFocus As Boolean = True
            Dim keepEnterFocus As Boolean = _windowEnterFocus
            _windowEnterFocus = False
            Dim pMousePosition As Point = _windowPictureBox.PointToClient(Control.MousePosition)
            _windowPictureBox_MouseMove(_windowPictureBox, New MouseEventArgs(Windows.Forms.MouseButtons.None, 0, pMousePosition.X, pMousePosition.Y, 0))
            _windowEnterFocus = keepEnterFocus
        End If
    End Sub
    ''' <summary>
    ''' True only when an action mode is set and there is either a single active shape or at least
    ''' one shape in the active collection. Right after ActionModeRestart it is False.
    ''' </summary>
    Public Function IsActionOperating() As Boolean
        Dim returnValue As Boolean = False

        If Not _actionMode = SdoActionModes.None Then
            If Not _activeActionShape Is Nothing OrElse Not _activeActionShapes.Count = 0 Then
                returnValue = True
            End If
        End If

        Return returnValue
    End Function
    ''' <summary>
    ''' A different key replaces the whole paper definition with the entry from SdoConstants.Papers.
    ''' Setting the same key keeps the current object.
    ''' </summary>
    Public Property PaperKey As SdoPaperKeys
        Get
            Return _paper.Key
        End Get
        Set(value As SdoPaperKeys)
            If Not _paper.Key = value Then
                _paper = SdoConstants.Papers(value)
            End If
        End Set
    End Property
    Public ReadOnly Property Paper As SdoPaper
        Get
            Return _paper
        End Get
    End Property
    ''' <summary>
    ''' Shapes are refreshed only on a real change. The scroll bars are realigned only once the back
    ''' device exists, so the scale can be set before the window is built.
    ''' </summary>
    Public Property PaperScale As Double
        Get
            Return _paperScale
        End Get
        Set(value As Double)
            If Not _paperScale = value Then
                _paperScale = value

                _shapes.RefreshAll()

                If Not _backDevice Is Nothing Then
                    AdjustScrollBarPos()
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unknown paper has no preset, so the stored original size is used. Preset papers take their
    ''' size from the definition for the current orientation.
    ''' </summary>
    Public ReadOnly Property PaperSize As Size '初期起動時、0で表されます
        Get
            If _paper.Key = SdoPaperKeys.Unknown Then
                Return _paperOriginalSize
            Else
                Return _paper.GetSize(_paperOrientation)
            End If
        End Get
    End Property
    Public Property PaperOriginalSize As Size '初期起動時、0で表されます
        Get
            Return _paperOriginalSize
        End Get
        Set(value As Size)
            _paperOriginalSize = value
        End Set
    End Property
    ''' <summary>
    ''' Paper size times PaperScale. Example: 210 x 297 at scale 2 gives 420 x 594 world units. Both
    ''' are zero until a paper size is known, which ZoomAll checks for.
    ''' </summary>
    Public ReadOnly Property PaperWorldSize As SdoSize '初期起動時、0で表されます
        Get
            Dim returnValue As SdoSize
            With PaperSize
                returnValue = New SdoSize(.Width * _paperScale, .Height * _paperScale)
            End With
            Return returnValue
        End Get
    End Property
    ''' <summary>
    ''' Default property: Me(device) gives the paper rectangle's size on that device, which is how
    ''' the view clamps below get the paper width and height in pixels.
    ''' </summary>
    Default Public ReadOnly Property PaperDeviceSize(ByVal device As SdoDevice) As Size
        Get
            Return GetDrawPaperRectangle(device).Size
        End Get
    End Property
    Public Property OriginVisible As Boolean
        Get
            Return _originVisible
        End Get
        Set(value As Boolean)
            _originVisible = value
            If Not _screenDrawArgs Is Nothing Then _screenDrawArgs.OriginDraw = value
        End Set
    End Property
    ''' <summary>
    ''' A change swaps the stored original size, for example 210 x 297 becomes 297 x 210, so Unknown
    ''' paper follows the orientation. Preset papers already derive their size from the orientation.
    ''' </summary>
    Public Property PaperOrientation As SdoPaperOrientations
        Get
            Return _paperOrientation
        End Get
        Set(value As SdoPaperOrientations)
            If Not _paperOrientation = value Then
                _paperOrientation = value
                PaperOriginalSize = New Size(_paperOriginalSize.Height, _paperOriginalSize.Width)
            End If
        End Set
    End Property
    Public Property PaperVisible As Boolean
        Get
            Return _paperVisible
        End Get
        Set(value As Boolean)
            _paperVisible = value
            If Not _screenDrawArgs Is Nothing Then _screenDrawArgs.PaperDraw = value
        End Set
    End Property
    ''' <summary>
    ''' Read by the ScreenViewWorldLeft and ScreenViewWorldTop clamps. Setting it does not move the
    ''' current view; the next scroll or zoom applies it.
    ''' </summary>
    Public Property PaperAnchor As AnchorStyles
        Get
            Return _paperAnchor
        End Get
        Set(value As AnchorStyles)
            If Not _paperAnchor = value Then
                _paperAnchor = value
            End If
        End Set
    End Property
    Public Property PaperHeaderText As String
        Get
            Return _paperHeaderText
        End Get
        Set(value As String)
            _paperHeaderText = value
        End Set
    End Property
    ''' <summary>
    ''' X is the horizontal margin and Y the vertical one, in pixels. The view clamps and ZoomAll
    ''' use both.
    ''' </summary>
    Public Property PaperMarginPixel As Point
        Get
            Return _paperMarginPixel
        End Get
        Set(value As Point)
            _paperMarginPixel = value
        End Set
    End Property
    Public Sub ResetPaperMargin()
        _paperMarginPixel = SdoConstants.PaperMarginPixel
    End Sub
    ''' <summary>
    ''' Picks the printer paper for this page in three steps. First, for preset keys (not User or
    ''' Unknown), the first printer paper whose Kind matches the key. Next, a paper with the same
    ''' dimensions in either orientation. Last, a custom size. The custom size is in hundredths of
    ''' an inch: 210 mm becomes 8.2677 in, times 100 gives 826.77, and CInt makes that 827.
    ''' </summary>
    Public Function GetPaperSize(paperSizes As PrinterSettings.PaperSizeCollection) As PaperSize
        Dim pageSize As Size = Me.PaperSize
        Dim thispageNameSize As New PaperSize("カスタム用紙",
            CInt((ToInchFromMilli(pageSize.Width) * 100)), CInt((ToInchFromMilli(pageSize.Height) * 100)))
        Dim returnValue As PaperSize = Nothing

        Select Case _paper.Key
            Case SdoPaperKeys.User, SdoPaperKeys.Unknown 'そのまま使う
            Case Else
                '標準用紙の類似をさがす
                For Each pPaperSize As PaperSize In paperSizes
                    If pPaperSize.Kind = _paper.Key Then
                        returnValue = pPaperSize
                        Exit For
                    End If
                Next
        End Select

        '類似用紙が無い場合、
        If returnValue Is Nothing Then
            For Each pPaperSize As PaperSize In paperSizes
                ' AndAlso binds tighter than OrElse, so this accepts an exact match or a rotated
                ' one. For example, a printer paper of 1169 x 827 matches a page of 827 x 1169.
                If pPaperSize.Width = thispageNameSize.Width AndAlso pPaperSize.Height = thispageNameSize.Height _
                        OrElse pPaperSize.Width = thispageNameSize.Height AndAlso pPaperSize.Height = thispageNameSize.Width Then
                    returnValue = pPaperSize
                    Exit For
                End If
            Next
        End If

        '一致する用紙が無い場合カスタムを返す
        If returnValue Is Nothing Then returnValue = thispageNameSize
        Return returnValue
    End Function
    ''' <summary>
    ''' ハード的に印刷できない範囲を返します
    ''' </summary>
    Public ReadOnly Property PrinterHardMargins As SdoMargins
        Get
            Dim returnValue As New SdoMargins(0, 0, 0, 0)
            If Not Root Is Nothing Then
                returnValue = Root.PrinterHardMargins 'ミリ単位
            End If

            Return returnValue
        End Get
    End Property
    ''' <summary>
    ''' Scales the hard margins by PaperScale into world units, in the same way PaperWorldSize
    ''' scales the paper.
    ''' </summary>
    Public ReadOnly Property PrinterHardMarginsWorldScale As SdoMargins
        Get
            Dim returnValue As SdoMargins = PrinterHardMargins
            returnValue.Left *= PaperScale
            returnValue.Right *= PaperScale
            returnValue.Top *= PaperScale
            returnValue.Bottom *= PaperScale
            Return returnValue
        End Get
    End Property
    ''' <summary>
    ''' 25.4 mm make one inch, so 254 gives 10.
    ''' </summary>
    Public Shared Function ToInchFromMilli(ByVal milliValue As Single) As Single
        Return CSng(milliValue / 25.4)
    End Function

    ''' <summary>
    ''' The visibility flags are mirrored into the screen draw args when they exist. The interval,
    ''' colour, style and width settings are only stored here.
    ''' </summary>
    Public Property GridVisible As Boolean
        Get
            Return _gridVisible
        End Get
        Set(value As Boolean)
            _gridVisible = value
            If Not _screenDrawArgs Is Nothing Then _screenDrawArgs.GridDraw = value
        End Set
    End Property
    Public Property GridHorizonInterval As Double
        Get
            Return _gridHorizonInterval
        End Get
        Set(value As Double)
            _gridHorizonInterval = value
        End Set
    End Property
    Public Property GridVerticalInterval As Double
        Get
            Return _gridVerticalInterval
        End Get
        Set(value As Double)
            _gridVerticalInterval = value
        End Set
    End Property
    Public Property GridLineColor As Color
        Get
            Return _gridLineColor
        End Get
        Set(value As Color)
            _gridLineColor = value
        End Set
    End Property
    Public Property GridLineStyle As Drawing2D.DashStyle
        Get
            Return _gridLineStyle
        End Get
        Set(value As Drawing2D.DashStyle)
            _gridLineStyle = value
        End Set
    End Property
    Public Property GridLineWidth As Double
        Get
            Return _gridLineWidth
        End Get
        Set(value As Double)
            _gridLineWidth = value
        End Set
    End Property
    Public Property GridStartingPointType As GridStartingPointTypes
        Get
            Return _gridStartingPointType
        End Get
        Set(value As GridStartingPointTypes)
            _gridStartingPointType = value
        End Set
    End Property
    ''' <summary>
    ''' GridStartingPointTypeがStartingPoint図形起点である場合のみ有効
    ''' </summary>
    Public ReadOnly Property GridStartingPoint As SdoPoint
        Get
            Dim returnValue As New SdoPoint(0, 0)
            If GridStartingPointType = GridStartingPointTypes.StartingPointShape Then
                If Not _shapes Is Nothing Then
                    returnValue = _shapes.StartingPoint
                End If
            End If
            Return returnValue
        End Get
    End Property

    Public Property Tag As Object
        Get
            Return _tag
        End Get
        Set(value As Object)
            _tag = value
        End Set
    End Property
    ''' <summary>
    ''' Rebuilds the draw args so they pick up current colours, then redraws, but only once a back
    ''' device exists.
    ''' </summary>
    Public Sub RefreshEnvironmentColors()
        AllocateDrawArgs()
        If Not _backDevice Is Nothing Then Draw()
    End Sub
    Public Property LineWidthDraw As Boolean
        Get
            Return _lineWidthDraw
        End Get
        Set(value As Boolean)
            _lineWidthDraw = value
            If Not _screenDrawArgs Is Nothing Then _screenDrawArgs.LineWidthDraw = value
        End Set
    End Property
    Public Property LineWidthEdgeDraw As Boolean
        Get
            Return _lineWidthEdgeDraw
        End Get
        Set(value As Boolean)
            _lineWidthEdgeDraw = value
            If Not _screenDrawArgs Is Nothing Then _screenDrawArgs.LineWidthEdgeDraw = value
        End Set
    End Property
    ''' <summary>
    ''' Clamps a new left edge against the paper anchor before applying it to both devices. With a
    ''' Right anchor, the left edge in pixels may not pass paper width + margin - view width: a
    ''' paper of 800 px, margin 20 and view 600 give 220, so 300 becomes 220. With a Left anchor, it
    ''' may not go below -margin. When both anchors are set, the Left check runs last and wins.
    ''' </summary>
    Private WriteOnly Property ScreenViewWorldLeft As Double
        Set(value As Double)
            If (_paperAnchor And AnchorStyles.Right) = AnchorStyles.Right Then
                Dim minimumRight As Integer = Me(_backDevice).Width + _paperMarginPixel.X - _backDevice.ViewDeviceWidth
                If _backDevice.GetDeviceWidth(value) > minimumRight Then value = _backDevice.GetWorldWidth(minimumRight)
            End If
            If (_paperAnchor And AnchorStyles.Left) = AnchorStyles.Left Then
                Dim minimumLeft As Integer = -_paperMarginPixel.X
                If _backDevice.GetDeviceWidth(value) < minimumLeft Then value = _backDevice.GetWorldWidth(minimumLeft)
            End If
            ' Both devices are updated together and only on a change, which keeps the action layer
            ' aligned with the screen layer.
            If Not value = _backDevice.ViewWorldLeft Then
                _backDevice.ViewWorldLeft = value
                _frontDevice.ViewWorldLeft = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' World Y grows upward here (device Y is added when moving down the view in
    ''' RefreshViewLocation), so this clamps the top edge. With a Bottom anchor the top may not drop
    ''' below view height - margin. With a Top anchor it may not rise above paper height + margin.
    ''' The Top check runs last and wins.
    ''' </summary>
    Private WriteOnly Property ScreenViewWorldTop As Double
        Set(value As Double)
            If (_paperAnchor And AnchorStyles.Bottom) = AnchorStyles.Bottom Then
                Dim minimumBottom As Integer = -_paperMarginPixel.Y + _backDevice.ViewDeviceHeight
                If _backDevice.GetDeviceHeight(value) < minimumBottom Then value = _backDevice.GetWorldHeight(minimumBottom)
            End If
            If (_paperAnchor And AnchorStyles.Top) = AnchorStyles.Top Then
                Dim minimumTop As Integer = _paperMarginPixel.Y + Me(_backDevice).Height
                If _backDevice.GetDeviceHeight(value) > minimumTop Then value = _backDevice.GetWorldHeight(minimumTop)
            End If
            If Not value = _backDevice.ViewWorldTop Then
                _backDevice.ViewWorldTop = value
                _frontDevice.ViewWorldTop = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Width and height are written to both devices with no clamping or change test. The left/top
    ''' setters convert through the device, so they depend on these being set first.
    ''' </summary>
    Private WriteOnly Property ScreenViewWorldWidth As Double
        Set(value As Double)
            _backDevice.ViewWorldWidth = value
            _frontDevice.ViewWorldWidth = value
        End Set
    End Property
    Private WriteOnly Property ScreenViewWorldHeight As Double
        Set(value As Double)
            _backDevice.ViewWorldHeight = value
            _frontDevice.ViewWorldHeight = value
        End Set
    End Property
    ''' <summary>
    ''' At 100% one world unit equals one pixel. Otherwise the world width is pixels / (zoom / 100),
    ''' and the height follows from the width so the view keeps the pixel aspect ratio. Example: 800
    ''' x 600 px at 200% gives 400 x 300 world units.
    ''' </summary>
    Private Sub RefreshViewScale(zoom As Double)
        ' A page resized before its first SetZoom (zoom 0, as under Mono) keeps its empty view until then.
        If Not _ownerContainer Is Nothing AndAlso zoom > 0 Then
            Dim deviceWidth As Integer = _backDevice.ViewDeviceWidth
            Dim deviceHeight As Integer = _backDevice.ViewDeviceHeight
            ' Setting 100% directly avoids a floating division, so the view at 100% is exactly
            ' pixel-sized.
            If zoom = 100 Then
                ScreenViewWorldWidth = deviceWidth
                ScreenViewWorldHeight = deviceHeight
            Else
                ScreenViewWorldWidth = deviceWidth / (zoom / 100)
                ScreenViewWorldHeight = _backDevice.ViewWorldWidth * deviceHeight / deviceWidth
            End If
        End If
    End Sub
    ''' <summary>
    ''' Moves the view so the world point that was under the focus pixel is under it again. In the
    ''' general branch, an old focus of (100, 50) at pixel (200, 150), with 400 x 300 world units
    ''' over 800 x 600 px (0.5 per pixel), gives left 0 and top 125. At scale 1 and 100% the old
    ''' focus is first converted with GetPixelPoint, and the pixel values are used directly.
    ''' </summary>
    Private Sub RefreshViewLocation(oldFocusWorldLocation As SdoPoint, focusDeviceLocation As Point)
        If Not _ownerContainer Is Nothing Then
            If _paperScale = 1 AndAlso _zoom = 100 Then
                Dim oldFocusPixel As Point = _backDevice.GetPixelPoint(oldFocusWorldLocation)
                ScreenViewWorldLeft = oldFocusPixel.X - focusDeviceLocation.X
                ScreenViewWorldTop = oldFocusPixel.Y + focusDeviceLocation.Y
            Else
                Dim deviceWidth As Integer = _backDevice.ViewDeviceWidth
                Dim deviceHeight As Integer = _backDevice.ViewDeviceHeight
                Dim worldWidth As Double = _backDevice.ViewWorldWidth
                Dim worldHeight As Double = _backDevice.ViewWorldHeight
                ScreenViewWorldLeft = oldFocusWorldLocation.X - focusDeviceLocation.X * worldWidth / deviceWidth
                ScreenViewWorldTop = oldFocusWorldLocation.Y + focusDeviceLocation.Y * worldHeight / deviceHeight
            End If
        End If
    End Sub
    Public ReadOnly Property Zoom As Double
        Get
            Return _zoom
        End Get
    End Property
    ''' <summary>
    ''' パーセント
    ''' </summary>
    Public Sub SetZoom(value As Double)
        ' Without an explicit focus, the view centre converted to device coordinates is used, so
        ' zooming keeps the centre fixed.
        SetZoom(value, _backDevice.GetDevicePoint(_backDevice.ViewWorldCenter))
    End Sub
    ''' <summary>
    ''' パーセント
    ''' </summary>
    Public Sub SetZoom(value As Double, focusDeviceLocation As Point)
        value = ZoomLimitFilter(_zoom, value)
        If Not value = _zoom Then
            ClearFontCache()
            Dim oldFocusWorldLocation As SdoPoint = _backDevice.GetWorldPoint(focusDeviceLocation)
            _zoom = value
            RefreshViewScale(_zoom)
            RefreshViewLocation(oldFocusWorldLocation, focusDeviceLocation)
            AdjustScrollBarPos()
            Draw()
            OnZoomChanged(New EventArgs())
        End If
    End Sub
    ''' <summary>
    ''' 値を制限してから返します。
    ''' </summary>
    Private Function ZoomLimitFilter(oldZoom As Double, newZoom As Double) As Double
        If newZoom < SdoConstants.MinZoom Then
            newZoom = SdoConstants.MinZoom
        ElseIf newZoom > SdoConstants.MaxZoom Then
            newZoom = SdoConstants.MaxZoom
        End If
        If CInt(SdoPoint.GetRoundPointValue(newZoom)) = 100 Then newZoom = 100
        Return newZoom
    End Function
    Public Sub ZoomAll()
        ZoomAll(True)
    End Sub
    ''' <summary>
    ''' Nothing happens while the paper world size has a zero side. The target starts as the paper
    ''' rectangle from the origin. It is shifted by the left and bottom hard margins when Root asks
    ''' for printer offsets. Unless only the paper is wanted, it is widened to include every shape's
    ''' range. The result is fitted with the page's pixel margin.
    ''' </summary>
    Public Sub ZoomAll(isPaperOnlyShow As Boolean)
        Dim paperRegion As SdoSize = PaperWorldSize
        If Not paperRegion.Width = 0 AndAlso Not paperRegion.Height = 0 Then
            Dim paperRect As New SdoRectRegion(0, 0, paperRegion.Width, paperRegion.Height)

            '印刷オフセット考慮
            If Root.IsPrinterHardMarginOffset Then
                paperRect.Offset(-PrinterHardMarginsWorldScale.Left, -PrinterHardMarginsWorldScale.Bottom)
            End If

            If Not isPaperOnlyShow AndAlso _shapes.Count <> 0 Then
                Dim shapesRect As SdoRectRegion = _shapes.GetAllRangeRect
                If paperRect.X1 > shapesRect.X1 Then paperRect.X1 = shapesRect.X1
                If paperRect.Y1 > shapesRect.Y1 Then paperRect.Y1 = shapesRect.Y1
                If paperRect.X2 < shapesRect.X2 Then paperRect.X2 = shapesRect.X2
                If paperRect.Y2 < shapesRect.Y2 Then paperRect.Y2 = shapesRect.Y2
            End If
            ZoomArea(paperRect, _paperMarginPixel)
        End If
    End Sub
    Public Sub ZoomArea(viewRect As SdoRectRegion)
        ZoomArea(viewRect, New Point(0, 0))
    End Sub
    ''' <summary>
    ''' Fits viewRect into the device with pixelMargin on each side, using whichever axis is
    ''' tighter. Example: an 800 x 600 device, no margin and a 400 x 100 rect give 0.75 &gt;= 0.25,
    ''' so width limits: 2 px per unit and a 400 x 300 world view. The rect is then centred: left =
    ''' X1, and top = 300 + (Y1 - 100) = Y2 + 100. Optimize runs first, before the sizes are taken
    ''' from X2 - X1 and Y2 - Y1.
    ''' </summary>
    Private Sub ZoomArea(viewRect As SdoRectRegion, pixelMargin As Point)
        viewRect.Optimize()

        Dim deviceWidth As Integer = _backDevice.ViewDeviceWidth
        Dim deviceHeight As Integer = _backDevice.ViewDeviceHeight
        Dim pageSize As Size = PaperSize
        Dim viewRectSize As New SdoSize(viewRect.X2 - viewRect.X1, viewRect.Y2 - viewRect.Y1)
        If (deviceHeight - pixelMargin.Y * 2) / (deviceWidth - pixelMargin.X * 2) >= viewRectSize.Height / viewRectSize.Width Then
            Dim zoom1 As Double = (deviceWidth - pixelMargin.X * 2) / viewRectSize.Width
            ScreenViewWorldWidth = deviceWidth / zoom1
            ScreenViewWorldHeight = _backDevice.ViewWorldWidth * deviceHeight / deviceWidth
        Else
            Dim zoom1 As Double = (deviceHeight - pixelMargin.Y * 2) / viewRectSize.Height
            ScreenViewWorldHeight = deviceHeight / zoom1
            ScreenViewWorldWidth = _backDevice.ViewWorldHeight * deviceWidth / deviceHeight
        End If
        Dim left As Double = -((_backDevice.ViewWorldWidth - viewRectSize.Width) / 2) + viewRect.X1
        Dim top As Double = -((_backDevice.ViewWorldHeight - viewRectSize.Height) / 2) + viewRect.Y1
        ScreenViewWorldLeft = left
        ScreenViewWorldTop = _backDevice.ViewWorldHeight + top

        ' _zoom is zeroed so SetZoom sees a change and runs in full. In the example it receives
        ' 800 * 100 / 400 = 200. It then clamps and re-centres around the view centre, which keeps
        ' the fitted position unless clamping alters the zoom.
        _zoom = 0
        SetZoom(deviceWidth * 100 / _backDevice.ViewWorldWidth)
    End Sub
    Public Sub ZoomIn(Optional ByVal rate As Double = 0)
        ZoomIn(_backDevice.ViewDeviceCenter, rate)
    End Sub
    ''' <summary>
    ''' A rate of 0 means the root's mouse-wheel rate is used. The zoom is multiplied, so 100 at a
    ''' rate of 1.2 asks for 120. ZoomOut below divides instead, and both go through SetZoom's
    ''' limits.
    ''' </summary>
    Public Sub ZoomIn(ByVal focusLocationDevice As Point, Optional ByVal rate As Double = 0)
        If rate = 0 Then rate = _root.MouseWheelZoomRate
        SetZoom(_zoom * rate, focusLocationDevice)
    End Sub
    Public Sub ZoomOut(Optional ByVal rate As Double = 0)
        ZoomOut(_backDevice.ViewDeviceCenter, rate)
    End Sub
    Public Sub ZoomOut(ByVal focusLocationDevice As Point, Optional ByVal rate As Double = 0)
        If rate = 0 Then rate = _root.MouseWheelZoomRate
        SetZoom(_zoom / rate, focusLocationDevice)
    End Sub
    ''' <summary>
    ''' Copies another page's view onto this one. _zoom is assigned directly, so no redraw,
    ''' scroll-bar update or ZoomChanged event happens. Left and top are shifted by the difference
    ''' between the two pages' starting points, so the same drawing position appears, and they pass
    ''' through this page's anchor clamps before width and height are set. Returns False if the
    ''' source is Nothing or disposed.
    ''' </summary>
    Public Function ImportViewLocation(ByVal sourcePage As SdoPage) As Boolean
        Dim returnValue As Boolean = False

        If Not sourcePage Is Nothing AndAlso Not sourcePage._isDisposed Then
            _zoom = sourcePage._zoom
            Dim offset As SdoPoint = sourcePage.GetPageOffset(Me)
            ScreenViewWorldLeft = sourcePage.ScreenDevice.ViewWorldLeft + offset.X
            ScreenViewWorldTop = sourcePage.ScreenDevice.ViewWorldTop + offset.Y
            ScreenViewWorldWidth = sourcePage.ScreenDevice.ViewWorldWidth
            ScreenViewWorldHeight = sourcePage.ScreenDevice.ViewWorldHeight
            returnValue = True
        End If

        Return returnValue
    End Function
    ''' <summary>
    ''' Copies permissions, line-width flags, paper and grid settings, layers, the active layer and
    ''' the region-find layer keys, then the shapes. The fields are assigned directly, so the
    ''' property setters' side effects do not run: nothing is pushed into _screenDrawArgs, and
    ''' shapes are not refreshed for the new scale. Zoom and view position are not copied;
    ''' ImportViewLocation does that.
    ''' </summary>
    Public Sub Import(ByVal sourceItem As SdoPage)
        _allowShapeCopy = sourceItem.AllowShapeCopy
        _allowShapeControlCopy = sourceItem.AllowShapeControlCopy
        _allowShapePaste = sourceItem.AllowShapePaste
        _allowShapeDelete = sourceItem.AllowShapeDelete
        _allowShapeMove = sourceItem.AllowShapeMove

        _lineWidthDraw = sourceItem._lineWidthDraw
        _lineWidthEdgeDraw = sourceItem._lineWidthEdgeDraw

        _paper = sourceItem._paper
        _paperScale = sourceItem._paperScale
        _paperOrientation = sourceItem._paperOrientation
        _paperMarginPixel = sourceItem._paperMarginPixel
        _paperOriginalSize = sourceItem._paperOriginalSize
        _paperVisible = sourceItem._paperVisible
        _paperHeaderText = sourceItem._paperHeaderText
        _paperAnchor = sourceItem._paperAnchor

        _gridVisible = sourceItem._gridVisible
        _gridHorizonInterval = sourceItem._gridHorizonInterval
        _gridVerticalInterval = sourceItem._gridVerticalInterval
        _gridLineColor = sourceItem._gridLineColor
        _gridLineStyle = sourceItem._gridLineStyle
        _gridLineWidth = sourceItem._gridLineWidth
        _gridStartingPointType = sourceItem._gridStartingPointType

        _layers.Import(sourceItem._layers)
        _activeLayerKey = sourceItem._activeLayerKey
        ' The key list is cleared before refilling, so keys from this page do not mix with the
        ' source's keys.
        _activeRegionFindLayerKeys.Clear()
        _activeRegionFindLayerKeys.AddRange(sourceItem._activeRegionFindLayerKeys)
        _shapes.Import(sourceItem._shapes)
    End Sub
    ''' <summary>
    ''' 図形が自画面内にすべてが入るよう自動移動させます
    ''' </summary>
    ''' <param name="pixelMargin">図形が自画面内に移動した後のマージン</param>
    ''' <returns>True:2段階目表示、False:1段階目表示</returns>
    Public Function EnsureVisible(ByVal rectRegion As SdoRectRegion, ByVal pixelMargin As Integer) As Boolean
        ' Forwards with True as the third argument of the full overload.
        Return EnsureVisible(rectRegion, pixelMargin, True)
    End Function

End Class
