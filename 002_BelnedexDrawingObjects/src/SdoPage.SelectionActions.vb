' Drives mouse-based selection editing on a drawing page. During a drag, ActionMouseMoveSelection
' draws either a rubber-band rectangle or a preview of a move or handle edit, and it leaves the
' end point in _actionMouseMoveLocation and a success flag in _actionSelectionMouseMoved.
' ActionMouseUpSelection reads those two fields to commit a copy, move or handle edit, or else to
' update the selection by click or rectangle. IsPolylineOrSplineEditSelected and
' EditPolylineOrSplinePoint check for and then perform a vertex insert or removal at the press
' point, with an undo snapshot and a cancelable event. ActionMouseDownInputShape starts and ends
' interactive shape input. All of them rely on _mouseDownShape, _mouseDownShapeEditHandle and the
' press locations being set before they run.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices

Partial Public NotInheritable Class SdoPage
    Implements IDisposable


    ''' <summary>
    ''' Runs on each mouse move during a selection action. With no shape under the press it redraws
    ''' the selection rectangle. Otherwise, if moving is allowed, it clears the surface and previews
    ''' a whole-shape move or a handle drag. Each path that rejects the drag resets
    ''' _actionMouseMoveLocation to its anchor, so the mouse-up handler sees a zero offset.
    ''' </summary>
    Private Sub ActionMouseMoveSelection(e As MouseEventArgs)
        Dim backDevice As SdoDevice
        Dim bp As Point

        '動作中は選択フラグを立てません。
        _actionSelectionMouseMoved = False

        ' Nothing was hit on mouse-down, so the drag is a rectangle selection from
        ' _actionMouseDownLocation to _mouseMoveLocation.
        If _mouseDownShape Is Nothing Then
            '図面枠を作成する。
            ClearWindowSurface()

            DrawSelectionRect(_actionMouseDownLocation, _mouseMoveLocation)

            Call RefreshWindowSurface()
        Else
            ' When AllowShapeMove is False nothing is drawn and the flag stays False, so the drag
            ' has no effect on mouse-up.
            If AllowShapeMove = True Then
                ClearWindowSurface()

                backDevice = _mouseActionDrawArgs.Device

                ' A handle type of None or 移動 means the whole shape or selection is dragged. Every
                ' other handle type goes to the handle-editing branch.
                If _mouseDownShapeEditHandle.HandleType = SdoShapeEditHandleTypes.None OrElse _
                        _mouseDownShapeEditHandle.HandleType = SdoShapeEditHandleTypes.移動 Then
                    ' A move-locked shape stays put: the matching Else pins the end point back to
                    ' the down point. In right-angle mode the axis with the larger travel is kept.
                    ' For example, a drag from (0,0) to (10,3) has 10 >= 3, so Y is pinned to 0.
                    ' An exact tie also keeps X.
                    If _mouseDownShape.MoveLocked = False Then
                        '直角描画モードの場合
                        If Me.Root.RightAngleActionMode Then
                            '移動幅が狭い方の座標を変更する
                            If Math.Abs(_actionMouseMoveLocation.X - _actionMouseDownLocation.X) >= Math.Abs(_actionMouseMoveLocation.Y - _actionMouseDownLocation.Y) Then
                                'Ｙ座標を動かさない
                                _actionMouseMoveLocation.Y = _actionMouseDownLocation.Y
                            Else
                                'Ｘ座標を動かさない
                                _actionMouseMoveLocation.X = _actionMouseDownLocation.X
                            End If
                        End If

                        '座標がオフセット以上かをチェック
                        If Math.Abs(_actionMouseMoveLocation.X - _actionMouseDownLocation.X) >= _backDevice.GetWorldWidth(SdoConstants.ActionShapeMoveMinPixel) OrElse _
                                Math.Abs(_actionMouseMoveLocation.Y - _actionMouseDownLocation.Y) >= _backDevice.GetWorldHeight(SdoConstants.ActionShapeMoveMinPixel) Then
                            ' Reached once the travel on either axis reaches
                            ' ActionShapeMoveMinPixel device pixels, converted to world units.
                            ' Smaller jitter after a click therefore never starts a move. The
                            ' collection gathers each shape to preview, and each one is followed
                            ' by every descendant from GetAllChildShapeList.
                            Dim shapes As SdoShapeCollection = New SdoShapeCollection(Me)
                            ' With two or more parent shapes selected, the pressed shape decides
                            ' the rule. If it has ParentAsync and a parent, only selected shapes
                            ' whose top parent is not ParentAsync are taken. Otherwise
                            ' _selection.CanMove filters the selection.
                            If _selection.IsParentShapeTwoOrMore Then
                                If _mouseDownShape.ParentAsync AndAlso _mouseDownShape.ParentShape IsNot Nothing Then
                                    Dim setTextLineMoveLock As Boolean = False
                                    ' The text line-base lock is requested only when the pressed
                                    ' shape is a text shape and one of two conditions holds.
                                    ' Either the press was on a 移動 handle whose point is not a 調整点
                                    ' handle, or the press lies inside the shape's rectangle
                                    ' region.
                                    If (_mouseDownShapeEditHandle.HandleType = SdoShapeEditHandleTypes.移動 AndAlso _
                                            _mouseDownShape.EditHandles.GetItem(_mouseDownShapeEditHandle.Point).HandleType <> SdoShapeEditHandleTypes.調整点) OrElse _
                                            _mouseDownShape.WorkDatas.GetRectRegion().InPoint(_actionMouseDownLocation) Then
                                        If TypeOf _mouseDownShape Is SdoTextShape Then
                                            '[07/11/06] テキストサポート
                                            setTextLineMoveLock = True
                                        End If
                                    End If

                                    ' Each matching shape and all its descendants are previewed.
                                    ' While the lock is requested, every text shape among them
                                    ' gets TextDrawerLineBasePointMoveLock set.
                                    ' ActionMouseUpSelection later clears that lock for text
                                    ' shapes in the selection.
                                    For Each shape As SdoShape In _selection
                                        If shape.ParentAsync AndAlso shape.ParentShape IsNot Nothing AndAlso shape.ParentShape.TopParent.ParentAsync = False Then
                                            shapes.Add(shape)
                                            Dim shapeList As SdoShapeList = shape.GetAllChildShapeList()
                                            For Each childShape As SdoShape In shapeList
                                                shapes.Add(childShape)

                                                If setTextLineMoveLock Then
                                                    Dim textShape As SdoTextShape = TryCast(childShape, SdoTextShape)
                                                    If textShape IsNot Nothing Then textShape.TextDrawerLineBasePointMoveLock = True
                                                End If
                                            Next

                                            If setTextLineMoveLock Then
                                                Dim textShape As SdoTextShape = TryCast(shape, SdoTextShape)
                                                If textShape IsNot Nothing Then textShape.TextDrawerLineBasePointMoveLock = True
                                            End If
                                        End If
                                    Next
                                Else
                                    ' Selected shapes accepted by _selection.CanMove are added
                                    ' with all their descendants. No text lock is applied on this
                                    ' path.
                                    For Each shape As SdoShape In _selection
                                        '移動変更されていない親形状を変更する
                                        If _selection.CanMove(shape) Then
                                            shapes.Add(shape)
                                            Dim shapeList As SdoShapeList = shape.GetAllChildShapeList()
                                            For Each childShape As SdoShape In shapeList
                                                shapes.Add(childShape)
                                            Next
                                        End If
                                    Next
                                End If
                            Else
                                ' With a single parent shape, only the pressed shape and its
                                ' descendants are previewed. A fresh collection replaces the one
                                ' created above.
                                shapes = New SdoShapeCollection(Me)
                                shapes.Add(_mouseDownShape)

                                Dim setTextLineMoveLock As Boolean = False
                                ' This is the same lock rule as the multi-shape case but without
                                ' the 調整点 exclusion. Child text shapes are locked only when the
                                ' pressed shape itself is text, because only then is the flag set.
                                If _mouseDownShapeEditHandle.HandleType = SdoShapeEditHandleTypes.移動 OrElse _
                                        _mouseDownShape.WorkDatas.GetRectRegion().InPoint(_actionMouseDownLocation) Then
                                    Dim textShape As SdoTextShape = TryCast(_mouseDownShape, SdoTextShape)
                                    If textShape IsNot Nothing Then
                                        textShape.TextDrawerLineBasePointMoveLock = True
                                        setTextLineMoveLock = True
                                    End If
                                End If

                                Dim shapeList As SdoShapeList = _mouseDownShape.GetAllChildShapeList()
                                For Each childShape As SdoShape In shapeList
                                    shapes.Add(childShape)

                                    If setTextLineMoveLock Then
                                        Dim textShape As SdoTextShape = TryCast(childShape, SdoTextShape)
                                        If textShape IsNot Nothing Then textShape.TextDrawerLineBasePointMoveLock = True
                                    End If
                                Next
                            End If

                            ' DrawMovingPasteShapes draws the preview from the down point to the
                            ' current point. It receives _actionMouseMoveLineTipConnectionInfoDic,
                            ' the same dictionary later passed to MoveShapes or CopyShapes on
                            ' mouse-up. Only a True result marks the drag as a real move.
                            If DrawMovingPasteShapes(_mouseActionDrawArgs, shapes, _actionMouseDownLocation, _actionMouseMoveLocation, _actionMouseMoveLineTipConnectionInfoDic) Then
                                '選択形状移動操作でマウスポイントを移動してある場合
                                _actionSelectionMouseMoved = True
                            End If
                        Else
                            ' Below the threshold, pinning the end point to the down point keeps
                            ' the mouse-up offset at zero.
                            _actionMouseMoveLocation = _actionMouseDownLocation
                        End If
                    Else
                        _actionMouseMoveLocation = _actionMouseDownLocation
                    End If
                Else
                    ' Handle drags are allowed when the size is not locked, and a 調整点 handle may
                    ' move even on a size-locked shape. Right-angle pinning and the threshold here
                    ' are measured from the handle point, using ActionShapeHandleMoveMinPixel.
                    If _mouseDownShape.SizeLocked = False OrElse _
                            _mouseDownShapeEditHandle.HandleType = SdoShapeEditHandleTypes.調整点 Then
                        '直角描画モードの場合
                        If Me.Root.RightAngleActionMode Then
                            '移動幅が狭い方の座標を変更する
                            If Math.Abs(_actionMouseMoveLocation.X - _mouseDownShapeEditHandle.Point.X) >= Math.Abs(_actionMouseMoveLocation.Y - _mouseDownShapeEditHandle.Point.Y) Then
                                'Ｙ座標を動かさない
                                _actionMouseMoveLocation.Y = _mouseDownShapeEditHandle.Point.Y
                            Else
                                'Ｘ座標を動かさない
                                _actionMouseMoveLocation.X = _mouseDownShapeEditHandle.Point.X
                            End If
                        End If

                        '座標がオフセット以上かをチェック
                        If Math.Abs(_actionMouseMoveLocation.X - _mouseDownShapeEditHandle.Point.X) >= _backDevice.GetWorldWidth(SdoConstants.ActionShapeHandleMoveMinPixel) OrElse _
                                Math.Abs(_actionMouseMoveLocation.Y - _mouseDownShapeEditHandle.Point.Y) >= _backDevice.GetWorldHeight(SdoConstants.ActionShapeHandleMoveMinPixel) Then
                            ' Builds the snap search around the dragged point. SearchPrevPoint
                            ' starts as the handle point. For 始点 or 終点 on a 線分 or ポリライン it becomes
                            ' the neighbouring vertex: a four-point polyline dragged at its 終点
                            ' uses WorkDatas.Item(2).
                            Dim searchPointDatas As SdoSearchPointDatas = New SdoSearchPointDatas

                            With searchPointDatas
                                .SearchPrevPoint = _mouseDownShapeEditHandle.Point
                                Select Case _mouseDownShapeEditHandle.HandleType
                                    Case SdoShapeEditHandleTypes.始点
                                        Select Case _mouseDownShape.ShapeType
                                            Case SdoShapeTypes.線分, SdoShapeTypes.ポリライン
                                                .SearchPrevPoint = _mouseDownShape.WorkDatas.Item(1)
                                        End Select
                                    Case SdoShapeEditHandleTypes.終点
                                        Select Case _mouseDownShape.ShapeType
                                            Case SdoShapeTypes.線分, SdoShapeTypes.ポリライン
                                                .SearchPrevPoint = _mouseDownShape.WorkDatas.Item(_mouseDownShape.WorkDatas.Count - 2)
                                        End Select
                                End Select

                                If _mouseDownShape.ShapeType <> SdoShapeTypes.ポリライン AndAlso _
                                        _mouseDownShape.ShapeType <> SdoShapeTypes.直角ポリライン Then
                                    '選択時点移動の場合、移動対象のオブジェクトを検索対象としない
                                    '　但し、折れ線を除く（制御点があるため）
                                    .NonSearchShapes.Add(_mouseDownShape)
                                End If

                                '所属形状を対象外にする
                                .NonSearchShapes.AddRange(_mouseDownShape.GetAllChildShapeList())


                                ' The search covers normal points, grid lines, right-angle near
                                ' connect points and function points, with function points
                                ' restricted to ConnectPoint. AllowSnaps is taken from Root.
                                .SearchPrevPointFlag = True
                                .SearchPoint = _actionMouseMoveLocation
                                .RightAngleActionMode = Root.RightAngleActionMode

                                .NormalPointSearch = True
                                .GridLineSearch = True
                                .FunctionPointSearch = True
                                .RightAngleNearConnectPointSearch = True

                                .FunctionPointType = SdoFunctionPointTypes.ConnectPoint

                                .AllowSnaps = Me.Root?.AllowSnaps
                            End With

                            ' SearchPoint writes its result into e2.SearchFoundPointDatas, and
                            ' OnShapePointSearching then lets handlers inspect or cancel it. When
                            ' ActionSearchPointEnabled is False, neither call runs.
                            Dim e2 As SdoPointSearchingEventArgs = New SdoPointSearchingEventArgs(e, _actionMouseMoveLocation, searchPointDatas, False)
                            If ActionSearchPointEnabled Then
                                SearchPoint(searchPointDatas, e2.SearchFoundPointDatas, True)

                                Call OnShapePointSearching(e2)
                            End If

                            ' A cancelled search, or a found point identical to the handle's own
                            ' point, counts as no movement. In that case the end point returns to
                            ' the handle point.
                            If e2.Cancel = False AndAlso _
                                    e2.SearchFoundPointDatas.FoundPoint.Identical(_mouseDownShapeEditHandle.Point) = False Then
                                _actionMouseMoveLocation = e2.SearchFoundPointDatas.FoundPoint

                                ' With automatic line-tip connection, landing on another shape's
                                ' function point records that shape's key and point index. The
                                ' recorded info is passed to MoveShapeEditHandle on mouse-up.
                                If IsAutoLineTipConnection Then
                                    If e2.SearchFoundPointDatas.FunctionPointStatus AndAlso _
                                            e2.SearchFoundPointDatas.Shape IsNot Nothing Then
                                        _actionMouseMovedFunctionPointFoundInfo = New SdoLineTipConnectionInfo(e2.SearchFoundPointDatas.Shape.Key, e2.SearchFoundPointDatas.FunctionPointIndex)
                                    End If
                                End If

                                ' Offsets are measured from the handle point. For example, a
                                ' handle at (5,5) snapped to (8,5) gives diffX=3 and diffY=0.
                                Dim diffX As Double = _actionMouseMoveLocation.X - _mouseDownShapeEditHandle.Point.X
                                Dim diffY As Double = _actionMouseMoveLocation.Y - _mouseDownShapeEditHandle.Point.Y

                                If _mouseDownShapeEditHandle.HandleType = SdoShapeEditHandleTypes.移動 Then
                                    If _selection.IsParentShapeTwoOrMore = True Then
                                        _selection.DrawMoving(_mouseActionDrawArgs, diffX, diffY)
                                    Else
                                        Dim oTextShape As SdoTextShape = TryCast(_mouseDownShape, SdoTextShape)
                                        If oTextShape IsNot Nothing Then oTextShape.TextDrawerLineBasePointMoveLock = True

                                        '自身の移動
                                        _mouseDownShape.DrawMoving(_mouseActionDrawArgs, diffX, diffY)
                                    End If
                                Else
                                    ' Other handles preview the edit on the shape first.
                                    ' OnShapeEditHandleMovingDraw then lets handlers draw with the
                                    ' same offsets and action argument.
                                    _mouseDownShape.DrawEditHandleMoving(_mouseActionDrawArgs, _mouseDownShapeEditHandle, diffX, diffY)

                                    OnShapeEditHandleMovingDraw(New SdoShapeEditHandleDrawEventArgs(_mouseActionDrawArgs, _mouseDownShape, _mouseDownShapeEditHandle, diffX, diffY, _activeActionArgument))
                                End If

                                ' The active handle is marked as a square centred on its device
                                ' point. With SelectHandleMarkHarfPixel = h, the square starts h-1
                                ' pixels up and left and spans 2h-1 pixels. For example, h=4 gives
                                ' a 7-pixel square from bp-3 to bp+3.
                                bp = _backDevice.GetDevicePoint(_mouseDownShapeEditHandle.Point)
                                '選択ハンドルを描画する
                                backDevice.Graph.FillRectangle(_mouseActionDrawArgs.ActiveEditHandleBrush, _
                                                  bp.X - (SdoConstants.SelectHandleMarkHarfPixel - 1), _
                                                  bp.Y - (SdoConstants.SelectHandleMarkHarfPixel - 1), _
                                                SdoConstants.SelectHandleMarkHarfPixel * 2 - 1, SdoConstants.SelectHandleMarkHarfPixel * 2 - 1)

                                ' A guide line joins the original handle point to the snapped end
                                ' point.
                                backDevice.DrawLine(_mouseActionDrawArgs.SupportDrawPen, _mouseDownShapeEditHandle.Point, _actionMouseMoveLocation)

                                '合致キー点をマークする
                                DrawSearchPointSnapMark(searchPointDatas, e2.SearchFoundPointDatas)

                                _actionSelectionMouseMoved = True
                            Else
                                _actionMouseMoveLocation = _mouseDownShapeEditHandle.Point
                            End If
                        Else
                            _actionMouseMoveLocation = _mouseDownShapeEditHandle.Point
                        End If
                    Else
                        _actionMouseMoveLocation = _mouseDownShapeEditHandle.Point
                    End If
                End If

                ' The origin mark is drawn after the preview so it sits on top. The surface is
                ' then refreshed once.
                If _originVisible = True Then
                    DrawOrigin(_mouseActionDrawArgs)
                End If

                Call RefreshWindowSurface()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Commits the drag when the last move event produced a valid preview, as a copy, a move or a
    ''' handle edit. Otherwise a plain click may release the pressed shape, or a rectangle updates
    ''' the selection. In every case the text line-base locks are cleared and the default cursor
    ''' restored at the end.
    ''' </summary>
    Private Sub ActionMouseUpSelection(e As MouseEventArgs)
        If _actionSelectionMouseMoved Then
            ' For whole-shape moves the offset runs from _mouseDownLocation to the end point. For
            ' handle edits it runs from the handle point.
            Dim moveOffset As SdoPoint = New SdoPoint(0, 0)
            If _mouseDownShapeEditHandle.HandleType = SdoShapeEditHandleTypes.None OrElse _
                    _mouseDownShapeEditHandle.HandleType = SdoShapeEditHandleTypes.移動 Then
                moveOffset.X = _actionMouseMoveLocation.X - _mouseDownLocation.X
                moveOffset.Y = _actionMouseMoveLocation.Y - _mouseDownLocation.Y
            Else
                moveOffset.X = _actionMouseMoveLocation.X - _mouseDownShapeEditHandle.Point.X
                moveOffset.Y = _actionMouseMoveLocation.Y - _mouseDownShapeEditHandle.Point.Y
            End If
            ' A copy happens instead of a move only when Ctrl is held and both AllowShapeCopy and
            ' AllowShapeControlCopy are True. Masking with Keys.Control tests just that bit, so
            ' Ctrl combined with other modifiers still copies.
            Dim copyMove As Boolean = (Control.ModifierKeys And Keys.Control) = Keys.Control AndAlso _
                    AllowShapeCopy AndAlso AllowShapeControlCopy
            ' When IdenticalPointValue judges both offset components equal to zero, nothing is
            ' committed.
            If Not (SdoPoint.IdenticalPointValue(moveOffset.X, 0) AndAlso SdoPoint.IdenticalPointValue(moveOffset.Y, 0)) Then
                If _mouseDownShapeEditHandle.HandleType = SdoShapeEditHandleTypes.None OrElse _
                        _mouseDownShapeEditHandle.HandleType = SdoShapeEditHandleTypes.移動 Then
                    If copyMove Then
                        Dim shapes As SdoShapeList = _selection.GetAllSelectedShapeList()
                        ' Copying takes every selected shape from GetAllSelectedShapeList together
                        ' with the connection dictionary filled during the preview.
                        CopyShapes(shapes, moveOffset, 1, True, _actionMouseMoveLineTipConnectionInfoDic)
                    Else
                        Dim basePoint As SdoPoint = New SdoPoint()
                        If _shapes.StartingPointShapeKeys.Count <> Nothing Then
                            basePoint = _shapes(_shapes.StartingPointShapeKeys(0)).Center
                        End If
                        ' The move set follows the same selection rules as the preview. It holds
                        ' only the chosen shapes, without the descendants the preview added.
                        Dim shapes As SdoShapeList = New SdoShapeList()
                        If _selection.IsParentShapeTwoOrMore Then
                            If _mouseDownShape.ParentAsync AndAlso _mouseDownShape.ParentShape IsNot Nothing Then
                                For Each shape As SdoShape In _selection
                                    If shape.ParentAsync AndAlso shape.ParentShape IsNot Nothing AndAlso shape.ParentShape.TopParent.ParentAsync = False Then
                                        shapes.Add(shape)
                                    End If
                                Next
                            Else
                                For Each shape As SdoShape In _selection
                                    '移動変更されていない親形状を変更する
                                    If _selection.CanMove(shape) Then
                                        shapes.Add(shape)
                                    End If
                                Next
                            End If
                        Else
                            shapes.Add(_mouseDownShape)
                        End If
                        MoveShapes(shapes, moveOffset, _actionMouseMoveLineTipConnectionInfoDic)
                    End If
                Else
                    ' Handle edits receive the offset and the function-point connection found
                    ' during the drag.
                    MoveShapeEditHandle(_mouseDownShape, _mouseDownShapeEditHandle, moveOffset.X, moveOffset.Y, _actionMouseMovedFunctionPointFoundInfo)
                End If
            End If
        Else
            ' There was no real move. If the press was on a shape flagged for release on mouse-up,
            ' that shape leaves the selection, the page is redrawn and the selection event is
            ' raised.
            If _mouseDownShape IsNot Nothing Then
                If _mouseDownShapeReleaseSelection Then
                    _selection.Remove(_mouseDownShape)
                    _mouseDownShape = Nothing

                    Call Draw()
                    Call OnShapeSelected(EventArgs.Empty)
                End If
            Else
                ' The rectangle spans the press point and the last _mouseMoveLocation. Shift
                ' alone, tested by exact equality, so Shift with Ctrl does not match, calls
                ' SelectAddReverseRect on the existing selection. Otherwise the selection is
                ' cleared and refilled from the rectangle.
                Dim before As Integer = _selection.Count

                Dim r As SdoRectRegion = New SdoRectRegion(_mouseDownLocation.X, _
                                                            _mouseDownLocation.Y, _
                                                            _mouseMoveLocation.X, _
                                                            _mouseMoveLocation.Y)
                If System.Windows.Forms.Control.ModifierKeys = Keys.Shift Then
                    Call SelectAddReverseRect(r)
                Else
                    _selection.Clear()
                    Call SelectAddRect(r)
                End If

                Call Draw()

                ' An Integer compared with Nothing compares with zero. The event therefore fires
                ' unless the selection was empty both before and after.
                If before <> Nothing OrElse _selection.Count <> Nothing Then
                    Call OnShapeSelected(EventArgs.Empty)
                End If
            End If
        End If

        'テキストの行基点移動ロックを解除
        For Each shape As SdoShape In _selection
            ' DirectCast relies on every shape whose ShapeType is テキスト being an SdoTextShape.
            If shape.ShapeType = SdoShapeTypes.テキスト Then
                DirectCast(shape, SdoTextShape).TextDrawerLineBasePointMoveLock = False
            End If
        Next

        _windowPictureBox.Cursor = SdoConstants.DefaultCursor
    End Sub

    ''' <summary>
    ''' Overload for callers that only need the yes/no answer; the add flag is discarded.
    ''' </summary>
    Public Function IsPolylineOrSplineEditSelected() As Boolean
        Dim addStatus As Boolean = False
        Return IsPolylineOrSplineEditSelected(addStatus)
    End Function

    ''' <summary>
    ''' Returns True only when _selection.IsParentShapeOne holds and the selection contains the
    ''' pressed shape. That shape must also be an unlocked-size ポリライン or スプライン. A press on no edit
    ''' handle allows insertion and sets addStatus. A press on a handle allows removal only above
    ''' two vertexes, so the shape never drops below two points.
    ''' </summary>
    Public Function IsPolylineOrSplineEditSelected(ByRef addStatus As Boolean) As Boolean
        Dim enabledStatus As Boolean = False
        addStatus = False

        If _selection.IsParentShapeOne AndAlso _mouseDownShape IsNot Nothing AndAlso _selection.Contains(_mouseDownShape) Then
            If _mouseDownShape.SizeLocked = False Then
                Select Case _mouseDownShape.ShapeType
                    Case SdoShapeTypes.ポリライン, SdoShapeTypes.スプライン
                        Dim editHandle As SdoShapeEditHandle = New SdoShapeEditHandle(SdoShapeEditHandleTypes.None)
                        _selection.SearchEditHandle(_actionMouseDownLocation, editHandle)
                        If editHandle.HandleType = SdoShapeEditHandleTypes.None Then
                            '新規追加
                            enabledStatus = True
                            addStatus = True
                        ElseIf _mouseDownShape.Vertexes.Count > 2 Then
                            '点削除
                            enabledStatus = True
                        End If
                End Select
            End If
        End If

        Return enabledStatus
    End Function

    '折れ線、スプライン形状の頂点を編集します。
    Public Function EditPolylineOrSplinePoint() As SdoShape
        ' The handle search is the same one IsPolylineOrSplineEditSelected uses, but no lock, type
        ' or vertex-count checks happen here. Callers should test that function first.
        Dim shape As SdoShape = _mouseDownShape
        Dim editHandle As SdoShapeEditHandle = New SdoShapeEditHandle(SdoShapeEditHandleTypes.None)
        _selection.SearchEditHandle(_actionMouseDownLocation, editHandle)

        ' The shape is snapshotted before the edit. The snapshot either becomes the undo step or
        ' restores the shape if a handler cancels.
        Dim undoBuffer As SdoUndoBuffer = _undoBuffers.Create()
        undoBuffer.AddShape(SdoUndoActionTypes.Edit, shape.Key, True, False)
        If editHandle.HandleType = SdoShapeEditHandleTypes.None Then
            ' A press on no handle inserts a vertex near _actionMouseMoveLocation, even though the
            ' handle search used the down location.
            shape.VertexPointNearInsert(_actionMouseMoveLocation)
        Else
            ' The handle maps to a vertex index: 始点 gives 0, 終点 gives the last index (3 for four
            ' vertexes), and any other handle gives its VertexesPointIndex.
            Dim vp As Integer = 0
            Select Case editHandle.HandleType
                Case SdoShapeEditHandleTypes.始点
                    vp = 0
                Case SdoShapeEditHandleTypes.終点
                    vp = shape.Vertexes.Count - 1
                Case Else
                    vp = editHandle.VertexesPointIndex
            End Select

            '点を削除する
            shape.Vertexes.Remove(vp)
            shape.Refresh()
        End If

        ' The event is raised after the change, so handlers see the edited shape, and cancelling
        ' rolls the change back.
        Dim e As SdoCancelShapeEventArgs = _
                New SdoCancelShapeEventArgs(ShapeEventActionTypes.EditHandleMove, shape, _activeActionArgument)
        OnShapeVertexEditing(e)

        ' On acceptance the snapshot is pushed as an undo step. The mouse-down action mode then
        ' switches to the ポリライン or スプライン mode matching the shape.
        If e.Cancel = False Then
            _undoBuffers.Add(undoBuffer)
            Select Case shape.ShapeType
                Case SdoShapeTypes.ポリライン
                    _actionModeOfMouseDownTime = SdoActionModes.ポリライン
                Case SdoShapeTypes.スプライン
                    _actionModeOfMouseDownTime = SdoActionModes.スプライン
            End Select
        Else
            '復元する
            For Each bufferItem As SdoUndoBufferItem In undoBuffer
                ' Rollback deserializes each buffered shape and imports its data into the live
                ' shape with the same key. Returning Nothing tells the caller the edit was
                ' cancelled, and OnShapeSelected is then skipped.
                Dim bufferItemShape As SdoShape = SdoShape.FromSerializeData(bufferItem.ShapeSerializeDatas)

                _shapes(bufferItemShape.Key).Import(bufferItemShape)
                _shapes(bufferItemShape.Key).Refresh()
            Next

            shape = Nothing
        End If

        Draw()
        If shape IsNot Nothing Then
            Call OnShapeSelected(EventArgs.Empty)
        End If

        Return shape
    End Function


    ''' <summary>
    ''' A left click ends any shape in progress via ActionMouseDownInputShapeEnd, and that result
    ''' decides whether a new shape may start. The new shape starts only if no active shape remains.
    ''' A right click finishes polyline-type input.
    ''' </summary>
    Private Sub ActionMouseDownInputShape(e As System.Windows.Forms.MouseEventArgs)
        Dim addStatus As Boolean

        If e.Button = Windows.Forms.MouseButtons.Left Then
            addStatus = True
            If _activeActionShape IsNot Nothing Then
                '現在追加中の形状を終える
                addStatus = ActionMouseDownInputShapeEnd(e)
            End If

            If _activeActionShape Is Nothing AndAlso addStatus = True Then
                ActionMouseDownInputShapeStart(e)
            End If
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            ' A right click with a shape in progress commits only in ポリライン, 直角ポリライン or スプライン mode
            ' with at least two work points. Whatever the outcome, the in-progress state is
            ' cleared, the page redrawn and OnShapeAddOperated raised.
            If _activeActionShape IsNot Nothing Then
                '描画終了
                If _actionMode = SdoActionModes.ポリライン OrElse _
                        _actionMode = SdoActionModes.直角ポリライン OrElse _
                        _actionMode = SdoActionModes.スプライン Then
                    If _activeActionShape.WorkDatas.Count >= 2 Then
                        '閉じる操作
                        If _activeActionShape.Vertexes.IsClosed = True Then
                            _activeActionShape.Closed = True
                        End If

                        '変更完了操作
                        _activeActionShape.Refresh()

                        Dim undoBuffer As SdoUndoBuffer = _undoBuffers.Create()

                        ' A copy of the in-progress shape is added to ActiveLayer, and the first
                        ' returned shape is the one committed. Its start tip connection info is
                        ' rebuilt as a new SdoLineTipConnectionInfo, so the copy does not share
                        ' the in-progress object.
                        Dim addShapes As SdoShapeList = _shapes.AddShapesCopy(New SdoShapeList(_activeActionShape), _
                                    ActiveLayer, Nothing)
                        Dim shape As SdoShape = addShapes(0)
                        If SdoLineTipConnectionInfo.IsLineTypeShape(shape) Then
                            'ライン形状の場合、接続情報を設定する
                            If _activeActionShape.LineStartTipConnectionInfo IsNot Nothing Then
                                '参照不具合コピー
                                shape.LineStartTipConnectionInfo = New SdoLineTipConnectionInfo(_activeActionShape.LineStartTipConnectionInfo)
                            End If
                        End If

                        '追加
                        Dim e2 As SdoCancelShapesEventArgs = New SdoCancelShapesEventArgs(ShapeEventActionTypes.Input, undoBuffer, shape, _activeActionArgument)
                        ' Handlers may cancel the add. On acceptance, every layer and shape listed
                        ' in e2 is recorded in the undo step, the step is pushed, and OnShapeAdded
                        ' fires. On cancel the added copy is removed again by its key.
                        OnShapeAdding(e2)
                        If e2.Cancel = False Then
                            'レイヤー追加
                            For Each layer As SdoLayer In e2.LayerList
                                undoBuffer.AddLayer(SdoUndoActionTypes.Add, layer)
                            Next
                            '形状追加する
                            For Each shapeItem As SdoShape In e2.ShapeList
                                undoBuffer.AddShape(SdoUndoActionTypes.Add, shapeItem.Key, False, False)
                            Next
                            _undoBuffers.Add(undoBuffer)

                            '追加した
                            OnShapeAdded(New SdoShapesEventArgs(ShapeEventActionTypes.Input, undoBuffer, shape, _activeActionArgument))
                        Else
                            _shapes.Remove(shape.Key, True)
                        End If
                    End If
                End If
                ' Clearing the active shape and handle state lets the next left click start a
                ' fresh shape.
                _activeActionShape = Nothing

                _activeActionShapes.Clear()
                _mouseDownShape = Nothing
                _mouseDownShapeEditHandle.HandleType = SdoShapeEditHandleTypes.None

                Call Draw()

                '入力完了をすぐ終える
                OnShapeAddOperated(EventArgs.Empty)

                ' _actionModeContinue is set for every mode except 図面間表示位置同期点.
                If _actionMode <> SdoActionModes.図面間表示位置同期点 Then
                    _actionModeContinue = True
                End If
            End If
        End If
    End Sub

End Class
