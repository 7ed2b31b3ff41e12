' Recomputes the model masters of a tubing system's tubes, valves, fittings and branches, and
' refreshes the images drawn for reducers and branches. RefreshModelNumbers runs the steps in a
' fixed order. First it sizes the tubes and keeps branch tubes no larger than the main tube. Then
' come valve lookups, the four-indoor-unit ice storage rule, copying sizes across reducers, and
' valve, kit and triple-branch sizing. It ends with header joints and capacity-based branch
' sizing. Later steps read masters written by earlier ones, so reordering them changes the result.
Imports Lorvolin.DocumentObjects

Partial Public Class TubingSystemDrawing_JP
    Inherits DocumentObjects.TubingSystemDrawing


    Public Sub New(ts As DocumentObjects.TubingSystem)
        MyBase.New(ts)
    End Sub


    ''' <summary>
    ''' Refresh model numbers.
    ''' </summary>
    Public Overrides Sub RefreshModelNumbers()

        Dim sdo As PPGDSSdoWrapper = _root.MainWindow.SdoWrapper
        Dim spa As New PpgGlobalModule.SdoPointAndCountArray

        ' Accumulates the cooling capacity of every outdoor unit, not indoor units. Its only use
        ' is as the upper limit for downstream branch capacity in the branch loop. Example:
        ' outdoor units of 28.0 and 22.4 give 50.4.
        Dim indoorUnitTotalCapacity As Double = 0.0

        'If there is no outdoor unit, function exit.
        If _tubingSystem.OutdoorUnits.Count = 0 Then Exit Sub

        For Each outdoorUnit As DocumentObjects.OutdoorUnit In _tubingSystem.OutdoorUnits

            indoorUnitTotalCapacity += outdoorUnit.GetCapacity(PpgGlobalModule.CoolHeatKeys.冷房)

        Next

        '暫定処置系統全体のサイズをセットする。
        If _tubingSystem.MainTube IsNot Nothing Then SetTubeSize(_tubingSystem.MainTube)

        '本来はJOBとLIBの設定を受けて設定したいが、現状HXとMR以外のチューブの管径が変化しないため以下は機能していない
        For Each tube As DocumentObjects.Tube In _tubingSystem.Tubes
            ' Tubes whose first inlet is a reducer are skipped entirely here: no sizing, no clamp
            ' and no valve lookup. Their base master is copied later from the tube that feeds the
            ' reducer.
            If tube.InItems.Count > 0 AndAlso TypeOf tube.InItems(0) Is DocumentObjects.Reducer Then
                '何もしない
            Else
                ' The main tube was already sized before this loop, so it is not sized twice here,
                ' but it still goes through the clamp and valve steps below.
                If Not tube.Equals(_tubingSystem.MainTube) Then SetTubeSize(tube)
                ' tmpFlg decides whether this tube is clamped to the main tube's size. It stays
                ' True outside multi-outdoor mode, when no outdoor unit division is set, and for
                ' the groups in the first, second and fourth Case. The third Case and every
                ' unlisted group turn it off.
                Dim tmpFlg As Boolean = True
                If _tubingSystem.OperationMode = PpgGlobalModule.OperationModeKeys.MultiOutdoor Then
                    If _tubingSystem.OutdoorUnitDivision IsNot Nothing Then
                        Select Case _tubingSystem.OutdoorUnitDivision.GroupKey
                            Case PpgGlobalModule.OutdoorUnitGroupKeys.MultiV615 _
                            , PpgGlobalModule.OutdoorUnitGroupKeys.MultiV_Series_PQRY_P800_1050_1250_1350 _
                            , PpgGlobalModule.OutdoorUnitGroupKeys.MultiV_Series_PQRY_P400_700_750 _
                            , PpgGlobalModule.OutdoorUnitGroupKeys.MultiV_Series_PURY_P1350_P2700 _
                            , PpgGlobalModule.OutdoorUnitGroupKeys.MultiV_Series_PURY_P200_900
                                '・末端室内機の流量が基準流量＋30%以下の場合：「OfsMainTubeSizeUpTable」
                                '・末端室内機の流量が基準流量＋30%を超過する場合：「MainTubeSizeUpTable」
                                'のベース品番が自動選定※
                            Case PpgGlobalModule.OutdoorUnitGroupKeys.MultiV_GHP
                            Case PpgGlobalModule.OutdoorUnitGroupKeys.MSX _
                            , PpgGlobalModule.OutdoorUnitGroupKeys.MSXP _
                            , PpgGlobalModule.OutdoorUnitGroupKeys.MMY _
                            , PpgGlobalModule.OutdoorUnitGroupKeys.MMY_MAP0_0018 _
                            , PpgGlobalModule.OutdoorUnitGroupKeys.MMY_MAP0_HP615 _
                            , PpgGlobalModule.OutdoorUnitGroupKeys.MMY_MAP0_YB _
                            , PpgGlobalModule.OutdoorUnitGroupKeys.MITS_HP_EU _
                            , PpgGlobalModule.OutdoorUnitGroupKeys.MELCO_BLOK_IT _
                            , PpgGlobalModule.OutdoorUnitGroupKeys.MITS_CellarSeries _
                            , PpgGlobalModule.OutdoorUnitGroupKeys.PS _
                            , PpgGlobalModule.OutdoorUnitGroupKeys.P_Package_MMY _
                            , PpgGlobalModule.OutdoorUnitGroupKeys.PM
                                tmpFlg = False
                            Case PpgGlobalModule.OutdoorUnitGroupKeys.SENSYS_MINI_INV _
                            , PpgGlobalModule.OutdoorUnitGroupKeys.ECO_MINI_INV _
                            , PpgGlobalModule.OutdoorUnitGroupKeys.PF1_Series_4_8 _
                            , PpgGlobalModule.OutdoorUnitGroupKeys.PF1_Series_12_14 _
                            , PpgGlobalModule.OutdoorUnitGroupKeys.VRF_Mini_INV
                            Case Else
                                tmpFlg = False
                        End Select
                    End If
                End If

                If tmpFlg Then
                    ' Only tubes not attached to an outdoor unit are clamped, and only when both
                    ' the tube and the main tube carry a master.
                    If Not tube.IsConnectOutdoorUnit AndAlso tube.Master IsNot Nothing And _tubingSystem.MainTube IsNot Nothing AndAlso _tubingSystem.MainTube.Master IsNot Nothing Then
                        If tube.Type = PpgGlobalModule.TubeTypes._2Way Then
                            ' If either the gas or the liquid size is larger than the main tube's,
                            ' the whole base master is replaced, so both sizes change together.
                            ' Example: tube gas 22.22 against main 19.05 with equal liquid sizes
                            ' still takes the main tube's master.
                            If tube.BaseMaster.GasPipeSize > _tubingSystem.MainTube.BaseMaster.GasPipeSize Or tube.BaseMaster.LiquidPipeSize > _tubingSystem.MainTube.BaseMaster.LiquidPipeSize Then
                                tube.BaseMaster = _tubingSystem.MainTube.BaseMaster
                            End If
                        ElseIf tube.Type = PpgGlobalModule.TubeTypes._3Way Then
                            ' Three-way tubes also compare the discharge size; any one of the
                            ' three being larger triggers the same replacement.
                            If tube.BaseMaster.GasPipeSize > _tubingSystem.MainTube.BaseMaster.GasPipeSize Or tube.BaseMaster.LiquidPipeSize > _tubingSystem.MainTube.BaseMaster.LiquidPipeSize Or tube.BaseMaster.DischargePipeSize > _tubingSystem.MainTube.BaseMaster.DischargePipeSize Then
                                tube.BaseMaster = _tubingSystem.MainTube.BaseMaster
                            End If
                        End If
                    End If
                End If

                'Set the size of the Ball valve of Tube.
                If tube.BallValveConnected Then
                    ' This lookup and the two below run after the tube's size has been set and
                    ' clamped, so each is given the tube as it stands at the end of this pass.
                    tube.BallValveMaster = _tubingSystem.FindBallValveMaster(tube)
                End If

                'Set the size of the RAP valve of Tube.
                If tube.RAPValveConnected Then
                    tube.RAPValveMaster = _tubingSystem.FindRAPValveMaster(tube)
                End If

                'Set the size of the EEE valve of Tube.
                If tube.EEEValveConnected Then
                    tube.EEEValveMaster = _tubingSystem.FindEEEValveMaster(tube)
                End If
            End If

        Next

        'for multi_V_IV
        If _tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso _tubingSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.MultiVIV_Series Then
            ' Applies only to the MultiVIV_Series group with exactly four indoor units; any other
            ' count leaves tube sizes as set above.
            If _tubingSystem.IndoorUnits.Count = 4 Then
                '氷蓄熱システムの1室内機分岐チューブを見つる
                Dim _tubeIce As FixedDataObjects.FixedTube = Nothing
                ' Takes the master of the first tube of type 分岐菅 leaving an ice thermal storage
                ' unit. If no unit has one, _tubeIce stays Nothing and the step below is skipped.
                For Each iceUnit As DocumentObjects.IceThermalStorageUnit In _tubingSystem.IceThermalStorageUnits
                    If iceUnit.OutItems.Count > 0 _
                    AndAlso GetObjectType(iceUnit.OutItems(0)) = PpgGlobalModule.ObjectTypeKeys.分岐菅 Then
                        _tubeIce = CType(iceUnit.OutItems(0), DocumentObjects.Tube).Master
                        Exit For
                    End If
                Next
                If _tubeIce IsNot Nothing Then
                    '１室内機専用のチューブのサイズを1室内機分岐のサイズをセット
                    For Each tube As DocumentObjects.Tube In _tubingSystem.Tubes
                        ' Matches only tubes with a reducer at both their first inlet and first
                        ' outlet.
                        If tube.InItems.Count > 0 _
                        AndAlso GetObjectType(tube.InItems(0)) = PpgGlobalModule.ObjectTypeKeys.レデューサー _
                        AndAlso tube.OutItems.Count > 0 _
                        AndAlso GetObjectType(tube.OutItems(0)) = PpgGlobalModule.ObjectTypeKeys.レデューサー _
                        Then
                            ' The replacement is looked up by the ice branch tube's gas and liquid
                            ' sizes, with a discharge size of 0.0.
                            tube.BaseMaster = FixedDataObjects.FixedDatas.Tubes.Find(_tubeIce.GasPipeSize, _tubeIce.LiquidPipeSize, 0.0)
                        End If
                    Next

                End If

            End If
        End If

        'Reducerの大きさ
        If _tubingSystem.Reducers.Count > 0 Then
            ' Each tube fed by a reducer copies the base master of the tube feeding that reducer.
            ' The copy is the upstream value at that moment of the loop. Because this runs after
            ' the ice storage step, a reducer-bounded tube set there is overwritten here whenever
            ' its upstream reducer is fed by a tube.
            For Each Tube1 As DocumentObjects.Tube In _tubingSystem.Tubes
                '配管が存在する場合で、配管の上流にReducerが存在する場合
                If IsNothing(Tube1) = False Then
                    If Tube1.InItems.Count > 0 Then
                        If TypeOf (Tube1.InItems.Item(0)) Is DocumentObjects.Reducer Then
                            Dim red As DocumentObjects.Reducer = Tube1.InItems.Item(0)
                            If red.InItems.Count > 0 Then
                                '上流にRecducerがある場合
                                If TypeOf (red.InItems.Item(0)) Is DocumentObjects.Tube Then
                                    Dim red1 As DocumentObjects.Tube = red.InItems.Item(0)
                                    Tube1.BaseMaster = red1.BaseMaster
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End If

        '再計算実行時に電磁弁種類自動選定
        'Set the Solenoid Type of SolenoidValve.
        For Each solenoidValve As DocumentObjects.SolenoidValve In _tubingSystem.SolenoidValves
            ' Each solenoid valve, compound solenoid valve and shutoff kit is sized by the tubing
            ' system only after this pass's tube masters are settled.
            _tubingSystem.SetSolenoidValveSize(solenoidValve)
        Next

        'Set the Solenoid Type of CompoundSolenoidValve.
        For Each compoundSolenoidValve As DocumentObjects.CompoundSolenoidValve In _tubingSystem.CompoundSolenoidValves
            _tubingSystem.SetCompoundSolenoidValveSize(compoundSolenoidValve)
        Next

        'Set the Solenoid Type of SafetyShutoffValveKit.
        For Each safetyShutoffValveKit As DocumentObjects.SafetyShutoffValveKit In _tubingSystem.SafetyShutoffValveKits
            _tubingSystem.SetSafetyShutoffValveKitSize(safetyShutoffValveKit)
        Next

        'Set the model number of TripleBranch.
        Dim triple As FixedDataObjects.FixedBranch = Nothing
        ' The triple master is searched once and reused for every triple branch. It is the first
        ' fixed branch whose group key equals the division's branch group key and that is triple.
        ' When no match exists or no division is set, each triple branch gets Nothing and the
        ' search repeats for the next one.
        For Each tripleBranch As DocumentObjects.TripleBranch In _tubingSystem.TripleBranches
            If triple Is Nothing Then
                For Each fixedBranch In FixedDataObjects.FixedDatas.Branches
                    If _tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso fixedBranch.GroupKey = _tubingSystem.OutdoorUnitDivision.BranchGroupKey AndAlso fixedBranch.IsTriple Then
                        triple = fixedBranch
                        Exit For
                    End If
                Next
            End If
            tripleBranch.Master = triple
        Next


        'Set the Shape of Reducer.
        For Each reducer As DocumentObjects.Reducer In _tubingSystem.Reducers
            ' Picks the reducer image from the direction of the tube feeding it. The image is
            ' decided by where that tube's next vertex lies relative to the vertex at the
            ' reducer's pin.
            Dim sdoImageShape As Belnedex.DrawingObjects.SdoImageShape = CType(reducer.Shape, Belnedex.DrawingObjects.SdoImageShape)
            If reducer.InItems.Count > 0 AndAlso TypeOf (reducer.InItems(0)) Is DocumentObjects.Tube Then
                Dim sdoPoint As New Belnedex.DrawingObjects.SdoPoint
                Dim sdoPoint1 As New Belnedex.DrawingObjects.SdoPoint
                Dim Tube1 As DocumentObjects.Tube = CType(reducer.InItems(0), DocumentObjects.Tube)
                ' Takes the tube end touching the reducer's pin. If the first vertex matches, the
                ' first two vertexes are used; otherwise the last two are. The tube needs at least
                ' two vertexes.
                If Tube1.Shape.Vertexes.Item(0).Identical(reducer.Shape.Pin) = True Then
                    sdoPoint = Tube1.Shape.Vertexes.Item(0)
                    sdoPoint1 = Tube1.Shape.Vertexes.Item(1)
                Else
                    sdoPoint = Tube1.Shape.Vertexes.Item(Tube1.Shape.Vertexes.Count - 1)
                    sdoPoint1 = Tube1.Shape.Vertexes.Item(Tube1.Shape.Vertexes.Count - 2)
                End If

                ' Example: with the pin-end point at (100,50), a neighbour at (100,80) gives same
                ' X and larger Y, so "reducer_top". A neighbour at (140,50) gives "reducer_right",
                ' and one at (60,50) gives "reducer_left".
                If sdoPoint.X = sdoPoint1.X Then
                    If sdoPoint1.Y > sdoPoint.Y Then
                        sdoImageShape.Image = _root.ImageManager.GetImage("reducer_top")
                    Else
                        sdoImageShape.Image = _root.ImageManager.GetImage("reducer_bottom")
                    End If
                ElseIf sdoPoint1.X > sdoPoint.X Then
                    sdoImageShape.Image = _root.ImageManager.GetImage("reducer_right")
                Else
                    sdoImageShape.Image = _root.ImageManager.GetImage("reducer_left")
                End If
            Else
                ' A reducer without a tube as its first inlet falls back to the "reducer_top"
                ' image.
                sdoImageShape.Image = _root.ImageManager.GetImage("reducer_top")
            End If
            sdoImageShape.Refresh()
        Next

        'ヘッダーヘッダージョイントのサイズをセットする。
        For Each _ji As DocumentObjects.HeaderJoint In _tubingSystem.HeaderJoints
            ' Each header joint's master is replaced by the result of SetHeaderSize, run after all
            ' tube sizes are final.
            _ji.Master = SetHeaderSize(_ji)
        Next

        'Set the Shape of the Branch.
        For Each Branch1 As DocumentObjects.Branch In _tubingSystem.Branches

            Dim totalCapacity As Double = 0.0
            ' flg chooses how branch capacity is measured. When True, the capacity comes from the
            ' outdoor side above the branch; when False, it is the indoor capacity below the
            ' branch.
            Dim flg As Boolean = False
            Select Case _root.ApplicationMode
                ' In this mode, flg needs more than one outdoor unit and an outdoor-connected
                ' branch. The branch must also be fed by a tube that is itself fed by an outdoor
                ' unit or by another outdoor-connected branch.
                Case Root.ApplicationModeKeys.国内
                    If _tubingSystem.OutdoorUnits.Count > 1 _
                        AndAlso Branch1.IsConnectOutdoorUnit _
                        AndAlso Branch1.InItems.Count > 0 _
                        AndAlso TypeOf Branch1.InItems.Item(0) Is DocumentObjects.Tube Then
                        Dim tube As DocumentObjects.Tube = CType(Branch1.InItems.Item(0), DocumentObjects.Tube)
                        If tube.InItems.Count > 0 Then
                            If TypeOf tube.InItems.Item(0) Is DocumentObjects.OutdoorUnit Then
                                'SB[排他]
                                flg = True
                            ElseIf TypeOf tube.InItems.Item(0) Is DocumentObjects.Branch AndAlso CType(tube.InItems.Item(0), DocumentObjects.Branch).IsConnectOutdoorUnit Then
                                'SB[排他]
                                flg = True
                            End If
                        End If
                    End If
                ' Here any outdoor-connected branch counts once there is more than one outdoor
                ' unit; other application modes leave flg False.
                Case Root.ApplicationModeKeys.海外版
                    If _tubingSystem.OutdoorUnits.Count > 1 Then
                        flg = Branch1.IsConnectOutdoorUnit
                    End If
            End Select
            If flg Then
                ''If system is "Multi Outdoor Unit Operation Mode"
                ''If branch is under the outdoor unit.
                If _tubingSystem.SetOutdoorUnit IsNot Nothing Then
                    If Branch1.OutItems.Count > 0 AndAlso TypeOf Branch1.OutItems.Item(0) Is DocumentObjects.Tube Then
                        If Branch1.OutItems(0) Is _tubingSystem.MainTube Then
                            ' For the branch feeding the main tube, the stored set outdoor unit's
                            ' cooling value is used, 50 Hz or 60 Hz per the document's cycle
                            ' setting.
                            totalCapacity = If(CType(_tubingSystem.OwnerCollection, DocumentObjects.TubingSystems).Document.Properties.Cycle = DocumentObjects.CycleKeys.Hz50,
                                                _tubingSystem.SetOutdoorUnit.Cool50Hz,
                                                _tubingSystem.SetOutdoorUnit.Cool60Hz _
                                                )
                        End If
                    End If
                End If
                ' Falls back to the capacity of the outdoor units connected above the branch. This
                ' happens when no set outdoor unit exists, when the branch does not feed the main
                ' tube, or when the stored value is 0.
                If totalCapacity = 0 Then
                    ''If capacity was not saved.
                    totalCapacity = _tubingSystem.Connection.GetTopConnectedOutdoorUnitsCapacity(Branch1)
                End If
            Else
                ''If transportation is supported and system is "Multi Outdoor Unit Operation Mode"
                ' or branch is on the upper ranks of outdoor unit.
                totalCapacity = _tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(Branch1, False, Nothing)
                ' Downstream indoor capacity is capped at the summed outdoor capacity. Example:
                ' 56.0 of indoor load below a branch with 50.4 of outdoor capacity sizes the
                ' branch for 50.4.
                If totalCapacity > indoorUnitTotalCapacity Then totalCapacity = indoorUnitTotalCapacity
            End If

            ' The sized master decides the image below; a Nothing result leaves the branch image
            ' unchanged.
            Branch1.Master = _tubingSystem.SetBranchSize(totalCapacity, Branch1)

            If Branch1.Shape IsNot Nothing Then
                If Branch1.Master IsNot Nothing Then
                    ' With renewal support in multi-outdoor mode, the branch's UseTeesImage
                    ' setting overrides the master. A tees master is drawn as a branch when
                    ' UseTeesImage is off, and a non-tees master is drawn as tees when it is on.
                    ' Without renewal support, the image follows IsTees alone.
                    If _root.RenewalSupported Then
                        If Branch1.Master.IsTees Then
                            If _tubingSystem.OperationMode = PpgGlobalModule.OperationModeKeys.MultiOutdoor AndAlso Not Branch1.UseTeesImage Then
                                SetBanchImage(Branch1)
                            Else
                                SetTeesImage(Branch1, True)
                            End If
                        Else
                            If _tubingSystem.OperationMode = PpgGlobalModule.OperationModeKeys.MultiOutdoor AndAlso Branch1.UseTeesImage Then
                                SetTeesImage(Branch1, False)
                            Else
                                SetBanchImage(Branch1)
                            End If
                        End If
                    Else
                        If Branch1.Master.IsTees Then
                            SetTeesImage(Branch1, True)
                        Else
                            SetBanchImage(Branch1)
                        End If
                    End If
                End If
            Else
                ''Branch that supports transportation
                If Branch1.IsConnectOutdoorUnit Then
                    ' A branch without a shape gets its image from outdoor connection alone; the
                    ' master is not checked on this path.
                    SetTeesImage(Branch1, True)
                Else
                    SetBanchImage(Branch1)
                End If
            End If

        Next

    End Sub

End Class
