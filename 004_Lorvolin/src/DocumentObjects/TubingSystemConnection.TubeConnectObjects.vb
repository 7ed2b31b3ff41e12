' Reads and repairs the links between tubes and the fittings and units of the tubing system. Each
' object keeps InItems and OutItems lists that point at its neighbours. CorrectTubeConnectedState
' finds a Branch drawn at a tube's open end, rewires the missing links, and recurses along the
' tubes that meet there. The CheckTubeConnectObject functions and
' GetTubeConnectObject_exclusionUpdownandRiser report what kind of object sits at a tube end, the
' last two looking past risers and up/downs. GetTopConnectedTubes walks the in side collecting
' tubes, GetBottomConnectedIndoorUnits walks the out side collecting indoor units, and
' GetInsideTube steps over one fitting inward. All of them classify objects through GetObjectType
' and mostly follow only the first entry of a list.
Imports Belnedex.DrawingObjects

Namespace DocumentObjects

    Partial Public Class TubingSystemConnection

#Region "Fields"

        '配管システム

#End Region

#Region "Methods"

        ''' <summary>
        ''' チューブの内側に接続されているオブジェクトの設定が間違っているなら正す.
        ''' </summary>
        ''' <param name="tb">チェックするチューブ</param>
        ''' <param name="pt">チェックする座標</param>
        ''' <returns>正した場合はTrue</returns>
        ''' <remarks></remarks>
        Protected Overridable Function CorrectTubeConnectedState(tb As Tube, pt As SdoPoint) As Boolean

            ' Becomes True on any change made here or in the recursive calls below, so the caller
            ' learns whether anything in the chain was rewired; a tube that already has an out
            ' link returns False untouched.
            Dim ret As Boolean = False

            '出が無いときだけチェック
            If tb.OutItems.Count = 0 Then
                Dim br As Branch = Nothing
                ' Looks up a shape at pt on the Branch reserved layer, limited to the circle or
                ' text shape types; only a shape whose Tag holds a Branch counts, so any other tag
                ' or no hit leaves br Nothing and nothing is changed.
                Dim shape As SdoShape = _tubingSystem.Root.MainWindow.SdoWrapper.SearchSdoShapeEx(_tubingSystem.SdoPage, pt, ReservedLayerKeys.Branch, SdoShapeTypes.円 Or SdoShapeTypes.テキスト, Nothing)
                If shape IsNot Nothing Then
                    If TypeOf shape.Tag Is Branch Then
                        br = DirectCast(shape.Tag, Branch)
                    End If
                End If

                ' The Branch found at the open end is taken as the fitting that continues this
                ' tube, since the tube had no out link yet.
                If br IsNot Nothing Then
                    '分岐管の入が無ければ設定し直す
                    If br.InItems.Count = 0 Then
                        ' A Branch that already has an in link keeps it; only an empty in list is
                        ' filled with this tube, and the tube gets the Branch as its out link so
                        ' both sides agree.
                        br.InItems.Add(tb)
                        ret = True
                        'チューブのOutItemsに含まれていない場合は追加する
                        If Not tb.OutItems.Contains(br) Then
                            tb.OutItems.Add(br)
                        End If

                    End If

                    ' Runs even when the Branch already had an in link: every other tube with an
                    ' end at pt, compared with the point's Equals, is attached to the Branch's out
                    ' side.
                    For Each tb2 As Tube In _tubingSystem.Tubes

                        If tb2 IsNot tb Then
                            ' idx holds the index of the tube's opposite end, with -1 meaning the
                            ' tube does not touch pt. Example: a tube with 4 vertexes whose vertex
                            ' 0 equals pt gets idx 3; if its last vertex equals pt instead, idx is
                            ' 0.
                            Dim idx As Integer = -1
                            'パスで調べる
                            If tb2.Shape.Vertexes.Item(0).Equals(pt) Then
                                idx = tb2.Shape.Vertexes.Count - 1
                            ElseIf tb2.Shape.Vertexes.Item(tb2.Shape.Vertexes.Count - 1).Equals(pt) Then
                                idx = 0
                            End If

                            If idx <> -1 Then
                                ' Only a tube not yet listed is added, so repeated calls do not
                                ' duplicate the out entry; ret is set here even when the tube's
                                ' own in list was already filled.
                                If Not br.OutItems.Contains(tb2) Then
                                    br.OutItems.Add(tb2)
                                    ret = True
                                    ' A tube that already has an in link keeps it, so in that case
                                    ' only the Branch side gains the reference.
                                    If tb2.InItems.Count = 0 Then
                                        tb2.InItems.Add(br)
                                    End If
                                End If
                                ' Recurses from the far end of the attached tube so a chain of
                                ' branches and tubes is rewired in one call; that call does work
                                ' only if tb2 still has no out link, and its True also marks this
                                ' call as changed.
                                If CorrectTubeConnectedState(tb2, tb2.Shape.Vertexes.Item(idx)) Then ret = True
                            End If
                        End If
                    Next
                End If
            End If

            Return ret
        End Function

        ''' <summary>
        ''' チューブを接続しているオブジェクトの種別を調べる
        ''' </summary>
        ''' <param name="tb">チェックするチューブ</param>
        ''' <param name="isOut">Trueの時は出に接続している機器を調べる</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CheckTubeConnectObject(tb As Tube, isOut As Boolean) As ObjectTypeKeys

            Dim retType As ObjectTypeKeys = ObjectTypeKeys.None
            If isOut = True Then
                '出
                If tb.OutItems.Count > 0 Then
                    ' Only the first entry of the chosen side is inspected; an empty side leaves
                    ' the result as None.
                    retType = GetObjectType(tb.OutItems(0))
                End If

            Else
                '入
                If tb.InItems.Count > 0 Then
                    retType = GetObjectType(tb.InItems(0))
                End If

            End If

            Return retType
        End Function

        ''' <summary>
        ''' チューブを接続しているオブジェクトの種別を調べる(ライザー/立ち上がり立ち下がりを除いて)
        ''' </summary>
        ''' <param name="tb">チェックするチューブ</param>
        ''' <param name="isOut">Trueの時は出に接続している機器を調べる</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CheckTubeConnectObject_exclusionUpdownandRiser(tb As Tube, isOut As Boolean) As ObjectTypeKeys

            ' Looks past one riser pair or one up/down on the chosen side and reports what the
            ' tube beyond it connects to; any other first item is reported by its own type, and an
            ' empty side gives None.
            Dim retType As ObjectTypeKeys = ObjectTypeKeys.None
            If isOut = True Then
                '出
                If tb.OutItems.Count > 0 Then
                    ' For a Riser the jump goes through ConnectedRiser, the paired riser, whose
                    ' list on the same side must start with a Tube; a missing pair, an empty list
                    ' or a non-tube item leaves the result None.
                    If TypeOf tb.OutItems(0) Is Riser Then
                        Dim rs As Riser = DirectCast(tb.OutItems(0), Riser)
                        If rs.ConnectedRiser IsNot Nothing Then
                            If rs.ConnectedRiser.OutItems.Count > 0 Then
                                If TypeOf rs.ConnectedRiser.OutItems(0) Is Tube Then
                                    Dim nextT As Tube = DirectCast(rs.ConnectedRiser.OutItems(0), Tube)

                                    ' Only one hop is skipped: CheckTubeConnectObject reports the
                                    ' next tube's end as is, so a second riser or up/down there is
                                    ' returned as its own type.
                                    retType = CheckTubeConnectObject(nextT, isOut)

                                End If
                            End If
                        End If
                    ElseIf TypeOf tb.OutItems(0) Is UpDown Then
                        ' An UpDown is crossed through its own list on the same side, with no
                        ' pairing step.
                        Dim ud As UpDown = DirectCast(tb.OutItems(0), UpDown)
                        If ud.OutItems.Count > 0 Then
                            If TypeOf ud.OutItems(0) Is Tube Then
                                Dim nextT As Tube = DirectCast(ud.OutItems(0), Tube)
                                retType = CheckTubeConnectObject(nextT, isOut)
                            End If
                        End If
                    Else
                        ' A SafetyShutoffValveKit is not skipped in this function and is reported
                        ' by its own type.
                        retType = GetObjectType(tb.OutItems(0))
                    End If
                End If

            Else
                '入
                If tb.InItems.Count > 0 Then
                    ' Mirror of the out side, reading InItems at every step instead of OutItems.
                    If TypeOf tb.InItems(0) Is Riser Then
                        Dim rs As Riser = DirectCast(tb.InItems(0), Riser)
                        If rs.ConnectedRiser IsNot Nothing Then
                            If rs.ConnectedRiser.InItems.Count > 0 Then
                                If TypeOf rs.ConnectedRiser.InItems(0) Is Tube Then
                                    Dim nextT As Tube = DirectCast(rs.ConnectedRiser.InItems(0), Tube)
                                    retType = CheckTubeConnectObject(nextT, isOut)

                                End If
                            End If
                        End If

                    ElseIf TypeOf tb.InItems(0) Is UpDown Then
                        Dim ud As UpDown = DirectCast(tb.InItems(0), UpDown)
                        If ud.InItems.Count > 0 Then
                            If TypeOf ud.InItems(0) Is Tube Then
                                Dim nextT As Tube = DirectCast(ud.InItems(0), Tube)
                                retType = CheckTubeConnectObject(nextT, isOut)
                            End If
                        End If
                    Else
                        retType = GetObjectType(tb.InItems(0))
                    End If
                End If
            End If

            Return retType
        End Function

        ''' <summary>
        ''' 管を接続しているオブジェクトの種類を調べる(ライザー/立ち上がり立ち下がり/安全しゃ断弁キットを除いて)
        ''' </summary>
        ''' <param name="tb">チェックするチューブ</param>
        ''' <param name="inType">チューブ側のオブジェクトの種類</param>
        ''' <param name="inTube">チューブ以外のオブジェクトに接続されているチューブ</param>
        ''' <param name="outType">反対側のオブジェクトの種類</param>
        ''' <param name="outTube">チューブ以外のオブジェクトに接続されているチューブ</param>
        ''' <remarks></remarks>
        Public Sub GetTubeConnectObject_exclusionUpdownandRiser(tb As Tube, ByRef inType As ObjectTypeKeys, ByRef inTube As Tube, ByRef outType As ObjectTypeKeys, ByRef outTube As Tube)

            '入
            If tb.InItems.Count > 0 Then
                ' t is the tube whose in end is being examined; each successful hop replaces it
                ' with the tube beyond a riser, up/down or safety shutoff valve kit, so the loop
                ' continues until a different kind of object is reached.
                Dim t As Tube = tb
                Do
                    '入の機器の種類を調べる
                    inType = GetObjectType(t.InItems(0))

                    If inType = ObjectTypeKeys.ライザー Then
                        Dim rs As Riser = DirectCast(t.InItems(0), Riser)
                        ' Reset to None first so that any failed step below, such as a non-tube
                        ' item or a tube with an empty in list, ends the loop with None.
                        inType = ObjectTypeKeys.None 'その他
                        ' A riser without a pair is also reported as None and ends the loop.
                        If rs.ConnectedRiser IsNot Nothing AndAlso rs.ConnectedRiser.InItems.Count > 0 Then
                            If TypeOf rs.ConnectedRiser.InItems(0) Is Tube Then

                                '接続されているパイプにも同じ処理
                                Dim cnTop As Tube = DirectCast(rs.ConnectedRiser.InItems(0), Tube)
                                If cnTop.InItems.Count > 0 Then
                                    inType = GetObjectType(cnTop.InItems(0))
                                    ' inTube is written only when a hop succeeds, so when the
                                    ' first in item is of another kind it keeps whatever value the
                                    ' caller passed in.
                                    inTube = cnTop

                                    ' On the next pass GetObjectType is applied to cnTop's first
                                    ' in item, giving the type just found. Example: tube A's in
                                    ' end is a riser paired with a riser whose in item is tube B,
                                    ' and B's in item is a Branch; inType becomes the Branch type,
                                    ' inTube becomes B, and the loop ends.
                                    t = cnTop
                                End If
                            End If
                        End If

                    ElseIf inType = ObjectTypeKeys.立上り立下がり Then
                        ' An UpDown is crossed through its own in list, with no paired object.
                        Dim ud As UpDown = DirectCast(t.InItems(0), UpDown)
                        inType = ObjectTypeKeys.None 'その他
                        If ud.InItems.Count > 0 Then
                            If TypeOf ud.InItems(0) Is Tube Then
                                '接続されているパイプにも同じ処理
                                Dim cnTop As Tube = DirectCast(ud.InItems(0), Tube)
                                If cnTop.InItems.Count > 0 Then
                                    inType = GetObjectType(cnTop.InItems(0))
                                    inTube = cnTop

                                    t = cnTop
                                End If
                            End If
                        End If
                    ElseIf inType = ObjectTypeKeys.安全しゃ断弁キット Then
                        ' A SafetyShutoffValveKit is crossed the same way, which the
                        ' CheckTubeConnectObject functions do not do.
                        Dim skit As SafetyShutoffValveKit = DirectCast(t.InItems(0), SafetyShutoffValveKit)
                        inType = ObjectTypeKeys.None 'その他
                        If skit.InItems.Count > 0 Then
                            If TypeOf skit.InItems(0) Is Tube Then
                                Dim cnTop As Tube = DirectCast(skit.InItems(0), Tube)
                                If cnTop.InItems.Count > 0 Then
                                    inType = GetObjectType(cnTop.InItems(0))
                                    inTube = cnTop

                                    t = cnTop
                                End If
                            End If
                        End If
                    End If
                Loop While inType = ObjectTypeKeys.ライザー OrElse inType = ObjectTypeKeys.立上り立下がり OrElse inType = ObjectTypeKeys.安全しゃ断弁キット
            End If

            '出
            If tb.OutItems.Count > 0 Then
                ' Same walk on the out side, writing outType and outTube; the two halves are
                ' independent, so a tube with an empty side leaves that side's ByRef values as the
                ' caller passed them.
                Dim t As Tube = tb
                Do
                    '出の機器の種類を調べる
                    outType = GetObjectType(t.OutItems(0))

                    If outType = ObjectTypeKeys.ライザー Then
                        Dim rs As Riser = DirectCast(t.OutItems(0), Riser)
                        outType = ObjectTypeKeys.None 'その他
                        ' Uses the paired riser's OutItems, the same side that is being followed.
                        If rs.ConnectedRiser IsNot Nothing AndAlso rs.ConnectedRiser.OutItems.Count > 0 Then
                            If TypeOf rs.ConnectedRiser.OutItems(0) Is Tube Then

                                '接続されているパイプにも同じ処理
                                Dim cnTop As Tube = DirectCast(rs.ConnectedRiser.OutItems(0), Tube)
                                If cnTop.OutItems.Count > 0 Then
                                    outType = GetObjectType(cnTop.OutItems(0))
                                    outTube = cnTop
                                    t = cnTop
                                End If
                            End If
                        End If

                    ElseIf outType = ObjectTypeKeys.立上り立下がり Then
                        ' As on the in side, the UpDown's own out list supplies the next tube.
                        Dim ud As UpDown = DirectCast(t.OutItems(0), UpDown)
                        outType = ObjectTypeKeys.None 'その他
                        If ud.OutItems.Count > 0 Then
                            If TypeOf ud.OutItems(0) Is Tube Then
                                '接続されているパイプにも同じ処理
                                Dim cnTop As Tube = DirectCast(ud.OutItems(0), Tube)
                                If cnTop.OutItems.Count > 0 Then
                                    outType = GetObjectType(cnTop.OutItems(0))
                                    outTube = cnTop
                                    t = cnTop
                                End If
                            End If
                        End If
                    ElseIf outType = ObjectTypeKeys.安全しゃ断弁キット Then
                        ' Kits on the out side are crossed through their OutItems, and the next
                        ' pass reads the found tube's first out item.
                        Dim skit As SafetyShutoffValveKit = DirectCast(t.OutItems(0), SafetyShutoffValveKit)
                        outType = ObjectTypeKeys.None 'その他
                        If skit.OutItems.Count > 0 Then
                            If TypeOf skit.OutItems(0) Is Tube Then
                                Dim cnTop As Tube = DirectCast(skit.OutItems(0), Tube)
                                If cnTop.OutItems.Count > 0 Then
                                    outType = GetObjectType(cnTop.OutItems(0))
                                    outTube = cnTop
                                    t = cnTop
                                End If
                            End If
                        End If

                    End If
                Loop While outType = ObjectTypeKeys.ライザー OrElse outType = ObjectTypeKeys.立上り立下がり OrElse outType = ObjectTypeKeys.安全しゃ断弁キット
            End If

        End Sub

        ''' <summary>
        ''' 指定された機器から機器までに含まれる配管を再帰的に探す
        ''' </summary>
        ''' <param name="startObj">開始オブジェクト</param>
        ''' <param name="endObj">終了オブジェクト(開始オブジェクトより先にチェックする)</param>
        ''' <returns>開始オブジェクトから終了オブジェクトまでに含まれる配管(下流→上流)</returns>
        ''' <remarks></remarks>
        Public Function GetTopConnectedTubes(startObj As Object, endObj As Object) As List(Of Tube)

            ' The list is built from the start outward: the starting tube first, then the tubes
            ' reached by following InItems(0) step by step, which gives the order the summary
            ' describes.
            Dim ret As New List(Of Tube)
            ' endObj is compared by reference before anything is added, so endObj itself never
            ' appears in the result even when it is a tube. Example: tube A whose in item is a
            ' Branch, whose in item is tube C, whose in item is unit U; called with (A, U) it
            ' returns A then C.
            If startObj Is endObj Then
                Return ret
            Else
                ' Types not listed here, such as an OutdoorUnit that is not endObj, add nothing
                ' and end the walk, as does any object whose in list is empty.
                Select Case GetObjectType(startObj)

                    Case ObjectTypeKeys.配管
                        '配管
                        Dim tb As Tube = DirectCast(startObj, Tube)
                        ' Only tubes are collected; every other case passes through to its first
                        ' in item without adding itself.
                        ret.Add(tb)
                        If tb.InItems.Count > 0 Then
                            ret.AddRange(GetTopConnectedTubes(tb.InItems(0), endObj))
                        End If

                    Case ObjectTypeKeys.分岐菅
                        '分岐管
                        Dim br As Branch = DirectCast(startObj, Branch)
                        If br.InItems.Count > 0 Then
                            ret.AddRange(GetTopConnectedTubes(br.InItems(0), endObj))
                        End If

                    Case ObjectTypeKeys.ヘッダー
                        'ヘッダー
                        Dim hd As HeaderJoint = DirectCast(startObj, HeaderJoint)
                        If hd.InItems.Count > 0 Then
                            ret.AddRange(GetTopConnectedTubes(hd.InItems(0), endObj))
                        End If

                    Case ObjectTypeKeys.電磁弁
                        '電磁弁
                        Dim skit As SolenoidValve = DirectCast(startObj, SolenoidValve)
                        If skit.InItems.Count > 0 Then
                            ret.AddRange(GetTopConnectedTubes(skit.InItems(0), endObj))
                        End If

                    Case ObjectTypeKeys.安全しゃ断弁キット
                        '安全しゃ断弁キット
                        Dim skit As SafetyShutoffValveKit = DirectCast(startObj, SafetyShutoffValveKit)
                        If skit.InItems.Count > 0 Then
                            ret.AddRange(GetTopConnectedTubes(skit.InItems(0), endObj))
                        End If

                    Case ObjectTypeKeys.レデューサー
                        'レデューサー
                        Dim rc As Reducer = DirectCast(startObj, Reducer)
                        If rc.InItems.Count > 0 Then
                            ret.AddRange(GetTopConnectedTubes(rc.InItems(0), endObj))
                        End If

                    Case ObjectTypeKeys.集合電磁弁
                        '集合電磁弁
                        Dim cms As CompoundSolenoidValve = DirectCast(startObj, CompoundSolenoidValve)
                        If cms.InItems.Count > 0 Then
                            ret.AddRange(GetTopConnectedTubes(cms.InItems(0), endObj))
                        End If

                    ' When HRBoxSupported is False the walk stops at an HRBox and the tubes beyond
                    ' it are not collected.
                    Case ObjectTypeKeys.HRBox
                        '熱回収ボックス
                        If _tubingSystem.Root.HRBoxSupported = True Then
                            Dim hb As HRBox = DirectCast(startObj, HRBox)
                            If hb.InItems.Count > 0 Then
                                ret.AddRange(GetTopConnectedTubes(hb.InItems(0), endObj))
                            End If
                        End If

                    ' An IndoorUnit is crossed on its in side too, so a walk starting below one
                    ' continues past it.
                    Case ObjectTypeKeys.室内機
                        '室内機
                        Dim idu As IndoorUnit = DirectCast(startObj, IndoorUnit)
                        If idu.InItems.Count > 0 Then
                            ret.AddRange(GetTopConnectedTubes(idu.InItems(0), endObj))
                        End If

                    Case ObjectTypeKeys.トリプル
                        '氷蓄熱トリプル配管
                        Dim tp As TripleBranch = DirectCast(startObj, TripleBranch)
                        If tp.InItems.Count > 0 Then
                            ret.AddRange(GetTopConnectedTubes(tp.InItems(0), endObj))
                        End If

                    Case ObjectTypeKeys.ライザー
                        'ライザー
                        Dim startRs As Riser = DirectCast(startObj, Riser)
                        ' The walk jumps to the paired riser and continues from that riser's first
                        ' in item; the starting riser's own in list only has to be non-empty, its
                        ' items are not followed.
                        If startRs.InItems.Count > 0 Then
                            Dim rs As Riser = startRs.ConnectedRiser
                            If rs IsNot Nothing AndAlso rs.InItems.Count > 0 Then
                                ret.AddRange(GetTopConnectedTubes(rs.InItems(0), endObj))
                            End If
                        End If

                    Case ObjectTypeKeys.立上り立下がり
                        ' An UpDown is crossed directly through its first in item.
                        Dim ud As UpDown = DirectCast(startObj, UpDown)
                        '立ち上がり立ち下がり
                        If ud.InItems.Count > 0 Then
                            ret.AddRange(GetTopConnectedTubes(ud.InItems(0), endObj))
                        End If


                End Select

                Return ret
            End If
        End Function

        ''' <summary>
        ''' 指定された機器から先の末端に繋がる室内機一覧を取得する
        ''' </summary>
        ''' <param name="startObj">先頭</param>
        ''' <returns>末端の室内機一覧</returns>
        ''' <remarks>一覧に重複は含まれない</remarks>
        Public Function GetBottomConnectedIndoorUnits(startObj As Object) As List(Of IndoorUnit)

            ' Collects indoor units reached on the out side; the recursion ends at each
            ' IndoorUnit, at any object with an empty out list, and at types not listed below.
            Dim ret As New List(Of IndoorUnit)

            Select Case GetObjectType(startObj)

                Case ObjectTypeKeys.室外機
                    '室外機
                    Dim outDoor As OutdoorUnit = DirectCast(startObj, OutdoorUnit)
                    If outDoor.OutItems.Count > 0 Then
                        ret.AddRange(GetBottomConnectedIndoorUnits(outDoor.OutItems(0)))
                    End If

                Case ObjectTypeKeys.配管
                    '配管
                    Dim tb As Tube = DirectCast(startObj, Tube)
                    If tb.OutItems.Count > 0 Then
                        ret.AddRange(GetBottomConnectedIndoorUnits(tb.OutItems(0)))
                    End If

                Case ObjectTypeKeys.分岐菅
                    '分岐管
                    Dim br As Branch = DirectCast(startObj, Branch)
                    ' Every out item of a Branch is followed except tubes flagged
                    ' IsConnectIceThermalStorageUnit, which are skipped together with everything
                    ' beyond them.
                    For Each obj As Object In br.OutItems
                        Dim notTarget As Boolean = False
                        If TypeOf obj Is Tube AndAlso DirectCast(obj, Tube).IsConnectIceThermalStorageUnit = True Then
                            notTarget = True
                        End If

                        If notTarget = False Then
                            ret.AddRange(GetBottomConnectedIndoorUnits(obj))
                        End If
                    Next


                Case ObjectTypeKeys.ヘッダー
                    'ヘッダー
                    Dim hd As HeaderJoint = DirectCast(startObj, HeaderJoint)
                    ' Objects that can split, HeaderJoint here and CompoundSolenoidValve, HRBox
                    ' and TripleBranch below, follow all out items; the other cases follow only
                    ' OutItems(0).
                    For Each tb As Object In hd.OutItems
                        ret.AddRange(GetBottomConnectedIndoorUnits(tb))
                    Next

                Case ObjectTypeKeys.電磁弁
                    '電磁弁
                    Dim skit As SolenoidValve = DirectCast(startObj, SolenoidValve)
                    If skit.OutItems.Count > 0 Then
                        ret.AddRange(GetBottomConnectedIndoorUnits(skit.OutItems(0)))
                    End If

                Case ObjectTypeKeys.安全しゃ断弁キット
                    '安全しゃ断弁キット
                    Dim skit As SafetyShutoffValveKit = DirectCast(startObj, SafetyShutoffValveKit)
                    If skit.OutItems.Count > 0 Then
                        ret.AddRange(GetBottomConnectedIndoorUnits(skit.OutItems(0)))
                    End If

                Case ObjectTypeKeys.レデューサー
                    'レデューサー
                    Dim rc As Reducer = DirectCast(startObj, Reducer)
                    If rc.OutItems.Count > 0 Then
                        ret.AddRange(GetBottomConnectedIndoorUnits(rc.OutItems(0)))
                    End If

                Case ObjectTypeKeys.集合電磁弁
                    '集合電磁弁
                    Dim cmsv As CompoundSolenoidValve = DirectCast(startObj, CompoundSolenoidValve)
                    For Each obj As Object In cmsv.OutItems
                        ret.AddRange(GetBottomConnectedIndoorUnits(obj))
                    Next

                    '3方config用プロパティを追加
                    If cmsv.Out3WayTube IsNot Nothing Then
                        ' Out3WayTube is followed in addition to OutItems, so units reached
                        ' through that tube are included too.
                        ret.AddRange(GetBottomConnectedIndoorUnits(cmsv.Out3WayTube))
                    End If

                Case ObjectTypeKeys.HRBox
                    '熱回収ボックス
                    If _tubingSystem.Root.HRBoxSupported = True Then
                        ' Without HRBoxSupported an HRBox contributes no units.
                        Dim hb As HRBox = DirectCast(startObj, HRBox)
                        For Each obj As Object In hb.OutItems
                            ret.AddRange(GetBottomConnectedIndoorUnits(obj))
                        Next


                        '3方config用プロパティを追加
                        If hb.Out3WayTube IsNot Nothing Then
                            ret.AddRange(GetBottomConnectedIndoorUnits(hb.Out3WayTube))
                        End If
                    End If

                Case ObjectTypeKeys.氷蓄熱ユニット
                    '氷蓄熱ユニット
                    Dim ice As IceThermalStorageUnit = DirectCast(startObj, IceThermalStorageUnit)
                    If ice.OutItems.Count > 0 Then
                        ' The IceThermalStorageUnit case follows only its first out item.
                        ret.AddRange(GetBottomConnectedIndoorUnits(ice.OutItems(0)))
                    End If

                Case ObjectTypeKeys.室内機
                    '室内機
                    Dim idu As IndoorUnit = DirectCast(startObj, IndoorUnit)
                    ' The recursion stops at an IndoorUnit and does not follow its out items.
                    ret.Add(idu)

                Case ObjectTypeKeys.トリプル
                    '氷蓄熱トリプル配管
                    Dim tp As TripleBranch = DirectCast(startObj, TripleBranch)
                    For Each obj As Object In tp.OutItems
                        ret.AddRange(GetBottomConnectedIndoorUnits(obj))
                    Next

                Case ObjectTypeKeys.ライザー
                    'ライザー
                    Dim startRs As Riser = DirectCast(startObj, Riser)
                    ' As in the in-side walk, the riser hop continues from the paired riser's
                    ' first out item, and needs the starting riser's out list to be non-empty.
                    If startRs.OutItems.Count > 0 Then
                        Dim rs As Riser = startRs.ConnectedRiser
                        If rs IsNot Nothing AndAlso rs.OutItems.Count > 0 Then
                            ret.AddRange(GetBottomConnectedIndoorUnits(rs.OutItems(0)))
                        End If
                    End If

                Case ObjectTypeKeys.立上り立下がり
                    Dim ud As UpDown = DirectCast(startObj, UpDown)
                    '立ち上がり立ち下がり
                    If ud.OutItems.Count > 0 Then
                        ret.AddRange(GetBottomConnectedIndoorUnits(ud.OutItems(0)))
                    End If

            End Select
            Return ret
        End Function

        ''' <summary>
        ''' Returns the tube on the in side of the fitting at currentTube's in end, or Nothing. The
        ''' fitting must have exactly one in item and it must be a Tube; zero or several in items
        ''' give Nothing, as do types not listed, such as HRBox or IndoorUnit, and an empty in list
        ''' on currentTube.
        ''' </summary>
        Public Function GetInsideTube(currentTube As Tube) As Tube
            Dim ret As Tube = Nothing

            If currentTube.InItems.Count > 0 Then
                Dim inObj As Object = currentTube.InItems(0)
                Select Case GetObjectType(inObj)
                    Case ObjectTypeKeys.分岐菅
                        Dim br As Branch = DirectCast(inObj, Branch)
                        If br.InItems.Count = 1 AndAlso TypeOf br.InItems(0) Is Tube Then
                            ret = DirectCast(br.InItems(0), Tube)
                        End If
                    Case ObjectTypeKeys.ヘッダー
                        Dim hd As HeaderJoint = DirectCast(inObj, HeaderJoint)
                        If hd.InItems.Count = 1 AndAlso TypeOf hd.InItems(0) Is Tube Then
                            ret = DirectCast(hd.InItems(0), Tube)
                        End If
                    Case ObjectTypeKeys.トリプル
                        Dim trp As TripleBranch = DirectCast(inObj, TripleBranch)
                        If trp.InItems.Count = 1 AndAlso TypeOf trp.InItems(0) Is Tube Then
                            ret = DirectCast(trp.InItems(0), Tube)
                        End If
                    Case ObjectTypeKeys.電磁弁
                        Dim sol As SolenoidValve = DirectCast(inObj, SolenoidValve)
                        If sol.InItems.Count = 1 AndAlso TypeOf sol.InItems(0) Is Tube Then
                            ret = DirectCast(sol.InItems(0), Tube)
                        End If
                    Case ObjectTypeKeys.安全しゃ断弁キット
                        Dim skit As SafetyShutoffValveKit = DirectCast(inObj, SafetyShutoffValveKit)
                        If skit.InItems.Count = 1 AndAlso TypeOf skit.InItems(0) Is Tube Then
                            ret = DirectCast(skit.InItems(0), Tube)
                        End If
                    Case ObjectTypeKeys.レデューサー
                        Dim ruds As Reducer = DirectCast(inObj, Reducer)
                        If ruds.InItems.Count = 1 AndAlso TypeOf ruds.InItems(0) Is Tube Then
                            ret = DirectCast(ruds.InItems(0), Tube)
                        End If
                    Case ObjectTypeKeys.集合電磁弁
                        Dim csv As CompoundSolenoidValve = DirectCast(inObj, CompoundSolenoidValve)
                        If csv.InItems.Count = 1 AndAlso TypeOf csv.InItems(0) Is Tube Then
                            ret = DirectCast(csv.InItems(0), Tube)
                        End If
                    Case ObjectTypeKeys.ライザー
                        Dim rs As Riser = DirectCast(inObj, Riser)
                        ' For a riser both the riser and its paired riser must each have exactly
                        ' one in item, and the tube is taken from the paired one.
                        If rs.InItems.Count = 1 Then
                            Dim crs As Riser = rs.ConnectedRiser
                            If crs IsNot Nothing AndAlso crs.InItems.Count = 1 AndAlso TypeOf crs.InItems(0) Is Tube Then
                                ret = DirectCast(crs.InItems(0), Tube)
                            End If
                        End If
                    Case ObjectTypeKeys.立上り立下がり
                        Dim ud As UpDown = DirectCast(inObj, UpDown)
                        ' An UpDown uses its own in list, with the same exactly-one rule.
                        If ud.InItems.Count = 1 AndAlso TypeOf ud.InItems(0) Is Tube Then
                            ret = DirectCast(ud.InItems(0), Tube)
                        End If
                End Select
            End If

            Return ret

        End Function

#End Region

    End Class

End Namespace
