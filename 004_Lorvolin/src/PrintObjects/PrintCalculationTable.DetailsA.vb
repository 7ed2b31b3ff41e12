' Prints one tubing system into the calculation table. On the left is a block with the system
' header, outdoor unit models, cooling ratio, temperature settings and coefficient. To its right
' is one two-line row per indoor unit, with cooling values on the upper line and heating values on
' the lower. Layout state lives in class fields: _currentY is the running vertical position,
' _IndoorIndex lets a row list cut off by the page bottom resume on a later call, and the
' _systemInformationCurrentY and _systemDetailsCurrentY pairs record where each block ended for
' this system and for the one before. exclusionCheck_AColKeys decides which columns appear, using
' the document's SHDisplayMode, and is applied alike to cell text and to vertical rules;
' SetNotes_A prints two note lines under whichever block ends lower.
Imports Lorvolin.DocumentObjects

Namespace PrintObjects
    Partial Friend Class PrintCalculationTable
        Inherits PrintDocumentBase


        ''' <summary>
        ''' Returns True when every remaining indoor row fit. False means either nothing was drawn
        ''' because the left-hand block would not fit, or drawing stopped at an indoor row that
        ''' would cross _drawArea.Bottom.
        ''' </summary>
        Private Function SetActualCapacityOfIndoorAndOutdoorUnitsDetails_A(ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal ts As TubingSystem) As Boolean
            Dim GoNext As Boolean = True
            Dim g As Graphics = e.Graphics
            ' The capacity calculation runs once per call, and its per-unit results, looked up by
            ' indoor unit key, feed every numeric cell below.
            Dim acv As CalculationActualCapacity = ts.Calculation(CalculatingExceptionMode.None, EnergyTypes.All, Nothing)
            Dim cnt As Integer = 0
            Dim top As Single = 0
            Dim formatter As PrintDocumentBase.TextAlignKeys    '　文字揃え
            Dim s As String = ""
            Dim itemClm As Integer

            ' Reserves 13 lines plus one per outdoor unit for the left-hand block, whose drawing
            ' advances 12 font heights plus one per outdoor unit and two top spaces; two outdoor
            ' units reserve 15 lines. If that does not fit, the function returns before drawing
            ' anything or changing any field.
            Dim datacount As Integer = 13 + ts.OutdoorUnits.Count
            If (_currentY + (_normalFontHeight + _normalFontTopSpace) * datacount) > _drawArea.Bottom Then
                Return False
            End If

            ' With no OutdoorUnitDivision, cancel stays True, so the rows get text only in columns
            ' up to AColKeys.冷暖房.
            Dim cancel As Boolean = True
            If ts.OutdoorUnitDivision IsNot Nothing Then
                cancel = ts.OutdoorUnitDivision.ActualCapacityCancel
            End If

            ' The left-hand block moves its own top variable and leaves _currentY alone, so the
            ' indoor rows start level with the system header.
            top = _currentY + _normalFontTopSpace
            '系統名
            s = "[" & (ts.IndexOf + 1).ToString("00") & "] " & ts.Text
            ' The index prints one-based and two digits wide, so IndexOf 0 gives [01]. The text is
            ' clipped to the column width less half a character of indent, with a word ellipsis.
            Dim rtf As New RectangleF(_colsA(AColKeys.系統名).Left + _normalFontWidth / 2, top, _colsA(AColKeys.系統名).Width - _normalFontWidth / 2, _normalFontHeight)
            Dim sf As New StringFormat()
            sf.Trimming = StringTrimming.EllipsisWord
            g.DrawString(s, _normalFont, Brushes.Black, rtf, sf)
            sf.Dispose()

            '室外機
            top += _normalFontHeight * 2
            ' Labels come from _root.TextManager, so the printed wording follows its text
            ' resources.
            s = _root.TextManager.GetText(TextResourceKeys.オブジェクト_室外機)
            g.DrawString(s, _normalFont, Brushes.Black, _colsA(AColKeys.系統名).Left + _normalFontWidth, top)
            ' Only outdoor units with a Master get a line, though units without one still count in
            ' the height reserved above.
            For Each ou As OutdoorUnit In ts.OutdoorUnits
                If ou.Master IsNot Nothing Then
                    top += _normalFontHeight
                    g.DrawString(ou.Master.ModelName, _normalFont, Brushes.Black, _colsA(AColKeys.系統名).Left + _normalFontWidth * 2, top)
                End If
            Next

            top += _normalFontHeight * 2
            ' Headings come from TextResourceKeys.印刷_実能力計算表_旧 by a numeric offset from
            ' TestResourceOffsetKeys.Base.
            s = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 71)

            g.DrawString(s, _normalFont, Brushes.Black, _colsA(AColKeys.系統名).Left + _normalFontWidth, top)

            '冷房率
            top += _normalFontHeight
            ' The ratio is read from the system's indexer with CoolHeatKeys.冷房, formatted through
            ' ConvertFormat and followed by a percent sign.
            g.DrawString(ts(CoolHeatKeys.冷房).ToString(ConvertFormat("0.00")) & "%", _normalFont, Brushes.Black, _colsA(AColKeys.系統名).Left + _normalFontWidth * 2, top)

            top += _normalFontHeight * 2
            s = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_旧, TestResourceOffsetKeys.Base, 73)

            g.DrawString(s, _normalFont, Brushes.Black, _colsA(AColKeys.系統名).Left + _normalFontWidth, top)

            '室内ユニット温度条件
            top += _normalFontHeight
            ' Dry-bulb values go through ConvertFormat("0.0") while humidity uses the default
            ' ToString; both are placed into localized templates, summer first, then winter.
            g.DrawString(_root.TextManager.GetFormattedText(TextResourceKeys.印刷_実能力計算表_旧_設定温度, ts.Temperature.DB.Summer.ToString(ConvertFormat("0.0")), ts.Temperature.RH.Summer.ToString()), _normalFont, Brushes.Black, _colsA(AColKeys.系統名).Left + _normalFontWidth, top)
            top += _normalFontHeight
            g.DrawString(_root.TextManager.GetFormattedText(TextResourceKeys.印刷_実能力計算表_旧_設定温度_暖房, ts.Temperature.DB.Winter.ToString(ConvertFormat("0.0")), ts.Temperature.RH.Winter.ToString()), _normalFont, Brushes.Black, _colsA(AColKeys.系統名).Left + _normalFontWidth, top)

            '能力補正係数
            top += _normalFontHeight * 2
            g.DrawString(_root.TextManager.GetFormattedText(TextResourceKeys.印刷_実能力計算表_旧_能力補正係数, ts.MeasureCoefficient.ToString(ConvertFormat("0.0"))), _normalFont, Brushes.Black, _colsA(AColKeys.系統名).Left + _normalFontWidth, top)

            ' The previous system's left-block bottom is kept before this one is stored. The new
            ' bottom is one line plus a top space below the coefficient line, and the frame logic
            ' further down compares these pairs.
            _BeforeSystemInformationCurrentY = _systemInformationCurrentY
            _systemInformationCurrentY = top + _normalFontHeight + _normalFontTopSpace


            _OutdoorIndex = 0
            ' A system without outdoor units draws no indoor rows, keeps GoNext True and does not
            ' touch _IndoorIndex.
            If ts.OutdoorUnits.Count = 0 Then
                cnt = 1
            Else
                ' Starting from the field instead of zero lets a cut-off system resume at its
                ' first undrawn row. After a full pass the field holds ts.IndoorUnits.Count, so it
                ' has to be set back to zero before another system's rows can print.
                For _IndoorIndex = _IndoorIndex To ts.IndoorUnits.Count - 1
                    ' This check uses the full two-line row height against the bottom of the
                    ' drawing area.
                    If (_currentY + _normalFontHeight * 2 + _normalFontTopSpace * 2) > _drawArea.Bottom Then
                        ' Exiting leaves _IndoorIndex on the row that did not fit, and the frame
                        ' and rules below are still drawn for the rows that did.
                        GoNext = False
                        Exit For
                    End If
                    Dim iu As IndoorUnit = ts.IndoorUnits.ItemAt(_IndoorIndex)
                    cnt += 1

                    ' Each visible column is visited twice, cooling then heating. The upper line
                    ' sits one top space below _currentY, and the lower line one font height and
                    ' two top spaces below it.
                    For acm As AColKeys = AColKeys.番号_機番 To AColKeys.電気ヒータ
                        If exclusionCheck_AColKeys(acm) = True Then
                            For chk As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房
                                formatter = PrintDocumentBase.TextAlignKeys.Center
                                top = _currentY + If(chk = CoolHeatKeys.冷房, _normalFontTopSpace, _normalFontHeight + _normalFontTopSpace * 2)
                                ' Clearing s means a case that assigns nothing, or a jump straight
                                ' to JUMP_A, leaves the cell blank.
                                s = ""
                                ' This depends on AColKeys ordering: with cancel set, every column
                                ' whose value is greater than AColKeys.冷暖房 stays blank.
                                If cancel And acm > AColKeys.冷暖房 Then
                                    GoTo JUMP_A
                                End If
                                Select Case acm
                                    ' The cooling line shows the order in parentheses, so 3 prints
                                    ' as (3); the heating line shows the drawing number,
                                    ' left-aligned.
                                    Case AColKeys.番号_機番
                                        If chk = CoolHeatKeys.冷房 Then
                                            s = "(" + iu.Order.ToString + ")"
                                        Else
                                            s = iu.DrawingNumber
                                            formatter = PrintDocumentBase.TextAlignKeys.Left
                                        End If
                                    Case AColKeys.室名_品名
                                        If chk = CoolHeatKeys.冷房 Then
                                            s = iu.RoomName
                                        Else
                                            s = iu.Master.ModelName
                                        End If
                                        formatter = PrintDocumentBase.TextAlignKeys.Left
                                    Case AColKeys.冷暖房
                                        s = _root.TextManager.GetText(If(chk = CoolHeatKeys.冷房, TextResourceKeys.冷房, TextResourceKeys.暖房))
                                    Case AColKeys.定格能力
                                        ' Both rated-capacity columns print the same RatedCapacity
                                        ' value, and exclusionCheck_AColKeys shows only one of
                                        ' them, depending on SHDisplayMode.
                                        s = acv.IndoorUnitCalcResult(iu.Key).RatedCapacity(chk).ToString(ConvertFormat(_kw_format))
                                        formatter = PrintDocumentBase.TextAlignKeys.Right
                                    Case AColKeys.定格能力_顕熱表示用_潜熱
                                        s = acv.IndoorUnitCalcResult(iu.Key).RatedCapacity(chk).ToString(ConvertFormat(_kw_format))
                                        formatter = PrintDocumentBase.TextAlignKeys.Right
                                    Case AColKeys.定格能力_顕熱表示用_顕熱
                                        ' Sensible-heat columns hold a value only on the cooling
                                        ' line, and the heating line shows a centered dash.
                                        If chk = CoolHeatKeys.冷房 Then
                                            s = acv.IndoorUnitCalcResult(iu.Key).RatedCapacity_SH(chk).ToString(ConvertFormat(_kw_format))
                                            formatter = PrintDocumentBase.TextAlignKeys.Right
                                        Else
                                            s = "-"
                                            formatter = PrintDocumentBase.TextAlignKeys.Center
                                        End If
                                    Case AColKeys.室内ユニット補正能力
                                        ' Units with MasterDivision.AHUkitFlg set get a centered
                                        ' dash here and in the later calculated columns instead of
                                        ' a value.
                                        If iu.MasterDivision.AHUkitFlg = False Then
                                            s = acv.IndoorUnitCalcResult(iu.Key).EstimationCapa_kw(chk).ToString(ConvertFormat(_kw_format))
                                            formatter = PrintDocumentBase.TextAlignKeys.Right
                                        Else
                                            s = "-"
                                            formatter = PrintDocumentBase.TextAlignKeys.Center
                                        End If
                                    Case AColKeys.室内温湿度条件
                                        If iu.MasterDivision.AHUkitFlg = False Then
                                            ' The cell joins dry bulb, degree text, a space,
                                            ' humidity and percent text, and keeps the default
                                            ' center alignment.
                                            Dim dryBulb As Double = If(chk = CoolHeatKeys.冷房, iu.Temperature.DB.Summer, iu.Temperature.DB.Winter)
                                            s = dryBulb.ToString(ConvertFormat("0.0"))
                                            s &= _root.TextManager.GetText(TextResourceKeys.度)
                                            s &= " "
                                            Dim humidity As Double = If(chk = CoolHeatKeys.冷房, iu.Temperature.RH.Summer, iu.Temperature.RH.Winter)
                                            s &= humidity.ToString(ConvertFormat("0"))
                                            s &= _root.TextManager.GetText(TextResourceKeys.Percent)
                                        Else
                                            s = "-"
                                            formatter = PrintDocumentBase.TextAlignKeys.Center
                                        End If
                                    Case AColKeys.温度条件による能力補正係数
                                        If iu.MasterDivision.AHUkitFlg = False Then
                                            s = acv.IndoorUnitCalcResult(iu.Key).CapaEstimationByTemp(chk).ToString(ConvertFormat("0.0"))
                                        Else
                                            s = "-"
                                            formatter = PrintDocumentBase.TextAlignKeys.Center
                                        End If
                                    Case AColKeys.配管相当長_高低差
                                        If iu.MasterDivision.AHUkitFlg = False Then
                                            If chk = CoolHeatKeys.[冷房] Then
                                                ' Elevation and equivalent length are one value per
                                                ' unit. They print only on the cooling pass, moved
                                                ' down two top spaces to _currentY plus three top
                                                ' spaces, and the heating pass jumps to JUMP_A with
                                                ' s empty. Units with AHUkitFlg set get a dash on
                                                ' both lines.
                                                s = acv.IndoorUnitCalcResult(iu.Key).Elevation.ToString(ConvertFormat("0.0"))
                                                top += _normalFontTopSpace * 2
                                            Else
                                                GoTo JUMP_A
                                            End If
                                        Else
                                            s = "-"
                                            formatter = PrintDocumentBase.TextAlignKeys.Center
                                        End If
                                    Case AColKeys.配管相当長_相当長
                                        If iu.MasterDivision.AHUkitFlg = False Then
                                            If chk = CoolHeatKeys.冷房 Then
                                                ' The result object's default indexer, read with
                                                ' CoolHeatKeys.冷房, supplies this value.
                                                s = acv.IndoorUnitCalcResult(iu.Key)(CoolHeatKeys.冷房).ToString(ConvertFormat("0.0"))
                                                top += _normalFontTopSpace * 2
                                            Else
                                                GoTo JUMP_A
                                            End If
                                        Else
                                            s = "-"
                                            formatter = PrintDocumentBase.TextAlignKeys.Center
                                        End If
                                    Case AColKeys.配管相当長_補正係数
                                        If iu.MasterDivision.AHUkitFlg = False Then
                                            s = acv.IndoorUnitCalcResult(iu.Key).CapaEstimationByLength(chk).ToString(ConvertFormat("0.0"))
                                        Else
                                            s = "-"
                                            formatter = PrintDocumentBase.TextAlignKeys.Center
                                        End If
                                    Case AColKeys.実能力_kW
                                        If iu.MasterDivision.AHUkitFlg = False Then
                                            ' kW and kcal cells format through ConvertFormat with
                                            ' the _kw_format and _kcal_format fields and are
                                            ' right-aligned.
                                            s = acv.IndoorUnitCalcResult(iu.Key).ActualCapacity_kw(chk).ToString(ConvertFormat(_kw_format))
                                            formatter = PrintDocumentBase.TextAlignKeys.Right
                                        Else
                                            s = "-"
                                            formatter = PrintDocumentBase.TextAlignKeys.Center
                                        End If
                                    Case AColKeys.実能力_kcal_h
                                        If iu.MasterDivision.AHUkitFlg = False Then
                                            s = acv.IndoorUnitCalcResult(iu.Key).ActualCapacity_kcal(chk).ToString(ConvertFormat(_kcal_format))
                                            formatter = PrintDocumentBase.TextAlignKeys.Right
                                        Else
                                            s = "-"
                                            formatter = PrintDocumentBase.TextAlignKeys.Center
                                        End If
                                    Case AColKeys.実能力_kW_顕熱表示用_潜熱
                                        If iu.MasterDivision.AHUkitFlg = False Then
                                            s = acv.IndoorUnitCalcResult(iu.Key).ActualCapacity_kw(chk).ToString(ConvertFormat(_kw_format))
                                            formatter = PrintDocumentBase.TextAlignKeys.Right
                                        Else
                                            s = "-"
                                            formatter = PrintDocumentBase.TextAlignKeys.Center
                                        End If
                                    Case AColKeys.実能力_kcal_h_顕熱表示用_潜熱
                                        If iu.MasterDivision.AHUkitFlg = False Then
                                            s = acv.IndoorUnitCalcResult(iu.Key).ActualCapacity_kcal(chk).ToString(ConvertFormat(_kcal_format))
                                            formatter = PrintDocumentBase.TextAlignKeys.Right
                                        Else
                                            s = "-"
                                            formatter = PrintDocumentBase.TextAlignKeys.Center
                                        End If
                                    Case AColKeys.実能力_kW_顕熱表示用_顕熱
                                        If iu.MasterDivision.AHUkitFlg = False Then
                                            If chk = CoolHeatKeys.冷房 Then
                                                s = acv.IndoorUnitCalcResult(iu.Key).ActualCapacity_kw_SH(chk).ToString(ConvertFormat(_kw_format))
                                                formatter = PrintDocumentBase.TextAlignKeys.Right
                                            Else
                                                s = "-"
                                                formatter = PrintDocumentBase.TextAlignKeys.Center
                                            End If
                                        Else
                                            s = "-"
                                            formatter = PrintDocumentBase.TextAlignKeys.Center
                                        End If
                                    Case AColKeys.実能力_kcal_h_顕熱表示用_顕熱
                                        If iu.MasterDivision.AHUkitFlg = False Then
                                            If chk = CoolHeatKeys.冷房 Then
                                                s = acv.IndoorUnitCalcResult(iu.Key).ActualCapacity_kcal_SH(chk).ToString(ConvertFormat(_kcal_format))
                                                formatter = PrintDocumentBase.TextAlignKeys.Right
                                            Else
                                                s = "-"
                                                formatter = PrintDocumentBase.TextAlignKeys.Center
                                            End If
                                        Else
                                            s = "-"
                                            formatter = PrintDocumentBase.TextAlignKeys.Center
                                        End If
                                    Case AColKeys.電気ヒータ
                                        If iu.MasterDivision.AHUkitFlg = False Then
                                            '暖房時で、なおかつ容量がある場合のみ
                                            If chk = CoolHeatKeys.[暖房] And iu.Master.HeaterCapacity > 0 Then
                                                s = iu.Master.HeaterCapacity.ToString(ConvertFormat("0.0"))
                                                formatter = PrintDocumentBase.TextAlignKeys.Right
                                            End If
                                        Else
                                            s = "-"
                                            formatter = PrintDocumentBase.TextAlignKeys.Center
                                        End If
                                End Select
' Left starts half a character inside the column's left edge, Center puts the measured width on
' the column center, and Right ends half a character inside the right edge. With a right edge at
' 300, a character width of 10 and a text width of 40, the text starts at 255.
JUMP_A:
                                If s.Length > 0 Then
                                    ' _textSize is a class field overwritten for each cell, and
                                    ' SetNotes_A writes it too.
                                    _textSize = g.MeasureString(s, _normalFont)
                                    Select Case formatter
                                        Case PrintDocumentBase.TextAlignKeys.Left
                                            g.DrawString(s, _normalFont, Brushes.Black, _colsA(acm).Left + _normalFontWidth / 2, top)
                                        Case PrintDocumentBase.TextAlignKeys.Center
                                            g.DrawString(s, _normalFont, Brushes.Black, _colsA(acm).Center - _textSize.Width / 2, top)
                                        Case PrintDocumentBase.TextAlignKeys.Right
                                            g.DrawString(s, _normalFont, Brushes.Black, _colsA(acm).Right - _normalFontWidth / 2 - _textSize.Width, top)
                                    End Select
                                End If
                            Next
                        End If
                    Next
                    ' The divider between the cooling and heating lines is drawn in two spans that
                    ' skip the columns lying between AColKeys.温度条件による能力補正係数 and
                    ' AColKeys.配管相当長_補正係数. The second span ends at the last real-capacity column
                    ' visible in the current SHDisplayMode.
                    g.DrawLine(_linePen, _colsA(AColKeys.冷暖房).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsA(AColKeys.温度条件による能力補正係数).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                    If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                        g.DrawLine(_linePen, _colsA(AColKeys.配管相当長_補正係数).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsA(AColKeys.実能力_kcal_h).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                    Else
                        g.DrawLine(_linePen, _colsA(AColKeys.配管相当長_補正係数).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsA(AColKeys.実能力_kcal_h_顕熱表示用_顕熱).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                    End If
                    ' The row advances two font heights and two top spaces, the same height tested
                    ' before drawing it, and the full-width line closes the row.
                    _currentY += _normalFontHeight * 2 + _normalFontTopSpace * 2
                    g.DrawLine(_linePen, _colsA(AColKeys.番号_機番).Left, _currentY, _colsA(AColKeys.電気ヒータ).Right, _currentY)
                Next
            End If
            ' Mirrors the left-block bookkeeping. If no row was drawn, the stored bottom equals
            ' _currentY as it was on entry.
            _BeforeSystemDetailsCurrentY = _systemDetailsCurrentY
            _systemDetailsCurrentY = _currentY


            itemClm = Math.Max(datacount, cnt * 4)
            ' Vertical rules run from four font heights below _currentTableTopLine down to the
            ' bottom of the last row drawn, only for visible columns.
            For acm As AColKeys = AColKeys.系統名 To AColKeys.実能力_kcal_h_顕熱表示用_顕熱
                If exclusionCheck_AColKeys(acm) = True Then
                    g.DrawLine(_linePen, _colsA(acm).Right, _currentTableTopLine + _normalFontHeight * 4, _colsA(acm).Right, _currentY)
                End If
            Next

            ' For the first system (_systemCount zero), the frame runs from the table top to
            ' whichever block ends lower. An information bottom of 480 and a details bottom of 520
            ' put the underline at 520.
            If _systemCount = 0 Then
                If _systemDetailsCurrentY > _systemInformationCurrentY Then
                    _currentTableUnderLine = _systemDetailsCurrentY
                Else
                    _currentTableUnderLine = _systemInformationCurrentY
                End If
                g.DrawRectangle(_linePen, _colsA(AColKeys.系統名).Left, _currentTableTopLine, _colsA(AColKeys.電気ヒータ).Right - _colsA(AColKeys.系統名).Left, _currentTableUnderLine - _currentTableTopLine)
            Else
                ' For later systems, the pair whose previous bottom is lower on the page is
                ' chosen. The frame starts at that previous bottom, and its height is this
                ' system's advance in the same pair: previous details 500, previous information
                ' 480 and current details 620 give a rectangle from 500 to 620.
                If _BeforeSystemDetailsCurrentY > _BeforeSystemInformationCurrentY Then
                    _currentTableUnderLine = _currentTableTopLine + _systemDetailsCurrentY - _BeforeSystemDetailsCurrentY
                    g.DrawRectangle(_linePen, _colsA(AColKeys.系統名).Left, _BeforeSystemDetailsCurrentY, _colsA(AColKeys.電気ヒータ).Right - _colsA(AColKeys.系統名).Left, _currentTableUnderLine - _currentTableTopLine)
                Else
                    _currentTableUnderLine = _currentTableTopLine + _systemInformationCurrentY - _BeforeSystemInformationCurrentY
                    g.DrawRectangle(_linePen, _colsA(AColKeys.系統名).Left, _BeforeSystemInformationCurrentY, _colsA(AColKeys.電気ヒータ).Right - _colsA(AColKeys.系統名).Left, _currentTableUnderLine - _currentTableTopLine)
                End If
            End If

            ' _currentY continues from whichever block ended lower, so the next system or the
            ' notes start beneath both. The last rectangle redraws the outer frame from the table
            ' top down to that point.
            If _systemDetailsCurrentY > _systemInformationCurrentY Then
                _currentY = _systemDetailsCurrentY
            Else
                _currentY = _systemInformationCurrentY
            End If
            g.DrawRectangle(_linePen, _colsA(AColKeys.系統名).Left, _currentTableTopLine, _colsA(AColKeys.電気ヒータ).Right - _colsA(AColKeys.系統名).Left, _currentY - _currentTableTopLine)
            g = Nothing
            ' True when all rows were drawn or the system had no outdoor units.
            Return GoNext
        End Function

        ''' <summary>
        ''' Prints two note lines in the AColKeys.配管相当長_相当長 column, below whichever of the left
        ''' block or _currentY is lower; _currentY is not advanced afterward.
        ''' </summary>
        Private Sub SetNotes_A(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
            Dim s As String = ""
            Dim x As Single
            Dim y As Single
            Dim g As Graphics = e.Graphics
            Dim caution As String = "注："
            ' The label's width is measured once and used to indent both note texts, so they line
            ' up just after the label.
            Dim capathoseisu As SizeF = g.MeasureString(caution, _normalFont)
            Dim top As Single = 0.0

            If _systemInformationCurrentY > _currentY Then
                top = _systemInformationCurrentY
            Else
                top = _currentY
            End If
            ' Pass 0 draws the label, then the first note on the same line through the shared
            ' DrawString after the If; pass 1 draws the second note one line lower. With a text
            ' height of 20 and a top of 600, the lines sit at 610 and 630.
            For i As Integer = 0 To 1
                If i = 0 Then
                    s = caution
                    _textSize = g.MeasureString(s, _normalFont)
                    x = _colsA(AColKeys.配管相当長_相当長).Left
                    y = top + _textSize.Height * 0.5F
                    g.DrawString(s, _normalFont, Brushes.Black, x, y)
                    s = "②温度条件による能力補正係数に着霜・除霜時による補正係数が含まれます。"
                    _textSize = g.MeasureString(s, _normalFont)
                    x = _colsA(AColKeys.配管相当長_相当長).Left + capathoseisu.Width
                    y = top + _textSize.Height * 0.5F
                ElseIf i = 1 Then
                    s = "①×②×③の実能力が最大能力を超えた場合は実能力＝最大能力となります。"
                    x = _colsA(AColKeys.配管相当長_相当長).Left + capathoseisu.Width
                    ' The offset reuses _textSize from measuring the first note, because the
                    ' second text is never measured.
                    y = top + _textSize.Height * 1.5F
                End If
                g.DrawString(s, _normalFont, Brushes.Black, x, y)
            Next
            g = Nothing
        End Sub

#Region " exclusionCheck_AColKeys"
        ''' <summary>
        ''' Returns True when a column is shown. With SHDisplayMode off, the six 顕熱表示用 columns are
        ''' hidden; with it on, 定格能力, 室内ユニット補正能力, 実能力_kW and 実能力_kcal_h are hidden instead. Every
        ''' other column is shown in both modes, and both the row cells and the vertical rules
        ''' follow this result.
        ''' </summary>
        Private Function exclusionCheck_AColKeys(ByVal col As AColKeys) As Boolean
            Dim front As Boolean = True

            ' 顕熱表示項目の除外
            If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                If col = AColKeys.定格能力_顕熱表示用_潜熱 OrElse col = AColKeys.定格能力_顕熱表示用_顕熱 _
                    OrElse col = AColKeys.実能力_kW_顕熱表示用_潜熱 OrElse col = AColKeys.実能力_kW_顕熱表示用_顕熱 _
                    OrElse col = AColKeys.実能力_kcal_h_顕熱表示用_潜熱 OrElse col = AColKeys.実能力_kcal_h_顕熱表示用_顕熱 Then
                    front = False
                End If
            Else
                Select Case col
                    Case AColKeys.定格能力, AColKeys.室内ユニット補正能力, _
                         AColKeys.実能力_kW, AColKeys.実能力_kcal_h
                        front = False
                End Select
            End If
            Return front
        End Function
#End Region


    End Class
End Namespace
