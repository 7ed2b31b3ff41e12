' Draws refrigerant piping automatically for an ice thermal storage layout with one outdoor unit,
' one storage unit and any number of indoor units. Relative positions decide whether routing is
' U-turn and which side the pipes run on, using the left and right extents of the outdoor, indoor
' and storage range rectangles. The outdoor unit is then piped to one function point of the
' storage unit. Indoor-unit stubs are merged into one horizontal run per height, with vertical
' risers down to a shared line. The storage unit's other function point joins that line. Results
' depend on the range rectangles and offsets held on the class.
Option Strict Off
Option Explicit On

Namespace DocumentObjects
Partial Public Class AutoTubing

#Region "工事用で使用する共通処理用関数"
    '====================================================================
    '   エコ・アイス オートチューブ
    '　　室外機ー蓄熱体・室内機、蓄熱ー蓄熱体・室内機
    '====================================================================
    Protected Overridable Sub EcoIceAutoTubing()
        Dim i As Integer

        ' Exactly one outdoor unit and one storage unit are required, since the routing below
        ' reads only ItemAt(0) of each; any other count shows a warning built from two text
        ' resources and draws nothing.
        If Me._ts.OutdoorUnits.Count <> 1 Or Me._ts.IceThermalStorageUnits.Count <> 1 Then
            Windows.Forms.MessageBox.Show(Me._root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 25) + vbCrLf +
                                          Me._root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim vo As OutdoorUnit = Me._ts.OutdoorUnits.ItemAt(0)
        Dim vit As IceThermalStorageUnit = Me._ts.IceThermalStorageUnits.ItemAt(0)
        Dim bIsUtturnTubing As Boolean = True

        ' Midpoint of the indoor-unit range. Top is the larger Y here, which matches the
        ' containment test below: Bottom 100 and Top 500 give a centre Y of 300.
        Dim viuRangeCenter As Belnedex.DrawingObjects.SdoPoint = New Belnedex.DrawingObjects.SdoPoint(
            Me._iuRangeRect.Left + (Me._iuRangeRect.Right - Me._iuRangeRect.Left) / 2,
            Me._iuRangeRect.Bottom + (Me._iuRangeRect.Top - Me._iuRangeRect.Bottom) / 2)

        ' 蓄熱クルーンも室外機も横並びの場合
        If Math.Abs(vo.Shape.Pin.Y - vit.Shape.Pin.Y) < 0.0001 Then
            ' With both units at the same height (within 0.0001), only their order matters: an
            ' outdoor unit left of the storage unit means U-turn routing.
            If vo.Shape.Pin.X - vit.Shape.Pin.X < 0 Then
                bIsUtturnTubing = True
            Else
                bIsUtturnTubing = False
            End If
            ' 室外機が室内機範囲の中心とほぼ同じ位置
        ElseIf Math.Abs(vo.Shape.Pin.X - viuRangeCenter.X) < 0.0001 Then
            bIsUtturnTubing = True
            ' 室外機が室内機範囲の中心より左にある場合
        ElseIf vo.Shape.Pin.X - viuRangeCenter.X < 0 Then
            bIsUtturnTubing = True
            ' 室外機が室内機範囲の中心より右にある場合
        ElseIf vo.Shape.Pin.X - viuRangeCenter.X > 0 Then
            bIsUtturnTubing = False
        End If

        Dim bDirectionIsRight As Boolean = True
        ' The storage unit's side of the indoor centre sets the direction; a storage unit exactly
        ' on the centre counts as rightward.
        If vit.Shape.Pin.X - viuRangeCenter.X > 0 Then
            bDirectionIsRight = False
        End If

        Dim bIsVoWithingRange As Boolean = False
        ' Containment is strict on both axes, so a pin lying on an edge counts as outside.
        If vo.Shape.Pin.X - Me._iuRangeRect.Left > 0 And
           Me._iuRangeRect.Right - vo.Shape.Pin.X > 0 And
           Me._iuRangeRect.Top - vo.Shape.Pin.Y > 0 And
           vo.Shape.Pin.Y - Me._iuRangeRect.Bottom > 0 Then
            bIsVoWithingRange = True
        End If

        Dim bIsVitWithingRange As Boolean = False
        ' Only the X extent is tested for the storage unit.
        If vit.Shape.Pin.X - Me._iuRangeRect.Left > 0 And
            Me._iuRangeRect.Right - vit.Shape.Pin.X > 0 Then
            bIsVitWithingRange = True
        End If

        ' Outermost X across the outdoor, indoor and storage ranges; runs that leave the layout
        ' sideways use one of these two lines.
        Dim left As Double = Math.Min(Math.Min(Me._ouRangeRect.Left, Me._iuRangeRect.Left), Math.Min(Me._iuRangeRect.Left, Me._itsuRangeRect.Left))
        Dim right As Double = Math.Max(Math.Max(Me._ouRangeRect.Right, Me._iuRangeRect.Right), Math.Max(Me._iuRangeRect.Right, Me._itsuRangeRect.Right))

        ' CInt(True) is -1 in VB, so U-turn routing selects function point 0 and otherwise point
        ' 1; the indoor side later takes the other point.
        Dim index As Integer = CInt(bIsUtturnTubing) + 1 '0 OR 1

        '室外機から上部
        Dim t As Tube = Me._ts.Tubes.Add()
        Dim u As Belnedex.DrawingObjects.SdoPolylineShape = Me._ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)   '要素番号1の利便を図るために分けている
        ' Tag and Shape link the polyline and the Tube both ways; every tube drawn below repeats
        ' this pattern.
        u.Tag = t
        t.Shape = u

        Me._root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(u, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
        u.Vertexes.Add(vo.Shape.Pin)
        ' The first stub ends 100 units below the outdoor pin, shifted by _ouOffsetY: pin Y 500
        ' with offset 20 ends at 420.
        Dim p As Belnedex.DrawingObjects.SdoPoint = New Belnedex.DrawingObjects.SdoPoint(
            vo.Shape.Pin.X,
            vo.Shape.Pin.Y - 100 + Me._ouOffsetY)
        u.Vertexes.Add(p)
        u.Refresh()

        ' When both units share a height, p stays at the stub end and feeds the storage connection
        ' directly. Otherwise this tube runs out to the chosen extent and then to 100 units off
        ' the function point's height, leaving p there.
        If Math.Abs(vo.Shape.Pin.Y - vit.Shape.Pin.Y) > 0.0001 Then
            t = Me._ts.Tubes.Add()
            u = Me._ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)   '要素番号1の利便を図るために分けている
            u.Tag = t
            t.Shape = u

            Me._root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(u, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
            u.Vertexes.Add(p)
            p = New Belnedex.DrawingObjects.SdoPoint(
                If(bIsUtturnTubing = True, left, right),
                p.Y)
            u.Vertexes.Add(p)
            p = New Belnedex.DrawingObjects.SdoPoint(
                p.X,
                vit.Shape.FunctionPoints(index).Location.Y - 100 + Me._ouOffsetY)
            u.Vertexes.Add(p)
            u.Refresh()

        End If

        '蓄熱機クルーンから上部
        t = Me._ts.Tubes.Add()
        u = Me._ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)   '要素番号1の利便を図るために分けている
        u.Tag = t
        t.Shape = u

        Me._root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(u, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
        ' Runs horizontally to the function point's X and then vertically into the point, so p
        ' must already be at the approach height.
        u.Vertexes.Add(p)
        p = New Belnedex.DrawingObjects.SdoPoint(vit.Shape.FunctionPoints(index).Location.X, p.Y)
        u.Vertexes.Add(p)
        p = New Belnedex.DrawingObjects.SdoPoint(p.X, vit.Shape.FunctionPoints(index).Location.Y)
        u.Vertexes.Add(p)
        u.Refresh()

        'オートチューブ処理（室内機）
        index = CInt(Not bIsUtturnTubing) + 1
        Dim iuLeftList As New SortedList(Of Double, Double) 'Y座標、X座標「室内機の左側分割」
        Dim iu As IndoorUnit
        ' Every indoor unit gets a short vertical stub. Its end Y becomes the row key, so stubs
        ' that end at exactly the same Y share one horizontal run.
        For Each iu In Me._ts.IndoorUnits
            t = Me._ts.Tubes.Add()
            u = Me._ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)   '要素番号1の利便を図るために分けている
            u.Tag = t
            t.Shape = u

            Me._root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(u, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
            u.Vertexes.Add(iu.Shape.Pin)
            p = New Belnedex.DrawingObjects.SdoPoint(
                iu.Shape.Pin.X,
                iu.Shape.Pin.Y + 100 - Me._iuOffsetY)
            u.Vertexes.Add(p)
            u.Refresh()

            ' Only one X is kept per row: the one farthest from where the row's run meets its
            ' riser, so a single segment passes every unit in that row. For example, U-turn
            ' routing with the combined condition true ends the run at the indoor range's left
            ' edge, so of stubs at X 200 and 350, X 350 is kept.
            If Not iuLeftList.ContainsKey(p.Y) Then
                iuLeftList.Add(p.Y, p.X)
            Else
                If bIsUtturnTubing Then
                    'Uターン配管
                    If bIsUtturnTubing = bDirectionIsRight And Not bIsVitWithingRange And Not bIsVoWithingRange Then
                        If p.X > iuLeftList(p.Y) Then
                            iuLeftList(p.Y) = p.X
                        End If
                    Else
                        If p.X < iuLeftList(p.Y) Then
                            iuLeftList(p.Y) = p.X
                        End If
                    End If
                Else
                    'Uターン配管ではない場合
                    If bIsUtturnTubing = bDirectionIsRight And Not bIsVitWithingRange And Not bIsVoWithingRange Then
                        If p.X < iuLeftList(p.Y) Then
                            iuLeftList(p.Y) = p.X
                        End If
                    Else
                        If p.X > iuLeftList(p.Y) Then
                            iuLeftList(p.Y) = p.X
                        End If
                    End If

                End If
            End If
        Next

        'フィルタリング座標ポイントを使用して実データ作成
        For i = 0 To iuLeftList.Count - 1
            t = Me._ts.Tubes.Add()
            u = Me._ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
            u.Tag = t
            t.Shape = u

            Me._root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(u, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
            u.Vertexes.Add(iuLeftList.Values(i), iuLeftList.Keys(i))

            ' Rows come in ascending Y because SortedList orders its keys. If both units lie
            ' outside the indoor range and bIsUtturnTubing equals bDirectionIsRight, the run ends
            ' at the near edge of the indoor range; otherwise it ends at the overall left or right
            ' extent.
            If bIsUtturnTubing = bDirectionIsRight And Not bIsVitWithingRange And Not bIsVoWithingRange Then
                'Uターン配管
                u.Vertexes.Add(If(bDirectionIsRight, Me._iuRangeRect.Left, Me._iuRangeRect.Right), iuLeftList.Keys(i))
            Else
                'Uターン配管ではない場合
                u.Vertexes.Add(If(bIsUtturnTubing = True, right, left), iuLeftList.Keys(i))
            End If
            u.Refresh()
        Next

        ' If the storage pin's Y lies between the lowest and highest rows, risers from both the
        ' first and last rows drop to the shared line at the storage range's bottom plus
        ' _ouOffsetY; otherwise only one riser is drawn.
        If vit.Shape.Pin.Y >= iuLeftList.Keys(0) And vit.Shape.Pin.Y <= iuLeftList.Keys(iuLeftList.Count - 1) Then
            For j As Integer = 0 To 1
                If j = 0 Then
                    ' Here i picks the first or last row, and j only counts the two risers.
                    i = 0
                Else
                    i = iuLeftList.Count - 1
                End If

                t = Me._ts.Tubes.Add()
                u = Me._ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                u.Tag = t
                t.Shape = u

                Me._root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(u, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

                If bIsUtturnTubing = bDirectionIsRight And Not bIsVitWithingRange And Not bIsVoWithingRange Then
                    'Uターン配管
                    u.Vertexes.Add(If(bDirectionIsRight, Me._iuRangeRect.Left, Me._iuRangeRect.Right), iuLeftList.Keys(i))
                    u.Vertexes.Add(If(bDirectionIsRight, Me._iuRangeRect.Left, Me._iuRangeRect.Right), Me._itsuRangeRect.Bottom + Me._ouOffsetY)
                Else
                    'Uターン配管ではない場合
                    u.Vertexes.Add(If(bIsUtturnTubing = True, right, left), iuLeftList.Keys(i))
                    u.Vertexes.Add(If(bIsUtturnTubing = True, right, left), Me._itsuRangeRect.Bottom + Me._ouOffsetY)
                End If

                u.Refresh()
            Next j
        Else
            i = 0
            ' The lowest row is the default. If the storage range's bottom lies below that row,
            ' the highest row is used instead: rows at 300 and 500 with a bottom of 200 select
            ' 500.
            If Me._itsuRangeRect.Bottom < iuLeftList.Keys(i) Then
                i = iuLeftList.Count - 1
            End If

            t = Me._ts.Tubes.Add()
            u = Me._ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
            u.Tag = t
            t.Shape = u

            Me._root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(u, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

            If bIsUtturnTubing = bDirectionIsRight And Not bIsVitWithingRange And Not bIsVoWithingRange Then
                'Uターン配管
                u.Vertexes.Add(If(bDirectionIsRight, Me._iuRangeRect.Left, Me._iuRangeRect.Right), iuLeftList.Keys(i))
                u.Vertexes.Add(If(bDirectionIsRight, Me._iuRangeRect.Left, Me._iuRangeRect.Right), Me._itsuRangeRect.Bottom + Me._ouOffsetY)
            Else
                'Uターン配管ではない場合
                u.Vertexes.Add(If(bIsUtturnTubing = True, right, left), iuLeftList.Keys(i))
                u.Vertexes.Add(If(bIsUtturnTubing = True, right, left), Me._itsuRangeRect.Bottom + Me._ouOffsetY)
            End If

            u.Refresh()
        End If

        '蓄熱機クルーンから上部
        t = Me._ts.Tubes.Add()
        u = Me._ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)   '要素番号1の利便を図るために分けている
        u.Tag = t
        t.Shape = u

        Me._root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(u, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
        ' The storage unit's second function point rises to the shared line and turns toward the
        ' same riser X used above, which closes the indoor side of the loop.
        u.Vertexes.Add(vit.Shape.FunctionPoints(index).Location.X, vit.Shape.FunctionPoints(index).Location.Y)
        u.Vertexes.Add(vit.Shape.FunctionPoints(index).Location.X, Me._itsuRangeRect.Bottom + Me._ouOffsetY)

        If bIsUtturnTubing = bDirectionIsRight And Not bIsVitWithingRange And Not bIsVoWithingRange Then
            'Uターン配管
            u.Vertexes.Add(If(bDirectionIsRight, Me._iuRangeRect.Left, Me._iuRangeRect.Right), Me._itsuRangeRect.Bottom + Me._ouOffsetY)
        Else
            'Uターン配管ではない場合
            u.Vertexes.Add(If(bIsUtturnTubing = True, right, left), Me._itsuRangeRect.Bottom + Me._ouOffsetY)
        End If

        u.Refresh()
    End Sub
#End Region

End Class
End Namespace
