' Works out per-system totals, limits and checks for a refrigerant tubing system. These include
' the added refrigerant charge taken from total piping length, summed outdoor unit horsepower and
' initial charge, and the main-tube size-up total of downstream indoor units. It also builds
' temperature envelopes that merge the fixed limit table with the outdoor unit division's own
' values, and covers riser lengths, density limits, length and size-up checks, control-wiring
' grouping and valve master lookups. The members read shared state of the class (_outdoorUnits,
' _branches, _mainTube, _lengthCheckItems, _root.ApplicationMode, OutdoorUnitDivision) plus the
' FixedDatas tables. ErrorCheck_EquivTubingLength calls the overridable RefreshResult before
' reading length items. IsMainTubeSizeUpped may clear _mainTube, and AutoControlWireGrouping
' rewrites indoor unit remote settings through the page selection.
Option Explicit On

Imports System.Collections.Generic
Imports System.Linq
Imports Belnedex.CadDrawing.O19_12
Imports Belnedex.DrawingObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.Utilitys
Imports PpgGlobalModule

Namespace DocumentObjects

    Partial Public Class TubingSystem
        Inherits DocumentDataCountKeyObjectItemBase(Of TubingSystems, TubingSystem)

#Region "メンバー変数"

#End Region

#Region "プロパティ処理"

        ''' <summary>
        ''' 系統の冷媒追加封入量を算出します。
        ''' </summary>
        ''' <returns></returns>
        Public Function GetSystemRefrigerantAddCharge() As Decimal
            ' Stays 0 when there is no division or charge list, and also when the total length
            ' exceeds every key in the list.
            Dim retRefrigerant As Decimal = 0

            If Me.OutdoorUnitDivision IsNot Nothing _
                AndAlso Me.OutdoorUnitDivision.SystemAddChargeList IsNot Nothing Then

                ' The total piping length (総和長) from the length check items is the value compared
                ' against each bracket key.
                Dim pipingLength As Decimal = CDec(Me.LengthCheckItems.Item(TubingLengthCheckItemKeys.総和長).Value)

                ' Takes the first entry in iteration order whose key is at least the length, so
                ' with ascending keys this is the smallest covering bracket. For example, with
                ' entries 50→2.0 and 100→4.5 and a length of 70, the 50 bracket fails and the
                ' result is 4.5.
                For Each addCharge As KeyValuePair(Of Integer, Decimal) In Me.OutdoorUnitDivision.SystemAddChargeList

                    If pipingLength <= addCharge.Key Then

                        retRefrigerant = addCharge.Value

                        Exit For

                    End If
                Next
            End If

            Return retRefrigerant
        End Function

        Public ReadOnly Property TotalHorsePower As Double
            Get
                Dim total As Double = 0

                ' Units whose Master is Nothing add nothing, so an unassigned unit lowers the
                ' total instead of failing.
                For Each ou As OutdoorUnit In _outdoorUnits
                    If ou.Master IsNot Nothing Then
                        total = total + ou.Master.HorsePower
                    End If
                Next

                Return total
            End Get
        End Property
        Public ReadOnly Property TotalInitialCharge As Double
            Get
                Dim total As Double = 0

                ' Same skipping rule as TotalHorsePower: only units with a master contribute their
                ' InitialCharge.
                For Each ou As OutdoorUnit In _outdoorUnits
                    If ou.Master IsNot Nothing Then
                        total = total + ou.Master.InitialCharge
                    End If
                Next

                Return total
            End Get
        End Property

        Public Property LinkSystemNumber As Integer
            Get
                Return _linkSystemNumber
            End Get
            Set(value As Integer)
                _linkSystemNumber = value
            End Set
        End Property

        Public ReadOnly Property ControllerConnected As Boolean
            Get
                Dim ret As Boolean = False
                ' Looks through six controller collections of the owning document for a controller
                ' whose TubingSystem is this exact instance (reference equality via Is).
                Dim doc As Document = _ownerCollection.Document

                ' Each Exit For leaves only its own loop, so later collections are still scanned
                ' after a match; the result is True if any collection holds a match.
                For Each controller As IntelligentController In doc.IntelligentControllers
                    If controller.TubingSystem Is Me Then
                        ret = True
                        Exit For
                    End If
                Next

                For Each controller As MultiController In doc.MultiControllers
                    If controller.TubingSystem Is Me Then
                        ret = True
                        Exit For
                    End If
                Next

                For Each controller As SystemController In doc.SystemControllers
                    If controller.TubingSystem Is Me Then
                        ret = True
                        Exit For
                    End If
                Next

                For Each controller As ScheduleTimer In doc.ScheduleTimers
                    If controller.TubingSystem Is Me Then
                        ret = True
                        Exit For
                    End If
                Next

                For Each controller As ComunicationAdapter In doc.ComunicationAdapters
                    If controller.TubingSystem Is Me Then
                        ret = True
                        Exit For
                    End If
                Next

                For Each controller As GateWay In doc.GateWays
                    If controller.TubingSystem Is Me Then
                        ret = True
                        Exit For
                    End If
                Next

                doc = Nothing
                Return ret
            End Get
        End Property

        ''' <summary>
        ''' 本管サイズアップの室内機能力の合計
        ''' </summary>
        Public ReadOnly Property TotalValueMainTubeSizeUp As Double
            Get
                Dim ret As Double = 0

                Dim connectedUnits As New List(Of IndoorUnit)

                '本管サイズアップを適用する、本管・支管の室内機取得
                If Me.MainTube IsNot Nothing Then
                    ' When the main tube feeds a Reducer first, counting starts from the tube
                    ' after that reducer and the main tube itself is not counted. If the reducer's
                    ' first output is not a Tube, the list stays empty and the total is 0.
                    If Me.MainTube.OutItems.Count > 0 AndAlso TypeOf Me.MainTube.OutItems(0) Is Reducer Then
                        Dim firstReducer As Reducer = DirectCast(Me.MainTube.OutItems(0), Reducer)
                        If firstReducer.OutItems.Count > 0 AndAlso TypeOf firstReducer.OutItems(0) Is Tube Then
                            Dim branchTube As Tube = DirectCast(firstReducer.OutItems(0), Tube)
                            Connection.EnumBottomConnectedIndoorUnits(branchTube, connectedUnits, False, False)
                        End If
                    Else
                        ' With no leading reducer, enumeration starts from the main tube, with the
                        ' first flag set to True unlike the reducer path.
                        Connection.EnumBottomConnectedIndoorUnits(Me.MainTube, connectedUnits, True, False)
                    End If
                End If

                '集計
                For Each iu As IndoorUnit In connectedUnits
                    ' Indoor units without a master are skipped; the others add their
                    ' MainTubeSizeUp value converted to Double.
                    If iu.Master IsNot Nothing Then
                        ret += CDbl(iu.Master.MainTubeSizeUp)
                    End If
                Next

                Return ret
            End Get
        End Property

        ''' <summary>
        ''' 追加変更イベントのキャンセルフラグ
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property AfterEditEventCancel As Boolean
            Get
                Return _afterEditEventCancel
            End Get
            Set(value As Boolean)
                _afterEditEventCancel = value
            End Set
        End Property

        ''' <summary>
        ''' 新しく追加する枝管取り出しを使用するフラグ
        ''' </summary>
        Public Property UseNewBranchFlag As Boolean
            Get
                Return _useNewBranchFlag
            End Get
            Set(value As Boolean)
                _useNewBranchFlag = value
            End Set
        End Property

        ''' <summary>
        ''' サイズアップ値が変わるタイミングでの再計算を防ぐための機能
        ''' <remarks>
        ''' サイズアップ後にその系統にサイズアップ値が大きい室内機を接続した時に
        ''' 小さいサイズアップ値(最適)にならないようにする
        ''' </remarks>
        ''' </summary>
        Public Property LoadSystemFlag As Boolean
            Get
                Return _loadSystemFlag
            End Get
            Set(value As Boolean)
                _loadSystemFlag = value
            End Set
        End Property

        ''' <summary>
        ''' 導入前の枝管種別
        ''' </summary>
        ''' <value></value>
        Public Property UseBranchType As UseBranchTypes
            Get
                Return _useBranchType
            End Get
            Set(value As UseBranchTypes)
                _useBranchType = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' 配管系統の温度最小値の取得
        ''' </summary>
        Public Function GetMinInsideTemperature() As Temperature
            ' Only the indoor winter DB lower limit and summer WB lower limit come from the fixed
            ' limit table. The remaining slots get fixed placeholder extremes (-999.9) or 0, and
            ' no division-specific override is applied here.
            Dim temp As Temperature
            '室温の限界値
            temp = New Temperature(-999.9, ConvertValue.ToDouble(FixedDatas.LimitValues.Item(LimitValueKeys.室内条件_冬季_DBの下限)),
                                   ConvertValue.ToDouble(FixedDatas.LimitValues.Item(LimitValueKeys.室内条件_夏季_WBの下限)), -999.9, 0, 0)
            Return temp
        End Function

        ''' <summary>
        ''' 配管系統の温度最大値の取得
        ''' </summary>
        Public Function GetMaxInsideTemperature() As Temperature
            ' Mirror of GetMinInsideTemperature using the upper limits, with 999.9 and 99 as
            ' placeholder extremes in the slots not taken from the table.
            Dim temp As Temperature
            '室温の限界値
            temp = New Temperature(999.9, ConvertValue.ToDouble(FixedDatas.LimitValues.Item(LimitValueKeys.室内条件_冬季_DBの上限)), ConvertValue.ToDouble(FixedDatas.LimitValues.Item(LimitValueKeys.室内条件_夏季_WBの上限)), 999.9, 99, 99)
            Return temp
        End Function


        ''' <summary>
        ''' 配管系統の温度最小値の取得
        ''' </summary>
        Public Function GetMinTemperature() As Temperature
            Dim temp As Temperature
            ' Starts from the outdoor summer DB and winter WB lower limits in the fixed table; the
            ' division's MinTemperature can then replace any of the six values.
            temp = New Temperature(ConvertValue.ToDouble(FixedDatas.LimitValues.Item(LimitValueKeys.室外条件_夏季_DBの下限)), -999.9, -999.9, ConvertValue.ToDouble(FixedDatas.LimitValues.Item(LimitValueKeys.室外条件_冬季_WBの下限)), 0, 0)

            If Me.OutdoorUnitDivision IsNot Nothing Then

                With Me.OutdoorUnitDivision

                    ' Double.MinValue marks a division value as unset, so the table or placeholder
                    ' value is kept for that slot; any other value, even a larger one, replaces
                    ' it.
                    If .MinTemperature.DB.Summer <> Double.MinValue Then temp.DB.Summer = .MinTemperature.DB.Summer
                    If .MinTemperature.DB.Winter <> Double.MinValue Then temp.DB.Winter = .MinTemperature.DB.Winter
                    If .MinTemperature.WB.Summer <> Double.MinValue Then temp.WB.Summer = .MinTemperature.WB.Summer
                    If .MinTemperature.WB.Winter <> Double.MinValue Then temp.WB.Winter = .MinTemperature.WB.Winter
                    If .MinTemperature.RH.Summer <> Double.MinValue Then temp.RH.Summer = .MinTemperature.RH.Summer
                    If .MinTemperature.RH.Winter <> Double.MinValue Then temp.RH.Winter = .MinTemperature.RH.Winter
                End With

            End If

            Return temp
        End Function

        ''' <summary>
        ''' 配管系統の温度最大値の取得
        ''' </summary>
        Public Function GetMaxTemperature() As Temperature
            Dim temp As Temperature
            ' Starts from the outdoor summer DB and winter WB upper limits in the fixed table. The
            ' division's MaxTemperature, where not Double.MaxValue, then replaces individual
            ' values.
            temp = New Temperature(ConvertValue.ToDouble(FixedDatas.LimitValues.Item(LimitValueKeys.室外条件_夏季_DBの上限)), 999.9, 999.9, ConvertValue.ToDouble(FixedDatas.LimitValues.Item(LimitValueKeys.室外条件_冬季_WBの上限)), 99, 99)

            If Me.OutdoorUnitDivision IsNot Nothing Then

                With Me.OutdoorUnitDivision

                    ' In domestic mode, a specific outdoor unit master is found: the explicitly
                    ' set outdoor unit first, otherwise the typical unit's master when the system
                    ' has exactly one outdoor unit. With several units and none set, fou stays
                    ' Nothing.
                    Dim fou As FixedOutdoorUnit = Nothing
                    If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        If Me.SetOutdoorUnit IsNot Nothing Then
                            fou = Me.SetOutdoorUnit
                        ElseIf Me.OutdoorUnits.Count = 1 Then
                            fou = Me.OutdoorUnits.Typical.Master
                        End If
                    End If

                    Dim isDistrictHeatingPipingSystem As Boolean = False

                    If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        ' The flag is set only in domestic mode and only when that master carries
                        ' its own summer DB maximum, meaning a value other than Double.MaxValue.
                        If fou IsNot Nothing AndAlso fou.MaxSummerDB <> Double.MaxValue Then
                            isDistrictHeatingPipingSystem = True
                        End If
                    End If

                    If isDistrictHeatingPipingSystem Then

                        ' The unit's own summer DB maximum takes precedence over the division
                        ' value; the winter DB, WB and RH slots below still come from the
                        ' division.
                        temp.DB.Summer = fou.MaxSummerDB

                    Else

                        If .MaxTemperature.DB.Summer <> Double.MaxValue Then temp.DB.Summer = .MaxTemperature.DB.Summer

                    End If

                    If .MaxTemperature.DB.Winter <> Double.MaxValue Then temp.DB.Winter = .MaxTemperature.DB.Winter
                    If .MaxTemperature.WB.Summer <> Double.MaxValue Then temp.WB.Summer = .MaxTemperature.WB.Summer
                    If .MaxTemperature.WB.Winter <> Double.MaxValue Then temp.WB.Winter = .MaxTemperature.WB.Winter
                    If .MaxTemperature.RH.Summer <> Double.MaxValue Then temp.RH.Summer = .MaxTemperature.RH.Summer
                    If .MaxTemperature.RH.Winter <> Double.MaxValue Then temp.RH.Winter = .MaxTemperature.RH.Winter

                End With

            End If

            Return temp
        End Function

        ''' <summary>
        ''' 配管ツリーの(選択中の)結果を再ロード
        ''' </summary>
        Public Overridable Sub RefreshResult()

        End Sub

        ''' <summary>
        ''' 立上り長さの計算
        ''' </summary>
        Public Function GetRiserTubeLength(tb As Tube) As Double
            ' Sums the starting tube with the chain of riser pairs and tubes it connects to.
            ' Walking goes upstream through InItems when the tube's input is a Riser, downstream
            ' through OutItems when its output is, and otherwise returns just the tube's own
            ' length.
            Dim sumLength As Double = 0

            Dim predicate As Boolean = False
            'Tubeを起点に支管から先をサーベイ
            If tb.InItems.Count > 0 AndAlso TypeOf tb.InItems(0) Is Riser Then
                Dim startRiser As Riser = DirectCast(tb.InItems(0), Riser)
                '起点の立上り配管の長さの加算
                sumLength = sumLength + tb.Length
                ' Each pass jumps from a riser to its ConnectedRiser, adds the tube beyond it plus
                ' the height between the pair, and repeats while that tube leads into another
                ' riser. Example: start tube 3, pair height 10, next tube 5 with no further riser
                ' gives 3 + 5 + 10 = 18.
                Do
                    predicate = False
                    Dim sumRiser As Riser = startRiser.ConnectedRiser
                    If sumRiser.InItems.Count > 0 AndAlso sumRiser.InItems(0) IsNot Nothing AndAlso TypeOf sumRiser.InItems(0) Is Tube Then
                        ' Reassigning tb only changes the local parameter, because it is passed
                        ' ByVal; the caller's reference is unchanged.
                        tb = DirectCast(sumRiser.InItems(0), Tube)

                        startRiser.GetBetweenRiserHeight()
                        sumRiser.GetBetweenRiserHeight()

                        sumLength = sumLength + tb.Length + startRiser.GetBetweenRiserHeight()
                        If tb.InItems.Count > 0 AndAlso tb.InItems(0) IsNot Nothing AndAlso TypeOf tb.InItems(0) Is Riser Then
                            startRiser = DirectCast(tb.InItems(0), Riser)
                            '立上り配管長さの加算ルーチンが回ること判断するのに使用
                            predicate = True
                        End If
                    End If
                Loop While predicate
                '以下分岐する先が起点であるパターン
            ElseIf tb.OutItems.Count > 0 AndAlso TypeOf tb.OutItems(0) Is Riser Then
                '一組管を含めてその先の立上り配管長さを加算するパターン
                Dim startRiser As Riser = DirectCast(tb.OutItems(0), Riser)
                '起点Tubeのlength加算
                sumLength = sumLength + tb.Length
                ' Downstream counterpart of the loop above, following OutItems; the walk stops
                ' when a connected riser has no Tube output or the tube does not lead to a further
                ' riser.
                Do
                    predicate = False
                    Dim sumRiser As Riser = startRiser.ConnectedRiser
                    If sumRiser.OutItems.Count > 0 AndAlso sumRiser.OutItems(0) IsNot Nothing AndAlso TypeOf sumRiser.OutItems(0) Is Tube Then
                        tb = DirectCast(sumRiser.OutItems(0), Tube)

                        sumLength = sumLength + tb.Length
                        sumLength = sumLength + startRiser.GetBetweenRiserHeight()

                        If tb.OutItems.Count > 0 AndAlso tb.OutItems(0) IsNot Nothing AndAlso TypeOf tb.OutItems(0) Is Riser Then
                            startRiser = DirectCast(tb.OutItems(0), Riser)
                            predicate = True
                        End If
                    End If

                Loop While predicate

            Else
                sumLength = tb.Length
            End If

            Return sumLength


        End Function

        ''' <summary>
        ''' Returns True only for the listed division keys: several GHP types in domestic mode and
        ''' two GHP_M1 types in the overseas mode. Any other key or application mode gives False.
        ''' </summary>
        Public Function IsOver70mTarget(ByVal outdoorUnitDivisionID As OutdoorUnitDivisionKeys) As Boolean

            Dim ret As Boolean = False

            Select Case Me._root.ApplicationMode
                Case Root.ApplicationModeKeys.国内

                    Select Case outdoorUnitDivisionID

                        Case OutdoorUnitDivisionKeys.GHP_T1マルチタイプ, _
                            OutdoorUnitDivisionKeys.GHP_T2マルチタイプ
                            '・GHP　T1マルチタイプ
                            '・GHP　T2マルチタイプ

                            ret = True

                        Case OutdoorUnitDivisionKeys.GHP_T1シングルタイプ, _
                            OutdoorUnitDivisionKeys.GHP_T1マルチタイプ_リニューアル, _
                            OutdoorUnitDivisionKeys.GHP_T2マルチタイプ_リニューアル, _
                            OutdoorUnitDivisionKeys.GHP_U1マルチタイプ_リニューアル

                            ret = True

                        Case OutdoorUnitDivisionKeys.GHP_U1シングルタイプ, _
                            OutdoorUnitDivisionKeys.GHP_U1マルチタイプ

                            ret = True

                        Case OutdoorUnitDivisionKeys.GHP_T1ハイパワーマルチタイプ, _
                             OutdoorUnitDivisionKeys.GHP_T1ハイパワーマルチシングルタイプ, _
                             OutdoorUnitDivisionKeys.GHP_T2ハイパワーマルチタイプ, _
                             OutdoorUnitDivisionKeys.GHP_T1ハイパワーマルチタイプ_リニューアル, _
                             OutdoorUnitDivisionKeys.GHP_T2ハイパワーマルチタイプ_リニューアル, _
                             OutdoorUnitDivisionKeys.GHP_A1マルチタイプ, _
                             OutdoorUnitDivisionKeys.GHP_A1シングルタイプ, _
                             OutdoorUnitDivisionKeys.GHP_A1マルチタイプ_リニューアル, _
                             OutdoorUnitDivisionKeys.GHP_A2マルチタイプ_リニューアル

                            ret = True

                    End Select

                Case Root.ApplicationModeKeys.海外版

                    Select Case outdoorUnitDivisionID

                        Case OutdoorUnitDivisionKeys.GHP_M1_GE, _
                            OutdoorUnitDivisionKeys.GHP_M1_Wマルチ_GE

                            ret = True

                    End Select

            End Select

            ' The result is assigned through the function name, which returns it just as Return
            ' would.
            IsOver70mTarget = ret
        End Function

        Public Function CalcLimitDensity() As Double
            Dim LimitDensity As Double


            Dim RoomCapacity As Double


            ' A non-positive room capacity gives 0 rather than dividing by zero.
            RoomCapacity = Me.RoomCapacity

            If RoomCapacity > 0 Then

                ' Refrigerant amount per room capacity, rounded to two decimals with midpoints
                ' away from zero. For example, 10 / 80 = 0.125 becomes 0.13, and 12.5 / 40 =
                ' 0.3125 becomes 0.31.
                LimitDensity = Math.Round(Me.GetRefrigerantAmount(False, 0) / RoomCapacity, 2, MidpointRounding.AwayFromZero)

            Else
                LimitDensity = 0

            End If


            Return LimitDensity
        End Function

        Public Function CalcBottomLimitDensity() As Double
            Dim LimitDensity As Double


            Dim BottomRoomCapacity As Double


            ' Same calculation as CalcLimitDensity but divided by BottomRoomCapacity, again
            ' returning 0 when that capacity is not positive.
            BottomRoomCapacity = Me.BottomRoomCapacity

            If BottomRoomCapacity > 0 Then

                LimitDensity = Math.Round(Me.GetRefrigerantAmount(False, 0) / BottomRoomCapacity, 2, MidpointRounding.AwayFromZero)

            Else
                LimitDensity = 0

            End If


            Return LimitDensity
        End Function
        ''' <summary>
        ''' 配管長満足チェック
        ''' </summary>
        ''' <returns></returns>
        Public Function ErrorCheck_EquivTubingLength(Optional ByVal MessageCancelFlg As Boolean = False) As Boolean

            ' Returns True (length acceptable) by default and when there is no outdoor unit
            ' division; False only when the maximum length check fails.
            Dim ret As Boolean = True

            Dim checkMode As Boolean = False
            If Me.OutdoorUnitDivision Is Nothing Then
                ErrorCheck_EquivTubingLength = ret
                Exit Function
            End If

            '再計算してから呼ばれる
            Me.RefreshResult()

            ' In overseas mode, the check applies only to the listed outdoor unit groups. Because
            ' of the ElseIf, the division's ShowTubingLengthOver90mMessage flag is consulted only
            ' outside overseas mode.
            If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                Select Case OutdoorUnitDivision.GroupKey
                    Case OutdoorUnitGroupKeys.GHP_M1, OutdoorUnitGroupKeys.GHP_M1_Wマルチ, OutdoorUnitGroupKeys.GHP_M1_3WAYマルチ, OutdoorUnitGroupKeys.PAC_5N_EcoMulti_3way, OutdoorUnitGroupKeys.PAC_6Series_EcoMulti_2way, OutdoorUnitGroupKeys.PAC_6Series_EcoMulti_3way, OutdoorUnitGroupKeys.PAC_Split_8HP, OutdoorUnitGroupKeys.PAC_7Series_EcoMulti_2Way, OutdoorUnitGroupKeys.PAC_mini_8_10HP, OutdoorUnitGroupKeys.PAC_2WAY_MS3
                        checkMode = True
                    Case Else
                End Select

            ElseIf (Me.OutdoorUnitDivision.ShowTubingLengthOver90mMessage) Then
                checkMode = True
            End If
            ' The stored maximum tubing length is scaled by _measureCoefficient before comparing
            ' with 90. Example: a value of 100 fails with coefficient 1, while with 0.85 it
            ' becomes 85 and passes. A missing 最大配管長 item also passes.
            If checkMode AndAlso Me._lengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.最大配管長) AndAlso Me._lengthCheckItems(TubingLengthCheckItemKeys.最大配管長).Value * Me._measureCoefficient > 90 Then
                ret = False

            End If

            Return ret

        End Function

        ''' <summary>
        ''' Returns False as soon as a tube that should be sized up is not. Which tubes are checked
        ''' depends on the group: outdoor unit outlets, branch outlets, or the main tube.
        ''' </summary>
        Public Overridable Function IsMainTubeSizeUpped() As Boolean
            Dim ret As Boolean = True

            '本管サイズアップのチェック

            Select Case Me.GroupKey
                Case OutdoorUnitGroupKeys.GHP_M1ダクト32_40馬力, OutdoorUnitGroupKeys.GHP_マルチ_リニューアル32HP
                    For Each ou As OutdoorUnit In Me._outdoorUnits
                        ' Only units with exactly one output that is a Tube are checked; units
                        ' with other outputs are ignored rather than failing the check.
                        If ou.OutItems.Count = 1 AndAlso TypeOf ou.OutItems(0) Is Tube AndAlso DirectCast(ou.OutItems(0), Tube).SizeUpped = False Then
                            Return False
                        End If
                    Next

                Case OutdoorUnitGroupKeys.GHP_M1_Wマルチ60馬力, OutdoorUnitGroupKeys.GHP_Wマルチ_リニューアル60HP
                    For Each br As Branch In Me._branches
                        If br.OutItems.Count = 1 AndAlso TypeOf br.OutItems(0) Is Tube AndAlso DirectCast(br.OutItems(0), Tube).SizeUpped = False Then
                            Return False
                        End If
                    Next

                Case OutdoorUnitGroupKeys.GHP_T1大容量, OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_大容量,
                     OutdoorUnitGroupKeys.GHP_T2大容量, OutdoorUnitGroupKeys.GHP_T1大容量_リニューアル, OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_大容量ダクト_リニューアル,
                     OutdoorUnitGroupKeys.GHP_T2大容量_リニューアル, OutdoorUnitGroupKeys.GHP_U1大容量, OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量, OutdoorUnitGroupKeys.GHP_U1大容量_リニューアル,
                     OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量_リニューアル, OutdoorUnitGroupKeys.GHP_A2大容量_リニューアル

                    ' For large-capacity groups, two-unit systems check each outdoor unit's outlet
                    ' tube and four-unit systems check each branch's outlet tube. Any other unit
                    ' count passes without checking.
                    If Me.OutdoorUnits.Count = 2 Then
                        For Each ou As OutdoorUnit In Me._outdoorUnits
                            If ou.OutItems.Count = 1 AndAlso TypeOf ou.OutItems(0) Is Tube AndAlso DirectCast(ou.OutItems(0), Tube).SizeUpped = False Then
                                Return False
                            End If
                        Next

                    ElseIf Me.OutdoorUnits.Count = 4 Then

                        For Each br As Branch In Me._branches
                            If br.OutItems.Count = 1 AndAlso TypeOf br.OutItems(0) Is Tube AndAlso DirectCast(br.OutItems(0), Tube).SizeUpped = False Then
                                Return False
                            End If
                        Next

                    End If
                Case Else

                    If Me._mainTube IsNot Nothing Then
                        ' If the remembered main tube is no longer in this system's Tubes, the
                        ' reference is dropped and the check passes. This is a side effect that
                        ' later readers of _mainTube will see.
                        If Me.Tubes.Contains(_mainTube.Key) Then
                            If Me._mainTube.SizeUpped = False Then
                                Return False
                            End If
                        Else
                            Me._mainTube = Nothing
                        End If
                    End If

            End Select

            Return ret
        End Function

        Public Function IsIndoorUnitVerticalInterval30m(ByVal _outdoorUnitDivision As FixedOutdoorUnitDivision) As Boolean
            Dim ret As Boolean

            ' Uses the division passed in rather than this system's OutdoorUnitDivision. Nothing
            ' gives False, as does any key outside the fixed list below.
            If _outdoorUnitDivision IsNot Nothing Then

                Select Case _outdoorUnitDivision.Key

                    Case 110 To 115, _
                        145, 146, _
                        149 To 156, _
                        191, 192, _
                        194, 195, _
                        208 To 215, _
                        5018, 5019, 5022, 5023, 5024, 5025, 5034, 5035, 5038 To 5045

                        ret = True

                    Case Else



                End Select

            End If

            Return ret
        End Function

        ''' <summary>
        ''' 室内機冷媒配管分岐ユニットの制御配線グループを自動設定します。
        ''' </summary>
        ''' <remarks></remarks>
        Public Function AutoControlWireGrouping() As Boolean
            Dim ret As Boolean = False

            If Me.OutdoorUnitDivision Is Nothing Then
                Return False
            End If

            ' Automatic grouping applies only to the two listed 3-way PAC groups; any other group,
            ' or no division, returns False without changing anything.
            If Me.OutdoorUnitDivision.GroupKey <> PpgGlobalModule.OutdoorUnitGroupKeys.PAC_BN1形W3WAY AndAlso Me.OutdoorUnitDivision.GroupKey <> PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル Then
                Return False
            End If

            For Each valve As SolenoidValve In Me._solenoidValves

                Dim sourceGroups As New List(Of IndoorUnit)
                Dim wiringGroupKey As Integer

                ' Collects the indoor units served downstream of this solenoid valve; valves
                ' serving zero or one unit are left alone.
                Me.Connection.EnumBottomConnectedIndoorUnits(valve, sourceGroups, False, False)

                '担当室内機を検索
                If sourceGroups.Count > 1 Then

                    'グループが既にある場合は自動設定しない
                    wiringGroupKey = -1
                    ' A ControlWiringGroupKey of 0 means unassigned. The scan leaves -1 if none is
                    ' assigned, the common key if all assigned units share one, or -2 if assigned
                    ' keys differ. For example, keys 0,3,3 give 3; 0,0 give -1; 2,5 give -2.
                    For Each ui As IndoorUnit In sourceGroups
                        If ui.ControlWiringGroupKey <> 0 Then
                            If wiringGroupKey = -1 Then
                                wiringGroupKey = ui.ControlWiringGroupKey
                            ElseIf wiringGroupKey <> ui.ControlWiringGroupKey Then
                                wiringGroupKey = -2
                            End If
                        End If
                    Next

                    ' Grouping runs when no unit has a group (-1) and also when the assigned
                    ' groups conflict (-2); it is skipped only when a single shared positive key
                    ' exists.
                    If wiringGroupKey <= 0 Then
                        'グループが一つも設定されていない場合、新規設定>担当室内機に標準リモコンを設定（流用設定ならこの間にマージ設定をいれる）

                        Me._sdoPage.Selection.Clear()

                        'シェイプのセレクト実行＆リモコン種類の追加
                        Dim top As Boolean = True
                        For Each ui As IndoorUnit In sourceGroups

                            ' DirectCast raises InvalidCastException if a unit's shape is not an
                            ' SdoShape, so every served unit is expected to be drawn on this page.
                            Me._sdoPage.Selection.Add(DirectCast(ui.Shape, SdoShape))

                            ' The first unit in enumeration order gets one standard remote
                            ' controller, and every other unit in the group is set to no remote
                            ' with a count of 0.
                            If top Then
                                top = False
                                ui.RemoteControllerKey = PpgGlobalModule.RemoteControllerKeys.標準リモコン
                                ui.RemoteControllerCount = 1
                            Else
                                ui.RemoteControllerKey = PpgGlobalModule.RemoteControllerKeys.None
                                ui.RemoteControllerCount = 0
                            End If

                        Next

                        ' Runs while exactly this valve's indoor units are selected; the selection
                        ' is cleared before and after, so no leftover selection reaches the next
                        ' valve.
                        Me.SetControlWiringGroupKey()

                        Me._sdoPage.Selection.Clear()

                        ' The result stays True once any valve has been grouped, even if later
                        ' valves are skipped.
                        ret = True

                    End If

                End If

            Next

            Return ret

        End Function

        ''' <summary>
        ''' RAP FixedTableのレコードを取得します。
        ''' </summary>
        Public Function FindRAPValveMaster(tb As Tube) As FixedRAPValve

            Dim ret As FixedRAPValve = Nothing

            ' Result is Nothing when the tube or its master is missing, when no RAP valve is
            ' connected, or when the chosen key is not in the RAPValves table.
            If tb IsNot Nothing AndAlso tb.Master IsNot Nothing Then
                Dim capIndex As Integer = 0

                If tb.RAPValveConnected Then

                    If tb.OutItems.Count = 1 AndAlso TypeOf tb.OutItems(0) Is IndoorUnit Then

                        Dim iu As IndoorUnit = DirectCast(tb.OutItems(0), IndoorUnit)

                        If iu.Master IsNot Nothing Then
                            ' When the tube feeds a single indoor unit with a master, that unit's
                            ' RAP valve key is used, picking key 1 or key 2 by the division's
                            ' AttachedRAPValveIndex (0 selects key 1). This dereferences
                            ' OutdoorUnitDivision.
                            If Me.OutdoorUnitDivision.AttachedRAPValveIndex = 0 Then
                                capIndex = iu.Master.RAPValveKey1
                            Else
                                capIndex = iu.Master.RAPValveKey2
                            End If

                        End If
                    End If

                    ' A key of 0 (no indoor unit or no key on its master) falls back to a capacity
                    ' search over the downstream indoor units.
                    If capIndex = 0 Then

                        Dim iuCapacity As Double = Me.Connection.GetBottomConnectedIndoorUnitsCapacity(tb, False, Nothing)

                        '記号でマスタ検索、捕まらなかったら容量で検索
                        For Each rapValve As FixedRAPValve In FixedDatas.RAPValves
                            If iuCapacity <= rapValve.Capacity Then
                                capIndex = rapValve.Key
                                Exit For
                            End If
                        Next

                    End If

                End If

                If capIndex > 0 AndAlso FixedDatas.RAPValves.Contains(capIndex) Then
                    ret = FixedDatas.RAPValves(capIndex)
                Else
                    ret = Nothing
                End If

            Else
                ret = Nothing

            End If

            Return ret

        End Function

        ''' <summary>
        ''' 電子膨張弁 FixedTableの該当レコードを取得します。
        ''' </summary>
        Public Function FindEEEValveMaster(tb As Tube) As FixedEEEValve

            Dim ret As FixedEEEValve = Nothing

            ' Always returns the first electronic expansion valve record when the tube has a
            ' master and the table is not empty; the tube's own data does not affect which record
            ' is chosen.
            If tb IsNot Nothing AndAlso tb.Master IsNot Nothing AndAlso FixedDatas.EEEValves.Count > 0 Then

                ret = FixedDatas.EEEValves.ItemAt(0)

            Else
                ret = Nothing

            End If

            Return ret

        End Function

    End Class

End Namespace
