' Picks catalogue master records for the valves on a refrigerant tubing system, checks group
' control wiring, and runs the steps that follow opening a system. Each sizing method gets a
' capacity from the connected units through Connection. It then scans a FixedDatas list filtered
' by a group key of OutdoorUnitDivision and takes the first entry whose Capacity is at least that
' value, so the order of each list decides the pick. Solenoid valve sizing also keeps
' _IndexOfSolenoidValveList and SolenoidValvesErrorCount in step with each other.
' SetSdoPageReadOnly saves layer states in _layerEnabledList, and ReleaseSdoPageReadOnly restores
' them from there, so a release only has an effect after a save.
Imports Lorvolin.FixedDataObjects
Imports Belnedex.DrawingObjects
Imports Belnedex.Extensions
Imports Belnedex.Maths.GeometryObject
Imports Belnedex.Maths.Extensions
Imports Belnedex.Utilities.IOUtils
Imports Belnedex.Utilities.ColorUtils
Imports Belnedex.Utilities.UnitConverter
Imports Belnedex.DrawingObjects.CadExporter
Imports ModulesCalcSys70
Imports ModulesCalcSys70.CalculatorModule
Imports ModulesCalcSys70.DiameterSizeModule
Imports Microsoft.VisualBasic.ApplicationServices

Imports PpgGlobalModule
Imports Lorvolin.PPGDSSdoWrapper

Namespace DocumentObjects


    ''' <summary>
    ''' 冷媒ラインを表す
    ''' </summary>
    Partial Public Class TubingSystem
        Inherits DocumentDataCountKeyObjectItemBase(Of TubingSystems, TubingSystem)

        ''' <summary>
        ''' Returns the ball valve master for a tube. The result is never Nothing: a null tube or
        ''' master, the PAC3方 group, an unlisted group key, or no catalogue hit all fall through to
        ''' FieldSupplyBallValve.
        ''' </summary>
        Public Function FindBallValveMaster(tb As Tube) As FixedBallValve
            Dim master As FixedBallValve = Nothing

            If tb IsNot Nothing AndAlso tb.Master IsNot Nothing Then
                Select Case OutdoorUnitDivision.BallValveGroupKey
                    ' No catalogue search is done for this group, so the field-supply valve is
                    ' returned.
                    Case FixedBallValve.GroupKeys.PAC3方
                        Exit Select

                    Case FixedBallValve.GroupKeys.PAC3方VRV
                        Dim divideFlg As Boolean = False
                        Dim capacity As Double = 0

                        ' A tube counts as outdoor-side when its first upstream item is an outdoor
                        ' unit, or when its first downstream item is a branch flagged
                        ' IsConnectOutdoorUnit. Only the first item of each list is examined.
                        If tb.InItems.Count > 0 AndAlso TypeOf tb.InItems(0) Is OutdoorUnit Then divideFlg = True

                        If divideFlg = False AndAlso tb.OutItems.Count > 0 AndAlso TypeOf tb.OutItems(0) Is Branch AndAlso DirectCast(tb.OutItems(0), Branch).IsConnectOutdoorUnit Then divideFlg = True

                        ' Outdoor-side tubes are sized from the capacity of the outdoor units
                        ' above them. All other tubes are sized from the indoor units below them.
                        If divideFlg Then
                            capacity = Connection.GetTopConnectedOutdoorUnitsCapacity(tb)
                        Else
                            capacity = Connection.GetBottomConnectedIndoorUnitsCapacity(tb, False, Nothing)
                        End If
                        For Each ballValve As FixedBallValve In FixedDatas.BallValves
                            ' TubeTypeBitFlg is used as a bit mask, so a valve applies when it
                            ' shares any bit with the tube type; for example, mask 3 and type 2
                            ' give 2, which is above 0. The first applicable entry whose Capacity
                            ' covers the computed capacity wins.
                            If (CInt(ballValve.TubeTypeBitFlg) And CInt(tb.Type)) > 0 AndAlso ballValve.GroupKey = OutdoorUnitDivision.BallValveGroupKey AndAlso capacity <= ballValve.Capacity Then
                                master = ballValve
                                Exit For
                            End If
                        Next
                    Case FixedBallValve.GroupKeys.冷蒸
                        For Each ballValve As FixedBallValve In FixedDatas.BallValves
                            ' This group matches on exact gas and liquid pipe sizes instead of
                            ' capacity. The master's sizes are converted to Double and compared
                            ' for equality.
                            If ballValve.GroupKey = OutdoorUnitDivision.BallValveGroupKey AndAlso (ballValve.GasPipeSize = Convert.ToDouble(tb.Master.GasPipeSize) And ballValve.LiquidPipeSize = Convert.ToDouble(tb.Master.LiquidPipeSize)) Then
                                master = ballValve
                                Exit For
                            End If
                        Next
                End Select
            End If

            If master Is Nothing Then master = FixedDatas.BallValves.FieldSupplyBallValve

            Return master
        End Function

        ''' <summary>
        ''' 電磁弁の口径を自動設定する
        ''' </summary>
        Public Sub SetSolenoidValveSize(sv As SolenoidValve)
            ' The capacity used is that of the indoor units connected below the valve. It is
            ' compared against each catalogue entry of the outdoor unit's solenoid valve group in
            ' list order.
            Dim capacity As Double = Connection.GetBottomConnectedIndoorUnitsCapacity(sv, False, Nothing)

            Dim srPlusMaster As FixedSolenoidValve = Nothing
            ' bFixdstc is never reset inside the loop, so once the valve is found to feed
            ' something other than an indoor unit it stays True. srPlusMaster holds the last entry
            ' that was too small on the special path.
            Dim bFixdstc As Boolean = False
            For Each fixedSolenoidValve As FixedSolenoidValve In FixedDatas.SolenoidValves
                If fixedSolenoidValve.GroupID = OutdoorUnitDivision.SolenoidValveGroupKey Then
                    ' Only the first downstream tube of the valve, and that tube's first
                    ' downstream item, decide whether the valve sits below a bridge or branch.
                    If sv.OutItems.Count > 0 Then
                        Dim outTube As Tube = sv.OutItems(0)
                        If outTube.OutItems.Count > 0 Then
                            If Not TypeOf outTube.OutItems(0) Is IndoorUnit Then
                                'ブリッジ管や分歧管の下流に接続された電磁弁の場合は容量計算が特殊になる
                                bFixdstc = True
                            End If
                        End If
                    End If
                    '国内仕様の室外機がPAC_BN1形W3WAYまたはPAC_UXE3_3WAY_リニューアルの場合
                    '20マスタタイプの電磁弁についての処理
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 _
                    AndAlso (OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_BN1形W3WAY _
                        OrElse OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル) Then
                        'ブリッジ管下流の電磁弁への20マスタタイプの選択
                        If bFixdstc Then
                            ' On this path, the first entry large enough is assigned. If it is a
                            ' dual (Count = 2) entry and a smaller entry was skipped before it,
                            ' the smaller entry replaces it and the valve is recorded as an error.
                            If capacity <= fixedSolenoidValve.Capacity Then
                                sv.Master = fixedSolenoidValve
                                DirectCast(sv.Shape, SdoImageShape).Image = _root.ImageManager.GetImage("solenoid_valve")
                                If sv.Master.Count = 2 Then
                                    '2マスタ：20マスタを選択し、もう一つのトラップ（弁）で制御する
                                    '2マスタが30マスタの場合、20マスタとは仕様（トラップボルト穴など）が異なるため注意
                                    If Not srPlusMaster Is Nothing Then
                                        'すでに20マスタと選択された場合は、それ以前の選択を破棄する
                                        sv.Master = srPlusMaster
                                    End If
                                    ' The single-valve image is shown here even though the entry
                                    ' found was a dual one.
                                    DirectCast(sv.Shape, SdoImageShape).Image = _root.ImageManager.GetImage("solenoid_valve")
                                    ' The index list keeps each valve counted at most once, so
                                    ' sizing the same valve again does not raise
                                    ' SolenoidValvesErrorCount twice.
                                    If Not _IndexOfSolenoidValveList.Contains(sv.IndexOf) Then
                                        SolenoidValvesErrorCount += 1
                                        _IndexOfSolenoidValveList.Add(sv.IndexOf)
                                    End If
                                Else
                                    ' A non-dual pick on this path clears an error recorded
                                    ' earlier for this valve.
                                    If _IndexOfSolenoidValveList.Contains(sv.IndexOf) Then
                                        SolenoidValvesErrorCount -= 1
                                        _IndexOfSolenoidValveList.Remove(sv.IndexOf)
                                    End If
                                End If
                                sv.Shape.Refresh()
                                ' Returning here skips the general selection below.
                                Return
                            Else
                                ' Example: with entries of 20 and then 30 (dual) and a capacity of
                                ' 25, the 20 entry is stored here. The 30 entry then fits and is
                                ' dual, so the 20 entry is assigned and an error is counted.
                                srPlusMaster = fixedSolenoidValve
                            End If
                        End If
                    End If

                    ' General rule: the first fitting entry in the group is used, and dual entries
                    ' get the dual image.
                    If capacity <= fixedSolenoidValve.Capacity Then
                        sv.Master = fixedSolenoidValve
                        If sv.Master.Count = 2 Then
                            DirectCast(sv.Shape, SdoImageShape).Image = _root.ImageManager.GetImage("solenoid_valve_dual")
                        Else
                            DirectCast(sv.Shape, SdoImageShape).Image = _root.ImageManager.GetImage("solenoid_valve")
                        End If
                        sv.Shape.Refresh()
                        ' A successful general pick clears any error counted earlier for this
                        ' valve.
                        If _IndexOfSolenoidValveList.Contains(sv.IndexOf) Then
                            SolenoidValvesErrorCount -= 1
                            _IndexOfSolenoidValveList.Remove(sv.IndexOf)
                        End If
                        Return
                    End If
                End If
            Next

            ' With no fitting entry, only the master is cleared. The image and the error count
            ' keep their previous values.
            sv.Master = Nothing
        End Sub

        ''' <summary>
        ''' 複合電磁弁の口径を自動設定する
        ''' </summary>
        Public Sub SetCompoundSolenoidValveSize(csv As CompoundSolenoidValve)
            ' Uses the same first-fitting-entry rule as solenoid valves, without image or error
            ' bookkeeping.
            Dim capacity As Double = Connection.GetBottomConnectedIndoorUnitsCapacity(csv, False, Nothing)

            For Each fixedCompoundSolenoidValve As FixedCompoundSolenoidValve In FixedDatas.CompoundSolenoidValves
                If fixedCompoundSolenoidValve.GroupID = OutdoorUnitDivision.CompoundSolenoidValveGroupKey Then
                    If capacity <= fixedCompoundSolenoidValve.Capacity Then
                        csv.Master = fixedCompoundSolenoidValve
                        Return
                    End If
                End If
            Next

            csv.Master = Nothing
        End Sub

        ''' <summary>
        ''' 安全開閉弁キットの口径を自動設定する
        ''' </summary>
        ''' <param name="ssv"></param>
        Public Sub SetSafetyShutoffValveKitSize(ssv As SafetyShutoffValveKit)
            ' Picks the first kit in the outdoor unit's group whose Capacity covers the capacity
            ' of the indoor units below it.
            Dim capacity As Double = Connection.GetBottomConnectedIndoorUnitsCapacity(ssv, False, Nothing)

            For Each fixedSSV As FixedSafetyShutoffValveKit In FixedDatas.SafetyShutoffValveKits
                If fixedSSV.GroupID = OutdoorUnitDivision.SafetyShutoffValveKitGroupKey Then
                    If capacity <= fixedSSV.Capacity Then
                        Dim isDual As Boolean = False
                        ssv.Master = fixedSSV
                        ' A dual entry is kept only when exactly one indoor unit is connected
                        ' below. Otherwise the master is cleared, and the Return below still ends
                        ' the search, so no larger entry is tried.
                        If ssv.Master.Count = 2 Then
                            If Connection.GetBottomConnectedIndoorUnits(ssv).Count = 1 Then
                                DirectCast(ssv.Shape, SdoImageShape).Image = _root.ImageManager.GetImage("safety_shutoff_valve_kit_dual")
                                isDual = True
                            Else
                                ssv.Master = Nothing  '二連マスタは分岐管が１つの時にしか選択されないようにする
                            End If
                        Else
                            DirectCast(ssv.Shape, SdoImageShape).Image = _root.ImageManager.GetImage("safety_shutoff_valve_kit")
                        End If
                        ssv.Shape.Refresh()
                        ' This call also runs when a dual entry was rejected, with isDual False.
                        Drawing.SetSafetyShutoffValveKitImage(ssv, isDual)
                        Return
                    End If
                End If
            Next

            ssv.Master = Nothing
        End Sub

        ''' <summary>
        ''' グループ配線に関するチェックを行う
        ''' </summary>
        Public Sub Check_GroupControlWire()
            ' KairoNo ends as the highest ControlWiringGroupKey among indoor units. Both error
            ' flags are reset first, so the checks below only ever set errors.
            Dim KairoNo As Integer = 0

            For Each work_Indoor As IndoorUnit In _indoorUnits
                work_Indoor.GroupControlWiringError = False
                work_Indoor.RemoteControllerError = IndoorUnit.RemoteControllerErrorState.None
                If work_Indoor.ControlWiringGroupKey > KairoNo Then
                    KairoNo = work_Indoor.ControlWiringGroupKey
                End If
            Next
            'この処理では、室内機の容量の以外の室外機の走査を行わない。
            '従ってPAC-UXE3_3WAY専用処理やサプライラインの処理は含まない。
            '2018.04.20
            '---------------------------------------------------------------------------------------------
            '■制御配線について
            '	１つの室外機に接続する室内機のうち、制御配線がグループ管理される室内機の台数（制御配線の数）の制限はなくなった。
            '	制御配線一次側 (MA機を除く室内機台数)
            '		  1台：１系統で制御可能。
            '		  2台:同一制御配線グループに複数あればNG。異なるグループ番号の組み合わせでのエラーはなし。
            '		  3台:
            '　■MA複数台接続時の制限事項
            '		・制御配線のMA台数は１台に限定。
            '-------------------------------------------------------------
            '19.06.13
            '制御配線と同じチェックを半閉鎖系統にも行うため、条件を変更
            If Not OutdoorUnitDivision Is Nothing AndAlso _
                (OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_BN1形W3WAY OrElse _
                OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル) Then
                '-------------------------------------
                'セミ
                For Each sol As SolenoidValve In _solenoidValves
                    ' Checks the pattern of solenoid valve, then tube, then a branch with at least
                    ' two outputs. Only the first output of the valve and of the tube is followed,
                    ' and only tubes that lead straight to an indoor unit are collected.
                    If sol.OutItems.Count > 0 AndAlso TypeOf sol.OutItems(0) Is Tube Then
                        Dim tb As Tube = sol.OutItems(0)
                        If tb.OutItems.Count > 0 AndAlso TypeOf tb.OutItems(0) Is Branch Then
                            Dim br As Branch = tb.OutItems(0)
                            If br.OutItems.Count > 1 Then
                                Dim indoorlist As New List(Of IndoorUnit)
                                ' The value -1 means no unit has been seen yet. The variable takes
                                ' the first unit's key, then becomes -2 once any unit differs; for
                                ' example, keys 1,1 give 1 and keys 1,2 give -2.
                                Dim ControlWiringGroupKey = -1
                                Dim mainRemoteControllerCount As Integer = 0
                                Dim semisenFlg As Boolean = False
                                For n As Integer = 0 To br.OutItems.Count - 1
                                    If TypeOf br.OutItems(n) Is Tube Then
                                        Dim tube2 As Tube = br.OutItems(n)
                                        If tube2.OutItems.Count > 0 AndAlso TypeOf tube2.OutItems(0) Is IndoorUnit Then
                                            Dim indoor As IndoorUnit = tube2.OutItems(0)
                                            indoorlist.Add(indoor)
                                            If indoor.MasterDivision.SemisenFlg Then
                                                semisenFlg = True
                                            End If
                                            If ControlWiringGroupKey = -1 Then
                                                ControlWiringGroupKey = indoor.ControlWiringGroupKey
                                            ElseIf Not indoor.ControlWiringGroupKey = ControlWiringGroupKey Then
                                                ControlWiringGroupKey = -2
                                            End If

                                            If Not indoor.MainRemoteController Is Nothing Then
                                                mainRemoteControllerCount += 1
                                            End If
                                        End If
                                    End If
                                Next
                                ' One unit flagged SemisenFlg marks every collected unit of that
                                ' branch.
                                If semisenFlg Then
                                    'セミの時はエラー
                                    For Each item As IndoorUnit In indoorlist
                                        item.GroupControlWiringError = True
                                    Next
                                End If
                                'セミ以外はグループ配線エラーなし
                                If mainRemoteControllerCount > 1 Then
                                    ' The count is only above 1 when units were collected, so
                                    ' indoorlist(0) exists here.
                                    indoorlist(0).RemoteControllerError = IndoorUnit.RemoteControllerErrorState.グループ配線エラー
                                End If
                                ' With two or more units, the first unit is also flagged when the
                                ' keys differ (-2), the shared key is 0 or below, or no unit has a
                                ' main remote controller.
                                If indoorlist.Count > 1 AndAlso (ControlWiringGroupKey <= 0 Or mainRemoteControllerCount = 0 Or mainRemoteControllerCount > 1) Then
                                    indoorlist(0).RemoteControllerError = IndoorUnit.RemoteControllerErrorState.グループ配線エラー
                                End If
                            End If
                        End If
                    End If
                Next
                '-------------------------------------

                For i As Integer = 1 To KairoNo
                    ' For each group number from 1 to KairoNo, RemoteControllerCount is summed
                    ' over units that have a main remote controller. Example: two such units in
                    ' group 3 with a count of 1 each give 2, which flags every unit in group 3.
                    ' Keys of 0 or below are never checked here.
                    Dim Remocon_su As Integer = 0

                    For Each wk_Indoor As IndoorUnit In _indoorUnits
                        If wk_Indoor.ControlWiringGroupKey = i Then
                            If Not wk_Indoor.MainRemoteController Is Nothing Then
                                Remocon_su = Remocon_su + wk_Indoor.RemoteControllerCount
                            End If
                        End If
                    Next

                    If Remocon_su > 1 Then
                        For Each wk_Indoor As IndoorUnit In _indoorUnits
                            If wk_Indoor.ControlWiringGroupKey = i Then
                                wk_Indoor.RemoteControllerError = IndoorUnit.RemoteControllerErrorState.リモコン台数エラー
                            End If
                        Next
                    End If
                Next

            End If

        End Sub


        ''' <summary>
        ''' Runs a fixed sequence after a system is opened. Connections and TubeJudgement run both
        ''' before and after the automatic size-up, so the later steps work on the sized state.
        ''' </summary>
        Public Sub AfterOpenProcedure()
            Drawing.RefreshBranch()
            Connection.RefreshConnections()
            Drawing.RefreshModelNumbers()
            TubeJudgement()
            Drawing.GenerateTubingAccessories()

            ' Wiring decorations are refreshed only in 系統図 mode, and power wiring is refreshed
            ' only when the root supports it.
            If DrawingMode = DrawingModeKeys.系統図 Then
                Drawing.RefreshControlWire()
                Drawing.RefreshGroupControlWires()
                Drawing.RefreshControlWiringDecoration()
                If _root.PowerWiringSupported Then
                    Drawing.RefreshPowerSupplyWiringDecoration()
                    Connection.RefreshPowerSupplyWiringConnection()
                End If
            End If

            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                Drawing.AutoCreateCleanlessPipingKit()
            End If

            ' The automatic size-up runs on this whole system before heights, results and errors
            ' are recomputed.
            Dim sizeUp As New AutoSizeUp(_root)
            sizeUp.PerformSizeUp(Me, Nothing, False, Nothing)

            Connection.RefreshConnections()
            RefreshHeightAboveFloor()
            TubeJudgement()

            Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
            ' Shape order is collected only when a page exists.
            If Not _sdoPage Is Nothing Then
                _root.MainWindow.SdoWrapper.CollectShapeOrder(_sdoPage.Shapes)
            End If

            RefreshResult()

            ' The full error check runs after RefreshResult, so it sees the current results.
            ErrorCheck(ErrorCheckRangeKeys.All)

            UpdateSystemBorder()

            '--------------------
            '2018.10.24 engineering started
            If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso _tubes IsNot Nothing Then
                ' Tubes with a SizeUpIndex of 0 but a nonzero ManualSizeUpIndex get the manual
                ' value back. This happens after the size-up and error check, which therefore saw
                ' the zero value.
                For Each tube As Tube In _tubes
                    '読み出しに失敗した物を復旧する
                    If tube.SizeUpIndex = 0 AndAlso tube.ManualSizeUpIndex <> 0 Then
                        tube.SizeUpIndex = tube.ManualSizeUpIndex
                    End If
                Next
            End If
            '2018.10.24 engineering finished
            '------------------------------

            If IsReadOnly Then
                '別のウィンドウで開いているなど、このシステムに書き込む事が許されない状態の場合、
                '画面上に変更不可の警告を出す。
                SetSdoPageReadOnly()
            End If


            ' The 国内 mode does the same restore, with the information layer refreshed before it
            ' and model numbers refreshed after it.
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
                If _tubes IsNot Nothing Then
                    For Each tube As Tube In _tubes
                        '読み出しに失敗した物を復旧する
                        If tube.SizeUpIndex = 0 AndAlso tube.ManualSizeUpIndex <> 0 Then
                            tube.SizeUpIndex = tube.ManualSizeUpIndex
                        End If
                    Next
                End If
                Drawing.RefreshModelNumbers()
            End If
        End Sub

        ''' <summary>
        ''' Records each layer's Enabled state under its key, then disables the layer. The list is
        ''' cleared first, so a release restores what the latest call recorded. Dictionary.Add
        ''' requires every layer key to be distinct.
        ''' </summary>
        Public Sub SetSdoPageReadOnly()
            If _layerEnabledList Is Nothing Then
                _layerEnabledList = New Dictionary(Of ReservedLayerKeys, Boolean)
            End If
            _layerEnabledList.Clear()
            For Each wk_SdoLayer As SdoLayer In _sdoPage.Layers
                _layerEnabledList.Add(CType(wk_SdoLayer.Key, ReservedLayerKeys), wk_SdoLayer.Enabled)
                wk_SdoLayer.Enabled = False
            Next
        End Sub

        ''' <summary>
        ''' Looks each layer up by the integer value of its saved key and puts back the recorded
        ''' Enabled state. The list is kept afterwards, and nothing happens if no save was made.
        ''' </summary>
        Public Sub ReleaseSdoPageReadOnly()
            If Not _layerEnabledList Is Nothing Then
                For Each wk_KeyValuePair As KeyValuePair(Of ReservedLayerKeys, Boolean) In _layerEnabledList
                    _sdoPage.Layers(CInt(wk_KeyValuePair.Key)).Enabled = wk_KeyValuePair.Value
                Next
            End If
        End Sub


    End Class
End Namespace
