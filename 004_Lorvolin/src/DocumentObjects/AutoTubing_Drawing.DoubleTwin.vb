' Routes refrigerant piping automatically for a double-twin layout, in which one outdoor unit
' feeds two pairs of indoor units through a shared horizontal header. The routine first picks the
' header height and draws the outdoor unit's drop to it. It then groups the indoor units into two
' pairs by position, draws a pipe joining each pair and places a branch joint for each pair.
' Finally it drops each joint to the header and draws the header between the westmost and eastmost
' drops. North means larger Y throughout, and an indoor unit's connection level is its pin Y +
' 1000 − _iuOffsetY.
Imports Belnedex.CadDrawing.O19_12
Imports Belnedex.DrawingObjects
Imports PPGDS.Kernel
Imports Talvato.CalculationObjects

Namespace DocumentObjects


    Partial Public Class AutoTubing_Drawing
        Inherits AutoTubing


#Region "【フィールド】"

#End Region

#Region "【自動配管設定】"

#Region "冷媒配管"

        ''' <summary>
        ''' intIUBlock holds two pairs of indoor-unit indices, one pair per row; the value 9 in the
        ''' second row marks a slot not yet filled. The second row takes whatever units the first
        ''' pair does not use.
        ''' </summary>
        Protected Overrides Sub DoubleTwinAutoTubing()

            Dim i As Integer = 0

            Dim intBlockOrder As Integer

            '室内機ブロック格納配列(連続配管)
            Dim intIUBlock(,) As Integer = {{9, 9}, {9, 9}}

            '配管部品格納配列(連続配管)
            Dim IUSecondaryPartsJoint(1) As SdoPoint

            '--- 西東の2軸配管の判別チェック ---
            If (_iuRangeRect.Top > _ouRangeRect.Bottom) Then
                ' When the indoor range's Top lies above the outdoor range's Bottom, a warning
                ' joined from two text resources is shown and the routine returns before creating
                ' any tube.
                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 24) & vbCrLf & _
                                _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' Only the first outdoor unit is piped, and its pin is where the main drop starts.
            Dim ou As OutdoorUnit = Me._ts.OutdoorUnits.ItemAt(0)
            Dim dou As Double
            Dim pts As SdoPoint         '室内機1接続配管の始点格納用
            Dim pte As SdoPoint         '室内機1接続配管の終点格納用
            Dim tube As Tube            '作成された配管
            Dim poly As SdoPolylineShape    '作成された配管形状

            '点間の距離測定用
            Dim len_tmp As Double
            Dim len_min As Double

            Dim iu_sve As IndoorUnit
            Dim iu_tmp As IndoorUnit

            ' Header height dou: when the two ranges touch, it is 1000 below the outdoor pin,
            ' shifted by _ouOffsetY. Otherwise it is the midpoint of the gap; for example, indoor
            ' Top 4000 and outdoor Bottom 10000 give 7000.
            If _iuRangeRect.Top = _ouRangeRect.Bottom Then
                'ouOffsetの値には画面値が格納されている
                dou = ou.Shape.Pin.Y - 1000.0# + _ouOffsetY
            Else
                dou = (_iuRangeRect.Top + _ouRangeRect.Bottom) / 2
            End If


            '***  室外機新規配管描画  ***
            '親室内機～ブロック接続方向からの接続口上座標まで
            tube = _ts.Tubes.Add()
            ' Every pipe is built the same way: add a Tube, set its floor, add a polyline tagged
            ' with that tube, style it as refrigerant pipe, add vertices, then assign Shape,
            ' RefreshLength and Refresh. This first pipe is the outdoor unit's vertical drop from
            ' its pin to (pin X, dou).
            tube.Floor = _currentFloor
            poly = _currentPage.Shapes.AddPolyline(1)
            poly.Tag = tube
            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(poly, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
            poly.Vertexes.Add(ou.Shape.Pin)
            pts = New SdoPoint(ou.Shape.Pin.X, dou)
            poly.Vertexes.Add(pts)
            tube.Shape = poly
            tube.RefreshLength()
            poly.Refresh()

            'BaseLineを取得するために室内機の最西端と最東を取得するマップの作成
            Dim listIU As New SortedList(Of Double, Double)
            listIU.Clear()
            ' listIU maps each header X to its Y, sorted by X, so its first and last keys later
            ' give the two ends of the header. A repeated X is skipped and keeps its first Y.
            If Not listIU.ContainsKey(pts.X) Then
                listIU.Add(pts.X, pts.Y)
            End If

            'iu_sce 室内機配列中
            'iu_tmp 作業用室内機
            '基点室内機の最西かつ最北"座標"室内機を検索
            iu_sve = _ts.IndoorUnits.ItemAt(0)
            ' The first pair's anchor is the westmost indoor unit; when two units tie on X, the
            ' larger Y (north) wins. The scan starts at 1 because item 0 is the starting
            ' candidate.
            intIUBlock(0, 0) = 0
            For i = 1 To (_ts.IndoorUnits.Count - 1)
                If _ts.IndoorUnits.ItemAt(i).Shape.Pin.X < iu_sve.Shape.Pin.X Or _
                   (_ts.IndoorUnits.ItemAt(i).Shape.Pin.X = iu_sve.Shape.Pin.X And _
                    _ts.IndoorUnits.ItemAt(i).Shape.Pin.Y > iu_sve.Shape.Pin.Y) Then
                    iu_sve = _ts.IndoorUnits.ItemAt(i)
                    intIUBlock(0, 0) = i
                End If
            Next i

            '最西かつ最北を持つ室内機から、最も距離が近い室内機を検索する
            len_min = Double.MaxValue
            len_tmp = 0
            ' The partner starts as the anchor itself and becomes the nearest other unit. Zero
            ' distances are skipped, so the anchor and any unit on the same point are passed over.
            ' Equal distances prefer the more northern unit.
            intIUBlock(0, 1) = intIUBlock(0, 0)
            For Each iu_tmp In _ts.IndoorUnits
                len_tmp = SdoTools.GetPointDistance(iu_sve.Shape.Pin, iu_tmp.Shape.Pin)
                If len_tmp > 0 Then
                    If len_tmp < len_min Then
                        len_min = len_tmp
                        intIUBlock(0, 1) = iu_tmp.IndexOf
                    ElseIf len_tmp = len_min Then
                        '距離が変わらない場合は北に近い方を採用
                        If iu_tmp.Shape.Pin.Y > _ts.IndoorUnits.ItemAt(intIUBlock(0, 1)).Shape.Pin.Y Then
                            intIUBlock(0, 1) = iu_tmp.IndexOf
                        End If
                    End If
                End If
            Next

            '残ったブロックの設定
            For i = 0 To (_ts.IndoorUnits.Count - 1)
                ' Units outside the first pair fill the second row in index order, using the 9
                ' marker to find the free slot.
                If i <> intIUBlock(0, 0) And i <> intIUBlock(0, 1) Then
                    If intIUBlock(1, 0) = 9 Then
                        intIUBlock(1, 0) = i
                    Else
                        intIUBlock(1, 1) = i
                    End If
                End If
            Next
            '配列の最も西を示す値を最初に検to
            If _ts.IndoorUnits.ItemAt(intIUBlock(1, 0)).Shape.Pin.X > _ts.IndoorUnits.ItemAt(intIUBlock(1, 1)).Shape.Pin.X Or _
                (_ts.IndoorUnits.ItemAt(intIUBlock(1, 0)).Shape.Pin.X = _ts.IndoorUnits.ItemAt(intIUBlock(1, 1)).Shape.Pin.X And _
                 _ts.IndoorUnits.ItemAt(intIUBlock(1, 0)).Shape.Pin.Y < _ts.IndoorUnits.ItemAt(intIUBlock(1, 1)).Shape.Pin.Y) Then
                ' Swap so the second pair's first slot holds its westmost unit, or the northern
                ' one when both share an X.
                intBlockOrder = intIUBlock(1, 0)
                intIUBlock(1, 0) = intIUBlock(1, 1)
                intIUBlock(1, 1) = intBlockOrder
            End If

            'Block1と連結Blockが通る可能性のあるrectの作成
            Dim rctRect As New SdoRectRegion(0.0, 0.0, Double.MaxValue, Double.MaxValue)
            ' rctRect is a band around the first pair. It runs from 1000 west of the anchor to
            ' 1000 east of the partner, and 1000 either side of the lower of the two pins' Y,
            ' since both Y edges take the lower value. As built, its width is partner X − anchor X
            ' + 2000, so a width of exactly 2000 later means both first-pair units share an X.
            rctRect.X1 = _ts.IndoorUnits.ItemAt(intIUBlock(0, 0)).Shape.Pin.X - 1000.0#
            rctRect.Y1 = If(_ts.IndoorUnits.ItemAt(intIUBlock(0, 0)).Shape.Pin.Y < _ts.IndoorUnits.ItemAt(intIUBlock(0, 1)).Shape.Pin.Y, _
                            _ts.IndoorUnits.ItemAt(intIUBlock(0, 0)).Shape.Pin.Y, _
                            _ts.IndoorUnits.ItemAt(intIUBlock(0, 1)).Shape.Pin.Y) - 1000.0#
            rctRect.X2 = _ts.IndoorUnits.ItemAt(intIUBlock(0, 1)).Shape.Pin.X + 1000.0#
            rctRect.Y2 = If(_ts.IndoorUnits.ItemAt(intIUBlock(0, 0)).Shape.Pin.Y < _ts.IndoorUnits.ItemAt(intIUBlock(0, 1)).Shape.Pin.Y, _
                            _ts.IndoorUnits.ItemAt(intIUBlock(0, 0)).Shape.Pin.Y, _
                            _ts.IndoorUnits.ItemAt(intIUBlock(0, 1)).Shape.Pin.Y) + 1000.0#
            rctRect.Optimize()

            '---------------------
            '室内機接続管のを作成
            '---------------------
            For i = 0 To 1
                '-- 室内機連結--
                '親室内機～ブロック接続方向の接続口下座標から前段室内機接続口下座標まで
                tube = _ts.Tubes.Add()
                tube.Floor = _currentFloor
                poly = _currentPage.Shapes.AddPolyline(1)
                poly.Tag = tube
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(poly, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                ' Each pair's pipe starts at the first unit's pin and rises to its connection
                ' level. For example, pin Y 5000 and _iuOffsetY 200 give 5800.
                poly.Vertexes.Add(_ts.IndoorUnits.ItemAt(intIUBlock(i, 0)).Shape.Pin)

                poly.Vertexes.Add(_ts.IndoorUnits.ItemAt(intIUBlock(i, 0)).Shape.Pin.X, _
                                                        _ts.IndoorUnits.ItemAt(intIUBlock(i, 0)).Shape.Pin.Y + 1000.0# - _iuOffsetY)
                ' The default branch joint lies midway between the pair's two X values, at the
                ' first unit's level. It is kept only when both units share a Y.
                IUSecondaryPartsJoint(i) = New SdoPoint((_ts.IndoorUnits.ItemAt(intIUBlock(i, 0)).Shape.Pin.X + _ts.IndoorUnits.ItemAt(intIUBlock(i, 1)).Shape.Pin.X) / 2, _
                                                        _ts.IndoorUnits.ItemAt(intIUBlock(i, 0)).Shape.Pin.Y + 1000.0# - _iuOffsetY)

                ' Units at different heights need a vertical jog. For the first pair, the jog runs
                ' at the first unit's X + 1000 from its level down or up to the second unit's
                ' level.
                If _ts.IndoorUnits.ItemAt(intIUBlock(i, 0)).Shape.Pin.Y <> _ts.IndoorUnits.ItemAt(intIUBlock(i, 1)).Shape.Pin.Y Then
                    If i = 0 Then
                        pts = New SdoPoint(_ts.IndoorUnits.ItemAt(intIUBlock(i, 0)).Shape.Pin.X + 1000.0#, _
                                            _ts.IndoorUnits.ItemAt(intIUBlock(i, 0)).Shape.Pin.Y + 1000.0# - _iuOffsetY)
                        poly.Vertexes.Add(pts)
                        poly.Vertexes.Add(pts.X, _
                                                _ts.IndoorUnits.ItemAt(intIUBlock(i, 1)).Shape.Pin.Y + 1000.0# - _iuOffsetY)
                    Else
                        ' For the second pair, the usual jog corner is tested against the first
                        ' pair's band. Inside the band with a 2000-wide band (first pair on one
                        ' X), the jog moves to 1000 east of the second pair's partner; inside a
                        ' wider band, it moves to 1000 east of the first pair's partner; outside
                        ' the band, it keeps the usual position.
                        pte = New SdoPoint(_ts.IndoorUnits.ItemAt(intIUBlock(i, 0)).Shape.Pin.X + 1000.0#, _
                                                _ts.IndoorUnits.ItemAt(intIUBlock(i, 1)).Shape.Pin.Y + 1000.0# - _iuOffsetY)
                        If SdoTools.PointInRect(rctRect, pte) Then
                            If rctRect.X2 - rctRect.X1 = 2000.0# Then
                                '里側隣接 （先にブロックへかかる）
                                poly.Vertexes.Add(_ts.IndoorUnits.ItemAt(intIUBlock(1, 1)).Shape.Pin.X + 1000.0#, _
                                    _ts.IndoorUnits.ItemAt(intIUBlock(i, 0)).Shape.Pin.Y + 1000.0# - _iuOffsetY)
                                pts = New SdoPoint(_ts.IndoorUnits.ItemAt(intIUBlock(1, 1)).Shape.Pin.X + 1000.0#, _
                                                  _ts.IndoorUnits.ItemAt(intIUBlock(i, 1)).Shape.Pin.Y + 1000.0# - _iuOffsetY)
                                poly.Vertexes.Add(pts)
                            Else
                                pts = New SdoPoint(_ts.IndoorUnits.ItemAt(intIUBlock(0, 1)).Shape.Pin.X + 1000.0#, _
                                                    _ts.IndoorUnits.ItemAt(intIUBlock(i, 0)).Shape.Pin.Y + 1000.0# - _iuOffsetY)
                                poly.Vertexes.Add(pts)
                                poly.Vertexes.Add(pts.X, _
                                                      _ts.IndoorUnits.ItemAt(intIUBlock(i, 1)).Shape.Pin.Y + 1000.0# - _iuOffsetY)
                            End If
                        Else
                            'その他隣接 (親からの通常配管)
                            pts = New SdoPoint(_ts.IndoorUnits.ItemAt(intIUBlock(i, 0)).Shape.Pin.X + 1000.0#, _
                                              _ts.IndoorUnits.ItemAt(intIUBlock(i, 0)).Shape.Pin.Y + 1000.0# - _iuOffsetY)
                            poly.Vertexes.Add(pts)
                            poly.Vertexes.Add(pts.X, _
                                                  _ts.IndoorUnits.ItemAt(intIUBlock(i, 1)).Shape.Pin.Y + 1000.0# - _iuOffsetY)
                        End If
                    End If
                    ' Joint placement for pairs at different heights: if the first unit is higher,
                    ' the joint sits on the jog line at the first unit's level. Otherwise it sits
                    ' 1000 west of the second unit at that unit's level. The exception is the
                    ' second pair beside a stacked first pair, whose joint uses the jog line at
                    ' the second unit's level.
                    If _ts.IndoorUnits.ItemAt(intIUBlock(i, 0)).Shape.Pin.Y > _ts.IndoorUnits.ItemAt(intIUBlock(i, 1)).Shape.Pin.Y Then
                        IUSecondaryPartsJoint(i) = New SdoPoint(pts.X, _
                                    _ts.IndoorUnits.ItemAt(intIUBlock(i, 0)).Shape.Pin.Y + 1000.0# - _iuOffsetY)
                    Else
                        '内側接続のブロックの親機器取り付け位置調整
                        If i = 1 And rctRect.X2 - rctRect.X1 = 2000.0# Then
                            IUSecondaryPartsJoint(i) = New SdoPoint(pts.X, _
                                        _ts.IndoorUnits.ItemAt(intIUBlock(1, 1)).Shape.Pin.Y + 1000.0# - _iuOffsetY)
                        Else
                            IUSecondaryPartsJoint(i) = New SdoPoint(_ts.IndoorUnits.ItemAt(intIUBlock(i, 1)).Shape.Pin.X - 1000.0#, _
                                                    _ts.IndoorUnits.ItemAt(intIUBlock(i, 1)).Shape.Pin.Y + 1000.0# - _iuOffsetY)
                        End If
                    End If
                End If
                ' Both pipes finish by running along the connection level to the second unit's X,
                ' then straight to its pin.
                poly.Vertexes.Add(_ts.IndoorUnits.ItemAt(intIUBlock(i, 1)).Shape.Pin.X, _
                                        _ts.IndoorUnits.ItemAt(intIUBlock(i, 1)).Shape.Pin.Y + 1000.0# - _iuOffsetY)
                poly.Vertexes.Add(_ts.IndoorUnits.ItemAt(intIUBlock(i, 1)).Shape.Pin)

                ' Shape is assigned only after all vertices are in place, and the length is
                ' refreshed after that.
                tube.Shape = poly
                tube.RefreshLength()
                poly.Refresh()
            Next

            '配管部品用配列に格納されている配管部品座標で最も足もとのポイント
            pte = New SdoPoint(IUSecondaryPartsJoint(1))

            '第1のブロックの不足幅の判定
            If _iuRangeRect.Right - _iuRangeRect.Left = 2000.0# Then
                '---------------
                ' 2WayBT作成
                '---------------
                tube = _ts.Tubes.Add()
                tube.Floor = _currentFloor
                poly = _currentPage.Shapes.AddPolyline(1)
                poly.Tag = tube
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(poly, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

                ' When the indoor range is exactly 2000 wide, the second pair's joint moves to
                ' 1000 west of its first unit. A 1000-long horizontal piece then joins the joint
                ' to that unit's X.
                IUSecondaryPartsJoint(1) = New SdoPoint(_ts.IndoorUnits.ItemAt(intIUBlock(1, 0)).Shape.Pin.X - 1000.0#, _
                                                        _ts.IndoorUnits.ItemAt(intIUBlock(1, 0)).Shape.Pin.Y + 1000.0# - _iuOffsetY)
                poly.Vertexes.Add(IUSecondaryPartsJoint(1))
                poly.Vertexes.Add(IUSecondaryPartsJoint(1).X + 1000.0#, _
                                                        IUSecondaryPartsJoint(1).Y)
                tube.Shape = poly
                tube.RefreshLength()
                poly.Refresh()
                '親機器と同じ列もしくは座標が外にあった場合
            ElseIf pte.X > rctRect.X1 And pte.X < rctRect.X2 Or pte.X = IUSecondaryPartsJoint(0).X Then
                '------------
                ' 3WayBT作成
                '-------------
                tube = _ts.Tubes.Add()
                ' This branch runs when the second pair's joint, copied into pte before any move,
                ' lies strictly between the band's X edges or shares the first pair's joint X. VB
                ' evaluates And before Or, so the two edge tests form one term.
                tube.Floor = _currentFloor
                poly = _currentPage.Shapes.AddPolyline(1)
                poly.Tag = tube
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(poly, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

                ' With the outdoor unit west of the joint, the joint moves to the further west of
                ' the indoor range's Left and 1000 west of the second pair's first unit. For
                ' example, X 6000 and Left 3000 give 3000. A horizontal piece then runs back to
                ' the unit's X.
                If ou.Shape.Pin.X < pte.X Then
                    '西側配管で3Wayの場合
                    If _ts.IndoorUnits.ItemAt(intIUBlock(1, 0)).Shape.Pin.X - 1000.0# > _iuRangeRect.Left Then    'コンセントに重なるか
                        IUSecondaryPartsJoint(1) = New SdoPoint(_iuRangeRect.Left, _
                                                    _ts.IndoorUnits.ItemAt(intIUBlock(1, 0)).Shape.Pin.Y + 1000.0# - _iuOffsetY)
                    Else
                        IUSecondaryPartsJoint(1) = New SdoPoint(_ts.IndoorUnits.ItemAt(intIUBlock(1, 0)).Shape.Pin.X - 1000.0#, _
                                                    _ts.IndoorUnits.ItemAt(intIUBlock(1, 0)).Shape.Pin.Y + 1000.0# - _iuOffsetY)
                    End If
                    poly.Vertexes.Add(IUSecondaryPartsJoint(1))
                    poly.Vertexes.Add(_ts.IndoorUnits.ItemAt(intIUBlock(1, 0)).Shape.Pin.X, _
                                                            IUSecondaryPartsJoint(1).Y)
                Else
                    '東側配管で3Wayの場合
                    If _ts.IndoorUnits.ItemAt(intIUBlock(1, 1)).Shape.Pin.X + 1000.0# < _iuRangeRect.Right Then
                        IUSecondaryPartsJoint(1) = New SdoPoint(_iuRangeRect.Right, _
                                                    _ts.IndoorUnits.ItemAt(intIUBlock(1, 1)).Shape.Pin.Y + 1000.0# - _iuOffsetY)
                    Else
                        IUSecondaryPartsJoint(1) = New SdoPoint(_ts.IndoorUnits.ItemAt(intIUBlock(1, 1)).Shape.Pin.X + 1000.0#, _
                                                    _ts.IndoorUnits.ItemAt(intIUBlock(1, 1)).Shape.Pin.Y + 1000.0# - _iuOffsetY)
                    End If
                    poly.Vertexes.Add(IUSecondaryPartsJoint(1))
                    poly.Vertexes.Add(_ts.IndoorUnits.ItemAt(intIUBlock(1, 1)).Shape.Pin.X, _
                                                            IUSecondaryPartsJoint(1).Y)
                End If
                tube.Shape = poly
                tube.RefreshLength()
                poly.Refresh()
            End If

            'Header管への三方枝管作成
            For i = 0 To 1
                '管作成
                '配管部品用配列に格納されている配管部品座標
                '前段室内機座標
                tube = _ts.Tubes.Add()
                tube.Floor = _currentFloor
                poly = _currentPage.Shapes.AddPolyline(1)
                poly.Tag = tube
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(poly, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                ' Each joint, moved or not, drops vertically to the header height dou. The X of
                ' its foot goes into listIU so the header reaches it.
                poly.Vertexes.Add(IUSecondaryPartsJoint(i))
                pts = New SdoPoint(IUSecondaryPartsJoint(i).X, dou)
                poly.Vertexes.Add(pts)
                tube.Shape = poly
                tube.RefreshLength()
                poly.Refresh()
                If Not listIU.ContainsKey(pts.X) Then
                    listIU.Add(pts.X, pts.Y)
                End If
            Next

            '最後に西最北,東最南を結ぶbaseLineを作成
            tube = _ts.Tubes.Add()
            tube.Floor = _currentFloor
            poly = _currentPage.Shapes.AddPolyline(1)
            poly.Tag = tube
            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(poly, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
            ' The header runs from the smallest to the largest recorded X at Values(0). Every
            ' recorded Y is dou, so the header stays level with all the drops.
            poly.Vertexes.Add(listIU.Keys(0), listIU.Values(0))
            poly.Vertexes.Add(listIU.Keys(listIU.Count - 1), listIU.Values(0))
            tube.Shape = poly
            tube.RefreshLength()
            poly.Refresh()

        End Sub
#End Region

#End Region


    End Class

End Namespace
