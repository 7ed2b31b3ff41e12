' Draws tubing automatically for outdoor units that are expected to form a 2x2 grid spaced 200
' apart, plus the first indoor unit. The single method first picks the top-left outdoor unit as
' the base. It then checks that every other outdoor unit sits exactly right of, below, or
' below-right of that base, and stops with a warning if any does not. Next it adds one bridging
' tube for the upper pair and one for the lower pair. Last, it adds two tubes from the column
' nearest the indoor unit to that unit's two function points, with the route chosen by the
' quadrant of the outdoor range that the indoor unit lies in.
Imports Belnedex.DrawingObjects

Namespace DocumentObjects
    Partial Public Class AutoTubing

        ''' <summary>
        ''' Reads outdoor unit 0, indoor unit 0 and that indoor unit's FunctionPoints(0) and (1)
        ''' without checking counts, so callers are expected to have at least one unit of each kind
        ''' and two function points on the indoor shape. Each tube goes into _ts.Tubes and its
        ''' polyline onto _ts.SdoPage, and each polyline is linked to its tube in both directions
        ''' through Tag and Shape.
        ''' </summary>
        Protected Overridable Sub GHPDualTwinAutoTubing()
            ' Where the two indoor-unit tubes begin: index 0 on the upper row's bridge, index 1 on
            ' the lower row's bridge.
            Dim startPoints(1) As SdoPoint
            Dim newTube As Tube
            Dim polyline As SdoPolylineShape
            Dim isValid As Boolean = True
            Dim baseUnit As OutdoorUnit
            Dim baseIndex As Integer = 0
            baseUnit = _ts.OutdoorUnits.ItemAt(baseIndex)
            ' Indices into _ts.OutdoorUnits of the units below, right of and below-right of the
            ' base; each keeps 0 unless the validation loop assigns it.
            Dim lowerIndex, rightIndex, lowerRightIndex As Integer
            Dim firstIndoorUnit As IndoorUnit
            Dim center As SdoPoint
            Dim quadrant As Integer

            ' Each unit is compared with the current base, which moves whenever a unit is at least
            ' as far left and at least as high (Y not smaller). For units at (0,200), (200,200),
            ' (0,0), (200,0), no later unit passes both tests, so the base stays index 0, the
            ' top-left.
            For i As Integer = 1 To _ts.OutdoorUnits.Count - 1
                If baseUnit.Shape.Pin.X >= _ts.OutdoorUnits.ItemAt(i).Shape.Pin.X AndAlso baseUnit.Shape.Pin.Y <= _ts.OutdoorUnits.ItemAt(i).Shape.Pin.Y Then
                    baseIndex = i
                    baseUnit = _ts.OutdoorUnits.ItemAt(baseIndex)
                End If
            Next

            ' Every non-base unit must match one of three exact offsets from the base. The first
            ' unit that matches none leaves isValid False, and the remaining units are then
            ' skipped. With the grid above, unit 1 becomes rightIndex, unit 2 becomes lowerIndex
            ' (0-0 = 0 in X, 200-0-200 = 0 in Y) and unit 3 becomes lowerRightIndex.
            For i As Integer = 0 To _ts.OutdoorUnits.Count - 1
                If i <> baseIndex Then
                    If isValid Then
                        isValid = False
                        ' Positions are doubles, so equality is tested within 0.0001. This branch
                        ' catches units exactly 200 to the right of the base.
                        If Math.Abs(_ts.OutdoorUnits.ItemAt(i).Shape.Pin.X - baseUnit.Shape.Pin.X - 200) < 0.0001 Then
                            If Math.Abs(_ts.OutdoorUnits.ItemAt(i).Shape.Pin.Y - baseUnit.Shape.Pin.Y) < 0.0001 Then
                                isValid = True
                                rightIndex = i
                            ElseIf Math.Abs(baseUnit.Shape.Pin.Y - _ts.OutdoorUnits.ItemAt(i).Shape.Pin.Y - 200) < 0.0001 Then
                                isValid = True
                                lowerRightIndex = i
                            End If
                        ElseIf Math.Abs(_ts.OutdoorUnits.ItemAt(i).Shape.Pin.X - baseUnit.Shape.Pin.X) < 0.0001 AndAlso Math.Abs(baseUnit.Shape.Pin.Y - _ts.OutdoorUnits.ItemAt(i).Shape.Pin.Y - 200) < 0.0001 Then
                            isValid = True
                            lowerIndex = i
                        End If
                    End If
                End If
            Next

            ' The check finishes before any Tubes.Add, so a rejected layout leaves the document
            ' unchanged. The warning joins message texts 29 and 30 with a line break.
            If Not isValid Then
                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 29) & vbCrLf & _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            ' Upper bridge: four vertices make a U from the base pin to the right unit's pin,
            ' turning at pin Y - 100 + _ouOffsetY. With the base at (0,200), the right unit at
            ' (200,200) and _ouOffsetY = 0, the path is (0,200), (0,100), (200,100), (200,200).
            newTube = _ts.Tubes.Add()
            ' The polyline is set up for refrigerant tubing by the wrapper before its vertices are
            ' added. Refresh is called only after the last vertex.
            polyline = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
            polyline.Tag = newTube
            newTube.Shape = polyline
            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(polyline, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
            polyline.Vertexes.Add(_ts.OutdoorUnits.ItemAt(baseIndex).Shape.Pin)
            polyline.Vertexes.Add(_ts.OutdoorUnits.ItemAt(baseIndex).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(baseIndex).Shape.Pin.Y - 100 + _ouOffsetY)
            polyline.Vertexes.Add(_ts.OutdoorUnits.ItemAt(rightIndex).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(rightIndex).Shape.Pin.Y - 100 + _ouOffsetY)
            polyline.Vertexes.Add(_ts.OutdoorUnits.ItemAt(rightIndex).Shape.Pin)
            polyline.Refresh()

            ' Lower bridge, built the same way between the lower and lower-right units.
            newTube = _ts.Tubes.Add()
            polyline = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
            polyline.Tag = newTube
            newTube.Shape = polyline
            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(polyline, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
            polyline.Vertexes.Add(_ts.OutdoorUnits.ItemAt(lowerIndex).Shape.Pin)
            polyline.Vertexes.Add(_ts.OutdoorUnits.ItemAt(lowerIndex).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(lowerIndex).Shape.Pin.Y - 100 + _ouOffsetY)
            polyline.Vertexes.Add(_ts.OutdoorUnits.ItemAt(lowerRightIndex).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(lowerRightIndex).Shape.Pin.Y - 100 + _ouOffsetY)
            polyline.Vertexes.Add(_ts.OutdoorUnits.ItemAt(lowerRightIndex).Shape.Pin)
            polyline.Refresh()

            ' The center of _ouRangeRect splits the outdoor area into four quadrants. The first
            ' indoor unit's pin decides which outdoor column feeds it and how the two tubes are
            ' routed.
            firstIndoorUnit = _ts.IndoorUnits.ItemAt(0)
            center = New SdoPoint(_ouRangeRect.Left + (_ouRangeRect.Right - _ouRangeRect.Left) / 2, _ouRangeRect.Bottom + (_ouRangeRect.Top - _ouRangeRect.Bottom) / 2)
            quadrant = 0
            ' Quadrant 0 is X left of and Y above the center, 1 is right and above, 2 is left and
            ' below. Anything else, including a pin exactly on a center line, falls to 3.
            If firstIndoorUnit.Shape.Pin.X < center.X And firstIndoorUnit.Shape.Pin.Y > center.Y Then
                quadrant = 0
                ' For quadrants on the left (0 and 2), both tubes start at the left column's bend
                ' corners, which are the points where the bridges turn at Y - 100 + _ouOffsetY.
                startPoints(0) = New SdoPoint(_ts.OutdoorUnits.ItemAt(baseIndex).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(baseIndex).Shape.Pin.Y - 100 + _ouOffsetY)
                startPoints(1) = New SdoPoint(_ts.OutdoorUnits.ItemAt(lowerIndex).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(lowerIndex).Shape.Pin.Y - 100 + _ouOffsetY)
            ElseIf firstIndoorUnit.Shape.Pin.X > center.X And firstIndoorUnit.Shape.Pin.Y > center.Y Then
                quadrant = 1
                ' For quadrants on the right (1 and 3), both tubes start at the right column's
                ' bend corners instead.
                startPoints(0) = New SdoPoint(_ts.OutdoorUnits.ItemAt(rightIndex).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(rightIndex).Shape.Pin.Y - 100 + _ouOffsetY)
                startPoints(1) = New SdoPoint(_ts.OutdoorUnits.ItemAt(lowerRightIndex).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(lowerRightIndex).Shape.Pin.Y - 100 + _ouOffsetY)
            ElseIf firstIndoorUnit.Shape.Pin.X < center.X And firstIndoorUnit.Shape.Pin.Y < center.Y Then
                quadrant = 2
                startPoints(0) = New SdoPoint(_ts.OutdoorUnits.ItemAt(baseIndex).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(baseIndex).Shape.Pin.Y - 100 + _ouOffsetY)
                startPoints(1) = New SdoPoint(_ts.OutdoorUnits.ItemAt(lowerIndex).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(lowerIndex).Shape.Pin.Y - 100 + _ouOffsetY)
            Else
                quadrant = 3
                startPoints(0) = New SdoPoint(_ts.OutdoorUnits.ItemAt(rightIndex).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(rightIndex).Shape.Pin.Y - 100 + _ouOffsetY)
                startPoints(1) = New SdoPoint(_ts.OutdoorUnits.ItemAt(lowerRightIndex).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(lowerRightIndex).Shape.Pin.Y - 100 + _ouOffsetY)
            End If

            ' Each pass creates one tube. The routes keep the two tubes on separate parallel lines
            ' so they do not overlap.
            For index As Integer = 0 To 1
                newTube = _ts.Tubes.Add()
                polyline = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                polyline.Tag = newTube
                newTube.Shape = polyline
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(polyline, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                polyline.Vertexes.Add(startPoints(index))
                Select Case quadrant
                    Case 0
                        ' The indoor unit is in the base's column. Tube 0 runs down at
                        ' _ouRangeRect.Left + 10 and across at _iuRangeRect.Top - _iuOffsetY to
                        ' FunctionPoints(0). Tube 1 runs down at Left and across at
                        ' _iuRangeRect.Top to FunctionPoints(1). With Left = 0, the vertical runs
                        ' are at X = 10 and X = 0.
                        If Math.Abs(firstIndoorUnit.Shape.Pin.X - _ts.OutdoorUnits.ItemAt(baseIndex).Shape.Pin.X) < 0.0001 Then
                            If index = 0 Then
                                polyline.Vertexes.Add(_ouRangeRect.Left + 10, startPoints(index).Y)
                                polyline.Vertexes.Add(_ouRangeRect.Left + 10, _iuRangeRect.Top - _iuOffsetY)
                                polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(0).Location.X, _iuRangeRect.Top - _iuOffsetY)
                                polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(0).Location.X, firstIndoorUnit.Shape.FunctionPoints(0).Location.Y)
                            Else
                                polyline.Vertexes.Add(_ouRangeRect.Left, startPoints(index).Y)
                                polyline.Vertexes.Add(_ouRangeRect.Left, _iuRangeRect.Top)
                                polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(1).Location.X, _iuRangeRect.Top)
                                polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(1).Location.X, firstIndoorUnit.Shape.FunctionPoints(1).Location.Y)
                            End If
                        ElseIf index = 0 Then
                            polyline.Vertexes.Add(_ouRangeRect.Left + 10, startPoints(index).Y)
                            polyline.Vertexes.Add(_ouRangeRect.Left + 10, _iuRangeRect.Top)
                            polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(0).Location.X, _iuRangeRect.Top)
                            polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(0).Location.X, firstIndoorUnit.Shape.FunctionPoints(0).Location.Y)
                        Else
                            polyline.Vertexes.Add(_ouRangeRect.Left, startPoints(index).Y)
                            polyline.Vertexes.Add(_ouRangeRect.Left, _iuRangeRect.Top - _iuOffsetY)
                            polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(1).Location.X, _iuRangeRect.Top - _iuOffsetY)
                            polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(1).Location.X, firstIndoorUnit.Shape.FunctionPoints(1).Location.Y)
                        End If
                    ' Quadrant 1 mirrors quadrant 0 on the right edge, using Right - 10 and Right.
                    ' The function points also swap, so tube 0 ends at FunctionPoints(1) and tube
                    ' 1 at FunctionPoints(0).
                    Case 1
                        If Math.Abs(firstIndoorUnit.Shape.Pin.X - _ts.OutdoorUnits.ItemAt(rightIndex).Shape.Pin.X) < 0.0001 Then
                            If index = 0 Then
                                polyline.Vertexes.Add(_ouRangeRect.Right - 10, startPoints(index).Y)
                                polyline.Vertexes.Add(_ouRangeRect.Right - 10, _iuRangeRect.Top - _iuOffsetY)
                                polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(1).Location.X, _iuRangeRect.Top - _iuOffsetY)
                                polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(1).Location.X, firstIndoorUnit.Shape.FunctionPoints(1).Location.Y)
                            Else
                                polyline.Vertexes.Add(_ouRangeRect.Right, startPoints(index).Y)
                                polyline.Vertexes.Add(_ouRangeRect.Right, _iuRangeRect.Top)
                                polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(0).Location.X, _iuRangeRect.Top)
                                polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(0).Location.X, firstIndoorUnit.Shape.FunctionPoints(0).Location.Y)
                            End If
                        ElseIf index = 0 Then
                            polyline.Vertexes.Add(_ouRangeRect.Right - 10, startPoints(index).Y)
                            polyline.Vertexes.Add(_ouRangeRect.Right - 10, _iuRangeRect.Top)
                            polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(1).Location.X, _iuRangeRect.Top)
                            polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(1).Location.X, firstIndoorUnit.Shape.FunctionPoints(1).Location.Y)
                        Else
                            polyline.Vertexes.Add(_ouRangeRect.Right, startPoints(index).Y)
                            polyline.Vertexes.Add(_ouRangeRect.Right, _iuRangeRect.Top - _iuOffsetY)
                            polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(0).Location.X, _iuRangeRect.Top - _iuOffsetY)
                            polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(0).Location.X, firstIndoorUnit.Shape.FunctionPoints(0).Location.Y)
                        End If
                    ' The indoor unit shares the lower unit's Y. Tube 0 goes straight across at
                    ' its start height and then to FunctionPoints(0). Tube 1 detours around the
                    ' left edge at Top - _iuOffsetY to reach FunctionPoints(1).
                    Case 2
                        If Math.Abs(firstIndoorUnit.Shape.Pin.Y - _ts.OutdoorUnits.ItemAt(lowerIndex).Shape.Pin.Y) < 0.0001 Then
                            If index = 0 Then
                                polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(0).Location.X, startPoints(index).Y)
                                polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(0).Location.X, firstIndoorUnit.Shape.FunctionPoints(0).Location.Y)
                            Else
                                polyline.Vertexes.Add(_ouRangeRect.Left, startPoints(index).Y)
                                polyline.Vertexes.Add(_ouRangeRect.Left, _iuRangeRect.Top - _iuOffsetY)
                                polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(1).Location.X, _iuRangeRect.Top - _iuOffsetY)
                                polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(1).Location.X, firstIndoorUnit.Shape.FunctionPoints(1).Location.Y)
                            End If
                        ElseIf Math.Abs(firstIndoorUnit.Shape.Pin.X - _ts.OutdoorUnits.ItemAt(lowerIndex).Shape.Pin.X) < 0.0001 Then
                            If index = 0 Then
                                polyline.Vertexes.Add(_ouRangeRect.Left, startPoints(index).Y)
                                polyline.Vertexes.Add(_ouRangeRect.Left, _iuRangeRect.Top - _iuOffsetY)
                                polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(0).Location.X, _iuRangeRect.Top - _iuOffsetY)
                                polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(0).Location.X, firstIndoorUnit.Shape.FunctionPoints(0).Location.Y)
                            Else
                                polyline.Vertexes.Add(startPoints(index).X, _iuRangeRect.Top)
                                polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(1).Location.X, _iuRangeRect.Top)
                                polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(1).Location.X, firstIndoorUnit.Shape.FunctionPoints(1).Location.Y)
                            End If
                        ElseIf index = 0 Then
                            polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(0).Location.X, startPoints(index).Y)
                            polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(0).Location.X, firstIndoorUnit.Shape.FunctionPoints(0).Location.Y)
                        Else
                            polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(1).Location.X, startPoints(index).Y)
                            polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(1).Location.X, firstIndoorUnit.Shape.FunctionPoints(1).Location.Y)
                        End If
                    ' Quadrant 3 mirrors quadrant 2 using the lower-right unit and the right edge.
                    ' Tube 0 targets FunctionPoints(1) and tube 1 targets FunctionPoints(0).
                    Case 3
                        If Math.Abs(firstIndoorUnit.Shape.Pin.Y - _ts.OutdoorUnits.ItemAt(lowerRightIndex).Shape.Pin.Y) < 0.0001 Then
                            If index = 0 Then
                                polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(1).Location.X, startPoints(index).Y)
                                polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(1).Location.X, firstIndoorUnit.Shape.FunctionPoints(1).Location.Y)
                            Else
                                polyline.Vertexes.Add(_ouRangeRect.Right, startPoints(index).Y)
                                polyline.Vertexes.Add(_ouRangeRect.Right, _iuRangeRect.Top - _iuOffsetY)
                                polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(0).Location.X, _iuRangeRect.Top - _iuOffsetY)
                                polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(0).Location.X, firstIndoorUnit.Shape.FunctionPoints(0).Location.Y)
                            End If
                        ElseIf Math.Abs(firstIndoorUnit.Shape.Pin.X - _ts.OutdoorUnits.ItemAt(lowerRightIndex).Shape.Pin.X) < 0.0001 Then
                            If index = 0 Then
                                polyline.Vertexes.Add(_ouRangeRect.Right, startPoints(index).Y)
                                polyline.Vertexes.Add(_ouRangeRect.Right, _iuRangeRect.Top - _iuOffsetY)
                                polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(1).Location.X, _iuRangeRect.Top - _iuOffsetY)
                                polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(1).Location.X, firstIndoorUnit.Shape.FunctionPoints(1).Location.Y)
                            Else
                                polyline.Vertexes.Add(startPoints(index).X, _iuRangeRect.Top)
                                polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(0).Location.X, _iuRangeRect.Top)
                                polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(0).Location.X, firstIndoorUnit.Shape.FunctionPoints(0).Location.Y)
                            End If
                        ElseIf index = 0 Then
                            polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(1).Location.X, startPoints(index).Y)
                            polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(1).Location.X, firstIndoorUnit.Shape.FunctionPoints(1).Location.Y)
                        Else
                            polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(0).Location.X, startPoints(index).Y)
                            polyline.Vertexes.Add(firstIndoorUnit.Shape.FunctionPoints(0).Location.X, firstIndoorUnit.Shape.FunctionPoints(0).Location.Y)
                        End If
                End Select
                ' Redraws only after the full route has been added, one refresh per tube.
                polyline.Refresh()
            Next
        End Sub
    End Class
End Namespace
