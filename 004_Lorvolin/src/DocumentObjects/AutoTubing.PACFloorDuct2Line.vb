' Draws the refrigerant tubes for a two-circuit layout of four or six outdoor units and one indoor
' unit. First it picks a reference unit P1 and sorts the other units into grid slots by their
' exact pin offsets from P1. If any unit fits no slot, it shows a message and draws nothing.
' Otherwise it adds an upper-row header tube and a lower-row header tube, plus short stubs for the
' middle column of a six-unit layout. It then adds two tubes, one from each row's header, to the
' indoor unit's two function points. Their route depends on which quadrant of the outdoor range
' the indoor unit sits in.
Imports Lorvolin.UI.Controls
Imports Belnedex.CadDrawing.O19_12
Imports Belnedex.CadDrawing.O19_12.Application
Imports Belnedex.CadDrawing.O19_12.Shapes
Imports Belnedex.CadDrawing.O19_12.Application.Configuration
Imports Belnedex.DrawingObjects
Imports System.Windows.Forms
Imports PpgGlobalModule
Imports System
Imports Microsoft.VisualBasic.Conversion
Imports Microsoft.VisualBasic

Namespace DocumentObjects
Partial Public Class AutoTubing

    ''' <summary>
    ''' 床置き隠蔽および天吊り現調のオート結線(2系統)
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub PACFloorDuct_2Line_AutoTubing()
        ' Start points of the two outdoor-to-indoor tubes. Index 0 is a header point on the upper
        ' row (P1 or P2), index 1 is the matching point on the lower row (P3 or P4), and the Do
        ' loop's counter indexes it directly.
        Dim OneVertex(1) As SdoPoint
        Dim OneTube As Tube
        Dim OneShape As SdoPolylineShape

        ' Stays True only while every non-P1 unit examined so far matched a grid slot. Once one
        ' unit fails, the flag is never set again and later units are skipped.
        Dim bln_chk As Boolean
        bln_chk = True

        Dim P1 As OutdoorUnit
        Dim P1_num As Integer = 0

        Dim P2_1st_num As Integer = 0
        Dim P3_1st_num As Integer = 0
        Dim P4_1st_num As Integer = 0
        ' -1 marks the middle-column indexes as unset so the stubs can be skipped. The 1st indexes
        ' start at 0 and are simply overwritten when a unit matches; a later match for the same
        ' slot replaces an earlier one.
        Dim P2_2nd_num As Integer = -1
        Dim P4_2nd_num As Integer = -1
        Dim i As Integer = 0

        'A10X0-L点（現在地と最も近い室外機）を算定
        'Y座標以外がすべて同値の場合は一番上にあるユニットを取得（右空き）
        P1_num = 0
        P1 = _ts.OutdoorUnits.ItemAt(P1_num)

        ' Greedy scan: P1 moves to unit i only when i is at or left of P1 in X and at or above it
        ' in Y. With pins (200,500), (0,500), (0,300), P1 moves from index 0 to index 1 and stays
        ' there, because (0,300) is lower. When X ties, the unit with the greatest Y wins.
        For i = 1 To _ts.OutdoorUnits.Count - 1
            If P1.Shape.Pin.X >= _ts.OutdoorUnits.ItemAt(i).Shape.Pin.X Then
                If P1.Shape.Pin.Y <= _ts.OutdoorUnits.ItemAt(i).Shape.Pin.Y Then
                    P1_num = i
                    P1 = _ts.OutdoorUnits.ItemAt(P1_num)
                End If
            End If
        Next

        'P2～P4を設定
        Dim P As Integer
        Dim pp As OutdoorUnit
        ' Classifies every unit except P1 by its offset from P1's pin. Offsets are exact multiples
        ' of 200 in X and 200 in Y downward, compared with a 0.0001 tolerance because the
        ' coordinates are floating point.
        For P = 0 To _ts.OutdoorUnits.Count - 1
            If P <> P1_num Then
                pp = _ts.OutdoorUnits.ItemAt(P)
                ' The flag is cleared before testing and set back only by a match. An unrecognised
                ' unit therefore leaves it False, and so does any unit count other than 4 or 6.
                If bln_chk Then
                    bln_chk = False

                    ' Four units form a 2x2 grid. The unit at X+200 on the same row is P2, the one
                    ' at X+200 and Y-200 is P4, and the one directly below at Y-200 is P3.
                    If _ts.OutdoorUnits.Count = 4 Then
                        'P1-P2（左上）がPinX:200(横-横間隔）/PinY:0（同一ライン））
                        If Math.Abs(pp.Shape.Pin.X - P1.Shape.Pin.X - 200) < 0.0001 Then
                            If Math.Abs(pp.Shape.Pin.Y - P1.Shape.Pin.Y) < 0.0001 Then
                                bln_chk = True
                                P2_1st_num = P
                                'P2-P4（左下）がPinX:200(横-横間隔）/PinY:200(縦間隔）
                            ElseIf Math.Abs(P1.Shape.Pin.Y - pp.Shape.Pin.Y - 200) < 0.0001 Then
                                bln_chk = True
                                P4_1st_num = P
                            End If
                        ElseIf Math.Abs(pp.Shape.Pin.X - P1.Shape.Pin.X) < 0.0001 Then
                            'P1-P3（右下）がPinX:0（左右間隔）/PinY:200（上下間隔）
                            If Math.Abs(P1.Shape.Pin.Y - pp.Shape.Pin.Y - 200) < 0.0001 Then
                                bln_chk = True
                                P3_1st_num = P
                            End If
                        End If
                    ElseIf _ts.OutdoorUnits.Count = 6 Then
                        'P1-P2（左上）がPinX:200(横-横間隔）/PinY:0（同一ライン））
                        If Math.Abs(pp.Shape.Pin.X - P1.Shape.Pin.X - 200) < 0.0001 Then
                            ' Six units form a 3x2 grid. The middle column (X+200) goes to the 2nd
                            ' indexes, and the outer column (X+400) goes to the 1st indexes. This
                            ' keeps P2_1st and P4_1st on the far column in both layouts, so the
                            ' header tubes and the right-side routing below need no separate
                            ' six-unit handling.
                            If Math.Abs(pp.Shape.Pin.Y - P1.Shape.Pin.Y) < 0.0001 Then
                                bln_chk = True
                                P2_2nd_num = P
                                'P2-P4（左下）がPinX:200(横-横間隔）/PinY:200(縦間隔）
                            ElseIf Math.Abs(P1.Shape.Pin.Y - pp.Shape.Pin.Y - 200) < 0.0001 Then
                                bln_chk = True
                                P4_2nd_num = P
                            End If
                            'P1-P3（右上）がPinX:400(横-横間隔＊２）/PinY:0（同一ライン））
                            '（3面掃き出し）
                        ElseIf Math.Abs(pp.Shape.Pin.X - P1.Shape.Pin.X - 400) < 0.0001 Then
                            'P1-P3（右上）がPinX:400(横-横間隔）/PinY:0（同一ライン））
                            If Math.Abs(pp.Shape.Pin.Y - P1.Shape.Pin.Y) < 0.0001 Then
                                ' Far-right upper unit. In the six-unit layout it, not the middle
                                ' unit, ends the P1 header run.
                                bln_chk = True
                                P2_1st_num = P
                                'P1-P4（右下）がPinX:400(横-横間隔）/PinY:200（横-横間隔）
                            ElseIf Math.Abs(P1.Shape.Pin.Y - pp.Shape.Pin.Y - 200) < 0.0001 Then
                                bln_chk = True
                                P4_1st_num = P
                            End If
                        ElseIf Math.Abs(pp.Shape.Pin.X - P1.Shape.Pin.X) < 0.0001 Then
                            'P3-P5（左下）がPinX:0（左右間隔）/PinY:200（上下間隔）
                            If (Math.Abs(P1.Shape.Pin.Y - pp.Shape.Pin.Y - 200) < 0.0001) Then
                                ' The unit directly under P1 becomes P3, the start of the
                                ' lower-row header, in both layouts.
                                bln_chk = True
                                P3_1st_num = P
                            End If
                        End If
                    End If
                End If
                pp = Nothing
            End If
        Next

        ' Any unmatched unit aborts here, before any tube or shape has been added, so a rejected
        ' layout leaves the drawing unchanged. The message text is two resource strings joined by
        ' a line break.
        If bln_chk = False Then
            MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 29) & vbCrLf & _
            _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), _
            System.Windows.Forms.Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        '●1系統目の結線
        '***********************************************************************************************
        '輸送管(P1-P2(1st)） の作成
        OneTube = _ts.Tubes.Add
        ' Each tube is a Tube record paired with a right-angle polyline shape. The shape's Tag
        ' points back to the tube, and the tube's Shape points to the polyline, so either one can
        ' be found from the other.
        OneShape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
        OneShape.Tag = OneTube
        OneTube.Shape = OneShape
        ' Styles the polyline as a refrigerant pipe before any vertices are added.
        _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(OneShape, InputModeTypes.冷媒配管, 0)
        '輸送管の始点／頂点を室外機P1に設定
        OneShape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(P1_num).Shape.Pin)
        ' The header runs horizontally 100 units below the pins, shifted by _ouOffsetY. For P1 at
        ' (0,500), P2 at (200,500) and an offset of 0, the vertices are (0,500), (0,400),
        ' (200,400), (200,500).
        OneShape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(P1_num).Shape.Pin.X, _
        _ts.OutdoorUnits.ItemAt(P1_num).Shape.Pin.Y - 100 + _ouOffsetY)
        OneShape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(P2_1st_num).Shape.Pin.X, _
        _ts.OutdoorUnits.ItemAt(P2_1st_num).Shape.Pin.Y - 100 + _ouOffsetY)
        '輸送管の終点／頂点をP2に設定
        OneShape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(P2_1st_num).Shape.Pin)
        'Refreshする
        OneShape.Refresh()
        '***********************************************************************************************
        '輸送管(P2(2nd)) の作成
        If _ts.OutdoorUnits.Count = 6 Then
            ' -1 serves as the unset value for these indexes, so the stub is drawn only when a unit
            ' matched. The stub is just the pin and its header point. Since
            ' P2_2nd lies between P1 and P2_1st at the same Y, that point falls on the P1-P2
            ' header run.
            If P2_2nd_num <> -1 Then
                ' Same tube/shape pairing and styling as the header above, but with only two
                ' vertices.
                OneTube = _ts.Tubes.Add
                OneShape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                OneShape.Tag = OneTube
                OneTube.Shape = OneShape
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(OneShape, InputModeTypes.冷媒配管, 0)
                '輸送管の始点／頂点を室外機P2(2nd)に設定
                OneShape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(P2_2nd_num).Shape.Pin)
                OneShape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(P2_2nd_num).Shape.Pin.X, _
                _ts.OutdoorUnits.ItemAt(P2_2nd_num).Shape.Pin.Y - 100 + _ouOffsetY)
                'Refreshする
                OneShape.Refresh()
            End If
        End If
        '***********************************************************************************************
        '輸送管(P3(1st)-P4(1st)) の作成
        OneTube = _ts.Tubes.Add
        ' Lower-row header, built the same way as the P1-P2 run. It goes from P3 to the far-column
        ' unit P4_1st, at 100 units below the lower row's pins.
        OneShape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
        OneShape.Tag = OneTube
        OneTube.Shape = OneShape
        _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(OneShape, InputModeTypes.冷媒配管, 0)
        '輸送管の始点／頂点を室外機P3に設定
        OneShape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(P3_1st_num).Shape.Pin)
        OneShape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(P3_1st_num).Shape.Pin.X, _
        _ts.OutdoorUnits.ItemAt(P3_1st_num).Shape.Pin.Y - 100 + _ouOffsetY)
        OneShape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(P4_1st_num).Shape.Pin.X, _
        _ts.OutdoorUnits.ItemAt(P4_1st_num).Shape.Pin.Y - 100 + _ouOffsetY)
        '輸送管の終点／頂点をP4に設定
        OneShape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(P4_1st_num).Shape.Pin)
        'Refreshする
        OneShape.Refresh()
        '***********************************************************************************************
        '輸送管(P4(2nd)) の作成
        If _ts.OutdoorUnits.Count = 6 Then
            ' Stub for the middle lower unit, present only when six units were laid out and that
            ' slot matched. Its second vertex lies on the P3-P4 header run for the same reason as
            ' the upper stub.
            If P4_2nd_num <> -1 Then
                OneTube = _ts.Tubes.Add
                OneShape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                OneShape.Tag = OneTube
                OneTube.Shape = OneShape
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(OneShape, InputModeTypes.冷媒配管, 0)
                '輸送管の始点／頂点を室外機P4(2nd)に設定
                OneShape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(P4_2nd_num).Shape.Pin)
                OneShape.Vertexes.Add(_ts.OutdoorUnits.ItemAt(P4_2nd_num).Shape.Pin.X, _
                _ts.OutdoorUnits.ItemAt(P4_2nd_num).Shape.Pin.Y - 100 + _ouOffsetY)
                'Refreshする
                OneShape.Refresh()
            End If
        End If

        ' ●インドア点の取得
        Dim iu1 As IndoorUnit
        ' Only the first indoor unit is connected. Its function points 0 and 1 are the two tube
        ' ends, and any other indoor units are ignored here.
        iu1 = _ts.IndoorUnits.ItemAt(0)

        '基準点を取得
        Dim point1 As New SdoPoint
        ' Centre of the outdoor range rectangle, used to split the plane into quadrants. With Left
        ' 0, Right 400, Bottom 0 and Top 200 it is (200,100).
        point1 = New SdoPoint(_ouRangeRect.Left + (_ouRangeRect.Right - _ouRangeRect.Left) / 2, _
    _ouRangeRect.Bottom + (_ouRangeRect.Top - _ouRangeRect.Bottom) / 2)

        Dim basisPoint As Integer = 0

        ' Strict comparisons: an indoor pin lying exactly on either centre line fails the first
        ' three tests and falls into case 3.
        If iu1.Shape.Pin.X < point1.X And iu1.Shape.Pin.Y > point1.Y Then
            basisPoint = 0
            ' An indoor unit on the left starts both tubes from the left column's header points
            ' (P1 above, P3 below).
            OneVertex(0) = New SdoPoint(CType(_ts.OutdoorUnits.ItemAt(P1_num), OutdoorUnit).Shape.Pin.X, _
            _ts.OutdoorUnits.ItemAt(P1_num).Shape.Pin.Y - 100 + _ouOffsetY)
            OneVertex(1) = New SdoPoint(CType(_ts.OutdoorUnits.ItemAt(P3_1st_num), OutdoorUnit).Shape.Pin.X, _
            _ts.OutdoorUnits.ItemAt(P3_1st_num).Shape.Pin.Y - 100 + _ouOffsetY)

        ElseIf iu1.Shape.Pin.X > point1.X And iu1.Shape.Pin.Y > point1.Y Then
            basisPoint = 1
            ' An indoor unit on the right starts both tubes from the far-right column's header
            ' points (P2_1st above, P4_1st below).
            OneVertex(0) = New SdoPoint(CType(_ts.OutdoorUnits.ItemAt(P2_1st_num), OutdoorUnit).Shape.Pin.X, _
             _ts.OutdoorUnits.ItemAt(P2_1st_num).Shape.Pin.Y - 100 + _ouOffsetY)
            OneVertex(1) = New SdoPoint(CType(_ts.OutdoorUnits.ItemAt(P4_1st_num), OutdoorUnit).Shape.Pin.X, _
             _ts.OutdoorUnits.ItemAt(P4_1st_num).Shape.Pin.Y - 100 + _ouOffsetY)
        ElseIf iu1.Shape.Pin.X < point1.X And iu1.Shape.Pin.Y < point1.Y Then
            basisPoint = 2
            OneVertex(0) = New SdoPoint(CType(_ts.OutdoorUnits.ItemAt(P1_num), OutdoorUnit).Shape.Pin.X, _
             _ts.OutdoorUnits.ItemAt(P1_num).Shape.Pin.Y - 100 + _ouOffsetY)
            OneVertex(1) = New SdoPoint(CType(_ts.OutdoorUnits.ItemAt(P3_1st_num), OutdoorUnit).Shape.Pin.X, _
             _ts.OutdoorUnits.ItemAt(P3_1st_num).Shape.Pin.Y - 100 + _ouOffsetY)
        Else
            basisPoint = 3
            OneVertex(0) = New SdoPoint(CType(_ts.OutdoorUnits.ItemAt(P2_1st_num), OutdoorUnit).Shape.Pin.X, _
            _ts.OutdoorUnits.ItemAt(P2_1st_num).Shape.Pin.Y - 100 + _ouOffsetY)
            OneVertex(1) = New SdoPoint(CType(_ts.OutdoorUnits.ItemAt(P4_1st_num), OutdoorUnit).Shape.Pin.X, _
            _ts.OutdoorUnits.ItemAt(P4_1st_num).Shape.Pin.Y - 100 + _ouOffsetY)
        End If

        'Do ループを回して輸送管を作成する(1回目、2回目)
        Dim _c As Integer = 0
        ' Runs exactly twice: pass 0 draws the upper-row tube and pass 1 the lower-row tube, each
        ' as its own Tube and shape.
        Do
            '***********************************************************************************************
            '輸送管の作成(室外機－インドア点）
            OneTube = _ts.Tubes.Add
            OneShape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
            OneShape.Tag = OneTube
            OneTube.Shape = OneShape
            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(OneShape, InputModeTypes.冷媒配管, 0)
            '輸送管の始点／頂点を設定
            OneShape.Vertexes.Add(OneVertex(_c))
            Select Case basisPoint
                Case 0
                    '追加頂点の設定
                    If Math.Abs(iu1.Shape.Pin.X - _ts.OutdoorUnits.ItemAt(P1_num).Shape.Pin.X) < 0.0001 Then
                        If _c = 0 Then
                            '高急配管対応(x軸) -2016/08/01 暫定
                            OneShape.Vertexes.Add(_ouRangeRect.Left + 10, OneVertex(_c).Y)
                            OneShape.Vertexes.Add(_ouRangeRect.Left + 10, _iuRangeRect.Top - _iuOffsetY)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(0).Location.X, _iuRangeRect.Top - _iuOffsetY)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(0).Location.X, iu1.Shape.FunctionPoints.Item(0).Location.Y)
                        Else
                            ' Pass 1 always ends at function point 1, and pass 0 at function point
                            ' 0.
                            OneShape.Vertexes.Add(_ouRangeRect.Left, OneVertex(_c).Y)
                            OneShape.Vertexes.Add(_ouRangeRect.Left, _iuRangeRect.Top)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(1).Location.X, _iuRangeRect.Top)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(1).Location.X, iu1.Shape.FunctionPoints.Item(1).Location.Y)
                        End If
                    Else
                        ' Not aligned: the same two channels, but the crossing heights swap. Pass
                        ' 0 crosses at the plain top and pass 1 at the offset top, so the
                        ' horizontal runs still differ by _iuOffsetY.
                        If _c = 0 Then
                            OneShape.Vertexes.Add(_ouRangeRect.Left + 10, OneVertex(_c).Y)
                            OneShape.Vertexes.Add(_ouRangeRect.Left + 10, _iuRangeRect.Top)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(0).Location.X, _iuRangeRect.Top)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(0).Location.X, iu1.Shape.FunctionPoints.Item(0).Location.Y)
                        Else
                            OneShape.Vertexes.Add(_ouRangeRect.Left, OneVertex(_c).Y)
                            OneShape.Vertexes.Add(_ouRangeRect.Left, _iuRangeRect.Top - _iuOffsetY)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(1).Location.X, _iuRangeRect.Top - _iuOffsetY)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(1).Location.X, iu1.Shape.FunctionPoints.Item(1).Location.Y)
                        End If
                    End If
                    '***********************************************************************************************
                Case 1
                    ' Mirror of case 0 on the right side. The inner channel is 10 units inside the
                    ' right edge, and pass 0 ends at function point 1 while pass 1 ends at
                    ' function point 0, so each tube reaches the nearer side.
                    If Math.Abs(iu1.Shape.Pin.X - _ts.OutdoorUnits.ItemAt(P2_1st_num).Shape.Pin.X) < 0.0001 Then
                        If _c = 0 Then
                            OneShape.Vertexes.Add(_ouRangeRect.Right - 10, OneVertex(_c).Y)
                            OneShape.Vertexes.Add(_ouRangeRect.Right - 10, _iuRangeRect.Top - _iuOffsetY)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(1).Location.X, _iuRangeRect.Top - _iuOffsetY)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(1).Location.X, iu1.Shape.FunctionPoints.Item(1).Location.Y)
                        Else
                            ' Outer channel on the right edge for the lower-row tube, crossing at
                            ' the plain top while pass 0 used the offset top.
                            OneShape.Vertexes.Add(_ouRangeRect.Right, OneVertex(_c).Y)
                            OneShape.Vertexes.Add(_ouRangeRect.Right, _iuRangeRect.Top)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(0).Location.X, _iuRangeRect.Top)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(0).Location.X, iu1.Shape.FunctionPoints.Item(0).Location.Y)
                        End If
                    Else
                        ' Not aligned with P2: the crossing heights swap, as in case 0.
                        If _c = 0 Then
                            OneShape.Vertexes.Add(_ouRangeRect.Right - 10, OneVertex(_c).Y)
                            OneShape.Vertexes.Add(_ouRangeRect.Right - 10, _iuRangeRect.Top)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(1).Location.X, _iuRangeRect.Top)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(1).Location.X, iu1.Shape.FunctionPoints.Item(1).Location.Y)
                        Else
                            OneShape.Vertexes.Add(_ouRangeRect.Right, OneVertex(_c).Y)
                            OneShape.Vertexes.Add(_ouRangeRect.Right, _iuRangeRect.Top - _iuOffsetY)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(0).Location.X, _iuRangeRect.Top - _iuOffsetY)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(0).Location.X, iu1.Shape.FunctionPoints.Item(0).Location.Y)
                        End If
                    End If
                    '***********************************************************************************************
                Case 2
                    ' Indoor unit on the lower-left, level with P3. Pass 0 leaves the upper header
                    ' horizontally straight over function point 0 and drops to it. Pass 1 detours
                    ' out along the left edge and across at the offset top.
                    If Math.Abs(iu1.Shape.Pin.Y - _ts.OutdoorUnits.ItemAt(P3_1st_num).Shape.Pin.Y) < 0.0001 Then
                        If _c = 0 Then
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(0).Location.X, OneVertex(_c).Y)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(0).Location.X, iu1.Shape.FunctionPoints.Item(0).Location.Y)
                        Else
                            OneShape.Vertexes.Add(_ouRangeRect.Left, OneVertex(_c).Y)
                            OneShape.Vertexes.Add(_ouRangeRect.Left, _iuRangeRect.Top - _iuOffsetY)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(1).Location.X, _iuRangeRect.Top - _iuOffsetY)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(1).Location.X, iu1.Shape.FunctionPoints.Item(1).Location.Y)
                        End If
                    ElseIf Math.Abs(iu1.Shape.Pin.X - _ts.OutdoorUnits.ItemAt(P3_1st_num).Shape.Pin.X) < 0.0001 Then
                        ' Indoor unit in line with P3 in X. Pass 0 goes around via the left edge,
                        ' and pass 1 drops straight from P3's header point to the indoor range top
                        ' before crossing to function point 1.
                        If _c = 0 Then
                            OneShape.Vertexes.Add(_ouRangeRect.Left, OneVertex(_c).Y)
                            OneShape.Vertexes.Add(_ouRangeRect.Left, _iuRangeRect.Top - _iuOffsetY)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(0).Location.X, _iuRangeRect.Top - _iuOffsetY)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(0).Location.X, iu1.Shape.FunctionPoints.Item(0).Location.Y)
                        Else
                            ' The X of the start point is reused, so this first segment is
                            ' vertical.
                            OneShape.Vertexes.Add(OneVertex(_c).X, _iuRangeRect.Top)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(1).Location.X, _iuRangeRect.Top)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(1).Location.X, iu1.Shape.FunctionPoints.Item(1).Location.Y)
                        End If
                    Else
                        ' General lower-left case: each tube runs horizontally at its own header
                        ' height to its function point's X and then straight to the point. That
                        ' gives a single bend, since no edge channel is needed.
                        If _c = 0 Then
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(0).Location.X, OneVertex(_c).Y)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(0).Location.X, iu1.Shape.FunctionPoints.Item(0).Location.Y)
                        Else
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(1).Location.X, OneVertex(_c).Y)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(1).Location.X, iu1.Shape.FunctionPoints.Item(1).Location.Y)
                        End If
                    End If
                    '***********************************************************************************************
                Case 3
                    ' Mirror of case 2 on the right, measured against P4_1st, with the function
                    ' points swapped. Pass 0 ends at point 1 and pass 1 at point 0.
                    If Math.Abs(iu1.Shape.Pin.Y - _ts.OutdoorUnits.ItemAt(P4_1st_num).Shape.Pin.Y) < 0.0001 Then
                        If _c = 0 Then
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(1).Location.X, OneVertex(_c).Y)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(1).Location.X, iu1.Shape.FunctionPoints.Item(1).Location.Y)
                        Else
                            OneShape.Vertexes.Add(_ouRangeRect.Right, OneVertex(_c).Y)
                            OneShape.Vertexes.Add(_ouRangeRect.Right, _iuRangeRect.Top - _iuOffsetY)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(0).Location.X, _iuRangeRect.Top - _iuOffsetY)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(0).Location.X, iu1.Shape.FunctionPoints.Item(0).Location.Y)
                        End If
                    ElseIf Math.Abs(iu1.Shape.Pin.X - _ts.OutdoorUnits.ItemAt(P4_1st_num).Shape.Pin.X) < 0.0001 Then
                        If _c = 0 Then
                            OneShape.Vertexes.Add(_ouRangeRect.Right, OneVertex(_c).Y)
                            OneShape.Vertexes.Add(_ouRangeRect.Right, _iuRangeRect.Top - _iuOffsetY)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(1).Location.X, _iuRangeRect.Top - _iuOffsetY)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(1).Location.X, iu1.Shape.FunctionPoints.Item(1).Location.Y)
                        Else
                            ' Vertical first segment from the lower header point, then across at
                            ' the indoor range top.
                            OneShape.Vertexes.Add(OneVertex(_c).X, _iuRangeRect.Top)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(0).Location.X, _iuRangeRect.Top)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(0).Location.X, iu1.Shape.FunctionPoints.Item(0).Location.Y)
                        End If
                    Else
                        ' General lower-right case, also used when the indoor pin sits exactly on
                        ' a centre line. Each tube takes one horizontal run at its header height,
                        ' then a vertical drop to its function point.
                        If _c = 0 Then
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(1).Location.X, OneVertex(_c).Y)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(1).Location.X, iu1.Shape.FunctionPoints.Item(1).Location.Y)
                        Else
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(0).Location.X, OneVertex(_c).Y)
                            OneShape.Vertexes.Add(iu1.Shape.FunctionPoints.Item(0).Location.X, iu1.Shape.FunctionPoints.Item(0).Location.Y)
                        End If
                    End If
            End Select
            'Refreshする
            OneShape.Refresh()
            '***********************************************************************************************
            _c += 1
        Loop Until _c > 1

    End Sub

End Class
End Namespace
