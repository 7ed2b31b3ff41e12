Imports Belnedex.DrawingObjects
Imports Belnedex.CadDrawing
Imports Belnedex.Utilities.Extensions

Namespace DocumentObjects
    Partial Public Class AutoTubing_Drawing
        Inherits AutoTubing
        ''' <summary>
        ''' 自動配管描画時に次の階に向かって立ち上がり配管を描画します。
        ''' </summary>
        ''' <param name="sl">ソート済みSortedList(Of Double, Double)オブジェクトパラメータです。Key値がインドアユニットのY座標となります</param>
        ''' <param name="verticalPointX">垂直座標のX軸の値</param>
        Private Sub CreateRizerNextFloor(ByVal sl As SortedList(Of Double, Double), _
        ByVal verticalPointX As Double)
            Dim nextFloor As Floor = Nothing
            Dim isGetNextFloor As Boolean = False
            ' Takes the first floor after the current one in FloorList order that is in
            ' _needRiserFloors. Floors in between that need no riser are passed over.
            For Each pair In _ts.FloorList
                If pair.Value Is _currentFloor Then
                    isGetNextFloor = True
                Else
                    If isGetNextFloor AndAlso _needRiserFloors.Contains(pair.Value) Then
                        nextFloor = pair.Value
                        Exit For
                    End If
                End If
            Next
            ' Keys(0) is read below, so an empty list must return here.
            If nextFloor Is Nothing OrElse sl.Count <= 0 Then
                Return
            End If
            '垂直座標が最も上の位置にあるインドアユニットの座標位置から1000座標上部に
            '立ち上がりを描画し、その点をtubeの配列に追加します
            Dim rizerPoint As New SdoPoint(verticalPointX, sl.Keys(0) - 1000)
            CreateRiser(rizerPoint, _currentFloor, nextFloor)
            Dim tube = _ts.Tubes.Add
            tube.Floor = _currentFloor
            Dim line As SdoPolylineShape = _currentPage.Shapes.AddPolyline(1)
            line.Tag = tube
            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(line, InputModeTypes.冷媒配管, 0)
            ' The tube runs from the height of the first key up to the riser point, 1000 above it.
            line.Vertexes.Add(verticalPointX, sl.Keys(0))
            line.Vertexes.Add(rizerPoint)
            tube.Shape = line
            tube.RefreshLength()
            line.Refresh()
        End Sub
        ''' <summary>
        ''' 3分岐用自動配管描画を行います。
        ''' </summary>
        Protected Overrides Sub TripleAutoTubing()
            Dim ignoreCount As Integer = 0
            Dim sl As New SortedList(Of Double, IndoorUnit)
            'インドアユニットの座標をもとにリストを作る
            For Each iu As IndoorUnit In _ts.IndoorUnits
                ' Units are keyed by pin X, so a unit sharing an X with an earlier one is dropped;
                ' three distinct X positions are needed to pass the count check below.
                If Not sl.ContainsKey(iu.Shape.Pin.X) Then sl.Add(iu.Shape.Pin.X, iu)
            Next
            If _iuRangeRect.Top > _ouRangeRect.Bottom Then
                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, _
           TestResourceOffsetKeys.Message, 22) & vbCrLf & _
    _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, _
    TestResourceOffsetKeys.Message, 30), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            If sl.Count < 3 Then
                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, _
           TestResourceOffsetKeys.Message, 23) & vbCrLf & _
    _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, _
    TestResourceOffsetKeys.Message, 30), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' Only the first outdoor unit is piped.
            Dim ou As OutdoorUnit = _ts.OutdoorUnits.ItemAt(0)
            ' The branch is created only after both checks pass, so an early exit leaves no orphan
            ' branch or tube behind.
            Dim triple As TripleBranch = _ts.TripleBranches.Add
            triple.Floor = _currentFloor
            Dim tb As SdoImageShape = Nothing

            If _iuRangeRect.Top = _ouRangeRect.Bottom Then
                tb = _root.MainWindow.SdoWrapper.SpgAddSdoImageShape(_currentPage.Shapes, _
                    New SdoPoint(ou.Shape.Pin.X, ou.Shape.Pin.Y - 1000 + _ouOffsetY), _
                    "triple_top", ObjectTypeKeys.トリプル, ReservedLayerKeys.Accessories)
            Else
                ' Midway between the outdoor range bottom and the indoor range top, e.g. Bottom
                ' 5000 and Top 3000 give Y 4000.
                tb = _root.MainWindow.SdoWrapper.SpgAddSdoImageShape(_currentPage.Shapes, _
                    New SdoPoint(ou.Shape.Pin.X, _ouRangeRect.Bottom - (_ouRangeRect.Bottom - _iuRangeRect.Top) / 2), _
                    "triple_top", ObjectTypeKeys.トリプル, ReservedLayerKeys.Accessories)

            End If

            triple.Shape = tb
            triple.Direction = BranchDirectionKeys.Top
            tb.Tag = triple
            Dim tube = _ts.Tubes.Add
            tube.Floor = _currentFloor
            Dim line As SdoPolylineShape = _currentPage.Shapes.AddPolyline(1)
            line.Tag = tube
            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(line, InputModeTypes.冷媒配管, 0)
            ' FunctionPoints(0) is the branch inlet, and FunctionPoints(i + 1) is the outlet for
            ' the i-th unit from the left.
            line.Vertexes.Add(ou.Shape.Pin)
            line.Vertexes.Add(triple.Shape.FunctionPoints(0).Location)
            tube.Shape = line
            tube.RefreshLength()
            line.Refresh()
            '配管を描画する
            '一つのインドアユニットに２本の配管を接続する
            '使わない方の配管はラインを描画せずチューブの配列にも格納しない
            For i As Integer = 0 To sl.Count - 1
                Dim newPoint As SdoPoint
                tube = _ts.Tubes.Add
                tube.Floor = _currentFloor
                line = _currentPage.Shapes.AddPolyline(1)
                line.Tag = tube
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(line, InputModeTypes.冷媒配管, 0)
                line.Vertexes.Add(sl.Values(i).Shape.Pin)
                ' Runs are staggered by 100 so that runs heading the same way do not overlap. If
                ' all units are right of the outdoor unit, the offsets are -200, -100, 0 from left
                ' to right. If all are left of it, they are 0, -100, -200.
                If sl.Keys(0) >= ou.Shape.Pin.X Then
                    newPoint = New SdoPoint(sl.Values(i).Shape.Pin.X, _iuRangeRect.Top - _iuOffsetY + 100 * (i - 2))
                ElseIf sl.Keys(2) <= ou.Shape.Pin.X Then
                    newPoint = New SdoPoint(sl.Values(i).Shape.Pin.X, _iuRangeRect.Top - _iuOffsetY - 100 * i)
                Else

                    ' A unit at the outdoor unit's X splits the runs into opposite directions, so
                    ' all three can share the base height.
                    If sl.Keys(1) = ou.Shape.Pin.X Then
                        newPoint = New SdoPoint(sl.Values(i).Shape.Pin.X, _iuRangeRect.Top - _iuOffsetY)
                    ElseIf sl.Keys(1) < ou.Shape.Pin.X Then
                        Select Case i
                            Case 2
                                newPoint = New SdoPoint(sl.Values(i).Shape.Pin.X, _iuRangeRect.Top - _iuOffsetY)
                            Case 0, 1
                                newPoint = New SdoPoint(sl.Values(i).Shape.Pin.X, _iuRangeRect.Top - _iuOffsetY - 100 * i)
                        End Select
                    ElseIf sl.Keys(1) > ou.Shape.Pin.X Then
                        Select Case i
                            Case 0
                                newPoint = New SdoPoint(sl.Values(i).Shape.Pin.X, _iuRangeRect.Top - _iuOffsetY)
                            Case 1, 2
                                newPoint = New SdoPoint(sl.Values(i).Shape.Pin.X, _iuRangeRect.Top - _iuOffsetY + 100 * (i - 2))
                        End Select

                    End If
                End If
                line.Vertexes.Add(newPoint)
                tube.Shape = line
                tube.RefreshLength()
                line.Refresh()
                ' The horizontal leg is skipped when the unit is already aligned with its outlet,
                ' which avoids a zero-length tube. The tolerance absorbs floating-point error.
                If Math.Abs(newPoint.X - triple.Shape.FunctionPoints(i + 1).Location.X) > 0.0001 Then
                    tube = _ts.Tubes.Add
                    tube.Floor = _currentFloor
                    line = _currentPage.Shapes.AddPolyline(1)
                    line.Tag = tube
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(line, InputModeTypes.冷媒配管, 0)
                    line.Vertexes.Add(newPoint)
                    ' From here the point sits at the outlet X, so the last leg is a straight
                    ' vertical into the outlet.
                    newPoint = New SdoPoint(triple.Shape.FunctionPoints(i + 1).Location.X, newPoint.Y)
                    line.Vertexes.Add(newPoint)
                    tube.Shape = line
                    tube.RefreshLength()
                    line.Refresh()
                End If
                '残りのもうひとつの配管を描画する
                tube = _ts.Tubes.Add
                tube.Floor = _currentFloor
                line = _currentPage.Shapes.AddPolyline(1)
                line.Tag = tube
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(line, InputModeTypes.冷媒配管, 0)
                line.Vertexes.Add(newPoint)
                line.Vertexes.Add(newPoint.X, triple.Shape.FunctionPoints(i + 1).Location.Y)
                tube.Shape = line
                tube.RefreshLength()
                line.Refresh()
            Next

        End Sub
    End Class
End Namespace
