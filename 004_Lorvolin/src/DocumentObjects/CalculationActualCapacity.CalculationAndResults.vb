' Computes actual-capacity results for one tubing system in a fixed order: outdoor rated
' capacities are summed, then sometimes replaced by fixed per-cycle values, then indoor units are
' collected with their longest connected tube length, and finally one capacity calculator is
' chosen by energy type, calculation pattern and application mode. Calculation rebuilds the shared
' result fields each time it runs, and the read-only members only expose those fields. Callers
' should therefore run Calculation before reading results, and after any change to the system.
Imports PPGDS.Kernel.PpgGlobalModule
Imports System.Text

Namespace DocumentObjects
    Partial Public Class CalculationActualCapacity

        Public Function Calculation(Optional ByVal mode As CalculatingExceptionMode = CalculatingExceptionMode.None, Optional ByVal type As EnergyTypes = EnergyTypes.All, Optional ByVal calcEHP As CalculationActualCapacity = Nothing) As Boolean

            ' Stays False unless a calculator below is actually invoked, so the caller can tell
            ' that only base totals were produced.
            Dim ret As Boolean = False

            ' Returning here leaves every result field as it was after the previous run, so stale
            ' results remain visible.
            If _ts.OutdoorUnitDivision Is Nothing Then
                Return False
            End If

            '合計結果
            _systemResult = New TubingSystemCalcResult(_ts)
            ' Starts the system length at zero so the indoor loop below can keep a running
            ' maximum.
            _systemResult.Length(CoolHeatKeys.冷房) = 0
            _systemResult.Temperature.Import(_ts.Temperature)

            _outdoorResultTotal = New OutdoorUnitCalcResult

            '子機ごとに
            _outdoorResults = New Dictionary(Of Integer, OutdoorUnitCalcResult)
            For Each outdoor As OutdoorUnit In _ts.OutdoorUnits
                ' In hybrid PAC mode, outdoor units whose master text matches the mode's pattern
                ' are skipped with Continue For. They get no entry in the results dictionary and
                ' add nothing to the rated-capacity sums, so looking up their key later throws.
                If mode = CalculatingExceptionMode.ハイブリッド AndAlso type = EnergyTypes.PAC Then
                    'PACの能力計算について、GHP型式の能力を参照する時
                    Select Case _ts.Document.Root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            If Text.RegularExpressions.Regex.IsMatch(outdoor.Master.Text, "^.-G") Then Continue For
                        Case Root.ApplicationModeKeys.海外版
                            If Text.RegularExpressions.Regex.IsMatch(outdoor.Master.Text, "^.-..G") Then Continue For
                    End Select
                End If

                Dim result = New OutdoorUnitCalcResult(outdoor)
                ' Dictionary.Add throws if two outdoor units share a key.
                _outdoorResults.Add(outdoor.Key, result)
                _systemResult(CoolHeatKeys.冷房) += result.RatedCapacity(CoolHeatKeys.冷房)
                _systemResult(CoolHeatKeys.暖房) += result.RatedCapacity(CoolHeatKeys.暖房)
            Next outdoor

            'システム能力の再計算2-1 固定能力の機種の時はシステムの能力は変更しない 2014/08/25
            'システム能力の再計算2-1 PAC FIXCapacity
            Select Case _ts.OutdoorUnitDivision.GroupKey
                ' For these PAC groups the summed rated capacity is replaced by the set outdoor
                ' unit's fixed values, but only when a set unit exists. Hz50 picks the 50Hz pair,
                ' and any other cycle picks the 60Hz pair.
                Case OutdoorUnitGroupKeys.PAC_2WAY_VRF_7Series,
                     OutdoorUnitGroupKeys.PAC_UX4_設備用, OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル,
                     OutdoorUnitGroupKeys.PAC_B形スーパーWマルチ氷蓄熱, OutdoorUnitGroupKeys.PAC_BN1形W3WAY, OutdoorUnitGroupKeys.PAC_BN形スーパーWマルチ,
                     OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル,
                     OutdoorUnitGroupKeys.PAC_UX4_2WAY, OutdoorUnitGroupKeys.PAC_UX4_2WAY_リニューアル
                    If _ts.SetOutdoorUnit IsNot Nothing Then
                        If _ts.Document.Properties.Cycle = CycleKeys.Hz50 Then
                            _systemResult(CoolHeatKeys.冷房) = _ts.SetOutdoorUnit.Cool50Hz
                            _systemResult(CoolHeatKeys.暖房) = _ts.SetOutdoorUnit.Hot50Hz
                        Else
                            _systemResult(CoolHeatKeys.冷房) = _ts.SetOutdoorUnit.Cool60Hz
                            _systemResult(CoolHeatKeys.暖房) = _ts.SetOutdoorUnit.Hot60Hz
                        End If
                    End If

                    'システム能力の再計算2-2 ビルマル用室外機 2014/08/25
                Case OutdoorUnitGroupKeys.PAC_UL4_標準ビル用マルチ, OutdoorUnitGroupKeys.PAC_UL4_標準ビル用マルチ_リニューアル,
                     OutdoorUnitGroupKeys.PAC_UX4_標準ビル用マルチ_リニューアル, OutdoorUnitGroupKeys.PAC_UXPR5_2WAY, OutdoorUnitGroupKeys.PAC_UXPR5_2WAY_リニューアル,
                     OutdoorUnitGroupKeys.PAC_UX5_2WAY, OutdoorUnitGroupKeys.PAC_UX5_2WAY_リニューアル, OutdoorUnitGroupKeys.PAC_ULR5_2WAY, OutdoorUnitGroupKeys.PAC_ULR5_2WAY_リニューアル,
                     OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用, OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用_リニューアル,
                     OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用, OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用_リニューアル,
                     OutdoorUnitGroupKeys.PAC_UXP4_高効率ビル用マルチ_リニューアル   'PPG_RENEWAL追加 2021/09/30
                    ' Same replacement as above, but only in 国内 mode. In other modes the summed
                    ' outdoor ratings stay.
                    If _ts.Document.Root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso _ts.SetOutdoorUnit IsNot Nothing Then
                        If _ts.Document.Properties.Cycle = CycleKeys.Hz50 Then
                            _systemResult(CoolHeatKeys.冷房) = _ts.SetOutdoorUnit.Cool50Hz
                            _systemResult(CoolHeatKeys.暖房) = _ts.SetOutdoorUnit.Hot50Hz
                        Else
                            _systemResult(CoolHeatKeys.冷房) = _ts.SetOutdoorUnit.Cool60Hz
                            _systemResult(CoolHeatKeys.暖房) = _ts.SetOutdoorUnit.Hot60Hz
                        End If
                    End If

                Case Else
                    'システム能力の再計算2-3 2014/08/25
                    If _ts.Document.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso _ts.SetOutdoorUnit IsNot Nothing AndAlso _ts.SetOutdoorUnit.CalcLayoutMode = Lorvolin.FixedDataObjects.CalcLayoutModeKeys.UX4 Then
                        If _ts.Document.Properties.Cycle = CycleKeys.Hz50 Then
                            _systemResult(CoolHeatKeys.冷房) = _ts.SetOutdoorUnit.Cool50Hz
                            _systemResult(CoolHeatKeys.暖房) = _ts.SetOutdoorUnit.Hot50Hz
                        Else
                            _systemResult(CoolHeatKeys.冷房) = _ts.SetOutdoorUnit.Cool60Hz
                            _systemResult(CoolHeatKeys.暖房) = _ts.SetOutdoorUnit.Hot60Hz
                        End If
                    End If

            End Select

            '室内機ごとに
            _indoorResults = New Dictionary(Of Integer, IndoorUnitCalcResult)
            For Each indoor As IndoorUnit In _ts.IndoorUnits
                Dim it As New IndoorUnitCalcResult(indoor)
                ' Each indoor result copies the system length coefficient, and an elevation of 0
                ' falls back to the system elevation.
                it.LengthCoef = _systemResult.LengthCoef
                If it.Elevation = 0 Then
                    it.Elevation = _ts.Elevation
                End If

                '接続長さの取得
                it.Length(CoolHeatKeys.冷房) = _ts.Connection.GetTopConnectedTubeLength(indoor, Nothing, Not _ts.OutdoorUnitDivision.Type = EnergyTypes.GHP, Nothing)

                '追加：PAC_P100：系統長を吸入長さに変更　2014/04/11
                If _ts.Document.Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    Select Case _ts.OutdoorUnitDivision.CalcPatternKey
                        Case CalcPatternKeys.PAC_P1
                            ' For the PAC_P1 pattern in 国内 mode, the length is taken again with
                            ' False as the third argument and replaces the value above.
                            it.Length(CoolHeatKeys.冷房) = _ts.Connection.GetTopConnectedTubeLength(indoor, Nothing, False, Nothing)
                    End Select
                End If

                ' Using >= means that on ties the later unit wins. For example, lengths 30, 45 and
                ' 45 give a system length of 45 with the third unit's elevation.
                If it.Length(CoolHeatKeys.冷房) >= _systemResult.Length(CoolHeatKeys.冷房) Then
                    _systemResult.Length(CoolHeatKeys.冷房) = it.Length(CoolHeatKeys.冷房)
                    _systemResult.Elevation = it.Elevation
                End If

                ' Indoor rated capacities, both standard and _SH, are totalled separately from the
                ' outdoor sums above.
                _systemResult.IndoorUnitRatedCacityTotal(CoolHeatKeys.冷房) += it.RatedCapacity(CoolHeatKeys.冷房)
                _systemResult.IndoorUnitRatedCacityTotal(CoolHeatKeys.暖房) += it.RatedCapacity(CoolHeatKeys.暖房)
                _systemResult.IndoorUnitRatedCacityTotal_SH(CoolHeatKeys.冷房) += it.RatedCapacity_SH(CoolHeatKeys.冷房)
                _systemResult.IndoorUnitRatedCacityTotal_SH(CoolHeatKeys.暖房) += it.RatedCapacity_SH(CoolHeatKeys.暖房)
                ' Every indoor result starts at 100 for both keys before any calculator runs.
                it.CapaEstimationByInOut(CoolHeatKeys.冷房) = 100
                it.CapaEstimationByInOut(CoolHeatKeys.暖房) = 100
                _indoorResults.Add(indoor.Key, it)
            Next indoor

            '負荷なし(G-CON除く)の場合、計算終了  add 2014/02/14
            If _ts.OutdoorUnitDivision.ActualCapacityCancel Then
                ' Exit Function returns the default False, keeping the base totals and per-unit
                ' results built so far.
                Exit Function
            End If
            'システム能力の再計算3  補正した単機能力計算呼び出し  add 2014/06/19
            If _ts.OutdoorUnitDivision.Type = EnergyTypes.GHP Then
                ' GHP divisions in hybrid PAC mode use the new-layout PAC calculator and pass the
                ' hybrid mode and type through. Otherwise the GHP calculator runs with the
                ' optional calcEHP argument.
                If mode = CalculatingExceptionMode.ハイブリッド AndAlso type = EnergyTypes.PAC Then
                    Call CalcPAC_NewLayout(mode, type)
                Else
                    Call CalcGHP(calcEHP)
                End If
                ret = True
            Else
                ' Non-GHP divisions with the DLL pattern, or systems flagged for the new layout,
                ' use the new-layout calculator with default mode and type.
                If _ts.OutdoorUnitDivision.CalcPatternKey = CalcPatternKeys.能力計算DLL Then
                    Call CalcPAC_NewLayout(CalculatingExceptionMode.None, EnergyTypes.All)
                    ret = True
                    '室外機が1台の場合、単位系統の最大系統長さより、系統長さが短い場合、新ロジックを使用する
                    'Ver10.0追加分 by 2015/01/27
                ElseIf _ts.IsActualCapacityNewLayout Then
                    Call CalcPAC_NewLayout(CalculatingExceptionMode.None, EnergyTypes.All)
                    ret = True
                Else
                    Select Case _ts.Document.Root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            Call CalcPAC_OldLayout()
                            ret = True
                        Case Root.ApplicationModeKeys.海外版
                            'ビルマル旧ロジック対応
                            Dim is_Bldma = False
                            For Each outdoor As OutdoorUnit In _ts.OutdoorUnits
                                ' The old layout runs in 海外版 mode only if at least one outdoor
                                ' master has all three keys non-negative. Otherwise no calculator
                                ' runs and False is returned.
                                If outdoor.Master.PAC_Tube_CalcPatternKey1 > -1 AndAlso
                                   outdoor.Master.PAC_Tube_CalcPatternKey2 > -1 AndAlso
                                   outdoor.Master.PAC_SPAC_TableKey > -1 Then
                                    is_Bldma = True
                                End If
                            Next
                            If is_Bldma = True Then
                                Call CalcPAC_OldLayout()
                                ret = True
                            End If
                        ' Any other application mode runs no calculator and returns False.
                        Case Else
                    End Select
                End If
            End If

            Return ret

        End Function

        Public ReadOnly Property SystemCalcResult As TubingSystemCalcResult
            Get
                Return _systemResult
            End Get
        End Property

        Public ReadOnly Property TotalOutdoorUnitResult As OutdoorUnitCalcResult
            Get
                Return _outdoorResultTotal
            End Get
        End Property

        Public ReadOnly Property OutdoorUnitCalcResults As Dictionary(Of Integer, OutdoorUnitCalcResult)
            Get
                Return _outdoorResults
            End Get
        End Property

        Public Function OutdoorUnitCalcResult(key As Integer) As OutdoorUnitCalcResult
            ' Throws KeyNotFoundException for a key with no result, such as an outdoor unit
            ' skipped in hybrid PAC mode.
            Return _outdoorResults(key)
        End Function

        Public ReadOnly Property IndoorUnitCalcResults As Dictionary(Of Integer, IndoorUnitCalcResult)
            Get
                Return _indoorResults
            End Get
        End Property

        Public Function IndoorUnitCalcResult(key As Integer) As IndoorUnitCalcResult
            ' Throws KeyNotFoundException for an indoor key that was not present in the last
            ' Calculation run.
            Return _indoorResults(key)
        End Function

    End Class

End Namespace
