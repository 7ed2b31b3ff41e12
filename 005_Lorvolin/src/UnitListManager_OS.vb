' Rebuilds a parts list and refrigerant charge totals by walking every tubing system and merging
' its tubes, units, joints, valves and controllers into shared dictionaries. Each row is keyed by
' an integer from GetKey or GetTubeKey. A row is created once with a label, model or size text and
' usually a linked master object, then lengthened or counted under the tubing system's key, so one
' row carries quantities for many systems. Heat-pump systems feed the renewal tube list and the
' renewal totals; other systems feed the plain tube list and the plain totals. The shared variable
' key is reassigned before every lookup.
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects

''' <summary>
''' Keeps the base class's lists and totals and supplies its own rules for filling them. It
''' overrides UpdateUnitList and GetTubeKey; the list and total fields used below are not declared
''' in this class.
''' </summary>
Public Class UnitListManager_OS
    Inherits DocumentObjects.UnitListManager
    '=========================================================================================================================
    ' @Create
    ' @Modify 2020/06/10
    '=========================================================================================================================
    Public Sub New(ByVal root As Root)
        ' Only forwards root; the _root used when building rows is not set anywhere in this class.
        MyBase.New(root)
    End Sub

    '=========================================================================================================================
    ' Update list
    ' @Create
    ' @Modify 2023/12/20
    '=========================================================================================================================
    Public Overrides Sub UpdateUnitList()

        ' Holds the dictionary key for the current lookup. Every block below assigns it just
        ' before the ContainsKey test, so no value carries over from one block to the next.
        Dim key As Integer = 0
        ' Maps each tubing system key to whether any of its tubes has SizeUpped set. The reducer
        ' section reads it to decide whether a reducer row is needed when no reducer object
        ' exists.
        Dim sizedTS As New Dictionary(Of Integer, Boolean)

        ' The totals are cleared here, so a rerun after Clear does not add to them. The lists
        ' are added to as they stand.
        _totalAddCharge = 0.0
        _totalAddChargeRenewal = 0.0
        _totalOtherCharge = 0.0
        _totalOtherChargeRenewal = 0.0

        ' Each system adds to the same dictionaries, so a part used in two systems shares one row
        ' with separate per-system lengths or counts.
        For Each tubingSystem In _tubingSystems.Values
            ' An entry is added for every system before any test, so the ContainsKey check later
            ' in this loop always finds it. Dictionary.Add throws if two tubing systems report the
            ' same Key.
            sizedTS.Add(tubingSystem.Key, False)

            ' When there is no outdoor unit division, this whole tube, riser and up/down section
            ' is skipped. The charge, unit, joint and valve sections further down still run for
            ' the system.
            If tubingSystem.OutdoorUnitDivision IsNot Nothing Then
                ' Heat-pump systems list only their renewal liquid pipes. Their existing tubes,
                ' risers and up/downs are not measured, and AdditionalChargeAmount is not added
                ' for them.
                If tubingSystem.OperationMode = PpgGlobalModule.OperationModeKeys.HeatPump Then
                    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    ' 連絡配管部分（新設）
                    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    For Each tube As Tube In tubingSystem.Tubes
                        ' An empty RenewalLiquidPipe is skipped before IsNumeric runs. A
                        ' non-numeric text is skipped by the next test, so only a numeric size
                        ' makes a row.
                        If tube.RenewalLiquidPipe.Length > 0 Then
                            If IsNumeric(tube.RenewalLiquidPipe) Then
                                ' The row key comes from GetTubeKeyRenewal, and RenewalLiquidPipe
                                ' becomes the size text. Tubes that give the same key share one
                                ' row, and their lengths add up.
                                key = GetTubeKeyRenewal(tube)
                                Dim size As String = tube.RenewalLiquidPipe
                                If _tubeListR.ContainsKey(key) = False Then
                                    _tubeListR.Add(key, New UnitListItem(key.ToString, size, _root))
                                End If
                                ' Length accumulates per system, but AddCharge is overwritten on
                                ' every matching tube. The value from the last tube with this key
                                ' is the one kept.
                                _tubeListR(key).Length(tubingSystem.Key) += tube.Length
                                _tubeListR(key).AddCharge(tubingSystem.Key) = GetRenewalTubeAddCharge(tube.RenewalLiquidPipe, False)
                            End If
                        End If
                    Next
                    ' Loops over every row collected so far, not only the rows this system
                    ' touched. Each row adds its length times its charge for this system. For
                    ' example, rows of 10 and 5 with charges 0.06 and 0.03 add 0.6 + 0.15 = 0.75.
                    For Each unitListItem In _tubeListR.Values
                        _totalAddChargeRenewal += unitListItem.Length(tubingSystem.Key) * unitListItem.AddCharge(tubingSystem.Key)
                    Next
                Else
                    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    ' チューブ（既設）
                    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    For Each tube As Tube In tubingSystem.Tubes
                        ' A tube without a master is skipped entirely. Its length is not listed
                        ' and its SizeUpped flag is not read.
                        If tube.Master IsNot Nothing Then
                            ' The flag is only ever set to True. One size-upped tube marks the
                            ' whole system for the reducer row added later.
                            If tube.SizeUpped Then sizedTS(tubingSystem.Key) = True
                            ' Passing 0 as addCharge groups tube rows only by master tube type and
                            ' master key. Two tubes with the same master merge into one row
                            ' whatever their individual charge.
                            key = GetTubeKey(tube.Master.TubeType, tube.Master.Key, 0)
                            If _tubeList.ContainsKey(key) = False Then
                                ' The label comes from the master's Text. The size text joins the
                                ' master's sizes with "x".
                                _tubeList.Add(key, New UnitListItem(tube.Master.Text, tube.Master.GetTubingSizeMergedText("x", False, False), _root))
                                ' LinkObject is set only when the row is created, so the first
                                ' tube seen with this master supplies it.
                                _tubeList(key).LinkObject = tube.Master
                            End If
                            _tubeList(key).Length(tubingSystem.Key) += tube.Length
                            ' The per-meter charge is picked from the master by the division's
                            ' AddChargeIndex. It is overwritten by each later tube with the same
                            ' key in this system.
                            _tubeList(key).AddCharge(tubingSystem.Key) = tube.Master.AddCharge(tubingSystem.OutdoorUnitDivision.AddChargeIndex)
                        End If
                    Next

                    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    ' 内外差
                    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    For Each riser As Riser In tubingSystem.Risers
                        ' Only inside risers contribute height. A riser with IsInsideRiser false
                        ' adds no length here.
                        If riser.IsInsideRiser Then
                            If riser.HasReducer Then

                                ' With a reducer, the height is split: the tube feeding this riser
                                ' gets UpStreamLength and the tube leaving the connected riser
                                ' gets DownStreamLength. Only the first in-item is examined.
                                If riser.InItems.Count > 0 AndAlso TypeOf riser.InItems(0) Is Tube Then
                                    Dim tube As Tube = riser.InItems(0)
                                    If tube.Master IsNot Nothing Then
                                        key = GetTubeKey(tube.Master.TubeType, tube.Master.Key, 0)
                                        If _tubeList.ContainsKey(key) = False Then
                                            _tubeList.Add(key, New UnitListItem(tube.Master.Text, tube.Master.GetTubingSizeMergedText("x", False, False), _root))
                                            _tubeList(key).LinkObject = tube.Master
                                        End If
                                        ' Riser lengths are added to the same tube rows as the
                                        ' tubes themselves, so a row's Length already includes
                                        ' vertical runs. AddCharge is not set here, so a row first
                                        ' created by a riser keeps whatever charge UnitListItem
                                        ' starts with until a tube sets it.
                                        _tubeList(key).Length(tubingSystem.Key) += riser.UpStreamLength
                                    End If
                                End If

                                ' The downstream tube is found on the paired riser's outputs, not
                                ' on this riser's. This works because the two risers form one
                                ' vertical run.
                                Dim cRiser As Riser = riser.ConnectedRiser
                                If cRiser.OutItems.Count > 0 AndAlso TypeOf cRiser.OutItems(0) Is Tube Then
                                    Dim tube As Tube = cRiser.OutItems(0)
                                    If tube.Master IsNot Nothing Then
                                        key = GetTubeKey(tube.Master.TubeType, tube.Master.Key, 0)
                                        If _tubeList.ContainsKey(key) = False Then
                                            _tubeList.Add(key, New UnitListItem(tube.Master.Text, tube.Master.GetTubingSizeMergedText("x", False, False), _root))
                                            _tubeList(key).LinkObject = tube.Master
                                        End If
                                        _tubeList(key).Length(tubingSystem.Key) += riser.DownStreamLength
                                    End If
                                End If
                            Else
                                ' Without a reducer, one tube carries the whole height. The
                                ' riser's own input is preferred, and the connected riser's first
                                ' output is used only when that input is not a tube.
                                Dim tube As Tube = Nothing
                                If riser.InItems.Count > 0 AndAlso TypeOf riser.InItems(0) Is Tube Then
                                    tube = riser.InItems(0)
                                Else
                                    Dim cRiser As Riser = riser.ConnectedRiser
                                    If cRiser.OutItems.Count > 0 AndAlso TypeOf cRiser.OutItems(0) Is Tube Then
                                        tube = cRiser.OutItems(0)
                                    End If
                                End If

                                If tube IsNot Nothing Then
                                    If tube.Master IsNot Nothing Then
                                        key = GetTubeKey(tube.Master.TubeType, tube.Master.Key, 0)
                                        If _tubeList.ContainsKey(key) = False Then
                                            _tubeList.Add(key, New UnitListItem(tube.Master.Text, tube.Master.GetTubingSizeMergedText("x", False, False), _root))
                                            _tubeList(key).LinkObject = tube.Master
                                        End If
                                        ' GetBetweenRiserHeight is added in full to the chosen
                                        ' tube's row. If neither end is a tube, the height is
                                        ' dropped.
                                        _tubeList(key).Length(tubingSystem.Key) += riser.GetBetweenRiserHeight
                                    End If
                                End If


                            End If
                        End If
                    Next

                    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    ' アップダウン
                    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    For Each upDown As UpDown In tubingSystem.UpDowns
                        ' Up/downs follow the riser rule, except that both ends belong to this
                        ' same up/down instead of a connected pair.
                        If upDown.HasReducer Then
                            If upDown.InItems.Count > 0 AndAlso TypeOf upDown.InItems(0) Is Tube Then
                                Dim tube As Tube = upDown.InItems(0)
                                If tube.Master IsNot Nothing Then
                                    key = GetTubeKey(tube.Master.TubeType, tube.Master.Key, 0)
                                    If _tubeList.ContainsKey(key) = False Then
                                        _tubeList.Add(key, New UnitListItem(tube.Master.Text, tube.Master.GetTubingSizeMergedText("x", False, False), _root))
                                        _tubeList(key).LinkObject = tube.Master
                                    End If
                                    _tubeList(key).Length(tubingSystem.Key) += upDown.UpStreamLength
                                End If
                            End If
                            ' The downstream tube is this up/down's first output. It receives
                            ' DownStreamLength, while the upstream input received UpStreamLength.
                            If upDown.OutItems.Count > 0 AndAlso TypeOf upDown.OutItems(0) Is Tube Then
                                Dim tube As Tube = upDown.OutItems(0)
                                If tube.Master IsNot Nothing Then
                                    key = GetTubeKey(tube.Master.TubeType, tube.Master.Key, 0)
                                    If _tubeList.ContainsKey(key) = False Then
                                        _tubeList.Add(key, New UnitListItem(tube.Master.Text, tube.Master.GetTubingSizeMergedText("x", False, False), _root))
                                        _tubeList(key).LinkObject = tube.Master
                                    End If
                                    _tubeList(key).Length(tubingSystem.Key) += upDown.DownStreamLength
                                End If
                            End If
                        Else
                            ' Without a reducer, the input tube takes the whole height. The output
                            ' tube is used only when the input is not a tube.
                            Dim tube As Tube = Nothing
                            If upDown.InItems.Count > 0 AndAlso TypeOf upDown.InItems(0) Is Tube Then
                                tube = upDown.InItems(0)
                            ElseIf upDown.OutItems.Count > 0 AndAlso TypeOf upDown.OutItems(0) Is Tube Then
                                tube = upDown.OutItems(0)
                            End If
                            If tube IsNot Nothing Then
                                If tube.Master IsNot Nothing Then
                                    key = GetTubeKey(tube.Master.TubeType, tube.Master.Key, 0)
                                    If _tubeList.ContainsKey(key) = False Then
                                        _tubeList.Add(key, New UnitListItem(tube.Master.Text, tube.Master.GetTubingSizeMergedText("x", False, False), _root))
                                        _tubeList(key).LinkObject = tube.Master
                                    End If
                                    ' Math.Abs turns a negative UpDownHeight into a positive
                                    ' length. For example, a height of -2.5 adds 2.5, so a
                                    ' downward run never shortens the row.
                                    _tubeList(key).Length(tubingSystem.Key) += Math.Abs(upDown.UpDownHeight)
                                End If
                            End If
                        End If
                    Next
                    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    ' ロス長
                    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    _totalAddCharge += tubingSystem.AdditionalChargeAmount
                End If


            End If
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ' 冷媒量
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            If tubingSystem.OperationMode = PpgGlobalModule.OperationModeKeys.HeatPump Then
                ' Heat-pump charges go into _totalOtherChargeRenewal. A heat-pump system without a
                ' division adds nothing to it, unlike the non-heat-pump path, which still falls
                ' back to the system's own amounts.
                If tubingSystem.OutdoorUnitDivision IsNot Nothing Then
                    ' Every group key listed here uses the indoor-capacity formula. Any other
                    ' group falls to Case Else and uses the system's stored refrigerant amounts.
                    Select Case tubingSystem.OutdoorUnitDivision.GroupKey
                        Case PpgGlobalModule.OutdoorUnitGroupKeys.HR_4Tubes_R410a,
                            PpgGlobalModule.OutdoorUnitGroupKeys.HR_3Tubes_R410a_70,
                            PpgGlobalModule.OutdoorUnitGroupKeys.HR_3Tubes_140,
                            PpgGlobalModule.OutdoorUnitGroupKeys.HR_3Tubes_140_90_280,
                            PpgGlobalModule.OutdoorUnitGroupKeys.HR_3Tubes_100_190,
                            PpgGlobalModule.OutdoorUnitGroupKeys.HR_2Tubes_73_90,
                            PpgGlobalModule.OutdoorUnitGroupKeys.HR_2Tubes_73_90_140,
                            PpgGlobalModule.OutdoorUnitGroupKeys.HR_2Tubes_140,
                            PpgGlobalModule.OutdoorUnitGroupKeys.HR_3Tubes_N,
                            PpgGlobalModule.OutdoorUnitGroupKeys.HR_2Tubes_230,
                            PpgGlobalModule.OutdoorUnitGroupKeys.HR_3Tubes_280,
                            PpgGlobalModule.OutdoorUnitGroupKeys.HR_3Tubes_335,
                            PpgGlobalModule.OutdoorUnitGroupKeys.HR_3Tubes_N,
                            PpgGlobalModule.OutdoorUnitGroupKeys.HR_2Tubes_HWHP_75_90,
                            PpgGlobalModule.OutdoorUnitGroupKeys.HR_3Tubes_R410a_HWHP_180,
                            PpgGlobalModule.OutdoorUnitGroupKeys.HR_2Tubes_NR,
                            PpgGlobalModule.OutdoorUnitGroupKeys.HR_3Tubes_NR
                            ' Indoor units without a master add nothing to the sum. With no indoor
                            ' units, the result below is just 0.3.
                            Dim indoorSizeSum As Decimal = 0D
                            For Each indoorUnit As IndoorUnit In tubingSystem.IndoorUnits
                                ' Each unit size is divided by 10. For example, sizes 56 and 80
                                ' give 5.6 + 8.0 = 13.6.
                                If indoorUnit.Master IsNot Nothing Then indoorSizeSum += indoorUnit.Master.UnitSize / 10.0
                            Next
                            ' Continuing the example, 0.1 × 13.6 + 0.3 = 1.66 is added for this
                            ' system.
                            _totalOtherChargeRenewal += 0.1 * indoorSizeSum + 0.3
                        Case Else
                            ' The stored additional amount wins when it is positive. When it is
                            ' zero or negative, InitialChargeAmount is used instead, so exactly
                            ' one of the two is added.
                            Dim existCharge = tubingSystem.AdditionalRefrigerantAmount
                            If existCharge > 0 Then
                                _totalOtherChargeRenewal += existCharge
                            Else
                                _totalOtherChargeRenewal += tubingSystem.InitialChargeAmount
                            End If
                    End Select
                End If
            Else
                ' Non-heat-pump systems feed _totalOtherCharge. Only the four group keys below use
                ' the capacity formula here, which is fewer than in the heat-pump list.
                If tubingSystem.OutdoorUnitDivision IsNot Nothing Then
                    If tubingSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.HR_4Tubes_R410a OrElse
                        tubingSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.HR_3Tubes_140 OrElse
                        tubingSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.HR_3Tubes_N OrElse
                        tubingSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.HR_3Tubes_R410a_HWHP_180 Then
                        ' The capacity formula is the same as on the heat-pump path: 0.1 times the
                        ' summed unit sizes divided by 10, plus 0.3.
                        Dim indoorSizeSum As Decimal = 0D
                        For Each indoorUnit As IndoorUnit In tubingSystem.IndoorUnits
                            If indoorUnit.Master IsNot Nothing Then indoorSizeSum += indoorUnit.Master.UnitSize / 10.0
                        Next
                        _totalOtherCharge += 0.1 * indoorSizeSum + 0.3
                    Else
                        ' Other group keys take the positive additional amount, or else the
                        ' initial charge amount.
                        Dim existCharge = tubingSystem.AdditionalRefrigerantAmount
                        If existCharge > 0 Then
                            _totalOtherCharge += existCharge
                        Else
                            _totalOtherCharge += tubingSystem.InitialChargeAmount
                        End If
                    End If
                Else
                    ' A non-heat-pump system without a division still adds a charge, using the
                    ' same additional-or-initial rule.
                    Dim existCharge = tubingSystem.AdditionalRefrigerantAmount
                    If existCharge > 0 Then
                        _totalOtherCharge += existCharge
                    Else
                        _totalOtherCharge += tubingSystem.InitialChargeAmount
                    End If
                End If
            End If

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ' 室外機
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            For Each outdoorUnit As OutdoorUnit In tubingSystem.OutdoorUnits
                ' Units without a master are not listed. This rule applies to each unit and joint
                ' section below.
                If outdoorUnit.Master IsNot Nothing Then
                    ' GetKey combines the object type with the master key. Equal outdoor models in
                    ' different systems share one row and get one count per system.
                    key = GetKey(PpgGlobalModule.ObjectTypeKeys.室外機, outdoorUnit.Master.Key)
                    If _unitList.ContainsKey(key) = False Then
                        ' The row label is a fixed localized text, and the model name is the
                        ' master's ModelName.
                        _unitList.Add(key, New UnitListItem(_root.TextManager.GetText(TextResourceKeys.オブジェクト_室外機), outdoorUnit.Master.ModelName, _root))
                        _unitList(key).LinkObject = outdoorUnit.Master
                    End If
                    ' Increment adds one to this row's count for the current system only.
                    _unitList(key).Increment(tubingSystem.Key)
                End If
            Next
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ' 室内機
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            For Each indoorUnit As IndoorUnit In tubingSystem.IndoorUnits
                If indoorUnit.Master IsNot Nothing Then
                    key = GetKey(PpgGlobalModule.ObjectTypeKeys.室内機, indoorUnit.Master.Key)
                    If _unitList.ContainsKey(key) = False Then
                        ' Indoor rows take their label from the master's division text, so each
                        ' indoor division shows its own name.
                        _unitList.Add(key, New UnitListItem(indoorUnit.Master.Division.Text, indoorUnit.Master.ModelName, _root))
                        _unitList(key).LinkObject = indoorUnit.Master
                    End If
                    _unitList(key).Increment(tubingSystem.Key)
                End If
            Next

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ' 氷蓄熱ユニット
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            For Each iceStorageUnit As IceThermalStorageUnit In tubingSystem.IceThermalStorageUnits
                If iceStorageUnit.Master IsNot Nothing Then
                    key = GetKey(PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット, iceStorageUnit.Master.Key)
                    If _unitList.ContainsKey(key) = False Then
                        ' Ice storage rows use a fixed localized label text.
                        _unitList.Add(key, New UnitListItem(_root.TextManager.GetText(TextResourceKeys.オブジェクト_蓄熱槽), iceStorageUnit.Master.ModelName, _root))
                        _unitList(key).LinkObject = iceStorageUnit.Master
                    End If
                    _unitList(key).Increment(tubingSystem.Key)
                End If
            Next

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ' 分岐
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            For Each branch As Branch In tubingSystem.Branches
                If branch.Master IsNot Nothing Then
                    ' Branches and triple branches use the same object type, so a triple branch
                    ' whose master key equals a branch master key adds to that branch row.
                    key = GetKey(PpgGlobalModule.ObjectTypeKeys.分岐菅, branch.Master.Key)
                    If _jointList.ContainsKey(key) = False Then
                        _jointList.Add(key, New UnitListItem(branch.Master.DivisionName, branch.Master.ModelName, _root))
                        _jointList(key).LinkObject = branch.Master
                    End If
                    _jointList(key).Increment(tubingSystem.Key)
                End If
            Next

            ' Triple branches are counted into the same joint list as ordinary branches, with one
            ' count per placed object.
            For Each tripleBranch As TripleBranch In tubingSystem.TripleBranches
                If tripleBranch.Master IsNot Nothing Then
                    key = GetKey(PpgGlobalModule.ObjectTypeKeys.分岐菅, tripleBranch.Master.Key)
                    If _jointList.ContainsKey(key) = False Then
                        _jointList.Add(key, New UnitListItem(tripleBranch.Master.DivisionName, tripleBranch.Master.ModelName, _root))
                        _jointList(key).LinkObject = tripleBranch.Master
                    End If
                    _jointList(key).Increment(tubingSystem.Key)
                End If
            Next

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ' 内外面取り径違い
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            Dim addReducer As Boolean = False
            ' All reducers share one fixed key, so the list holds at most one reducer row. The
            ' row's model text is a fixed localized text.
            For Each reducer As Reducer In tubingSystem.Reducers
                key = GetKey(PpgGlobalModule.ObjectTypeKeys.レデューサー, 1)
                ' The row is only created here and never incremented, so it records that reducers
                ' are needed, not how many.
                If _jointList.ContainsKey(key) = False Then
                    _jointList.Add(key, New UnitListItem(tubingSystem.Root.TextManager.GetText(TextResourceKeys.オブジェクト_レデューサー), tubingSystem.Root.TextManager.GetText(TextResourceKeys.現地手配), _root))
                    _jointList(key).LinkObject = Nothing
                    ' addReducer becomes True only when this system is the one that creates the
                    ' row. If an earlier system created it, the flag stays False, but the row
                    ' already exists.
                    addReducer = True
                End If
            Next

            ' Inside risers with a reducer also need the shared reducer row, even when the system
            ' has no Reducer objects.
            For Each riser As Riser In tubingSystem.Risers
                If riser.IsInsideRiser Then
                    If riser.HasReducer Then
                        key = GetKey(PpgGlobalModule.ObjectTypeKeys.レデューサー, 1)
                        If _jointList.ContainsKey(key) = False Then
                            _jointList.Add(key, New UnitListItem(tubingSystem.Root.TextManager.GetText(TextResourceKeys.オブジェクト_レデューサー), tubingSystem.Root.TextManager.GetText(TextResourceKeys.現地手配), _root))
                            _jointList(key).LinkObject = Nothing
                            addReducer = True
                        End If
                    End If
                End If
            Next

            ' Up/downs with a reducer likewise need the shared reducer row.
            For Each upDown As UpDown In tubingSystem.UpDowns
                If upDown.HasReducer Then
                    key = GetKey(PpgGlobalModule.ObjectTypeKeys.レデューサー, 1)
                    If _jointList.ContainsKey(key) = False Then
                        _jointList.Add(key, New UnitListItem(tubingSystem.Root.TextManager.GetText(TextResourceKeys.オブジェクト_レデューサー), tubingSystem.Root.TextManager.GetText(TextResourceKeys.現地手配), _root))
                        _jointList(key).LinkObject = Nothing
                        addReducer = True
                    End If
                End If
            Next

            ' Always true, because every system key was added to sizedTS at the top of the loop.
            ' What matters is the flag's value.
            If sizedTS.ContainsKey(tubingSystem.Key) Then
                If sizedTS(tubingSystem.Key) = True Then
                    ' For a system with size-upped tubes, the reducer row is created only if no
                    ' earlier step has created it.
                    If Not addReducer Then
                        key = GetKey(PpgGlobalModule.ObjectTypeKeys.レデューサー, 1)
                        If _jointList.ContainsKey(key) = False Then
                            _jointList.Add(key, New UnitListItem(tubingSystem.Root.TextManager.GetText(TextResourceKeys.オブジェクト_レデューサー), tubingSystem.Root.TextManager.GetText(TextResourceKeys.現地手配), _root))
                            _jointList(key).LinkObject = Nothing
                            ' The count for this system is written as 0, so the row appears
                            ' without a quantity for it.
                            _jointList(key).Count(tubingSystem.Key) = 0
                        End If
                    End If
                End If
            End If

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ' ソレノイド弁、ソレノイド弁一般キット
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            For Each solenoidValve As SolenoidValve In tubingSystem.SolenoidValves
                ' Valves without a master are skipped. Otherwise the master's Count decides the
                ' path: above one, the valve is resolved into the fixed valves behind ReferKey1
                ' and ReferKey2; otherwise the master itself is listed.
                If solenoidValve.Master IsNot Nothing Then
                    If solenoidValve.Master.Count > 1 Then
                        Dim fSolenoidValve As FixedSolenoidValve = Nothing
                        ' A ReferKey that is not in FixedDatas.SolenoidValves adds nothing, and
                        ' the ReferKey2 lookup below still runs.
                        If FixedDatas.SolenoidValves.Contains(solenoidValve.Master.ReferKey1) Then
                            fSolenoidValve = FixedDatas.SolenoidValves(solenoidValve.Master.ReferKey1)

                            key = GetKey(PpgGlobalModule.ObjectTypeKeys.電磁弁, fSolenoidValve.Key)
                            If _jointList.ContainsKey(key) = False Then
                                _jointList.Add(key, New UnitListItem(fSolenoidValve.DivisionName, fSolenoidValve.ModelName, _root))
                                _jointList(key).LinkObject = fSolenoidValve
                            End If
                            _jointList(key).Increment(tubingSystem.Key)

                            ' A GeneralKitKey of zero or less means no kit. A positive key missing
                            ' from FixedDatas.GeneralKits is also skipped.
                            If fSolenoidValve.GeneralKitKey > 0 Then
                                If FixedDatas.GeneralKits.Contains(fSolenoidValve.GeneralKitKey) Then
                                    Dim fKit As FixedGeneralKit = FixedDatas.GeneralKits(fSolenoidValve.GeneralKitKey)

                                    key = GetKey(PpgGlobalModule.ObjectTypeKeys.汎用品番, fKit.Key)
                                    If _jointList.ContainsKey(key) = False Then
                                        _jointList.Add(key, New UnitListItem(fKit.DivisionName, fKit.ModelName, _root))
                                        _jointList(key).LinkObject = fKit
                                    End If
                                    _jointList(key).Increment(tubingSystem.Key)
                                End If
                            End If

                        End If

                        ' The second referenced valve is handled exactly like the first and may
                        ' land on the same row. For example, if both ReferKeys are equal, that row
                        ' is counted twice.
                        If FixedDatas.SolenoidValves.Contains(solenoidValve.Master.ReferKey2) Then
                            fSolenoidValve = FixedDatas.SolenoidValves(solenoidValve.Master.ReferKey2)

                            key = GetKey(PpgGlobalModule.ObjectTypeKeys.電磁弁, fSolenoidValve.Key)
                            If _jointList.ContainsKey(key) = False Then
                                _jointList.Add(key, New UnitListItem(fSolenoidValve.DivisionName, fSolenoidValve.ModelName, _root))
                                _jointList(key).LinkObject = fSolenoidValve
                            End If
                            _jointList(key).Increment(tubingSystem.Key)

                            If fSolenoidValve.GeneralKitKey > 0 Then
                                If FixedDatas.GeneralKits.Contains(fSolenoidValve.GeneralKitKey) Then
                                    Dim fKit As FixedGeneralKit = FixedDatas.GeneralKits(fSolenoidValve.GeneralKitKey)

                                    key = GetKey(PpgGlobalModule.ObjectTypeKeys.汎用品番, fKit.Key)
                                    If _jointList.ContainsKey(key) = False Then
                                        _jointList.Add(key, New UnitListItem(fKit.DivisionName, fKit.ModelName, _root))
                                        _jointList(key).LinkObject = fKit
                                    End If
                                    _jointList(key).Increment(tubingSystem.Key)
                                End If
                            End If

                        End If
                        ' Branch joints are added only when the valve's first output is a tube
                        ' that leads directly to an indoor unit with a master.
                        If solenoidValve.OutItems.Count > 0 AndAlso TypeOf solenoidValve.OutItems(0) Is Tube Then
                            Dim branchValveMaster1 As FixedBranch = Nothing
                            Dim branchValveMaster2 As FixedBranch = Nothing
                            Dim tube As Tube = solenoidValve.OutItems(0)
                            If tube.OutItems.Count > 0 AndAlso TypeOf tube.OutItems(0) Is IndoorUnit Then
                                Dim indoorUnit As IndoorUnit = tube.OutItems(0)
                                If indoorUnit.Master IsNot Nothing Then
                                    Dim ismaster1 As Integer = 0
                                    Dim ismaster2 As Integer = 0
                                    ' A 3-way division picks the indoor master's AddBranchKey21
                                    ' and AddBranchKey22; any other division, or none, picks
                                    ' AddBranchKey11 and AddBranchKey12.
                                    If tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso tubingSystem.OutdoorUnitDivision.Is3way Then
                                        ismaster1 = indoorUnit.Master.AddBranchKey21
                                        ismaster2 = indoorUnit.Master.AddBranchKey22
                                    Else
                                        ismaster1 = indoorUnit.Master.AddBranchKey11
                                        ismaster2 = indoorUnit.Master.AddBranchKey12
                                    End If
                                    ' Keys not found in FixedDatas.Branches leave the master as
                                    ' Nothing, so no branch row is added for them.
                                    If FixedDatas.Branches.Contains(ismaster1) Then branchValveMaster1 = FixedDatas.Branches(ismaster1)
                                    If FixedDatas.Branches.Contains(ismaster2) Then branchValveMaster2 = FixedDatas.Branches(ismaster2)
                                End If
                            End If

                            ' These rows use the same branch key space as the Branches section, so
                            ' the counts merge with branch rows for the same master.
                            If branchValveMaster1 IsNot Nothing Then
                                key = GetKey(PpgGlobalModule.ObjectTypeKeys.分岐菅, branchValveMaster1.Key)
                                If _jointList.ContainsKey(key) = False Then
                                    _jointList.Add(key, New UnitListItem(branchValveMaster1.DivisionName, branchValveMaster1.ModelName, _root))
                                    _jointList(key).LinkObject = branchValveMaster1
                                End If
                                _jointList(key).Increment(tubingSystem.Key)
                            End If
                            If branchValveMaster2 IsNot Nothing Then
                                key = GetKey(PpgGlobalModule.ObjectTypeKeys.分岐菅, branchValveMaster2.Key)
                                If _jointList.ContainsKey(key) = False Then
                                    _jointList.Add(key, New UnitListItem(branchValveMaster2.DivisionName, branchValveMaster2.ModelName, _root))
                                    _jointList(key).LinkObject = branchValveMaster2
                                End If
                                _jointList(key).Increment(tubingSystem.Key)
                            End If
                        End If
                    Else
                        ' A master with Count of one or less is listed as itself, plus its general
                        ' kit when one is set and found.
                        key = GetKey(PpgGlobalModule.ObjectTypeKeys.電磁弁, solenoidValve.Master.Key)
                        If _jointList.ContainsKey(key) = False Then
                            _jointList.Add(key, New UnitListItem(solenoidValve.Master.DivisionName, solenoidValve.Master.ModelName, _root))
                            _jointList(key).LinkObject = solenoidValve.Master
                        End If
                        _jointList(key).Increment(tubingSystem.Key)

                        If solenoidValve.Master.GeneralKitKey > 0 Then
                            If FixedDatas.GeneralKits.Contains(solenoidValve.Master.GeneralKitKey) Then
                                Dim fKit As FixedGeneralKit = FixedDatas.GeneralKits(solenoidValve.Master.GeneralKitKey)

                                key = GetKey(PpgGlobalModule.ObjectTypeKeys.汎用品番, fKit.Key)
                                If _jointList.ContainsKey(key) = False Then
                                    _jointList.Add(key, New UnitListItem(fKit.DivisionName, fKit.ModelName, _root))
                                    _jointList(key).LinkObject = fKit
                                End If
                                _jointList(key).Increment(tubingSystem.Key)
                            End If
                        End If
                    End If
                End If
            Next

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ' ボールバルブ
            ' RAP弁
            ' EEE弁
            ' 締切弁
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            For Each tube As Tube In tubingSystem.Tubes
                ' A ball valve row needs both the connected flag and a master.
                If tube.BallValveConnected AndAlso tube.BallValveMaster IsNot Nothing Then
                    key = GetKey(PpgGlobalModule.ObjectTypeKeys.ボールバルブ, tube.BallValveMaster.Key)
                    If _jointList.ContainsKey(key) = False Then
                        _jointList.Add(key, New UnitListItem(tube.BallValveMaster.DivisionName, tube.BallValveMaster.ModelName, _root))
                        _jointList(key).LinkObject = tube.BallValveMaster
                    End If
                    _jointList(key).Increment(tubingSystem.Key)
                End If
                ' A RAP valve is listed either as its referenced fixed valves, when either
                ' ReferKey is positive, or as its own master otherwise.
                If tube.RAPValveConnected AndAlso tube.RAPValveMaster IsNot Nothing Then
                    If tube.RAPValveMaster.ReferKey1 > 0 Or tube.RAPValveMaster.ReferKey2 > 0 Then
                        If tube.RAPValveMaster.ReferKey1 > 0 Then
                            key = GetKey(PpgGlobalModule.ObjectTypeKeys.ガス管弁キット, tube.RAPValveMaster.ReferKey1)
                            If _jointList.ContainsKey(key) = False Then
                                ' FixedDatas.RAPValves is read only when the row is first created.
                                ' The lookup is not guarded by a Contains check, unlike the
                                ' solenoid valve lookups.
                                Dim fRapValve As FixedRAPValve = FixedDatas.RAPValves(tube.RAPValveMaster.ReferKey1)
                                _jointList.Add(key, New UnitListItem(fRapValve.DivisionName, fRapValve.ModelName, _root))
                                _jointList(key).LinkObject = fRapValve
                            End If
                            _jointList(key).Increment(tubingSystem.Key)
                        End If
                        If tube.RAPValveMaster.ReferKey2 > 0 Then
                            key = GetKey(PpgGlobalModule.ObjectTypeKeys.ガス管弁キット, tube.RAPValveMaster.ReferKey2)
                            If _jointList.ContainsKey(key) = False Then
                                Dim fRapValve As FixedRAPValve = FixedDatas.RAPValves(tube.RAPValveMaster.ReferKey2)
                                _jointList.Add(key, New UnitListItem(fRapValve.DivisionName, fRapValve.ModelName, _root))
                                _jointList(key).LinkObject = fRapValve
                            End If
                            _jointList(key).Increment(tubingSystem.Key)
                        End If
                    Else
                        ' This uses the same object type as the referenced valves, so a master key
                        ' equal to a ReferKey adds to that row.
                        key = GetKey(PpgGlobalModule.ObjectTypeKeys.ガス管弁キット, tube.RAPValveMaster.Key)
                        If _jointList.ContainsKey(key) = False Then
                            _jointList.Add(key, New UnitListItem(tube.RAPValveMaster.DivisionName, tube.RAPValveMaster.ModelName, _root))
                            _jointList(key).LinkObject = tube.RAPValveMaster
                        End If
                        _jointList(key).Increment(tubingSystem.Key)
                    End If

                    ' The branch rule matches the solenoid one: with Count above one and an indoor
                    ' unit at the tube's first output, the two branch keys are chosen by Is3way
                    ' and each one that is found is counted.
                    If tube.RAPValveMaster.Count > 1 Then
                        If tube.OutItems.Count > 0 AndAlso TypeOf tube.OutItems(0) Is IndoorUnit Then
                            Dim indoorUnit As IndoorUnit = tube.OutItems(0)
                            If indoorUnit.Master IsNot Nothing Then
                                Dim ismaster1 As Integer = 0
                                Dim ismaster2 As Integer = 0
                                If tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso tubingSystem.OutdoorUnitDivision.Is3way Then
                                    ismaster1 = indoorUnit.Master.AddBranchKey21
                                    ismaster2 = indoorUnit.Master.AddBranchKey22
                                Else
                                    ismaster1 = indoorUnit.Master.AddBranchKey11
                                    ismaster2 = indoorUnit.Master.AddBranchKey12
                                End If
                                ' Branch rows are read directly from FixedDatas.Branches, and both
                                ' the label and the LinkObject come from the same entry.
                                If FixedDatas.Branches.Contains(ismaster1) Then
                                    key = GetKey(PpgGlobalModule.ObjectTypeKeys.分岐菅, ismaster1)
                                    If _jointList.ContainsKey(key) = False Then
                                        _jointList.Add(key, New UnitListItem(FixedDatas.Branches(ismaster1).DivisionName, FixedDatas.Branches(ismaster1).ModelName, _root))
                                        _jointList(key).LinkObject = FixedDatas.Branches(ismaster1)
                                    End If
                                    _jointList(key).Increment(tubingSystem.Key)
                                End If
                                If FixedDatas.Branches.Contains(ismaster2) Then
                                    key = GetKey(PpgGlobalModule.ObjectTypeKeys.分岐菅, ismaster2)
                                    If _jointList.ContainsKey(key) = False Then
                                        _jointList.Add(key, New UnitListItem(FixedDatas.Branches(ismaster2).DivisionName, FixedDatas.Branches(ismaster2).ModelName, _root))
                                        _jointList(key).LinkObject = FixedDatas.Branches(ismaster2)
                                    End If
                                    _jointList(key).Increment(tubingSystem.Key)
                                End If
                            End If
                        End If
                    End If

                End If
                ' An EEE valve is listed only when it is connected and has a master.
                If tube.EEEValveConnected AndAlso tube.EEEValveMaster IsNot Nothing Then
                    key = GetKey(PpgGlobalModule.ObjectTypeKeys.EEEバルブ, tube.EEEValveMaster.Key)
                    If _jointList.ContainsKey(key) = False Then
                        _jointList.Add(key, New UnitListItem(tube.EEEValveMaster.DivisionName, tube.EEEValveMaster.ModelName, _root))
                        _jointList(key).LinkObject = tube.EEEValveMaster
                    End If
                    _jointList(key).Increment(tubingSystem.Key)
                End If
            Next

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ' ヘッダージョイント
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            For Each headerJoint As HeaderJoint In tubingSystem.HeaderJoints

                ' Each header joint counts once, and a second time when it has five or more
                ' outputs. For example, headers with 4 and 6 outputs give counts of 1 and 2.
                If headerJoint.Master IsNot Nothing Then
                    key = GetKey(PpgGlobalModule.ObjectTypeKeys.ヘッダー, headerJoint.Master.Key)
                    If _jointList.ContainsKey(key) = False Then
                        _jointList.Add(key, New UnitListItem(headerJoint.Master.DivisionName, headerJoint.Master.ModelName, _root))
                        _jointList(key).LinkObject = headerJoint.Master
                    End If
                    _jointList(key).Increment(tubingSystem.Key)

                    ' The extra count depends only on the number of outputs, not on what those
                    ' outputs are.
                    If headerJoint.OutItems.Count >= 5 Then
                        _jointList(key).Increment(tubingSystem.Key)
                    End If
                End If
            Next

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ' 複合弁
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            For Each solenoidValve As CompoundSolenoidValve In tubingSystem.CompoundSolenoidValves
                ' Compound valves are listed by their own master, with no lookup into referenced
                ' parts.
                If solenoidValve.Master IsNot Nothing Then
                    key = GetKey(PpgGlobalModule.ObjectTypeKeys.集合電磁弁, solenoidValve.Master.Key)
                    If _jointList.ContainsKey(key) = False Then
                        _jointList.Add(key, New UnitListItem(solenoidValve.Master.DivisionName, solenoidValve.Master.ModelName, _root))
                        _jointList(key).LinkObject = solenoidValve.Master
                    End If
                    _jointList(key).Increment(tubingSystem.Key)
                End If
            Next


            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ' 高温リターンユニット
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

            If _root.HRBoxSupported Then
                ' HR boxes are listed only when _root reports HRBoxSupported. Otherwise they are
                ' left out of the list entirely.
                For Each hrBox As HRBox In tubingSystem.HRBoxes
                    If hrBox.Master IsNot Nothing Then
                        key = GetKey(PpgGlobalModule.ObjectTypeKeys.HRBox, hrBox.Master.Key)
                        If _jointList.ContainsKey(key) = False Then
                            _jointList.Add(key, New UnitListItem(hrBox.Master.DivisionName, hrBox.Master.ModelName, _root))
                            _jointList(key).LinkObject = hrBox.Master
                        End If
                        _jointList(key).Increment(tubingSystem.Key)
                    End If
                Next
            End If

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ' システムコントローラー
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            If _root.ActiveDocument IsNot Nothing Then
                ' Every controller in the active document is checked against every system. With no
                ' active document, no controller rows are added.
                For Each basicController As SystemController In _root.ActiveDocument.SystemControllers
                    ' Is compares references, so only a controller pointing at this very tubing
                    ' system object is counted.
                    If basicController.TubingSystem Is tubingSystem Then
                        ' All controllers share one fixed key, so there is a single controller row
                        ' counted per system.
                        key = GetKey(PpgGlobalModule.ObjectTypeKeys.システムコントローラ, 19)
                        If _controllerList.ContainsKey(key) = False Then
                            ' The row has a localized label, an empty model text and no
                            ' LinkObject.
                            _controllerList.Add(key, New UnitListItem(_root.TextManager.GetText(TextResourceKeys.オブジェクト_システムコントローラ), "", _root))
                        End If
                        _controllerList(key).Increment(tubingSystem.Key)
                    End If
                Next
            End If
        Next
    End Sub

    '=========================================================================================================================
    ' チューブキーの取得
    ' @Create
    ' @Modify 2021/12/10 Change return type Int64 -> Integer
    '=========================================================================================================================
    Public Overrides Function GetTubeKey(ByVal tubeType As Integer, ByVal key As Integer, ByVal addCharge As Integer) As Integer
        ' Packs three numbers into one key. For example, type 2, key 15 and addCharge 0 give
        ' 200000 + 15000 + 0 = 215000. The keys stay distinct only while key is below 100 and
        ' addCharge is below 1000, and the result must fit in an Integer.
        Return tubeType * 100000 + key * 1000 + addCharge
    End Function

End Class
