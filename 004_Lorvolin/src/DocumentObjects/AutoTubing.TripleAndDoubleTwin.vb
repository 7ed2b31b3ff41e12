' Draws refrigerant tube layouts automatically, for two arrangements of indoor units fed from the
' first outdoor unit. Both methods read the same instance state: _ts for the units, tube
' collection and drawing page, _root for messages and the shape wrapper, and the indoor and
' outdoor range rectangles and Y offsets, which must already be filled in before either method
' runs. Each tube is a Tube model object paired with a right-angle polyline, and the two are
' tagged to each other. TripleAutoTubing places a TripleBranch shape and runs one tube to each of
' its outlets. DoubleTwinAutoTubing pairs the indoor units, joins each pair, drops a riser from
' each pair, and ties the risers together with one horizontal header at the height of the outdoor
' drop.
Option Strict Off
Imports Lorvolin.DocumentObjects
Imports Lorvolin.PpgGlobalModule
Imports Belnedex.DrawingObjects
Imports Belnedex.DrawingObjects.Utility

Namespace DocumentObjects
    Partial Public Class AutoTubing


#Region " Constractor, Destructor "
#Region " Field "

#End Region

#End Region


#Region " Property "
#Region " Field "
#End Region

#End Region

#Region " Method "

        ''' <summary>
        ''' Connects the first outdoor unit to three indoor units through one TripleBranch placed on
        ''' the outdoor unit's X. It shows a message and creates nothing if the indoor range starts
        ''' below the outdoor range's bottom, or if fewer than three distinct indoor X positions
        ''' exist.
        ''' </summary>
        Protected Overridable Sub TripleAutoTubing()
            ' Keyed by pin X, so the units are visited left to right and FunctionPoints(i + 1) on
            ' the branch pairs with the i-th unit from the left. A unit whose X is already present
            ' is skipped, so two units stacked at one X count once toward the minimum of three.
            Dim iuList As New SortedList(Of Double, IndoorUnit)
            For Each iu As IndoorUnit In _ts.IndoorUnits
                If Not iuList.ContainsKey(iu.Shape.Pin.X) Then
                    iuList.Add(iu.Shape.Pin.X, iu)
                Else

                End If
            Next

            ' Both checks run before any shape is added, so an early return leaves the page
            ' unchanged.
            If _iuRangeRect.Top > _ouRangeRect.Bottom Then
                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 22) + vbCrLf + _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            If iuList.Count < 3 Then
                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 23) + vbCrLf + _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            Dim connect As OutdoorUnit
            connect = _ts.OutdoorUnits.ItemAt(0)
            Dim triple As TripleBranch
            triple = _ts.TripleBranches.Add()
            Dim sdoITriple As SdoImageShape = Nothing
            ' When the indoor and outdoor ranges touch, the branch sits 100 above the outdoor pin,
            ' adjusted by _ouOffsetY. Otherwise it sits halfway into the gap, e.g. outdoor bottom
            ' 400 and indoor top 600 give Y = 400 - (400 - 600) / 2 = 500.
            If _iuRangeRect.Top = _ouRangeRect.Bottom Then
                sdoITriple = _root.MainWindow.SdoWrapper.SpgAddSdoImageShape(_ts.SdoPage.Shapes, _
                New SdoPoint(connect.Shape.Pin.X, connect.Shape.Pin.Y - 100 + _ouOffsetY), "triple_top", PpgGlobalModule.ObjectTypeKeys.トリプル, PpgGlobalModule.ReservedLayerKeys.Accessories)
            Else
                sdoITriple = _root.MainWindow.SdoWrapper.SpgAddSdoImageShape(_ts.SdoPage.Shapes, _
                        New SdoPoint(connect.Shape.Pin.X, _ouRangeRect.Bottom - (_ouRangeRect.Bottom - _iuRangeRect.Top) / 2), "triple_top", PpgGlobalModule.ObjectTypeKeys.トリプル, PpgGlobalModule.ReservedLayerKeys.Accessories)
            End If
            ' The model and shape reference each other through Shape and Tag, the same pairing
            ' every tube below uses.
            triple.Shape = sdoITriple
            triple.Direction = BranchDirectionKeys.Top
            sdoITriple.Tag = triple
            Dim t1 As Tube = _ts.Tubes.Add()
            ' First tube: outdoor pin to the branch's function point 0. Points 1 and onward are
            ' reserved for the indoor units in the loop.
            Dim sdoPl As SdoPolylineShape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
            sdoPl.Tag = t1
            t1.Shape = sdoPl
            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(sdoPl, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
            sdoPl.Vertexes.Add(connect.Shape.Pin)
            sdoPl.Vertexes.Add(triple.Shape.FunctionPoints(0).Location)
            sdoPl.Refresh()

            ' Each unit gets up to three tubes: vertical from its pin to a turn point v,
            ' horizontal to the X of its branch outlet when needed, then vertical to the outlet.
            Dim i As Integer = 0
            Dim v As SdoPoint
            For i = 0 To iuList.Count - 1
                t1 = _ts.Tubes.Add()
                sdoPl = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                sdoPl.Tag = t1
                t1.Shape = sdoPl
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(sdoPl, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                sdoPl.Vertexes.Add(iuList.Values(i).Shape.Pin)
                ' The turn heights are staggered in steps of 10 so parallel horizontal runs do not
                ' overlap. The case depends on where the outdoor unit lies relative to the three
                ' sorted X positions.
                If iuList.Keys(0) >= connect.Shape.Pin.X Then
                    ' All units are at or right of the outdoor unit: offsets for i = 0, 1, 2 are
                    ' -20, -10, 0.
                    v = New SdoPoint(iuList.Values(i).Shape.Pin.X, _iuRangeRect.Top - _iuOffsetY + (10 * (i - 2)))
                ElseIf iuList.Keys(2) <= connect.Shape.Pin.X Then
                    ' All units are at or left of the outdoor unit: offsets are 0, -10, -20. For
                    ' example, unit X 100, 200, 300 with outdoor X 500 land at Top - _iuOffsetY,
                    ' then 10 and 20 less.
                    v = New SdoPoint(iuList.Values(i).Shape.Pin.X, _iuRangeRect.Top - _iuOffsetY - (10 * i))
                ElseIf iuList.Keys(1) = connect.Shape.Pin.X Then
                    ' The middle unit is directly under the outdoor unit, so all three turn at the
                    ' same height.
                    v = New SdoPoint(iuList.Values(i).Shape.Pin.X, _iuRangeRect.Top - _iuOffsetY)
                ElseIf iuList.Keys(1) < connect.Shape.Pin.X Then
                    ' Outdoor unit lies between the middle and right units: left and middle get 0
                    ' and -10, and the right unit returns to 0.
                    Select Case i
                        Case 0, 1
                            v = New SdoPoint(iuList.Values(i).Shape.Pin.X, _iuRangeRect.Top - _iuOffsetY - (10 * i))
                        Case 2
                            v = New SdoPoint(iuList.Values(i).Shape.Pin.X, _iuRangeRect.Top - _iuOffsetY)
                    End Select
                ElseIf iuList.Keys(1) > connect.Shape.Pin.X Then
                    ' Outdoor unit lies between the left and middle units: the left unit gets 0,
                    ' and the middle and right units get -10 and 0.
                    Select Case i
                        Case 0
                            v = New SdoPoint(iuList.Values(i).Shape.Pin.X, _iuRangeRect.Top - _iuOffsetY)
                        Case 1, 2
                            v = New SdoPoint(iuList.Values(i).Shape.Pin.X, _iuRangeRect.Top - _iuOffsetY + (10 * (i - 2)))
                    End Select
                End If
                sdoPl.Vertexes.Add(v)
                sdoPl.Refresh()
                ' The horizontal segment is added only when the unit's X differs from its outlet's
                ' X by more than the 0.0001 tolerance. A unit already in line with its outlet goes
                ' straight to the final vertical tube.
                If Math.Abs(v.X - triple.Shape.FunctionPoints(i + 1).Location.X) > 0.0001 Then
                    t1 = _ts.Tubes.Add()
                    sdoPl = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                    sdoPl.Tag = t1
                    t1.Shape = sdoPl
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(sdoPl, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                    sdoPl.Vertexes.Add(v)
                    ' v moves to the outlet's X at the same height, so the closing vertical tube
                    ' below starts where the horizontal one ends.
                    v = New SdoPoint(triple.Shape.FunctionPoints(i + 1).Location.X, v.Y)
                    sdoPl.Vertexes.Add(v)
                    sdoPl.Refresh()
                End If
                t1 = _ts.Tubes.Add()
                sdoPl = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                sdoPl.Tag = t1
                t1.Shape = sdoPl
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(sdoPl, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                sdoPl.Vertexes.Add(v)
                ' The tube ends at the outlet's Y, directly above or below v.
                sdoPl.Vertexes.Add(v.X, triple.Shape.FunctionPoints(i + 1).Location.Y)
                sdoPl.Refresh()
            Next
        End Sub


        ''' <summary>
        ''' Splits four indoor units into two pairs and joins each pair with a tube. It then drops a
        ''' riser from a point on each pair to the outdoor connection height, and joins the risers
        ''' and the outdoor drop with one horizontal header.
        ''' </summary>
        Protected Overridable Sub DoubleTwinAutoTubing()
            Dim i As Integer = 0
            ' 9 marks an unassigned slot. Row 0 holds the first pair: the leftmost unit and its
            ' nearest neighbour. Row 1 holds the remaining two units, left one first. All values
            ' are indexes into _ts.IndoorUnits.
            Dim nearIu(,) As Integer = {{9, 9}, {9, 9}}
            Dim nextIu(1) As SdoPoint
            ''GetのインデックスとナンバーのIndexOfは違うので注意が必要
            If _iuRangeRect.Top > _ouRangeRect.Bottom Then
                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 24) + vbCrLf + _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            Dim connectY As Double
            Dim connect As OutdoorUnit
            connect = _ts.OutdoorUnits.ItemAt(0)
            If _iuRangeRect.Top = _ouRangeRect.Bottom Then
                connectY = connect.Shape.Pin.Y - 100 + _ouOffsetY
            Else
                ' The same height rule as TripleAutoTubing, written as the midpoint of the gap
                ' between the ranges.
                connectY = (_iuRangeRect.Top + _ouRangeRect.Bottom) / 2
            End If

            Dim t1 As Tube
            t1 = _ts.Tubes.Add()
            Dim sdoPl As SdoPolylineShape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
            sdoPl.Tag = t1
            t1.Shape = sdoPl
            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(sdoPl, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
            ' The outdoor drop runs straight from the outdoor pin to connectY. Its foot pp becomes
            ' the first entry of the header list.
            sdoPl.Vertexes.Add(connect.Shape.Pin)
            Dim pp As New SdoPoint(connect.Shape.Pin.X, connectY)
            sdoPl.Vertexes.Add(pp)
            sdoPl.Refresh()

            ' Collects the X of every point that reaches connectY, sorted, with Y as the value.
            ' Its first and last keys give the span of the closing header. A repeated X is not
            ' added twice.
            Dim valList As New SortedList(Of Double, Double)
            Dim tempIu As IndoorUnit
            valList.Clear()
            If Not valList.ContainsKey(pp.X) Then
                valList.Add(pp.X, pp.Y)
            Else

            End If
            ' Picks the leftmost unit. Among units at the same X, the one with the larger Y wins.
            tempIu = _ts.IndoorUnits.ItemAt(0)
            nearIu(0, 0) = 0
            For i = 1 To _ts.IndoorUnits.Count - 1
                If _ts.IndoorUnits.ItemAt(i).Shape.Pin.X < tempIu.Shape.Pin.X Or _
                _ts.IndoorUnits.ItemAt(i).Shape.Pin.X = tempIu.Shape.Pin.X And _
                _ts.IndoorUnits.ItemAt(i).Shape.Pin.Y > tempIu.Shape.Pin.Y Then
                    tempIu = _ts.IndoorUnits.ItemAt(i)
                    nearIu(0, 0) = i
                End If
            Next

            ' Finds the unit closest to the leftmost one. A distance of zero is skipped so the
            ' unit cannot pair with itself, and among equal distances the larger Y wins. The
            ' initial Double.MaxValue makes the first positive distance always accepted.
            Dim fst As Double = Double.MaxValue
            Dim scnd As Double = 0
            nearIu(0, 1) = nearIu(0, 0)
            Dim distance As Double
            For Each iu As IndoorUnit In _ts.IndoorUnits
                distance = SdoTools.GetPointDistance(tempIu.Shape.Pin, iu.Shape.Pin)
                scnd = distance
                If Not scnd <= 0 Then
                    If scnd < fst Then
                        fst = scnd
                        nearIu(0, 1) = iu.IndexOf
                    ElseIf scnd = fst Then
                        If iu.Shape.Pin.Y > _ts.IndoorUnits.ItemAt(nearIu(0, 1)).Shape.Pin.Y Then
                            nearIu(0, 1) = iu.IndexOf
                        Else
                        End If
                    Else

                    End If
                End If
            Next
            ' Every index not in the first pair fills row 1 in ascending order. With four units
            ' exactly two remain. With more, slot (1, 1) ends up holding the last one.
            For i = 0 To _ts.IndoorUnits.Count - 1
                If Not i = nearIu(0, 0) And Not i = nearIu(0, 1) Then
                    If nearIu(1, 0) = 9 Then
                        nearIu(1, 0) = i
                    Else
                        nearIu(1, 1) = i
                    End If
                End If
            Next
            ' Swaps the second pair so slot (1, 0) has the smaller X, or, at equal X, the larger
            ' or equal Y. Because And binds tighter than Or, the Y test applies only when the X
            ' values are equal.
            If _ts.IndoorUnits.ItemAt(nearIu(1, 0)).Shape.Pin.X > _ts.IndoorUnits.ItemAt(nearIu(1, 1)).Shape.Pin.X Or _
                            _ts.IndoorUnits.ItemAt(nearIu(1, 0)).Shape.Pin.X = _ts.IndoorUnits.ItemAt(nearIu(1, 1)).Shape.Pin.X And _
                            _ts.IndoorUnits.ItemAt(nearIu(1, 0)).Shape.Pin.Y < _ts.IndoorUnits.ItemAt(nearIu(1, 1)).Shape.Pin.Y Then
                Dim tmp As Integer = 0
                tmp = nearIu(1, 0)
                nearIu(1, 0) = nearIu(1, 1)
                nearIu(1, 1) = tmp
            End If
            ' Builds a box 100 around the first pair, used below to detect crossings. Its width is
            ' the X gap of the first pair plus 200, so X2 - X1 = 200 means both units of the first
            ' pair share one X. Both Y edges come from the smaller pin Y.
            Dim rr As New SdoRectRegion(0, 0, Double.MaxValue, Double.MaxValue)
            rr.X1 = _ts.IndoorUnits.ItemAt(nearIu(0, 0)).Shape.Pin.X - 100
            rr.Y1 = If(_ts.IndoorUnits.ItemAt(nearIu(0, 0)).Shape.Pin.Y < _ts.IndoorUnits.ItemAt(nearIu(0, 1)).Shape.Pin.Y, _ts.IndoorUnits.ItemAt(nearIu(0, 0)).Shape.Pin.Y, _ts.IndoorUnits.ItemAt(nearIu(0, 1)).Shape.Pin.Y) - 100
            rr.X2 = _ts.IndoorUnits.ItemAt(nearIu(0, 1)).Shape.Pin.X + 100
            rr.Y2 = If(_ts.IndoorUnits.ItemAt(nearIu(0, 0)).Shape.Pin.Y < _ts.IndoorUnits.ItemAt(nearIu(0, 1)).Shape.Pin.Y, _ts.IndoorUnits.ItemAt(nearIu(0, 0)).Shape.Pin.Y, _ts.IndoorUnits.ItemAt(nearIu(0, 1)).Shape.Pin.Y) + 100
            rr.Optimize()
            Dim p As SdoPoint
            Dim pa As SdoPoint
            ' For each pair, the tube runs from the first unit's pin to its level line at pin Y +
            ' 100 - _iuOffsetY, along to the second unit, and down to its pin. nextIu(i) records
            ' where that pair's riser will leave this tube.
            For i = 0 To 1
                t1 = _ts.Tubes.Add()
                sdoPl = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                sdoPl.Tag = t1
                t1.Shape = sdoPl
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(sdoPl, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                sdoPl.Vertexes.Add(_ts.IndoorUnits.ItemAt(nearIu(i, 0)).Shape.Pin)

                sdoPl.Vertexes.Add(_ts.IndoorUnits.ItemAt(nearIu(i, 0)).Shape.Pin.X, _ts.IndoorUnits.ItemAt(nearIu(i, 0)).Shape.Pin.Y + 100 - Me._iuOffsetY)
                ' Default riser point is midway between the pair's X values on the first unit's
                ' line. For example, units at X 100 and 300 give 200.
                nextIu(i) = New SdoPoint((_ts.IndoorUnits.ItemAt(nearIu(i, 0)).Shape.Pin.X + _ts.IndoorUnits.ItemAt(nearIu(i, 1)).Shape.Pin.X) / 2, _ts.IndoorUnits.ItemAt(nearIu(i, 0)).Shape.Pin.Y + 100 - Me._iuOffsetY)
                ' When the two units of a pair sit at different heights, the tube jogs 100 to one
                ' side to change lines. The riser point is then moved onto the jog or near the
                ' second unit.
                If Not _ts.IndoorUnits.ItemAt(nearIu(i, 0)).Shape.Pin.Y = _ts.IndoorUnits.ItemAt(nearIu(i, 1)).Shape.Pin.Y Then
                    If i = 0 Then
                        p = New SdoPoint(_ts.IndoorUnits.ItemAt(nearIu(i, 0)).Shape.Pin.X + 100, _ts.IndoorUnits.ItemAt(nearIu(i, 0)).Shape.Pin.Y + 100 - Me._iuOffsetY)
                        sdoPl.Vertexes.Add(p)
                        sdoPl.Vertexes.Add(p.X, _ts.IndoorUnits.ItemAt(nearIu(i, 1)).Shape.Pin.Y + 100 - Me._iuOffsetY)
                    Else
                        pa = New SdoPoint(_ts.IndoorUnits.ItemAt(nearIu(i, 0)).Shape.Pin.X + 100, _ts.IndoorUnits.ItemAt(nearIu(i, 1)).Shape.Pin.Y + 100 - Me._iuOffsetY)
                        ' For the second pair, a jog that would land inside the first pair's box
                        ' is moved. It goes 100 right of the second pair's right unit when the
                        ' first pair is stacked at one X, otherwise 100 right of the first pair's
                        ' second unit.
                        If SdoTools.PointInRect(rr, pa) Then
                            If rr.X2 - rr.X1 = 200 Then
                                sdoPl.Vertexes.Add(_ts.IndoorUnits.ItemAt(nearIu(1, 1)).Shape.Pin.X + 100, _ts.IndoorUnits.ItemAt(nearIu(i, 0)).Shape.Pin.Y + 100 - Me._iuOffsetY)
                                p = New SdoPoint(_ts.IndoorUnits.ItemAt(nearIu(1, 1)).Shape.Pin.X + 100, _ts.IndoorUnits.ItemAt(nearIu(i, 1)).Shape.Pin.Y + 100 - Me._iuOffsetY)
                                sdoPl.Vertexes.Add(p)
                            Else
                                p = New SdoPoint(_ts.IndoorUnits.ItemAt(nearIu(0, 1)).Shape.Pin.X + 100, _ts.IndoorUnits.ItemAt(nearIu(i, 0)).Shape.Pin.Y + 100 - Me._iuOffsetY)
                                sdoPl.Vertexes.Add(p)
                                sdoPl.Vertexes.Add(p.X, _ts.IndoorUnits.ItemAt(nearIu(i, 1)).Shape.Pin.Y + 100 - Me._iuOffsetY)
                            End If
                        Else
                            p = New SdoPoint(_ts.IndoorUnits.ItemAt(nearIu(i, 0)).Shape.Pin.X + 100, _ts.IndoorUnits.ItemAt(nearIu(i, 0)).Shape.Pin.Y + 100 - Me._iuOffsetY)
                            sdoPl.Vertexes.Add(p)
                            sdoPl.Vertexes.Add(p.X, _ts.IndoorUnits.ItemAt(nearIu(i, 1)).Shape.Pin.Y + 100 - Me._iuOffsetY)
                        End If
                    End If
                    ' If the first unit is lower on the page (larger Y), the riser leaves from the
                    ' jog at the first unit's line. Otherwise it leaves from the second unit's
                    ' line, normally 100 left of that unit.
                    If _ts.IndoorUnits.ItemAt(nearIu(i, 0)).Shape.Pin.Y > _ts.IndoorUnits.ItemAt(nearIu(i, 1)).Shape.Pin.Y Then
                        nextIu(i) = New SdoPoint(p.X, _ts.IndoorUnits.ItemAt(nearIu(i, 0)).Shape.Pin.Y + 100 - Me._iuOffsetY)
                    Else
                        If i = 1 And rr.X2 - rr.X1 = 200 Then
                            nextIu(i) = New SdoPoint(p.X, _ts.IndoorUnits.ItemAt(nearIu(i, 1)).Shape.Pin.Y + 100 - Me._iuOffsetY)
                        Else
                            nextIu(i) = New SdoPoint(_ts.IndoorUnits.ItemAt(nearIu(i, 1)).Shape.Pin.X - 100, _ts.IndoorUnits.ItemAt(nearIu(i, 1)).Shape.Pin.Y + 100 - Me._iuOffsetY)
                        End If
                    End If
                End If
                ' The last two vertices close the tube at the second unit's line and pin, the same
                ' for every branch above.
                sdoPl.Vertexes.Add(_ts.IndoorUnits.ItemAt(nearIu(i, 1)).Shape.Pin.X, _ts.IndoorUnits.ItemAt(nearIu(i, 1)).Shape.Pin.Y + 100 - Me._iuOffsetY)
                sdoPl.Vertexes.Add(_ts.IndoorUnits.ItemAt(nearIu(i, 1)).Shape.Pin)
                sdoPl.Refresh()

            Next
            ' pa keeps the second pair's riser point before it may be moved, so the side test
            ' below uses the original position.
            pa = New SdoPoint(nextIu(1))
            ' With an indoor range exactly 200 wide, the second riser is moved 100 left of its
            ' left unit and a 100-long stub links it back to that unit's X.
            If _iuRangeRect.Right - _iuRangeRect.Left = 200 Then
                t1 = _ts.Tubes.Add()
                sdoPl = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                sdoPl.Tag = t1
                t1.Shape = sdoPl
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(sdoPl, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                nextIu(1) = New SdoPoint(_ts.IndoorUnits.ItemAt(nearIu(1, 0)).Shape.Pin.X - 100, _ts.IndoorUnits.ItemAt(nearIu(1, 0)).Shape.Pin.Y + 100 - Me._iuOffsetY)
                sdoPl.Vertexes.Add(nextIu(1))
                sdoPl.Vertexes.Add(nextIu(1).X + 100, nextIu(1).Y)
                sdoPl.Refresh()
            ElseIf nextIu(1).X > rr.X1 And nextIu(1).X < rr.X2 Or nextIu(1).X = nextIu(0).X Then
                t1 = _ts.Tubes.Add()
                sdoPl = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                sdoPl.Tag = t1
                t1.Shape = sdoPl
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(sdoPl, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                If connect.Shape.Pin.X < pa.X Then
                    If _ts.IndoorUnits.ItemAt(nearIu(1, 0)).Shape.Pin.X - 100 > _iuRangeRect.Left Then
                        nextIu(1) = New SdoPoint(_iuRangeRect.Left, _ts.IndoorUnits.ItemAt(nearIu(1, 0)).Shape.Pin.Y + 100 - Me._iuOffsetY)
                    Else
                        nextIu(1) = New SdoPoint(_ts.IndoorUnits.ItemAt(nearIu(1, 0)).Shape.Pin.X - 100, _ts.IndoorUnits.ItemAt(nearIu(1, 0)).Shape.Pin.Y + 100 - Me._iuOffsetY)
                    End If
                    sdoPl.Vertexes.Add(nextIu(1))
                    sdoPl.Vertexes.Add(_ts.IndoorUnits.ItemAt(nearIu(1, 0)).Shape.Pin.X, nextIu(1).Y)
                Else
                    If _ts.IndoorUnits.ItemAt(nearIu(1, 1)).Shape.Pin.X + 100 < _iuRangeRect.Right Then
                        nextIu(1) = New SdoPoint(_iuRangeRect.Right, _ts.IndoorUnits.ItemAt(nearIu(1, 1)).Shape.Pin.Y + 100 - Me._iuOffsetY)
                    Else
                        nextIu(1) = New SdoPoint(_ts.IndoorUnits.ItemAt(nearIu(1, 1)).Shape.Pin.X + 100, _ts.IndoorUnits.ItemAt(nearIu(1, 1)).Shape.Pin.Y + 100 - Me._iuOffsetY)
                    End If
                    sdoPl.Vertexes.Add(nextIu(1))
                    sdoPl.Vertexes.Add(_ts.IndoorUnits.ItemAt(nearIu(1, 1)).Shape.Pin.X, nextIu(1).Y)
                End If
                sdoPl.Refresh()
            End If
            ' Each riser drops vertically from its point to connectY. Its foot X joins valList so
            ' the header spans it.
            For i = 0 To 1
                t1 = _ts.Tubes.Add()
                sdoPl = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                sdoPl.Tag = t1
                t1.Shape = sdoPl
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(sdoPl, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                sdoPl.Vertexes.Add(nextIu(i))
                p = New SdoPoint(nextIu(i).X, connectY)
                sdoPl.Vertexes.Add(p)
                sdoPl.Refresh()
                If Not valList.ContainsKey(p.X) Then
                    valList.Add(p.X, p.Y)
                Else

                End If
            Next
            ' The header joins the leftmost and rightmost feet. All entries share connectY, so
            ' Values(0) serves as the height. For example, feet at X 300, 500 (outdoor) and 700
            ' give a header from 300 to 700.
            t1 = _ts.Tubes.Add()
            sdoPl = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
            sdoPl.Tag = t1
            t1.Shape = sdoPl
            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(sdoPl, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
            sdoPl.Vertexes.Add(valList.Keys(0), valList.Values(0))
            sdoPl.Vertexes.Add(valList.Keys(valList.Count - 1), valList.Values(0))
            sdoPl.Refresh()


        End Sub
#End Region

    End Class
End Namespace
