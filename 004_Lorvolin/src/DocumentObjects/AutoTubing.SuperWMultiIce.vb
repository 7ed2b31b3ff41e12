' Automatically draws the return-pipe network that joins outdoor units, ice thermal storage units
' and indoor units on the current drawing page. It runs layout checks first and shows a warning,
' then stops, if the unit counts or positions are unusable. It then works out the collector side
' (the `reverse` flag) and the outer X limits from the three range rectangles `_ouRangeRect`,
' `_iuRangeRect` and `_itsuRangeRect`. Next it draws each group's trunk and records one junction
' per group: `w1Pnt` for the outdoor side and `iw1Pnt` for the storage side. Finally it draws one
' horizontal run per distinct indoor-unit stub height and a vertical collector, and links both
' junctions to it.
Imports Belnedex.DrawingObjects

Namespace DocumentObjects
Partial Public Class AutoTubing

#Region "全熱スーパーW戻り配管自動発生"

    ''' <summary>
    ''' 全熱スーパーW戻り配管自動発生
    ''' </summary>
    Protected Overridable Sub SuperWMultiIceAutoTubing()

        'Ｗ戻り配管は、戻り配管とチラーユニットのいすれかをつなぐなパイプ群です。
        'Ｗ戻り配管の発生のためには、パイラーユニットとチラーユニットのいずれかが1台 or 2台の組み合わせでないとだめです。
        If Not (_ts.OutdoorUnits.Count = _ts.IceThermalStorageUnits.Count) Or _ts.OutdoorUnits.Count > 2 Or _ts.IceThermalStorageUnits.Count > 2 Then
            ' The Or chain rejects unequal counts and also more than two units in either group;
            ' two equal counts of zero pass this test.
            MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 25) + vbCrLf + _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Loop counter shared by the indoor-run loop and the two-pass collector loop further down.
        Dim i As Integer

        'チラーユニット発生範囲内に、パイラーユニットがめり込んでいる場合、エラーメッセージを表示する。
        Dim ouRangeRect As New SdoRectRegion(_ouRangeRect.Left, _ouRangeRect.Bottom, _ouRangeRect.Right, _ouRangeRect.Top)
        ' A new region is built from the field rectangle, so Optimize here leaves `_ouRangeRect`
        ' itself unchanged.
        ouRangeRect.Optimize()
        For Each itsu As IceThermalStorageUnit In _ts.IceThermalStorageUnits
            ' Only the storage unit's pin point is tested, so a unit whose body overlaps the edge
            ' but whose pin lies outside still passes.
            If SdoTools.PointInRect(ouRangeRect, itsu.Shape.Pin) Then
                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 26) + vbCrLf + _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        Next

        'パイラーユニット発生範囲内に、チラーユニットがめり込んでいる場合、エラーメッセージを表示する。
        Dim itsuRangeRect As New SdoRectRegion(_itsuRangeRect.Left, _itsuRangeRect.Bottom, _itsuRangeRect.Right, _itsuRangeRect.Top)
        itsuRangeRect.Optimize()
        For Each ou As OutdoorUnit In _ts.OutdoorUnits
            If SdoTools.PointInRect(itsuRangeRect, ou.Shape.Pin) Then
                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 27) + vbCrLf + _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        Next

        'チラーユニット、または、パイラーユニットを枠にして
        ' 室内機が枠に入っている場合、エラーメッセージを表示する。
        Dim iuozRangeRect As New SdoRectRegion(0, 0, Double.MaxValue, Double.MaxValue)
        ' The band's Y range covers both group rectangles together (lowest Bottom to highest Top).
        ' Its X range stays 0 to Double.MaxValue, so any indoor unit at that height with X ≥ 0 is
        ' rejected.
        iuozRangeRect.Y1 = If(_ouRangeRect.Bottom < _itsuRangeRect.Bottom, _ouRangeRect.Bottom, _itsuRangeRect.Bottom)
        iuozRangeRect.Y2 = If(_ouRangeRect.Top > _itsuRangeRect.Top, _ouRangeRect.Top, _itsuRangeRect.Top)

        iuozRangeRect.Optimize()
        For Each iu As IndoorUnit In _ts.IndoorUnits
            If SdoTools.PointInRect(iuozRangeRect, iu.Shape.Pin) Then
                ' Unlike the previous two checks, this message uses text 28 alone, without text 30
                ' appended.
                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 28), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        Next

        '点の座標を求める。
        Dim reverse As Boolean = True
        'チラーユニットの中心座標を求める。
        Dim ouCenter As New SdoPoint(_ouRangeRect.Left + ((_ouRangeRect.Right - _ouRangeRect.Left) / 2), _ouRangeRect.Bottom + ((_ouRangeRect.Top - _ouRangeRect.Bottom) / 2))
        '室内機の中心座標を求める。
        Dim iuCenter As New SdoPoint(_iuRangeRect.Left + ((_iuRangeRect.Right - _iuRangeRect.Left) / 2), _iuRangeRect.Bottom + ((_iuRangeRect.Top - _iuRangeRect.Bottom) / 2))
        'パイラーユニットの中心座標を求める。
        Dim itsuCenter As New SdoPoint(_itsuRangeRect.Left + ((_itsuRangeRect.Right - _itsuRangeRect.Left) / 2), _itsuRangeRect.Bottom + ((_itsuRangeRect.Top - _itsuRangeRect.Bottom) / 2))

        ' `reverse` chooses the collector side for the rest of the method: True puts the vertical
        ' collector at `wRightPoint`, False at `wLeftPoint`. When the two group centres share an X
        ' (within 0.0001), the indoor centre decides instead of the storage centre.
        If Math.Abs(ouCenter.X - itsuCenter.X) < 0.0001 Then
            'パイラーユニットとチラーユニットのX座標が等しい場合
            If ouCenter.X < iuCenter.X Then
                reverse = True
            Else
                reverse = False
            End If
        Else
            'パイラーユニットとチラーユニットのX座標が異なる場合
            If ouCenter.X < itsuCenter.X Then
                reverse = True
            Else
                reverse = False
            End If
        End If
        'W戻り配管(部分)の左端座標
        Dim wLeftPoint As Double = Math.Min(Math.Min(_ouRangeRect.Left, _iuRangeRect.Left), Math.Min(_iuRangeRect.Left, _itsuRangeRect.Left))
        'W戻り配管(部分)の右端座標
        Dim wRightPoint As Double = Math.Max(Math.Max(_ouRangeRect.Right, _iuRangeRect.Right), Math.Max(_iuRangeRect.Right, _itsuRangeRect.Right))

        '表示中のチラーユニット1台目と表示中の室外機1台目を接続する配管を作成します。
        Dim tube As Tube = _ts.Tubes.Add
        Dim shape As SdoPolylineShape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
        ' Tag and Shape link the tube and its polyline in both directions. Every tube below
        ' repeats this sequence before any vertices are added.
        shape.Tag = tube
        tube.Shape = shape
        _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(shape, InputModeTypes.冷媒配管, 0)

        '配管の頂点座標を決定します。
        shape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(0).Shape.Pin)

        Dim w1Pnt As SdoPoint 'Ｗ配管のためのⅠ点目

        'チラーユニットが1台の場合
        If _ts.OutdoorUnits.Count = 1 Then
            '頂点座標の位置を随時変更させる。
            '頂点２を設定します。
            shape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(0).Shape.Pin.Y - 100 + _ouOffsetY)
            'Ｗ配管のためのⅠ点目
            w1Pnt = New SdoPoint(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(0).Shape.Pin.Y - 100 + _ouOffsetY)


            'チラーユニットが2台の場合
        ElseIf _ts.OutdoorUnits.Count = 2 Then

            ' Two units stacked at almost the same X: the trunk drops under unit 0, runs sideways
            ' to the rectangle edge on the collector side, moves to unit 1's level, then back
            ' under unit 1.
            If Math.Abs(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.X - _ts.OutdoorUnits.ItemAt(1).Shape.Pin.X) < 0.0001 Then
                'Ｘ座標がほとんど同じ場合
                '頂点座標の位置を随時変更させる。
                '頂点２を設定します。
                shape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(0).Shape.Pin.Y - 100 + _ouOffsetY)
                '頂点３を設定します。
                shape.Vertexes.Add(If(reverse, _ouRangeRect.Left, _ouRangeRect.Right), _ts.OutdoorUnits.ItemAt(0).Shape.Pin.Y - 100 + _ouOffsetY)
                '頂点４を設定します。
                shape.Vertexes.Add(If(reverse, _ouRangeRect.Left, _ouRangeRect.Right), _ts.OutdoorUnits.ItemAt(1).Shape.Pin.Y - 100 + _ouOffsetY)
                '頂点５を設定します。
                shape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(1).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(1).Shape.Pin.Y - 100 + _ouOffsetY)

                ' The junction is the drop point under whichever unit has the smaller pin Y.
                If _ts.OutdoorUnits.ItemAt(0).Shape.Pin.Y < _ts.OutdoorUnits.ItemAt(1).Shape.Pin.Y Then
                    'チラーユニット1台目の方が小さい場合
                    'Ｗ配管のためのⅠ点目
                    w1Pnt = New SdoPoint(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(0).Shape.Pin.Y - 100 + _ouOffsetY)
                Else
                    'チラーユニット2台目の方が小さい場合
                    'Ｗ配管のためのⅠ点目
                    w1Pnt = New SdoPoint(_ts.OutdoorUnits.ItemAt(1).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(1).Shape.Pin.Y - 100 + _ouOffsetY)
                End If
            Else
                '頂点２を設定します。
                shape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.X, _ouRangeRect.Bottom + _ouOffsetY)
                '頂点３を設定します。
                shape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(1).Shape.Pin.X, _ouRangeRect.Bottom + _ouOffsetY)

                ' The junction goes under the unit nearer the collector side: the larger X when
                ' `reverse`, the smaller X otherwise.
                If reverse Then
                    'チラーユニット1台目の方が小さい場合
                    If _ts.OutdoorUnits.ItemAt(0).Shape.Pin.X < _ts.OutdoorUnits.ItemAt(1).Shape.Pin.X Then
                        'Ｗ配管のためのⅠ点目
                        w1Pnt = New SdoPoint(_ts.OutdoorUnits.ItemAt(1).Shape.Pin.X, _ouRangeRect.Bottom + _ouOffsetY)
                    Else
                        'Ｗ配管のためのⅠ点目
                        w1Pnt = New SdoPoint(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.X, _ouRangeRect.Bottom + _ouOffsetY)
                    End If
                Else
                    'チラーユニット2台目の方が小さい場合
                    If _ts.OutdoorUnits.ItemAt(0).Shape.Pin.X < _ts.OutdoorUnits.ItemAt(1).Shape.Pin.X Then
                        'Ｗ配管のためのⅠ点目
                        w1Pnt = New SdoPoint(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.X, _ouRangeRect.Bottom + _ouOffsetY)
                    Else
                        'Ｗ配管のためのⅠ点目
                        w1Pnt = New SdoPoint(_ts.OutdoorUnits.ItemAt(1).Shape.Pin.X, _ouRangeRect.Bottom + _ouOffsetY)
                    End If
                End If
            End If

            '頂点６を設定します。
            shape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(1).Shape.Pin)
        End If
        shape.Refresh()

        ' When the storage rectangle straddles the outdoor rectangle's Bottom, an extra vertical
        ' tube drops from the junction. `w1Pnt` then moves to the storage Bottom (plus the outdoor
        ' offset), so the later links start below the straddle.
        If (_itsuRangeRect.Top > _ouRangeRect.Bottom) And (_itsuRangeRect.Bottom < _ouRangeRect.Bottom) Then
            'パイプ(1-1)

            '配管の頂点座標を決定します。
            tube = _ts.Tubes.Add
            shape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
            shape.Tag = tube
            tube.Shape = shape
            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(shape, InputModeTypes.冷媒配管, 0)

            shape.Vertexes.Add(w1Pnt)
            w1Pnt = New SdoPoint(w1Pnt.X, _itsuRangeRect.Bottom + _ouOffsetY)
            shape.Vertexes.Add(w1Pnt)
            shape.Refresh()
        End If

        'パイラーユニットと表示中のチラーユニット1台目を接続する配管を作成します。
        'パイプ(1-1)
        '配管の頂点座標を決定します。
        tube = _ts.Tubes.Add
        shape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
        shape.Tag = tube
        tube.Shape = shape
        _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(shape, InputModeTypes.冷媒配管, 0)

        ' The storage trunk mirrors the outdoor trunk but uses `_itsuOffsetY` and
        ' `_itsuRangeRect`. Its junction `iw1Pnt` is picked by position relative to the outdoor
        ' rectangle as well as by `reverse`.
        shape.Vertexes.Add(_ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin)

        Dim iw1Pnt As SdoPoint  'Ｗ配管のためのⅠ点目
        If _ts.IceThermalStorageUnits.Count = 1 Then
            '頂点座標の位置を随時変更させる。
            '頂点２を設定します。
            shape.Vertexes.Add(_ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X, _ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.Y - 100 + _itsuOffsetY)
            'Ｗ配管のためのⅠ点目
            iw1Pnt = New SdoPoint(_ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X, _ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.Y - 100 + _itsuOffsetY)
        ElseIf _ts.IceThermalStorageUnits.Count = 2 Then
            If Math.Abs(_ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X - _ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.X) < 0.0001 Then
                '頂点２を設定します。
                shape.Vertexes.Add(_ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X, _ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.Y - 100 + _itsuOffsetY)
                '頂点３を設定します。
                shape.Vertexes.Add(If(reverse, _itsuRangeRect.Left, _itsuRangeRect.Right), _ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.Y - 100 + _itsuOffsetY)
                '頂点４を設定します。
                shape.Vertexes.Add(If(reverse, _itsuRangeRect.Left, _itsuRangeRect.Right), _ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.Y - 100 + _itsuOffsetY)
                '頂点５を設定します。
                shape.Vertexes.Add(_ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.X, _ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.Y - 100 + _itsuOffsetY)

                ' Stacked storage units entirely below the outdoor rectangle: the junction sits at
                ' the side edge on the higher unit's level (larger pin Y). Otherwise it sits at
                ' the lower unit's level.
                If _ouRangeRect.Bottom >= _itsuRangeRect.Top Then
                    If _ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.Y < _ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.Y Then
                        iw1Pnt = New SdoPoint(If(reverse, _itsuRangeRect.Left, _itsuRangeRect.Right), _ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.Y - 100 + _itsuOffsetY)
                    Else
                        iw1Pnt = New SdoPoint(If(reverse, _itsuRangeRect.Left, _itsuRangeRect.Right), _ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.Y - 100 + _itsuOffsetY)
                    End If
                Else
                    If _ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.Y < _ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.Y Then
                        iw1Pnt = New SdoPoint(If(reverse, _itsuRangeRect.Left, _itsuRangeRect.Right), _ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.Y - 100 + _itsuOffsetY)
                    Else
                        iw1Pnt = New SdoPoint(If(reverse, _itsuRangeRect.Left, _itsuRangeRect.Right), _ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.Y - 100 + _itsuOffsetY)
                    End If
                End If
            Else
                '頂点２を設定します。
                shape.Vertexes.Add(_ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X, _itsuRangeRect.Bottom + _itsuOffsetY)
                '頂点３を設定します。
                shape.Vertexes.Add(_ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.X, _itsuRangeRect.Bottom + _itsuOffsetY)

                ' Side-by-side storage units: when the block lies wholly left of the outdoor
                ' rectangle, the junction goes under the unit with the larger X. Wholly right, it
                ' goes under the smaller X. When they overlap horizontally, `reverse` decides as
                ' for the outdoor units.
                If _itsuRangeRect.Right <= _ouRangeRect.Left Then
                    If _ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X < _ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.X Then
                        iw1Pnt = New SdoPoint(_ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.X, _itsuRangeRect.Bottom + _itsuOffsetY)
                    Else
                        iw1Pnt = New SdoPoint(_ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X, _itsuRangeRect.Bottom + _itsuOffsetY)
                    End If
                ElseIf _itsuRangeRect.Left >= _ouRangeRect.Right Then
                    If _ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X < _ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.X Then
                        iw1Pnt = New SdoPoint(_ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X, _itsuRangeRect.Bottom + _itsuOffsetY)
                    Else
                        iw1Pnt = New SdoPoint(_ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.X, _itsuRangeRect.Bottom + _itsuOffsetY)
                    End If

                ElseIf reverse Then
                    If _ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X < _ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.X Then
                        iw1Pnt = New SdoPoint(_ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.X, _itsuRangeRect.Bottom + _itsuOffsetY)
                    Else
                        iw1Pnt = New SdoPoint(_ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X, _itsuRangeRect.Bottom + _itsuOffsetY)
                    End If
                Else
                    If _ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X < _ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.X Then
                        iw1Pnt = New SdoPoint(_ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X, _itsuRangeRect.Bottom + _itsuOffsetY)
                    Else
                        iw1Pnt = New SdoPoint(_ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.X, _itsuRangeRect.Bottom + _itsuOffsetY)
                    End If
                End If
            End If

            '頂点６を設定します。
            shape.Vertexes.Add(_ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin)

        End If
        shape.Refresh()

        'ソート機能を持ったリスト
        Dim iuYList As New SortedList(Of Double, Double) '室内機のY座標、X座標を格納するリスト
        '各値を入れる
        Dim iutube As Tube
        Dim iushape As SdoPolylineShape
        For Each iu2 As IndoorUnit In _ts.IndoorUnits '表示されている部品をすべて順番に処理する
            '表示中の室内機１台とチラーユニットのⅠ台目を接続する配管を作成します。
            iutube = _ts.Tubes.Add
            iushape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
            iushape.Tag = iutube
            iutube.Shape = iushape
            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(iushape, InputModeTypes.冷媒配管, 0)

            '配管の頂点座標を決定します。
            iushape.Vertexes.Add(iu2.Shape.Pin)

            ' Indoor stubs rise 100 above the pin, minus `_iuOffsetY`, which is the opposite
            ' direction to the unit drops.
            Dim w1PntY As New SdoPoint(iu2.Shape.Pin.X, iu2.Shape.Pin.Y + 100 - _iuOffsetY)
            '配管の頂点座標を決定します。
            iushape.Vertexes.Add(w1PntY)
            iushape.Refresh()

            ' Keys are matched by exact Double equality, so units share a run only when their stub
            ' tops are identical. The kept X is the one farthest from the collector (smallest X
            ' when the collector is on the right), so one run per Y covers every unit at that
            ' height.
            If Not iuYList.ContainsKey(w1PntY.Y) Then
                'もし、同じY座標がキーにない場合、リストに登録する。
                iuYList.Add(w1PntY.Y, w1PntY.X)
            Else
                'もし、同じY座標がキーにある場合、X座標を比較する。
                If reverse Then
                    If w1PntY.X < iuYList.Item(w1PntY.Y) Then
                        'X座標が小さければ置き換える。
                        iuYList.Item(w1PntY.Y) = w1PntY.X
                    End If
                Else
                    If w1PntY.X > iuYList.Item(w1PntY.Y) Then
                        'X座標が大きければ置き換える。
                        iuYList.Item(w1PntY.Y) = w1PntY.X
                    End If
                End If
            End If
        Next

        ' With no indoor units only the two trunks remain, and no link between `w1Pnt` and
        ' `iw1Pnt` is drawn.
        If iuYList.Count = 0 Then
            Exit Sub
        End If

        'W-2 Y座標順に室内機からの配管をつなげていく
        '室内機からY位置まで行き、
        For i = 0 To iuYList.Count - 1
            iutube = _ts.Tubes.Add
            iushape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
            iushape.Tag = iutube
            iutube.Shape = iushape
            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(iushape, InputModeTypes.冷媒配管, 0)

            '配管の頂点座標を決定します。
            iushape.Vertexes.Add(iuYList.Values.Item(i), iuYList.Keys.Item(i))
            ' Each run goes from the farthest stub X at that height to the collector X; its
            ' endpoint is where the vertical collector segments begin or end.
            iushape.Vertexes.Add(If(reverse, wRightPoint, wLeftPoint), iuYList.Keys.Item(i))
            iushape.Refresh()

            'w1Ptn.Xに巻き込むべきかどうかの判断
        Next

        'リストの範囲内であれば、巻き込む
        If (w1Pnt.Y >= iuYList.Keys.Item(0)) And (w1Pnt.Y <= iuYList.Keys.Item(iuYList.Count - 1)) Then
            ' Two passes of the same loop: pass 0 builds the lower segment and pass 1 the upper
            ' one.
            For i = 0 To 1
                If i = 0 Then
                    'W1Y座標の位置で巻き込む
                    tube = _ts.Tubes.Add
                    shape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                    shape.Tag = tube
                    tube.Shape = shape
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(shape, InputModeTypes.冷媒配管, 0)

                    shape.Vertexes.Add(If(reverse, wRightPoint, wLeftPoint), iuYList.Keys.Item(0))
                    shape.Vertexes.Add(If(reverse, wRightPoint, wLeftPoint), w1Pnt.Y)
                    shape.Refresh()
                Else
                    'Y座標の範囲の最後の位置まで行く
                    tube = _ts.Tubes.Add
                    shape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                    shape.Tag = tube
                    tube.Shape = shape
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(shape, InputModeTypes.冷媒配管, 0)

                    shape.Vertexes.Add(If(reverse, wRightPoint, wLeftPoint), iuYList.Keys.Item(iuYList.Count - 1))
                    shape.Vertexes.Add(If(reverse, wRightPoint, wLeftPoint), w1Pnt.Y)
                    shape.Refresh()
                End If
            Next

        Else
            'どこにも巻き込まなくて良い場合
            Dim iu3 As Integer = 0
            ' The single segment starts at the run farthest from the junction so it crosses every
            ' run. For example, keys 300, 500, 700 with `w1Pnt.Y` 200 selects index 2, giving a
            ' segment from 700 down to 200. With `w1Pnt.Y` 800, index 0 gives 300 up to 800.
            If w1Pnt.Y < iuYList.Keys.Item(iu3) Then
                iu3 = iuYList.Count - 1
            End If
            'Y座標の範囲の最後の位置まで行く
            tube = _ts.Tubes.Add
            shape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
            shape.Tag = tube
            tube.Shape = shape
            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(shape, InputModeTypes.冷媒配管, 0)

            shape.Vertexes.Add(If(reverse, wRightPoint, wLeftPoint), iuYList.Keys.Item(iu3))
            shape.Vertexes.Add(If(reverse, wRightPoint, wLeftPoint), w1Pnt.Y)
            shape.Refresh()
        End If

        'Ｗ配管の付け根戻り配管と付け根チラーユニットを結ぶ配管
        '配管の頂点座標を決定します。
        tube = _ts.Tubes.Add
        shape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
        shape.Tag = tube
        tube.Shape = shape
        '室内機をブロックにしない設定
        _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(shape, InputModeTypes.冷媒配管, 0)

        ' A horizontal link at the junction height from the outdoor junction to the collector; the
        ' storage link below ends on this same height.
        shape.Vertexes.Add(w1Pnt)
        shape.Vertexes.Add(If(reverse, wRightPoint, wLeftPoint), w1Pnt.Y)
        shape.Refresh()


        'Ｗ配管の付け根パイラーユニットを結ぶ配管を作成します。
        '配管の頂点座標を決定します。
        tube = _ts.Tubes.Add
        shape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
        shape.Tag = tube
        tube.Shape = shape
        _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(shape, InputModeTypes.冷媒配管, 0)

        ' The storage link leaves `iw1Pnt` horizontally to a chosen X, then runs vertically to
        ' `w1Pnt.Y`. A storage block wholly left or right of the outdoor block turns at its own
        ' edge facing the outdoor units.
        shape.Vertexes.Add(iw1Pnt)
        If _itsuRangeRect.Right <= _ouRangeRect.Left Then
            'パイラーユニットがチラーユニットの左側にある場合
            shape.Vertexes.Add(_itsuRangeRect.Right, iw1Pnt.Y)
            shape.Vertexes.Add(_itsuRangeRect.Right, w1Pnt.Y)
        ElseIf _itsuRangeRect.Left >= _ouRangeRect.Right Then
            'パイラーユニットがチラーユニットの右側にある場合
            shape.Vertexes.Add(_itsuRangeRect.Left, iw1Pnt.Y)
            shape.Vertexes.Add(_itsuRangeRect.Left, w1Pnt.Y)
        Else
            If reverse Then
                ' With overlapping blocks, an edge exactly equal to the collector X (exact
                ' comparison) is pulled in by 20 so the vertical leg does not lie on the collector
                ' line. If the storage edge falls short of the outdoor edge, the leg goes to the
                ' outdoor edge instead.
                If _itsuRangeRect.Right = wRightPoint Then
                    shape.Vertexes.Add(_itsuRangeRect.Right - 20, iw1Pnt.Y)
                    shape.Vertexes.Add(_itsuRangeRect.Right - 20, w1Pnt.Y)
                ElseIf _itsuRangeRect.Right < _ouRangeRect.Right Then
                    shape.Vertexes.Add(_ouRangeRect.Right, iw1Pnt.Y)
                    shape.Vertexes.Add(_ouRangeRect.Right, w1Pnt.Y)
                Else
                    shape.Vertexes.Add(_itsuRangeRect.Right, iw1Pnt.Y)
                    shape.Vertexes.Add(_itsuRangeRect.Right, w1Pnt.Y)
                End If
            Else
                ' Mirror of the `reverse` case for a collector on the left: the leg is pushed 20
                ' right of `wLeftPoint`, or moved out to the outdoor rectangle's Left.
                If _itsuRangeRect.Left = wLeftPoint Then
                    shape.Vertexes.Add(_itsuRangeRect.Left + 20, iw1Pnt.Y)
                    shape.Vertexes.Add(_itsuRangeRect.Left + 20, w1Pnt.Y)
                ElseIf _itsuRangeRect.Left > _ouRangeRect.Left Then
                    shape.Vertexes.Add(_ouRangeRect.Left, iw1Pnt.Y)
                    shape.Vertexes.Add(_ouRangeRect.Left, w1Pnt.Y)
                Else
                    shape.Vertexes.Add(_itsuRangeRect.Left, iw1Pnt.Y)
                    shape.Vertexes.Add(_itsuRangeRect.Left, w1Pnt.Y)
                End If
            End If
        End If
        shape.Refresh()
    End Sub
#End Region

End Class
End Namespace
