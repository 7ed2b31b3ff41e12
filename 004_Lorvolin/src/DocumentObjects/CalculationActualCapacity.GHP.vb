' CalcGHP fills the shared _outdoorResults, _indoorResults, _systemResult and _outdoorResultTotal
' fields with GHP capacities, running one pass for the 冷房 key and one for the 暖房 key. Each pass
' derives an indoor-to-outdoor size ratio and a coefficient from it. It then gets each outdoor
' unit's temperature-corrected capacity from one CalculationGHP instance, or copies it from a
' supplied EHP result for units whose master text matches the E or M pattern, and sums these into
' a system capacity. That total is then shared out to the indoor units by their temperature- and
' pipe-length-corrected capacities. NewCalcGHPColtBalancePattern and calGHP are reused, so every
' Calc_1 and Calc_3 call is preceded by Reset and then SetParameter. GetSensibleHeatActualCapacity
' and the psychrometric helpers below it split an indoor unit's actual capacity into its sensible
' part by searching blown-air temperatures.
Imports System.Data.OleDb
Imports System.Text.RegularExpressions

Namespace DocumentObjects
    Partial Public Class CalculationActualCapacity

        ''' <summary>
        ''' calcEHP is optional. When it is given, outdoor units matching the E/M text pattern take
        ''' their temperature-corrected capacity from it instead of from CalculationGHP, and hybrid
        ''' groups use a separate spreading rule. Returns True both when the calculation finishes
        ''' and when the system has no GHP temperature pattern.
        ''' </summary>
        Public Overloads Function CalcGHP(Optional calcEHP As CalculationActualCapacity = Nothing) As Boolean
            Dim result As Boolean = False

            'コイルの出力能力を計算するクラスオブジェクト
            Dim calGHP As CalculationGHP = Nothing

            ' One parameter variable is filled field by field and reused. Fields set in the
            ' outdoor loop, such as CalcPatternKey and the capacities, are still in it when the
            ' indoor loop adds the pipe fields and calls Calc_3.
            Dim NewCalcGHPColtBalancePattern As GHP_CalcParameterType

            ' A GHPTempCalcPatternID of zero or below on the outdoor division means there is
            ' nothing to compute. The method then returns True at once, so calGHP is only created
            ' when the code below can use it.
            Dim BisakusanPtn As Boolean = _ts.OutdoorUnitDivision.GHPTempCalcPatternID > 0

            If BisakusanPtn Then
                calGHP = New CalculationGHP(_ts, _cn)
            Else
                Return True
            End If

            Dim SYSTEM_CAP As Double = 0


            Dim sCoolTotalCapa As Double = 0
            ' Both passes use the same unit lists. SYSTEM_CAP, sCoolTotalCapa and the master
            ' totals are reset at the top of each pass, so cooling values never leak into the
            ' heating pass.
            For rt As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房

                ''空気調和基礎講座　P150
                SYSTEM_CAP = 0
                sCoolTotalCapa = 0
                Dim MasterCoolTotalCapa As Double = 0
                ' MasterCoolTotalCapa sums UnitSize/10 over the outdoor units. SYSTEM_CAP sums the
                ' rated capacity for this pass. sCoolTotalCapa sums only units whose master text
                ' matches the mode's G pattern and is the divisor for hybrid systems further down.
                For Each outdoor As OutdoorUnit In _ts.OutdoorUnits
                    MasterCoolTotalCapa += outdoor.Master.UnitSize / 10

                    SYSTEM_CAP += CType(outdoor.GetCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)), Double)

                    ' Domestic mode matches a 'G' as the third character after "x-". Overseas mode
                    ' matches a 'G' as the fifth character. Texts that fit neither pattern add
                    ' nothing to sCoolTotalCapa.
                    Select Case _ts.Document.Root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            If Regex.IsMatch(outdoor.Master.Text, "^.-G") Then
                                sCoolTotalCapa += CType(outdoor.GetCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)), Double)
                            End If
                        Case Root.ApplicationModeKeys.海外版
                            If Regex.IsMatch(outdoor.Master.Text, "^.-..G") Then
                                sCoolTotalCapa += CType(outdoor.GetCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)), Double)
                            End If
                    End Select

                Next

                Dim SYSTEM_INCAP As Double = 0  '内機能力の合計
                Dim MasterInCoolTotalCapa As Double = 0
                Dim TotalTemp As Double = 0.0
                ' Averages the indoor summer wet-bulb for 冷房 or the winter dry-bulb for 暖房, and
                ' sums the indoor UnitSize/10 in the same way as for the outdoor units.
                For Each indoor As IndoorUnit In _ts.IndoorUnits
                    TotalTemp += If(rt = PpgGlobalModule.CoolHeatKeys.冷房, indoor.Temperature.WB.Summer, indoor.Temperature.DB.Winter)

                    MasterInCoolTotalCapa += indoor.Master.UnitSize / 10
                    SYSTEM_INCAP += CType(indoor.GetCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)), Double)
                Next

                ' sTempInSum is the mean indoor temperature to 4 decimals. With no indoor units it
                ' stays 0 rather than dividing by zero.
                Dim sTempInSum As Double
                If _ts.IndoorUnits.Count > 0 Then
                    sTempInSum = Math.Round(TotalTemp / _ts.IndoorUnits.Count, 4, MidpointRounding.AwayFromZero)
                Else
                    sTempInSum = 0
                End If

                ''Pj10121-35
                Dim sInOutRatio As Double
                ' The connection ratio is indoor size total over outdoor size total. For example,
                ' 22.4 indoor over 28.0 outdoor gives 0.8. With no outdoor size it becomes 0.
                If MasterCoolTotalCapa > 0 Then

                    sInOutRatio = MasterInCoolTotalCapa / MasterCoolTotalCapa
                Else
                    sInOutRatio = 0
                End If

                ' For the large-space group keys in domestic mode, the ratio is taken from the
                ' system's percentage for this key instead of from unit sizes. At exactly 100% the
                ' indoor total is forced equal to the outdoor total, so IN_CAP matches OUT_CAP in
                ' the Calc_1 parameters.
                If _ts.Document.Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    If _ts.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S1_大空間 OrElse
                        _ts.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1大空間 OrElse
                         _ts.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大空間 OrElse
                        _ts.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大空間_リニューアル Then
                        sInOutRatio = _ts(CType(rt, PpgGlobalModule.CoolHeatKeys)) / 100

                        If sInOutRatio = 1 Then
                            MasterInCoolTotalCapa = MasterCoolTotalCapa
                        End If
                    End If
                End If

                ' sKeisu is a piecewise-linear coefficient that joins continuously at each break.
                ' For 冷房 it is 1 at a ratio of 1 or more, 0.1625r+0.8375 from 0.6 up, and 1.5583r
                ' below that, so both pieces give 0.935 at r=0.6 and r=0.8 gives 0.9675. For 暖房 it
                ' is 1 from 0.75 up and 1.3333r below, meeting 1.0 at 0.75.
                Dim sKeisu As Double
                If rt = PpgGlobalModule.CoolHeatKeys.冷房 Then
                    If sInOutRatio >= 1 Then
                        sKeisu = 1.0
                    ElseIf sInOutRatio >= 0.6 Then
                        sKeisu = 0.1625 * sInOutRatio + 0.8375
                    Else
                        sKeisu = 1.5583333333333336 * sInOutRatio
                    End If
                Else
                    If sInOutRatio >= 0.75 Then
                        sKeisu = 1.0
                    Else
                        sKeisu = 1.3333333333333333 * sInOutRatio
                    End If
                End If

                ' Only the one-decimal display value is stored on the system result. The unrounded
                ' sKeisu is still used below to spread capacity, so 0.9675 shows as 1.0 but scales
                ' by 0.9675.
                _systemResult.GHP_CapacityRatio =
                    CType(Math.Round(sKeisu, 1, MidpointRounding.AwayFromZero), Decimal)

                ' Sums only capacities computed through Calc_1 in this pass. Units that take their
                ' value from the EHP result skip the add via Continue For.
                Dim TotalGHPUnitCoeeActCapa As Double = 0 'pj10220-08

                ' 外気冷却時の実能力を計算する
                For Each rname In _outdoorResults.Values

                    ' The E/M pattern check mirrors the G check above. Domestic mode looks for 'E'
                    ' as the third character and overseas mode for 'M' as the fifth.
                    If Not calcEHP Is Nothing Then  'pj10220-08
                        Dim EulerRiseFlg As Boolean = False
                        Select Case _ts.Document.Root.ApplicationMode
                            Case Root.ApplicationModeKeys.国内
                                If Regex.IsMatch(rname.OutdoorUnit.Master.Text, "^.-E") Then
                                    EulerRiseFlg = True
                                End If
                            Case Root.ApplicationModeKeys.海外版
                                If Regex.IsMatch(rname.OutdoorUnit.Master.Text, "^.-..M") Then
                                    EulerRiseFlg = True
                                End If
                        End Select


                        '****************************************
                        ' ＥＨＰの温度補正計算書が存在する場合は
                        ' ＥＨＰの外気由の実能力(温度補正結果)をＧＨＰに適用する
                        '****************************************
                        If EulerRiseFlg AndAlso Not calcEHP.OutdoorUnitCalcResult(rname.OutdoorUnit.Key) Is Nothing Then       'pj10220-08
                            Dim coeeActCapaEHP = CType(calcEHP.TotalOutdoorUnitResult.CapaEstimationByTemp(CType(rt, PpgGlobalModule.CoolHeatKeys)), Double)
                            ' The EHP system-level temperature percentage is applied to this
                            ' unit's EHP rated capacity. For example, a rated 28.0 at 95 gives
                            ' 26.6. This unit is then left out of TotalGHPUnitCoeeActCapa.
                            rname.TempCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)) = CType(calcEHP.OutdoorUnitCalcResult(rname.OutdoorUnit.Key).RatedCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)) * coeeActCapaEHP / 100, Decimal)
                            ' The frost/defrost percentage is copied only for 暖房. The hybrid
                            ' branch below reads it when building TempCapacity2.
                            If rt = PpgGlobalModule.CoolHeatKeys.暖房 Then
                                rname.CapaEstimationByFrostDefrost(CType(rt, PpgGlobalModule.CoolHeatKeys)) = calcEHP.TotalOutdoorUnitResult.CapaEstimationByFrostDefrost(CType(rt, PpgGlobalModule.CoolHeatKeys))
                            End If
                            Continue For        'pj10220-08
                        End If          'pj10220-08
                    End If

                    ' The unit master's pattern ID wins, and the division's ID is used only when
                    ' the master gives 0.
                    NewCalcGHPColtBalancePattern.CalcPatternKey = rname.OutdoorUnit.Master.GHPTempCalcPatternID

                    If CType(NewCalcGHPColtBalancePattern.CalcPatternKey, Integer) = 0 Then
                        NewCalcGHPColtBalancePattern.CalcPatternKey = rname.OutdoorUnit.MasterDivision.GHPTempCalcPatternID
                    End If

                    NewCalcGHPColtBalancePattern.OUT_CAP_TRUE = rname.OutdoorUnit.Master.UnitSize / 10
                    NewCalcGHPColtBalancePattern.OUT_CAP = MasterCoolTotalCapa
                    ' The run mode enum is offset by one from the 冷房/暖房 key, so key 0 maps to mode
                    ' 1. OUT_TEMP picks the summer or winter outdoor dry-bulb from that mode.
                    NewCalcGHPColtBalancePattern.UNTEN_MODE = CType(rt + 1, CalcUntenModeEnum)
                    NewCalcGHPColtBalancePattern.OUT_TEMP = If(NewCalcGHPColtBalancePattern.UNTEN_MODE = CalcUntenModeEnum.gcum冷房, _ts.Temperature.DB.Summer, _ts.Temperature.DB.Winter)
                    NewCalcGHPColtBalancePattern.IN_TEMP = sTempInSum
                    NewCalcGHPColtBalancePattern.IN_CAP = MasterInCoolTotalCapa
                    NewCalcGHPColtBalancePattern.IN_CAP_TRUE = 0
                    ' Defaults to indoor coefficient pattern 2. The first outdoor master with
                    ' pattern 1, 3 or 4 overrides it, and masters that are Nothing or use other
                    ' values are skipped.
                    NewCalcGHPColtBalancePattern.GHPIndoorCoefPattern = 2

                    For Each outdoor As OutdoorUnit In _ts.OutdoorUnits
                        If Not outdoor.Master Is Nothing Then
                            If outdoor.Master.GHPIndoorCoefPattern = 1 _
                                OrElse outdoor.Master.GHPIndoorCoefPattern = 3 _
                                OrElse outdoor.Master.GHPIndoorCoefPattern = 4 Then
                                NewCalcGHPColtBalancePattern.GHPIndoorCoefPattern = outdoor.Master.GHPIndoorCoefPattern
                                Exit For
                            End If
                        End If
                    Next

                    ' calGHP is shared across units and passes, so Reset must come before
                    ' SetParameter. Otherwise state from the previous unit's calculation could
                    ' carry into this one.
                    calGHP.Reset()
                    calGHP.SetParameter(NewCalcGHPColtBalancePattern)

                    ' Calc_1 returns a percentage, and the flag tells it whether the connection
                    ' ratio is at most 1. For example, a rated 56.0 at 90 gives TempCapacity 50.4.
                    Dim coeeActCapa = calGHP.Calc_1(sInOutRatio <= 1)
                    rname.TempCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)) = CType(rname.OutdoorUnit.GetCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)) * coeeActCapa / 100, Decimal)
                    TotalGHPUnitCoeeActCapa += rname.TempCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)) 'pj10122-31

                Next

                Dim sSumSystem2 As Double = 0
                ' Hybrid groups are detected by group key per application mode. Only when a hybrid
                ' group also has an EHP result does the spreading use sCoolTotalCapa instead of
                ' SYSTEM_CAP.
                Dim IsHSystem As Boolean = False
                Select Case _ts.Document.Root.ApplicationMode
                    Case Root.ApplicationModeKeys.国内
                        If _ts.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッドシステム OrElse
                            _ts.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル Then
                            IsHSystem = True
                        End If
                    Case Root.ApplicationModeKeys.海外版
                        If _ts.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_ハイブリッド Then
                            IsHSystem = True
                        End If
                End Select
                If Not calcEHP Is Nothing AndAlso IsHSystem Then
                    Dim coeeSum As Double
                    ' coeeSum is the GHP units' corrected capacity over the rated capacity of the
                    ' G-pattern units only, so the EHP units' ratings do not dilute it. It is 0
                    ' when no unit matched the G pattern.
                    If sCoolTotalCapa > 0 Then
                        coeeSum = TotalGHPUnitCoeeActCapa / sCoolTotalCapa
                    Else
                        coeeSum = 0
                    End If
                    For Each rname In _outdoorResults.Values
                        Dim EulerRiseFlg As Boolean = False
                        Select Case _ts.Document.Root.ApplicationMode
                            Case Root.ApplicationModeKeys.国内
                                If Regex.IsMatch(rname.OutdoorUnit.Master.Text, "^.-E") Then
                                    EulerRiseFlg = True
                                End If
                            Case Root.ApplicationModeKeys.海外版
                                If Regex.IsMatch(rname.OutdoorUnit.Master.Text, "^.-..M") Then
                                    EulerRiseFlg = True
                                End If
                        End Select

                        ' E/M units keep their copied TempCapacity, reduced by the frost/defrost
                        ' percentage in 暖房 when one was copied. A zero percentage means none was
                        ' copied, and the value is then only rounded.
                        If EulerRiseFlg Then
                            ' Ｈシステムの場合
                            If rt = PpgGlobalModule.CoolHeatKeys.暖房 Then
                                If rname.CapaEstimationByFrostDefrost(CType(rt, PpgGlobalModule.CoolHeatKeys)) <> 0 Then
                                    rname.TempCapacity2(CType(rt, PpgGlobalModule.CoolHeatKeys)) = Math.Round(rname.TempCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)) * rname.CapaEstimationByFrostDefrost(CType(rt, PpgGlobalModule.CoolHeatKeys)) / 100, 2, MidpointRounding.AwayFromZero)
                                Else
                                    rname.TempCapacity2(CType(rt, PpgGlobalModule.CoolHeatKeys)) = Math.Round(rname.TempCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)), 2, MidpointRounding.AwayFromZero)
                                End If
                            Else
                                rname.TempCapacity2(CType(rt, PpgGlobalModule.CoolHeatKeys)) = Math.Round(rname.TempCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)), 2, MidpointRounding.AwayFromZero)
                            End If
                            'pj10220-08
                            sSumSystem2 += rname.TempCapacity2(CType(rt, PpgGlobalModule.CoolHeatKeys))
                        Else
                            ' Non-E/M units are scaled as rated × sKeisu × coeeSum and rounded to
                            ' 2 decimals.
                            rname.TempCapacity2(CType(rt, PpgGlobalModule.CoolHeatKeys)) = Math.Round(rname.OutdoorUnit.GetCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)) * sKeisu * coeeSum, 2, MidpointRounding.AwayFromZero)
                            sSumSystem2 += rname.TempCapacity2(CType(rt, PpgGlobalModule.CoolHeatKeys))
                        End If
                    Next
                Else

                    ' Without a hybrid EHP pairing, one system-wide factor applies to every unit.
                    ' For example, two units rated 56.0 with TempCapacity 50.4 each give coeeSum
                    ' 100.8/112 = 0.9. With sKeisu 0.9675 each TempCapacity2 is 56×0.9675×0.9 =
                    ' 48.762, which rounds to 48.76.
                    Dim coeeSum As Double
                    If SYSTEM_CAP > 0 Then
                        coeeSum = TotalGHPUnitCoeeActCapa / SYSTEM_CAP
                    Else
                        coeeSum = 0
                    End If


                    For Each rname In _outdoorResults.Values
                        rname.TempCapacity2(CType(rt, PpgGlobalModule.CoolHeatKeys)) = Math.Round(rname.OutdoorUnit.GetCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)) * sKeisu * coeeSum, 2, MidpointRounding.AwayFromZero)
                        sSumSystem2 += rname.TempCapacity2(CType(rt, PpgGlobalModule.CoolHeatKeys))
                    Next
                End If

                ' sSumSystem2 is the system capacity that the second indoor loop shares out. It is
                ' also stored, rounded, as this pass's outdoor temporary capacity.
                _systemResult.OutdoorTemporaryCapacity(CInt(rt)) = CType(Math.Round(sSumSystem2, 2, MidpointRounding.AwayFromZero), Decimal)


                ' A1 accumulates the corrected indoor capacities that serve as the denominator for
                ' each unit's share. A3 first holds the unit's elevation for PIPE_LEN_H and is
                ' later reused for the actual capacity.
                Dim A1 As Decimal = 0, A3 As Double
                For Each rname In _indoorResults.Values
                    A3 = rname.Elevation

                    ' 定格、暖房能力（標準）処理
                    ' （運転モードに関係なく暖房標準は１５℃壁とする）

                    If rt = PpgGlobalModule.CoolHeatKeys.冷房 Or Not BisakusanPtn Then
                        ' 定格能力（顕熱、潜熱）=定格能力（計算）
                        rname.RatedCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)) = CType(rname.IndoorUnit.GetCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)), Decimal)
                        rname.RatedCapacity_SH(CType(rt, PpgGlobalModule.CoolHeatKeys)) = CType(rname.IndoorUnit.GetCapacity_SH(CType(rt, PpgGlobalModule.CoolHeatKeys)), Decimal)

                        ' CalcNouryoku keeps the computed rated value. The CoolMax/HotMax
                        ' overrides below change only RatedCapacity and RatedCapacity_SH, so the
                        ' temperature and length corrections start from the value set here.
                        rname.CalcNouryoku(CInt(CType(rt, PpgGlobalModule.CoolHeatKeys))) = rname.RatedCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys))
                    Else
                        ' 定格能力（顕熱、潜熱）
                        rname.RatedCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)) = CType(calGHP.GetHotCapacity(rname.IndoorUnit, IndoorUnitHotCapacityTypeEnum.gciuhct標準, RatedCapacityTypes.潜熱), Decimal)

                        rname.RatedCapacity_SH(CType(rt, PpgGlobalModule.CoolHeatKeys)) = CType(calGHP.GetHotCapacity(rname.IndoorUnit, IndoorUnitHotCapacityTypeEnum.gciuhct標準, RatedCapacityTypes.顕熱), Decimal)

                        ' For 暖房 the rated total and sensible values use calGHP's standard
                        ' hot-capacity type, while CalcNouryoku uses its calculation type.
                        rname.CalcNouryoku(CInt(CType(rt, PpgGlobalModule.CoolHeatKeys))) = CType(calGHP.GetHotCapacity(rname.IndoorUnit, IndoorUnitHotCapacityTypeEnum.gciuhct計算, RatedCapacityTypes.潜熱), Decimal)
                    End If
                    ' 定格能力補正　国内のみ
                    ' 上記計算後に能力補正するため、
                    ' 計算処理下に補正処理をおく、但し、
                    ' 計算処理の前にAPCを０にクリアすること。

                    If rt = 0 Then
                        ' The override applies only when the master sets either maximum. Domestic
                        ' mode asks the master for a capacity paired with the typical outdoor
                        ' unit. Overseas mode sets both total and sensible rated capacity to the
                        ' maximum itself.
                        If (rname.IndoorUnit.Master.CoolMax > 0) Or (rname.IndoorUnit.Master.CoolMax2 > 0) Then

                            Select Case _ts.Document.Root.ApplicationMode

                                Case Root.ApplicationModeKeys.国内
                                    'PJ22-05-22 Pj2226-02
                                    rname.RatedCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)) = rname.IndoorUnit.Master.GetCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys), _ts.OutdoorUnits.Typical)
                                    rname.RatedCapacity_SH(CType(rt, PpgGlobalModule.CoolHeatKeys)) = rname.IndoorUnit.Master.GetCapacity_SH(CType(rt, PpgGlobalModule.CoolHeatKeys), _ts.OutdoorUnits.Typical)
                                Case Root.ApplicationModeKeys.海外版
                                    '冷暖時最大以上の場合、冷暖房最大値に制限する。
                                    rname.RatedCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)) = rname.IndoorUnit.Master.CoolMax
                                    rname.RatedCapacity_SH(CType(rt, PpgGlobalModule.CoolHeatKeys)) = rname.IndoorUnit.Master.CoolMax

                            End Select
                        End If

                    Else
                        If (rname.IndoorUnit.Master.HotMax > 0) Or (rname.IndoorUnit.Master.HotMax2 > 0) Then
                            Select Case _ts.Document.Root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    'PJ22-05-22 Pj2226-02
                                    rname.RatedCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)) = rname.IndoorUnit.Master.GetCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys), _ts.OutdoorUnits.Typical)
                                    rname.RatedCapacity_SH(CType(rt, PpgGlobalModule.CoolHeatKeys)) = rname.IndoorUnit.Master.GetCapacity_SH(CType(rt, PpgGlobalModule.CoolHeatKeys), _ts.OutdoorUnits.Typical)

                                Case Root.ApplicationModeKeys.海外版
                                    '冷暖時最大以上の場合、冷暖房最大値に制限する。
                                    rname.RatedCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)) = rname.IndoorUnit.Master.HotMax
                                    rname.RatedCapacity_SH(CType(rt, PpgGlobalModule.CoolHeatKeys)) = rname.IndoorUnit.Master.HotMax

                            End Select

                        End If


                    End If


                    ' 外気温度条件による能力計算 A5,A6（添付資料です）
                    If rt = 0 Then
                        ' The temperature correction is linear in the indoor temperature and
                        ' stored as a percentage. In 冷房 a wet-bulb of 19 gives 0.633346+0.36667 ≈
                        ' 1.00002, or about 100.0%. In 暖房 a dry-bulb of 20 gives 1.0 (100%) and 15
                        ' gives 1.05 (105%).
                        rname.CapaEstimationByTemp(CType(rt, PpgGlobalModule.CoolHeatKeys)) = CType((0.033334 * rname.IndoorUnit.Temperature.WB.Summer) + 0.36667, Decimal)
                    Else
                        rname.CapaEstimationByTemp(CType(rt, PpgGlobalModule.CoolHeatKeys)) = CType(((-0.01) * rname.IndoorUnit.Temperature.DB.Winter) + 1.2, Decimal)
                    End If
                    rname.CapaEstimationByTemp(CType(rt, PpgGlobalModule.CoolHeatKeys)) = rname.CapaEstimationByTemp(CType(rt, PpgGlobalModule.CoolHeatKeys)) * 100

                    'Pj20-30022
                    rname.TempNouryoku(CInt(CType(rt, PpgGlobalModule.CoolHeatKeys))) = (rname.CalcNouryoku(CInt(CType(rt, PpgGlobalModule.CoolHeatKeys))) * rname.CapaEstimationByTemp(CType(rt, PpgGlobalModule.CoolHeatKeys))) / 100


                    ' 気温低下による能力補正７－５　（Ａ２１→）
                    ' 内機配管相当長に対する補正＋冬期内機
                    Select Case _ts.SpecialSystemType
                        ' For the listed special system types, the over-90 or under-90 pipe
                        ' pattern depends on whether the first indoor unit's first incoming item
                        ' is a size-upped Tube. Failing that, it checks a size-upped Tube as the
                        ' second of exactly two items.
                        Case PpgGlobalModule.SpecialSystemTypes.SettaiAptSet, PpgGlobalModule.SpecialSystemTypes.SettaiAptKai

                            ' 一見計算＝゛物件中選択摂氏９０ｍ以上で\
                            '            主系統選択後に当計算を実施

                            ' 分みの場合、物件中選択摂氏９０超に関係なく管径上げとなる。
                            If _ts.IndoorUnits.Count > 0 AndAlso _
                               _ts.IndoorUnits.ItemAt(0).InItems.Count > 0 AndAlso
                               (TypeOf _ts.IndoorUnits.ItemAt(0).InItems(0) Is Tube) Then
                                ' Every branch falls back from the typical outdoor master's
                                ' pattern ID to the division's ID when the master gives 0. If the
                                ' outer condition fails, PipeCalcPatternID keeps whatever an
                                ' earlier iteration or pass left in it.
                                If CType(_ts.IndoorUnits.ItemAt(0).InItems(0), Tube).SizeUpped Then
                                    NewCalcGHPColtBalancePattern.PipeCalcPatternID = _ts.OutdoorUnits.Typical.Master.GHP_PipeCalcPatternID_Over90(CInt(rt))
                                    If NewCalcGHPColtBalancePattern.PipeCalcPatternID = 0 Then
                                        NewCalcGHPColtBalancePattern.PipeCalcPatternID = _ts.OutdoorUnitDivision.GHP_PipeCalcPatternID_Over90(CInt(rt))

                                    End If


                                Else
                                    ' 分みの上に打込がある場合で打込が
                                    ' 管径上げ対象の物件の場合、打込が
                                    ' 管径上げために分みの内機給ラインに
                                    ' 打込を選択し、上記処理で計算時を
                                    ' 出せないため、復活し、下記処理で
                                    ' 内機の実際の分み所の口径を
                                    ' チェックし、
                                    ' SIZE_UP_USER_SELECT＝￥０の時
                                    ' は内数機の下の分み所の口径を取得する

                                    If _ts.IndoorUnits.ItemAt(0).InItems.Count = 2 AndAlso _
                                       (TypeOf _ts.IndoorUnits.ItemAt(0).InItems(1) Is Tube) AndAlso
                                        CType(_ts.IndoorUnits.ItemAt(0).InItems(1), Tube).SizeUpped Then
                                        NewCalcGHPColtBalancePattern.PipeCalcPatternID = _ts.OutdoorUnits.Typical.Master.GHP_PipeCalcPatternID_Over90(CInt(rt))
                                        If NewCalcGHPColtBalancePattern.PipeCalcPatternID = 0 Then
                                            NewCalcGHPColtBalancePattern.PipeCalcPatternID = _ts.OutdoorUnitDivision.GHP_PipeCalcPatternID_Over90(CInt(rt))
                                        End If


                                    Else

                                        NewCalcGHPColtBalancePattern.PipeCalcPatternID = _ts.OutdoorUnits.Typical.Master.GHP_PipeCalcPatternID_Under90(CInt(rt))
                                        If NewCalcGHPColtBalancePattern.PipeCalcPatternID = 0 Then
                                            NewCalcGHPColtBalancePattern.PipeCalcPatternID = _ts.OutdoorUnitDivision.GHP_PipeCalcPatternID_Under90(CInt(rt))
                                        End If

                                    End If
                                End If
                            End If
                        ' For all other system types, the choice depends only on whether the
                        ' system's main tube is present and size-upped.
                        Case Else
                            ' 室内機配管相当長に対する補正
                            If Not _ts.MainTube Is Nothing AndAlso _ts.MainTube.SizeUpped Then  'PJ21-07020_情報拡張要請_09
                                'Pj20-30022
                                NewCalcGHPColtBalancePattern.PipeCalcPatternID = _ts.OutdoorUnits.Typical.Master.GHP_PipeCalcPatternID_Over90(CInt(rt))
                                If NewCalcGHPColtBalancePattern.PipeCalcPatternID = 0 Then
                                    NewCalcGHPColtBalancePattern.PipeCalcPatternID = _ts.OutdoorUnitDivision.GHP_PipeCalcPatternID_Over90(CInt(rt))
                                End If


                            Else
                                ' 通常計算
                                'Pj20-30022
                                NewCalcGHPColtBalancePattern.PipeCalcPatternID = _ts.OutdoorUnits.Typical.Master.GHP_PipeCalcPatternID_Under90(CInt(rt))
                                If NewCalcGHPColtBalancePattern.PipeCalcPatternID = 0 Then
                                    NewCalcGHPColtBalancePattern.PipeCalcPatternID = _ts.OutdoorUnitDivision.GHP_PipeCalcPatternID_Under90(CInt(rt))
                                End If

                            End If
                    End Select

                    ' 冷媒管長さによる能力計算 PL_WK, LEN_H　
                    NewCalcGHPColtBalancePattern.PIPE_LEN_H = A3

                    ' PIPE_LEN_L is read through the result's indexer with the 冷房 key in both
                    ' passes, while PIPE_LEN_H is the elevation taken above.
                    NewCalcGHPColtBalancePattern.PIPE_LEN_L = CDbl(rname(PpgGlobalModule.CoolHeatKeys.冷房))

                    ' 運転モード　C2_
                    NewCalcGHPColtBalancePattern.UNTEN_MODE = CType(rt + 1, CalcUntenModeEnum)

                    ' The mode is set again because the indoor loop runs after the outdoor loop in
                    ' the same pass, and the parameters are then re-applied before Calc_3. Calc_3
                    ' returns the pipe-length correction as a percentage.
                    calGHP.Reset()
                    calGHP.SetParameter(NewCalcGHPColtBalancePattern)
                    rname.CapaEstimationByLength(CType(rt, PpgGlobalModule.CoolHeatKeys)) = CType(calGHP.Calc_3, Decimal)


                    'Pj20-30022
                    rname.TempNouryoku2(CInt(CType(rt, PpgGlobalModule.CoolHeatKeys))) = (rname.TempNouryoku(CInt(CType(rt, PpgGlobalModule.CoolHeatKeys))) * rname.CapaEstimationByLength(CType(rt, PpgGlobalModule.CoolHeatKeys))) / 100           '室内機能力×内機配管相

                    ' 比計算用　各室の比率を計算するため、
                    ' 標準(状態)での各室合計を求めておく
                    A1 = A1 + rname.TempNouryoku2(CInt(CType(rt, PpgGlobalModule.CoolHeatKeys)))
                Next

                'Pj20-30022


                For Each rname In _indoorResults.Values


                    ' 比率計算
                    If A1 > 0 Then
                        'Pj20-30022
                        rname.Haibunritu(CInt(CType(rt, PpgGlobalModule.CoolHeatKeys))) = rname.TempNouryoku2(CInt(CType(rt, PpgGlobalModule.CoolHeatKeys))) / A1    '各室内機能力×内機配管相当長 / ＊全室合計
                    Else
                        ' When no indoor unit has positive corrected capacity, every share is 0,
                        ' so every actual capacity below starts from 0.
                        rname.Haibunritu(CInt(CType(rt, PpgGlobalModule.CoolHeatKeys))) = 0
                    End If


                    'Pj20-30022
                    A3 = sSumSystem2 * rname.Haibunritu(CInt(CType(rt, PpgGlobalModule.CoolHeatKeys))) * CType(rname.CapaEstimationByLength(CType(rt, PpgGlobalModule.CoolHeatKeys)), Double) / 100

                    'Pj20-30022
                    rname.TempNouryoku3(CInt(CType(rt, PpgGlobalModule.CoolHeatKeys))) = CType(A3, Decimal)

                    'Pj20-30022
                    If A3 > CType(rname.TempNouryoku(CInt(CType(rt, PpgGlobalModule.CoolHeatKeys))), Double) Then
                        ' The unit's share of the system capacity is capped at its
                        ' temperature-corrected capacity. For example, sSumSystem2 100 × share
                        ' 0.25 × length 96% gives 24, but a TempNouryoku of 22 caps it at 22.
                        ' TempNouryoku3 keeps the uncapped figure.
                        A3 = CType(rname.TempNouryoku(CInt(CType(rt, PpgGlobalModule.CoolHeatKeys))), Double)
                    End If

                    ' 2017/01/06 Ｈシステムの場合、温調機があれば温調機を能力に含める。
                    If rt = PpgGlobalModule.CoolHeatKeys.暖房 And CType(rname.IndoorUnit.Master.HeaterCapacity, Double) > 0 Then
                        ' In 暖房 only, any heater capacity on the indoor master is added after the
                        ' cap, so the heater is never limited by it.
                        A3 = A3 + CType(rname.IndoorUnit.Master.HeaterCapacity, Double)
                    End If

                    ' The sensible split is taken from this kW value, and both kcal figures are
                    ' derived from the kW values by multiplying by 860 and rounding to one
                    ' decimal.
                    rname.ActualCapacity_kw(CType(rt, PpgGlobalModule.CoolHeatKeys)) = CType(A3, Decimal) '室内機実能力(計算)=後処理現在の管理値

                    '顕熱実能力の取得
                    rname.ActualCapacity_kw_SH(CType(rt, PpgGlobalModule.CoolHeatKeys)) = GetSensibleHeatActualCapacity(rname.IndoorUnit, _ts, rt, rname.ActualCapacity_kw(CType(rt, PpgGlobalModule.CoolHeatKeys)))

                    rname.ActualCapacity_kcal(CType(rt, PpgGlobalModule.CoolHeatKeys)) = CType(Math.Round(A3 * 860, 1, MidpointRounding.AwayFromZero), Decimal)
                    rname.ActualCapacity_kcal_SH(CType(rt, PpgGlobalModule.CoolHeatKeys)) = Math.Round(rname.ActualCapacity_kw_SH(CType(rt, PpgGlobalModule.CoolHeatKeys)) * 860, 1, MidpointRounding.AwayFromZero)
                Next

            Next

            ' The outdoor totals are rebuilt from scratch for both keys after both passes have
            ' finished, summing rated, sensible-rated and both temporary capacities over every
            ' outdoor result.
            For rt As PpgGlobalModule.CoolHeatKeys = PpgGlobalModule.CoolHeatKeys.冷房 To PpgGlobalModule.CoolHeatKeys.暖房
                _outdoorResultTotal.RatedCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)) = 0
                _outdoorResultTotal.RatedCapacity_SH(CType(rt, PpgGlobalModule.CoolHeatKeys)) = 0

                _outdoorResultTotal.TempCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)) = 0
                _outdoorResultTotal.TempCapacity2(CType(rt, PpgGlobalModule.CoolHeatKeys)) = 0
                For Each r As OutdoorUnitCalcResult In _outdoorResults.Values
                    _outdoorResultTotal.RatedCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)) = _outdoorResultTotal.RatedCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)) + r.RatedCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys))
                    _outdoorResultTotal.RatedCapacity_SH(CType(rt, PpgGlobalModule.CoolHeatKeys)) = _outdoorResultTotal.RatedCapacity_SH(CType(rt, PpgGlobalModule.CoolHeatKeys)) + r.RatedCapacity_SH(CType(rt, PpgGlobalModule.CoolHeatKeys))

                    _outdoorResultTotal.TempCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)) = _outdoorResultTotal.TempCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)) + r.TempCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys))
                    _outdoorResultTotal.TempCapacity2(CType(rt, PpgGlobalModule.CoolHeatKeys)) = _outdoorResultTotal.TempCapacity2(CType(rt, PpgGlobalModule.CoolHeatKeys)) + r.TempCapacity2(CType(rt, PpgGlobalModule.CoolHeatKeys))
                    ' For E/M units TempCapacity2 is replaced by the rounded TempCapacity. This
                    ' happens after the unit's old TempCapacity2 has already been added to the
                    ' total, so the total reflects the value from the pass above.
                    Dim EulerRiseFlg As Boolean = False     '#Pj20-30022
                    Select Case _ts.Document.Root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            If Regex.IsMatch(r.OutdoorUnit.Master.Text, "^.-E") Then
                                EulerRiseFlg = True
                            End If
                        Case Root.ApplicationModeKeys.海外版
                            If Regex.IsMatch(r.OutdoorUnit.Master.Text, "^.-..M") Then
                                EulerRiseFlg = True
                            End If
                    End Select
                    If EulerRiseFlg Then
                        r.TempCapacity2(CType(rt, PpgGlobalModule.CoolHeatKeys)) = Math.Round(r.TempCapacity(CType(rt, PpgGlobalModule.CoolHeatKeys)), 2, MidpointRounding.AwayFromZero)
                    End If
                Next
            Next


            result = True
            Return result

        End Function

        ''' <summary>
        ''' GHP計算 補正後能力 顕熱計算
        ''' </summary>
        ''' <param name="iu"></param>
        ''' <param name="ts"></param>
        ''' <param name="reiDan"></param>
        ''' <param name="actualCapacity"></param>
        ''' <returns></returns>
        Public Function GetSensibleHeatActualCapacity(iu As IndoorUnit, ts As TubingSystem, reiDan As PpgGlobalModule.CoolHeatKeys, actualCapacity As Double) As Double
            '状態計算で使用する変数の宣言
            Dim setcount As Double = 0
            ' Treats whtcount/wt as the blown-air wet-bulb and setcount/mt as the blown-air
            ' dry-bulb, both starting at 1. Three searches run in order: wt until the total-heat
            ' ratio is within 0.99–1.01, mt until the humidity ratio is in that band, then mt
            ' upward until the sensible ratio is at most 1.01.
            Dim whtcount As Double = 0
            Dim operationTimeTempratio As Double = 0
            Dim operationTimeMaxTemperature As Double = 0

            setcount = 1
            whtcount = 1

            operationTimeTempratio = whtcount
            operationTimeMaxTemperature = setcount

            Dim wt As Double = operationTimeTempratio
            Dim mt As Double = operationTimeMaxTemperature
            Dim sdb As Double = iu.Temperature.DB.Summer
            Dim swb As Double = iu.Temperature.WB.Summer

            ' actualCapacity is rounded to 2 decimals before the searches. It is the denominator
            ' of both the total and the sensible ratios, and is the value returned when sensible
            ' would reach or exceed it.
            actualCapacity = Math.Round(actualCapacity, 2)

            ' Passed to the helpers as atmospheric pressure. Pvap's 1013.25 default is never used
            ' by these calls because a value is always supplied.
            Dim waritsu As Double = 101325
            Dim DsBs As Double = 0
            Dim DkBk As Double = 0
            Dim kekka As Double = 0

            ' The summer values assigned above are replaced here by winter intake temperatures
            ' when reiDan is not 0.
            If reiDan = 0 Then '冷房
                sdb = iu.Temperature.DB.Summer
                swb = iu.Temperature.WB.Summer
            Else '暖房
                sdb = iu.Temperature.DB.Winter
                swb = iu.Temperature.WB.Winter
            End If

            ' Raising the blown wet-bulb raises the blown enthalpy and shrinks the enthalpy drop.
            ' Coarse +0.1 steps therefore bring an over-large ratio down, and the finer −0.05
            ' steps bring it back up if it undershoots.
            DkBk = ConvergenceJudgmentWB(iu, actualCapacity, sdb, swb, mt, wt, waritsu)

            '収束しない時はwtを増やす。
            While DkBk > 1.01
                whtcount = whtcount + 0.1
                wt = whtcount
                DkBk = ConvergenceJudgmentWB(iu, actualCapacity, sdb, swb, mt, wt, waritsu)
            End While

            '実能力よりも出てしまった場合の微調整
            While DkBk < 0.99
                whtcount = whtcount - 0.05
                wt = whtcount
                DkBk = ConvergenceJudgmentWB(iu, actualCapacity, sdb, swb, mt, wt, waritsu)
            End While


            ' The second search holds wt and moves mt. Raising the blown dry-bulb at a fixed
            ' wet-bulb lowers relative humidity toward the master's target.
            DsBs = ConvergenceJudgmentDB(iu, mt, wt, waritsu)
            '収束しない時はstcountを増やす。
            While DsBs > 1.01
                setcount = setcount + 0.1
                mt = setcount
                DsBs = ConvergenceJudgmentDB(iu, mt, wt, waritsu)
            End While

            '実能力よりも出てしまった場合の微調整
            While DsBs < 0.99
                setcount = setcount - 0.05
                mt = setcount
                DsBs = ConvergenceJudgmentDB(iu, mt, wt, waritsu)
            End While


            ' The third search only raises mt, lowering the sensible capacity until it is at most
            ' 1.01 times the actual capacity. It does not correct an undershoot.
            kekka = ConvergenceJudgment(iu, actualCapacity, sdb, mt, wt, waritsu)
            '収束しない時はstcountを増やす。
            While kekka > 1.01
                setcount = setcount + 0.1
                mt = setcount
                kekka = ConvergenceJudgment(iu, actualCapacity, sdb, mt, wt, waritsu)
            End While


            ' A blown wet- or dry-bulb below 2 yields a sensible capacity of 0. A sensible ratio
            ' of 1 or more returns the total itself, so sensible never exceeds total. Otherwise
            ' the sensible capacity is recomputed at the final mt and wt.
            If ((wt < 2.0) Or (mt < 2.0)) Then
                Return 0
            Else
                If (kekka >= 1.0) Then
                    Return actualCapacity
                Else
                    Return ClacSensibleHeatActualCapacity(iu, sdb, mt, wt, waritsu)
                End If
            End If

        End Function

        '収束判定用のWBを求める処理
        Private Function ConvergenceJudgmentWB(iu As IndoorUnit, indoorCapacity As Double, intakeAirDB As Double, intakeAirWB As Double, blownAirDB As Double, blownAirWB As Double, atmosphericPressure As Double) As Double
            '全熱実能力計算
            Dim DkBk As Double = ClacTotalHeatActualCapacity(iu, intakeAirDB, intakeAirWB, blownAirDB, blownAirWB, atmosphericPressure) / indoorCapacity

            '収束判定
            Return DkBk
        End Function

        ''収束判定用のDBを求める処理
        Private Function ConvergenceJudgmentDB(iu As IndoorUnit, blownAirDB As Double, blownAirWB As Double, atmosphericPressure As Double) As Double
            ' The vapour pressure at the blown state over the saturation pressure at its dry-bulb
            ' gives relative humidity as a fraction.
            Dim PairByWb As Double = Pvap(blownAirDB, blownAirWB, atmosphericPressure)    '再熱器通過後のPairα算出
            Dim PairSat As Double = PWS(blownAirDB)           '再熱器通過後のの飽和水蒸気圧Pairsat算出
            Dim Spws As Double = PairByWb / PairSat          '再熱器通過後の相対温度求める
            Dim ShcRelativeHumidity As Double = iu.Master.ShcRelativeHumidity
            ' The master's ShcRelativeHumidity is treated as a percentage, so 0.9 against 90 gives
            ' 1.0 and counts as on target.
            Dim SDsBs As Double = Spws / ShcRelativeHumidity * 100          '再熱器通過後の相対温度求める
            Return SDsBs
        End Function

        ''' <summary>
        ''' The sensible capacity at the trial blown state is divided by the actual capacity, so
        ''' values above 1 mean the trial state removes too much sensible heat.
        ''' </summary>
        Private Function ConvergenceJudgment(iu As IndoorUnit, indoorCapacity As Double, intakeAirDB As Double,
                                        blownAirDB As Double, blownAirWB As Double, atmosphericPressure As Double) As Double
            Return ClacSensibleHeatActualCapacity(iu, intakeAirDB, blownAirDB, blownAirWB, atmosphericPressure) / indoorCapacity
        End Function

        '全熱実能力
        Private Function ClacTotalHeatActualCapacity(iu As IndoorUnit, intakeAirDB As Double, intakeAirWB As Double, blownAirDB As Double, blownAirWB As Double, atmosphericPressure As Double) As Double
            'ＰＩＤ４　１０　１８　ＨＡ　ステップ２－１．３を追加（Ｙ．Ｂ．）
            Dim HaHA1 As Double = Ha(intakeAirDB, intakeAirWB, atmosphericPressure)     '入口側エンタルピーを求める処理
            ' The enthalpy drop from intake to blown air, divided by 1+x2, multiplied by the flow
            ' from VVV and by 60/3600 (a net factor of 1/60), gives the total capacity, rounded to
            ' 2 decimals.
            Dim HaHA2 As Double = Ha(blownAirDB, blownAirWB, atmosphericPressure)     '再熱器通過後のエンタルビー
            Dim x2 As Double = XX(blownAirDB, blownAirWB, atmosphericPressure)      '状態点ｘ２
            'END

            Dim bb1 As Double = iu.Master.ShcAirVolume

            Dim Re As Double = iu.Master.ShcAirVolumeRatio
            ' The effective airflow is the master air volume scaled by the master's ratio. The
            ' same product is used in the sensible calculation, so both ratios share one airflow.
            Dim sw As Double = bb1 * Re  'Pj6
            Dim V As Double = VVV(blownAirDB, blownAirWB, atmosphericPressure, sw)

            'ＰＩＤ４　１０　１８　ＨＡ　ステップ２－１．３を追加（Ｙ．Ｂ．）'
            Dim KM1 As Double = (HaHA1 - HaHA2) / (1 + x2) * V * 60.0 / 3600.0

            Return Math.Round(KM1, 2)
        End Function

        '顕熱実能力
        Private Function ClacSensibleHeatActualCapacity(iu As IndoorUnit, intakeAirDB As Double,
                                        blownAirDB As Double, blownAirWB As Double, atmosphericPressure As Double) As Double
            'Pj1-0712
            Dim sAcm As Double = Cpa(blownAirDB, blownAirWB, atmosphericPressure) 'PJ2106-19 to9913-09
            'Pj1-0712
            Dim sWdra As Double = XX(blownAirDB, blownAirWB, atmosphericPressure)

            Dim bb1 As Double = iu.Master.ShcAirVolume
            Dim Re As Double = iu.Master.ShcAirVolumeRatio
            Dim sw As Double = bb1 * Re  'Pj6
            Dim V As Double = VVV(blownAirDB, blownAirWB, atmosphericPressure, sw)

            ' The sensible capacity is the dry-bulb drop times the humid specific heat from Cpa,
            ' with the same 1/(1+x) and flow scaling as the total-heat formula. It is not rounded
            ' here.
            Dim KS1 As Double = (intakeAirDB - blownAirDB) * sAcm / (1 + sWdra) * V * 60 / 3600

            Return KS1

        End Function

        'Pj1-0712
        Private Function Ha(db As Double, wb As Double, ap As Double) As Double
            ' Moist-air enthalpy from dry-bulb and humidity ratio: 1.006·t for the dry air plus
            ' (1.86·t + 2501)·x for the vapour.
            Dim har As Double = 1.006 * db + (1.86 * db + 2501) * XX(db, wb, ap)
            Return har 'エンタルピーを求める処理
        End Function

        '空気連述量ｘ２
        Private Function XX(db As Double, wb As Double, ap As Double) As Double
            ' Humidity ratio 0.622·Pv/(P−Pv), with Pv from Pvap at the given pressure. Pvap is
            ' evaluated twice with the same arguments.
            Return 0.622 * Pvap(db, wb, ap) / (ap - Pvap(db, wb, ap))
        End Function

        '飽和水蒸気圧力など
        Private Function PWS(wb As Double) As Double
            ' The temperature is converted to kelvin before the exponential fit.
            ' ConvergenceJudgmentDB passes a dry-bulb here, so the parameter is just a temperature
            ' in °C.
            Dim T As Double = wb + 273.15
            Dim saturationPressure As Double = Math.Exp(
                -5800.2206 / T + 1.3914993 - 0.048640239 * T + 0.000041764768 *
                (T ^ 2) - 0.000000014452093 * (T ^ 3) +
                6.545967299999999 * Math.Log(T))
            Return saturationPressure 'PWSの計算
        End Function

        ''' <summary>
        ''' pair is an optional Object. Nothing selects 1013.25, and any other value is converted to
        ''' Double.
        ''' </summary>
        Private Function Pvap(db As Double, wb As Double, Optional pair As Object = Nothing) As Double
            Dim pair_ As Double = 0

            If pair Is Nothing Then
                pair_ = 1013.25
            Else
                pair_ = CType(pair, Double)
            End If

            ' Psychrometric relation: vapour pressure is the saturation pressure at the wet-bulb
            ' minus Ka × pressure × (dry-bulb − wet-bulb). When DB equals WB the air is saturated.
            Const Ka As Double = 0.000662

            '状態点ｘ２ 飽和水蒸気圧　より　相対温度Φ=
            Dim vaporPressure As Double = PWS(wb) - (Ka * pair_ * (db - wb))

            Return vaporPressure
        End Function

        '空気の定圧比熱
        Private Function Cpa(db As Double, wb As Double, ap As Double) As Double
            ' Humid specific heat grows linearly with the humidity ratio. For example, x = 0.01
            ' gives 1.005 + 0.01884 = 1.02384.
            Return 1.005 + (1.884 * XX(db, wb, ap))
        End Function

        '500比容積
        Private Function VV(db As Double, wb As Double, ap As Double) As Double
            'Pj4（比容積)計算
            Dim v As Double = ((0.4555 * (XX(db, wb, ap) + 0.622) *
                                ((273.15 + db)) / 100))
            ' Specific volume from humidity ratio and absolute temperature. The ap argument
            ' affects the result only through XX.
            Return v

        End Function

        '500空気吹出し風量P7
        Private Function VVV(db As Double, wb As Double, ap As Double, vh As Double) As Double
            Dim VP7 As Double
            ' The airflow divided by VV/(1+x) gives the flow rate used by both capacity formulas.
            VP7 = vh / (VV(db, wb, ap) / (1 + XX(db, wb, ap)))


            Return VP7

        End Function

    End Class


End Namespace
