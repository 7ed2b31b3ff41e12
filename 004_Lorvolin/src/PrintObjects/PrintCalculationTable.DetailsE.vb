' Draws one tubing system's block of the "E" layout of the actual-capacity calculation table onto
' a print page, with its outdoor units, its indoor units and a cooling/heating totals row, then
' the surrounding frame and column lines. The block can span several pages: the fields
' _OutdoorIndex and _IndoorIndex are used directly as loop counters, so when space runs out they
' keep the position reached and the next call resumes there. Each row checks its needed height
' against _drawArea.Bottom before drawing. A False result tells the caller that the page filled
' before the system was finished; _currentY is advanced only by rows actually drawn.
Option Strict Off
Option Explicit On

Imports PpgGlobalModule.PaxRoomKeys
Imports PpgGlobalModule ' 200410
Imports Lorvolin.DocumentObjects


Namespace PrintObjects
Partial Class PrintCalculationTable
    Inherits PrintDocumentBase

#Region "プライベート変数"

#End Region
    '
    Private Function SetActualCapacityOfIndoorAndOutdoorUnitsDetails_E(ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal ts As TubingSystem) As Boolean
        ' The hybrid-mode calculation limited to the PAC energy type runs first because its result
        ' is passed into the full calculation on the next line, so every capacity figure printed
        ' below comes from the combined result in calc.
        Dim calc_RefiK As DocumentObjects.CalculationActualCapacity = ts.Calculation(CalculatingExceptionMode.ハイブリッド, EnergyTypes.PAC, Nothing)
        Dim calc As DocumentObjects.CalculationActualCapacity = ts.Calculation(CalculatingExceptionMode.None, EnergyTypes.All, calc_RefiK) 'ハイブリッド考慮

        ' Stays True unless some section runs out of page space; once False, every later section
        ' is skipped and only the frame and column lines are drawn.
        Dim result As Boolean = True
        Dim text As String = ""

        'ブラシ、ペン
        Dim g As Graphics = e.Graphics
        Dim taJyous As TextAlignKeys

        Dim iCoolHeat As PpgGlobalModule.CoolHeatKeys
        Dim iEColKeys As EColKeys

        Dim leftSideIsOutdoor As Boolean = False

        ' Read once and reused for the indoor rows and the totals row, so their separator lines
        ' and total columns follow the same mode.
        Dim SHDisplay As Boolean = _root.ActiveDocument.Properties.SHDisplayMode

        '高さ仮 
        Dim getiIntY As Single = 0.0
        ' A local cursor for the system-name cell; the heading lines move only iIntY, so _currentY
        ' is still at the block top when the unit rows are drawn.
        Dim iIntY As Single = _currentY
        Dim tateCnt As Integer = 0
        Dim YokoCnt As Integer = 0

        'タイトル行　見出し調整
        Dim tateCnt2 As Integer = 4

        ' 系統名の Y 座標を得る
        getiIntY = _currentY + _normalFontHeight * tateCnt2
        ' Needs room for four rows of normal font; if even the heading can't fit, nothing is drawn
        ' and the whole system moves to the next page.
        If getiIntY > _drawArea.Bottom Then
            Return False '１行書けない時はNextPage
        End If

        iIntY = _currentY + _normalFontTopSpace

        ' 系統名
        text = "[" & (ts.IndexOf + 1).ToString("00") & "] " & ts.Text

        ' The name is placed half a character in from the column's left edge in a one-row
        ' rectangle, and with EllipsisWord trimming a long system name is cut at a word boundary
        ' with an ellipsis instead of spilling into the next column.
        Dim ItemAreaF As RectangleF = New RectangleF(_colsE(EColKeys.系統名).Left + _normalFontWidth / 2, iIntY, _colsE(EColKeys.系統名).Width - _normalFontWidth / 2, _normalFontHeight)
        Dim oStrFormat As StringFormat = New StringFormat()
        oStrFormat.Trimming = StringTrimming.EllipsisWord


        g.DrawString(text, _normalFont, Brushes.Black, ItemAreaF, oStrFormat)
        oStrFormat.Dispose()

        '標準外気条件
        Select Case _root.ApplicationMode 'アプリケーションモード
            ' Domestic mode prints one line with the measurement coefficient filled in; overseas
            ' mode prints a caption line and then the coefficient line. Any other mode prints no
            ' outdoor-condition text.
            Case Root.ApplicationModeKeys.国内
                iIntY = iIntY + _normalFontHeight

                ' The coefficient is formatted with the "0.0" pattern passed through
                ' ConvertFormat, so a coefficient of 1 prints with one decimal place.
                text = _root.TextManager.GetFormattedText(TextResourceKeys.印刷_計算書_標準外気条件国内, ts.MeasureCoefficient.ToString(PpgGlobalModule.ConvertFormat("0.0")))
                g.DrawString(text, _normalFont, Brushes.Black, _colsE(EColKeys.系統名).Left + _normalFontWidth, iIntY)

            Case Root.ApplicationModeKeys.海外版
                iIntY = iIntY + _normalFontHeight
                text = _root.TextManager.GetText(TextResourceKeys.印刷_計算書_標準外気条件海外) '標準外気条件
                g.DrawString(text, _normalFont, Brushes.Black, _colsE(EColKeys.系統名).Left + _normalFontWidth, iIntY)
                iIntY = iIntY + _normalFontHeight
                text = _root.TextManager.GetFormattedText(TextResourceKeys.印刷_計算書_標準外気条件海外Ex, ts.MeasureCoefficient.ToString(PpgGlobalModule.ConvertFormat("0.0")))
                g.DrawString(text, _normalFont, Brushes.Black, _colsE(EColKeys.系統名).Left + _normalFontWidth, iIntY)

        End Select

        ' With no outdoor units the whole outdoor section is skipped, leftSideIsOutdoor stays
        ' False and no separator line is drawn above the indoor rows.
        If (ts.OutdoorUnits.Count = 0) Then
            YokoCnt = 1
        Else

            Dim ODisplaied As Boolean = False
            Dim AHUkitOutput As Boolean = False

            ' The bulk outdoor unit is drawn only while _OutdoorIndex is still 0, meaning no
            ' outdoor unit of this system has been printed yet, so it is not repeated on a
            ' continuation page. `And` evaluates both operands.
            If (ts.SetOutdoorUnit IsNot Nothing And _OutdoorIndex = 0) Then
                ' The bulk unit needs nine rows of space, one more than an ordinary outdoor unit,
                ' before it is drawn.
                If (_currentY + _normalFontHeight * 9 > _drawArea.Bottom) Then
                    result = False
                Else
                    ' A fresh OutdoorUnit is built from the object creator and given the system's
                    ' set unit as its Master, so SetOutdoorUnit_E can draw it the same way as a
                    ' listed unit.
                    Dim iOU As OutdoorUnit = _root.ObjectCreator.CreateOutdoorUnit
                    iOU.Master = ts.SetOutdoorUnit

                    ' 室外機（一括）
                    SetOutdoorUnit_E(e, calc, ts, iOU, True, False)
                    ' Remembering that the bulk unit was drawn makes the listed units below get
                    ' False for the fourth argument of SetOutdoorUnit_E.
                    ODisplaied = True
                    leftSideIsOutdoor = True
                End If
                ' Set whenever a set unit exists at index 0, even when it didn't fit; in that case
                ' result is False and the listed-unit loop is not entered.
                AHUkitOutput = True
            End If

            If result Then
                ' Starts from the saved field, so after a page break the next call continues with
                ' the first outdoor unit not yet printed. If the loop completes, the field ends at
                ' Count.
                For _OutdoorIndex = _OutdoorIndex To ts.OutdoorUnits.Count - 1
                    ' Each outdoor unit requires eight rows of space; when they don't fit the loop
                    ' stops with _OutdoorIndex still pointing at the unit that didn't fit.
                    If (_currentY + _normalFontHeight * 8 > _drawArea.Bottom) Then
                        result = False
                        Exit For
                    End If
                    Dim iOU As OutdoorUnit = ts.OutdoorUnits.ItemAt(_OutdoorIndex)
                    YokoCnt += 1

                    ' The fourth argument is True only if no bulk unit was drawn for this system,
                    ' and AHUkitOutput tells SetOutdoorUnit_E whether a set unit exists.
                    SetOutdoorUnit_E(e, calc, ts, iOU, Not ODisplaied, AHUkitOutput)
                    leftSideIsOutdoor = True

                Next
            End If
        End If 'Outdoor.Count = 0
        '
        '__________________________________________
        ' 室内機
        If result Then

            ' A horizontal rule spanning the used columns separates the outdoor section from the
            ' indoor rows; in SH mode it reaches the extra sensible-heat column at the right.
            If leftSideIsOutdoor Then
                _currentY += _normalFontTopSpace

                'SH表示
                If _root.ActiveDocument.Properties.SHDisplayMode() Then
                    g.DrawLine(_linePen, _colsE(EColKeys.番号_図番).Left, _currentY, _colsE(EColKeys.実能力_kW_顕熱表示用_顕熱).Right, _currentY)
                Else
                    g.DrawLine(_linePen, _colsE(EColKeys.番号_図番).Left, _currentY, _colsE(EColKeys.実能力_kW).Right, _currentY)
                End If

            End If
            ' With no indoor units no unit rows are drawn, but the totals row below is still
            ' printed with totals of 0.
            If ts.IndoorUnits.Count = 0 Then
                tateCnt = 1
            Else
                ' Continues from the saved _IndoorIndex, so a system split over pages carries on
                ' with the next unprinted indoor unit.
                For _IndoorIndex = _IndoorIndex To ts.IndoorUnits.Count - 1


                    ' Each indoor unit reserves four rows plus five spare; the last unit reserves
                    ' four more so it can't land on a page without room for the totals row.
                    ' Example: with a row height of 10 and _currentY at 100, an ordinary unit
                    ' needs 100 + 10 × 9 = 190 ≤ Bottom and the last one needs 100 + 10 × 13 = 230
                    ' ≤ Bottom.
                    tateCnt = 4
                    If _IndoorIndex = ts.IndoorUnits.Count - 1 Then
                        tateCnt = tateCnt + 4
                    End If

                    '行数がテーブルより大きい時
                    getiIntY = _currentY + _normalFontHeight * (tateCnt + 5)
                    If getiIntY > _drawArea.Bottom Then
                        result = False
                        Exit For
                    End If

                    Dim iIU As IndoorUnit = ts.IndoorUnits.ItemAt(_IndoorIndex)
                    YokoCnt += 1
                    '__________________________________________
                    ' 室内機明細

                    For iEColKeys = EColKeys.番号_図番 To EColKeys.実能力_kW_顕熱表示用_顕熱
                        '2006/04/27「排除」の項目は飛ばす

                        If exclusionCheck_EColKeys(iEColKeys) Then

                            ' Every cell has two lines: the cooling pass fills the upper line and
                            ' the heating pass the lower, with text and alignment reset on each
                            ' pass.
                            For iCoolHeat = CoolHeatKeys.冷房 To CoolHeatKeys.暖房
                                ' 冷房／暖房

                                taJyous = TextAlignKeys.Center


                                ' 項目の判定
                                text = ""
                                Select Case iEColKeys
                                    ' The upper line holds the one-based unit number in
                                    ' parentheses, e.g. index 0 prints "(1)"; the lower line holds
                                    ' the drawing number, left-aligned.
                                    Case EColKeys.番号_図番
                                        If iCoolHeat = CoolHeatKeys.冷房 Then
                                            text = "(" & CStr(iIU.IndexOf + 1) & ")"
                                        Else
                                            text = iIU.DrawingNumber

                                            taJyous = TextAlignKeys.Left

                                        End If

                                    ' Model name goes on the upper line and room name on the
                                    ' lower, both left-aligned.
                                    Case EColKeys.室名_品番
                                        If iCoolHeat = CoolHeatKeys.冷房 Then
                                            text = iIU.Master.ModelName
                                        Else
                                            text = iIU.RoomName
                                        End If
                                        taJyous = TextAlignKeys.Left

                                    Case EColKeys.冷暖房
                                        text = _root.TextManager.GetText(If(iCoolHeat = CoolHeatKeys.冷房, TextResourceKeys.冷房, TextResourceKeys.暖房))
                                    Case EColKeys.定格能力
                                        ' Both rated-capacity columns print the same RatedCapacity
                                        ' value for the current cooling or heating key; which of
                                        ' them appears is decided by exclusionCheck_EColKeys.
                                        text = calc.IndoorUnitCalcResult(iIU.Key).RatedCapacity(iCoolHeat).ToString(PpgGlobalModule.ConvertFormat("0.0"))
                                        taJyous = TextAlignKeys.Right

                                    Case EColKeys.定格能力_顕熱表示用_潜熱
                                        text = calc.IndoorUnitCalcResult(iIU.Key).RatedCapacity(iCoolHeat).ToString(PpgGlobalModule.ConvertFormat("0.0"))
                                        taJyous = TextAlignKeys.Right

                                    Case EColKeys.定格能力_顕熱表示用_顕熱
                                        ' The sensible-heat rated capacity exists only for
                                        ' cooling; the heating line shows a centred dash.
                                        If iCoolHeat = CoolHeatKeys.冷房 Then
                                            text = calc.IndoorUnitCalcResult(iIU.Key).RatedCapacity_SH(iCoolHeat).ToString(PpgGlobalModule.ConvertFormat("0.0"))
                                            taJyous = TextAlignKeys.Right
                                        Else
                                            text = "-"
                                            taJyous = TextAlignKeys.Center
                                        End If


                                    Case EColKeys.空気条件_温湿度
                                        ' Units whose MasterDivision has AHUkitFlg set show a
                                        ' centred dash in this column and in all the following
                                        ' air-condition, piping and capacity columns instead of
                                        ' computed values.
                                        If Not iIU.MasterDivision.AHUkitFlg Then

                                            ' Builds text such as "27.0", then the degree text,
                                            ' then a space and the humidity with no decimals and
                                            ' the percent text, using summer values for cooling
                                            ' and winter values for heating.
                                            text = (If(iCoolHeat = CoolHeatKeys.冷房, iIU.Temperature.DB.Summer, iIU.Temperature.DB.Winter)).ToString(PpgGlobalModule.ConvertFormat("0.0")) & _root.TextManager.GetText(TextResourceKeys.度) & " "
                                            text = text & (If(iCoolHeat = CoolHeatKeys.冷房, iIU.Temperature.RH.Summer, iIU.Temperature.RH.Winter)).ToString(PpgGlobalModule.ConvertFormat("0"))
                                            text = text & _root.TextManager.GetText(TextResourceKeys.Percent)

                                        Else
                                            text = "-"
                                            taJyous = TextAlignKeys.Center


                                        End If


                                    Case EColKeys.空気条件_補正係数
                                        If Not iIU.MasterDivision.AHUkitFlg Then
                                            text = calc.IndoorUnitCalcResult(iIU.Key).CapaEstimationByTemp(iCoolHeat).ToString(PpgGlobalModule.ConvertFormat("0.00"))
                                        Else
                                            text = "-"
                                            taJyous = TextAlignKeys.Center


                                        End If


                                    Case EColKeys.補正能力_kW
                                        If Not iIU.MasterDivision.AHUkitFlg Then
                                            text = calc.IndoorUnitCalcResult(iIU.Key).TempNouryoku(iCoolHeat).ToString(PpgGlobalModule.ConvertFormat("0.00"))
                                            taJyous = TextAlignKeys.Right
                                        Else
                                            text = "-"
                                            taJyous = TextAlignKeys.Center


                                        End If

                                    Case EColKeys.配管相当長_高低差
                                        If Not iIU.MasterDivision.AHUkitFlg Then
                                            ' Elevation and equivalent length are printed only on
                                            ' the cooling line; on the heating line text stays
                                            ' empty, so nothing is drawn there.
                                            If iCoolHeat = CoolHeatKeys.冷房 Then
                                                text = calc.IndoorUnitCalcResult(iIU.Key).Elevation.ToString(PpgGlobalModule.ConvertFormat("0.0"))
                                            End If
                                        Else
                                            text = "-"
                                            taJyous = TextAlignKeys.Center


                                        End If

                                    Case EColKeys.配管相当長_相当長
                                        If Not iIU.MasterDivision.AHUkitFlg Then
                                            If iCoolHeat = CoolHeatKeys.冷房 Then
                                                text = calc.IndoorUnitCalcResult(iIU.Key).EquivLength(CoolHeatKeys.冷房).ToString(PpgGlobalModule.ConvertFormat("0.0"))
                                            End If
                                        Else
                                            text = "-"
                                            taJyous = TextAlignKeys.Center

                                        End If

                                    Case EColKeys.配管相当長_補正係数
                                        If Not iIU.MasterDivision.AHUkitFlg Then
                                            text = calc.IndoorUnitCalcResult(iIU.Key).CapaEstimationByLength(iCoolHeat).ToString(PpgGlobalModule.ConvertFormat("0.00"))
                                        Else
                                            text = "-"
                                            taJyous = TextAlignKeys.Center


                                        End If

                                    Case EColKeys.室内機配分比率

                                        If Not iIU.MasterDivision.AHUkitFlg Then
                                            ' The distribution ratio is stored as a fraction and
                                            ' multiplied by 100 for display, e.g. 0.25 prints as
                                            ' "25.00".
                                            text = (calc.IndoorUnitCalcResult(iIU.Key).Haibunritu(iCoolHeat) * 100.0).ToString(PpgGlobalModule.ConvertFormat("0.00"))
                                            taJyous = TextAlignKeys.Right
                                        Else
                                            text = "-"
                                            taJyous = TextAlignKeys.Center


                                        End If
                                    Case EColKeys.室内機補正能力
                                        If Not iIU.MasterDivision.AHUkitFlg Then
                                            text = calc.IndoorUnitCalcResult(iIU.Key).TempNouryoku3(iCoolHeat).ToString(PpgGlobalModule.ConvertFormat("0.00"))
                                            taJyous = TextAlignKeys.Right
                                        Else
                                            text = "-"
                                            taJyous = TextAlignKeys.Center


                                        End If


                                    Case EColKeys.実能力_kW
                                        If Not iIU.MasterDivision.AHUkitFlg Then
                                            text = (calc.IndoorUnitCalcResult(iIU.Key).ActualCapacity_KW(iCoolHeat)).ToString(PpgGlobalModule.ConvertFormat("0.00"))
                                            taJyous = TextAlignKeys.Right
                                        Else
                                            text = "-"
                                            taJyous = TextAlignKeys.Center


                                        End If

                                    Case EColKeys.実能力_kW_顕熱表示用_潜熱
                                        If Not iIU.MasterDivision.AHUkitFlg Then
                                            text = (calc.IndoorUnitCalcResult(iIU.Key).ActualCapacity_KW(iCoolHeat)).ToString(PpgGlobalModule.ConvertFormat("0.00"))
                                            taJyous = TextAlignKeys.Right
                                        Else
                                            text = "-"
                                            taJyous = TextAlignKeys.Center


                                        End If

                                    Case EColKeys.実能力_kW_顕熱表示用_顕熱
                                        ' In the SH actual-capacity column only the cooling line
                                        ' gets a number; the heating line and AHU-kit units get a
                                        ' dash.
                                        If Not iIU.MasterDivision.AHUkitFlg Then
                                            If iCoolHeat = CoolHeatKeys.冷房 Then
                                                text = (calc.IndoorUnitCalcResult(iIU.Key).ActualCapacity_KW_SH(iCoolHeat)).ToString(PpgGlobalModule.ConvertFormat("0.00"))
                                                taJyous = TextAlignKeys.Right
                                            Else
                                                text = "-"
                                                taJyous = TextAlignKeys.Center


                                            End If

                                        Else
                                            text = "-"
                                            taJyous = TextAlignKeys.Center


                                        End If

                                End Select


                                ' 値が空白でなかったら
                                If text.Length > 0 Then

                                    '―― 文字列サイズの決定
                                    _textSize = g.MeasureString(text, _normalFont)

                                    ' テキスト座標の決定
                                    Select Case taJyous
                                        ' Left-aligned text starts half a character in from the
                                        ' column edge. The cooling line sits one top space below
                                        ' _currentY, and the heating line one row height plus two
                                        ' top spaces below.
                                        Case TextAlignKeys.Left
                                            If iCoolHeat = CoolHeatKeys.冷房 Then
                                                g.DrawString(text, _normalFont, Brushes.Black, _colsE(iEColKeys).Left + _normalFontWidth / 2, _currentY + _normalFontTopSpace)
                                            Else
                                                g.DrawString(text, _normalFont, Brushes.Black, _colsE(iEColKeys).Left + _normalFontWidth / 2, _currentY + _normalFontHeight + _normalFontTopSpace * 2)
                                            End If

                                        ' Centred text is positioned from the width measured just
                                        ' above, so the column's centre falls on the middle of the
                                        ' string.
                                        Case TextAlignKeys.Center
                                            If iCoolHeat = CoolHeatKeys.冷房 Then
                                                g.DrawString(text, _normalFont, Brushes.Black, _colsE(iEColKeys).Center - _textSize.Width / 2, _currentY + _normalFontTopSpace)
                                            Else
                                                g.DrawString(text, _normalFont, Brushes.Black, _colsE(iEColKeys).Center - _textSize.Width / 2, _currentY + _normalFontHeight + _normalFontTopSpace * 2)
                                            End If

                                        ' Right-aligned text ends half a character inside the
                                        ' column's right edge, using the measured width.
                                        Case TextAlignKeys.Right
                                            If iCoolHeat = CoolHeatKeys.冷房 Then
                                                g.DrawString(text, _normalFont, Brushes.Black, _colsE(iEColKeys).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontTopSpace)
                                            Else
                                                g.DrawString(text, _normalFont, Brushes.Black, _colsE(iEColKeys).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontHeight + _normalFontTopSpace * 2)
                                            End If

                                    End Select


                                End If
                            Next
                        End If
                    Next

                    ' Three short rules split each cell between its cooling and heating lines, but
                    ' only across the cool/heat-to-rated, air-condition and piping-to-actual
                    ' column ranges, so the number and name cells stay undivided.
                    If SHDisplay Then
                        g.DrawLine(_linePen, _colsE(EColKeys.冷暖房).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsE(EColKeys.定格能力_顕熱表示用_顕熱).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                        g.DrawLine(_linePen, _colsE(EColKeys.空気条件_温湿度).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsE(EColKeys.補正能力_kW).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                        g.DrawLine(_linePen, _colsE(EColKeys.配管相当長_補正係数).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsE(EColKeys.実能力_kW_顕熱表示用_顕熱).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                    Else
                        g.DrawLine(_linePen, _colsE(EColKeys.冷暖房).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsE(EColKeys.定格能力).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                        g.DrawLine(_linePen, _colsE(EColKeys.空気条件_温湿度).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsE(EColKeys.補正能力_kW).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                        g.DrawLine(_linePen, _colsE(EColKeys.配管相当長_補正係数).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsE(EColKeys.実能力_kW).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                    End If

                    ' One indoor unit uses two rows plus two top spaces, the same offsets used for
                    ' the heating text above.
                    _currentY += (_normalFontHeight * 2 + _normalFontTopSpace * 2)

                    ' The full-width rule under each unit closes its row; in SH mode it extends to
                    ' the sensible-heat actual-capacity column.
                    If SHDisplay Then
                        g.DrawLine(_linePen, _colsE(EColKeys.番号_図番).Left, _currentY, _colsE(EColKeys.実能力_kW_顕熱表示用_顕熱).Right, _currentY)
                    Else
                        g.DrawLine(_linePen, _colsE(EColKeys.番号_図番).Left, _currentY, _colsE(EColKeys.実能力_kW).Right, _currentY)
                    End If


                Next

            End If
        End If


        ' The totals row is drawn only after every indoor unit has fitted, so it always follows
        ' the last unit of the system.
        If result Then


            '__________________________________________
            ' 計算結果
            ' 件名
            text = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_GHP, TestResourceOffsetKeys.Base, 33)   ' "計　　　算　　　結　　　果"
            ' The title is centred in the name column and drawn halfway down the two-line row.
            _textSize = g.MeasureString(text, _normalFont)
            g.DrawString(text, _normalFont, Brushes.Black, _colsE(EColKeys.室名_品番).Center - _textSize.Width / 2, _currentY + (_normalFontHeight + _normalFontTopSpace * 3) / 2)

            For iCoolHeat = CoolHeatKeys.冷房 To CoolHeatKeys.暖房
                ' 冷房／暖房

                text = _root.TextManager.GetText(If(iCoolHeat = CoolHeatKeys.冷房, TextResourceKeys.冷房, TextResourceKeys.暖房))
                _textSize = g.MeasureString(text, _normalFont)
                If iCoolHeat = CoolHeatKeys.冷房 Then
                    g.DrawString(text, _normalFont, Brushes.Black, _colsE(EColKeys.冷暖房).Center - _textSize.Width / 2, _currentY + _normalFontTopSpace)
                Else
                    g.DrawString(text, _normalFont, Brushes.Black, _colsE(EColKeys.冷暖房).Center - _textSize.Width / 2, _currentY + _normalFontHeight + _normalFontTopSpace * 2)
                End If

                ' Totals are summed as Decimal over every indoor unit in the system, not only the
                ' ones drawn on this page, so a system split across pages still shows its full
                ' total. twp holds the actual capacity and twp2 the sensible-heat part.
                Dim twp As Decimal = 0
                Dim twp2 As Decimal = 0

                For Each iIU As IndoorUnit In ts.IndoorUnits

                    twp += calc.IndoorUnitCalcResult(iIU.Key).ActualCapacity_KW(iCoolHeat)
                    twp2 += calc.IndoorUnitCalcResult(iIU.Key).ActualCapacity_KW_SH(iCoolHeat)

                Next

                ' Without SH display only the plain total is printed, right-aligned in the
                ' actual-capacity column. With SH display twp goes in the latent column and twp2
                ' in the sensible column.
                If Not SHDisplay Then
                    text = twp.ToString(PpgGlobalModule.ConvertFormat("0.00"))
                    _textSize = g.MeasureString(text, _normalFont)
                    If iCoolHeat = CoolHeatKeys.冷房 Then
                        g.DrawString(text, _normalFont, Brushes.Black, _colsE(EColKeys.実能力_kW).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontTopSpace)
                    Else
                        g.DrawString(text, _normalFont, Brushes.Black, _colsE(EColKeys.実能力_kW).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontHeight + _normalFontTopSpace * 2)
                    End If
                Else
                    text = twp.ToString(PpgGlobalModule.ConvertFormat("0.00"))
                    _textSize = g.MeasureString(text, _normalFont)
                    If iCoolHeat = CoolHeatKeys.冷房 Then
                        g.DrawString(text, _normalFont, Brushes.Black, _colsE(EColKeys.実能力_kW_顕熱表示用_潜熱).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontTopSpace)
                    Else
                        g.DrawString(text, _normalFont, Brushes.Black, _colsE(EColKeys.実能力_kW_顕熱表示用_潜熱).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontHeight + _normalFontTopSpace * 2)
                    End If

                    text = twp2.ToString(PpgGlobalModule.ConvertFormat("0.00"))
                    _textSize = g.MeasureString(text, _normalFont)
                    If iCoolHeat = CoolHeatKeys.冷房 Then
                        g.DrawString(text, _normalFont, Brushes.Black, _colsE(EColKeys.実能力_kW_顕熱表示用_顕熱).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontTopSpace)
                    Else
                        g.DrawString(text, _normalFont, Brushes.Black, _colsE(EColKeys.実能力_kW_顕熱表示用_顕熱).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontHeight + _normalFontTopSpace * 2)
                    End If

                End If

            Next

            ' Same mid-row rules as each indoor unit, so the totals row matches the unit rows.
            If SHDisplay Then
                g.DrawLine(_linePen, _colsE(EColKeys.冷暖房).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsE(EColKeys.定格能力_顕熱表示用_顕熱).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                g.DrawLine(_linePen, _colsE(EColKeys.空気条件_温湿度).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsE(EColKeys.補正能力_kW).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                g.DrawLine(_linePen, _colsE(EColKeys.配管相当長_補正係数).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsE(EColKeys.実能力_kW_顕熱表示用_顕熱).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
            Else
                g.DrawLine(_linePen, _colsE(EColKeys.冷暖房).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsE(EColKeys.定格能力).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                g.DrawLine(_linePen, _colsE(EColKeys.空気条件_温湿度).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsE(EColKeys.補正能力_kW).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
                g.DrawLine(_linePen, _colsE(EColKeys.配管相当長_補正係数).Left, _currentY + _normalFontHeight + _normalFontTopSpace, _colsE(EColKeys.実能力_kW).Right, _currentY + _normalFontHeight + _normalFontTopSpace)
            End If

            ' Moves the cursor past the two-line totals row before the closing rule is drawn.
            _currentY += (_normalFontHeight * 2 + _normalFontTopSpace * 2)

            If SHDisplay Then
                g.DrawLine(_linePen, _colsE(EColKeys.番号_図番).Left, _currentY, _colsE(EColKeys.実能力_kW_顕熱表示用_顕熱).Right, _currentY)
            Else
                g.DrawLine(_linePen, _colsE(EColKeys.番号_図番).Left, _currentY, _colsE(EColKeys.実能力_kW).Right, _currentY)
            End If


        End If

        YokoCnt = Math.Max(YokoCnt, tateCnt)
        ' The table's bottom edge is taken from the cursor, whether the block finished or stopped
        ' early for a page break; _currentTableTopLine, set elsewhere, is the top edge of the
        ' frame drawn next.
        _currentTableUnderLine = _currentY

        _currentY = _currentTableUnderLine

        ' 罫線を書く（見る限り _currentY を書かなくてもうまくいく）
        g.DrawRectangle(_linePen, _drawArea.Left, _currentTableTopLine, _drawArea.Width, _currentTableUnderLine - _currentTableTopLine)



        ' 縦線
        For iEColKeys = EColKeys.番号_図番 To EColKeys.実能力_kW_顕熱表示用_顕熱
            ' Vertical lines are drawn only for columns that pass exclusionCheck_EColKeys, the
            ' same filter used for the cell text, so lines and text stay aligned.
            If exclusionCheck_EColKeys(iEColKeys) Then


                Select Case iEColKeys

                    ' These columns are the second part of a two-level header, so their left line
                    ' starts below the two header rows, at two row heights plus one and a half top
                    ' spaces, instead of at the table top.
                    Case EColKeys.定格能力_顕熱表示用_顕熱, EColKeys.空気条件_補正係数, EColKeys.配管相当長_相当長, EColKeys.配管相当長_補正係数, EColKeys.実能力_kW_顕熱表示用_顕熱
                        g.DrawLine(_linePen, _colsE(iEColKeys).Left, _currentTableTopLine + _normalFontHeight * 2 + _normalFontTopSpace * 1.5F, _colsE(iEColKeys).Left, _currentTableUnderLine)
                    Case Else
                        g.DrawLine(_linePen, _colsE(iEColKeys).Left, _currentTableTopLine, _colsE(iEColKeys).Left, _currentTableUnderLine)
                End Select

            End If

        Next


        ' False means the page filled before the system was finished; the index fields let the
        ' next page continue where this one stopped.
        Return result

    End Function

End Class
End Namespace
