' Automatically draws refrigerant piping for a layout of one or two outdoor units, the same number
' of ice thermal storage units, and any number of indoor units. The method first rejects layouts
' whose unit counts or positions do not fit its routing, then picks the side on which a common
' vertical header runs. It builds the piping as a series of Tube records. Each tube has a polyline
' on the current page: the outdoor outlet line, an optional extension below the ice range, the ice
' outlet line, an indoor riser per unit, a branch per row, the header pieces and the final links.
' ouLastPoint and itsuLastPoint carry the outlet ends from the early stages to the final
' connecting tubes, so the stages must run in this order.
Imports Belnedex.DrawingObjects
Imports Lorvolin.BusinessObjects
Imports Lorvolin.PpgCalculationObjects
Imports Talvato.CalculationObjects
Imports PpgGlobalModule
Imports Lorvolin.Utilities

Namespace DocumentObjects
    Partial Public Class AutoTubing_Drawing
        Inherits AutoTubing

#Region " メンバ "
#End Region

#Region " スーパーWマルチワイドアイス配管 "
        ''' <summary>
        ''' Reads the class's range rectangles (_ouRangeRect, _itsuRangeRect, _iuRangeRect) and Y
        ''' offsets, which must already describe the current units. It appends new tubes to
        ''' _ts.Tubes on _currentPage and _currentFloor. No tube is removed here, so each call adds
        ''' a fresh set on top of whatever tubes already exist.
        ''' </summary>
        Protected Overrides Sub SuperWMultiIceAutoTubing()

            ' Reused as the row index in the branch loop and as the chosen row in the header
            ' section.
            Dim i As Integer                                ' ループカウンタ
            ' Holds the top end of each indoor unit's riser, which also becomes that unit's row
            ' key.
            Dim point As SdoPoint                           ' 座標

#Region " 屋外機とワイドアイスの数チェック "
            '***************************************************************************************************
            ' 屋外機とワイドアイスの数チェック
            '***************************************************************************************************
            If _ts.OutdoorUnits.Count <> _ts.IceThermalStorageUnits.Count _
                    Or _ts.OutdoorUnits.Count > 2 _
                    Or _ts.IceThermalStorageUnits.Count > 2 Then
                ' Unequal counts, or more than two of either kind, show a two-line warning from
                ' resource text and leave before any tube is created.
                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 25) _
                        & ControlChars.NewLine _
                        & _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), _
                        Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
#End Region

#Region " 屋外機とワイドアイスの関係チェック "
            '***************************************************************************************************
            ' 屋外機とワイドアイスの関係チェック（配管を意味しない、配管は未接続のを前提として、障害が可能性のある場合をチェック）
            '***************************************************************************************************

            ' 配管ない時ワイドアイス範囲矩形に屋外機図形が入っていて、或いは係わってはいけない
            Dim itsuCheckRect As New SdoRectRegion(_ouRangeRect.Left, _ouRangeRect.Bottom, _ouRangeRect.Right, _ouRangeRect.Top)
            ' The test rectangle copies the outdoor range rectangle, and Optimize is called on it
            ' before testing, as on every check rectangle here. An ice storage unit whose pin
            ' falls inside the outdoor range stops the whole run.
            itsuCheckRect.Optimize()
            For Each itsu As IceThermalStorageUnit In _ts.IceThermalStorageUnits
                ' Only each unit's pin point is tested, not its outline, so a body that overlaps
                ' the rectangle with its pin outside still passes.
                If SdoTools.PointInRect(itsuCheckRect, itsu.Shape.Pin) Then
                    MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 26) _
                            & ControlChars.NewLine _
                            & _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), _
                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            Next

            ' 配管ない時屋外機範囲矩形にワイドアイスパッケージ図形が入っていて、或いは係わってはいけない
            Dim ouCheckRect As New SdoRectRegion(_itsuRangeRect.Left, _itsuRangeRect.Bottom, _itsuRangeRect.Right, _itsuRangeRect.Top)
            ' Mirror check: any outdoor unit pin inside the ice storage range rectangle also stops
            ' the run, with its own message.
            ouCheckRect.Optimize()
            For Each ou As OutdoorUnit In _ts.OutdoorUnits
                If SdoTools.PointInRect(ouCheckRect, ou.Shape.Pin) Then
                    MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 27) _
                            & ControlChars.NewLine _
                            & _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), _
                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            Next

            ' 室内機が屋外機と冷媒延長配管矩形とワイドアイスパッケージの範囲矩形内に入ってないことをチェック
            Dim checkRect As New SdoRectRegion(0, 0, Double.MaxValue, Double.MaxValue)
            ' The indoor check rectangle is a horizontal band: X from 0 to Double.MaxValue, Y from
            ' the lower of the two range bottoms to the higher of the two tops. For example,
            ' outdoor Y 4000–6000 and ice Y 1000–3000 give a band of 1000–6000, so an indoor unit
            ' at Y 3500 is rejected even though it lies between the two groups.
            checkRect.Y1 = If(_ouRangeRect.Bottom < _itsuRangeRect.Bottom, _ouRangeRect.Bottom, _itsuRangeRect.Bottom)
            checkRect.Y2 = If(_ouRangeRect.Top > _itsuRangeRect.Top, _ouRangeRect.Top, _itsuRangeRect.Top)
            checkRect.Optimize()
            For Each iu As IndoorUnit In _ts.IndoorUnits
                ' One indoor pin in the band is enough to stop; this warning has no second line
                ' appended.
                If SdoTools.PointInRect(checkRect, iu.Shape.Pin) Then
                    MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 28), _
                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            Next
#End Region

#Region " 屋外機、ワイドアイスと室内機の関係判別 "
            '***************************************************************************************************
            ' 屋外機、ワイドアイスと室内機の関係判別
            '***************************************************************************************************
            Dim ouWIsLeft As Boolean = True     ' 屋外機の中心に比べ室内機中心は左側にない時False
            ' Centre points of the outdoor, indoor and ice range rectangles; only their X values
            ' are used below.
            Dim point1 As New SdoPoint(_ouRangeRect.Left + (_ouRangeRect.Right - _ouRangeRect.Left) / 2, _ouRangeRect.Bottom + (_ouRangeRect.Top - _ouRangeRect.Bottom) / 2)
            Dim point2 As New SdoPoint(_iuRangeRect.Left + (_iuRangeRect.Right - _iuRangeRect.Left) / 2, _iuRangeRect.Bottom + (_iuRangeRect.Top - _iuRangeRect.Bottom) / 2)
            Dim point3 As New SdoPoint(_itsuRangeRect.Left + (_itsuRangeRect.Right - _itsuRangeRect.Left) / 2, _itsuRangeRect.Bottom + (_itsuRangeRect.Top - _itsuRangeRect.Bottom) / 2)
            ' ouWIsLeft chooses the header side: True puts the header at allOuItsIuRight, False at
            ' allOuItsIuLeft. When the outdoor and ice centres share an X (within 0.0001), the
            ' indoor centre decides; otherwise the ice centre does. Example: outdoor centre X 2000
            ' and ice centre X 5000 give True wherever the indoor units are; with both centres at
            ' 2000 and the indoor centre at 1500, the result is False.
            If Math.Abs(point1.X - point3.X) < 0.0001 Then
                ' 屋外機はスパッケージに中央の時
                If point1.X < point2.X Then     ' 屋外機の左より室内機は右
                    ouWIsLeft = True
                Else
                    ouWIsLeft = False
                End If
            ElseIf point1.X < point3.X Then     ' 屋外機の左よりワイドアイスは右
                ouWIsLeft = True
            Else                                ' 屋外機の左よりワイドアイスは左
                ouWIsLeft = False
            End If

            ' 室内機、屋外機、ワイドアイスの一番左端と一番右端を求める
            Dim allOuItsIuLeft As Double = Math.Min(Math.Min(_ouRangeRect.Left, _iuRangeRect.Left), Math.Min(_iuRangeRect.Left, _itsuRangeRect.Left))
            ' Outermost left and right edges over all three range rectangles; the indoor edge
            ' appears in both inner calls, which does not change the result. The header X is one
            ' of these two values, so every branch row runs out to the outer edge of the whole
            ' layout.
            Dim allOuItsIuRight As Double = Math.Max(Math.Max(_ouRangeRect.Right, _iuRangeRect.Right), Math.Max(_iuRangeRect.Right, _itsuRangeRect.Right))
#End Region

#Region " 第1配管 "
            '***************************************************************************************************
            ' 第1配管　屋外機～ワイドアイス
            '***************************************************************************************************
            Dim ouLastPoint As SdoPoint                 ' 屋外機からの引き出しの最後の点
            ' Set in the two outlet sections and read by the final connecting tubes, so these
            ' sections must run first.
            Dim itsuLastPoint As SdoPoint               ' ワイドアイスからの引き出しの最後の点
            Dim tube As Tube
            Dim polyline As SdoPolylineShape            ' 屋外機とワイドアイスを接続する黒い配管
            ' Every tube in this method follows the same sequence. It adds a Tube to _ts.Tubes and
            ' sets its floor. It creates a polyline on the current page, tagged with that tube and
            ' initialised as refrigerant pipe. After the vertices are added, it assigns the shape,
            ' refreshes the length and redraws the polyline.
            tube = _ts.Tubes.Add
            tube.Floor = _currentFloor
            polyline = _currentPage.Shapes.AddPolyline(1)
            polyline.Tag = tube
            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(polyline, InputModeTypes.冷媒配管, 0)

            ' 屋外機１から垂直下向き1000m引き出し
            polyline.Vertexes.Add(_ts.OutdoorUnits.ItemAt(0).Shape.Pin)                     ' 屋外機１の本体図形が保存しているピン値が配管の中心点に一致している
            ' A single unit gets one vertical drop to 1000 below its pin plus _ouOffsetY; for
            ' example, pin Y 6000 with offset 200 ends at 5200, which becomes ouLastPoint.
            If _ts.OutdoorUnits.Count = 1 Then  ' 単体の場合
                polyline.Vertexes.Add(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(0).Shape.Pin.Y - 1000 + _ouOffsetY)
                ouLastPoint = New SdoPoint(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.X, _ts.OutdoorUnits.ItemAt(0).Shape.Pin.Y - 1000 + _ouOffsetY)
            ElseIf _ts.OutdoorUnits.Count = 2 Then  ' 二体の場合
                ' 屋外機１から垂直下向き1000m引き出し
                If Math.Abs(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.X - _ts.OutdoorUnits.ItemAt(1).Shape.Pin.X) < 0.0001 _
                    Then ' 2台の屋外機の垂直中心線の座標が同じ場合（バックツーバック）
                    ' Back-to-back (same X within 0.0001): the line drops from unit 0, steps
                    ' sideways to the outdoor range edge on the header side, and runs vertically
                    ' to unit 1's drop level. It then returns to unit 1's X, and the vertex added
                    ' after this If closes it at unit 1's pin.
                    polyline.Vertexes.Add(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.X, _
                                          _ts.OutdoorUnits.ItemAt(0).Shape.Pin.Y - 1000 + _ouOffsetY)
                    polyline.Vertexes.Add(If(ouWIsLeft, _ouRangeRect.Left, _ouRangeRect.Right), _
                                          _ts.OutdoorUnits.ItemAt(0).Shape.Pin.Y - 1000 + _ouOffsetY)
                    polyline.Vertexes.Add(If(ouWIsLeft, _ouRangeRect.Left, _ouRangeRect.Right), _
                                          _ts.OutdoorUnits.ItemAt(1).Shape.Pin.Y - 1000 + _ouOffsetY)
                    polyline.Vertexes.Add(_ts.OutdoorUnits.ItemAt(1).Shape.Pin.X, _
                                          _ts.OutdoorUnits.ItemAt(1).Shape.Pin.Y - 1000 + _ouOffsetY)
                    '点追加(引き出しの一番下の点を保存()
                    If _ts.OutdoorUnits.ItemAt(0).Shape.Pin.Y < _ts.OutdoorUnits.ItemAt(1).Shape.Pin.Y Then
                        ' ouLastPoint is the drop of whichever unit sits lower (smaller pin Y).
                        ' For example, pins at Y 5000 and 3000 with zero offset drop to 4000 and
                        ' 2000, and the point at 2000 is kept; equal pin Y keeps unit 1's drop.
                        ouLastPoint = New SdoPoint(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.X, _
                                             _ts.OutdoorUnits.ItemAt(0).Shape.Pin.Y - 1000 + _ouOffsetY)
                    Else
                        ouLastPoint = New SdoPoint(_ts.OutdoorUnits.ItemAt(1).Shape.Pin.X, _
                                             _ts.OutdoorUnits.ItemAt(1).Shape.Pin.Y - 1000 + _ouOffsetY)
                    End If
                Else ' バックツーファンの場合
                    ' Side by side: both units drop to the outdoor range bottom plus _ouOffsetY
                    ' and are joined by one horizontal run at that level.
                    polyline.Vertexes.Add(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.X, _
                                          _ouRangeRect.Bottom + _ouOffsetY)
                    polyline.Vertexes.Add(_ts.OutdoorUnits.ItemAt(1).Shape.Pin.X, _
                                          _ouRangeRect.Bottom + _ouOffsetY)


                    ' 配管を引き出す方向をチェック
                    If ouWIsLeft Then
                        '点追加(引き出しの一番下の点を保存()
                        If _ts.OutdoorUnits.ItemAt(0).Shape.Pin.X < _ts.OutdoorUnits.ItemAt(1).Shape.Pin.X Then
                            ' Keeps the unit nearer the header side: with the header on the right,
                            ' the larger X; otherwise the smaller X. For example, units at X 1000
                            ' and 2500 with ouWIsLeft True keep 2500.
                            ouLastPoint = New SdoPoint(_ts.OutdoorUnits.ItemAt(1).Shape.Pin.X, _ouRangeRect.Bottom + _ouOffsetY)
                        Else
                            ouLastPoint = New SdoPoint(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.X, _ouRangeRect.Bottom + _ouOffsetY)
                        End If
                    Else
                        '点追加(引き出しの一番下の点を保存()
                        If _ts.OutdoorUnits.ItemAt(0).Shape.Pin.X < _ts.OutdoorUnits.ItemAt(1).Shape.Pin.X Then
                            ouLastPoint = New SdoPoint(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.X, _ouRangeRect.Bottom + _ouOffsetY)
                        Else
                            ouLastPoint = New SdoPoint(_ts.OutdoorUnits.ItemAt(1).Shape.Pin.X, _ouRangeRect.Bottom + _ouOffsetY)
                        End If
                    End If

                End If
                ' Ends the line at unit 1's pin, so in both two-unit layouts one polyline runs
                ' from pin to pin through both drops.
                polyline.Vertexes.Add(_ts.OutdoorUnits.ItemAt(1).Shape.Pin)

            End If

            tube.Shape = polyline
            tube.RefreshLength()
            polyline.Refresh()

#End Region

#Region " 第1-2配管 "
            '***************************************************************************************************
            ' 第1-2配管　屋外機、ワイドアイスの底部に配管
            '***************************************************************************************************
            If ((_itsuRangeRect.Top > _ouRangeRect.Bottom) And (_itsuRangeRect.Bottom < _ouRangeRect.Bottom)) Then
                ' Added only when the ice range straddles the outdoor range's bottom edge (ice top
                ' above it, ice bottom below it). The outdoor outlet is carried straight down to
                ' the ice range bottom plus _ouOffsetY, and ouLastPoint moves there, so every
                ' later connection starts at that lower level. For example, outdoor bottom 4000,
                ' ice range 2000–5000 and zero offset move ouLastPoint down to Y 2000.
                tube = _ts.Tubes.Add
                tube.Floor = _currentFloor
                polyline = _currentPage.Shapes.AddPolyline(1)
                polyline.Tag = tube
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(polyline, InputModeTypes.冷媒配管, 0)
                polyline.Vertexes.Add(ouLastPoint)   '屋外機の最後の点を追加
                ouLastPoint = New SdoPoint(ouLastPoint.X, _itsuRangeRect.Bottom + _ouOffsetY)
                polyline.Vertexes.Add(ouLastPoint)
                tube.Shape = polyline
                tube.RefreshLength()
                polyline.Refresh()
            End If
#End Region

#Region " ワイドアイス～室内機 "
            '***************************************************************************************************
            ' ワイドアイス～室内機
            '***************************************************************************************************
            tube = _ts.Tubes.Add
            ' This tube draws the ice outlet in the same shapes as the outdoor one, but uses
            ' _itsuRangeRect and _itsuOffsetY; the link toward the indoor side is made in the last
            ' section.
            tube.Floor = _currentFloor
            polyline = _currentPage.Shapes.AddPolyline(1)
            polyline.Tag = tube
            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(polyline, InputModeTypes.冷媒配管, 0)

            ' ワイドアイス１から垂直下向き1000m引き伸ばし
            polyline.Vertexes.Add(_ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin)               ' ワイドアイス１の本体図形が保存しているピン値が配管の中心点に一致している
            ' A single ice unit drops 1000 below its pin plus _itsuOffsetY, and that point becomes
            ' itsuLastPoint.
            If _ts.IceThermalStorageUnits.Count = 1 Then  ' 単体の場合
                polyline.Vertexes.Add(_ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X, _ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.Y - 1000 + _itsuOffsetY)
                itsuLastPoint = New SdoPoint(_ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X, _ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.Y - 1000 + _itsuOffsetY)
            ElseIf _ts.IceThermalStorageUnits.Count = 2 Then  ' 二体の場合

                If Math.Abs(_ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X - _ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.X) < 0.0001 _
                    Then '2台のワイドアイスの垂直中心線の座標が同じ場合（バックツーバック）
                    ' Back-to-back ice units use the same drop, sideways step to the header-side
                    ' range edge, vertical run and return as the outdoor pair.
                    polyline.Vertexes.Add(_ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X, _
                                          _ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.Y - 1000 + _itsuOffsetY)
                    polyline.Vertexes.Add(If(ouWIsLeft, _itsuRangeRect.Left, _itsuRangeRect.Right), _
                                          _ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.Y - 1000 + _itsuOffsetY)
                    polyline.Vertexes.Add(If(ouWIsLeft, _itsuRangeRect.Left, _itsuRangeRect.Right), _
                                          _ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.Y - 1000 + _itsuOffsetY)
                    polyline.Vertexes.Add(_ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.X, _
                                          _ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.Y - 1000 + _itsuOffsetY)

                    ' Here itsuLastPoint takes the header-side range edge as X, not a unit's X.
                    ' When the outdoor range sits wholly above the ice range, the higher of the
                    ' two drops is kept; otherwise the lower one. For example, pins at Y 3000 and
                    ' 1000 with zero offset and the outdoor units above give drops at 2000 and 0,
                    ' and Y 2000 is kept.
                    If _ouRangeRect.Bottom >= _itsuRangeRect.Top Then  '屋外機とワイドアイスの位置関係
                        '点追加(引き出しの一番下の点を保存()
                        If _ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.Y < _ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.Y Then
                            itsuLastPoint = New SdoPoint(If(ouWIsLeft, _itsuRangeRect.Left, _itsuRangeRect.Right), _
                                                 _ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.Y - 1000 + _itsuOffsetY)
                        Else
                            itsuLastPoint = New SdoPoint(If(ouWIsLeft, _itsuRangeRect.Left, _itsuRangeRect.Right), _
                                                 _ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.Y - 1000 + _itsuOffsetY)
                        End If

                    Else
                        '点追加(引き出しの一番下の点を保存()
                        If _ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.Y < _ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.Y Then
                            itsuLastPoint = New SdoPoint(If(ouWIsLeft, _itsuRangeRect.Left, _itsuRangeRect.Right), _
                                                 _ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.Y - 1000 + _itsuOffsetY)
                        Else
                            itsuLastPoint = New SdoPoint(If(ouWIsLeft, _itsuRangeRect.Left, _itsuRangeRect.Right), _
                                                 _ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.Y - 1000 + _itsuOffsetY)
                        End If

                    End If

                Else ' バックツーファンの場合
                    ' Side-by-side ice units both drop to the ice range bottom plus _itsuOffsetY
                    ' and are joined horizontally.
                    polyline.Vertexes.Add(_ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X, _
                                          _itsuRangeRect.Bottom + _itsuOffsetY)
                    polyline.Vertexes.Add(_ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.X, _
                                          _itsuRangeRect.Bottom + _itsuOffsetY)

                    '2015/1/25 すっきり配管の座標条件が不備であった修正 begin
                    ' ワイドアイスvs屋外機のX方向レイアウト位置で、柔軟的に対応  
                    If _itsuRangeRect.Right <= _ouRangeRect.Left Then
                        '点追加(引き出しの一番下の点を保存()
                        If _ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X < _ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.X Then
                            ' The kept unit is the one facing the outdoor units. If the ice is
                            ' wholly left of the outdoor range, the larger X is kept; if wholly
                            ' right, the smaller X. Overlapping ranges fall back to ouWIsLeft, in
                            ' the same way as the outdoor choice.
                            itsuLastPoint = New SdoPoint(_ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.X, _itsuRangeRect.Bottom + _itsuOffsetY)
                        Else
                            itsuLastPoint = New SdoPoint(_ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X, _itsuRangeRect.Bottom + _itsuOffsetY)
                        End If
                    ElseIf _itsuRangeRect.Left >= _ouRangeRect.Right Then
                        '点追加(引き出しの一番下の点を保存()
                        If _ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X < _ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.X Then
                            itsuLastPoint = New SdoPoint(_ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X, _itsuRangeRect.Bottom + _itsuOffsetY)
                        Else
                            itsuLastPoint = New SdoPoint(_ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.X, _itsuRangeRect.Bottom + _itsuOffsetY)
                        End If
                    ElseIf ouWIsLeft Then
                        '点追加(引き出しの一番下の点を保存()
                        If _ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X < _ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.X Then
                            itsuLastPoint = New SdoPoint(_ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.X, _itsuRangeRect.Bottom + _itsuOffsetY)
                        Else
                            itsuLastPoint = New SdoPoint(_ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X, _itsuRangeRect.Bottom + _itsuOffsetY)
                        End If
                    Else
                        '点追加(引き出しの一番下の点を保存()
                        If _ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X < _ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.X Then
                            itsuLastPoint = New SdoPoint(_ts.IceThermalStorageUnits.ItemAt(0).Shape.Pin.X, _itsuRangeRect.Bottom + _itsuOffsetY)
                        Else
                            itsuLastPoint = New SdoPoint(_ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin.X, _itsuRangeRect.Bottom + _itsuOffsetY)
                        End If
                    End If
                    '2015/1/25 すっきり配管の座標条件が不備であった修正 end

                End If
                ' Closes the ice line at unit 1's pin, as on the outdoor side.
                polyline.Vertexes.Add(_ts.IceThermalStorageUnits.ItemAt(1).Shape.Pin)
            End If

            tube.Shape = polyline
            tube.RefreshLength()
            polyline.Refresh()
#End Region

#Region " 室内機～ワイドアイス～屋外機 "
            '***************************************************************************************************
            ' 室内機～ワイドアイス～屋外機
            '***************************************************************************************************

            ' 室内機を歪にならないようにまずY座標順にソート
            Dim iuOrderedByY As New SortedList(Of Double, Double)
            ' Each indoor unit gets its own riser from its pin up to 1000 minus _iuOffsetY above
            ' it; for example, pin Y 2000 with offset 100 ends at 2900. The riser ends are
            ' collected as rows keyed by Y.
            For Each iu As IndoorUnit In _ts.IndoorUnits
                tube = _ts.Tubes.Add                    ' 配管を追加
                tube.Floor = _currentFloor
                polyline = _currentPage.Shapes.AddPolyline(1)
                polyline.Tag = tube
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(polyline, InputModeTypes.冷媒配管, 0)
                polyline.Vertexes.Add(iu.Shape.Pin)                                      ' 室内機の本体図形が保存しているピン値が配管の中心点に一致している
                point = New SdoPoint(iu.Shape.Pin.X, iu.Shape.Pin.Y + 1000 - _iuOffsetY) ' 延長点を作る
                polyline.Vertexes.Add(point)
                tube.Shape = polyline
                tube.RefreshLength()
                polyline.Refresh()
                ' Risers ending at exactly the same Y share one row. The kept X is the one
                ' farthest from the header (the smallest X when the header is on the right, the
                ' largest otherwise), so the single branch drawn for that row passes over every
                ' riser in it. For example, risers at X 1000 and 3000 on Y 8000 with ouWIsLeft
                ' True keep 1000.
                If iuOrderedByY.ContainsKey(point.Y) Then
                    If ouWIsLeft Then
                        If point.X < iuOrderedByY(point.Y) Then
                            iuOrderedByY(point.Y) = point.X
                        End If
                    Else
                        If point.X > iuOrderedByY(point.Y) Then
                            iuOrderedByY(point.Y) = point.X
                        End If
                    End If
                Else
                    iuOrderedByY.Add(point.Y, point.X)
                End If
            Next

            ' 室内機の複数と屋外機との接続線を作成
            For i = 0 To iuOrderedByY.Count - 1
                ' Draws one horizontal branch per distinct row, from the kept X out to the header
                ' X at the row's Y. SortedList keeps rows in ascending Y, so index 0 is the lowest
                ' row.
                tube = _ts.Tubes.Add                    ' 配管を追加
                tube.Floor = _currentFloor
                polyline = _currentPage.Shapes.AddPolyline(1)
                polyline.Tag = tube
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(polyline, InputModeTypes.冷媒配管, 0)
                polyline.Vertexes.Add(iuOrderedByY.Values(i), iuOrderedByY.Keys(i))
                polyline.Vertexes.Add(If(ouWIsLeft, allOuItsIuRight, allOuItsIuLeft), _
                                      iuOrderedByY.Keys(i))                               ' 最後の点はヘッダー直前まで延長

                tube.Shape = polyline
                tube.RefreshLength()
                polyline.Refresh()
            Next

            ' The count is used as the condition, so with no indoor units none of the header,
            ' outdoor-to-header or ice link tubes below are drawn.
            If iuOrderedByY.Count Then
                ' When the outdoor outlet Y lies within the span of rows, inclusive, two header
                ' pieces are drawn: one from the lowest row and one from the highest row, each
                ' ending at the outlet Y. For example, rows at 3000 and 9000 with the outlet at
                ' 5000 give pieces 3000–5000 and 9000–5000.
                If ouLastPoint.Y >= iuOrderedByY.Keys(0) _
                        And ouLastPoint.Y <= iuOrderedByY.Keys(iuOrderedByY.Count - 1) Then
                    ' 屋外機の引き出し点が室内機の一番下と一番上の間にある時、両端から繋げる
                    For n As Integer = 0 To 1
                        ' n = 0 picks the lowest row, and n = 1 picks the highest.
                        i = If(n = 0, 0, iuOrderedByY.Count - 1)
                        tube = _ts.Tubes.Add
                        tube.Floor = _currentFloor
                        polyline = _currentPage.Shapes.AddPolyline(1)
                        polyline.Tag = tube
                        _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(polyline, InputModeTypes.冷媒配管, 0)
                        polyline.Vertexes.Add(If(ouWIsLeft, allOuItsIuRight, allOuItsIuLeft), iuOrderedByY.Keys(i))
                        polyline.Vertexes.Add(If(ouWIsLeft, allOuItsIuRight, allOuItsIuLeft), ouLastPoint.Y)
                        tube.Shape = polyline
                        tube.RefreshLength()
                        polyline.Refresh()
                    Next
                Else
                    ' 屋外機の引き出し点が室内機の一番上より高い時、又は一番下より低い時
                    i = 0    ' 引き出し点の確認用
                    ' Outside the span, one vertical piece runs from the farthest row to the
                    ' outlet Y, so it crosses every row. An outlet below all rows starts from the
                    ' highest row; one above all rows starts from the lowest. For example, rows at
                    ' 3000 and 9000 with the outlet at 1000 give 9000 down to 1000.
                    If ouLastPoint.Y < iuOrderedByY.Keys(i) Then i = iuOrderedByY.Count - 1
                    tube = _ts.Tubes.Add
                    tube.Floor = _currentFloor
                    polyline = _currentPage.Shapes.AddPolyline(1)
                    polyline.Tag = tube
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(polyline, InputModeTypes.冷媒配管, 0)
                    polyline.Vertexes.Add(If(ouWIsLeft, allOuItsIuRight, allOuItsIuLeft), iuOrderedByY.Keys(i))
                    polyline.Vertexes.Add(If(ouWIsLeft, allOuItsIuRight, allOuItsIuLeft), ouLastPoint.Y)
                    tube.Shape = polyline
                    tube.RefreshLength()
                    polyline.Refresh()

                End If


                ' 屋外機の引き出し点とヘッダーを接続する配管
                tube = _ts.Tubes.Add
                ' Horizontal run at the outlet level from ouLastPoint to the header X, ending
                ' where the header pieces end.
                tube.Floor = _currentFloor
                polyline = _currentPage.Shapes.AddPolyline(1)
                polyline.Tag = tube
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(polyline, InputModeTypes.冷媒配管, 0)
                polyline.Vertexes.Add(ouLastPoint)
                polyline.Vertexes.Add(If(ouWIsLeft, allOuItsIuRight, allOuItsIuLeft), ouLastPoint.Y)
                tube.Shape = polyline
                tube.RefreshLength()
                polyline.Refresh()

                ' 始点をワイドアイスから延長
                tube = _ts.Tubes.Add
                tube.Floor = _currentFloor
                polyline = _currentPage.Shapes.AddPolyline(1)
                polyline.Tag = tube
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(polyline, InputModeTypes.冷媒配管, 0)
                ' Ice link: from itsuLastPoint it runs sideways to a chosen X at the ice outlet
                ' level, then vertically to ouLastPoint.Y, the level of the outdoor-to-header run.
                ' When the ranges are separate, the chosen X is the ice range edge facing the
                ' outdoor units: the right edge when the ice is wholly left, the left edge when
                ' wholly right.
                polyline.Vertexes.Add(itsuLastPoint)

                'ワイドアイスの位置により配管座標を調整する（2015/2/20）
                If _itsuRangeRect.Right <= _ouRangeRect.Left Then
                    'ワイドアイスの範囲矩形の右が屋外機の範囲矩形の左辺より前にある
                    polyline.Vertexes.Add(_itsuRangeRect.Right, itsuLastPoint.Y)
                    polyline.Vertexes.Add(_itsuRangeRect.Right, ouLastPoint.Y)
                ElseIf _itsuRangeRect.Left >= _ouRangeRect.Right Then
                    'ワイドアイスの範囲矩形の左が屋外機の範囲矩形の右辺より後ろにある
                    polyline.Vertexes.Add(_itsuRangeRect.Left, itsuLastPoint.Y)
                    polyline.Vertexes.Add(_itsuRangeRect.Left, ouLastPoint.Y)
                ElseIf ouWIsLeft Then
                    'ワイドアイスの範囲矩形の右が屋外機の範囲矩形の右辺にあり、或は屋外機より長く左にある
                    If _itsuRangeRect.Right = allOuItsIuRight Then
                        ' Overlapping, with the header on the right: if the ice range's right edge
                        ' is itself the outermost right edge, the vertical is moved 200 inward so
                        ' it does not lie on the header's X. For example, an ice right edge of
                        ' 8000 equal to the overall right gives X 7800.
                        polyline.Vertexes.Add(_itsuRangeRect.Right - 200, itsuLastPoint.Y)
                        polyline.Vertexes.Add(_itsuRangeRect.Right - 200, ouLastPoint.Y)
                    ElseIf _itsuRangeRect.Right < _ouRangeRect.Right Then
                        ' If the ice right edge stops short of the outdoor right edge, the
                        ' vertical uses the outdoor right edge instead.
                        polyline.Vertexes.Add(_ouRangeRect.Right, itsuLastPoint.Y)
                        polyline.Vertexes.Add(_ouRangeRect.Right, ouLastPoint.Y)
                    Else    '屋外機より長く右にある
                        ' If the ice range reaches further right than the outdoor range, without
                        ' being the outermost edge, the vertical uses its own right edge.
                        polyline.Vertexes.Add(_itsuRangeRect.Right, itsuLastPoint.Y)
                        polyline.Vertexes.Add(_itsuRangeRect.Right, ouLastPoint.Y)
                    End If
                Else
                    'ワイドアイスの範囲矩形の左が屋外機の範囲矩形の左辺にあり、或は屋外機より長く右にある
                    If _itsuRangeRect.Left = allOuItsIuLeft Then
                        ' Mirror case with the header on the left: an ice left edge at the
                        ' outermost left moves 200 inward; for example, 500 gives 700.
                        polyline.Vertexes.Add(_itsuRangeRect.Left + 200, itsuLastPoint.Y)
                        polyline.Vertexes.Add(_itsuRangeRect.Left + 200, ouLastPoint.Y)
                    ElseIf _itsuRangeRect.Left > _ouRangeRect.Left Then
                        ' If the ice left edge lies inside the outdoor range, the vertical uses
                        ' the outdoor left edge.
                        polyline.Vertexes.Add(_ouRangeRect.Left, itsuLastPoint.Y)
                        polyline.Vertexes.Add(_ouRangeRect.Left, ouLastPoint.Y)
                    Else    '屋外機より長く左にある
                        ' If the ice range extends further left than the outdoor range, the
                        ' vertical uses its own left edge.
                        polyline.Vertexes.Add(_itsuRangeRect.Left, itsuLastPoint.Y)
                        polyline.Vertexes.Add(_itsuRangeRect.Left, ouLastPoint.Y)
                    End If
                End If
                tube.Shape = polyline
                tube.RefreshLength()
                polyline.Refresh()
            End If
#End Region

        End Sub
#End Region

    End Class
End Namespace
