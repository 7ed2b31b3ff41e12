' Walks the tubing graph by recursion over each part's InItems and OutItems, choosing a case by
' the object type that PpgGlobalModule.GetObjectType returns. The two upstream walks either sum
' the cooling capacity of the outdoor units that feed a part or sum the tube length between a part
' and the top of the system. The downstream walk sums the cooling capacity of the indoor units it
' reaches. Capacities come from each unit's Master, which supplies Cool50Hz or Cool60Hz according
' to the document's Cycle setting. The length walk and the downstream walk pass one checkedList
' dictionary through their recursive calls; it holds part Keys grouped by object type, so a
' visited part is not counted or walked twice. Each level of recursion rounds its partial result
' to _tubingLengthDigits places before returning it.
Option Strict On

Imports System.Collections.Generic
Imports System.Linq

Namespace DocumentObjects
    Partial Public Class TubingSystemConnection


#Region "メンバー変数"

#End Region



#Region "能力の取得関係"
        ''' <summary>
        ''' 最上流の室外機の能力を取得します。
        ''' </summary>
        Public Function GetTopConnectedOutdoorUnitsCapacity(ByVal startObj As Object) As Double
            ' Upstream capacity walk: most part types follow only their first InItems entry, so
            ' the total grows only at a Branch, which adds the capacity found up each of its
            ' in-paths. Part types with no case here, such as HRBox or CompoundSolenoidValve, add
            ' nothing and end the walk on that path.
            Dim ret As Double = 0.0
            Dim objectType As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.GetObjectType(startObj)

            Select Case objectType
                Case PpgGlobalModule.ObjectTypeKeys.室外機
                    Dim outdoorUnit As OutdoorUnit = DirectCast(startObj, OutdoorUnit)
                    ' An outdoor unit is the top of the walk. Its capacity is its master's
                    ' Cool50Hz when the document Cycle is Hz50 and Cool60Hz for any other cycle. A
                    ' unit without a master contributes 0.
                    If outdoorUnit.Master IsNot Nothing Then
                        ret += Convert.ToDouble(If(_tubingSystem.OwnerCollection.Document.Properties.Cycle = CycleKeys.Hz50, outdoorUnit.Master.Cool50Hz, outdoorUnit.Master.Cool60Hz))
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.配管
                    Dim tube As Tube = DirectCast(startObj, Tube)
                    ' Checking InItems(0) for Nothing lets a tube whose upstream slot exists but
                    ' is empty end the walk with 0, instead of recursing on Nothing.
                    If tube.InItems.Count > 0 AndAlso tube.InItems(0) IsNot Nothing Then
                        ret += GetTopConnectedOutdoorUnitsCapacity(tube.InItems(0))
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.分岐菅
                    Dim branch As Branch = DirectCast(startObj, Branch)
                    ' Each in-path of a branch is summed. For example, two in-paths that reach
                    ' outdoor units of 28.0 and 33.5 give 61.5. An in-tube flagged
                    ' IsConnectIceThermalStorageUnit is skipped, so capacity up that tube is left
                    ' out.
                    For Each obj As Object In branch.InItems
                        Dim isTube As Boolean = False
                        If TypeOf obj Is Tube Then
                            If DirectCast(obj, Tube).IsConnectIceThermalStorageUnit Then
                                isTube = True
                            End If
                        End If
                        If Not isTube Then
                            ret += GetTopConnectedOutdoorUnitsCapacity(obj)
                        End If
                    Next

                Case PpgGlobalModule.ObjectTypeKeys.ヘッダー
                    Dim headerJoint As HeaderJoint = DirectCast(startObj, HeaderJoint)
                    ' The header, valve, kit, reducer, ice storage unit, indoor unit, triple and
                    ' up-down cases all pass the walk to their first upstream item only. Each
                    ' returns 0 when that list is empty.
                    If headerJoint.InItems.Count > 0 Then
                        ret += GetTopConnectedOutdoorUnitsCapacity(headerJoint.InItems(0))
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.電磁弁
                    Dim solenoidValve As SolenoidValve = DirectCast(startObj, SolenoidValve)
                    If solenoidValve.InItems.Count > 0 Then
                        ret += GetTopConnectedOutdoorUnitsCapacity(solenoidValve.InItems(0))
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.安全しゃ断弁キット
                    Dim valveKit As SafetyShutoffValveKit = DirectCast(startObj, SafetyShutoffValveKit)
                    If valveKit.InItems.Count > 0 Then
                        ret += GetTopConnectedOutdoorUnitsCapacity(valveKit.InItems(0))
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.レデューサー
                    Dim reducer As Reducer = DirectCast(startObj, Reducer)
                    If reducer.InItems.Count > 0 Then
                        ret += GetTopConnectedOutdoorUnitsCapacity(reducer.InItems(0))
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット
                    Dim iceThermalStorageUnit As IceThermalStorageUnit = DirectCast(startObj, IceThermalStorageUnit)
                    If iceThermalStorageUnit.InItems.Count > 0 Then
                        ret += GetTopConnectedOutdoorUnitsCapacity(iceThermalStorageUnit.InItems(0))
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.室内機
                    Dim indoorUnit As IndoorUnit = DirectCast(startObj, IndoorUnit)
                    If indoorUnit.InItems.Count > 0 Then
                        ret += GetTopConnectedOutdoorUnitsCapacity(indoorUnit.InItems(0))
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.トリプル
                    Dim tripleBranch As TripleBranch = DirectCast(startObj, TripleBranch)
                    If tripleBranch.InItems.Count > 0 Then
                        ret += GetTopConnectedOutdoorUnitsCapacity(tripleBranch.InItems(0))
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.ライザー
                    Dim riser As Riser = DirectCast(startObj, Riser)
                    If riser.InItems.Count > 0 Then
                        ' A riser jumps to its ConnectedRiser and continues from that riser's
                        ' first in-item. The riser's own InItems only need to be non-empty for the
                        ' jump and are not walked themselves.
                        Dim connectRiser As Riser = riser.ConnectedRiser
                        If connectRiser.InItems.Count > 0 Then
                            ret += GetTopConnectedOutdoorUnitsCapacity(connectRiser.InItems(0))
                        End If
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.立上り立下がり
                    Dim upDown As UpDown = DirectCast(startObj, UpDown)
                    If upDown.InItems.Count > 0 Then
                        ret += GetTopConnectedOutdoorUnitsCapacity(upDown.InItems(0))
                    End If
            End Select

            ' Math.Round without a MidpointRounding argument rounds halves to even. With
            ' _tubingLengthDigits of 1, a sum of 2.25 gives 2.2. Each recursive level rounds its
            ' own partial sum, so rounding is applied repeatedly along a path.
            Return Math.Round(ret, _tubingLengthDigits)
        End Function
        ''' <summary>
        ''' 最下流の室内機の能力を積算します。
        ''' </summary>
        Public Function GetBottomConnectedIndoorUnitsCapacity(ByVal startObj As Object, Optional ByVal byBTU As Boolean = False, Optional checkedList As Dictionary(Of ObjectTypeKeys, List(Of Integer)) = Nothing) As Double
            ' Downstream capacity walk: single-outlet parts follow OutItems(0), while Branch,
            ' HeaderJoint, CompoundSolenoidValve, HRBox and TripleBranch sum every out-path. Only
            ' indoor units add capacity; every other case only passes the walk on. Starting at an
            ' outdoor unit therefore totals every indoor unit under it.
            Dim ret As Double = 0.0

            ' Callers usually omit checkedList. The dictionary created here is then handed to
            ' every recursive call, so an indoor unit reached by two paths is counted once across
            ' the whole walk, not once per path.
            If checkedList Is Nothing Then
                checkedList = New Dictionary(Of ObjectTypeKeys, List(Of Integer))
            End If

            Dim objectType As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.GetObjectType(startObj)

            Select Case objectType
                Case PpgGlobalModule.ObjectTypeKeys.室外機
                    Dim outdoorUnit As OutdoorUnit = DirectCast(startObj, OutdoorUnit)
                    If outdoorUnit.OutItems.Count > 0 Then
                        ret += GetBottomConnectedIndoorUnitsCapacity(outdoorUnit.OutItems(0), byBTU, checkedList)
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.配管
                    Dim tube As Tube = DirectCast(startObj, Tube)
                    If tube.OutItems.Count > 0 Then
                        ret += GetBottomConnectedIndoorUnitsCapacity(tube.OutItems(0), byBTU, checkedList)
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.分岐菅
                    Dim branch As Branch = DirectCast(startObj, Branch)
                    ' Out-tubes flagged IsConnectIceThermalStorageUnit are skipped, so indoor
                    ' units beyond such a tube are not included in this branch's total.
                    For Each obj As Object In branch.OutItems
                        Dim isTube As Boolean = False
                        If TypeOf obj Is Tube Then
                            If DirectCast(obj, Tube).IsConnectIceThermalStorageUnit Then
                                isTube = True
                            End If
                        End If
                        If Not isTube Then
                            ret += GetBottomConnectedIndoorUnitsCapacity(obj, byBTU, checkedList)
                        End If
                    Next

                Case PpgGlobalModule.ObjectTypeKeys.ヘッダー
                    Dim headerJoint As HeaderJoint = DirectCast(startObj, HeaderJoint)
                    For Each obj As Object In headerJoint.OutItems
                        ret += GetBottomConnectedIndoorUnitsCapacity(obj, byBTU, checkedList)
                    Next

                Case PpgGlobalModule.ObjectTypeKeys.電磁弁
                    Dim solenoidValve As SolenoidValve = DirectCast(startObj, SolenoidValve)
                    If solenoidValve.OutItems.Count > 0 Then
                        ret += GetBottomConnectedIndoorUnitsCapacity(solenoidValve.OutItems(0), byBTU, checkedList)
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.安全しゃ断弁キット
                    Dim valveKit As SafetyShutoffValveKit = DirectCast(startObj, SafetyShutoffValveKit)
                    If valveKit.OutItems.Count > 0 Then
                        ret += GetBottomConnectedIndoorUnitsCapacity(valveKit.OutItems(0), byBTU, checkedList)
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.レデューサー
                    Dim reducer As Reducer = DirectCast(startObj, Reducer)
                    If reducer.OutItems.Count > 0 Then
                        ret += GetBottomConnectedIndoorUnitsCapacity(reducer.OutItems(0), byBTU, checkedList)
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.集合電磁弁
                    Dim compoundSolenoidValve As CompoundSolenoidValve = DirectCast(startObj, CompoundSolenoidValve)

                    ' A compound solenoid valve sums all of its out-items and then, when one is
                    ' set, its Out3WayTube as one more out-path.
                    For Each outItem As Object In compoundSolenoidValve.OutItems
                        ret += GetBottomConnectedIndoorUnitsCapacity(outItem, byBTU, checkedList)
                    Next

                    If compoundSolenoidValve.Out3WayTube IsNot Nothing Then
                        ret += GetBottomConnectedIndoorUnitsCapacity(compoundSolenoidValve.Out3WayTube, byBTU, checkedList)
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.HRBox
                    ' When the root reports HRBoxSupported as False, an HRBox adds nothing and the
                    ' walk stops there. When it is True, the box is handled like a compound
                    ' solenoid valve, including its Out3WayTube.
                    If _tubingSystem.Root.HRBoxSupported Then
                        Dim hRBox As HRBox = DirectCast(startObj, HRBox)

                        For Each outItem As Object In hRBox.OutItems
                            ret += GetBottomConnectedIndoorUnitsCapacity(outItem, byBTU, checkedList)
                        Next

                        If hRBox.Out3WayTube IsNot Nothing Then
                            ret += GetBottomConnectedIndoorUnitsCapacity(hRBox.Out3WayTube, byBTU, checkedList)
                        End If
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット
                    Dim iceThermalStorageUnit As IceThermalStorageUnit = DirectCast(startObj, IceThermalStorageUnit)
                    If iceThermalStorageUnit.OutItems.Count > 0 Then
                        ret += GetBottomConnectedIndoorUnitsCapacity(iceThermalStorageUnit.OutItems(0), byBTU, checkedList)
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.室内機
                    Dim indoorUnit As IndoorUnit = DirectCast(startObj, IndoorUnit)
                    ' An indoor unit without a master contributes 0 and is not marked as visited.
                    If indoorUnit.Master IsNot Nothing Then
                        If Not checkedList.ContainsKey(objectType) Then
                            checkedList.Add(objectType, New List(Of Integer))
                        End If
                        ' Marking by Key means a second arrival at the same unit adds nothing. For
                        ' example, if a header and a branch both lead to the unit with Key 7 rated
                        ' 5.6, the total includes 5.6 once.
                        If Not checkedList(objectType).Contains(indoorUnit.Key) Then
                            checkedList(objectType).Add(indoorUnit.Key)

                            ' The rating is the master's Cool50Hz or Cool60Hz, chosen by the
                            ' document Cycle in the same way as for outdoor units.
                            If byBTU Then
                                ret += Convert.ToDouble(If(_tubingSystem.OwnerCollection.Document.Properties.Cycle = CycleKeys.Hz50, indoorUnit.Master.Cool50Hz, indoorUnit.Master.Cool60Hz))
                            Else
                                ret += Convert.ToDouble(If(_tubingSystem.OwnerCollection.Document.Properties.Cycle = CycleKeys.Hz50, indoorUnit.Master.Cool50Hz, indoorUnit.Master.Cool60Hz))
                            End If
                        End If
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.トリプル
                    Dim tripleBranch As TripleBranch = DirectCast(startObj, TripleBranch)

                    For Each obj As Object In tripleBranch.OutItems
                        ret += GetBottomConnectedIndoorUnitsCapacity(obj, byBTU, checkedList)
                    Next
                Case PpgGlobalModule.ObjectTypeKeys.ライザー
                    Dim riser As Riser = DirectCast(startObj, Riser)

                    If riser.OutItems.Count > 0 Then
                        ' A riser marked IsInsideRiser hands the walk to its ConnectedRiser's
                        ' first out-item; any other riser continues from its own first out-item.
                        ' In both cases the riser's own OutItems must be non-empty, and an inside
                        ' riser also needs its connected riser to have an out-item.
                        If riser.IsInsideRiser Then
                            Dim connectRiser As Riser = riser.ConnectedRiser
                            If connectRiser.OutItems.Count > 0 Then
                                ret += GetBottomConnectedIndoorUnitsCapacity(connectRiser.OutItems(0), byBTU, checkedList)
                            End If
                        Else
                            ret += GetBottomConnectedIndoorUnitsCapacity(riser.OutItems(0), byBTU, checkedList)
                        End If
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.立上り立下がり
                    Dim upDown As UpDown = DirectCast(startObj, UpDown)

                    If upDown.OutItems.Count > 0 Then
                        ret += GetBottomConnectedIndoorUnitsCapacity(upDown.OutItems(0), byBTU, checkedList)
                    End If

                Case Else
                    ' A part type with no case here sounds a beep and contributes 0, which ends
                    ' this path.
                    Beep()
            End Select

            ' As in the upstream walk, rounding is per level and rounds halves to even.
            Return Math.Round(ret, _tubingLengthDigits)
        End Function
#End Region


        ''' <summary>
        ''' 最上流の室外機から指定された管までの配管長さを計算します。
        ''' </summary>
        Public Function GetTopConnectedTubeLength(ByVal startObj As Object, Optional endObj As Object = Nothing, Optional validSizeUp As Boolean = False,
            Optional ByVal checkedList As Dictionary(Of ObjectTypeKeys, List(Of Integer)) = Nothing) As Double

            ' Upstream length walk: starting at startObj, it adds each tube's length, each riser's
            ' between-riser height and each up-down's height while following in-items toward the
            ' outdoor unit. Reaching endObj returns 0 for that object, so endObj and everything
            ' above it are left out. With endObj omitted, the walk runs to the top of each path.
            ' Where a part has several in-paths, the longest is taken rather than the sum.
            Dim ret As Double = 0.0   ' 戻り値の初期化
            ' This is a reference comparison. When endObj is Nothing, it matches only a start that
            ' is also Nothing.
            If startObj Is endObj Then
                Return ret ' 開始オブジェクトとendObjが同じならばすぐ前関数に戻る
            End If

            ' The same dictionary flows through every recursive call that receives it. A part
            ' marked while measuring one in-path is therefore not walked again when a sibling
            ' in-path reaches it.
            If checkedList Is Nothing Then
                checkedList = New Dictionary(Of ObjectTypeKeys, List(Of Integer))
            End If

            Dim objectType As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.GetObjectType(startObj)

            Select Case objectType
                ' An outdoor unit is the top of the walk and adds no length.
                Case PpgGlobalModule.ObjectTypeKeys.室外機
                    ' 何もしない

                Case PpgGlobalModule.ObjectTypeKeys.配管
                    Dim tube As Tube = DirectCast(startObj, Tube)

                    ' The tube's own length is the base value; the following steps may scale it
                    ' and add a box spacing.
                    Dim tubeLength As Double = tube.Length

                    If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then

                        If tube.IsMainTube Then ''本管の場合
                            'まず同口径チェック
                            If tube.Master IsNot Nothing AndAlso tube.BaseMaster IsNot Nothing Then
                                If tube.Master.GasPipeSize <= tube.BaseMaster.GasPipeSize Then
                                    If tube.Master.DischargePipeSize > tube.BaseMaster.DischargePipeSize Then
                                    End If
                                End If
                            End If
                        Else ''分岐管の場合
                            If tube.OutItems.Count > 0 AndAlso TypeOf tube.OutItems(0) IsNot IndoorUnit Then
                                If _tubingSystem.MainTube IsNot Nothing Then
                                    If _tubingSystem.MainTube.BaseMaster IsNot Nothing AndAlso tube.BaseMaster IsNot Nothing Then
                                        If tube.BaseMaster.GasPipeSize = _tubingSystem.MainTube.BaseMaster.GasPipeSize AndAlso
                                               tube.BaseMaster.DischargePipeSize = _tubingSystem.MainTube.BaseMaster.DischargePipeSize AndAlso
                                               tube.BaseMaster.LiquidPipeSize = _tubingSystem.MainTube.BaseMaster.LiquidPipeSize Then
                                            If tube.Master IsNot Nothing AndAlso tube.Master.GasPipeSize <= tube.BaseMaster.GasPipeSize Then
                                                If tube.Master.DischargePipeSize > tube.BaseMaster.DischargePipeSize Then
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' With validSizeUp set and the tube SizeUpped, the length is multiplied by the
                    ' value the tube's Master returns for the PAC_2WAY_MS3 group test and
                    ' IsCompulsionSizeUp2. For example, a length of 10.0 with a value of 1.5
                    ' becomes 15.0. And evaluates both operands, so SizeUpped is read even when
                    ' validSizeUp is False.
                    If validSizeUp And tube.SizeUpped Then
                        tubeLength = tubeLength * Convert.ToDouble(tube.Master(_tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_2WAY_MS3, tube.IsCompulsionSizeUp2))
                    End If

                    ' The length is added on every arrival at this tube; only the upward recursion
                    ' below is guarded by checkedList.
                    ret += tubeLength

                    If tube.InItems.Count > 0 Then
                        ' When the tube sits directly below an HRBox whose master has SetFlag, and
                        ' the box's value for this tube is above 電磁弁なし, the system's
                        ' HRBoxBetweenLength is added once for this tube.
                        If _tubingSystem.Root.HRBoxSupported AndAlso TypeOf tube.InItems(0) Is HRBox Then
                            Dim hrBox As HRBox = DirectCast(tube.InItems(0), HRBox)
                            If hrBox.Master.SetFlag = True Then
                                If hrBox(tube) > HRBoxFunctionPointKeys.電磁弁なし Then
                                    ret += Convert.ToDouble(_tubingSystem.HRBoxBetweenLength)
                                End If
                            End If
                        End If

                        If Not checkedList.ContainsKey(objectType) Then
                            checkedList.Add(objectType, New List(Of Integer))
                        End If
                        ' A tube is marked only when it has an in-item. The walk then continues
                        ' upward from its first in-item, stopping early if that item is endObj.
                        If Not checkedList(objectType).Contains(tube.Key) Then
                            checkedList(objectType).Add(tube.Key)
                            ret += GetTopConnectedTubeLength(tube.InItems(0), endObj, validSizeUp, checkedList)
                        End If
                    End If


                Case PpgGlobalModule.ObjectTypeKeys.分岐菅
                    Dim branch As Branch = DirectCast(startObj, Branch)

                    ' With several in-paths, the branch adds only the longest one. For example,
                    ' in-paths of 12.0 and 15.5 add 15.5. Because checkedList is shared, parts
                    ' marked while measuring an earlier in-path do not walk further up when a
                    ' later in-path reaches them.
                    If branch.InItems.Count > 1 Then
                        If Not checkedList.ContainsKey(objectType) Then
                            checkedList.Add(objectType, New List(Of Integer))
                        End If
                        ' The branch is marked before its in-paths are walked, so a path that
                        ' leads back to it adds nothing more.
                        If Not checkedList(objectType).Contains(branch.Key) Then
                            checkedList(objectType).Add(branch.Key)

                            Dim maxLength As Double = 0.0
                            For i As Integer = 0 To branch.InItems.Count - 1
                                Dim rtn As Double = GetTopConnectedTubeLength(branch.InItems(i), endObj, validSizeUp, checkedList)
                                If rtn > maxLength Then
                                    maxLength = rtn
                                End If
                            Next
                            ret += maxLength
                        End If
                    ElseIf branch.InItems.Count > 0 Then
                        If Not checkedList.ContainsKey(objectType) Then
                            checkedList.Add(objectType, New List(Of Integer))
                        End If
                        If Not checkedList(objectType).Contains(branch.Key) Then
                            checkedList(objectType).Add(branch.Key)
                            ret += GetTopConnectedTubeLength(branch.InItems(0), endObj, validSizeUp, checkedList)
                        End If
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.ヘッダー
                    Dim headerJoint As HeaderJoint = DirectCast(startObj, HeaderJoint)
                    ' The header, valve, kit, reducer, compound valve, ice storage unit and triple
                    ' cases share one pattern. Each marks its Key under its type and continues
                    ' from its first in-item, or adds nothing if it was already marked.
                    If headerJoint.InItems.Count > 0 Then
                        If Not checkedList.ContainsKey(objectType) Then
                            checkedList.Add(objectType, New List(Of Integer))
                        End If
                        If Not checkedList(objectType).Contains(headerJoint.Key) Then
                            checkedList(objectType).Add(headerJoint.Key)
                            ret += GetTopConnectedTubeLength(headerJoint.InItems(0), endObj, validSizeUp, checkedList)
                        End If
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.電磁弁
                    Dim solenoidValve As SolenoidValve = DirectCast(startObj, SolenoidValve)
                    If solenoidValve.InItems.Count > 0 Then
                        If Not checkedList.ContainsKey(objectType) Then
                            checkedList.Add(objectType, New List(Of Integer))
                        End If
                        If Not checkedList(objectType).Contains(solenoidValve.Key) Then
                            checkedList(objectType).Add(solenoidValve.Key)
                            ret += GetTopConnectedTubeLength(solenoidValve.InItems(0), endObj, validSizeUp, checkedList)
                        End If
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.安全しゃ断弁キット
                    Dim valveKit As SafetyShutoffValveKit = DirectCast(startObj, SafetyShutoffValveKit)
                    If valveKit.InItems.Count > 0 Then
                        If Not checkedList.ContainsKey(objectType) Then
                            checkedList.Add(objectType, New List(Of Integer))
                        End If
                        If Not checkedList(objectType).Contains(valveKit.Key) Then
                            checkedList(objectType).Add(valveKit.Key)
                            ret += GetTopConnectedTubeLength(valveKit.InItems(0), endObj, validSizeUp, checkedList)
                        End If
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.レデューサー
                    Dim reducer As Reducer = DirectCast(startObj, Reducer)
                    If reducer.InItems.Count > 0 Then
                        If Not checkedList.ContainsKey(objectType) Then
                            checkedList.Add(objectType, New List(Of Integer))
                        End If
                        If Not checkedList(objectType).Contains(reducer.Key) Then
                            checkedList(objectType).Add(reducer.Key)
                            ret += GetTopConnectedTubeLength(reducer.InItems(0), endObj, validSizeUp, checkedList)
                        End If
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.集合電磁弁

                    Dim compoundSolenoidValve As CompoundSolenoidValve = DirectCast(startObj, CompoundSolenoidValve)
                    If compoundSolenoidValve.InItems.Count > 0 Then
                        If Not checkedList.ContainsKey(objectType) Then
                            checkedList.Add(objectType, New List(Of Integer))
                        End If
                        If Not checkedList(objectType).Contains(compoundSolenoidValve.Key) Then
                            checkedList(objectType).Add(compoundSolenoidValve.Key)
                            ret += GetTopConnectedTubeLength(compoundSolenoidValve.InItems(0), endObj, validSizeUp, checkedList)
                        End If
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.HRBox
                    ' An HRBox passes the walk to its first in-item only when HRBoxSupported is
                    ' True; otherwise the path ends here with nothing added.
                    If _tubingSystem.Root.HRBoxSupported Then
                        Dim hRBox As HRBox = DirectCast(startObj, HRBox)
                        If hRBox.InItems.Count > 0 Then
                            ret += GetTopConnectedTubeLength(hRBox.InItems(0), endObj, validSizeUp)
                        End If
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット
                    Dim iceThermalStorageUnit As IceThermalStorageUnit = DirectCast(startObj, IceThermalStorageUnit)
                    If iceThermalStorageUnit.InItems.Count > 0 Then
                        If Not checkedList.ContainsKey(objectType) Then
                            checkedList.Add(objectType, New List(Of Integer))
                        End If
                        If Not checkedList(objectType).Contains(iceThermalStorageUnit.Key) Then
                            checkedList(objectType).Add(iceThermalStorageUnit.Key)
                            ret += GetTopConnectedTubeLength(iceThermalStorageUnit.InItems(0), endObj, validSizeUp, checkedList)
                        End If
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.室内機
                    Dim indoorUnit As IndoorUnit = DirectCast(startObj, IndoorUnit)
                    ' An indoor unit takes the longest of its in-paths, as a multi-input branch
                    ' does. A unit already marked adds nothing.
                    If indoorUnit.InItems.Count > 0 Then
                        If Not checkedList.ContainsKey(objectType) Then
                            checkedList.Add(objectType, New List(Of Integer))
                        End If
                        If Not checkedList(objectType).Contains(indoorUnit.Key) Then
                            checkedList(objectType).Add(indoorUnit.Key)
                            Dim maxLength As Double = 0.0
                            For Each obj As Object In indoorUnit.InItems
                                Dim rtn As Double = GetTopConnectedTubeLength(obj, endObj, validSizeUp, checkedList)
                                If rtn > maxLength Then
                                    maxLength = rtn
                                End If
                            Next
                            ret += maxLength
                        End If
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.トリプル
                    Dim tripleBranch As TripleBranch = DirectCast(startObj, TripleBranch)
                    If tripleBranch.InItems.Count > 0 Then
                        If Not checkedList.ContainsKey(objectType) Then
                            checkedList.Add(objectType, New List(Of Integer))
                        End If
                        If Not checkedList(objectType).Contains(tripleBranch.Key) Then
                            checkedList(objectType).Add(tripleBranch.Key)
                            ret += GetTopConnectedTubeLength(tripleBranch.InItems(0), endObj, validSizeUp, checkedList)
                        End If
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.ライザー
                    Dim riser As Riser = DirectCast(startObj, Riser)

                    ' The riser adds GetBetweenRiserHeight rounded away from zero; for example,
                    ' 3.25 with one digit becomes 3.3. The size-up factor applies only when the
                    ' riser's first out-item is a tube that is SizeUpped and validSizeUp is set.
                    Dim height As Double = Math.Round(riser.GetBetweenRiserHeight, _tubingLengthDigits, MidpointRounding.AwayFromZero)
                    If riser.OutItems.Count > 0 AndAlso TypeOf riser.OutItems(0) Is Tube Then
                        Dim tube As Tube = DirectCast(riser.OutItems(0), Tube)
                        If validSizeUp And tube.SizeUpped Then
                            height = height * Convert.ToDouble(tube.Master(_tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_2WAY_MS3, tube.IsCompulsionSizeUp2))
                        End If
                    End If

                    ret += height

                    ' The walk continues from the ConnectedRiser's first in-item, and it is the
                    ' connected riser's Key that is marked, not this riser's. The height is added
                    ' before this check, so it counts even when the connected riser was already
                    ' visited.
                    If riser.InItems.Count > 0 Then
                        Dim connectRiser As Riser = riser.ConnectedRiser
                        If connectRiser.InItems.Count > 0 Then
                            If Not checkedList.ContainsKey(objectType) Then
                                checkedList.Add(objectType, New List(Of Integer))
                            End If
                            If Not checkedList(objectType).Contains(connectRiser.Key) Then
                                checkedList(objectType).Add(connectRiser.Key)
                                ret += GetTopConnectedTubeLength(connectRiser.InItems(0), endObj, validSizeUp, checkedList)
                            End If
                        End If
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.立上り立下がり
                    Dim upDown As UpDown = DirectCast(startObj, UpDown)
                    ' Math.Abs makes a falling segment count the same as a rising one. For
                    ' example, an UpDownHeight of -3.25 with one digit adds 3.3.
                    Dim tubeLength As Double = CType(Math.Round(Math.Abs(upDown.UpDownHeight), _tubingLengthDigits, MidpointRounding.AwayFromZero), Double)

                    ' The height is scaled by the size-up factor of the first out-item when that
                    ' item is a tube, in the same way as for risers.
                    If upDown.OutItems.Count > 0 AndAlso TypeOf upDown.OutItems(0) Is Tube Then
                        Dim tube As Tube = DirectCast(upDown.OutItems(0), Tube)

                        If validSizeUp And tube.SizeUpped Then
                            tubeLength = tubeLength * Convert.ToDouble(tube.Master(_tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_2WAY_MS3, tube.IsCompulsionSizeUp2))
                        End If
                    End If

                    ret += tubeLength

                    ' Unlike a riser, an up-down marks its own Key and continues from its own
                    ' first in-item.
                    If upDown.InItems.Count > 0 Then
                        If Not checkedList.ContainsKey(objectType) Then
                            checkedList.Add(objectType, New List(Of Integer))
                        End If
                        If Not checkedList(objectType).Contains(upDown.Key) Then
                            checkedList(objectType).Add(upDown.Key)
                            ret += GetTopConnectedTubeLength(upDown.InItems(0), endObj, validSizeUp, checkedList)
                        End If
                    End If
            End Select

            ' The final rounding uses MidpointRounding.AwayFromZero, unlike the capacity walks. It
            ' applies at each recursion level to that level's partial sum, so 2.25 with one digit
            ' becomes 2.3 here but 2.2 in the capacity walks.
            ret = Math.Round(ret, _tubingLengthDigits, MidpointRounding.AwayFromZero)
            Return ret
        End Function


    End Class
End Namespace
