' Draws one tubing system's actual-capacity calculation table, in the confirmation layout, onto a
' print page. The system's capacity calculation runs once, and its result feeds every figure
' drawn. The code draws a system header, then the outdoor units through SetOutdoorUnit_C. Each
' indoor unit then gets a two-row block, cooling above heating, across the columns that
' exclusionCheck_CColKeys admits. A totals block follows, and finally the border and vertical
' column lines. Progress is kept in the class fields _currentY, _OutdoorIndex and _IndoorIndex, so
' a table that runs past _drawArea.Bottom stops at the first unit that does not fit and resumes
' there on the next call.
Imports PpgGlobalModule
Imports Lorvolin.DocumentObjects

Namespace PrintObjects
    Partial Friend Class PrintCalculationTable
        Inherits PrintDocumentBase


#Region "実能力計算表（確認モード）"
        ''' <summary>
        ''' システムの実能力計算表を出力します（確認モード）
        ''' </summary>
        ''' <param name="e">EventArgs</param>
        ''' <param name="ts">TubingSystem</param>
        Private Function SetActualCapacityOfIndoorAndOutdoorUnitsDetails_C(ByVal e As System.Drawing.Printing.PrintPageEventArgs, _
                                                                           ByVal ts As DocumentObjects.TubingSystem) As Boolean
            ' The result is False when even the four header rows do not fit, and then nothing is
            ' drawn. Otherwise it takes the value of complete, which stays True only when every
            ' outdoor unit, every indoor unit and the totals block were drawn in this call.
            Dim result As Boolean
            Dim cs As CalculationActualCapacity

            ' The calculation uses no exception mode and all energy types. The same cs is handed
            ' to SetOutdoorUnit_C and read for every indoor cell and total, so all figures on the
            ' page come from one result.
            cs = ts.Calculation(CalculatingExceptionMode.None, EnergyTypes.All, Nothing)

            Dim strPrint As String
            Dim complete As Boolean
            Dim p As Drawing.Graphics
            p = e.Graphics

            '印字YPosition
            Dim currentY As Single

            Dim currentCRow As Integer
            Dim lastCRow As Integer
            Dim corow As CColKeys

            Dim ta As TextAlignKeys


            Dim currentX As Single

            Dim bOutdoor As Boolean
            Dim bIndoor As Boolean

            complete = True
            strPrint = ""

            currentY = _currentY
            currentCRow = 0
            lastCRow = 0

            Dim colorow As CoolHeatKeys

            Dim topspace As Single

            bOutdoor = False
            bIndoor = False


            Dim roomtitlerowLMax As Integer

            topspace = 0


            ' Four rows covers the system name plus the most header lines any mode adds (three in
            ' overseas mode), with one row to spare.
            roomtitlerowLMax = 4

            ' This check reads the field _currentY. With _normalFontHeight 14 and _drawArea.Bottom
            ' 800, the table starts only if _currentY is at most 744. Failing that, the function
            ' jumps straight to the return, leaving the page untouched.
            If _currentY + _normalFontHeight * roomtitlerowLMax > _drawArea.Bottom Then
                result = False
                GoTo EndRoutine
            End If

            ' Only the local topspace moves for the header text; _currentY is not advanced. The
            ' name and mode lines therefore sit in the 系統名 column beside the unit rows, which
            ' start from the same _currentY.
            topspace = _currentY + _normalFontTopSpace

            'システム名
            strPrint = "[" & (ts.IndexOf + 1).ToString("00") & "] " & ts.Text
            ' The name is prefixed with the one-based system index padded to two digits, so index
            ' 4 with text "A" gives "[05] A". It is indented half a character and cut with an
            ' ellipsis at a word boundary when it is wider than the column.
            p.DrawString(strPrint, _normalFont, Brushes.Black, New System.Drawing.RectangleF(_colsC(CColKeys.系統名).Left + _normalFontWidth / 2, topspace, _colsC(CColKeys.系統名).Width - _normalFontWidth / 2, _normalFontHeight), New System.Drawing.StringFormat() With {.Trimming = StringTrimming.EllipsisWord})

            '能力不足率 = 10% (H)
            Select Case _root.ApplicationMode
                ' Domestic mode adds one line, the shortage ratio from ts.MeasureCoefficient.
                ' Overseas mode first adds a region-category line and then the same ratio. Any
                ' other mode shows only the name.
                Case Root.ApplicationModeKeys.国内
                    topspace = topspace + _normalFontHeight
                    strPrint = _root.TextManager.GetFormattedText(TextResourceKeys.印刷_実能力計算表_能力不足率, (ts.MeasureCoefficient.ToString(PpgGlobalModule.ConvertFormat("0.0"))))
                    p.DrawString(strPrint, _normalFont, Brushes.Black, _colsC(CColKeys.系統名).Left + _normalFontWidth, topspace)

                Case Root.ApplicationModeKeys.海外版
                    topspace = topspace + _normalFontHeight
                    strPrint = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_地域区分)
                    p.DrawString(strPrint, _normalFont, Brushes.Black, _colsC(CColKeys.系統名).Left + _normalFontWidth, topspace)

                    topspace = topspace + _normalFontHeight
                    strPrint = _root.TextManager.GetFormattedText(TextResourceKeys.印刷_実能力計算表_能力不足率, (ts.MeasureCoefficient.ToString(PpgGlobalModule.ConvertFormat("0.0"))))
                    p.DrawString(strPrint, _normalFont, Brushes.Black, _colsC(CColKeys.系統名).Left + _normalFontWidth, topspace)

            End Select

            ' With no outdoor units, bOutdoor stays False, so the separator rule after the outdoor
            ' section is not drawn either.
            If ts.OutdoorUnits.Count = 0 Then
                lastCRow = 1
            Else
                Dim bLargePrinted As Boolean
                Dim bMainPrinted As Boolean

                ' The set unit is tried only while _OutdoorIndex is still 0, so once the regular
                ' loop has moved past the first unit it is not repeated. bMainPrinted turns True
                ' whenever a set unit exists, even if it did not fit; in that case complete is
                ' False and the loop below is skipped anyway.
                bLargePrinted = False
                bMainPrinted = False

                ' 大型室外機
                If ts.SetOutdoorUnit IsNot Nothing And _OutdoorIndex = 0 Then
                    Dim myOutdoor As Lorvolin.DocumentObjects.OutdoorUnit

                    ' The set unit reserves nine rows, one more than a regular outdoor unit. If
                    ' they are missing, complete turns False and both the outdoor and indoor
                    ' sections are skipped on this page.
                    If _currentY + _normalFontHeight * 9 > _drawArea.Bottom Then
                        complete = False
                    Else
                        'マスター（大型）の室外機
                        myOutdoor = _root.ObjectCreator.CreateOutdoorUnit
                        myOutdoor.Master = ts.SetOutdoorUnit

                        SetOutdoorUnit_C(e, cs, ts, myOutdoor, True, False)
                        bLargePrinted = True

                        bOutdoor = True

                    End If
                    bMainPrinted = True
                End If

                If complete Then
                    Dim myOutdoor As Lorvolin.DocumentObjects.OutdoorUnit
                    ' _OutdoorIndex is a class field used as the loop variable, so it keeps its
                    ' value between calls. After Exit For it still points at the unit that did not
                    ' fit, and the next call starts there. After a full run it equals
                    ' OutdoorUnits.Count, which leaves this loop empty on later calls.
                    For _OutdoorIndex = _OutdoorIndex To ts.OutdoorUnits.Count - 1
                        ' Each regular outdoor unit reserves eight rows below the current
                        ' _currentY.
                        If _currentY + _normalFontHeight * 8 > _drawArea.Bottom Then
                            complete = False
                            Exit For    '// next table

                        Else
                            myOutdoor = ts.OutdoorUnits.ItemAt(_OutdoorIndex)
                            ' lastCRow counts the regular outdoor units drawn during this call.
                            lastCRow = lastCRow + 1
                            SetOutdoorUnit_C(e, cs, ts, myOutdoor, Not (bLargePrinted), bMainPrinted)
                            bOutdoor = True
                        End If

                    Next
                End If
            End If

            If complete Then
                If bOutdoor Then
                    ' After the outdoor section, a top-space gap is added and a full-width rule is
                    ' drawn. Its right end is 実能力_kW normally, or the sensible actual-capacity
                    ' column in SH display mode; the same switch picks the right end of every rule
                    ' below. The rule appears only when this call drew an outdoor unit, so a page
                    ' resuming in the indoor section gets none.
                    _currentY = _currentY + _normalFontTopSpace
                    If Not _root.ActiveDocument.Properties.SHDisplayMode Then
                        p.DrawLine(_linePen, _colsC(CColKeys.番号_図番).Left, _currentY, _colsC(CColKeys.実能力_kW).Right, _currentY)
                    Else
                        p.DrawLine(_linePen, _colsC(CColKeys.番号_図番).Left, _currentY, _colsC(CColKeys.実能力_kW_顕熱表示用_顕熱).Right, _currentY)
                    End If
                End If

                ' With no indoor units, no rows are drawn here, but the totals block still follows
                ' and prints zero sums.
                If ts.IndoorUnits.Count = 0 Then
                    currentCRow = 1
                Else

                    Dim attachrowcount As Integer

                    ' Like _OutdoorIndex, _IndoorIndex is a shared field: a later call resumes at
                    ' the indoor unit that did not fit, and a finished loop leaves it at
                    ' IndoorUnits.Count.
                    For _IndoorIndex = _IndoorIndex To ts.IndoorUnits.Count - 1

                        ' Every unit reserves four extra rows, and the last unit four more, so the
                        ' last block and the totals land on the same page. Adding the fixed five
                        ' rows in the check, an ordinary unit needs 9 rows and the last needs 13.
                        ' At _normalFontHeight 14 that is 126 and 182 units below _currentY.
                        attachrowcount = 4 '配分比率・補正能力・実能力＋間隔
                        If _IndoorIndex = ts.IndoorUnits.Count - 1 Then
                            attachrowcount = attachrowcount + 4 '合計能力・値
                        End If

                        ' Like the other space checks, this test compares against
                        ' _drawArea.Bottom.
                        If _currentY + _normalFontHeight * (attachrowcount + 5) > _drawArea.Bottom Then
                            complete = False
                            Exit For    '// next table
                        Else
                            Dim myIndoor As Lorvolin.DocumentObjects.IndoorUnit

                            myIndoor = ts.IndoorUnits.ItemAt(_IndoorIndex)
                            ' currentCRow counts the indoor units drawn during this call.
                            currentCRow = currentCRow + 1

                            ' Columns run from 番号_図番 up to CColKeys.max. Only those for
                            ' which exclusionCheck_CColKeys returns True get text or vertical
                            ' lines.
                            For corow = CColKeys.番号_図番 To CColKeys.max
                                If exclusionCheck_CColKeys(corow) Then
                                    ' Each admitted column is visited for the cooling row (colorow
                                    ' 0) and then the heating row. Alignment defaults to centred,
                                    ' and a cell left as an empty string is not drawn.
                                    For colorow = CoolHeatKeys.冷房 To CoolHeatKeys.暖房

                                        ta = TextAlignKeys.Center
                                        strPrint = ""

                                        Select Case corow
                                            ' The cooling row shows the one-based unit number in
                                            ' parentheses, so index 2 gives "(3)". The heating row
                                            ' shows the drawing number, left aligned.
                                            Case CColKeys.番号_図番
                                                If colorow = 0 Then
                                                    strPrint = "(" & (myIndoor.IndexOf + 1) & ")"
                                                Else
                                                    strPrint = myIndoor.DrawingNumber
                                                    ta = TextAlignKeys.Left
                                                End If
                                            ' The model name goes on the cooling row and the room
                                            ' name on the heating row, both left aligned.
                                            Case CColKeys.室名_品番
                                                If colorow = 0 Then
                                                    strPrint = myIndoor.Master.ModelName
                                                Else
                                                    strPrint = myIndoor.RoomName
                                                End If
                                                ta = TextAlignKeys.Left
                                            Case CColKeys.冷暖房
                                                strPrint = _root.TextManager.GetText(If(colorow = 0, TextResourceKeys.冷房, TextResourceKeys.暖房))
                                            ' Rated capacity is shown per row, and the 潜熱 column
                                            ' repeats the same value. The 顕熱 column shows
                                            ' RatedCapacity_SH on the cooling row and a centred
                                            ' "-" on the heating row.
                                            Case CColKeys.定格能力
                                                strPrint = cs.IndoorUnitCalcResult(myIndoor.Key).RatedCapacity(colorow).ToString(ConvertFormat("0.0"))
                                                ta = TextAlignKeys.Right
                                            Case CColKeys.定格能力_顕熱表示用_潜熱
                                                strPrint = cs.IndoorUnitCalcResult(myIndoor.Key).RatedCapacity(colorow).ToString(ConvertFormat("0.0"))
                                                ta = TextAlignKeys.Right
                                            Case CColKeys.定格能力_顕熱表示用_顕熱
                                                If colorow = 0 Then
                                                    strPrint = cs.IndoorUnitCalcResult(myIndoor.Key).RatedCapacity_SH(colorow).ToString(ConvertFormat("0.0"))
                                                    ta = TextAlignKeys.Right
                                                Else
                                                    strPrint = "-"
                                                    ta = TextAlignKeys.Center
                                                End If
                                            ' When MasterDivision.AHUkitFlg is set, this case and
                                            ' every later case of the Select print a centred "-"
                                            ' instead of a value. The text here joins the dry-bulb
                                            ' value (summer for cooling, winter for heating), the
                                            ' degree text, a space, the relative humidity and the
                                            ' percent text.
                                            Case CColKeys.空気条件_温湿度
                                                If Not myIndoor.MasterDivision.AHUkitFlg Then
                                                    strPrint = If(colorow = 0, myIndoor.Temperature.DB.Summer, myIndoor.Temperature.DB.Winter).ToString(ConvertFormat("0.0"))
                                                    strPrint &= _root.TextManager.GetText(TextResourceKeys.度) & " "
                                                    strPrint &= If(colorow = 0, myIndoor.Temperature.RH.Summer, myIndoor.Temperature.RH.Winter).ToString(ConvertFormat("0"))
                                                    strPrint &= _root.TextManager.GetText(TextResourceKeys.Percent)
                                                Else
                                                    strPrint = "-"
                                                    ta = TextAlignKeys.Center
                                                End If
                                            Case CColKeys.空気条件_補正係数
                                                If Not myIndoor.MasterDivision.AHUkitFlg Then
                                                    ' The temperature correction factor for each row
                                                    ' uses the "0.00" pattern.
                                                    strPrint = cs.IndoorUnitCalcResult(myIndoor.Key).CapaEstimationByTemp(colorow).ToString(ConvertFormat("0.00"))
                                                Else
                                                    strPrint = "-"
                                                    ta = TextAlignKeys.Center
                                                End If
                                            Case CColKeys.補正能力_kW
                                                If Not myIndoor.MasterDivision.AHUkitFlg Then
                                                    strPrint = cs.IndoorUnitCalcResult(myIndoor.Key).TempNouryoku(colorow).ToString(ConvertFormat("0.00"))
                                                    ta = TextAlignKeys.Right
                                                Else
                                                    strPrint = "-"
                                                    ta = TextAlignKeys.Center
                                                End If
                                            Case CColKeys.配管相当長_高低差
                                                If Not myIndoor.MasterDivision.AHUkitFlg Then
                                                    If colorow = 0 Then
                                                        ' The height difference appears only on the cooling
                                                        ' row; the heating cell stays empty.
                                                        strPrint = cs.IndoorUnitCalcResult(myIndoor.Key).Elevation.ToString(ConvertFormat("0.0"))
                                                    End If
                                                Else
                                                    strPrint = "-"
                                                    ta = TextAlignKeys.Center
                                                End If
                                            Case CColKeys.配管相当長_相当長
                                                If Not myIndoor.MasterDivision.AHUkitFlg Then
                                                    If colorow = 0 Then
                                                        ' The equivalent length is read through the result's
                                                        ' indexer with the cooling key and is shown on the
                                                        ' cooling row only.
                                                        strPrint = cs.IndoorUnitCalcResult(myIndoor.Key)(CoolHeatKeys.冷房).ToString(ConvertFormat("0.0"))
                                                    End If
                                                Else
                                                    strPrint = "-"
                                                    ta = TextAlignKeys.Center
                                                End If
                                            Case CColKeys.配管相当長_補正係数
                                                If Not myIndoor.MasterDivision.AHUkitFlg Then
                                                    strPrint = cs.IndoorUnitCalcResult(myIndoor.Key).CapaEstimationByLength(colorow).ToString(ConvertFormat("0.00"))
                                                Else
                                                    strPrint = "-"
                                                    ta = TextAlignKeys.Center
                                                End If
                                            Case CColKeys.室内機配分比率
                                                If Not myIndoor.MasterDivision.AHUkitFlg Then
                                                    ' Haibunritu is multiplied by 100 before formatting,
                                                    ' so 0.375 becomes 37.5 and is then formatted with
                                                    ' the "0.00" pattern.
                                                    strPrint = (CType(cs.IndoorUnitCalcResult(myIndoor.Key).Haibunritu(colorow), Double) * 100).ToString(ConvertFormat("0.00"))
                                                    ta = TextAlignKeys.Right
                                                Else
                                                    strPrint = "-"
                                                    ta = TextAlignKeys.Center
                                                End If
                                            Case CColKeys.室内機補正能力
                                                If Not myIndoor.MasterDivision.AHUkitFlg Then
                                                    strPrint = cs.IndoorUnitCalcResult(myIndoor.Key).TempNouryoku3(colorow).ToString(ConvertFormat("0.00"))
                                                    ta = TextAlignKeys.Right
                                                Else
                                                    strPrint = "-"
                                                    ta = TextAlignKeys.Center
                                                End If
                                            Case CColKeys.実能力_kW
                                                If Not myIndoor.MasterDivision.AHUkitFlg Then
                                                    ' Actual capacity is shown per row, and the 潜熱
                                                    ' column repeats it. The totals block below sums
                                                    ' these same ActualCapacity_kw values.
                                                    strPrint = cs.IndoorUnitCalcResult(myIndoor.Key).ActualCapacity_kw(colorow).ToString(ConvertFormat("0.00"))
                                                    ta = TextAlignKeys.Right
                                                Else
                                                    strPrint = "-"
                                                    ta = TextAlignKeys.Center
                                                End If
                                            Case CColKeys.実能力_kW_顕熱表示用_潜熱
                                                If Not myIndoor.MasterDivision.AHUkitFlg Then
                                                    strPrint = cs.IndoorUnitCalcResult(myIndoor.Key).ActualCapacity_kw(colorow).ToString(ConvertFormat("0.00"))
                                                    ta = TextAlignKeys.Right
                                                Else
                                                    strPrint = "-"
                                                    ta = TextAlignKeys.Center
                                                End If
                                            Case CColKeys.実能力_kW_顕熱表示用_顕熱
                                                If Not myIndoor.MasterDivision.AHUkitFlg Then
                                                    If colorow = 0 Then
                                                        ' The sensible actual capacity is shown on the
                                                        ' cooling row only; the heating row gets "-".
                                                        strPrint = cs.IndoorUnitCalcResult(myIndoor.Key).ActualCapacity_kw_SH(colorow).ToString(ConvertFormat("0.00"))
                                                        ta = TextAlignKeys.Right
                                                    Else
                                                        strPrint = "-"
                                                        ta = TextAlignKeys.Center
                                                    End If
                                                Else
                                                    strPrint = "-"
                                                    ta = TextAlignKeys.Center
                                                End If
                                        End Select


                                        ' Left-aligned text starts half a character inside the
                                        ' column, centred text sits half its measured width left
                                        ' of the column centre, and right-aligned text ends half a
                                        ' character inside the right edge. For example, text 40
                                        ' wide in a column ending at 500, with font width 10,
                                        ' starts at x 455.
                                        If strPrint.Length > 0 Then
                                            ' _textSize is a shared field, overwritten for every
                                            ' measured string.
                                            _textSize = p.MeasureString(strPrint, _normalFont)

                                            Select Case ta
                                                Case TextAlignKeys.Left
                                                    If colorow = 0 Then
                                                        ' Cooling text sits one top space below _currentY;
                                                        ' heating text sits one font height and a second top
                                                        ' space lower.
                                                        p.DrawString(strPrint, _normalFont, Brushes.Black, _colsC(corow).Left + _normalFontWidth / 2, _currentY + _normalFontTopSpace)

                                                    Else
                                                        p.DrawString(strPrint, _normalFont, Brushes.Black, _colsC(corow).Left + _normalFontWidth / 2, _currentY + _normalFontHeight + _normalFontTopSpace * 2)

                                                    End If

                                                Case TextAlignKeys.Center
                                                    If colorow = 0 Then
                                                        p.DrawString(strPrint, _normalFont, Brushes.Black, _colsC(corow).Center - _textSize.Width / 2, _currentY + _normalFontTopSpace)
                                                    Else
                                                        p.DrawString(strPrint, _normalFont, Brushes.Black, _colsC(corow).Center - _textSize.Width / 2, _currentY + _normalFontHeight + _normalFontTopSpace * 2)
                                                    End If
                                                Case TextAlignKeys.Right
                                                    If colorow = 0 Then
                                                        p.DrawString(strPrint, _normalFont, Brushes.Black, _colsC(corow).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontTopSpace)
                                                    Else
                                                        p.DrawString(strPrint, _normalFont, Brushes.Black, _colsC(corow).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontHeight + _normalFontTopSpace * 2)
                                                    End If
                                            End Select

                                        End If

                                    Next
                                End If

                            Next

                            'br
                            If Not _root.ActiveDocument.Properties.SHDisplayMode Then
                                ' The rule between cooling and heating rows is drawn in three
                                ' spans: from 冷暖房 to the rated-capacity column, from 空気条件_温湿度 to
                                ' 補正能力_kW, and from 配管相当長_補正係数 to the actual-capacity column.
                                ' Columns lying outside these spans keep one cell covering both
                                ' rows.
                                p.DrawLine(_linePen, _colsC(CColKeys.冷暖房).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsC(CColKeys.定格能力).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                                p.DrawLine(_linePen, _colsC(CColKeys.空気条件_温湿度).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsC(CColKeys.補正能力_kW).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                                p.DrawLine(_linePen, _colsC(CColKeys.配管相当長_補正係数).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsC(CColKeys.実能力_kW).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                            Else
                                p.DrawLine(_linePen, _colsC(CColKeys.冷暖房).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsC(CColKeys.定格能力_顕熱表示用_顕熱).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                                p.DrawLine(_linePen, _colsC(CColKeys.空気条件_温湿度).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsC(CColKeys.補正能力_kW).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                                p.DrawLine(_linePen, _colsC(CColKeys.配管相当長_補正係数).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsC(CColKeys.実能力_kW_顕熱表示用_顕熱).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                            End If
                            ' Each indoor block is two font heights plus two top spaces tall, so
                            ' height 14 and top space 2 give 32. The closing rule is then drawn at
                            ' the new _currentY.
                            _currentY = _currentY + (_normalFontHeight * 2 + _normalFontTopSpace * 2)

                            If Not _root.ActiveDocument.Properties.SHDisplayMode Then
                                'bl
                                p.DrawLine(_linePen, _colsC(CColKeys.番号_図番).Left, _currentY, _colsC(CColKeys.実能力_kW).Right, _currentY)
                            Else
                                'bl
                                p.DrawLine(_linePen, _colsC(CColKeys.番号_図番).Left, _currentY, _colsC(CColKeys.実能力_kW_顕熱表示用_顕熱).Right, _currentY)
                            End If
                        End If

                    Next
                End If

            End If

            '-----------------------
            '合計能力をだす


            If complete Then

                ' The label is centred in the 室名_品番 column at _currentY plus half of one font
                ' height and three top spaces. With height 14 and top space 2, that is _currentY +
                ' 10.
                strPrint = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 33)  ' "  室内機　　合計  　能力  　（kW）"

                _textSize = p.MeasureString(strPrint, _normalFont)
                p.DrawString(strPrint, _normalFont, Brushes.Black, _colsC(CColKeys.室名_品番).Center - _textSize.Width / 2, _currentY + (_normalFontHeight + _normalFontTopSpace * 3) / 2)

                For colorow = CoolHeatKeys.冷房 To CoolHeatKeys.暖房

                    strPrint = _root.TextManager.GetText(If(colorow = 0, TextResourceKeys.冷房, TextResourceKeys.暖房))

                    _textSize = p.MeasureString(strPrint, _normalFont)

                    If colorow = 0 Then
                        p.DrawString(strPrint, _normalFont, Brushes.Black, _colsC(CColKeys.冷暖房).Center - _textSize.Width / 2, _currentY + _normalFontTopSpace)
                    Else
                        p.DrawString(strPrint, _normalFont, Brushes.Black, _colsC(CColKeys.冷暖房).Center - _textSize.Width / 2, _currentY + _normalFontHeight + _normalFontTopSpace * 2)
                    End If

                    ' The totals are summed as Decimal over all of ts.IndoorUnits, not only the
                    ' units drawn on this page. They include AHUkitFlg units whose cells show "-".
                    ' The sensible total is gathered only in SH display mode, and unlike the unit
                    ' rows it is printed on the heating row too.
                    Dim total As Decimal = 0
                    Dim total_SH As Decimal = 0
                    For Each indoor As Lorvolin.DocumentObjects.IndoorUnit In ts.IndoorUnits
                        total = total + cs.IndoorUnitCalcResult(indoor.Key).ActualCapacity_kw(colorow)
                        If _root.ActiveDocument.Properties.SHDisplayMode = True Then
                            total_SH = total_SH + cs.IndoorUnitCalcResult(indoor.Key).ActualCapacity_kw_SH(colorow)
                        End If
                    Next

                    ' Outside SH mode the total goes right-aligned in 実能力_kW. In SH mode the same
                    ' total goes in the 潜熱 column and total_SH in the 顕熱 column.
                    If Not _root.ActiveDocument.Properties.SHDisplayMode Then
                        strPrint = total.ToString(ConvertFormat("0.00"))
                        _textSize = p.MeasureString(strPrint, _normalFont)

                        If colorow = 0 Then
                            p.DrawString(strPrint, _normalFont, Brushes.Black, _colsC(CColKeys.実能力_kW).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontTopSpace)
                        Else
                            p.DrawString(strPrint, _normalFont, Brushes.Black, _colsC(CColKeys.実能力_kW).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontHeight + _normalFontTopSpace * 2)
                        End If
                    Else
                        strPrint = total.ToString(ConvertFormat("0.00"))
                        _textSize = p.MeasureString(strPrint, _normalFont)

                        If colorow = 0 Then
                            p.DrawString(strPrint, _normalFont, Brushes.Black, _colsC(CColKeys.実能力_kW_顕熱表示用_潜熱).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontTopSpace)
                        Else
                            p.DrawString(strPrint, _normalFont, Brushes.Black, _colsC(CColKeys.実能力_kW_顕熱表示用_潜熱).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontHeight + _normalFontTopSpace * 2)
                        End If

                        strPrint = total_SH.ToString(ConvertFormat("0.00"))
                        _textSize = p.MeasureString(strPrint, _normalFont)

                        If colorow = 0 Then
                            p.DrawString(strPrint, _normalFont, Brushes.Black, _colsC(CColKeys.実能力_kW_顕熱表示用_顕熱).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontTopSpace)
                        Else
                            p.DrawString(strPrint, _normalFont, Brushes.Black, _colsC(CColKeys.実能力_kW_顕熱表示用_顕熱).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontHeight + _normalFontTopSpace * 2)
                        End If
                    End If


                Next

                'br
                If Not _root.ActiveDocument.Properties.SHDisplayMode Then
                    ' The same three-span row divider as in the unit blocks is used, so the totals
                    ' block lines up with them.
                    p.DrawLine(_linePen, _colsC(CColKeys.冷暖房).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsC(CColKeys.定格能力).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                    p.DrawLine(_linePen, _colsC(CColKeys.空気条件_温湿度).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsC(CColKeys.補正能力_kW).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                    p.DrawLine(_linePen, _colsC(CColKeys.配管相当長_補正係数).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsC(CColKeys.実能力_kW).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                Else
                    p.DrawLine(_linePen, _colsC(CColKeys.冷暖房).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsC(CColKeys.定格能力_顕熱表示用_顕熱).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                    p.DrawLine(_linePen, _colsC(CColKeys.空気条件_温湿度).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsC(CColKeys.補正能力_kW).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                    p.DrawLine(_linePen, _colsC(CColKeys.配管相当長_補正係数).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsC(CColKeys.実能力_kW_顕熱表示用_顕熱).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                End If
                ' The block advances by the same two font heights plus two top spaces as an indoor
                ' unit.
                _currentY = _currentY + (_normalFontHeight * 2 + _normalFontTopSpace * 2)

                If Not _root.ActiveDocument.Properties.SHDisplayMode Then
                    'bl
                    p.DrawLine(_linePen, _colsC(CColKeys.番号_図番).Left, _currentY, _colsC(CColKeys.実能力_kW).Right, _currentY)
                Else
                    'bl
                    p.DrawLine(_linePen, _colsC(CColKeys.番号_図番).Left, _currentY, _colsC(CColKeys.実能力_kW_顕熱表示用_顕熱).Right, _currentY)
                End If
            End If

            lastCRow = Math.Max(lastCRow, currentCRow)

            ' The border and column lines below are drawn whether or not complete is True, so a
            ' table cut off at the page bottom is still closed on this page. They run from
            ' _currentTableTopLine, which this function reads but never sets.
            _currentTableUnderLine = _currentY
            _currentY = _currentTableUnderLine


            ' The outer rectangle spans the full width of _drawArea.
            p.DrawRectangle(_linePen, _drawArea.Left, _currentTableTopLine, _drawArea.Width, _currentTableUnderLine - _currentTableTopLine)

            For corow = CColKeys.番号_図番 To CColKeys.max
                If exclusionCheck_CColKeys(corow) Then
                    Select Case corow
                        Case CColKeys.空気条件_補正係数, CColKeys.配管相当長_相当長, CColKeys.配管相当長_補正係数
                            ' The two correction-factor columns, the equivalent-length column and
                            ' both sensible columns start their left line two font heights and 1.5
                            ' top spaces below the table top, so they sit as sub-columns under a
                            ' shared header cell. With height 14 and top space 2, that is 31 below
                            ' the top. Every other admitted column's line starts at the table top.
                            p.DrawLine(_linePen, _colsC(corow).Left, _currentTableTopLine + _normalFontHeight * 2 + (_normalFontTopSpace) * 1.5F, _colsC(corow).Left, _currentTableUnderLine)
                        Case CColKeys.定格能力_顕熱表示用_顕熱, CColKeys.実能力_kW_顕熱表示用_顕熱
                            p.DrawLine(_linePen, _colsC(corow).Left, _currentTableTopLine + _normalFontHeight * 2 + (_normalFontTopSpace) * 1.5F, _colsC(corow).Left, _currentTableUnderLine)
                        Case Else
                            p.DrawLine(_linePen, _colsC(corow).Left, _currentTableTopLine, _colsC(corow).Left, _currentTableUnderLine)
                    End Select
                End If

            Next
            ' Only the local reference is cleared; the Graphics comes from the print event and is
            ' not disposed here.
            p = Nothing
            result = complete
EndRoutine:
            Return result
        End Function

#End Region

    End Class
End Namespace
