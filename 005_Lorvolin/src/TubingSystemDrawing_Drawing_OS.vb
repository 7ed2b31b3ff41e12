' Recomputes the pipe, branch, valve and header joint model data for one tubing system and redraws
' the matching symbols on its drawing page. RefreshModelNumbers sizes the main tube first and
' copies its result to the other main tubes. It then sizes the remaining tubes, caps them against
' the main tube, and lets tubes behind reducers take the size of the tube feeding the reducer.
' Branches are sized last, from connected capacity. GenerateTubingAccessories runs the base
' accessory generation and then lays out accessory symbols along each tube from that tube's
' connection flags, while RefreshUnitFunctionPoints rebuilds the connect points of unit shapes for
' the current input mode.
Option Explicit On

Imports Belnedex.DrawingObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects

''' <summary>
''' Works entirely through the inherited _tubingSystem and _root fields, reading and writing the
''' tube, unit, branch and valve collections of that system.
''' </summary>
Public Class TubingSystemDrawing_Drawing_OS
    Inherits TubingSystemDrawing_Drawing

    Public Sub New(ByVal ts As TubingSystem)
        MyBase.New(ts)
    End Sub

    ''' <summary>
    ''' Order matters here: tube masters are settled before valves, triple branches, header joints
    ''' and branches are sized from them. The main tube is finished before the per-tube loop so that
    ''' other tubes can be capped against its final size.
    ''' </summary>
    Public Overrides Sub RefreshModelNumbers()
        Dim wrapper = _root.MainWindow.SdoWrapper
        Dim pointArray As New SdoPointAndCountArray

        ' Sum of the outdoor units' capacity for the 冷房 key, used below as the upper bound for a
        ' branch's downstream indoor capacity. For example, units of 28 and 33.5 give 61.5.
        Dim capacity As Double = 0
        ' With no outdoor units the method returns before any tube, branch or valve is touched.
        If _tubingSystem.OutdoorUnits.Count = 0 Then
            Exit Sub
        End If
        For Each outdoor As OutdoorUnit In _tubingSystem.OutdoorUnits
            capacity += Convert.ToDouble(outdoor.GetCapacity(PpgGlobalModule.CoolHeatKeys.冷房))
        Next

        ' Maps gas pipe size to its size-up flag for the current tubing table; a system without an
        ' outdoor unit division uses table key 0. When several rows share a gas size, the first
        ' row seen wins because later duplicates are skipped.
        Dim sizeUpData As New Dictionary(Of Double, Boolean)
        Dim tableKey As Integer = If(_tubingSystem.OutdoorUnitDivision IsNot Nothing, _tubingSystem.OutdoorUnitDivision.TubingTableKey, 0)
        For Each fixedSize As FixedNoUseTubeSize In FixedDatas.TubeSizeTable_NotUseTubeSize.Values
            If fixedSize.TableKey = tableKey Then
                If sizeUpData.ContainsKey(fixedSize.GasPipeSize) = False Then
                    sizeUpData.Add(fixedSize.GasPipeSize, fixedSize.SizeUpFlg)
                End If
            End If
        Next

        ' The key check covers a MainTube whose key is not in Tubes; in that case the whole
        ' main-tube step, including copying to the other main tubes, is skipped.
        If _tubingSystem.MainTube IsNot Nothing AndAlso _tubingSystem.Tubes.Contains(_tubingSystem.MainTube.Key) Then
            Dim mainTubeItem As Tube = _tubingSystem.Tubes(_tubingSystem.MainTube.Key)

            _tubingSystem.Drawing.SetTubeSize(mainTubeItem)
            ' コンプレッサー台数アップ判定に伴うシステム機器のサイズアップ
            If mainTubeItem.BaseMaster IsNot Nothing AndAlso sizeUpData.ContainsKey(mainTubeItem.BaseMaster.GasPipeSize) Then
                ' Both base-class calls run only when the tube's gas pipe size is in the table, so
                ' a size missing from it leaves the tube exactly as SetTubeSize left it.
                MyBase.ComplsionSizeUp(mainTubeItem, sizeUpData(mainTubeItem.BaseMaster.GasPipeSize))
                MyBase.SetUpDownTubeBaseMaster(mainTubeItem)
            End If

            ' Only MainTube itself is sized and sized up. The other main tubes copy its base
            ' master and its three size-up fields, so all main runs end up identical, which is why
            ' the loop below excludes them from SetTubeSize and size-up.
            If (_tubingSystem.MainTubes.Count > 1) Then
                For Each subMainTube As Tube In _tubingSystem.MainTubes
                    If subMainTube IsNot _tubingSystem.MainTube Then
                        subMainTube.BaseMaster = _tubingSystem.MainTube.BaseMaster
                        subMainTube.IsCompulsionSizeUp = _tubingSystem.MainTube.IsCompulsionSizeUp
                        subMainTube.IsCompulsionSizeUp2 = _tubingSystem.MainTube.IsCompulsionSizeUp2
                        subMainTube.SizeUpIndex = _tubingSystem.MainTube.SizeUpIndex
                    End If
                Next
            End If
        End If

        For Each tubeItem As Tube In _tubingSystem.Tubes
            '減芩器につながっている配管は減芩器で適用されるのでここでは適用しない '
            If tubeItem.InItems.Count > 0 AndAlso TypeOf tubeItem.InItems.Item(0) Is Reducer Then
                ' Tubes fed by a reducer get no size, cap, size-up or valve master in this loop;
                ' their base master is copied from the reducer's incoming tube further down.
                Continue For
            End If

            If _tubingSystem.MainTubes.Contains(tubeItem) = False Then
                _tubingSystem.Drawing.SetTubeSize(tubeItem)
            End If

            ' isConnectOK stays True outside OutdoorSub mode or when there is no division. In
            ' OutdoorSub mode, only the listed Draviria group keys keep it True, so any other
            ' group skips the cap against the main tube.
            Dim isConnectOK As Boolean = True
            If _tubingSystem.OperationMode = OperationModeKeys.OutdoorSub AndAlso _tubingSystem.OutdoorUnitDivision IsNot Nothing Then
                Select Case _tubingSystem.OutdoorUnitDivision.GroupKey
                    Case PpgGlobalModule.OutdoorUnitGroupKeys.Draviria_disignated_time,
                         PpgGlobalModule.OutdoorUnitGroupKeys.Draviria_shared_86,
                         PpgGlobalModule.OutdoorUnitGroupKeys.Draviria_shared_87,
                         PpgGlobalModule.OutdoorUnitGroupKeys.Draviria_shared_88,
                         PpgGlobalModule.OutdoorUnitGroupKeys.Draviria_shared_89,
                         PpgGlobalModule.OutdoorUnitGroupKeys.Draviria_nnz,
                         PpgGlobalModule.OutdoorUnitGroupKeys.Draviria_nnz_2,
                         PpgGlobalModule.OutdoorUnitGroupKeys.Draviria_nnz_3,
                         PpgGlobalModule.OutdoorUnitGroupKeys.Draviria_nnz_4
                        Exit Select
                    Case Else
                        isConnectOK = False
                        Exit Select
                End Select
            End If
            If isConnectOK = True Then
                ' Only tubes not connected to an outdoor unit are capped, and only when the tube,
                ' the main tube and the main tube's master all have masters.
                If tubeItem.IsConnectOutdoorUnit = False AndAlso (Nothing IsNot tubeItem.Master And Nothing IsNot _tubingSystem.MainTube) AndAlso Nothing IsNot _tubingSystem.MainTube.Master Then
                    If tubeItem.Type = PpgGlobalModule.TubeTypes._2Way Then
                        ' A 2-way tube whose gas or liquid size exceeds the main tube's takes the
                        ' main tube's whole base master rather than being clamped size by size.
                        ' For example, gas 22.22 against a main gas of 19.05 replaces the master
                        ' even if the liquid size was smaller.
                        If tubeItem.BaseMaster.GasPipeSize > _tubingSystem.MainTube.BaseMaster.GasPipeSize _
                        Or tubeItem.BaseMaster.LiquidPipeSize > _tubingSystem.MainTube.BaseMaster.LiquidPipeSize Then

                            tubeItem.BaseMaster = _tubingSystem.MainTube.BaseMaster
                        End If
                    ElseIf tubeItem.Type = PpgGlobalModule.TubeTypes._3Way Then
                        ' A 3-way tube is also compared on discharge pipe size; tube types other
                        ' than 2-way and 3-way are never capped.
                        If tubeItem.BaseMaster.GasPipeSize > _tubingSystem.MainTube.BaseMaster.GasPipeSize _
                        Or tubeItem.BaseMaster.LiquidPipeSize > _tubingSystem.MainTube.BaseMaster.LiquidPipeSize _
                        Or tubeItem.BaseMaster.DischargePipeSize > _tubingSystem.MainTube.BaseMaster.DischargePipeSize _
                        Then
                            tubeItem.BaseMaster = _tubingSystem.MainTube.BaseMaster
                        End If
                    End If
                End If
            End If

            ' All main tubes already had their size-up applied before this loop, so applying
            ' it again here would size them up twice.
            If _tubingSystem.MainTubes.Contains(tubeItem) = False Then '本管以外
                ' コンプレッサー台数アップ判定に伴うシステム機器のサイズアップ
                If tubeItem.BaseMaster IsNot Nothing AndAlso sizeUpData.ContainsKey(tubeItem.BaseMaster.GasPipeSize) Then
                    MyBase.ComplsionSizeUp(tubeItem, sizeUpData(tubeItem.BaseMaster.GasPipeSize))
                    MyBase.SetUpDownTubeBaseMaster(tubeItem)
                End If
            End If
            ' ボールバルブの配管径を設定する。
            If tubeItem.BallValveConnected Then
                ' Valve masters are resolved after the tube's size, cap and size-up are settled in
                ' this iteration; a tube without a connected valve keeps whatever valve master it
                ' already had.
                tubeItem.BallValveMaster = _tubingSystem.FindBallValveMaster(tubeItem)
            End If
            ' RAPバルブの配管径を設定する
            If tubeItem.RAPValveConnected Then
                tubeItem.RAPValveMaster = _tubingSystem.FindRAPValveMaster(tubeItem)
            End If
            ' EEEバルブの配管径を設定する
            If tubeItem.EEEValveConnected Then
                tubeItem.EEEValveMaster = _tubingSystem.FindEEEValveMaster(tubeItem)
            End If
        Next

        '/////Start 20220412 店舗マルチ追加'/////
        If _tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso _tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.HCMulti Then
            ' Applies only to HCMulti systems with exactly four indoor units. The master of the
            ' first pipe leaving an ice thermal storage unit becomes the size source for pipes
            ' that run from one such unit to another.
            If _tubingSystem.IndoorUnits.Count = 4 Then
                'アイスサーマルナシ'
                Dim IceMaster As FixedTube = Nothing
                ' Stops at the first ice unit whose first out-item is a 配管. If none qualifies,
                ' IceMaster stays Nothing and the block below does nothing.
                For Each iceUnit As IceThermalStorageUnit In _tubingSystem.IceThermalStorageUnits
                    If iceUnit.OutItems.Count > 0 Then
                        If (PpgGlobalModule.GetObjectType(iceUnit.OutItems(0))) = PpgGlobalModule.ObjectTypeKeys.配管 Then
                            IceMaster = CType(iceUnit.OutItems(0), Tube).Master
                            Exit For
                        End If
                    End If
                Next
                If Not IceMaster Is Nothing Then
                    For Each tubeItem As Tube In _tubingSystem.Tubes
                        If tubeItem.InItems.Count > 0 Then
                            If (PpgGlobalModule.GetObjectType(tubeItem.InItems(0))) = PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット Then
                                If tubeItem.OutItems.Count > 0 Then
                                    If (PpgGlobalModule.GetObjectType(tubeItem.OutItems(0))) = PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット Then
                                        ' The replacement master is looked up by gas and liquid
                                        ' size alone, with 0 passed as the third size.
                                        tubeItem.BaseMaster = FixedDatas.Tubes.Find(Convert.ToDouble(IceMaster.GasPipeSize), Convert.ToDouble(IceMaster.LiquidPipeSize), 0)
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End If

        'ｵｰﾋﾟｭｰﾛ'
        If _tubingSystem.Reducers.Count > 0 Then
            ' These are the tubes skipped in the main loop: each one takes the base master of the
            ' tube feeding its reducer, so the pipe after a reducer carries the upstream size. A
            ' reducer with no incoming tube leaves its out tube as it was.
            For Each tubeItem As Tube In _tubingSystem.Tubes
                If Not (tubeItem Is Nothing) Then
                    If tubeItem.InItems.Count > 0 Then
                        If TypeOf (tubeItem.InItems(0)) Is Reducer Then
                            Dim reducerItem As Reducer = CType(tubeItem.InItems(0), Reducer)
                            If reducerItem.InItems.Count > 0 Then
                                If TypeOf (reducerItem.InItems(0)) Is Tube Then
                                    Dim redtube As Tube = CType(reducerItem.InItems(0), Tube)
                                    tubeItem.BaseMaster = redtube.BaseMaster
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End If
        '/////End 20220412 店舗マルチ追加'/////

        ' 液電磁弁の配管径を設定する。
        For Each valve As SolenoidValve In _tubingSystem.SolenoidValves
            ' Solenoid and compound solenoid valves are sized only after every tube master above
            ' is final.
            _tubingSystem.SetSolenoidValveSize(valve)
        Next

        For Each compoundValve As CompoundSolenoidValve In _tubingSystem.CompoundSolenoidValves
            _tubingSystem.SetCompoundSolenoidValveSize(compoundValve)
        Next

        ' The triple-branch master is looked up once and shared by every TripleBranch, and the
        ' search repeats only while nothing has been found. If no FixedBranch has the division's
        ' branch group key with IsTriple set, each triple branch gets Nothing.
        Dim triBranch As FixedBranch = Nothing
        For Each tri As TripleBranch In _tubingSystem.TripleBranches
            If triBranch Is Nothing Then
                For Each candidate As FixedBranch In FixedDatas.Branches
                    If candidate.GroupKey = _tubingSystem.OutdoorUnitDivision.BranchGroupKey AndAlso
                    candidate.IsTriple = True Then
                        triBranch = candidate
                        Exit For
                    End If
                Next
            End If
            tri.Master = triBranch
        Next

        For Each reducerItem As Reducer In _tubingSystem.Reducers
            Dim reducerShape As SdoImageShape = DirectCast(reducerItem.Shape, SdoImageShape)
            ' A reducer fed by a tube gets the side-on image, rotated along that tube's segment at
            ' the reducer end. A reducer without an incoming tube gets the top image, and its
            ' angle is left unchanged.
            If reducerItem.InItems.Count > 0 AndAlso TypeOf (reducerItem.InItems(0)) Is Tube Then

                Dim sourcePoint As New SdoPoint
                Dim targetPoint As New SdoPoint
                Dim inTube As Tube = CType(reducerItem.InItems(0), Tube)
                ' The tube end that coincides with the reducer pin is the source and its
                ' neighbouring vertex is the target, so the angle follows the segment touching the
                ' reducer whichever way the polyline was drawn.
                If inTube.Shape.Vertexes.Item(0).Identical(reducerItem.Shape.Pin) Then
                    sourcePoint = inTube.Shape.Vertexes.Item(0)
                    targetPoint = inTube.Shape.Vertexes.Item(1)
                Else
                    sourcePoint = inTube.Shape.Vertexes.Item(inTube.Shape.Vertexes.Count - 1)
                    targetPoint = inTube.Shape.Vertexes.Item(inTube.Shape.Vertexes.Count - 2)
                End If

                reducerShape.Image = _root.ImageManager.GetImage("reducer_left")
                ' The value from GetLineAngle is multiplied by 180/π to give the shape angle in
                ' degrees.
                reducerShape.Angle = SdoTools.GetLineAngle(targetPoint, sourcePoint) * 180 / Math.PI
            Else
                reducerShape.Image = _root.ImageManager.GetImage("reducer_top")
            End If
            reducerItem.Shape.Refresh()
        Next

        For Each joint As HeaderJoint In _tubingSystem.HeaderJoints
            ' Header joints take their master from SetHeaderSize only after all tube masters above
            ' are final.
            joint.Master = Me.SetHeaderSize(joint)
        Next

        ' Each branch is sized from a capacity. That capacity comes from the outdoor side for
        ' branches at the top of an outdoor unit connection, and from the indoor units below the
        ' branch otherwise.
        For Each branchItem As Branch In _tubingSystem.Branches
            Dim capa As Double = 0
            Dim isTopConnection As Boolean = False

            Select Case _root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    ' In 国内 mode, a branch counts as top-connected only when there is more than
                    ' one outdoor unit and the branch is connected to an outdoor unit. Its first
                    ' incoming tube must also come straight from an OutdoorUnit, or from another
                    ' branch that is itself connected to an outdoor unit.
                    If _tubingSystem.OutdoorUnits.Count > 1 AndAlso _
                     branchItem.IsConnectOutdoorUnit AndAlso _
                     branchItem.InItems.Count > 0 AndAlso TypeOf (branchItem.InItems(0)) Is Tube Then
                        Dim inTube As Tube = CType(branchItem.InItems(0), Tube)
                        If inTube.InItems.Count > 0 Then
                            If TypeOf (inTube.InItems(0)) Is OutdoorUnit Then
                                isTopConnection = True
                            ElseIf TypeOf (inTube.InItems(0)) Is Branch AndAlso _
                             CType(inTube.InItems(0), Branch).IsConnectOutdoorUnit = True Then
                                isTopConnection = True
                            End If
                        End If
                    End If

                Case Root.ApplicationModeKeys.海外版
                    ' In 海外版 mode with more than one outdoor unit, IsConnectOutdoorUnit alone
                    ' decides; any other application mode leaves isTopConnection False.
                    If _tubingSystem.OutdoorUnits.Count > 1 Then
                        isTopConnection = branchItem.IsConnectOutdoorUnit
                    End If
            End Select

            If isTopConnection Then
                ' A top branch whose first out-item is the main tube takes the set outdoor unit's
                ' cooling value for the document cycle: Cool50Hz when the cycle is Hz50, and
                ' Cool60Hz otherwise.
                If _tubingSystem.SetOutdoorUnit IsNot Nothing AndAlso
                 branchItem.OutItems.Count > 0 AndAlso TypeOf (branchItem.OutItems(0)) Is Tube AndAlso branchItem.OutItems(0) Is _tubingSystem.MainTube Then
                    capa = Convert.ToDouble(If(DirectCast(_tubingSystem.OwnerCollection, TubingSystems).Document.Properties.Cycle = CycleKeys.Hz50,
                     _tubingSystem.SetOutdoorUnit.Cool50Hz,
                     _tubingSystem.SetOutdoorUnit.Cool60Hz))
                End If

                ' If that value was not taken or is zero, capacity falls back to the outdoor units
                ' connected above the branch.
                If capa = 0 Then
                    capa = _tubingSystem.Connection.GetTopConnectedOutdoorUnitsCapacity(branchItem)
                End If
            Else
                ' Downstream indoor capacity is capped at the total summed at the start. For
                ' example, 50 of indoor units below a branch with 40 of outdoor capacity sizes the
                ' branch for 40.
                capa = _tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(branchItem, False, Nothing)
                If capa > capacity Then
                    capa = capacity
                End If
            End If

            branchItem.Master = _tubingSystem.SetBranchSize(capa, branchItem)

            If branchItem.Shape IsNot Nothing Then
                ' A branch that has a shape but no master keeps its current image.
                If branchItem.Master IsNot Nothing Then
                    ' With RenewalSupported in OutdoorSub mode, the branch's UseTeesImage flag
                    ' decides the image whatever the master's IsTees value. SetTeesImage gets True
                    ' when the master is a tee and False when the tee image comes only from the
                    ' flag. Outside OutdoorSub, or without RenewalSupported, IsTees alone decides.
                    If _root.RenewalSupported = True Then
                        If branchItem.Master.IsTees = True Then
                            If _tubingSystem.OperationMode = OperationModeKeys.OutdoorSub AndAlso branchItem.UseTeesImage = False Then
                                SetBanchImage(branchItem)
                            Else
                                SetTeesImage(branchItem, True)
                            End If
                        Else
                            If _tubingSystem.OperationMode = OperationModeKeys.OutdoorSub AndAlso branchItem.UseTeesImage = True Then
                                SetTeesImage(branchItem, False)
                            Else
                                SetBanchImage(branchItem)
                            End If
                        End If
                    Else
                        If branchItem.Master.IsTees = True Then
                            SetTeesImage(branchItem, True)
                        Else
                            SetBanchImage(branchItem)
                        End If
                    End If
                End If
            Else
                ' Without a shape, the image choice falls back to IsConnectOutdoorUnit, so
                ' outdoor-connected branches get the tee image.
                If branchItem.IsConnectOutdoorUnit = True Then
                    SetTeesImage(branchItem, True)
                Else
                    SetBanchImage(branchItem)
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' After the base generation, this override settles the cleanless piping kit flags and then
    ''' places accessory symbols on every tube that has at least one accessory flag set.
    ''' </summary>
    Public Overrides Sub GenerateTubingAccessories()
        MyBase.GenerateTubingAccessories()

        ' Without a division, every tube loses its kit flag and master. Otherwise only the first
        ' out tube of an outdoor unit whose master names a kit is reset, and it is then flagged as
        ' connected when that kit is not IsNaizo. Tubes of units without a kit keep their current
        ' flag.
        If _tubingSystem.OutdoorUnitDivision Is Nothing Then
            For Each tubeItem As Tube In _tubingSystem.Tubes
                tubeItem.CleanlessPipingKitConnected = False
                tubeItem.CleanlessPipingKitMaster = Nothing
            Next
        Else
            For Each _oU As OutdoorUnit In _tubingSystem.OutdoorUnits
                If _oU.Master.CleanlessPipingKit <> "" Then
                    Dim outTb As Tube = Nothing
                    If _oU.OutItems.Count > 0 Then
                        ' The first out-item is cast directly to Tube, so the unit's first
                        ' connection is expected to be a tube.
                        outTb = CType(_oU.OutItems.Item(0), Tube)
                        outTb.CleanlessPipingKitConnected = False
                        outTb.CleanlessPipingKitMaster = Nothing
                    End If
                    If Not FixedDatas.CleanlessPipingKits.IsNaizo(_oU.Master.CleanlessPipingKit) AndAlso _oU.OutItems.Count > 0 Then
                        outTb.CleanlessPipingKitConnected = True
                    End If
                End If
            Next
        End If

        For Each tubeItem As Tube In _tubingSystem.Tubes
            ' Counts the ball, RAP and EEE valves and the cleanless kit; this count sets how far
            ' back from the half point the row of symbols starts.
            Dim connectAccCount As Integer = 0
            ' 記録する位置を一旦とどめておく
            Dim midSymbolPosition0 As New SdoPoint
            Dim direc As PpgGlobalModule.LineDirectionKeys

            If tubeItem.BallValveConnected = True Then
                connectAccCount += 1
            End If
            If tubeItem.RAPValveConnected = True Then
                connectAccCount += 1
            End If
            If tubeItem.EEEValveConnected = True Then
                connectAccCount += 1
            End If

            If tubeItem.CleanlessPipingKitConnected = True Then
                connectAccCount += 1
            End If

            If connectAccCount > 0 Then
                ' ボールバルブを設置する際は、バルブの末端を管の中心に設定しなおす
                Dim pipingAngle0 As Double = 0
                ' The row of symbols is centred on the tube's half point: the start moves back by
                ' half of count times 150, and each valve symbol then advances 150. For example,
                ' three accessories on a horizontal tube start 225 left of the half point and sit
                ' at -225, -75 and +75; on a vertical tube Y starts 225 higher and drops 150 per
                ' symbol.
                midSymbolPosition0 = _root.MainWindow.SdoWrapper.GetSdoPolylineHalfPoint(tubeItem.Shape, direc, pipingAngle0)
                If direc = PpgGlobalModule.LineDirectionKeys.Vertical Then
                    midSymbolPosition0.Y += ((connectAccCount * 150) / 2)
                Else
                    midSymbolPosition0.X -= ((connectAccCount * 150) / 2)
                End If
                ' A cleanless kit moves the start to the outdoor-unit end of the tube, so the
                ' valves that follow are placed from there instead of around the half point. If
                ' the tube does not start at an OutdoorUnit, no kit symbol is drawn and the
                ' centred start is kept.
                If tubeItem.CleanlessPipingKitConnected = True Then
                    Dim nextSymbolPosition As New SdoPoint
                    Dim pstOU As OutdoorUnit = Nothing '20190410 追加
                    If tubeItem.InItems.Count > 0 Then
                        If TypeOf (tubeItem.InItems.Item(0)) Is OutdoorUnit Then
                            pstOU = CType(tubeItem.InItems.Item(0), OutdoorUnit)
                            ' Whichever polyline end touches the unit pin is the start, and its
                            ' neighbour vertex gives the segment direction.
                            If tubeItem.Shape.Vertexes.Item(0).Identical(pstOU.Shape.Pin) Then
                                midSymbolPosition0 = tubeItem.Shape.Vertexes.Item(0)
                                nextSymbolPosition = tubeItem.Shape.Vertexes.Item(1)
                            Else
                                midSymbolPosition0 = tubeItem.Shape.Vertexes.Item(tubeItem.Shape.Vertexes.Count - 1)
                                nextSymbolPosition = tubeItem.Shape.Vertexes.Item(tubeItem.Shape.Vertexes.Count - 2)
                            End If
                            ' When the end X has remainder 100 modulo 200, the symbol moves to the
                            ' midpoint of the first segment. For example, ends at (300, 0) and
                            ' (300, 400) give (300, 200).
                            If midSymbolPosition0.X Mod 200 = 100 Then
                                midSymbolPosition0 = New SdoPoint((midSymbolPosition0.X + nextSymbolPosition.X) / 2, (midSymbolPosition0.Y + nextSymbolPosition.Y) / 2)
                            End If

                            ' Direction is judged from the first segment only (equal Y is
                            ' horizontal, equal X is vertical, anything else is slant), and it
                            ' picks the vertical or the left-facing kit image.
                            Dim direction As PpgGlobalModule.LineDirectionKeys
                            If midSymbolPosition0.Y = nextSymbolPosition.Y Then
                                direction = PpgGlobalModule.LineDirectionKeys.Horizontal
                            ElseIf midSymbolPosition0.X = nextSymbolPosition.X Then
                                direction = PpgGlobalModule.LineDirectionKeys.Vertical
                            Else
                                direction = PpgGlobalModule.LineDirectionKeys.Slant
                            End If

                            Dim pipingKitSymbol As SdoImageShape = _root.MainWindow.SdoWrapper.SpgAddSdoImageShape(
                                tubeItem.Floor.Page.Shapes,
                                midSymbolPosition0,
                                If(direction = PpgGlobalModule.LineDirectionKeys.Vertical, "cleanless_pipingkit", "cleanless_pipingkit_left"),
                                ObjectTypeKeys.洗浄レス配管キット,
                                ReservedLayerKeys.AccessoriesAndFunctions
                            )

                            Dim tagItem As New PpgGlobalModule.ShapeTagItem(ObjectTypeKeys.洗浄レス配管キット, Nothing)
                            tagItem.SubItem = tubeItem
                            pipingKitSymbol.Tag = tagItem
                            ' The step after the kit is 20 rather than 150, and it follows direc
                            ' from the half-point call, not the segment direction computed above.
                            If direc = PpgGlobalModule.LineDirectionKeys.Vertical Then
                                midSymbolPosition0.Y -= 20
                            Else
                                midSymbolPosition0.X += 20
                            End If
                            ' Shape and master come from the CleanlessPipingKit whose
                            ' OutdoorUnitKey matches the unit at the tube start; if several match,
                            ' the last one wins.
                            For Each _cp As CleanlessPipingKit In _tubingSystem.CleanlessPipingKits
                                If _cp.OutdoorUnitKey = pstOU.Key Then
                                    _cp.Shape = pipingKitSymbol
                                    tubeItem.CleanlessPipingKitMaster = _cp.Master
                                End If
                            Next
                        End If
                    End If
                End If
                If tubeItem.BallValveConnected = True Then
                    Dim ballValveSymbol As SdoImageShape = _root.MainWindow.SdoWrapper.SpgAddSdoImageShape(
                        tubeItem.Floor.Page.Shapes,
                        midSymbolPosition0,
                        "ballvalve_h",
                        ObjectTypeKeys.ボールバルブ,
                        ReservedLayerKeys.AccessoriesAndFunctions
                    )
                    ballValveSymbol.Tag = New PpgGlobalModule.ShapeTagItem(ObjectTypeKeys.ボールバルブ, Nothing)
                    CType(ballValveSymbol.Tag, PpgGlobalModule.ShapeTagItem).SubItem = tubeItem
                    If direc = PpgGlobalModule.LineDirectionKeys.Vertical Then
                        midSymbolPosition0.Y -= 150
                    Else
                        midSymbolPosition0.X += 150
                    End If
                    ' Only the ball valve symbol is rotated, by pipingAngle0 converted to degrees.
                    ballValveSymbol.Angle = pipingAngle0 * 180 / Math.PI
                    ballValveSymbol.Refresh()
                End If
                If tubeItem.RAPValveConnected = True Then
                    Dim rapValveSymbol As SdoImageShape = _root.MainWindow.SdoWrapper.SpgAddSdoImageShape(
                        tubeItem.Floor.Page.Shapes,
                        midSymbolPosition0,
                        "rap_valve",
                        ObjectTypeKeys.ガス管弁キット,
                        ReservedLayerKeys.AccessoriesAndFunctions
                    )
                    Dim tagItem As New PpgGlobalModule.ShapeTagItem(ObjectTypeKeys.ガス管弁キット, Nothing)
                    tagItem.SubItem = tubeItem
                    rapValveSymbol.Tag = tagItem
                    If direc = PpgGlobalModule.LineDirectionKeys.Vertical Then
                        midSymbolPosition0.Y -= 150
                    Else
                        midSymbolPosition0.X += 150
                    End If

                    ' RAPValveShape is set or cleared only inside this block, so a tube with no
                    ' accessories at all keeps its previous value.
                    tubeItem.RAPValveShape = rapValveSymbol
                Else
                    tubeItem.RAPValveShape = Nothing
                End If

                If tubeItem.EEEValveConnected = True Then
                    ' The EEE image is chosen by direc: the vertical variant for vertical tubes,
                    ' the horizontal one otherwise.
                    Dim eeeVsymbol As SdoImageShape = _root.MainWindow.SdoWrapper.SpgAddSdoImageShape(
                        tubeItem.Floor.Page.Shapes,
                        midSymbolPosition0,
                        If(direc = PpgGlobalModule.LineDirectionKeys.Vertical, "eeevalve_v", "eeevalve_h"),
                        ObjectTypeKeys.EEEバルブ,
                        ReservedLayerKeys.AccessoriesAndFunctions
                    )
                    eeeVsymbol.Tag = New PpgGlobalModule.ShapeTagItem(ObjectTypeKeys.EEEバルブ, Nothing)
                    CType(eeeVsymbol.Tag, PpgGlobalModule.ShapeTagItem).SubItem = tubeItem
                    If direc = PpgGlobalModule.LineDirectionKeys.Vertical Then
                        midSymbolPosition0.Y -= 150
                    Else
                        midSymbolPosition0.X += 150
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds unit connect points for the given mode; modes other than the four listed leave the
    ''' existing points untouched.
    ''' </summary>
    Public Overrides Sub RefreshUnitFunctionPoints(ByVal mode As InputModeTypes)
        Select Case mode
            Case InputModeTypes.OutdoorUnitInputMode, InputModeTypes.IndoorUnitInputMode, InputModeTypes.PipingDrowMode
                For Each outdoor As OutdoorUnit In _tubingSystem.OutdoorUnits
                    Dim unitShape As SdoImageShape = outdoor.Shape
                    unitShape.FunctionPoints.Clear()
                    ' In the input and drawing modes, each outdoor unit gets one connect point at
                    ' its pin.
                    unitShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, unitShape.Pin.X, unitShape.Pin.Y, 0, False, False, "")
                    unitShape.Refresh()
                    unitShape = Nothing
                Next

                For Each indoor As IndoorUnit In _tubingSystem.IndoorUnits
                    Dim unitShape As SdoImageShape = indoor.Shape
                    unitShape.FunctionPoints.Clear()
                    ' Indoor units whose division has TwinOutdoorUnit get two points, 10 to either
                    ' side of the pin.
                    If indoor.MasterDivision IsNot Nothing AndAlso _
                     indoor.MasterDivision.TwinOutdoorUnit = True Then
                        unitShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, unitShape.Pin.X - 10, unitShape.Pin.Y, 0, False, False, "")
                        unitShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, unitShape.Pin.X + 10, unitShape.Pin.Y, 0, False, False, "")

                    Else
                        ' For High_Temp_Water groups with a set outdoor unit, points are added
                        ' only while the indoor unit has no in-items. Sizes 850, 1120 and 1400 get
                        ' points 20 to either side, and 1600 gets points 10 to either side. Other
                        ' sizes, and units that are already connected, end up with no points
                        ' because the list was cleared above.
                        If (_tubingSystem.GroupKey = OutdoorUnitGroupKeys.High_Temp_Water OrElse
                        _tubingSystem.GroupKey = OutdoorUnitGroupKeys.Simple_High_Temp_Water) AndAlso
                        _tubingSystem.SetOutdoorUnit IsNot Nothing Then
                            Select Case _tubingSystem.SetOutdoorUnit.UnitSize

                                Case 850, 1120, 1400
                                    If indoor.InItems.Count = 0 Then
                                        unitShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, unitShape.Pin.X - 20, unitShape.Pin.Y, 0, False, False, "")
                                        unitShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, unitShape.Pin.X + 20, unitShape.Pin.Y, 0, False, False, "")
                                    End If
                                Case 1600
                                    If indoor.InItems.Count = 0 Then
                                        unitShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, unitShape.Pin.X - 10, unitShape.Pin.Y, 0, False, False, "")
                                        unitShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, unitShape.Pin.X + 10, unitShape.Pin.Y, 0, False, False, "")
                                    End If
                                Case Else
                                    '20180305追加
                            End Select
                        Else
                            unitShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, unitShape.Pin.X, unitShape.Pin.Y, 0, False, False, "")
                        End If
                    End If
                    unitShape.Refresh()
                    unitShape = Nothing
                Next

            Case InputModeTypes.PipingSizeMode
                For Each outdoor As OutdoorUnit In _tubingSystem.OutdoorUnits
                    Dim unitShape As SdoImageShape = outdoor.Shape
                    unitShape.FunctionPoints.Clear()
                    unitShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, unitShape.Pin.X, unitShape.Pin.Y, 0, False, False, "")
                    ' Draviria_multi_small outdoor units end up with three points: the pin and
                    ' 10 to either side.
                    If _tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso _
                     _tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.Draviria_multi_small Then

                        unitShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, unitShape.Pin.X - 10, unitShape.Pin.Y, 0, False, False, "")
                        unitShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, unitShape.Pin.X + 10, unitShape.Pin.Y, 0, False, False, "")

                    End If
                    unitShape.Refresh()
                    unitShape = Nothing
                Next

                For Each indoor As IndoorUnit In _tubingSystem.IndoorUnits
                    Dim unitShape As SdoImageShape = indoor.Shape
                    unitShape.FunctionPoints.Clear()
                    ' In PipingSizeMode, indoor units with a Wire_2 power supply get two points 10
                    ' to either side of the pin; all others get a single point at the pin.
                    If indoor.Master.PowerSupplyKey = PowerWireTypeKeys.Wire_2 Then
                        unitShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, unitShape.Pin.X - 10, unitShape.Pin.Y, 0, False, False, "")
                        unitShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, unitShape.Pin.X + 10, unitShape.Pin.Y, 0, False, False, "")

                    Else
                        unitShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, unitShape.Pin.X, unitShape.Pin.Y, 0, False, False, "")

                    End If
                    unitShape.Refresh()
                    unitShape = Nothing
                Next
            Case Else

        End Select
    End Sub

End Class
