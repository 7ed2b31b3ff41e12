' Turns the picture box's mouse, wheel and key events into page behaviour: hand scrolling,
' two-click area zoom, and shape editing that depends on the current action mode. MouseDown saves
' the press state in fields: the button, the world location, the modes and a copy of the event
' args. MouseMove and MouseUp then read those fields, and MouseUp always ends with
' ReleaseMouseDown. Selection-mode presses, drags and releases go through three replaceable
' delegates. The key handlers reset modes on Escape, turn, re-pin or flip a group being pasted,
' and nudge movable selected shapes. Helpers at the end use the hit list from the last selection
' press to step to the shape below the selected one.
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D

Partial Public NotInheritable Class SdoPage
    Implements IDisposable


    ''' <summary>
    ''' Shape collection of the page. ActionMouseDownSelection hit-tests against it when the press
    ''' is not on an edit handle of the current selection.
    ''' </summary>
    Private WithEvents _shapes As SdoShapeCollection

    '動作用

    ''' <summary>
    ''' 新規にマウスダウン処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub _windowPictureBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _windowPictureBox.MouseDown
        ' A press is ignored while an earlier tracked press is still held, so a second button
        ' pressed mid-drag cannot restart the gesture. _actionMouseDownButton is set only on the
        ' hand-scroll and action-mode paths.
        If _actionMouseDownButton <> MouseButtons.None Then Return

        ' Every later comparison between press, move and release positions uses world coordinates
        ' taken from the back device, not pixels.
        Dim downLocation As SdoPoint = _backDevice.GetWorldPoint(e.Location)                    'マウス位置の現座標を取得保存

        _operationModeOfMouseDownTime = _operationMode                                          'マウスダウン最初の動作モードを保存
        _actionModeOfMouseDownTime = _actionMode                                                'マウスダウン最初のアクション動作モードを保存
        ' Cleared on every press. An action handler may set it, and MouseUp reads it to decide
        ' whether a right-button release drops back to selection mode.
        _actionModeContinue = False                                                             'アクション動作モード連続に入らない
        ' A copy is kept, and the move args start as the same object. A Shift key press before any
        ' movement can then replay a move at the press point through the key handlers.
        _mouseDownEventArgs = New MouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta)         'マウスダウンのイベント引数を取得
        _mouseMoveEventArgs = _mouseDownEventArgs                                               'マウスムーブのイベント引数に初期設定
        _mouseDownLocation = downLocation                                                       'マウスダウンの場所の記憶
        _mouseDownShape = Nothing                                                               'マウスダウンの図形を設定クリア
        _mouseDownHitShapeList = Nothing

        ' Hand scrolling starts with the middle button whenever it is enabled, or with the left
        ' button while the operation mode is HandScroll. It skips all action-mode processing
        ' below.
        If Me.IsHandScrollEnabled AndAlso (e.Button = Windows.Forms.MouseButtons.Middle OrElse _
                                           (_operationMode = SdoOperationModes.HandScroll AndAlso e.Button = Windows.Forms.MouseButtons.Left)) Then
            _handScrolling = True
            ' The cursor saved here is restored by MouseUp when the scroll ends.
            _actionMouseSaveCursor = _windowPictureBox.Cursor

            _windowPictureBox.Cursor = SdoConstants.HandCloseCursor

            ' Recording the button lets the drag pass the button-match check in MouseMove, which
            ' then shifts the view.
            _actionMouseDownButton = _mouseDownEventArgs.Button
            Dim ee As New SdoMouseEventArgs(e, downLocation)
            ee.IsHandScroll = True
            OnMouseDown(ee)
        Else
            OnMouseDown(New SdoMouseEventArgs(e, downLocation))

            Select Case _operationMode
                Case SdoOperationModes.Shape, SdoOperationModes.CustomShape
                    If ActionModeEnabled Then
                        ' With no active action shape, any shape, edit handle or function point
                        ' index left over from an earlier gesture is cleared before the action
                        ' handlers run.
                        If _activeActionShape Is Nothing Then
                            _mouseDownShape = Nothing
                            _mouseDownShapeEditHandle.HandleType = SdoShapeEditHandleTypes.None
                            _mouseDownShapeFunctionPointIndex = -1
                        End If
                        _actionMouseDownButton = _mouseDownEventArgs.Button
                        ' The action press location is taken from the last hover position that
                        ' MouseMove recorded. ActionMouseDownSelection overwrites it with the
                        ' exact press point.
                        _actionMouseDownLocation = _actionMouseMoveLocation
                        Select Case _actionMode
                            Case SdoActionModes.選択
                                AutoScroll = True
                                ' Selection reacts only to the left and right buttons. The flag
                                ' set here is what lets MouseMove forward drags to the move
                                ' delegate.
                                If e.Button = Windows.Forms.MouseButtons.Left OrElse e.Button = Windows.Forms.MouseButtons.Right Then
                                    _actionSelectionMouseDownd = True
                                    _activeActionMouseDownSelection.Invoke(e)
                                End If
                            Case SdoActionModes.領域
                                ActionMouseDownCreateRegion(e)
                            Case SdoActionModes.テキスト
                                ActionMouseDownText(e)
                            Case SdoActionModes.単線, SdoActionModes.折線, SdoActionModes.スプライン, _
                                 SdoActionModes.円弧, SdoActionModes.円弧2, SdoActionModes.ポリライン, _
                                 SdoActionModes.長方形, SdoActionModes.長方形の線分, SdoActionModes.楕円, _
                                 SdoActionModes.直角ポリライン, SdoActionModes.円, SdoActionModes.計測, SdoActionModes.図面間表示位置同期点
                                ActionMouseDownInputShape(e)
                            Case SdoActionModes.接続ポイント
                                ' Connection points and location points can only be edited while
                                ' _selection.IsParentShapeOne holds. Otherwise the press does
                                ' nothing here.
                                If _selection.IsParentShapeOne Then
                                    ActionMouseDownConnectPoint(e)
                                End If
                            Case SdoActionModes.所在ポイント
                                If _selection.IsParentShapeOne Then
                                    ActionMouseDownLocationPoint(e)
                                End If
                            Case SdoActionModes.貼り付け
                                ActionMouseDownPaste(e)
                        End Select
                    End If
                Case SdoOperationModes.AreaZoom
                    If e.Button = Windows.Forms.MouseButtons.Left Then
                        ' Area zoom takes two clicks. The first left press stores a corner. The
                        ' second zooms to the rectangle between that corner and the last hover
                        ' position. If the second press is at the first corner, the zoom stays
                        ' pending.
                        If _areaZooming = False Then
                            _areaZooming = True
                            _areaZoomFirstLocation = _mouseDownLocation
                        Else
                            If _areaZoomFirstLocation.Identical(_mouseMoveLocation) = False Then
                                AutoScroll = False
                                ZoomArea(New SdoRectRegion(_areaZoomFirstLocation, _mouseMoveLocation))
                                Draw()
                                _areaZooming = False
                            End If
                        End If
                    End If
            End Select
        End If
    End Sub
    ''' <summary>
    ''' 新規にマウスムーブ処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub _windowPictureBox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _windowPictureBox.MouseMove
        ' The event args are copied so the key handlers can replay the last move later, for
        ' example to apply Shift at once.
        _mouseMoveEventArgs = New MouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta)
        _mouseMoveLocation = _backDevice.GetWorldPoint(e.Location)
        ' While a button is held, a move that has not left the press point is dropped, so a plain
        ' click is not handled as a drag.
        If e.Button <> Windows.Forms.MouseButtons.None AndAlso _mouseMoveLocation.X = _mouseDownLocation.X AndAlso _mouseMoveLocation.Y = _mouseDownLocation.Y Then Return
        ' Only moves with the tracked button held go on. On hover both values are None, so hover
        ' moves pass, which the area-zoom rubber band and the ButtonNone action handler rely on.
        If _actionMouseDownButton <> e.Button Then Return

        SetWindowFocus()
        If _handScrolling Then
            ' The view origin moves opposite to the drag, so the content follows the cursor.
            ' Example: press at world X=100 and move to X=110: ViewWorldLeft goes down by 10.
            Me.ScreenViewWorldLeft = _backDevice.ViewWorldLeft - (_mouseMoveLocation.X - _mouseDownLocation.X)
            Me.ScreenViewWorldTop = _backDevice.ViewWorldTop - (_mouseMoveLocation.Y - _mouseDownLocation.Y)
            AdjustScrollBarPos()
            Draw()
        End If
        OnMouseMove(New SdoMouseEventArgs(e, _mouseMoveLocation))

        Select Case _operationMode
            Case SdoOperationModes.Shape, SdoOperationModes.CustomShape
                If ActionModeEnabled Then
                    _actionMouseMoveLocation = _mouseMoveLocation
                    _actionMouseMovedFunctionPointFoundInfo = Nothing
                    ' Right-angle mode is switched on only for this move and restored afterwards.
                    ' It applies when Shift is held, or when the classic right-angle polyline draw
                    ' mode is on and the action is 直角ポリライン (AndAlso binds tighter than OrElse).
                    Dim prevRightAngleAction As Boolean = Root.RightAngleActionMode
                    Root.RightAngleActionMode = (IsClassicSdoRightAnglePolylineShapeDrawMode AndAlso _actionMode = SdoActionModes.直角ポリライン OrElse (Control.ModifierKeys And Keys.Shift) = Keys.Shift)
                    ' Left and right drags go to the handler for the action mode. Every other
                    ' button state, including hover and the middle button, goes to
                    ' ActionMouseMoveButtonNone.
                    Select Case e.Button
                        Case MouseButtons.Left, MouseButtons.Right
                            Select Case _actionMode
                                Case SdoActionModes.選択
                                    If _actionMouseDownButton <> MouseButtons.None Then
                                        ' Selection drags reach the move delegate only after the
                                        ' down delegate ran for this press, so a drag that began
                                        ' outside selection mode is not forwarded.
                                        If _actionSelectionMouseDownd Then
                                            _actionSelectionMouseMoving = True
                                            _activeActionMouseMoveSelection.Invoke(e)
                                        End If
                                    End If
                                Case SdoActionModes.貼り付け
                                    ActionMouseMovePaste(e)
                                Case SdoActionModes.所在ポイント, SdoActionModes.接続ポイント
                                    ActionMouseMovePoint(e)
                            End Select
                        Case Else
                            ActionMouseMoveButtonNone(e)
                    End Select
                    Root.RightAngleActionMode = prevRightAngleAction
                Else
                    ' With action mode disabled, moves only redraw the active action shape on the
                    ' window surface.
                    ClearWindowSurface()
                    DrawActionShape()
                    RefreshWindowSurface()
                End If
            Case SdoOperationModes.AreaZoom
                ' While the second zoom click is awaited, the rubber-band rectangle is redrawn
                ' from the stored corner to the cursor.
                If _areaZooming Then
                    ClearWindowSurface()
                    DrawSelectionRect(_areaZoomFirstLocation, _mouseMoveLocation)
                    RefreshWindowSurface()
                End If
        End Select
    End Sub
    ''' <summary>
    ''' 新規にマウスアップ処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub _windowPictureBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _windowPictureBox.MouseUp
        Dim upLocation As SdoPoint = _backDevice.GetWorldPoint(e.Location)
        ' Ending a hand scroll restores the saved cursor and clears the flag. The release point is
        ' then replayed as a move: the view is not shifted again, but the move fields and mode
        ' handling reach the final position before OnMouseUp.
        If _handScrolling Then
            _windowPictureBox.Cursor = _actionMouseSaveCursor
            _handScrolling = False
            _windowPictureBox_MouseMove(sender, e)
            OnMouseUp(New SdoMouseEventArgs(e, upLocation))
        Else
            Dim callEventMouseUp As Boolean = True
            Select Case _operationMode
                Case SdoOperationModes.Shape, SdoOperationModes.CustomShape
                    If ActionModeEnabled Then
                        ' Action release handling needs a recorded press with a real button.
                        ' Selection mode always calls the up delegate, while paste and point
                        ' editing finish only on a left-button release.
                        If _mouseDownEventArgs IsNot Nothing AndAlso _mouseDownEventArgs.Button <> MouseButtons.None Then
                            If _actionMode = SdoActionModes.選択 Then
                                AutoScroll = False
                                _activeActionMouseUpSelection.Invoke(e)
                            Else
                                If _actionMouseDownButton = MouseButtons.Left Then
                                    Select Case _actionMode
                                        Case SdoActionModes.貼り付け
                                            ActionMouseUpPaste(e)
                                        Case SdoActionModes.所在ポイント, SdoActionModes.接続ポイント
                                            ActionMouseUpFunctionPoint(e)
                                    End Select
                                End If
                            End If
                        End If
                    End If
            End Select
            ' OnMouseUp is raised only when a press was recorded, so a release with no matching
            ' press reaches no listeners.
            If _mouseDownEventArgs IsNot Nothing AndAlso _mouseDownEventArgs.Button <> MouseButtons.None Then
                If callEventMouseUp Then
                    OnMouseUp(New SdoMouseEventArgs(e, upLocation))
                End If
            End If

            Select Case _operationMode
                Case SdoOperationModes.Shape, SdoOperationModes.CustomShape
                    ' While _isActionModeContinue is False, a release switches back to 選択 and then
                    ' sets the flag. Later right-button releases revert to 選択 only if no action
                    ' handler set _actionModeContinue during that press.
                    If _isActionModeContinue = False Then
                        If _actionMode <> SdoActionModes.選択 Then ActionMode = SdoActionModes.選択
                        _isActionModeContinue = True
                    Else
                        If e.Button = MouseButtons.Right Then
                            If _mouseDownEventArgs IsNot Nothing AndAlso _mouseDownEventArgs.Button <> MouseButtons.None Then
                                If _actionMode <> SdoActionModes.選択 Then
                                    If _actionModeContinue = False Then ActionMode = SdoActionModes.選択
                                End If
                            End If
                        End If
                    End If
                ' A right-button release leaves hand scroll. It goes to Shape unless the previous
                ' mode was None or CustomShape, in which case that previous mode is restored.
                Case SdoOperationModes.HandScroll
                    If e.Button = Windows.Forms.MouseButtons.Right Then
                        If _prePperationMode <> SdoOperationModes.None AndAlso _prePperationMode <> SdoOperationModes.CustomShape Then
                            OperationMode = SdoOperationModes.Shape
                        Else
                            OperationMode = _prePperationMode
                        End If
                    End If
                Case SdoOperationModes.AreaZoom
                    ' Area zoom also ends once no zoom is pending. Trace: the first click sets
                    ' _areaZooming, so its release keeps the mode. The second click zooms and
                    ' clears the flag, so its release returns to the previous mode.
                    If e.Button = Windows.Forms.MouseButtons.Right OrElse _areaZooming = False Then
                        If _prePperationMode <> SdoOperationModes.None AndAlso _prePperationMode <> SdoOperationModes.CustomShape Then
                            OperationMode = SdoOperationModes.Shape
                        Else
                            OperationMode = _prePperationMode
                        End If
                        _areaZooming = False
                    End If
            End Select
        End If
        ' Runs on every release path, so the next MouseDown is not blocked by the guard at its
        ' start.
        ReleaseMouseDown()
    End Sub
    ''' <summary>
    ''' 新規にマウスダブルクリック処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub _windowPictureBox_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _windowPictureBox.MouseDoubleClick
        ' Auto-scroll is stopped before listeners see the double click. The flag records that the
        ' click pair has been handled.
        AutoScroll = False
        OnMouseDoubleClick(New SdoMouseEventArgs(e, _backDevice.GetWorldPoint(e.Location)))
        _mouseDoubleClicked = True
    End Sub
    ''' <summary>
    ''' 新規にマウスホイール処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub _windowPictureBox_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _windowPictureBox.MouseWheel
        ' Listeners to OnMouseZoom can cancel the wheel zoom through the Cancel property.
        Dim ceMouseEventArgs As New SdoCancelMouseEventArgs(e, _backDevice.GetWorldPoint(e.Location))
        OnMouseZoom(ceMouseEventArgs)
        If ceMouseEventArgs.Cancel = False Then
            ' Zooming happens only with the cursor inside the client area, centred on the cursor.
            ' A positive delta zooms in and any other delta zooms out. The move replay then
            ' refreshes hover feedback at the new scale.
            If _windowPictureBox.ClientRectangle.Contains(e.Location) Then
                If e.Delta > 0 Then
                    ZoomIn(e.Location, 0)
                Else
                    ZoomOut(e.Location, 0)
                End If
            End If
            _windowPictureBox_MouseMove(sender, e)
        End If
    End Sub
    ''' <summary>
    ''' 新規にプレビューキーダウン処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub _windowPictureBox_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles _windowPictureBox.PreviewKeyDown
        ' Only keys without Ctrl or Alt are handled here. Shift is allowed and halves the nudge
        ' step for arrow keys. OnPreviewKeyDown is raised in every case.
        If e.Control = False AndAlso e.Alt = False Then
            Select Case e.KeyCode
                Case Keys.Escape
                    ' Escape returns the modes to Shape and 選択. It redraws and raises
                    ' ShapeSelected only if something was selected, so an empty selection raises
                    ' no event.
                    If OperationMode <> SdoOperationModes.None Then
                        OperationMode = SdoOperationModes.Shape
                    End If
                    If ActionMode <> SdoActionModes.None Then
                        ActionMode = SdoActionModes.選択
                    End If
                    If _selection.Count <> 0 Then
                        _selection.Clear()
                        Draw()
                        OnShapeSelected(EventArgs.Empty)
                    End If
                Case Keys.PageUp, Keys.PageDown, Keys.End, Keys.Home    '貼り付け切り替え
                    KeybordActionPaste(e.KeyCode)
                Case Keys.Left, Keys.Right, Keys.Up, Keys.Down          '貼り付け切り替え or 選択オブジェクト移動
                    ' Arrow keys first try the paste re-pin, turn or flip. Selected shapes are
                    ' nudged only when no paste was handled and the root allows keyboard moves.
                    If KeybordActionPaste(e.KeyCode) = False Then
                        If _root IsNot Nothing AndAlso _root.IsKeybordActionShapeMove Then
                            KeybordActionShapeMove(_selection.ToCanMoveShapeList(), e.KeyCode, e.Shift)
                        End If
                    End If
            End Select
        End If
        OnPreviewKeyDown(e)
    End Sub
    ''' <summary>
    ''' キーボード操作で貼り付け図形のピン位置・回転・反転を切り替える処理
    ''' </summary>
    ''' <param name="keyCode">押されたキーコード</param>
    ''' <returns>操作されたらTrue(操作なしはFalse)</returns>
    Private Function KeybordActionPaste(ByVal keyCode As Keys) As Boolean
        ' Works only in operation mode None or CustomShape with the 貼り付け action, and only when the
        ' topmost shape of the first active action shape is a group. It returns True only after
        ' changing and redrawing that shape.
        Dim b As Boolean = False
        If (_operationMode = SdoOperationModes.None OrElse _operationMode = SdoOperationModes.CustomShape) AndAlso ActionMode = SdoActionModes.貼り付け Then
            If _activeActionShapes IsNot Nothing AndAlso _activeActionShapes.Count > 0 Then
                Dim pasteShape As SdoShape = _activeActionShapes.First().TopMost
                If pasteShape.ShapeType = SdoShapeTypes.グループ Then
                    Select Case keyCode
                        Case Keys.Home
                            ' Home steps the pin type forward and wraps from RightBottom to
                            ' LeftTop; End steps backward the other way. The +1 and -1 arithmetic
                            ' assumes the enum values run in consecutive order from LeftTop to
                            ' RightBottom.
                            If pasteShape.PinType = SdoShapePinTypes.RightBottom Then
                                pasteShape.PinType = SdoShapePinTypes.LeftTop
                            Else
                                pasteShape.PinType = CType(pasteShape.PinType + 1, SdoShapePinTypes)
                            End If
                        Case Keys.End
                            If pasteShape.PinType = SdoShapePinTypes.LeftTop Then
                                pasteShape.PinType = SdoShapePinTypes.RightBottom
                            Else
                                pasteShape.PinType = CType(pasteShape.PinType - 1, SdoShapePinTypes)
                            End If
                        Case Keys.PageUp
                            ' PageUp and PageDown turn the paste shape by 90 degrees. Left/Right
                            ' mirror it about its pin's X, and Up/Down about its pin's Y.
                            pasteShape.Angle = pasteShape.Angle - 90
                        Case Keys.PageDown
                            pasteShape.Angle = pasteShape.Angle + 90
                        Case Keys.Left, Keys.Right
                            pasteShape.ReverseHorizon(pasteShape.Pin.X, False)
                        Case Keys.Up, Keys.Down
                            pasteShape.ReverseVertical(pasteShape.Pin.Y, False)
                    End Select
                    ' The shape is refreshed before the moving paste shapes are redrawn, so the
                    ' preview shows the new pin, angle or mirror.
                    pasteShape.Refresh()
                    ClearWindowSurface()
                    DrawMovingPasteShapes()
                    RefreshWindowSurface()
                    b = True
                End If
            End If
        End If
        Return b
    End Function
    ''' <summary>
    ''' キーボードカーソルキー操作で図形移動処理
    ''' </summary>
    ''' <param name="targetShapeList">対象の図形リスト</param>
    ''' <param name="keyCode">押されたキーコード</param>
    ''' <param name="shift">シフトダウンの状態</param>
    ''' <returns>操作されたらTrue(操作なしはFalse)</returns>
    Private Function KeybordActionShapeMove(ByVal targetShapeList As SdoShapeList, ByVal keyCode As Keys, Optional ByVal shift As Boolean = False) As Boolean
        Dim b As Boolean = False
        ' An empty target list moves nothing and returns False. The grid path takes its extents
        ' from the selection's movable shapes, which is the same list the caller passes in.
        If targetShapeList.Count <> 0 Then
            Dim moveOffset As New SdoPoint(0, 0)    'オフセットの算出

            ' With the grid shown, the selection's outer edge snaps to the next grid line in the
            ' key's direction. If it already sits on a line, it moves one full interval instead.
            If Me.GridVisible Then     'グリッドの表示がある場合
                Dim startingPoint As SdoPoint = Me.GridStartingPoint

                Dim coord As Double     '座標
                Dim count As Integer    'グリッドの数

                ''キーに合わせて座標を決めて、基準座標から、表示グリッドに基づく座標数を引いて移動数を求める
                Select Case keyCode
                    Case Keys.Left      '座標にグリッドの数に合わせた座標数を加算していき、左端(座標が一番小さい値)をもとめてそこまで移動
                        coord = Double.MaxValue
                        For Each shape As SdoShape In _selection.ToCanMoveShapeList()
                            If shape.RectRegion.X1 < coord Then
                                coord = shape.RectRegion.X1
                            End If
                        Next
                        ' Left snaps the smallest X1 down to a grid line. Example: start 0,
                        ' interval 10, X1=23 gives count 2 and offset 20-23=-3. X1=20 gives offset
                        ' 0, which becomes -10.
                        count = Math.Floor((coord - startingPoint.X) / _gridVerticalInterval)   'グリッドの該当座標数
                        moveOffset.X = (startingPoint.X + count * _gridVerticalInterval) - coord    'グリッドの該当座標
                        If SdoPoint.IdenticalPointValue(moveOffset.X, 0.0F) Then  '移動なしの場合は１グリッド動かす
                            moveOffset.X = -_gridVerticalInterval
                        End If
                    Case Keys.Right     '座標にグリッドの数に合わせた座標数を加算していき、右端(座標が一番大きい値)をもとめてそこまで移動
                        coord = Double.MinValue
                        For Each shape As SdoShape In _selection.ToCanMoveShapeList()
                            If shape.RectRegion.X2 > coord Then
                                coord = shape.RectRegion.X2
                            End If
                        Next
                        ' Right adds 1 to the count so the target is the grid line strictly beyond
                        ' the largest X2. Example: start 0, interval 10, X2=23 gives count 3 and
                        ' offset +7. X2=30 gives count 4 and offset +10.
                        count = Math.Floor((coord - startingPoint.X) / _gridVerticalInterval) + 1   'グリッドの該当座標数
                        moveOffset.X = startingPoint.X + count * _gridVerticalInterval - coord   'グリッドの該当座標
                        If SdoPoint.IdenticalPointValue(moveOffset.X, 0.0F) Then  '移動なしの場合は１グリッド動かす
                            moveOffset.X = _gridVerticalInterval
                        End If
                    Case Keys.Up        '座標にグリッドの数に合わせた座標数を加算していき、上端(座標が一番大きい値)をもとめてそこまで移動
                        coord = Double.MinValue
                        For Each shape As SdoShape In _selection.ToCanMoveShapeList()
                            If shape.RectRegion.Y2 > coord Then
                                coord = shape.RectRegion.Y2
                            End If
                        Next
                        ' Up uses the largest Y2 and a positive offset, so world Y grows upward
                        ' here. Vertical moves use the horizontal-line interval, and horizontal
                        ' moves use the vertical-line interval.
                        count = Math.Floor((coord - startingPoint.Y) / _gridHorizonInterval) + 1   'グリッドの該当座標数
                        moveOffset.Y = startingPoint.Y + count * _gridHorizonInterval - coord   'グリッドの該当座標
                        If SdoPoint.IdenticalPointValue(moveOffset.Y, 0.0F) Then  '移動なしの場合は１グリッド動かす
                            moveOffset.Y = _gridHorizonInterval
                        End If
                    Case Keys.Down      '座標にグリッドの数に合わせた座標数を加算していき、下端(座標が一番小さい値)をもとめてそこまで移動
                        coord = Double.MaxValue
                        For Each shape As SdoShape In _selection.ToCanMoveShapeList()
                            If shape.RectRegion.Y1 < coord Then
                                coord = shape.RectRegion.Y1
                            End If
                        Next
                        ' Down snaps the smallest Y1 down to a grid line in the same way as Left.
                        ' When it already lies on a line, it moves one interval down.
                        count = Math.Floor((coord - startingPoint.Y) / _gridHorizonInterval)   'グリッドの該当座標数
                        moveOffset.Y = (startingPoint.Y + count * _gridHorizonInterval) - coord    'グリッドの該当座標
                        If SdoPoint.IdenticalPointValue(moveOffset.Y, 0.0F) Then  '移動なしの場合は１グリッド動かす
                            moveOffset.Y = -_gridHorizonInterval
                        End If
                End Select
            Else    'グリッドの表示ない場合
                ' Without a grid, the step size depends on the world-per-device ratio of the view
                ' for the key's axis. The ratio's sign is ignored, and the key alone sets the
                ' direction.
                Dim scrollWidoth As Double = 0
                Dim moveDirectionX As Double = 0
                Dim moveDirectionY As Double = 0

                'ワールド座標を１デバイス移動させた場合の１デバイス座標数を取得
                'その１デバイス座標数を元に、移動する方向を判定
                Select Case keyCode
                    Case Keys.Left
                        scrollWidoth = _backDevice.ViewWorldPerDeviceX
                        moveDirectionX = -1
                    Case Keys.Right
                        scrollWidoth = _backDevice.ViewWorldPerDeviceX
                        moveDirectionX = 1
                    Case Keys.Up
                        scrollWidoth = _backDevice.ViewWorldPerDeviceY
                        moveDirectionY = 1
                    Case Keys.Down
                        scrollWidoth = _backDevice.ViewWorldPerDeviceY
                        moveDirectionY = -1
                End Select

                ' mv is the reciprocal of the ratio, rounded up. From mv 2 on, base is 10 raised
                ' to the number of digits in mv-1. Examples: ratio 0.5 gives mv 2 and base 10;
                ' ratio 0.01 gives mv 100 and base 100; ratio 1 or more gives base 1.
                Dim mv As Double = Math.Ceiling(1 / (Math.Abs(scrollWidoth)))   'デバイス拡大率の逆数並びにチェック

                Dim base As Double = 1
                If (mv >= 2) Then
                    Dim level As Integer = (mv - 1).ToString.Length
                    base = 10 ^ level
                End If

                If (shift) Then
                    ' Shift halves the step. Example: base 10 becomes a move of 5 world units.
                    base = base / 2
                End If

                moveOffset = New SdoPoint(base * moveDirectionX, base * moveDirectionY)
            End If

            ' The whole target list is moved by the same offset, and True is returned.
            MoveShapes(targetShapeList, moveOffset)    'オフセット移動処理
            b = True
        End If
        Return b
    End Function

    ''' <summary>
    ''' 新規にキーダウン処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _windowPictureBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' This handler carries no Handles clause, so it runs only where it is attached to the
        ' picture box's KeyDown event.
        Select Case e.KeyCode
            Case Keys.ControlKey
                ' Pressing Ctrl during a selection press shows the copy cursor when the press
                ' grabbed a shape by its body or move handle. The cursor is set only when it
                ' differs from the current one.
                If AllowShapeCopy Then
                    If _actionSelectionMouseDownd Then
                        Dim newCursor As Cursor = _actionSelectionMouseDowndCursor
                        If _mouseDownShape IsNot Nothing Then
                            Select Case _mouseDownShapeEditHandle.HandleType
                                Case SdoShapeEditHandleTypes.None, SdoShapeEditHandleTypes.移動
                                    newCursor = SdoConstants.ObjectMovingCopyCursor
                            End Select
                        End If
                        If newCursor IsNot _windowPictureBox.Cursor Then
                            _windowPictureBox.Cursor = newCursor
                        End If
                    End If
                End If
            Case Keys.ShiftKey
                ' Pressing Shift replays the last move so the right-angle mode, which MouseMove
                ' reads from the modifier keys, takes effect without moving the mouse.
                If _operationMode = SdoOperationModes.None OrElse _operationMode = SdoOperationModes.CustomShape Then
                    If _mouseMoveEventArgs IsNot Nothing Then
                        _windowPictureBox_MouseMove(_windowPictureBox, _mouseMoveEventArgs)
                    End If
                End If
            Case Keys.Menu, Keys.Space
                ' Holding Alt (Menu) or Space switches off edit-point search for the action
                ' handlers, and KeyUp switches it back on.
                Me.ActionSearchPointEnabled = False
        End Select
    End Sub
    ''' <summary>
    ''' 新規にキーアップ処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _windowPictureBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.ControlKey
                If AllowShapeCopy Then
                    ' Releasing Ctrl restores the cursor chosen at the selection press, but only
                    ' when that press hit a shape.
                    If _actionSelectionMouseDownd AndAlso _mouseDownShape IsNot Nothing Then
                        If _windowPictureBox.Cursor <> _actionSelectionMouseDowndCursor Then
                            _windowPictureBox.Cursor = _actionSelectionMouseDowndCursor
                        End If
                    End If
                End If
            Case Keys.ShiftKey
                ' Releasing Shift replays the last move again, so the right-angle mode switches
                ' off at once.
                If _operationMode = SdoOperationModes.None OrElse _operationMode = SdoOperationModes.CustomShape Then
                    If _mouseMoveEventArgs IsNot Nothing Then
                        _windowPictureBox_MouseMove(_windowPictureBox, _mouseMoveEventArgs)
                    End If
                End If
            Case Keys.Menu, Keys.Space
                Me.ActionSearchPointEnabled = True
        End Select
    End Sub
    ''' <summary>
    ''' 選択して背面の図形を選択する事ができるか判断
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CanSelectUnderZOrderShape() As Boolean
        ' True only when the hits from the last selection press hold a shape after the current
        ' selection, in the order described for GetSelectedUnderZOrderShape.
        Dim blnRet As Boolean = False
        If GetSelectedUnderZOrderShape(_mouseDownHitShapeList) IsNot Nothing Then
            blnRet = True
        End If
        Return blnRet
    End Function
    ''' <summary>
    ''' 選択して背面の図形を選択する
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SelectUnderZOrderShape()
        ' The selection is replaced by the next shape below, followed by a redraw and
        ' ShapeSelected. When there is none, nothing changes.
        Dim shape As SdoShape = GetSelectedUnderZOrderShape(_mouseDownHitShapeList)
        If shape IsNot Nothing Then
            _selection.Clear()
            shape.Select()
            Draw()
            OnShapeSelected(EventArgs.Empty)
        End If
    End Sub
    ''' <summary>
    ''' 選択して背面の図形を取得
    ''' </summary>
    ''' <param name="hitShapeList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSelectedUnderZOrderShape(ByVal hitShapeList As SdoShapeList) As SdoShape
        Dim ret As SdoShape = Nothing
        ' Fewer than two hits, or Nothing, give no result. Hits are reduced to distinct top
        ' parents in hit order, so a group hit through several children counts once.
        If hitShapeList IsNot Nothing AndAlso hitShapeList.Count >= 2 Then
            Dim hitShapeTopParentList As New SdoShapeList
            For Each shape As SdoShape In hitShapeList
                Dim tp As SdoShape = shape.TopParent              'トップの親図形
                If hitShapeTopParentList.Contains(tp) = False Then
                    hitShapeTopParentList.Add(tp)
                End If
            Next
            ' Returns the top parent right after the first one already selected. Example: top
            ' parents [A, B, C] with B selected give C. With C selected, or none selected, the
            ' result is Nothing, since the search does not wrap.
            For i As Integer = 0 To hitShapeTopParentList.Count - 2
                If _selection.Contains(hitShapeTopParentList.Item(i)) Then
                    ret = hitShapeTopParentList.Item(i + 1)
                    Exit For
                End If
            Next
        End If
        Return ret
    End Function

    ''' <summary>
    ''' アクション処理にて、接続点や所在点の編集点(入力図形の選択している図形の当たり判定)の検出有効無効を設定する
    ''' </summary>
    ''' <remarks></remarks>
    Private Property ActionSearchPointEnabled() As Boolean
        Get
            ' Backing value for edit-point search. The key handlers switch it off while Alt or
            ' Space is held.
            Return _actionSearchPointEnabled
        End Get
        Set(ByVal value As Boolean)
            _actionSearchPointEnabled = value
        End Set
    End Property


    ''' <summary>
    ''' 【入力図形選択】モードのアクション処理するデリゲート集をセットする
    ''' </summary>
    ''' <param name="downSelection">マウスボタンダウン時のデリゲート</param>
    ''' <param name="moveSelection">マウスボタンムーブ時のデリゲート</param>
    ''' <param name="upSelection">マウスボタンアップ時のデリゲート</param>
    Public Sub SetActionMouseSelection(ByVal downSelection As ActionMouseSelectionDelegate, _
                                       ByVal moveSelection As ActionMouseSelectionDelegate, _
                                       ByVal upSelection As ActionMouseSelectionDelegate)
        ' MouseDown, MouseMove and MouseUp call these delegates with Invoke and do not check them,
        ' so each must be set before selection mode is used.
        _activeActionMouseDownSelection = downSelection
        _activeActionMouseMoveSelection = moveSelection
        _activeActionMouseUpSelection = upSelection
    End Sub
    ''' <summary>
    ''' 【入力図形選択】モードのアクション処理するデリゲート集を元に戻す
    ''' </summary>
    Public Sub ResetActionMouseSelection()
        ' Points the three selection delegates back at the page's own selection handlers.
        _activeActionMouseDownSelection = AddressOf ActionMouseDownSelection
        _activeActionMouseMoveSelection = AddressOf ActionMouseMoveSelection
        _activeActionMouseUpSelection = AddressOf ActionMouseUpSelection
    End Sub

    Private Sub ActionMouseDownSelection(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Both action locations start at the exact press point, replacing the hover position
        ' MouseDown stored. Per-press hit state is cleared before the search.
        _actionMouseDownLocation = _mouseDownLocation
        _actionMouseMoveLocation = _mouseDownLocation
        _mouseDownShape = Nothing
        _mouseDownShapeEditHandle = New SdoShapeEditHandle(SdoShapeEditHandleTypes.None)
        _mouseDownHitTestRect = Nothing
        _mouseDownHitShapeList = Nothing
        _mouseDownShapeReleaseSelection = False
        ' Edit handles of the current selection are checked first. A handle hit works on the
        ' shape's top parent, with the moving cursor for the move handle and the cross cursor for
        ' any other handle.
        _mouseDownShape = _selection.SearchEditHandle(_actionMouseDownLocation, _mouseDownShapeEditHandle)
        If _mouseDownShape IsNot Nothing Then
            _mouseDownShape = _mouseDownShape.TopParent
            If _mouseDownShapeEditHandle.HandleType = SdoShapeEditHandleTypes.移動 Then
                _actionSelectionMouseDowndCursor = SdoConstants.ObjectMovingCursor
            Else
                _actionSelectionMouseDowndCursor = SdoConstants.CrossCursor
            End If

            ' The cursor changes only when shape moving is allowed, but the chosen cursor is still
            ' kept for the Ctrl key handlers.
            If AllowShapeMove Then
                _windowPictureBox.Cursor = _actionSelectionMouseDowndCursor
            End If
        Else
            ' Otherwise shapes are hit-tested in a rectangle around the press, padded by a pixel
            ' margin. The hit list is kept for the shape-below helpers, and it stays Nothing when
            ' a handle was hit.
            _mouseDownHitTestRect = CreateSearchRect(_actionMouseDownLocation, SdoConstants.HitTestShapeMarginPixel)
            _mouseDownHitShapeList = _shapes.HitTestShapeList(_mouseDownHitTestRect, False)
            If _mouseDownHitShapeList.Count > 0 Then
                ' A left press, or any press with an empty selection, takes the first hit. A right
                ' press with a selection takes the first hit top parent, but prefers a later one
                ' that is already selected, so a right-click keeps working on the current
                ' selection.
                If _selection.Count = 0 OrElse e.Button = Windows.Forms.MouseButtons.Left Then
                    _mouseDownShape = _mouseDownHitShapeList.Item(0)
                Else
                    _mouseDownHitShapeList = _shapes.HitTestShapeList(_mouseDownHitTestRect, False)
                    Dim _mouseDownHitShapeTopParentList As New SdoShapeList
                    For Each shape As SdoShape In _mouseDownHitShapeList
                        Dim tp As SdoShape = shape.TopParent              'トップの親図形
                        If _mouseDownHitShapeTopParentList.Contains(tp) = False Then
                            _mouseDownHitShapeTopParentList.Add(tp)
                        End If
                    Next
                    _mouseDownShape = _mouseDownHitShapeTopParentList.Item(0)
                    For i As Integer = 1 To _mouseDownHitShapeTopParentList.Count - 1
                        If _selection.Contains(_mouseDownHitShapeTopParentList.Item(i)) Then
                            _mouseDownShape = _mouseDownHitShapeTopParentList.Item(i)
                            Exit For
                        End If
                    Next
                End If
                ' When ParentAsync is False, the click acts on the shape's topmost ancestor
                ' instead of the hit child.
                If _mouseDownShape.ParentAsync = False Then
                    _mouseDownShape = _mouseDownShape.TopMost
                End If
                ' A left click with Shift or Ctrl toggles. A shape not yet selected is added,
                ' while an already selected one is only flagged in _mouseDownShapeReleaseSelection
                ' and stays selected here.
                If e.Button = Windows.Forms.MouseButtons.Left AndAlso (Control.ModifierKeys And (Keys.Shift Or Keys.Control)) <> Keys.None Then
                    If _selection.Contains(_mouseDownShape) Then
                        _mouseDownShapeReleaseSelection = True
                    Else
                        _mouseDownShape.Select()
                    End If
                Else
                    ' A plain click keeps a multi-selection when it lands on one of its shapes, so
                    ' the whole group can be dragged. Otherwise it replaces the selection with the
                    ' clicked shape.
                    If _selection.Contains(_mouseDownShape) = False Then
                        _selection.Clear()
                    End If
                    _mouseDownShape.Select()
                End If
                _actionSelectionMouseDowndCursor = SdoConstants.ObjectMovingCursor
                If AllowShapeMove Then
                    _windowPictureBox.Cursor = _actionSelectionMouseDowndCursor
                End If

                ' Redraw and ShapeSelected are skipped when the press only flagged a shape for
                ' deselection, since the selection has not changed yet.
                If _mouseDownShapeReleaseSelection = False Then
                    Draw()
                    OnShapeSelected(System.EventArgs.Empty)
                End If
            End If
        End If
    End Sub


End Class
