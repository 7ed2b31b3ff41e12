' Connects the selected indoor units to one HR box with new right-angle refrigerant tubes. Units
' are split by whether their pin Y is greater or smaller than the box pin Y. Each side is sorted
' by X, so the nth unit goes to the nth function point counted from that side's starting outlet.
' All checks run first: at most four units per side, every unit placed on a side, and enough
' clearance from the box. A failure shows a warning and returns False before the page changes;
' otherwise the units' old inlet tubes are removed and the new ones drawn.
Imports System.Math

Imports Belnedex.DrawingObjects

Imports Lorvolin.ConfigObjects
Imports Lorvolin.ConversionExtensions
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.NameManageObjects
Imports Lorvolin.TextObjects

Namespace DocumentObjects

    Partial Public Class AutoTubing

#Region "HrBoxの接続"

        ''' <summary>
        ''' HRBoxの接続
        ''' </summary>
        ''' <param name="hrb">HRBox</param>
        Protected Overridable Function HRBoxHalfUpAutoConnect(ByVal hrb As HRBox) As Boolean

            ' 室内機の座標をキーにしてソートされたリスト
            ' [キー] 室内機の位置
            ' [値] 室内機
            ' 収集の状態に関わらず従来の並び順で接続作業するため、ソートした値で
            ' 室内機と接続する位置を判別する
            Dim posHRBoxIn As SdoPoint = hrb.Shape.Pin
            ' pos, trtbl and trtbl1 are scratch variables shared by both drawing loops, and each
            ' iteration overwrites them before use.
            Dim pos As SdoPoint = Nothing
            Dim trtbl As Tube = Nothing
            Dim trtbl1 As SdoPolylineShape = Nothing
            ' Keyed by pin X, so Values come out in ascending X. A second unit at an X already
            ' present on the same side is not added, so the side counts fall short of intWk and
            ' the warning below is raised.
            Dim iusHRBoxInRight As SortedList(Of Double, IndoorUnit) = New SortedList(Of Double, IndoorUnit)
            Dim iusHRBoxInLeft As SortedList(Of Double, IndoorUnit) = New SortedList(Of Double, IndoorUnit)
            Dim intWk As Integer = 0

            For Each shp In _ts.SdoPage.Selection

                If TypeOf shp.Tag Is IndoorUnit Then

                    ' Counts every selected indoor unit. This includes a unit level with the box
                    ' (same Y), which lands in neither list; the sum check below relies on this
                    ' count.
                    intWk += 1
                    Dim wk = shp.Pin

                    ' 室内機の位置がHRBOX位置より右
                    If wk.Y > posHRBoxIn.Y Then

                        If Not iusHRBoxInRight.ContainsKey(wk.X) Then iusHRBoxInRight.Add(wk.X, CType(shp.Tag, IndoorUnit))

                        ' 室内機の位置がHRBOX位置より左
                    ElseIf wk.Y < posHRBoxIn.Y Then

                        If Not iusHRBoxInLeft.ContainsKey(wk.X) Then iusHRBoxInLeft.Add(wk.X, CType(shp.Tag, IndoorUnit))

                    End If

                End If

            Next

            ' Upper limit per side; for example, five units with a greater Y fail the check below.
            Const MAX_HRBOX_CONNECT_COUNT As Integer = 4

            Dim isWarning As Boolean = False

            ' 対応数に収まっていない場合はエラーとして扱われる
            If _
                iusHRBoxInRight.Count > MAX_HRBOX_CONNECT_COUNT OrElse
                iusHRBoxInLeft.Count > MAX_HRBOX_CONNECT_COUNT _
            Then

                isWarning = True

            ElseIf iusHRBoxInRight.Count + iusHRBoxInLeft.Count <> intWk Then

                ' Reached when a unit shares the box Y or duplicates an X on its side, for example
                ' three selected units but only two listed.
                isWarning = True

            End If

            ' エラーの場合は接続しない
            If isWarning Then

                ' The warning joins two text resources. Returning False here leaves the selection
                ' and every existing tube as they were.
                MessageBox.Show(
                    _root.TextManager.GetText(5017) & vbCrLf &
                    _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30),
                    Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation
                )

                Return False

            End If

            ' Y座標と隣接する要素を削除できなかったの場合はエラーとする
            Dim rectIuInRight As SdoRectangle = New SdoRectangle(Double.MaxValue, 0, 0, Double.MaxValue)

            ' An empty side skips both the rectangle and the clearance check. Its rectangle keeps
            ' its starting values, which are read only by the matching drawing block, and that
            ' block is skipped too.
            If iusHRBoxInRight.Count > 0 Then

                ' 右側室内機の高さ
                Dim maxYiuInRight As Double = Double.MaxValue

                ' Builds the bounding box of this side's unit blocks: smallest Left and Bottom,
                ' largest Top and Right. It also keeps the smallest pin Y, the unit nearest the
                ' box.
                For Each iu In iusHRBoxInRight.Values()

                    ' Only the Bottom of the merged rectangle is used later, as the base height of
                    ' this side's horizontal runs.
                    Dim rect = GetBlockRect(iu.Shape.Pin)

                    If rect.Left < rectIuInRight.Left Then rectIuInRight.Left = rect.Left
                    If rect.Top > rectIuInRight.Top Then rectIuInRight.Top = rect.Top
                    If rect.Right > rectIuInRight.Right Then rectIuInRight.Right = rect.Right
                    If rect.Bottom < rectIuInRight.Bottom Then rectIuInRight.Bottom = rect.Bottom
                    If iu.Shape.Pin.Y < maxYiuInRight Then maxYiuInRight = iu.Shape.Pin.Y

                Next

                ' Clearance from the unit with the smallest Y must be at least 10 × (8 + count);
                ' for example, three units need 110.
                If Math.Abs(maxYiuInRight - hrb.Shape.Pin.Y) < 10 * (8 + iusHRBoxInRight.Count) Then

                    ' The word "header" in the text is replaced with "HR Box" before display.
                    ' Returning here also leaves the drawing untouched.
                    MessageBox.Show(
                        _root.TextManager.GetText(5018).Replace("header", "HR Box") & vbCrLf &
                        _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30),
                        Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation
                    )

                    Return False

                End If

            End If

            Dim rectIuInleft As SdoRectangle = New SdoRectangle(Double.MaxValue, 0, 0, Double.MaxValue)

            If iusHRBoxInLeft.Count > 0 Then

                ' 左側室内機の高さ
                Dim maxYiuInleft As Double = 0

                ' maxYiuInleft starts at 0 and keeps the largest pin Y, which on this side is the
                ' unit nearest the box. Example: box Y 500 and units at 380 and 420 give a gap of
                ' 80, but 10 × (8 + 2) = 100 is needed, so the connection is refused.
                For Each iu In iusHRBoxInLeft.Values()

                    Dim rect = GetBlockRect(iu.Shape.Pin)

                    If rect.Left < rectIuInleft.Left Then rectIuInleft.Left = rect.Left
                    If rect.Top > rectIuInleft.Top Then rectIuInleft.Top = rect.Top
                    If rect.Right > rectIuInleft.Right Then rectIuInleft.Right = rect.Right
                    If rect.Bottom < rectIuInleft.Bottom Then rectIuInleft.Bottom = rect.Bottom
                    If iu.Shape.Pin.Y > maxYiuInleft Then maxYiuInleft = iu.Shape.Pin.Y

                Next

                If Math.Abs(hrb.Shape.Pin.Y - maxYiuInleft) < 10 * (8 + iusHRBoxInLeft.Count) Then

                    MessageBox.Show(
                        _root.TextManager.GetText(5018).Replace("header", "HR Box") & vbCrLf &
                        _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30),
                        Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation
                    )

                    Return False

                End If

            End If

            ' 原本IU出入口管を削除
            For Each iu In iusHRBoxInRight.Values()

                ' Only the first incoming item is treated as the old tube. Its shape and size-text
                ' shape are removed from the page only if still present there, and the tube leaves
                ' the tubing system's Tubes and Comments collections.
                If iu.InItems.Count > 0 AndAlso TypeOf iu.InItems(0) Is Tube Then

                    trtbl = CType(iu.InItems(0), Tube)

                    If trtbl.Shape IsNot Nothing AndAlso _ts.SdoPage.Shapes.Contains(trtbl.Shape) Then _ts.SdoPage.Shapes.Remove(trtbl.Shape, True)
                    If trtbl.SizeText IsNot Nothing Then
                        If trtbl.SizeText.Shape IsNot Nothing AndAlso _ts.SdoPage.Shapes.Contains(trtbl.SizeText.Shape) Then _ts.SdoPage.Shapes.Remove(trtbl.SizeText.Shape, True)
                        _ts.Comments.Remove(trtbl.SizeText)
                    End If

                    _ts.Tubes.Remove(trtbl)

                End If

            Next

            ' Same removal for the units on the smaller-Y side.
            For Each iu In iusHRBoxInLeft.Values()

                If iu.InItems.Count > 0 AndAlso TypeOf iu.InItems(0) Is Tube Then

                    trtbl = CType(iu.InItems(0), Tube)

                    If trtbl.Shape IsNot Nothing AndAlso _ts.SdoPage.Shapes.Contains(trtbl.Shape) Then _ts.SdoPage.Shapes.Remove(trtbl.Shape, True)
                    If trtbl.SizeText IsNot Nothing Then
                        If trtbl.SizeText.Shape IsNot Nothing AndAlso _ts.SdoPage.Shapes.Contains(trtbl.SizeText.Shape) Then _ts.SdoPage.Shapes.Remove(trtbl.SizeText.Shape, True)
                        _ts.Comments.Remove(trtbl.SizeText)
                    End If

                    _ts.Tubes.Remove(trtbl)

                End If

            Next

            ' HRBox の配管(IUの流れと逆方向に配管する)
            If iusHRBoxInRight.Count > 0 Then

                ' The direction picks each side's outlet block. HalfUp sends this side to out2way5
                ' and the other side to out2way1, and HalfUpLeft swaps them; any other direction
                ' leaves none as the base index.
                Dim outway = HRBoxFunctionPointKeys.none

                If hrb.Direction = HRBoxDirectionKeys.HalfUp Then

                    outway = HRBoxFunctionPointKeys.out2way5

                ElseIf hrb.Direction = HRBoxDirectionKeys.HalfUpLeft Then

                    outway = HRBoxFunctionPointKeys.out2way1

                End If

                Dim intWallSide As Integer = 0

                ' Counts the units whose pin X lies left of their assigned function point (index
                ' ik plus the integer value of outway). This count splits the units into two
                ' groups that get different run heights.
                For ik As Integer = 0 To iusHRBoxInRight.Count - 1
                    If iusHRBoxInRight.Values.Item(ik).Shape.Pin.X < hrb.Shape.FunctionPoints(ik + outway).Location.X Then intWallSide += 1
                Next

                For ik As Integer = 0 To iusHRBoxInRight.Count - 1

                    ' Each tube and its polyline are linked both ways through Tag and Shape. They
                    ' are initialised in refrigerant tubing input mode before any vertex is added.
                    trtbl = _ts.Tubes.Add()
                    trtbl1 = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                    trtbl1.Tag = trtbl
                    trtbl.Shape = trtbl1
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(trtbl1, InputModeTypes.冷媒配管, 0)

                    ' Route: the unit pin, straight to the run height at the unit's X, across to
                    ' the function point's X, then straight to the function point.
                    trtbl1.Vertexes.Add(iusHRBoxInRight.Values.Item(ik).Shape.Pin)

                    If ik < intWallSide Then

                        ' Height above rectIuInRight.Bottom: units before intWallSide get 10 × (ik
                        ' − intWallSide + 4), and the rest get 10 × (intWallSide + 3 − ik). With
                        ' three units and intWallSide 0, ik 0, 1 and 2 run at +30, +20 and +10.
                        pos = New SdoPoint(iusHRBoxInRight.Values.Item(ik).Shape.Pin.X, rectIuInRight.Bottom + 10 * (ik - intWallSide + 4))

                    Else

                        pos = New SdoPoint(iusHRBoxInRight.Values.Item(ik).Shape.Pin.X, rectIuInRight.Bottom + 10 * (intWallSide + (3 - ik)))

                    End If

                    trtbl1.Vertexes.Add(pos)

                    ' When the unit X already equals the outlet X within 0.0001, no horizontal leg
                    ' is added. intWallSide then grows by one, which moves later units into the
                    ' first height formula.
                    If Math.Abs(pos.X - hrb.Shape.FunctionPoints(ik + outway).Location.X) > 0.0001 Then

                        pos = New SdoPoint(hrb.Shape.FunctionPoints(ik + outway).Location.X, pos.Y)
                        trtbl1.Vertexes.Add(pos)

                    Else

                        intWallSide += 1

                    End If

                    ' pos.X equals the outlet X in both branches by now, so this last vertex is a
                    ' vertical drop onto the function point.
                    trtbl1.Vertexes.Add(pos.X, hrb.Shape.FunctionPoints(ik + outway).Location.Y)
                    trtbl1.Refresh()

                Next

            End If

            If iusHRBoxInLeft.Count > 0 Then

                ' Mirror of the other side, with the two outlet keys exchanged.
                Dim outway = HRBoxFunctionPointKeys.none

                If hrb.Direction = HRBoxDirectionKeys.HalfUp Then

                    outway = HRBoxFunctionPointKeys.out2way1

                ElseIf hrb.Direction = HRBoxDirectionKeys.HalfUpLeft Then

                    outway = HRBoxFunctionPointKeys.out2way5

                End If

                Dim intWallSideBei As Integer = 0

                For ik As Integer = 0 To iusHRBoxInLeft.Count - 1

                    If iusHRBoxInLeft.Values.Item(ik).Shape.Pin.X < hrb.Shape.FunctionPoints(ik + outway).Location.X Then intWallSideBei += 1

                Next

                For ik As Integer = 0 To iusHRBoxInLeft.Count - 1

                    trtbl = _ts.Tubes.Add()
                    trtbl1 = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                    trtbl1.Tag = trtbl
                    trtbl.Shape = trtbl1
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(trtbl1, InputModeTypes.冷媒配管, 0)

                    trtbl1.Vertexes.Add(iusHRBoxInLeft.Values.Item(ik).Shape.Pin)

                    If ik < intWallSideBei Then

                        ' Heights here are measured from rectIuInleft.Top minus _iuOffsetY. Units
                        ' before intWallSideBei get +10 × (intWallSideBei − ik − 1), and the rest
                        ' get −10 + 10 × (ik − intWallSideBei). With three units and
                        ' intWallSideBei 2, ik 0, 1 and 2 give +10, 0 and −10.
                        pos = New SdoPoint(iusHRBoxInLeft.Values.Item(ik).Shape.Pin.X, rectIuInleft.Top - _iuOffsetY + 10 * (intWallSideBei - ik - 1))

                    Else

                        pos = New SdoPoint(iusHRBoxInLeft.Values.Item(ik).Shape.Pin.X, rectIuInleft.Top - _iuOffsetY - 10 + 10 * (ik - intWallSideBei))

                    End If

                    trtbl1.Vertexes.Add(pos)

                    If Math.Abs(pos.X - hrb.Shape.FunctionPoints(ik + outway).Location.X) > 0.0001 Then

                        pos = New SdoPoint(hrb.Shape.FunctionPoints(ik + outway).Location.X, pos.Y)
                        trtbl1.Vertexes.Add(pos)

                    Else

                        ' As on the other side, an aligned unit adds no horizontal leg and shifts
                        ' later units into the first formula.
                        intWallSideBei += 1

                    End If

                    trtbl1.Vertexes.Add(pos.X, hrb.Shape.FunctionPoints(ik + outway).Location.Y)
                    trtbl1.Refresh()

                Next

            End If

            ' Runs once, after all tubes exist, over the whole page's shapes with the
            ' RefrigerantTubing layer key.
            _root.MainWindow.SdoWrapper.CollectPolygonShapes(_ts.SdoPage.Shapes, ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing, False)

            ' True only when every check passed and the tubes were drawn.
            Return True

        End Function

#End Region

    End Class

End Namespace
