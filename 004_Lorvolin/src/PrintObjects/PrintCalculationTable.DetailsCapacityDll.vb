' Draws one tubing system's part of the actual capacity table onto a print page, using a single
' capacity calculation result for every figure shown. The first call for a system (when
' _OutdoorIndex is 0) prints a title and a summary block of totals in the 系統名 column. The method
' then draws outdoor unit rows through SetOutdoorUnit_能力計算DLL and two-line indoor unit rows, with
' 冷房 on the upper line and 暖房 on the lower one. Last come the vertical rules and an outer frame.
' _currentY, _OutdoorIndex and _IndoorIndex persist between calls, so after a False (page full)
' return the next call starts at the first undrawn unit.
Imports System.Drawing

Namespace PrintObjects
Partial Friend Class PrintCalculationTable
    Inherits PrintDocumentBase

#Region " Member Variables "

    ''' <summary>
    ''' Returns False when a space check finds the page too short, and True when every remaining
    ''' unit row of the system fits. The caller's _currentY, _OutdoorIndex and _IndoorIndex must
    ''' describe where this system's drawing stands.
    ''' </summary>
    Private Function SetActualCapacityOfIndoorAndOutdoorUnitsDetails_能力計算DLL(ByVal e As Printing.PrintPageEventArgs, ByVal ts As TubingSystem) As Boolean

        ' Every number printed below comes from this one result, so the summary totals and the row
        ' values always agree.
        Dim cc As CalculationActualCapacity = ts.Calculation(CalculatingExceptionMode.None, EnergyTypes.All, Nothing)
        Dim ret As Boolean = True
        Dim str As String = ""
        Dim g As Graphics = e.Graphics
        ' Remembered before any row is drawn, so the vertical column rules can start at the
        ' table's top edge.
        Dim topCurrentY As Single = Me._currentY
        Dim indoorDRAWCount As Integer = 0
        Dim outdoorDRAWCount As Integer = 0
        Dim align As TextAlignKeys
        Dim setoutdoordraw As Boolean = False
        Dim odFlag As Boolean = False
        Dim systemSummaryDrawn As Boolean = False
        Dim yReal As Single = 0.0!
        ' The same row count sizes both the up-front space check and the minimum table height that
        ' keeps the summary block inside the frame.
        Dim RowCount As Integer = 16

        ' Requires RowCount + 4 = 20 font heights below the cursor. With a font height of 10, at
        ' least 200 units must remain, or nothing is drawn and False is returned.
        If Me._currentY + (Me._normalFontHeight * (RowCount + 4)) > Me._drawArea.Bottom Then
            Return False
        End If

        '上部罫線
        Me._currentTableTopLine = Me._currentY
        ' yReal is a local cursor for the title and summary text only. _currentY is not advanced
        ' by them, so the unit rows start level with the title; the minimum height applied near
        ' the end reserves the summary's vertical space.
        yReal = Me._currentY + Me._normalFontTopSpace

        '表タイトル
        str = "[" & (ts.IndexOf + 1).ToString("00") & "] " & ts.Text
        ' The title is clipped to the 系統名 column with a half-character indent, and character
        ' trimming cuts an overlong system name at a character boundary.
        Dim r As New RectangleF(Me._colsD(DColKeys.系統名).Left + Me._normalFontWidth / 2, yReal, Me._colsD(DColKeys.系統名).Width - Me._normalFontWidth / 2, Me._normalFontHeight)
        Dim sf As New StringFormat
        sf.Trimming = StringTrimming.Character
        g.DrawString(str, Me._normalFont, Brushes.Black, r, sf)
        sf.Dispose()

        ' The summary block is drawn only when no outdoor row of this system has been drawn yet,
        ' so a continuation page shows just the title and rows. systemSummaryDrawn records that it
        ' was printed.
        If (Me._OutdoorIndex = 0) Then
            yReal += Me._normalFontHeight * 2.0!

            '専用の冷暖房負荷はありません。（表示は日本版のみ）
            str = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 37)
            g.DrawString(str, Me._normalFont, Brushes.Black, Me._colsD(DColKeys.系統名).Left + Me._normalFontWidth, yReal)
            yReal += Me._normalFontHeight

            '熱源
            str = _root.TextManager.GetFormattedText(51353, _
                                                    ts(CoolHeatKeys.冷房).ToString(ConvertFormat("0.00")))
            g.DrawString(str, Me._normalFont, Brushes.Black, Me._colsD(DColKeys.系統名).Left + Me._normalFontWidth, yReal)
            yReal += Me._normalFontHeight
            'プランニングでは表示のみ
            If _root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.海外版 AndAlso ts.OutdoorUnitDivision.CoolOnly Then
                ' In 海外版 mode for a CoolOnly outdoor division, the 暖房 template is fetched without
                ' an argument and its "$$1 %" token is removed, so the label prints with no value.
                str = _root.TextManager.GetFormattedText(51354).Replace("$$1 %", "")
            Else
                str = _root.TextManager.GetFormattedText(51354, _
                                                        ts(CoolHeatKeys.暖房).ToString(ConvertFormat("0.00")))
            End If
            g.DrawString(str, Me._normalFont, Brushes.Black, Me._colsD(DColKeys.系統名).Left + Me._normalFontWidth, yReal)
            yReal += Me._normalFontHeight

            '室内機温度条件1
            str = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 38)
            g.DrawString(str, Me._normalFont, Brushes.Black, Me._colsD(DColKeys.系統名).Left + Me._normalFontWidth, yReal)
            yReal += Me._normalFontHeight
            '定格歴能力合計冷房
            Dim total As Decimal = 0
            ' Rated indoor capacity is the plain sum over every indoor unit, looked up by unit key
            ' in the calculation result.
            For i As Integer = 0 To ts.IndoorUnits.Count - 1
                total += cc.IndoorUnitCalcResult(ts.IndoorUnits.ItemAt(i).Key).RatedCapacity(CoolHeatKeys.冷房)
            Next
            str = _root.TextManager.GetFormattedText(51339, total.ToString(ConvertFormat(_kw_format)))
            g.DrawString(str, Me._normalFont, Brushes.Black, Me._colsD(DColKeys.系統名).Left + Me._normalFontWidth, yReal)
            yReal += Me._normalFontHeight
            '定格歴能力合計暖房
            If _root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.海外版 AndAlso ts.OutdoorUnitDivision.CoolOnly Then
                ' Same 海外版 / CoolOnly rule as above: the 暖房 total label is printed with its
                ' "$$1kW" token stripped and no number.
                str = _root.TextManager.GetFormattedText(51340).Replace("$$1kW", "")
            Else
                Dim total2 As Decimal = 0
                For i As Integer = 0 To ts.IndoorUnits.Count - 1
                    total2 += cc.IndoorUnitCalcResult(ts.IndoorUnits.ItemAt(i).Key).RatedCapacity(CoolHeatKeys.暖房)
                Next
                str = _root.TextManager.GetFormattedText(51340, total2.ToString(ConvertFormat(_kw_format)))
            End If
            g.DrawString(str, Me._normalFont, Brushes.Black, Me._colsD(DColKeys.系統名).Left + Me._normalFontWidth, yReal)
            yReal += Me._normalFontHeight

            '計測係数
            str = _root.TextManager.GetFormattedText(51341, _
                                                         ts.MeasureCoefficient.ToString(ConvertFormat("0.0")))
            g.DrawString(str, Me._normalFont, Brushes.Black, Me._colsD(DColKeys.系統名).Left + Me._normalFontWidth, yReal)
            yReal += Me._normalFontHeight

            '室外機温度条件1
            str = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 51)
            g.DrawString(str, Me._normalFont, Brushes.Black, Me._colsD(DColKeys.系統名).Left + Me._normalFontWidth, yReal)
            yReal += Me._normalFontHeight
            '定格歴能力合計冷房
            Dim outdoorTotal As Decimal = 0
            Dim outdorTmp As Decimal = 0
            ' With a set outdoor unit, a single system-level figure is printed. Otherwise the
            ' per-unit estimates of the individual outdoor units are added together.
            If ts.SetOutdoorUnit IsNot Nothing Then
                'セット機がある場合はセット機のみ計算
                If cc.SystemCalcResult(CoolHeatKeys.冷房) > 0 Then
                    'システムの補正能力のある場合
                    'セット機の総額
                    outdoorTotal = CType(cc.SystemCalcResult(CoolHeatKeys.冷房) * cc.TotalOutdoorUnitResult.CapaEstimationByTemp(CoolHeatKeys.冷房) / 100 * cc.TotalOutdoorUnitResult.CapaEstimationByLength(CoolHeatKeys.冷房) / 100 * cc.TotalOutdoorUnitResult(CoolHeatKeys.冷房) / 100, Decimal)
                Else
                    '補正能力は無くても定格能力はある
                    outdoorTotal = cc.TotalOutdoorUnitResult.EstimationCapa_kw(CoolHeatKeys.冷房)
                End If
            Else
                '従来通り
                For i As Integer = 0 To ts.OutdoorUnits.Count - 1
                    ' A unit with no entry in OutdoorUnitCalcResults falls back to the total
                    ' outdoor estimate, added once for each such unit. For example, unit A at 10.0
                    ' plus one missing unit while the total is 25.0 gives 35.0.
                    If cc.OutdoorUnitCalcResults.ContainsKey(ts.OutdoorUnits.ItemAt(i).Key) Then
                        outdorTmp = cc.OutdoorUnitCalcResult(ts.OutdoorUnits.ItemAt(i).Key).EstimationCapa_kw(CoolHeatKeys.冷房)
                    Else
                        '室外機がエラー
                        outdorTmp = cc.TotalOutdoorUnitResult.EstimationCapa_kw(CoolHeatKeys.冷房)
                    End If
                    outdoorTotal += outdorTmp
                Next
            End If
            str = _root.TextManager.GetFormattedText(51339, outdoorTotal.ToString(ConvertFormat(_kw_format)))
            g.DrawString(str, Me._normalFont, Brushes.Black, Me._colsD(DColKeys.系統名).Left + Me._normalFontWidth, yReal)
            yReal += Me._normalFontHeight
            '定格歴能力合計暖房
            If _root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.海外版 AndAlso ts.OutdoorUnitDivision.CoolOnly Then
                str = _root.TextManager.GetFormattedText(51340).Replace("$$1kW", "")
            Else
                Dim outdoorTotal2 As Decimal = 0
                Dim outdorTmp2 As Decimal = 0
                If ts.SetOutdoorUnit IsNot Nothing Then
                    'セット機がある場合はセット機のみ計算
                    If cc.SystemCalcResult(CoolHeatKeys.暖房) > 0 Then
                        'システムの補正能力のある場合
                        'セット機の総額
                        outdoorTotal2 = cc.SystemCalcResult(CoolHeatKeys.暖房) * cc.TotalOutdoorUnitResult.CapaEstimationByTemp(CoolHeatKeys.暖房) / 100 * cc.TotalOutdoorUnitResult.CapaEstimationByLength(CoolHeatKeys.暖房) / 100 * cc.TotalOutdoorUnitResult(CoolHeatKeys.暖房) / 100 * cc.TotalOutdoorUnitResult.CapaEstimationByFrostDefrost(CoolHeatKeys.暖房) / 100
                    Else
                        ' The total outdoor estimate is the fallback when the system-level 暖房
                        ' result is not positive, as on the 冷房 side.
                        outdoorTotal2 = cc.TotalOutdoorUnitResult.EstimationCapa_kw(CoolHeatKeys.暖房)
                    End If
                Else
                    '従来通り
                    For i As Integer = 0 To ts.OutdoorUnits.Count - 1
                        ' Missing per-unit results are replaced by the total estimate, exactly as
                        ' in the 冷房 loop.
                        If cc.OutdoorUnitCalcResults.ContainsKey(ts.OutdoorUnits.ItemAt(i).Key) Then
                            outdorTmp2 = cc.OutdoorUnitCalcResult(ts.OutdoorUnits.ItemAt(i).Key).EstimationCapa_kw(CoolHeatKeys.暖房)
                        Else
                            outdorTmp2 = cc.TotalOutdoorUnitResult.EstimationCapa_kw(CoolHeatKeys.暖房)
                        End If
                        outdoorTotal2 += outdorTmp2
                    Next
                End If

                str = _root.TextManager.GetFormattedText(51340, outdoorTotal2.ToString(ConvertFormat(_kw_format)))
            End If
            g.DrawString(str, Me._normalFont, Brushes.Black, Me._colsD(DColKeys.系統名).Left + Me._normalFontWidth, yReal)
            yReal += Me._normalFontHeight

            '室内機温度条件2
            str = _root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_DLL, TestResourceOffsetKeys.Base, 50)
            g.DrawString(str, Me._normalFont, Brushes.Black, Me._colsD(DColKeys.系統名).Left + Me._normalFontWidth, yReal)
            yReal += Me._normalFontHeight
            'システム能力(kW)-冷房
            Dim totalActualcapa As Decimal = 0
            ' The system capacity line sums each indoor unit's ActualCapacity_kw, not its rated
            ' capacity, so it reflects all the correction factors.
            For i As Integer = 0 To ts.IndoorUnits.Count - 1
                totalActualcapa += cc.IndoorUnitCalcResult(ts.IndoorUnits.ItemAt(i).Key).ActualCapacity_kw(CoolHeatKeys.冷房)
            Next
            str = _root.TextManager.GetFormattedText(51339, totalActualcapa.ToString(ConvertFormat(_kw_format)))
            g.DrawString(str, Me._normalFont, Brushes.Black, Me._colsD(DColKeys.系統名).Left + Me._normalFontWidth, yReal)
            yReal += Me._normalFontHeight
            'システム能力(kW)-暖房
            If _root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.海外版 AndAlso ts.OutdoorUnitDivision.CoolOnly Then
                str = _root.TextManager.GetFormattedText(51340).Replace("$$1kW", "")
            Else
                Dim totalActualcapa2 As Decimal = 0
                For i As Integer = 0 To ts.IndoorUnits.Count - 1
                    totalActualcapa2 += cc.IndoorUnitCalcResult(ts.IndoorUnits.ItemAt(i).Key).ActualCapacity_kw(CoolHeatKeys.暖房)
                Next
                str = _root.TextManager.GetFormattedText(51340, totalActualcapa2.ToString(ConvertFormat(_kw_format)))
            End If
            g.DrawString(str, Me._normalFont, Brushes.Black, Me._colsD(DColKeys.系統名).Left + Me._normalFontWidth, yReal)
            ' The flag is set only after the last summary line is drawn. The minimum-height rule
            ' at the end of the method depends on it.
            systemSummaryDrawn = True
            yReal += Me._normalFontHeight
        End If

        If ts.OutdoorUnits.Count = 0 Then
            outdoorDRAWCount = 1
        Else
            Dim hasSetUnit As Boolean = False
            ' The set unit is drawn only on the first pass for the system (_OutdoorIndex = 0) and
            ' needs 8 font heights free. hasSetUnit is set True even when the page check fails.
            If ts.SetOutdoorUnit IsNot Nothing And Me._OutdoorIndex = 0 Then
                'セット機の描画が終わっていない場合
                '決まったサイズで印刷しようとしている
                If Me._currentY + (Me._normalFontHeight * 8) > Me._drawArea.Bottom Then
                    'ページが書けるかどうか
                    ret = False
                Else
                    'セット機が存在する場合
                    odFlag = True
                    ' A fresh outdoor unit object is created with the set unit as its master, so
                    ' the set unit can be drawn by the same row routine as a real outdoor unit.
                    Dim od As Lorvolin.DocumentObjects.OutdoorUnit = _root.ObjectCreator.CreateOutdoorUnit
                    od.Master = ts.SetOutdoorUnit
                    ' The set unit row is passed True as the first-row flag and False as
                    ' hasSetUnit.
                    Call Me.SetOutdoorUnit_能力計算DLL(e, cc, ts, od, True, odFlag, False)
                    setoutdoordraw = True
                End If
                hasSetUnit = True
            End If
            ' The outdoor loop is skipped entirely if the set unit did not fit.
            If ret = True Then
                ' The loop starts at _OutdoorIndex and advances it only after a row is drawn, so a
                ' row that did not fit is retried on the next call.
                For ou As Integer = Me._OutdoorIndex To ts.OutdoorUnits.Count - 1
                    ' Each outdoor row needs 8 font heights. If they are not free, ret becomes
                    ' False and the indoor rows are skipped too.
                    If Me._currentY + (Me._normalFontHeight * 8) > Me._drawArea.Bottom Then
                        'ページが書けるかどうか
                        ret = False
                        Exit For
                    End If
                    Dim od As Lorvolin.DocumentObjects.OutdoorUnit = ts.OutdoorUnits.ItemAt(ou)
                    outdoorDRAWCount += 1
                    ' The first-row flag is True only for the first row this call draws. It is
                    ' False for every row when a set unit was already drawn above, and hasSetUnit
                    ' tells the row routine whether a set unit exists.
                    Call Me.SetOutdoorUnit_能力計算DLL(e, cc, ts, od, Not setoutdoordraw, odFlag, hasSetUnit)
                    setoutdoordraw = True
                    Me._OutdoorIndex += 1
                Next
            End If
        End If
        If ret = True Then
            ' After any outdoor row, a full-width rule separates the outdoor block from the indoor
            ' rows. SHDisplayMode picks which column ends the rule, here and at each later
            ' full-width rule.
            If setoutdoordraw = True Then
                Me._currentY += Me._normalFontTopSpace
                If _root.ActiveDocument.Properties.SHDisplayMode Then
                    g.DrawLine(Me._linePen, Me._colsD(DColKeys.番号_図番).Left, Me._currentY, Me._colsD(DColKeys.実能力_kcal_h_顕熱表示用_顕熱).Right, Me._currentY)
                Else
                    g.DrawLine(Me._linePen, Me._colsD(DColKeys.番号_図番).Left, Me._currentY, Me._colsD(DColKeys.実能力_kcal_h).Right, Me._currentY)
                End If
            End If
            If ts.IndoorUnits.Count = 0 Then
                indoorDRAWCount = 1
            Else
                ' Indoor rows resume from _IndoorIndex. Each needs 8 font heights free, and a
                ' failed check ends the loop with ret = False.
                For iu As Integer = Me._IndoorIndex To ts.IndoorUnits.Count - 1
                    If Me._currentY + (Me._normalFontHeight * 8) > Me._drawArea.Bottom Then
                        'ページが書けるかどうか
                        ret = False
                        Exit For
                    End If
                    Dim iui As Lorvolin.DocumentObjects.IndoorUnit = ts.IndoorUnits.ItemAt(iu)
                    indoorDRAWCount += 1

                    ' Every column key from 番号_図番 through 実能力_kcal_h_顕熱表示用_顕熱 is visited, and any
                    ' column for which exclusionCheck_DColKeys returns False is skipped.
                    For ctg As DColKeys = DColKeys.番号_図番 To DColKeys.実能力_kcal_h_顕熱表示用_顕熱
                        If Me.exclusionCheck_DColKeys(ctg) = False Then
                            Continue For
                        End If
                        ' Each column is filled twice: 冷房 for the upper line and 暖房 for the lower
                        ' line of the row.
                        For ch As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房

                            'ﾌﾟﾗﾝﾆﾝｸﾞでは暖房を出力しない
                            If _root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.海外版 AndAlso (ctg < DColKeys.番号_図番 OrElse ctg > DColKeys.冷暖房) AndAlso ts.OutdoorUnitDivision.CoolOnly AndAlso ch = CoolHeatKeys.暖房 Then
                                Continue For
                            End If

                            ' These are reset for each cell. Center is the default, so a case that
                            ' sets no alignment is centred, and a case that sets no text leaves
                            ' the cell blank.
                            Dim dval As Decimal = 0D
                            align = TextAlignKeys.Center
                            str = ""
                            Select Case ctg
                                Case DColKeys.番号_図番
                                    If ch = CoolHeatKeys.冷房 Then
                                        ' The number is 1-based, so a unit with IndexOf 0 prints
                                        ' "(1)". The 暖房 line of this column holds the drawing
                                        ' number, left-aligned.
                                        str = "(" & iui.IndexOf + 1 & ")"
                                    Else
                                        str = iui.DrawingNumber
                                        align = TextAlignKeys.Left
                                    End If
                                Case DColKeys.品番_室名
                                    If ch = CoolHeatKeys.冷房 Then
                                        str = iui.RoomName
                                    Else
                                        str = iui.Master.ModelName
                                    End If
                                    align = TextAlignKeys.Left
                                Case DColKeys.冷暖房
                                    str = _root.TextManager.GetText(If(ch = CoolHeatKeys.冷房, TextResourceKeys.冷房, TextResourceKeys.暖房))
                                Case DColKeys.定格能力
                                    dval = cc.IndoorUnitCalcResult(iui.Key).RatedCapacity(ch)
                                    str = dval.ToString(ConvertFormat(_kw_format))
                                    align = TextAlignKeys.Right
                                Case DColKeys.定格能力_顕熱表示用_潜熱
                                    dval = cc.IndoorUnitCalcResult(iui.Key).RatedCapacity(ch)
                                    str = dval.ToString(ConvertFormat(_kw_format))
                                    align = TextAlignKeys.Right
                                Case DColKeys.定格能力_顕熱表示用_顕熱
                                    If ch = CoolHeatKeys.冷房 Then
                                        ' Sensible-heat rated capacity exists only for 冷房. The 暖房
                                        ' line shows "-".
                                        dval = cc.IndoorUnitCalcResult(iui.Key).RatedCapacity_SH(ch)
                                        str = dval.ToString(ConvertFormat(_kw_format))
                                        align = TextAlignKeys.Right
                                    Else
                                        str = "-"
                                        align = TextAlignKeys.Center
                                    End If
                                Case DColKeys.空気条件_温度
                                    ' Units with AHUkitFlg set show "-" in this and each later
                                    ' per-unit calculation column instead of a value.
                                    If iui.MasterDivision.AHUkitFlg = False Then
                                        ' Summer values feed the 冷房 line and winter values the 暖房
                                        ' line.
                                        Dim val As Double = If(ch = CoolHeatKeys.冷房, iui.Temperature.DB.Summer, iui.Temperature.DB.Winter)
                                        str = val.ToString(ConvertFormat("0.0"))
                                        str += _root.TextManager.GetText(TextResourceKeys.度)
                                    Else
                                        str = "-"
                                        align = TextAlignKeys.Center
                                    End If
                                Case DColKeys.空気条件_湿度
                                    If iui.MasterDivision.AHUkitFlg = False Then
                                        Dim val As Double = If(ch = CoolHeatKeys.冷房, iui.Temperature.RH.Summer, iui.Temperature.RH.Winter)
                                        str = val.ToString(ConvertFormat("0"))
                                        str += _root.TextManager.GetText(TextResourceKeys.Percent)
                                    Else
                                        str = "-"
                                        align = TextAlignKeys.Center
                                    End If
                                Case DColKeys.空気条件_補正係数
                                    If iui.MasterDivision.AHUkitFlg = False Then
                                        dval = cc.IndoorUnitCalcResult(iui.Key).CapaEstimationByTemp(ch)
                                        str = dval.ToString(ConvertFormat("0.00"))
                                    Else
                                        str = "-"
                                        align = TextAlignKeys.Center
                                    End If
                                Case DColKeys.補正能力
                                    If iui.MasterDivision.AHUkitFlg = False Then
                                        dval = cc.IndoorUnitCalcResult(iui.Key).RevisionCapacity(ch)
                                        str = dval.ToString(ConvertFormat(_kw_format))
                                        align = TextAlignKeys.Right
                                    Else
                                        str = "-"
                                        align = TextAlignKeys.Center
                                    End If
                                Case DColKeys.配管相当長_高低差
                                    If iui.MasterDivision.AHUkitFlg = False Then
                                        ' Elevation and, in the next column, equivalent length are
                                        ' single values, so only the 冷房 line is filled and the 暖房
                                        ' line stays blank.
                                        If ch = CoolHeatKeys.冷房 Then
                                            dval = cc.IndoorUnitCalcResult(iui.Key).Elevation
                                            str = dval.ToString(ConvertFormat("0.0"))
                                        End If
                                    Else
                                        str = "-"
                                        align = TextAlignKeys.Center
                                    End If
                                Case DColKeys.配管相当長_相当長
                                    If iui.MasterDivision.AHUkitFlg = False Then
                                        If ch = CoolHeatKeys.冷房 Then
                                            dval = cc.IndoorUnitCalcResult(iui.Key)(CoolHeatKeys.冷房)
                                            str = dval.ToString(ConvertFormat("0.0"))
                                        End If
                                    Else
                                        str = "-"
                                        align = TextAlignKeys.Center
                                    End If
                                Case DColKeys.配管相当長_補正係数
                                    If iui.MasterDivision.AHUkitFlg = False Then
                                        dval = cc.IndoorUnitCalcResult(iui.Key).CapaEstimationByLength(ch)
                                        str = dval.ToString(ConvertFormat("0.00"))
                                    Else
                                        str = "-"
                                        align = TextAlignKeys.Center
                                    End If
                                    '機器によって電気ヒータがある
                                Case DColKeys.電気ヒータ
                                    If iui.MasterDivision.AHUkitFlg = False Then
                                        ' The heater capacity appears only on the 暖房 line, and
                                        ' only when it is positive. Otherwise the cell is left
                                        ' blank.
                                        If ch = CoolHeatKeys.暖房 And iui.Master.HeaterCapacity > 0 Then
                                            str = iui.Master.HeaterCapacity.ToString(ConvertFormat("0.00"))
                                        End If
                                    Else
                                        str = "-"
                                        align = TextAlignKeys.Center
                                    End If
                                Case DColKeys.実能力_kW
                                    If iui.MasterDivision.AHUkitFlg = False Then
                                        dval = cc.IndoorUnitCalcResult(iui.Key).ActualCapacity_kw(ch)
                                        str = dval.ToString(ConvertFormat(_kw_format))
                                        align = TextAlignKeys.Right
                                    Else
                                        str = "-"
                                        align = TextAlignKeys.Center
                                    End If
                                Case DColKeys.実能力_kcal_h
                                    If iui.MasterDivision.AHUkitFlg = False Then
                                        dval = cc.IndoorUnitCalcResult(iui.Key).ActualCapacity_kcal(ch)
                                        str = dval.ToString(ConvertFormat(_kcal_format))
                                        align = TextAlignKeys.Right
                                    Else
                                        str = "-"
                                        align = TextAlignKeys.Center
                                    End If
                                Case DColKeys.実能力_kW_顕熱表示用_潜熱
                                    If iui.MasterDivision.AHUkitFlg = False Then
                                        dval = cc.IndoorUnitCalcResult(iui.Key).ActualCapacity_kw(ch)
                                        str = dval.ToString(ConvertFormat(_kw_format))
                                        align = TextAlignKeys.Right
                                    Else
                                        str = "-"
                                        align = TextAlignKeys.Center
                                    End If
                                Case DColKeys.実能力_kcal_h_顕熱表示用_潜熱
                                    If iui.MasterDivision.AHUkitFlg = False Then
                                        dval = cc.IndoorUnitCalcResult(iui.Key).ActualCapacity_kcal(ch)
                                        str = dval.ToString(ConvertFormat(_kcal_format))
                                        align = TextAlignKeys.Right
                                    Else
                                        str = "-"
                                        align = TextAlignKeys.Center
                                    End If
                                Case DColKeys.実能力_kW_顕熱表示用_顕熱
                                    If iui.MasterDivision.AHUkitFlg = False Then
                                        If ch = CoolHeatKeys.冷房 Then
                                            dval = cc.IndoorUnitCalcResult(iui.Key).ActualCapacity_kw_SH(ch)
                                            str = dval.ToString(ConvertFormat(_kw_format))
                                            align = TextAlignKeys.Right
                                        Else
                                            str = "-"
                                            align = TextAlignKeys.Center
                                        End If
                                    Else
                                        str = "-"
                                        align = TextAlignKeys.Center
                                    End If
                                Case DColKeys.実能力_kcal_h_顕熱表示用_顕熱
                                    If iui.MasterDivision.AHUkitFlg = False Then
                                        If ch = CoolHeatKeys.冷房 Then
                                            dval = cc.IndoorUnitCalcResult(iui.Key).ActualCapacity_kcal_SH(ch)
                                            str = dval.ToString(ConvertFormat(_kcal_format))
                                            align = TextAlignKeys.Right
                                        Else
                                            str = "-"
                                            align = TextAlignKeys.Center
                                        End If
                                    Else
                                        str = "-"
                                        align = TextAlignKeys.Center
                                    End If
                            End Select
                            ' When the system's actual capacity is cancelled, every column key in
                            ' the two listed ranges is blanked after its value is computed, so
                            ' those cells draw nothing.
                            If ts.IsCancelActualCapacity Then
                                If (ctg >= DColKeys.定格能力 AndAlso ctg <= DColKeys.定格能力_顕熱表示用_顕熱) OrElse (ctg >= DColKeys.空気条件_補正係数 AndAlso ctg <= DColKeys.実能力_kcal_h_顕熱表示用_顕熱) Then
                                    str = ""
                                End If
                            End If

                            ' Empty text is neither measured nor drawn.
                            If str.Length > 0 Then
                                ' The measured width in _textSize sets the x position of centred
                                ' and right-aligned text.
                                Me._textSize = g.MeasureString(str, Me._normalFont)
                                Select Case align
                                    Case TextAlignKeys.Left
                                        If ch = CoolHeatKeys.冷房 Then

                                            ' The 冷房 line is drawn at one top space below the row
                                            ' top. The 暖房 line is drawn one font height plus two
                                            ' top spaces below it.
                                            g.DrawString(str, Me._normalFont, Brushes.Black, _
                                                         Me._colsD(ctg).Left + Me._normalFontWidth / 2, Me._currentY + Me._normalFontTopSpace)
                                        Else

                                            g.DrawString(str, Me._normalFont, Brushes.Black, _
                                                         Me._colsD(ctg).Left + Me._normalFontWidth / 2, _
                                                         Me._currentY + Me._normalFontHeight + (Me._normalFontTopSpace * 2))
                                        End If
                                    Case TextAlignKeys.Center
                                        If ch = CoolHeatKeys.冷房 Then

                                            ' Centred text starts half its width left of the
                                            ' column centre. For example, a 30-wide string in a
                                            ' column centred at 200 starts at 185.
                                            g.DrawString(str, Me._normalFont, Brushes.Black, _
                                                         Me._colsD(ctg).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
                                        Else
                                            g.DrawString(str, Me._normalFont, Brushes.Black, _
                                                         Me._colsD(ctg).Center - Me._textSize.Width / 2, _
                                                         Me._currentY + Me._normalFontHeight + (Me._normalFontTopSpace * 2))
                                        End If
                                    Case TextAlignKeys.Right
                                        If ch = CoolHeatKeys.冷房 Then

                                            ' Right-aligned text ends half a character width
                                            ' inside the column's right edge.
                                            g.DrawString(str, Me._normalFont, Brushes.Black, _
                                                         Me._colsD(ctg).Right - Me._textSize.Width - Me._normalFontWidth / 2, Me._currentY + Me._normalFontTopSpace)
                                        Else
                                            g.DrawString(str, Me._normalFont, Brushes.Black, _
                                                         Me._colsD(ctg).Right - Me._textSize.Width - Me._normalFontWidth / 2, _
                                                         Me._currentY + Me._normalFontHeight + (Me._normalFontTopSpace * 2))
                                        End If
                                End Select
                            End If

                        Next

                    Next
                    ' The rule between the two lines of a row is drawn as two segments, 冷暖房 to
                    ' 補正能力 and 配管相当長_補正係数 to the last column, so columns outside them keep one
                    ' undivided cell.
                    g.DrawLine(Me._linePen, Me._colsD(DColKeys.冷暖房).Left, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace, Me._colsD(DColKeys.補正能力).Right, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace)
                    If _root.ActiveDocument.Properties.SHDisplayMode Then
                        g.DrawLine(Me._linePen, Me._colsD(DColKeys.配管相当長_補正係数).Left, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace, Me._colsD(DColKeys.実能力_kcal_h_顕熱表示用_顕熱).Right, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace)
                    Else
                        g.DrawLine(Me._linePen, Me._colsD(DColKeys.配管相当長_補正係数).Left, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace, Me._colsD(DColKeys.実能力_kcal_h).Right, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace)
                    End If
                    ' Each indoor row is two font heights plus two top spaces tall. With a height
                    ' of 10 and a top space of 2, the cursor moves down 24.
                    Me._currentY += (Me._normalFontHeight * 2) + (Me._normalFontTopSpace * 2)
                    If _root.ActiveDocument.Properties.SHDisplayMode Then
                        g.DrawLine(Me._linePen, Me._colsD(DColKeys.番号_図番).Left, Me._currentY, Me._colsD(DColKeys.実能力_kcal_h_顕熱表示用_顕熱).Right, Me._currentY)
                    Else
                        g.DrawLine(Me._linePen, Me._colsD(DColKeys.番号_図番).Left, Me._currentY, Me._colsD(DColKeys.実能力_kcal_h).Right, Me._currentY)
                    End If
                    ' The index is advanced only once the row and its bottom rule are complete.
                    Me._IndoorIndex += 1
                Next
            End If
        End If

        '縦罫線
        For ctg As DColKeys = DColKeys.番号_図番 To DColKeys.実能力_kcal_h_顕熱表示用_顕熱
            ' Excluded columns get no vertical rule, matching the cells skipped above.
            If Me.exclusionCheck_DColKeys(ctg) = False Then
                Continue For
            End If
            ' Rules run from the table top to the current cursor, which is set before any
            ' minimum-height stretch below.
            g.DrawLine(Me._linePen, Me._colsD(ctg).Left, topCurrentY, Me._colsD(ctg).Left, Me._currentY)
        Next
        Me._currentTableUnderLine = Me._currentY
        ' When the summary block was drawn, the table is at least RowCount × (font height + top
        ' space) tall. With 10 and 2, that is 16 × 12 = 192 below the top line.
        If systemSummaryDrawn = True And Me._currentTableUnderLine < Me._currentTableTopLine + (RowCount * (Me._normalFontHeight + Me._normalFontTopSpace)) Then
            Me._currentTableUnderLine = Me._currentTableTopLine + (RowCount * (Me._normalFontHeight + Me._normalFontTopSpace))
        End If
        ' The cursor moves to the table's bottom, so the next content starts under any height
        ' added for the summary.
        Me._currentY = Me._currentTableUnderLine
        '枠罫線
        g.DrawRectangle(Me._linePen, _
                        Me._drawArea.Left, Me._currentTableTopLine, _
                        Me._drawArea.Width, Me._currentTableUnderLine - Me._currentTableTopLine)


        ' False means at least one row of this system is still undrawn.
        Return ret
    End Function
#End Region


End Class

End Namespace
