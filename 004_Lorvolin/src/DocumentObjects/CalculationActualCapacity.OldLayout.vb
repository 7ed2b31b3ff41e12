' Computes each indoor unit's actual cooling and heating capacity for the system held in _ts and
' writes kW and kcal values, total and sensible, into the results in _indoorResults.
' CalcPAC_OldLayout drives the work: for each unit and mode it settles the rated capacity, then
' takes a base capacity either straight from that rating or from GetEstimationCapacity's share of
' the outdoor capacity, then scales it by the temperature and length percentages.
' GetCapacityEstimationByTemp picks fitted formulas or a banded coefficient table by calculation
' pattern and outdoor unit size, and most heating paths multiply the result by a frost coefficient
' from _frostHeaterRevisions. The rating must be settled before the base capacity is read, because
' four patterns copy it directly.
Option Explicit On

Namespace DocumentObjects
    Partial Public Class CalculationActualCapacity

        ''' <summary>
        ''' 計算された定格能力を元に、ＰＡＣ専用のルールで実能力を算出します
        ''' </summary>
        ''' <returns>True: 正常終了 / False: 中断（計算に失敗している）</returns>
        ''' <remarks>過去の方式によって算出するものです</remarks>
        Private Function CalcPAC_OldLayout() As Boolean

            Dim preEstimationCapaC(_ts.OutdoorUnits.Count - 1) As Decimal
            Dim preEstimationCapaH(_ts.OutdoorUnits.Count - 1) As Decimal
            ' The pattern is read once here and decides both where the base capacity comes from
            ' and whether the scaled result is capped; GetCapacityEstimationByTemp reads the same
            ' key from _ts on its own.
            Dim calcPattern As CalcPatternKeys = Me._ts.OutdoorUnitDivision.CalcPatternKey

            '室内機出力に充当
            For Each calcResult As IndoorUnitCalcResult In Me._indoorResults.Values

                Dim iu As IndoorUnit = calcResult.IndoorUnit

                ' Visits every key from cooling to heating inclusive, so each result gets both
                ' modes filled in a single pass.
                For ch As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房

                    '能力未満運転
                    If ch = CoolHeatKeys.冷房 Then
                        ' The rating is only replaced when the master has a positive CoolMax or
                        ' CoolMax2. In domestic mode the master's capacity against the typical
                        ' outdoor unit is used only if it is positive, otherwise the existing
                        ' rating stays. In overseas mode both the total and sensible ratings
                        ' become CoolMax.
                        If iu.Master.CoolMax > 0 Or iu.Master.CoolMax2 > 0 Then

                            Select Case _ts.Document.Root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    If calcResult.IndoorUnit.Master.GetCapacity(CoolHeatKeys.冷房, Me._ts.OutdoorUnits.Typical) > 0 Then
                                        calcResult.RatedCapacity(CoolHeatKeys.冷房) = calcResult.IndoorUnit.Master.GetCapacity(CoolHeatKeys.冷房, Me._ts.OutdoorUnits.Typical)
                                    End If
                                Case Root.ApplicationModeKeys.海外版
                                    calcResult.RatedCapacity(CoolHeatKeys.冷房) = iu.Master.CoolMax
                                    calcResult.RatedCapacity_SH(CoolHeatKeys.冷房) = iu.Master.CoolMax
                            End Select

                        End If
                    Else
                        ' For heating, only domestic mode can change the rating; overseas mode
                        ' exits the Select and keeps whatever rating was already stored.
                        If iu.Master.HotMax > 0 Or iu.Master.HotMax2 > 0 Then

                            Select Case Me._ts.Document.Root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    If calcResult.IndoorUnit.Master.GetCapacity(CoolHeatKeys.暖房, Me._ts.OutdoorUnits.Typical) > 0 Then
                                        calcResult.RatedCapacity(CoolHeatKeys.暖房) = calcResult.IndoorUnit.Master.GetCapacity(CoolHeatKeys.暖房, Me._ts.OutdoorUnits.Typical)
                                    End If
                                Case Root.ApplicationModeKeys.海外版
                                    Exit Select

                                Case Else

                            End Select
                        End If

                    End If


                    'ベース能力
                    ' 単相エスパシオ対応を追加
                    ' スーパーエスパシオ対応
                    If calcPattern = CalcPatternKeys.Eエスパシオ OrElse
                            calcPattern = CalcPatternKeys.Eスーパーエスパシオ OrElse
                            calcPattern = CalcPatternKeys.PAC_P1 OrElse
                            calcPattern = CalcPatternKeys.AKR Then
                        ' These four patterns use the rated capacity as the base, so the overrides
                        ' above feed straight into the actual capacity; other patterns share out
                        ' outdoor capacity through GetEstimationCapacity.
                        calcResult.EstimationCapa_kw(ch) = calcResult.RatedCapacity(ch)
                    Else
                        calcResult.EstimationCapa_kw(ch) = GetEstimationCapacity(iu, ch = CoolHeatKeys.冷房)
                    End If

                    'temp換算係数
                    calcResult.CapaEstimationByTemp(ch) = GetCapacityEstimationByTemp(iu, ch = CoolHeatKeys.冷房, ch)

                    '長さ換算係数
                    calcResult.CapaEstimationByLength(ch) = GetCapacityEstimationByLength(iu, ch = CoolHeatKeys.冷房)

                    Dim tempActualCapacity As Decimal = 0
                    ' Both factors are percentages, so they are divided by 100 and multiplied.
                    ' Example: temperature 95.0 and length 98 give 0.95 × 0.98 = 0.931; a base of
                    ' 5.6 kW becomes 5.2136, later rounded to 5.21.
                    Dim NewCapaRate As Decimal = calcResult.CapaEstimationByTemp(ch) / 100D * calcResult.CapaEstimationByLength(ch) / 100D
                    tempActualCapacity = calcResult.EstimationCapa_kw(ch) * NewCapaRate
                    'PAC-PとAKRの場合、定格(外気温度-35℃編集で加重平均があるときはその値)とする
                    If (calcPattern = CalcPatternKeys.Eエスパシオ Or calcPattern = CalcPatternKeys.Eスーパーエスパシオ Or calcPattern = CalcPatternKeys.PAC_P1 Or
                        calcPattern = CalcPatternKeys.AKR) AndAlso ((Convert.ToDouble(NewCapaRate) > 1)) Then
                        ' For the four rating-based patterns a factor above 1 does not raise the
                        ' result; it falls back to the rating. Because their base already equals
                        ' the rating, their actual capacity before the heater is added never
                        ' exceeds the rating.
                        tempActualCapacity = calcResult.RatedCapacity(ch)
                    End If
                    ' 暖房加算
                    If ch = CoolHeatKeys.暖房 And iu.Master.HeaterCapacity > 0 Then
                        ' Heater capacity is added after scaling, so temperature and length
                        ' factors do not reduce it.
                        tempActualCapacity += iu.Master.HeaterCapacity
                    End If
                    ' 暖房計算の際、加算能力を本体と同時に考慮
                    calcResult.ActualCapacity_kw(ch) = Math.Round(tempActualCapacity, 2)

                    ' The sensible-heat value is derived from the already rounded total kW, so it
                    ' inherits that rounding.
                    calcResult.ActualCapacity_kw_SH(ch) = Math.Round(CDec(GetSensibleHeatActualCapacity(iu, Me._ts, ch, calcResult.ActualCapacity_kw(ch))), 2)

                    ' Uses the unrounded total with 860 kcal per kWh and rounds to one decimal, so
                    ' it can differ slightly from the rounded kW value times 860. Example: 5.2136
                    ' × 860 = 4483.696, stored as 4483.7.
                    calcResult.ActualCapacity_kcal(ch) = Math.Round(tempActualCapacity * 860, 1)

                    ' Unlike the total, the sensible kcal value is computed from the rounded
                    ' sensible kW.
                    calcResult.ActualCapacity_kcal_SH(ch) = Math.Round(calcResult.ActualCapacity_kw_SH(ch) * 860, 1)

                Next

            Next

            ' Every path through the loops reaches this return, so callers always receive True
            ' from this body.
            Return True

        End Function

        ''' <summary>
        ''' Returns the target unit's capacity scaled by the ratio of total outdoor capacity to
        ''' total indoor capacity, with a load-based uplift when the system load ratio is at least
        ''' 101. If any sum is zero or the load is below 101, the unit's own capacity comes back
        ''' unscaled, rounded to 2 decimals.
        ''' </summary>
        Private Function GetEstimationCapacity(ByVal iu As IndoorUnit, ByVal CoolFlag As Boolean) As Double

            'CanUseIndoorUnits 廃止によるコード作成 2014/07/15

            Dim sumOCapacity As Decimal = 0
            ' Sums the capacity of every outdoor unit in the system for the requested mode; this
            ' is the numerator of the share ratio.
            For Each ou As OutdoorUnit In _ts.OutdoorUnits
                sumOCapacity += ou.GetCapacity(If(CoolFlag, CoolHeatKeys.冷房, CoolHeatKeys.暖房))
            Next

            Dim sumCapacity As Decimal = 0
            ' The indoor total uses the same capped-capacity rules as the target unit below, so
            ' the ratio compares like with like.
            For Each ic As IndoorUnit In _ts.IndoorUnits
                If CoolFlag Then
                    '能力未満運転
                    ' 加算能力修正
                    If ic.Master.CoolMax > 0 Or ic.Master.CoolMax2 > 0 Then

                        Select Case _ts.Document.Root.ApplicationMode

                            ' 国内版加算能力反映
                            Case Root.ApplicationModeKeys.国内
                                sumCapacity += ic.Master.GetCapacity(CoolHeatKeys.冷房, Me._ts.OutdoorUnits.Typical)


                            Case Root.ApplicationModeKeys.海外版
                                ' Overseas mode counts CoolMax even when only CoolMax2 is
                                ' positive, so such a unit then contributes CoolMax as it stands.
                                sumCapacity += ic.Master.CoolMax

                            ' Any other application mode adds nothing for a unit with positive
                            ' maxima.
                            Case Else

                        End Select

                    Else

                        ' Units without maxima contribute their own cooling capacity.
                        sumCapacity += ic.GetCapacity(CoolHeatKeys.冷房)

                    End If
                Else
                    '能力未満運転
                    ' 加算能力修正
                    If ic.Master.HotMax > 0 Or ic.Master.HotMax2 > 0 Then

                        Select Case _ts.Document.Root.ApplicationMode

                            ' 国内版加算能力反映
                            Case Root.ApplicationModeKeys.国内
                                sumCapacity += ic.Master.GetCapacity(CoolHeatKeys.暖房, Me._ts.OutdoorUnits.Typical)


                            Case Root.ApplicationModeKeys.海外版
                                sumCapacity += ic.Master.HotMax

                            Case Else

                        End Select

                    Else

                        sumCapacity += ic.GetCapacity(CoolHeatKeys.暖房)

                    End If
                End If

            Next
            'target room capacity

            Dim mcap As Double
            '能力未満運転
            ' 加算能力修正
            If CoolFlag Then
                ' Target unit capacity follows the same three-way choice as the sum; in an
                ' application mode other than domestic or overseas mcap stays 0, so the method
                ' returns 0.
                If iu.Master.CoolMax > 0 Or iu.Master.CoolMax2 > 0 Then

                    Select Case _ts.Document.Root.ApplicationMode

                        ' 国内版加算能力反映
                        Case Root.ApplicationModeKeys.国内
                            mcap = CDbl(iu.Master.GetCapacity(CoolHeatKeys.冷房, Me._ts.OutdoorUnits.Typical))

                        Case Root.ApplicationModeKeys.海外版
                            mcap = CDbl(iu.Master.CoolMax)

                        Case Else

                    End Select

                Else

                    mcap = CDbl(iu.GetCapacity(CoolHeatKeys.冷房))


                End If

            Else
                If iu.Master.HotMax > 0 Or iu.Master.HotMax2 > 0 Then

                    Select Case _ts.Document.Root.ApplicationMode

                        ' 国内版加算能力反映
                        Case Root.ApplicationModeKeys.国内
                            mcap = CDbl(iu.Master.GetCapacity(CoolHeatKeys.暖房, Me._ts.OutdoorUnits.Typical))

                        Case Root.ApplicationModeKeys.海外版
                            mcap = CDbl(iu.Master.HotMax)

                        Case Else

                    End Select

                Else

                    mcap = CDbl(iu.GetCapacity(CoolHeatKeys.暖房))

                End If

            End If

            'total room load ratio 
            Dim ptemp As Double = Me._ts(CoolHeatKeys.冷房)

            ' ptemp is the system's cooling-keyed value and drives both the cooling and the
            ' heating branch below.
            Dim devided As Double
            ' Guards the division: if either total is zero the factor is 1 and the unit keeps its
            ' own capacity.
            If sumOCapacity = 0 Or sumCapacity = 0 Then
                devided = 1
            Else
                '補正1*補正2 = 補正3 に変更
                If CoolFlag Then
                    ' Below 101 no redistribution happens and the factor stays 1, even when the
                    ' outdoor and indoor totals differ.
                    If 101 <= ptemp Then

                        Select Case ptemp
                            'PLR1
                            Case 100 To 130
                                ' The uplift grows 0.25 percent per point above 100. Example:
                                ' ptemp 120, outdoor 28, indoor 33.6 gives 1.05 × 28 / 33.6 =
                                ' 0.875; mcap 5.6 then returns 4.9.
                                devided = (100 + 0.25 * (ptemp - 100)) / 100 * sumOCapacity / sumCapacity
                            Case Is > 130
                                ' Above 130 the uplift is held at its value for 130, namely 1.075.
                                devided = (100 + 0.25 * (130 - 100)) / 100 * sumOCapacity / sumCapacity
                            Case Else
                                devided = 1 * sumOCapacity / sumCapacity
                        End Select

                    Else

                        devided = 1

                    End If
                Else
                    ' 暖房時の容量制御対応
                    If 101 <= ptemp Then

                        Select Case ptemp
                            'PLR1
                            Case 100 To 130
                                ' Heating uses a smaller slope of 0.11 per point, so 120 gives
                                ' 1.022 and the cap at 130 gives 1.033.
                                devided = (100 + 0.11 * (ptemp - 100)) / 100 * sumOCapacity / sumCapacity
                            Case Is > 130
                                devided = (100 + 0.11 * (130 - 100)) / 100 * sumOCapacity / sumCapacity
                            Case Else
                                devided = 1 * sumOCapacity / sumCapacity
                        End Select

                    Else
                        devided = 1

                    End If
                End If
            End If

            ' The result is rounded to 2 decimals; the caller stores it as the base capacity.
            Return Math.Round((mcap * devided), 2)

        End Function

        ''' <summary>
        ''' 温度条件換算係数（PLR3）を設計環境から取得します
        ''' </summary>
        ''' <param name="iu"></param>
        ''' <param name="ReibouFlag"></param>
        ''' <param name="reiDan">一般機種の暖房引き当て方式用</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetCapacityEstimationByTemp(ByVal iu As IndoorUnit,
                                                     ByVal ReibouFlag As Boolean,
                                                     Optional ByVal reiDan As CoolHeatKeys = CoolHeatKeys.冷房) As Double

            ' capaTemp ends up as a percentage rounded to one decimal, which the caller divides by
            ' 100. A pattern not listed in the Select leaves it at 0, which zeroes the scaled
            ' capacity.
            Dim capaTemp As Double

            Select Case Me._ts.OutdoorUnitDivision.CalcPatternKey
                Case CalcPatternKeys.Eエスパシオ
                    Dim systemTemp As Double
                    Dim iutemp As Double
                    If ReibouFlag Then
                        ' Cooling formulas take the system's summer dry-bulb and the indoor unit's
                        ' summer wet-bulb temperature.
                        systemTemp = Localize.GetTemperature(Me._ts.Temperature.DB.Summer)
                        iutemp = Localize.GetTemperature(iu.Temperature.WB.Summer)

                        '冷房モード
                        'PLR3(外気35℃)
                        'PLR3(外気46℃)
                        'PLR3(外気16℃)

                        Select Case Me._ts.OutdoorUnits.Typical.Master.UnitSize
                            ' Unit sizes 40 to 160 have their own curve set; every other size uses
                            ' the Case Else curves.
                            Case 40 To 160
                                ' 外気温度条件
                                If systemTemp >= 34 Then
                                    ' At a system temperature of 34 or above, a quadratic in
                                    ' system temperature with coefficients linear in indoor
                                    ' temperature is used, plus 0.8.
                                    capaTemp = -(0.0083 * iutemp - 0.0195) * systemTemp ^ 2 + (0.525 * iutemp - 0.725) * systemTemp _
                                    - (6.6667 * iutemp - 71.389) + 0.8
                                Else
                                    ' capaTemp briefly holds a boundary temperature, not a
                                    ' percentage, and is overwritten on either branch. Example:
                                    ' indoor 19 gives a boundary of 10.0; system 20 lies above it,
                                    ' so the quadratic gives 107.8805, returned as 107.9.
                                    capaTemp = -1.6667 * iutemp + 41.667
                                    If systemTemp > capaTemp Then
                                        capaTemp = -(0.0008 * iutemp + 0.0003) * systemTemp ^ 2 + (-0.0333 * iutemp + 0.9) _
                                        * systemTemp + (3.6875 * iutemp + 38.672)
                                    Else
                                        ' At or below the boundary, the value depends only on
                                        ' indoor temperature.
                                        capaTemp = 3.3333 * iutemp + 46.667
                                    End If
                                End If

                            ' Other sizes switch curves at 35 and at 5; at 5 or below the same
                            ' indoor-only line is used.
                            Case Else
                                ' 外気温度条件
                                If systemTemp >= 35 Then
                                    capaTemp = -(0.0208 * iutemp - 0.2514) * (systemTemp) ^ 2 + (1.4792 * iutemp - 18.171) * systemTemp - (23.917 * iutemp - 383.7) - 0.8
                                ElseIf systemTemp > 5 Then
                                    capaTemp = -(0.0006 * iutemp - 0.0055) * systemTemp ^ 2 - (0.0058 * iutemp - 0.0392) * systemTemp + (3.3417 * iutemp + 46.848)
                                Else
                                    capaTemp = 3.3333 * iutemp + 46.667
                                End If

                        End Select
                    Else
                        Dim i As Integer
                        ' Cool-only systems get 100 for heating, but the frost correction after
                        ' this If is still applied to it.
                        If Me._ts.OutdoorUnitDivision.CoolOnly Then
                            capaTemp = 100
                        Else
                            systemTemp = Localize.GetTemperature(Me._ts.Temperature.DB.Winter)
                            iutemp = Localize.GetTemperature(iu.Temperature.DB.Winter)

                            Dim temp1 As Double
                            Select Case Me._ts.OutdoorUnits.Typical.Master.UnitSize
                                ' Sizes 40 to 80 use one curve below 0. From 0 up, a quadratic is
                                ' used below a boundary that moves with indoor temperature, capped
                                ' by a line in indoor temperature. Example: indoor 20 gives
                                ' boundary 7 and cap 100, so any system temperature of 7 or more
                                ' returns 100 before the frost factor.
                                Case 40 To 80
                                    If systemTemp < 0 Then
                                        'y=0.0267x2(iu)-0.025x(sys)2+2.9666x(sys)-1.75x(iu)+124.67
                                        capaTemp = 0.0267 * (systemTemp) ^ 2 + (-0.025 * iutemp + 2.9666) * systemTemp + (-1.75 * iutemp + 124.67)
                                    Else
                                        temp1 = -0.375 * iutemp + 14.5
                                        If systemTemp < temp1 Then
                                            'y=0.0146x2(iu)-0.1522x(sys)2+1.7096x(sys)-1.75x(iu)+124.74
                                            capaTemp = (0.0146 * iutemp - 0.3819) * systemTemp ^ 2 + (-0.123 * iutemp + 4.6046) * systemTemp + (-1.75 * iutemp + 124.74)
                                            temp1 = -2.25 * iutemp + 145
                                            ' The cap keeps the quadratic from rising above the
                                            ' flat value used past the boundary.
                                            If capaTemp > temp1 Then capaTemp = temp1
                                        Else
                                            capaTemp = -2.25 * iutemp + 145  '3.7778x2(iu)-2.25x(sys)+145
                                        End If
                                    End If
                                ' Sizes 112 to 160 switch at 3 and at the same boundary as above;
                                ' their quadratic subtracts 2.2 and is not capped.
                                Case 112 To 160
                                    'PAC-Pの計算式を採用
                                    '112,140
                                    '(0.0088x(iu)2 - 0.2133x(iu) + 2.48) * (sys)2 + (-0.1049x(iu)2+2.8779x(iu)-37.16) * (sys) + (0.2283x(iu)2-11.993x(iu)+289.31) + 4.4

                                    '160
                                    '(0.0113x(iu)2 - 0.2733x(iu) + 3.7467) * (sys)2 + (-0.1407x(iu)2+3.8417x(iu)-51.24) * (sys) + (0.2783x(iu)2-15.598x(iu)+353.72)-2.4
                                    If systemTemp <= 3 Then
                                        capaTemp = (0.0004 * iutemp + 0.0602) * systemTemp ^ 2 + (-0.0026 * iutemp + 2.8627) * systemTemp + (-1.4249 * iutemp + 108.92)
                                    Else
                                        temp1 = -0.375 * iutemp + 14.5
                                        If systemTemp < temp1 Then
                                            'y=-0.1152x2(iu)+0.8061x(sys)2+1.5489x(sys)-6.5103x(iu)-2.7569
                                            capaTemp = (-0.1152 * iutemp + 1.5489) * systemTemp ^ 2 + (0.8061 * iutemp - 6.5103) * systemTemp + (-2.7569 * iutemp + 123.09) - 2.2
                                        Else
                                            capaTemp = -2.25 * iutemp + 145
                                        End If
                                    End If
                                Case Else
                                    ' Remaining sizes switch at fixed system temperatures 2 and 7;
                                    ' from 7 up the same indoor-only line applies.
                                    If systemTemp < 2 Then
                                        '↓20 - 0.06 * ΔT1(iu)
                                        capaTemp = (0.0009 * iutemp - 0.0038) * systemTemp ^ 2 + (-0.0172 * iutemp + 2.0692) * systemTemp + (-1.9693 * iutemp + 123.88)
                                    ElseIf systemTemp < 7 Then
                                        '↓20 - 0.06 * ΔT1(iu)
                                        capaTemp = -(0.025 * iutemp - 0.0333) * systemTemp ^ 2 + (0.175 * iutemp + 3.1) * systemTemp + (-2.25 * iutemp + 121.67) '-2.7172x2(iu)+0.1667x(sys)2+2.7667x(sys)+0.0478x(iu)+123.8806
                                    Else
                                        capaTemp = -2.25 * iutemp + 145
                                    End If
                            End Select
                        End If

                        ' The frost correction always uses the winter dry-bulb, re-read here
                        ' because the cool-only path never set it.
                        systemTemp = Localize.GetTemperature(Me._ts.Temperature.DB.Winter)

                        Dim fhc As Double
                        ' Takes the coefficient of the first entry whose Temp is at or above the
                        ' system temperature, so the list order decides which band wins.
                        For i = 0 To _frostHeaterRevisions.Count - 1
                            If systemTemp <= _frostHeaterRevisions(i).Temp Then
                                fhc = _frostHeaterRevisions(i).Coefficient
                                Exit For
                            End If
                        Next

                        ' When no entry matches, the VB For leaves i at Count, and the last
                        ' entry's coefficient is used. The list must hold at least one entry: when
                        ' it is empty the loop is skipped, i stays 0 and this line reads index -1.
                        If i > _frostHeaterRevisions.Count - 1 Then fhc = _frostHeaterRevisions(_frostHeaterRevisions.Count - 1).Coefficient

                        ' The coefficient multiplies the percentage; for example 100 with a
                        ' coefficient of 0.9 becomes 90.
                        capaTemp *= fhc

                    End If


                ' Same structure as the previous pattern, with different curves for each
                ' temperature range and size group.
                Case CalcPatternKeys.Eスーパーエスパシオ
                    Dim systemTemp As Double
                    Dim iutemp As Double
                    If ReibouFlag Then
                        systemTemp = Localize.GetTemperature(Me._ts.Temperature.DB.Summer)
                        iutemp = Localize.GetTemperature(iu.Temperature.WB.Summer)

                        '冷房モード
                        'PLR3(外気35℃)
                        'PLR3(外気46℃)
                        'PLR3(外気16℃)
                        Select Case Me._ts.OutdoorUnits.Typical.Master.UnitSize
                            ' For sizes 40 to 160, 35 and above uses the same curve as the other
                            ' sizes; below it the boundary technique picks a quadratic or an
                            ' indoor-only line.
                            Case 40 To 160
                                ' 外気温度条件
                                If systemTemp >= 35 Then
                                    capaTemp = -(0.0208 * iutemp - 0.2514) * systemTemp ^ 2 + (1.4792 * iutemp - 18.171) * systemTemp _
                                    - (23.917 * iutemp - 383.7) - 0.8
                                Else
                                    capaTemp = -1.6667 * iutemp + 41.667
                                    ' capaTemp again holds a boundary temperature here before it
                                    ' is replaced by the percentage.
                                    If systemTemp > capaTemp Then
                                        capaTemp = -0.0144 * systemTemp ^ 2 - (0.0367 * iutemp - 0.9567) * systemTemp _
                                        + (3.6508 * iutemp + 39.296)
                                    Else
                                        capaTemp = 3.3333 * iutemp + 46.667
                                    End If
                                End If

                            Case Else
                                ' 外気温度条件
                                If systemTemp >= 35 Then
                                    capaTemp = -(0.0208 * iutemp - 0.2514) * (systemTemp) ^ 2 + (1.4792 * iutemp - 18.171) * systemTemp - (23.917 * iutemp - 383.7) - 0.8
                                ElseIf systemTemp > 5 Then
                                    capaTemp = -(0.0006 * iutemp - 0.0055) * systemTemp ^ 2 - (0.0058 * iutemp - 0.0392) * systemTemp + (3.3417 * iutemp + 46.848)
                                Else
                                    capaTemp = 3.3333 * iutemp + 46.667
                                End If

                        End Select
                    Else
                        Dim i As Integer
                        If Me._ts.OutdoorUnitDivision.CoolOnly Then
                            capaTemp = 100
                        Else
                            systemTemp = Localize.GetTemperature(Me._ts.Temperature.DB.Winter)
                            iutemp = Localize.GetTemperature(iu.Temperature.DB.Winter)

                            Dim temp1 As Double
                            Select Case Me._ts.OutdoorUnits.Typical.Master.UnitSize
                                ' Heating sizes 40 to 160: one curve below 0, then a quadratic
                                ' below a boundary of -0.75 × indoor + 22, capped by a line.
                                ' Example: indoor 20 gives boundary 7 and cap 100.04.
                                Case 40 To 160
                                    'PLR3(外気－10℃)＝(0.0026日＋0.0234) Xシステム温度の2乗 -(0.0125日-5.2165)xシステム温度-(3.75日-257)+100

                                    'PLR3(外気 0℃)＝⇒ - (0.0376×ΔT1 -0.3652）×システム温度^2 + (0.075×ΔT1 + 3.7188)×システム温度 - (3.75×ΔT1-256.94) -0.26
                                    If systemTemp < 0 Then
                                        'y=0.0013x2(iu)-0.0063x(sys)2+2.6083x(sys)-1.8753x(iu)+128.5
                                        capaTemp = (0.0013 * iutemp + 0.0117) * systemTemp ^ 2 + (-0.0063 * iutemp + 2.6083) * systemTemp + (-1.8753 * iutemp + 128.5)
                                    Else
                                        temp1 = -0.75 * iutemp + 22
                                        If systemTemp < temp1 Then
                                            'y=-0.0376x2(iu)+0.0752x(sys)2+3.7188x(sys)-3.75x(iu)+128.47
                                            capaTemp = -(0.0188 * iutemp - 0.1826) * systemTemp ^ 2 + (0.0375 * iutemp + 1.8594) * systemTemp + (-1.875 * iutemp + 128.47)
                                            temp1 = -2.4375 * iutemp + 148.92 - 0.13
                                            If capaTemp > temp1 Then capaTemp = temp1
                                        Else
                                            capaTemp = -2.4375 * iutemp + 148.92 - 0.13  'PLR3(外気40)＝-4.875日+148.89  0.0008日2+0.013日
                                        End If
                                    End If

                                ' Other sizes switch at 2 and 7; the middle range uses
                                ' coefficients quadratic in indoor temperature.
                                Case Else
                                    If systemTemp < 2 Then
                                        '↓20 - 0.06 * ΔT1(iu)
                                        capaTemp = (-0.0013 * iutemp + 0.0428) * systemTemp ^ 2 + (-0.0468 * iutemp + 2.4975) * systemTemp + (-1.651 * iutemp + 122.83)

                                        'y=0.001x2(iu)-0.0045x(sys)2+1.1363x(sys)+0.1335x(iu)+98.598
                                    ElseIf systemTemp < 7 Then
                                        '↓20 - 0.06 * ΔT1(iu)
                                        capaTemp = -(-0.0052 * iutemp ^ 2 + 0.1957 * iutemp - 1.5325) * systemTemp ^ 2 + (-0.0469 * iutemp ^ 2 + 1.6625 * iutemp - 10.4) * systemTemp + (0.0729 * iutemp ^ 2 - 4.2925 * iutemp + 142.68) '-2.7172x2(iu)+0.1667x(sys)2+2.7667x(sys)+0.0478x(iu)+123.8806
                                    Else
                                        capaTemp = -2.25 * iutemp + 145
                                    End If
                            End Select
                        End If

                        systemTemp = Localize.GetTemperature(Me._ts.Temperature.DB.Winter)
                        Dim fhc As Double
                        For i = 0 To _frostHeaterRevisions.Count - 1
                            If systemTemp <= _frostHeaterRevisions(i).Temp Then
                                fhc = _frostHeaterRevisions(i).Coefficient
                                Exit For
                            End If
                        Next

                        If i > _frostHeaterRevisions.Count - 1 Then fhc = _frostHeaterRevisions(_frostHeaterRevisions.Count - 1).Coefficient

                        capaTemp *= fhc

                    End If

                ' Both variants share one linear cooling formula and split only for heating.
                Case CalcPatternKeys.B1エスパシオ, CalcPatternKeys.B1スーパーエスパシオ
                    Dim systemTemp As Double
                    Dim iutemp As Double

                    If ReibouFlag Then
                        systemTemp = Localize.GetTemperature(Me._ts.Temperature.DB.Summer)
                        iutemp = Localize.GetTemperature(iu.Temperature.WB.Summer)

                        ' Linear in both temperatures. Example: indoor wet-bulb 19 and system 35
                        ' give 54.2127 − 28 + 73.7878 = 100.0005, returned as 100.0.
                        capaTemp = (2.8533 * iutemp + (-0.8) * systemTemp + 73.7878)

                    Else

                        systemTemp = Localize.GetTemperature(Me._ts.Temperature.DB.Winter)
                        iutemp = Localize.GetTemperature(iu.Temperature.DB.Winter)


                        ' Unlike the other patterns, this heating branch has no cool-only
                        ' shortcut, so cool-only systems still get the formula value.
                        If Me._ts.OutdoorUnitDivision.CalcPatternKey = CalcPatternKeys.B1エスパシオ Then

                            Select Case Me._ts.OutdoorUnits.Typical.Master.UnitSize
                                ' Each listed size group has a flat value above its own boundary
                                ' and a line below it. Example: size 40 with indoor 20 gives
                                ' boundary 7, so a system temperature of 7 returns 175 − 75 = 100.
                                Case 40, 63, 80, 112, 140, 160
                                    If systemTemp >= (-0.75 * iutemp + 22) Then
                                        capaTemp = (-3.75 * iutemp + 175)
                                    Else
                                        capaTemp = (0.0053 * iutemp + 1.7148) * systemTemp - 2.412 * iutemp + 135.72
                                    End If

                                Case 45, 50, 56
                                    If systemTemp >= (-0.5 * iutemp + 12) Then
                                        capaTemp = (-3.75 * iutemp + 175)
                                    Else
                                        capaTemp = (-0.0044 * iutemp + 2.4393) * systemTemp - 2.5663 * iutemp + 146.6
                                    End If

                                Case 224, 280
                                    If systemTemp >= (-0.75 * iutemp + 22) Then
                                        capaTemp = (-3.75 * iutemp + 175)
                                    Else
                                        capaTemp = (0.0052 * iutemp + 1.7492) * systemTemp - 2.3959 * iutemp + 134.99
                                    End If

                                ' Unlisted sizes leave capaTemp at 0, which stays 0 after the
                                ' frost factor.
                                Case Else

                            End Select

                        Else
                            ' The other variant uses one boundary, 27 minus indoor temperature,
                            ' for all sizes.
                            If systemTemp >= (-iutemp + 27) Then
                                capaTemp = (-3.75 * iutemp + 175)
                            Else
                                capaTemp = (0.0018 * iutemp + 1.262) * systemTemp - 2.4654 * iutemp + 140.25
                            End If

                        End If


                        ' Re-reads the winter dry-bulb for the frost lookup, which follows the
                        ' same first-match and last-entry fallback rules as above.
                        systemTemp = Localize.GetTemperature(Me._ts.Temperature.DB.Winter)

                        Dim i As Integer
                        Dim fhc As Double
                        For i = 0 To _frostHeaterRevisions.Count - 1
                            If systemTemp <= _frostHeaterRevisions(i).Temp Then
                                fhc = _frostHeaterRevisions(i).Coefficient
                                Exit For
                            End If
                        Next

                        If i > _frostHeaterRevisions.Count - 1 Then fhc = _frostHeaterRevisions(_frostHeaterRevisions.Count - 1).Coefficient

                        capaTemp *= fhc

                    End If


                Case CalcPatternKeys.PAC_P1, CalcPatternKeys.AKR
                    ' Cool-only heating returns 100 with no frost correction, unlike the two
                    ' patterns above.
                    If Not ReibouFlag AndAlso Me._ts.OutdoorUnitDivision.CoolOnly Then
                        capaTemp = 100

                    Else
                        Dim systemTemp As Double
                        Dim iutemp As Double

                        If ReibouFlag Then
                            systemTemp = Localize.GetTemperature(Me._ts.Temperature.DB.Summer)
                            iutemp = Localize.GetTemperature(iu.Temperature.WB.Summer)

                        Else
                            ' For AKR, heating is evaluated against the outdoor winter wet-bulb;
                            ' the other pattern uses dry-bulb.
                            If Me._ts.OutdoorUnitDivision.CalcPatternKey = CalcPatternKeys.AKR Then
                                systemTemp = Localize.GetTemperature(Me._ts.Temperature.WB.Winter)

                            Else
                                systemTemp = Localize.GetTemperature(Me._ts.Temperature.DB.Winter)

                            End If
                            iutemp = Localize.GetTemperature(iu.Temperature.DB.Winter)

                        End If

                        ' The coefficient table is chosen by reiDan, while ReibouFlag chose the
                        ' temperatures, so callers must pass matching values as CalcPAC_OldLayout
                        ' does. If no band matches, the newly constructed record is used as it is.
                        Dim lastRecord As New Single_pac_Actual_Capacity
                        For Each v As Single_pac_Actual_Capacity In Me._singlePacActualCapacitys(reiDan).Values
                            ' 外気の温度換算基準温度条件を能力台数に拡張
                            If v.MinOutdoorTempCondition = 0 AndAlso v.MaxOutdoorTempCondition = 0 Then

                                ' A condition flag of 0 makes that bound exclusive; the first
                                ' record whose band contains the system temperature wins.
                                If (v.MinOutdoorTemp < systemTemp AndAlso systemTemp < v.MaxOutdoorTemp) Then
                                    lastRecord = v
                                    Exit For
                                End If
                            ElseIf v.MinOutdoorTempCondition = 1 AndAlso v.MaxOutdoorTempCondition = 0 Then

                                If (v.MinOutdoorTemp <= systemTemp AndAlso systemTemp < v.MaxOutdoorTemp) Then
                                    lastRecord = v
                                    Exit For
                                End If
                            ElseIf v.MinOutdoorTempCondition = 0 AndAlso v.MaxOutdoorTempCondition = 1 Then

                                If (v.MinOutdoorTemp < systemTemp AndAlso systemTemp <= v.MaxOutdoorTemp) Then
                                    lastRecord = v
                                    Exit For
                                End If
                            Else

                                ' The final branch covers every other flag combination, including
                                ' both flags set to 1, and treats both bounds as inclusive.
                                If (v.MinOutdoorTemp <= systemTemp AndAlso systemTemp <= v.MaxOutdoorTemp) Then
                                    lastRecord = v
                                    Exit For
                                End If
                            End If
                        Next
                        ' Percentage = (V1·i² + V2·i + V3)·s + V4·i² + V5·i + V6, with i the
                        ' indoor temperature and s the system temperature.
                        capaTemp = (lastRecord.Value1 * iutemp ^ 2 + lastRecord.Value2 * iutemp + lastRecord.Value3) * systemTemp _
                        + lastRecord.Value4 * iutemp ^ 2 + lastRecord.Value5 * iutemp + lastRecord.Value6

                        ' Frost correction applies only to heating, using the same temperature
                        ' kind chosen for the lookup.
                        If Not ReibouFlag Then
                            ' 霜取り運転で外気温計算
                            If Me._ts.OutdoorUnitDivision.CalcPatternKey = CalcPatternKeys.AKR Then

                                systemTemp = Localize.GetTemperature(Me._ts.Temperature.WB.Winter)
                            Else

                                systemTemp = Localize.GetTemperature(Me._ts.Temperature.DB.Winter)
                            End If

                            Dim i As Integer
                            Dim fhc As Double
                            For i = 0 To _frostHeaterRevisions.Count - 1
                                ' 霜取り運転で外気温計算
                                If Me._ts.OutdoorUnitDivision.CalcPatternKey = CalcPatternKeys.AKR Then

                                    ' AKR compares against each entry's Temp, the other pattern
                                    ' against TempDB; in both cases the first matching entry wins.
                                    If systemTemp <= _frostHeaterRevisions(i).Temp Then
                                        fhc = _frostHeaterRevisions(i).Coefficient
                                        Exit For
                                    End If

                                Else
                                    If systemTemp <= _frostHeaterRevisions(i).TempDB Then
                                        fhc = _frostHeaterRevisions(i).Coefficient
                                        Exit For
                                    End If

                                End If

                            Next

                            ' Same fallback as the other patterns: with no match the last entry's
                            ' coefficient is used.
                            If i > _frostHeaterRevisions.Count - 1 Then fhc = _frostHeaterRevisions(_frostHeaterRevisions.Count - 1).Coefficient

                            capaTemp *= fhc
                        End If

                    End If

                ' The general pattern has no unit-size split and no frost correction in either
                ' mode.
                Case CalcPatternKeys.一般

                    If ReibouFlag Then  '冷房

                        ' 外気の温度換算基準温度条件を能力台数に拡張
                        Dim systemTemp As Double = Localize.GetTemperature(Me._ts.Temperature.DB.Summer)
                        Dim iutemp As Double = Localize.GetTemperature(iu.Temperature.WB.Summer)
                        ' A cubic in system temperature plus 3.33 per degree of indoor wet-bulb
                        ' above 16. Example: system 35 and indoor 19 give 90.0101 + 9.99, returned
                        ' as 100.0.
                        Dim temp1 As Double = 105.7791 - 0.4997 * systemTemp + 0.013687 * (systemTemp) ^ 2 - 0.00035093 * systemTemp ^ 3
                        capaTemp = temp1 + 3.33 * (iutemp - 16)  'ΔT2(iu)+(1.2722(T2(iu)-16))      -2.028の式を採用 -0.01*iutemp^2+0.518*iutemp+102.378
                    Else  '暖房
                        Dim systemTemp As Double = Localize.GetTemperature(Me._ts.Temperature.WB.Winter)
                        Dim iutemp As Double = Localize.GetTemperature(iu.Temperature.DB.Winter)
                        ' Heating is linear in outdoor wet-bulb with a slope that depends on
                        ' indoor dry-bulb. Example: indoor 20 and system 6 give 2.45 × 6 − 18 +
                        ' 103.3 = 100.0.
                        Dim temp1 As Double = (-0.01 * iutemp + 2.65) * systemTemp
                        capaTemp = temp1 - 0.9 * iutemp + 103.3  '-1.932x2+61.924x+774.52
                    End If
            End Select

            ' Every branch is rounded to one decimal here, after any frost coefficient has been
            ' applied.
            Return Math.Round(capaTemp, 1)

        End Function

    End Class

End Namespace
