Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.BaseCollections
Imports Lorvolin.Utilitys
Imports PpgGlobalModule

''' <summary>
''' Tubing system for outdoor-unit-based piping. It builds the length, elevation, density and
''' charge checks, sums refrigerant charge, picks branch fittings and classifies indoor-unit
''' mixes. Most limits come from the typical outdoor unit's master, so callers must ensure at
''' least one outdoor unit exists.
''' </summary>
Public Class TubingSystem_OS
    Inherits TubingSystem

    ''' <summary>
    ''' Offsets from an item's text key to its alternative limit marks. The item's title, mark and
    ''' unit take the key and the next two, so the marks start at 3.
    ''' </summary>
    Private Enum LimitMarkTextKeys
        UpPutHeightDifference = 3
    End Enum

    Public Sub New(ByVal ownerCollection As TubingSystems, ByVal key As Integer, ByVal drawingMode As DrawingModeKeys, Optional ByVal name As String = "")
        MyBase.New(ownerCollection, key, drawingMode, name)
    End Sub


    Public Overrides Sub RefreshResult()

        ' Stays 0 whenever 第一分岐から最長最短 has not yet been handled in the loop. The 計算 mode of 室内間高低差
        ' would then compute 35 and cap it to 15.
        Dim longestFromFirstBranchToLastIndoorUnit As Double = 0.0
        ' Summed before any item is built and read by both 室内間高低差 and 総和長. Tube lengths are added
        ' unrounded here, unlike GetRefrigerantAmount, which rounds each tube to 0.1 first.
        Dim totalTubeLength As Double = 0.0


        _lengthCheckItems.Clear()

        ' The list is cleared before this exit, so with no outdoor units the result is empty
        ' and no ResultChanged event is raised. Everything below may assume at least one
        ' outdoor unit.
        If _outdoorUnits.Count = 0 Then Exit Sub

        ' Every tube in the system counts, including the main tube and tubes that have no Master.
        For Each tube As Tube In _tubes
            totalTubeLength += tube.Length
        Next

        ' Risers and up/downs add length only in riser drawing mode; up/down heights count by
        ' absolute value.
        If Me.DrawingMode = DrawingModeKeys.平面図 Then
            ' Only risers flagged IsInsideRiser add their between-riser height, and that height is
            ' not rounded here.
            For Each riser As Riser In _risers
                If riser.IsInsideRiser Then
                    totalTubeLength += riser.GetBetweenRiserHeight
                End If
            Next

            For Each updown As UpDown In _upDowns
                ' Example: up/downs of 3 and -2 add 5, not 1, because each height is taken as its
                ' absolute value.
                totalTubeLength += Convert.ToDouble(Math.Abs(updown.UpDownHeight))
            Next
        End If

        ' One between-length is added per HR box whose master is set and has a between tube.
        For Each hrbox As HRBox In Me._hrBoxes
            ' HR boxes with no master, an unset master, or no SetBetweenTube add nothing. Two
            ' qualifying HR boxes add the between-length twice.
            If Not hrbox.Master Is Nothing AndAlso hrbox.Master.SetFlag AndAlso Not hrbox.Master.SetBetweenTube Is Nothing Then
                totalTubeLength += Convert.ToDouble(Me.HRBoxBetweenLength)
            End If
        Next

        ' Checked only when MaxOutdoorUnits is above 1. Even then, the groups listed in the first
        ' case get no main-tube item.
        If Me.MaxOutdoorUnits > 1 Then
            Select Case Me.OutdoorUnitDivision.GroupKey
                Case OutdoorUnitGroupKeys.PACi_Model2, _
                     OutdoorUnitGroupKeys.PACi_Model3, _
                     OutdoorUnitGroupKeys.PACi_Model2018, _
                     OutdoorUnitGroupKeys.PACi_Model2020, _
                     OutdoorUnitGroupKeys.PAirHi, _
                     OutdoorUnitGroupKeys.M
                Case Else
                    ' Every group outside the list gets the main-tube check. Its limit is later
                    ' 120 for Ecoi, otherwise the division or fixed-data limit.
                    _lengthCheckItems.Add(TubingLengthCheckItemKeys.メイン配管長, New TubingLengthCheckItem(TubingLengthCheckItemKeys.メイン配管長))
            End Select
        End If

        ' Added for every system, so it leaves the list at the end only if both of its limits come
        ' out as 0.
        _lengthCheckItems.Add(TubingLengthCheckItemKeys.最大配管長, New TubingLengthCheckItem(TubingLengthCheckItemKeys.最大配管長))

        ' The three listed groups skip 最大配管相当長, and every other group gets it.
        Select Case Me.OutdoorUnitDivision.GroupKey
            Case OutdoorUnitGroupKeys.PACi_Heating, _
                 OutdoorUnitGroupKeys.PACi, _
                 OutdoorUnitGroupKeys.PACi_Model2014
            Case Else
                _lengthCheckItems.Add(TubingLengthCheckItemKeys.最大配管相当長, New TubingLengthCheckItem(TubingLengthCheckItemKeys.最大配管相当長))
        End Select

        ' Its MaxValue comes straight from the division. Under password management it is later
        ' replaced by a value derived from the indoor elevation spread, and the 70 m rule may set
        ' it to 30.
        _lengthCheckItems.Add(TubingLengthCheckItemKeys.第一分岐から最長最短, New TubingLengthCheckItem(TubingLengthCheckItemKeys.第一分岐から最長最短))

        ' Added for every group. Its limit comes from the typical master, or from the division
        ' when the master value is not positive.
        _lengthCheckItems.Add(TubingLengthCheckItemKeys.分岐から室内機, New TubingLengthCheckItem(TubingLengthCheckItemKeys.分岐から室内機))

        ' Only PAirHi measures from a solenoid valve or HR box down to each indoor unit, with a
        ' fixed limit of 30.
        If Me.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAirHi Then
            _lengthCheckItems.Add(TubingLengthCheckItemKeys.電磁弁_室内, New TubingLengthCheckItem(TubingLengthCheckItemKeys.電磁弁_室内))
        End If


        ' The system division's setting is checked first. The set outdoor unit's own division is
        ' consulted only when that value is not positive. In both cases the item's limit is the
        ' fixed 10.
        If Me.OutdoorUnitDivision.MaxOutdoorPipingLongestShortest > 0 Then
            _lengthCheckItems.Add(TubingLengthCheckItemKeys.室外接続配管最長最短, New TubingLengthCheckItem(TubingLengthCheckItemKeys.室外接続配管最長最短))
        ElseIf Not Me.SetOutdoorUnit Is Nothing Then
            If Me.SetOutdoorUnit.Division.MaxOutdoorPipingLongestShortest > 0 Then
                _lengthCheckItems.Add(TubingLengthCheckItemKeys.室外接続配管最長最短, New TubingLengthCheckItem(TubingLengthCheckItemKeys.室外接続配管最長最短))
            End If
        End If


        ' Added for every system. Its limit depends on the sign of the chosen elevation and may be
        ' raised to 70 after the loop.
        _lengthCheckItems.Add(TubingLengthCheckItemKeys.室外室内高低差, New TubingLengthCheckItem(TubingLengthCheckItemKeys.室外室内高低差))

        ' The elevation between indoor units is checked only when MaxIndoorUnits is above 1.
        If Me.MaxIndoorUnits > 1 Then
            _lengthCheckItems.Add(TubingLengthCheckItemKeys.室内間高低差, New TubingLengthCheckItem(TubingLengthCheckItemKeys.室内間高低差))
        End If

        ' Requires a PAC_Multi division with AllowTriple and exactly four indoor units. The two
        ' groups named in the inner Select never get the second-branch item.
        If Me.OutdoorUnitDivision.GlobalCategory = GlobalCategoryKeys.PAC_Multi AndAlso (Me.OutdoorUnitDivision.AllowTriple And Me._indoorUnits.Count = 4) Then
            Select Case Me.OutdoorUnitDivision.GroupKey
                Case OutdoorUnitGroupKeys.PAC_Small, OutdoorUnitGroupKeys.PQRY_P
                    '3分岐非対応(2馬力、3馬力)
                Case Else
                    _lengthCheckItems.Add(TubingLengthCheckItemKeys.第二分岐から室内機, New TubingLengthCheckItem(TubingLengthCheckItemKeys.第二分岐から室内機))
            End Select
        End If

        ' Ecoi divisions get no total-length check. Every other type gets 総和長, with a limit from
        ' the set outdoor unit or the typical master.
        If Me.OutdoorUnitDivision.Type <> EnergyTypes.Ecoi Then
            _lengthCheckItems.Add(TubingLengthCheckItemKeys.総和長, New TubingLengthCheckItem(TubingLengthCheckItemKeys.総和長))
        End If

        ' Added for every system. Its value comes from CalcLimitDensity and its limit from fixed
        ' data or the division.
        _lengthCheckItems.Add(TubingLengthCheckItemKeys.限界濃度, New TubingLengthCheckItem(TubingLengthCheckItemKeys.限界濃度))

        '追加充てん量
        Select Case Me.OutdoorUnitDivision.GroupKey
            Case OutdoorUnitGroupKeys.Chiller_Small_Water, _
                 OutdoorUnitGroupKeys.Chiller_Large_Water, _
                 OutdoorUnitGroupKeys.Chiller_Large_BrineOrWater, _
                 OutdoorUnitGroupKeys.PACi_Leaseback, _
                 OutdoorUnitGroupKeys.PACi_Model2, _
                 OutdoorUnitGroupKeys.PACi_Model3, _
                 OutdoorUnitGroupKeys.PACi, _
                 OutdoorUnitGroupKeys.PACi_Model2018, _
                 OutdoorUnitGroupKeys.PACi_Model2020, _
                 OutdoorUnitGroupKeys.PACi_Model2021_HP, _
                 OutdoorUnitGroupKeys.PAirHi, _
                 OutdoorUnitGroupKeys.PACi_Model2023_PURY_EVA, _
                 OutdoorUnitGroupKeys.PACi_Model2015_Heat, _
                 OutdoorUnitGroupKeys.M, _
                 OutdoorUnitGroupKeys.Chiller_Module_Water, _
                 OutdoorUnitGroupKeys.Chiller_Module_BrineOrWater

                ' Within the listed groups, Ecoi divisions add neither item. PQAY, in the next
                ' case, adds only 最大冷媒量 and has no Ecoi test.
                If Not Me.OutdoorUnitDivision.Type = EnergyTypes.Ecoi Then
                    ' 出荷時充填分 has no case in the loop below, so it keeps the values the
                    ' TubingLengthCheckItem constructor gave it. It is also exempt from the
                    ' zero-limit removal at the end.
                    _lengthCheckItems.Add(TubingLengthCheckItemKeys.出荷時充填分, New TubingLengthCheckItem(TubingLengthCheckItemKeys.出荷時充填分))
                    _lengthCheckItems.Add(TubingLengthCheckItemKeys.最大冷媒量, New TubingLengthCheckItem(TubingLengthCheckItemKeys.最大冷媒量))
                End If

            Case OutdoorUnitGroupKeys.PQAY
                _lengthCheckItems.Add(TubingLengthCheckItemKeys.最大冷媒量, New TubingLengthCheckItem(TubingLengthCheckItemKeys.最大冷媒量))
        End Select

        ' PAirHi also gets the discharge-pipe charge item. That item sums its 3-way tubes,
        ' truncates to 0.01 and uses a limit of 9.
        If Me.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAirHi Then
            _lengthCheckItems.Add(TubingLengthCheckItemKeys.吐出管追加冷媒量, New TubingLengthCheckItem(TubingLengthCheckItemKeys.吐出管追加冷媒量))
        End If

        Select Case Me.OutdoorUnitDivision.GroupKey
            Case OutdoorUnitGroupKeys.PACi_Heating, _
                 OutdoorUnitGroupKeys.PACi, _
                 OutdoorUnitGroupKeys.PACi_Model2014

                ' Both items apply only to WX refrigerant in these three groups. 室内最低床面積 reads the
                ' value of 総冷媒量, so it must be added after it.
                If Me.OutdoorUnitDivision.RefrigerantType = RefrigerantTypeKeys.WX Then
                    '水冷ユニットの場合
                    _lengthCheckItems.Add(TubingLengthCheckItemKeys.総冷媒量, New TubingLengthCheckItem(TubingLengthCheckItemKeys.総冷媒量))
                    _lengthCheckItems.Add(TubingLengthCheckItemKeys.室内最低床面積, New TubingLengthCheckItem(TubingLengthCheckItemKeys.室内最低床面積))
                End If
        End Select

        ' One pass fills every item. Each case sets Value and MaxValue, and some also set
        ' MaxValue2 or Mark. A case may read an item only if that item was handled earlier in this
        ' same pass.
        For Each item As KeyValuePair(Of TubingLengthCheckItemKeys, TubingLengthCheckItem) In _lengthCheckItems
            Dim itemValue As TubingLengthCheckItem = Me._lengthCheckItems(item.Key)

            Select Case itemValue.ItemType
                Case TubingLengthCheckItemKeys.メイン配管長
                    '主管の配管長

                    If Me.GroupKey = OutdoorUnitGroupKeys.AHUreturnduct Then
                        ' Only the first indoor unit in collection order is examined. Its value is
                        ' the largest GetRiserTubeLength among its tube inlets, or 0 if it has no
                        ' tube inlet. With no indoor units Value is not set here.
                        If Me._indoorUnits.Count > 0 Then
                            Dim idu As IndoorUnit = Me._indoorUnits.ItemAt(0)
                            Dim maxTubeLength As Double = 0
                            For iIdx As Integer = 0 To idu.InItems.Count - 1
                                If TypeOf idu.InItems(iIdx) Is Tube Then
                                    Dim tube As Tube = DirectCast(idu.InItems(iIdx), Tube)
                                    If Me.GetRiserTubeLength(tube) > maxTubeLength Then maxTubeLength = Me.GetRiserTubeLength(tube)
                                End If
                            Next
                            itemValue.Value = maxTubeLength
                        End If

                    ElseIf (Me.GroupKey = OutdoorUnitGroupKeys.FDTQ50_71_100_140A OrElse Me.GroupKey = OutdoorUnitGroupKeys.WV_QH OrElse Me.GroupKey = OutdoorUnitGroupKeys.WH_WV) AndAlso Me.OutdoorUnits.Count = 4 Then
                        '1系統4台（対向）の場合、室内台数は1番に接続されている台数
                        If Me._indoorUnits.Count > 0 Then
                            ' The same measurement as the AHUreturnduct case, taken from the first
                            ' indoor unit only. It applies to these three groups when exactly four
                            ' outdoor units are present.
                            Dim idu As IndoorUnit = Me._indoorUnits.ItemAt(0)
                            Dim maxTubeLength As Double = 0
                            For iIdx As Integer = 0 To idu.InItems.Count - 1
                                If TypeOf idu.InItems(iIdx) Is Tube Then
                                    Dim tube As Tube = DirectCast(idu.InItems(iIdx), Tube)
                                    If Me.GetRiserTubeLength(tube) > maxTubeLength Then maxTubeLength = Me.GetRiserTubeLength(tube)
                                End If
                            Next

                            itemValue.Value = maxTubeLength
                        End If
                    Else

                        ' With no main tube, Value is left unset in this branch, while the limits
                        ' below are still assigned.
                        If Not Me._mainTube Is Nothing Then
                            ' isTarget starts True, so a main tube with no outlets is still
                            ' measured.
                            Dim isTarget As Boolean = True
                            ' A main tube feeding an indoor unit or solenoid valve directly
                            ' scores 0. A reducer on either side of the main tube adds the
                            ' tube beyond it.
                            If 0 < Me._mainTube.OutItems.Count Then
                                ' Only the first outlet is inspected. GetObjectType maps it to its
                                ' object kind.
                                Dim enumType As ObjectTypeKeys = GetObjectType(Me._mainTube.OutItems(0))
                                If enumType = ObjectTypeKeys.室内機 OrElse enumType = ObjectTypeKeys.電磁弁 Then
                                    isTarget = False
                                End If
                            End If
                            If isTarget Then
                                ' Example: if GetRiserTubeLength gives 12 for the main tube, 8 for
                                ' the tube beyond an outlet reducer and 5 for the tube before an
                                ' inlet reducer, Value is 12 + 8 + 5 = 25.
                                itemValue.Value = GetRiserTubeLength(Me._mainTube)

                                ' Only the first outlet and the first inlet are checked for a
                                ' reducer. Only one tube beyond each reducer is added.
                                If Me._mainTube.OutItems.Count > 0 AndAlso TypeOf Me._mainTube.OutItems(0) Is Reducer Then
                                    Dim reducer As Reducer = DirectCast(Me._mainTube.OutItems(0), Reducer)
                                    If reducer.OutItems.Count > 0 AndAlso TypeOf reducer.OutItems(0) Is Tube Then
                                        Dim tube As Tube = DirectCast(reducer.OutItems(0), Tube)
                                        itemValue.Value += GetRiserTubeLength(tube)
                                    End If
                                End If

                                If Me._mainTube.InItems.Count > 0 AndAlso TypeOf Me._mainTube.InItems(0) Is Reducer Then
                                    Dim reducer As Reducer = DirectCast(Me._mainTube.InItems(0), Reducer)
                                    If reducer.InItems.Count > 0 AndAlso TypeOf reducer.InItems(0) Is Tube Then
                                        Dim tube As Tube = DirectCast(reducer.InItems(0), Tube)
                                        itemValue.Value += GetRiserTubeLength(tube)
                                    End If
                                End If
                            Else
                                'μの特別対応
                                itemValue.Value = 0
                            End If
                        End If
                    End If

                    ' A positive division limit overrides the fixed-data MainTubeLength. A zero or
                    ' negative value falls back to the fixed data.
                    If Me.OutdoorUnitDivision.MaxMainTubeLength > 0.0R Then
                        itemValue.MaxValue = Me.OutdoorUnitDivision.MaxMainTubeLength
                    Else
                        ' CType throws if the fixed-data entry cannot be converted to Double.
                        itemValue.MaxValue = CType(FixedDatas.LimitValues(LimitValueKeys.MainTubeLength), Double)
                    End If

                    ' For Ecoi the fixed 120 replaces whichever limit was chosen above.
                    If Me.OutdoorUnitDivision.Type = EnergyTypes.Ecoi Then
                        ' For Ecoi MaxValue2 is not set here. For every other type it is 50,
                        ' alongside the MaxValue chosen above.
                        itemValue.MaxValue = 120
                    Else
                        itemValue.MaxValue2 = 50
                    End If
                Case TubingLengthCheckItemKeys.最大配管長, _
                     TubingLengthCheckItemKeys.最大配管相当長

                    ' Both items take the longest path from any indoor unit upstream. They use the
                    ' overload with no end object, so each walk ends where no case continues, such
                    ' as at an outdoor unit.
                    Dim length As Double = 0

                    For Each indoorUnit As IndoorUnit In _indoorUnits
                        ' Called with no end object and validSizeUp left False, so no per-tube
                        ' size-up coefficient scales these paths. The equivalent length instead
                        ' uses the flat _measureCoefficient below.
                        Dim validLength As Double = GetTopConnectedTubeLength(indoorUnit)
                        ' Shorter or equal paths leave length unchanged. With no indoor units
                        ' Value is 0.
                        If length < validLength Then length = validLength
                    Next

                    itemValue.Value = length
                    If itemValue.ItemType = TubingLengthCheckItemKeys.最大配管相当長 Then
                        Dim measureCoefficient As Double = Me._measureCoefficient
                        ' A zero coefficient is treated as 1 so an unset coefficient cannot
                        ' zero the equivalent length.
                        If measureCoefficient = 0 Then measureCoefficient = 1
                        ' Example: a longest path of 80 with a coefficient of 1.2 gives 96, which
                        ' is compared against MaxEquivLength.
                        itemValue.Value *= measureCoefficient
                        itemValue.MaxValue = Me.OutdoorUnits.Typical.Master.MaxEquivLength
                    Else
                        ' The discharge-length item uses MaxTubeLength, but a size-upped tube
                        ' found below replaces the limit of either item.
                        itemValue.MaxValue = Me.OutdoorUnits.Typical.Master.MaxTubeLength
                    End If

                    ' One size-upped tube anywhere switches both the discharge and the
                    ' equivalent length limit to MaxTubeLength2.
                    If Me.OutdoorUnits.Typical.Master.MaxTubeLength2 > 0.0R Then
                        ' The size-upped flag of any tube in the system counts, not only tubes on
                        ' the longest path.
                        For Each tube2 As Tube In Me._tubes
                            If tube2.SizeUpped Then
                                itemValue.MaxValue = Me.OutdoorUnits.Typical.Master.MaxTubeLength2
                                Exit For
                            End If
                        Next
                    End If

                    If itemValue.ItemType = TubingLengthCheckItemKeys.最大配管相当長 Then
                        Select Case Me.OutdoorUnitDivision.GroupKey
                            Case OutdoorUnitGroupKeys.PAC_COMP_INV, _
                                 OutdoorUnitGroupKeys.Simultaneous_ECOi, _
                                 OutdoorUnitGroupKeys.PMV, _
                                 OutdoorUnitGroupKeys.PACi_Cooling, _
                                 OutdoorUnitGroupKeys.PACi_Model2, _
                                 OutdoorUnitGroupKeys.PACi_Model3, _
                                 OutdoorUnitGroupKeys.PACi, _
                                 OutdoorUnitGroupKeys.PACi_Model2018, _
                                 OutdoorUnitGroupKeys.PACi_Model2020, _
                                 OutdoorUnitGroupKeys.PQHY, _
                                 OutdoorUnitGroupKeys.PQHY_P, _
                                 OutdoorUnitGroupKeys.PHHY, _
                                 OutdoorUnitGroupKeys.PAirHi, _
                                 OutdoorUnitGroupKeys.PQAY, _
                                 OutdoorUnitGroupKeys.M
                                ' These groups get a second limit of 90 on the equivalent length.
                                itemValue.MaxValue2 = 90
                            Case Else
                                ' Setting 0 here means that, if MaxValue is also 0, the item is
                                ' dropped at the end.
                                itemValue.MaxValue2 = 0
                        End Select
                    End If

                Case TubingLengthCheckItemKeys.第一分岐から最長最短
                    If Not Me._mainTube Is Nothing AndAlso Me._mainTube.OutItems.Count > 0 Then
                        ' firstValue starts at Double.MaxValue, so the first indoor unit always
                        ' sets it. min starts at 0.
                        Dim min As Double = 0.0R
                        ' min ends up holding the longest path and firstValue the shortest, so
                        ' a single indoor unit gives 0.
                        Dim firstValue As Double = Double.MaxValue
                        If _indoorUnits.Count > 0 Then
                            For Each indoorUnit As IndoorUnit In _indoorUnits
                                ' Each path is measured from the indoor unit up to the main tube
                                ' by reference, so the main tube itself is not counted. Example:
                                ' paths of 40, 25 and 55 give 55 - 25 = 30.
                                Dim validLength As Double = GetTopConnectedTubeLength(indoorUnit, _mainTube)
                                If validLength > min Then min = validLength
                                If validLength < firstValue Then firstValue = validLength
                            Next
                            itemValue.Value = min - firstValue
                        End If
                    End If
                    ' This limit may later be replaced by the password-management block or by the
                    ' 70 m rule.
                    itemValue.MaxValue = Me.OutdoorUnitDivision.MaxFirstBranchLongestShortest
                    ' Kept for the HighLimit rule of Elevation_IndoorUnits further down. It
                    ' only holds a value there because Longest1stTubeToLastIdu is added before
                    ' Elevation_IndoorUnits and so is handled earlier in this loop; reordering
                    ' the Add calls would leave it at 0.
                    longestFromFirstBranchToLastIndoorUnit = itemValue.Value

                Case TubingLengthCheckItemKeys.分岐から室内機, _
                     TubingLengthCheckItemKeys.第二分岐から室内機

                    ' The longest qualifying path over all indoor units. Units whose first inlet
                    ' is not a tube, or whose tube leads elsewhere, add nothing, so Value can be
                    ' 0.
                    Dim length As Double = 0.0R

                    For Each indoorUnit As IndoorUnit In _indoorUnits
                        ' Only indoor units whose first inlet tube leads into a branch,
                        ' header, compound valve or supported HR box are measured.
                        If indoorUnit.InItems.Count > 0 AndAlso TypeOf indoorUnit.InItems(0) Is Tube Then
                            Dim tube As Tube = DirectCast(indoorUnit.InItems(0), Tube)
                            ' Connection decides what the inlet tube leads into. Only the kinds in
                            ' the Select count as a branch point.
                            Dim objType As ObjectTypeKeys = Me.Connection.GetTubeInsideConnectedObjectType(tube)
                            Dim valid As Boolean = False
                            Select Case objType
                                Case ObjectTypeKeys.分岐菅, ObjectTypeKeys.ヘッダー, ObjectTypeKeys.集合電磁弁
                                    valid = True
                                Case ObjectTypeKeys.HrBox
                                    ' HR boxes count only when the root document reports
                                    ' HRBoxSupported.
                                    If Me._root.HRBoxSupported Then valid = True
                            End Select
                            If valid Then
                                ' The walk stops at the first upstream object of the same kind as
                                ' the one the tube leads into. No size-up is applied.
                                Dim validLength As Double = GetTopConnectedTubeLength(tube, objType)
                                If Me.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAirHi AndAlso Me._outdoorUnits.Typical IsNot Nothing Then
                                    ' Holds the tubes between this tube and the typical outdoor
                                    ' unit, in the order Connection returns them. The loop below
                                    ' stops at the first solenoid valve, HR box or main tube it
                                    ' meets.
                                    Dim connectedTubeList As List(Of Tube) = Me.Connection.GetTopConnectedTubes(tube, Me._outdoorUnits.Typical)
                                    Dim tempLength As Double = 0
                                    ' PAirHi adds the upstream tubes up to a solenoid valve or
                                    ' HR box. Reaching the main tube resets the addition to 0,
                                    ' so such paths add nothing.
                                    If GetObjectType(tube.InItems(0)) = ObjectTypeKeys.分岐菅 OrElse GetObjectType(tube.InItems(0)) = ObjectTypeKeys.HrBox Then
                                        ' Runs only when the tube's first inlet is a branch or an
                                        ' HR box.
                                        For Each connectedTube As Tube In connectedTubeList
                                            If 0 < connectedTube.InItems.Count AndAlso GetObjectType(connectedTube.InItems(0)) = ObjectTypeKeys.HrBox Then
                                                Dim hrBoxItem As HRBox = DirectCast(connectedTube.InItems(0), HRBox)
                                                ' hrBoxItem.Master is read without a Nothing check,
                                                ' so every HR box met here must have a master.
                                                If hrBoxItem.Master.SetFlag Then
                                                    ' HR box ports above 5 add the between-length once.
                                                    If hrBoxItem.GetConnectPointKey(connectedTube) > 5 Then
                                                        tempLength += Convert.ToDouble(Me.HRBoxBetweenLength)
                                                    End If
                                                End If
                                            End If

                                            ' The indoor unit's own tube is already counted in
                                            ' validLength, so it is skipped here, and the main
                                            ' tube adds no length either.
                                            If Not connectedTube Is tube Then
                                                If Me._mainTube Is Nothing OrElse Not connectedTube Is Me._mainTube Then
                                                    tempLength += Me.GetRiserTubeLength(connectedTube)
                                                End If

                                                ' A solenoid valve at this tube's outlet ends the
                                                ' addition, with this tube already included.
                                                If GetObjectType(connectedTube.OutItems(0)) = ObjectTypeKeys.電磁弁 Then
                                                    Exit For
                                                End If
                                                If GetObjectType(connectedTube.OutItems(0)) = ObjectTypeKeys.HrBox Then
                                                    If Not Me._mainTube Is Nothing AndAlso connectedTube Is Me._mainTube Then
                                                        Exit For
                                                    End If
                                                    ' When the tube feeding an HR box starts at a
                                                    ' reducer, the path above that reducer up to the
                                                    ' next branch is also added.
                                                    If GetObjectType(connectedTube.InItems(0)) = ObjectTypeKeys.レデューサー Then
                                                        tempLength += Me.GetTopConnectedTubeLength(connectedTube.InItems(0), ObjectTypeKeys.分岐菅)
                                                    End If
                                                    Exit For
                                                End If
                                            End If

                                            ' Example: if the list reaches the main tube before
                                            ' any solenoid valve or HR box, tempLength returns to
                                            ' 0, and validLength stays at the plain
                                            ' branch-to-indoor length.
                                            If Not Me._mainTube Is Nothing AndAlso connectedTube Is Me._mainTube Then
                                                tempLength = 0
                                                Exit For
                                            End If

                                        Next
                                    End If
                                    ' tempLength stays 0 when the first inlet is neither a branch
                                    ' nor an HR box, so validLength is unchanged.
                                    validLength += tempLength

                                End If
                                If validLength > length Then
                                    length = validLength
                                End If
                            End If
                        End If
                    Next

                    itemValue.Value = length

                    ' For 分岐から室内機, a positive typical-master value wins over the division's value.
                    ' 第二分岐から室内機 takes the master's upper second-branch limit directly.
                    If itemValue.ItemType = TubingLengthCheckItemKeys.分岐から室内機 Then
                        If Me.OutdoorUnits.Typical.Master.MaxBranchToIndoor > 0 Then
                            itemValue.MaxValue = Me.OutdoorUnits.Typical.Master.MaxBranchToIndoor
                        Else
                            itemValue.MaxValue = Me.OutdoorUnitDivision.MaxBranchToIndoor
                        End If
                    Else
                        itemValue.MaxValue = Me.OutdoorUnits.Typical.Master.MaxUpper2ndBranchToIndoorUnit
                    End If

                Case TubingLengthCheckItemKeys.電磁弁_室内
                    Dim length As Double = 0.0R
                    ' An indoor unit is measured only if a solenoid valve or HR box lies upstream
                    ' of it. With no such unit Value is 0.
                    For Each indoorUnit In Me.IndoorUnits
                        Dim ins As Boolean = False
                        Dim targetType As ObjectTypeKeys = ObjectTypeKeys.電磁弁
                        ' A solenoid valve takes precedence over an HR box as the end of the
                        ' measurement.
                        If Me.Connection.GetTopConnectedObjectType(indoorUnit, ObjectTypeKeys.電磁弁, Nothing) Then
                            ins = True
                        Else
                            If Me.Connection.GetTopConnectedObjectType(indoorUnit, ObjectTypeKeys.HrBox, Nothing) Then
                                ins = True
                                targetType = ObjectTypeKeys.HrBox
                            End If
                        End If
                        If ins Then
                            ' The walk stops at the first object of targetType. The length
                            ' therefore runs from the indoor unit up to the nearest solenoid valve
                            ' or, when there is none, the nearest HR box.
                            Dim validLength As Double = GetTopConnectedTubeLength(indoorUnit, targetType)
                            If validLength > length Then length = validLength
                        End If
                    Next
                    itemValue.Value = length
                    ' A fixed limit that does not depend on any master or division.
                    itemValue.MaxValue = 30

                Case TubingLengthCheckItemKeys.室外室内高低差
                    'ε_2.『室内機‐室外機間高低差』の最大値を求めるにあたり、正しい高低差により判定するよう、
                    '　値の取得ロジックを修正した。
                    Dim maxHeightOfIdu As Double = 0
                    ' Records which indoor unit had the largest absolute elevation, so that its
                    ' signed value can be reported.
                    Dim maxIdu As IndoorUnit = Nothing
                    Dim heightOfIdu As Double = 0
                    For Each idu As IndoorUnit In Me._indoorUnits
                        ' A zero indoor elevation means unset, so the system elevation is used
                        ' in its place.
                        heightOfIdu = Math.Abs(idu.Elevation)

                        If heightOfIdu = 0 Then
                            heightOfIdu = Math.Abs(Me._elevation)
                        End If

                        If heightOfIdu > maxHeightOfIdu Then
                            maxHeightOfIdu = heightOfIdu
                            maxIdu = idu
                        End If
                    Next

                    ' Example: elevations of -12 and 8 pick the -12 unit, so Value is -12 and
                    ' MinElevation becomes the limit. With no unit found, or a 0 elevation, the
                    ' system elevation is used.
                    heightOfIdu = 0
                    If Not maxIdu Is Nothing Then
                        heightOfIdu = maxIdu.Elevation
                    End If

                    If heightOfIdu = 0 Then
                        heightOfIdu = Me._elevation
                    End If

                    ' The sign is kept: a negative value selects MinElevation and the other
                    ' mark.
                    itemValue.Value = heightOfIdu


                    If itemValue.Value >= 0 Then

                        ' MaxValue2 is set to 50 only under password management. The 70 m rule
                        ' below may replace both limits.
                        itemValue.MaxValue = Me._outdoorUnits.Typical.Master.MaxElevation
                        If Me.OutdoorUnitDivision.PasswordManegement Then
                            itemValue.MaxValue2 = 50
                        End If
                    Else
                        itemValue.MaxValue = Me._outdoorUnits.Typical.Master.MinElevation
                        ' The item's Mark is replaced by the text at offset UpPutHeightDifference
                        ' of this item's text key.
                        itemValue.Mark = Me._root.TextManager.GetText(TextResourceKeys.配管長チェック_室外室内最大高低差, LimitMarkTextKeys.UpPutHeightDifference)
                    End If

                Case TubingLengthCheckItemKeys.室内間高低差
                    Dim isECO2 As Boolean = False
                    ' Starts at 0, so when ECO2 is off and the elevation mode has no case below,
                    ' the limit stays 0. This item is exempt from removal, so it stays in the
                    ' list.
                    itemValue.MaxValue = 0
                    ' The listed groups are the only ones that may switch to the ECO2 limit.
                    If Me.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PACi_Model2 _
                        OrElse Me.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PACi_Model2018 _
                        OrElse Me.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PACi_Model2021_HP _
                        OrElse Me.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PACi_Model2020 _
                        OrElse Me.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PACi_Model2023_PURY_EVA _
                        OrElse Me.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PACi_Model2015_Heat _
                        OrElse Me.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.M Then
                        ' ECO2 rule: the allowed indoor spread shrinks as total piping grows
                        ' past 500. Example: 600 gives 15 * (2 - 1.2) = 12, and 1100 gives -3,
                        ' which is clamped to 0.
                        If totalTubeLength > 500 Then
                            ' isECO2 stops both the mode-based limit below and the
                            ' password-management limit from replacing this value.
                            isECO2 = True
                            'ECO2対応
                            itemValue.MaxValue = 15.0R * (2.0R - (totalTubeLength / 500.0R))

                            ' Rounded to two decimals before the clamp. Example: a total of 700
                            ' gives 15 * (2 - 1.4) = 9.
                            itemValue.MaxValue = Math.Round(itemValue.MaxValue, 2, MidpointRounding.AwayFromZero)
                            If itemValue.MaxValue < 0 Then
                                itemValue.MaxValue = 0
                            End If
                        End If

                    End If
                    If Not isECO2 Then
                        ' Runs only when ECO2 did not set the limit. 直接 takes a fixed master
                        ' value, and 計算 derives it from the first-branch spread.
                        Select Case Me._outdoorUnits.Typical.Master.MaxElevationMode
                            Case MaxElevationModeKeys.直接
                                itemValue.MaxValue = Me._outdoorUnits.Typical.Master.MaxIndoorUnitsElevation
                            Case MaxElevationModeKeys.計算
                                ' Example: a first-branch spread of 10 gives 30, capped to 15;
                                ' a spread of 50 gives 10; a spread of 70 or more gives 0.
                                itemValue.MaxValue = 35.0R - longestFromFirstBranchToLastIndoorUnit / 2.0R
                                If itemValue.MaxValue < 0 Then
                                    itemValue.MaxValue = 0
                                ElseIf itemValue.MaxValue > 15 Then
                                    itemValue.MaxValue = 15
                                End If
                        End Select
                    End If


                    Dim length As Double = 0

                    ' Every pair of indoor units is compared, O(n²). A zero elevation falls
                    ' back to the system elevation here as well.
                    For Each indoorUnit As IndoorUnit In Me._indoorUnits
                        ' Example: elevations of 0, 5 and -3 with a system elevation of 2 become
                        ' 2, 5 and -3, giving a largest difference of 8.
                        Dim height1 As Double = indoorUnit.Elevation
                        If height1 = 0 Then
                            height1 = Me._elevation
                        End If

                        ' Each pair is visited twice, once in each order. The absolute difference
                        ' makes both visits give the same value.
                        For Each indoorUnit2 As IndoorUnit In Me._indoorUnits
                            If Not indoorUnit2 Is indoorUnit Then
                                Dim height2 As Double = indoorUnit2.Elevation
                                If height2 = 0 Then
                                    height2 = Me._elevation
                                End If

                                Dim validHeight As Double = Math.Abs(height1 - height2)
                                If validHeight > length Then length = validHeight
                            End If
                        Next
                    Next
                    itemValue.Value = length
                    ' With password management this limit replaces the one computed above,
                    ' unless ECO2 already applied. L3 is the longest-minus-shortest
                    ' first-branch spread.
                    If Not Me.OutdoorUnitDivision Is Nothing AndAlso Me.OutdoorUnitDivision.PasswordManegement Then
                        ' 第一分岐から最長最短 is always in the list at this point, because it is added for
                        ' every system and removal happens only after the loop.
                        If isECO2 = False AndAlso Me._lengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.第一分岐から最長最短) Then
                            Dim outdoorPhipingLongestShortest As Double = Me._lengthCheckItems(TubingLengthCheckItemKeys.第一分岐から最長最短).Value 'L3

                            Dim overAllelevation2 As Double = 0
                            ' Example: an indoor spread of 20 with L3 = 40 gives 52.5 - 30 =
                            ' 22.5. L3 = 60 gives 7.5, raised to the floor of 15.
                            If length <= 15 Then
                                ' The 15 case depends only on the indoor spread. L3 is consulted
                                ' only when the spread exceeds 15.
                                overAllelevation2 = 15
                            ElseIf outdoorPhipingLongestShortest <= 30 Then
                                overAllelevation2 = 30
                            Else
                                overAllelevation2 = 52.5 - (0.75 * outdoorPhipingLongestShortest)
                                If overAllelevation2 < 15 Then
                                    overAllelevation2 = 15
                                End If
                            End If

                            ' Rounded to two decimals. MaxValue2 is set to 15 only when this limit
                            ' exceeds 15; otherwise MaxValue2 is left unchanged.
                            itemValue.MaxValue = Math.Round(overAllelevation2, 2, MidpointRounding.AwayFromZero)
                            If itemValue.MaxValue > 15 Then
                                itemValue.MaxValue2 = 15
                            End If
                        End If
                    End If

                Case TubingLengthCheckItemKeys.総和長
                    ' Uses the unrounded sum built before the loop, including risers, up/downs and
                    ' HR box between-lengths.
                    itemValue.Value = totalTubeLength

                    ' A positive value on the set outdoor unit wins. Otherwise the typical
                    ' master's limit is used.
                    If Not Me.SetOutdoorUnit Is Nothing AndAlso Me.SetOutdoorUnit.MaxTotalTubeLength > 0.0R Then
                        itemValue.MaxValue = Me.SetOutdoorUnit.MaxTotalTubeLength
                    Else
                        itemValue.MaxValue = Me.OutdoorUnits.Typical.Master.MaxTotalTubeLength
                    End If

                Case TubingLengthCheckItemKeys.限界濃度
                    ' The fixed-data LimitDensity is the default, and a positive division value
                    ' replaces it.
                    itemValue.Value = Me.CalcLimitDensity
                    itemValue.MaxValue = Utilitys.ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.LimitDensity))
                    If Me.OutdoorUnitDivision.MaxLimitDensity > 0.0R Then
                        itemValue.MaxValue = Me.OutdoorUnitDivision.MaxLimitDensity
                    End If

                Case TubingLengthCheckItemKeys.最大冷媒量
                    ' Count is at least 1 here because of the early exit. The clamp makes the
                    ' index 0 to 2, and systems with more than three units use the three-unit
                    ' limit.
                    Dim olGroup As Integer = Me._outdoorUnits.Count
                    If olGroup < 0 Then
                        olGroup = 1
                    ElseIf olGroup > 3 Then
                        olGroup = 3
                    End If
                    ' Starts at 0, so when no positive value is found the item may be removed at
                    ' the end.
                    itemValue.MaxValue = 0.0
                    If Not Me.SetOutdoorUnit Is Nothing Then
                        ' Example: two outdoor units read index 1, and five units are clamped to 3
                        ' and read index 2.
                        If Me.SetOutdoorUnit.MaxRefrigerantAmount(olGroup - 1) > 0 Then
                            itemValue.MaxValue = Me.SetOutdoorUnit.MaxRefrigerantAmount(olGroup - 1)
                        Else
                            ' When the set outdoor unit has no positive value, its own division's
                            ' value is used even if that is 0.
                            itemValue.MaxValue = Me.SetOutdoorUnit.Division.MaxRefrigerantAmount(olGroup - 1)
                        End If
                    Else
                        ' Without a set outdoor unit, the typical master is tried first and then
                        ' the system division.
                        If Me.OutdoorUnits.Typical.Master.MaxRefrigerantAmount(olGroup - 1) > 0.0R Then
                            itemValue.MaxValue = Me.OutdoorUnits.Typical.Master.MaxRefrigerantAmount(olGroup - 1)
                        Else
                            itemValue.MaxValue = Me.OutdoorUnitDivision.MaxRefrigerantAmount(olGroup - 1)
                        End If
                    End If

                    ' Adds the additional and initial charge amounts, the system-level extra
                    ' charge, and every outdoor unit's InitialCharge. Outdoor units without a
                    ' master add nothing.
                    itemValue.Value = Me.AdditionalChargeAmount + Me.InitialChargeAmount + Convert.ToDouble(Me.GetSystemRefrigerantAddCharge)
                    For Each olu As OutdoorUnit In _outdoorUnits
                        If Not olu.Master Is Nothing Then
                            itemValue.Value += olu.Master.InitialCharge
                        End If
                    Next
                    '26.05を26.1に補正されるのはダメなので、四捨五入せず小数第2位までを採用する
                    Dim calcVal As Decimal = Math.Truncate(CDec(itemValue.Value) * 100)
                    calcVal /= 100
                    itemValue.Value = Convert.ToDouble(calcVal)

                Case TubingLengthCheckItemKeys.室外接続配管最長最短
                    ' The MinValue and MaxValue seeds mean the first outdoor unit sets both
                    ' bounds. With a single outdoor unit Value is 0.
                    Dim maxLength As Double = Double.MinValue
                    Dim minLength As Double = Double.MaxValue
                    For Each olu As OutdoorUnit In Me._outdoorUnits
                        ' Example: downstream lengths of 4.5, 7 and 3 give 7 - 3 = 4, which is
                        ' compared against the fixed 10.
                        Dim validLength As Double = Me.Connection.GetBottomConnectedTubeLength(olu, False, Me.InMainTube)
                        If validLength > maxLength Then maxLength = validLength
                        If validLength < minLength Then minLength = validLength

                    Next
                    itemValue.Value = maxLength - minLength
                    itemValue.MaxValue = 10.0#

                Case TubingLengthCheckItemKeys.総冷媒量
                    ' The maximum limit means this item never exceeds its limit.
                    itemValue.MaxValue = Double.MaxValue
                    ' The same sum as 最大冷媒量, but not truncated. 室内最低床面積, handled next, reads this
                    ' value.
                    itemValue.Value = Me.AdditionalChargeAmount + Me.InitialChargeAmount + Convert.ToDouble(Me.GetSystemRefrigerantAddCharge)
                    For Each olu As OutdoorUnit In _outdoorUnits
                        If Not olu.Master Is Nothing Then
                            itemValue.Value += olu.Master.InitialCharge
                        End If
                    Next

                Case TubingLengthCheckItemKeys.吐出管追加冷媒量
                    ' Value starts from whatever the item held when it was built. It then
                    ' accumulates each 3-way tube's riser-adjusted length times its
                    ' DischargePipeAddValue, skipping tubes without a master.
                    itemValue.MaxValue = 9
                    For Each tube As Tube In _tubes
                        If Not tube.Master Is Nothing AndAlso tube.Master.TubeType = TubeTypes._3Way Then
                            itemValue.Value += Me.GetRiserTubeLength(tube) * Convert.ToDouble(tube.Master.DischargePipeAddValue)
                        End If
                    Next
                    ' Example: 3.4567 becomes 345.67, is truncated to 345, and ends as 3.45.
                    itemValue.Value = (Math.Truncate(itemValue.Value * 100)) / 100

                Case TubingLengthCheckItemKeys.室内最低床面積
                    ' The limit is the room length times its width, passed through
                    ' ConvertValue.ToRoundUp with 1 on the next line.
                    itemValue.MaxValue = Convert.ToDouble(CDec(Me.MinRoomDimensionLength * Me.MinRoomDimensionWidth))
                    itemValue.MaxValue = Convert.ToDouble(Utilitys.ConvertValue.ToRoundUp(CDec(itemValue.MaxValue), 1))
                    itemValue.Value = 0.0
                    ' Reads IIURAdditionCharge, which is added just before this item. Example:
                    ' addCharge 2 gives 0.61896 * 4 + 0.2392 - 0.15684 = 2.5582 for each
                    ' listed unit.
                    If Me._lengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.総冷媒量) Then
                        If Me._lengthCheckItems(TubingLengthCheckItemKeys.総冷媒量).Value <> 0.0 Then
                            ' The total refrigerant taken from 総冷媒量 as Decimal is converted back
                            ' to Double for each polynomial.
                            Dim addCharge As Decimal = CDec(Me._lengthCheckItems(TubingLengthCheckItemKeys.総冷媒量).Value)

                            Dim additionFactor As Decimal = 0.0
                            For Each indoorUnit As IndoorUnit In Me._indoorUnits
                                Select Case indoorUnit.MasterDivision.Key
                                    ' Indoor units whose division key is in neither list add
                                    ' nothing. If no unit matches, Value stays 0 even when 総冷媒量 is
                                    ' nonzero.
                                    Case 104, 105, 106, 108, 109, 110, 111, 113, 114, 116, 117
                                        additionFactor += New Decimal((0.61896 * Math.Pow(Convert.ToDouble(addCharge), 2)) + (0.1196 * Convert.ToDouble(addCharge)) - 0.15684)
                                    Case 107, 112
                                        additionFactor += New Decimal((0.93144 * Math.Pow(Convert.ToDouble(addCharge), 2)) + (0.1964 * Convert.ToDouble(addCharge)) - 0.57216)
                                End Select
                            Next

                            ' The summed factor goes through ToRoundUp with 1 and is compared
                            ' against the area limit set above.
                            itemValue.Value = Convert.ToDouble(Utilitys.ConvertValue.ToRoundUp(additionFactor, 1))
                        End If
                    End If

            End Select

        Next

        '機能追加「パスワード管理対応」
        '2系統だった場合にマークの処理を行うよう修正
        If Not Me.OutdoorUnitDivision Is Nothing AndAlso Me.OutdoorUnitDivision.PasswordManegement AndAlso Me._lengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.第一分岐から最長最短) Then
            ' Password management replaces the first-branch limit with one based on the indoor
            ' spread. Example: a spread of 24 gives 70 - 32 = 38, a spread of 15 or less gives 50,
            ' and a spread above 30 gives 30.
            Dim item As TubingLengthCheckItem = Me._lengthCheckItems(TubingLengthCheckItemKeys.第一分岐から最長最短)
            If Me._lengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.室内間高低差) Then
                ' This is the indoor-to-indoor spread computed in the loop, not the
                ' outdoor-to-indoor elevation.
                Dim olElevation As Double = Me._lengthCheckItems(TubingLengthCheckItemKeys.室内間高低差).Value
                Dim overAllelevation2 As Double = 0

                Select Case olElevation
                    Case Is <= 15
                        item.MaxValue = 50
                    Case Is > 30
                        item.MaxValue = 30
                    Case Else
                        overAllelevation2 = 70 - ((4.0 / 3.0) * olElevation)
                        item.MaxValue = Math.Round(overAllelevation2, 2, MidpointRounding.AwayFromZero)
                End Select

            End If
            item = Nothing
        End If

        '70m構成時の警告
        If Me.IsOver70mTarget(CType(Me.OutdoorUnitDivisionID, OutdoorUnitDivisionKeys)) Then
            ' Only when the outdoor-to-indoor elevation already reports IsError with the loop's
            ' limits are the limits relaxed to 70 and 50.
            If Me._lengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.室外室内高低差) Then
                Dim item As TubingLengthCheckItem = Me._lengthCheckItems(TubingLengthCheckItemKeys.室外室内高低差)
                If item.IsError Then
                    '上限を70mに変更
                    Me._lengthCheckItems(TubingLengthCheckItemKeys.室外室内高低差).MaxValue = 70
                    Me._lengthCheckItems(TubingLengthCheckItemKeys.室外室内高低差).MaxValue2 = 50
                    If Me._lengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.第一分岐から最長最短) Then
                        ' Relaxing the elevation limit tightens two others: the first-branch limit
                        ' becomes 30 and the indoor spread limit becomes 8. These override any
                        ' value set by password management above.
                        Me._lengthCheckItems(TubingLengthCheckItemKeys.第一分岐から最長最短).MaxValue = 30
                    End If

                    If Me._lengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.室内間高低差) Then
                        Me._lengthCheckItems(TubingLengthCheckItemKeys.室内間高低差).MaxValue = 8
                    End If
                End If
            End If
        End If

        ' Items with both limits at zero are treated as not applicable and removed. The keys
        ' are collected first because a dictionary cannot be changed while its keys are being
        ' enumerated. Elevation_IndoorUnits is exempt because the ECO2 clamp can make 0 a real
        ' limit; the other exempt keys are kept whatever their limits.
        Dim minusItems As New List(Of TubingLengthCheckItemKeys)
        For Each key As TubingLengthCheckItemKeys In Me.LengthCheckItems.Keys
            ' Only items with both MaxValue and MaxValue2 at 0 qualify for removal, and the four
            ' listed keys are never removed.
            If Me.LengthCheckItems(key).MaxValue = 0 AndAlso Me.LengthCheckItems(key).MaxValue2 = 0 AndAlso key <> TubingLengthCheckItemKeys.室内間高低差 AndAlso key <> TubingLengthCheckItemKeys.総冷媒量 AndAlso key <> TubingLengthCheckItemKeys.室内最低床面積 AndAlso key <> TubingLengthCheckItemKeys.出荷時充填分 Then
                minusItems.Add(key)
            End If
        Next

        For Each minusItem In minusItems
            Me.LengthCheckItems.Remove(minusItem)
        Next

        ' Raised only after every item is final, including removals, so listeners see the complete
        ' list.
        RaiseResultChanged()
    End Sub


    ''' <summary>
    ''' Walks upstream through InItems(0) from startObj, summing lengths until it reaches endObj
    ''' by reference, runs out of inlets, or meets a type with no case, such as an outdoor unit.
    ''' A single-argument call resolves here because the other overload requires its end type.
    ''' Each level rounds to 0.1, so rounding is applied at every step of the walk.
    ''' </summary>
    Private Function GetTopConnectedTubeLength(ByVal startObj As Object, Optional ByVal endObj As Object = Nothing, Optional ByVal validSizeUp As Boolean = False) As Double
        ' The reference check comes first, so reaching endObj adds nothing for endObj itself.
        Dim length As Double = 0.0R
        If startObj Is endObj Then Return length

        ' Kinds with an empty case, or with no case at all, end the walk and add nothing.
        Select Case GetObjectType(startObj)
            Case ObjectTypeKeys.配管
                Dim tube As Tube = DirectCast(startObj, Tube)
                Dim tubeLength As Double = tube.Length
                Dim isValidSizeUnppedTube As Boolean = False
                ' Size-up coefficients apply to the main tube only when its gas or discharge
                ' size exceeds its base size. Any other tube qualifies only if its base sizes
                ' equal the main tube's base sizes and it was enlarged.
                If tube.IsMainTube Then
                    If Not tube.Master Is Nothing AndAlso Not tube.BaseMaster Is Nothing Then
                        ' Only the gas and discharge sizes are compared, so a larger liquid size
                        ' alone does not qualify.
                        If tube.Master.GasPipeSize > tube.BaseMaster.GasPipeSize OrElse tube.Master.DischargePipeSize > tube.BaseMaster.DischargePipeSize Then
                            isValidSizeUnppedTube = True
                        End If
                    End If
                Else
                    ' OutItems(0) is read without a count check, so every non-main tube here
                    ' must have an outlet.
                    If Not TypeOf tube.OutItems(0) Is IndoorUnit AndAlso Not Me._mainTube Is Nothing Then
                        ' All three base sizes must equal the main tube's base sizes, and the
                        ' tube's gas or discharge size must exceed its own base size.
                        If Not Me._mainTube.BaseMaster Is Nothing AndAlso Not tube.BaseMaster Is Nothing Then
                            If tube.BaseMaster.GasPipeSize = Me._mainTube.BaseMaster.GasPipeSize AndAlso _
                              tube.BaseMaster.DischargePipeSize = Me._mainTube.BaseMaster.DischargePipeSize AndAlso _
                              tube.BaseMaster.LiquidPipeSize = Me._mainTube.BaseMaster.LiquidPipeSize Then
                                If tube.Master.GasPipeSize > tube.BaseMaster.GasPipeSize OrElse tube.Master.DischargePipeSize > tube.BaseMaster.DischargePipeSize Then
                                    isValidSizeUnppedTube = True
                                End If
                            End If
                        End If

                    End If
                End If

                If validSizeUp AndAlso tube.SizeUpped Then
                    If isValidSizeUnppedTube Then
                        ' SizeUpCoef receives whether the group is M and whether
                        ' IsCompulsionSizeUp2 is set. It scales only this tube's length, not the
                        ' HR box length added below.
                        tubeLength *= Convert.ToDouble(tube.Master.SizeUpCoef(Me.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.M, tube.IsCompulsionSizeUp2))
                    End If
                End If
                length += tubeLength

                If tube.InItems.Count > 0 Then
                    ' The HR box's Master is read without a Nothing check, so an HR box met here
                    ' while HRBoxSupported is on must have one.
                    If Me._root.HRBoxSupported AndAlso TypeOf tube.InItems(0) Is HRBox Then
                        Dim hrbox As HRBox = DirectCast(tube.InItems(0), HRBox)
                        If hrbox.Master.SetFlag AndAlso hrbox.GetConnectPointKey(tube) > 5 Then
                            length += Convert.ToDouble(Me.HRBoxBetweenLength)
                        End If
                    End If

                    length += GetTopConnectedTubeLength(tube.InItems(0), endObj, validSizeUp)
                End If
            Case ObjectTypeKeys.分岐菅
                Dim br As Branch = DirectCast(startObj, Branch)
                ' A branch normally has one inlet. When it has several, the longest upstream
                ' path is taken, not their sum.
                If br.InItems.Count > 1 Then
                    ' Example: inlets whose upstream paths measure 30 and 42 add 42.
                    Dim maxLength As Double = 0.0R
                    '流入は通常1本だか、HPの場合、複数の流入アイテムを持つ
                    For iIdx As Integer = 0 To br.InItems.Count - 1
                        Dim tempLength As Double = GetTopConnectedTubeLength(br.InItems(iIdx), endObj, validSizeUp)
                        If tempLength > maxLength Then maxLength = tempLength
                    Next
                    length += maxLength
                Else
                    If br.InItems.Count > 0 Then
                        ' With exactly one inlet the walk continues through it. With none the
                        ' branch adds nothing.
                        length += GetTopConnectedTubeLength(br.InItems(0), endObj, validSizeUp)
                    End If
                End If

            Case ObjectTypeKeys.ヘッダー
                Dim hj As HeaderJoint = DirectCast(startObj, HeaderJoint)
                If hj.InItems.Count > 0 Then
                    length += GetTopConnectedTubeLength(hj.InItems(0), endObj, validSizeUp)
                End If

            Case ObjectTypeKeys.電磁弁
                Dim solenoid As SolenoidValve = DirectCast(startObj, SolenoidValve)
                If solenoid.InItems.Count > 0 Then
                    length += GetTopConnectedTubeLength(solenoid.InItems(0), endObj, validSizeUp)
                End If

            Case ObjectTypeKeys.レデューサー
                Dim reducer As Reducer = DirectCast(startObj, Reducer)

                If reducer.InItems.Count > 0 Then
                    length += GetTopConnectedTubeLength(reducer.InItems(0), endObj, validSizeUp)
                End If

            Case ObjectTypeKeys.集合電磁弁
                Dim solenoid As CompoundSolenoidValve = DirectCast(startObj, CompoundSolenoidValve)
                If solenoid.InItems.Count > 0 Then
                    length += GetTopConnectedTubeLength(solenoid.InItems(0), endObj, validSizeUp)
                End If
            Case ObjectTypeKeys.HrBox
                ' When HRBoxSupported is off, an HR box ends the walk and adds nothing.
                If Me._root.HRBoxSupported Then
                    Dim hrbox As HRBox = DirectCast(startObj, HRBox)
                    If hrbox.InItems.Count > 0 Then
                        length += GetTopConnectedTubeLength(hrbox.InItems(0), endObj, validSizeUp)
                    End If
                End If
            Case ObjectTypeKeys.氷蓄熱ユニット
                Dim it As IceThermalStorageUnit = DirectCast(startObj, IceThermalStorageUnit)
                If it.InItems.Count > 0 Then
                    length += GetTopConnectedTubeLength(it.InItems(0), endObj, validSizeUp)
                End If

            Case ObjectTypeKeys.室内機
                '室内機
                Dim idu As IndoorUnit = DirectCast(startObj, IndoorUnit)
                If idu.InItems.Count > 0 Then
                    length += GetTopConnectedTubeLength(idu.InItems(0), endObj, validSizeUp)
                End If

            Case ObjectTypeKeys.トリプル
                '3分岐
                Dim tribr As TripleBranch = DirectCast(startObj, TripleBranch)
                If tribr.InItems.Count > 0 Then
                    length += GetTopConnectedTubeLength(tribr.InItems(0), endObj, validSizeUp)
                End If

            Case ObjectTypeKeys.ライザー
                Dim risr As Riser = DirectCast(startObj, Riser)
                ' The riser height is rounded to 0.1 before any size-up coefficient is
                ' applied.
                Dim riserLength As Double = Math.Round(risr.GetBetweenRiserHeight, 1, MidpointRounding.AwayFromZero)
                Dim connectTube As Tube = Nothing

                ' Only a tube on the riser's first outlet can supply a size-up coefficient.
                ' Otherwise the rounded height counts as it is.
                If risr.OutItems.Count > 0 AndAlso TypeOf risr.OutItems(0) Is Tube Then
                    connectTube = DirectCast(risr.OutItems(0), Tube)

                    If validSizeUp And connectTube.SizeUpped Then
                        riserLength *= Convert.ToDouble(connectTube.Master.SizeUpCoef(Me.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.M, connectTube.IsCompulsionSizeUp2))
                    End If
                End If

                length += riserLength

                ' Continues above the paired riser, so the height between the pair is counted
                ' once rather than twice.
                If 0 < risr.InItems.Count Then
                    ' ConnectedRiser is read without a Nothing check whenever this riser has an
                    ' inlet, so such a riser must be paired.
                    Dim connectRiser As Riser = risr.ConnectedRiser
                    If connectRiser.InItems.Count > 0 Then
                        length += GetTopConnectedTubeLength(connectRiser.InItems(0), endObj, validSizeUp)
                    End If
                End If

            Case ObjectTypeKeys.立上り立下がり
                ' The up/down height counts by absolute value, rounded to 0.1. The coefficient of
                ' the tube on its first outlet scales it when validSizeUp is set.
                Dim length1 As Double = Convert.ToDouble(Math.Round(Math.Abs(DirectCast(startObj, UpDown).UpDownHeight), 1, MidpointRounding.AwayFromZero))
                Dim connectTube As Tube = Nothing
                If DirectCast(startObj, UpDown).OutItems.Count > 0 AndAlso TypeOf DirectCast(startObj, UpDown).OutItems(0) Is Tube Then
                    connectTube = DirectCast(DirectCast(startObj, UpDown).OutItems(0), Tube)
                    If validSizeUp And connectTube.SizeUpped Then
                        length1 *= Convert.ToDouble(connectTube.Master.SizeUpCoef(Me.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.M, connectTube.IsCompulsionSizeUp2))
                    End If
                End If
                length += length1
                If DirectCast(startObj, UpDown).InItems.Count > 0 Then
                    length += GetTopConnectedTubeLength(DirectCast(startObj, UpDown).InItems(0), endObj, validSizeUp)
                End If

            ' An outdoor unit, and each indoor-unit kind listed below, ends the walk with nothing
            ' added.
            Case ObjectTypeKeys.室外機

            Case ObjectTypeKeys.IndoorUnit_WaterTempControle

            Case ObjectTypeKeys.IndoorUnit_AirConditioning

            Case ObjectTypeKeys.IndoorUnit_COP

            Case ObjectTypeKeys.ProfileOfNothing

        End Select

        Return Math.Round(length, 1, MidpointRounding.AwayFromZero)
    End Function


    ''' <summary>
    ''' Same upstream walk, but it stops at the first object of endObjType and returns 0 from an
    ''' outdoor unit unless that is the target. Unlike the other overload, the size-up
    ''' coefficient applies to every size-upped tube with no base-size comparison.
    ''' </summary>
    Private Function GetTopConnectedTubeLength(ByVal startObj As Object, ByVal endObjType As ObjectTypeKeys, Optional ByVal validSizeUp As Boolean = False) As Double

        Dim length As Double = 0.0R

        ' Compared by kind, not by reference, so the walk ends at the nearest object of that kind,
        ' which adds no length of its own.
        If GetObjectType(startObj) = endObjType Then Return length

        Select Case GetObjectType(startObj)
            Case ObjectTypeKeys.室外機
                ' When the target is an outdoor unit, the check above has already returned. This
                ' branch therefore returns 0, while the tubes walked to reach the outdoor unit
                ' keep their lengths in the callers.
                If endObjType <> ObjectTypeKeys.室外機 Then
                    Return 0.0R
                End If
            Case ObjectTypeKeys.配管
                Dim tube As Tube = DirectCast(startObj, Tube)
                Dim tubeLength As Double = tube.Length
                If validSizeUp And tube.SizeUpped Then
                    ' Example: a 10 m size-upped tube with a coefficient of 1.5 counts as 15 when
                    ' validSizeUp is True.
                    tubeLength *= Convert.ToDouble(tube.Master.SizeUpCoef(Me.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.M, tube.IsCompulsionSizeUp2))
                End If

                length += tubeLength

                If tube.InItems.Count > 0 Then
                    If Me._root.HRBoxSupported AndAlso TypeOf tube.InItems(0) Is HRBox Then
                        Dim hrbox As HRBox = DirectCast(tube.InItems(0), HRBox)
                        ' The HR box between-length is skipped when the walk ends at an HR
                        ' box, so that length is not counted towards the HR box itself.
                        If hrbox.Master.SetFlag AndAlso hrbox.GetConnectPointKey(tube) > 5 AndAlso endObjType <> ObjectTypeKeys.HrBox Then
                            length += Convert.ToDouble(Me.HRBoxBetweenLength)
                        End If
                    End If

                    length += Me.GetTopConnectedTubeLength(tube.InItems(0), endObjType, validSizeUp)
                End If
            Case ObjectTypeKeys.分岐菅
                Dim br As Branch = DirectCast(startObj, Branch)
                If br.InItems.Count > 1 Then
                    Dim maxLength As Double = 0.0R
                    '流入は通常1本だか、HPの場合、複数の流入アイテムを持つ
                    For iIdx As Integer = 0 To br.InItems.Count - 1
                        Dim tempLength As Double = Me.GetTopConnectedTubeLength(br.InItems(iIdx), endObjType, validSizeUp)
                        If tempLength > maxLength Then maxLength = tempLength
                    Next
                    length += maxLength
                Else
                    If br.InItems.Count > 0 Then
                        length += Me.GetTopConnectedTubeLength(br.InItems(0), endObjType, validSizeUp)
                    End If
                End If

            Case ObjectTypeKeys.ヘッダー
                Dim hj As HeaderJoint = DirectCast(startObj, HeaderJoint)
                If hj.InItems.Count > 0 Then
                    length += Me.GetTopConnectedTubeLength(hj.InItems(0), endObjType, validSizeUp)
                End If

            Case ObjectTypeKeys.電磁弁
                Dim solenoid As SolenoidValve = DirectCast(startObj, SolenoidValve)
                If solenoid.InItems.Count > 0 Then
                    length += Me.GetTopConnectedTubeLength(solenoid.InItems(0), endObjType, validSizeUp)
                End If

            Case ObjectTypeKeys.レデューサー
                Dim reducer As Reducer = DirectCast(startObj, Reducer)
                If reducer.InItems.Count > 0 Then
                    length += Me.GetTopConnectedTubeLength(reducer.InItems(0), endObjType, validSizeUp)
                End If
            Case ObjectTypeKeys.集合電磁弁
                Dim solenoid As CompoundSolenoidValve = DirectCast(startObj, CompoundSolenoidValve)
                If solenoid.InItems.Count > 0 Then
                    length += Me.GetTopConnectedTubeLength(solenoid.InItems(0), endObjType, validSizeUp)
                End If
            Case ObjectTypeKeys.HrBox
                If Me._root.HRBoxSupported Then
                    Dim hrbox As HRBox = DirectCast(startObj, HRBox)
                    If hrbox.InItems.Count > 0 Then
                        length += Me.GetTopConnectedTubeLength(hrbox.InItems(0), endObjType, validSizeUp)
                    End If
                End If
            Case ObjectTypeKeys.氷蓄熱ユニット
                Dim it As IceThermalStorageUnit = DirectCast(startObj, IceThermalStorageUnit)
                If it.InItems.Count > 0 Then
                    length += Me.GetTopConnectedTubeLength(it.InItems(0), endObjType, validSizeUp)
                End If
            Case ObjectTypeKeys.室内機
                Dim idu As IndoorUnit = DirectCast(startObj, IndoorUnit)
                If idu.InItems.Count > 0 Then
                    length += Me.GetTopConnectedTubeLength(idu.InItems(0), endObjType, validSizeUp)
                End If

            Case ObjectTypeKeys.トリプル
                Dim tribr As TripleBranch = DirectCast(startObj, TripleBranch)
                If tribr.InItems.Count > 0 Then
                    length += Me.GetTopConnectedTubeLength(tribr.InItems(0), endObjType, validSizeUp)
                End If

            Case ObjectTypeKeys.ライザー
                Dim risr As Riser = DirectCast(startObj, Riser)
                Dim riserLength As Double = Math.Round(risr.GetBetweenRiserHeight, 1, MidpointRounding.AwayFromZero)
                Dim connectTube As Tube = Nothing
                If risr.OutItems.Count > 0 AndAlso TypeOf risr.OutItems(0) Is Tube Then
                    connectTube = DirectCast(risr.OutItems(0), Tube)
                    If validSizeUp And connectTube.SizeUpped Then
                        riserLength *= Convert.ToDouble(connectTube.Master.SizeUpCoef(Me.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.M, connectTube.IsCompulsionSizeUp2))
                    End If
                End If
                length += riserLength

                If risr.InItems.Count > 0 Then
                    Dim connectRiser As Riser = risr.ConnectedRiser
                    If connectRiser.InItems.Count > 0 Then
                        length += Me.GetTopConnectedTubeLength(connectRiser.InItems(0), endObjType, validSizeUp)
                    End If
                End If

            Case ObjectTypeKeys.立上り立下がり
                Dim ud As UpDown = DirectCast(startObj, UpDown)
                Dim udLength As Double = Convert.ToDouble(Math.Round(Math.Abs(ud.UpDownHeight), 1, MidpointRounding.AwayFromZero))
                Dim connectTube As Tube = Nothing
                If ud.OutItems.Count > 0 AndAlso TypeOf ud.OutItems(0) Is Tube Then
                    connectTube = DirectCast(ud.OutItems(0), Tube)
                    If validSizeUp And connectTube.SizeUpped Then
                        udLength *= Convert.ToDouble(connectTube.Master.SizeUpCoef(Me.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.M, connectTube.IsCompulsionSizeUp2))
                    End If
                End If
                length += udLength

                If ud.InItems.Count > 0 Then
                    length += Me.GetTopConnectedTubeLength(ud.InItems(0), endObjType, validSizeUp)
                End If

            Case ObjectTypeKeys.IndoorUnit_WaterTempControle

            Case ObjectTypeKeys.IndoorUnit_AirConditioning

            Case ObjectTypeKeys.IndoorUnit_COP

            Case ObjectTypeKeys.ProfileOfNothing

        End Select

        Return Math.Round(length, 1, MidpointRounding.AwayFromZero)

    End Function

    ''' <summary>
    ''' Only the main tube's own SizeUpped flag is consulted. Size-ups elsewhere in the system do
    ''' not count.
    ''' </summary>
    Public Overrides Function IsMainTubeSizeUpped() As Boolean
        Dim isSizeUpped As Boolean = False

        ' False when there is no main tube.
        If Not Me._mainTube Is Nothing Then
            isSizeUpped = Me._mainTube.SizeUpped
        End If

        Return isSizeUpped
    End Function

    ''' <summary>
    ''' Returns the system's refrigerant total: outdoor initial charges unless lessInitialCharge is
    ''' set, ice-storage initial refrigerant, a piping-based additional charge that non-fill rules
    ''' may replace, per-unit extras, PAirHi discharge additions, and the system-level extra charge.
    ''' </summary>
    Public Overrides Function GetRefrigerantAmount(Optional lessInitialCharge As Boolean = False, Optional sysNumber As Integer = 0) As Double
        If Me.OutdoorUnitDivision Is Nothing Then Return 0.0R

        Dim roomCapacity As Double = Me.RoomCapacity

        Dim returnValue As Double = 0.0R
        ' CalcAddChargeResultsPAC passes True here, so the remainder it computes excludes outdoor
        ' initial charges.
        If Not lessInitialCharge Then
            For Each olu As OutdoorUnit In _outdoorUnits
                returnValue += olu.Master.InitialCharge
            Next
        End If

        For Each it As IceThermalStorageUnit In Me._iceThermalStorageUnits
            returnValue += it.Master.InitialRefrigerant
        Next

        Dim additionalCharge As Double = 0.0R
        Dim totalLength As Double = 0.0R

        ' Renewal mode prices each tube by its entered liquid size through GetAddChargeValue and
        ' uses unrounded lengths. Non-numeric entries add no charge but still count toward
        ' totalLength.
        If Me.OperationMode = OperationModeKeys.リニューアル Then
            For Each tube As Tube In Me._tubes
                If IsNumeric(tube.RenewalLiquidPipe) Then
                    additionalCharge += Convert.ToDouble(GetAddChargeValue(CDec(tube.RenewalLiquidPipe))) * tube.Length
                End If
                totalLength += tube.Length
            Next
        Else
            For Each tube As Tube In Me._tubes
                ' Lengths are rounded to 0.1 per tube before being multiplied and summed.
                Dim validLength As Double = Math.Round(tube.Length, 1, MidpointRounding.AwayFromZero)
                If Not tube.Master Is Nothing Then
                    ' Example: 12.34 m rounds to 12.3, and with an AddCharge of 0.05 at the
                    ' division's AddChargeIndex it adds 0.615.
                    additionalCharge += validLength * tube.Master.AddCharge(Me.OutdoorUnitDivision.AddChargeIndex)
                End If
                totalLength += validLength
            Next
        End If

        ' Risers and up/downs are charged by GetAdditionalCharge_RiserUpDown, which also receives
        ' the total tube length.
        additionalCharge += Me.GetAdditionalCharge_RiserUpDown(totalLength)

        ' For single, non-multi systems with no non-fill length, the basic refrigerant is
        ' subtracted from the per-tube sum and floored at zero. This happens before the
        ' non-fill rule below, which may replace the result entirely.
        If Not Me.OutdoorUnitDivision.IsMulti AndAlso Me.OutdoorUnits.Typical.Master.NonFillupLength = 0.0R Then
            ' Example: a sum of 1.2 with a BasicRefrigerant of 1.5 gives 0, and a sum of 2.0 gives
            ' 0.5.
            If additionalCharge < Me.OutdoorUnits.Typical.Master.BasicRefrigerant Then
                additionalCharge = 0
            Else
                additionalCharge -= Me.OutdoorUnits.Typical.Master.BasicRefrigerant
            End If
        End If

        ' When the master defines an AdditionalCharge constant, the per-tube, riser and
        ' up/down sum is discarded. Example: constant 20, NonFillupLength 30 and total 80 give
        ' 20 * 50 / 1000 = 1.0; with an over-50m constant of 25 the result is 1.25.
        If totalLength <= Me.OutdoorUnits.Typical.Master.NonFillupLength Then
            additionalCharge = 0.0R
        ElseIf 0 < Me.OutdoorUnits.Typical.Master.AdditionalCharge Then

            If totalLength > Me.OutdoorUnits.Typical.Master.NonFillupLength Then
                '追加充てん量定数を非充てん長により補正する
                If 0 < Me.OutdoorUnits.Typical.Master.AdditionalChargeOver50m AndAlso 50 < totalLength Then
                    ' The over-50m constant is used only when it is positive and totalLength
                    ' exceeds 50. NonFillupLength is subtracted in both formulas.
                    additionalCharge = Me.OutdoorUnits.Typical.Master.AdditionalChargeOver50m * (totalLength - Me.OutdoorUnits.Typical.Master.NonFillupLength) / 1000.0R
                Else
                    additionalCharge = Me.OutdoorUnits.Typical.Master.AdditionalCharge * (totalLength - Me.OutdoorUnits.Typical.Master.NonFillupLength) / 1000.0R
                End If
            Else
                additionalCharge = 0
            End If
        End If

        ' Per-unit charges are added after the non-fill rule, so a short system still receives
        ' them.
        For Each olu As OutdoorUnit In Me._outdoorUnits
            If Not olu.Master Is Nothing Then
                If olu.Master.AddChargePerUnit > 0 Then
                    additionalCharge += olu.Master.AddChargePerUnit
                End If
            End If
        Next

        ' Both per-unit loops add independently, so a master with both values set contributes
        ' both.
        For Each olu As OutdoorUnit In Me._outdoorUnits
            If Not olu.Master Is Nothing Then
                If olu.Master.AdditionalChargeEveryOutdoorUnit > 0 Then
                    additionalCharge += olu.Master.AdditionalChargeEveryOutdoorUnit
                End If
            End If
        Next

        Dim isTypeW As Boolean = False
        ' Any outdoor unit whose master division is PAirHi turns on the discharge addition for the
        ' whole system.
        For Each tube As OutdoorUnit In Me.OutdoorUnits
            If tube.MasterDivision.GroupKey = OutdoorUnitGroupKeys.PAirHi Then
                isTypeW = True
                Exit For
            End If
        Next
        ' Discharge pipe additions use the unrounded tube length, unlike the rounded per-tube
        ' lengths above.
        If isTypeW Then
            For Each tube As Tube In Me.Tubes
                If Not tube.Master Is Nothing AndAlso tube.Master.TubeType = TubeTypes._3Way Then
                    additionalCharge += tube.Length * Convert.ToDouble(tube.Master.DischargePipeAddValue)
                End If
            Next
        End If

        ' returnValue holds only initial amounts, and additionalCharge holds the piping and
        ' per-unit parts.
        Return returnValue + additionalCharge + Convert.ToDouble(GetSystemRefrigerantAddCharge)
    End Function


    ''' <summary>
    ''' Picks a fixed branch from FixedDatas.Branches by branch group, in/out switch bit, capacity
    ''' and the largest connected gas size. The capacity must be at or below an entry's Capacity, so
    ''' table order decides which size is chosen.
    ''' </summary>
    Public Overrides Function SetBranchSize(capacity As Double, br As Branch) As FixedDataObjects.FixedBranch
        Dim midIndex As Integer = 2
        Dim retBr As FixedDataObjects.FixedBranch = Nothing
        ' 1 applies to a branch joining outdoor units in a multi-outdoor system, and 2 applies
        ' otherwise. A fixed branch with InOutSwitch 0 matches both; otherwise it needs the
        ' matching bit set.
        midIndex = If(br.IsConnectOutdoorUnit And Me._outdoorUnits.Count > 1, 1, 2)
        Dim isDischargePipe As Boolean = False
        ' The pipe kind is taken from the first inlet, or the first outlet if there is none.
        ' DirectCast throws if that item is not a Tube.
        If 0 < br.InItems.Count Then
            If DirectCast(br.InItems(0), Tube).Type = TubeTypes._3Way Then isDischargePipe = True
        ElseIf 0 < br.OutItems.Count Then
            If DirectCast(br.OutItems(0), Tube).Type = TubeTypes._3Way Then isDischargePipe = True
        End If
        ' Holds the largest gas size over the first inlet and all outlet tubes. Renewal mode
        ' uses the entered renewal size and ignores non-numeric text.
        Dim maxGasPipeSize As Decimal = 0

        ' Only the first inlet is checked, but every outlet is. Items that are not tubes are
        ' skipped.
        If 0 < br.InItems.Count Then
            If TypeOf br.InItems(0) Is Tube Then
                Dim validTube As Tube = DirectCast(br.InItems(0), Tube)
                ' Normal mode uses the master's gas size and skips tubes without a master. Any
                ' other mode uses the RenewalGazPipe text.
                If Me.OperationMode = OperationModeKeys.通常 Then
                    If Not validTube.Master Is Nothing AndAlso validTube.Master.GasPipeSize > maxGasPipeSize Then
                        maxGasPipeSize = validTube.Master.GasPipeSize
                    End If
                Else
                    If IsNumeric(validTube.RenewalGazPipe) Then
                        Dim validTubeValue As Decimal = CDec(validTube.RenewalGazPipe)
                        If validTubeValue > maxGasPipeSize Then
                            maxGasPipeSize = validTubeValue
                        End If
                    End If
                End If
            End If
        End If
        If 0 < br.OutItems.Count Then
            For i As Integer = 0 To br.OutItems.Count - 1
                If TypeOf br.OutItems(i) Is Tube Then
                    Dim validTube As Tube = DirectCast(br.OutItems(i), Tube)
                    If Me.OperationMode = OperationModeKeys.通常 Then
                        If Not validTube.Master Is Nothing AndAlso validTube.Master.GasPipeSize > maxGasPipeSize Then
                            maxGasPipeSize = validTube.Master.GasPipeSize
                        End If
                    Else
                        If IsNumeric(validTube.RenewalGazPipe) Then
                            Dim validTubeValue As Decimal = CDec(validTube.RenewalGazPipe)
                            If validTubeValue > maxGasPipeSize Then
                                maxGasPipeSize = validTubeValue
                            End If
                        End If
                    End If
                End If
            Next
        End If

        ' Returns the first table entry, in table order, that matches the group, capacity and
        ' gas size; returns Nothing if none matches. A MaxGasPipeSize of 0 means the entry has
        ' no gas-size limit.
        For Each fBr As FixedDataObjects.FixedBranch In FixedDataObjects.FixedDatas.Branches
            ' Three-way systems use BranchGroupKey2 for branches that are not on a discharge pipe
            ' and BranchGroupKey for discharge branches. Every other system uses BranchGroupKey.
            Dim isValidGroup As Boolean = False
            ' Three-way systems use the second branch group except on discharge pipes.
            If Me.OutdoorUnitDivision.Is3way And Not isDischargePipe Then
                isValidGroup = (fBr.GroupKey = Me.OutdoorUnitDivision.BranchGroupKey2)
            Else
                isValidGroup = (fBr.GroupKey = Me.OutdoorUnitDivision.BranchGroupKey)
            End If
            ' Example: midIndex 2 accepts InOutSwitch values 0, 2 and 3, and rejects 1.
            If (isValidGroup) AndAlso (fBr.InOutSwitch = 0 Or (fBr.InOutSwitch And midIndex) > 0) Then
                If capacity <= fBr.Capacity Then
                    If fBr.MaxGasPipeSize = 0.0R Then
                        retBr = fBr
                        Exit For
                    Else
                        ' Example: a largest gas size of 22.22 fits an entry with MaxGasPipeSize
                        ' 25.4 but not one with 19.05, in which case the search moves on.
                        If Convert.ToDouble(maxGasPipeSize) <= fBr.MaxGasPipeSize Then
                            retBr = fBr
                            Exit For
                        End If
                    End If
                End If
            End If
        Next
        Return retBr
    End Function

    ' システム詳細のワークシートから追加充てん量シートを呼び出すように改変
    Public Overrides Function CalcAddChargeResultsPAC(Optional sysNumber As Integer = 0) As TubingSystem.AddChargeResult
        ' Builds the additional-charge breakdown into tube, outdoor, indoor, storage and system
        ' shares. Each share gets a display string that is "-" for 0, and the total is rounded to
        ' 0.001 and kept at or above 0.
        Dim result As TubingSystem.AddChargeResult

        Dim result2 As New TubingSystem.AddChargeResult

        ' Renewal systems and systems without a division get an empty result.
        If Me.OutdoorUnitDivision Is Nothing OrElse Me.OperationMode = OperationModeKeys.リニューアル Then Return result2
        ' AdditionalChargeAmount is the tube share. A zero tube share shows "-" and also zeroes
        ' the outdoor share below.
        result2.TubeAddCharge = Convert.ToDecimal(Me.AdditionalChargeAmount)
        If result2.TubeAddCharge = 0 Then
            result2.TubeAddChargeStr = "-"
        Else
            result2.TubeAddChargeStr = result2.TubeAddCharge.ToString("#0.000")
        End If

        Dim renResultValue As Double = 0.0R
        result2.OutdoorUnitsAddCharge = 0
        If result2.TubeAddCharge = 0 Then
            result2.OutdoorUnitsAddCharge = New Decimal()
        ElseIf Me.OutdoorUnits.Typical.Master.IsValidChargelessRerigerant Then
            result2.OutdoorUnitsAddCharge = 0
            result2.OutdoorUnitsAddCharge = result2.OutdoorUnitsAddCharge / 1000 * -1
        Else
            ' A positive outdoor-unit amount is used as it is, otherwise InitialChargeAmount is
            ' used. Either value is overwritten by the remainder computed further down.
            Dim tempOluAddCharge As Double = Me.AdditionalRefrigerantAmountOfOutdoorUnit
            If tempOluAddCharge > 0 Then
                result2.OutdoorUnitsAddCharge = Convert.ToDecimal(tempOluAddCharge)
            Else
                result2.OutdoorUnitsAddCharge = Convert.ToDecimal(Me.InitialChargeAmount)
            End If
        End If

        Select Case Me.OutdoorUnitDivision.GroupKey
            Case OutdoorUnitGroupKeys.Chiller_Small_Water, _
                OutdoorUnitGroupKeys.Chiller_Small_BrineOrWater, _
                OutdoorUnitGroupKeys.Chiller_Large_Water, _
                OutdoorUnitGroupKeys.Chiller_Large_BrineOrWater, _
                OutdoorUnitGroupKeys.Chiller_Module_Water, _
                OutdoorUnitGroupKeys.Chiller_Module_BrineOrWater

                ' Only chiller groups with a nonzero tube share get an indoor share. Other groups
                ' keep whatever result2 was created with.
                If Not result2.TubeAddCharge = 0 Then
                    '室内機容量x0.100×ReCharge+0.300
                    Dim idusCapacity As Decimal = 0
                    For Each idu As IndoorUnit In Me.IndoorUnits
                        idusCapacity += idu.GetCapacity(CoolHeatKeys.冷房)
                    Next
                    ' Example: an indoor capacity of 28 gives 0.1 * 28 + 0.3 = 3.1. Math.Round
                    ' with no mode rounds midpoints to even, unlike the away-from-zero
                    ' rounding used elsewhere in this class.
                    result2.IndoorUnitsAddCharge = Convert.ToDecimal(Math.Round((0.1 * Convert.ToDouble(idusCapacity)) + 0.3, 2))
                End If
        End Select

        result2.StorageUnitsAddCharge = New Decimal()
        ' Only a positive storage amount is recorded. Zero or negative amounts leave the share at
        ' 0.
        Dim tempItsAddCharge As Double = Me.AdditionalRefrigerantAmountOfIceThermalStorageUnit
        If tempItsAddCharge > 0 Then
            result2.StorageUnitsAddCharge = Convert.ToDecimal(tempItsAddCharge)
        End If

        ' The outdoor-unit share is the remainder. It is the total excluding initial charge,
        ' minus the indoor, storage and tube parts.
        If Not result2.TubeAddCharge = 0 AndAlso Not Me.OutdoorUnits.Typical.Master.IsValidChargelessRerigerant Then
            '要計算
            Dim IduOruAddChargeTotal As New Decimal(Me.GetRefrigerantAmount(True, 0))

            ' Example: a total of 8.0 excluding initial charge, with an indoor share of 3.1,
            ' storage 0 and a tube share of 4.2, leaves 0.7 for the outdoor units.
            result2.OutdoorUnitsAddCharge = New Decimal(Me.GetRefrigerantAmount(True, 0)) - result2.IndoorUnitsAddCharge - result2.StorageUnitsAddCharge - New Decimal(Me.AdditionalChargeAmount)

        End If
        ' Sums the outdoor, indoor and storage shares, which the total then adds to the tube and
        ' system shares.
        renResultValue = Convert.ToDouble(result2.OutdoorUnitsAddCharge + result2.IndoorUnitsAddCharge + result2.StorageUnitsAddCharge)


        '表示制御用項目
        result2.OutdoorUnitsAddChargeStr = "-"
        ' Each share shows "-" when it is 0 and three decimals otherwise, so a negative share
        ' keeps its minus sign.
        If Not result2.OutdoorUnitsAddCharge = 0 Then
            result2.OutdoorUnitsAddChargeStr = result2.OutdoorUnitsAddCharge.ToString("#0.000")
        End If

        result2.IndoorUnitsAddChargeStr = "-"
        If Not result2.IndoorUnitsAddCharge = 0 Then
            result2.IndoorUnitsAddChargeStr = result2.IndoorUnitsAddCharge.ToString("#0.000")
        End If

        result2.StorageUnitsAddChargeStr = "-"
        If Not result2.StorageUnitsAddCharge = 0 Then
            result2.StorageUnitsAddChargeStr = result2.StorageUnitsAddCharge.ToString("#0.000")
        End If

        Dim isSystemAddCharge As Boolean = False

        ' The system share is set only when the division has a SystemAddChargeList. Otherwise it
        ' stays 0.
        If Not Me.OutdoorUnitDivision.SystemAddChargeList Is Nothing Then isSystemAddCharge = True
        result2.SystemAddCharge = 0
        If isSystemAddCharge Then
            result2.SystemAddCharge = Me.GetSystemRefrigerantAddCharge
        End If

        '要計算
        result2.TotalAddChargeStr = "-"
        ' Formatting to three decimals and parsing back rounds the total to 0.001. Both steps
        ' use the same culture.
        result2.TotalAddCharge = CDec((Convert.ToDouble(result2.TubeAddCharge) + renResultValue + Convert.ToDouble(result2.SystemAddCharge)).ToString("#0.000"))

        ' A positive total is shown as is, and a zero tube charge shows 0.000. A negative
        ' total with a nonzero tube charge keeps "-" and is then clamped to zero.
        If 0 < Convert.ToDouble(result2.TotalAddCharge) Then
            result2.TotalAddChargeStr = result2.TotalAddCharge.ToString("#0.000")
        ElseIf 0 = Convert.ToDouble(result2.TubeAddCharge) Then
            result2.TotalAddChargeStr = 0.ToString("#0.000")
        End If
        If Convert.ToDouble(result2.TotalAddCharge) < 0 Then
            result2.TotalAddCharge = 0.0!
        End If

        result = result2

        Return result
    End Function

    ''' <summary>
    ''' Tシリーズマルチマルチである場合の種別を返す.
    ''' </summary>
    ''' <returns>Tシリーズマルチマルチである場合の種別を返す.</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetTseriesMultitType() As TseriesGHPType
        ' 0 is returned for groups outside the fresh-air set and when there are no indoor
        ' units.
        Dim retType As TseriesGHPType = TseriesGHPType.none
        ' Only the PQHY, PQHY_P, PHHY and PQAY groups are classified. Any other group returns none
        ' without looking at the indoor units.
        Dim hasFreshDivision As Boolean = False

        Select Case Me.OutdoorUnitDivision.GroupKey
            Case OutdoorUnitGroupKeys.PQHY, OutdoorUnitGroupKeys.PQHY_P, OutdoorUnitGroupKeys.PHHY, OutdoorUnitGroupKeys.PQAY
                hasFreshDivision = True
        End Select
        If hasFreshDivision AndAlso Me.IndoorUnits.Count > 0 Then
            Dim hasFreshDivisionIdus As Boolean = False
            Dim hasRAsseriesIuds As Boolean = False
            Dim hasL900 As Boolean = False
            Dim hasL1405060 As Boolean = False
            Dim hasL1408010012413616018 As Boolean = False
            For Each idu As IndoorUnit In Me.IndoorUnits
                If idu.MasterDivision.CategoryKey = IndoorUnitCategoryKeys.RAC_Fresh Then
                    hasRAsseriesIuds = True
                End If

                If idu.MasterDivision.HighFreshFlg Then
                    hasFreshDivisionIdus = True
                End If

                ' Once any fresh or RAC_Fresh unit has been seen, including the current one,
                ' no size flags are set for it or for later units.
                If Not hasRAsseriesIuds AndAlso Not hasFreshDivisionIdus Then
                    ' Size 140 counts as Large only in the Large category. Above 160 sets
                    ' hasL900, and everything else falls in the general flag.
                    If idu.Master.UnitSize = 140 Then
                        ' Example: a 140 unit in the Large category sets hasL1405060. A 140 unit
                        ' in another category, or any unit of 160 or less, sets the general flag,
                        ' and a unit above 160 sets hasL900.
                        If idu.MasterDivision.CategoryKey = IndoorUnitCategoryKeys.Large Then
                            hasL1405060 = True
                        Else
                            hasL1408010012413616018 = True
                        End If
                    ElseIf idu.Master.UnitSize > 160 Then
                        hasL900 = True
                    Else
                        hasL1408010012413616018 = True
                    End If
                End If

            Next

            ' Priority is HighFresh, then RAC_Fresh, then the 140 Large flag, then hasL900,
            ' then general. hasL900 yields the same types as the 140 Large flag.
            Select Case True
                ' Select Case True takes the first true case, so a single HighFresh unit decides
                ' the type whatever the other units are.
                Case hasFreshDivisionIdus
                    retType = TseriesGHPType.HasPrimex
                Case hasRAsseriesIuds
                    retType = TseriesGHPType.HasEnthoroR
                Case hasL1405060
                    ' Example: a Large 140 unit together with a smaller general unit gives the
                    ' combined type. The Large 140 unit alone gives HasL1405060.
                    If hasL1408010012413616018 Then
                        retType = TseriesGHPType.HasL1408010012413616018_and_L1405060
                    Else
                        retType = TseriesGHPType.HasL1405060
                    End If
                Case hasL900
                    If hasL1408010012413616018 Then
                        retType = TseriesGHPType.HasL1408010012413616018_and_L1405060
                    Else
                        retType = TseriesGHPType.HasL1405060
                    End If
                Case hasL1408010012413616018
                    retType = TseriesGHPType.HasL1408010012413616018
            End Select

        End If

        Return retType
    End Function


End Class
