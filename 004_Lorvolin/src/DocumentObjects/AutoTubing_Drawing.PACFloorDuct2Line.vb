' Builds refrigerant tubes automatically for a floor-duct, two-line layout. It joins the outdoor
' units of the current system row by row, then runs two separate lines from that outdoor block to
' the first indoor unit. The single routine first picks a start outdoor unit and classifies every
' other outdoor unit by its exact offset from it. If any unit sits off the expected grid, it
' aborts with a message. Every tube is created through the same sequence: add a Tube, add a
' polyline shape, cross-link them through Tag and Shape, add the vertices, then refresh the length
' and redraw. Routes are computed from outdoor pins, _ouRangeRect, _iuRangeRect, _ouOffsetY and
' _iuOffsetY, which this routine only reads.
Imports System.Drawing
Imports Lorvolin.UpdateCheck
Imports Belnedex.DrawingObjects
Imports Belnedex.DrawingObjects.SdoDrawingObjectExtensions
Imports Talvato.BusinessLogic
Imports Talvato.Common
Imports Lorvolin.DocumentObjects

Namespace DocumentObjects


    Partial Public Class AutoTubing_Drawing
        Inherits AutoTubing

#Region "プロパティ"


#End Region

        ''' <summary>
        ''' Every placement relies on exact-offset checks, so outdoor pins must lie on a grid spaced
        ''' 2000 in X and Y. The result is two header tubes (plus two stubs for six units) and two
        ''' tubes to indoor unit 0. ItemAt(0) is read on both unit collections without a count
        ''' check, so at least one outdoor and one indoor unit must exist. With any outdoor count of
        ''' two or more other than 4 or 6, the first non-start unit fails the grid check and the
        ''' routine stops with the message.
        ''' </summary>
        Protected Overrides Sub PACFloorDuct_2Line_AutoTubing()
            ' Holds the two header-line points, one per outdoor row, from which the two lines to
            ' the indoor unit start. The quadrant test below fills them.
            Dim p(1) As SdoPoint

            Dim newFloorDuct As Tube
            Dim newFloorDuctShape As SdoPolylineShape

            ' Stays True only while every unit checked so far matched a known grid slot. Once one
            ' fails, later units are skipped and the routine aborts below.
            Dim ouIsComing As Boolean = True

            Dim dBComingOu As OutdoorUnit    '共通配管対象に設定されている外機
            Dim comingOurIdx As Integer      '共通配管対象に設定されている外機
            Dim ouIdx As Integer             '共通配管対象の外機の下にある外機
            Dim comingOuIdx1 As Integer      '共通配管の最後に出てくる１つ目の外機
            Dim comingOuIdx2 As Integer      '共通配管の最後に出てくる２つ目の外機
            Dim comingOuIdx3 As Integer      '共通配管の途中で出てくる１つ目の外機
            Dim comingOuIdx4 As Integer      '共通配管の途中で出てくる２つ目の外機

            comingOurIdx = 0
            ouIdx = 0
            comingOuIdx1 = 0
            comingOuIdx2 = 0
            ' -1 marks that no middle-column unit was found. The middle-column stub tubes are
            ' drawn only when these were set.
            comingOuIdx3 = -1
            comingOuIdx4 = -1

            '開始点となる外機を探す
            comingOurIdx = 0
            dBComingOu = _ts.OutdoorUnits.ItemAt(comingOurIdx)

            '左上に外機があれば優先して選択
            For ii As Integer = 1 To _ts.OutdoorUnits.Count - 1
                ' Switches to unit ii only when it is no further right and no further up than the
                ' current choice (units below sit at Y - 2000). The scan is sequential: with pins
                ' (0,0), (2000,0), (0,-2000) and (2000,-2000), index 0 stays chosen. A unit tying
                ' on both axes moves the choice to the later index.
                If Not dBComingOu.Shape.Pin.X < _ts.OutdoorUnits.ItemAt(ii).Shape.Pin.X Then
                    If Not dBComingOu.Shape.Pin.Y > _ts.OutdoorUnits.ItemAt(ii).Shape.Pin.Y Then
                        comingOurIdx = ii
                        dBComingOu = _ts.OutdoorUnits.ItemAt(comingOurIdx)
                    End If
                End If
            Next

            '合流対象の外機を確定
            For ii As Integer = 0 To _ts.OutdoorUnits.Count - 1
                ' The start unit is skipped. If two units match the same offset, the later one
                ' overwrites the stored index.
                If ii <> comingOurIdx Then
                    Dim ou As OutdoorUnit = _ts.OutdoorUnits.ItemAt(ii)

                    ' Once the flag is False, this body is skipped for all remaining units, so the
                    ' first mismatch decides the outcome.
                    If ouIsComing Then
                        ouIsComing = False
                        ' Four units form a 2x2 grid. Relative to the start unit, (+2000, 0) is
                        ' the other top unit, (+2000, -2000) is the bottom-right unit, and (0,
                        ' -2000) is the unit directly below.
                        If _ts.OutdoorUnits.Count = 4 Then
                            ' Offsets are compared within 0.0001 because the pins are Double, and
                            ' an exact equality test could miss 2000 after arithmetic.
                            If (Math.Abs(ou.Shape.Pin.X - dBComingOu.Shape.Pin.X - 2000.0#) < 0.0001) Then    '室外ユニットはX方向は必ず2000で固定
                                If (Math.Abs(ou.Shape.Pin.Y - dBComingOu.Shape.Pin.Y) < 0.0001) Then
                                    ouIsComing = True
                                    comingOuIdx1 = ii
                                ElseIf Math.Abs(dBComingOu.Shape.Pin.Y - ou.Shape.Pin.Y - 2000.0#) < 0.0001 Then
                                    ouIsComing = True
                                    comingOuIdx2 = ii
                                End If
                            ElseIf Math.Abs(ou.Shape.Pin.X - dBComingOu.Shape.Pin.X) < 0.0001 Then  '室外ユニットはX方向は必ず2000で固定
                                If (Math.Abs(dBComingOu.Shape.Pin.Y - ou.Shape.Pin.Y - 2000.0#) < 0.0001) Then
                                    ouIsComing = True
                                    ouIdx = ii
                                End If
                            End If
                        ElseIf _ts.OutdoorUnits.Count = 6 Then
                            If (Math.Abs(ou.Shape.Pin.X - dBComingOu.Shape.Pin.X - 2000.0#) < 0.0001) Then    '室外ユニットはX方向は必ず2000で固定
                                If (Math.Abs(ou.Shape.Pin.Y - dBComingOu.Shape.Pin.Y) < 0.0001) Then
                                    ouIsComing = True
                                    comingOuIdx3 = ii
                                ElseIf Math.Abs(dBComingOu.Shape.Pin.Y - ou.Shape.Pin.Y - 2000.0#) < 0.0001 Then
                                    ouIsComing = True
                                    comingOuIdx4 = ii
                                End If
                            ElseIf (Math.Abs(ou.Shape.Pin.X - dBComingOu.Shape.Pin.X - 4000.0#) < 0.0001) Then    '室外ユニットはX方向は必ず2000で固定
                                If (Math.Abs(ou.Shape.Pin.Y - dBComingOu.Shape.Pin.Y) < 0.0001) Then
                                    ouIsComing = True
                                    comingOuIdx1 = ii
                                ElseIf Math.Abs(dBComingOu.Shape.Pin.Y - ou.Shape.Pin.Y - 2000.0#) < 0.0001 Then
                                    ouIsComing = True
                                    comingOuIdx2 = ii
                                End If
                            ElseIf Math.Abs(ou.Shape.Pin.X - dBComingOu.Shape.Pin.X) < 0.0001 Then  '室外ユニットはX方向は必ず2000で固定
                                If (Math.Abs(dBComingOu.Shape.Pin.Y - ou.Shape.Pin.Y - 2000.0#) < 0.0001) Then
                                    ouIsComing = True
                                    ouIdx = ii
                                End If
                            End If

                        End If
                    End If

                    ou = Nothing
                End If
            Next

            ' The flag is False here only when some non-start unit matched no grid slot. No tube
            ' has been added yet, so exiting leaves the drawing unchanged.
            If ouIsComing = False Then
                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 29) + vbNewLine _
                                + _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            '自動追加処理
            newFloorDuct = _ts.Tubes.Add
            ' Each tube gets the same setup: a Tube model on the current floor, and a polyline on
            ' the current page whose Tag points back to it, initialised in refrigerant-pipe input
            ' mode before any vertices are added.
            newFloorDuct.Floor = _currentFloor
            newFloorDuctShape = _currentPage.Shapes.AddPolyline(1)
            newFloorDuctShape.Tag = newFloorDuct
            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(newFloorDuctShape, InputModeTypes.冷媒配管, 0)


            '１つ目の室外機を始点に設定
            newFloorDuctShape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(comingOurIdx).Shape.Pin)

            ' A row's header line sits 1000 below the unit pins, shifted by _ouOffsetY. With a pin
            ' at Y 0 and _ouOffsetY of 200, this vertex lands at Y -800. The tube goes from the
            ' start pin to that line, along it to comingOuIdx1, and back to that unit's pin.
            newFloorDuctShape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(comingOurIdx).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(comingOurIdx).Shape.Pin.Y - 1000.0# + _ouOffsetY)
            newFloorDuctShape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(comingOuIdx1).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(comingOuIdx1).Shape.Pin.Y - 1000.0# + _ouOffsetY)
            newFloorDuctShape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(comingOuIdx1).Shape.Pin)
            ' The shape is assigned and the length refreshed only after all vertices are in place,
            ' so the tube reflects the finished route.
            newFloorDuct.Shape = newFloorDuctShape
            newFloorDuct.RefreshLength()

            newFloorDuctShape.Refresh()

            ' A six-unit layout gets a short stub from the middle top unit to the header line.
            ' That unit has the start unit's Y, and its X lies between the two ends, so the stub
            ' meets the run drawn above.
            If _ts.OutdoorUnits.Count = 6 AndAlso comingOuIdx3 <> -1 Then
                newFloorDuct = _ts.Tubes.Add
                newFloorDuct.Floor = _currentFloor
                newFloorDuctShape = _currentPage.Shapes.AddPolyline(1)
                newFloorDuctShape.Tag = newFloorDuct
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(newFloorDuctShape, InputModeTypes.冷媒配管, 0)
                newFloorDuctShape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(comingOuIdx3).Shape.Pin)
                newFloorDuctShape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(comingOuIdx3).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(comingOuIdx3).Shape.Pin.Y - 1000.0# + _ouOffsetY)
                newFloorDuct.Shape = newFloorDuctShape
                newFloorDuct.RefreshLength()
                newFloorDuctShape.Refresh()
            End If

            ' The second header repeats the pattern for the bottom row, running from ouIdx, the
            ' unit below the start, to comingOuIdx2.
            newFloorDuct = _ts.Tubes.Add
            newFloorDuct.Floor = _currentFloor
            newFloorDuctShape = _currentPage.Shapes.AddPolyline(1)
            newFloorDuctShape.Tag = newFloorDuct
            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(newFloorDuctShape, InputModeTypes.冷媒配管, 0)
            newFloorDuctShape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(ouIdx).Shape.Pin)
            newFloorDuctShape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(ouIdx).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(ouIdx).Shape.Pin.Y - 1000.0# + _ouOffsetY)
            newFloorDuctShape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(comingOuIdx2).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(comingOuIdx2).Shape.Pin.Y - 1000.0# + _ouOffsetY)

            newFloorDuctShape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(comingOuIdx2).Shape.Pin)
            newFloorDuct.Shape = newFloorDuctShape
            newFloorDuct.RefreshLength()

            newFloorDuctShape.Refresh()


            ' The bottom-middle stub mirrors the top one, dropping comingOuIdx4 onto the bottom
            ' header line.
            If _ts.OutdoorUnits.Count = 6 AndAlso comingOuIdx4 <> -1 Then
                newFloorDuct = _ts.Tubes.Add
                newFloorDuct.Floor = _currentFloor
                newFloorDuctShape = _currentPage.Shapes.AddPolyline(1)
                newFloorDuctShape.Tag = newFloorDuct
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(newFloorDuctShape, InputModeTypes.冷媒配管, 0)
                newFloorDuctShape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(comingOuIdx4).Shape.Pin)
                newFloorDuctShape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(comingOuIdx4).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(comingOuIdx4).Shape.Pin.Y - 1000.0# + _ouOffsetY)
                newFloorDuct.Shape = newFloorDuctShape
                newFloorDuct.RefreshLength()
                newFloorDuctShape.Refresh()
            End If

            '自動追加処理
            Dim iu As IndoorUnit
            ' Only the first indoor unit is routed. Its FunctionPoints(0) and FunctionPoints(1)
            ' are where the two lines end.
            iu = _ts.IndoorUnits.ItemAt(0)

            ' pm is the centre of the outdoor range. For example, Left 0, Right 4000, Bottom -3000
            ' and Top 0 give pm = (2000, -1500). The indoor pin's quadrant relative to pm chooses
            ' the route.
            Dim pm As SdoPoint = New SdoPoint(_ouRangeRect.Left + (_ouRangeRect.Right - _ouRangeRect.Left) / 2.0#, _ouRangeRect.Bottom + (_ouRangeRect.Top - _ouRangeRect.Bottom) / 2.0#)

            '室外機が正方形に配置されていることを開始点としたロジック。
            Dim endPointLocation As Integer = 0

            ' The comparisons are strict, so a pin lying exactly on either centre line falls to
            ' the final Else and is treated as lower right.
            If iu.Shape.Pin.X < pm.X And iu.Shape.Pin.Y > pm.Y Then
                '左上
                endPointLocation = 0
                ' Left quadrants take the header points of the left column: the start unit for the
                ' top row and ouIdx for the bottom row.
                p(0) = New SdoPoint(_ts.OutdoorUnits.ItemAt(comingOurIdx).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(comingOurIdx).Shape.Pin.Y - 1000.0# + _ouOffsetY)
                p(1) = New SdoPoint(_ts.OutdoorUnits.ItemAt(ouIdx).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(ouIdx).Shape.Pin.Y - 1000.0# + _ouOffsetY)
            ElseIf iu.Shape.Pin.X > pm.X And iu.Shape.Pin.Y > pm.Y Then
                '右上
                endPointLocation = 1
                ' Right quadrants take the far column: comingOuIdx1 on the top header line and
                ' comingOuIdx2 on the bottom one.
                p(0) = New SdoPoint(_ts.OutdoorUnits.ItemAt(comingOuIdx1).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(comingOuIdx1).Shape.Pin.Y - 1000.0# + _ouOffsetY)
                p(1) = New SdoPoint(_ts.OutdoorUnits.ItemAt(comingOuIdx2).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(comingOuIdx2).Shape.Pin.Y - 1000.0# + _ouOffsetY)
            ElseIf iu.Shape.Pin.X < pm.X And iu.Shape.Pin.Y < pm.Y Then
                '左下
                endPointLocation = 2
                p(0) = New SdoPoint(_ts.OutdoorUnits.ItemAt(comingOurIdx).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(comingOurIdx).Shape.Pin.Y - 1000.0# + _ouOffsetY)
                p(1) = New SdoPoint(_ts.OutdoorUnits.ItemAt(ouIdx).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(ouIdx).Shape.Pin.Y - 1000.0# + _ouOffsetY)
            Else
                '右下
                endPointLocation = 3
                p(0) = New SdoPoint(_ts.OutdoorUnits.ItemAt(comingOuIdx1).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(comingOuIdx1).Shape.Pin.Y - 1000.0# + _ouOffsetY)
                p(1) = New SdoPoint(_ts.OutdoorUnits.ItemAt(comingOuIdx2).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(comingOuIdx2).Shape.Pin.Y - 1000.0# + _ouOffsetY)
            End If


            ' Two tubes are drawn. x = 0 starts at the top-row header point and x = 1 at the
            ' bottom-row one, and each ends on a different FunctionPoint of the indoor unit.
            For x As Integer = 0 To 1
                newFloorDuct = _ts.Tubes.Add
                newFloorDuct.Floor = _currentFloor
                newFloorDuctShape = _currentPage.Shapes.AddPolyline(1)
                newFloorDuctShape.Tag = newFloorDuct
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(newFloorDuctShape, InputModeTypes.冷媒配管, 0)
                newFloorDuctShape.Vertexes.Add(p(x))

                ' The routes keep the two lines apart. Vertical runs beside the outdoor block use
                ' columns 100 apart (edge plus or minus 100 versus the edge itself), and
                ' horizontal runs toward the indoor unit use _iuRangeRect.Top versus Top -
                ' _iuOffsetY.
                Select Case endPointLocation
                    Case 0
                        ' When the indoor unit lines up in X with the start unit, the x = 0 line
                        ' takes the offset height. Otherwise the x = 1 line does, so the two
                        ' horizontal runs never share a level.
                        If Math.Abs(iu.Shape.Pin.X - _ts.OutdoorUnits.ItemAt(comingOurIdx).Shape.Pin.X) < 0.0001 Then
                            If x = 0 Then
                                ' In the upper-left case, x = 0 runs down a column 100 inside the
                                ' left edge and ends on FunctionPoint 0. x = 1 uses the edge
                                ' itself and ends on FunctionPoint 1.
                                newFloorDuctShape.Vertexes.Add(_ouRangeRect.Left + 100, p(x).Y)
                                newFloorDuctShape.Vertexes.Add(_ouRangeRect.Left + 100, _iuRangeRect.Top - _iuOffsetY)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(0).Location.X, _iuRangeRect.Top - _iuOffsetY)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(0).Location.X, iu.Shape.FunctionPoints(0).Location.Y)
                            Else
                                newFloorDuctShape.Vertexes.Add(_ouRangeRect.Left, p(x).Y)
                                newFloorDuctShape.Vertexes.Add(_ouRangeRect.Left, _iuRangeRect.Top)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(1).Location.X, _iuRangeRect.Top)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(1).Location.X, iu.Shape.FunctionPoints(1).Location.Y)
                            End If

                        Else
                            ' This branch is the same route with the heights swapped: x = 0
                            ' crosses at Top and x = 1 at Top - _iuOffsetY.
                            If x = 0 Then
                                newFloorDuctShape.Vertexes.Add(_ouRangeRect.Left + 100, p(x).Y)
                                newFloorDuctShape.Vertexes.Add(_ouRangeRect.Left + 100, _iuRangeRect.Top)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(0).Location.X, _iuRangeRect.Top)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(0).Location.X, iu.Shape.FunctionPoints(0).Location.Y)
                            Else
                                newFloorDuctShape.Vertexes.Add(_ouRangeRect.Left, p(x).Y)
                                newFloorDuctShape.Vertexes.Add(_ouRangeRect.Left, _iuRangeRect.Top - _iuOffsetY)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(1).Location.X, _iuRangeRect.Top - _iuOffsetY)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(1).Location.X, iu.Shape.FunctionPoints(1).Location.Y)
                            End If
                        End If
                    ' Upper right mirrors case 0 on the right edge, with columns at Right - 100
                    ' and Right. The pairing is swapped: x = 0 ends on FunctionPoint 1 and x = 1
                    ' on FunctionPoint 0.
                    Case 1
                        ' The X alignment is checked against comingOuIdx1, the top unit of the
                        ' right column.
                        If Math.Abs(iu.Shape.Pin.X - _ts.OutdoorUnits.ItemAt(comingOuIdx1).Shape.Pin.X) < 0.0001 Then
                            If x = 0 Then

                                newFloorDuctShape.Vertexes.Add(_ouRangeRect.Right - 100, p(x).Y)
                                newFloorDuctShape.Vertexes.Add(_ouRangeRect.Right - 100, _iuRangeRect.Top - _iuOffsetY)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(1).Location.X, _iuRangeRect.Top - _iuOffsetY)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(1).Location.X, iu.Shape.FunctionPoints(1).Location.Y)
                            Else
                                newFloorDuctShape.Vertexes.Add(_ouRangeRect.Right, p(x).Y)
                                newFloorDuctShape.Vertexes.Add(_ouRangeRect.Right, _iuRangeRect.Top)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(0).Location.X, _iuRangeRect.Top)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(0).Location.X, iu.Shape.FunctionPoints(0).Location.Y)
                            End If
                        Else
                            If x = 0 Then
                                newFloorDuctShape.Vertexes.Add(_ouRangeRect.Right - 100, p(x).Y)
                                newFloorDuctShape.Vertexes.Add(_ouRangeRect.Right - 100, _iuRangeRect.Top)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(1).Location.X, _iuRangeRect.Top)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(1).Location.X, iu.Shape.FunctionPoints(1).Location.Y)
                            Else
                                newFloorDuctShape.Vertexes.Add(_ouRangeRect.Right, p(x).Y)
                                newFloorDuctShape.Vertexes.Add(_ouRangeRect.Right, _iuRangeRect.Top - _iuOffsetY)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(0).Location.X, _iuRangeRect.Top - _iuOffsetY)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(0).Location.X, iu.Shape.FunctionPoints(0).Location.Y)
                            End If
                        End If

                    ' Lower left tests the indoor pin against ouIdx, the bottom-left unit, first
                    ' by row (Y) and then by column (X).
                    Case 2
                        If Math.Abs(iu.Shape.Pin.Y - _ts.OutdoorUnits.ItemAt(ouIdx).Shape.Pin.Y) < 0.0001 Then
                            ' When the indoor unit shares the bottom row's Y, x = 0 is a plain L
                            ' along its header Y to FunctionPoint 0. x = 1 detours round the left
                            ' edge at the offset height.
                            If x = 0 Then
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(0).Location.X, p(x).Y)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(0).Location.X, iu.Shape.FunctionPoints(0).Location.Y)
                            Else
                                newFloorDuctShape.Vertexes.Add(_ouRangeRect.Left, p(x).Y)
                                newFloorDuctShape.Vertexes.Add(_ouRangeRect.Left, _iuRangeRect.Top - _iuOffsetY)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(1).Location.X, _iuRangeRect.Top - _iuOffsetY)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(1).Location.X, iu.Shape.FunctionPoints(1).Location.Y)
                            End If
                        ElseIf Math.Abs(iu.Shape.Pin.X - _ts.OutdoorUnits.ItemAt(ouIdx).Shape.Pin.X) < 0.0001 Then
                            ' When the indoor unit shares ouIdx's X, x = 0 detours via the left
                            ' edge. x = 1 drops straight from p(1).X to _iuRangeRect.Top, then
                            ' turns across to FunctionPoint 1.
                            If x = 0 Then
                                newFloorDuctShape.Vertexes.Add(_ouRangeRect.Left, p(x).Y)
                                newFloorDuctShape.Vertexes.Add(_ouRangeRect.Left, _iuRangeRect.Top - _iuOffsetY)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(0).Location.X, _iuRangeRect.Top - _iuOffsetY)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(0).Location.X, iu.Shape.FunctionPoints(0).Location.Y)
                            Else
                                newFloorDuctShape.Vertexes.Add(p(x).X, _iuRangeRect.Top)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(1).Location.X, _iuRangeRect.Top)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(1).Location.X, iu.Shape.FunctionPoints(1).Location.Y)
                            End If
                        Else
                            ' Otherwise both lines are plain L shapes: along each header Y to the
                            ' matching FunctionPoint's X, then straight to that point.
                            If x = 0 Then
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(0).Location.X, p(x).Y)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(0).Location.X, iu.Shape.FunctionPoints(0).Location.Y)
                            Else
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(1).Location.X, p(x).Y)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(1).Location.X, iu.Shape.FunctionPoints(1).Location.Y)
                            End If
                        End If

                    ' Lower right mirrors case 2 against comingOuIdx2 and the right edge, again
                    ' pairing x = 0 with FunctionPoint 1 and x = 1 with FunctionPoint 0.
                    Case 3
                        If Math.Abs(iu.Shape.Pin.Y - _ts.OutdoorUnits.ItemAt(comingOuIdx2).Shape.Pin.Y) < 0.0001 Then
                            If x = 0 Then
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(1).Location.X, p(x).Y)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(1).Location.X, iu.Shape.FunctionPoints(1).Location.Y)
                            Else
                                newFloorDuctShape.Vertexes.Add(_ouRangeRect.Right, p(x).Y)
                                newFloorDuctShape.Vertexes.Add(_ouRangeRect.Right, _iuRangeRect.Top - _iuOffsetY)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(0).Location.X, _iuRangeRect.Top - _iuOffsetY)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(0).Location.X, iu.Shape.FunctionPoints(0).Location.Y)
                            End If

                        ElseIf Math.Abs(iu.Shape.Pin.X - _ts.OutdoorUnits.ItemAt(comingOuIdx2).Shape.Pin.X) < 0.0001 Then
                            ' When the indoor unit shares comingOuIdx2's X, x = 0 detours round
                            ' the right edge at the offset height, while x = 1 drops straight from
                            ' its header point.
                            If x = 0 Then
                                newFloorDuctShape.Vertexes.Add(_ouRangeRect.Right, p(x).Y)
                                newFloorDuctShape.Vertexes.Add(_ouRangeRect.Right, _iuRangeRect.Top - _iuOffsetY)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(1).Location.X, _iuRangeRect.Top - _iuOffsetY)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(1).Location.X, iu.Shape.FunctionPoints(1).Location.Y)
                            Else
                                newFloorDuctShape.Vertexes.Add(p(x).X, _iuRangeRect.Top)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(0).Location.X, _iuRangeRect.Top)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(0).Location.X, iu.Shape.FunctionPoints(0).Location.Y)
                            End If
                        Else
                            ' With no row or column alignment, both lines are L shapes that turn
                            ' at the matching FunctionPoint's X.
                            If x = 0 Then
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(1).Location.X, p(x).Y)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(1).Location.X, iu.Shape.FunctionPoints(1).Location.Y)
                            Else
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(0).Location.X, p(x).Y)
                                newFloorDuctShape.Vertexes.Add(iu.Shape.FunctionPoints(0).Location.X, iu.Shape.FunctionPoints(0).Location.Y)
                            End If
                        End If
                End Select
                ' Each line to the indoor unit is finalised after its vertices, like the header
                ' tubes: shape link, length refresh, then redraw.
                newFloorDuct.Shape = newFloorDuctShape
                newFloorDuct.RefreshLength()
                newFloorDuctShape.Refresh()
            Next

        End Sub

    End Class
End Namespace
