' Draws refrigerant piping on the current floor page for a system with exactly one indoor unit,
' and does nothing when there are zero or several indoor units. Each outdoor unit gets a short
' stub, and a horizontal header joins the stub ends. Each indoor function point gets its own stub
' and header. A route then runs from the right end of the outdoor header to the indoor unit's pin
' X. Every segment is a separate Tube in _ts.Tubes that owns a two-vertex polyline tagged with
' that tube, and the route shape depends on how _iuRangeRect lies against _ouRangeRect.
Option Strict Off
Imports System.Math
Imports PpgCalculationOperators
Imports Belnedex
Imports Belnedex.DrawingObjects
Imports LorvolinCalculation
Imports Lorvolin.UpdateCheck
Imports Lorvolin.FixedDataObjects

Namespace DocumentObjects
    Partial Public Class AutoTubing_Drawing
        Inherits AutoTubing
        'Attributes

        ''' <summary>
        '''   PACフロア内配管(１系統)を作成する
        ''' </summary>
        Protected Overrides Sub PACFloorDuct_1Line_AutoTubing()
            Dim currentTube As Tube
            Dim currentShape As SdoPolylineShape
            ' Point carries the current route end from one segment to the next, so later segments
            ' start where earlier ones stopped.
            Dim Point As SdoPoint
            Dim minX As SdoPoint
            Dim maxX As SdoPoint
            If _ts.IndoorUnits.Count = 1 Then
                Dim OUSortedList As SortedList(Of Double, Lorvolin.FixedDataObjects.FixedOutdoorUnit)
                Dim index As Integer
                ' Checks the outdoor range's Top minus Bottom. When it exceeds 2000, the routine
                ' warns and exits before adding any tube.
                If _ouRangeRect.Top - _ouRangeRect.Bottom > 2000 Then
                    MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 20) & vbCrLf & _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30),
                                    Application.ProductName,
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                ' Set when two outdoor units share a pin X, or when the drawing order differs from
                ' the configured order.
                Dim blsOuIndexError As Boolean = False
                ' Keyed by pin X, so Values come out ordered left to right; for example, pins at
                ' 3000, 500 and 1800 give the order 500, 1800, 3000.
                OUSortedList = New SortedList(Of Double, Lorvolin.FixedDataObjects.FixedOutdoorUnit)
                For Each oU As OutdoorUnit In _ts.OutdoorUnits
                    ' The key is the pin X, so the list orders units from left to right.
                    ' Two outdoor units sharing the same X are reported with the order warning.
                    If OUSortedList.ContainsKey(oU.Shape.Pin.X) Then
                        blsOuIndexError = True
                        Exit For
                    End If
                    OUSortedList.Add(oU.Shape.Pin.X, oU.Master)
                Next
                '室外機の並び順（X座標順）と設定上の室外機の順序が一致しているかチェックする
                index = 0
                ' The configured list is read from index 1. When a duplicate X was already found,
                ' the range is 1 To 0, so the loop body never runs.
                For i As Integer = 1 To If(blsOuIndexError, 0, _ts.SetOutdoorUnit.SetOutdoorUnits.Count)
                    ' Fails when the configured list holds more units than the sorted list, or
                    ' when the unit at the same position has a different Key.
                    If index >= OUSortedList.Count OrElse CType(_ts.SetOutdoorUnit.SetOutdoorUnits(i), Lorvolin.FixedDataObjects.FixedOutdoorUnit).Key _
                        <> OUSortedList.Values(index).Key Then
                        blsOuIndexError = True
                        Exit For
                    End If
                    index += 1
                Next
                ' Shows a warning made of two text resources and exits, so a wrongly ordered
                ' layout gets no tubes at all.
                If blsOuIndexError = True Then
                    MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 29) & vbCrLf & _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30),
                        Application.ProductName,
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                '各室外機から配管を引き、X座標の最小点から最大点へ配管線を引く。
                minX = New Belnedex.DrawingObjects.SdoPoint(0, 0)
                maxX = New Belnedex.DrawingObjects.SdoPoint(0, 0)
                ' Draws one stub per outdoor unit, from its pin to a drop point 1000 minus
                ' _ouOffsetY lower in Y.
                For Each oU As OutdoorUnit In _ts.OutdoorUnits
                    currentTube = _ts.Tubes.Add
                    currentTube.Floor = _currentFloor
                    ' Each segment follows the same sequence: add a Tube with the current floor,
                    ' add a polyline tagged with it, initialize it as refrigerant piping, add the
                    ' vertices, assign Shape, then recompute the length and redraw.
                    currentShape = _currentPage.Shapes.AddPolyline(1)
                    currentShape.Tag = currentTube
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(currentShape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                    currentShape.Vertexes.Add(oU.Shape.Pin)
                    Point = New SdoPoint(oU.Shape.Pin.X, oU.Shape.Pin.Y - 1000 + _ouOffsetY)
                    currentShape.Vertexes.Add(Point)
                    currentTube.Shape = currentShape
                    currentTube.RefreshLength()
                    currentShape.Refresh()
                    ' For example, drop points at X = 500, 2000 and 3500 leave minX.X at 500 and
                    ' maxX.X at 3500, with Y taken from the first drop point.
                    If minX.Y = 0 Then
                        minX = Point
                    Else
                        If Point.X < minX.X Then minX.X = Point.X
                    End If
                    If maxX.Y = 0 Then
                        maxX = Point
                    Else
                        If Point.X > maxX.X Then maxX.X = Point.X
                    End If
                Next
                ' The outdoor header runs from minX to maxX. Its right end, maxX, is where every
                ' later route starts.
                currentTube = _ts.Tubes.Add
                currentTube.Floor = _currentFloor
                currentShape = _currentPage.Shapes.AddPolyline(1)
                currentShape.Tag = currentTube
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(currentShape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                currentShape.Vertexes.Add(minX)
                currentShape.Vertexes.Add(maxX)
                currentTube.Shape = currentShape
                currentTube.RefreshLength()
                currentShape.Refresh()
                '室内ユニットの各接続点から配管を引く
                Dim currentIU As IndoorUnit = _ts.IndoorUnits.ItemAt(0)
                ' The array keeps each indoor stub end so that the indoor header and bDrawPoint
                ' can use them after the loop.
                Dim IUDrawPoint(currentIU.Shape.FunctionPoints.Count - 1) As SdoPoint
                For cnt As Integer = 0 To currentIU.Shape.FunctionPoints.Count - 1
                    Dim currentPad_IU As SdoFunctionPoint = currentIU.Shape.FunctionPoints(cnt)
                    ' The indoor stub runs from the function point's location to a point 1000
                    ' minus _itsuOffsetY away in Y, in the opposite direction to the outdoor
                    ' stubs.
                    IUDrawPoint(cnt) = New SdoPoint(currentPad_IU.Location.X, currentPad_IU.Location.Y + 1000 - _itsuOffsetY)
                    currentTube = _ts.Tubes.Add
                    currentTube.Floor = _currentFloor
                    currentShape = _currentPage.Shapes.AddPolyline(1)
                    currentShape.Tag = currentTube
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(currentShape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                    currentShape.Vertexes.Add(currentPad_IU.Location)
                    currentShape.Vertexes.Add(IUDrawPoint(cnt))
                    currentTube.Shape = currentShape
                    currentTube.RefreshLength()
                    currentShape.Refresh()
                Next
                ' Joins the first and last indoor stub ends. With a single function point, both
                ' vertices are the same point.
                currentTube = _ts.Tubes.Add
                currentTube.Floor = _currentFloor
                currentShape = _currentPage.Shapes.AddPolyline(1)
                currentShape.Tag = currentTube
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(currentShape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                currentShape.Vertexes.Add(IUDrawPoint(0))
                currentShape.Vertexes.Add(IUDrawPoint(currentIU.Shape.FunctionPoints.Count - 1))
                currentTube.Shape = currentShape
                currentTube.RefreshLength()
                currentShape.Refresh()
                'パットセンターの方が高い（y座標が低い）時
                '    一段目と二段目を結ぶ（直線）
                Dim bDrawPoint As SdoPoint = New SdoPoint(currentIU.Shape.Pin.X, IUDrawPoint(0).Y)
                ' bDrawPoint takes the indoor pin X and the Y of the first indoor stub end, and
                ' every route ends there. This branch applies when the indoor range's Top is at or
                ' below the outdoor range's Bottom value.
                If _iuRangeRect.Top <= _ouRangeRect.Bottom Then
                    ' When the outdoor header's right end already lies at the indoor pin X, one
                    ' straight segment connects them and the routine ends.
                    If maxX.X = bDrawPoint.X Then
                        currentTube = _ts.Tubes.Add
                        currentTube.Floor = _currentFloor
                        currentShape = _currentPage.Shapes.AddPolyline(1)
                        currentShape.Tag = currentTube
                        _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(currentShape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                        currentShape.Vertexes.Add(maxX)
                        currentShape.Vertexes.Add(bDrawPoint)
                        currentTube.Shape = currentShape
                        currentTube.RefreshLength()
                        currentShape.Refresh()
                        Exit Sub
                    End If
                    ' Otherwise the route takes three segments: a step of _itsuOffsetY in Y from
                    ' maxX, a horizontal run to the indoor pin X, then a segment to bDrawPoint.
                    currentTube = _ts.Tubes.Add
                    currentTube.Floor = _currentFloor
                    currentShape = _currentPage.Shapes.AddPolyline(1)
                    currentShape.Tag = currentTube
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(currentShape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                    currentShape.Vertexes.Add(maxX)
                    Point = New SdoPoint(maxX.X, maxX.Y - _itsuOffsetY)
                    currentShape.Vertexes.Add(Point)
                    currentTube.Shape = currentShape
                    currentTube.RefreshLength()
                    currentShape.Refresh()
                    currentTube = _ts.Tubes.Add
                    currentTube.Floor = _currentFloor
                    currentShape = _currentPage.Shapes.AddPolyline(1)
                    currentShape.Tag = currentTube
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(currentShape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                    currentShape.Vertexes.Add(Point)
                    Point = New SdoPoint(bDrawPoint.X, Point.Y)
                    currentShape.Vertexes.Add(Point)
                    currentTube.Shape = currentShape
                    currentTube.RefreshLength()
                    currentShape.Refresh()
                    currentTube = _ts.Tubes.Add
                    currentTube.Floor = _currentFloor
                    currentShape = _currentPage.Shapes.AddPolyline(1)
                    currentShape.Tag = currentTube
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(currentShape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                    currentShape.Vertexes.Add(Point)
                    currentShape.Vertexes.Add(bDrawPoint)
                    currentTube.Shape = currentShape
                    currentTube.RefreshLength()
                    currentShape.Refresh()
                    ' Exits here, so the side-by-side routing below handles only layouts outside
                    ' this case.
                    Exit Sub
                End If
                '室内ユニットが室外機の範囲より右にある時
                If _iuRangeRect.Left >= _ouRangeRect.Right Then
                    ' The indoor range starts at or right of the outdoor range's Right edge, so
                    ' one segment runs from maxX to the indoor range's Left.
                    currentTube = _ts.Tubes.Add
                    currentTube.Floor = _currentFloor
                    currentShape = _currentPage.Shapes.AddPolyline(1)
                    currentShape.Tag = currentTube
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(currentShape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                    currentShape.Vertexes.Add(maxX)
                    ' Point still holds the last outdoor drop point, so this segment keeps that Y
                    ' and changes only X.
                    Point.X = _iuRangeRect.Left
                    currentShape.Vertexes.Add(Point)
                    currentTube.Shape = currentShape
                    currentTube.RefreshLength()
                    currentShape.Refresh()
                Else
                    ' The ranges overlap in X, so the route steps off the header and goes to the
                    ' left of both ranges.
                    currentTube = _ts.Tubes.Add
                    currentTube.Floor = _currentFloor
                    currentShape = _currentPage.Shapes.AddPolyline(1)
                    currentShape.Tag = currentTube
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(currentShape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                    currentShape.Vertexes.Add(maxX)
                    ' Steps _itsuOffsetY in Y from the header end, as in the case above.
                    Point = New SdoPoint(maxX.X, maxX.Y - _itsuOffsetY)
                    currentShape.Vertexes.Add(Point)
                    currentTube.Shape = currentShape
                    currentTube.RefreshLength()
                    currentShape.Refresh()
                    currentTube = _ts.Tubes.Add
                    currentTube.Floor = _currentFloor
                    currentShape = _currentPage.Shapes.AddPolyline(1)
                    currentShape.Tag = currentTube
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(currentShape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                    currentShape.Vertexes.Add(Point)
                    ' For example, an outdoor Left of 1200 and an indoor Left of 800 send the run
                    ' to X = 800, the leftmost edge of the two ranges.
                    Point = New SdoPoint(Min(_ouRangeRect.Left, _iuRangeRect.Left), Point.Y)
                    currentShape.Vertexes.Add(Point)
                    currentTube.Shape = currentShape
                    currentTube.RefreshLength()
                    currentShape.Refresh()
                End If
                '共通：縦方向に配管を引く
                currentTube = _ts.Tubes.Add
                ' Both branches end at Point, and this vertical segment moves it to the indoor
                ' range's Top minus _ouOffsetY.
                currentTube.Floor = _currentFloor
                currentShape = _currentPage.Shapes.AddPolyline(1)
                currentShape.Tag = currentTube
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(currentShape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                currentShape.Vertexes.Add(Point)
                ' Only Y changes, so the segment stays vertical at whichever X the branch above
                ' left.
                Point.Y = _iuRangeRect.Top - _ouOffsetY
                currentShape.Vertexes.Add(Point)
                currentTube.Shape = currentShape
                currentTube.RefreshLength()
                currentShape.Refresh()
                '室内ユニット中央のX座標まで引く
                currentTube = _ts.Tubes.Add
                ' Runs horizontally at the new Y until it reaches the indoor unit's pin X.
                currentTube.Floor = _currentFloor
                currentShape = _currentPage.Shapes.AddPolyline(1)
                currentShape.Tag = currentTube
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(currentShape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                currentShape.Vertexes.Add(Point)
                ' Point is replaced rather than changed, so the vertex already added to this
                ' segment keeps its X.
                Point = New SdoPoint(bDrawPoint.X, Point.Y)
                currentShape.Vertexes.Add(Point)
                currentTube.Shape = currentShape
                currentTube.RefreshLength()
                currentShape.Refresh()
                ' The last segment drops from the horizontal run to bDrawPoint, which joins the
                ' route to the indoor header.
                currentTube = _ts.Tubes.Add
                currentTube.Floor = _currentFloor
                currentShape = _currentPage.Shapes.AddPolyline(1)
                currentShape.Tag = currentTube
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(currentShape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                currentShape.Vertexes.Add(Point)
                currentShape.Vertexes.Add(bDrawPoint)
                currentTube.Shape = currentShape
                currentTube.RefreshLength()
                currentShape.Refresh()
            End If
        End Sub
    End Class
End Namespace
