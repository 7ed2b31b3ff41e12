Imports Lorvolin.PpgGlobalModule
Imports Belnedex.DrawingObjects

Namespace DocumentObjects

	Partial Public Class AutoTubing_Drawing
		Inherits AutoTubing

        ''' <summary>
        ''' Draws one tube from each selected indoor unit to an outlet of the single selected header
        ''' joint. It returns False and draws nothing when a check fails.
        ''' </summary>
        Public Overrides Function HeaderJointAutoTubing() As Boolean
            ' ret stays False through every early Return, so each rejected check only has to show
            ' its message and leave.
            Dim ret As Boolean = False
            ' The active floor and its page are stored in the shared fields first. The selection
            ' scan, the shape removals and the new polylines below all work on _currentPage, and
            ' each new tube is stamped with _currentFloor.
            Me._currentFloor = Me._ts.ActiveFloor
            Me._currentPage = Me._currentFloor.Page
            Dim hdr_polyline As SdoPolylineShape
            Dim tube As Tube
            ' ヘッダーの位置
            Dim hdr_p As SdoPoint
            ' ヘッダージョイントデータ
            Dim hdrjoint As HeaderJoint = Nothing
            ' hdrjoint keeps only the last header joint met in the selection. hdrcount lets the
            ' check below refuse a selection that holds more than one.
            Dim hdrcount As Integer = 0
            ' 選択されている室内ユニットをリストアップ
            Dim selIuDic As New System.Collections.Generic.SortedList(Of Double, IndoorUnit)
            ' iuCount counts every selected indoor unit, including any that selIuDic leaves out
            ' because its X is already taken.
            Dim iuCount As Integer = 0
            ' keisuCount is first set to the number of units lying left of their outlet. The
            ' drawing loop then raises it whenever a unit already sits at its outlet's X.
            Dim keisuCount As Integer = 0
            ' selsu is the largest number of units this header joint accepts. It is set from the
            ' joint's function point count.
            Dim selsu As Integer = 0
            ' iubound grows in the loop further down until it encloses the block rectangle of
            ' every listed unit. Its Top is the base from which the horizontal levels are placed.
            Dim iubound As PpgGlobalModule.SdoRectangle = New PpgGlobalModule.SdoRectangle(Double.MaxValue, 0, 0, Double.MaxValue)
            ' Only shapes tagged as IndoorUnit or HeaderJoint take part. Any other selected shape
            ' is passed over.
            For Each s As SdoShape In _currentPage.Selection
                If TypeOf s.Tag Is IndoorUnit Then
                    Dim iu As IndoorUnit = s.Tag
                    ' Keyed by pin X, so the list comes out ordered left to right. A second unit
                    ' at the same X is left out of the list while iuCount still counts it, and the
                    ' Count check below relies on this.
                    If selIuDic.ContainsKey(s.Pin.X) = False Then
                        selIuDic.Add(s.Pin.X, iu)
                    End If
                    iuCount += 1
                ElseIf TypeOf s.Tag Is HeaderJoint Then
                    ' A later header joint in the selection overwrites an earlier one, and the
                    ' count records that more than one was seen.
                    hdrjoint = s.Tag
                    hdrcount += 1
                End If
            Next

            ' 選択項目チェック
            If hdrcount > 1 Then
                ' After this message nothing is removed or drawn, and control falls through to the
                ' final Return with ret still False.
                MessageBox.Show(_root.TextManager.GetText(5015) + vbCrLf + _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Else
                ' １次ターミナル処理
                ' ヘッダージョイントの場合
                ' 選択された室内ユニットの数として適当。
                ' 室内ユニットが多すぎないかチェック (2012/03/13)
                ' ★修正 2014/01/09
                If hdrjoint.Shape.FunctionPoints.Count = 6 Then
                    ' Unit i uses FunctionPoints(i + 2). With six points, four units use indices 2
                    ' to 5, which reaches the last of the six.
                    selsu = 4
                Else
                    ' Any other function point count allows eight units, which use
                    ' FunctionPoints(2) through FunctionPoints(9).
                    selsu = 8
                End If
                ' This compares iuCount, which still includes units left out of selIuDic as
                ' duplicates.
                If iuCount > selsu Then
                    MessageBox.Show(_root.TextManager.GetText(5016) + vbCrLf +
                                    _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30),
                                    Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                    ' This return comes before any tube is removed, so a refused run leaves the
                    ' drawing as it was.
                    Return ret
                End If

                ' A mismatch means two selected units share an X position, and one of them would
                ' get no pipe.
                If selIuDic.Count <> iuCount Then
                    MessageBox.Show(_root.TextManager.GetText(5019) + vbCrLf +
                                    _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30),
                                    Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                    ' Like the count check above, this return also comes before any old tube is
                    ' touched.
                    Return ret
                End If


                ' max_y starts at 0, so units that all lie at negative Y are compared against 0.
                Dim max_y As Double = 0
                ' Only the listed units are measured here. Each one widens iubound and can raise
                ' max_y, the highest pin Y.
                For Each iu As IndoorUnit In selIuDic.Values
                    ' GetBlokRect_Capture is given the unit's pin and returns the rectangle that
                    ' is merged into iubound.
                    Dim iuRect As PpgGlobalModule.SdoRectangle = PpgGlobalModule.GetBlokRect_Capture(iu.Shape.Pin)
                    ' どこからヘッダーまで決めたらよいかわからないため、
                    ' 一旦室内ユニット位置で包括的に囲んでおく
                    If iuRect.Left < iubound.Left Then
                        ' Each edge widens to take in every unit rectangle. Top keeps the largest
                        ' value and Bottom the smallest, and the horizontal levels are measured
                        ' from them.
                        iubound.Left = iuRect.Left
                    End If
                    If iuRect.Top > iubound.Top Then
                        iubound.Top = iuRect.Top
                    End If
                    If iuRect.Right > iubound.Right Then
                        iubound.Right = iuRect.Right
                    End If
                    If iuRect.Bottom < iubound.Bottom Then
                        iubound.Bottom = iuRect.Bottom
                    End If
                    ' max_y ends as the largest pin Y among the selected units. The two position
                    ' checks that follow compare the header against it.
                    If iu.Shape.Pin.Y > max_y Then
                        max_y = iu.Shape.Pin.Y
                    End If
                Next
                ' ヘッダーが下すぎるのは嫌だ
                If hdrjoint.Shape.Pin.Y < max_y Then
                    ' The header's pin must not have a Y below the highest unit pin.
                    MessageBox.Show(_root.TextManager.GetText(5017) + vbCrLf +
                                    _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30),
                                    Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                    Return ret
                End If
                ' ヘッダーが近すぎるのも嫌だ
                If Math.Abs(hdrjoint.Shape.Pin.Y - max_y) < 100 * (8 + iuCount - 1) Then
                    ' The check above has already ensured the header Y is at least max_y, so this
                    ' distance is simply header Y minus max_y. It must reach 100 * (8 + iuCount -
                    ' 1). For 3 units with max_y = 2000, the header must sit at Y 3000 or more.
                    MessageBox.Show(_root.TextManager.GetText(5018) + vbCrLf +
                                    _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30),
                                    Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                    Return ret
                End If

                For Each iu As IndoorUnit In selIuDic.Values

                    ' Only the first in-item of each unit is treated as its tube. Its drawing,
                    ' size label and record are removed so the redraw does not leave a second
                    ' pipe.
                    If iu.InItems.Count > 0 AndAlso TypeOf iu.InItems(0) Is Tube Then
                        ' Only a Tube found as the first in-item is taken here. Any later in-items
                        ' of the unit are not examined.
                        tube = iu.InItems(0)
                        If tube.Shape IsNot Nothing AndAlso _currentPage.Shapes.Contains(tube.Shape) Then
                            _currentPage.Shapes.Remove(tube.Shape)
                        End If
                        If tube.SizeText IsNot Nothing Then
                            If tube.SizeText.Shape IsNot Nothing AndAlso _currentPage.Shapes.Contains(tube.SizeText.Shape) Then
                                _currentPage.Shapes.Remove(tube.SizeText.Shape)
                            End If
                            _ts.Comments.Remove(tube.SizeText)
                        End If
                        ' The drawing shapes go first, then the size-text comment, and the Tube
                        ' record last, so the drawing and the tube list both lose the old pipe.
                        _ts.Tubes.Remove(tube)
                    End If
                Next

                ' Units are sorted by X, and unit i pairs with outlet FunctionPoints(i + 2), so
                ' the leftmost unit takes the first outlet. keisuCount ends as the number of units
                ' lying left of their outlet.
                For i As Integer = 0 To selIuDic.Count - 1
                    ' Example: units at X 100, 500 and 900 with outlets at X 300, 400 and 500.
                    ' Only the first unit lies left of its outlet, so keisuCount becomes 1.
                    If selIuDic.Values(i).Shape.Pin.X < hdrjoint.Shape.FunctionPoints(i + 2).Location.X Then keisuCount += 1
                Next


                ' Each polyline runs from the unit pin to its level, across to the outlet X when
                ' needed, then to the outlet Y.
                For i As Integer = 0 To selIuDic.Count - 1
                    ' Each unit gets a new Tube record. The polyline's Tag points back to that
                    ' record, and tube.Shape is set once the vertices are in place.
                    tube = _ts.Tubes.Add
                    tube.Floor = _currentFloor
                    hdr_polyline = _currentPage.Shapes.AddPolyline(1)
                    hdr_polyline.Tag = tube
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(hdr_polyline, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                    ' The first vertex is the unit's own pin, so the pipe starts exactly at the
                    ' unit.
                    hdr_polyline.Vertexes.Add(selIuDic.Values(i).Shape.Pin)
                    ' x座標をそろえる
                    If i < keisuCount Then
                        ' Units left of their outlet turn at Top - _iuOffsetY + 100 * (keisuCount
                        ' - i - 1). With keisuCount = 3, units 0, 1 and 2 turn 200, 100 and 0
                        ' above that base, so the leftmost turns highest.
                        hdr_p = New SdoPoint(selIuDic.Values(i).Shape.Pin.X,
                                             (iubound.Top - _iuOffsetY) + (100 * (keisuCount - i - 1)))
                    Else
                        ' The remaining units start 100 below the base and step up 100 per index.
                        ' With keisuCount = 2, unit 2 turns at base - 100 and unit 3 turns at
                        ' base.
                        hdr_p = New SdoPoint(selIuDic.Values(i).Shape.Pin.X,
                                             (iubound.Top - _iuOffsetY) - 100 + (100 * (i - keisuCount)))
                    End If
                    hdr_polyline.Vertexes.Add(hdr_p)
                    ' X values within 0.0001 count as equal, so rounding noise does not add a
                    ' zero-length leg.
                    If Math.Abs(hdr_p.X - hdrjoint.Shape.FunctionPoints(i + 2).Location.X) > 0.0001 Then
                        ' The horizontal leg keeps the turning level and only moves X across to
                        ' the outlet.
                        hdr_p = New SdoPoint(hdrjoint.Shape.FunctionPoints(i + 2).Location.X, hdr_p.Y)
                        hdr_polyline.Vertexes.Add(hdr_p)
                    Else
                        ' Raising keisuCount moves every later unit 100 lower. With keisuCount = 1
                        ' and unit 1 already at its outlet X, unit 2 then turns at base - 100
                        ' instead of base.
                        keisuCount += 1
                    End If
                    ' The last vertex takes the outlet's Y, so each polyline has three vertices
                    ' when the horizontal leg is skipped and four otherwise.
                    hdr_polyline.Vertexes.Add(hdr_p.X, hdrjoint.Shape.FunctionPoints(i + 2).Location.Y)
                    ' The polyline is attached to the tube before RefreshLength and Refresh are
                    ' called on the finished shape.
                    tube.Shape = hdr_polyline
                    tube.RefreshLength()
                    hdr_polyline.Refresh()
                Next
                ' The collect step runs once for the RefrigerantTubing layer, after every new
                ' polyline has been added.
                _root.MainWindow.SdoWrapper.CollectPolygonShapes(_currentPage.Shapes, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing, False)
                ' Only this path returns True. Every rejected check returns False after its
                ' message.
                ret = True
            End If
            Return ret

        End Function 'HeaderJointAutoTubing

        ''' <summary>
        ''' Same as the header joint version, but for an HR box. Half-up boxes go to
        ''' HRBoxHalfUpAutoConnect, and AllUp boxes draw their legs upward from iubound.Bottom.
        ''' </summary>
        Public Overrides Function HRBoxJointAutoTubing() As Boolean
            ' ret stays False on every early Return, just as in the header joint version.
            Dim ret As Boolean = False
            ' The same floor and page are stored in the shared fields. The half-up routine called
            ' below also reads _currentPage and _currentFloor.
            Me._currentFloor = Me._ts.ActiveFloor
            Me._currentPage = Me._currentFloor.Page
            Dim hdr_polyline As SdoPolylineShape
            Dim tube As Tube
            ' ヘッダーの位置
            Dim hdr_p As SdoPoint
            ' ヘッダー
            Dim hdrjoint As HRBox = Nothing
            Dim hdrcount As Integer = 0
            ' 選択されている室内ユニットをリストアップ
            Dim selIuDic As New System.Collections.Generic.SortedList(Of Double, IndoorUnit)
            ' iuCount counts all selected units. The half-up branch never compares it with
            ' selIuDic.Count here.
            Dim iuCount As Integer = 0
            Dim keisuCount As Integer = 0
            Dim selsu As Integer = 0

            ' iubound is filled in only on the AllUp and AllDown path, after the duplicate-X
            ' check.
            Dim iubound As PpgGlobalModule.SdoRectangle = New PpgGlobalModule.SdoRectangle(Double.MaxValue, 0, 0, Double.MaxValue)
            For Each s As SdoShape In _currentPage.Selection
                If TypeOf s.Tag Is IndoorUnit Then
                    Dim iu As IndoorUnit = s.Tag
                    If selIuDic.ContainsKey(s.Pin.X) = False Then
                        selIuDic.Add(s.Pin.X, iu)
                    End If
                    iuCount += 1
                ElseIf TypeOf s.Tag Is HRBox Then
                    ' A later HR box in the selection replaces an earlier one, and hdrcount
                    ' records that there was more than one.
                    hdrjoint = s.Tag
                    hdrcount += 1
                End If
            Next

            ' 選択項目チェック
            If hdrcount > 1 Then
                ' Replace matches the exact, case-sensitive English phrase. When the resource text
                ' differs, the message shows unchanged.
                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 23).Replace("Indoor Unit is arranged in same XCoordinates", "HR Box is arranged in same selection") + vbCrLf +
                                _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Else
                ' ★修正 2014/01/09
                selsu = hdrjoint.Master.IndoorUnits
                ' The limit comes from the box's Master.IndoorUnits rather than from its function
                ' point count. It is compared with iuCount, which includes units sharing an X.
                If iuCount > selsu Then
                    ' Only the lowercase "headers" is replaced. Other wording shows unchanged.
                    MessageBox.Show(_root.TextManager.GetText(5016).Replace("headers", "HR Boxes") + vbCrLf +
                                    _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                    ' This return comes before any tube is removed.
                    Return ret
                End If

                ' Half-up boxes are handed off before old pipes are removed and before the
                ' duplicate-X check, so neither step runs for them here.
                If hdrjoint.Direction = HRBoxDirectionKeys.HalfUp OrElse hdrjoint.Direction = HRBoxDirectionKeys.HalfUpLeft Then

                    ' 2分岐上向き
                    ' 起動(11/10/26)
                    ret = HRBoxHalfUpAutoConnect(hdrjoint)

                    ' The half-up routine's result is returned unchanged. That routine sorts the
                    ' units into those above and those below the box and runs its own count, X and
                    ' clearance checks.
                    Return ret

                Else

                    ' This check covers every direction that is not half-up, and it still comes
                    ' before anything is removed.
                    If selIuDic.Count <> iuCount Then
                        MessageBox.Show(_root.TextManager.GetText(5019) + vbCrLf + _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30),
                                        Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                        Return ret
                    End If


                    ' max_y starts at 0 and min_y at Double.MaxValue. After the loop they hold the
                    ' highest and the lowest unit pin Y.
                    Dim max_y As Double = 0
                    Dim min_y As Double = Double.MaxValue
                    For Each iu As IndoorUnit In selIuDic.Values
                        Dim iuRect As PpgGlobalModule.SdoRectangle = PpgGlobalModule.GetBlokRect_Capture(iu.Shape.Pin)
                        ' どこからヘッダーまで決めたらよいかわからないため、
                        ' 一旦室内ユニット位置で包括的に囲んでおく
                        If iuRect.Left < iubound.Left Then
                            iubound.Left = iuRect.Left
                        End If
                        If iuRect.Top > iubound.Top Then
                            iubound.Top = iuRect.Top
                        End If
                        If iuRect.Right > iubound.Right Then
                            iubound.Right = iuRect.Right
                        End If
                        If iuRect.Bottom < iubound.Bottom Then
                            iubound.Bottom = iuRect.Bottom
                        End If
                        If iu.Shape.Pin.Y > max_y Then
                            ' The AllDown checks use max_y.
                            max_y = iu.Shape.Pin.Y
                        End If
                        If iu.Shape.Pin.Y < min_y Then
                            ' min_y is used only by the AllUp clearance check.
                            min_y = iu.Shape.Pin.Y
                        End If
                    Next

                    '----------------------------------------------------------------------------------------
                    ' HR Box (2012/02/07)

                    If hdrjoint.Direction = HRBoxDirectionKeys.AllUp Then

                        ' 全階層上向き

                        ' HR Boxが下すぎるのは嫌だ
                        If hdrjoint.Shape.Pin.Y > max_y Then
                            ' For AllUp the box's Y must not exceed the highest unit pin, and the
                            ' lowest pin must be at least 100 * (8 + iuCount) from the box. For 2
                            ' units that is 1000.
                            MessageBox.Show(_root.TextManager.GetText(5017) + vbCrLf +
                                            _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30),
                                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                            Return ret
                        End If
                        ' ヘッダーが近すぎるのも嫌だ
                        If Math.Abs(min_y - hdrjoint.Shape.Pin.Y) < 100 * (8 + iuCount) Then
                            ' Only the lowercase "header" is replaced. Other wording shows
                            ' unchanged.
                            MessageBox.Show(_root.TextManager.GetText(5018).Replace("header", "HR Box") + vbCrLf +
                                            _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30),
                                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                            ' Both AllUp rejections return before any tube is removed.
                            Return ret
                        End If

                    ElseIf hdrjoint.Direction = HRBoxDirectionKeys.AllDown Then

                        ' 全階層下向き

                        ' HR Boxが上すぎるのは嫌だ
                        If hdrjoint.Shape.Pin.Y < max_y Then
                            ' For AllDown the box's Y must be at least max_y. The clearance is
                            ' measured from max_y and uses 8 + iuCount, not 8 + iuCount - 1 as the
                            ' header joint does.
                            MessageBox.Show(_root.TextManager.GetText(5017) + vbCrLf +
                                            _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30),
                                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                            Return ret
                        End If
                        ' ヘッダーが近すぎるのも嫌だ
                        If Math.Abs(hdrjoint.Shape.Pin.Y - max_y) < 100 * (8 + iuCount) Then
                            ' With 4 units and max_y = 3000, the box must be at Y 4200 or more.
                            MessageBox.Show(_root.TextManager.GetText(5018).Replace("header", "HR Box") + vbCrLf +
                                            _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30),
                                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                            Return ret
                        End If

                    End If
                    '----------------------------------------------------------------------------------------

                    '--------------------------------------------------------------------------------------------------------------------
                    ' HRボックスに接続されている冷媒配管を削除
                    If hdrjoint.OutItems.Count > 0 Then
                        ' Every tube leaving the box is looked up among all indoor units in _ts,
                        ' not just the selected ones.
                        For Each o As Object In hdrjoint.OutItems
                            If TypeOf o Is Tube Then
                                Dim t As Tube = CType(o, Tube)
                                For Each iu As IndoorUnit In _ts.IndoorUnits
                                    ' A tube is removed only when it is the first in-item of some
                                    ' indoor unit, and Exit For stops at the first such unit.
                                    ' Other tubes stay in _ts.Tubes, though OutItems is cleared
                                    ' regardless.
                                    If iu.InItems.Count > 0 AndAlso TypeOf iu.InItems(0) Is Tube AndAlso CType(iu.InItems(0), Tube) Is t Then
                                        ' Clearing InItems unlinks the unit from the old tube. The
                                        ' per-unit removal below then finds nothing left to remove
                                        ' for that unit.
                                        iu.InItems.Clear()
                                        _currentPage.Shapes.Remove(t.Shape, True)
                                        If t.SizeText IsNot Nothing Then
                                            If t.SizeText.Shape IsNot Nothing AndAlso _currentPage.Shapes.Contains(t.SizeText.Shape) Then
                                                _currentPage.Shapes.Remove(t.SizeText.Shape)
                                            End If
                                            ' The size text is removed from the drawing only when
                                            ' the page still holds it, but it is always dropped
                                            ' from _ts.Comments.
                                            _ts.Comments.Remove(t.SizeText)
                                        End If
                                        _ts.Tubes.Remove(t)
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                        ' Cleared once after the loop, since the loop is still enumerating
                        ' OutItems.
                        hdrjoint.OutItems.Clear()
                    End If

                    ' This pass catches any selected unit whose first in-item tube was not among
                    ' the box's OutItems.
                    For Each iu As IndoorUnit In selIuDic.Values
                        If iu.InItems.Count > 0 AndAlso TypeOf iu.InItems(0) Is Tube Then
                            tube = iu.InItems(0)
                            If tube.Shape IsNot Nothing AndAlso _currentPage.Shapes.Contains(tube.Shape) Then
                                _currentPage.Shapes.Remove(tube.Shape)
                            End If
                            If tube.SizeText IsNot Nothing Then
                                If tube.SizeText.Shape IsNot Nothing AndAlso _currentPage.Shapes.Contains(tube.SizeText.Shape) Then
                                    _currentPage.Shapes.Remove(tube.SizeText.Shape)
                                End If
                                _ts.Comments.Remove(tube.SizeText)
                            End If
                            _ts.Tubes.Remove(tube)
                        End If
                    Next

                    For i As Integer = 0 To selIuDic.Count - 1
                        ' The pairing matches the header joint version: the leftmost unit goes to
                        ' FunctionPoints(2), and keisuCount counts the units lying left of their
                        ' outlet.
                        If selIuDic.Values(i).Shape.Pin.X < hdrjoint.Shape.FunctionPoints(i + 2).Location.X Then keisuCount += 1
                    Next

                    ' 縦の管の作成 (2012/02/22)
                    If hdrjoint.Direction = HRBoxDirectionKeys.AllUp Then

                        ' 全階層上向き

                        For i As Integer = 0 To selIuDic.Count - 1
                            ' The AllUp branch builds each tube just as the header joint version
                            ' does. Only the turning levels differ.
                            tube = _ts.Tubes.Add
                            tube.Floor = _currentFloor
                            hdr_polyline = _currentPage.Shapes.AddPolyline(1)
                            hdr_polyline.Tag = tube
                            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(hdr_polyline, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                            hdr_polyline.Vertexes.Add(selIuDic.Values(i).Shape.Pin)
                            ' x座標をそろえる
                            If i < keisuCount Then
                                ' Levels here are measured upward from iubound.Bottom. With
                                ' keisuCount = 0 and 3 units, the units turn at Bottom + 300, +
                                ' 200 and + 100, so the leftmost turns highest.
                                hdr_p = New SdoPoint(selIuDic.Values(i).Shape.Pin.X,
                                                     (iubound.Bottom) + (100 * (i - keisuCount + 4)))
                            Else
                                hdr_p = New SdoPoint(selIuDic.Values(i).Shape.Pin.X,
                                                     (iubound.Bottom) + (100 * (keisuCount + (3 - i))))
                            End If
                            hdr_polyline.Vertexes.Add(hdr_p)
                            If Math.Abs(hdr_p.X - hdrjoint.Shape.FunctionPoints(i + 2).Location.X) > 0.0001 Then
                                hdr_p = New SdoPoint(hdrjoint.Shape.FunctionPoints(i + 2).Location.X, hdr_p.Y)
                                hdr_polyline.Vertexes.Add(hdr_p)
                            Else
                                ' As in the other loops, a unit already at its outlet X skips the
                                ' horizontal leg, and the raised keisuCount changes the formula
                                ' used for the units after it.
                                keisuCount += 1
                            End If
                            hdr_polyline.Vertexes.Add(hdr_p.X, hdrjoint.Shape.FunctionPoints(i + 2).Location.Y)
                            tube.Shape = hdr_polyline
                            tube.RefreshLength()
                            hdr_polyline.Refresh()
                        Next

                    ElseIf hdrjoint.Direction = HRBoxDirectionKeys.AllDown Then

                        ' 全階層下向き

                        For i As Integer = 0 To selIuDic.Count - 1

                            ' The AllDown branch uses the same level rules as the header joint,
                            ' measured from iubound.Top - _iuOffsetY.
                            tube = _ts.Tubes.Add
                            tube.Floor = _currentFloor
                            hdr_polyline = _currentPage.Shapes.AddPolyline(1)
                            hdr_polyline.Tag = tube
                            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(hdr_polyline, PpgGlobalModule.InputModeTypes.冷媒配管, 0)
                            hdr_polyline.Vertexes.Add(selIuDic.Values(i).Shape.Pin)
                            ' x座標をそろえる
                            If i < keisuCount Then
                                ' With keisuCount = 2, units 0 and 1 turn at the base + 100 and at
                                ' the base.
                                hdr_p = New SdoPoint(selIuDic.Values(i).Shape.Pin.X,
                                                     (iubound.Top - _iuOffsetY) + (100 * (keisuCount - i - 1)))
                            Else
                                hdr_p = New SdoPoint(selIuDic.Values(i).Shape.Pin.X,
                                                     (iubound.Top - _iuOffsetY) - 100 + (100 * (i - keisuCount)))
                            End If
                            hdr_polyline.Vertexes.Add(hdr_p)
                            If Math.Abs(hdr_p.X - hdrjoint.Shape.FunctionPoints(i + 2).Location.X) > 0.0001 Then
                                hdr_p = New SdoPoint(hdrjoint.Shape.FunctionPoints(i + 2).Location.X, hdr_p.Y)
                                hdr_polyline.Vertexes.Add(hdr_p)
                            Else
                                ' Raising keisuCount here has the same effect as in the other
                                ' loops: every later unit moves 100 lower.
                                keisuCount += 1
                            End If
                            hdr_polyline.Vertexes.Add(hdr_p.X, hdrjoint.Shape.FunctionPoints(i + 2).Location.Y)
                            tube.Shape = hdr_polyline
                            tube.RefreshLength()
                            hdr_polyline.Refresh()
                        Next

                    End If

                    ' The collect step runs once for every direction that reaches this point,
                    ' after all new polylines exist.
                    _root.MainWindow.SdoWrapper.CollectPolygonShapes(_currentPage.Shapes, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing, False)
                    ret = True
                    Return ret

                End If
            End If
            ' This line is reached only after the message about more than one selected HR box, so
            ' it returns False.
            Return ret

        End Function 'HRBoxJointAutoTubing

    End Class 'AutoTubing_Drawing

End Namespace
