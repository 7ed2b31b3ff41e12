' In renewal mode, judges whether each tube's existing gas, discharge and liquid diameters fall
' inside the size range that fixed data allows for this system and tube. It stores per-tube
' mismatch flags and marked display texts, and tallies mismatched tubes into the error counters.
' The judgement reads OutMainTube's flags as they stand when it reaches a tube, so results can
' depend on the order of _tubes and on earlier calls. TubingSizeCheckCount and
' _IndexOfIndoorUnitList are kept in step across calls rather than reset. Beside it sit a walk
' that tests whether a tube links two branches through in-line fittings, a test of an outline
' edge's direction at a point, and the entry for automatic tubing, which gathers the refrigerant
' tubing shapes after a successful run.
Option Strict On
Option Explicit On

Imports Lorvolin.FixedDataObjects
Imports LorvolinInterface.LorvolinInterfaces
Imports Belnedex.DrawingObjects
Imports Lorvolin.Utilities

Namespace DocumentObjects
    Partial Public Class TubingSystem
        Inherits DocumentDataCountKeyObjectItemBase(Of TubingSystems, TubingSystem)
#Region "Operation"
        ''' <summary>
        ''' Recomputes flags and texts for every tube in _tubes on each call; outside renewal mode
        ''' it only zeroes the three error counters and leaves earlier flags and texts on the tubes
        ''' untouched.
        ''' </summary>
        Public Sub TubeJudgement()
            ' Zeroed at the start of every call, so the counts reflect only the current judgement.
            TubingSizeErrorCount = 0
            Eq1600TubingSizeErrorCount1 = 0
            Eq1600TubingSizeErrorCount2 = 0

            'リニューアル
            If (Me.OperationMode = PpgGlobalModule.OperationModeKeys.リニューアル) Then
                ' True when ErrorCheck_EquivTubingLength(False) returns False; it picks the
                ' Over90m columns as the default gas and liquid lower limits, and for
                ' PAC_UXE3_3WAY_リニューアル it also decides whether a raised liquid limit is kept.
                Dim EquivTubingLength As Boolean = Not ErrorCheck_EquivTubingLength(False)

                '[Tube Length Check] 
                Check_MainLength50mOver() '　主菅長さ45m超え

                '[Tube Length Check] 第一分岐より最長最短がPAC ⅤⅥ型別EQ15メ.pdfの値以内に収まっているか(1段3way)
                '　2段3wayは隠蔽の為問題なし
                If Me.DrawingMode = DrawingModeKeys.平面図 AndAlso
                    Me.OutdoorUnitDivision IsNot Nothing AndAlso Me.MainTube IsNot Nothing AndAlso IndoorUnits.Count > 1 Then
                    Select Case Me.OutdoorUnitDivision.GroupKey
                        Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_2WAY,
                            PpgGlobalModule.OutdoorUnitGroupKeys.PAC_V85_3WAY_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_VQ90_3WAY_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_V105_3WAY_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_V110_3WAY_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_V135_3WAY_リニューアル,
                            PpgGlobalModule.OutdoorUnitGroupKeys.PAC_VQ90_2WAY_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_V105_2WAY_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_V110_2WAY_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_V135_2WAY_リニューアル,
                            PpgGlobalModule.OutdoorUnitGroupKeys.PAC_V106_2WAY_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_V136_2WAY_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_V106_3WAY_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_V136_3WAY_リニューアル,
                            PpgGlobalModule.OutdoorUnitGroupKeys.PAC_VK90_2WAY_寒冷地用_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_VK105_2WAY_寒冷地用_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_VK135_2WAY_寒冷地用_リニューアル
                            Dim MaintubeFirstShortestLimit As Double = OutdoorUnitDivision.AlertFirstBranchLongestShortest 'm
                            MaintubeFirstShortestLimit = 40
                            If Me.LengthCheckItems.ContainsKey(Lorvolin.DocumentObjects.TubingLengthCheckItemKeys.第一分岐から最長最短) AndAlso Me.LengthCheckItems(Lorvolin.DocumentObjects.TubingLengthCheckItemKeys.第一分岐から最長最短).Value > MaintubeFirstShortestLimit Then
                            End If
                    End Select
                End If

                '1600
                If IsUXEquipment1600 Then
                    ' Refreshed before the loop because the error tally at its end splits
                    ' mismatched tubes by whether their Key is in Eq1600Tubes1.
                    RefreshEq1600TubesAndBranches()
                End If

                ' Each element of _tubes is handled as a Tube; every flag and text set below is
                ' stored on the tube itself.
                For Each TubeBase As Tube In _tubes
                    ' The allowed range depends on both this system and the tube; its Min, Over90m
                    ' and Max fields feed every limit below.
                    Dim PossibleRange As Lorvolin.FixedDataObjects.FixedTubingSizePossibleRange.SpecType = Lorvolin.FixedDataObjects.FixedDatas.TubingSizePossibleRange.GetPossibleRange(Me, TubeBase)
                    'Create the LengthCheck item if not exists.
                    If Me.LengthCheckItems.Count = 0 Then
                        ' Tested on each pass, so RefreshResult runs for any tube reached while
                        ' LengthCheckItems is still empty.
                        RefreshResult()
                    End If
                    '等価配管長が90m以内/90m超えか判定
                    Dim gazOri As Double = 0
                    ' Default lower limits: with EquivTubingLength True the Over90m values,
                    ' otherwise the Min values; the upper limits are not changed anywhere below.
                    Dim min As Double = CDbl(If(EquivTubingLength, PossibleRange.GasOver90m, PossibleRange.GasMin)) 'ガス側口径下限値
                    Dim liqMin As Double = CDbl(If(EquivTubingLength, PossibleRange.LiquidOver90m, PossibleRange.LiquidMin)) '液側口径下限値
                    Dim max As Double = CDbl(PossibleRange.GasMax) 'ガス側口径上限値
                    Dim liqMax As Double = CDbl(PossibleRange.LiquidMax) '液側口径上限値
                    ' The discharge lower limit stays 0 for tubes that are not 3-way, and the
                    ' discharge side is only compared for 3-way tubes.
                    Dim DiCMin As Double = 0
                    If TubeBase.Type = PpgGlobalModule.TubeTypes._3Way Then
                        DiCMin = PossibleRange.DischargeMin
                    End If

                    ' For a tube with a Master in the listed renewal groups, a size-upped tube
                    ' takes the Over90m lower limit only on the side whose Master size exceeds its
                    ' BaseMaster size and keeps the default on the other side, while a tube that
                    ' is not size-upped falls back to the Min limits even when EquivTubingLength
                    ' is True. Example: SizeUpped, gas size grew, liquid did not,
                    ' EquivTubingLength False gives min = GasOver90m and liqMin = LiquidMin.
                    If TubeBase.Master IsNot Nothing Then
                        Select Case Me.OutdoorUnitDivision.GroupKey
                            Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1マルチ_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1シングル_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1大容量_リニューアル,
                                PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1マルチ_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1シングル_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1大容量_リニューアル,
                                PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラスシングル_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量_リニューアル,
                                PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル,
                                PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2マルチ_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2シングル_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2大容量_リニューアル
                                If TubeBase.SizeUpped Then
                                    If (TubeBase.Master.GasPipeSize > TubeBase.BaseMaster.GasPipeSize) Then min = CDbl(PossibleRange.GasOver90m)
                                    If (TubeBase.Master.LiquidPipeSize > TubeBase.BaseMaster.LiquidPipeSize) Then liqMin = CDbl(PossibleRange.LiquidOver90m)
                                Else
                                    min = CDbl(PossibleRange.GasMin)
                                    liqMin = CDbl(PossibleRange.LiquidMin)
                                End If
                            Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_2WAY_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UL4_標準ビル用マルチ_リニューアル,
                                PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_標準ビル用マルチ_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXP4_高効率ビル用マルチ_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用_リニューアル,
                                PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX5_2WAY_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXPR5_2WAY_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_ULR5_2WAY_リニューアル,
                                PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル
                                ' Same rule as the GHP groups above, with extra handling for
                                ' PAC_UXE3_3WAY_リニューアル.
                                If TubeBase.SizeUpped Then
                                    If (TubeBase.Master.GasPipeSize > TubeBase.BaseMaster.GasPipeSize) Then min = CDbl(PossibleRange.GasOver90m)
                                    If (TubeBase.Master.LiquidPipeSize > TubeBase.BaseMaster.LiquidPipeSize) Then liqMin = CDbl(PossibleRange.LiquidOver90m)
                                    ' For this group only, a larger discharge size raises DiCMin
                                    ' to DischargeOver90m, and when EquivTubingLength is False
                                    ' liqMin returns to LiquidMin, undoing a raise made just
                                    ' above.
                                    If Me.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル Then
                                        If (TubeBase.Master.DischargePipeSize > TubeBase.BaseMaster.DischargePipeSize) Then DiCMin = CDbl(PossibleRange.DischargeOver90m)
                                        If Not EquivTubingLength Then liqMin = CDbl(PossibleRange.LiquidMin)
                                    End If
                                Else
                                    min = CDbl(PossibleRange.GasMin)
                                    liqMin = CDbl(PossibleRange.LiquidMin)
                                End If
                        End Select
                    End If
                    ' Tubes connected to the outdoor unit use the Min limits, overriding every
                    ' choice above.
                    If Me.Connection.IsOutdoorUnitConnectTube(TubeBase) Then
                        min = CDbl(PossibleRange.GasMin)
                        liqMin = CDbl(PossibleRange.LiquidMin)
                    End If

                    ' When the gas range collapses to a single value, only that exact diameter
                    ' passes.
                    Dim bGas As Boolean = (min = max)
                    ' A blank or non-numeric renewal gas text sends the tube to the branch that
                    ' flags a mismatch and shows "x -----".
                    If TubeBase.RenewalGazPipe.Length > 0 AndAlso Double.TryParse(TubeBase.RenewalGazPipe, gazOri) Then

                        Dim gazAfter As Double = 0
                        ' OutMainTube's diameter becomes an accepted alternative only when
                        ' OutMainTube exists and is another tube, its renewal gas text parses,
                        ' this tube's diameter is at most min, and OutMainTube is not itself
                        ' flagged; otherwise gazAfter is set to -1. The flag read is whatever
                        ' OutMainTube holds at this moment, from earlier in this loop or from an
                        ' earlier call.
                        If OutMainTube Is Nothing OrElse OutMainTube Is TubeBase OrElse (Not (OutMainTube.RenewalGazPipe.Length > 0 AndAlso Double.TryParse(OutMainTube.RenewalGazPipe, gazAfter) AndAlso gazOri <= min AndAlso OutMainTube.gazNoMach = False)) Then
                            gazAfter = -1
                        End If
                        If bGas Then
                            ' Example: min 12.7, max 15.88, gazOri 9.52 and gazAfter -1 flag a
                            ' mismatch; if OutMainTube's diameter is also 9.52, the flag stays
                            ' False.
                            TubeBase.gazNoMach = ((gazOri <> min) AndAlso Not (gazAfter = gazOri))
                        Else
                            TubeBase.gazNoMach = (((gazOri < min) OrElse (gazOri > max)) AndAlso Not (gazAfter = gazOri))
                        End If
                        ' Under ApplicationModeKeys.国内 the listed PAC renewal groups get an
                        ' exception before the ordinary in-range mark.
                        If _root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.国内 Then
                            Select Case Me.OutdoorUnitDivision.GroupKey
                                Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX5_2WAY_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXPR5_2WAY_リニューアル,
                                    PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用_リニューアル
                                    '注意書き修正 2023/11/07
                                    '管径が19.05mm、22.4室内機を2台接続している管（横に並列で２台と計算）が枝管ではない場合、警告を出力しない 
                                    Dim ConnectedIndoorUnitsCapacity As Double = Me.Connection.GetBottomConnectedIndoorUnitsCapacity(TubeBase, False, Nothing)
                                    ' The exception needs an exact 19.05 gas diameter, 22.4 total
                                    ' capacity of the indoor units below, no automatic or manual
                                    ' size-up, a tube that is not the main tube, and a first
                                    ' outgoing item that is not an indoor unit; such a tube is
                                    ' marked "o " and cleared of mismatch whatever its range.
                                    If gazOri = 19.05 AndAlso ConnectedIndoorUnitsCapacity = 22.4 AndAlso TubeBase.SizeUpIndex = 0 AndAlso TubeBase.ManualSizeUpIndex = 0 AndAlso Not TubeBase.IsMainTube AndAlso TypeOf TubeBase.OutItems(0) IsNot IndoorUnit Then
                                        TubeBase.textG = "o " '連結させない
                                        TubeBase.gazNoMach = False
                                    ElseIf (gazOri >= min AndAlso gazOri <= max) OrElse (gazAfter = gazOri) Then
                                        TubeBase.textG = "o "
                                    Else
                                        TubeBase.textG = "x "
                                    End If
                                Case Else
                                    TubeBase.textG = If(((gazOri >= min AndAlso gazOri <= max) OrElse (gazAfter = gazOri)), "o ", "x ")
                            End Select
                        Else
                            ' Outside ApplicationModeKeys.国内 every group uses this plain mark.
                            TubeBase.textG = If(((gazOri >= min AndAlso gazOri <= max) OrElse (gazAfter = gazOri)), "o ", "x ")
                        End If

                        ' Four-character diameters get an extra space so they line up with
                        ' five-character ones: "o " + " " + "9.52" gives "o  9.52", the same width
                        ' as "o 12.70".
                        If TubeBase.RenewalGazPipe.Length = 4 Then TubeBase.textG += " "
                        TubeBase.textG += TubeBase.RenewalGazPipe
                    Else
                        TubeBase.gazNoMach = True
                        TubeBase.textG = "x " & "-----"
                        'リニューアル
                    End If

                    '3WAYの吐出側不一致
                    If TubeBase.Type = PpgGlobalModule.TubeTypes._3Way Then
                        ' For tubes that are not 3-way, disNoMatch and textD keep their earlier
                        ' values, yet disNoMatch still feeds the error tally below.
                        Dim DicOri As Double = 0
                        If TubeBase.RenewalDischargePipe.Length > 0 AndAlso Double.TryParse(TubeBase.RenewalDischargePipe, DicOri) Then
                            Dim DicAfter As Double = 0
                            ' Same alternative rule as the gas side, using the discharge text,
                            ' DiCMin and OutMainTube.disNoMatch; there is no single-value case
                            ' here.
                            If OutMainTube Is Nothing OrElse OutMainTube Is TubeBase OrElse (Not (OutMainTube.RenewalDischargePipe.Length > 0 AndAlso Double.TryParse(OutMainTube.RenewalDischargePipe, DicAfter) AndAlso DicOri <= DiCMin AndAlso OutMainTube.disNoMatch = False)) Then
                                DicAfter = -1
                            End If
                            TubeBase.disNoMatch = (((DicOri < DiCMin) OrElse (DicOri > PossibleRange.DischargeMax)) AndAlso Not (DicAfter = DicOri))
                            ' Since disNoMatch already requires DicAfter to differ from DicOri,
                            ' the mark is "x " exactly when disNoMatch is True.
                            TubeBase.textD = If(TubeBase.disNoMatch AndAlso DicAfter <> DicOri, "x ", "o ")
                            If TubeBase.RenewalDischargePipe.Length = 4 Then TubeBase.textD += " "
                            TubeBase.textD += TubeBase.RenewalDischargePipe
                        Else
                            TubeBase.disNoMatch = True
                            TubeBase.textD = "x " & "-----"
                        End If
                    End If

                    '液側
                    If TubeBase.RenewalLiquidPipe.Length > 0 AndAlso Double.TryParse(TubeBase.RenewalLiquidPipe, gazOri) Then
                        Dim liqAfter As Double = 0
                        ' Liquid follows the gas pattern: OutMainTube's liquid diameter counts as
                        ' a match only when this diameter is at most liqMin and
                        ' OutMainTube.liqNoMach is False.
                        If OutMainTube Is Nothing OrElse OutMainTube Is TubeBase OrElse (Not (OutMainTube.RenewalLiquidPipe.Length > 0 AndAlso Double.TryParse(OutMainTube.RenewalLiquidPipe, liqAfter) AndAlso gazOri <= liqMin AndAlso OutMainTube.liqNoMach = False)) Then
                            liqAfter = -1
                        End If
                        ' bGas is reused here for a single-value liquid range.
                        bGas = (liqMin = liqMax)
                        If bGas Then
                            TubeBase.liqNoMach = ((gazOri <> liqMin) AndAlso Not (liqAfter = gazOri))
                        Else
                            TubeBase.liqNoMach = (((gazOri < liqMin) OrElse (gazOri > liqMax)) AndAlso Not (liqAfter = gazOri))
                        End If
                        TubeBase.textL = If(((gazOri >= liqMin) AndAlso (gazOri <= liqMax)) OrElse (liqAfter = gazOri), "o ", "x ")
                        If TubeBase.RenewalLiquidPipe.Length = 4 Then TubeBase.textL += " "
                        ' Under ApplicationModeKeys.国内, when the typical outdoor unit permits a
                        ' 6.35 liquid pipe and this tube feeds an indoor unit of size 71, 80 or
                        ' 90, a 6.35 liquid diameter is accepted with the mark "△ " and counted
                        ' once per indoor unit; any other diameter on such a unit removes it from
                        ' the count.
                        If _root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.国内 AndAlso OutdoorUnits.Typical.Master.LiquidPipe_635_Permissible AndAlso TubeBase.OutItems.Count > 0 AndAlso TypeOf TubeBase.OutItems(0) Is IndoorUnit Then
                            Dim IU As Lorvolin.DocumentObjects.IndoorUnit = CType(TubeBase.OutItems(0), Lorvolin.DocumentObjects.IndoorUnit)
                            If IU.Master.UnitSize = 71 OrElse IU.Master.UnitSize = 80 OrElse IU.Master.UnitSize = 90 Then
                                If gazOri = 6.35 Then
                                    TubeBase.textL = "△ " '連結させに変更
                                    TubeBase.liqNoMach = False
                                    ' _IndexOfIndoorUnitList keeps each indoor unit index counted
                                    ' at most once, so repeated calls do not raise
                                    ' TubingSizeCheckCount again; each increment and decrement is
                                    ' paired with an Add or Remove.
                                    If Not _IndexOfIndoorUnitList.Contains(IU.IndexOf) Then
                                        TubingSizeCheckCount += 1
                                        _IndexOfIndoorUnitList.Add(IU.IndexOf)
                                    End If
                                Else
                                    ' The > 0 guard keeps TubingSizeCheckCount from going
                                    ' negative, and the unit is only uncounted if its index was
                                    ' listed.
                                    If TubingSizeCheckCount > 0 Then
                                        If _IndexOfIndoorUnitList.Contains(IU.IndexOf) Then
                                            TubingSizeCheckCount -= 1
                                            _IndexOfIndoorUnitList.Remove(IU.IndexOf)
                                        End If
                                    End If
                                End If
                            Else
                                If TubingSizeCheckCount > 0 Then
                                    If _IndexOfIndoorUnitList.Contains(IU.IndexOf) Then
                                        TubingSizeCheckCount -= 1
                                        _IndexOfIndoorUnitList.Remove(IU.IndexOf)
                                    End If
                                End If
                            End If
                        End If
                        ' The raw renewal text follows the mark, as on the gas and discharge
                        ' sides.
                        TubeBase.textL += TubeBase.RenewalLiquidPipe
                    Else
                        ' A blank or non-numeric liquid text is a mismatch and, for a qualifying
                        ' indoor unit, also drops that unit from TubingSizeCheckCount.
                        TubeBase.liqNoMach = True
                        TubeBase.textL = "x " & "-----"
                        If _root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.国内 AndAlso OutdoorUnits.Typical.Master.LiquidPipe_635_Permissible AndAlso TubeBase.OutItems.Count > 0 AndAlso TypeOf TubeBase.OutItems(0) Is IndoorUnit Then
                            Dim IU As Lorvolin.DocumentObjects.IndoorUnit = CType(TubeBase.OutItems(0), Lorvolin.DocumentObjects.IndoorUnit)
                            If IU.Master.UnitSize = 71 OrElse IU.Master.UnitSize = 80 OrElse IU.Master.UnitSize = 90 Then
                                If TubingSizeCheckCount > 0 Then
                                    If _IndexOfIndoorUnitList.Contains(IU.IndexOf) Then
                                        TubingSizeCheckCount -= 1
                                        _IndexOfIndoorUnitList.Remove(IU.IndexOf)
                                    End If
                                End If
                            End If
                        End If
                    End If

                    '誤り配管カウント　2023/10/12 サイズアップなしでもNG時カウントアップに変更
                    If TubeBase.gazNoMach OrElse TubeBase.liqNoMach OrElse TubeBase.disNoMatch Then
                        ' A tube counts once however many of its three flags are set; with the
                        ' 1600 equipment the same error also goes into one of the two split
                        ' counters by Key membership in Eq1600Tubes1.
                        TubingSizeErrorCount += 1
                        If IsUXEquipment1600 Then
                            If Eq1600Tubes1.Contains(TubeBase.Key) Then
                                Eq1600TubingSizeErrorCount1 += 1
                            Else
                                Eq1600TubingSizeErrorCount2 += 1
                            End If
                        End If
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' 分岐から分岐へ接続
        ''' </summary>
        ''' <param name="tb"></param>
        ''' <param name="br"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function CheckBranchToBranch(ByVal tb As Tube, ByRef br As Branch) As Boolean
            ' Walks upstream from tb through the first incoming item, passing Riser (via
            ' ConnectedRiser), UpDown, Reducer, SolenoidValve and SafetyShutoffValveKit items to
            ' the tube beyond, and stores the first Branch found in br. It then walks downstream
            ' through first outgoing items the same way and returns True only if both walks end at
            ' a branch; any other item, a missing item or a non-tube beyond a fitting returns
            ' False.
            Dim NextTube As Tube = Nothing

            '上流
            NextTube = tb
            Do
                If NextTube.InItems.Count > 0 Then
                    Select Case PpgGlobalModule.GetObjectType(NextTube.InItems(0))

                        Case PpgGlobalModule.ObjectTypeKeys.分岐菅
                            ' br is set as soon as the upstream branch is found, so it can hold a
                            ' value even when the downstream walk then returns False.
                            br = CType(NextTube.InItems(0), Branch)
                            Exit Do

                        Case PpgGlobalModule.ObjectTypeKeys.ライザー
                            ' A riser is crossed by jumping to its ConnectedRiser and taking that
                            ' riser's first incoming tube.
                            Dim CnRiser As Riser = CType(NextTube.InItems(0), Riser).ConnectedRiser
                            If CnRiser IsNot Nothing AndAlso CnRiser.InItems.Count > 0 AndAlso TypeOf CnRiser.InItems(0) Is Tube Then
                                NextTube = CType(CnRiser.InItems(0), Tube)
                            Else
                                Return False
                            End If

                        Case PpgGlobalModule.ObjectTypeKeys.立上り立下がり
                            Dim UpDown As UpDown = CType(NextTube.InItems(0), UpDown)
                            If UpDown.InItems.Count > 0 AndAlso TypeOf UpDown.InItems(0) Is Tube Then
                                NextTube = CType(UpDown.InItems(0), Tube)
                            Else
                                Return False
                            End If

                        Case PpgGlobalModule.ObjectTypeKeys.レデューサー
                            Dim Reducer As Reducer = CType(NextTube.InItems(0), Reducer)
                            If Reducer.InItems.Count > 0 AndAlso TypeOf Reducer.InItems(0) Is Tube Then
                                NextTube = CType(Reducer.InItems(0), Tube)
                            Else
                                Return False
                            End If

                        Case PpgGlobalModule.ObjectTypeKeys.電磁弁
                            Dim SolenoidValve As SolenoidValve = CType(NextTube.InItems(0), SolenoidValve)
                            If SolenoidValve.InItems.Count > 0 AndAlso TypeOf SolenoidValve.InItems(0) Is Tube Then
                                NextTube = CType(SolenoidValve.InItems(0), Tube)
                            Else
                                Return False
                            End If

                        Case PpgGlobalModule.ObjectTypeKeys.安全しゃ断弁キット
                            Dim SafetyShutoff As SafetyShutoffValveKit = CType(NextTube.InItems(0), SafetyShutoffValveKit)
                            If SafetyShutoff.InItems.Count > 0 AndAlso TypeOf SafetyShutoff.InItems(0) Is Tube Then
                                NextTube = CType(SafetyShutoff.InItems(0), Tube)
                            Else
                                Return False
                            End If
                        Case Else

                            Return False

                    End Select
                Else
                    Return False
                End If
            Loop
            '下流

            NextTube = tb
            Do
                If NextTube.OutItems.Count > 0 Then
                    Select Case PpgGlobalModule.GetObjectType(NextTube.OutItems(0))

                        Case PpgGlobalModule.ObjectTypeKeys.分岐菅
                            ' The downstream branch is not returned; reaching it only ends the
                            ' walk.
                            Exit Do

                        Case PpgGlobalModule.ObjectTypeKeys.ライザー
                            Dim CnRiser As Riser = CType(NextTube.OutItems(0), Riser).ConnectedRiser
                            If CnRiser IsNot Nothing AndAlso CnRiser.OutItems.Count > 0 AndAlso TypeOf CnRiser.OutItems(0) Is Tube Then
                                NextTube = CType(CnRiser.OutItems(0), Tube)
                            Else
                                Return False
                            End If

                        Case PpgGlobalModule.ObjectTypeKeys.立上り立下がり
                            Dim UpDown As UpDown = CType(NextTube.OutItems(0), UpDown)
                            If UpDown.OutItems.Count > 0 AndAlso TypeOf UpDown.OutItems(0) Is Tube Then
                                NextTube = CType(UpDown.OutItems(0), Tube)
                            Else
                                Return False
                            End If

                        Case PpgGlobalModule.ObjectTypeKeys.レデューサー
                            Dim Reducer As Reducer = CType(NextTube.OutItems(0), Reducer)
                            If Reducer.OutItems.Count > 0 AndAlso TypeOf Reducer.OutItems(0) Is Tube Then
                                NextTube = CType(Reducer.OutItems(0), Tube)
                            Else
                                Return False
                            End If

                        Case PpgGlobalModule.ObjectTypeKeys.電磁弁
                            Dim SolenoidValve As SolenoidValve = CType(NextTube.OutItems(0), SolenoidValve)
                            If SolenoidValve.OutItems.Count > 0 AndAlso TypeOf SolenoidValve.OutItems(0) Is Tube Then
                                NextTube = CType(SolenoidValve.OutItems(0), Tube)
                            Else
                                Return False
                            End If

                        Case PpgGlobalModule.ObjectTypeKeys.安全しゃ断弁キット
                            Dim SafetyShutoff As SafetyShutoffValveKit = CType(NextTube.OutItems(0), SafetyShutoffValveKit)
                            If SafetyShutoff.OutItems.Count > 0 AndAlso TypeOf SafetyShutoff.OutItems(0) Is Tube Then
                                NextTube = CType(SafetyShutoff.OutItems(0), Tube)
                            Else
                                Return False
                            End If
                        Case Else

                            Return False

                    End Select
                Else
                    Return False
                End If
            Loop

            ' Reached only after both walks stopped at a branch.
            Return True

        End Function

        ''' <summary>
        ''' ポイントから管が垂直方向かどうかを返す
        ''' </summary>
        ''' <param name="tb"></param>
        ''' <param name="pt"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsTubeOnPointDirectionVertical(ByVal tb As Tube, ByVal pt As SdoPoint) As Boolean
            ' Treats the shape's vertexes as a closed outline, pairing each vertex with the next,
            ' and decides from the first edge that PointOnLine reports as holding pt: vertical
            ' when both ends share X. It returns False when no edge holds pt or there are no
            ' vertexes. Example: vertexes (0,0), (0,10), (5,10) and pt (0,4) hit the edge
            ' (0,0)-(0,10), so the result is True.
            Dim isVertical As Boolean = False

            Dim iVertex As Integer
            Dim pEndPoint, pStartPoint As Belnedex.DrawingObjects.SdoPoint
            For iVertex = 0 To CType(tb.Shape, Belnedex.DrawingObjects.SdoShape).Vertexes.Count - 1
                pEndPoint = CType(tb.Shape, Belnedex.DrawingObjects.SdoShape).Vertexes.Item(iVertex)
                ' The closing edge joins the last vertex back to the first.
                If iVertex = CType(tb.Shape, Belnedex.DrawingObjects.SdoShape).Vertexes.Count - 1 Then
                    pStartPoint = CType(tb.Shape, Belnedex.DrawingObjects.SdoShape).Vertexes.Item(0)
                Else
                    pStartPoint = CType(tb.Shape, Belnedex.DrawingObjects.SdoShape).Vertexes.Item(iVertex + 1)
                End If
                If Belnedex.DrawingObjects.SdoTools.PointOnLine(pt, pEndPoint, pStartPoint) = True Then
                    If pEndPoint.X = pStartPoint.X Then
                        isVertical = True
                        Exit For
                    Else
                        isVertical = False
                        Exit For
                    End If
                End If
            Next iVertex

            Return isVertical

        End Function

        Public Sub AutoTubing()
            ' DrawingModeKeys.系統図 uses AutoTubing and any other mode AutoTubing_Drawing; both are
            ' held through the AutoTubing type.
            Dim at As AutoTubing = Nothing
            If Me.DrawingMode = DrawingModeKeys.系統図 Then
                at = New AutoTubing(Me._root, Me)
            Else
                at = New AutoTubing_Drawing(Me._root, Me)
            End If

            ' Shapes are collected only after Create returns True, on the RefrigerantTubing layer
            ' of the single page for DrawingModeKeys.系統図 or of every floor page for
            ' DrawingModeKeys.平面図; any other mode collects nothing.
            If at.Create() = True Then
                Select Case Me.DrawingMode
                    Case DrawingModeKeys.系統図
                        Me._root.MainWindow.SdoWrapper.CollectPolygonShapes(Me._sdoPage.Shapes, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing, False)

                    Case DrawingModeKeys.平面図
                        For Each fl As Lorvolin.DocumentObjects.Floor In Me.FloorList.Values
                            Me._root.MainWindow.SdoWrapper.CollectPolygonShapes(fl.Page.Shapes, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing, False)
                        Next
                End Select
            End If

        End Sub

#End Region

    End Class

End Namespace
