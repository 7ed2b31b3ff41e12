' Prints part of a capacity calculation table on a page: the header block of the E layout, and one
' outdoor-unit row of the D layout. The row routine fills every included column twice, with the 冷房
' values on the upper line and the 暖房 values on the lower line. Depending on whether a per-unit
' result exists, each figure comes from that result, from the unit master, or from the system
' total. Both routines share the class fields _currentY, _textSize, the fonts and the column
' tables _colsD/_colsE, and each one moves _currentY down past what it drew. The header routine
' also records _currentTableTopLine for the outer frame, and SHDisplayMode decides which column
' set is printed and how far the rules reach.
Option Explicit On

Imports System.Drawing
Imports PPGDS.Kernel.PpgGlobalModule
Imports Lorvolin.DocumentObjects
Imports O19 = Belnedex.CadDrawing.O19_12




Namespace PrintObjects

    ''' <summary>
    ''' クライアント計算書印刷クラス
    ''' </summary>
    ''' <remarks></remarks>
    Partial Class PrintCalculationTable
        Inherits PrintDocumentBase





        ''' <summary>
        ''' Outレイアウトの（CalculationActualCapacity）データを印字する
        ''' </summary>
        ''' <param name="e"></param>
        ''' <param name="calc">能力計算結果</param>
        ''' <param name="ts"></param>
        ''' <param name="ou"></param>
        ''' <param name="resultOutput"></param>
        ''' <param name="setModelFlg"></param>
        ''' <remarks></remarks>
        Private Sub SetOutdoorUnit_能力計算DLL(ByVal e As System.Drawing.Printing.PrintPageEventArgs,
                                          ByVal calc As CalculationActualCapacity,
                                          ByVal ts As TubingSystem, ByVal ou As OutdoorUnit, ByVal resultOutput As Boolean, ByVal setModelFlg As Boolean, Optional setOuFlg As Boolean = False)

            ' Reused for every cell; each pass of the inner loop resets it before filling it in.
            Dim _text As String = ""
            Dim _alignment As TextAlignKeys = TextAlignKeys.Center

            ' These stay 0 unless the master's division has SetFlg set. Code reads them only
            ' when SetFlg is set.
            Dim _smallTermRatedCapacity As Decimal = 0
            Dim _largeTermRatedCapacity As Decimal = 0

            ' When the division has SetFlg set, both ratings come from the unit master: the 50 Hz
            ' values if the document cycle is Hz50, otherwise the 60 Hz values. The Cool value
            ' serves the 冷房 line and the Hot value the 暖房 line.
            If ou.Master.Division.SetFlg Then
                _smallTermRatedCapacity = If(ts.Document.Properties.Cycle = CycleKeys.Hz50, ou.Master.Cool50Hz, ou.Master.Cool60Hz)
                _largeTermRatedCapacity = If(ts.Document.Properties.Cycle = CycleKeys.Hz50, ou.Master.Hot50Hz, ou.Master.Hot60Hz)
            End If

            With e.Graphics
                ' Checked once per row. When the calculation holds a result keyed by this unit,
                ' the rated and corrected capacities use that per-unit result. Otherwise they fall
                ' back to the master values or the system total.
                Dim OU_Calc_flg As Boolean = calc.OutdoorUnitCalcResults.ContainsKey(ou.Key)

                ' Walks every DColKeys value in declaration order and skips the columns that
                ' exclusionCheck_DColKeys rejects. Each remaining column is visited once per
                ' CoolHeatKeys value, so one cell is produced for each line of the two-line row.
                For Each _colkey As DColKeys In [Enum].GetValues(GetType(DColKeys))
                    If exclusionCheck_DColKeys(_colkey) Then
                        For Each _coolheatkey As CoolHeatKeys In [Enum].GetValues(GetType(CoolHeatKeys))
                            ' In 海外版 mode with a cool-only division, the 暖房 cell is left unprinted
                            ' for the columns whose enum value lies from 2 to 4.
                            If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso _colkey >= 2 AndAlso _colkey <= 4 AndAlso ts.OutdoorUnitDivision.CoolOnly AndAlso _coolheatkey = CoolHeatKeys.暖房 Then
                                Continue For
                            End If

                            ' Alignment and text are reset for each cell so that a case that sets
                            ' nothing does not carry over the previous cell's value.
                            _alignment = TextAlignKeys.Center
                            _text = ""

                            Dim _fw1 As String = ""
                            Dim _fw2 As String = ""
                            ' One-decimal format for rated capacities and two-decimal format for
                            ' corrected capacity.
                            _fw1 = "0.0"
                            _fw2 = "0.00"

                            Select Case _colkey
                                Case DColKeys.番号_図番
                                    If _coolheatkey = CoolHeatKeys.冷房 Then
                                        _text = ou.DrawingNumber
                                        _alignment = TextAlignKeys.Left
                                    End If
                                Case DColKeys.品番_室名

                                    If _coolheatkey = CoolHeatKeys.暖房 Then
                                        ' When setOuFlg is set, the model name gets a two-space
                                        ' prefix so it appears indented under its set.
                                        _text = If(setOuFlg, "  " & ou.Master.ModelName, ou.Master.ModelName)
                                        _alignment = TextAlignKeys.Left
                                    End If

                                Case DColKeys.冷暖房
                                    ' The label comes from the text resources, using the 冷房 key
                                    ' for the upper line and the 暖房 key for the lower line.
                                    _text = _root.TextManager.GetText(If(_coolheatkey = CoolHeatKeys.冷房, TextResourceKeys.冷房, TextResourceKeys.暖房))
                                Case DColKeys.定格能力
                                    ' Source priority is the per-unit result first, then the
                                    ' master values when SetFlg is set, then the system total. For
                                    ' example, with no per-unit result, SetFlg set and a Hz50
                                    ' cycle, the 冷房 cell shows Cool50Hz, such as 28 printed as
                                    ' 28.0.
                                    If OU_Calc_flg = True Then
                                        _text = calc.OutdoorUnitCalcResult(ou.Key).RatedCapacity(_coolheatkey).ToString(_fw1.ConvertFormat())
                                    Else
                                        If ou.Master.Division.SetFlg Then
                                            _text = If(_coolheatkey = CoolHeatKeys.冷房, _smallTermRatedCapacity, _largeTermRatedCapacity).ToString(_fw1.ConvertFormat())
                                        Else
                                            _text = calc.TotalOutdoorUnitResult.RatedCapacity(_coolheatkey).ToString(_fw1.ConvertFormat())
                                        End If
                                    End If

                                    _alignment = TextAlignKeys.Right
                                Case DColKeys.定格能力_顕熱表示用_潜熱
                                    ' The latent column in SH display mode uses the same value and
                                    ' source priority as 定格能力. The sensible column that follows
                                    ' always prints "-".
                                    If OU_Calc_flg = True Then
                                        _text = calc.OutdoorUnitCalcResult(ou.Key).RatedCapacity(_coolheatkey).ToString(_fw1.ConvertFormat())
                                    Else
                                        If ou.Master.Division.SetFlg Then
                                            _text = If(_coolheatkey = CoolHeatKeys.冷房, _smallTermRatedCapacity, _largeTermRatedCapacity).ToString(_fw1.ConvertFormat())
                                        Else
                                            _text = calc.TotalOutdoorUnitResult.RatedCapacity(_coolheatkey).ToString(_fw1.ConvertFormat())
                                        End If
                                    End If

                                    _alignment = TextAlignKeys.Right
                                Case DColKeys.定格能力_顕熱表示用_顕熱
                                    _text = "-"
                                    _alignment = TextAlignKeys.Center
                                Case DColKeys.空気条件_温度
                                    ' With the non-short-circuit operators this reduces to
                                    ' printing unless setModelFlg is True and resultOutput is
                                    ' False. The same gate is repeated for the later result
                                    ' columns.
                                    If setModelFlg = False Or (setModelFlg = True And resultOutput = True) Then
                                        ' Dry-bulb temperature, summer for 冷房 and winter for 暖房,
                                        ' in one decimal, followed by the degree text and a
                                        ' trailing space.
                                        _text = If(_coolheatkey = CoolHeatKeys.冷房, ts.Temperature.DB.Summer, ts.Temperature.DB.Winter).ToString("0.0".ConvertFormat)
                                        _text &= _root.TextManager.GetText(TextResourceKeys.度) & " "
                                    End If
                                Case DColKeys.空気条件_湿度
                                    If setModelFlg = False Or (setModelFlg = True And resultOutput = True) Then
                                        ' Relative humidity, summer or winter, shown as a whole
                                        ' number followed by the percent text.
                                        _text = If(_coolheatkey = CoolHeatKeys.冷房, ts.Temperature.RH.Summer, ts.Temperature.RH.Winter).ToString("0".ConvertFormat)
                                        _text &= _root.TextManager.GetText(TextResourceKeys.Percent)
                                    End If
                                Case DColKeys.空気条件_補正係数
                                    ' This coefficient is gated on resultOutput alone, so it is
                                    ' hidden whenever no result output is requested, whatever
                                    ' setModelFlg is.
                                    If resultOutput = True Then
                                        _text = calc.TotalOutdoorUnitResult.CapaEstimationByTemp(_coolheatkey).ToString("0.00".ConvertFormat())
                                    End If
                                Case DColKeys.補正能力
                                    If setModelFlg = False Or (setModelFlg = True And resultOutput = True) Then
                                        ' The corrected capacity is the rated capacity times the
                                        ' temperature coefficient, which is held as a percentage,
                                        ' divided by 100. For example, 28.0 × 95 / 100 prints as
                                        ' 26.60. The rated source follows the same priority as the
                                        ' 定格能力 column.
                                        If OU_Calc_flg = True Then
                                            _text = (calc.OutdoorUnitCalcResult(ou.Key).RatedCapacity(_coolheatkey) * calc.TotalOutdoorUnitResult.CapaEstimationByTemp(_coolheatkey) / 100D).ToString(_fw2.ConvertFormat())
                                        Else
                                            ' Uses the master-based values set above when SetFlg
                                            ' is set, otherwise the total outdoor unit result.
                                            _text = ((If(ou.Master.Division.SetFlg, If(_coolheatkey = CoolHeatKeys.冷房, _smallTermRatedCapacity, _largeTermRatedCapacity), calc.TotalOutdoorUnitResult.RatedCapacity(_coolheatkey)) * calc.TotalOutdoorUnitResult.CapaEstimationByTemp(_coolheatkey)) / 100D).ToString(_fw2.ConvertFormat())
                                        End If
                                        _alignment = TextAlignKeys.Right
                                    End If
                                Case DColKeys.配管相当長_高低差
                                    If setModelFlg = False Or (setModelFlg = True And resultOutput = True) Then
                                        ' Elevation is one value per system, so it appears only on
                                        ' the 冷房 line and the 暖房 cell stays blank.
                                        If _coolheatkey = CoolHeatKeys.冷房 Then
                                            _text = calc.SystemCalcResult.Elevation.ToString("0.0".ConvertFormat())
                                        End If
                                    End If
                                Case DColKeys.配管相当長_相当長
                                    If setModelFlg = False Or (setModelFlg = True And resultOutput = True) Then
                                        If _coolheatkey = CoolHeatKeys.冷房 Then
                                            ' The equivalent length is read through the 冷房 index
                                            ' and, like elevation, printed only on the upper line.
                                            _text = calc.SystemCalcResult(CoolHeatKeys.冷房).ToString("0.0".ConvertFormat())
                                        End If
                                    End If

                                Case DColKeys.配管相当長_補正係数
                                    If setModelFlg = False Or (setModelFlg = True And resultOutput = True) Then
                                        ' The length coefficient is printed on both lines, each
                                        ' taken from its own 冷房 or 暖房 entry.
                                        _text = calc.TotalOutdoorUnitResult.CapaEstimationByLength(_coolheatkey).ToString("0.00".ConvertFormat())
                                    End If

                                Case DColKeys.着霜除霜_補正係数
                                    If setModelFlg = False Or (setModelFlg = True And resultOutput = True) Then
                                        ' The frost/defrost coefficient applies only to the 暖房
                                        ' line.
                                        If _coolheatkey = CoolHeatKeys.暖房 Then
                                            _text = calc.TotalOutdoorUnitResult.CapaEstimationByFrostDefrost(_coolheatkey).ToString("0.00".ConvertFormat())
                                        End If
                                    End If

                                Case DColKeys.実能力_kW
                                    If setModelFlg = False Or (setModelFlg = True And resultOutput = True) Then
                                    End If
                                    ' Right alignment is set, but no text is assigned here, so the
                                    ' empty-text check below means nothing is drawn for this
                                    ' column.
                                    _alignment = TextAlignKeys.Right
                                Case DColKeys.実能力_kcal_h
                                    If setModelFlg = False Or (setModelFlg = True And resultOutput = True) Then
                                        _alignment = TextAlignKeys.Right
                                    End If
                                Case DColKeys.実能力_kW_顕熱表示用_潜熱
                                    If setModelFlg = False Or (setModelFlg = True And resultOutput = True) Then
                                    End If
                                    _alignment = TextAlignKeys.Right
                                Case DColKeys.実能力_kcal_h_顕熱表示用_潜熱
                                    If setModelFlg = False Or (setModelFlg = True And resultOutput = True) Then
                                        _alignment = TextAlignKeys.Right
                                    End If
                                Case DColKeys.実能力_kW_顕熱表示用_顕熱
                                    If setModelFlg = False Or (setModelFlg = True And resultOutput = True) Then
                                    End If
                                    _alignment = TextAlignKeys.Right
                                Case DColKeys.実能力_kcal_h_顕熱表示用_顕熱
                                    If setModelFlg = False Or (setModelFlg = True And resultOutput = True) Then
                                        _alignment = TextAlignKeys.Right
                                    End If
                            End Select

                            ' When the system's actual capacity is cancelled, every coefficient
                            ' and actual-capacity cell is blanked. The blanking uses ranges of
                            ' enum values, so those DColKeys members must stay contiguous in
                            ' declaration order for it to cover exactly those columns.
                            If ts.IsCancelActualCapacity = True Then
                                If _colkey >= DColKeys.空気条件_補正係数 AndAlso _colkey <= DColKeys.着霜除霜_補正係数 Then
                                    _text = ""
                                ElseIf _colkey >= DColKeys.実能力_kW AndAlso _colkey <= DColKeys.実能力_kcal_h_顕熱表示用_顕熱 Then
                                    _text = ""
                                End If
                            End If

                            ' Empty cells are skipped. The measured size is kept in the shared
                            ' _textSize field for the centre and right offsets.
                            If _text.Length > 0 Then
                                _textSize = .MeasureString(_text, _normalFont)
                                Select Case _alignment
                                    Case TextAlignKeys.Left
                                        If _coolheatkey = CoolHeatKeys.冷房 Then
                                            ' The 冷房 text sits at _currentY plus the top space.
                                            ' The 暖房 text sits one font height and one more top
                                            ' space lower. Left-aligned text is inset half a
                                            ' character width from the column's left edge.
                                            .DrawString(_text, _normalFont, Brushes.Black, _colsD(_colkey).Left + _normalFontWidth / 2.0F, _currentY + _normalFontTopSpace)
                                        Else
                                            .DrawString(_text, _normalFont, Brushes.Black, _colsD(_colkey).Left + _normalFontWidth / 2.0F, _currentY + _normalFontHeight + _normalFontTopSpace * 2.0F)
                                        End If
                                    Case TextAlignKeys.Center
                                        If _coolheatkey = CoolHeatKeys.冷房 Then
                                            ' Centred text is drawn at the column centre minus
                                            ' half the measured width.
                                            .DrawString(_text, _normalFont, Brushes.Black, _colsD(_colkey).Center - _textSize.Width / 2.0F, _currentY + _normalFontTopSpace)
                                        Else
                                            .DrawString(_text, _normalFont, Brushes.Black, _colsD(_colkey).Center - _textSize.Width / 2.0F, _currentY + _normalFontHeight + _normalFontTopSpace * 2.0F)
                                        End If
                                    Case TextAlignKeys.Right
                                        If _coolheatkey = CoolHeatKeys.冷房 Then
                                            ' Right-aligned text ends half a character width
                                            ' inside the column's right edge.
                                            .DrawString(_text, _normalFont, Brushes.Black, _colsD(_colkey).Right - _textSize.Width - _normalFontWidth / 2.0F, _currentY + _normalFontTopSpace)
                                        Else
                                            .DrawString(_text, _normalFont, Brushes.Black, _colsD(_colkey).Right - _textSize.Width - _normalFontWidth / 2.0F, _currentY + _normalFontHeight + _normalFontTopSpace * 2.0F)
                                        End If
                                End Select
                            End If
                        Next
                    End If
                Next

                ' Thin rule between the 冷房 and 暖房 lines, drawn across the rating columns and
                ' across the coefficient and actual-capacity columns. The right end reaches the
                ' last sensible column in SH display mode and the kcal/h column otherwise.
                .DrawLine(_linePen, _colsD(DColKeys.冷暖房).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsD(DColKeys.補正能力).Right, _currentY + _normalFontHeight + _normalFontTopSpace)

                If _root.ActiveDocument.Properties.SHDisplayMode = True Then
                    .DrawLine(_linePen, _colsD(DColKeys.配管相当長_補正係数).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsD(DColKeys.実能力_kcal_h_顕熱表示用_顕熱).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                Else
                    .DrawLine(_linePen, _colsD(DColKeys.配管相当長_補正係数).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsD(DColKeys.実能力_kcal_h).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                End If


                ' Moves past the two text lines and both top spaces. For example, with a font
                ' height of 12 and a top space of 2 the row is 28 high, so the next row starts
                ' directly below.
                _currentY += _normalFontHeight * 2.0F + _normalFontTopSpace * 2.0F

                If _root.ActiveDocument.Properties.SHDisplayMode = True Then
                    ' Closing rule under the whole row, from the first column to the last printed
                    ' column for the current display mode.
                    .DrawLine(_linePen, _colsD(DColKeys.番号_図番).Left, _currentY, _colsD(DColKeys.実能力_kcal_h_顕熱表示用_顕熱).Right, _currentY)
                Else
                    .DrawLine(_linePen, _colsD(DColKeys.番号_図番).Left, _currentY, _colsD(DColKeys.実能力_kcal_h).Right, _currentY)
                End If
            End With
        End Sub

        ''' <summary>
        ''' Returns True when a D-layout column should be printed. Without SHDisplayMode the six
        ''' 顕熱表示用 columns are dropped. With it, the four combined columns 定格能力, 補正能力, 実能力_kW and
        ''' 実能力_kcal_h are dropped in their place. Every other column is printed in both modes.
        ''' </summary>
        Private Function exclusionCheck_DColKeys(ByVal col As DColKeys) As Boolean
            exclusionCheck_DColKeys = True
            If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                If col = DColKeys.定格能力_顕熱表示用_潜熱 OrElse col = DColKeys.定格能力_顕熱表示用_顕熱 OrElse
                  col = DColKeys.実能力_kW_顕熱表示用_潜熱 OrElse col = DColKeys.実能力_kcal_h_顕熱表示用_潜熱 OrElse
                  col = DColKeys.実能力_kW_顕熱表示用_顕熱 OrElse col = DColKeys.実能力_kcal_h_顕熱表示用_顕熱 Then
                    Return False
                End If
            Else
                Select Case col
                    Case DColKeys.定格能力, DColKeys.補正能力, DColKeys.実能力_kW, DColKeys.実能力_kcal_h
                        Return False
                End Select
            End If
        End Function

        ''' <summary>
        ''' タイトル行を作成
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub SetActualCapacityOfIndoorAndOutdoorUnitsTitle_E(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
            ' Draws the title, the page caption and the two-band header of the E-layout table,
            ' then moves _currentY below it so rows can follow.
            Dim _text As String = ""
            With e.Graphics

                ' The title is centred horizontally at the top of the drawing area.
                _text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 1)
                _textSize = .MeasureString(_text, _titleFont)
                .DrawString(_text, _titleFont, Brushes.Black, _drawArea.Left + _drawArea.Width * 0.5F - _textSize.Width * 0.5F, _drawArea.Top)

                ' The caption is built from the subject name and the page header followed by the
                ' page number. It is right-aligned, and its bottom is lined up with the bottom of
                ' the title line.
                _text = _root.TextManager.GetFormattedText(CType(51239, TextResourceKeys), _root.ActiveDocument.Properties.SubjectName, _pageHeader & _pageNumber.ToString())
                _textSize = .MeasureString(_text, _normalFont)
                .DrawString(_text, _normalFont, Brushes.Black, _drawArea.Right - _textSize.Width, _drawArea.Top + _titleFont.Height - _normalFontHeight)

                ' The table starts just under the title. Its top is saved so that the outer frame
                ' drawn at the end spans from here.
                _currentY = _drawArea.Top + _titleFont.Height + _normalFontTopSpace
                _currentTableTopLine = _currentY

                Dim _headers As New ArrayList()
                Dim _colspan As Integer = 1
                ' The header height is four text lines plus one top space, and part of it is used
                ' to advance _currentY at the end.
                Dim _rowspan As Single = _normalFontHeight * 4 + _normalFontTopSpace

                ' Columns for which exclusionCheck_EColKeys returns False are skipped. For the
                ' rest, _headers collects the label lines and _colspan picks the layout. Values 1,
                ' 4 and 5 stack the labels in the column at different starting heights. Values 2
                ' and 3 mark a group whose upper label is centred across that many adjacent
                ' columns.
                For Each _key As EColKeys In [Enum].GetValues(GetType(EColKeys))
                    If exclusionCheck_EColKeys(_key) Then
                        _colspan = 1
                        _headers.Clear()
                        Select Case _key
                            Case EColKeys.系統名
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 2))
                                _colspan = 4
                            Case EColKeys.番号_図番
                                _text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 3)
                                ' The optional first label line is added only when its resource
                                ' text is not empty, so this column stacks either one or two
                                ' lines.
                                If _text.Length > 0 Then _headers.Add(_text)
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 4))

                                _colspan = 4
                            Case EColKeys.室名_品番
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新, TestResourceOffsetKeys.Base, 9))
                                _colspan = 4
                            Case EColKeys.定格能力
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 6))
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 7))
                                _colspan = 5
                            Case EColKeys.定格能力_顕熱表示用_潜熱
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 6))
                                ' Group members list their group labels first and blank entries
                                ' after them. Entries from index 2 onwards are the column's own
                                ' label for the lower band. Later members of the same group give
                                ' blanks for the first two entries, so only the first column draws
                                ' the shared label.
                                _headers.Add("")
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 41) & _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 43))
                                _colspan = 2
                            Case EColKeys.定格能力_顕熱表示用_顕熱
                                _headers.Add("")
                                _headers.Add("")
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 42) & _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 43))
                                _colspan = 2
                            Case EColKeys.室内外接続容量比
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 8))
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 9))
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 10))
                            Case EColKeys.空気条件_温湿度
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 11))
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 12))
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 13))
                                _colspan = 2
                            Case EColKeys.空気条件_補正係数
                                _headers.Add("")
                                _headers.Add("")
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 14))
                                _colspan = 2
                            Case EColKeys.補正能力_kW
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 15))
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 16))
                                _colspan = 5
                            Case EColKeys.着霜除霜_補正係数
                                ' These labels are literal strings chosen by application mode. In
                                ' any other mode the list stays empty and the column header is
                                ' left blank.
                                Select Case _root.ApplicationMode
                                    Case Root.ApplicationModeKeys.国内
                                        _headers.Add("着霜・除霜")
                                        _headers.Add("による")
                                        _headers.Add("補正係数")
                                    Case Root.ApplicationModeKeys.海外版
                                        _headers.Add("Capa. Estimation")
                                        _headers.Add("Coef. by")
                                        _headers.Add("Frost/Defrost(%)")
                                End Select
                                _colspan = 5

                            Case EColKeys.配管相当長_高低差
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 17))
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 18))
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 19))
                                _colspan = 3
                            Case EColKeys.配管相当長_相当長
                                _headers.Add("")
                                _headers.Add("")
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 20))
                                _colspan = 3
                            Case EColKeys.配管相当長_補正係数
                                _headers.Add("")
                                _headers.Add("")
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 21))
                                _colspan = 3
                            Case EColKeys.室内機配分比率
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 22))
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 23))
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 24))
                            Case EColKeys.室内機補正能力
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 25))
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 26))
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 27))
                            Case EColKeys.実能力_kW
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 28))
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 29))
                                _colspan = 5
                            Case EColKeys.実能力_kW_顕熱表示用_潜熱
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 28))
                                _headers.Add("")
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 41) & _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 43))
                                _colspan = 2
                            Case EColKeys.実能力_kW_顕熱表示用_顕熱
                                _headers.Add("")
                                _headers.Add("")
                                _headers.Add(_root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 42) & _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 43))
                                _colspan = 2
                        End Select

                        If _colspan = 1 Then
                            ' Single-span columns stack their lines from one and a half top spaces
                            ' below the table top, one font height per line.
                            Dim _t As Single = _currentY + _normalFontTopSpace * 1.5F

                            For Each _header As String In _headers
                                _textSize = .MeasureString(_header, _normalFont)
                                .DrawString(_header, _normalFont, Brushes.Black, _colsE(_key).Center - _textSize.Width / 2.0F, _t)
                                _t += _normalFontHeight
                            Next
                        ElseIf _colspan = 4 Then
                            ' Span-4 columns start one font height lower than span-1 columns.
                            Dim _t As Single = _currentY + _normalFontHeight + _normalFontTopSpace * 1.5F

                            For Each _header As String In _headers
                                _textSize = .MeasureString(_header, _normalFont)
                                .DrawString(_header, _normalFont, Brushes.Black, _colsE(_key).Center - _textSize.Width / 2.0F, _t)
                                _t += _normalFontHeight
                            Next
                        ElseIf _colspan = 5 Then
                            ' Span-5 columns start 0.8 of a font height below the top, with no
                            ' top-space offset.
                            Dim _t As Single = _currentY + _normalFontHeight * 0.8F
                            For Each _header As String In _headers
                                _textSize = .MeasureString(_header, _normalFont)
                                .DrawString(_header, _normalFont, Brushes.Black, _colsE(_key).Center - _textSize.Width / 2.0F, _t)
                                _t += _normalFontHeight
                            Next

                        Else
                            Dim _t As Single = _currentY + _normalFontTopSpace
                            Dim _maxLine As Integer = 0

                            ' Counts the non-empty entries among the first two. Only the first
                            ' _maxLine entries are then drawn, so in a group the non-empty labels
                            ' must come before any blank. Every group case adds at least two
                            ' entries, which this indexing needs.
                            For _i As Integer = 0 To 1
                                If _headers(_i).ToString.Length > 0 Then
                                    _maxLine += 1
                                End If
                            Next

                            ' Centres _maxLine lines vertically around one font height plus one
                            ' top space below the table top. For example, with a height of 12, a
                            ' top space of 2 and one line, drawing starts 8 below _currentY.
                            _t = _currentY + _normalFontHeight + _normalFontTopSpace - _normalFontHeight * _maxLine / 2.0F
                            For _row As Integer = 0 To _maxLine - 1
                                If _headers(_row).ToString.Length > 0 Then
                                    Dim _w As Single = 0.0F
                                    ' Adds up half the width of each column in the group starting
                                    ' at _key. Left plus that sum is the centre of the span. For
                                    ' example, columns 40 and 60 wide give 20 + 30 = 50. This
                                    ' relies on the group's columns being consecutive EColKeys
                                    ' values.
                                    For _j As Integer = 0 To _colspan - 1
                                        _w += _colsE(CType(_key + _j, EColKeys)).Width / 2.0F
                                    Next

                                    _textSize = .MeasureString(_headers(_row).ToString, _normalFont)
                                    .DrawString(_headers(_row).ToString, _normalFont, Brushes.Black, _colsE(_key).Left + _w - _textSize.Width / 2.0F, _t)
                                    _t += _normalFontHeight
                                End If
                            Next

                            ' The lower-band labels start one top space below the group rule drawn
                            ' further down, which sits at two font heights plus one and a half top
                            ' spaces. Each label is centred in its own column.
                            _t = _currentY + _normalFontHeight * 2.0F + _normalFontTopSpace * 2.5F
                            For _row As Integer = 2 To _headers.Count - 1
                                Dim _header As String = _headers(_row).ToString
                                _textSize = .MeasureString(_header, _normalFont)
                                .DrawString(_header, _normalFont, Brushes.Black, _colsE(_key).Center - _textSize.Width / 2.0F, _t)
                                _t += _normalFontHeight
                            Next

                        End If

                    End If

                Next

                ' These rules sit between the shared group labels and the per-column labels of the
                ' air-condition and piping groups. The sensible-display groups get the same rule
                ' only in SH display mode, where their columns are printed.
                .DrawLine(_linePen, _colsE(EColKeys.空気条件_温湿度).Left, _currentY + _normalFontHeight * 2.0F + _normalFontTopSpace * 1.5F, _colsE(EColKeys.空気条件_補正係数).Right, _currentY + _normalFontHeight * 2.0F + _normalFontTopSpace * 1.5F)
                .DrawLine(_linePen, _colsE(EColKeys.配管相当長_高低差).Left, _currentY + _normalFontHeight * 2.0F + _normalFontTopSpace * 1.5F, _colsE(EColKeys.配管相当長_補正係数).Right, _currentY + _normalFontHeight * 2.0F + _normalFontTopSpace * 1.5F)
                If _root.ActiveDocument.Properties.SHDisplayMode = True Then
                    .DrawLine(_linePen, _colsE(EColKeys.定格能力_顕熱表示用_潜熱).Left, _currentY + _normalFontHeight * 2.0F + _normalFontTopSpace * 1.5F, _colsE(EColKeys.定格能力_顕熱表示用_顕熱).Right, _currentY + _normalFontHeight * 2.0F + _normalFontTopSpace * 1.5F)
                    .DrawLine(_linePen, _colsE(EColKeys.実能力_kW_顕熱表示用_潜熱).Left, _currentY + _normalFontHeight * 2.0F + _normalFontTopSpace * 1.5F, _colsE(EColKeys.実能力_kW_顕熱表示用_顕熱).Right, _currentY + _normalFontHeight * 2.0F + _normalFontTopSpace * 1.5F)
                End If


                ' Advances by the header height minus one font height plus two top spaces, which
                ' comes to three font heights plus three top spaces. For example, with a height of
                ' 12 and a top space of 2 that is 42.
                _currentY += _rowspan - _normalFontHeight + _normalFontTopSpace * 2

                ' The outer frame runs the full width of the drawing area, from the saved table
                ' top down to the new _currentY.
                .DrawRectangle(_linePen, _drawArea.Left, _currentTableTopLine, _drawArea.Width, _currentY - _currentTableTopLine)

            End With
        End Sub


    End Class

End Namespace
