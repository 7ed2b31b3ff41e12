' Gives live feedback while the mouse moves over the page during an editing or drawing action. In
' selection mode it only picks a resize cursor. In the drawing modes it constrains and
' snap-searches the pointer, then draws a preview of the shape. ActionMouseMoveButtonNone fills a
' SdoSearchPointDatas, runs SearchPoint and then OnShapePointSearching, and unless the search is
' cancelled it replaces _actionMouseMoveLocation with the found point. It then calls
' DrawActionShape, placed between ClearWindowSurface and RefreshWindowSurface. All members share
' the page fields _actionMouseDownLocation, _actionMouseMoveLocation, _activeActionShape and
' _mouseActionDrawArgs; ActionMouseMovePoint repeats the search pattern to mark the point a
' pressed shape's function point would move to.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Drawing.Text
Imports System.Windows.Forms
Imports System.Xml.Serialization

Partial Public NotInheritable Class SdoPage
    Implements IDisposable

    '直角ポリライン描画時のドローモード

    Private Sub ActionMouseMoveButtonNone(e As MouseEventArgs)
        Dim dev As SdoDevice = _mouseActionDrawArgs.Device
        ' In selection mode nothing is drawn; the only effect is the cursor, chosen from the edit
        ' handle under the pointer.
        If _actionMode = SdoActionModes.選択 Then
            '☆操作モードが選択モードの場合
            If Not _handScrolling AndAlso AllowShapeMove Then
                Dim eh_Temp As SdoShapeEditHandle
                Dim fshape As SdoShape

                ' SearchEditHandle fills this new handle object with the hit handle; when no
                ' handle is under the pointer it returns Nothing and the default cursor is kept.
                eh_Temp = New SdoShapeEditHandle
                fshape = Me._selection.SearchEditHandle(_mouseMoveLocation, eh_Temp)
                ' Assigned on every move, so leaving a handle puts the default cursor back.
                Dim curs As Cursor = SdoConstants.DefaultCursor

                If fshape IsNot Nothing Then
                    Select Case eh_Temp.HandleType
                        ' Only the eight resize handles get a directional cursor; any other handle
                        ' type gets ObjectHandleEnterCursor.
                        Case SdoShapeEditHandleTypes.上中, SdoShapeEditHandleTypes.下中, SdoShapeEditHandleTypes.左上, SdoShapeEditHandleTypes.右上, SdoShapeEditHandleTypes.左中, SdoShapeEditHandleTypes.左下, SdoShapeEditHandleTypes.右中, SdoShapeEditHandleTypes.右下
                            'ハンドル種別に応じてカーソルを変える
                            Dim cursType As Integer = 0
                            ' Base index per handle axis: 0 NESW, 1 NS, 2 NWSE, 3 WE. This order
                            ' is such that adding 1 turns the axis by 45 degrees.
                            Select Case eh_Temp.HandleType
                                Case SdoShapeEditHandleTypes.左下, SdoShapeEditHandleTypes.右上
                                    cursType = 0
                                Case SdoShapeEditHandleTypes.下中, SdoShapeEditHandleTypes.上中
                                    cursType = 1
                                Case SdoShapeEditHandleTypes.左上, SdoShapeEditHandleTypes.右下
                                    cursType = 2
                                Case SdoShapeEditHandleTypes.左中, SdoShapeEditHandleTypes.右中
                                    cursType = 3
                            End Select

                            ' The shape angle is bucketed into 45-degree sectors centred on
                            ' multiples of 45. Opposite sectors add the same offset because a
                            ' resize cursor points both ways, and angles above 337.5 add nothing,
                            ' like angles near 0. Example: a top-middle handle (1) on a shape at
                            ' 60 degrees gives 1 + 1 = 2, which is SizeNWSE.
                            Dim angle As Double = fshape.Angle
                            If angle <= 22.5 Then
                                cursType += 0
                            ElseIf angle <= 67.5 Then
                                cursType += 1
                            ElseIf angle <= 112.5 Then
                                cursType += 2
                            ElseIf angle <= 157.5 Then
                                cursType += 3
                            ElseIf angle <= 202.5 Then
                                cursType += 0
                            ElseIf angle <= 247.5 Then
                                cursType += 1
                            ElseIf angle <= 292.5 Then
                                cursType += 2
                            ElseIf angle <= 337.5 Then
                                cursType += 3
                            End If
                            ' Wraps the sum back into 0..3; the largest possible sum is 3 + 3 = 6,
                            ' which becomes 2. Example: left-middle (3) at 100 degrees gives 5,
                            ' then 1, which is SizeNS.
                            If cursType > 3 Then
                                cursType -= 4
                            End If
                            Select Case cursType
                                Case 0
                                    curs = Cursors.SizeNESW
                                Case 1
                                    curs = Cursors.SizeNS
                                Case 2
                                    curs = Cursors.SizeNWSE
                                Case 3
                                    curs = Cursors.SizeWE
                            End Select
                        Case Else
                            curs = SdoConstants.ObjectHandleEnterCursor
                    End Select
                End If
                Me._windowPictureBox.Cursor = curs
            End If


        Else
            '☆操作モードが選択モード以外の場合
            If Not _handScrolling AndAlso Me.AllowShapeMove Then
                ' Outside selection mode the cursor is set only when not hand-scrolling and shape
                ' moves are allowed; the preview below runs regardless.
                If _actionMode = SdoActionModes.領域 Then
                    Me._windowPictureBox.Cursor = SdoConstants.CreateRegionCursor
                Else
                    Me._windowPictureBox.Cursor = SdoConstants.CrossCursor
                End If
            End If

            Select Case _actionMode
                ' These modes share one path: optional right-angle clamp, snap search, then
                ' preview through DrawActionShape.
                Case SdoActionModes.折線, SdoActionModes.長方形の線分, SdoActionModes.円弧, SdoActionModes.単線, SdoActionModes.円弧2, SdoActionModes.長方形, SdoActionModes.円, SdoActionModes.楕円, SdoActionModes.計測
                    'Arc, Circle, Rectangle, Lineモードの場合
                    If _activeActionShape IsNot Nothing Then
                        ' The orthogonal clamp applies only to 折線 and 単線, and only once a shape is
                        ' in progress, that is, after the first point has been placed.
                        If _actionMode = SdoActionModes.折線 OrElse _actionMode = SdoActionModes.単線 Then
                            '直角ハンドルモードになっている場合はハンドルを吸着
                            If Me.Root.RightAngleActionMode Then
                                ' The axis with the larger displacement wins, and the other
                                ' coordinate is pinned to the down point. Example: with down at
                                ' (0,0), a move to (10,3) becomes (10,0) and a move to (3,10)
                                ' becomes (0,10). A tie is treated as horizontal.
                                If Math.Abs(_actionMouseMoveLocation.X - _actionMouseDownLocation.X) >= Math.Abs(_actionMouseMoveLocation.Y - _actionMouseDownLocation.Y) Then
                                    _actionMouseMoveLocation.Y = _actionMouseDownLocation.Y
                                Else
                                    _actionMouseMoveLocation.X = _actionMouseDownLocation.X
                                End If
                            End If
                        End If
                    End If

                    'オブジェクト塗りつぶしキャンセル後一番下のレイヤーに書く
                    ClearWindowSurface()

                    'ポイント検索
                    Dim searchPointDatas As New SdoSearchPointDatas
                    Dim e_pointSearching As SdoPointSearchingEventArgs
                    ' The down point is flagged as a usable previous point only while a shape is
                    ' in progress.
                    With searchPointDatas
                        .SearchPrevPoint = _actionMouseDownLocation
                        .SearchPrevPointFlag = (_activeActionShape IsNot Nothing)
                        .SearchPoint = _actionMouseMoveLocation

                        If _actionMode = SdoActionModes.折線 OrElse _actionMode = SdoActionModes.単線 Then
                            .RightAngleActionMode = Me.Root.RightAngleActionMode
                        Else
                            .RightAngleActionMode = False
                        End If

                        .NormalPointSearch = True
                        .GridLineSearch = True
                        .FunctionPointSearch = True
                        .RightAngleNearConnectPointSearch = True
                        .FunctionPointType = SdoFunctionPointTypes.ConnectPoint
                        ' Snap settings come from Root when present and are otherwise left as
                        ' Nothing.
                        .AllowSnaps = If(Me.Root IsNot Nothing, Me.Root.AllowSnaps, Nothing)
                    End With
                    ' SearchPoint writes its result into the event args' SearchFoundPointDatas, so
                    ' ShapePointSearching handlers see, and may change or cancel, the found point
                    ' before it is used.
                    e_pointSearching = New SdoPointSearchingEventArgs(e, _actionMouseMoveLocation, searchPointDatas, False)
                    If ActionSearchPointEnabled Then
                        SearchPoint(searchPointDatas, e_pointSearching.SearchFoundPointDatas, True)
                        OnShapePointSearching(e_pointSearching)
                    End If
                    ' A cancelled search skips the snap mark, the point update and the preview for
                    ' this move.
                    If Not e_pointSearching.Cancel Then
                        DrawSearchPointSnapMark(searchPointDatas, e_pointSearching.SearchFoundPointDatas)
                        ' The snapped point replaces the raw pointer position, so both the preview
                        ' and the next click use snapped coordinates.
                        _actionMouseMoveLocation = e_pointSearching.SearchFoundPointDatas.FoundPoint
                        If e_pointSearching.SearchFoundPointDatas.FunctionPointStatus AndAlso e_pointSearching.SearchFoundPointDatas.Shape IsNot Nothing Then
                            ' Records the shape key and function point index under the pointer, so
                            ' a line tip can be connected to it.
                            _actionMouseMovedFunctionPointFoundInfo = New SdoLineTipConnectionInfo(e_pointSearching.SearchFoundPointDatas.Shape.Key, e_pointSearching.SearchFoundPointDatas.FunctionPointIndex)
                        End If

                        'Circleの場合半径セット
                        If _activeActionShape IsNot Nothing Then
                            Select Case ActionMode
                                ' The circle radius is the Euclidean distance from the down point
                                ' to the snapped move point. Example: down at (0,0) and move at
                                ' (3,4) give radius 5.
                                Case SdoActionModes.円
                                    Dim dx As Double = _actionMouseMoveLocation.X - _actionMouseDownLocation.X
                                    Dim dy As Double = _actionMouseMoveLocation.Y - _actionMouseDownLocation.Y
                                    _activeActionShape.Radius = Math.Sqrt(Math.Pow(dx, 2) + Math.Pow(dy, 2))
                            End Select
                        End If

                        'Shape描画
                        DrawActionShape()
                        'レイヤーを上書き、表示
                        RefreshWindowSurface()
                    End If
                ' For the polyline-style modes the clamp depends only on RightAngleActionMode, is
                ' measured from _actionMouseDownLocation, and applies to all three modes.
                Case SdoActionModes.ポリライン, SdoActionModes.スプライン, SdoActionModes.直角ポリライン
                    Dim rightAngleActionMode As Boolean = Me.Root.RightAngleActionMode
                    If _activeActionShape IsNot Nothing Then
                        '直角ハンドルモードになっている場合はハンドルを吸着
                        If rightAngleActionMode Then
                            If Math.Abs(_actionMouseMoveLocation.X - _actionMouseDownLocation.X) >= Math.Abs(_actionMouseMoveLocation.Y - _actionMouseDownLocation.Y) Then
                                _actionMouseMoveLocation.Y = _actionMouseDownLocation.Y
                            Else
                                _actionMouseMoveLocation.X = _actionMouseDownLocation.X
                            End If
                        End If
                    End If

                    'オブジェクト塗りつぶしキャンセル後一番下のレイヤーに書く
                    ClearWindowSurface()

                    'ポイント検索
                    Dim searchPointDatas As New SdoSearchPointDatas
                    Dim e_pointSearching As SdoPointSearchingEventArgs
                    With searchPointDatas
                        .SearchPrevPoint = _actionMouseDownLocation
                        .SearchPrevPointFlag = (_activeActionShape IsNot Nothing)
                        .SearchPoint = _actionMouseMoveLocation
                        .RightAngleActionMode = rightAngleActionMode
                        .NormalPointSearch = True
                        .GridLineSearch = True
                        .FunctionPointSearch = True
                        .RightAngleNearConnectPointSearch = True
                        .FunctionPointType = SdoFunctionPointTypes.ConnectPoint
                        .AllowSnaps = If(Me.Root IsNot Nothing, Me.Root.AllowSnaps, Nothing)
                    End With
                    e_pointSearching = New SdoPointSearchingEventArgs(e, _actionMouseMoveLocation, searchPointDatas, False)
                    If ActionSearchPointEnabled Then
                        SearchPoint(searchPointDatas, e_pointSearching.SearchFoundPointDatas, True)
                        OnShapePointSearching(e_pointSearching)
                    End If
                    If Not e_pointSearching.Cancel Then
                        'ポリゴンの最初のポイントを指したらスナップする
                        If e_pointSearching.SearchFoundPointDatas.SnapType = SdoSnapTypes.None Then
                            If _activeActionShape IsNot Nothing Then
                                If _activeActionShape.Vertexes.Count >= 3 Then
                                    ' Starts as a zero-size region at the search point. Except for
                                    ' 直角ポリライン, it is widened on each side by the hit-test margin
                                    ' converted from pixels to world units per axis. For 直角ポリライン
                                    ' only an exact hit on vertex 0 snaps.
                                    Dim checkSnapRegion As New SdoRectRegion(searchPointDatas.SearchPoint, searchPointDatas.SearchPoint)
                                    If _actionMode <> SdoActionModes.直角ポリライン Then
                                        Dim hitTestXMargin As Double = ScreenDevice.GetWorldWidth(SdoConstants.HitTestTipPointMarginPixel)
                                        Dim hitTestYMargin As Double = ScreenDevice.GetWorldHeight(SdoConstants.HitTestTipPointMarginPixel)
                                        checkSnapRegion.X1 -= hitTestXMargin
                                        checkSnapRegion.X2 += hitTestXMargin
                                        checkSnapRegion.Y1 -= hitTestYMargin
                                        checkSnapRegion.Y2 += hitTestYMargin
                                    End If

                                    ' FoundPoint and SnapType are both set, so the snap mark drawn
                                    ' next shows the closing snap.
                                    If checkSnapRegion.InPoint(_activeActionShape.Vertexes.Item(0)) Then
                                        e_pointSearching.SearchFoundPointDatas.FoundPoint = _activeActionShape.Vertexes.Item(0)
                                        e_pointSearching.SearchFoundPointDatas.SnapType = SdoSnapTypes.端点
                                    End If
                                End If
                            End If
                        End If
                        DrawSearchPointSnapMark(searchPointDatas, e_pointSearching.SearchFoundPointDatas)
                        _actionMouseMoveLocation = e_pointSearching.SearchFoundPointDatas.FoundPoint
                        If e_pointSearching.SearchFoundPointDatas.FunctionPointStatus AndAlso e_pointSearching.SearchFoundPointDatas.Shape IsNot Nothing Then
                            _actionMouseMovedFunctionPointFoundInfo = New SdoLineTipConnectionInfo(e_pointSearching.SearchFoundPointDatas.Shape.Key, e_pointSearching.SearchFoundPointDatas.FunctionPointIndex)
                        End If

                        'Shape描画
                        DrawActionShape()
                        'レイヤーを上書き、表示
                        RefreshWindowSurface()
                    End If

                Case SdoActionModes.接続ポイント, SdoActionModes.所在ポイント
                    ' Point-placement modes act only when the selection reports IsParentShapeOne.
                    ' No preview shape is drawn here, only the snap mark.
                    If Me._selection.IsParentShapeOne() Then
                        'オブジェクト塗りつぶしキャンセル後一番下のレイヤーに書く
                        ClearWindowSurface()

                        'ポイント検索
                        Dim searchPointDatas As New SdoSearchPointDatas
                        Dim e_pointSearching As SdoPointSearchingEventArgs
                        With searchPointDatas
                            .SearchPrevPoint = _actionMouseDownLocation
                            ' There is no previous point and no right-angle search here; the
                            ' function point type follows the mode.
                            .SearchPrevPointFlag = False
                            .SearchPoint = _actionMouseMoveLocation
                            .RightAngleActionMode = False
                            .NormalPointSearch = True
                            .GridLineSearch = True
                            .FunctionPointSearch = True
                            .RightAngleNearConnectPointSearch = True
                            If _actionMode = SdoActionModes.接続ポイント Then
                                .FunctionPointType = SdoFunctionPointTypes.ConnectPoint
                            Else
                                .FunctionPointType = SdoFunctionPointTypes.LocationPoint
                            End If
                            .AllowSnaps = If(Me.Root IsNot Nothing, Me.Root.AllowSnaps, Nothing)
                        End With
                        e_pointSearching = New SdoPointSearchingEventArgs(e, _actionMouseMoveLocation, searchPointDatas, False)
                        If ActionSearchPointEnabled Then
                            SearchPoint(searchPointDatas, e_pointSearching.SearchFoundPointDatas, True)
                            OnShapePointSearching(e_pointSearching)
                        End If
                        If Not e_pointSearching.Cancel Then
                            DrawSearchPointSnapMark(searchPointDatas, e_pointSearching.SearchFoundPointDatas)
                            _actionMouseMoveLocation = e_pointSearching.SearchFoundPointDatas.FoundPoint

                            'レイヤーを上書き、表示
                            RefreshWindowSurface()
                        End If
                    End If
                ' Sync-point and paste modes skip the snap search and only redraw the moving paste
                ' shapes between clear and refresh.
                Case SdoActionModes.図面間表示位置同期点, SdoActionModes.貼り付け
                    'オブジェクト塗りつぶしキャンセル後一番下のレイヤーに書く
                    ClearWindowSurface()

                    'Shape移動描画
                    DrawMovingPasteShapes()
                    'レイヤーを上書き、表示
                    RefreshWindowSurface()
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Draws the preview for the current mode on the action device, from the down point and the
    ''' snapped move point. dx and dy are used only by the default case, where the shape draws its
    ''' own handle drag.
    ''' </summary>
    Private Sub DrawActionShape()
        Dim device As SdoDevice = _mouseActionDrawArgs.Device
        Dim dx As Double = _actionMouseMoveLocation.X - _actionMouseDownLocation.X
        Dim dy As Double = _actionMouseMoveLocation.Y - _actionMouseDownLocation.Y

        ' In measure mode, with a shape in progress the line runs from its first vertex to the
        ' pointer. Otherwise, if _activeActionShapes has an entry, its first shape's vertices 0
        ' and 1 are drawn.
        If ActionMode = SdoActionModes.計測 Then
            If _activeActionShape IsNot Nothing Then
                DrawActionMeasureLine(_activeActionShape.Vertexes.Item(0), _actionMouseMoveLocation)
            Else
                If _activeActionShapes.Count <> 0 Then
                    DrawActionMeasureLine(_activeActionShapes.First.Vertexes.Item(0), _activeActionShapes.First.Vertexes.Item(1))
                End If
            End If
        Else
            If _activeActionShape IsNot Nothing Then
                Select Case ActionMode
                    Case SdoActionModes.円弧
                        With _activeActionShape
                            Dim pen As Pen = _mouseActionDrawArgs.DrawPen
                            ' With the 中心点 handle the preview is an arc through vertex 0, vertex 1
                            ' and the pointer. GetCircleData fits the circle and writes its centre
                            ' and radius into newc and r; when it returns False nothing is drawn.
                            If _mouseDownShapeEditHandle.HandleType = SdoShapeEditHandleTypes.中心点 Then
                                Dim c As SdoPoint = .Vertexes.Item(0)
                                Dim m As SdoPoint = .Vertexes.Item(1)
                                Dim p As SdoPoint = _mouseMoveLocation
                                Dim newc As SdoPoint = New SdoPoint
                                Dim r As Double = 0
                                If SdoTools.GetCircleData(c, p, m, newc, r) Then
                                    '描画した円弧が時計回りか反時計回りかを判断する
                                    Dim pts As SdoPointCollection = Nothing
                                    ' The CCW test of c, m, p decides the order in which the two
                                    ' end vertices are passed. Swapping them reverses which way
                                    ' round the circle the arc points are generated, so the
                                    ' preview follows the turn of the three points.
                                    If SdoTools.CCW(c, m, p) = 1 Then
                                        pts = SdoTools.CreateArcPoints(newc, r, m, c, .CircleDivMinCount, .CircleDivMaxLineLength)
                                    Else
                                        pts = SdoTools.CreateArcPoints(newc, r, c, m, .CircleDivMinCount, .CircleDivMaxLineLength)
                                    End If
                                    ' A failing draw call is swallowed so one bad preview frame
                                    ' does not break mouse handling.
                                    Try
                                        device.DrawLines(pen, pts)
                                    Catch
                                    End Try
                                End If
                            Else
                                ' Other handles show only a line from the shape centre to the
                                ' pointer.
                                Try
                                    device.DrawLine(pen, .Center, _actionMouseMoveLocation)
                                Catch
                                End Try
                            End If
                        End With
                    Case SdoActionModes.円弧2
                        Dim pen As Pen = _mouseActionDrawArgs.DrawPen
                        With _activeActionShape
                            ' With the 終点 handle, vertex 1 is the centre and vertex 0 the start
                            ' point. sa and ea are the radian angles of the start point and the
                            ' pointer seen from the centre.
                            If _mouseDownShapeEditHandle.HandleType = SdoShapeEditHandleTypes.終点 Then
                                Dim center As SdoPoint = .Vertexes.Item(1)
                                Dim fp As SdoPoint = .Vertexes.Item(0)
                                Dim r As Double = SdoTools.GetPointDistance(center, fp)
                                Dim sa As Double = SdoTools.GetLineAngle(center, fp)
                                Dim ea As Double = SdoTools.GetLineAngle(center, _actionMouseMoveLocation)

                                '回転方向の取得（ヒステリシス処理付き）
                                Dim bIsRightRotation As Boolean = False
                                ' 0.39269908169872414 is π/8, or 22.5 degrees. The flag is set
                                ' when the pointer angle lies within ±π/8 of the start angle. When
                                ' sa − π/8 is not positive, the band crosses 0 and is checked as
                                ' two ranges around 2π. Example: for sa = 0.2 the lower bound
                                ' wraps to about 6.09, so ea = 6.2 counts.
                                If sa - 0.39269908169872414 > 0 Then
                                    If sa - 0.39269908169872414 <= ea AndAlso ea <= sa + 0.39269908169872414 Then bIsRightRotation = True
                                Else
                                    Dim DeltaAngle As Double = SdoMath.RepairRadians(sa - 0.39269908169872414)
                                    If (DeltaAngle <= ea AndAlso ea <= 6.283185307179586) OrElse (0 <= ea AndAlso ea <= sa + 0.39269908169872414) Then bIsRightRotation = True
                                End If

                                ' The stored direction is re-evaluated only while the pointer is
                                ' inside that band near the start angle. Elsewhere
                                ' DrawArc2_isRightRotation keeps its last value, so the arc does
                                ' not flip when the pointer sweeps round the far side.
                                If bIsRightRotation = True Then
                                    'true判定は時計回り
                                    '前回の状態を維持（現状の仕様：急激な変化はしない）
                                    '前の角度と現在の角度を計算
                                    Dim isRightRotation As Boolean = DrawArc2_isRightRotation
                                    ' Rotating both points by −sa about the centre lays the start
                                    ' ray on angle 0. The sign of the Y difference then tells
                                    ' which side of that ray the pointer is on.
                                    Dim pSA As SdoPoint = fp.ToRotation(center, -sa)
                                    Dim pEA As SdoPoint = _actionMouseMoveLocation.ToRotation(center, -sa)

                                    If pSA.Y >= pEA.Y Then
                                        isRightRotation = True
                                    Else
                                        isRightRotation = False
                                    End If
                                    DrawArc2_isRightRotation = isRightRotation
                                End If


                                ' When the flag is set the two angles are swapped, so
                                ' CreateArcPoints always sweeps from sa to ea.
                                If DrawArc2_isRightRotation = True Then
                                    Dim tmp As Double = sa
                                    sa = ea
                                    ea = tmp
                                End If

                                '移動後の角度を継続的に取得
                                Dim Angle_all As Double = 0
                                ' The sweep in degrees is taken after rounding each angle to 0.1.
                                ' It is ea − sa when sa < ea, and otherwise wraps through 0 as
                                ' (360 − sa) + ea. Example: sa = 350 and ea = 20 give 10 + 20 =
                                ' 30.
                                If sa < ea Then
                                    Dim ckSa As Double = Math.Round(SdoMath.Degrees(sa), 1)
                                    Dim ckEa As Double = Math.Round(SdoMath.Degrees(ea), 1)
                                    Angle_all = SdoTools.RoundAngleDegrees(ckEa - ckSa)
                                Else
                                    Dim ckRest As Double = Math.Round(SdoMath.Degrees(6.283185307179586 - sa), 1)
                                    Dim ckEa As Double = Math.Round(SdoMath.Degrees(ea), 1)
                                    Angle_all = SdoTools.RoundAngleDegrees(ckRest + ckEa)
                                End If
                                Dim pts As SdoPointCollection = SdoTools.CreateArcPoints(center, r, sa, ea, .CircleDivMinCount, .CircleDivMaxLineLength)
                                Try
                                    device.DrawLines(pen, pts)
                                    device.DrawLine(pen, .Center, _actionMouseMoveLocation)


                                    ' One decimal place, for example "30.0°".
                                    Dim s As String = $"{Angle_all.ToString("F" & 1.ToString)}°"
                                    Dim sz As SizeF = device.MeasureString(s, Me.OwnerContainer.Font)

                                    ' The reference point is shifted by half the text size in
                                    ' world units. The label is then placed just outside the arc
                                    ' at radius r plus half the text width. Because of the swap
                                    ' above, the chosen angle, sa or ea, is in both cases the
                                    ' pointer's angle.
                                    Dim fpCenter As SdoPoint = center.ToOffset(-device.GetWorldWidth(sz.Width / 2), device.GetWorldWidth(sz.Height / 2))
                                    Dim labelPoint As SdoPoint = SdoTools.GetCircleOnPoint(fpCenter, r + device.GetWorldWidth(sz.Width / 2), If(DrawArc2_isRightRotation = True, sa, ea))
                                    device.DrawString(s, Me.OwnerContainer.Font, pen.Brush, labelPoint)
                                Catch
                                End Try
                            Else
                                ' Other handles show only the radius line from the centre to the
                                ' pointer.
                                Try
                                    device.DrawLine(pen, .Center, _actionMouseMoveLocation)
                                Catch
                                End Try
                            End If
                        End With
                    ' Committed segments join consecutive vertices, and a final rubber-band
                    ' segment runs from the last vertex to the pointer.
                    Case SdoActionModes.ポリライン
                        'ポリラインの線を描く
                        Dim pen As Pen = _mouseActionDrawArgs.DrawPen
                        With _activeActionShape.Vertexes
                            For i As Integer = 0 To .Count - 2
                                device.DrawLine(pen, .Item(i), .Item(i + 1))
                            Next
                            device.DrawLine(pen, .Item(.Count - 1), _actionMouseMoveLocation)
                        End With
                    Case SdoActionModes.直角ポリライン
                        ' The classic draw mode previews exactly like a plain polyline, with a
                        ' straight last segment.
                        If IsClassicSdoRightAnglePolylineShapeDrawMode Then

                            Dim pen As Pen = _mouseActionDrawArgs.DrawPen
                            With _activeActionShape.Vertexes
                                For i As Integer = 0 To .Count - 2
                                    device.DrawLine(pen, .Item(i), .Item(i + 1))
                                Next
                                device.DrawLine(pen, .Item(.Count - 1), _actionMouseMoveLocation)
                            End With
                        Else

                            Dim pen As Pen = _mouseActionDrawArgs.DrawPen
                            With _activeActionShape.Vertexes
                                '確定済みの線分の描画
                                For i As Integer = 0 To .Count - 2
                                    device.DrawLine(pen, .Item(i), .Item(i + 1))
                                Next

                                'デフォルトの境界座標を新パターンに入れる
                                Dim pt As SdoPoint = .Item(.Count - 1)
                                Dim pt_middle As SdoPoint = _actionMouseMoveLocation 'カーソル移動先
                                Dim tpMid As New SdoPoint((pt.X + pt_middle.X) / 2, (pt.Y + pt_middle.Y) / 2)
                                Dim d1 As SdoPoint = tpMid
                                Dim d2 As SdoPoint = tpMid


                                ' The distance is measured in device units. Within 32 of the last
                                ' vertex the mode is reset to None, so the bend direction is
                                ' chosen again from the angle below. Further out, the mode chosen
                                ' earlier stays, because the field persists between moves.
                                Dim minRadiant As Integer = device.GetDeviceWidth(SdoTools.GetPointDistance(pt, pt_middle))
                                '点同士の距離が近い時に変換モードを無しに
                                If minRadiant <= 32 Then
                                    _rightAnglePolylineDrawModes = SdoRightAnglePolylineShape.DrawModes.None
                                End If
                                If _rightAnglePolylineDrawModes = SdoRightAnglePolylineShape.DrawModes.None Then
                                    Dim degrees As Double = SdoMath.Degrees(SdoTools.GetLineAngle(pt, pt_middle))
                                    ' A mostly vertical leg, 45 up to 135 or 225 up to 315
                                    ' degrees, gets YType; anything else gets XType. Example: 90
                                    ' degrees gives YType and 10 degrees gives XType.
                                    If (degrees >= 45 AndAlso degrees < 135) OrElse (degrees >= 225 AndAlso degrees < 315) Then
                                        '上下
                                        _rightAnglePolylineDrawModes = SdoRightAnglePolylineShape.DrawModes.YType
                                    Else
                                        '左右
                                        _rightAnglePolylineDrawModes = SdoRightAnglePolylineShape.DrawModes.XType
                                    End If
                                End If

                                ' For XType, d1 = (mid.X, pt.Y) and d2 = (mid.X, pointer.Y), which
                                ' gives horizontal, vertical, horizontal. For YType the roles of X
                                ' and Y swap. Example: pt (0,0) and pointer (100,40) with XType
                                ' give d1 (50,0) and d2 (50,40).
                                If _rightAnglePolylineDrawModes = SdoRightAnglePolylineShape.DrawModes.XType Then
                                    'X先にドローする
                                    d1.Y = pt.Y
                                    d2.Y = pt_middle.Y
                                Else
                                    'Y先にドローする
                                    d1.X = pt.X
                                    d2.X = pt_middle.X
                                End If

                                ' d1 equals d2 when the middle piece has zero length, for example
                                ' XType with the pointer at the same Y as pt; then a single
                                ' straight line is drawn.
                                If d1.Identical(d2) Then
                                    '1ラインにしか見えない
                                    device.DrawLine(pen, pt, pt_middle)
                                Else
                                    '第一部の描画
                                    device.DrawLine(pen, pt, d1)
                                    '第二部の描画
                                    device.DrawLine(pen, d1, d2)
                                    '第三部の描画
                                    device.DrawLine(pen, d2, pt_middle)
                                End If
                            End With

                        End If
                    ' With one vertex the preview is a straight line to the pointer. With more,
                    ' nothing is drawn while the pointer sits exactly on the last vertex.
                    Case SdoActionModes.スプライン
                        'Splineの線を描く
                        Dim pen As Pen = _mouseActionDrawArgs.DrawPen
                        Dim vtxCount As Integer = _activeActionShape.Vertexes.Count
                        If vtxCount > 1 Then

                            If Not _activeActionShape.Vertexes.Item(vtxCount - 1).Identical(_actionMouseMoveLocation) Then
                                With _activeActionShape
                                    '既に描かれてWorkDatasに保持しているポイントを描画する
                                    For i As Integer = 1 To _activeActionShape.WorkDatas.Count - 100 - 1
                                        device.DrawLine(pen, _activeActionShape.WorkDatas.Item(i - 1), _activeActionShape.WorkDatas.Item(i))
                                    Next

                                    ' Control points for the tail of the curve. There are 5 slots
                                    ' when only two vertices exist and 6 once there are three or
                                    ' more. bps(0) is the vertex before the window, or a copy of
                                    ' bps(1); then come the last two or three vertices, the
                                    ' pointer, and the pointer repeated. Duplicating the end
                                    ' points gives the first and last pieces a control point on
                                    ' each side.
                                    Dim bps(4) As SdoPoint
                                    Dim bpsStartIdx As Integer = 1
                                    If vtxCount > 2 Then
                                        ReDim bps(5)
                                        bps(bpsStartIdx) = .Vertexes.Item(vtxCount - 3)
                                        bpsStartIdx += 1
                                    End If
                                    bps(bpsStartIdx) = .Vertexes.Item(vtxCount - 2)
                                    bps(bpsStartIdx + 1) = .Vertexes.Item(vtxCount - 1)
                                    bps(bpsStartIdx + 2).X = _actionMouseMoveLocation.X
                                    bps(bpsStartIdx + 2).Y = _actionMouseMoveLocation.Y
                                    If vtxCount > 3 Then
                                        bps(0) = .Vertexes.Item(vtxCount - 4)
                                    Else
                                        bps(0) = bps(1)
                                    End If
                                    bps(bpsStartIdx + 3) = bps(bpsStartIdx + 2)

                                    ' Each run of four consecutive control points is converted by
                                    ' GetBezierCvt into one Bezier piece, so there are length − 3
                                    ' pieces. Example: two vertices give 2 pieces, v0 to v1 and v1
                                    ' to the pointer.
                                    For i As Integer = 1 To bps.Length - 1 - 2
                                        Dim b4 As SdoPoint4 = SdoTools.GetBezierCvt(bps(i - 1), bps(i), bps(i + 1), bps(i + 2))
                                        Dim s As New SdoPoint(b4.X1, b4.Y1)
                                        ' Each piece is sampled at t = 1/25 through 25/25 and
                                        ' drawn as 25 chords, starting from the piece's first
                                        ' point.
                                        For t As Integer = 1 To Int(25.0) '線分の数
                                            Dim g As SdoPoint = SdoTools.GetBezierData(b4, t / 25)
                                            device.DrawLine(pen, s, g)
                                            s = g
                                        Next
                                    Next
                                End With
                            End If
                        Else
                            device.DrawLine(pen, _activeActionShape.Vertexes.Item(0), _actionMouseMoveLocation)
                        End If
                    ' Lines, rectangles, circles and similar shapes draw their own drag preview,
                    ' using the offset from the down point to the snapped move point.
                    Case Else
                        'マウス移動しているハンドルの種類にあった形の描画処理
                        _activeActionShape.DrawEditHandleMoving(_mouseActionDrawArgs, _mouseDownShapeEditHandle, dx, dy)
                End Select
            End If
        End If

    End Sub

    ''' <summary>
    ''' Draws in device pixels straight onto device.Graph: a 3-pixel blue line between the two
    ''' points, with a thin tick across each end. Both pens are created and disposed here.
    ''' </summary>
    Private Sub DrawActionMeasureLine(startPoint As SdoPoint, endPoint As SdoPoint)
        'マウス状態オブジェクトから描画作業用オブジェクトを取得
        Dim device As SdoDevice = _mouseActionDrawArgs.Device
        '計測用ライン表示
        Dim measurePen As New Pen(Color.Blue, 3)
        '終端座標表示ペン
        Dim ctPen As New Pen(Color.Blue, 1)
        Dim halfPI As Double = SdoMath.Radians(90)
        Dim s_pt As System.Drawing.Point = device.GetDevicePoint(startPoint)
        Dim e_pt As System.Drawing.Point = device.GetDevicePoint(endPoint)
        ' The angle is taken from device points, so the ticks are perpendicular on screen.
        Dim angle As Double = SdoTools.GetLineAngle(New SdoPoint(s_pt), New SdoPoint(e_pt))
        ' Points 16 pixels to the right of each end, rotated by the line angle ± 90 degrees about
        ' that end, give the two ends of a 32-pixel tick. Example: for a horizontal line they land
        ' 16 pixels above and below the end.
        Dim s_st_pt As New SdoPoint(s_pt.X + 16.0F, s_pt.Y)
        Dim e_st_pt As New SdoPoint(e_pt.X + 16.0F, e_pt.Y)

        '始端終端座標表示の傾き座標
        Dim s_ct_pts(1) As Point
        s_ct_pts(0) = SdoTools.GetRotationPoint(s_st_pt, New SdoPoint(s_pt), angle + halfPI).ToPoint()
        s_ct_pts(1) = SdoTools.GetRotationPoint(s_st_pt, New SdoPoint(s_pt), angle - halfPI).ToPoint()
        Dim e_ct_pts(1) As Point
        e_ct_pts(0) = SdoTools.GetRotationPoint(e_st_pt, New SdoPoint(e_pt), angle + halfPI).ToPoint()
        e_ct_pts(1) = SdoTools.GetRotationPoint(e_st_pt, New SdoPoint(e_pt), angle - halfPI).ToPoint()

        ' The ticks are drawn first, so the measure line is painted over them.
        device.Graph.DrawLine(ctPen, s_ct_pts(0), s_ct_pts(1))
        device.Graph.DrawLine(ctPen, e_ct_pts(0), e_ct_pts(1))

        device.Graph.DrawLine(measurePen, s_pt, e_pt)

        measurePen.Dispose()
        ctPen.Dispose()
    End Sub


    ''' <summary>
    ''' Runs only while a pressed shape has a function point selected. It does the same snap search
    ''' as the point modes, with no previous point, and marks the snapped location with a filled
    ''' square.
    ''' </summary>
    Private Sub ActionMouseMovePoint(e As MouseEventArgs)
        If _mouseDownShape IsNot Nothing Then
            ' A negative index means no function point was hit, and nothing happens.
            If Not _mouseDownShapeFunctionPointIndex < 0 Then
                'マウス状態オブジェクトから描画作業用オブジェクトを取得
                Dim device As SdoDevice = _mouseActionDrawArgs.Device

                'オブジェクト塗りつぶしキャンセル後一番下のレイヤーに書く
                ClearWindowSurface()

                'ポイント検索
                Dim searchPointDatas As New SdoSearchPointDatas
                Dim e_pointSearching As SdoPointSearchingEventArgs
                With searchPointDatas
                    .SearchPrevPoint = _actionMouseDownLocation
                    .SearchPrevPointFlag = False
                    .SearchPoint = _actionMouseMoveLocation
                    .RightAngleActionMode = False
                    .NormalPointSearch = True
                    .GridLineSearch = True
                    .FunctionPointSearch = True
                    .RightAngleNearConnectPointSearch = True
                    ' Only 接続ポイント searches connect points; every other mode searches location
                    ' points.
                    If _actionMode = SdoActionModes.接続ポイント Then
                        .FunctionPointType = SdoFunctionPointTypes.ConnectPoint
                    Else
                        .FunctionPointType = SdoFunctionPointTypes.LocationPoint
                    End If
                    .AllowSnaps = If(Me.Root IsNot Nothing, Me.Root.AllowSnaps, Nothing)
                End With
                e_pointSearching = New SdoPointSearchingEventArgs(e, _actionMouseMoveLocation, searchPointDatas, False)

                '各Shapeからのポイント検索実行
                If ActionSearchPointEnabled Then
                    SearchPoint(searchPointDatas, e_pointSearching.SearchFoundPointDatas, True)
                    'ユーザーイベント呼び出し
                    OnShapePointSearching(e_pointSearching)
                End If

                If Not e_pointSearching.Cancel Then
                    Me.DrawSearchPointSnapMark(searchPointDatas, e_pointSearching.SearchFoundPointDatas)
                    _actionMouseMoveLocation = e_pointSearching.SearchFoundPointDatas.FoundPoint

                    Dim brs As Brush = _mouseActionDrawArgs.FitConnectPointBrush
                    ' The square is centred on the snapped pixel and has side 2 × half + 1.
                    ' Example: a half size of 3 gives a 7 by 7 square starting 3 pixels up and
                    ' left.
                    Dim pt As System.Drawing.Point = _backDevice.GetDevicePoint(_actionMouseMoveLocation)

                    device.Graph.FillRectangle(brs, pt.X - SdoConstants.ShapeConnectPointHarfPixel, pt.Y - SdoConstants.ShapeConnectPointHarfPixel, SdoConstants.ShapeConnectPointHarfPixel * 2 + 1, SdoConstants.ShapeConnectPointHarfPixel * 2 + 1)

                    'レイヤーを上書き、表示
                    RefreshWindowSurface()
                End If
            End If
        End If


    End Sub


End Class
