' Draws the refrigerant tubes for a layout of four outdoor units and one indoor unit on the
' current page and floor. A reference outdoor unit is chosen first, and every other outdoor unit
' must then sit 2000 to its right, 2000 below it, or 2000 right and 2000 below, within 0.0001. If
' any unit fails, the user sees a warning and nothing is drawn. Two tubes then join the outdoor
' units along each row, and two more run from one column of units to the indoor unit's two
' function points. The column and the route are chosen by which quadrant around the centre of
' _ouRangeRect the indoor unit lies in. Every tube is built the same way: added to _ts.Tubes,
' given a tagged polyline, filled with vertices, then attached and refreshed.
Option Strict Off

Imports C1.Win.C1Command
Imports Belnedex.CadVariables
Imports Belnedex.DrawingObjects
Imports System.Xml.Serialization
Imports Microsoft

Namespace DocumentObjects
Partial Public Class AutoTubing_Drawing
    Inherits AutoTubing

    'GHPデュアルツインの場合のオートチューブ処理
    Protected Overrides Sub GHPDualTwinAutoTubing()

        ' Header points, one under each outdoor unit in the column nearest the indoor unit; the
        ' final loop starts one tube at each.
        Dim iuPoint(1) As SdoPoint
        Dim otherTube As Tube
        Dim otherPolyline As SdoPolylineShape
        ' Starts True so the first unit examined is tested. Once a unit matches no offset it stays
        ' False, later units are skipped, and the routine stops with a warning.
        Dim flg As Boolean = True
        Dim outdoorUnit As OutdoorUnit

        Dim index As Integer = 0
        ' The first outdoor unit is the starting candidate for the reference unit.
        outdoorUnit = _ts.OutdoorUnits.ItemAt(index)

        ' A single pass moves the candidate to any unit that is both no further right and no
        ' higher. Example: units listed as (3000,3000), (1000,3000), (3000,5000), (1000,5000) move
        ' it to item 1, skip item 2 because 1000 >= 3000 fails, and end on item 3 at (1000,5000).
        For i As Integer = 1 To _ts.OutdoorUnits.Count - 1
            If outdoorUnit.Shape.Pin.X >= _ts.OutdoorUnits.ItemAt(i).Shape.Pin.X AndAlso _
               outdoorUnit.Shape.Pin.Y <= _ts.OutdoorUnits.ItemAt(i).Shape.Pin.Y Then
                index = i
                ' index and outdoorUnit are kept in step; later code reads the reference only
                ' through index.
                outdoorUnit = _ts.OutdoorUnits.ItemAt(index)
            End If
        Next

        '室外機の位置を確認
        Dim tmpIndex1 As Integer
        ' tmpIndex1 receives the unit to the right of the reference, tmpIndex2 the unit below it,
        ' and index900_1 the diagonal unit right and below. A slot that is never matched keeps its
        ' default of 0, and when two units share a slot the later one in the list wins.
        Dim tmpIndex2 As Integer
        Dim index900_1 As Integer
        For iud As Integer = 0 To _ts.OutdoorUnits.Count - 1
            ' The reference unit itself is not tested against its own position.
            If iud <> index Then
                If flg = True Then
                    ' Cleared before the tests so that only a match on one of the three offsets
                    ' sets it back.
                    flg = False
                    ' An X exactly 2000 greater selects the right-hand column, and Y then decides
                    ' between the same row and the row 2000 lower. With the reference at
                    ' (1000,5000), (3000,5000) becomes tmpIndex1 and (3000,3000) becomes
                    ' index900_1.
                    If Math.Abs(_ts.OutdoorUnits.ItemAt(iud).Shape.Pin.X - outdoorUnit.Shape.Pin.X - 2000) < 0.0001 Then
                        If Math.Abs(_ts.OutdoorUnits.ItemAt(iud).Shape.Pin.Y - outdoorUnit.Shape.Pin.Y) < 0.0001 Then
                            flg = True
                            tmpIndex1 = iud
                        ElseIf Math.Abs(outdoorUnit.Shape.Pin.Y - _ts.OutdoorUnits.ItemAt(iud).Shape.Pin.Y - 2000) < 0.0001 Then
                            flg = True
                            index900_1 = iud
                        End If
                    ElseIf Math.Abs(_ts.OutdoorUnits.ItemAt(iud).Shape.Pin.X - outdoorUnit.Shape.Pin.X) < 0.0001 AndAlso Math.Abs(outdoorUnit.Shape.Pin.Y - _ts.OutdoorUnits.ItemAt(iud).Shape.Pin.Y - 2000) < 0.0001 Then
                        ' Same X and a Y 2000 lower is the unit directly below, e.g. (1000,3000)
                        ' for a reference at (1000,5000).
                        flg = True
                        tmpIndex2 = iud
                    End If
                End If
            End If
        Next

        ' Two main-window message texts are joined with a line break and shown as a warning. The
        ' routine then leaves before any tube is created.
        If flg = False Then
            System.Windows.Forms.MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 29) + vbNewLine + _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), System.Windows.Forms.Application.ProductName, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Top-row tube: down from the reference pin to header height (Pin.Y - 1000 + _ouOffsetY),
        ' across to the right-hand unit and up to its pin. With the pins at (1000,5000) and
        ' (3000,5000) and _ouOffsetY at 0, the vertices are (1000,5000), (1000,4000), (3000,4000),
        ' (3000,5000).
        otherTube = _ts.Tubes.Add
        otherTube.Floor = _currentFloor
        otherPolyline = _currentPage.Shapes.AddPolyline(1)
        ' The tag ties the drawn polyline back to its tube object.
        otherPolyline.Tag = otherTube
        ' The polyline is set up as refrigerant piping before any vertex is added.
        _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(otherPolyline, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
        otherPolyline.Vertexes.Add(_ts.OutdoorUnits.ItemAt(index).Shape.Pin)
        otherPolyline.Vertexes.Add(_ts.OutdoorUnits.ItemAt(index).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(index).Shape.Pin.Y - 1000 + _ouOffsetY)
        otherPolyline.Vertexes.Add(_ts.OutdoorUnits.ItemAt(tmpIndex1).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(tmpIndex1).Shape.Pin.Y - 1000 + _ouOffsetY)
        otherPolyline.Vertexes.Add(_ts.OutdoorUnits.ItemAt(tmpIndex1).Shape.Pin)
        ' Shape is assigned only after the route is complete, and RefreshLength follows it.
        ' Calling either one earlier would run it against a partly built polyline.
        otherTube.Shape = otherPolyline
        otherTube.RefreshLength()
        otherPolyline.Refresh()

        ' Bottom-row tube, built the same way between the unit below the reference and the
        ' diagonal unit.
        otherTube = _ts.Tubes.Add
        otherTube.Floor = _currentFloor
        otherPolyline = _currentPage.Shapes.AddPolyline(1)
        otherPolyline.Tag = otherTube
        _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(otherPolyline, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
        otherPolyline.Vertexes.Add(_ts.OutdoorUnits.ItemAt(tmpIndex2).Shape.Pin)
        otherPolyline.Vertexes.Add(_ts.OutdoorUnits.ItemAt(tmpIndex2).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(tmpIndex2).Shape.Pin.Y - 1000 + _ouOffsetY)
        otherPolyline.Vertexes.Add(_ts.OutdoorUnits.ItemAt(index900_1).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(index900_1).Shape.Pin.Y - 1000 + _ouOffsetY)
        otherPolyline.Vertexes.Add(_ts.OutdoorUnits.ItemAt(index900_1).Shape.Pin)
        otherTube.Shape = otherPolyline
        otherTube.RefreshLength()
        otherPolyline.Refresh()

        ' Only the first indoor unit is routed, and its pin alone decides the quadrant.
        Dim iu1 As IndoorUnit = _ts.IndoorUnits.ItemAt(0)
        ' Midpoint of _ouRangeRect. For example, Left 0, Right 4000, Bottom 2000 and Top 6000 give
        ' (2000,4000).
        Dim ouPoint As SdoPoint = New SdoPoint(_ouRangeRect.Left + (_ouRangeRect.Right - _ouRangeRect.Left) / 2, _ouRangeRect.Bottom + (_ouRangeRect.Top - _ouRangeRect.Bottom) / 2)
        ' The tests below use strict comparisons, so a pin lying exactly on either centre line
        ' falls through to the lower-right case, checkFN 3.
        Dim checkFN As Integer = 0
        '１システムの場合室内機が１－２（左右）に存在する位置か判断する
        If iu1.Shape.Pin.X < ouPoint.X And iu1.Shape.Pin.Y > ouPoint.Y Then
            '左上ユニット
            checkFN = 0
            ' Both left-hand cases start from the left column: the reference unit and the unit
            ' below it, each at header height.
            iuPoint(0) = New SdoPoint(_ts.OutdoorUnits.ItemAt(index).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(index).Shape.Pin.Y - 1000 + _ouOffsetY)
            iuPoint(1) = New SdoPoint(_ts.OutdoorUnits.ItemAt(tmpIndex2).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(tmpIndex2).Shape.Pin.Y - 1000 + _ouOffsetY)
        ElseIf iu1.Shape.Pin.X > ouPoint.X And iu1.Shape.Pin.Y > ouPoint.Y Then
            '右上ユニット
            checkFN = 1
            ' Both right-hand cases start from the right column: the right-hand unit and the
            ' diagonal unit.
            iuPoint(0) = New SdoPoint(_ts.OutdoorUnits.ItemAt(tmpIndex1).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(tmpIndex1).Shape.Pin.Y - 1000 + _ouOffsetY)
            iuPoint(1) = New SdoPoint(_ts.OutdoorUnits.ItemAt(index900_1).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(index900_1).Shape.Pin.Y - 1000 + _ouOffsetY)
        ElseIf iu1.Shape.Pin.X < ouPoint.X And iu1.Shape.Pin.Y < ouPoint.Y Then
            '左下ユニット
            checkFN = 2
            iuPoint(0) = New SdoPoint(_ts.OutdoorUnits.ItemAt(index).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(index).Shape.Pin.Y - 1000 + _ouOffsetY)
            iuPoint(1) = New SdoPoint(_ts.OutdoorUnits.ItemAt(tmpIndex2).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(tmpIndex2).Shape.Pin.Y - 1000 + _ouOffsetY)
        Else
            '右下ユニット
            checkFN = 3
            iuPoint(0) = New SdoPoint(_ts.OutdoorUnits.ItemAt(tmpIndex1).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(tmpIndex1).Shape.Pin.Y - 1000 + _ouOffsetY)
            iuPoint(1) = New SdoPoint(_ts.OutdoorUnits.ItemAt(index900_1).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(index900_1).Shape.Pin.Y - 1000 + _ouOffsetY)
        End If

        ' Two tubes are drawn, each starting at its own header point and ending at one of the
        ' indoor unit's two function points. Which function point each tube gets depends on the
        ' side.
        For holusu As Integer = 0 To 1
            otherTube = _ts.Tubes.Add
            otherTube.Floor = _currentFloor
            otherPolyline = _currentPage.Shapes.AddPolyline(1)
            otherPolyline.Tag = otherTube
            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(otherPolyline, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
            otherPolyline.Vertexes.Add(iuPoint(holusu))
            ' Each case adds the remaining vertices as axis-aligned segments, ending exactly on a
            ' function point.
            Select Case checkFN
                Case 0  '左上ユニット
                    ' When the indoor unit shares the reference column, tube 0 runs down at Left +
                    ' 100 to the lane at _iuRangeRect.Top - _iuOffsetY. Tube 1 runs down at Left
                    ' to the lane at _iuRangeRect.Top. The two lines therefore stay 100 apart
                    ' vertically and _iuOffsetY apart horizontally.
                    If Math.Abs(iu1.Shape.Pin.X - _ts.OutdoorUnits.ItemAt(index).Shape.Pin.X) < 0.0001 Then
                        If holusu = 0 Then
                            otherPolyline.Vertexes.Add(_ouRangeRect.Left + 100, iuPoint(holusu).Y)
                            otherPolyline.Vertexes.Add(_ouRangeRect.Left + 100, _iuRangeRect.Top - _iuOffsetY)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(0).Location.X, _iuRangeRect.Top - _iuOffsetY)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(0).Location.X, iu1.Shape.FunctionPoints(0).Location.Y)
                        Else
                            otherPolyline.Vertexes.Add(_ouRangeRect.Left, iuPoint(holusu).Y)
                            otherPolyline.Vertexes.Add(_ouRangeRect.Left, _iuRangeRect.Top)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(1).Location.X, _iuRangeRect.Top)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(1).Location.X, iu1.Shape.FunctionPoints(1).Location.Y)
                        End If
                    Else
                        ' Otherwise the lanes swap: tube 0 takes _iuRangeRect.Top and tube 1 takes
                        ' the lane offset by _iuOffsetY.
                        If holusu = 0 Then
                            otherPolyline.Vertexes.Add(_ouRangeRect.Left + 100, iuPoint(holusu).Y)
                            otherPolyline.Vertexes.Add(_ouRangeRect.Left + 100, _iuRangeRect.Top)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(0).Location.X, _iuRangeRect.Top)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(0).Location.X, iu1.Shape.FunctionPoints(0).Location.Y)
                        Else
                            otherPolyline.Vertexes.Add(_ouRangeRect.Left, iuPoint(holusu).Y)
                            otherPolyline.Vertexes.Add(_ouRangeRect.Left, _iuRangeRect.Top - _iuOffsetY)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(1).Location.X, _iuRangeRect.Top - _iuOffsetY)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(1).Location.X, iu1.Shape.FunctionPoints(1).Location.Y)
                        End If
                    End If

                ' Mirror of the upper-left case on the right edge, using Right - 100 and Right.
                ' Here tube 0 ends at FunctionPoints(1) and tube 1 at FunctionPoints(0).
                Case 1  '右上ユニット
                    If Math.Abs(iu1.Shape.Pin.X - _ts.OutdoorUnits.ItemAt(tmpIndex1).Shape.Pin.X) < 0.0001 Then
                        If holusu = 0 Then
                            otherPolyline.Vertexes.Add(_ouRangeRect.Right - 100, iuPoint(holusu).Y)
                            otherPolyline.Vertexes.Add(_ouRangeRect.Right - 100, _iuRangeRect.Top - _iuOffsetY)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(1).Location.X, _iuRangeRect.Top - _iuOffsetY)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(1).Location.X, iu1.Shape.FunctionPoints(1).Location.Y)
                        Else
                            otherPolyline.Vertexes.Add(_ouRangeRect.Right, iuPoint(holusu).Y)
                            otherPolyline.Vertexes.Add(_ouRangeRect.Right, _iuRangeRect.Top)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(0).Location.X, _iuRangeRect.Top)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(0).Location.X, iu1.Shape.FunctionPoints(0).Location.Y)
                        End If
                    Else
                        If holusu = 0 Then
                            otherPolyline.Vertexes.Add(_ouRangeRect.Right - 100, iuPoint(holusu).Y)
                            otherPolyline.Vertexes.Add(_ouRangeRect.Right - 100, _iuRangeRect.Top)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(1).Location.X, _iuRangeRect.Top)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(1).Location.X, iu1.Shape.FunctionPoints(1).Location.Y)
                        Else
                            otherPolyline.Vertexes.Add(_ouRangeRect.Right, iuPoint(holusu).Y)
                            otherPolyline.Vertexes.Add(_ouRangeRect.Right, _iuRangeRect.Top - _iuOffsetY)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(0).Location.X, _iuRangeRect.Top - _iuOffsetY)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(0).Location.X, iu1.Shape.FunctionPoints(0).Location.Y)
                        End If
                    End If

                Case 2  '左下ユニット
                    ' Indoor unit in the same row as the lower-left outdoor unit. Tube 0 runs
                    ' straight across at header height to function point 0, while tube 1 goes out
                    ' to the left edge and around through the lane offset by _iuOffsetY.
                    If Math.Abs(iu1.Shape.Pin.Y - _ts.OutdoorUnits.ItemAt(tmpIndex2).Shape.Pin.Y) < 0.0001 Then
                        If holusu = 0 Then
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(0).Location.X, iuPoint(holusu).Y)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(0).Location.X, iu1.Shape.FunctionPoints(0).Location.Y)
                        Else
                            otherPolyline.Vertexes.Add(_ouRangeRect.Left, iuPoint(holusu).Y)
                            otherPolyline.Vertexes.Add(_ouRangeRect.Left, _iuRangeRect.Top - _iuOffsetY)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(1).Location.X, _iuRangeRect.Top - _iuOffsetY)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(1).Location.X, iu1.Shape.FunctionPoints(1).Location.Y)
                        End If
                    ElseIf Math.Abs(iu1.Shape.Pin.X - _ts.OutdoorUnits.ItemAt(tmpIndex2).Shape.Pin.X) < 0.0001 Then
                        ' Same column as that outdoor unit. Tube 0 goes around through the left
                        ' edge and the offset lane. Tube 1 drops straight from its header point to
                        ' _iuRangeRect.Top, then crosses to function point 1.
                        If holusu = 0 Then
                            otherPolyline.Vertexes.Add(_ouRangeRect.Left, iuPoint(holusu).Y)
                            otherPolyline.Vertexes.Add(_ouRangeRect.Left, _iuRangeRect.Top - _iuOffsetY)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(0).Location.X, _iuRangeRect.Top - _iuOffsetY)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(0).Location.X, iu1.Shape.FunctionPoints(0).Location.Y)
                        Else
                            otherPolyline.Vertexes.Add(iuPoint(holusu).X, _iuRangeRect.Top)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(1).Location.X, _iuRangeRect.Top)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(1).Location.X, iu1.Shape.FunctionPoints(1).Location.Y)
                        End If
                    Else
                        ' Neither aligned: each tube makes a single bend, across at its header
                        ' height and then straight to its function point.
                        If holusu = 0 Then
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(0).Location.X, iuPoint(holusu).Y)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(0).Location.X, iu1.Shape.FunctionPoints(0).Location.Y)
                        Else
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(1).Location.X, iuPoint(holusu).Y)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(1).Location.X, iu1.Shape.FunctionPoints(1).Location.Y)
                        End If
                    End If

                Case 3  '右下ユニット
                    ' Mirror of the lower-left case using the diagonal unit and the right edge,
                    ' with the function points swapped between the two tubes.
                    If Math.Abs(iu1.Shape.Pin.Y - _ts.OutdoorUnits.ItemAt(index900_1).Shape.Pin.Y) < 0.0001 Then
                        If holusu = 0 Then
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(1).Location.X, iuPoint(holusu).Y)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(1).Location.X, iu1.Shape.FunctionPoints(1).Location.Y)
                        Else
                            otherPolyline.Vertexes.Add(_ouRangeRect.Right, iuPoint(holusu).Y)
                            otherPolyline.Vertexes.Add(_ouRangeRect.Right, _iuRangeRect.Top - _iuOffsetY)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(0).Location.X, _iuRangeRect.Top - _iuOffsetY)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(0).Location.X, iu1.Shape.FunctionPoints(0).Location.Y)
                        End If
                    ElseIf Math.Abs(iu1.Shape.Pin.X - _ts.OutdoorUnits.ItemAt(index900_1).Shape.Pin.X) < 0.0001 Then
                        ' Same column as the diagonal unit: tube 0 goes around by the right edge,
                        ' and tube 1 drops straight to _iuRangeRect.Top.
                        If holusu = 0 Then
                            otherPolyline.Vertexes.Add(_ouRangeRect.Right, iuPoint(holusu).Y)
                            otherPolyline.Vertexes.Add(_ouRangeRect.Right, _iuRangeRect.Top - _iuOffsetY)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(1).Location.X, _iuRangeRect.Top - _iuOffsetY)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(1).Location.X, iu1.Shape.FunctionPoints(1).Location.Y)
                        Else
                            otherPolyline.Vertexes.Add(iuPoint(holusu).X, _iuRangeRect.Top)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(0).Location.X, _iuRangeRect.Top)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(0).Location.X, iu1.Shape.FunctionPoints(0).Location.Y)
                        End If
                    Else
                        ' Neither aligned: two single-bend routes, with tube 0 ending at function
                        ' point 1 and tube 1 at function point 0.
                        If holusu = 0 Then
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(1).Location.X, iuPoint(holusu).Y)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(1).Location.X, iu1.Shape.FunctionPoints(1).Location.Y)
                        Else
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(0).Location.X, iuPoint(holusu).Y)
                            otherPolyline.Vertexes.Add(iu1.Shape.FunctionPoints(0).Location.X, iu1.Shape.FunctionPoints(0).Location.Y)
                        End If
                    End If

            End Select

            ' The same finishing order as the row tubes: attach the completed polyline,
            ' recalculate the length, then redraw.
            otherTube.Shape = otherPolyline
            otherTube.RefreshLength()
            otherPolyline.Refresh()

        Next

    End Sub

End Class
End Namespace
