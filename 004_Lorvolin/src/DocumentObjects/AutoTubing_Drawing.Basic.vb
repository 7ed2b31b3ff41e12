' Generates the refrigerant tubing drawing for the current floor. It lays polyline tubes from each
' outdoor and indoor unit pin to horizontal collector rows, joins those rows to a vertical trunk
' at a computed X, links a riser found on the floor to that trunk, and can add solenoid valves and
' reducer images. One of three layouts is chosen up front: outdoor units beside the indoor block,
' outdoor units overlapping it horizontally, or no outdoor units on the floor. A SortedList keyed
' by row Y, holding one X per row, fills up as branches are drawn, then drives the row and trunk
' tubes, and its final contents and the trunk X go to CreateRizerNextFloor. Every tube follows the
' same order: add to _ts.Tubes, set its floor, create a polyline tagged with the tube, initialize
' it as 冷媒配管, add vertices, assign the shape, then refresh the length and the polyline.
Imports Belnedex.DocumentObjects
Imports Belnedex.CalculationObjects
Imports System.Math

Imports Belnedex
Imports Belnedex.Text
Imports Belnedex.DrawingObjects

Namespace DocumentObjects
    Partial Public Class AutoTubing_Drawing
        Inherits AutoTubing

        ''' <summary>
        ''' Reads _currentFloor, _currentPage, the range rectangles and the destination coordinates
        ''' without assigning any of them, so they have to hold this floor's values when the method
        ''' runs. The three layout branches below share the locals declared here.
        ''' </summary>
        Protected Overrides Sub BasicAutoTubing()
            ' Reused as the row index by every loop over sl, and at the end-row choice in the
            ' overlapping layout.
            Dim i As Integer = 0
            Dim p As SdoPoint
            Dim tube As Tube
            Dim pl As SdoPolylineShape
            ' Collector rows: the key is a row Y and the value is the X of the branch end that the
            ' row's horizontal tube starts from. SortedList keeps keys ascending, so Keys(0) is
            ' the lowest Y and Keys(Count - 1) the highest. The trunk, connector and riser code
            ' all rely on that.
            Dim sl As New SortedList(Of Double, Double)
            ' Y of the outdoor row, set to _ouRangeRect.Bottom inside the outdoor loops. It stays
            ' 0 when no outdoor unit on this floor is drawn, and the later tests still compare
            ' against it.
            Dim ouToY As Double = 0
            ' X of the vertical trunk that the rows run to. Each layout overwrites it, and its
            ' last value is passed to CreateRizerNextFloor.
            Dim riserX As Double = 0

            '冷媒配管作成時にライザーの位置が必要なのでライザーオブジェクトを取得。
            Dim riser As Riser = Nothing
            ' When several risers share the floor, the last one in _ts.Risers is kept, because the
            ' loop does not exit on the first match.
            For Each r As Riser In _ts.Risers
                If r.Floor Is _currentFloor Then
                    riser = r
                End If
            Next

            ' Branch for floors holding outdoor units. The Else branch further down handles a
            ' floor with indoor units only.
            If _IsOutdoorUnitOnCurrentFloor = True Then
                ' True when the two ranges do not overlap horizontally. For example, an outdoor
                ' range of 8000..10000 and an indoor range of 0..6000 gives Left 8000 >= Right
                ' 6000. Edges that merely touch also count as separate.
                If _ouRangeRect.Left >= _iuRangeRect.Right Or _ouRangeRect.Right <= _iuRangeRect.Left Then
                    ' Set when the outdoor side lies left of the indoor side. It decides which way
                    ' outdoor branches are shifted and which extreme X each row keeps.
                    Dim isLeft As Boolean = False
                    Dim existIU As Boolean = False
                    ' Trunk X used as-is when no indoor unit is on this floor, since the edge
                    ' choice below is then skipped.
                    riserX = _ouDestX
                    Dim usedX As New List(Of Double)


                    ' Only checks whether this floor has any indoor unit. The trunk edge chosen
                    ' below needs at least one.
                    For Each iu As IndoorUnit In _ts.IndoorUnits
                        If iu.Floor Is _currentFloor Then
                            existIU = True
                            Exit For
                        End If
                    Next

                    If existIU = True Then
                        ' Compares the centres of the two ranges. With an outdoor centre of 9000
                        ' and an indoor centre of 3000, the outdoor side is to the right, so the
                        ' trunk runs along the indoor range's right edge, 6000. Otherwise it takes
                        ' the left edge and isLeft is set.
                        If (_ouRangeRect.Left + _ouRangeRect.Right) / 2 > (_iuRangeRect.Left + _iuRangeRect.Right) / 2 Then
                            isLeft = False
                            riserX = _iuRangeRect.Right
                        Else
                            isLeft = True
                            riserX = _iuRangeRect.Left
                        End If
                    End If
                    ' If the trunk X falls inside the riser's range, it moves to 300 beside the
                    ' riser pin on the side where it already lay. With riserX 5000, a pin X of
                    ' 5100 gives 4800 and a pin X of 4900 gives 5200. A pin X equal to riserX
                    ' sends it to the left.
                    If riser IsNot Nothing AndAlso _riserRangeRect.Left <= riserX AndAlso riserX <= _riserRangeRect.Right Then
                        If riser.Shape.Pin.X >= riserX Then
                            riserX = riser.Shape.Pin.X - 300
                        Else
                            riserX = riser.Shape.Pin.X + 300
                        End If
                    End If

                    ' Copies the units into a new list so it can be sorted with compareOu while
                    ' _ts.OutdoorUnits keeps its own order.
                    Dim ouList As New List(Of OutdoorUnit)
                    For Each ou As OutdoorUnit In _ts.OutdoorUnits
                        ouList.Add(ou)
                    Next

                    '機器データX座標順に並べ替え
                    ouList.Sort(AddressOf compareOu)


                    ' Units are processed in sorted order. The order matters because each branch X
                    ' is pushed away from the X values already taken in usedX.
                    For Each ou As OutdoorUnit In ouList
                        If ou.Floor Is _currentFloor Then

                            '冷媒配管(OU)作成
                            tube = _ts.Tubes.Add()
                            tube.Floor = _currentFloor

                            ' Tag links the shape back to its tube. The same pairing through Tag
                            ' is made for every tube, valve and reducer in this method.
                            pl = _currentPage.Shapes.AddPolyline(1)
                            pl.Tag = tube

                            ' Styles the new polyline as 冷媒配管 before any vertex is added. Every
                            ' tube here uses this same order.
                            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)

                            pl.Vertexes.Add(ou.Shape.Pin)

                            '折点は外機上面側に追加する
                            ouToY = _ouRangeRect.Bottom

                            ' Every outdoor branch ends on the same Y, the bottom of the outdoor
                            ' range, so all outdoor units share one row.
                            p = New SdoPoint(ou.Shape.Pin.X, ouToY)

                            'すでに作成されている配管がある場合
                            '同一座標に配管があるかチェック
                            Dim bl As Boolean = True
                            ' Repeats until a full pass finds no clash, because one shift can land
                            ' within 300 of another used X. A clash means strictly less than 300
                            ' either side. With usedX {1000}, a pin at 1100 lies in (700, 1300)
                            ' and moves to 1400. When isLeft is set it moves to 800, still
                            ' clashes, and ends at 500. A pin exactly at 1300 is not moved.
                            Do While bl = True
                                bl = False
                                For Each cd As Double In usedX
                                    If (cd - 300) < p.X AndAlso p.X < (cd + 300) Then
                                        If isLeft = True Then
                                            p.X -= 300.0
                                        Else
                                            p.X += 300.0
                                        End If
                                        bl = True
                                    End If
                                Next
                            Loop

                            ' Recorded so later outdoor branches avoid this X. The indoor loop
                            ' also checks it to find an indoor unit standing exactly in line with
                            ' an outdoor branch.
                            usedX.Add(p.X)

                            ' When the X was shifted, the branch first runs level at the pin's Y
                            ' to the new X and then to the row, forming an L. Without a shift it
                            ' is one straight segment.
                            If p.X <> ou.Shape.Pin.X Then pl.Vertexes.Add(New SdoPoint(p.X, ou.Shape.Pin.Y))

                            pl.Vertexes.Add(p)

                            tube.Shape = pl
                            tube.RefreshLength()
                            pl.Refresh()

                            ' Keeps one X per row. With isLeft the outdoor side lies left of the
                            ' trunk, so the smallest X is kept; otherwise the largest is kept.
                            ' Either way, the row tube drawn later starts at the branch farthest
                            ' from riserX and passes every other branch on that row.
                            If sl.ContainsKey(p.Y) = False Then
                                sl.Add(p.Y, p.X)
                            Else
                                If isLeft = True Then
                                    If p.X < sl(p.Y) Then
                                        sl(p.Y) = p.X
                                    End If
                                Else
                                    If p.X > sl(p.Y) Then
                                        sl(p.Y) = p.X
                                    End If
                                End If

                            End If
                        End If
                    Next

                    Dim iuList As New List(Of IndoorUnit)
                    For Each iu As IndoorUnit In _ts.IndoorUnits
                        iuList.Add(iu)
                    Next

                    '機器データX座標順に並べ替え
                    iuList.Sort(AddressOf compareIu)
                    ' Indoor units are sorted with compareIu and then reversed, so the loop runs
                    ' in the opposite order to compareIu. The same-X check below only looks at
                    ' units earlier in this order.
                    iuList.Reverse()

                    For Each iu As IndoorUnit In iuList
                        If iu.Floor Is _currentFloor Then

                            '室内機ブロックの図面上のサイズ+余白を取得
                            GetBlokRect_Capture(iu.Shape.Pin)

                            '冷媒配管(IU)作成
                            tube = _ts.Tubes.Add()
                            tube.Floor = _currentFloor

                            pl = _currentPage.Shapes.AddPolyline(1)
                            pl.Tag = tube

                            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)

                            pl.Vertexes.Add(iu.Shape.Pin)

                            ' The default branch end is pin Y plus 1000 minus _iuOffsetY. For
                            ' example, pin Y 2000 with offset 0 gives 3000.
                            Dim iuY As Double = iu.Shape.Pin.Y + 1000 - _iuOffsetY
                            Dim existSameIU As Boolean = False

                            ' Scans only units ahead of this one in iuList. If one on this floor
                            ' has exactly the same X and its pin Y is at most the default end,
                            ' this end becomes pin Y + 500 - _iuOffsetY. For example, pin Y 2000
                            ' with a neighbour at 2500 gives 2500 instead of 3000. existSameIU
                            ' then changes how row snapping treats this unit.
                            For Each iu2 As IndoorUnit In iuList
                                If iu Is iu2 Then Exit For
                                If iu2.Floor Is _currentFloor AndAlso iu.Shape.Pin.X = iu2.Shape.Pin.X AndAlso iu2.Shape.Pin.Y <= iuY Then
                                    iuY = iu.Shape.Pin.Y + 500 - _iuOffsetY
                                    existSameIU = True
                                End If
                            Next

                            ' Applies when an outdoor branch X exactly equals this unit's X, iuY
                            ' is at least ouToY, and the unit's pin Y is not above that outdoor
                            ' unit's pin Y. The end is then pulled back to ouToY - 300, so the
                            ' indoor branch does not run into the collinear outdoor branch.
                            For Each ou As OutdoorUnit In _ts.OutdoorUnits
                                If ou.Floor Is _currentFloor AndAlso usedX.Contains(iu.Shape.Pin.X) AndAlso ouToY <= iuY AndAlso iu.Shape.Pin.Y <= ou.Shape.Pin.Y Then
                                    iuY = ouToY - 300
                                    existSameIU = True
                                End If
                            Next

                            ' Snaps the end onto an existing row when it lies in the window from
                            ' the key minus (_putTogetherIndoorUnit - _iuOffsetY) up to, but not
                            ' including, the key plus (1000 - _iuOffsetY). Keys are visited lowest
                            ' first, and each test uses the already adjusted iuY, so one change
                            ' can move it into or out of a later key's window.
                            If sl.Count > 0 Then
                                For i = 0 To sl.Count - 1
                                    If sl.Keys(i) - (_putTogetherIndoorUnit - _iuOffsetY) <= iuY AndAlso iuY < sl.Keys(i) + (1000.0 - _iuOffsetY) Then
                                        If existSameIU = False Then
                                            ' The outdoor row itself is not joined. An end from
                                            ' 300 under to 200 over ouToY drops by 300 instead, so
                                            ' ouToY 4000 with iuY 4100 gives 3800. Any other row
                                            ' whose window holds the end takes it exactly.
                                            If sl.Keys(i) = ouToY Then
                                                If ouToY - 300 <= iuY AndAlso iuY <= ouToY + 200 Then
                                                    iuY -= 300
                                                End If
                                            Else
                                                iuY = sl.Keys(i)
                                            End If
                                        Else
                                            ' A unit whose end was already moved for a same-X
                                            ' neighbour never snaps to a row. It only drops by 200
                                            ' when it lies within 200 of the outdoor row.
                                            If sl.Keys(i) = ouToY Then
                                                If ouToY - 200 <= iuY AndAlso iuY <= ouToY + 200 Then
                                                    iuY -= 200
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If

                            ' With no rows collected yet, an end that lands exactly on any unit's
                            ' pin Y drops by 100, so iuY 3000 becomes 2900. Units on all floors
                            ' are compared, since neither loop filters by floor.
                            Dim j As Boolean = False
                            If sl.Count = 0 Then
                                For Each ciu As IndoorUnit In _ts.IndoorUnits
                                    If iuY = ciu.Shape.Pin.Y Then
                                        j = True
                                        Exit For
                                    End If
                                Next

                                For Each cou As OutdoorUnit In _ts.OutdoorUnits
                                    If iuY = cou.Shape.Pin.Y Then
                                        j = True
                                        Exit For
                                    End If
                                Next
                            End If

                            If j = True Then
                                iuY -= 100
                            End If

                            ' Same X as the pin, so every indoor branch is a single vertical
                            ' segment.
                            p = New SdoPoint(iu.Shape.Pin.X, iuY)

                            pl.Vertexes.Add(p)

                            tube.Shape = pl
                            tube.RefreshLength()
                            pl.Refresh()

                            ' Indoor rows keep the opposite extreme to outdoor rows. With isLeft
                            ' the trunk sits at the indoor range's left edge, so the largest X is
                            ' the farthest and is kept; otherwise the smallest X is kept.
                            If sl.ContainsKey(p.Y) = False Then
                                sl.Add(p.Y, p.X)
                            Else
                                If isLeft = True Then
                                    If p.X > sl(p.Y) Then
                                        sl(p.Y) = p.X
                                    End If
                                Else
                                    If p.X < sl(p.Y) Then
                                        sl(p.Y) = p.X
                                    End If
                                End If
                            End If

                            '3分岐のチェック
                            If _ts.OutdoorUnitDivision.Is3way = True Then
                                ' The valve sits halfway along the vertical branch at the branch
                                ' X. For example, pin Y 2000 and end 3000 put it at Y 2500.
                                Dim sy As Double = (p.Y + iu.Shape.Pin.Y) / 2

                                ' Registered in _ts.SolenoidValves and tied to its image in both
                                ' directions, like each tube and its polyline.
                                Dim valve As SolenoidValve = _ts.SolenoidValves.Add()
                                Dim vb As SdoImageShape = _root.MainWindow.SdoWrapper.SpgAddSdoImageShape(_currentPage.Shapes, _
                                                                                                           New SdoPoint(p.X, sy), _
                                                                                                           "solenoid_valve", _
                                                                                                           ObjectTypeKeys.電磁弁, _
                                                                                                           ReservedLayerKeys.Accessories)

                                valve.Floor = _currentFloor
                                valve.Shape = vb
                                vb.Tag = valve
                            End If
                        End If
                    Next

                    '冷媒配管(IU)作成
                    If sl.Count > 0 Then
                        ' Draws one horizontal tube per row, from the stored extreme X to the
                        ' trunk at riserX, with keys taken in ascending order.
                        For i = 0 To sl.Count - 1
                            tube = _ts.Tubes.Add()
                            tube.Floor = _currentFloor

                            pl = _currentPage.Shapes.AddPolyline(1)
                            pl.Tag = tube

                            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)

                            pl.Vertexes.Add(sl.Values(i), sl.Keys(i))
                            pl.Vertexes.Add(riserX, sl.Keys(i))

                            tube.Shape = pl
                            tube.RefreshLength()
                            pl.Refresh()
                        Next

                        ' The trunk runs only from the lowest row to the highest, so with a single
                        ' row no vertical tube is drawn.
                        If sl.Count > 1 Then
                            tube = _ts.Tubes.Add()
                            tube.Floor = _currentFloor

                            pl = _currentPage.Shapes.AddPolyline(1)
                            pl.Tag = tube

                            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)

                            pl.Vertexes.Add(riserX, sl.Keys(0))
                            pl.Vertexes.Add(riserX, sl.Keys(sl.Count - 1))

                            tube.Shape = pl
                            tube.RefreshLength()
                            pl.Refresh()
                        End If
                    End If
                Else
                    ' Outdoor and indoor ranges overlap horizontally here. Outdoor rows run to
                    ' _ouDestX, and indoor rows get their own trunk at _iuDestX, which is joined
                    ' to the outdoor level further down.
                    riserX = _ouDestX
                    Dim usedX As New List(Of Double)

                    Dim ouList As New List(Of OutdoorUnit)
                    For Each ou As OutdoorUnit In _ts.OutdoorUnits
                        ouList.Add(ou)
                    Next

                    '機器データX座標順に並べ替え
                    ouList.Sort(AddressOf compareOu)

                    For Each ou As OutdoorUnit In ouList
                        If ou.Floor Is _currentFloor Then

                            '冷媒配管(OU)作成
                            tube = _ts.Tubes.Add()
                            tube.Floor = _currentFloor

                            pl = _currentPage.Shapes.AddPolyline(1)
                            pl.Tag = tube

                            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)

                            pl.Vertexes.Add(ou.Shape.Pin)

                            '折点は外機上面側に追加する
                            ouToY = _ouRangeRect.Bottom

                            p = New SdoPoint(ou.Shape.Pin.X, ouToY)

                            'すでに作成されている配管がある場合
                            '同一座標に配管があるかチェック
                            Dim bl As Boolean = True
                            ' The same clash loop as the side-by-side layout, but it always shifts
                            ' right because isLeft is not used here.
                            Do While bl = True
                                bl = False
                                For Each cd As Double In usedX
                                    If (cd - 300) < p.X AndAlso p.X < (cd + 300) Then
                                        p.X += 300.0
                                        bl = True
                                    End If
                                Next
                            Loop

                            usedX.Add(p.X)

                            If p.X <> ou.Shape.Pin.X Then pl.Vertexes.Add(New SdoPoint(p.X, ou.Shape.Pin.Y))

                            pl.Vertexes.Add(p)

                            tube.Shape = pl
                            tube.RefreshLength()
                            pl.Refresh()

                            ' In this layout the largest X per row is kept for both outdoor rows
                            ' and indoor rows.
                            If sl.ContainsKey(p.Y) = False Then
                                sl.Add(p.Y, p.X)
                            Else
                                If p.X > sl(p.Y) Then
                                    sl(p.Y) = p.X
                                End If
                            End If
                        End If
                    Next

                    If sl.Count > 0 Then
                        ' Outdoor rows are drawn now. sl is cleared before the indoor pass, so
                        ' these rows never become snap targets for indoor units.
                        For i = 0 To sl.Count - 1
                            'ライザーへ
                            tube = _ts.Tubes.Add()
                            tube.Floor = _currentFloor

                            pl = _currentPage.Shapes.AddPolyline(1)
                            pl.Tag = tube

                            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)

                            pl.Vertexes.Add(sl.Values(i), sl.Keys(i))
                            pl.Vertexes.Add(riserX, sl.Keys(i))

                            tube.Shape = pl
                            tube.RefreshLength()
                            pl.Refresh()
                        Next
                    End If

                    'ライザーのオフセット取得
                    riserX = _iuDestX
                    '同一フロアにライザーがある場合
                    If riser IsNot Nothing AndAlso _riserRangeRect.Left <= riserX AndAlso _
                        riserX <= _riserRangeRect.Right Then
                        ' Applies the same 300 offset from the riser pin as the other layouts,
                        ' this time to the indoor trunk X.
                        If riser.Shape.Pin.X >= riserX Then
                            riserX = riser.Shape.Pin.X - 300
                        Else
                            riserX = riser.Shape.Pin.X + 300
                        End If
                    End If

                    Dim iuList As New List(Of IndoorUnit)
                    For Each iu As IndoorUnit In _ts.IndoorUnits
                        iuList.Add(iu)
                    Next

                    '機器データX座標順に並べ替え
                    iuList.Sort(AddressOf compareIu)
                    iuList.Reverse()

                    ' From here sl holds indoor rows only, while ouToY keeps the outdoor row's Y
                    ' from the loop above.
                    sl.Clear()
                    For Each iu As IndoorUnit In iuList
                        If iu.Floor Is _currentFloor Then

                            '室内機ブロックの図面上のサイズ+余白を取得
                            GetBlokRect_Capture(iu.Shape.Pin)

                            '冷媒配管(IU)作成
                            tube = _ts.Tubes.Add()
                            tube.Floor = _currentFloor

                            pl = _currentPage.Shapes.AddPolyline(1)
                            pl.Tag = tube

                            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)

                            pl.Vertexes.Add(iu.Shape.Pin)

                            ' Same default end, same-X check and outdoor-collinear check as the
                            ' side-by-side layout.
                            Dim iuY As Double = iu.Shape.Pin.Y + 1000 - _iuOffsetY
                            Dim existSameIU As Boolean = False

                            For Each iu2 As IndoorUnit In iuList
                                If iu Is iu2 Then Exit For
                                If iu2.Floor Is _currentFloor AndAlso iu.Shape.Pin.X = iu2.Shape.Pin.X AndAlso iu2.Shape.Pin.Y <= iuY Then
                                    iuY = iu.Shape.Pin.Y + 500 - _iuOffsetY
                                    existSameIU = True
                                End If
                            Next

                            For Each ou As OutdoorUnit In _ts.OutdoorUnits
                                If ou.Floor Is _currentFloor AndAlso usedX.Contains(iu.Shape.Pin.X) AndAlso ouToY <= iuY AndAlso iu.Shape.Pin.Y <= ou.Shape.Pin.Y Then
                                    iuY = ouToY - 300
                                    existSameIU = True
                                End If
                            Next

                            ' Unlike the side-by-side layout, an end from 300 under to 200 over
                            ' the outdoor row is clamped to exactly ouToY - 300. For example,
                            ' ouToY 4000 with iuY 4150 gives 3700.
                            If ouToY - 300 <= iuY AndAlso iuY <= ouToY + 200 Then
                                iuY = ouToY - 300
                            End If


                            If sl.Count > 0 Then
                                For i = 0 To sl.Count - 1
                                    ' The snap rule here has no outdoor-row exceptions, since sl
                                    ' now holds no outdoor row. Units whose end was moved for a
                                    ' same-X neighbour are excluded in the same test.
                                    If sl.Keys(i) - (_putTogetherIndoorUnit - _iuOffsetY) <= iuY AndAlso iuY < sl.Keys(i) + (1000.0 - _iuOffsetY) AndAlso existSameIU = False Then
                                        iuY = sl.Keys(i)
                                    End If
                                Next
                            End If

                            Dim j As Boolean = False
                            If sl.Count = 0 Then
                                For Each ciu As IndoorUnit In _ts.IndoorUnits
                                    If iuY = ciu.Shape.Pin.Y Then
                                        j = True
                                        Exit For
                                    End If
                                Next

                                For Each cou As OutdoorUnit In _ts.OutdoorUnits
                                    If iuY = cou.Shape.Pin.Y Then
                                        j = True
                                        Exit For
                                    End If
                                Next
                            End If

                            If j = True Then
                                iuY -= 100
                            End If

                            p = New SdoPoint(iu.Shape.Pin.X, iuY)

                            pl.Vertexes.Add(p)

                            tube.Shape = pl
                            tube.RefreshLength()
                            pl.Refresh()

                            ' Keeps the largest X per row, matching the outdoor rows of this
                            ' layout.
                            If sl.ContainsKey(p.Y) = False Then
                                sl.Add(p.Y, p.X)
                            Else
                                If p.X > sl(p.Y) Then
                                    sl(p.Y) = p.X
                                End If
                            End If

                            '3分岐のチェック
                            If _ts.OutdoorUnitDivision.Is3way = True Then
                                Dim sy As Double = (p.Y + iu.Shape.Pin.Y) / 2

                                Dim valve As SolenoidValve = _ts.SolenoidValves.Add()
                                Dim vb As SdoImageShape = _root.MainWindow.SdoWrapper.SpgAddSdoImageShape(_currentPage.Shapes, _
                                                                                                           New SdoPoint(p.X, sy), _
                                                                                                           "solenoid_valve", _
                                                                                                           ObjectTypeKeys.電磁弁, _
                                                                                                           ReservedLayerKeys.Accessories)

                                valve.Floor = _currentFloor
                                valve.Shape = vb
                                vb.Tag = valve
                            End If
                        End If
                    Next

                    '冷媒配管(IU)作成
                    If sl.Count > 0 Then
                        For i = 0 To sl.Count - 1
                            tube = _ts.Tubes.Add()
                            tube.Floor = _currentFloor

                            pl = _currentPage.Shapes.AddPolyline(1)
                            pl.Tag = tube

                            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)

                            pl.Vertexes.Add(sl.Values(i), sl.Keys(i))
                            pl.Vertexes.Add(riserX, sl.Keys(i))

                            tube.Shape = pl
                            tube.RefreshLength()
                            pl.Refresh()
                        Next

                        ' No separate trunk tube is drawn in this layout; vertical runs along
                        ' riserX take its place. When _ouDestY lies between the lowest and highest
                        ' indoor rows, two connectors are drawn, one from each end row, each
                        ' running along riserX to _ouRangeRect.Bottom + _ouOffsetY.
                        If _ouDestY >= sl.Keys(0) And _ouDestY <= sl.Keys(sl.Count - 1) Then
                            ' j only picks the end row: 0 selects index 0 and 1 selects the last
                            ' index.
                            For j As Integer = 0 To 1
                                If j = 0 Then
                                    i = 0
                                Else
                                    i = sl.Count - 1
                                End If

                                tube = _ts.Tubes.Add()
                                tube.Floor = _currentFloor

                                pl = _currentPage.Shapes.AddPolyline(1)
                                pl.Tag = tube

                                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)

                                pl.Vertexes.Add(riserX, sl.Keys(i))
                                pl.Vertexes.Add(riserX, _ouRangeRect.Bottom + _ouOffsetY)
                                ' The final level leg to _ouDestX is added only when the trunk is
                                ' not already at that X.
                                If riserX <> _ouDestX Then pl.Vertexes.Add(_ouDestX, _ouRangeRect.Bottom + _ouOffsetY)
                                tube.Shape = pl
                                tube.RefreshLength()
                                pl.Refresh()
                            Next
                        Else
                            ' A single connector starts from the lowest row, or from the highest
                            ' row when _ouRangeRect.Bottom is below the lowest key. For example,
                            ' rows at 3000 and 5000 with ouToY 1000 start from 5000 and run down
                            ' past 3000 to 1000.
                            i = 0
                            If _ouRangeRect.Bottom < sl.Keys(i) Then
                                i = sl.Count - 1
                            End If

                            tube = _ts.Tubes.Add()
                            tube.Floor = _currentFloor

                            pl = _currentPage.Shapes.AddPolyline(1)
                            pl.Tag = tube

                            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)

                            pl.Vertexes.Add(riserX, sl.Keys(i))
                            pl.Vertexes.Add(riserX, ouToY)
                            If riserX <> _ouDestX Then pl.Vertexes.Add(_ouDestX, ouToY)
                            tube.Shape = pl
                            tube.RefreshLength()
                            pl.Refresh()
                        End If

                        ' When every indoor row lies above ouToY, sl is cut down to one entry at
                        ' ouToY carrying the lowest row's X. The riser link and
                        ' CreateRizerNextFloor then see just that row.
                        If sl.Keys(0) > ouToY Then
                            Dim iy As Double = sl.Values(0)
                            sl.Clear()
                            sl.Add(ouToY, iy)
                        End If
                    End If
                End If

                ' Links the riser pin to the trunk. A level leg runs to riserX, and a vertical leg
                ' to the nearer end of the span is added only when the riser lies outside the span
                ' covered by the rows and the outdoor row.
                If riser IsNot Nothing Then
                    tube = _ts.Tubes.Add()
                    tube.Floor = _currentFloor

                    pl = _currentPage.Shapes.AddPolyline(1)
                    pl.Tag = tube

                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)

                    pl.Vertexes.Add(riser.Shape.Pin.X, riser.Shape.Pin.Y)
                    pl.Vertexes.Add(riserX, riser.Shape.Pin.Y)

                    Dim topY As Double = 0
                    Dim BottomY As Double = 0

                    ' The row span is widened to include ouToY. Rows 3000..5000 with ouToY 6000
                    ' give 3000..6000, and with ouToY 1000 they give 1000..5000.
                    If ouToY > sl.Keys(sl.Count - 1) Then
                        topY = ouToY
                        BottomY = sl.Keys(0)
                    ElseIf ouToY < sl.Keys(0) Then
                        topY = sl.Keys(sl.Count - 1)
                        BottomY = ouToY
                    Else
                        topY = sl.Keys(sl.Count - 1)
                        BottomY = sl.Keys(0)
                    End If

                    ' Against a span of 3000..6000, a riser at Y 7000 adds a vertex at (riserX,
                    ' 6000). A riser Y inside the span gets only the level leg.
                    If riser.Shape.Pin.Y > topY Then
                        pl.Vertexes.Add(riserX, topY)
                    ElseIf riser.Shape.Pin.Y < BottomY Then
                        pl.Vertexes.Add(riserX, BottomY)
                    End If

                    ' The riser row and the outdoor row are added to sl if absent, and the outdoor
                    ' entry is stored with X 0. Both therefore reach CreateRizerNextFloor.
                    If sl.ContainsKey(riser.Shape.Pin.Y) = False Then
                        sl.Add(riser.Shape.Pin.Y, riser.Shape.Pin.X)
                    End If

                    If sl.ContainsKey(ouToY) = False Then
                        sl.Add(ouToY, 0)
                    End If

                    tube.Shape = pl
                    tube.RefreshLength()
                    pl.Refresh()
                End If

                ' Passes this floor's rows and trunk X to the next-floor step, whether or not a
                ' riser was found.
                CreateRizerNextFloor(sl, riserX)
            Else
                '同一フロアにライザーがある場合
                riserX = _iuDestX
                ' No outdoor units on this floor, so a single indoor trunk is placed at _iuDestX.
                ' It is moved 300 clear of the riser pin when it falls inside the riser range.
                If riser IsNot Nothing AndAlso _riserRangeRect.Left <= riserX AndAlso _
                    riserX <= _riserRangeRect.Right Then
                    If riser.Shape.Pin.X >= riserX Then
                        riserX = riser.Shape.Pin.X - 300
                    Else
                        riserX = riser.Shape.Pin.X + 300
                    End If
                End If

                sl.Clear()

                Dim iuList As New List(Of IndoorUnit)
                For Each iu As IndoorUnit In _ts.IndoorUnits
                    iuList.Add(iu)
                Next

                '機器データX座標順に並べ替え
                iuList.Sort(AddressOf compareIu)
                iuList.Reverse()

                For Each iu As IndoorUnit In iuList
                    If iu.Floor Is _currentFloor Then

                        '室内機ブロックの図面上のサイズ+余白を取得
                        GetBlokRect_Capture(iu.Shape.Pin)

                        '冷媒配管(IU)作成
                        tube = _ts.Tubes.Add()
                        tube.Floor = _currentFloor

                        pl = _currentPage.Shapes.AddPolyline(1)
                        pl.Tag = tube

                        _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)

                        pl.Vertexes.Add(iu.Shape.Pin)

                        ' Same branch-end rules as the other layouts, without any outdoor-row
                        ' adjustments, since this floor has no outdoor row.
                        Dim iuY As Double = iu.Shape.Pin.Y + 1000 - _iuOffsetY
                        Dim existSameIU As Boolean = False

                        For Each iu2 As IndoorUnit In iuList
                            If iu Is iu2 Then Exit For
                            If iu2.Floor Is _currentFloor AndAlso iu.Shape.Pin.X = iu2.Shape.Pin.X AndAlso iu2.Shape.Pin.Y <= iuY Then
                                iuY = iu.Shape.Pin.Y + 500 - _iuOffsetY
                                existSameIU = True
                            End If
                        Next

                        If sl.Count > 0 Then
                            For i = 0 To sl.Count - 1
                                If sl.Keys(i) - (_putTogetherIndoorUnit - _iuOffsetY) <= iuY AndAlso iuY < sl.Keys(i) + (1000.0 - _iuOffsetY) AndAlso existSameIU = False Then
                                    iuY = sl.Keys(i)
                                End If
                            Next
                        End If

                        Dim j As Boolean = False
                        If sl.Count = 0 Then
                            For Each ciu As IndoorUnit In _ts.IndoorUnits
                                If iuY = ciu.Shape.Pin.Y Then
                                    j = True
                                    Exit For
                                End If
                            Next

                            For Each cou As OutdoorUnit In _ts.OutdoorUnits
                                If iuY = cou.Shape.Pin.Y Then
                                    j = True
                                    Exit For
                                End If
                            Next
                        End If

                        If j = True Then
                            iuY -= 100
                        End If

                        p = New SdoPoint(iu.Shape.Pin.X, iuY)

                        pl.Vertexes.Add(p)

                        tube.Shape = pl
                        tube.RefreshLength()
                        pl.Refresh()

                        ' Keeps the largest X per row, so the row tube to riserX starts at the
                        ' branch with the largest X.
                        If sl.ContainsKey(p.Y) = False Then
                            sl.Add(p.Y, p.X)
                        Else
                            If p.X > sl(p.Y) Then
                                sl(p.Y) = p.X
                            End If
                        End If

                        '3分岐のチェック
                        If _ts.OutdoorUnitDivision.Is3way = True Then
                            Dim sy As Double = (p.Y + iu.Shape.Pin.Y) / 2

                            Dim valve As SolenoidValve = _ts.SolenoidValves.Add()
                            Dim vb As SdoImageShape = _root.MainWindow.SdoWrapper.SpgAddSdoImageShape(_currentPage.Shapes, _
                                                                                                       New SdoPoint(p.X, sy), _
                                                                                                       "solenoid_valve", _
                                                                                                       ObjectTypeKeys.電磁弁, _
                                                                                                       ReservedLayerKeys.Accessories)

                            valve.Floor = _currentFloor
                            valve.Shape = vb
                            vb.Tag = valve
                        End If
                    End If
                Next
                '冷媒配管(IU)作成
                For i = 0 To sl.Count - 1
                    ' Draws one tube per row. With sl empty, the loop body never runs.
                    tube = _ts.Tubes.Add()
                    tube.Floor = _currentFloor

                    pl = _currentPage.Shapes.AddPolyline(1)
                    pl.Tag = tube

                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)

                    pl.Vertexes.Add(sl.Values(i), sl.Keys(i))
                    pl.Vertexes.Add(riserX, sl.Keys(i))

                    tube.Shape = pl
                    tube.RefreshLength()
                    pl.Refresh()
                Next

                ' As in the other layouts, the vertical trunk is drawn only when there are at
                ' least two rows.
                If sl.Count > 1 Then
                    tube = _ts.Tubes.Add()
                    tube.Floor = _currentFloor

                    pl = _currentPage.Shapes.AddPolyline(1)
                    pl.Tag = tube

                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)

                    pl.Vertexes.Add(riserX, sl.Keys(0))
                    pl.Vertexes.Add(riserX, sl.Keys(sl.Count - 1))

                    tube.Shape = pl
                    tube.RefreshLength()
                    pl.Refresh()
                End If

                ' The riser link is skipped for a riser whose State is 中間階.
                If riser IsNot Nothing AndAlso riser.State <> RiserStateKeys.中間階 Then
                    tube = _ts.Tubes.Add()
                    tube.Floor = _currentFloor

                    pl = _currentPage.Shapes.AddPolyline(1)
                    pl.Tag = tube

                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)

                    pl.Vertexes.Add(riser.Shape.Pin.X, riser.Shape.Pin.Y)
                    pl.Vertexes.Add(riserX, riser.Shape.Pin.Y)

                    ' With a single row, the link always runs to that row. With no rows, only
                    ' the horizontal leg is drawn.
                    If sl.Count = 1 OrElse (sl.Count > 1 AndAlso riser.Shape.Pin.Y < sl.Keys(0)) Then
                        pl.Vertexes.Add(riserX, sl.Keys(0))
                    ElseIf sl.Count > 1 AndAlso riser.Shape.Pin.Y > sl.Keys(sl.Count - 1) Then
                        pl.Vertexes.Add(riserX, sl.Keys(sl.Count - 1))
                    End If
                    ' The riser row is added to sl before CreateRizerNextFloor, so the next-floor
                    ' step receives it along with the indoor rows.
                    If sl.ContainsKey(riser.Shape.Pin.Y) = False Then
                        sl.Add(riser.Shape.Pin.Y, riser.Shape.Pin.X)
                    End If

                    tube.Shape = pl
                    tube.RefreshLength()
                    pl.Refresh()
                End If

                CreateRizerNextFloor(sl, riserX)
            End If


            'レデューサーの自動作成
            If _ts.OutdoorUnitDivision.AutoCreationReducer = True Then
                ' Adds one reducer image per outdoor unit on this floor whose Master has a
                ' positive ReducerGasPipeSize. Units with no Master are skipped.
                For Each ou As OutdoorUnit In _ts.OutdoorUnits
                    If ou.Floor Is _currentFloor AndAlso ou.Master IsNot Nothing AndAlso ou.Master.ReducerGasPipeSize > 0 Then
                        Dim rc As Reducer = _ts.Reducers.Add()
                        ' The reducer takes _currentFloor as its floor.
                        rc.Floor = _currentFloor
                        ' Placed at the unit's X and at pin Y minus 300, with a fixed size of 150
                        ' by 150.
                        Dim rcp As New SdoPoint(ou.Shape.Pin.X, ou.Shape.Pin.Y - 300)
                        Dim rcs As SdoImageShape = _root.MainWindow.SdoWrapper.SpgAddSdoImageShape( _
                            _currentPage.Shapes, rcp, New SdoSize(150, 150), _
                            _root.ImageManager.GetImage("reducer_top"), _
                            ObjectTypeKeys.レデューサー, ReservedLayerKeys.Accessories, "")

                        ' The image and the reducer are tied in both directions through Tag, and
                        ' then the image is refreshed.
                        rc.Shape = rcs
                        rcs.Tag = rc
                        rcs.Refresh()
                    End If
                Next
            End If
        End Sub
    End Class

End Namespace
