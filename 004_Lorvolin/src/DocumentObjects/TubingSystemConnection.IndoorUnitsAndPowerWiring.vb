' Walks the connection graph of a tubing system in two separate networks: refrigerant items linked
' through OutItems and InItems, and power-supply items linked through PWInItems and PWOutItems.
' The refrigerant walks collect indoor units below a start object and trace tubes up or down
' across risers and up-down items to find safety shutoff valve kits.
' RefreshPowerSupplyWiringConnection clears every power link and rebuilds it from each power
' switch by matching wire end coordinates and unit rectangles. The power queries (outdoor units,
' main indoor unit, summed current) read those rebuilt links, so they should run after a refresh.
Option Strict Off
Option Explicit On

Imports System.Math
Imports Belnedex.DrawingObjects
Imports Belnedex.CadRuntime
Imports Belnedex
Imports Belnedex.CadDrawing

Namespace DocumentObjects
    Partial Public Class TubingSystemConnection

#Region "室内機"
        ''' <summary>
        ''' 全ての室内機を取得する
        ''' </summary>
        ''' <param name="startObj">スタートオブジェクト</param>
        ''' <param name="list">室内機リスト</param>
        ''' <param name="overReducer">レデューサーを越えるかどうか</param>
        ''' <param name="onefloorOnly">1部屋分を取得するかどうか</param>
        Public Function EnumBottomConnectedIndoorUnits(ByVal startObj As Object _
                                                       , ByVal list As List(Of IndoorUnit) _
                                                       , Optional ByVal overReducer As Boolean = False _
                                                       , Optional ByVal onefloorOnly As Boolean = False) As IndoorUnit

            ' Depth-first walk downstream that appends each indoor unit it reaches to list; the
            ' Function result is always Nothing, so callers read list instead. A branch follows
            ' every outgoing item, while valves, tubes, reducers and kits follow only their first.
            ' Any type without a case, and any item with no outgoing item, ends that path.
            Select Case PpgGlobalModule.GetObjectType(startObj)
                Case PpgGlobalModule.ObjectTypeKeys.室内機
                    Dim im As IndoorUnit = CType(startObj, IndoorUnit)
                    list.Add(im)

                Case PpgGlobalModule.ObjectTypeKeys.分岐菅
                    Dim bc As Branch = CType(startObj, Branch)
                    For i As Integer = 0 To bc.OutItems.Count - 1
                        EnumBottomConnectedIndoorUnits(bc.OutItems.Item(i), list, overReducer, onefloorOnly)
                    Next
                Case PpgGlobalModule.ObjectTypeKeys.電磁弁
                    Dim sn As SolenoidValve = CType(startObj, SolenoidValve)
                    If sn.OutItems.Count > 0 Then
                        EnumBottomConnectedIndoorUnits(sn.OutItems.Item(0), list, overReducer, onefloorOnly)
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.配管
                    Dim pp As Tube = CType(startObj, Tube)
                    If pp.OutItems.Count > 0 Then
                        EnumBottomConnectedIndoorUnits(pp.OutItems.Item(0), list, overReducer, onefloorOnly)
                    End If

                ' A reducer ends the walk unless overReducer is True, so by default only units up
                ' to the first reducer are gathered.
                Case PpgGlobalModule.ObjectTypeKeys.レデューサー
                    If overReducer = False Then
                        Exit Function

                    Else
                        Dim redc As Reducer = CType(startObj, Reducer)
                        If redc.OutItems.Count > 0 Then
                            EnumBottomConnectedIndoorUnits(redc.OutItems.Item(0), list, overReducer, onefloorOnly)
                        End If
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.安全しゃ断弁キット
                    Dim ssv As SafetyShutoffValveKit = CType(startObj, SafetyShutoffValveKit)
                    If ssv.OutItems.Count > 0 Then
                        EnumBottomConnectedIndoorUnits(ssv.OutItems.Item(0), list, overReducer, onefloorOnly)
                    End If

                ' A riser is only crossed when onefloorOnly is False and it has an incoming item;
                ' the walk then resumes at the first outgoing item of the paired riser from
                ' ConnectedRiser, not of this riser.
                Case PpgGlobalModule.ObjectTypeKeys.ライザー
                    Dim rs As Riser = CType(startObj, Riser)
                    If onefloorOnly = False AndAlso rs.InItems.Count > 0 Then
                        Dim ri As Riser = rs.ConnectedRiser 'ベンドライザーの接続先の先端取得
                        If ri IsNot Nothing AndAlso ri.OutItems.Count > 0 Then
                            EnumBottomConnectedIndoorUnits(ri.OutItems.Item(0), list, overReducer, onefloorOnly)
                        End If
                    End If

                Case PpgGlobalModule.ObjectTypeKeys.立上り立下がり
                    'UGoneはそのままでよい
                    Dim ud As UpDown = CType(startObj, UpDown)
                    'タンク等の陸上機で立ち上り無しの可能性もある
                    If ud.OutItems.Count > 0 Then EnumBottomConnectedIndoorUnits(ud.OutItems.Item(0), list, overReducer, onefloorOnly)

            End Select
            ' Always Nothing; the collected units are in list.
            Return Nothing
        End Function

#End Region

#Region "安全しゃ断弁キットの配置状況把握"

        ''' <summary>
        ''' スプリットユニットによる最終段のSSVかどうか判断する
        ''' </summary>
        ''' <param name="tb">チェック対象のチューブ</param>
        Public Function CheckSSVSplitDownStream(tb As Tube) As Boolean
            ' Looks upstream through InItems(0) only. Up-down items and paired risers are passed
            ' only when the next upstream item is a Tube; otherwise b keeps its default False.
            Dim b As Boolean
            ' A tube with no upstream item cannot sit below a kit, so the answer is False.
            If tb.InItems.Count = 0 Then
                b = False
            Else
                Select Case PpgGlobalModule.GetObjectType(tb.InItems(0))
                    Case PpgGlobalModule.ObjectTypeKeys.立上り立下がり
                        Dim u As UpDown = tb.InItems(0)
                        If u.InItems.Count > 0 AndAlso TypeOf u.InItems(0) Is Tube Then
                            b = CheckSSVSplitDownStream(u.InItems(0))
                        End If
                    Case PpgGlobalModule.ObjectTypeKeys.ライザー
                        Dim r As Riser = tb.InItems(0)
                        If Not r.ConnectedRiser Is Nothing AndAlso _
                                r.ConnectedRiser.InItems.Count > 0 AndAlso _
                                TypeOf r.ConnectedRiser.InItems(0) Is Tube Then
                            ' For a riser the search jumps to the paired riser's upstream tube, so
                            ' a tube on another floor is checked as if it were adjacent.
                            b = CheckSSVSplitDownStream(r.ConnectedRiser.InItems(0))
                        End If
                    ' True only when the first upstream item other than risers and up-down items
                    ' is a safety shutoff valve kit itself.
                    Case PpgGlobalModule.ObjectTypeKeys.安全しゃ断弁キット
                        b = True
                    Case Else
                        b = False
                End Select
            End If
            Return b
        End Function

        ''' <summary>
        ''' SSV下流のチューブを返す。また、指定されたチューブとチューブの間にSSVが存在するか確認する
        ''' </summary>
        Public Function GetSSVTubes(tb As Tube, ByRef tubes As List(Of Tube), Optional returnValue As Boolean = False) As Boolean
            ' Walks downstream through OutItems(0). returnValue becomes True on passing a kit and
            ' is passed down, so each tube after the kit is added to tubes. Tubes reached through
            ' risers or up-down items before any kit are added only when the caller passes True. A
            ' tube with no outgoing item returns False whatever returnValue holds.
            If tb.OutItems.Count = 0 Then
                GetSSVTubes = False
            Else
                ' Example: tb -> up-down -> tubeA -> kit -> tubeB -> indoor unit, called with
                ' False. tubeA is not added, the kit sets True and adds tubeB, and tubeB's next
                ' item falls to Case Else, so True is returned with tubes = {tubeB}. If tubeB had
                ' no outgoing item, tubeB would still be added but False would be returned.
                Select Case PpgGlobalModule.GetObjectType(tb.OutItems(0))
                    Case PpgGlobalModule.ObjectTypeKeys.立上り立下がり
                        Dim u As UpDown = tb.OutItems(0)
                        If u.OutItems.Count > 0 AndAlso TypeOf u.OutItems(0) Is Tube Then
                            Dim tb2 As Tube = u.OutItems(0)
                            If returnValue Then tubes.Add(tb2)
                            Return GetSSVTubes(tb2, tubes, returnValue)
                        End If
                    Case PpgGlobalModule.ObjectTypeKeys.ライザー
                        Dim r As Riser = tb.OutItems(0)
                        If Not r.ConnectedRiser Is Nothing AndAlso _
                                r.ConnectedRiser.OutItems.Count > 0 AndAlso _
                                TypeOf r.ConnectedRiser.OutItems(0) Is Tube Then
                            Dim tb2 As Tube = r.ConnectedRiser.OutItems(0)
                            If returnValue Then tubes.Add(tb2)
                            Return GetSSVTubes(tb2, tubes, returnValue)
                        End If
                    Case PpgGlobalModule.ObjectTypeKeys.安全しゃ断弁キット
                        Dim ssv As SafetyShutoffValveKit = tb.OutItems(0)
                        ' From here on every tube reached is collected, because True is handed to
                        ' each recursive call.
                        returnValue = True
                        If ssv.OutItems.Count > 0 AndAlso TypeOf ssv.OutItems(0) Is Tube Then
                            Dim tb2 As Tube = ssv.OutItems(0)
                            tubes.Add(tb2)
                            Return GetSSVTubes(tb2, tubes, returnValue)
                        End If
                    Case Else
                End Select
                ' Reached when the walk stops at an item with no case, or when a riser or up-down
                ' item does not lead on to a tube.
                GetSSVTubes = returnValue
            End If
        End Function
#End Region

#Region "室外機"

        ''' <summary>
        ''' 電源配線から室外機へ結線する
        ''' </summary>
        ''' <param name="item">開始オブジェクト</param>
        ''' <param name="ouList">検索結果を返す室外機コレクション</param>
        Public Sub GetPoweryWireConnectedOutdoorUnits(ByVal item As Object, ByRef ouList As List(Of OutdoorUnit))

            ' Follows every power output of wires and switches, so all branches of a wiring tree
            ' are searched. An indoor unit or any other type has no case and ends that path.
            Select Case PpgGlobalModule.GetObjectType(item)
                Case PpgGlobalModule.ObjectTypeKeys.電源配線
                    Dim pw As PowerWire = CType(item, PowerWire)
                    For Each obj As Object In pw.PWOutItems
                        GetPoweryWireConnectedOutdoorUnits(obj, ouList)
                    Next
                Case PpgGlobalModule.ObjectTypeKeys.電源開閉器
                    Dim ps As PowerSwitch = CType(item, PowerSwitch)
                    For Each obj As Object In ps.PWOutItems
                        GetPoweryWireConnectedOutdoorUnits(obj, ouList)
                    Next
                Case PpgGlobalModule.ObjectTypeKeys.室外機
                    Dim ou As OutdoorUnit = CType(item, OutdoorUnit)
                    ' Different branches can reach the same outdoor unit, so the Contains check
                    ' keeps each unit in ouList once.
                    If Not ouList.Contains(ou) Then
                        ouList.Add(ou)
                    End If
            End Select
        End Sub
#End Region

#Region "電源関連"

        ''' <summary>
        ''' リンク情報に格納されている、電源関連の接続情報をクリアする
        ''' </summary>
        Public Sub RefreshPowerSupplyWiringConnection()
            ' Clears the links of all four kinds of power object first, so the rebuild below
            ' starts from an empty graph. Otherwise links from a previous run would be added
            ' twice.
            For Each pw As PowerWire In _tubingSystem.PowerWires
                pw.PWInItems.Clear()
                pw.PWOutItems.Clear()
            Next
            For Each sn As PowerSwitch In _tubingSystem.PowerSwitches
                sn.PWInItems.Clear()
                sn.PWOutItems.Clear()
            Next
            For Each ou As OutdoorUnit In _tubingSystem.OutdoorUnits
                ou.PWInItems.Clear()
                ou.PWOutItems.Clear()
            Next
            For Each im As IndoorUnit In _tubingSystem.IndoorUnits
                im.PWInItems.Clear()
                im.PWOutItems.Clear()
            Next

            'スイッチからの結線を開始する
            Dim searchedObjectList As New List(Of Integer)
            For Each sw As PowerSwitch In _tubingSystem.PowerSwitches
                searchedObjectList.Add(sw.Shape.Key)
                SetPowerSupplyWiringConnection(sw, sw.Shape.Pin, searchedObjectList)
            Next

        End Sub

        ''' <summary>
        ''' リンク情報に格納されている、電源関連の接続情報を設定する
        ''' </summary>
        ''' <param name="inObj">設定対象のオブジェクト</param>
        ''' <param name="pt">接続元のオブジェクト座標（第1引数が室内機ならば無関係）</param>
        Public Sub SetPowerSupplyWiringConnection(ByVal inObj As Object, ByVal pt As SdoPoint, ByVal searchedObjectList As List(Of Integer))

            ' Links inObj to whichever unvisited wire or unit touches it and recurses from the far
            ' end, keying visits by Shape.Key. Wires are matched by exact coordinates; units are
            ' matched by a wire end lying inside the unit's rectangle. Each new link is added both
            ' ways (PWOutItems of the source, PWInItems of the target).
            Dim connectedFlag As Boolean = False
            Select Case PpgGlobalModule.GetObjectType(inObj)
                Case PpgGlobalModule.ObjectTypeKeys.電源開閉器
                    Dim sn As PowerSwitch = CType(inObj, PowerSwitch)   '接続元

                    '電源配線との接続情報を設定する
                    For Each pw As PowerWire In _tubingSystem.PowerWires
                        If searchedObjectList.Contains(pw.Shape.Key) = False Then   '探索済でなければ
                            Dim vertexIndex As Integer = -1
                            ' The end that touches pt is the near end; the walk continues from the
                            ' opposite end. Example: a wire with 4 vertices whose vertex 3 equals
                            ' pt gets vertexIndex 0, so the next search starts from vertex 0.
                            If pt.Identical(pw.Shape.Vertexes.Item(0)) = True Then    '同一座標
                                vertexIndex = pw.Shape.Vertexes.Count - 1
                            ElseIf pt.Identical(pw.Shape.Vertexes.Item(pw.Shape.Vertexes.Count - 1)) = True Then    '同一座標
                                vertexIndex = 0
                            End If
                            If vertexIndex <> -1 Then
                                pw.PWInItems.Add(sn)
                                sn.PWOutItems.Add(pw)

                                searchedObjectList.Add(pw.Shape.Key)
                                SetPowerSupplyWiringConnection(pw, pw.Shape.Vertexes.Item(vertexIndex), searchedObjectList)
                                connectedFlag = True
                                Exit Sub
                            End If
                        End If
                    Next

                Case PpgGlobalModule.ObjectTypeKeys.電源配線
                    Dim pwc As PowerWire = CType(inObj, PowerWire)  '接続元

                    ' Unlike the switch and unit cases, there is no exit here, so one wire end can
                    ' fan out to several wires, each followed in turn.
                    For Each pw As PowerWire In _tubingSystem.PowerWires    '電源配線同士の接続
                        If searchedObjectList.Contains(pw.Shape.Key) = False Then    '探索済でなければ
                            Dim vertexINdex As Integer = -1
                            If pt.Identical(pw.Shape.Vertexes.Item(0)) = True Then    '同一座標
                                vertexINdex = pw.Shape.Vertexes.Count - 1
                            ElseIf pt.Identical(pw.Shape.Vertexes.Item(pw.Shape.Vertexes.Count - 1)) = True Then    '同一座標
                                vertexINdex = 0
                            End If
                            If vertexINdex <> -1 Then
                                pw.PWInItems.Add(pwc)
                                pwc.PWOutItems.Add(pw)
                                searchedObjectList.Add(pw.Shape.Key)

                                ' The recursion runs before the three-phase check, so pwc's
                                ' downstream links are already built when
                                ' GetPoweryWireConnectedOutdoorUnits walks them.
                                SetPowerSupplyWiringConnection(pw, pw.Shape.Vertexes.Item(vertexINdex), searchedObjectList)

                                '三相接続している室外機があれば三相に変更
                                Dim isIn3Phase As Boolean = False
                                ' Only when IsBuildingMulti holds for the system's outdoor unit
                                ' division, any outdoor unit reachable below pwc makes pwc
                                ' three-phase. Otherwise its type is left as it was.
                                If IsBuildingMulti(_tubingSystem.OutdoorUnitDivision) Then
                                    Dim ouList As New List(Of OutdoorUnit)
                                    _tubingSystem.Connection.GetPoweryWireConnectedOutdoorUnits(pwc, ouList)
                                    If ouList.Count > 0 Then isIn3Phase = True
                                End If
                                If isIn3Phase Then pwc.Type = PowerWireTypeKeys.三相

                                connectedFlag = True
                            End If
                        End If
                    Next

                    ' Reached only when no wire continued from pt. The unit searches below test
                    ' both ends of pwc against each unit's rectangle, not pt.
                    If connectedFlag = False Then    '電源配線との接続がなく、室内機と接続している場合
                        For Each im As IndoorUnit In _tubingSystem.IndoorUnits
                            If searchedObjectList.Contains(im.Shape.Key) = False Then    '探索済でなければ
                                Dim vertexIndex As Integer = -1
                                If Belnedex.DrawingObjects.SdoTools.PointInRect(im.Shape.RectRegion, pwc.Shape.Vertexes.Item(0)) = True Then    '矩形内
                                    vertexIndex = pwc.Shape.Vertexes.Count - 1
                                ElseIf Belnedex.DrawingObjects.SdoTools.PointInRect(im.Shape.RectRegion, pwc.Shape.Vertexes.Item(pwc.Shape.Vertexes.Count - 1)) = True Then    '矩形内
                                    vertexIndex = 0
                                End If
                                If vertexIndex <> -1 Then
                                    im.PWInItems.Add(pwc)
                                    pwc.PWOutItems.Add(im)
                                    ' With the three-wire system setting every wire to an indoor
                                    ' unit is three-phase; otherwise the unit's own power supply
                                    ' key picks three-phase or single-phase.
                                    If _tubingSystem.PowerSupplyWiringType = PowerSupplyWiringTypeKeys.電源配線3線式 Then
                                        pwc.Type = PowerWireTypeKeys.三相
                                    Else
                                        pwc.Type = If(im.Master.PowerSupplyKey = PowerWireTypeKeys.三相, PowerWireTypeKeys.三相, PowerWireTypeKeys.単相)
                                    End If
                                    searchedObjectList.Add(im.Shape.Key)
                                    SetPowerSupplyWiringConnection(im, im.Shape.Pin, searchedObjectList)
                                    ' Only the first matching indoor unit is linked. connectedFlag
                                    ' stays False, so the outdoor-unit search below also runs
                                    ' after an indoor match.
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    If connectedFlag = False Then    '電源配線との接続がなく、室外機と接続している場合
                        For Each ou As OutdoorUnit In _tubingSystem.OutdoorUnits
                            If searchedObjectList.Contains(ou.Shape.Key) = False Then    '探索済でなければ
                                Dim vertexIndex As Integer = -1
                                If Belnedex.DrawingObjects.SdoTools.PointInRect(ou.Shape.RectRegion, pwc.Shape.Vertexes.Item(0)) = True Then    '矩形内
                                    vertexIndex = pwc.Shape.Vertexes.Count - 1
                                ElseIf Belnedex.DrawingObjects.SdoTools.PointInRect(ou.Shape.RectRegion, pwc.Shape.Vertexes.Item(pwc.Shape.Vertexes.Count - 1)) = True Then    '矩形内
                                    vertexIndex = 0
                                End If
                                If vertexIndex <> -1 Then
                                    ou.PWInItems.Add(pwc)
                                    pwc.PWOutItems.Add(ou)
                                    ' A wire into an outdoor unit takes its phase from that unit's
                                    ' power supply key, without regard to the system wiring type.
                                    pwc.Type = If(ou.Master.PowerSupplyKey = PowerWireTypeKeys.三相, PowerWireTypeKeys.三相, PowerWireTypeKeys.単相)
                                    searchedObjectList.Add(ou.Shape.Key)
                                    SetPowerSupplyWiringConnection(ou, ou.Shape.Pin, searchedObjectList)
                                    Exit Sub
                                End If
                            End If
                        Next
                    End If

                ' From an outdoor unit the walk continues along one unvisited wire with an end
                ' inside the unit's rectangle. The rectangle is used here and not pt.
                Case PpgGlobalModule.ObjectTypeKeys.室外機
                    Dim ou As OutdoorUnit = CType(inObj, OutdoorUnit)   '接続元
                    For Each pw As PowerWire In _tubingSystem.PowerWires
                        If searchedObjectList.Contains(pw.Shape.Key) = False Then   '探索済でなければ
                            Dim vertexIndex As Integer = -1
                            If Belnedex.DrawingObjects.SdoTools.PointInRect(ou.Shape.RectRegion, pw.Shape.Vertexes.Item(0)) = True Then    '矩形内
                                vertexIndex = pw.Shape.Vertexes.Count - 1
                            ElseIf Belnedex.DrawingObjects.SdoTools.PointInRect(ou.Shape.RectRegion, pw.Shape.Vertexes.Item(pw.Shape.Vertexes.Count - 1)) = True Then    '矩形内
                                vertexIndex = 0
                            End If
                            If vertexIndex <> -1 Then
                                ou.PWOutItems.Add(pw)
                                pw.PWInItems.Add(ou)
                                ' Setting the phase here and then recursing means a deeper call on
                                ' this same wire can change its type again, for example to
                                ' three-phase.
                                pw.Type = If(ou.Master.PowerSupplyKey = PowerWireTypeKeys.三相, PowerWireTypeKeys.三相, PowerWireTypeKeys.単相)
                                searchedObjectList.Add(pw.Shape.Key)
                                SetPowerSupplyWiringConnection(pw, pw.Shape.Vertexes.Item(vertexIndex), searchedObjectList)
                                connectedFlag = True
                                Exit Sub
                            End If
                        End If
                    Next

                ' Same rule as the outdoor-unit case, but the phase follows the three-wire setting
                ' first and the unit's key second, as for wires ending at indoor units above.
                Case PpgGlobalModule.ObjectTypeKeys.室内機
                    Dim im As IndoorUnit = CType(inObj, IndoorUnit) 'ベース
                    For Each pw As PowerWire In _tubingSystem.PowerWires
                        If searchedObjectList.Contains(pw.Shape.Key) = False Then   '探索済でなければ
                            Dim vertexIndex As Integer = -1
                            If Belnedex.DrawingObjects.SdoTools.PointInRect(im.Shape.RectRegion, pw.Shape.Vertexes.Item(0)) = True Then    '矩形内
                                vertexIndex = pw.Shape.Vertexes.Count - 1
                            ElseIf Belnedex.DrawingObjects.SdoTools.PointInRect(im.Shape.RectRegion, pw.Shape.Vertexes.Item(pw.Shape.Vertexes.Count - 1)) = True Then    '矩形内
                                vertexIndex = 0
                            End If
                            If vertexIndex <> -1 Then
                                im.PWOutItems.Add(pw)
                                pw.PWInItems.Add(im)
                                If _tubingSystem.PowerSupplyWiringType = PowerSupplyWiringTypeKeys.電源配線3線式 Then
                                    pw.Type = PowerWireTypeKeys.三相
                                Else
                                    pw.Type = If(im.Master.PowerSupplyKey = PowerWireTypeKeys.三相, PowerWireTypeKeys.三相, PowerWireTypeKeys.単相)
                                End If
                                searchedObjectList.Add(pw.Shape.Key)
                                SetPowerSupplyWiringConnection(pw, pw.Shape.Vertexes.Item(vertexIndex), searchedObjectList)
                                connectedFlag = True
                                Exit Sub
                            End If
                        End If
                    Next
            End Select
        End Sub

#End Region

#Region "取得"

        ''' <summary>
        ''' 直結の電源配線がある場合、主電源配線を介して室外機を返す
        ''' </summary>
        ''' <param name="ps">電源開閉器オブジェクト</param>
        ''' <returns>室外機</returns>
        Public Function GetPowerSupplyWiringBottomConnectedOutdoorUnit(ByVal ps As PowerSwitch) As OutdoorUnit
            ' Follows only the first power output at every step. The walk ends on reaching an
            ' outdoor unit, a wire with no output, or any non-wire item.
            If ps.PWOutItems.Count > 0 Then
                Dim bottom As Object = ps.PWOutItems.Item(0)
                ' Any object other than a wire or outdoor unit sets bottom to Nothing, which ends
                ' the loop so it cannot spin on an unknown type.
                Do Until TypeOf bottom Is OutdoorUnit
                    If TypeOf bottom Is PowerWire Then
                        Dim pw As PowerWire = CType(bottom, PowerWire)
                        If pw.PWOutItems.Count > 0 Then
                            bottom = pw.PWOutItems.Item(0)
                        Else
                            bottom = Nothing
                        End If
                    Else
                        bottom = Nothing
                    End If
                    If bottom Is Nothing Then
                        Exit Do
                    End If
                Loop

                '開閉器にぶつかった場合、基本は最も密度の高い系統に接続する
                If TypeOf bottom Is OutdoorUnit Then
                    Return CType(bottom, OutdoorUnit)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' スイッチ接続の室内機のうち、最もシステム階級の大きい台数最大室内機を返す
        ''' </summary>
        ''' <param name="ps">電源開閉器オブジェクト</param>
        Public Function GetSwitchConnectedMainIndoorUnit(ByVal ps As PowerSwitch) As IndoorUnit
            ' Keeps the unit with the highest rank from _tubingSystem.Ranks, breaking ties by
            ' larger UnitSize. Units whose category key is not in Ranks are skipped. Because
            ' rankID starts at 0, a rank-0 unit is chosen only if its UnitSize exceeds 0. On a
            ' full tie the earlier unit in the list is kept.
            Dim rankID As Integer = 0
            Dim codeName As IndoorUnit = Nothing
            Dim unitSize As Integer = 0
            Dim list As New List(Of IndoorUnit)
            EnumSwitchConnectedIndoorUnits(ps, list)
            ' Example: A rank 2 size 5, B rank 2 size 8, C rank 1 size 10. A is taken, B replaces
            ' it on size, and C is ignored for its lower rank, so B is returned.
            For Each im As IndoorUnit In list
                If _tubingSystem.Ranks.ContainsKey(im.MasterDivision.CategoryKey) Then
                    Dim rk As Integer = _tubingSystem.Ranks(im.MasterDivision.CategoryKey)
                    If rk > rankID Then
                        rankID = rk
                        unitSize = im.Master.UnitSize
                        codeName = im
                    ElseIf rk = rankID Then
                        If im.Master.UnitSize > unitSize Then
                            unitSize = im.Master.UnitSize
                            codeName = im
                        End If
                    End If
                End If
            Next
            ' Nothing when no connected unit has a ranked category.
            Return codeName
        End Function

        ''' <summary>
        ''' 指定の開閉器に接続している室内機をすべて返す
        ''' </summary>
        ''' <param name="startObj">スタートオブジェクト</param>
        ''' <param name="list">室内機リスト</param>
        Private Function EnumSwitchConnectedIndoorUnits(ByVal startObj As Object, ByVal list As List(Of IndoorUnit)) As IndoorUnit

            ' Wires and switches follow all power outputs; indoor and outdoor units follow only
            ' their first, since units are chained one after another. Indoor units are added as
            ' they are met, in walk order.
            Select Case PpgGlobalModule.GetObjectType(startObj)
                Case PpgGlobalModule.ObjectTypeKeys.室外機
                    Dim ou As OutdoorUnit = CType(startObj, OutdoorUnit)
                    If ou.PWOutItems.Count > 0 Then
                        EnumSwitchConnectedIndoorUnits(ou.PWOutItems(0), list)
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.室内機
                    Dim im As IndoorUnit = CType(startObj, IndoorUnit)
                    list.Add(im)
                    If im.PWOutItems.Count > 0 Then
                        EnumSwitchConnectedIndoorUnits(im.PWOutItems(0), list)
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.電源配線
                    Dim pw As PowerWire = CType(startObj, PowerWire)
                    For i As Integer = 0 To pw.PWOutItems.Count - 1
                        EnumSwitchConnectedIndoorUnits(pw.PWOutItems(i), list)
                    Next
                Case PpgGlobalModule.ObjectTypeKeys.電源開閉器
                    Dim ps As PowerSwitch = CType(startObj, PowerSwitch)
                    For i As Integer = 0 To ps.PWOutItems.Count - 1
                        EnumSwitchConnectedIndoorUnits(ps.PWOutItems(i), list)
                    Next
                ' An ice thermal storage unit has an empty case, so the walk stops there and
                ' nothing below it is listed.
                Case PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット
            End Select
            ' Always Nothing; results are in list.
            Return Nothing
        End Function

        ''' <summary>
        '''  指定のオブジェクトにぶら下がっている室内機の定格電流を返す
        ''' </summary>
        Public Function GetBottomConnectedTotalElectricCurrent(ByVal startObj As Object) As Double

            ' Sums current over the same walk shape as EnumSwitchConnectedIndoorUnits. Wires and
            ' switches add nothing themselves; units add their rating and then continue along
            ' their first power output.
            Dim ele As Double = 0
            Select Case PpgGlobalModule.GetObjectType(startObj)
                Case PpgGlobalModule.ObjectTypeKeys.室外機
                    Dim ou As OutdoorUnit = CType(startObj, OutdoorUnit)
                    ele += ou.Master.MaxElectricCurrent
                    If ou.PWOutItems.Count > 0 Then
                        ele += GetBottomConnectedTotalElectricCurrent(ou.PWOutItems(0))
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.室内機
                    Dim im As IndoorUnit = CType(startObj, IndoorUnit)
                    ' The indoor rating is picked by the active document's cycle: the 50Hz value
                    ' for Hz50, the 60Hz value otherwise.
                    ele += If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, im.Master.MaxElectricCurrent50Hz, im.Master.MaxElectricCurrent60Hz)

                    '国内の場合はSSVの電流電力を加える
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso Not im.TargetSSV Is Nothing Then
                        ' Example: in 国内 mode, a unit rated 0.5 with a target kit whose
                        ' Master.Count is 2 contributes 0.5 + 0.12 × 2 = 0.74. Outside 国内 mode, or
                        ' with no target kit, it contributes only 0.5.
                        ele += 0.12 * im.TargetSSV.Master.Count
                    End If

                    If im.PWOutItems.Count > 0 Then
                        ele += GetBottomConnectedTotalElectricCurrent(im.PWOutItems(0))
                    End If
                Case PpgGlobalModule.ObjectTypeKeys.電源配線
                    Dim pw As PowerWire = CType(startObj, PowerWire)
                    For i As Integer = 0 To pw.PWOutItems.Count - 1
                        ele += GetBottomConnectedTotalElectricCurrent(pw.PWOutItems(i))
                    Next
                Case PpgGlobalModule.ObjectTypeKeys.電源開閉器
                    Dim ps As PowerSwitch = CType(startObj, PowerSwitch)
                    For i As Integer = 0 To ps.PWOutItems.Count - 1
                        ele += GetBottomConnectedTotalElectricCurrent(ps.PWOutItems(i))
                    Next
                ' An ice thermal storage unit adds nothing and ends its branch, like any type
                ' without a case.
                Case PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット
            End Select
            Return ele
        End Function

        ''' <summary>
        ''' チューブが室外機に接続しているかを判定
        ''' </summary>
        Public Function IsOutdoorUnitConnectTube(tb As Tube) As Boolean
            Dim res As Boolean = False
            ' False for a null tube, for the main tube itself, when there is no main tube, or when
            ' the system has one outdoor unit or fewer. Only then is the tube's upstream object
            ' type checked.
            If tb IsNot Nothing AndAlso _tubingSystem.MainTube IsNot Nothing _
               AndAlso tb IsNot _tubingSystem.MainTube AndAlso _tubingSystem.OutdoorUnits.Count > 1 Then
                If _tubingSystem.Connection.GetTubeConnectObject(tb, InOutKeys.上流) = PpgGlobalModule.ObjectTypeKeys.室外機 Then
                    res = True
                End If
            End If
            Return res
        End Function

#End Region

    End Class

End Namespace
