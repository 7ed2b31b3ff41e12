' Works out where the cursor should snap during a page action and draws the feedback for it.
' SearchPoint builds its own SdoSearchPointDatas from the caller's settings and resets the result
' object. It then runs the snap tests in a fixed order: pole line, arc angle, function points,
' right-angle near connect points, shape geometry, then grid. Early stages can move SearchPoint so
' that later stages search from the adjusted position. DrawSearchPointSnapMark reads the same
' settings and result to choose guide lines and marks, and the three grid helpers round a point to
' the nearest grid line measured from GridStartingPoint. ActionMouseMovePaste combines search,
' drawing and a repeat-count preview for paste extension, and ActionMouseUpFunctionPoint commits a
' dragged function point.
Imports System.Linq

Partial Public NotInheritable Class SdoPage
    Implements IDisposable

    ''' <summary>
    ''' Mouse-move handler for paste extension. It snaps the move location, works out how many
    ''' copies of the active shapes fit between the mouse-down point and the current point on each
    ''' enabled axis, and previews each copy as an outline rectangle.
    ''' </summary>
    Private Sub ActionMouseMovePaste(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Returns at once when a mouse-down shape is recorded, so the preview runs only when none
        ' is.
        If _mouseDownShape IsNot Nothing Then
            Exit Sub
        End If

        ' With neither extension axis on, the move draws nothing at all.
        If _pasteShapesExtensionOperationX OrElse _pasteShapesExtensionOperationY Then
            Dim device As SdoDevice = _mouseActionDrawArgs.Device
            ' The surface is cleared before every preview so earlier outlines do not linger;
            ' RefreshWindowSurface at the end presents the new frame.
            ClearWindowSurface()
            ' The mouse-down location is the previous point, so pole-line and right-angle tests
            ' measure from where the drag began; only connect points are sought as function
            ' points.
            Dim searchPointDatas As New SdoSearchPointDatas() With {
                .SearchPrevPoint = _actionMouseDownLocation,
                .SearchPrevPointFlag = True,
                .SearchPoint = _actionMouseMoveLocation,
                .RightAngleActionMode = False,
                .NormalPointSearch = True,
                .GridLineSearch = True,
                .FunctionPointSearch = True,
                .RightAngleNearConnectPointSearch = True,
                .FunctionPointType = SdoFunctionPointTypes.ConnectPoint,
                .AllowSnaps = Root?.AllowSnaps
            }
            ' The event args carry the settings and receive the search result, so handlers raised
            ' below see the snapped point and may change it or cancel.
            Dim eventArgs As New SdoPointSearchingEventArgs(e, _actionMouseMoveLocation, searchPointDatas, False)
            ' The search runs before the event is raised, so OnShapePointSearching handlers see
            ' the result rather than the raw position.
            If ActionSearchPointEnabled = True Then
                SearchPoint(searchPointDatas, eventArgs.SearchFoundPointDatas, True)
                OnShapePointSearching(eventArgs)
            End If
            ' If a handler sets Cancel, the whole preview and the surface refresh are skipped, and
            ' _actionMouseMoveLocation keeps its previous value.
            If eventArgs.Cancel = False Then
                DrawSearchPointSnapMark(searchPointDatas, eventArgs.SearchFoundPointDatas)
                ' From here on, the snapped point rather than the raw mouse position decides the
                ' step direction and the copy counts.
                _actionMouseMoveLocation = eventArgs.SearchFoundPointDatas.FoundPoint

                ' The pin of the first active shape's TopMost is the reference that the combined
                ' range rectangle is offset from when outlines are placed.
                Dim topMostShape As SdoShape = _activeActionShapes.First.TopMost
                Dim range As SdoRectRegion = _activeActionShapes.GetAllRangeRect
                Dim pin As SdoPoint = topMostShape.Pin
                ' rp0 is the X1/Y1 corner of the combined range of all active shapes, and ws is
                ' that range's width and height.
                Dim rp0 As New SdoPoint(range.X1, range.Y1)
                Dim ws As New SdoSize(range.X2 - range.X1, range.Y2 - range.Y1)
                ' A range with no extent on either axis draws no outlines. If only one side is
                ' zero, it is replaced by _backDevice.GetDeviceWidth(1) or GetDeviceHeight(1) so
                ' that the step on that axis is not zero.
                If Not (ws.Width = 0 AndAlso ws.Height = 0) Then
                    If ws.Width = 0 Then ws.Width = _backDevice.GetDeviceWidth(1)
                    If ws.Height = 0 Then ws.Height = _backDevice.GetDeviceHeight(1)
                    ' A positive interval overrides the step; zero or a negative value falls back
                    ' to the range size, which puts copies edge to edge. Example: range width 40
                    ' with interval 0 gives step 40, and interval 50 gives step 50.
                    _pasteShapesStepX = If(_pasteShapesIntervalX <= 0, ws.Width, _pasteShapesIntervalX)
                    _pasteShapesStepY = If(_pasteShapesIntervalY <= 0, ws.Height, _pasteShapesIntervalY)
                    ' The step is negated when the pointer is left of or above the mouse-down
                    ' point, so copies run toward the pointer.
                    If _actionMouseMoveLocation.X < _actionMouseDownLocation.X Then _pasteShapesStepX = -_pasteShapesStepX
                    If _actionMouseMoveLocation.Y < _actionMouseDownLocation.Y Then _pasteShapesStepY = -_pasteShapesStepY
                    'countX,countYを求める
                    If _pasteShapesExtensionOperationX AndAlso _pasteShapesStepX <> 0 Then _pasteShapesCountX = 1 + CInt(Int(Math.Abs(_actionMouseMoveLocation.X - _actionMouseDownLocation.X) / Math.Abs(_pasteShapesStepX)))
                    If _pasteShapesExtensionOperationY AndAlso _pasteShapesStepY <> 0 Then _pasteShapesCountY = 1 + CInt(Int(Math.Abs(_actionMouseMoveLocation.Y - _actionMouseDownLocation.Y) / Math.Abs(_pasteShapesStepY)))

                    Dim pen As System.Drawing.Pen = _mouseActionDrawArgs.DrawPen
                    ' The far corner of every outline is pulled in by these amounts before
                    ' drawing.
                    Dim minimumLength As Integer = _backDevice.GetDeviceWidth(1)
                    Dim minimumHeight As Integer = _backDevice.GetDeviceHeight(1)
                    For y As Integer = 0 To _pasteShapesCountY - 1
                        For x As Integer = 0 To _pasteShapesCountX - 1
                            ' Cell (0,0) is the original selection, which DrawMoving below draws
                            ' itself, so no outline is drawn for it.
                            If x = 0 AndAlso y = 0 Then Continue For
                            ' Each outline starts at the mouse-down point, shifted by the offset
                            ' from the pin to the range corner, then stepped. Example: down X 100,
                            ' rp0.X 90, pin.X 95, step 40 and x 2 give 100 + (90 - 95) + 80 = 175.
                            Dim sx As Double = _actionMouseDownLocation.X + (rp0.X - pin.X) + _pasteShapesStepX * x
                            Dim sy As Double = _actionMouseDownLocation.Y + (rp0.Y - pin.Y) + _pasteShapesStepY * y
                            device.DrawRectangle(pen, sx, sy, sx + ws.Width - minimumLength, sy + ws.Height - minimumHeight)
                        Next
                    Next
                End If
                ' The originals are drawn at the mouse-down location, offset by _pasteShapesPin,
                ' so they stay in place while the copies extend toward the pointer.
                _activeActionShapes.DrawMoving(_mouseActionDrawArgs,
                    _actionMouseDownLocation.X - _pasteShapesPin.X,
                    _actionMouseDownLocation.Y - _pasteShapesPin.Y)
                ' The support rectangle from the down point to the snapped move point shows how
                ' far the drag extends.
                device.DrawRectangle(_mouseActionDrawArgs.SupportDrawPen, _actionMouseDownLocation, _actionMouseMoveLocation)
                RefreshWindowSurface()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs the snap stages in priority order and fills searchFoundPointDatas. It returns True only
    ''' when a stage accepted a snap. Pole-line and arc-angle hits alone move FoundPoint but still
    ''' return False. When isShapeSnapUse is True, each shape's NonSnapFlags can veto the matching
    ''' snap kinds; when it is False, those flags are ignored.
    ''' </summary>
    Private Function SearchPoint(ByVal sourceSearchPointDatas As SdoSearchPointDatas, ByVal searchFoundPointDatas As SdoSearchFoundPointDatas, ByVal isShapeSnapUse As Boolean) As Boolean
        Dim poleLineFound As Boolean = False
        Dim foundOnPointFlag As Boolean = False
        Dim searchPointDatas As New SdoSearchPointDatas(sourceSearchPointDatas)
        Dim allowSnaps As SdoAllowSnaps = searchPointDatas.AllowSnaps
        ' A missing AllowSnaps falls back to a new default SdoAllowSnaps instead of failing on
        ' Nothing.
        If allowSnaps Is Nothing Then allowSnaps = New SdoAllowSnaps
        ' Reset the result first, so that with no snap the caller gets the search point itself,
        ' SnapType None, index -1 and no near connect points.
        With searchFoundPointDatas
            .Shape = Nothing
            .FoundPoint = searchPointDatas.SearchPoint
            .SnapType = SdoSnapTypes.None
            .FunctionPointStatus = False
            .FunctionPointIndex = -1
            .RightAngleNearConnectPoints = Nothing
        End With
        With searchPointDatas
            '極座標線編集
            If allowSnaps.PolePoint Then
                ' Pole-line snapping needs a previous point, normal search, and no right-angle
                ' mode.
                If .NormalPointSearch AndAlso .SearchPrevPointFlag AndAlso Not .RightAngleActionMode Then
                    ' The check is for equality, so Shift alone turns pole snapping off, while
                    ' Shift held together with another modifier does not.
                    If System.Windows.Forms.Control.ModifierKeys <> System.Windows.Forms.Keys.Shift Then
                        ' A pole-line hit writes FoundPoint and moves SearchPoint there, so every
                        ' later stage starts from the pole-line point. poleLineFound is kept for
                        ' the on-line stage, but on its own it does not set foundOnPointFlag.
                        poleLineFound = SearchPoleLine(.SearchPrevPoint, .SearchPoint, searchFoundPointDatas.FoundPoint)
                        If poleLineFound = True Then
                            .SearchPoint = searchFoundPointDatas.FoundPoint
                        End If
                    End If
                End If
            End If

            '角度連動
            If allowSnaps.Arc2AngleSnap Then
                If .NormalPointSearch AndAlso .SearchPrevPointFlag AndAlso Not .RightAngleActionMode AndAlso System.Windows.Forms.Control.ModifierKeys <> System.Windows.Forms.Keys.Shift Then
                    ' Angle snapping applies only in 円弧2 mode while the 終点 handle is being
                    ' dragged; the active shape's Vertexes(1) is the extra reference point.
                    If _actionMode = SdoActionModes.円弧2 AndAlso _mouseDownShapeEditHandle.HandleType = SdoShapeEditHandleTypes.終点 Then
                        Dim op As SdoPoint = _activeActionShape.Vertexes.Item(1)
                        ' Like the pole line, a hit moves SearchPoint and FoundPoint but does not
                        ' count as an accepted snap.
                        Dim sfp As Boolean = SearchAngleSnapLine(op, .SearchPrevPoint, .SearchPoint, searchFoundPointDatas.FoundPoint)
                        If sfp Then
                            .SearchPoint = searchFoundPointDatas.FoundPoint
                        End If
                    End If
                End If
            End If

            'function point
            If .FunctionPointSearch Then
                If foundOnPointFlag = False Then
                    ' The hit box is SearchPoint padded by HitTestFunctionPointMarginPixel.
                    Dim searchRect As SdoRectRegion = CreateSearchRect(.SearchPoint, SdoConstants.HitTestFunctionPointMarginPixel)
                    ' On a hit, the call writes Shape, FunctionPointIndex and FoundPoint before
                    ' the direction and AllowSnaps checks run. A rejected hit therefore leaves
                    ' those values set while foundOnPointFlag stays False.
                    If _shapes.SearchFunctionPoint(.SearchPoint, searchRect, .FunctionPointType, .NonSearchShapes, searchFoundPointDatas.Shape, searchFoundPointDatas.FunctionPointIndex, searchFoundPointDatas.FoundPoint) Then
                        'check right angle point on direction.
                        searchFoundPointDatas.FunctionPointStatus = True
                        Dim directionCheck As Boolean = False
                        ' In right-angle mode with a previous point, the function point is
                        ' accepted only if it shares X or Y with that point, which keeps the
                        ' segment horizontal or vertical. Every other case passes.
                        If .RightAngleActionMode Then
                            If .SearchPrevPointFlag Then
                                If .SearchPrevPoint.IdenticalX(searchFoundPointDatas.FoundPoint.X) OrElse .SearchPrevPoint.IdenticalY(searchFoundPointDatas.FoundPoint.Y) Then
                                    directionCheck = True
                                End If
                            Else
                                directionCheck = True
                            End If
                        Else
                            directionCheck = True
                        End If
                        If directionCheck Then
                            ' A LocationPoint search yields 指標点 and needs
                            ' allowSnaps.LocationPoint. Any other type yields 接続点 and needs
                            ' ConnectionPoint. Both raise OnConnectPointHited with the shape,
                            ' index and point.
                            If .FunctionPointType = SdoFunctionPointTypes.LocationPoint Then
                                If allowSnaps.LocationPoint Then
                                    searchFoundPointDatas.SnapType = SdoSnapTypes.指標点
                                    Dim connectPoint As New SdoConnectPointHitEventArgs(
                                        searchFoundPointDatas.Shape,
                                        searchFoundPointDatas.FunctionPointIndex,
                                        searchFoundPointDatas.FoundPoint)
                                    OnConnectPointHited(connectPoint)
                                    foundOnPointFlag = True
                                End If
                            Else
                                If allowSnaps.ConnectionPoint Then
                                    searchFoundPointDatas.SnapType = SdoSnapTypes.接続点
                                    Dim connectPoint As New SdoConnectPointHitEventArgs(
                                        searchFoundPointDatas.Shape,
                                        searchFoundPointDatas.FunctionPointIndex,
                                        searchFoundPointDatas.FoundPoint)
                                    OnConnectPointHited(connectPoint)
                                    foundOnPointFlag = True
                                End If
                            End If
                        End If
                    End If
                End If
                ' Raised whenever function-point search ran without an accepted hit, including
                ' hits rejected by direction or AllowSnaps.
                If foundOnPointFlag = False Then
                    OnConnectPointNon(EventArgs.Empty)
                End If
            End If

            Dim nearRect As SdoRectRegion
            'Search right angle point in near.
            If allowSnaps.RightAngleAwayConnectionPoint Then
                ' On a hit, SearchPoint moves to the near connect point and the candidate list is
                ' kept in RightAngleNearConnectPoints. The final step after the With block reads
                ' that list, and the guide-line drawing uses it too.
                If foundOnPointFlag = False AndAlso .RightAngleNearConnectPointSearch Then
                    nearRect = CreateSearchRect(.SearchPoint, SdoConstants.HitTestFunctionPointMarginPixel)
                    If _shapes.SearchRightAngleNearConnectPoint(.SearchPoint, nearRect, .NonSearchShapes, searchFoundPointDatas.RightAngleNearConnectPoint, searchFoundPointDatas.RightAngleNearConnectPoints) Then
                        .SearchPoint = searchFoundPointDatas.RightAngleNearConnectPoint
                    End If
                End If
            End If

            'corner 中点、中心点等
            If foundOnPointFlag = False AndAlso .NormalPointSearch Then
                Dim 折れ線右角 As Boolean
                ' Each shape's rectangle is grown by HitTestTipPointMarginPixel + 1 pixels,
                ' converted to world units, so points just outside a shape still reach its tests.
                Dim moveWidth As Double = _backDevice.GetWorldWidth(SdoConstants.HitTestTipPointMarginPixel + 1)
                Dim moveHeight As Double = _backDevice.GetWorldHeight(SdoConstants.HitTestTipPointMarginPixel + 1)
                Dim searchRect As SdoRectRegion
                ' Shapes are walked from last to first, so a later shape in _shapes is tested
                ' first and wins a tie.
                Dim shape As SdoShape = _shapes.Last
                While shape IsNot Nothing
                    ' Only shapes on a layer that allows point search are tested. Each must be
                    ' top-level (ParentShapeKey -1) or ParentAsync, and must not be in
                    ' NonSearchShapes.
                    If shape.Layer.CanPointSearch() AndAlso (shape.ParentShapeKey = -1 OrElse shape.ParentAsync) AndAlso Not .NonSearchShapes.Contains(shape) Then
                        searchRect = New SdoRectRegion(shape.RectRegion)
                        searchRect.X1 -= moveWidth : searchRect.Y1 -= moveHeight : searchRect.X2 += moveWidth : searchRect.Y2 += moveHeight
                        If SdoTools.PointInRect(searchRect, .SearchPoint) Then
                            ' In right-angle mode with a previous point, the line tests work
                            ' relative to SearchPrevPoint; otherwise the point tests are used.
                            ' Within each branch the order sets the priority, and Exit While
                            ' leaves shape pointing at the match.
                            If .SearchPrevPointFlag AndAlso .RightAngleActionMode Then
                                If allowSnaps.CornerPoint AndAlso
                                        (Not isShapeSnapUse OrElse (shape.NonSnapFlags And SdoShapeNonSnapFlags.端点) = 0) AndAlso
                                        shape.SearchLineTip(.SearchPrevPoint, .SearchPoint, searchFoundPointDatas.FoundPoint) Then
                                    searchFoundPointDatas.SnapType = SdoSnapTypes.端点 : foundOnPointFlag = True : Exit While
                                End If
                                If allowSnaps.MiddlePoint AndAlso (Not isShapeSnapUse OrElse (shape.NonSnapFlags And SdoShapeNonSnapFlags.中点) = 0) AndAlso shape.SearchLineMiddle(.SearchPrevPoint, .SearchPoint, searchFoundPointDatas.FoundPoint) Then
                                    searchFoundPointDatas.SnapType = SdoSnapTypes.中点 : foundOnPointFlag = True : Exit While
                                End If
                                If allowSnaps.CenterPoint AndAlso
                                        (Not isShapeSnapUse OrElse (shape.NonSnapFlags And SdoShapeNonSnapFlags.中心点) = 0) AndAlso
                                        shape.SearchLineCenter(.SearchPrevPoint, .SearchPoint, searchFoundPointDatas.FoundPoint) Then
                                    searchFoundPointDatas.SnapType = SdoSnapTypes.中心点 : foundOnPointFlag = True : Exit While
                                End If
                                ' In this branch the on-line test is gated only by AllowSnaps, not
                                ' by NonSnapFlags.
                                If allowSnaps.OnLinePoint AndAlso shape.SearchLineOnLine(.SearchPrevPoint, .SearchPoint, searchFoundPointDatas.FoundPoint, searchFoundPointDatas.FoundLinePoint1, searchFoundPointDatas.FoundLinePoint2) Then
                                    searchFoundPointDatas.SnapType = SdoSnapTypes.線上点 : foundOnPointFlag = True : Exit While
                                End If
                            Else
                                If allowSnaps.CornerPoint AndAlso
                                        (Not isShapeSnapUse OrElse (shape.NonSnapFlags And SdoShapeNonSnapFlags.端点) = 0) AndAlso
                                        shape.SearchPointTip(.SearchPoint, searchFoundPointDatas.FoundPoint) Then
                                    searchFoundPointDatas.SnapType = SdoSnapTypes.端点 : foundOnPointFlag = True : Exit While
                                End If
                                ' An intersection inside the shape itself is tried first, then
                                ' intersections with other shapes through _shapes.
                                If allowSnaps.IntersectionPoint AndAlso (Not isShapeSnapUse OrElse (shape.NonSnapFlags And SdoShapeNonSnapFlags.交点) = 0) AndAlso shape.SearchPointIntersect(.SearchPoint, searchFoundPointDatas.FoundPoint) Then
                                    searchFoundPointDatas.SnapType = SdoSnapTypes.交点 : foundOnPointFlag = True : Exit While
                                ElseIf allowSnaps.IntersectionPoint AndAlso (Not isShapeSnapUse OrElse (shape.NonSnapFlags And SdoShapeNonSnapFlags.交点) = 0) AndAlso _shapes.SearchPointIntersect(shape, .SearchPoint, searchFoundPointDatas.FoundPoint) Then
                                    searchFoundPointDatas.SnapType = SdoSnapTypes.交点 : foundOnPointFlag = True : Exit While
                                End If
                                If allowSnaps.MiddlePoint AndAlso (Not isShapeSnapUse OrElse (shape.NonSnapFlags And SdoShapeNonSnapFlags.中点) = 0) AndAlso shape.SearchPointMiddle(.SearchPoint, searchFoundPointDatas.FoundPoint) Then
                                    searchFoundPointDatas.SnapType = SdoSnapTypes.中点 : foundOnPointFlag = True : Exit While
                                End If
                                If allowSnaps.CenterPoint AndAlso (Not isShapeSnapUse OrElse (shape.NonSnapFlags And SdoShapeNonSnapFlags.中心点) = 0) AndAlso shape.SearchPointCenter(.SearchPoint, searchFoundPointDatas.FoundPoint) Then
                                    searchFoundPointDatas.SnapType = SdoSnapTypes.中心点 : foundOnPointFlag = True : Exit While
                                End If

                                ' Results go into a scratch object and are copied only on a hit,
                                ' so a failed call leaves searchFoundPointDatas unchanged. With a
                                ' previous point, a right-angle on-line point (線上点_直角) is
                                ' preferred over a plain 線上点.
                                If allowSnaps.OnLinePoint Then
                                    If poleLineFound OrElse .SearchPrevPointFlag Then
                                        Dim research As New SdoSearchFoundPointDatas()
                                        If shape.SearchLineOnRightAngleLine(.SearchPrevPoint, .SearchPoint, research.FoundPoint, research.FoundLinePoint1, research.FoundLinePoint2) Then
                                            searchFoundPointDatas.SnapType = SdoSnapTypes.線上点_直角
                                            searchFoundPointDatas.FoundPoint = research.FoundPoint
                                            searchFoundPointDatas.FoundLinePoint1 = research.FoundLinePoint1
                                            searchFoundPointDatas.FoundLinePoint2 = research.FoundLinePoint2
                                            foundOnPointFlag = True
                                            Exit While
                                        ElseIf shape.SearchLineOnLine(.SearchPrevPoint, .SearchPoint, research.FoundPoint, research.FoundLinePoint1, research.FoundLinePoint2) Then
                                            searchFoundPointDatas.SnapType = SdoSnapTypes.線上点
                                            searchFoundPointDatas.FoundPoint = research.FoundPoint
                                            searchFoundPointDatas.FoundLinePoint1 = research.FoundLinePoint1
                                            searchFoundPointDatas.FoundLinePoint2 = research.FoundLinePoint2
                                            foundOnPointFlag = True
                                            Exit While
                                        End If
                                    Else
                                        Dim research As New SdoSearchFoundPointDatas()
                                        ' Without a previous point there is no line to follow, so
                                        ' the plain point-to-shape on-line test is used.
                                        If shape.SearchPointOnLine(.SearchPoint, research.FoundPoint, research.FoundLinePoint1, research.FoundLinePoint2) Then
                                            searchFoundPointDatas.SnapType = SdoSnapTypes.線上点
                                            searchFoundPointDatas.FoundPoint = research.FoundPoint
                                            searchFoundPointDatas.FoundLinePoint1 = research.FoundLinePoint1
                                            searchFoundPointDatas.FoundLinePoint2 = research.FoundLinePoint2
                                            foundOnPointFlag = True
                                            Exit While
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Previous yields Nothing after the first shape, which ends the loop.
                    shape = _shapes.Previous(shape)
                End While
                ' shape is the matched shape only when the loop ended by Exit While; otherwise it
                ' is Nothing and Shape is not assigned here.
                If foundOnPointFlag Then
                    searchFoundPointDatas.Shape = shape
                End If
                'grid
                If .GridLineSearch Then
                    ' The grid is tried only when no connect point or shape geometry snapped.
                    If foundOnPointFlag = False Then
                        折れ線右角 = False
                        If .SearchPrevPointFlag AndAlso .RightAngleActionMode Then
                            ' A grid hit overwrites FoundPoint and SnapType here. Both are kept,
                            ' and foundOnPointFlag is set, below only if AllowSnaps permits that
                            ' grid snap type.
                            If SearchRightAngleLineOnGrid(.SearchPrevPoint, .SearchPoint, searchFoundPointDatas.FoundPoint, searchFoundPointDatas.SnapType) Then
                                折れ線右角 = True
                            End If
                        Else
                            If SearchPointOnGrid(.SearchPoint, searchFoundPointDatas.FoundPoint, searchFoundPointDatas.SnapType) Then
                                折れ線右角 = True
                            End If
                        End If

                        ' Grid hits are filtered by AllowSnaps after the fact: グリッド交点 needs
                        ' GridIntersectionPoint, and a line hit needs GridOnLinePoint.
                        If 折れ線右角 Then
                            If searchFoundPointDatas.SnapType = SdoSnapTypes.グリッド交点 Then
                                If allowSnaps.GridIntersectionPoint Then
                                    foundOnPointFlag = True
                                End If
                            Else
                                If allowSnaps.GridOnLinePoint Then
                                    foundOnPointFlag = True
                                End If
                            End If
                            ' A disallowed grid hit is undone by restoring SearchPoint and
                            ' SnapType None, so no grid coordinate leaks into the result.
                            If Not foundOnPointFlag Then
                                searchFoundPointDatas.FoundPoint = .SearchPoint
                                searchFoundPointDatas.SnapType = SdoSnapTypes.None
                            End If
                        End If
                    Else
                        ' An on-line snap is refined to where its line crosses a nearby grid line.
                        ' SearchPoint is first moved to the on-line point so that the grid search
                        ' is centred there.
                        If searchFoundPointDatas.SnapType = SdoSnapTypes.線上点_直角 OrElse searchFoundPointDatas.SnapType = SdoSnapTypes.線上点 Then
                            If allowSnaps.GridIntersectionPoint Then
                                Dim p As SdoPoint
                                .SearchPoint = searchFoundPointDatas.FoundPoint : p = Nothing
                                If SearchPointLineOnGrid(.SearchPoint, searchFoundPointDatas.FoundLinePoint1, searchFoundPointDatas.FoundLinePoint2, p) Then
                                    ' SearchPointLineOnGrid succeeds when either axis crosses, and
                                    ' any success is labelled グリッド交点 here.
                                    searchFoundPointDatas.FoundPoint = p : searchFoundPointDatas.SnapType = SdoSnapTypes.グリッド交点
                                End If
                            End If
                        End If
                    End If
                End If

            End If
        End With
        ' A non-Nothing list means the near connect stage hit. If the final snap is 接続点, the list
        ' is dropped. For any other accepted snap, a zero-margin search is run at FoundPoint, and
        ' the list is dropped when that search finds a near point different from FoundPoint.
        If Not searchFoundPointDatas.RightAngleNearConnectPoints Is Nothing Then
            If foundOnPointFlag Then
                If searchFoundPointDatas.SnapType = SdoSnapTypes.接続点 Then
                    searchFoundPointDatas.RightAngleNearConnectPoints = Nothing
                Else
                    Dim nearRect As SdoRectRegion = CreateSearchRect(searchFoundPointDatas.FoundPoint, 0)
                    If _shapes.SearchRightAngleNearConnectPoint(searchFoundPointDatas.FoundPoint, nearRect, searchPointDatas.NonSearchShapes, searchFoundPointDatas.RightAngleNearConnectPoint, searchFoundPointDatas.RightAngleNearConnectPoints) Then
                        If Not searchFoundPointDatas.FoundPoint.Identical(searchFoundPointDatas.RightAngleNearConnectPoint) Then
                            searchFoundPointDatas.RightAngleNearConnectPoints = Nothing
                        End If
                    End If
                End If
            Else
                ' When nothing else was accepted, the near connect point itself becomes the result
                ' as 水平垂直先の接続点 and counts as found.
                If allowSnaps.RightAngleAwayConnectionPoint Then
                    searchFoundPointDatas.FoundPoint = searchFoundPointDatas.RightAngleNearConnectPoint
                    searchFoundPointDatas.SnapType = SdoSnapTypes.水平垂直先の接続点 : foundOnPointFlag = True
                End If
            End If
        End If
        ' Even with False, FoundPoint may hold a pole-line, angle or rejected function point, and
        ' callers read FoundPoint either way.
        Return foundOnPointFlag
    End Function

    ''' <summary>
    ''' Draws the feedback for a finished search: guide lines to near connect points, the pole line,
    ''' and the snap mark. The mark's pole flag is True when FoundPoint lies on a pole line from the
    ''' previous point and PolePoint snapping is allowed.
    ''' </summary>
    Private Sub DrawSearchPointSnapMark(ByVal searchPointDatas As SdoSearchPointDatas, ByVal searchFoundPointDatas As SdoSearchFoundPointDatas)
        Dim allowSnaps As SdoAllowSnaps = searchPointDatas.AllowSnaps
        If allowSnaps Is Nothing Then allowSnaps = New SdoAllowSnaps
        With searchPointDatas
            ' In right-angle mode nothing is drawn when SnapType is None, and the pole line itself
            ' is never drawn; only the mark's pole flag changes.
            If .RightAngleActionMode Then
                If searchFoundPointDatas.SnapType <> SdoSnapTypes.None Then
                    DrawConnectPointGuideLine(_mouseActionDrawArgs, searchFoundPointDatas.RightAngleNearConnectPoint, searchFoundPointDatas.RightAngleNearConnectPoints)
                    If .SearchPrevPointFlag Then
                        If allowSnaps.PolePoint AndAlso IsPoleLine(.SearchPrevPoint, searchFoundPointDatas.FoundPoint) Then
                            DrawSnapMark(_mouseActionDrawArgs, searchFoundPointDatas, True)
                        Else
                            DrawSnapMark(_mouseActionDrawArgs, searchFoundPointDatas, False)
                        End If
                    Else
                        DrawSnapMark(_mouseActionDrawArgs, searchFoundPointDatas, False)
                    End If
                End If
            Else
                If .SearchPrevPointFlag Then
                    If searchFoundPointDatas.SnapType <> SdoSnapTypes.None Then
                        If allowSnaps.PolePoint AndAlso IsPoleLine(.SearchPrevPoint, searchFoundPointDatas.FoundPoint) Then
                            DrawPoleLine(_mouseActionDrawArgs, .SearchPrevPoint, searchFoundPointDatas.FoundPoint)
                            DrawConnectPointGuideLine(_mouseActionDrawArgs, searchFoundPointDatas.RightAngleNearConnectPoint, searchFoundPointDatas.RightAngleNearConnectPoints)
                            DrawSnapMark(_mouseActionDrawArgs, searchFoundPointDatas, True)
                        Else
                            DrawConnectPointGuideLine(_mouseActionDrawArgs, searchFoundPointDatas.RightAngleNearConnectPoint, searchFoundPointDatas.RightAngleNearConnectPoints)
                            DrawSnapMark(_mouseActionDrawArgs, searchFoundPointDatas, False)
                        End If
                    Else
                        ' With SnapType None, drawing still happens when FoundPoint lies on a pole
                        ' line, which covers pole-line snaps that SearchPoint reports without a
                        ' snap type.
                        If allowSnaps.PolePoint AndAlso IsPoleLine(.SearchPrevPoint, searchFoundPointDatas.FoundPoint) Then
                            DrawPoleLine(_mouseActionDrawArgs, .SearchPrevPoint, searchFoundPointDatas.FoundPoint)
                            DrawConnectPointGuideLine(_mouseActionDrawArgs, searchFoundPointDatas.RightAngleNearConnectPoint, searchFoundPointDatas.RightAngleNearConnectPoints)
                            DrawSnapMark(_mouseActionDrawArgs, searchFoundPointDatas, True)
                        End If
                    End If
                Else
                    ' Without a previous point there can be no pole line, so drawing depends only
                    ' on whether a snap type was set.
                    If searchFoundPointDatas.SnapType <> SdoSnapTypes.None Then
                        DrawConnectPointGuideLine(_mouseActionDrawArgs, searchFoundPointDatas.RightAngleNearConnectPoint, searchFoundPointDatas.RightAngleNearConnectPoints)
                        DrawSnapMark(_mouseActionDrawArgs, searchFoundPointDatas, False)
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' グリッド上のポイントを求める
    ''' </summary>
    ''' <param name="searchPoint">対象ポイント</param>
    ''' <param name="foundPoint">見つかったポイント</param>
    Public Function SearchPointOnGrid(ByRef searchPoint As SdoPoint, ByRef foundPoint As SdoPoint, Optional ByRef foundSnapType As SdoSnapTypes = SdoSnapTypes.None) As Boolean
        ' Each axis is snapped on its own to the nearest grid line when it lies within
        ' HitTestGridLineMarginPixel, converted to world units by ScreenDevice. Both axes give
        ' グリッド交点 and one axis gives グリッド線上点; otherwise the result is False and foundPoint equals
        ' searchPoint.
        Dim result As Boolean = False
        foundPoint = searchPoint : foundSnapType = SdoSnapTypes.None
        ' A hidden grid never snaps.
        If _gridVisible Then
            Dim findX As Boolean = False
            Dim findY As Boolean = False
            Dim xx, liney As Double
            Dim x As Double = ScreenDevice.GetWorldWidth(SdoConstants.HitTestGridLineMarginPixel)
            Dim y As Double = ScreenDevice.GetWorldHeight(SdoConstants.HitTestGridLineMarginPixel)
            With GridStartingPoint
                ' A zero interval switches that axis off and avoids dividing by zero.
                If _gridHorizonInterval <> 0 Then
                    ' Int floors toward minus infinity. Example: start Y 0, interval 10, point Y
                    ' 23 gives Int(-2.3) = -3, so liney = 30. Since |23 - 30| = 7 > 5, liney
                    ' becomes 30 - 10 = 20, the nearest line.
                    liney = (.Y) - _gridHorizonInterval * Int(((.Y) - searchPoint.Y) / _gridHorizonInterval)
                    If Math.Abs(searchPoint.Y - liney) > _gridHorizonInterval / 2 Then
                        liney = liney + Math.Sign(searchPoint.Y - liney) * _gridHorizonInterval
                    End If
                    ' The snap takes effect only inside the margin band around the nearest line;
                    ' otherwise Y keeps the search value.
                    If searchPoint.Y >= liney - y AndAlso searchPoint.Y <= liney + y Then
                        foundPoint.Y = liney
                        findY = True
                    End If
                End If
                If _gridVerticalInterval <> 0 Then
                    ' Example: start X 0, interval 10, point X 27 gives Int(2.7) = 2, so xx = 20.
                    ' Since |27 - 20| = 7 > 5, xx becomes 30, the nearest line.
                    xx = (.X) + _gridVerticalInterval * Int((searchPoint.X - (.X)) / _gridVerticalInterval)
                    If Math.Abs(searchPoint.X - xx) > _gridVerticalInterval / 2 Then
                        xx = xx + Math.Sign(searchPoint.X - xx) * _gridVerticalInterval
                    End If
                    If searchPoint.X >= xx - x AndAlso searchPoint.X <= xx + x Then
                        foundPoint.X = xx
                        findX = True
                    End If
                End If
            End With
            ' The classification drives the AllowSnaps check in SearchPoint: both axes give an
            ' intersection, and a single axis gives an on-line point.
            If findX AndAlso findY Then
                foundSnapType = SdoSnapTypes.グリッド交点 : result = True
            ElseIf findX OrElse findY Then
                foundSnapType = SdoSnapTypes.グリッド線上点 : result = True
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' グリッド上の直角線のポイントを求める
    ''' </summary>
    ''' <param name="searchStartp">対象始点</param>
    ''' <param name="searchEndp">対象終点</param>
    ''' <param name="foundPoint">見つかったポイント</param>
    Public Function SearchRightAngleLineOnGrid(ByRef searchStartp As SdoPoint, ByRef searchEndp As SdoPoint, ByRef foundPoint As SdoPoint, Optional ByRef foundSnapType As SdoSnapTypes = SdoSnapTypes.None) As Boolean
        ' Uses the same nearest-line rounding as SearchPointOnGrid, applied to searchEndp, then
        ' drops any axis adjustment that fails the on-the-way check against the segment from
        ' searchStartp.
        foundPoint = searchEndp : foundSnapType = SdoSnapTypes.None
        If _gridVisible Then
            Dim findX As Boolean = False
            Dim findY As Boolean = False
            Dim xx, liney As Double
            Dim x As Double = ScreenDevice.GetWorldWidth(SdoConstants.HitTestGridLineMarginPixel)
            Dim y As Double = ScreenDevice.GetWorldHeight(SdoConstants.HitTestGridLineMarginPixel)
            With GridStartingPoint
                'find a line on a nearest a grid line.
                If _gridHorizonInterval <> 0 Then
                    liney = (.Y) - _gridHorizonInterval * Int(((.Y) - searchEndp.Y) / _gridHorizonInterval)
                    If Math.Abs(searchEndp.Y - liney) > _gridHorizonInterval / 2 Then
                        liney = liney + Math.Sign(searchEndp.Y - liney) * _gridHorizonInterval
                    End If
                    If searchEndp.Y >= liney - y AndAlso searchEndp.Y <= liney + y Then
                        foundPoint.Y = liney : findY = True
                    End If
                End If
                If _gridVerticalInterval <> 0 Then
                    xx = (.X) + _gridVerticalInterval * Int((searchEndp.X - (.X)) / _gridVerticalInterval)
                    If Math.Abs(searchEndp.X - xx) > _gridVerticalInterval / 2 Then
                        xx = xx + Math.Sign(searchEndp.X - xx) * _gridVerticalInterval
                    End If
                    If searchEndp.X >= xx - x AndAlso searchEndp.X <= xx + x Then
                        foundPoint.X = xx : findX = True
                    End If
                End If
            End With
            'On the way  adjust.
            If findY Then
                ' The Y snap is kept only if one SdoTools.PointOnLine check holds. Either
                ' searchEndp lies on the segment from searchStartp to the Y-adjusted point, or
                ' that adjusted point lies on the segment from searchStartp to searchEndp.
                ' Otherwise Y reverts and this axis no longer counts.
                If SdoTools.PointOnLine(searchEndp, searchStartp, New SdoPoint(searchEndp.X, foundPoint.Y)) = False AndAlso _
                    SdoTools.PointOnLine(New SdoPoint(searchEndp.X, foundPoint.Y), searchStartp, searchEndp) = False Then
                    foundPoint.Y = searchEndp.Y : findY = False
                End If
            End If
            If findX Then
                ' Same test for X, using the X-adjusted point; the X and Y checks are made
                ' independently, each against the unadjusted searchEndp.
                If SdoTools.PointOnLine(searchEndp, searchStartp, New SdoPoint(foundPoint.X, searchEndp.Y)) = False AndAlso _
                    SdoTools.PointOnLine(New SdoPoint(foundPoint.X, searchEndp.Y), searchStartp, searchEndp) = False Then
                    foundPoint.X = searchEndp.X : findX = False
                End If
            End If

            ' Counting is done after the adjustments, so an axis dropped above cannot turn a hit
            ' into グリッド交点.
            If findX AndAlso findY Then
                foundSnapType = SdoSnapTypes.グリッド交点 : Return True
            ElseIf findX OrElse findY Then
                foundSnapType = SdoSnapTypes.グリッド線上点 : Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' ポイント上のグリッドと線分のポイントを求める
    ''' </summary>
    Public Function SearchPointLineOnGrid(ByRef searchPoint As SdoPoint, ByRef linePoint1 As SdoPoint, ByRef linePoint2 As SdoPoint, ByRef foundPoint As SdoPoint) As Boolean
        ' Finds where the segment linePoint1-linePoint2 crosses the grid line nearest searchPoint.
        ' A probe the width of the margin around searchPoint is laid along that grid line and
        ' intersected with the segment. On a hit inside the margin, the matching coordinate of
        ' foundPoint comes from the intersection.
        Dim result As Boolean = False
        foundPoint = searchPoint
        If _gridVisible Then
            Dim findX As Boolean = False
            Dim findY As Boolean = False
            Dim xx, liney As Double
            Dim h As SdoPoint
            Dim x As Double = ScreenDevice.GetWorldWidth(SdoConstants.HitTestGridLineMarginPixel)
            Dim y As Double = ScreenDevice.GetWorldHeight(SdoConstants.HitTestGridLineMarginPixel)
            Dim p0, p1 As SdoPoint
            With GridStartingPoint
                'find a grid crossing on a line.
                If _gridHorizonInterval <> 0 Then
                    liney = (.Y) - _gridHorizonInterval * Int(((.Y) - searchPoint.Y) / _gridHorizonInterval)
                    If Math.Abs(searchPoint.Y - liney) > _gridHorizonInterval / 2 Then
                        liney = liney + Math.Sign(searchPoint.Y - liney) * _gridHorizonInterval
                    End If
                    ' This axis is skipped when both segment ends lie on that grid line, where the
                    ' segment and the probe would overlap rather than cross.
                    If (Not SdoPoint.IdenticalPointValue(linePoint1.Y, liney) OrElse Not SdoPoint.IdenticalPointValue(linePoint2.Y, liney)) Then
                        p0 = New SdoPoint(searchPoint.X - x, liney)
                        p1 = New SdoPoint(searchPoint.X + x, liney)
                        h = Nothing
                        If SdoTools.GetLineIntersectPoint(linePoint1, linePoint2, p0, p1, h) Then
                            ' The horizontal probe sets only foundPoint.Y; X is changed only by
                            ' the vertical probe below.
                            If h.Y >= searchPoint.Y - y AndAlso h.Y <= searchPoint.Y + y Then
                                foundPoint.Y = h.Y : findY = True
                            End If
                        End If
                    End If
                End If
                If _gridVerticalInterval <> 0 Then
                    xx = (.X) + _gridVerticalInterval * Int((searchPoint.X - (.X)) / _gridVerticalInterval)
                    If Math.Abs(searchPoint.X - xx) > _gridVerticalInterval / 2 Then
                        xx = xx + Math.Sign(searchPoint.X - xx) * _gridVerticalInterval
                    End If
                    ' Same skip rule for the vertical grid line: a segment lying along it gives no
                    ' crossing to use.
                    If (Not SdoPoint.IdenticalPointValue(linePoint1.X, xx) OrElse Not SdoPoint.IdenticalPointValue(linePoint2.X, xx)) Then
                        p0 = New SdoPoint(xx, searchPoint.Y - y)
                        p1 = New SdoPoint(xx, searchPoint.Y + y)
                        h = Nothing
                        If SdoTools.GetLineIntersectPoint(linePoint1, linePoint2, p0, p1, h) Then
                            If h.X >= searchPoint.X - x AndAlso h.X <= searchPoint.X + x Then
                                foundPoint.X = h.X : findX = True
                            End If
                        End If
                    End If
                End If
            End With
            ' One crossing axis is enough. No snap type is returned, so the caller labels the
            ' result itself.
            If findX OrElse findY Then
                result = True
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' On mouse-up, moves the function point grabbed at mouse-down to the last
    ''' _actionMouseMoveLocation. A negative index means no function point was grabbed, and then
    ''' nothing changes.
    ''' </summary>
    Private Sub ActionMouseUpFunctionPoint(ByVal e As System.Windows.Forms.MouseEventArgs)
        If _mouseDownShape IsNot Nothing Then
            If _mouseDownShapeFunctionPointIndex >= 0 Then
                With _mouseDownShape
                    .FunctionPoints(_mouseDownShapeFunctionPointIndex).Location = _actionMouseMoveLocation
                    ' Refresh runs before Draw so the page redraw uses the shape's updated state.
                    .Refresh()
                End With
                Draw()
            End If
        End If
    End Sub

End Class
