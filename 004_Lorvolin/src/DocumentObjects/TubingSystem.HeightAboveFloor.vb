' Works out the height above floor of each part of a tubing system and marks its HeightState as
' Normal, Setting, HeightNoMatch or None, so that undetermined or conflicting heights can be
' flagged. RefreshHeightAboveFloor resets all states and walks downstream from outdoor units and
' upstream from indoor units, copying heights along single chains. It then repeats passes over
' branches, reducers, up/downs, valves, risers and the main tube until a pass sets nothing new.
' GetUpDownStartingPointOffset gives the +1/−1 sign that turns an up/down's height into a rise or
' a drop for the walking direction. IuBrancheConnectingPiPeSetting resolves branches not reached
' from the outdoor side and is called three times, between passes, because each pass can resolve
' tubes those branches depend on. Most comparisons round both heights to two decimals first.
Imports Belnedex.Geometries
Imports System.Runtime.CompilerServices
Imports Belnedex.CadDrawing
Imports System.Drawing
Imports Belnedex.Extensions

Namespace DocumentObjects
    Partial Public Class TubingSystem
        Inherits DocumentDataCountKeyObjectItemBase(Of TubingSystems, TubingSystem)

#Region "フィールド"


#Region "ボックスオブジェクト"

#Region "配管"
#End Region

#End Region


#End Region


        ''' <summary>
        ''' Runs its phases in a fixed order, and later phases mostly fill only what earlier ones
        ''' left non-Normal. The order is: the outdoor walk, the branch merge loop, the indoor walk,
        ''' the unreached branches, the fitting passes, the two riser passes, the riser-to-riser
        ''' tubes, and finally the main tube check. DirectCast is applied to branch inputs and
        ''' outputs, so a branch whose first two inlets or outlets are not Tube objects raises
        ''' InvalidCastException.
        ''' </summary>
        Public Sub RefreshHeightAboveFloor()
            'すべての高さ状態をリセット
            ResetHeightStates()

            '分岐から対象チェックから除外
            Dim targetBranches As New List(Of Branch)

            ' Each outdoor unit whose first outlet is a tube starts a downstream walk. The walk
            ' follows only OutItems(0) at every node and carries a running heightAboveFloor that
            ' begins at the unit's height.
            For Each outdoorUnit As OutdoorUnit In _outdoorUnits
                outdoorUnit.HeightState = PpgGlobalModule.HeightStateKeys.Normal
                If outdoorUnit.OutItems.Count > 0 AndAlso TypeOf outdoorUnit.OutItems(0) Is Tube Then
                    Dim item As Object = outdoorUnit.OutItems(0)
                    Dim heightAboveFloor As Double = outdoorUnit.HeightAboveFloor
                    ' The walk ends when a node has no outlet, when it reaches a branch, or when
                    ' it meets a type not handled below.
                    Do Until item Is Nothing
                        Dim type As PpgGlobalModule.ObjectTypeKeys = GetObjectType(item)
                        Select Case type
                            Case PpgGlobalModule.ObjectTypeKeys.配管
                                Dim tube As Tube = DirectCast(item, Tube)
                                tube.HeightAboveFloor = heightAboveFloor
                                tube.HeightState = PpgGlobalModule.HeightStateKeys.Normal
                                If tube.OutItems.Count > 0 Then
                                    item = tube.OutItems(0)
                                Else
                                    item = Nothing
                                End If
                            Case PpgGlobalModule.ObjectTypeKeys.立上り立下がり
                                Dim upDown As UpDown = DirectCast(item, UpDown)
                                ' The up/down changes the running height by its own height times
                                ' the sign for walking from the outdoor unit. For example, 2.0
                                ' plus 0.5 × +1 gives 2.5 for an upstream-start up/down, and 2.0
                                ' plus 0.5 × −1 gives 1.5 otherwise. The sum is done in Decimal
                                ' and stored back as Double.
                                heightAboveFloor = CDec(heightAboveFloor) + (upDown.UpDownHeight * Me.GetUpDownStartingPointOffset(PpgGlobalModule.StartUnitKeys.室外機, upDown))
                                upDown.HeightAboveFloor = heightAboveFloor
                                upDown.HeightState = PpgGlobalModule.HeightStateKeys.Normal
                                If upDown.OutItems.Count > 0 Then
                                    item = upDown.OutItems(0)
                                Else
                                    item = Nothing
                                End If
                            Case PpgGlobalModule.ObjectTypeKeys.分岐菅
                                Dim br As Branch = DirectCast(item, Branch)
                                ' The first chain to reach a branch records its height and marks
                                ' the branch Setting. A later chain reaching the same branch only
                                ' compares against it after rounding: 2.504 and 2.498 both round
                                ' to 2.50 and pass, while 2.50 against 2.60 marks HeightNoMatch.
                                If br.HeightState = PpgGlobalModule.HeightStateKeys.None Then
                                    br.HeightAboveFloor = heightAboveFloor
                                    br.HeightState = PpgGlobalModule.HeightStateKeys.Setting
                                Else
                                    If Math.Round(heightAboveFloor, 2) <> Math.Round(br.HeightAboveFloor, 2) Then
                                        br.HeightState = PpgGlobalModule.HeightStateKeys.HeightNoMatch
                                    End If
                                End If
                                ' Every branch reached from an outdoor unit is listed once,
                                ' whatever its state. The list drives the merge loop below and
                                ' excludes these branches from unSetBranches later.
                                If Not targetBranches.Contains(br) Then
                                    targetBranches.Add(br)
                                Else
                                End If
                                item = Nothing
                            ' An indoor unit reached straight from the outdoor chain is compared
                            ' by exact equality, with no rounding.
                            Case PpgGlobalModule.ObjectTypeKeys.室内機
                                Dim indoorUnit As IndoorUnit = DirectCast(item, IndoorUnit)
                                If indoorUnit.HeightAboveFloor = heightAboveFloor Then
                                    indoorUnit.HeightState = PpgGlobalModule.HeightStateKeys.Normal
                                Else
                                    indoorUnit.HeightState = PpgGlobalModule.HeightStateKeys.HeightNoMatch
                                End If
                                ' Return leaves RefreshHeightAboveFloor itself, not just this
                                ' walk. Remaining outdoor units and all later phases are skipped
                                ' whenever this case is hit.
                                Return
                            Case Else
                                item = Nothing
                        End Select
                    Loop
                End If
                Continue For
            Next

            Dim isSetBranch As Boolean
            ' Repeats the scan while a pass changed something. Each time isSetBranch is set, a
            ' branch leaves None/Setting for Normal or HeightNoMatch, so the number of passes is
            ' bounded by the number of target branches.
            Do
                '分岐ごとに処理を行う
                isSetBranch = False
                For Each br As Branch In targetBranches
                    ' Branches already Normal or HeightNoMatch are treated as final here. Only
                    ' branches with at least two inlets and one outlet are merged, and only their
                    ' first two inlets are considered.
                    If br.HeightState = PpgGlobalModule.HeightStateKeys.None Or br.HeightState = PpgGlobalModule.HeightStateKeys.Setting Then
                        '入力が2つ以上ある場合
                        If br.InItems.Count > 1 AndAlso br.OutItems.Count > 0 Then
                            '入力を2つ取得
                            Dim tube1 As Tube = DirectCast(br.InItems(0), Tube)
                            Dim tube2 As Tube = DirectCast(br.InItems(1), Tube)

                            ' The two inlet tubes go into a list so that the same resolution step
                            ' can be applied to each of them in turn.
                            Dim tubes As New List(Of Tube)
                            tubes.Add(tube1)
                            tubes.Add(tube2)

                            For Each tube As Tube In tubes
                                ' An inlet tube still at None is passed to OutdoorUnitPiPeSetting.
                                ' When that call returns True, the tube takes the value of
                                ' heightAboveFloor after the call and is checked against its
                                ' downstream branch, whose height was recorded by the outdoor
                                ' walk.
                                If tube.HeightState = PpgGlobalModule.HeightStateKeys.None AndAlso tube.OutItems.Count > 0 Then
                                    Dim heightAboveFloor As Double = 0
                                    Dim outBranch As Branch = DirectCast(tube.OutItems(0), Branch)
                                    If OutdoorUnitPiPeSetting(tube, heightAboveFloor) Then
                                        tube.HeightAboveFloor = heightAboveFloor
                                        If Math.Round(outBranch.HeightAboveFloor, 2) = Math.Round(heightAboveFloor, 2) Then
                                            tube.HeightState = PpgGlobalModule.HeightStateKeys.Normal
                                        Else
                                            tube.HeightState = PpgGlobalModule.HeightStateKeys.HeightNoMatch
                                        End If
                                    End If
                                End If
                            Next

                            ' The branch merges only when both inlets are Normal and agree after
                            ' rounding. Inlets at 3.00 and 3.00 give the outlet tube and the
                            ' branch 3.00 and Normal. Inlets at 3.00 and 2.80, or an inlet still
                            ' unresolved, mark the branch HeightNoMatch.
                            If tube1.HeightState = PpgGlobalModule.HeightStateKeys.Normal AndAlso tube2.HeightState = PpgGlobalModule.HeightStateKeys.Normal AndAlso Math.Round(tube1.HeightAboveFloor, 2) = Math.Round(tube2.HeightAboveFloor, 2) Then
                                '分岐の次の配管
                                Dim outTube As Tube = DirectCast(br.OutItems(0), Tube)
                                ' If the outlet tube is already Normal, nothing is written and the
                                ' flag stays unchanged for this branch.
                                If outTube.HeightState <> PpgGlobalModule.HeightStateKeys.Normal Then
                                    outTube.HeightAboveFloor = tube1.HeightAboveFloor
                                    outTube.HeightState = PpgGlobalModule.HeightStateKeys.Normal
                                    isSetBranch = True
                                    br.HeightAboveFloor = tube1.HeightAboveFloor
                                    br.HeightState = PpgGlobalModule.HeightStateKeys.Normal
                                    ' Continue Do and Exit For both end the current pass with
                                    ' isSetBranch True, so the scan restarts from the first target
                                    ' branch with the new outlet height visible.
                                    If MainTubes.Contains(outTube) Then
                                        '本管の場合はループを抜ける
                                        Continue Do
                                    Else
                                        Exit For
                                    End If
                                Else
                                End If
                            Else
                                br.HeightState = PpgGlobalModule.HeightStateKeys.HeightNoMatch
                                isSetBranch = True
                            End If
                        End If
                    End If
                Next
            Loop While isSetBranch


            ' Each indoor unit whose first inlet is a tube starts an upstream walk. The walk
            ' follows InItems(0) and carries the unit's own height, writing it onto tubes,
            ' reducers and valves as it goes.
            For Each indoorUnit As IndoorUnit In _indoorUnits
                '室内機に接続された配管の高さを入れる
                '分岐にぶつかったときは、分岐への接続がすべてセット済の場合に処理を進める。
                '未処理の分岐が見つかった場合、その分岐へたどることをメモする。
                '分岐の他方向の未処理の配管に高さをセットした場合、その二つの配管が繋がる分岐へたどることをメモする。
                '二つの配管の高さに差異があるとき、二つの配管が繋がる分岐の高さは計算できず入力対象になる
                If indoorUnit.InItems.Count > 0 AndAlso TypeOf indoorUnit.InItems(0) Is Tube Then
                    indoorUnit.HeightState = HeightStateKeys.Normal
                    If indoorUnit.InItems.Count > 0 Then
                        Dim item As Object = indoorUnit.InItems(0)
                        Dim heightAboveFloor As Double = indoorUnit.HeightAboveFloor
                        Dim usedObjects As New List(Of Object)
                        Do Until item Is Nothing OrElse usedObjects.Contains(item)
                            Dim type As PpgGlobalModule.ObjectTypeKeys = GetObjectType(item)
                            Select Case type
                                Case PpgGlobalModule.ObjectTypeKeys.配管
                                    Dim tube As Tube = DirectCast(item, Tube)
                                    tube.HeightAboveFloor = heightAboveFloor
                                    tube.HeightState = PpgGlobalModule.HeightStateKeys.Normal
                                    If tube.InItems.Count > 0 Then
                                        item = tube.InItems(0)
                                    Else
                                        item = Nothing
                                    End If
                                Case PpgGlobalModule.ObjectTypeKeys.立上り立下がり
                                    Dim upDown As UpDown = DirectCast(item, UpDown)
                                    ' Walking from the indoor side uses the opposite sign, so
                                    ' heights stay consistent in both directions. An
                                    ' upstream-start up/down of 0.5 reached at 2.5 gives 2.5 + 0.5
                                    ' × −1 = 2.0, which matches the 2.0 the outdoor walk started
                                    ' from.
                                    heightAboveFloor = CDec(heightAboveFloor) + (upDown.UpDownHeight * Me.GetUpDownStartingPointOffset(PpgGlobalModule.StartUnitKeys.室内機, upDown))
                                    upDown.HeightAboveFloor = heightAboveFloor
                                    upDown.HeightState = PpgGlobalModule.HeightStateKeys.Normal
                                    If upDown.InItems.Count > 0 Then
                                        item = upDown.InItems(0)
                                    Else
                                        item = Nothing
                                    End If
                                Case PpgGlobalModule.ObjectTypeKeys.ライザー
                                    Dim riser As Riser = DirectCast(item, Riser)
                                    If riser.HeightAboveFloorDirectInput = False Then
                                        riser.HeightAboveFloor = heightAboveFloor
                                    Else
                                        heightAboveFloor = riser.HeightAboveFloor
                                    End If
                                    If riser.InItems.Count > 0 Then
                                        item = riser.InItems(0)
                                    Else
                                        item = Nothing
                                    End If
                                Case PpgGlobalModule.ObjectTypeKeys.レデューサー
                                    Dim reducer As Reducer = DirectCast(item, Reducer)
                                    reducer.HeightAboveFloor = heightAboveFloor
                                    reducer.HeightState = PpgGlobalModule.HeightStateKeys.Normal
                                    If reducer.InItems.Count > 0 Then
                                        item = reducer.InItems(0)
                                    Else
                                        item = Nothing
                                    End If
                                Case PpgGlobalModule.ObjectTypeKeys.電磁弁
                                    Dim solenoid As SolenoidValve = DirectCast(item, SolenoidValve)
                                    solenoid.HeightAboveFloor = heightAboveFloor
                                    solenoid.HeightState = PpgGlobalModule.HeightStateKeys.Normal
                                    If solenoid.InItems.Count > 0 Then
                                        item = solenoid.InItems(0)
                                    Else
                                        item = Nothing
                                    End If
                                Case PpgGlobalModule.ObjectTypeKeys.安全しゃ断弁キット
                                    Dim safetySv As SafetyShutoffValveKit = DirectCast(item, SafetyShutoffValveKit)
                                    safetySv.HeightAboveFloor = heightAboveFloor
                                    safetySv.HeightState = PpgGlobalModule.HeightStateKeys.Normal
                                    If safetySv.InItems.Count > 0 Then
                                        item = safetySv.InItems(0)
                                    Else
                                        item = Nothing
                                    End If
                                ' Branches and any other unlisted types end the upstream walk,
                                ' which leaves branch heights to the later passes.
                                Case Else
                                    item = Nothing
                            End Select
                            If Not item Is Nothing Then
                                If Not TypeOf item Is SolenoidValve AndAlso Not TypeOf item Is Reducer AndAlso Not TypeOf item Is Tube AndAlso Not TypeOf item Is UpDown Then
                                    usedObjects.Add(item)
                                End If
                            End If
                        Loop
                    End If
                End If
            Next

            ' Branches the outdoor walk never reached are collected here. They are resolved from
            ' their outlet side by IuBrancheConnectingPiPeSetting.
            Dim unSetBranches As New List(Of Branch)
            For Each branch As Branch In _branches
                If Not targetBranches.Contains(branch) Then unSetBranches.Add(branch)
            Next
            IuBrancheConnectingPiPeSetting(unSetBranches)

            Dim isSetReducerSolenoid As Boolean
            ' Repeats the fitting passes while any of them sets something. The flag is raised only
            ' when a fitting or tube changes to Normal, or when an up/down fills its inlet in the
            ' pass where it became Normal, so the loop ends once nothing more can be copied.
            Do
                isSetReducerSolenoid = False
                '未設定の製品/未設定の配管
                For Each reducer As Reducer In _reducers
                    ' A reducer takes the height of its resolved outlet tube. The check below then
                    ' copies a resolved reducer's height back onto an unresolved inlet tube, so a
                    ' known height crosses the reducer in either direction.
                    If reducer.OutItems.Count > 0 AndAlso TypeOf reducer.OutItems(0) Is Tube Then
                        Dim outTube As Tube = DirectCast(reducer.OutItems(0), Tube)
                        If outTube.HeightState = PpgGlobalModule.HeightStateKeys.Normal Then
                            If reducer.HeightState <> PpgGlobalModule.HeightStateKeys.Normal Then
                                'レデューサーに次の配管の高さを設定する
                                reducer.HeightAboveFloor = outTube.HeightAboveFloor
                                reducer.HeightState = PpgGlobalModule.HeightStateKeys.Normal
                                isSetReducerSolenoid = True
                            Else
                            End If
                        Else
                        End If
                    End If
                    If reducer.InItems.Count > 0 AndAlso TypeOf reducer.InItems(0) Is Tube Then
                        Dim inTube As Tube = DirectCast(reducer.InItems(0), Tube)
                        If inTube.HeightState <> PpgGlobalModule.HeightStateKeys.Normal Then
                            If reducer.HeightState = PpgGlobalModule.HeightStateKeys.Normal Then
                                '逆方向のパターン
                                inTube.HeightAboveFloor = reducer.HeightAboveFloor
                                inTube.HeightState = PpgGlobalModule.HeightStateKeys.Normal
                                isSetReducerSolenoid = True
                            End If
                        End If
                    End If
                Next

                For Each upDown As UpDown In _upDowns
                    ' Only unresolved up/downs are handled. A resolved outlet tube gives the
                    ' up/down that tube's height moved by the up/down's height.
                    If upDown.HeightState <> HeightStateKeys.Normal Then
                        If upDown.OutItems.Count > 0 AndAlso TypeOf upDown.OutItems(0) Is Tube Then
                            Dim outTube As Tube = DirectCast(upDown.OutItems(0), Tube)
                            If upDown.HeightState <> HeightStateKeys.Normal Then
                                If outTube.HeightState = HeightStateKeys.Normal Then
                                    ' The sign is taken as for the indoor walk because the height
                                    ' comes from the downstream side. An outlet at 1.5 with height
                                    ' 0.5 and a downstream start gives 1.5 + 0.5 × +1 = 2.0.
                                    upDown.HeightAboveFloor = CDec(outTube.HeightAboveFloor) + (upDown.UpDownHeight * GetUpDownStartingPointOffset(StartUnitKeys.室内機, upDown))
                                    upDown.HeightState = HeightStateKeys.Normal
                                    isSetReducerSolenoid = True
                                ElseIf outTube.HeightState = HeightStateKeys.Setting Then
                                    outTube.HeightState = HeightStateKeys.Normal
                                    isSetReducerSolenoid = True
                                End If
                            End If
                        End If
                        ' This block sits inside the unresolved check, so it runs only in the pass
                        ' where the up/down has just turned Normal. Both inner branches write the
                        ' same value to the inlet tube.
                        If upDown.InItems.Count > 0 AndAlso TypeOf upDown.InItems(0) Is Tube Then
                            Dim inTube As Tube = DirectCast(upDown.InItems(0), Tube)
                            If upDown.HeightState = HeightStateKeys.Normal Then
                                If inTube.HeightState = HeightStateKeys.Normal Then
                                    inTube.HeightAboveFloor = upDown.HeightAboveFloor
                                    inTube.HeightState = HeightStateKeys.Normal
                                Else
                                    inTube.HeightAboveFloor = upDown.HeightAboveFloor
                                    inTube.HeightState = HeightStateKeys.Normal
                                End If
                                isSetReducerSolenoid = True

                            End If
                        End If
                    End If
                Next

                ' Solenoid valves follow the same two-way copy as reducers: from the resolved
                ' outlet tube onto the valve, then from a resolved valve back onto an unresolved
                ' inlet tube.
                For Each solenoid As SolenoidValve In _solenoidValves
                    If solenoid.OutItems.Count > 0 AndAlso TypeOf solenoid.OutItems(0) Is Tube Then
                        Dim outTube As Tube = DirectCast(solenoid.OutItems(0), Tube)
                        If outTube.HeightState = PpgGlobalModule.HeightStateKeys.Normal Then
                            If solenoid.HeightState <> PpgGlobalModule.HeightStateKeys.Normal Then
                                '電磁弁に次の配管の高さを設定する
                                solenoid.HeightAboveFloor = outTube.HeightAboveFloor
                                solenoid.HeightState = PpgGlobalModule.HeightStateKeys.Normal
                                isSetReducerSolenoid = True
                            Else
                            End If
                        Else
                        End If
                    End If
                    If solenoid.InItems.Count > 0 AndAlso TypeOf solenoid.InItems(0) Is Tube Then
                        Dim inTube As Tube = DirectCast(solenoid.InItems(0), Tube)
                        If inTube.HeightState <> PpgGlobalModule.HeightStateKeys.Normal Then
                            If solenoid.HeightState = PpgGlobalModule.HeightStateKeys.Normal Then
                                '逆方向のパターン
                                inTube.HeightAboveFloor = solenoid.HeightAboveFloor
                                inTube.HeightState = PpgGlobalModule.HeightStateKeys.Normal
                                isSetReducerSolenoid = True
                            End If
                        End If
                    End If
                Next

                'ver1.0.1.30 保安しゃ断弁キットの高さを追加
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    ' Safety shutoff valve kits take part only when the application mode is 国内,
                    ' using the same two-way copy as reducers and valves.
                    For Each safetyKit As SafetyShutoffValveKit In _safetyShutoffValveKits
                        If safetyKit.OutItems.Count > 0 AndAlso TypeOf safetyKit.OutItems(0) Is Tube Then
                            Dim outTube As Tube = DirectCast(safetyKit.OutItems(0), Tube)
                            If outTube.HeightState = PpgGlobalModule.HeightStateKeys.Normal Then
                                If safetyKit.HeightState <> PpgGlobalModule.HeightStateKeys.Normal Then
                                    '保安しゃ断弁キットに次の配管の高さを設定する
                                    safetyKit.HeightAboveFloor = outTube.HeightAboveFloor
                                    safetyKit.HeightState = PpgGlobalModule.HeightStateKeys.Normal
                                    isSetReducerSolenoid = True
                                Else
                                End If
                            Else
                            End If
                        End If
                        If safetyKit.InItems.Count > 0 AndAlso TypeOf safetyKit.InItems(0) Is Tube Then
                            Dim inTube As Tube = DirectCast(safetyKit.InItems(0), Tube)
                            If inTube.HeightState <> PpgGlobalModule.HeightStateKeys.Normal Then
                                If safetyKit.HeightState = PpgGlobalModule.HeightStateKeys.Normal Then
                                    '逆方向のパターン
                                    inTube.HeightAboveFloor = safetyKit.HeightAboveFloor
                                    inTube.HeightState = PpgGlobalModule.HeightStateKeys.Normal
                                    isSetReducerSolenoid = True
                                End If
                            End If
                        End If
                    Next
                End If

            Loop While isSetReducerSolenoid

            ' Runs the outlet-side branch resolution again, because the fitting passes may have
            ' resolved outlet tubes it needs.
            IuBrancheConnectingPiPeSetting(unSetBranches)

            ' First riser pass, taking the height from the inlet side, for risers that are not yet
            ' Normal.
            For Each riser As Riser In _risers
                If Not riser.HeightState = HeightStateKeys.Normal AndAlso riser.InItems.Count > 0 AndAlso TypeOf riser.InItems(0) Is Tube Then
                    Dim inTube As Tube = DirectCast(riser.InItems(0), Tube)
                    If inTube.HeightState = HeightStateKeys.Normal Then
                        ' A directly entered riser height is never overwritten. If the inlet tube
                        ' disagrees with it after rounding, the riser is marked HeightNoMatch
                        ' instead.
                        If riser.HeightAboveFloorDirectInput AndAlso Math.Round(inTube.HeightAboveFloor, 2) <> Math.Round(riser.HeightAboveFloor, 2) Then
                            riser.HeightState = HeightStateKeys.HeightNoMatch
                        Else
                            riser.HeightAboveFloor = inTube.HeightAboveFloor
                            riser.HeightState = HeightStateKeys.Normal
                        End If
                    ElseIf inTube.InItems.Count > 0 AndAlso TypeOf inTube.InItems(0) Is Branch Then
                        '前の物が分岐の場合
                        Dim inBr As Branch = DirectCast(inTube.InItems(0), Branch)
                        If inBr.OutItems.Count > 1 Then
                            Dim n As Integer = 0
                            ' n picks the sibling outlet: index 1 when inTube is the first outlet,
                            ' and index 0 otherwise.
                            If inBr.OutItems(0) Is inTube Then n = 1
                            If TypeOf inBr.OutItems(n) Is Tube Then
                                Dim outTube As Tube = DirectCast(inBr.OutItems(n), Tube)
                                If outTube.HeightState = PpgGlobalModule.HeightStateKeys.Normal Then
                                    riser.HeightAboveFloor = outTube.HeightAboveFloor
                                    riser.HeightState = PpgGlobalModule.HeightStateKeys.Normal
                                    ' The sibling's height and state are copied to the branch, to
                                    ' inTube, to the branch's first inlet tube, and to a riser
                                    ' directly above that tube. Propagation reaches only one step
                                    ' upstream of the branch.
                                    inBr.HeightAboveFloor = outTube.HeightAboveFloor
                                    inBr.HeightState = outTube.HeightState
                                    inTube.HeightAboveFloor = outTube.HeightAboveFloor
                                    inTube.HeightState = outTube.HeightState
                                    If inBr.InItems.Count > 0 AndAlso TypeOf inBr.InItems(0) Is Tube Then
                                        Dim lastTube As Tube = DirectCast(inBr.InItems(0), Tube)
                                        lastTube.HeightAboveFloor = outTube.HeightAboveFloor
                                        lastTube.HeightState = outTube.HeightState
                                        If lastTube.InItems.Count > 0 AndAlso TypeOf lastTube.InItems(0) Is Riser Then
                                            Dim lastRiser As Riser = DirectCast(lastTube.InItems(0), Riser)
                                            lastRiser.HeightAboveFloor = lastTube.HeightAboveFloor
                                            lastRiser.HeightState = lastTube.HeightState
                                        End If
                                    End If
                                End If
                            Else
                            End If
                        Else
                        End If
                    Else
                    End If
                Else
                End If
            Next

            ' Runs the outlet-side branch resolution a third time so that heights set by the riser
            ' pass can reach unresolved branches.
            IuBrancheConnectingPiPeSetting(unSetBranches)

            ' Second riser pass, from the outlet tube, for risers the inlet pass left non-Normal.
            ' It applies the same rule of keeping a directly entered height and marking a
            ' mismatch.
            For Each riser As Riser In _risers
                If riser.HeightState <> HeightStateKeys.Normal AndAlso riser.OutItems.Count > 0 AndAlso TypeOf riser.OutItems(0) Is Tube Then
                    Dim outTube As Tube = DirectCast(riser.OutItems(0), Tube)
                    If outTube.HeightState = HeightStateKeys.Normal Then
                        If riser.HeightAboveFloorDirectInput AndAlso Math.Round(outTube.HeightAboveFloor, 2) <> Math.Round(riser.HeightAboveFloor, 2) Then
                            riser.HeightState = HeightStateKeys.HeightNoMatch
                        Else
                            riser.HeightAboveFloor = outTube.HeightAboveFloor
                            riser.HeightState = HeightStateKeys.Normal
                        End If
                    Else
                    End If
                Else
                End If
            Next

            ' Handles tubes still at None that run directly from one riser to another.
            For Each tube As Tube In _tubes
                'ライザーの間の配管の高さ
                If tube.HeightState = HeightStateKeys.None Then
                    If tube.InItems.Count > 0 AndAlso TypeOf tube.InItems(0) Is Riser AndAlso tube.OutItems.Count > 0 AndAlso TypeOf tube.OutItems(0) Is Riser Then
                        Dim inRiser As Riser = DirectCast(tube.InItems(0), Riser)
                        Dim outRiser As Riser = DirectCast(tube.OutItems(0), Riser)

                        ' When both risers have entered heights, they must agree after rounding. A
                        ' mismatch marks the tube and both risers HeightNoMatch and sets the tube
                        ' height to 0.
                        If inRiser.HeightAboveFloorDirectInput AndAlso outRiser.HeightAboveFloorDirectInput Then
                            If Math.Round(inRiser.HeightAboveFloor, 2) = Math.Round(outRiser.HeightAboveFloor, 2) Then
                                'ライザーの高さが同じ場合
                                tube.HeightState = HeightStateKeys.Normal
                                tube.HeightAboveFloor = inRiser.HeightAboveFloor
                                inRiser.HeightState = HeightStateKeys.Normal
                                outRiser.HeightState = HeightStateKeys.Normal
                            Else
                                'ライザーの高さが異なる場合はエラー
                                tube.HeightState = HeightStateKeys.HeightNoMatch
                                tube.HeightAboveFloor = 0
                                inRiser.HeightState = HeightStateKeys.HeightNoMatch
                                outRiser.HeightState = HeightStateKeys.HeightNoMatch
                            End If
                        End If

                        ' When exactly one riser has an entered height, the tube and the other
                        ' riser take it. When neither does, the tube stays None and unknownRiser
                        ' is never used.
                        If tube.HeightState <> HeightStateKeys.HeightNoMatch Then

                            Dim unknownRiser As Riser = Nothing
                            If inRiser.HeightAboveFloorDirectInput Then
                                inRiser.HeightState = HeightStateKeys.Normal
                                tube.HeightAboveFloor = inRiser.HeightAboveFloor
                                tube.HeightState = HeightStateKeys.Normal
                                unknownRiser = outRiser
                            ElseIf outRiser.HeightAboveFloorDirectInput Then
                                outRiser.HeightState = HeightStateKeys.Normal
                                tube.HeightAboveFloor = outRiser.HeightAboveFloor
                                tube.HeightState = HeightStateKeys.Normal
                                unknownRiser = inRiser
                            End If
                            If tube.HeightState = HeightStateKeys.Normal Then
                                unknownRiser.HeightAboveFloor = tube.HeightAboveFloor
                                unknownRiser.HeightState = PpgGlobalModule.HeightStateKeys.Normal
                            End If
                        End If

                    End If
                End If
            Next
            '本管の高さを確定する
            If MainTube IsNot Nothing Then
                ' When the main tube ends at a branch, all its inlets and outlets must agree after
                ' rounding before the branch is confirmed.
                If MainTube.OutItems.Count > 0 AndAlso TypeOf MainTube.OutItems(0) Is Branch Then
                    Dim br As Branch = MainTube.OutItems(0)
                    ' Zero means no height has been captured yet, so the reference is the first
                    ' non-zero inlet height. Inlets at 0 before it are not compared against
                    ' anything.
                    Dim inHeight As Double = 0
                    For Each objItem As Object In br.InItems
                        If inHeight = 0 Then
                            inHeight = DirectCast(objItem, Tube).HeightAboveFloor
                        End If
                        If Math.Round(inHeight, 2) <> Math.Round(DirectCast(objItem, Tube).HeightAboveFloor, 2) Then
                            br.HeightState = HeightStateKeys.HeightNoMatch
                            Exit For
                        End If
                    Next
                    ' A branch already marked HeightNoMatch by an earlier phase skips these checks
                    ' and keeps that state.
                    If br.HeightState <> HeightStateKeys.HeightNoMatch Then
                        Dim outHeight As Double = 0
                        For Each objItem As Object In br.OutItems
                            If outHeight = 0 Then
                                outHeight = DirectCast(objItem, Tube).HeightAboveFloor
                            End If
                            If Math.Round(outHeight, 2) <> Math.Round(DirectCast(objItem, Tube).HeightAboveFloor, 2) Then
                                br.HeightState = HeightStateKeys.HeightNoMatch
                                Exit For
                            End If
                        Next
                        ' Inlets and outlets must also agree with each other. Inlets at 3.00 and
                        ' outlets at 3.00 pass, while outlets at 2.50 mark the branch.
                        If Math.Round(inHeight, 2) <> Math.Round(outHeight, 2) Then
                            br.HeightState = HeightStateKeys.HeightNoMatch
                        End If
                    End If
                    If br.HeightState <> HeightStateKeys.HeightNoMatch Then
                        br.HeightState = HeightStateKeys.Normal
                        ' The confirmed branch takes the common inlet height.
                        br.HeightAboveFloor = inHeight
                        Dim inTube As Tube = DirectCast(br.InItems(0), Tube)
                        If inTube.InItems.Count > 0 Then
                            ' The node upstream of the first inlet tube is passed to
                            ' TopMainTubePiPeSetting together with that tube's height. A Branch it
                            ' returns is then checked against its first outlet tube after
                            ' rounding.
                            Dim topBr As Branch = TopMainTubePiPeSetting(inTube.InItems(0), inTube.HeightAboveFloor)
                            If Not topBr Is Nothing Then
                                inHeight = 0
                                If topBr.HeightState <> HeightStateKeys.HeightNoMatch Then
                                    If Math.Round(topBr.HeightAboveFloor, 2) <> Math.Round(DirectCast(topBr.OutItems(0), Tube).HeightAboveFloor, 2) Then
                                        topBr.HeightState = HeightStateKeys.HeightNoMatch
                                    End If
                                End If
                            End If
                        End If
                    End If
                ElseIf Me.IndoorUnits.Count = 1 AndAlso Me.InMainTube.InItems.Count > 0 AndAlso TypeOf Me.InMainTube.InItems(0) Is Branch Then
                    Dim br As Branch = Me.InMainTube.InItems(0)
                    If Me.InMainTube.HeightAboveFloor = br.HeightAboveFloor Then
                        Me.InMainTube.HeightState = HeightStateKeys.Normal
                        br.HeightState = HeightStateKeys.Normal
                    Else
                        Me.InMainTube.HeightState = HeightStateKeys.HeightNoMatch
                        br.HeightState = HeightStateKeys.HeightNoMatch
                    End If
                End If
            End If


        End Sub


        ''' <summary>
        ''' Returns +1, −1 or 0, used as a multiplier on an up/down's height according to the unit
        ''' the walk started from. It may also store the up/down's starting point as a side effect.
        ''' </summary>
        Private Function GetUpDownStartingPointOffset(ByVal startUnit As StartUnitKeys, ByRef ud As UpDown) As Integer
            Dim offsetValue As Integer = 0

            '起点を判定
            If ud.UpDownStreamStartingPoint = PpgGlobalModule.UpDownStreamStartingPointKeys.設定なし Then
                'その立上り立下がりに繋がっている配管の中で流れの起点の配管は作成時の向きを元に取得する。
                Dim tube As Tube = Nothing
                ' The inlet tube is preferred. Whether that tube connects to an outdoor unit
                ' decides between an upstream and a downstream starting point.
                If ud.InItems.Count > 0 AndAlso TypeOf ud.InItems(0) Is Tube Then
                    tube = DirectCast(ud.InItems(0), Tube)
                ElseIf ud.OutItems.Count > 0 AndAlso TypeOf ud.OutItems(0) Is Tube Then
                    tube = DirectCast(ud.OutItems(0), Tube)
                Else
                    ' With no tube on either side, 0 is returned, so the walk's height passes
                    ' through unchanged and the starting point stays unset.
                    Return offsetValue
                End If
                If tube.IsConnectOutdoorUnit Then
                    ud.UpDownStreamStartingPoint = PpgGlobalModule.UpDownStreamStartingPointKeys.上流起点
                Else
                    ud.UpDownStreamStartingPoint = PpgGlobalModule.UpDownStreamStartingPointKeys.下流起点
                End If
            End If


            ' The signs are opposite for the two start units: from 室外機, upstream start gives +1
            ' and downstream start gives −1, while from 室内機 they are −1 and +1. A 0.5 up/down
            ' therefore adds 0.5 one way and removes it the other way.
            If startUnit = StartUnitKeys.室外機 Then
                If ud.UpDownStreamStartingPoint = PpgGlobalModule.UpDownStreamStartingPointKeys.上流起点 Then
                    offsetValue = 1
                Else
                    offsetValue = -1
                End If
            Else
                If ud.UpDownStreamStartingPoint = PpgGlobalModule.UpDownStreamStartingPointKeys.上流起点 Then
                    offsetValue = -1
                Else
                    offsetValue = 1
                End If
            End If

            Return offsetValue
        End Function

        ''' <summary>
        ''' Resolves branches from their outlet side by repeating scans while any scan sets
        ''' something. Only branches in None or Setting with at least two outlets and one inlet are
        ''' considered, and only their first two outlets are used.
        ''' </summary>
        Private Sub IuBrancheConnectingPiPeSetting(ByVal unSetBranches As List(Of Branch))
            Dim isSetBranch As Boolean
            Do
                isSetBranch = False
                '元の配管の高さと次の配管の高さが一致していれば、処理対象
                '異なるなら分岐の高さを入力してもらう
                For Each br As Branch In unSetBranches
                    If br.HeightState = HeightStateKeys.None Or br.HeightState = HeightStateKeys.Setting Then
                        If br.OutItems.Count > 1 AndAlso br.InItems.Count > 0 Then
                            '分岐の前後の状態を取得
                            Dim outTube1 As Tube = DirectCast(br.OutItems(0), Tube)
                            Dim outTube2 As Tube = DirectCast(br.OutItems(1), Tube)
                            ' When both outlets are resolved and agree after rounding, the inlet
                            ' tube and the branch take that height. When they disagree, the branch
                            ' is marked HeightNoMatch.
                            If outTube1.HeightState = PpgGlobalModule.HeightStateKeys.Normal AndAlso outTube2.HeightState = PpgGlobalModule.HeightStateKeys.Normal Then
                                '両方とも済の配管
                                If Math.Round(outTube1.HeightAboveFloor, 2) = Math.Round(outTube2.HeightAboveFloor, 2) Then
                                    '高さが一致している。
                                    Dim inTube As Tube = DirectCast(br.InItems(0), Tube)
                                    ' If the inlet tube is already Normal, nothing is written and
                                    ' the scan moves on to the next branch.
                                    If inTube.HeightState = PpgGlobalModule.HeightStateKeys.Normal Then
                                        Continue For
                                    Else
                                        inTube.HeightAboveFloor = outTube1.HeightAboveFloor
                                        inTube.HeightState = PpgGlobalModule.HeightStateKeys.Normal
                                        isSetBranch = True
                                    End If
                                    br.HeightAboveFloor = outTube1.HeightAboveFloor
                                    br.HeightState = PpgGlobalModule.HeightStateKeys.Normal
                                    ' isSetBranch is already True here, so Continue Do restarts
                                    ' the scan from the first branch.
                                    Continue Do
                                Else
                                    br.HeightState = PpgGlobalModule.HeightStateKeys.HeightNoMatch
                                    isSetBranch = True
                                End If

                            ElseIf outTube1.HeightState = PpgGlobalModule.HeightStateKeys.Normal OrElse outTube2.HeightState = PpgGlobalModule.HeightStateKeys.Normal Then
                                '片方がセットされている配管
                                Dim tube As Tube
                                Dim otherTube As Tube

                                ' When only one outlet is resolved, tube holds the resolved side
                                ' and otherTube the unresolved side.
                                If outTube1.HeightState = PpgGlobalModule.HeightStateKeys.Normal Then
                                    tube = outTube1
                                    otherTube = outTube2
                                Else
                                    tube = outTube2
                                    otherTube = outTube1
                                End If

                                Dim iuList As New List(Of IndoorUnit)
                                ' Only an unresolved side with no indoor units below it is given
                                ' the known height through BottomConnectingPiPeSetting. A side
                                ' that leads to indoor units is left as it is.
                                Me.Connection.EnumBottomConnectedIndoorUnits(otherTube, iuList, True, True)
                                If iuList.Count = 0 Then
                                    Me.BottomConnectingPiPeSetting(otherTube, tube.HeightAboveFloor)
                                    Dim inTube As Tube = DirectCast(br.InItems(0), Tube)
                                    If inTube.HeightState <> PpgGlobalModule.HeightStateKeys.Normal Then
                                        inTube.HeightAboveFloor = tube.HeightAboveFloor
                                        inTube.HeightState = PpgGlobalModule.HeightStateKeys.Normal
                                    Else
                                    End If

                                    ' The branch becomes Normal only when its inlet tube matches
                                    ' the known outlet after rounding. An inlet that was already
                                    ' resolved at another height leaves the branch state
                                    ' unchanged.
                                    If Math.Round(inTube.HeightAboveFloor, 2) = Math.Round(tube.HeightAboveFloor, 2) Then
                                        br.HeightAboveFloor = tube.HeightAboveFloor
                                        br.HeightState = PpgGlobalModule.HeightStateKeys.Normal
                                    Else
                                    End If
                                    isSetBranch = True

                                End If

                            Else
                            End If
                        End If
                    End If
                Next
            Loop While isSetBranch
        End Sub

    End Class
End Namespace
