' Implements the piping checks and refrigerant calculations for one kind of tubing system. It
' overrides the base TubingSystem to build the length check items, compute the refrigerant amount,
' pick a branch fitting, split the additional charge, and classify the series type. RefreshResult
' starts its dictionaries again on each call. It picks which check items apply from the
' outdoor-unit division and group key, fills each item's Value and MaxValue, and then removes
' items that end with no limit. GetRefrigerantAmount is called by both the 最大冷媒量 item and
' CalcAddChargeResultsPAC. Its sysNumber argument selects the whole system (0) or one of the two
' UX 1600 subsystems (1 or 2). The UX 1600 subsystems are described by _eq1600Tubes1,
' _eq1600Tubes2 and _eq1600Ous1. All state is read from inherited fields such as _tubes, _risers,
' _upDowns, _indoorUnits, _outdoorUnits, _elevation and _mainTube.
Imports PPGDS.Kernel
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.Utilitys

''' <summary>
''' Declares no fields of its own, so every collection and setting read by the overrides below is
''' inherited from DocumentObjects.TubingSystem.
''' </summary>
Public Class TubingSystem_JP
    Inherits DocumentObjects.TubingSystem

    ''' <summary>
    ''' Forwards every argument unchanged to the base constructor and does no extra setup.
    ''' </summary>
    Public Sub New(ownerCollection As TubingSystems, key As Integer, drawingMode As DrawingModeKeys, Optional name As String = "")
        MyBase.New(ownerCollection, key, drawingMode, name)

    End Sub

    ''' <summary>
    ''' Runs in three phases. First it decides which TubingLengthCheckItem keys apply, then it
    ''' computes each item's Value and limits, and then it applies cross-item limit overrides and
    ''' removes items that have no limit. Some items read values produced by items processed
    ''' earlier. This works because the loop visits the dictionary in the order the items were
    ''' added.
    ''' </summary>
    Public Overrides Sub RefreshResult()

        ' Receives the Value of 第一分岐から最長最短 when that item is processed. The 計算 mode of 室内間高低差
        ' reads it later, so it only holds a real value if the first-branch item was added before
        ' 室内間高低差, as it is at the Add calls below.
        Dim riserRouteLength As Double = 0
        ' Holds the total pipe run. It is read by the 総和長 item and by the 室内間高低差 limit formula, so
        ' it must be complete before the item loop starts.
        Dim totalTubeLength As Double = 0

        ' Both dictionaries are filled with Add, which throws on a duplicate key. Clearing them
        ' first lets this method be called repeatedly for the same system.
        _lengthCheckItems.Clear()

        ' The second dictionary is only used by the UX 1600 branch further down. It is cleared
        ' only under the domestic application mode with UX 1600 equipment.
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso IsUXEquipment1600 Then
            _eqLengthCheckItems2.Clear()
        End If

        ' With no outdoor units there is nothing to check. The method returns here with an empty
        ' item list and does not reach RaiseResultChanged at the end. Every later step may
        ' therefore assume at least one outdoor unit exists.
        If _outdoorUnits.Count = 0 Then
            Exit Sub
        End If

        ' Adds the horizontal length of every tube, whether or not it lies on any particular
        ' route.
        For Each tube As Tube In _tubes
            totalTubeLength += tube.Length
        Next

        ' In plan view, vertical runs are not part of tube lengths, so they are added separately.
        ' Only inside risers contribute their between-riser height, and each up/down contributes
        ' its absolute height. For example, tubes of 40 and 25, one inside riser of 6 and an
        ' up/down of -3 give 40+25+6+3 = 74.
        If Me.DrawingMode = DrawingModeKeys.平面図 Then
            For Each riser As Riser In _risers
                If riser.IsInsideRiser Then
                    totalTubeLength += riser.GetBetweenRiserHeight()
                End If
            Next

            For Each updown As UpDown In _upDowns
                totalTubeLength += Math.Abs(updown.UpDownHeight)
            Next

        End If

        ' This branch covers every system that is not UX 1600 equipment. The Else branch near the
        ' end handles UX 1600 as two subsystems with a fixed item set.
        If Not Me.IsUXEquipment1600 Then
            ' Becomes True for the CSB600 and CST600 division groups. It then replaces the
            ' first-branch items with the per-outdoor-unit first-branch item.
            Dim isFourAa4U As Boolean = False
            Dim isFourHei As Boolean = False
            If Not OutdoorUnitDivision Is Nothing Then
                '中継機
                Select Case OutdoorUnitDivision.GroupKey
                    Case OutdoorUnitGroupKeys.CSB600, OutdoorUnitGroupKeys.CST600
                        isFourAa4U = True
                    Case Else
                End Select
            End If
            ' Becomes True when the set outdoor unit's division is a Hei, multi, SetFlg division.
            ' It then adds the per-outdoor-unit first-branch item alongside the normal
            ' first-branch items.
            If Not Me.SetOutdoorUnit Is Nothing AndAlso Me.SetOutdoorUnit.Division.Type = EnergyTypes.Hei AndAlso Me.SetOutdoorUnit.Division.IsMulti AndAlso Me.SetOutdoorUnit.Division.SetFlg Then
                isFourHei = True
            End If


            ' Records that one of the Gha group-key lists below has already chosen the items. The
            ' general item set after ElseIf Not result is then skipped.
            Dim result As Boolean = False
            If OutdoorUnitDivision.Type = EnergyTypes.Gha Then
                Select Case Me.GroupKey
                    ' For these Gha group keys only the maximum length and outdoor–indoor
                    ' elevation are checked. The main-tube item is added as well when exactly four
                    ' outdoor units are combined.
                    Case OutdoorUnitGroupKeys.HA2C102, OutdoorUnitGroupKeys.HA2C106, OutdoorUnitGroupKeys.HA2C112 _
                        , OutdoorUnitGroupKeys.CSB503, OutdoorUnitGroupKeys.CSA506
                        '組合台数
                        If Me.OutdoorUnits.Count = 4 Then
                            _lengthCheckItems.Add(TubingLengthCheckItemKeys.メイン配管長, New TubingLengthCheckItem(TubingLengthCheckItemKeys.メイン配管長))
                        End If
                        _lengthCheckItems.Add(TubingLengthCheckItemKeys.最大配管長, New TubingLengthCheckItem(TubingLengthCheckItemKeys.最大配管長))
                        _lengthCheckItems.Add(TubingLengthCheckItemKeys.室外室内高低差, New TubingLengthCheckItem(TubingLengthCheckItemKeys.室外室内高低差))
                        result = True
                    ' These Gha group keys get only the maximum length and elevation items, with
                    ' no main-tube check at any unit count.
                    Case OutdoorUnitGroupKeys.HA2C152, OutdoorUnitGroupKeys.HA2C155, OutdoorUnitGroupKeys.HA2C162 _
                        , OutdoorUnitGroupKeys.CSTypeK5, OutdoorUnitGroupKeys.CSTypeB5, OutdoorUnitGroupKeys.CSTypeH5
                        _lengthCheckItems.Add(TubingLengthCheckItemKeys.最大配管長, New TubingLengthCheckItem(TubingLengthCheckItemKeys.最大配管長))
                        _lengthCheckItems.Add(TubingLengthCheckItemKeys.室外室内高低差, New TubingLengthCheckItem(TubingLengthCheckItemKeys.室外室内高低差))
                        result = True
                End Select
            End If
            ' A second Gha list with its own small item set. RA2B060 is the only key here that
            ' adds the main-tube item. The general item set runs only when neither Gha list
            ' matched.
            If OutdoorUnitDivision.Type = EnergyTypes.Gha AndAlso (Me.GroupKey = OutdoorUnitGroupKeys.RA0B049 _
            Or Me.GroupKey = OutdoorUnitGroupKeys.RA2B060 Or Me.GroupKey = OutdoorUnitGroupKeys.RA2B080 Or Me.GroupKey = OutdoorUnitGroupKeys.MC0B082) Then
                '組合台数の項目を判定
                If Me.GroupKey = OutdoorUnitGroupKeys.RA2B060 Then
                    _lengthCheckItems.Add(TubingLengthCheckItemKeys.メイン配管長, New TubingLengthCheckItem(TubingLengthCheckItemKeys.メイン配管長))
                End If
                _lengthCheckItems.Add(TubingLengthCheckItemKeys.最大配管長, New TubingLengthCheckItem(TubingLengthCheckItemKeys.最大配管長))
                _lengthCheckItems.Add(TubingLengthCheckItemKeys.室外室内高低差, New TubingLengthCheckItem(TubingLengthCheckItemKeys.室外室内高低差))
            ElseIf Not result Then
                ' The main-tube item only applies to systems that allow more than one outdoor
                ' unit. The group keys listed in the empty Case are excluded, and so is a division
                ' whose MainTubeLengthCheckCancelFlg is set.
                If Me.MaxOutdoorUnits > 1 Then
                    Select Case OutdoorUnitDivision.GroupKey
                        Case OutdoorUnitGroupKeys.CS0B075, OutdoorUnitGroupKeys.CS0B077, OutdoorUnitGroupKeys.CD0B084, OutdoorUnitGroupKeys.MC0B085 _
                        , OutdoorUnitGroupKeys.CD0B090, OutdoorUnitGroupKeys.CD0B092, OutdoorUnitGroupKeys.MC2B094, OutdoorUnitGroupKeys.MC2B096 _
                        , OutdoorUnitGroupKeys.HA2C104 _
                        , OutdoorUnitGroupKeys.CSB600
                        Case Else
                            '組合台数
                            If Not OutdoorUnitDivision.MainTubeLengthCheckCancelFlg Then
                                _lengthCheckItems.Add(TubingLengthCheckItemKeys.メイン配管長, New TubingLengthCheckItem(TubingLengthCheckItemKeys.メイン配管長))
                            End If
                    End Select
                End If
                ' Every system reaching the general set checks both the maximum actual and maximum
                ' equivalent pipe length. Both are computed by the same loop further down.
                _lengthCheckItems.Add(TubingLengthCheckItemKeys.最大配管長, New TubingLengthCheckItem(TubingLengthCheckItemKeys.最大配管長))
                _lengthCheckItems.Add(TubingLengthCheckItemKeys.最大配管相当長, New TubingLengthCheckItem(TubingLengthCheckItemKeys.最大配管相当長))
                ' For the CSB600/CST600 group no first-branch or branch-to-indoor items are added.
                ' With more than one outdoor unit, only the per-outdoor-unit first-branch check is
                ' added.
                If isFourAa4U Then
                    If _outdoorUnits.Count > 1 Then
                        _lengthCheckItems.Add(TubingLengthCheckItemKeys.各室外機から第一分岐最大, New TubingLengthCheckItem(TubingLengthCheckItemKeys.各室外機から第一分岐最大))
                    End If
                Else
                    If isFourHei AndAlso _outdoorUnits.Count > 1 Then
                        _lengthCheckItems.Add(TubingLengthCheckItemKeys.各室外機から第一分岐最大, New TubingLengthCheckItem(TubingLengthCheckItemKeys.各室外機から第一分岐最大))
                    End If
                    ' Exactly one branch-to-indoor style item follows the longest/shortest item.
                    ' CDTypeJ with four indoor units measures from the first branch, CDTypeL and
                    ' ChAdaptor measure through a solenoid valve, and all others measure from the
                    ' nearest branch.
                    _lengthCheckItems.Add(TubingLengthCheckItemKeys.第一分岐から最長最短, New TubingLengthCheckItem(TubingLengthCheckItemKeys.第一分岐から最長最短))
                    If OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.CDTypeJ AndAlso Me.IndoorUnits.Count = 4 Then
                        _lengthCheckItems.Add(TubingLengthCheckItemKeys.第一分岐から室内機最大, New TubingLengthCheckItem(TubingLengthCheckItemKeys.第一分岐から室内機最大))
                    ElseIf OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.CDTypeL OrElse OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.ChAdaptor Then
                        _lengthCheckItems.Add(TubingLengthCheckItemKeys.分岐_電磁弁_室内, New TubingLengthCheckItem(TubingLengthCheckItemKeys.分岐_電磁弁_室内))
                    Else
                        _lengthCheckItems.Add(TubingLengthCheckItemKeys.分岐から室内機, New TubingLengthCheckItem(TubingLengthCheckItemKeys.分岐から室内機))
                    End If
                End If
                ' The outdoor connection pipe check is added when either the division or the set
                ' outdoor unit's division defines a positive longest/shortest limit. The
                ' computation later uses the same fallback order.
                If OutdoorUnitDivision.MaxOutdoorPipingLongestShortest > 0 Then
                    _lengthCheckItems.Add(TubingLengthCheckItemKeys.室外接続配管最長最短, New TubingLengthCheckItem(TubingLengthCheckItemKeys.室外接続配管最長最短))
                ElseIf Not Me.SetOutdoorUnit Is Nothing AndAlso Me.SetOutdoorUnit.Division.MaxOutdoorPipingLongestShortest > 0 Then
                    _lengthCheckItems.Add(TubingLengthCheckItemKeys.室外接続配管最長最短, New TubingLengthCheckItem(TubingLengthCheckItemKeys.室外接続配管最長最短))
                End If
                _lengthCheckItems.Add(TubingLengthCheckItemKeys.室外室内高低差, New TubingLengthCheckItem(TubingLengthCheckItemKeys.室外室内高低差))
                ' The test uses the maximum indoor unit count allowed by the system, not the
                ' number of indoor units currently drawn.
                If Me.MaxIndoorUnits > 1 Then
                    '室内機台数が2台以上の場合
                    _lengthCheckItems.Add(TubingLengthCheckItemKeys.室内間高低差, New TubingLengthCheckItem(TubingLengthCheckItemKeys.室内間高低差))
                End If
                ' The second-branch item needs a PAC_Espacio division that allows triples and
                ' exactly four indoor units. The two group keys in the empty Case are excluded.
                If OutdoorUnitDivision.GlobalCategory = GlobalCategoryKeys.PAC_Espacio AndAlso (OutdoorUnitDivision.AllowTriple And _indoorUnits.Count = 4) Then
                    Select Case OutdoorUnitDivision.GroupKey
                        Case OutdoorUnitGroupKeys.WACommercialRefrigerat, OutdoorUnitGroupKeys.WTypeM
                        Case Else
                            _lengthCheckItems.Add(TubingLengthCheckItemKeys.第二分岐から室内機, New TubingLengthCheckItem(TubingLengthCheckItemKeys.第二分岐から室内機))
                    End Select
                End If
                ' The total-length item is never added for Gha divisions.
                If OutdoorUnitDivision.Type <> EnergyTypes.Gha Then
                    _lengthCheckItems.Add(TubingLengthCheckItemKeys.総和長, New TubingLengthCheckItem(TubingLengthCheckItemKeys.総和長))
                End If
                ' A positive kit group key shows the division uses a safety shutoff valve kit, so
                ' the kit-to-indoor length item is added.
                If OutdoorUnitDivision.SafetyShutoffValveKitGroupKey > 0 Then
                    _lengthCheckItems.Add(TubingLengthCheckItemKeys.安全しゃ断弁キット_室内機, New TubingLengthCheckItem(TubingLengthCheckItemKeys.安全しゃ断弁キット_室内機))
                End If
                '制約（冷媒量）
                If OutdoorUnitDivision Is Nothing OrElse Not OutdoorUnitDivision.LimitDensityDisableFlag Then
                    _lengthCheckItems.Add(TubingLengthCheckItemKeys.限界濃度, New TubingLengthCheckItem(TubingLengthCheckItemKeys.限界濃度))
                    _lengthCheckItems.Add(TubingLengthCheckItemKeys.限界濃度_最下階, New TubingLengthCheckItem(TubingLengthCheckItemKeys.限界濃度_最下階))
                End If

                ' The group keys in the first list check the maximum refrigerant amount only when
                ' not Gha. The four keys in the second Case check it unconditionally.
                Select Case OutdoorUnitDivision.GroupKey
                    Case OutdoorUnitGroupKeys.CS0B075, OutdoorUnitGroupKeys.CS0B077 _
                    , OutdoorUnitGroupKeys.CD0B083, OutdoorUnitGroupKeys.CD0B084, OutdoorUnitGroupKeys.MC0B085, OutdoorUnitGroupKeys.CD0B086 _
                    , OutdoorUnitGroupKeys.CD0B087, OutdoorUnitGroupKeys.CD0B088, OutdoorUnitGroupKeys.CD0B089, OutdoorUnitGroupKeys.CD0B090 _
                    , OutdoorUnitGroupKeys.CD0B091, OutdoorUnitGroupKeys.CD0B092, OutdoorUnitGroupKeys.CD0B093 _
                    , OutdoorUnitGroupKeys.MC2B094, OutdoorUnitGroupKeys.MC2B095, OutdoorUnitGroupKeys.MC2B096, OutdoorUnitGroupKeys.Old97 _
                    , OutdoorUnitGroupKeys.CS3B203 _
                    , OutdoorUnitGroupKeys.CS3B207, OutdoorUnitGroupKeys.CS3B208, OutdoorUnitGroupKeys.CS3B209 _
                    , OutdoorUnitGroupKeys.CS3B210, OutdoorUnitGroupKeys.CS3B211 _
                    , OutdoorUnitGroupKeys.CS3A221 _
                    , OutdoorUnitGroupKeys.CSB600, OutdoorUnitGroupKeys.CST600
                        If OutdoorUnitDivision.Type <> EnergyTypes.Gha Then
                            _lengthCheckItems.Add(TubingLengthCheckItemKeys.最大冷媒量, New TubingLengthCheckItem(TubingLengthCheckItemKeys.最大冷媒量))
                        End If
                    Case OutdoorUnitGroupKeys.CSB500, OutdoorUnitGroupKeys.CSA507, OutdoorUnitGroupKeys.CSTypeK1, OutdoorUnitGroupKeys.CSTypeB2
                        _lengthCheckItems.Add(TubingLengthCheckItemKeys.最大冷媒量, New TubingLengthCheckItem(TubingLengthCheckItemKeys.最大冷媒量))

                End Select

            End If

            ' Only item properties change inside the loop, never the dictionary itself, so
            ' enumerating it while computing values is allowed. Items are visited in insertion
            ' order, which later cases depend on.
            For Each lenCheckItem In _lengthCheckItems
                Dim item As TubingLengthCheckItem = _lengthCheckItems.Item(lenCheckItem.Key)

                Select Case item.ItemType
                    ' For RA2B060 and the four-unit group keys, the main length is the longest
                    ' GetRiserTubeLength among the tubes feeding the first indoor unit. Every
                    ' other system walks forward from _mainTube.
                    Case TubingLengthCheckItemKeys.メイン配管長
                        '主管配管長

                        If Me.GroupKey = OutdoorUnitGroupKeys.RA2B060 Then
                            If _indoorUnits.Count > 0 Then
                                ' Only the first indoor unit in the collection is examined, so the
                                ' result depends on that unit's incoming tubes alone. With no
                                ' indoor units, Value is left as constructed.
                                Dim item2 As IndoorUnit = _indoorUnits.ItemAt(0)
                                Dim mainLen1 As Double = 0
                                Dim item3 As Integer = 0
                                For item3 = 0 To item2.InItems.Count - 1
                                    If TypeOf item2.InItems.Item(item3) Is Tube Then
                                        Dim tb As Tube = CType(item2.InItems.Item(item3), Tube)
                                        If GetRiserTubeLength(tb) > mainLen1 Then
                                            mainLen1 = GetRiserTubeLength(tb)
                                        End If
                                    End If
                                Next
                                item.Value = mainLen1
                            End If
                        ElseIf (Me.GroupKey = OutdoorUnitGroupKeys.HA2C102 OrElse Me.GroupKey = OutdoorUnitGroupKeys.HA2C112 _
                        OrElse Me.GroupKey = OutdoorUnitGroupKeys.HA2C106 OrElse Me.GroupKey = OutdoorUnitGroupKeys.CSB503 OrElse Me.GroupKey = OutdoorUnitGroupKeys.CSA506) _
                        AndAlso Me.OutdoorUnits.Count = 4 Then
                            If _indoorUnits.Count > 0 Then
                                Dim item2 As IndoorUnit = _indoorUnits.ItemAt(0)
                                Dim mainLen1 As Double = 0
                                Dim item3 As Integer = 0
                                For item3 = 0 To item2.InItems.Count - 1
                                    If TypeOf item2.InItems.Item(item3) Is Tube Then
                                        Dim tb As Tube = CType(item2.InItems.Item(item3), Tube)
                                        If GetRiserTubeLength(tb) > mainLen1 Then
                                            mainLen1 = GetRiserTubeLength(tb)
                                        End If
                                    End If
                                Next
                                item.Value = mainLen1
                            End If
                        Else
                            ' The main length starts with _mainTube. If a reducer follows, it adds
                            ' the tube after the reducer and continues from that tube. If a branch
                            ' then follows, it adds the longest same-size run from that branch
                            ' toward any indoor unit. For example, main 20 + post-reducer 5 +
                            ' routes of 8 and 12 gives 20+5+12 = 37.
                            If Not Me._mainTube Is Nothing Then
                                Dim mainLen As Double = 0

                                Dim lastTube As Tube = Nothing

                                lastTube = _mainTube

                                mainLen = Me.GetRiserTubeLength(lastTube)

                                ' Only a reducer directly after the main tube, followed directly
                                ' by a tube, is followed. Any other shape stops the walk at
                                ' _mainTube.
                                If lastTube.OutItems.Count > 0 AndAlso GetObjectType(lastTube.OutItems(0)) = ObjectTypeKeys.レデューサー Then

                                    Dim reducer As Reducer = CType(lastTube.OutItems(0), Reducer)
                                    If reducer.OutItems.Count > 0 AndAlso GetObjectType(reducer.OutItems(0)) = ObjectTypeKeys.配管 Then
                                        mainLen += Me.GetRiserTubeLength(CType(reducer.OutItems(0), DocumentObjects.Tube))
                                        lastTube = CType(reducer.OutItems(0), Tube)
                                    End If

                                End If

                                ' Without a branch directly after the last main-run tube, the main
                                ' length is just the main tube (plus the post-reducer tube).
                                If lastTube.OutItems.Count > 0 AndAlso GetObjectType(lastTube.OutItems(0)) = ObjectTypeKeys.分岐菅 Then
                                    Dim branch As Branch = CType(lastTube.OutItems(0), Branch)
                                    Dim maxMainLen As Double = 0

                                    '第一分岐から各室内機へのルート比較
                                    For Each indoorUnit As IndoorUnit In _indoorUnits

                                        Dim firstBranchMainLen As Double = 0

                                        branch = CType(lastTube.OutItems(0), Branch)

                                        ' For each indoor unit, every tube between it and the
                                        ' first branch is tested. Only tubes sized like the main
                                        ' run count toward that unit's route.
                                        For Each tmpTube As Tube In Me.Connection.GetTopConnectedTubes(indoorUnit, branch)

                                            Dim equalFlg As Boolean = False

                                            ' In renewal mode, size equality is decided from the
                                            ' entered pipe size strings. Gas and liquid must both
                                            ' parse and match. The discharge size is compared too,
                                            ' but only when both discharge strings parse. A failed
                                            ' parse leaves the tube uncounted.
                                            If Me.OperationMode = OperationModeKeys.リニューアル Then
                                                Dim mainOilEq As Decimal
                                                Dim mainLiquidEq As Decimal
                                                Dim mainDischarge As Decimal
                                                Dim branchOilEq As Decimal
                                                Dim branchLiquidEq As Decimal

                                                If Decimal.TryParse(lastTube.RenewalGazPipe, mainOilEq) AndAlso Decimal.TryParse(lastTube.RenewalLiquidPipe, mainLiquidEq) AndAlso Decimal.TryParse(tmpTube.RenewalGazPipe, branchOilEq) AndAlso Decimal.TryParse(tmpTube.RenewalLiquidPipe, branchLiquidEq) Then

                                                    Dim branchDischarge As Decimal

                                                    If Decimal.TryParse(lastTube.RenewalDischargePipe, mainDischarge) AndAlso Decimal.TryParse(tmpTube.RenewalDischargePipe, branchDischarge) Then
                                                        If Decimal.Compare(mainOilEq, branchOilEq) = 0 AndAlso Decimal.Compare(mainLiquidEq, branchLiquidEq) = 0 AndAlso Decimal.Compare(mainDischarge, branchDischarge) = 0 Then

                                                            equalFlg = True

                                                        End If
                                                    Else
                                                        If Decimal.Compare(mainOilEq, branchOilEq) = 0 AndAlso Decimal.Compare(mainLiquidEq, branchLiquidEq) = 0 Then

                                                            equalFlg = True

                                                        End If
                                                    End If
                                                End If
                                            Else
                                                ' In normal mode, a tube matches when it uses the
                                                ' same master as the last main-run tube. If a
                                                ' reducer was followed, that is the post-reducer
                                                ' tube.
                                                If Not tmpTube.Master Is Nothing AndAlso tmpTube.Master.Equals(lastTube.Master) Then
                                                    equalFlg = True
                                                End If
                                            End If

                                            If equalFlg Then
                                                ' A tube that ends at an indoor unit or solenoid
                                                ' valve is the final drop to the unit and is not
                                                ' part of the main run. A tube with no out items is
                                                ' skipped as well.
                                                If tmpTube.OutItems.Count > 0 Then
                                                    '主管から見て最初のチューブ(室内機までのチューブは無視する)
                                                    Select Case GetObjectType(tmpTube.OutItems(0))
                                                        Case ObjectTypeKeys.室内機, ObjectTypeKeys.電磁弁
                                                        Case Else
                                                            firstBranchMainLen += GetRiserTubeLength(tmpTube)
                                                    End Select
                                                End If
                                            End If
                                        Next
                                        ' Routes are compared per indoor unit, so only the longest
                                        ' same-size run is added, not the sum over all units.
                                        maxMainLen = Math.Max(maxMainLen, firstBranchMainLen)
                                    Next
                                    mainLen += maxMainLen
                                End If
                                item.Value = mainLen
                            End If
                        End If

                        ' A division-specific main-tube limit takes precedence. Otherwise the
                        ' fixed A_main limit value is used.
                        If OutdoorUnitDivision.MaxMainTubeLength > 0 Then
                            item.MaxValue = OutdoorUnitDivision.MaxMainTubeLength
                        Else
                            item.MaxValue = CDbl(FixedDataObjects.FixedDatas.LimitValues.Item(LimitValueKeys.A_main))
                        End If


                    ' Both items take the longest value returned by
                    ' Connection.GetTopConnectedTubeLength over every object feeding every indoor
                    ' unit.
                    Case TubingLengthCheckItemKeys.最大配管長, TubingLengthCheckItemKeys.最大配管相当長
                        Dim maxLen As Double = 0

                        '室内機からの最大長をとる
                        For Each indoorUnit As IndoorUnit In _indoorUnits

                            For Each obj In indoorUnit.InItems

                                Dim tubeLen As Double

                                tubeLen = Me.Connection.GetTopConnectedTubeLength(obj, Nothing, False, Nothing)

                                If tubeLen > maxLen Then
                                    maxLen = tubeLen
                                End If
                            Next

                        Next

                        item.Value = maxLen

                        ' The equivalent length is the actual maximum scaled by
                        ' _measureCoefficient, with 0 treated as 1. For example, 80 with a
                        ' coefficient of 1.2 gives 96, checked against MaxEquivLength.
                        If item.ItemType = TubingLengthCheckItemKeys.最大配管相当長 Then
                            Dim coef As Double = _measureCoefficient
                            If coef = 0 Then
                                coef = 1
                            End If
                            item.Value *= coef
                            item.MaxValue = Me.OutdoorUnits.Typical.Master.MaxEquivLength
                        Else
                            item.MaxValue = Me.OutdoorUnits.Typical.Master.MaxTubeLength
                        End If

                        ' If the master defines a second limit and any tube in the system is
                        ' size-upped, that limit replaces the limit for both items.
                        If Me.OutdoorUnits.Typical.Master.MaxTubeLength2 > 0 Then
                            For Each tube As Tube In _tubes
                                If tube.SizeUpped Then
                                    item.MaxValue = Me.OutdoorUnits.Typical.Master.MaxTubeLength2
                                    Exit For
                                End If
                            Next
                        End If

                    ' Value is the spread between the longest and shortest indoor-unit routes
                    ' measured against _mainTube. For example, routes of 45, 32 and 20 give 25.
                    ' The result is also kept in riserRouteLength for the 室内間高低差 limit.
                    Case TubingLengthCheckItemKeys.第一分岐から最長最短
                        If Not _mainTube Is Nothing AndAlso _mainTube.OutItems.Count > 0 Then
                            Dim maxLen As Double = 0
                            Dim minLen As Double = Double.MaxValue
                            Dim startObj As Object = _mainTube.OutItems(0)
                            '室内機からの最大長をとる
                            For Each indoorUnit As IndoorUnit In _indoorUnits
                                Dim tubeLen As Double

                                tubeLen = Me.Connection.GetTopConnectedTubeLength(indoorUnit, _mainTube, False, Nothing)

                                If tubeLen > maxLen Then
                                    maxLen = tubeLen
                                End If
                                If tubeLen < minLen Then
                                    minLen = tubeLen
                                End If
                            Next
                            item.Value = maxLen - minLen
                        End If
                        ' This limit is set from the division even when the routes could not be
                        ' measured. The post-pass after the loop may replace it.
                        item.MaxValue = OutdoorUnitDivision.MaxFirstBranchLongestShortest

                        riserRouteLength = item.Value

                    ' Value is the longest indoor-unit route measured against _mainTube. The limit
                    ' prefers the typical master's MaxBranchToIndoor when positive and otherwise
                    ' uses the division's.
                    Case TubingLengthCheckItemKeys.第一分岐から室内機最大
                        If Not _mainTube Is Nothing AndAlso _mainTube.OutItems.Count > 0 Then
                            Dim maxLen As Double = 0

                            '室内機からの最大長をとる
                            For Each indoorUnit As IndoorUnit In _indoorUnits

                                Dim tubeLen As Double

                                tubeLen = Me.Connection.GetTopConnectedTubeLength(indoorUnit, _mainTube, False, Nothing)

                                If tubeLen > maxLen Then
                                    maxLen = tubeLen
                                End If
                            Next

                            item.Value = maxLen
                        End If
                        If Me.OutdoorUnits.Typical.Master.MaxBranchToIndoor > 0 Then
                            item.MaxValue = Me.OutdoorUnits.Typical.Master.MaxBranchToIndoor
                        Else
                            item.MaxValue = OutdoorUnitDivision.MaxBranchToIndoor
                        End If

                    ' For each indoor unit fed by a tube, the object at the far end of that tube's
                    ' run is found. Only a branch, header, 電動弁 or 集合分岐 there is measured. The two
                    ' items differ only in their limit source.
                    Case TubingLengthCheckItemKeys.分岐から室内機, TubingLengthCheckItemKeys.第二分岐から室内機
                        Dim maxLen As Double = 0

                        For Each indoorUnit As IndoorUnit In _indoorUnits

                            If indoorUnit.InItems.Count > 0 AndAlso TypeOf indoorUnit.InItems(0) Is Tube Then
                                Dim firstTube As Tube = CType(indoorUnit.InItems(0), Tube)

                                Dim obj As Object = Nothing
                                Dim checkObjType As ObjectTypeKeys = Me.Connection.GetTubeInsideConnectedObjectType(firstTube, obj, False)

                                Dim validObj As Boolean = False
                                Select Case checkObjType
                                    Case ObjectTypeKeys.分岐菅, ObjectTypeKeys.ヘッダー, ObjectTypeKeys.電動弁, ObjectTypeKeys.集合分岐
                                        validObj = True
                                    Case Else
                                End Select

                                If validObj Then
                                    Dim tubeLen As Double = Me.Connection.GetTopConnectedTubeLength(firstTube, checkObjType, False)

                                    If tubeLen > maxLen Then
                                        maxLen = tubeLen
                                    End If
                                End If
                            End If
                        Next

                        item.Value = maxLen

                        ' The branch item prefers the master limit and falls back to the division.
                        ' The second-branch item always uses MaxUpper2ndBranchToIndoorUnit.
                        If item.ItemType = TubingLengthCheckItemKeys.分岐から室内機 Then
                            If Me.OutdoorUnits.Typical.Master.MaxBranchToIndoor > 0 Then
                                item.MaxValue = Me.OutdoorUnits.Typical.Master.MaxBranchToIndoor
                            Else
                                item.MaxValue = OutdoorUnitDivision.MaxBranchToIndoor
                            End If
                        Else
                            item.MaxValue = Me.OutdoorUnits.Typical.Master.MaxUpper2ndBranchToIndoorUnit
                        End If

                    ' Each indoor unit is traced upward to a 電磁弁. The valve's first incoming tube
                    ' is then traced to a branch, header or 電動弁. The measured length runs from the
                    ' indoor unit to that object, so it includes the valve. Units with no valve
                    ' upstream are ignored.
                    Case TubingLengthCheckItemKeys.分岐_電磁弁_室内

                        Dim maxLen As Double = 0

                        For Each startObj As Object In Me.IndoorUnits

                            Dim flg As Boolean = False

                            Dim topObj As Object = Nothing
                            If Me.Connection.GetTopConnectedObjectType(startObj, ObjectTypeKeys.電磁弁, topObj) Then
                                flg = True
                            End If

                            If flg AndAlso Not topObj Is Nothing Then
                                Dim svItem As SolenoidValve = CType(topObj, SolenoidValve)
                                If svItem.InItems.Count > 0 AndAlso TypeOf svItem.InItems(0) Is Tube Then

                                    Dim firstTube As Tube = CType(svItem.InItems(0), Tube)

                                    Dim obj As Object = Nothing
                                    Dim checkObjType As ObjectTypeKeys = Me.Connection.GetTubeInsideConnectedObjectType(firstTube, obj, False)
                                    Dim validObj As Boolean = False
                                    Select Case checkObjType
                                        Case ObjectTypeKeys.分岐菅, ObjectTypeKeys.ヘッダー, ObjectTypeKeys.電動弁
                                            validObj = True
                                        Case Else
                                    End Select

                                    If validObj Then
                                        Dim tubeLen As Double = Me.Connection.GetTopConnectedTubeLength(startObj, obj, False, Nothing)

                                        If tubeLen > maxLen Then
                                            maxLen = tubeLen
                                        End If
                                    End If
                                End If
                            End If
                        Next

                        item.Value = maxLen

                        ' This item uses a fixed limit of 30 rather than one from master data.
                        item.MaxValue = 30

                    ' Picks the indoor unit with the largest absolute elevation, using _elevation
                    ' for units at 0, and keeps its sign. For example, unit elevations of -12, 0
                    ' and 8 with _elevation 5 compare as 12, 5 and 8, so Value becomes -12. On
                    ' ties the first unit wins.
                    Case TubingLengthCheckItemKeys.室外室内高低差
                        Dim maxElevation As Double = 0
                        Dim maxIndoorUnit As IndoorUnit = Nothing
                        Dim diff As Double = 0.0
                        For Each indoorUnit As IndoorUnit In _indoorUnits
                            diff = Math.Abs(indoorUnit.Elevation)
                            If diff = 0 Then
                                diff = Math.Abs(_elevation)
                            End If
                            If maxElevation < diff Then
                                maxElevation = diff
                                maxIndoorUnit = indoorUnit
                            End If
                        Next

                        diff = 0
                        If Not maxIndoorUnit Is Nothing Then
                            diff = maxIndoorUnit.Elevation
                        End If
                        ' If no unit was chosen, or the chosen unit's own elevation is 0, the
                        ' system elevation is used, matching the fallback in the loop.
                        If diff = 0 Then diff = _elevation

                        item.Value = diff

                        ' A non-negative value is checked against MaxElevation, plus a second
                        ' limit of 50 under PasswordManegement. A negative value is checked
                        ' against MinElevation and given a mark text.
                        If item.Value >= 0 Then
                            item.MaxValue = _outdoorUnits.Typical.Master.MaxElevation
                            If Me.OutdoorUnitDivision.PasswordManegement Then
                                item.MaxValue2 = 50
                            End If
                        Else
                            item.MaxValue = _outdoorUnits.Typical.Master.MinElevation
                            item.Mark = _root.TextManager.GetText(TextResourceKeys.配管長チェック_室外室内最大高低差, 3)
                        End If

                    ' MaxValue starts at 0 and may stay 0. This item is kept at the end even when
                    ' both limits are 0, unlike every other item.
                    Case TubingLengthCheckItemKeys.室内間高低差
                        '室内機の最大段差
                        Dim riserFlag As Boolean = False
                        item.MaxValue = 0
                        Dim maxElevation As Double
                        Select Case OutdoorUnitDivision.GroupKey
                            Case OutdoorUnitGroupKeys.CS0B075, OutdoorUnitGroupKeys.Old76, OutdoorUnitGroupKeys.CS0B077 _
                            , OutdoorUnitGroupKeys.CD0B083, OutdoorUnitGroupKeys.CD0B084, OutdoorUnitGroupKeys.MC0B085, OutdoorUnitGroupKeys.CD0B086 _
                            , OutdoorUnitGroupKeys.CD0B087, OutdoorUnitGroupKeys.CD0B088, OutdoorUnitGroupKeys.CD0B089, OutdoorUnitGroupKeys.CD0B090 _
                            , OutdoorUnitGroupKeys.CD0B091, OutdoorUnitGroupKeys.CD0B092, OutdoorUnitGroupKeys.CD0B093 _
                            , OutdoorUnitGroupKeys.MC2B094, OutdoorUnitGroupKeys.MC2B095, OutdoorUnitGroupKeys.MC2B096, OutdoorUnitGroupKeys.Old97
                                ' For these group keys, over 500 of total tubing shrinks the limit
                                ' linearly: 15 × (2 − total/500). For example, 600 gives 12, and
                                ' 1000 or more gives 0 after the floor. The mode-based limit below
                                ' is then skipped.
                                If totalTubeLength > 500 Then
                                    riserFlag = True
                                    item.MaxValue = 15 * (2 - totalTubeLength / 500)
                                    item.MaxValue = Math.Round(item.MaxValue, 2, MidpointRounding.AwayFromZero)
                                    If item.MaxValue < 0 Then
                                        item.MaxValue = 0
                                    End If
                                End If
                        End Select
                        ' In 直接 mode the master value is used as is. In 計算 mode the limit is 35 −
                        ' riserRouteLength/2, clamped to 0–15. For example, a spread of 30 gives
                        ' 20, clamped to 15, and a spread of 50 gives 10. Any other mode leaves 0.
                        If Not riserFlag Then
                            Select Case _outdoorUnits.Typical.Master.MaxElevationMode
                                Case MaxElevationModeKeys.直接
                                    item.MaxValue = _outdoorUnits.Typical.Master.MaxIndoorUnitsElevation

                                Case MaxElevationModeKeys.計算
                                    item.MaxValue = 35 - riserRouteLength / 2

                                    item.MaxValue = Math.Round(item.MaxValue, 2, MidpointRounding.AwayFromZero)

                                    ' 0m以下の場合０とする
                                    If item.MaxValue < 0 Then
                                        item.MaxValue = 0
                                    ElseIf item.MaxValue > 15 Then
                                        item.MaxValue = 15
                                    End If

                            End Select
                        End If
                        ' Compares every ordered pair of indoor units, using _elevation for units
                        ' at 0, and keeps the largest absolute difference. For example, 3, -2 and
                        ' 0 with _elevation 1 give 5. With fewer than two units the value stays 0.
                        maxElevation = 0
                        For Each indoorUnit As IndoorUnit In _indoorUnits
                            Dim elevation As Double = indoorUnit.Elevation
                            If elevation = 0 Then elevation = _elevation
                            For Each indoorUnit1 As IndoorUnit In _indoorUnits
                                If indoorUnit1 Is indoorUnit Then
                                    Continue For
                                End If
                                Dim elevation1 As Double = indoorUnit1.Elevation
                                If elevation1 = 0 Then elevation1 = _elevation
                                Dim diffElevation As Double = Math.Abs(elevation - elevation1)
                                If diffElevation > maxElevation Then
                                    maxElevation = diffElevation
                                End If

                            Next
                        Next

                        item.Value = maxElevation

                        ' AndAlso binds tighter than OrElse, so the condition is (division present
                        ' and PasswordManegement) or the 30 m vertical-interval rule. It reads the
                        ' already-computed 第一分岐から最長最短 value as HI.
                        If Not Me.OutdoorUnitDivision Is Nothing AndAlso Me.OutdoorUnitDivision.PasswordManegement _
                    OrElse Me.IsIndoorUnitVerticalInterval30m(Me.OutdoorUnitDivision) Then

                            If Not riserFlag AndAlso Me._lengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.第一分岐から最長最短) Then

                                Dim HI As Double = _lengthCheckItems(TubingLengthCheckItemKeys.第一分岐から最長最短).Value
                                Dim L1 As Double = 0
                                ' The limit L1 is 15 when the measured difference is at most 15.
                                ' Otherwise it is 30 while HI ≤ 30, or 52.5 − 0.75×HI floored at
                                ' 15. For example, HI 40 gives 22.5. Any limit above 15 also gets
                                ' a second limit of 15.
                                If maxElevation <= 15 Then
                                    L1 = 15
                                Else
                                    If HI <= 30 Then
                                        L1 = 30
                                    Else
                                        L1 = 52.5 - 3 / 4 * HI
                                        If L1 < 15 Then
                                            L1 = 15
                                        End If
                                    End If
                                End If

                                item.MaxValue = Math.Round(L1, 2, MidpointRounding.AwayFromZero)
                                If item.MaxValue > 15 Then
                                    item.MaxValue2 = 15
                                End If

                            End If

                        End If

                    ' The limit is a fixed 10. Starting at Double.MinValue is harmless because the
                    ' early exit guarantees at least one outdoor unit, so Value always comes from
                    ' a measurement.
                    Case TubingLengthCheckItemKeys.各室外機から第一分岐最大
                        item.MaxValue = 10

                        Dim maxLen As Double = Double.MinValue

                        For Each outdoorUnit As OutdoorUnit In _outdoorUnits
                            Dim tubeLen As Double = Me.Connection.GetOutdoorUnitFromFirstBranchMax(outdoorUnit, False, Nothing, Nothing)

                            If tubeLen > maxLen Then
                                maxLen = tubeLen
                            End If
                        Next

                        item.Value = maxLen

                    ' Value is the totalTubeLength computed at the top, so it includes vertical
                    ' runs in plan view. The set outdoor unit's limit wins when positive.
                    Case TubingLengthCheckItemKeys.総和長

                        item.Value = totalTubeLength

                        If Not Me.SetOutdoorUnit Is Nothing AndAlso Me.SetOutdoorUnit.MaxTotalTubeLength > 0 Then
                            item.MaxValue = Me.SetOutdoorUnit.MaxTotalTubeLength
                        Else
                            item.MaxValue = Me.OutdoorUnits.Typical.Master.MaxTotalTubeLength
                        End If
                    ' Takes the longest route from any indoor unit up to its safety shutoff valve
                    ' kit, as Decimal. Units with no kit upstream are skipped.
                    Case TubingLengthCheckItemKeys.安全しゃ断弁キット_室内機
                        '安全シャットオフ弁 から 室内機 までのチューブ長
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso IsUXEquipment1600 Then
                            Dim svLen As Decimal = 0D
                            For Each indoorUnit As IndoorUnit In Me.IndoorUnits
                                Dim obj As Object = Nothing
                                If Me.Connection.GetTopConnectedObjectType(indoorUnit, ObjectTypeKeys.安全しゃ断弁キット, obj) Then
                                    '最もはなれているものを検索
                                    Dim tubeLen As New Decimal(Me.Connection.GetTopConnectedTubeLength(indoorUnit, obj, False, Nothing))

                                    If tubeLen > svLen Then
                                        svLen = tubeLen
                                    End If
                                End If
                            Next

                            item.Value = svLen

                            If Not Me.SetOutdoorUnit Is Nothing AndAlso Me.SetOutdoorUnit.Max_SSV_IU_TubeLength > 0 Then
                                item.MaxValue = Me.SetOutdoorUnit.Max_SSV_IU_TubeLength
                            Else
                                item.MaxValue = Me.OutdoorUnits.Typical.Master.Max_SSV_IU_TubeLength
                            End If
                        End If
                    ' Both density items take their values from the base calculations and their
                    ' limits from the fixed Limit and Bottom_Limit values.
                    Case TubingLengthCheckItemKeys.限界濃度
                        '密度制約(上限)
                        item.Value = CalcLimitDensity()
                        item.MaxValue = ConvertValue.ToDouble(FixedDataObjects.FixedDatas.LimitValues.Item(LimitValueKeys.Limit))
                    Case TubingLengthCheckItemKeys.限界濃度_最下階
                        '密度制約(下限)
                        item.Value = CalcBottomLimitDensity()
                        item.MaxValue = ConvertValue.ToDouble(FixedDataObjects.FixedDatas.LimitValues.Item(LimitValueKeys.Bottom_Limit))
                    ' The limit arrays are indexed by outdoor-unit count minus one, capped at four
                    ' units. For example, three units read index 2. The set outdoor unit's array
                    ' is tried first and then its division's. Without a set unit, the typical
                    ' master and then the system division are used.
                    Case TubingLengthCheckItemKeys.最大冷媒量
                        Dim icount As Integer = Me._outdoorUnits.Count
                        If icount < 0 Then
                            icount = 1
                        ElseIf icount > 4 Then
                            icount = 4
                        End If
                        item.MaxValue = 0
                        If Not Me.SetOutdoorUnit Is Nothing Then
                            If Me.SetOutdoorUnit.MaxRefrigerantAmount(icount - 1) > 0 Then
                                item.MaxValue = Me.SetOutdoorUnit.MaxRefrigerantAmount(icount - 1)
                            Else
                                item.MaxValue = Me.SetOutdoorUnit.Division.MaxRefrigerantAmount(icount - 1)
                            End If
                        Else
                            If Me.OutdoorUnits.Typical.Master.MaxRefrigerantAmount(icount - 1) > 0 Then
                                item.MaxValue = Me.OutdoorUnits.Typical.Master.MaxRefrigerantAmount(icount - 1)
                            Else
                                item.MaxValue = Me.OutdoorUnitDivision.MaxRefrigerantAmount(icount - 1)
                            End If
                        End If
                        ' Value is the whole-system amount including the outdoor units' initial
                        ' charge (sysNumber 0).
                        item.Value = GetRefrigerantAmount(False, 0)
                    ' Value is the spread between the longest and shortest outdoor-unit connection
                    ' pipes measured up to InMainTube. For example, 12, 7 and 9 give 5.
                    Case TubingLengthCheckItemKeys.室外接続配管最長最短

                        Dim maxLen2 As Double = Double.MinValue
                        Dim minLen2 As Double = Double.MaxValue

                        For Each outdoorUnit As OutdoorUnit In _outdoorUnits
                            Dim len2 As Double = Me.Connection.GetBottomConnectedTubeLength(outdoorUnit, False, Me.InMainTube)

                            If len2 > maxLen2 Then
                                maxLen2 = len2
                            End If

                            If len2 < minLen2 Then
                                minLen2 = len2
                            End If

                        Next

                        item.Value = maxLen2 - minLen2

                        ' Uses the same fallback order as the condition that added the item: the
                        ' division's limit first, then the set unit's division.
                        item.MaxValue = OutdoorUnitDivision.MaxOutdoorPipingLongestShortest

                        If item.MaxValue = 0 Then
                            If Not Me.SetOutdoorUnit Is Nothing AndAlso Me.SetOutdoorUnit.Division.MaxOutdoorPipingLongestShortest > 0 Then
                                item.MaxValue = Me.SetOutdoorUnit.Division.MaxOutdoorPipingLongestShortest
                            End If
                        End If

                End Select
            Next
        Else
            '一括制御

            Me.RefreshEq1600TubesAndBranches()

            ' RefreshEq1600TubesAndBranches has been called before this point, and the loop below
            ' reads _eq1600Tubes1, _eq1600Tubes2 and _eq1600Ous1. Subsystem 1 writes to
            ' _lengthCheckItems and subsystem 2 to _eqLengthCheckItems2, each with the same fixed
            ' seven keys.
            _lengthCheckItems.Add(TubingLengthCheckItemKeys.最大配管長, New TubingLengthCheckItem(TubingLengthCheckItemKeys.最大配管長))
            _lengthCheckItems.Add(TubingLengthCheckItemKeys.最大配管相当長, New TubingLengthCheckItem(TubingLengthCheckItemKeys.最大配管相当長))
            _lengthCheckItems.Add(TubingLengthCheckItemKeys.各室外機から第一分岐最大, New TubingLengthCheckItem(TubingLengthCheckItemKeys.各室外機から第一分岐最大))
            _lengthCheckItems.Add(TubingLengthCheckItemKeys.室外室内高低差, New TubingLengthCheckItem(TubingLengthCheckItemKeys.室外室内高低差))
            _lengthCheckItems.Add(TubingLengthCheckItemKeys.限界濃度, New TubingLengthCheckItem(TubingLengthCheckItemKeys.限界濃度))
            _lengthCheckItems.Add(TubingLengthCheckItemKeys.限界濃度_最下階, New TubingLengthCheckItem(TubingLengthCheckItemKeys.限界濃度_最下階))
            _lengthCheckItems.Add(TubingLengthCheckItemKeys.最大冷媒量, New TubingLengthCheckItem(TubingLengthCheckItemKeys.最大冷媒量))

            _eqLengthCheckItems2.Add(TubingLengthCheckItemKeys.最大配管長, New TubingLengthCheckItem(TubingLengthCheckItemKeys.最大配管長))
            _eqLengthCheckItems2.Add(TubingLengthCheckItemKeys.最大配管相当長, New TubingLengthCheckItem(TubingLengthCheckItemKeys.最大配管相当長))
            _eqLengthCheckItems2.Add(TubingLengthCheckItemKeys.各室外機から第一分岐最大, New TubingLengthCheckItem(TubingLengthCheckItemKeys.各室外機から第一分岐最大))
            _eqLengthCheckItems2.Add(TubingLengthCheckItemKeys.室外室内高低差, New TubingLengthCheckItem(TubingLengthCheckItemKeys.室外室内高低差))
            _eqLengthCheckItems2.Add(TubingLengthCheckItemKeys.限界濃度, New TubingLengthCheckItem(TubingLengthCheckItemKeys.限界濃度))
            _eqLengthCheckItems2.Add(TubingLengthCheckItemKeys.限界濃度_最下階, New TubingLengthCheckItem(TubingLengthCheckItemKeys.限界濃度_最下階))
            _eqLengthCheckItems2.Add(TubingLengthCheckItemKeys.最大冷媒量, New TubingLengthCheckItem(TubingLengthCheckItemKeys.最大冷媒量))

            ' Pass 1 uses _eq1600Tubes1 and the units in _eq1600Ous1. Pass 2 uses _eq1600Tubes2
            ' and every outdoor unit not in _eq1600Ous1. The unit list is copied, so clearing it
            ' for pass 2 leaves _eq1600Ous1 untouched.
            For i As Integer = 1 To 2

                Dim checkItems As Dictionary(Of TubingLengthCheckItemKeys, TubingLengthCheckItem) = _lengthCheckItems
                Dim eq1600Tubes As Tubes = _eq1600Tubes1
                Dim eq1600Ous As New List(Of OutdoorUnit)

                eq1600Ous.AddRange(_eq1600Ous1)

                If i = 2 Then
                    checkItems = _eqLengthCheckItems2
                    eq1600Tubes = _eq1600Tubes2
                    eq1600Ous.Clear()
                    For Each outdoorUnit As OutdoorUnit In Me.OutdoorUnits
                        If Not _eq1600Ous1.Contains(outdoorUnit) Then
                            eq1600Ous.Add(outdoorUnit)
                        End If
                    Next

                End If

                For Each lenCheckItem In checkItems
                    Dim item As TubingLengthCheckItem = checkItems.Item(lenCheckItem.Key)

                    Select Case item.ItemType
                        ' Only indoor-unit inputs that are tubes belonging to this subsystem's
                        ' tube set are measured. The size-up test also looks only at this
                        ' subsystem's tubes, so each pass can get a different limit.
                        Case TubingLengthCheckItemKeys.最大配管長, TubingLengthCheckItemKeys.最大配管相当長
                            Dim maxLen As Double = 0

                            '室内機からの最大長をとる
                            For Each indoorUnit As IndoorUnit In _indoorUnits
                                For Each inItem As Object In indoorUnit.InItems
                                    Dim tube As Tube = TryCast(inItem, Tube)
                                    If Not tube Is Nothing AndAlso eq1600Tubes.Contains(tube.Key) Then
                                        Dim tubeLen As Double

                                        tubeLen = Me.Connection.GetTopConnectedTubeLength(tube, Nothing, False, Nothing)

                                        If tubeLen > maxLen Then
                                            maxLen = tubeLen
                                        End If
                                    End If
                                Next

                            Next

                            item.Value = maxLen

                            If item.ItemType = TubingLengthCheckItemKeys.最大配管相当長 Then
                                Dim coef As Double = _measureCoefficient
                                If coef = 0 Then
                                    coef = 1
                                End If
                                item.Value *= coef
                                item.MaxValue = Me.OutdoorUnits.Typical.Master.MaxEquivLength
                            Else
                                item.MaxValue = Me.OutdoorUnits.Typical.Master.MaxTubeLength
                            End If

                            If Me.OutdoorUnits.Typical.Master.MaxTubeLength2 > 0 Then
                                For Each tube As Tube In eq1600Tubes
                                    If tube.SizeUpped Then
                                        item.MaxValue = Me.OutdoorUnits.Typical.Master.MaxTubeLength2
                                        Exit For
                                    End If
                                Next
                            End If

                        ' Unlike the non-UX case, this starts at 0, so a subsystem with no outdoor
                        ' units reports 0.
                        Case TubingLengthCheckItemKeys.各室外機から第一分岐最大
                            item.MaxValue = 10

                            Dim maxLen As Double = 0

                            For Each outdoorUnit As OutdoorUnit In eq1600Ous
                                Dim tubeLen As Double

                                tubeLen = Me.Connection.GetOutdoorUnitFromFirstBranchMax(outdoorUnit, False, Nothing, Nothing)

                                If tubeLen > maxLen Then
                                    maxLen = tubeLen
                                End If
                            Next

                            item.Value = maxLen

                        ' Same rule as the non-UX elevation item, over all indoor units. Both
                        ' subsystems therefore receive the same value and limits.
                        Case TubingLengthCheckItemKeys.室外室内高低差
                            Dim maxElevation As Double = 0
                            Dim maxIndoorUnit As IndoorUnit = Nothing
                            Dim diff As Double = 0.0
                            For Each indoorUnit As IndoorUnit In _indoorUnits
                                diff = Math.Abs(indoorUnit.Elevation)
                                If diff = 0 Then
                                    diff = Math.Abs(_elevation)
                                End If
                                If maxElevation < diff Then
                                    maxElevation = diff
                                    maxIndoorUnit = indoorUnit
                                End If
                            Next

                            diff = 0
                            If Not maxIndoorUnit Is Nothing Then
                                diff = maxIndoorUnit.Elevation
                            End If
                            If diff = 0 Then diff = _elevation

                            item.Value = diff

                            If item.Value >= 0 Then
                                item.MaxValue = _outdoorUnits.Typical.Master.MaxElevation
                                If Me.OutdoorUnitDivision.PasswordManegement Then
                                    item.MaxValue2 = 50
                                End If
                            Else
                                item.MaxValue = _outdoorUnits.Typical.Master.MinElevation
                                item.Mark = _root.TextManager.GetText(TextResourceKeys.配管長チェック_室外室内最大高低差, 3)
                            End If

                        ' The density values are computed for the whole system and copied into
                        ' both subsystems' items.
                        Case TubingLengthCheckItemKeys.限界濃度
                            '密度制約(上限)
                            item.Value = CalcLimitDensity()
                            item.MaxValue = ConvertValue.ToDouble(FixedDataObjects.FixedDatas.LimitValues.Item(LimitValueKeys.Limit))
                        Case TubingLengthCheckItemKeys.限界濃度_最下階
                            '密度制約(下限)
                            item.Value = CalcBottomLimitDensity()
                            item.MaxValue = ConvertValue.ToDouble(FixedDataObjects.FixedDatas.LimitValues.Item(LimitValueKeys.Bottom_Limit))
                        ' Each subsystem is allowed half of the four-unit entry (index 3) of the
                        ' set outdoor unit division's array. Its Value is the subsystem amount
                        ' from GetRefrigerantAmount(False, i).
                        Case TubingLengthCheckItemKeys.最大冷媒量
                            item.MaxValue = Me.SetOutdoorUnit.Division.MaxRefrigerantAmount(3) / 2
                            item.Value = GetRefrigerantAmount(False, i)
                    End Select
                Next
            Next
        End If

        ' This runs after all items are computed, so it overrides the first-branch limit set in
        ' the loop. The limit comes from the indoor-indoor elevation: 50 when HI ≤ 15, 30 when HI
        ' > 30, otherwise 70 − 4/3×HI rounded. For example, HI 21 gives 42. The condition groups
        ' the same way as the one inside the 室内間高低差 case.
        If Not Me.OutdoorUnitDivision Is Nothing AndAlso Me.OutdoorUnitDivision.PasswordManegement _
        OrElse Me.IsIndoorUnitVerticalInterval30m(Me.OutdoorUnitDivision) Then
            If _lengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.第一分岐から最長最短) AndAlso Me.OutdoorUnitDivision.GroupKey <> OutdoorUnitGroupKeys.ChAdaptor Then

                Dim item As TubingLengthCheckItem = _lengthCheckItems(TubingLengthCheckItemKeys.第一分岐から最長最短)
                If _lengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.室内間高低差) Then
                    Dim HI As Double = _lengthCheckItems(TubingLengthCheckItemKeys.室内間高低差).Value
                    Dim L1 As Double
                    Select Case HI
                        Case Is <= 15
                            item.MaxValue = 50
                        Case Is > 30
                            item.MaxValue = 30
                        Case Else
                            L1 = 70 - 4 / 3 * HI
                            item.MaxValue = Math.Round(L1, 2, MidpointRounding.AwayFromZero)
                    End Select
                End If

            End If

        End If


        ' Applies only when the division is a 70 m target and the outdoor-indoor elevation item
        ' already reports an error under the limits set so far. The limits are then relaxed to
        ' 70/50, and the first-branch and indoor-indoor limits are tightened to 30 and 8.
        If Me.IsOver70mTarget(CType(Me.OutdoorUnitDivisionID, OutdoorUnitDivisionKeys)) _
            AndAlso _lengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.室外室内高低差) _
            AndAlso _lengthCheckItems(TubingLengthCheckItemKeys.室外室内高低差).IsError Then
            '最大高低差70m
            _lengthCheckItems(TubingLengthCheckItemKeys.室外室内高低差).MaxValue = 70
            _lengthCheckItems(TubingLengthCheckItemKeys.室外室内高低差).MaxValue2 = 50
            If _lengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.第一分岐から最長最短) Then
                _lengthCheckItems(TubingLengthCheckItemKeys.第一分岐から最長最短).MaxValue = 30
            End If
            If _lengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.室内間高低差) Then
                _lengthCheckItems(TubingLengthCheckItemKeys.室内間高低差).MaxValue = 8
            End If

        End If

        '上限が設定されていない項目は除外する
        Dim removeKeys As New List(Of TubingLengthCheckItemKeys)
        ' Keys are collected first and removed afterwards, because removing from a Dictionary
        ' while enumerating its Keys makes the enumerator throw.
        For Each key As TubingLengthCheckItemKeys In Me.LengthCheckItems.Keys
            ' An item is dropped only when both limits are 0. 室内間高低差 is exempt because a computed
            ' limit of 0 is a real limit for it.
            If Me.LengthCheckItems(key).MaxValue = 0 AndAlso Me.LengthCheckItems(key).MaxValue2 = 0 AndAlso key <> TubingLengthCheckItemKeys.室内間高低差 Then
                removeKeys.Add(key)
            End If
        Next
        For Each key As TubingLengthCheckItemKeys In removeKeys
            Me.LengthCheckItems.Remove(key)
        Next

        ' Listeners are notified only after all values, limits and removals are final.
        RaiseResultChanged()

    End Sub

    ''' <summary>
    ''' With sysNumber 0 the result is the whole system: outdoor initial charges plus ice-storage
    ''' refrigerant plus the additional charge. With sysNumber 1 or 2 on UX 1600 equipment, the tail
    ''' recomputes for one subsystem only. lessInitialCharge drops only the outdoor units' initial
    ''' charge; the ice-storage amount is always included.
    ''' </summary>
    Public Overrides Function GetRefrigerantAmount(Optional ByVal lessInitialCharge As Boolean = False, Optional ByVal sysNumber As Integer = 0) As Double
        If OutdoorUnitDivision Is Nothing Then
            Return 0

        End If

        ' oneCount is not read anywhere in this method.
        Dim oneCount As Double = Me.RoomCapacity
        Dim initialValue As Double

        Dim outdoorInitialCharge As Double = 0.0

        If Not lessInitialCharge Then
            For Each outdoorUnit As OutdoorUnit In _outdoorUnits
                outdoorInitialCharge += outdoorUnit.Master.InitialCharge
            Next
        End If

        For Each iceUnit As IceThermalStorageUnit In _iceThermalStorageUnits

            outdoorInitialCharge += iceUnit.Master.InitialRefrigerant

        Next

        initialValue = outdoorInitialCharge

        Dim addLen As Double = 0.0
        Dim totalTubeLen As Double = 0.0

        ' In renewal mode each tube's per-length charge comes from its entered liquid pipe size,
        ' and non-numeric entries add nothing. In normal mode each length is first rounded to 0.1
        ' and multiplied by the master's charge for the division's AddChargeIndex. totalTubeLen
        ' sums the same lengths in both modes.
        If Me.OperationMode = OperationModeKeys.リニューアル Then
            For Each tube As Tube In _tubes
                If IsNumeric(tube.RenewalLiquidPipe) Then
                    addLen += CDbl(GetAddChargeValue(CDec(tube.RenewalLiquidPipe))) * tube.Length
                End If
                totalTubeLen += tube.Length
            Next
        Else
            Dim tubeLen As Double
            For Each tube As Tube In _tubes
                tubeLen = System.Math.Round(tube.Length, 1, MidpointRounding.AwayFromZero)
                If Not tube.Master Is Nothing Then
                    addLen += tubeLen * tube.Master.AddCharge(OutdoorUnitDivision.AddChargeIndex)
                End If
                totalTubeLen += tubeLen

            Next
        End If

        '上り下り追加充填量
        addLen += Me.GetAdditionalCharge_RiserUpDown(totalTubeLen)

        '基本冷媒量分を差し引く
        If Not OutdoorUnitDivision.IsMulti AndAlso OutdoorUnits.Typical.Master.NonFillupLength = 0 Then
            ' For single systems without a non-fill length, the basic refrigerant already in the
            ' unit is subtracted, floored at 0.
            If addLen < OutdoorUnits.Typical.Master.BasicRefrigerant Then
                addLen = 0
            Else
                addLen -= OutdoorUnits.Typical.Master.BasicRefrigerant
            End If
        End If

        ' Up to NonFillupLength of total tubing needs no addition at all. This also covers zero
        ' tubing when NonFillupLength is 0. Beyond it, a positive AdditionalCharge replaces the
        ' per-tube sum with (total − NonFillupLength) × AdditionalCharge / 1000. For example, 50
        ' and 30 with 20 gives 0.4.
        If totalTubeLen <= OutdoorUnits.Typical.Master.NonFillupLength Then
            addLen = 0
        Else
            If OutdoorUnits.Typical.Master.AdditionalCharge > 0 Then
                If totalTubeLen > OutdoorUnits.Typical.Master.NonFillupLength Then
                    addLen = (totalTubeLen - OutdoorUnits.Typical.Master.NonFillupLength) * OutdoorUnits.Typical.Master.AdditionalCharge / 1000
                Else
                    addLen = 0
                End If
            End If
        End If

        ' Per-unit additions are added after the non-fill rule, so they apply even when the tubing
        ' needs no extra charge.
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            For Each outdoorUnit As OutdoorUnit In _outdoorUnits
                If Not outdoorUnit.Master Is Nothing AndAlso outdoorUnit.Master.AddChargePerUnit > 0 Then
                    addLen += outdoorUnit.Master.AddChargePerUnit
                End If
            Next
        End If

        For Each outdoorUnit As OutdoorUnit In _outdoorUnits
            If Not outdoorUnit.Master Is Nothing Then
                If outdoorUnit.Master.AdditionalChargeEveryOutdoorUnit > 0 Then
                    addLen += outdoorUnit.Master.AdditionalChargeEveryOutdoorUnit
                End If

                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso IsUXEquipment1600 AndAlso outdoorUnit.Master.AddRefrigerant > 0 Then
                    addLen += outdoorUnit.Master.AddRefrigerant
                End If
            End If
        Next

        ' For these domestic UX 1600 groups, the indoor correction is 0.1 × each unit's cooling
        ' capacity plus 0.3. For example, capacities of 5.6 and 4.5 give 1.31. A division with a
        ' correction pattern key uses GetIndoorUnitRefrigerantAmount instead.
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso IsUXEquipment1600 Then
            Select Case OutdoorUnitDivision.GroupKey
                Case OutdoorUnitGroupKeys.CS0B075, OutdoorUnitGroupKeys.Old76, OutdoorUnitGroupKeys.CS0B077 _
                , OutdoorUnitGroupKeys.CD0B083, OutdoorUnitGroupKeys.CD0B084 _
                , OutdoorUnitGroupKeys.CD0B087, OutdoorUnitGroupKeys.CD0B088, OutdoorUnitGroupKeys.CD0B089 _
                , OutdoorUnitGroupKeys.CD0B090, OutdoorUnitGroupKeys.CD0B091, OutdoorUnitGroupKeys.CD0B092, OutdoorUnitGroupKeys.CD0B093 _
                , OutdoorUnitGroupKeys.MC2B096, OutdoorUnitGroupKeys.Old97 _
                , OutdoorUnitGroupKeys.CSB600, OutdoorUnitGroupKeys.CST600
                    If OutdoorUnitDivision.IndoorUnitCorrectionRefrigerantAmountPatternKey = 0 Then
                        For Each indoorUnit As IndoorUnit In _indoorUnits
                            addLen += indoorUnit.GetCapacity(CoolHeatKeys.冷房) * 0.1
                        Next
                        addLen += 0.3
                    Else
                        addLen += GetIndoorUnitRefrigerantAmount()
                    End If
                Case OutdoorUnitGroupKeys.CSB500, OutdoorUnitGroupKeys.CSTypeK1
            End Select
        End If

        ' This is the whole-system result. The subsystem branch below discards it and builds a new
        ' one.
        Dim r As Double = initialValue + addLen + GetSystemRefrigerantAddCharge()

        ' The subsystem amount counts initial charges and per-unit additions only for the outdoor
        ' units in that subsystem, and tube charge only for that subsystem's tubes. It does not
        ' apply the riser, basic-amount or non-fill rules used above.
        If Me.IsUXEquipment1600 AndAlso sysNumber <> 0 Then
            initialValue = 0
            If Not lessInitialCharge Then
                For Each outdoorUnit As OutdoorUnit In _outdoorUnits
                    If (sysNumber = 1 AndAlso _eq1600Ous1.Contains(outdoorUnit)) OrElse (sysNumber = 2 AndAlso Not _eq1600Ous1.Contains(outdoorUnit)) Then
                        initialValue += outdoorUnit.Master.InitialCharge
                    End If
                Next
            End If

            addLen = 0
            totalTubeLen = 0

            Dim sysTubes As Tubes = _eq1600Tubes1
            If sysNumber = 2 Then
                sysTubes = _eq1600Tubes2
            End If

            If Me.OperationMode = OperationModeKeys.リニューアル Then
                For Each tube As Tube In sysTubes
                    If IsNumeric(tube.RenewalLiquidPipe) Then
                        addLen += CDbl(GetAddChargeValue(CDec(tube.RenewalLiquidPipe))) * tube.Length
                    End If
                    totalTubeLen += tube.Length
                Next
            Else
                Dim tubeLen As Double
                For Each tube As Tube In sysTubes
                    tubeLen = System.Math.Round(tube.Length, 1, MidpointRounding.AwayFromZero)
                    If Not tube.Master Is Nothing Then
                        addLen += tubeLen * tube.Master.AddCharge(OutdoorUnitDivision.AddChargeIndex)
                    End If
                    totalTubeLen += tubeLen

                Next
            End If

            For Each outdoorUnit As OutdoorUnit In _outdoorUnits
                If Not outdoorUnit.Master Is Nothing Then
                    If (sysNumber = 1 AndAlso _eq1600Ous1.Contains(outdoorUnit)) OrElse (sysNumber = 2 AndAlso Not _eq1600Ous1.Contains(outdoorUnit)) Then
                        If outdoorUnit.Master.AdditionalChargeEveryOutdoorUnit > 0 Then
                            addLen += outdoorUnit.Master.AdditionalChargeEveryOutdoorUnit
                        End If

                        If outdoorUnit.Master.AddRefrigerant > 0 Then
                            addLen += outdoorUnit.Master.AddRefrigerant
                        End If
                    End If
                End If
            Next

            ' The indoor correction is computed over all indoor units and split evenly between the
            ' two subsystems. For example, 1.01 of capacity charge plus 0.3 gives 0.655 each.
            Dim indoorCharge As Double = 0
            For Each indoorUnit As IndoorUnit In _indoorUnits
                indoorCharge += indoorUnit.GetCapacity(CoolHeatKeys.冷房) * 0.1
            Next

            addLen += (indoorCharge + 0.3) / 2

            ' The system-level addition is halved as well, so the two subsystem totals share it
            ' equally.
            r = initialValue + addLen + GetSystemRefrigerantAddCharge() / 2

        End If
        Return r

    End Function

    ''' <summary>
    ''' Returns the first entry in FixedDatas.Branches that passes every filter: generation, group
    ''' key, new-branch and W-multi flags, in/out side, capacity and gas pipe size. It returns
    ''' Nothing when no entry passes. Because the first match wins, the order of the fixed branch
    ''' table decides which fitting is chosen.
    ''' </summary>
    Public Overrides Function SetBranchSize(capacity As Double, br As Branch) As FixedDataObjects.FixedBranch

        Dim ret As FixedDataObjects.FixedBranch = Nothing
        Dim sizeUp As Boolean = False

        ' The side mask is 1 for a branch connected to an outdoor unit in a multi-outdoor system
        ' and 2 otherwise. It is tested bitwise against InOutSwitch below.
        Dim inout As Integer = If(br.IsConnectOutdoorUnit And _outdoorUnits.Count > 1, 1, 2)

        ' Whether the branch sits on a 3-way line is read from its first incoming item. A branch
        ' with no incoming items uses its first outgoing item instead.
        Dim for3WayBranch As Boolean = False
        If br.InItems.Count > 0 Then
            '入りチューブ配管から3way分岐の確認
            If CType(br.InItems(0), DocumentObjects.Tube).Type = TubeTypes._3Way Then
                for3WayBranch = True
            End If
        Else
            If br.OutItems.Count > 0 AndAlso CType(br.OutItems(0), DocumentObjects.Tube).Type = TubeTypes._3Way Then
                for3WayBranch = True
            End If
        End If

        ' Finds the largest gas pipe size among the incoming tube and all outgoing tubes. Normal
        ' mode uses master data and other modes use parsed renewal sizes. sizeUp comes from the
        ' tube that set the maximum; with equal sizes, the first such tube wins.
        Dim maxGasPipeSize As Decimal = 0D

        If br.InItems.Count > 0 AndAlso TypeOf br.InItems(0) Is Tube Then
            Dim tube As Tube = CType(br.InItems(0), Tube)
            If Me.OperationMode = OperationModeKeys.通常 Then
                If Not tube.Master Is Nothing AndAlso tube.Master.GasPipeSize > maxGasPipeSize Then
                    maxGasPipeSize = tube.Master.GasPipeSize
                    sizeUp = tube.SizeUpped
                End If
            Else
                If IsNumeric(tube.RenewalGazPipe) Then
                    Dim gasPipeSize As Decimal = CDec(tube.RenewalGazPipe)
                    If gasPipeSize > maxGasPipeSize Then
                        maxGasPipeSize = gasPipeSize
                        sizeUp = tube.SizeUpped
                    End If
                End If
            End If
        End If
        If br.OutItems.Count > 0 Then
            For i As Integer = 0 To br.OutItems.Count - 1
                If TypeOf br.OutItems(i) Is Tube Then
                    Dim tube As Tube = CType(br.OutItems(i), Tube)
                    If Me.OperationMode = OperationModeKeys.通常 Then
                        If Not tube.Master Is Nothing AndAlso tube.Master.GasPipeSize > maxGasPipeSize Then
                            maxGasPipeSize = tube.Master.GasPipeSize
                            sizeUp = tube.SizeUpped
                        End If
                    Else
                        If IsNumeric(tube.RenewalGazPipe) Then
                            Dim gasPipeSize As Decimal = CDec(tube.RenewalGazPipe)
                            If gasPipeSize > maxGasPipeSize Then
                                maxGasPipeSize = gasPipeSize
                                sizeUp = tube.SizeUpped
                            End If
                        End If
                    End If
                End If
            Next
        End If
        For Each fBr As FixedDataObjects.FixedBranch In FixedDataObjects.FixedDatas.Branches
            Dim selX As Boolean = False
            Dim mainX As Boolean = False

            ' Generation 0 entries are always eligible. Generation 2 entries are used with the
            ' new-branch settings, and generation 1 entries otherwise.
            If Me.OutdoorUnitDivision.NewBranchFlag AndAlso Me.UseNewBranchFlag Then
                If fBr.GenerationNumber = 0 OrElse fBr.GenerationNumber = 2 Then
                    mainX = True
                End If
            Else
                If fBr.GenerationNumber = 0 OrElse fBr.GenerationNumber = 1 Then
                    mainX = True
                End If
            End If

            If mainX Then
                ' A 3-way division uses its second branch group key for branches that are not on
                ' the 3-way line. Otherwise it uses the normal key.
                If OutdoorUnitDivision.Is3way And Not for3WayBranch Then
                    selX = (fBr.GroupKey = OutdoorUnitDivision.BranchGroupKey2)
                Else
                    selX = (fBr.GroupKey = OutdoorUnitDivision.BranchGroupKey)
                End If

                If selX Then
                    ' When the division allows changing branch types, new-branch entries are used
                    ' only when NewBranch is selected and the branch has fewer than two incoming
                    ' items. In either case, WMultiFlg must match whether the master allows more
                    ' than one outdoor unit.
                    If OutdoorUnitDivision.isUseChangeBranchFlg Then
                        If Me.UseBranchType = UseBranchTypes.NewBranch AndAlso br.InItems.Count < 2 Then
                            If OutdoorUnits.Typical.Master.MaxOutdoorUnits > 1 Then
                                selX = (fBr.NewBranchFlg AndAlso fBr.WMultiFlg)
                            Else
                                selX = (fBr.NewBranchFlg AndAlso Not fBr.WMultiFlg)
                            End If
                        Else
                            If OutdoorUnits.Typical.Master.MaxOutdoorUnits > 1 Then
                                selX = (Not fBr.NewBranchFlg AndAlso fBr.WMultiFlg)
                            Else
                                selX = (Not fBr.NewBranchFlg AndAlso Not fBr.WMultiFlg)
                            End If
                        End If
                    Else

                        If Not OutdoorUnitDivision Is Nothing Then

                            ' CS0B509 always uses new-branch entries, with WMultiFlg matched to
                            ' the outdoor unit count, even without the change-branch setting.
                            Select Case OutdoorUnitDivision.GroupKey
                                Case OutdoorUnitGroupKeys.CS0B509
                                    If OutdoorUnits.Typical.Master.MaxOutdoorUnits > 1 Then
                                        selX = (fBr.NewBranchFlg AndAlso fBr.WMultiFlg)
                                    Else
                                        selX = (fBr.NewBranchFlg AndAlso Not fBr.WMultiFlg)
                                    End If
                            End Select
                        End If
                    End If
                End If

                ' For the B0902 and G0902 divisions, entries of the main group key are selected
                ' only by whether For3Way matches. This replaces the flag-based decision above.
                If Not Me.OutdoorUnitDivision Is Nothing AndAlso (Me.OutdoorUnitDivisionID = OutdoorUnitDivisionKeys.B0902 OrElse Me.OutdoorUnitDivisionID = OutdoorUnitDivisionKeys.G0902) Then
                    If fBr.GroupKey = Me.OutdoorUnitDivision.BranchGroupKey Then
                        selX = (fBr.For3Way = for3WayBranch)
                    End If
                End If

            End If


            If selX Then
                ' InOutSwitch 0 fits either side. Otherwise its bits must include this branch's
                ' side, so 3 fits both sides, while 2 rejects an outdoor-side branch (mask 1).
                If fBr.InOutSwitch = 0 _
                Or (fBr.InOutSwitch And inout) > 0 Then
                    ' The first entry whose capacity covers the requested capacity and whose gas
                    ' size limit fits is returned. A limit of 0 means no gas size limit. For the
                    ' listed group keys, a size-upped branch uses MaxGasPipeSize2 when that is
                    ' positive.
                    If capacity <= fBr.Capacity Then
                        If Me.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.CS2B508 OrElse
                            Me.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.CS0B509 OrElse
                            Me.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.CSTypeH1 OrElse
                            Me.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.CSTypeH2 OrElse
                            Me.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.CSTypeH4 OrElse
                            Me.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.CSTypeH5 Then
                            'ガス管のサイズの制約
                            'ガス管のサイズアップ品の場合の制約

                            Dim maxSz As Double = fBr.MaxGasPipeSize
                            If sizeUp Then
                                If fBr.MaxGasPipeSize2 > 0 Then
                                    maxSz = fBr.MaxGasPipeSize2
                                End If
                            End If

                            If maxSz = 0 OrElse Convert.ToDouble(maxGasPipeSize) <= maxSz Then
                                ret = fBr
                                Exit For
                            End If
                        Else
                            If fBr.MaxGasPipeSize = 0 OrElse Convert.ToDouble(maxGasPipeSize) <= fBr.MaxGasPipeSize Then
                                ret = fBr
                                Exit For
                            End If
                        End If
                    End If
                End If
            End If
        Next

        Return ret
    End Function

    ''' <summary>
    ''' Splits the additional charge into tube, outdoor, indoor, storage and system parts, each with
    ''' a display string. It returns early for a missing division or renewal mode. The outdoor part
    ''' is often a remainder, so the parts sum to GetRefrigerantAmount(True, sysNumber).
    ''' </summary>
    Public Overrides Function CalcAddChargeResultsPAC(Optional ByVal sysNumber As Integer = 0) As DocumentObjects.TubingSystem.AddChargeResult
        Dim ret As DocumentObjects.TubingSystem.AddChargeResult = Nothing

        If OutdoorUnitDivision Is Nothing OrElse OperationMode = OperationModeKeys.リニューアル Then
            Return ret
        End If

        ' UX 1600 equipment reports the tube charge of the requested subsystem instead of the
        ' whole system.
        ret.TubeAddCharge = CDec(AdditionalChargeAmount)

        If IsUXEquipment1600 Then
            ret.TubeAddCharge = CDec(Me.Eq1600AdditionalChargeAmount(sysNumber))
        End If

        If ret.TubeAddCharge = 0D Then
            ret.TubeAddChargeStr = "-"
        Else
            ret.TubeAddChargeStr = ret.TubeAddCharge.ToString("#0.000")
        End If

        ' No outdoor charge is shown when the tubing needs none, or for the three MC group keys.
        If ret.TubeAddCharge = 0D OrElse OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.MC0B085 _
        OrElse OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.MC2B094 OrElse OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.MC2B095 Then
            ret.OutdoorUnitsAddCharge = 0D
        Else
            ' For chargeless-refrigerant masters, the domestic UX 1600 amount depends on the
            ' indoor unit count (single, twin or three and more). It is divided by 1000 and made
            ' negative. For example, 1500 becomes -1.500.
            If OutdoorUnits.Typical.Master.IsValidChargelessRerigerant Then

                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso IsUXEquipment1600 Then
                    Select Case IndoorUnits.Count
                        Case 1
                            ret.OutdoorUnitsAddCharge = CDec(OutdoorUnits.Typical.Master.ChargelessRefrigerantSingle)
                        Case 2
                            ret.OutdoorUnitsAddCharge = CDec(OutdoorUnits.Typical.Master.ChargelessRefrigerantTwin)
                        Case Else
                            ret.OutdoorUnitsAddCharge = CDec(OutdoorUnits.Typical.Master.ChargelessRefrigerantOverTriple)
                    End Select
                End If
                ret.OutdoorUnitsAddCharge = ret.OutdoorUnitsAddCharge / 1000 * -1


            Else
                ' Otherwise the outdoor unit's own additional amount is used when positive, and
                ' the initial charge amount when not.
                Dim outdoorRef As Double = AdditionalRefrigerantAmountOfOutdoorUnit

                If outdoorRef > 0 Then
                    ret.OutdoorUnitsAddCharge = CDec(outdoorRef)
                Else
                    ret.OutdoorUnitsAddCharge = CDec(InitialChargeAmount)
                End If

            End If
        End If

        ' The indoor part for these group keys is 0.1 × total cooling capacity + 0.3, rounded to
        ' two places. For example, 22.4 gives 2.54. It applies only when tube charge is needed and
        ' not for the two excluded division IDs. UX 1600 halves it per subsystem.
        Select Case OutdoorUnitDivision.GroupKey
            Case OutdoorUnitGroupKeys.CS0B075, OutdoorUnitGroupKeys.Old76, OutdoorUnitGroupKeys.CS0B077 _
            , OutdoorUnitGroupKeys.CD0B083, OutdoorUnitGroupKeys.CD0B084, OutdoorUnitGroupKeys.MC0B085 _
            , OutdoorUnitGroupKeys.CD0B086, OutdoorUnitGroupKeys.CD0B087, OutdoorUnitGroupKeys.CD0B088, OutdoorUnitGroupKeys.CD0B089 _
            , OutdoorUnitGroupKeys.CD0B090, OutdoorUnitGroupKeys.CD0B091, OutdoorUnitGroupKeys.CD0B092, OutdoorUnitGroupKeys.CD0B093 _
            , OutdoorUnitGroupKeys.MC2B096, OutdoorUnitGroupKeys.Old97 _
            , OutdoorUnitGroupKeys.CSB600, OutdoorUnitGroupKeys.CST600
                If ret.TubeAddCharge <> 0D Then
                    If OutdoorUnitDivisionID <> OutdoorUnitDivisionKeys.Old94P _
                    AndAlso OutdoorUnitDivisionID <> OutdoorUnitDivisionKeys.CS0B093P Then
                        Dim capa As Decimal = 0D
                        For Each indoorUnit As IndoorUnit In IndoorUnits
                            capa += indoorUnit.GetCapacity(CoolHeatKeys.冷房)
                        Next
                        If OutdoorUnitDivision.IndoorUnitCorrectionRefrigerantAmountPatternKey = 0 Then
                            ret.IndoorUnitsAddCharge = CDec(System.Math.Round(0.1 * Convert.ToDouble(capa) + 0.3, 2))
                        Else
                            ret.IndoorUnitsAddCharge = GetIndoorUnitRefrigerantAmount()
                        End If


                        If IsUXEquipment1600 Then
                            ret.IndoorUnitsAddCharge = ret.IndoorUnitsAddCharge / 2
                        End If
                    End If
                End If
        End Select

        ' 蓄熱槽
        ret.StorageUnitsAddCharge = 0D
        Dim storeVal As Double = AdditionalRefrigerantAmountOfIceThermalStorageUnit
        If storeVal > 0 Then
            ret.StorageUnitsAddCharge = CDec(storeVal)
        End If

        ' The outdoor part is then recomputed as the remainder of the refrigerant amount without
        ' initial charge. For example, 10.2 − 2.54 indoor − 0 storage − 4.0 tube gives 3.66.
        ' Chargeless masters and the MC group keys keep the value set above.
        If ret.TubeAddCharge <> 0D AndAlso Not OutdoorUnits.Typical.Master.IsValidChargelessRerigerant AndAlso OutdoorUnitDivision.GroupKey <> OutdoorUnitGroupKeys.MC0B085 _
            AndAlso OutdoorUnitDivision.GroupKey <> OutdoorUnitGroupKeys.MC2B094 AndAlso OutdoorUnitDivision.GroupKey <> OutdoorUnitGroupKeys.MC2B095 Then
            Dim totalRef As New Decimal(GetRefrigerantAmount(True, sysNumber))
            Dim addTube As New Decimal(AdditionalChargeAmount)
            If IsUXEquipment1600 Then
                addTube = New Decimal(Eq1600AdditionalChargeAmount(sysNumber))
            End If

            ret.OutdoorUnitsAddCharge = New Decimal(GetRefrigerantAmount(True, sysNumber)) - ret.IndoorUnitsAddCharge - ret.StorageUnitsAddCharge - addTube
        End If

        ' totalCharge excludes the tube and system parts. They are added separately when the total
        ' is formed.
        Dim totalCharge As Double = 0
        totalCharge = Convert.ToDouble(ret.OutdoorUnitsAddCharge + ret.IndoorUnitsAddCharge + ret.StorageUnitsAddCharge)

        ret.OutdoorUnitsAddChargeStr = "-"
        If ret.OutdoorUnitsAddCharge <> 0D Then
            ret.OutdoorUnitsAddChargeStr = ret.OutdoorUnitsAddCharge.ToString("#0.000")
        End If
        ret.IndoorUnitsAddChargeStr = "-"
        If ret.IndoorUnitsAddCharge <> 0D Then
            ret.IndoorUnitsAddChargeStr = ret.IndoorUnitsAddCharge.ToString("#0.000")
        End If
        ret.StorageUnitsAddChargeStr = "-"
        If ret.StorageUnitsAddCharge <> 0D Then
            ret.StorageUnitsAddChargeStr = ret.StorageUnitsAddCharge.ToString("#0.000")
        End If

        Dim isSystemCharge As Boolean = False
        ' The system addition is included only when the division has a system add-charge list.
        If Not Me.OutdoorUnitDivision.SystemAddChargeList Is Nothing Then
            isSystemCharge = True
        End If

        ret.SystemAddCharge = 0D
        If isSystemCharge = True Then
            ret.SystemAddCharge = Me.GetSystemRefrigerantAddCharge()
        End If


        ret.TotalAddChargeStr = "-"
        ' The total is rounded to three decimals by formatting it with "#0.000" and converting
        ' back to Decimal. A positive total is shown. A zero tube charge shows "0.000". A negative
        ' total is reset to 0 but keeps the "-" string.
        ret.TotalAddCharge = CType(((Convert.ToDouble(ret.TubeAddCharge)) + totalCharge + Convert.ToDouble(ret.SystemAddCharge)).ToString("#0.000"), Decimal)
        If ret.TotalAddCharge > 0D Then
            ret.TotalAddChargeStr = ret.TotalAddCharge.ToString("#0.000")
        ElseIf ret.TubeAddCharge = 0D Then
            ret.TotalAddChargeStr = (0).ToString("#0.000")
        ElseIf ret.TotalAddCharge < 0D Then
            ret.TotalAddCharge = 0D
        End If

        '総追加充填量

        If Me.IsDrawGrandTotalAddCharge(Me) Then
            ' The grand total is the rounded total plus TotalInitialCharge, shown to three
            ' decimals. When it is not drawn it is 0 with "-".
            ret.GrandTotalAddCharge = ret.TotalAddCharge + CDec(TotalInitialCharge)
            ret.GrandTotalAddChargeStr = ret.GrandTotalAddCharge.ToString("#0.000")
        Else
            ret.GrandTotalAddCharge = 0D
            ret.GrandTotalAddChargeStr = "-"
        End If


        Return ret

    End Function

    ''' <summary>
    ''' Most group keys map directly to a series type. The first listed group is instead classified
    ''' from its indoor units. Group keys in no list, and that group with no indoor units, return
    ''' None.
    ''' </summary>
    Public Overrides Function GetTseriesMultitType() As PpgGlobalModule.TseriesGHPType
        Dim ret As PpgGlobalModule.TseriesGHPType = PpgGlobalModule.TseriesGHPType.None

        Dim isIndoorKindChecking As Boolean = False
        Select Case OutdoorUnitDivision.GroupKey
            Case OutdoorUnitGroupKeys.HA2C100, OutdoorUnitGroupKeys.TK0B103, OutdoorUnitGroupKeys.TK0B105, OutdoorUnitGroupKeys.TK0B110, OutdoorUnitGroupKeys.TK0B150 _
            , OutdoorUnitGroupKeys.TK0B154, OutdoorUnitGroupKeys.TK0B156, OutdoorUnitGroupKeys.TK0A160 _
            , OutdoorUnitGroupKeys.CSB500, OutdoorUnitGroupKeys.CSB501, OutdoorUnitGroupKeys.CSA504, OutdoorUnitGroupKeys.CSA507 _
            , OutdoorUnitGroupKeys.CS2B508 _
            , OutdoorUnitGroupKeys.CSTypeK1, OutdoorUnitGroupKeys.CSTypeK2, OutdoorUnitGroupKeys.CSTypeB1, OutdoorUnitGroupKeys.CSTypeB2, OutdoorUnitGroupKeys.CSTypeH1 _
            , OutdoorUnitGroupKeys.CSTypeH2
                isIndoorKindChecking = True

            Case OutdoorUnitGroupKeys.HA2C101, OutdoorUnitGroupKeys.HA2C111, OutdoorUnitGroupKeys.HA2C151 _
                , OutdoorUnitGroupKeys.HA2C161, OutdoorUnitGroupKeys.CSB502, OutdoorUnitGroupKeys.TKG2B505, OutdoorUnitGroupKeys.CS0B509 _
                , OutdoorUnitGroupKeys.CSTypeK4, OutdoorUnitGroupKeys.CSTypeB4, OutdoorUnitGroupKeys.CSTypeH4
                ret = PpgGlobalModule.TseriesGHPType.High

            Case OutdoorUnitGroupKeys.HA2C102, OutdoorUnitGroupKeys.HA2C112, OutdoorUnitGroupKeys.HA2C152 _
                , OutdoorUnitGroupKeys.HA2C162, OutdoorUnitGroupKeys.CSB503, OutdoorUnitGroupKeys.CSA506 _
                , OutdoorUnitGroupKeys.CSTypeK5, OutdoorUnitGroupKeys.CSTypeB5, OutdoorUnitGroupKeys.CSTypeH5
                ret = PpgGlobalModule.TseriesGHPType.Mid

            Case OutdoorUnitGroupKeys.HA2C104, OutdoorUnitGroupKeys.HA2C153
                ret = PpgGlobalModule.TseriesGHPType.HighF

            Case OutdoorUnitGroupKeys.HA2C107, OutdoorUnitGroupKeys.HA2C163, OutdoorUnitGroupKeys.HA2C164
                ret = PpgGlobalModule.TseriesGHPType.P

        End Select

        If isIndoorKindChecking Then
            If Me.IndoorUnits.Count > 0 Then

                Dim highFreshFlg As Boolean = False
                Dim mlFreshFlg As Boolean = False
                Dim lf160Flg As Boolean = False
                Dim lf181Flg As Boolean = False
                Dim lowHeatFlg As Boolean = False

                ' Once any HA63E or high-fresh unit has been seen, later units are not classified
                ' by size. Otherwise a 140 unit counts as low-heat when it is HA63J and as
                ' 160-class when not. A unit over 160 counts as 181-class, and all others as
                ' 160-class.
                For Each indoorUnit As IndoorUnit In IndoorUnits
                    If indoorUnit.MasterDivision.CategoryKey = IndoorUnitCategoryKeys.HA63E Then
                        mlFreshFlg = True
                    End If
                    If indoorUnit.MasterDivision.HighFreshFlg Then
                        highFreshFlg = True
                    End If

                    If Not mlFreshFlg Then
                        If Not highFreshFlg Then
                            If indoorUnit.Master.UnitSize = 140 Then
                                If indoorUnit.MasterDivision.CategoryKey = IndoorUnitCategoryKeys.HA63J Then
                                    lowHeatFlg = True
                                Else
                                    lf160Flg = True
                                End If

                            ElseIf indoorUnit.Master.UnitSize > 160 Then
                                lf181Flg = True
                            Else
                                lf160Flg = True
                            End If
                        End If
                    End If
                Next

                ' The checks apply in this priority order: high-fresh, then HA63E, then low-heat,
                ' then 181-class, then 160-class. Low-heat or 181-class units mixed with 160-class
                ' units give FlowMix. For example, one HA63J 140 with one 112 gives FlowMix, and a
                ' single 224 gives Flow.
                Select Case True
                    Case highFreshFlg
                        ret = PpgGlobalModule.TseriesGHPType.AA
                    Case mlFreshFlg
                        ret = PpgGlobalModule.TseriesGHPType.Ml
                    Case lowHeatFlg
                        If lf160Flg Then
                            ret = PpgGlobalModule.TseriesGHPType.FlowMix
                        Else
                            ret = PpgGlobalModule.TseriesGHPType.Flow
                        End If
                    Case lf181Flg
                        If lf160Flg Then
                            ret = PpgGlobalModule.TseriesGHPType.FlowMix
                        Else
                            ret = PpgGlobalModule.TseriesGHPType.Flow
                        End If
                    Case lf160Flg
                        ret = PpgGlobalModule.TseriesGHPType.Flow160

                End Select

            End If
        End If
        Return ret

    End Function

End Class
