' Draws parts of a printed actual-capacity calculation table onto a PrintPageEventArgs graphics
' surface. The B-type part prints one outdoor unit as a two-line block, cooling above heating, and
' can print a fixed block of notes. The C-type part prints the page title, the subject/page
' caption and a multi-row column header box. Every method shares the same drawing state through
' class fields: _currentY is the vertical cursor that each block reads and then advances,
' _textSize holds the last measured string, and _colsB/_colsC give each column's horizontal
' bounds. Column filtering depends on the document's SHDisplayMode flag, so the row and header
' methods must agree on that mode.
Imports Lorvolin.DocumentObjects
Imports Lorvolin.PpgGlobalModule

Namespace PrintObjects
Partial Friend Class PrintCalculationTable
    Inherits PrintDocumentBase

#Region " Ｂタイプヘッダー項目 "
    ''' <summary>
    ''' Prints one outdoor unit as two text lines starting at _currentY: the cooling value of each
    ''' column on the first line and the heating value on the second. It then draws the rules and
    ''' moves _currentY down past the block. When resultOutput is False, the correction factors, air
    ''' conditions and piping values are left blank, while capacities are still printed.
    ''' </summary>
    Private Sub SetOutdoorUnit_B(ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal calc As CalculationActualCapacity, ByVal ts As TubingSystem, ByVal ou As OutdoorUnit, ByVal resultOutput As Boolean, Optional ByVal setOuFlg As Boolean = False)

        Dim txt As String = ""
        Dim align As TextAlignKeys = TextAlignKeys.Center
        With e.Graphics
            ' When the calculation holds a per-unit result for this unit, the capacity columns
            ' read that result; otherwise they fall back to the total outdoor-unit result.
            Dim targetUnitFlg As Boolean = calc.OutdoorUnitCalcResults.ContainsKey(ou.Key)

#Region " 室外機ごとの内容 "
            ' Walks the column keys in enum order. Columns rejected by exclusionCheck_BColKeys for
            ' the current SHDisplayMode are skipped entirely and get no text on either line.
            For col As BColKeys = BColKeys.番号_図番 To BColKeys.電気ヒータ
                If exclusionCheck_BColKeys(col) = False Then Continue For
                ' Each column is visited twice, cooling then heating. Text and alignment are reset
                ' on each pass, so a case that sets nothing leaves that cell empty.
                For hd As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房
                    align = TextAlignKeys.Center
                    txt = ""
                    Select Case col

                        ' The drawing number is printed only on the heating (second) line. The
                        ' cooling line of this cell stays blank.
                        Case BColKeys.番号_図番
                            If hd <> CoolHeatKeys.冷房 Then
                                txt = ou.DrawingNumber
                                align = TextAlignKeys.Left
                            End If

                        Case BColKeys.品番_室名
                            If hd = CoolHeatKeys.暖房 Then
                                ' With setOuFlg, two leading spaces indent the model name, which
                                ' sets this unit visually apart from names printed without the
                                ' flag.
                                If setOuFlg = True Then
                                    txt = "  " & ou.Master.ModelName
                                Else
                                    txt = ou.Master.ModelName
                                End If
                                align = TextAlignKeys.Left
                            End If

                        Case BColKeys.冷暖房
                            If hd = CoolHeatKeys.冷房 Then
                                txt = _root.TextManager.GetText(TextResourceKeys.冷房)
                            Else
                                txt = _root.TextManager.GetText(TextResourceKeys.暖房)
                            End If

                        ' Picks the rated capacity for the current mode (cooling or heating), from
                        ' the per-unit or total result as chosen by targetUnitFlg. It is
                        ' right-aligned and formatted with the shared kW format.
                        Case BColKeys.定格能力
                            If targetUnitFlg = True Then
                                txt = calc.OutdoorUnitCalcResult(ou.Key).RatedCapacity(hd).ToString(ConvertFormat(_kw_format))
                            Else
                                txt = calc.TotalOutdoorUnitResult.RatedCapacity(hd).ToString(ConvertFormat(_kw_format))
                            End If
                            align = TextAlignKeys.Right
                        ' In sensible/latent display mode, the latent column shows the same rated
                        ' capacity value as the plain rated-capacity column does in normal mode.
                        Case BColKeys.定格能力_顕熱表示用_潜熱
                            If targetUnitFlg = True Then
                                txt = calc.OutdoorUnitCalcResult(ou.Key).RatedCapacity(hd).ToString(ConvertFormat(_kw_format))
                            Else
                                txt = calc.TotalOutdoorUnitResult.RatedCapacity(hd).ToString(ConvertFormat(_kw_format))
                            End If
                            align = TextAlignKeys.Right
                        Case BColKeys.定格能力_顕熱表示用_顕熱
                            txt = "-"
                            align = TextAlignKeys.Center
                        Case BColKeys.機種による能力補正係数
                            ' The model correction factor is printed only when results are
                            ' requested and the outdoor unit division's calculation pattern is not
                            ' the DLL-based one.
                            If resultOutput = True And ts.OutdoorUnitDivision.CalcPatternKey <> CalcPatternKeys.能力計算DLL Then
                                txt = calc.TotalOutdoorUnitResult(hd).ToString(ConvertFormat("0.00"))
                            End If
                        Case BColKeys.空気条件_温湿度
                            If resultOutput = True Then
                                ' Builds a cell such as dry-bulb, the degree text, a space,
                                ' relative humidity and the percent text. Summer values are used
                                ' on the cooling line and winter values on the heating line.
                                txt = If(hd = CoolHeatKeys.冷房, ts.Temperature.DB.Summer, ts.Temperature.DB.Winter).ToString(ConvertFormat("0.0"))
                                txt &= _root.TextManager.GetText(TextResourceKeys.度) & " "
                                txt &= If(hd = CoolHeatKeys.冷房, ts.Temperature.RH.Summer, ts.Temperature.RH.Winter).ToString(ConvertFormat("0"))
                                txt &= _root.TextManager.GetText(TextResourceKeys.Percent)
                            End If
                        Case BColKeys.空気条件_補正係数
                            If resultOutput = True Then txt = calc.TotalOutdoorUnitResult.CapaEstimationByTemp(hd).ToString(ConvertFormat("0.00"))
                        Case BColKeys.配管相当長_高低差
                            ' Elevation is a single system value, so it is printed only on the
                            ' cooling line.
                            If resultOutput = True And hd = CoolHeatKeys.冷房 Then txt = calc.SystemCalcResult.Elevation.ToString(ConvertFormat("0.0"))
                        Case BColKeys.配管相当長_相当長
                            ' The equivalent length always comes from the cooling entry of the
                            ' system result and is shown once, on the cooling line.
                            If resultOutput = True And hd = CoolHeatKeys.冷房 Then txt = calc.SystemCalcResult(CoolHeatKeys.冷房).ToString(ConvertFormat("0.0"))
                        Case BColKeys.配管相当長_補正係数
                            If resultOutput = True Then txt = calc.TotalOutdoorUnitResult.CapaEstimationByLength(hd).ToString(ConvertFormat("0.00"))
                        Case BColKeys.着霜除霜_補正係数
                            ' The frost/defrost factor always appears on the heating line. On the
                            ' cooling line it appears only for the two water-source multi group
                            ' keys tested below.
                            If resultOutput = True Then
                                If hd = CoolHeatKeys.暖房 Then
                                    txt = calc.TotalOutdoorUnitResult.CapaEstimationByFrostDefrost(hd).ToString(ConvertFormat("0.00"))
                                ElseIf ts.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_B形水熱源2WAYマルチ Or ts.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_B形水熱源3WAYマルチ Then
                                    txt = calc.TotalOutdoorUnitResult.CapaEstimationByFrostDefrost(hd).ToString(ConvertFormat("0.00"))
                                End If
                            End If
                        Case BColKeys.補正能力_kW
                            If targetUnitFlg = True Then
                                txt = calc.OutdoorUnitCalcResult(ou.Key).EstimationCapa_kw(hd).ToString(ConvertFormat(_kw_format))
                            Else
                                txt = calc.TotalOutdoorUnitResult.EstimationCapa_kw(hd).ToString(ConvertFormat(_kw_format))
                            End If
                            align = TextAlignKeys.Right
                        Case BColKeys.補正能力_kcal_h
                            If targetUnitFlg = True Then
                                txt = calc.OutdoorUnitCalcResult(ou.Key).EstimationCapa_kcal(hd).ToString(ConvertFormat(_kcal_format))
                            Else
                                txt = calc.TotalOutdoorUnitResult.EstimationCapa_kcal(hd).ToString(ConvertFormat(_kcal_format))
                            End If
                            align = TextAlignKeys.Right
                        ' These columns get no text in this method. txt stays empty, so the
                        ' drawing step below skips them.
                        Case BColKeys.室内外補正能力比_補正係数
                        Case BColKeys.実能力_kW
                        Case BColKeys.実能力_kcal_h
                        Case BColKeys.実能力_kW_顕熱表示用_潜熱
                        Case BColKeys.実能力_kcal_h_顕熱表示用_潜熱
                        Case BColKeys.実能力_kW_顕熱表示用_顕熱
                        Case BColKeys.実能力_kcal_h_顕熱表示用_顕熱
                        Case BColKeys.電気ヒータ

                    End Select

                    ' Empty cells are not measured or drawn. This keeps blank columns from costing
                    ' a MeasureString call.
                    If txt.Length > 0 Then

                        ' The measured width is needed for centre and right alignment. Left
                        ' alignment ignores it.
                        _textSize = .MeasureString(txt, _normalFont)
                        Select Case align
                            Case TextAlignKeys.Left
                                ' Cooling text sits one top-space below _currentY. Heating text
                                ' sits one font height plus two top-spaces below it. For example,
                                ' with height 12 and space 2, the lines start at +2 and +16.
                                If hd = CoolHeatKeys.冷房 Then
                                    .DrawString(txt, _normalFont, Brushes.Black, _colsB(col).Left + _normalFontWidth / 2, _currentY + _normalFontTopSpace)
                                Else
                                    .DrawString(txt, _normalFont, Brushes.Black, _colsB(col).Left + _normalFontWidth / 2, _currentY + _normalFontHeight + _normalFontTopSpace * 2)
                                End If
                            Case TextAlignKeys.Center
                                If hd = CoolHeatKeys.冷房 Then
                                    .DrawString(txt, _normalFont, Brushes.Black, _colsB(col).Center - _textSize.Width / 2, _currentY + _normalFontTopSpace)
                                Else
                                    .DrawString(txt, _normalFont, Brushes.Black, _colsB(col).Center - _textSize.Width / 2, _currentY + _normalFontHeight + _normalFontTopSpace * 2)
                                End If
                            Case TextAlignKeys.Right
                                If hd = CoolHeatKeys.冷房 Then
                                    ' Right-aligned text ends half a character width inside the
                                    ' column's right edge, mirroring the half-width indent used
                                    ' for left alignment.
                                    .DrawString(txt, _normalFont, Brushes.Black, _colsB(col).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontTopSpace)
                                Else
                                    .DrawString(txt, _normalFont, Brushes.Black, _colsB(col).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontHeight + _normalFontTopSpace * 2)
                                End If
                        End Select
                    End If
                Next
            Next
#End Region

            '罫線
            .DrawLine(_linePen, _colsB(BColKeys.冷暖房).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsB(BColKeys.空気条件_補正係数).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
            ' Together with the rule just above, this draws the divider between the cooling and
            ' heating lines. The columns left out between the two rules carry only one value per
            ' unit, so they are not split. The divider runs from the cooling/heating column to the
            ' air-condition factor, and from the piping factor to the last column.
            .DrawLine(_linePen, _colsB(BColKeys.配管相当長_補正係数).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsB(BColKeys.電気ヒータ).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
            ' Advances the cursor by the full two-line block: two font heights plus two
            ' top-spaces. For example, with height 12 and space 2, the cursor moves 28.
            _currentY += (_normalFontHeight * 2 + _normalFontTopSpace * 2)
            ' Closes the unit's block with a rule across the whole table width, at the new cursor
            ' position.
            .DrawLine(_linePen, _colsB(BColKeys.番号_図番).Left, _currentY, _colsB(BColKeys.電気ヒータ).Right, _currentY)

        End With

    End Sub
    ''' <summary>
    ''' Draws six note lines from consecutive text resource offsets (91 to 96) below the table. It
    ''' leaves _currentY unchanged, so this block is normally drawn last.
    ''' </summary>
    Private Sub SetNotes_B(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim txt As String = ""
        With e.Graphics
            Dim x As Single
            Dim y As Single
            Dim oneChar As String = ""
            .MeasureString(oneChar, _normalFont)

            ' Notes 0 and 1 form a two-line block starting at the elevation column. Notes 2 to 5
            ' form a four-line block indented two character widths inside the kcal/h
            ' corrected-capacity column.
            For i As Integer = 0 To 5
                If i = 0 Then
                    txt = oneChar & _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 91)
                    ' Only the first note is measured. Every later line offset reuses this height,
                    ' so all six lines are spaced by the first note's height.
                    _textSize = .MeasureString(txt, _normalFont)

                    x = _colsB(BColKeys.配管相当長_高低差).Left
                    ' The offsets of 0.5, 1.5, 2.5 and 3.5 times the line height stack each block
                    ' downward from half a line below the cursor. Both blocks start on the same
                    ' baseline.
                    y = _currentY + _textSize.Height * 0.5
                ElseIf i = 1 Then
                    txt = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 92)
                    x = _colsB(BColKeys.配管相当長_高低差).Left
                    y = _currentY + _textSize.Height * 1.5
                ElseIf i = 2 Then
                    txt = oneChar & _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 93)
                    x = _colsB(BColKeys.補正能力_kcal_h).Left + _normalFontWidth * 2
                    y = _currentY + _textSize.Height * 0.5
                ElseIf i = 3 Then
                    txt = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 94)
                    x = _colsB(BColKeys.補正能力_kcal_h).Left + _normalFontWidth * 2
                    y = _currentY + _textSize.Height * 1.5
                ElseIf i = 4 Then
                    txt = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 95)
                    x = _colsB(BColKeys.補正能力_kcal_h).Left + _normalFontWidth * 2
                    y = _currentY + _textSize.Height * 2.5
                ElseIf i = 5 Then
                    txt = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 96)
                    x = _colsB(BColKeys.補正能力_kcal_h).Left + _normalFontWidth * 2
                    y = _currentY + _textSize.Height * 3.5
                End If
                ' Each note is drawn at its computed point with no alignment adjustment, so the
                ' text runs rightward from x.
                .DrawString(txt, _normalFont, Brushes.Black, x, y)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Returns True when a B-type column should be printed. In normal mode it drops the six
    ''' sensible/latent split columns. In sensible/latent display mode it drops the five plain
    ''' rated, corrected and actual capacity columns, so exactly one variant of each is shown.
    ''' </summary>
    Private Function exclusionCheck_BColKeys(ByVal col As BColKeys) As Boolean
        Dim fl As Boolean = True
        ' Any column not named in the active branch keeps the default of True and is printed.
        If _root.ActiveDocument.Properties.SHDisplayMode = False Then
            If col = BColKeys.定格能力_顕熱表示用_潜熱 _
            Or col = BColKeys.定格能力_顕熱表示用_顕熱 _
            Or col = BColKeys.実能力_kW_顕熱表示用_潜熱 _
            Or col = BColKeys.実能力_kW_顕熱表示用_顕熱 _
            Or col = BColKeys.実能力_kcal_h_顕熱表示用_潜熱 _
            Or col = BColKeys.実能力_kcal_h_顕熱表示用_顕熱 Then
                fl = False
            End If
        Else
            If col = BColKeys.定格能力 _
            Or col = BColKeys.補正能力_kW _
            Or col = BColKeys.補正能力_kcal_h _
            Or col = BColKeys.実能力_kW _
             Or col = BColKeys.実能力_kcal_h Then
                fl = False
            End If
        End If
        Return fl
    End Function

#End Region

#Region " Ｃタイプヘッダー項目 "

    ''' <summary>
    ''' Draws the C-type page heading and the column-header box, then leaves _currentY at the first
    ''' data row. _currentTableTopLine records where the header box starts, and the outer rectangle
    ''' drawn here spans from there to the new cursor.
    ''' </summary>
    Private Sub SetActualCapacityOfIndoorAndOutdoorUnitsTitle_C(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim txt As String = ""
        With e.Graphics

            txt = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 1)
            _textSize = .MeasureString(txt, _titleFont)
            ' The title is centred horizontally in the drawing area at its top edge.
            .DrawString(txt, _titleFont, Brushes.Black, _drawArea.Left + _drawArea.Width * 0.5 - _textSize.Width * 0.5, _drawArea.Top)
            txt = _root.TextManager.GetFormattedText(TextResourceKeys.用紙右上_案件名とページ番号, _root.ActiveDocument.Properties.SubjectName, _pageHeader & _pageNumber.ToString)
            _textSize = .MeasureString(txt, _normalFont)
            ' The subject and page caption is right-aligned. It is shifted down by the title font
            ' height minus the normal font height, so its bottom lines up with the bottom of the
            ' title line.
            .DrawString(txt, _normalFont, Brushes.Black, _drawArea.Right - _textSize.Width, _drawArea.Top + _titleFont.Height - _normalFontHeight)
            _currentY = _drawArea.Top + _titleFont.Height + _normalFontTopSpace
            _currentTableTopLine = _currentY

            Dim values As New ArrayList
            Dim head As String
            Dim span As Integer = 1
            ' The header area is four normal text lines plus one top-space tall. The final cursor
            ' advance is derived from this value.
            Dim titleHeight As Single = _normalFontHeight * 4 + _normalFontTopSpace

            ' Each header column builds a list of label lines plus a span code. Codes 1, 4 and 5
            ' pick a vertical start for a simple stacked label. Any other code (2 or 3 here) means
            ' the column belongs to a group, with group labels in entries 0 and 1 and the column's
            ' own label from entry 2 on.
            For col As CColKeys = CColKeys.系統名 To CColKeys.実能力_kW_顕熱表示用_顕熱
                If exclusionCheck_CColKeys(col) = False Then Continue For
                span = 1
                values.Clear()
                Select Case col
                    Case CColKeys.系統名
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 2))
                        span = 4
                    Case CColKeys.番号_図番
                        ' The first line is added only when its resource text is non-empty. This
                        ' lets the drawing-number header show one or two lines.
                        txt = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 3) '折込・室外機図番
                        If txt.Length > 0 Then
                            values.Add(txt)
                        End If
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 4))
                        span = 4
                    Case CColKeys.室名_品番
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 9))
                        span = 4
                    Case CColKeys.定格能力
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 6))
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 7))
                        span = 5
                    Case CColKeys.定格能力_顕熱表示用_潜熱
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 6))
                        ' An empty entry keeps the group-label slots at two, so the column's own
                        ' label stays at index 2 as the grouped layout expects.
                        values.Add("")
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 41) & _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 43))
                        span = 2
                    Case CColKeys.定格能力_顕熱表示用_顕熱
                        ' Both group slots are empty here, so only the lower label is printed. The
                        ' group label comes from the first column of the group, which draws it
                        ' across the whole span.
                        values.Add("")
                        values.Add("")
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 42) & _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 43))
                        span = 2
                    ' Columns that leave span at 1 print three stacked lines starting just below
                    ' the header top.
                    Case CColKeys.室内外接続容量比
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 8))
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 9))
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 10))
                    Case CColKeys.空気条件_温湿度
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 11))
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 12))
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 13))
                        span = 2
                    Case CColKeys.空気条件_補正係数
                        values.Add("")
                        values.Add("")
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 14))
                        span = 2
                    Case CColKeys.補正能力_kW
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 15))
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 16))
                        span = 5
                    Case CColKeys.配管相当長_高低差
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 17))
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 18))
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 19))
                        span = 3
                    Case CColKeys.配管相当長_相当長
                        values.Add("")
                        values.Add("")
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 20))
                        span = 3
                    Case CColKeys.配管相当長_補正係数
                        values.Add("")
                        values.Add("")
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 21))
                        span = 3
                    Case CColKeys.室内機配分比率
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 22))
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 23))
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 24))
                    Case CColKeys.室内機補正能力
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 25))
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 26))
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 27))
                    Case CColKeys.実能力_kW
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 28))
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 29))
                        span = 5
                    Case CColKeys.実能力_kW_顕熱表示用_潜熱
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 28))
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 29))
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 41) & _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 43))
                        span = 2
                    Case CColKeys.実能力_kW_顕熱表示用_顕熱
                        values.Add("")
                        values.Add("")
                        values.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 42) & _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 43))
                        span = 2
                End Select

                If span = 1 Then
                    Dim y As Single = _currentY + _normalFontTopSpace * 1.5
                    For Each head In values
                        _textSize = .MeasureString(head, _normalFont)
                        .DrawString(head, _normalFont, Brushes.Black, _colsC(col).Center - _textSize.Width / 2, y)
                        y += _normalFontHeight
                    Next
                ElseIf span = 4 Then
                    ' Span 4 starts one line lower than span 1, which moves short labels toward
                    ' the middle of the four-line header.
                    Dim y As Single = _currentY + _normalFontHeight + _normalFontTopSpace * 1.5
                    For Each head In values
                        _textSize = .MeasureString(head, _normalFont)
                        .DrawString(head, _normalFont, Brushes.Black, _colsC(col).Center - _textSize.Width / 2, y)
                        y += _normalFontHeight
                    Next
                ElseIf span = 5 Then
                    ' Span 5 starts at 0.8 of a line, between the starts used for spans 1 and 4.
                    Dim y As Single = _currentY + _normalFontHeight * 0.8
                    For Each head In values
                        _textSize = .MeasureString(head, _normalFont)
                        .DrawString(head, _normalFont, Brushes.Black, _colsC(col).Center - _textSize.Width / 2, y)
                        y += _normalFontHeight
                    Next
                Else
                    '上の場合
                    Dim y As Single = _currentY + _normalFontTopSpace
                    Dim cellh As Single = _normalFontHeight
                    Dim cellh_a As Single = _normalFontTopSpace
                    Dim textCount As Integer = 0
                    ' Counts the non-empty group-label slots. The grouped branch reads entries 0
                    ' and 1 without a bounds check, so every case with span 2 or 3 must add at
                    ' least two entries.
                    For jj As Integer = 0 To 1
                        If values(jj).ToString.Length > 0 Then
                            textCount += 1
                        End If
                    Next
                    ' Centres the group-label lines around one line plus one top-space below the
                    ' cursor. For example, with height 12 and space 2, two lines start at +2 and
                    ' one line starts at +8.
                    y = _currentY + _normalFontHeight + _normalFontTopSpace - _normalFontHeight * textCount / 2
                    For li As Integer = 0 To textCount - 1

                        If values(li).ToString.Length > 0 Then
                            Dim leftOset As Single = 0
                            ' Half-widths of the span columns starting at col are added together,
                            ' which gives the midpoint of their combined width. For example,
                            ' widths 40 and 60 give an offset of 50. This sum runs only when a
                            ' group label exists, so trailing group members with empty slots never
                            ' index past the group.
                            For i As Integer = 0 To span - 1
                                leftOset += _colsC(CType(col + i, CColKeys)).Width / 2
                            Next

                            _textSize = .MeasureString(values(li).ToString, _normalFont)
                            .DrawString(values(li).ToString, _normalFont, Brushes.Black, _colsC(col).Left + leftOset - _textSize.Width / 2, y)
                            y += _normalFontHeight
                        End If
                    Next
                    '下の場合
                    y = _currentY + _normalFontHeight * 2 + _normalFontTopSpace * 2.5
                    For li As Integer = 2 To values.Count - 1
                        Dim buf As String = values(li).ToString
                        _textSize = .MeasureString(buf, _normalFont)
                        .DrawString(buf, _normalFont, Brushes.Black, _colsC(col).Center - _textSize.Width / 2, y)
                        y += _normalFontHeight
                    Next

                End If
            Next

            '罫線
            .DrawLine(_linePen, _colsC(CColKeys.空気条件_温湿度).Left, _currentY + _normalFontHeight * 2 + _normalFontTopSpace * 1.5F, _colsC(CColKeys.空気条件_補正係数).Right, _currentY + _normalFontHeight * 2 + _normalFontTopSpace * 1.5F)
            ' Together with the rule above, this draws the divider under the air-condition and
            ' piping group labels. Both rules sit at two lines plus 1.5 top-spaces, between the
            ' group labels and the lower labels.
            .DrawLine(_linePen, _colsC(CColKeys.配管相当長_高低差).Left, _currentY + _normalFontHeight * 2 + _normalFontTopSpace * 1.5F, _colsC(CColKeys.配管相当長_補正係数).Right, _currentY + _normalFontHeight * 2 + _normalFontTopSpace * 1.5F)
            '顕熱表示ラインほか
            If _root.ActiveDocument.Properties.SHDisplayMode = True Then
                ' The sensible/latent split groups exist only in that display mode, so their
                ' dividers are drawn only then.
                .DrawLine(_linePen, _colsC(CColKeys.定格能力_顕熱表示用_潜熱).Left, _currentY + _normalFontHeight * 2 + _normalFontTopSpace * 1.5F, _colsC(CColKeys.定格能力_顕熱表示用_顕熱).Right, _currentY + _normalFontHeight * 2 + _normalFontTopSpace * 1.5F)
                .DrawLine(_linePen, _colsC(CColKeys.実能力_kW_顕熱表示用_潜熱).Left, _currentY + _normalFontHeight * 2 + _normalFontTopSpace * 1.5F, _colsC(CColKeys.実能力_kW_顕熱表示用_顕熱).Right, _currentY + _normalFontHeight * 2 + _normalFontTopSpace * 1.5F)
            End If

            ' This works out to three font heights plus three top-spaces below the header top. For
            ' example, with height 12 and space 2, the cursor moves 42.
            _currentY += titleHeight - _normalFontHeight + _normalFontTopSpace * 2

            ' Frames the whole header across the full drawing width, from the recorded table top
            ' to the new cursor.
            .DrawRectangle(_linePen, _drawArea.Left, _currentTableTopLine, _drawArea.Width, _currentY - _currentTableTopLine)

        End With

    End Sub

#End Region

End Class
End Namespace
