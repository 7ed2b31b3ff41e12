' Builds the additional refrigerant charge figures for a tubing system and a related maximum
' capacity ratio. CalcAddChargeResults routes on the outdoor unit division: the GHP type goes to
' CalcAddChargeResultsGHP, renewal divisions go to CalcAddChargeResultsRenewalPAC, and the rest go
' to the overridable CalcAddChargeResultsPAC, which returns Nothing at this level. The GHP and
' renewal paths both take tube and outdoor amounts from AdditionalChargeAmount and
' AdditionalRefrigerantAmountOfOutdoorUnit. Each amount is shown as "#0.000" text when positive
' and "-" otherwise, and TotalInitialCharge is added as a grand total only where
' IsDrawGrandTotalAddCharge accepts the division. The other helpers share state with these paths:
' _root.ApplicationMode, OutdoorUnitDivision, the riser and up/down collections, and the indoor
' and outdoor unit collections.
Namespace DocumentObjects

    Partial Public Class TubingSystem
        Inherits DocumentDataCountKeyObjectItemBase(Of TubingSystems, TubingSystem)

#Region "Field"

#End Region

#Region "追加冷媒量計算"

        ''' <summary>
        ''' ①立上り・上下管の異径管、②液管長認定距離を超過する場合のみ対象の冷媒量
        ''' </summary>
        Protected Function GetAdditionalCharge_RiserUpDown(ByRef totalLength As Double) As Double
            ' Returns the charge for risers and up/down pipes, and adds their rounded lengths to
            ' the caller's totalLength through ByRef without resetting it. For example, a caller
            ' passes 20.0 and one riser with a reducer has upstream 3.24 and downstream 5.06:
            ' these round to 3.2 and 5.1, so totalLength comes back as 28.3.
            Dim add As Double = 0.0#

            ' In renewal mode the per-metre rate comes from the tube's RenewalLiquidPipe text
            ' through GetAddChargeValue. In other modes it comes from the tube master's AddCharge,
            ' indexed by OutdoorUnitDivision.AddChargeIndex.
            If OperationMode = OperationModeKeys.リニューアル Then
                ' Only the first in-item and first out-item are examined, and only when they are
                ' Tube instances; any other item contributes neither charge nor length.
                For Each riser As Riser In _risers
                    ' With a reducer, the upstream length is charged at the in-side tube's rate
                    ' and the downstream length at the out-side tube's rate. Without one, the
                    ' height between risers is charged at the in-side rate only.
                    If riser.HasReducer Then
                        '減径管が設定されている場合
                        If riser.InItems.Count > 0 AndAlso TypeOf riser.InItems(0) Is Tube Then
                            Dim t1 As Tube = CType(riser.InItems(0), Tube)
                            ' Rounded to 0.1 m away from zero, and the same rounded figure feeds
                            ' both the charge and totalLength; for example, 3.25 becomes 3.3.
                            Dim t1_up As Double = Convert.ToDouble(Math.Round(riser.UpStreamLength, 1, MidpointRounding.AwayFromZero))
                            '10m延長分の追加冷媒量を加算
                            If IsNumeric(t1.RenewalLiquidPipe) Then
                                add += GetAddChargeValue(CDec(t1.RenewalLiquidPipe)) * t1_up
                            End If
                            totalLength += t1_up
                        End If
                        If riser.OutItems.Count > 0 AndAlso TypeOf riser.OutItems(0) Is Tube Then
                            Dim t2 As Tube = CType(riser.OutItems(0), Tube)
                            Dim t2_down As Double = Convert.ToDouble(Math.Round(riser.DownStreamLength, 1, MidpointRounding.AwayFromZero))
                            '10m延長分の追加冷媒量を加算
                            If IsNumeric(t2.RenewalLiquidPipe) Then
                                add += GetAddChargeValue(CDec(t2.RenewalLiquidPipe)) * t2_down
                            End If
                            totalLength += t2_down
                        End If
                    Else
                        '減径管が設定されていない場合
                        If riser.InItems.Count > 0 AndAlso TypeOf riser.InItems(0) Is Tube Then
                            Dim t1 As Tube = CType(riser.InItems(0), Tube)
                            ' The riser height is used as returned, with no Math.Abs, unlike the
                            ' up/down height below.
                            Dim riser_h As Double = Math.Round(riser.GetBetweenRiserHeight, 1, MidpointRounding.AwayFromZero)
                            If IsNumeric(t1.RenewalLiquidPipe) Then
                                add += GetAddChargeValue(CDec(t1.RenewalLiquidPipe)) * riser_h
                            End If
                            totalLength += riser_h
                        End If
                    End If
                Next
                ' Up/down pipes follow the same pattern as risers. Without a reducer the absolute
                ' UpDownHeight is used, so a drop of -1.25 counts as 1.3 m, the same as a rise of
                ' 1.25.
                For Each updown As UpDown In _upDowns
                    If updown.HasReducer Then
                        '減径管が設定されている場合
                        If updown.InItems.Count > 0 AndAlso TypeOf updown.InItems(0) Is Tube Then
                            Dim t1 As Tube = CType(updown.InItems(0), Tube)
                            Dim t1_d As Double = Convert.ToDouble(Math.Round(updown.UpStreamLength, 1, MidpointRounding.AwayFromZero))
                            If IsNumeric(t1.RenewalLiquidPipe) Then
                                add += GetAddChargeValue(CDec(t1.RenewalLiquidPipe)) * t1_d
                            End If
                            totalLength += t1_d
                        End If
                        If updown.OutItems.Count > 0 AndAlso TypeOf updown.OutItems(0) Is Tube Then
                            Dim t2 As Tube = CType(updown.OutItems(0), Tube)
                            Dim t2_d As Double = Convert.ToDouble(Math.Round(updown.DownStreamLength, 1, MidpointRounding.AwayFromZero))
                            If IsNumeric(t2.RenewalLiquidPipe) Then
                                add += GetAddChargeValue(CDec(t2.RenewalLiquidPipe)) * t2_d
                            End If
                            totalLength += t2_d
                        End If
                    Else
                        '減径管が設定されていない場合
                        If updown.InItems.Count > 0 AndAlso TypeOf updown.InItems(0) Is Tube Then
                            Dim t1 As Tube = CType(updown.InItems(0), Tube)
                            Dim updown_h As Double = Convert.ToDouble(Math.Round(Math.Abs(updown.UpDownHeight), 1, MidpointRounding.AwayFromZero))
                            If IsNumeric(t1.RenewalLiquidPipe) Then
                                add += GetAddChargeValue(CDec(t1.RenewalLiquidPipe)) * updown_h
                            End If
                            totalLength += updown_h
                        End If
                    End If
                Next
            Else
                ' In non-renewal mode, a tube without a Master adds its length but no charge.
                ' OutdoorUnitDivision is read only when a Master is present, so it must be set
                ' whenever any tube has one.
                For Each riser As Riser In _risers
                    If riser.HasReducer Then
                        '減径管が設定されている場合
                        If riser.InItems.Count > 0 AndAlso TypeOf riser.InItems(0) Is Tube Then
                            Dim t1 As Tube = CType(riser.InItems(0), Tube)
                            Dim t1_up As Double = Convert.ToDouble(Math.Round(riser.UpStreamLength, 1, MidpointRounding.AwayFromZero))
                            If t1.Master IsNot Nothing Then
                                '10m延長分の追加冷媒量を加算
                                add += t1_up * t1.Master.AddCharge(OutdoorUnitDivision.AddChargeIndex)
                            End If
                            totalLength += t1_up
                        End If
                        If riser.OutItems.Count > 0 AndAlso TypeOf riser.OutItems(0) Is Tube Then
                            Dim t2 As Tube = CType(riser.OutItems(0), Tube)
                            Dim t2_down As Double = Convert.ToDouble(Math.Round(riser.DownStreamLength, 1, MidpointRounding.AwayFromZero))
                            If t2.Master IsNot Nothing Then
                                '10m延長分の追加冷媒量を加算
                                add += t2_down * t2.Master.AddCharge(OutdoorUnitDivision.AddChargeIndex)
                            End If
                            totalLength += t2_down
                        End If
                    Else
                        '減径管が設定されていない場合
                        If riser.InItems.Count > 0 AndAlso TypeOf riser.InItems(0) Is Tube Then
                            Dim t1 As Tube = CType(riser.InItems(0), Tube)
                            Dim riser_h As Double = Math.Round(riser.GetBetweenRiserHeight, 1, MidpointRounding.AwayFromZero)
                            If t1.Master IsNot Nothing Then
                                add += riser_h * t1.Master.AddCharge(OutdoorUnitDivision.AddChargeIndex)
                            End If
                            totalLength += riser_h
                        End If
                    End If
                Next
                For Each updown As UpDown In _upDowns
                    If updown.HasReducer Then
                        '減径管が設定されている場合
                        If updown.InItems.Count > 0 AndAlso TypeOf updown.InItems(0) Is Tube Then
                            Dim t1 As Tube = CType(updown.InItems(0), Tube)
                            Dim t1_d As Double = Convert.ToDouble(Math.Round(updown.UpStreamLength, 1, MidpointRounding.AwayFromZero))
                            If t1.Master IsNot Nothing Then
                                add += t1_d * t1.Master.AddCharge(OutdoorUnitDivision.AddChargeIndex)
                            End If
                            totalLength += t1_d
                        End If
                        If updown.OutItems.Count > 0 AndAlso TypeOf updown.OutItems(0) Is Tube Then
                            Dim t2 As Tube = CType(updown.OutItems(0), Tube)
                            Dim t2_d As Double = Convert.ToDouble(Math.Round(updown.DownStreamLength, 1, MidpointRounding.AwayFromZero))
                            If t2.Master IsNot Nothing Then
                                add += t2_d * t2.Master.AddCharge(OutdoorUnitDivision.AddChargeIndex)
                            End If
                            totalLength += t2_d
                        End If
                    Else
                        '減径管が設定されていない場合
                        If updown.InItems.Count > 0 AndAlso TypeOf updown.InItems(0) Is Tube Then
                            Dim t1 As Tube = CType(updown.InItems(0), Tube)
                            Dim updown_h As Double = Convert.ToDouble(Math.Round(Math.Abs(updown.UpDownHeight), 1, MidpointRounding.AwayFromZero))
                            If t1.Master IsNot Nothing Then
                                add += updown_h * t1.Master.AddCharge(OutdoorUnitDivision.AddChargeIndex)
                            End If
                            totalLength += updown_h
                        End If
                    End If
                Next
            End If


            ' totalLength already holds the added lengths; only the charge is returned.
            Return add
        End Function

        ''' <summary>
        ''' Returns Nothing at this level; derived classes can override it to supply fixed branch
        ''' data for a capacity.
        ''' </summary>
        Public Overridable Function SetBranchSize(capacity As Double, br As Branch) As FixedDataObjects.FixedBranch
            Return Nothing
        End Function

        ''' <summary>
        ''' 追加冷媒量に必要なデータを取得する
        ''' </summary>
        Function CalcAddChargeResults(Optional ByVal sysNumber As Integer = 0) As AddChargeResult
            ' A default AddChargeResult is returned when there is no division. The GHP test comes
            ' first, so a GHP division flagged Renewal takes the GHP path. sysNumber is passed on,
            ' but the renewal path does not read it.
            Dim ret As New AddChargeResult
            '内部単位数ゼロの場合あり
            If OutdoorUnitDivision IsNot Nothing Then
                If OutdoorUnitDivision.Type = EnergyTypes.GHP Then
                    ret = Me.CalcAddChargeResultsGHP()
                ElseIf OutdoorUnitDivision.Renewal Then
                    ret = Me.CalcAddChargeResultsRenewalPAC(sysNumber)
                Else
                    ' Yields Nothing unless a derived class overrides CalcAddChargeResultsPAC, so
                    ' callers must allow for a Nothing result.
                    ret = Me.CalcAddChargeResultsPAC(sysNumber)
                End If
            End If
            Return ret
        End Function

        Function CalcAddChargeResultsGHP() As AddChargeResult
            ' No indoor amount is computed on this path, so IndoorUnitsAddCharge keeps the value
            ' AddChargeResult starts with.
            Dim ret As New AddChargeResult()
            'チューブの追加冷媒量
            ret.TubeAddCharge = CDec(AdditionalChargeAmount)
            ' "-" covers zero and negative amounts; a positive one is shown with three decimals,
            ' so 1.5 gives "1.500" and 12.3456 gives "12.346".
            ret.TubeAddChargeStr = "-"
            If CDec(ret.TubeAddCharge) > 0 Then
                ret.TubeAddChargeStr = CDec(ret.TubeAddCharge).ToString("#0.000")
            End If
            '室外機の追加冷媒量
            ret.OutdoorUnitsAddCharge = CDec(AdditionalRefrigerantAmountOfOutdoorUnit)
            ret.OutdoorUnitsAddChargeStr = "-"
            If CDec(ret.OutdoorUnitsAddCharge) > 0 Then
                ret.OutdoorUnitsAddChargeStr = CDec(ret.OutdoorUnitsAddCharge).ToString("#0.000")
            End If
            '合計追加冷媒量
            Select Case _root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    Select Case OutdoorUnitDivision.GroupKey
                        Case OutdoorUnitGroupKeys.GHP_EP_ハイブリッドシステム, OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル
                            ret.IndoorUnitsAddChargeStr = "-"
                            ret.TotalAddCharge = ret.TubeAddCharge + ret.OutdoorUnitsAddCharge + ret.IndoorUnitsAddCharge
                        Case OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム, OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム_リニューアル
                            ret.IndoorUnitsAddChargeStr = "-"
                            ret.TotalAddCharge = ret.TubeAddCharge + ret.OutdoorUnitsAddCharge
                        Case Else
                            ret.TotalAddCharge = ret.TubeAddCharge + ret.OutdoorUnitsAddCharge
                    End Select
                Case Root.ApplicationModeKeys.海外版
                    ret.TotalAddCharge = ret.TubeAddCharge + ret.OutdoorUnitsAddCharge
            End Select
            ret.TotalAddChargeStr = "-"
            If CDec(ret.TotalAddCharge) > 0 Then
                ret.TotalAddChargeStr = CDec(ret.TotalAddCharge).ToString("#0.000")
            End If

            'ここから合計追加冷媒量の設定-----------------------------------------------------
            If Me.IsDrawGrandTotalAddCharge(Me) = True Then
                ret.GrandTotalAddCharge = ret.TotalAddCharge + CDec(Me.TotalInitialCharge)
                ret.GrandTotalAddChargeStr = ret.GrandTotalAddCharge.ToString("#0.000")
            Else
                ret.GrandTotalAddCharge = 0
                ret.GrandTotalAddChargeStr = "-"
            End If


            Return ret
        End Function

        '空冷PACについては各先で
        Overridable Function CalcAddChargeResultsPAC(Optional ByVal sysNumber As Integer = 0) As AddChargeResult
            Return Nothing
        End Function

        ''' <summary>
        ''' The group is taken from ts, but the mode from this instance's _root. It returns True
        ''' only in 国内 mode, with a non-null division in one of the three listed renewal groups.
        ''' Both callers in this class pass Me.
        ''' </summary>
        Function IsDrawGrandTotalAddCharge(ts As TubingSystem) As Boolean
            Dim ret As Boolean = False
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                If ts.OutdoorUnitDivision IsNot Nothing Then
                    ' 1327 1つ目の条件と同じ内容なので1段下の条件として置き換え 
                    Select Case ts.OutdoorUnitDivision.GroupKey
                        Case OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ_リニューアル,
                             OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル,
                             OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル
                            ret = True
                    End Select
                End If
            End If
            Return ret
        End Function

        ''' <summary>海外版では使用されない</summary>
        Function GetIndoorUnitRefrigerantAmount() As Decimal
            'title:A.1.1-1.2.1
            Const sheet_name As String = "IndoorUnit RefrigerantAmount"
            ' Any mode other than 国内 throws a plain Exception, so callers must check the mode
            ' first.
            If _root.ApplicationMode <> Root.ApplicationModeKeys.国内 Then Throw New Exception
            Dim ret As Decimal = 0
            Dim hp As Double = 0
            Dim key As Integer = 0
            ' Horsepower comes from SetOutdoorUnit when it is set; otherwise it is the sum over
            ' outdoor units that have a Master, so units without one add nothing. The pattern key
            ' follows the same choice, using the set unit's own division or the system's division.
            If Me.SetOutdoorUnit IsNot Nothing Then
                'title:A.1.1-1.2.2
                hp = Me.SetOutdoorUnit.HorsePower
                'title:A.1.1-1.2.2
                key = Me.SetOutdoorUnit.Division.IndoorUnitCorrectionRefrigerantAmountPatternKey
            Else
                'title:A.1.1-1.2.2
                For Each outdoor As OutdoorUnit In Me.OutdoorUnits
                    If outdoor.Master IsNot Nothing Then
                        hp += outdoor.Master.HorsePower
                    End If
                Next
                'title:A.1.1-1.2.2
                key = Me.OutdoorUnitDivision.IndoorUnitCorrectionRefrigerantAmountPatternKey
            End If
            'title:A.1.1-1.2.3
            Dim addRecs = From rec In _root.MasterData.Tables.Item(sheet_name).RecordSet Order By rec.Item("PatternKey"), rec.Item("UnitSize"), rec.Item("CapacityRatio") Select rec
            'title:A.1.1-1.2.3
            Dim valueSet As Boolean = False '同一条件内での値設定済みチェック。=0.0も想定しているため
            Dim maxValue As Decimal = 0
            'title:A.1.1-1.2.3
            For Each rec In addRecs
                ' Rows are read in PatternKey, UnitSize, CapacityRatio order. Among rows whose
                ' PatternKey and UnitSize both match, the last one read is kept in maxValue. The
                ' first such row whose CapacityRatio is at least the system's cooling capacity
                ' ratio is returned. After any row has matched, the first row with a different
                ' PatternKey ends the scan, so the sort order decides which rows are ever read.
                If key = rec("PatternKey") Then
                    ' hp is converted to Decimal for an exact match, so 10 plus 8 horsepower
                    ' selects only rows with UnitSize 18.
                    If rec("UnitSize") = CDec(hp) Then
                        valueSet = True
                        maxValue = rec("Value")
                        ' Example: the matching rows have ratios 100 and 130 with values 2.0 and
                        ' 3.0. For a cooling ratio of 115, the 100 row only updates maxValue to
                        ' 2.0, and the 130 row returns 3.0. For a ratio of 140 no row qualifies,
                        ' so ret stays 0 and maxValue ends at 3.0.
                        If CapacityRatio(CoolHeatKeys.冷房) <= rec("CapacityRatio") Then
                            ret = rec("Value")
                            Exit For
                        End If
                    End If
                Else
                    If valueSet = True Then
                        Exit For
                    End If
                End If
            Next

            'title:A.1.1-1.2.4
            If ret = 0.0# Then
                ret = maxValue
            End If

            Return ret
        End Function

        ''' <summary>
        ''' 追加冷媒量に必要なデータを取得する
        ''' </summary>
        Function CalcAddChargeResultsRenewalPAC(Optional ByVal sysNumber As Integer = 0) As AddChargeResult
            ' Tube and outdoor amounts are handled as on the GHP path. This path adds an indoor
            ' amount from cooling capacities and a storage unit amount.
            Dim ret As New AddChargeResult
            'チューブの追加冷媒量
            ret.TubeAddCharge = CDec(AdditionalChargeAmount)
            ret.TubeAddChargeStr = "-"
            If CDec(ret.TubeAddCharge) > 0 Then
                ret.TubeAddChargeStr = CDec(ret.TubeAddCharge).ToString("#0.000")
            End If
            '室外機の追加冷媒量
            ret.OutdoorUnitsAddCharge = CDec(AdditionalRefrigerantAmountOfOutdoorUnit)
            ret.OutdoorUnitsAddChargeStr = "-"
            If CDec(ret.OutdoorUnitsAddCharge) > 0 Then
                ret.OutdoorUnitsAddChargeStr = CDec(ret.OutdoorUnitsAddCharge).ToString("#0.000")
            End If
            'ここから室内機の追加冷媒量-------------------------------------------------------
            Dim add As Decimal = 0.0#
            ' This branch ignores group and mode. It adds 0.1 times each indoor cooling capacity,
            ' plus 0.3, with no rounding and no divider; for example, capacities 28 and 56 give
            ' 2.8 + 5.6 + 0.3 = 8.7. It reads the _indoorUnits field, whereas the other branches
            ' use the IndoorUnits property.
            If Me.IsUXEquipment1600 Then
                Dim indoorCapacity As Double = 0.0#
                For Each indoor As IndoorUnit In Me._indoorUnits
                    indoorCapacity += Convert.ToDouble(indoor.GetCapacity(CoolHeatKeys.冷房)) * 0.1#
                Next
                add += CDec(indoorCapacity + 0.3#)
            Else
                ' Both listed group sets use add = round((0.1 × capacity sum + 0.3) / devider, 2),
                ' and only in 国内 mode. For example, a sum of 45.6 gives 4.56 + 0.3 = 4.86. Other
                ' modes and unlisted groups leave add at 0.
                Select Case OutdoorUnitDivision.GroupKey
                    Case OutdoorUnitGroupKeys.PAC_E形グリーンマルチ,
                         OutdoorUnitGroupKeys.PAC_UX4_2WAY, OutdoorUnitGroupKeys.PAC_UX4_2WAY_リニューアル, OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用, OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用,
                         OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル, OutdoorUnitGroupKeys.PAC_UX4_設備用
                        Dim indoorCapacity As Decimal = 0.0#
                        For Each indoor As IndoorUnit In Me.IndoorUnits
                            indoorCapacity += indoor.GetCapacity(CoolHeatKeys.冷房)
                        Next
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                            Dim devider As Decimal = 1
                            If Me.IsUXEquipment1600 = True Then
                                devider = 2
                            End If
                            ' Math.Round with two digits uses the default midpoint rule, which
                            ' rounds to even.
                            add = CDec(Math.Round((0.1# * CDbl(indoorCapacity) + 0.3#) / CDbl(devider), 2))
                        End If
                    Case OutdoorUnitGroupKeys.PAC_UX4_標準ビル用マルチ_リニューアル,
                         OutdoorUnitGroupKeys.PAC_UXP4_高効率ビル用マルチ_リニューアル,
                         OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用_リニューアル,
                         OutdoorUnitGroupKeys.PAC_UX5_2WAY,
                         OutdoorUnitGroupKeys.PAC_UX5_2WAY_リニューアル,
                         OutdoorUnitGroupKeys.PAC_UXPR5_2WAY,
                         OutdoorUnitGroupKeys.PAC_UXPR5_2WAY_リニューアル,
                         OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用_リニューアル,
                         OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                            'title:①室内機容量の合計カウント
                            Dim indoorCapacity As Decimal = 0.0#
                            For Each indoor As IndoorUnit In Me.IndoorUnits
                                indoorCapacity += indoor.GetCapacity(CoolHeatKeys.冷房)
                            Next
                            Dim devider As Integer = 1
                            'title:②機種容量が1600の場合は追加冷媒量をカウントしない場合
                            If Me.IsUXEquipment1600 = True Then
                                devider = 2
                            End If
                            'title:③追加冷媒量[kg] = （0.1・①+0.3）/②
                            add = CDec(Math.Round((0.1# * CDbl(indoorCapacity) + 0.3#) / CDbl(devider), 2))
                        End If
                    Case Else
                        'なにもしない
                End Select
            End If

            '室内機追加冷媒量代入
            ret.IndoorUnitsAddCharge = add
            '蓄熱システムの全機種
            Dim storageUnitAddCharge = Me.AdditionalRefrigerantAmountOfIceThermalStorageUnit
            '0ならnothingにしない
            If storageUnitAddCharge > 0 Then
                ' A storage amount of zero or less is not assigned, so StorageUnitsAddCharge keeps
                ' its initial value.
                ret.StorageUnitsAddCharge = CDec(storageUnitAddCharge)
            End If

            ''ここから合計追加冷媒量の設定-----------------------------------------------------
            'title:④合計追加冷媒量[kg] = 追加冷媒量シートの合算「チューブ, 室外機, 室内機」
            'title:⑤蓄熱システム追加冷媒量[kg] = チューブ + 室外機 + 室内機
            'title:⑥蓄熱ユニットの蓄熱システム追加冷媒量[kg] = ⑥or⑦
            ret.TotalAddCharge = ret.TubeAddCharge + ret.OutdoorUnitsAddCharge + ret.IndoorUnitsAddCharge + ret.StorageUnitsAddCharge
            ' The total is tube + outdoor + indoor + storage; for example, 2.5 + 1.0 + 4.86 + 0 =
            ' 8.36, shown as "8.360".
            ret.TotalAddChargeStr = "-"
            If ret.TotalAddCharge > 0 Then
                ret.TotalAddChargeStr = CDec(ret.TotalAddCharge).ToString("#0.000")
            End If
            'title:⑦合計追加冷媒量[kg] = 追加冷媒量シートの合算「④＋機器リスト".A.3-1.4.2(合計,kg)」
            'title:⑧蓄熱ユニットの合計追加冷媒量[kg] = ⑥or⑦
            If Me.IsDrawGrandTotalAddCharge(Me) = True Then
                ' TotalInitialCharge is added only for the renewal groups accepted by
                ' IsDrawGrandTotalAddCharge.
                ret.GrandTotalAddCharge = ret.TotalAddCharge + CDec(Me.TotalInitialCharge)
                ret.GrandTotalAddChargeStr = ret.GrandTotalAddCharge.ToString("#0.000")
            Else
                ret.GrandTotalAddCharge = 0
                ret.GrandTotalAddChargeStr = "-"
            End If

            Return ret
        End Function

        '天吊比が小さい場合でも20%のT1ユニットが使える
        Function GetT1MultiMaxCapacityRatio() As Double
            ' The ratio stays 0 when the group is not listed for the current mode, when there are
            ' no indoor units, or when no flag is set.
            Dim ratio As Double = 0
            Dim bCombination As Boolean = False


            '追加した機種に合わせて、対象の機種の型式を追加する
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                ' Reads OutdoorUnitDivision.GroupKey without a null check, so a division must
                ' exist whenever the mode is 国内 or 海外版.
                Select Case OutdoorUnitDivision.GroupKey
                    Case OutdoorUnitGroupKeys.GHP_T1マルチ,
                            OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ, OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル, OutdoorUnitGroupKeys.GHP_T2マルチ,
                            OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ_リニューアル, OutdoorUnitGroupKeys.GHP_EP_ハイブリッドシステム,
                            OutdoorUnitGroupKeys.GHP_U1マルチ, OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ, OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム,
                            OutdoorUnitGroupKeys.GHP_A1マルチ, OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル, OutdoorUnitGroupKeys.GHP_U1マルチ_リニューアル,
                            OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ_リニューアル, OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム_リニューアル, OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル, OutdoorUnitGroupKeys.GHP_A2マルチ_リニューアル
                        bCombination = True
                End Select
            ElseIf Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                Select Case OutdoorUnitDivision.GroupKey
                    Case OutdoorUnitGroupKeys.GHP_T片系,
                         OutdoorUnitGroupKeys.GHP_T1マルチ,
                         OutdoorUnitGroupKeys.GHP_ハイブリッド
                        bCombination = True
                End Select
            End If

            If bCombination = True Then
                If Me.IndoorUnits.Count > 0 Then
                    Dim bHiFreshFlg As Boolean = False
                    Dim bCeilingBuilt As Boolean = False
                    Dim bCeilingHangFlg As Boolean = False
                    Dim bFloorStandFlg As Boolean = False
                    Dim bFloorBuilt As Boolean = False
                    ' The flags persist across the loop. Once an outdoor-air unit in the 直膨コイル
                    ' category or a HighFreshFlg unit has been seen, later units are no longer
                    ' classified by size, though earlier ones keep their flags. Size 140 marks a
                    ' built-in unit (壁ビルトイン形) or else a floor-stand unit; sizes above 160 mark a
                    ' ceiling-hang unit; every other size marks a floor-stand unit.
                    For Each indoor As IndoorUnit In Me.IndoorUnits
                        If indoor.MasterDivision.CategoryKey = IndoorUnitCategoryKeys.直膨コイル付外気処理ユニット Then
                            bCeilingBuilt = True
                        End If
                        If indoor.MasterDivision.HighFreshFlg = True Then
                            bHiFreshFlg = True
                        End If
                        If bCeilingBuilt = False AndAlso bHiFreshFlg = False Then
                            ' Reads indoor.Master without a null check, so each classified indoor
                            ' unit needs a Master.
                            If indoor.Master.UnitSize = 140 _
                            Then
                                If indoor.MasterDivision.CategoryKey = IndoorUnitCategoryKeys.壁ビルトイン形 Then
                                    bFloorBuilt = True
                                Else
                                    bFloorStandFlg = True
                                End If
                            ElseIf indoor.Master.UnitSize > 160 _
                            Then
                                bCeilingHangFlg = True
                            Else
                                bFloorStandFlg = True
                            End If
                        End If
                    Next

                    ' Select Case True takes the first true flag in this order: HighFresh uses
                    ' System6, 直膨コイル uses System7, and built-in or ceiling-hang use System3 when a
                    ' floor-stand unit is also present, otherwise System2. Floor-stand alone uses
                    ' System1. For example, sizes 224 and 56 give ceiling-hang plus floor-stand,
                    ' which selects System3.
                    Select Case True
                        Case bHiFreshFlg
                            ratio = Me.OutdoorUnits.Typical.Master.T1MaxRatioSystem6
                        Case bCeilingBuilt
                            ratio = Me.OutdoorUnits.Typical.Master.T1MaxRatioSystem7
                        Case bFloorBuilt
                            If bFloorStandFlg = True Then
                                ratio = Me.OutdoorUnits.Typical.Master.T1MaxRatioSystem3
                            Else
                                ratio = Me.OutdoorUnits.Typical.Master.T1MaxRatioSystem2
                            End If
                        Case bCeilingHangFlg
                            If bFloorStandFlg = True Then
                                ratio = Me.OutdoorUnits.Typical.Master.T1MaxRatioSystem3
                            Else
                                ratio = Me.OutdoorUnits.Typical.Master.T1MaxRatioSystem2
                            End If

                        Case bFloorStandFlg
                            ratio = Me.OutdoorUnits.Typical.Master.T1MaxRatioSystem1

                    End Select

                End If


            End If

            ' The ratio is read from the Typical outdoor unit's master, so that unit must have a
            ' Master whenever a flag is set.
            Return ratio

        End Function

#End Region

    End Class


End Namespace
