' Measures refrigerant tube runs by walking a graph of devices, where each device lists its
' upstream neighbours in InItems and its downstream neighbours in OutItems. Each walker picks a
' case with GetObjectType, recurses into the next device and adds tube lengths plus riser and
' up/down heights. GetTubeInsideConnectedObjectType looks past valves, reducers, risers and
' similar fittings to find the device that really feeds a tube. GetTopConnectedTubeLength walks
' upstream to a target type and keeps the longest leg where branches merge;
' GetBottomConnectedTubeLength adds up everything downstream. GetOutdoorUnitFromFirstBranchMax
' walks downstream only through branches that join another outdoor unit's line, using a visited
' list shared by all its recursive calls. Lengths may be scaled by a size-up factor, may get an
' HRBox crossing allowance, and are rounded to _tubingLengthDigits at every recursion level.
Imports Talvato.CalculationObjects.OutdoorUnit
Imports PpgControlsLib
Imports Belnedex.Cad.O19_12.Resources

Namespace DocumentObjects
    Partial Public Class TubingSystemConnection

#Region "フィールド"
#End Region

#Region "返却値を戻す処理"

        ''' <summary>配管の上流側で、弁類・ライザー等を通過した先につながっている機器の機器タイプを返す</summary>
        Public Function GetTubeInsideConnectedObjectType(ByVal tb As Tube, Optional ByRef obj As Object = Nothing, Optional stopHRBoxFlg As Boolean = False) As ObjectTypeKeys
            ' Only the first upstream item is examined. A tube with no upstream item returns None
            ' and leaves obj as the caller passed it.
            If tb.InItems.Count > 0 Then
                ' Each fitting is looked past only when its own first upstream item is a tube.
                ' Otherwise control drops to the end and the fitting itself is reported as the
                ' connected device.
                If TypeOf (tb.InItems(0)) Is SolenoidValve Then
                    Dim sv As SolenoidValve = CType(tb.InItems(0), SolenoidValve)
                    If sv.InItems.Count > 0 AndAlso TypeOf (sv.InItems(0)) Is Tube Then
                        Dim aTube As Tube = CType(sv.InItems(0), Tube)
                        Return GetTubeInsideConnectedObjectType(aTube, obj)
                    End If
                ElseIf TypeOf (tb.InItems(0)) Is SafetyShutoffValveKit Then
                    Dim svk As SafetyShutoffValveKit = CType(tb.InItems(0), SafetyShutoffValveKit)
                    If svk.InItems.Count > 0 AndAlso TypeOf (svk.InItems(0)) Is Tube Then
                        Dim aTube As Tube = CType(svk.InItems(0), Tube)
                        Return GetTubeInsideConnectedObjectType(aTube, obj)
                    End If
                ElseIf TypeOf (tb.InItems(0)) Is HRBox Then
                    ' An HRBox counts as a pass-through only when the root system supports HR
                    ' boxes; otherwise it is reported as the connected device.
                    If Me._tubingSystem.Root.HRBoxSupported Then
                        Dim hr As HRBox = CType(tb.InItems(0), HRBox)
                        ' Setting stopHRBoxFlg makes this call report the HRBox itself instead of
                        ' continuing to the tube above it.
                        If stopHRBoxFlg = False AndAlso hr.InItems.Count > 0 AndAlso TypeOf (hr.InItems(0)) Is Tube Then
                            Dim aTube As Tube = CType(hr.InItems(0), Tube)
                            Return GetTubeInsideConnectedObjectType(aTube, obj)
                        End If
                    End If
                ElseIf TypeOf (tb.InItems(0)) Is Reducer Then
                    Dim rd As Reducer = CType(tb.InItems(0), Reducer)
                    If rd.InItems.Count > 0 AndAlso TypeOf (rd.InItems(0)) Is Tube Then
                        Dim aTube As Tube = CType(rd.InItems(0), Tube)
                        Return GetTubeInsideConnectedObjectType(aTube, obj)
                    End If
                ElseIf TypeOf (tb.InItems(0)) Is Riser Then
                    Dim rs As Riser = CType(tb.InItems(0), Riser)
                    ' A riser is crossed by jumping to its paired riser and continuing from that
                    ' pair's first upstream tube. If there is no pair, or the pair has no upstream
                    ' tube, the riser itself is returned.
                    If rs.InItems.Count > 0 Then
                        Dim rsl As Riser = rs.ConnectedRiser
                        If rsl IsNot Nothing AndAlso rsl.InItems.Count > 0 AndAlso TypeOf (rsl.InItems(0)) Is Tube Then
                            Dim aTube As Tube = CType(rsl.InItems(0), Tube)
                            Return GetTubeInsideConnectedObjectType(aTube, obj)
                        End If
                    End If
                ElseIf TypeOf (tb.InItems(0)) Is UpDown Then
                    Dim ud As UpDown = CType(tb.InItems(0), UpDown)
                    If ud.InItems.Count > 0 AndAlso TypeOf (ud.InItems(0)) Is Tube Then
                        Dim aTube As Tube = CType(ud.InItems(0), Tube)
                        Return GetTubeInsideConnectedObjectType(aTube, obj)
                    End If
                End If
                ' obj is assigned only at the device where the walk stops. For example, if tube A
                ' is fed by a solenoid valve, which is fed by tube B, which is fed by a branch,
                ' obj ends up holding the branch and the branch's type is returned.
                obj = CType(tb.InItems(0), Object)
                Return (GetObjectType(CType(tb.InItems(0), Object)))
            Else
                Return ObjectTypeKeys.None
            End If
        End Function

#End Region

#Region "構成に関わる計算処理。具体的には配管長を計算する"

        ''' <summary>
        ''' 始点にあたる引数 <paramref name="startObj"/> より上流に向かって
        ''' <paramref name="endObjType"/>の機器にあたる機器までの配管長をを辿る。
        ''' </summary>
        ''' <param name="startObj">始点にあたる機器オブジェクト</param>
        ''' <param name="endObjType">終点にあたる機器タイプ</param>
        ''' <param name="validSizeUp">サイズアップ配管考慮の有無</param>
        ''' <returns>見つけることができた配管長</returns>
        Public Function GetTopConnectedTubeLength(ByVal startObj As Object, ByVal endObjType As ObjectTypeKeys, Optional ByVal validSizeUp As Boolean = False) As Double
            Const Method As String = "TubingSystemConnection.GetTopConnectedTubeLength"

            Dim retval As Double

            Dim returnValue As Double = 0
            ' When startObj is already of endObjType, the If body is skipped and the function ends
            ' with no Return, so it yields the Double default of 0. This is what ends the
            ' recursion at the target without counting the target itself.
            If GetObjectType(startObj) <> endObjType Then
                Select Case GetObjectType(startObj)
                    ' Since startObj is an outdoor unit that is not the target, this Return always
                    ' runs. The leg ends with 0 and nothing above the outdoor unit is counted.
                    Case ObjectTypeKeys.室外機
                        If endObjType <> ObjectTypeKeys.室外機 Then
                            Return 0
                        End If

                    Case ObjectTypeKeys.配管
                        Dim currTube As Tube = CType(startObj, Tube)
                        Dim length As Double = currTube.Length
                        ' When size-up is requested and the tube is size-upped, the length is
                        ' multiplied by a factor from the tube's master. The factor is chosen by
                        ' whether the outdoor unit group is PAC_2WAY_MS3 and by
                        ' IsCompulsionSizeUp2. For example, 10.0 with a factor of 1.5 counts as
                        ' 15.0.
                        If validSizeUp And currTube.SizeUpped = True Then
                            length = length * Convert.ToDouble(currTube.Master(Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_2WAY_MS3, currTube.IsCompulsionSizeUp2))
                        End If
                        returnValue += length
                        'サイズアップ配管も上流側検索する
                        If currTube.InItems.Count > 0 Then
                            ' A tube fed by an HRBox adds HRBoxBetweenLength once. This happens
                            ' only when HR boxes are supported, the box master's SetFlag is set,
                            ' and the port this tube uses has a function point above 電磁弁なし.
                            If Me._tubingSystem.Root.HRBoxSupported AndAlso TypeOf (currTube.InItems(0)) Is HRBox Then
                                Dim inHrBox As HRBox = CType(currTube.InItems(0), HRBox)
                                'HRBOX間渡り補正を加算（冷媒流入も）
                                If inHrBox.Master.SetFlag AndAlso inHrBox(currTube) > HRBoxFunctionPointKeys.電磁弁なし Then
                                    returnValue += Me._tubingSystem.HRBoxBetweenLength
                                End If
                            End If
                            ' Only the first upstream item is followed, and the value it returns
                            ' has already been rounded at its own level.
                            returnValue += GetTopConnectedTubeLength(currTube.InItems(0), endObjType, validSizeUp)
                        End If

                    Case ObjectTypeKeys.分岐菅
                        Dim currBranch As Branch = CType(startObj, Branch)
                        ' A branch with several upstream legs is a merge point, and only the
                        ' longest leg is added. For example, legs of 12.3 and 8.0 add 12.3. A leg
                        ' that stops at a non-target outdoor unit comes back as 0 from its own
                        ' level, though tubes between the branch and that unit still count.
                        If currBranch.InItems.Count > 1 Then
                            Dim changeTubeSize As Double = 0
                            For index As Integer = 0 To currBranch.InItems.Count - 1
                                Dim tubeSize As Double = GetTopConnectedTubeLength(currBranch.InItems(index), endObjType, validSizeUp)
                                If tubeSize > changeTubeSize Then
                                    changeTubeSize = tubeSize
                                End If
                            Next
                            returnValue += changeTubeSize
                        ElseIf currBranch.InItems.Count > 0 Then
                            ' A branch with a single upstream item follows it directly; a branch
                            ' with no upstream item adds nothing.
                            returnValue += GetTopConnectedTubeLength(currBranch.InItems(0), endObjType, validSizeUp)
                        End If

                    ' Headers, solenoid valves, safety shutoff kits, reducers, compound valves,
                    ' ice storage units, indoor units and triple branches add no length of their
                    ' own. Each of them continues only through its first upstream item.
                    Case ObjectTypeKeys.ヘッダー
                        Dim currHeader As HeaderJoint = CType(startObj, HeaderJoint)
                        If currHeader.InItems.Count > 0 Then
                            returnValue += GetTopConnectedTubeLength(currHeader.InItems(0), endObjType, validSizeUp)
                        End If

                    Case ObjectTypeKeys.電磁弁
                        Dim currSolenoidValve As SolenoidValve = CType(startObj, SolenoidValve)
                        If currSolenoidValve.InItems.Count > 0 Then
                            returnValue += GetTopConnectedTubeLength(currSolenoidValve.InItems(0), endObjType, validSizeUp)
                        End If

                    Case ObjectTypeKeys.安全しゃ断弁キット
                        Dim currSafetyShutoffValveKit As SafetyShutoffValveKit = CType(startObj, SafetyShutoffValveKit)
                        If currSafetyShutoffValveKit.InItems.Count > 0 Then
                            returnValue += GetTopConnectedTubeLength(currSafetyShutoffValveKit.InItems(0), endObjType, validSizeUp)
                        End If

                    Case ObjectTypeKeys.レデューサー
                        Dim currReducer As Reducer = CType(startObj, Reducer)
                        If currReducer.InItems.Count > 0 Then
                            returnValue += GetTopConnectedTubeLength(currReducer.InItems(0), endObjType, validSizeUp)
                        End If

                    Case ObjectTypeKeys.集合電磁弁
                        Dim currCSV As CompoundSolenoidValve = CType(startObj, CompoundSolenoidValve)
                        If currCSV.InItems.Count > 0 Then
                            returnValue += GetTopConnectedTubeLength(currCSV.InItems(0), endObjType, validSizeUp)
                        End If

                    Case ObjectTypeKeys.HRBox
                        ' Without HR-box support, an HRBox contributes 0 and ends this leg.
                        If Me._tubingSystem.Root.HRBoxSupported Then
                            Dim currHrBox As HRBox = CType(startObj, HRBox)
                            If currHrBox.InItems.Count > 0 Then
                                returnValue += GetTopConnectedTubeLength(currHrBox.InItems(0), endObjType, validSizeUp)
                            End If
                        End If

                    Case ObjectTypeKeys.氷蓄熱ユニット
                        Dim iceUnit As IceThermalStorageUnit = CType(startObj, IceThermalStorageUnit)
                        If iceUnit.InItems.Count > 0 Then
                            returnValue += GetTopConnectedTubeLength(iceUnit.InItems(0), endObjType, validSizeUp)
                        End If

                    Case ObjectTypeKeys.室内機
                        Dim currIndoor As IndoorUnit = CType(startObj, IndoorUnit)
                        If currIndoor.InItems.Count > 0 Then
                            returnValue += GetTopConnectedTubeLength(currIndoor.InItems(0), endObjType, validSizeUp)
                        End If

                    Case ObjectTypeKeys.トリプル
                        Dim currTriple As TripleBranch = CType(startObj, TripleBranch)
                        If currTriple.InItems.Count > 0 Then
                            returnValue += GetTopConnectedTubeLength(currTriple.InItems(0), endObjType, validSizeUp)
                        End If

                    Case ObjectTypeKeys.ライザー
                        ' The height between the riser pair is rounded first, then scaled by the
                        ' size-up factor of this riser's first downstream tube, and only when that
                        ' item is a tube.
                        Dim currRiser As Riser = CType(startObj, Riser)
                        'ライザーの上下方向の距離
                        Dim betweenRiserlength As Double = Math.Round(currRiser.GetBetweenRiserHeight(), Me._tubingLengthDigits, MidpointRounding.AwayFromZero)
                        'サイズアップ管が出ている場合
                        If currRiser.OutItems.Count > 0 AndAlso TypeOf (currRiser.OutItems(0)) Is Tube Then
                            Dim currOutTube As Tube = CType(currRiser.OutItems(0), Tube)
                            If validSizeUp And currOutTube.SizeUpped = True Then
                                betweenRiserlength = betweenRiserlength * Convert.ToDouble(currOutTube.Master(Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_2WAY_MS3, currOutTube.IsCompulsionSizeUp2))
                            End If
                        End If
                        returnValue += betweenRiserlength
                        If currRiser.InItems.Count > 0 Then
                            ' The walk leaves through the paired riser's upstream side, so the
                            ' paired riser is never visited itself. The height between the pair is
                            ' therefore counted only once. If the pair is missing, only this
                            ' riser's height is counted.
                            Dim otherRiser As Riser = currRiser.ConnectedRiser
                            If otherRiser IsNot Nothing AndAlso otherRiser.InItems.Count > 0 Then
                                returnValue += GetTopConnectedTubeLength(otherRiser.InItems(0), endObjType, validSizeUp)
                            End If
                        End If

                    Case ObjectTypeKeys.立上り立下がり
                        Dim currUpDown As UpDown = CType(startObj, UpDown)
                        ' The height is taken as an absolute value, so rises and falls both add
                        ' positive length, and it is rounded before any size-up scaling. For
                        ' example, -2.46 with one digit becomes 2.5.
                        Dim udLength As Double = Convert.ToDouble(Math.Round(Math.Abs(currUpDown.UpDownHeight), Me._tubingLengthDigits, MidpointRounding.AwayFromZero))
                        'サイズアップ管が出ている場合
                        If currUpDown.OutItems.Count > 0 AndAlso TypeOf (currUpDown.OutItems(0)) Is Tube Then
                            Dim currOutTube As Tube = CType(currUpDown.OutItems(0), Tube)
                            If validSizeUp And currOutTube.SizeUpped = True Then
                                udLength = udLength * Convert.ToDouble(currOutTube.Master(Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_2WAY_MS3, currOutTube.IsCompulsionSizeUp2))
                            End If
                        End If
                        returnValue += udLength
                        If currUpDown.InItems.Count > 0 Then
                            returnValue += GetTopConnectedTubeLength(currUpDown.InItems(0), endObjType, validSizeUp)
                        End If

                End Select
                ' Each level rounds its own unrounded length plus subtotals that are already
                ' rounded, so rounding builds up along a chain. With one digit, an upper tube of
                ' 0.06 over a lower tube of 0.06 gives an inner result of 0.1 and an outer result
                ' of 0.16, which rounds to 0.2. The unrounded total, 0.12, would round to 0.1.
                retval = Math.Round(returnValue, Me._tubingLengthDigits, MidpointRounding.AwayFromZero)
                Return retval
            End If

        End Function

        ''' <summary>
        ''' 始点にあたる引数 <paramref name="startObj"/> より下流に向かって、末端にあたる機器までの配管長を辿る
        ''' </summary>
        ''' <param name="startObj">始点機器</param>
        ''' <param name="validSizeUp">サイズアップデータの有無</param>
        ''' <param name="endObj">終点にあたる機器オブジェクト</param>
        ''' <returns>見つけた配管長</returns>
        Public Function GetBottomConnectedTubeLength(ByVal startObj As Object, Optional ByVal validSizeUp As Boolean = False, Optional ByVal endObj As Object = Nothing) As Double

            ' The stop test compares references. With endObj left as Nothing the walk reaches
            ' every leaf; when endObj is reached, it and everything below it add nothing.
            If endObj Is startObj Then
                Return 0
            Else
                Dim returnValue As Double = 0
                Select Case GetObjectType(startObj)
                    ' Unlike the upstream walk, devices with several outputs add every downstream
                    ' leg instead of keeping the longest. The result is the total tube length
                    ' under startObj.
                    Case ObjectTypeKeys.室外機
                        Dim currOutdoor As OutdoorUnit = CType(startObj, OutdoorUnit)
                        If currOutdoor.OutItems.Count > 0 Then
                            returnValue += GetBottomConnectedTubeLength(currOutdoor.OutItems(0), validSizeUp, endObj)
                        End If

                    Case ObjectTypeKeys.配管
                        Dim currTube As Tube = CType(startObj, Tube)
                        Dim length As Double = currTube.Length
                        ' The size-up scaling is the same as in the upstream walk: the tube's own
                        ' master factor is used, chosen by the PAC_2WAY_MS3 group test and
                        ' IsCompulsionSizeUp2.
                        If validSizeUp And currTube.SizeUpped = True Then
                            length = length * Convert.ToDouble(currTube.Master(Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_2WAY_MS3, currTube.IsCompulsionSizeUp2))
                        End If
                        returnValue += length
                        ' A tube follows only its first downstream item.
                        If currTube.OutItems.Count > 0 Then
                            returnValue += GetBottomConnectedTubeLength(currTube.OutItems(0), validSizeUp, endObj)
                        End If

                    Case ObjectTypeKeys.分岐菅
                        Dim currBranch As Branch = CType(startObj, Branch)
                        ' Branches, headers and triple branches add the results of all their
                        ' downstream items.
                        For Each out In currBranch.OutItems
                            returnValue += GetBottomConnectedTubeLength(out, validSizeUp, endObj)
                        Next

                    Case ObjectTypeKeys.ヘッダー
                        Dim currHeader As HeaderJoint = CType(startObj, HeaderJoint)
                        For Each out In currHeader.OutItems
                            returnValue += GetBottomConnectedTubeLength(out, validSizeUp, endObj)
                        Next

                    Case ObjectTypeKeys.レデューサー
                        Dim currReducer As Reducer = CType(startObj, Reducer)
                        If currReducer.OutItems.Count > 0 Then
                            returnValue += GetBottomConnectedTubeLength(currReducer.OutItems(0), validSizeUp, endObj)
                        End If

                    Case ObjectTypeKeys.電磁弁
                        Dim currSV As SolenoidValve = CType(startObj, SolenoidValve)
                        If currSV.OutItems.Count > 0 Then
                            returnValue += GetBottomConnectedTubeLength(currSV.OutItems(0), validSizeUp, endObj)
                        End If

                    Case ObjectTypeKeys.安全しゃ断弁キット
                        Dim currSafetyShutoffValveKit As SafetyShutoffValveKit = CType(startObj, SafetyShutoffValveKit)
                        If currSafetyShutoffValveKit.OutItems.Count > 0 Then
                            returnValue += GetBottomConnectedTubeLength(currSafetyShutoffValveKit.OutItems(0), validSizeUp, endObj)
                        End If

                    Case ObjectTypeKeys.集合電磁弁
                        Dim currCSV As CompoundSolenoidValve = CType(startObj, CompoundSolenoidValve)
                        For Each out In currCSV.OutItems
                            returnValue += GetBottomConnectedTubeLength(out, validSizeUp, endObj)
                        Next
                        ' A compound solenoid valve's separate three-way tube is walked in
                        ' addition to its OutItems.
                        If currCSV.Out3WayTube IsNot Nothing Then
                            returnValue += GetBottomConnectedTubeLength(currCSV.Out3WayTube, validSizeUp, endObj)
                        End If

                    Case ObjectTypeKeys.HRBox
                        ' Without HR-box support, an HRBox adds nothing, and nothing below it is
                        ' walked.
                        If Me._tubingSystem.Root.HRBoxSupported Then
                            Dim curHrBox As HRBox = CType(startObj, HRBox)
                            For Each out In curHrBox.OutItems
                                ' The crossing allowance is added once for each outgoing tube
                                ' whose port has a function point above 電磁弁なし. An HRBox with two
                                ' such ports therefore adds HRBoxBetweenLength twice, and outputs
                                ' that are not tubes never get it.
                                If curHrBox.Master.SetFlag AndAlso TypeOf (out) Is Tube AndAlso curHrBox(CType(out, Tube)) > HRBoxFunctionPointKeys.電磁弁なし Then
                                    returnValue += Me._tubingSystem.HRBoxBetweenLength
                                End If
                                returnValue += GetBottomConnectedTubeLength(out, validSizeUp, endObj)
                            Next
                            ' The HRBox three-way tube is walked after the regular outputs and
                            ' never gets the crossing allowance.
                            If curHrBox.Out3WayTube IsNot Nothing Then
                                returnValue += GetBottomConnectedTubeLength(curHrBox.Out3WayTube, validSizeUp, endObj)
                            End If
                        End If

                    Case ObjectTypeKeys.氷蓄熱ユニット
                        Dim curIce As IceThermalStorageUnit = CType(startObj, IceThermalStorageUnit)
                        If curIce.OutItems.Count > 0 Then
                            returnValue += GetBottomConnectedTubeLength(curIce.OutItems(0), validSizeUp, endObj)
                        End If

                    Case ObjectTypeKeys.トリプル
                        Dim curTriple As TripleBranch = CType(startObj, TripleBranch)
                        For Each out In curTriple.OutItems
                            returnValue += GetBottomConnectedTubeLength(out, validSizeUp, endObj)
                        Next

                    Case ObjectTypeKeys.ライザー
                        '上下の距離を追加
                        Dim currRiser As Riser = CType(startObj, Riser)
                        ' In this direction, the riser height is scaled by the size-up factor of
                        ' the riser's first upstream tube, which is the tube the downstream walk
                        ' normally arrives through.
                        Dim betweenRiserlength As Double = Math.Round(currRiser.GetBetweenRiserHeight(), Me._tubingLengthDigits, MidpointRounding.AwayFromZero)
                        If currRiser.InItems.Count > 0 AndAlso TypeOf (currRiser.InItems(0)) Is Tube Then
                            Dim currOutTube As Tube = CType(currRiser.InItems(0), Tube)
                            If validSizeUp And currOutTube.SizeUpped = True Then
                                betweenRiserlength = betweenRiserlength * Convert.ToDouble(currOutTube.Master(Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_2WAY_MS3, currOutTube.IsCompulsionSizeUp2))
                            End If
                        End If
                        returnValue += betweenRiserlength
                        ' The walk goes on only if this riser has a downstream item and the paired
                        ' riser exists with one; it then resumes at the pair's first downstream
                        ' item. If either check fails, only the riser height is counted.
                        If currRiser.OutItems.Count > 0 Then
                            Dim otherRiser As Riser = currRiser.ConnectedRiser
                            If otherRiser IsNot Nothing Then
                                If otherRiser.OutItems.Count > 0 Then
                                    returnValue += GetBottomConnectedTubeLength(otherRiser.OutItems(0), validSizeUp, endObj)
                                End If
                            End If
                        End If

                    Case ObjectTypeKeys.立上り立下がり
                        Dim currUpDown As UpDown = CType(startObj, UpDown)
                        ' As in the upstream walk, the up/down height is taken as an absolute
                        ' value and rounded before any size-up factor from the first upstream tube
                        ' is applied.
                        Dim udLength As Double = Convert.ToDouble(Math.Round(Math.Abs(currUpDown.UpDownHeight), Me._tubingLengthDigits, MidpointRounding.AwayFromZero))
                        If currUpDown.InItems.Count > 0 AndAlso TypeOf (currUpDown.InItems(0)) Is Tube Then
                            Dim currOutTube As Tube = CType(currUpDown.InItems(0), Tube)
                            If validSizeUp And currOutTube.SizeUpped = True Then
                                udLength = udLength * Convert.ToDouble(currOutTube.Master(Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_2WAY_MS3, currOutTube.IsCompulsionSizeUp2))
                            End If
                        End If
                        returnValue += udLength
                        If currUpDown.OutItems.Count > 0 Then
                            returnValue += GetBottomConnectedTubeLength(currUpDown.OutItems(0), validSizeUp, endObj)
                        End If
                End Select
                ' Types with no case here, such as indoor units, end their leg with 0. The sum is
                ' rounded at every level, just as in the upstream walk.
                Return Math.Round(returnValue, Me._tubingLengthDigits, MidpointRounding.AwayFromZero)
            End If

        End Function

        ''' <summary>
        ''' 始点にあたる引数 <paramref name="startObj"/> より下流に向かって室外機が来るまでに、
        ''' 最初に出会う分岐における配管の最長値を辿る
        ''' </summary>
        ''' <param name="startObj">始点機器</param>
        ''' <param name="validSizeUp">サイズアップデータの有無</param>
        ''' <param name="endObj">終点機器</param>
        ''' <param name="checkedList">調査済みリスト</param>
        ''' <returns>見つけたもっとも長い配管</returns>
        Public Function GetOutdoorUnitFromFirstBranchMax(ByVal startObj As Object, Optional ByVal validSizeUp As Boolean = False, Optional ByVal endObj As Object = Nothing, Optional ByVal checkedList As Dictionary(Of ObjectTypeKeys, List(Of Integer)) = Nothing) As Double

            ' The stop test compares references, as in GetBottomConnectedTubeLength.
            If endObj Is startObj Then
                Return 0
            Else
                Dim returnValue As Double = 0
                ' A new visited dictionary is created only on the outermost call. The same
                ' instance is then passed to every recursive call, so a device recorded in one leg
                ' is also skipped in sibling legs.
                If checkedList Is Nothing Then
                    checkedList = New Dictionary(Of ObjectTypeKeys, List(Of Integer))
                End If

                Select Case GetObjectType(startObj)
                    Case ObjectTypeKeys.室外機
                        Dim currOutdoor As OutdoorUnit = CType(startObj, OutdoorUnit)
                        If currOutdoor.OutItems.Count > 0 Then
                            ' Visited entries are grouped by object type and stored by Key, so a
                            ' key only needs to be unique within its type.
                            If Not checkedList.ContainsKey(ObjectTypeKeys.室外機) Then
                                checkedList.Add(ObjectTypeKeys.室外機, New List(Of Integer))
                            End If
                            ' The outdoor unit records its key and continues only through its
                            ' first downstream item.
                            If Not checkedList(ObjectTypeKeys.室外機).Contains(currOutdoor.Key) Then
                                checkedList(ObjectTypeKeys.室外機).Add(currOutdoor.Key)
                                returnValue += GetOutdoorUnitFromFirstBranchMax(currOutdoor.OutItems(0), validSizeUp, endObj, checkedList)
                            End If
                        End If

                    Case ObjectTypeKeys.配管
                        Dim currTube As Tube = CType(startObj, Tube)
                        Dim length As Double = currTube.Length
                        If validSizeUp And currTube.SizeUpped = True Then
                            length = length * Convert.ToDouble(currTube.Master(Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_2WAY_MS3, currTube.IsCompulsionSizeUp2))
                        End If
                        ' The tube's length is added before the visited check. A tube reached a
                        ' second time still adds its own length, but the walk does not go past it.
                        returnValue += length
                        If currTube.OutItems.Count > 0 Then
                            If Not checkedList.ContainsKey(ObjectTypeKeys.配管) Then
                                checkedList.Add(ObjectTypeKeys.配管, New List(Of Integer))
                            End If
                            If Not checkedList(ObjectTypeKeys.配管).Contains(currTube.Key) Then
                                checkedList(ObjectTypeKeys.配管).Add(currTube.Key)
                                returnValue += GetOutdoorUnitFromFirstBranchMax(currTube.OutItems(0), validSizeUp, endObj, checkedList)
                            End If
                        End If

                    ' A branch is crossed only if one of its downstream tubes leads straight into
                    ' another branch, and that branch has an upstream tube fed directly by an
                    ' outdoor unit. In other words, this line joins another outdoor unit's line;
                    ' any other branch ends the walk with 0.
                    Case ObjectTypeKeys.分岐菅
                        Dim currBranch As Branch = CType(startObj, Branch)
                        '次の機器が分岐の場合調査を行う
                        Dim sp As Boolean = False
                        For Each o In currBranch.OutItems
                            If TypeOf (o) Is Tube Then
                                Dim outT As Tube = CType(o, Tube)
                                ' Only tubes that lead directly into a branch are checked. A
                                ' valve, riser or other fitting between them keeps sp false for
                                ' that output.
                                If outT.OutItems.Count > 0 AndAlso GetObjectType(outT.OutItems(0)) = ObjectTypeKeys.分岐菅 Then
                                    Dim outBr As Branch = CType(outT.OutItems(0), Branch)
                                    '分岐に配管が来ており、先の分岐に室外機が来ている場合
                                    For Each inT As Object In outBr.InItems
                                        If TypeOf (inT) Is Tube Then
                                            Dim inT2 As Tube = CType(inT, Tube)
                                            If inT2.InItems.Count > 0 AndAlso TypeOf (inT2.InItems(0)) Is OutdoorUnit Then
                                                sp = True
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        Next
                        ' A branch that qualifies adds the results of all its downstream items,
                        ' each walked with the shared visited list.
                        If sp AndAlso currBranch.OutItems.Count > 0 Then
                            If Not checkedList.ContainsKey(ObjectTypeKeys.分岐菅) Then
                                checkedList.Add(ObjectTypeKeys.分岐菅, New List(Of Integer))
                            End If
                            If Not checkedList(ObjectTypeKeys.分岐菅).Contains(currBranch.Key) Then
                                checkedList(ObjectTypeKeys.分岐菅).Add(currBranch.Key)
                                For Each out In currBranch.OutItems
                                    returnValue += GetOutdoorUnitFromFirstBranchMax(out, validSizeUp, endObj, checkedList)
                                Next
                            End If
                        End If

                    Case ObjectTypeKeys.ライザー
                        Dim currRiser As Riser = CType(startObj, Riser)
                        'ライザーの上下方向の距離
                        Dim betweenRiserlength As Double = Math.Round(currRiser.GetBetweenRiserHeight(), Me._tubingLengthDigits, MidpointRounding.AwayFromZero)
                        ' The riser height is rounded and then scaled by the size-up factor of the
                        ' first upstream tube, the same way as in GetBottomConnectedTubeLength.
                        If currRiser.InItems.Count > 0 AndAlso TypeOf (currRiser.InItems(0)) Is Tube Then
                            Dim currOutTube As Tube = CType(currRiser.InItems(0), Tube)
                            If validSizeUp And currOutTube.SizeUpped = True Then
                                betweenRiserlength = betweenRiserlength * Convert.ToDouble(currOutTube.Master(Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_2WAY_MS3, currOutTube.IsCompulsionSizeUp2))
                            End If
                        End If
                        ' The height is added before the visited check, so it counts even when the
                        ' paired riser has already been walked.
                        returnValue += betweenRiserlength
                        If currRiser.OutItems.Count > 0 Then
                            Dim otherRiser As Riser = currRiser.ConnectedRiser
                            If otherRiser IsNot Nothing AndAlso otherRiser.OutItems.Count > 0 Then
                                ' Risers are marked visited by the paired riser's key, not this
                                ' riser's, because the walk continues from the pair's downstream
                                ' side.
                                If Not checkedList.ContainsKey(ObjectTypeKeys.ライザー) Then
                                    checkedList.Add(ObjectTypeKeys.ライザー, New List(Of Integer))
                                End If
                                If Not checkedList(ObjectTypeKeys.ライザー).Contains(otherRiser.Key) Then
                                    checkedList(ObjectTypeKeys.ライザー).Add(otherRiser.Key)
                                    returnValue += GetOutdoorUnitFromFirstBranchMax(otherRiser.OutItems(0), validSizeUp, endObj, checkedList)
                                End If
                            End If
                        End If

                    Case ObjectTypeKeys.立上り立下がり
                        Dim currUpDown As UpDown = CType(startObj, UpDown)
                        ' The up/down height is taken as an absolute value, rounded, and scaled by
                        ' the first upstream tube's size-up factor when that applies. Like a tube,
                        ' its length is added before the visited check.
                        Dim udLength As Double = Convert.ToDouble(Math.Round(Math.Abs(currUpDown.UpDownHeight), Me._tubingLengthDigits, MidpointRounding.AwayFromZero))
                        If currUpDown.InItems.Count > 0 AndAlso TypeOf (currUpDown.InItems(0)) Is Tube Then
                            Dim currOutTube As Tube = CType(currUpDown.InItems(0), Tube)
                            If validSizeUp And currOutTube.SizeUpped = True Then
                                udLength = udLength * Convert.ToDouble(currOutTube.Master(Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_2WAY_MS3, currOutTube.IsCompulsionSizeUp2))
                            End If
                        End If
                        returnValue += udLength
                        If currUpDown.OutItems.Count > 0 Then
                            If Not checkedList.ContainsKey(ObjectTypeKeys.立上り立下がり) Then
                                checkedList.Add(ObjectTypeKeys.立上り立下がり, New List(Of Integer))
                            End If
                            If Not checkedList(ObjectTypeKeys.立上り立下がり).Contains(currUpDown.Key) Then
                                checkedList(ObjectTypeKeys.立上り立下がり).Add(currUpDown.Key)
                                returnValue += GetOutdoorUnitFromFirstBranchMax(currUpDown.OutItems(0), validSizeUp, endObj, checkedList)
                            End If
                        End If
                End Select
                ' Headers, valves, reducers, HR boxes, ice units, triple branches and indoor units
                ' have no case here, so they end the walk with 0. Only tubes, outdoor units,
                ' qualifying branches, risers and up/downs are crossed.
                Return Math.Round(returnValue, Me._tubingLengthDigits, MidpointRounding.AwayFromZero)
            End If

        End Function

#End Region

    End Class
End Namespace
