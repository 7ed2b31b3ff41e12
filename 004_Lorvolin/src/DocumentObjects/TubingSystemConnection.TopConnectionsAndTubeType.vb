' Walks the connection graph of refrigerant tubing and power wiring, one recursive call per hop,
' following InItems toward upstream parts and OutItems or PWOutItems toward downstream parts. At
' each hop a walker asks PpgGlobalModule.GetObjectType for the current object's kind, casts the
' object to the matching class and recurses into its neighbours. A kind with no case ends that
' path. Results are either returned up the call chain or added into collections the caller
' supplies. Riser pairs are crossed through ConnectedRiser, and HRBox hops are taken only when the
' root of _tubingSystem reports HRBoxSupported.
Imports Lorvolin.SPCalculationObjects
Imports Lorvolin.DocumentObjects

Namespace DocumentObjects

    Partial Public Class TubingSystemConnection

#Region "接続を調べる"
        ''' <summary>
        ''' 上流露出部から下流露出部の接続を判定する
        ''' </summary>
        Public Function GetTopConnectedObjectType(startObj As Object, targetObject As Object) As Boolean
            ' Searches upstream from startObj and returns True as soon as it reaches an object of
            ' the same kind as targetObject. A match is decided by kind, not by identity: any
            ' other object of that kind counts, while targetObject itself is passed over and the
            ' walk keeps climbing from it. These locals give each case a typed view of startObj
            ' through an implicit conversion from Object.
            Dim tb As Tube
            Dim hg As Branch
            Dim hj As HeaderJoint
            Dim sv As SolenoidValve
            Dim ssk As SafetyShutoffValveKit
            Dim rd As Reducer
            Dim csv As CompoundSolenoidValve
            Dim hb As HRBox
            Dim ts As IceThermalStorageUnit
            Dim io As IndoorUnit
            Dim ri As Riser
            Dim ud As UpDown

            '対象物がある？
            If PpgGlobalModule.GetObjectType(startObj) = PpgGlobalModule.GetObjectType(targetObject) Then
                If startObj IsNot targetObject Then
                    Return True
                End If
            End If

            Select Case PpgGlobalModule.GetObjectType(startObj)
                ' An outdoor unit has an empty case body, so reaching one ends this path of the
                ' search with False.
                Case PpgGlobalModule.ObjectTypeKeys.室外機
                ' Indoor units, ice storage units, headers, valves, reducers, tubes, compound
                ' valves and up/down pieces all continue upstream only through their first input.
                Case PpgGlobalModule.ObjectTypeKeys.室内機
                    io = startObj

                    If io.InItems.Count > 0 Then
                        If GetTopConnectedObjectType(io.InItems(0), targetObject) Then
                            Return True
                        End If
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット
                    ts = startObj

                    If ts.InItems.Count > 0 Then
                        If GetTopConnectedObjectType(ts.InItems(0), targetObject) Then
                            Return True
                        End If
                    End If
                ' Branches are the only kind here that explore every input. The inputs are
                ' searched in order, and the first one that returns True decides the result.
                Case PpgGlobalModule.ObjectTypeKeys.分岐菅
                    hg = startObj

                    For Each o In hg.InItems
                        If GetTopConnectedObjectType(o, targetObject) Then
                            Return True
                        End If
                    Next
                Case PpgGlobalModule.ObjectTypeKeys.ヘッダー
                    hj = startObj

                    If hj.InItems.Count > 0 Then
                        If GetTopConnectedObjectType(hj.InItems(0), targetObject) Then
                            Return True
                        End If
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.電磁弁
                    sv = startObj

                    If sv.InItems.Count > 0 Then
                        If GetTopConnectedObjectType(sv.InItems(0), targetObject) Then
                            Return True
                        End If
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.安全しゃ断弁キット
                    ssk = startObj

                    If ssk.InItems.Count > 0 Then
                        If GetTopConnectedObjectType(ssk.InItems(0), targetObject) Then
                            Return True
                        End If
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.レデューサー
                    rd = startObj

                    If rd.InItems.Count > 0 Then
                        If GetTopConnectedObjectType(rd.InItems(0), targetObject) Then
                            Return True
                        End If
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.配管
                    tb = startObj

                    If tb.InItems.Count > 0 Then
                        If GetTopConnectedObjectType(tb.InItems(0), targetObject) Then
                            Return True
                        End If
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.ライザー
                    ri = startObj
                    If ri.InItems.Count > 0 Then
                        ' The walk continues only when both this riser and its paired
                        ' ConnectedRiser have inputs, yet it recurses into this riser's own first
                        ' input, not the paired one's. ConnectedRiser must be set whenever this
                        ' riser has inputs, because its InItems is read without a Nothing check.
                        If ri.ConnectedRiser.InItems.Count > 0 Then
                            If GetTopConnectedObjectType(ri.InItems(0), targetObject) Then
                                Return True
                            End If
                        End If
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.集合電磁弁
                    csv = startObj

                    If csv.InItems.Count > 0 Then
                        If GetTopConnectedObjectType(csv.InItems(0), targetObject) Then
                            Return True
                        End If
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.立上り立下がり
                    ud = startObj

                    If ud.InItems.Count > 0 Then
                        If GetTopConnectedObjectType(ud.InItems(0), targetObject) Then
                            Return True
                        End If
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.HRBox
                    ' V12対応 START
                    If Not Me._tubingSystem.Root.HRBoxSupported Then
                        ' When the root system does not support HRBox, Exit Select leaves the
                        ' HRBox unexamined, and this path returns False.
                        Exit Select
                    End If
                    ' V12対応 END

                    hb = startObj
                    If hb.InItems.Count > 0 Then
                        If GetTopConnectedObjectType(hb.InItems(0), targetObject) Then
                            Return True
                        End If
                    End If
            End Select
            ' Reached when no case returned True: the kind had no case, the object had no inputs,
            ' or every input of a branch was searched without a match.
            Return False
        End Function

        ''' <summary>
        ''' 配管管種別の更新
        ''' </summary>
        ''' <param name="startObj">基点オブジェクト</param>
        Public Sub RefreshTubeType(startObj As Object)
            ' Walks downstream from startObj and marks every Tube it reaches as TubeTypes._3Way,
            ' recolouring its shape with the three-way refrigerant colour. Branches and headers
            ' fan out over all their outputs. The other pass-through kinds follow only their first
            ' output.
            Dim tb As Tube
            Dim hg As Branch
            Dim hj As HeaderJoint
            Dim rd As Reducer
            Dim ssk As SafetyShutoffValveKit
            Dim hb As HRBox
            Dim cs As CompoundSolenoidValve
            Dim ts As IceThermalStorageUnit
            Dim ud As UpDown
            Dim ri As Riser

            ' Kinds with no case here, such as indoor units, end the walk, so the recolouring
            ' stops at them.
            Select Case PpgGlobalModule.GetObjectType(startObj)
                Case PpgGlobalModule.ObjectTypeKeys.分岐菅
                    hg = startObj

                    For Each hgOutItems In hg.OutItems
                        Call RefreshTubeType(hgOutItems)
                    Next
                Case PpgGlobalModule.ObjectTypeKeys.ヘッダー
                    hj = startObj

                    For Each hjOutItems In hj.OutItems
                        Call RefreshTubeType(hjOutItems)
                    Next
                Case PpgGlobalModule.ObjectTypeKeys.レデューサー
                    rd = startObj
                    If rd.OutItems.Count > 0 Then
                        Call RefreshTubeType(rd.OutItems(0))
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.配管
                    tb = startObj
                    ' The type and the line colour are both set on each tube visited, before the
                    ' walk moves on to the tube's first output.
                    tb.Type = TubeTypes._3Way
                    tb.Shape.LineColor = SpgDrawingConfig.RefrigerantTube_3way
                    If tb.OutItems.Count > 0 Then
                        Call RefreshTubeType(tb.OutItems(0))
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.安全しゃ断弁キット
                    ssk = startObj
                    If ssk.OutItems.Count > 0 Then
                        Call RefreshTubeType(ssk.OutItems(0))
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.HRBox
                    ' V12対応 START
                    If Not Me._tubingSystem.Root.HRBoxSupported Then
                        Exit Select
                    End If
                    ' V12対応 END

                    hb = startObj
                    ' HRBox and compound solenoid valve continue only through Out3WayTube, not
                    ' through OutItems, so only their three-way outlet is recoloured. A Nothing
                    ' outlet ends the walk at that point.
                    If hb.Out3WayTube IsNot Nothing Then
                        Call RefreshTubeType(hb.Out3WayTube)
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.集合電磁弁
                    cs = startObj
                    If cs.Out3WayTube IsNot Nothing Then
                        Call RefreshTubeType(cs.Out3WayTube)
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット
                    ts = startObj
                    If ts.OutItems.Count > 0 Then
                        Call RefreshTubeType(ts.OutItems(0))
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.ライザー
                    ri = startObj
                    If ri.OutItems.Count > 0 Then
                        ' As in the upstream search, both risers of the pair must have outputs,
                        ' yet the walk continues from this riser's own first output.
                        If ri.ConnectedRiser.OutItems.Count > 0 Then
                            Call RefreshTubeType(ri.OutItems(0))
                        End If
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.立上り立下がり
                    ud = startObj
                    If ud.OutItems.Count > 0 Then
                        Call RefreshTubeType(ud.OutItems(0))
                    End If
            End Select
        End Sub

#End Region

#Region "配線"
        ''' <summary>
        ''' 電源配線の下流にある部屋機のオブジェクトタイプを取得する
        ''' </summary>
        Public Function GetPowerSupplyWiringBottomConnectedObjectType(startObj As Object) As PpgGlobalModule.ObjectTypeKeys
            ' Follows power wiring downstream through PWOutItems and returns the kind of the
            ' object at the end of the chain. An object with no outgoing wire returns its own
            ' kind, and so does an object of a kind without a case. Outdoor units, indoor units
            ' and power switches follow only their first outgoing item.
            Dim ou As OutdoorUnit
            Dim io As IndoorUnit
            Dim pw As PowerWire
            Dim pws As PowerSwitch
            Dim objtype As PpgGlobalModule.ObjectTypeKeys
            Dim ret As PpgGlobalModule.ObjectTypeKeys

            objtype = PpgGlobalModule.GetObjectType(startObj)
            Select Case objtype
                Case PpgGlobalModule.ObjectTypeKeys.室外機
                    ou = startObj
                    If ou.PWOutItems.Count > 0 Then
                        ret = GetPowerSupplyWiringBottomConnectedObjectType(ou.PWOutItems(0))
                    Else
                        ' With no outgoing wire the outdoor unit is itself the bottom of the
                        ' chain.
                        ret = objtype
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.室内機
                    io = startObj
                    If io.PWOutItems.Count > 0 Then
                        ret = GetPowerSupplyWiringBottomConnectedObjectType(io.PWOutItems(0))
                    Else
                        ret = objtype
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.電源配線
                    pw = startObj
                    ' A power wire tries each output in order and stops at the first one whose
                    ' chain ends at an outdoor unit. For outputs [indoor-unit chain, outdoor-unit
                    ' chain] the loop exits on the second with 室外機. If no chain ends at one,
                    ' objtype holds the result of the last output. With no outputs the loop does
                    ' not run, and the wire's own kind is returned.
                    For Idx As Integer = 0 To pw.PWOutItems.Count - 1
                        objtype = GetPowerSupplyWiringBottomConnectedObjectType(pw.PWOutItems(Idx))
                        If objtype = PpgGlobalModule.ObjectTypeKeys.室外機 Then
                            ret = objtype
                            Exit For
                        End If
                    Next
                    ' The result is taken from objtype after the loop, which covers the early
                    ' exit, the exhausted loop and the empty loop alike.
                    ret = objtype
                Case PpgGlobalModule.ObjectTypeKeys.電源開閉器
                    pws = startObj
                    If pws.PWOutItems.Count > 0 Then
                        ret = GetPowerSupplyWiringBottomConnectedObjectType(pws.PWOutItems(0))
                    Else
                        ret = objtype
                    End If
                Case Else
                    ret = objtype
            End Select
            Return ret
        End Function

        ''' <summary>
        ''' 電源配線に接続されている室外機の台数を取得する
        ''' </summary>
        Public Overridable Function GetPowerSupplyWiringBottomConnectedOutdoorUnitCount(startObj As Object) As Integer
            ' Counts the outdoor units reached by following power wiring downstream from startObj.
            ' An outdoor unit adds 1 and ends its path, so units wired beyond it are not counted.
            Dim ou As OutdoorUnit
            Dim io As IndoorUnit
            Dim pw As PowerWire
            Dim pws As PowerSwitch
            Dim ret As Integer = 0

            Select Case PpgGlobalModule.GetObjectType(startObj)
                Case PpgGlobalModule.ObjectTypeKeys.室外機
                    ou = startObj
                    ret += 1
                Case PpgGlobalModule.ObjectTypeKeys.室内機
                    io = startObj
                    If io.PWOutItems.Count > 0 Then
                        ret += GetPowerSupplyWiringBottomConnectedOutdoorUnitCount(io.PWOutItems(0))
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.電源配線
                    pw = startObj
                    ' The counts from every output of a power wire are summed. If a wire's three
                    ' outputs lead to an outdoor unit, to an indoor unit with no further wiring
                    ' and to another outdoor unit, the count is 1 + 0 + 1 = 2.
                    For Idx As Integer = 0 To pw.PWOutItems.Count - 1
                        ret += GetPowerSupplyWiringBottomConnectedOutdoorUnitCount(pw.PWOutItems(Idx))
                    Next
                Case PpgGlobalModule.ObjectTypeKeys.電源開閉器
                    pws = startObj
                    If pws.PWOutItems.Count > 0 Then
                        ret += GetPowerSupplyWiringBottomConnectedOutdoorUnitCount(pws.PWOutItems(0))
                    End If
                ' An ice thermal storage unit adds nothing and does not continue the walk, as does
                ' any kind without a case.
                Case PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット
            End Select
            Return ret
        End Function
#End Region

#Region "プロパティ"
        ''' <summary>
        ''' 上流露出部までの配管と分岐管（管種別設定で使用）
        ''' </summary>
        Public Sub GetTopConnectedTubesAndBranches(startObj As Object, ByRef tubes As Tubes, ByRef branches As Branches, ByRef endOus As List(Of OutdoorUnit))
            ' Walks upstream from startObj and fills the caller's collections. Each Tube and
            ' Branch passed is added by Key with its data copied in through Import, and each
            ' outdoor unit where a path ends is appended to endOus. The caller must create all
            ' three collections, because the method only adds to them. Branches follow every
            ' input, so one call can collect several upstream paths and several end units.
            Dim ou As OutdoorUnit
            Dim tb As Tube
            Dim bs As Branch
            Dim hj As HeaderJoint
            Dim sv As SolenoidValve
            Dim ssk As SafetyShutoffValveKit
            Dim rd As Reducer
            Dim cs As CompoundSolenoidValve
            Dim io As IndoorUnit
            Dim trp As TripleBranch
            Dim ri As Riser
            Dim ud As UpDown

            Select Case PpgGlobalModule.GetObjectType(startObj)
                Case PpgGlobalModule.ObjectTypeKeys.室外機
                    ou = startObj
                    endOus.Add(ou)
                    Return
                Case PpgGlobalModule.ObjectTypeKeys.配管
                    tb = startObj
                    tubes.Add(tb.Key)
                    tubes(tb.Key).Import(tb, False)

                    ' These assignments run after Import, so on the collected copy they take
                    ' precedence over any values Import set for the same properties.
                    tubes(tb.Key).RenewalLiquidPipe = tb.RenewalLiquidPipe
                    tubes(tb.Key).RenewalGazPipe = tb.RenewalGazPipe
                    tubes(tb.Key).RenewalDischargePipe = tb.RenewalDischargePipe

                    If tb.InItems.Count > 0 Then
                        GetTopConnectedTubesAndBranches(tb.InItems(0), tubes, branches, endOus)
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.分岐菅
                    bs = startObj
                    ' A branch is recorded before its inputs are walked, and every input is then
                    ' walked with the same collections.
                    branches.Add(bs.Key)
                    branches(bs.Key).Import(bs, False)
                    If bs.InItems.Count > 0 Then
                        For Each InItem As Object In bs.InItems
                            GetTopConnectedTubesAndBranches(InItem, tubes, branches, endOus)
                        Next
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.ヘッダー
                    hj = startObj
                    If hj.InItems.Count > 0 Then
                        GetTopConnectedTubesAndBranches(hj.InItems(0), tubes, branches, endOus)
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.電磁弁
                    sv = startObj
                    If sv.InItems.Count > 0 Then
                        GetTopConnectedTubesAndBranches(sv.InItems(0), tubes, branches, endOus)
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.安全しゃ断弁キット
                    ssk = startObj
                    If ssk.InItems.Count > 0 Then
                        GetTopConnectedTubesAndBranches(ssk.InItems(0), tubes, branches, endOus)
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.レデューサー
                    rd = startObj
                    If rd.InItems.Count > 0 Then
                        GetTopConnectedTubesAndBranches(rd.InItems(0), tubes, branches, endOus)
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.集合電磁弁
                    cs = startObj
                    If cs.InItems.Count > 0 Then
                        GetTopConnectedTubesAndBranches(cs.InItems(0), tubes, branches, endOus)
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.室内機
                    io = startObj
                    If io.InItems.Count > 0 Then
                        GetTopConnectedTubesAndBranches(io.InItems(0), tubes, branches, endOus)
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.トリプル
                    trp = startObj
                    If trp.InItems.Count > 0 Then
                        GetTopConnectedTubesAndBranches(trp.InItems(0), tubes, branches, endOus)
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.ライザー
                    ri = startObj
                    If ri.InItems.Count > 0 Then
                        ' Unlike the other walkers, this one resumes from the first input of the
                        ' paired ConnectedRiser rather than from this riser's own input, so the
                        ' path jumps across the riser pair.
                        Dim connectedRiser As Riser
                        connectedRiser = ri.ConnectedRiser

                        If connectedRiser.InItems.Count > 0 Then
                            GetTopConnectedTubesAndBranches(connectedRiser.InItems(0), tubes, branches, endOus)
                        End If
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.立上り立下がり
                    ud = startObj
                    If ud.InItems.Count > 0 Then
                        GetTopConnectedTubesAndBranches(ud.InItems(0), tubes, branches, endOus)
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' 配管部材に接続されている部材を取得する
        ''' </summary>
        Public Function GetTubeConnectObject(tb As Tube, InOut As InOutKeys) As PpgGlobalModule.ObjectTypeKeys
            ' Looks only one hop away from the tube: it returns the kind of the first output for
            ' 下流 or of the first input for 上流. With no item on that side, or with any other InOut
            ' value, None is returned.
            Dim ret As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.ObjectTypeKeys.None

            If InOut = InOutKeys.下流 Then
                If tb.OutItems.Count > 0 Then
                    ret = PpgGlobalModule.GetObjectType(tb.OutItems(0))
                End If
            ElseIf InOut = InOutKeys.上流 Then
                If tb.InItems.Count > 0 Then
                    ret = PpgGlobalModule.GetObjectType(tb.InItems(0))
                End If
            End If
            Return ret
        End Function

        ''' <summary>
        ''' 液配管6.35の合計長
        ''' </summary>
        Public Function GetConnectedLiquidTube6point35Length(obj As Object) As Double
            ' Walking upstream from obj, sums the length of every Tube whose RenewalLiquidPipe is
            ' exactly the text "6.35". It also adds the vertical runs of risers and up/down pieces
            ' whose adjoining tube has that size. Branches and headers follow only their first
            ' input here. Each level rounds its subtotal to _tubingLengthDigits places, with ties
            ' away from zero, before returning it.
            Dim ui As UpDown
            Dim bs As Branch
            Dim tb As Tube
            Dim hj As HeaderJoint
            Dim ri As Riser
            Dim ret As Double = 0

            Select Case PpgGlobalModule.GetObjectType(obj)
                Case PpgGlobalModule.ObjectTypeKeys.室内機
                    ' From an indoor unit the walk continues only when its first input is a Tube.
                    ' Any other first input ends the sum at 0.
                    If DirectCast(obj, IndoorUnit).InItems.Count > 0 Then
                        If TypeOf (DirectCast(obj, IndoorUnit).InItems(0)) Is Tube Then
                            ret += GetConnectedLiquidTube6point35Length(DirectCast(obj, IndoorUnit).InItems(0))
                        End If
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.配管
                    tb = obj
                    ' A Nothing size contributes no length. The tube's own length is added first
                    ' and then everything upstream of it, so a chain of 6.35 tubes of 3.2 and 4.5
                    ' yields 7.7.
                    If tb.RenewalLiquidPipe IsNot Nothing Then
                        If tb.RenewalLiquidPipe = "6.35" Then
                            ret += tb.Length
                        End If
                    End If
                    If tb.InItems.Count > 0 Then
                        ret += GetConnectedLiquidTube6point35Length(tb.InItems(0))
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.分岐菅
                    bs = obj
                    If bs.InItems.Count > 0 Then
                        ret += GetConnectedLiquidTube6point35Length(bs.InItems(0))
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.ヘッダー
                    hj = obj
                    If hj.InItems.Count > 0 Then
                        ret += GetConnectedLiquidTube6point35Length(hj.InItems(0))
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.ライザー
                    ri = obj
                    ' With a reducer both ends of the pair are checked separately. This riser's
                    ' height counts if its output tube is 6.35, and the paired riser's height
                    ' counts if that riser's input tube is 6.35. Without a reducer only the output
                    ' tube decides, and only this riser's height can be added.
                    If ri.HasReducer Then
                        If ri.OutItems.Count > 0 Then
                            If TypeOf (ri.OutItems(0)) Is Tube Then
                                Dim rt As Tube = ri.OutItems(0)
                                If rt.RenewalLiquidPipe IsNot Nothing Then
                                    If rt.RenewalLiquidPipe = "6.35" Then
                                        ret += ri.GetBetweenRiserHeight
                                    End If
                                End If
                            End If
                        End If
                        If ri.InItems.Count > 0 Then
                            Dim rs As Riser = ri.ConnectedRiser
                            If rs.InItems.Count > 0 Then
                                If TypeOf (rs.InItems(0)) Is Tube Then
                                    Dim rt As Tube = rs.InItems(0)
                                    If rt.RenewalLiquidPipe IsNot Nothing Then
                                        If rt.RenewalLiquidPipe = "6.35" Then
                                            ret += rs.GetBetweenRiserHeight
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    Else
                        If ri.OutItems.Count > 0 Then
                            If TypeOf (ri.OutItems(0)) Is Tube Then
                                Dim rt As Tube = ri.OutItems(0)
                                If rt.RenewalLiquidPipe IsNot Nothing Then
                                    If rt.RenewalLiquidPipe = "6.35" Then
                                        ret += ri.GetBetweenRiserHeight
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' After the heights are added, the walk climbs from this riser's first input,
                    ' but only when the paired riser also has inputs.
                    If ri.InItems.Count > 0 Then
                        Dim rs As Riser = ri.ConnectedRiser
                        If rs.InItems.Count > 0 Then
                            If rs.InItems.Count > 0 Then
                                ret += GetConnectedLiquidTube6point35Length(ri.InItems(0))
                            End If
                        End If
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.立上り立下がり
                    ui = obj

                    ' With a reducer the two halves are counted apart: DownStreamLength is added
                    ' if the output tube is 6.35, and UpStreamLength if the input tube is. Without
                    ' a reducer the whole rise depends on the output tube alone and is taken as
                    ' the absolute UpDownHeight, so a drop of -2.5 adds 2.5.
                    If ui.HasReducer Then
                        If ui.OutItems.Count > 0 Then
                            If TypeOf (ui.OutItems(0)) Is Tube Then
                                Dim rt As Tube = ui.OutItems(0)
                                If rt.RenewalLiquidPipe IsNot Nothing Then
                                    If rt.RenewalLiquidPipe = "6.35" Then
                                        ret += ui.DownStreamLength
                                    End If
                                End If
                            End If
                        End If
                        If ui.InItems.Count > 0 Then
                            If TypeOf (ui.InItems(0)) Is Tube Then
                                Dim rt As Tube = ui.InItems(0)
                                If rt.RenewalLiquidPipe IsNot Nothing Then
                                    If rt.RenewalLiquidPipe = "6.35" Then
                                        ret += ui.UpStreamLength
                                    End If
                                End If
                            End If
                        End If

                    Else
                        If ui.OutItems.Count > 0 Then
                            If TypeOf (ui.OutItems(0)) Is Tube Then
                                Dim rt As Tube = ui.OutItems(0)
                                If rt.RenewalLiquidPipe IsNot Nothing Then
                                    If rt.RenewalLiquidPipe = "6.35" Then
                                        ret += Math.Abs(ui.UpDownHeight)
                                    End If
                                End If
                            End If
                        End If
                    End If

                    If ui.InItems.Count > 0 Then
                        ret += GetConnectedLiquidTube6point35Length(ui.InItems(0))
                    End If
            End Select

            ' Because every recursion level rounds, upstream subtotals are already rounded when
            ' they are added. With _tubingLengthDigits of 1, a subtotal of 2.25 becomes 2.3, not
            ' 2.2.
            Return Math.Round(ret, _tubingLengthDigits, MidpointRounding.AwayFromZero)
        End Function

        ''' <summary>
        ''' 上流露出部の一番目の分岐管を取得
        ''' </summary>
        Public Function GetFirstBranch() As Branch
            ' Finds the branch directly below the main tube of _tubingSystem. It returns Nothing
            ' when there is no main tube, when the main tube has no outputs, or when its first
            ' output leads elsewhere. Only two layouts are recognised: main tube → branch, and
            ' main tube → reducer → tube → branch.
            Dim br As Branch = Nothing
            If Me._tubingSystem.MainTube IsNot Nothing Then
                If 0 < Me._tubingSystem.MainTube.OutItems.Count Then
                    Select Case PpgGlobalModule.GetObjectType(Me._tubingSystem.MainTube.OutItems(0))
                        Case PpgGlobalModule.ObjectTypeKeys.分岐菅
                            br = Me._tubingSystem.MainTube.OutItems(0)

                        Case PpgGlobalModule.ObjectTypeKeys.レデューサー
                            Dim rd As Reducer = Me._tubingSystem.MainTube.OutItems(0)
                            If rd.OutItems.Count > 0 Then
                                ' Each later hop checks the runtime type with TypeOf before
                                ' casting, so any other part in the chain yields Nothing instead
                                ' of an invalid cast.
                                If TypeOf (rd.OutItems(0)) Is Tube Then
                                    Dim tb As Tube = rd.OutItems(0)
                                    If tb.OutItems.Count > 0 Then
                                        If TypeOf (tb.OutItems(0)) Is Branch Then
                                            br = DirectCast(tb.OutItems(0), Branch)
                                        End If
                                    End If
                                End If
                            End If
                        Case Else
                    End Select
                End If
            End If

            Return br
        End Function
#End Region

    End Class

End Namespace
