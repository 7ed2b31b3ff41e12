Imports Belnedex.DrawingObjects

Namespace DocumentObjects

    Partial Public Class TubingSystemConnection

#Region " 公開メソッド "

        ''' <summary>
        ''' 接続情報を更新します。
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Sub RefreshConnections()
            ' Rebuilds every In/Out link of the tubing system from the drawing geometry. InItems
            ' always means upstream and OutItems means downstream. Each link is written on both
            ' objects, so a change to one side must be mirrored on the other. When
            ' AfterEditEventCancel is set, nothing is cleared and the links from the previous run
            ' stay in place.
            If _tubingSystem.AfterEditEventCancel Then
                ' This return comes before _root.MainWindow is read and before any layer is
                ' touched. A cancelled refresh therefore changes neither the links nor the
                ' visibility of the tubing, branch and accessory layers, and TubingError keeps
                ' whatever value the previous run left.
                Exit Sub
            End If
            ' Every geometric lookup below goes through psw. Each search returns an SdoShape or
            ' Nothing, and the caller then tests the shape's Tag to reach the model object behind
            ' it. That is why the clearing stage first points every tube shape's Tag back at its
            ' own tube.
            Dim psw As PPGDSSdoWrapper = _root.MainWindow.SdoWrapper                    ' PPGDSSdoWrapper
            ' Held in a local because the tube searches at outdoor unit, indoor unit and ice
            ' storage unit pins all use this one tubing layer. The other searches in the method
            ' name their layer key in place.
            Dim reservedLayerKey As PpgGlobalModule.ReservedLayerKeys = PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing   ' 基本配管レイヤー

            ' mainT collects the tube the outdoor-side walk ends on. It becomes MainTube only on
            ' the general path when there are no triple branches.
            Dim mainT As Tube = Nothing                                                 ' 主配管
            ' When both starter flags are set, only outStarterFT is acted on. directIndoorFT
            ' matters only on the general path: it links indoor units straight off outdoor-side
            ' branches and skips the whole indoor-side pass.
            Dim outStarterFT As Boolean = False            '室外機スタート用のファンクションポイント有りフラグ
            ' Set only for UnitSize 850, 1120 or 1400 of the PAC UX4 group in 国内 mode. By then the
            ' indoor unit shapes have been given their two function points. It selects the path
            ' that starts from a single indoor unit and walks upstream.
            Dim inStarterFT As Boolean = False             '室内機スタート用のファンクションポイント有りフラグ
            ' Set by the four-unit GHP groups and by PAC UX4 size 1600. The direct links are made
            ' inside the multi-outdoor-unit merge loop, so a system with one outdoor unit and this
            ' flag ends the refresh with no indoor links at all.
            Dim directIndoorFT As Boolean = False          '分岐管から室内機へ直接接続するフラグ
            ' Open ends of the walk. Each entry pairs a point with the tubes whose far end lies
            ' there. The code reads Count 2 as two tubes meeting at a branch, and Count 1 as a
            ' single tube that may end on a reducer. The array is used for the outdoor side,
            ' cleared before the indoor side, and cleared again for ice storage units.
            Dim sdoPointAndCountArray As New PpgGlobalModule.SdoPointAndCountArray


#Region " 初期化 "
            ' With no outdoor units the method leaves before clearing anything. All links from the
            ' previous run remain, and TubingError is not touched.
            If _tubingSystem.OutdoorUnits.Count = 0 Then
                ' The jump lands at ExitSub, which lies after the layer restore. No layer
                ' visibility has been changed yet at this point, so there is nothing that would
                ' need putting back.
                GoTo ExitSub
            End If
            ' レイヤーを表示しておく
            Dim originalVisibility1 As Boolean = _tubingSystem.SdoPage.Layers(PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing).Visible
            ' Each of the three layers has its visibility saved and is then forced on for the
            ' length of the refresh. The tubing, branch and accessory searches below all run
            ' against these layers. The saved values are written back just before the ExitSub
            ' label.
            _tubingSystem.SdoPage.Layers(PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing).Visible = True
            Dim originalVisibility2 As Boolean = _tubingSystem.SdoPage.Layers(PpgGlobalModule.ReservedLayerKeys.Branch).Visible
            ' Branch images are searched on this layer in several places: where two tube ends meet
            ' during a merge, in the indoor-start walk, at the far end of the ice storage tubes,
            ' and when dangling HRBox outputs are paired with branches.
            _tubingSystem.SdoPage.Layers(PpgGlobalModule.ReservedLayerKeys.Branch).Visible = True
            Dim originalVisibility3 As Boolean = _tubingSystem.SdoPage.Layers(PpgGlobalModule.ReservedLayerKeys.Accessories).Visible
            ' Reducers, solenoid valves, safety shutoff valve kits and compound solenoid valves
            ' are all looked up as images on this accessory layer. Every crossing of an accessory
            ' in the walks below depends on it.
            _tubingSystem.SdoPage.Layers(PpgGlobalModule.ReservedLayerKeys.Accessories).Visible = True
            ' 室外機のクリア
            For Each unit As OutdoorUnit In _tubingSystem.OutdoorUnits
                ' Every list is cleared before any link is made, because most Add calls below do
                ' not check for duplicates. A second run without clearing would double every link.
                unit.InItems.Clear()
                unit.OutItems.Clear()
                ' ReducerConnected is set again only by the AutoCreationReducer step on the
                ' general path. After a refresh that took either starter path, every outdoor unit
                ' therefore reports False.
                unit.ReducerConnected = False   ' レデューサーを介しているか否かを表すブール値
            Next
            ' 室内機のクリア
            For Each unit As IndoorUnit In _tubingSystem.IndoorUnits
                ' Indoor unit inputs are rebuilt by the two starter paths, the direct indoor
                ' links, the triple branch outlets and the indoor pass. Some of these add with a
                ' Contains check and some without, so all of them rely on starting from empty
                ' lists.
                unit.InItems.Clear()
                unit.OutItems.Clear()
                ' Reset here so that only units chosen by the safety shutoff valve pass at the end
                ' carry a kit.
                unit.TargetSSV = Nothing
            Next
            ' 氷蓄熱ユニットのクリア
            For Each unit As IceThermalStorageUnit In _tubingSystem.IceThermalStorageUnits
                ' The ice storage pass clears these lists again before linking. That pass runs
                ' only when a MainTube is found on the general path without triple branches, so
                ' this clearing is what covers every other outcome.
                unit.InItems.Clear()
                unit.OutItems.Clear()
            Next
            ' 主配管フラグを全てリセット
            _tubingSystem.MainTubesClear()
            ' 配管のクリア
            For Each tb As Tube In _tubingSystem.Tubes
                ' Every tube starts as 2-way with the 2-way colour. Only the 3-way pass at the end
                ' changes that, and only when Is3way.
                tb.IsMainTube = False
                ' Set again only by the ice storage linking and merge steps further down.
                tb.IsConnectIceThermalStorageUnit = False
                ' Set again when a tube is linked to an outdoor unit on the starting paths, by the
                ' multi-unit branch merge and by the reducer steps that follow it. A tube touched
                ' by none of these ends the refresh unflagged.
                tb.IsConnectOutdoorUnit = False
                ' 配管は2wayにしておく
                tb.InItems.Clear()
                tb.OutItems.Clear()
                ' The colour is written on the drawing shape, not only on the model object. After
                ' this, only the Is3way pass at the end and the ice storage step that replaces
                ' MainTube write a tube colour again.
                tb.Shape.LineColor = PpgGlobalModule.SpgDrawingConfig.RefrigerantTube_2way
                tb.Type = PpgGlobalModule.TubeTypes._2Way
                ' In 海外版 mode, any bkHRBoxMaster held by a tube is disposed of and dropped on
                ' every refresh. An exception from Dispose is ignored, and the reference is
                ' cleared anyway.
                If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                    ' 海外用に使用しているメモリの開放
                    If tb.bkHRBoxMaster IsNot Nothing Then
                        Try
                            tb.bkHRBoxMaster.Dispose()
                        Catch ex As Exception

                        End Try
                        tb.bkHRBoxMaster = Nothing
                    End If
                End If

                If tb.Shape IsNot Nothing Then
                    ' Searches map a found shape back to its model object through Tag, so every
                    ' tube's shape points back at its tube before any search runs.
                    tb.Shape.Tag = tb
                End If
            Next

            ' 分岐管のクリア
            For Each brn As Branch In _tubingSystem.Branches
                ' Branch inputs and outputs are filled by many passes, several of which add
                ' without checking for duplicates. Every branch therefore has to start each
                ' refresh with empty lists.
                brn.InItems.Clear()
                brn.OutItems.Clear()
                ' The ice storage step gives an ice tube only to a branch whose flag is still
                ' False. The flag must therefore hold only the outdoor links made in this run, not
                ' those of an earlier refresh.
                brn.IsConnectOutdoorUnit = False
            Next
            ' ヘッダージョイントのクリア
            For Each hj As HeaderJoint In _tubingSystem.HeaderJoints
                ' Header joints are cleared again in their own pass. That pass runs only on the
                ' general path when there are no triple branches, so on every other path this
                ' clearing is what leaves them empty.
                hj.InItems.Clear()
                hj.OutItems.Clear()
            Next
            '電磁弁のクリア
            For Each sv As SolenoidValve In _tubingSystem.SolenoidValves
                ' Solenoid valves have no pass of their own. They are linked only when a walk from
                ' a header joint input, from an indoor unit, or from an indoor-side branch reaches
                ' one at a tube end.
                sv.InItems.Clear()
                sv.OutItems.Clear()
            Next
            '複合電磁弁のクリア
            For Each csv As CompoundSolenoidValve In _tubingSystem.CompoundSolenoidValves
                csv.InItems.Clear()
                csv.OutItems.Clear()
                ' Out3WayTube is assigned only in the GHPSupport correction near the end of the
                ' general path. It therefore stays Nothing whenever that step does not run, or
                ' when a valve has no tube on either 3-way port.
                csv.Out3WayTube = Nothing
            Next
            '安全遮断弁キットのクリア
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                ' Kits are cleared only in 国内 mode. The indoor pass follows a kit only while the
                ' kit's output list is empty, so in other modes a kit that already has outputs is
                ' not walked through again.
                For Each unit As SafetyShutoffValveKit In _tubingSystem.SafetyShutoffValveKits
                    unit.InItems.Clear()
                    unit.OutItems.Clear()
                Next
            End If
            'HRBoxのクリア
            If _root.HRBoxSupported Then
                ' The HRBox pass and the HRBox correction near the end are gated on HRBoxSupported
                ' in the same way. Without that support, HRBox lists are neither cleared nor
                ' rebuilt by this method.
                For Each box As HRBox In _tubingSystem.HRBoxes
                    box.InItems.Clear()
                    box.OutItems.Clear()
                    box.Out3WayTube = Nothing
                Next
            End If
            ' レデューサーのクリア
            For Each unit As Reducer In _tubingSystem.Reducers
                ' Reducers gain links from the outdoor merges, the header joint walk, the HRBox
                ' walk, the indoor walks and the indoor-start path. Several of those add without a
                ' Contains check, so every reducer must start empty.
                unit.InItems.Clear()
                unit.OutItems.Clear()
            Next
            ' Without an outdoor unit division the method stops here, with all links cleared and
            ' TubingError not yet set.
            If _tubingSystem.OutdoorUnitDivision Is Nothing Then
                ' The division is read later for AutoCreationReducer, for Is3way and as the
                ' fallback source of the ice storage mode key. The connection passes that follow
                ' all depend on it being present.
                GoTo ExitSub
            End If
            ' TubingError stays True until the end of the connection pass. If an exception escapes
            ' in between, it is left True.
            _tubingSystem.TubingError = True
#End Region

            ' The group key only sets the three flags, and every case acts only in 国内 mode. Any
            ' other group leaves all three False and takes the general path.
            Select Case _tubingSystem.GroupKey
                ' These three group keys choose the outdoor-start path in 国内 mode, whatever the
                ' number of outdoor units or indoor units in the system.
                Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_M1ダクト32_40馬力, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_M1ダクト40馬力, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_マルチ_リニューアル32HP
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        outStarterFT = True
                    End If

                Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_M1_Wマルチ60馬力, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_Wマルチ_リニューアル60HP
#Region " GHP W-ダクト60型式 "
                    If (_root.ApplicationMode = Root.ApplicationModeKeys.国内) Then
                        ' Exactly four outdoor units are needed. With any other count this group
                        ' takes the general path without direct indoor links.
                        If (_tubingSystem.OutdoorUnits.Count = 4) Then
                            directIndoorFT = True
                        End If
                    End If
#End Region

                ' Eleven group keys share one rule, and that rule is keyed only on how many
                ' outdoor units the system has.
                Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_大容量, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_大容量ダクト_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1大容量, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1大容量_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大容量, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大容量_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1大容量, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1大容量_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2大容量_リニューアル

#Region " GHP 大容量 W-ダクト型式 "
                    If (_root.ApplicationMode = Root.ApplicationModeKeys.国内) Then
                        ' Two outdoor units select the outdoor-start path and four select direct
                        ' indoor links. Three, or any other count, sets neither flag.
                        Select Case _tubingSystem.OutdoorUnits.Count
                            Case 2
                                outStarterFT = True
                            Case 4
                                directIndoorFT = True
                        End Select
                    End If
#End Region
                ' For this group the choice depends on SetOutdoorUnit.UnitSize. The indoor unit
                ' shapes may have their function points rewritten before any search runs, so the
                ' indoor-start search further down reads the new points.
                Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル
#Region " PAC UX4シリーズ 設備用 "
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        ' With no SetOutdoorUnit, no flag is set for this group.
                        If Not _tubingSystem.SetOutdoorUnit Is Nothing Then
                            ' Any UnitSize other than 850, 1120, 1400 or 1600 sets no flag and
                            ' leaves the indoor shapes exactly as they are.
                            Select Case _tubingSystem.SetOutdoorUnit.UnitSize
                                ' For sizes 850, 1120 and 1400, each indoor unit that does not
                                ' already have exactly two function points gets two, 20 units
                                ' either side of its pin. A pin at (500, 300) gives (480, 300) and
                                ' (520, 300). This edits the drawing shapes themselves, not just
                                ' the links.
                                Case 850, 1120, 1400
                                    ' 同時に冷房を行うことは出来ない。
                                    ' あるいは、同時に冷房を行うことが出来る室内機は1台に限られる
                                    If _tubingSystem.IndoorUnits.Count > 0 Then
                                        For Each unit As IndoorUnit In _tubingSystem.IndoorUnits
                                            ' Units that already have two function points are left
                                            ' as they are, whatever their spacing.
                                            If unit.Shape.FunctionPoints.Count <> 2 Then
                                                ' Clearing first means the shape ends with exactly
                                                ' the two points added next, whatever number it had
                                                ' before. A shape with one point or with three
                                                ' points is rewritten in the same way.
                                                unit.Shape.FunctionPoints.Clear()
                                                ' Both points are ConnectPoint entries on the pin's
                                                ' Y, and only X differs. The remaining arguments are
                                                ' the same for every function point added in this
                                                ' method.
                                                unit.Shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, unit.Shape.Pin.X - 20, unit.Shape.Pin.Y, 0, False, False, "")
                                                unit.Shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, unit.Shape.Pin.X + 20, unit.Shape.Pin.Y, 0, False, False, "")
                                                ' Refresh is called only for shapes whose points
                                                ' were replaced. Indoor shapes that already had two
                                                ' points are not redrawn here.
                                                unit.Shape.Refresh()
                                            End If
                                        Next
                                    End If
                                    ' Set even when the system has no indoor units. The
                                    ' indoor-start path then makes no links, because it acts only
                                    ' when there is exactly one indoor unit.
                                    inStarterFT = True
                                ' Size 1600 uses a spacing of 10, so a pin at (500, 300) gives
                                ' (490, 300) and (510, 300). It selects direct indoor links
                                ' instead of the indoor-start path.
                                Case 1600
                                    ' 室内機を2台同時に冷房を行なうことが出来る
                                    If _tubingSystem.IndoorUnits.Count > 0 Then
                                        For Each unit As IndoorUnit In _tubingSystem.IndoorUnits
                                            If unit.Shape.FunctionPoints.Count <> 2 Then
                                                unit.Shape.FunctionPoints.Clear()
                                                ' The same rewrite as for the smaller sizes, with
                                                ' half the spacing between the two points.
                                                unit.Shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, unit.Shape.Pin.X - 10, unit.Shape.Pin.Y, 0, False, False, "")
                                                unit.Shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, unit.Shape.Pin.X + 10, unit.Shape.Pin.Y, 0, False, False, "")
                                                unit.Shape.Refresh()
                                            End If
                                        Next
                                    End If
                                    ' The general path never reads indoor function points. With
                                    ' this flag, an indoor unit is found instead by an image
                                    ' search at the far end of a tube leaving an outdoor-side
                                    ' branch.
                                    directIndoorFT = True
                            End Select
                        End If
                    End If
#End Region

            End Select

            ' Only one of the three paths runs. The two starter paths skip everything in the
            ' general path: triple branches, header joints, valves, HRBoxes, ice storage units,
            ' main tube caching and the compound valve correction.
            If outStarterFT Then
#Region " 主配管 - 出口側 "

                ' outStarterFT is only ever set inside 国内 checks, so this test is never False when
                ' it is reached.
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then

                    ' Each outdoor unit is handled on its own. Its tube is linked, and an indoor
                    ' unit at the tube's far end is linked to that tube. Branches, reducers and
                    ' further tubes are not followed on this path, and MainTube is not assigned.
                    For Each unit As OutdoorUnit In _tubingSystem.OutdoorUnits
                        ' 室外機のファンクションポイントと重なる管を検索する
                        Dim tubeShape As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, unit.Shape.Pin, reservedLayerKey, SdoShapeTypes.直角ポリライン, Nothing)

                        ' No shape at the pin, or a shape whose Tag is not a Tube, leaves this
                        ' outdoor unit with no outputs and no indoor link.
                        If Not tubeShape Is Nothing AndAlso TypeOf tubeShape.Tag Is Tube Then
                            Dim t As Tube = CType(tubeShape.Tag, Tube)
                            unit.OutItems.Add(t)        ' 室外機の下流側を接続
                            t.InItems.Add(unit)         ' 管の上流側を接続
                            t.IsConnectOutdoorUnit = True       ' 管が室外機に接続中である事を表す
                            ' The far end of a tube is always found this way: take vertex 0, and
                            ' if it is the point already known, take the last vertex instead. A
                            ' tube from (0, 0) to (40, 0) reached at (0, 0) gives (40, 0).
                            Dim tpt As SdoPoint = tubeShape.Vertexes.Item(0)        ' 管に於ける室外機との接続点
                            If tpt.Identical(unit.Shape.Pin) = True Then
                                tpt = tubeShape.Vertexes.Item(tubeShape.Vertexes.Count - 1)
                            End If
                            '管に接する室内機の検索
                            Dim indoorShape As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, tpt, PpgGlobalModule.ReservedLayerKeys.Unit, SdoShapeTypes.イメージ, Nothing)
                            If Not indoorShape Is Nothing AndAlso TypeOf indoorShape.Tag Is IndoorUnit Then
                                Dim indoor As IndoorUnit = CType(indoorShape.Tag, IndoorUnit)
                                ' The Contains check keeps one tube from being listed twice among
                                ' the indoor unit's inputs when the same tube is reached from more
                                ' than one outdoor unit.
                                If indoor.InItems.Contains(t) = False Then
                                    indoor.InItems.Add(t)
                                End If
                                t.OutItems.Add(indoor)
                            End If
                        End If
                    Next

                End If

#End Region

            ElseIf inStarterFT Then
#Region " 主配管 - 入口側 "
                ' 主配管のファンクションポイントは室内機にしかない
                If (_root.ApplicationMode = Root.ApplicationModeKeys.国内) Then
                    ' The indoor-start path runs only with exactly one indoor unit. With none or
                    ' several, only the clearing above takes effect, and the method still ends
                    ' with TubingError False.
                    If (_tubingSystem.IndoorUnits.Count = 1) Then

                        '室内機
                        Dim indoor As IndoorUnit = _tubingSystem.IndoorUnits.ItemAt(0)
                        ' brn is fixed by the first function point whose tube ends on a branch
                        ' pin. Once brn is set, the branch search is not repeated for later
                        ' function points.
                        Dim brn As Branch = Nothing
                        ' Each function point of the single indoor unit is tried in order. After
                        ' the PAC rewrite above there are two of them.
                        For Each fp As SdoFunctionPoint In indoor.Shape.FunctionPoints
                            '管の検索
                            Dim tubeShape As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, fp.Location, reservedLayerKey, SdoShapeTypes.直角ポリライン, Nothing)
                            ' A point whose search finds nothing, or whose shape has a Tag that is
                            ' not a Tube, adds no link for that point.
                            If Not tubeShape Is Nothing AndAlso TypeOf tubeShape.Tag Is Tube Then
                                Dim tb As Tube = CType(tubeShape.Tag, Tube)
                                tb.OutItems.Add(indoor)       '配管の下流に室内機
                                indoor.InItems.Add(tb)        '室内機の上流に配管
                                Dim tPoint As SdoPoint = tubeShape.Vertexes.Item(0)        '配管の接続点
                                If tPoint.Identical(fp.Location) Then
                                    tPoint = tubeShape.Vertexes.Item(tubeShape.Vertexes.Count - 1)
                                End If
                                '管に接続している分岐管を検索
                                If brn Is Nothing Then
                                    ' The branch is matched by pin identity with the tube's far
                                    ' end, taking the first in Branches order, rather than by a
                                    ' layer search.
                                    For Each shp As Branch In _tubingSystem.Branches
                                        If shp.Shape.Pin.Identical(tPoint) Then
                                            brn = shp
                                            Exit For
                                        End If
                                    Next
                                End If
                                If Not brn Is Nothing Then
                                    brn.OutItems.Add(tb)
                                    tb.InItems.Add(brn)
                                End If

                            End If

                        Next
                        '室内機に接続する分岐管がある時
                        If Not brn Is Nothing Then

                            '室内機への主管としての最後の配管
                            Dim lastTube As Tube = Nothing
                            '最後の配管を親とした分岐管
                            Dim lastBranch As Branch = Nothing
                            '配管の検索(分岐管と接続する配管)
                            For Each tb As Tube In _tubingSystem.Tubes
                                ' Tubes touching the branch pin that are not already its outputs
                                ' are taken as its inputs. The far end of such a tube decides
                                ' whether the walk ends at another branch or goes on through a
                                ' reducer.
                                If tb.Shape.Vertexes.Contains(brn.Shape.Pin, True) Then
                                    ' The function-point loop has already made the indoor-side
                                    ' tubes outputs of brn. This test therefore leaves only the
                                    ' tubes reaching brn from upstream.
                                    If Not brn.OutItems.Contains(tb) Then
                                        '配管が分岐管の下流にない時
                                        brn.InItems.Add(tb)                            '分岐管の上流に配管
                                        tb.OutItems.Add(brn)                           '配管の下流に分岐管
                                        Dim tPoint As SdoPoint = tb.Shape.Vertexes.Item(0)        '配管の他方の接続点
                                        If tPoint.Identical(brn.Shape.Pin) Then
                                            tPoint = tb.Shape.Vertexes.Item(tb.Shape.Vertexes.Count - 1)
                                        End If

                                        ' A branch at the far end ends the search: that tube
                                        ' becomes lastTube, and lastBranch is the branch feeding
                                        ' it.
                                        For Each b As Branch In _tubingSystem.Branches
                                            ' Branches are scanned in list order. The first branch
                                            ' whose pin is identical to the far end is linked as
                                            ' the tube's input.
                                            If b.Shape.Pin.Identical(tPoint) Then
                                                tb.InItems.Add(b)                         '配管の上流に分岐管
                                                b.OutItems.Add(tb)                        '分岐管の下流に配管
                                                lastBranch = b
                                                Exit For
                                            End If
                                        Next

                                        'レデューサへの接続を探す
                                        If lastBranch Is Nothing Then
                                            ' Every reducer is compared with the far end, and the
                                            ' loop stops as soon as one reducer has led on to a
                                            ' branch.
                                            For Each red As Reducer In _tubingSystem.Reducers
                                                If red.Shape.Pin.Identical(tPoint) Then
                                                    tb.InItems.Add(red)               '配管の上流にレデューサ
                                                    red.OutItems.Add(tb)              'レデューサの下流に配管
                                                    ' The tube from brn to the reducer is flagged as
                                                    ' main here. The tube beyond the reducer becomes
                                                    ' lastTube, and it is flagged again when MainTube is
                                                    ' set.
                                                    tb.IsMainTube = True
                                                    'レデューサと接続する配管を探す
                                                    For Each t As Tube In _tubingSystem.Tubes
                                                        ' The reducer's other tube is any tube other than tb
                                                        ' whose vertexes contain the reducer pin. It is
                                                        ' found with the same Contains call as the
                                                        ' branch-pin test.
                                                        If Not tb Is t AndAlso t.Shape.Vertexes.Contains(red.Shape.Pin, True) Then
                                                            red.InItems.Add(t)      'レデューサーの上流に配管
                                                            t.OutItems.Add(red)     '配管の下流にレデューサー
                                                            tPoint = t.Shape.Vertexes.Item(0)   '配管の他方の接続点
                                                            If tPoint.Identical(red.Shape.Pin) Then
                                                                tPoint = t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 1)
                                                            End If
                                                            'レデューサに接続する分岐管を探す
                                                            For Each b As Branch In _tubingSystem.Branches
                                                                If b.Shape.Pin.Identical(tPoint) Then
                                                                    t.InItems.Add(b)    '配管の上流に分岐管
                                                                    b.OutItems.Add(t)   '分岐管の下流に配管
                                                                    lastBranch = b
                                                                    lastTube = t
                                                                    Exit For
                                                                End If
                                                            Next
                                                        End If

                                                        ' Ends the tube scan once this reducer has led to a
                                                        ' branch.
                                                        If lastBranch IsNot Nothing Then
                                                            Exit For
                                                        End If
                                                    Next
                                                End If

                                                ' Ends the reducer scan for the same reason, so one
                                                ' reducer at most is crossed per tube.
                                                If lastBranch IsNot Nothing Then
                                                    Exit For
                                                End If
                                            Next
                                            ' Continue For moves on to the next tube at the branch
                                            ' pin even when the reducer path has already set
                                            ' lastBranch.
                                            Continue For

                                        Else
                                            ' The tube is kept as lastTube, and the scan of tubes
                                            ' at the branch pin stops here.
                                            lastTube = tb
                                            Exit For
                                        End If

                                    End If
                                End If
                            Next

                            ' When no upstream tube could be traced, MainTube is left unset and
                            ' the outdoor units are not linked on this path.
                            If Not lastTube Is Nothing Then
                                ' On this path MainTube is set only here. The mainT assignment of
                                ' the general path is never reached from the indoor-start branch.
                                lastTube.IsMainTube = True
                                _tubingSystem.MainTube = lastTube

                                '最後の配管に室外機(もしくは、複数の室外機)が接続している場合
                                For Each unit As OutdoorUnit In _tubingSystem.OutdoorUnits
                                    Dim tubeShape As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, unit.Shape.Pin, reservedLayerKey, SdoShapeTypes.直角ポリライン, Nothing)
                                    If Not tubeShape Is Nothing AndAlso TypeOf tubeShape.Tag Is Tube Then
                                        Dim t As Tube = CType(tubeShape.Tag, Tube)
                                        t.IsConnectOutdoorUnit = True
                                        t.InItems.Add(unit)
                                        unit.OutItems.Add(t)
                                        Dim tPoint As SdoPoint = tubeShape.Vertexes.Item(0)     ' 配管に於ける室外機との接続点
                                        If tPoint.Identical(unit.Shape.Pin) = True Then
                                            tPoint = tubeShape.Vertexes.Item(tubeShape.Vertexes.Count - 1)
                                        End If
                                        '管と室外機が接続する分岐管を探す
                                        For Each ob As Branch In _tubingSystem.Branches
                                            ' Takes the first branch in Branches order whose pin
                                            ' is identical to the far end.
                                            If ob.Shape.Pin.Identical(tPoint) Then
                                                ob.InItems.Add(t)
                                                t.OutItems.Add(ob)
                                                ob.IsConnectOutdoorUnit = True
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Next

                                '主配管から枝管全てをヘッダーフラグの特定
                                Dim tmpTube As Tube = Nothing
                                ' lastTube is only ever assigned together with a lastBranch that
                                ' is not Nothing. tmpBranch is therefore set on the first pass of
                                ' the walk that follows.
                                Dim tmpBranch As Branch = lastBranch
                                ' Walks from lastBranch through a chain of branches. At each
                                ' branch, the next input is the unlinked tube whose far end lies
                                ' strictly left of the branch pin and on exactly the same Y. With
                                ' a branch pin at (100, 50), a far end at (60, 50) qualifies, but
                                ' (60, 51) and (140, 50) do not.
                                Do
                                    '分岐管と接続する分岐管
                                    For Each t As Tube In _tubingSystem.Tubes
                                        ' tmpTube is reset for every tube, so after the loop it is
                                        ' set only when the loop left through a match.
                                        tmpTube = Nothing
                                        If t.Shape.Vertexes.Contains(tmpBranch.Shape.Pin, True) Then
                                            ' Tubes already linked to tmpBranch in either
                                            ' direction are skipped. This keeps the walk from
                                            ' stepping back along the tube it arrived on.
                                            If Not tmpBranch.InItems.Contains(t) AndAlso Not tmpBranch.OutItems.Contains(t) Then
                                                Dim tPoint As SdoPoint = t.Shape.Vertexes.Item(0)   '次の分岐管の接続点
                                                If tPoint.Identical(tmpBranch.Shape.Pin) Then
                                                    tPoint = t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 1)
                                                End If

                                                '次の分岐管を探す
                                                If tPoint.X < tmpBranch.Shape.Pin.X AndAlso tPoint.Y = tmpBranch.Shape.Pin.Y Then
                                                    tmpTube = t
                                                    tmpBranch.InItems.Add(t)
                                                    t.OutItems.Add(tmpBranch)
                                                    ' The next branch is found by an image search at the
                                                    ' far end, unlike the pin comparisons used elsewhere
                                                    ' on this path.
                                                    Dim nextBranchShape As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, tPoint, PpgGlobalModule.ReservedLayerKeys.Branch, SdoShapeTypes.イメージ, Nothing)
                                                    If Not nextBranchShape Is Nothing AndAlso Not nextBranchShape.Tag Is Nothing AndAlso TypeOf nextBranchShape.Tag Is Branch Then
                                                        tmpBranch = CType(nextBranchShape.Tag, Branch)
                                                        ' The same tube is linked as the next branch's
                                                        ' output. Each step therefore places one tube
                                                        ' between two branches, with the branch further to
                                                        ' the left upstream.
                                                        tmpBranch.OutItems.Add(t)
                                                        t.InItems.Add(tmpBranch)
                                                        Exit For
                                                    End If
                                                    ' A matching tube with no branch at its far end is
                                                    ' still linked, and then the walk ends.
                                                    tmpBranch = Nothing
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    Next

                                    ' The walk also stops when no tube qualifies; there is no
                                    ' other limit on its length.
                                    If tmpTube Is Nothing Then
                                        Exit Do
                                    End If

                                Loop While tmpBranch IsNot Nothing
                            End If

                        End If

                    End If

                End If

#End Region

            Else
#Region " 主配管 - 出口、入口側共にない場合 "

                ' General path. Each outdoor unit's tube is linked, and its far end is recorded as
                ' an open end.
                For Each unit As OutdoorUnit In _tubingSystem.OutdoorUnits
                    ' 室外機のファンクションポイントと重なる管を検索する
                    Dim tubeShape As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, unit.Shape.Pin, reservedLayerKey, SdoShapeTypes.直角ポリライン, Nothing)
                    If Not tubeShape Is Nothing AndAlso TypeOf tubeShape.Tag Is Tube Then
                        Dim t As Tube = CType(tubeShape.Tag, Tube)
                        unit.OutItems.Add(t)
                        t.InItems.Add(unit)
                        t.IsConnectOutdoorUnit = True
                        ' 室外機が１台の時、この管を主管に暫定指定する
                        If _tubingSystem.OutdoorUnits.Count = 1 Then
                            ' With two or more outdoor units no tube is flagged here. In that case
                            ' mainT, set during the merges, takes this role.
                            t.IsMainTube = True
                        End If

                        ' 接続ポイントの記録
                        With tubeShape.Vertexes.Item(0)
                            ' 管の始点に室外機、あるいは、終点に室外機
                            If .Identical(unit.Shape.Pin) Then
                                sdoPointAndCountArray.Add(tubeShape.Vertexes.Item(tubeShape.Vertexes.Count - 1), t)
                            Else
                                ' Vertex 0 is recorded whenever it is not identical to the outdoor
                                ' pin. Tubes from different outdoor units that end at the same
                                ' point share one entry, which gives the Count 2 the merge loop
                                ' looks for.
                                sdoPointAndCountArray.Add(tubeShape.Vertexes.Item(0), t)
                            End If
                        End With

                    End If
                Next

                ' With more than one outdoor unit, open ends are merged until nothing changes.
                ' Count 2 is read as two outdoor tubes meeting at a branch, and Count 1 as a
                ' single tube that may end on a reducer. Points with three or more tubes are never
                ' processed.
                If _tubingSystem.OutdoorUnits.Count > 1 Then
#Region " 初期動作部分 "
                    ' 室外機複数の場合
                    Dim restartSearch As Boolean = False
                    ' Every successful step removes the merged point, adds the far end of the
                    ' onward tube, and restarts from index 0, because the array has changed under
                    ' the loop. The loop ends after a full pass in which no step is taken. A point
                    ' whose branch or reducer has no onward tube stays in the array.
                    Do
                        ' Cleared at the top of each pass. Only a successful step sets it again,
                        ' so a pass that changes nothing ends the loop.
                        restartSearch = False
                        ' The bound is fixed when the For begins. Every step that edits the array
                        ' therefore leaves the For at once with Exit For, before an index could
                        ' pass the new end.
                        For i As Integer = 0 To sdoPointAndCountArray.Count - 1

                            Dim c As PpgGlobalModule.SdoPointAndCount = sdoPointAndCountArray.Item(i)
                            If c.Count = 2 Then
                                ' Only a branch image at exactly this point counts. A Count 2
                                ' point with no branch, or with a tag that is not a Branch, stays
                                ' in the array and is passed over on every later pass.
                                Dim branchShape As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, c.Point, PpgGlobalModule.ReservedLayerKeys.Branch, SdoShapeTypes.イメージ, Nothing)
                                If Not branchShape Is Nothing Then
                                    If TypeOf branchShape.Tag Is Branch Then
                                        Dim brn As Branch = CType(branchShape.Tag, Branch)
                                        ' Countが2なので、２つの配管は分岐管の上流になる

                                        For Each obj As Object In c.Tags
                                            ' Every tag becomes a branch input before its type is
                                            ' checked. Only Tube tags get the reverse link and the
                                            ' outdoor flag.
                                            brn.InItems.Add(obj)
                                            If TypeOf obj Is Tube Then
                                                With CType(obj, Tube)
                                                    .OutItems.Add(brn)
                                                    .IsConnectOutdoorUnit = True
                                                End With
                                            End If
                                        Next
                                        brn.IsConnectOutdoorUnit = True

                                        '分岐管から主菅への接続
                                        Dim nextTubeShape As SdoShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, c.Point, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, brn.InItems)
                                        If Not nextTubeShape Is Nothing Then
                                            Dim tb As Tube = CType(nextTubeShape.Tag, Tube)
                                            ' 分岐管の上流に
                                            tb.InItems.Add(brn)
                                            ' mainT always follows the latest merge. After all
                                            ' merges it is the tube leaving the last branch, or
                                            ' the tube entering the last reducer.
                                            mainT = tb
                                            '分岐管から主管への流れ
                                            brn.OutItems.Add(tb)
                                            ' 分岐管からの出口となる配管の他方の接続点とこの配管を登録する
                                            Dim newPoint As SdoPoint
                                            If nextTubeShape.Vertexes.Item(0).Identical(c.Point) Then
                                                newPoint = nextTubeShape.Vertexes.Item(nextTubeShape.Vertexes.Count - 1)
                                            Else
                                                newPoint = nextTubeShape.Vertexes.Item(0)
                                            End If
                                            ' Worked example: tubes from two outdoor units end at
                                            ' (200, 100), giving Count 2. The branch there takes
                                            ' both, and the onward tube to (200, 300) is found.
                                            ' Then (200, 300) is added with that tube and (200,
                                            ' 100) is removed.
                                            sdoPointAndCountArray.Add(newPoint, tb)
                                            ' 分岐管が存在するポイントのデータは消す
                                            sdoPointAndCountArray.Remove(c.Point)


                                            ' With directIndoorFT, an indoor unit at the far end
                                            ' of the tube leaving the branch is linked straight to
                                            ' that tube.
                                            If directIndoorFT Then

                                                '室内機を接続
                                                Dim indoor As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, newPoint, PpgGlobalModule.ReservedLayerKeys.Unit, SdoShapeTypes.イメージ, Nothing)
                                                If Not indoor Is Nothing Then
                                                    If TypeOf indoor.Tag Is IndoorUnit Then
                                                        Dim unit As IndoorUnit = CType(indoor.Tag, IndoorUnit)
                                                        ' On the directIndoorFT path these are the only
                                                        ' links that give an indoor unit an input, because
                                                        ' the indoor pass and the triple branch outlets are
                                                        ' both skipped.
                                                        unit.InItems.Add(tb)
                                                        tb.OutItems.Add(unit)
                                                    End If
                                                End If

                                            End If


                                            ' フラグをTrueにすることで、最初からまた始められる
                                            restartSearch = True
                                            Exit For
                                        End If
                                    End If
                                End If
                            ElseIf c.Count = 1 Then
                                ' A Count 1 point with no reducer image there stays in the array
                                ' untouched. One example is a tube ending on a branch that no
                                ' second outdoor tube reached.
                                Dim accessoriesShape As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, c.Point, PpgGlobalModule.ReservedLayerKeys.Accessories, SdoShapeTypes.イメージ, Nothing)
                                If Not accessoriesShape Is Nothing AndAlso TypeOf accessoriesShape.Tag Is Reducer Then
                                    Dim red As Reducer = CType(accessoriesShape.Tag, Reducer)
                                    For Each obj As Object In c.Tags
                                        ' As with branches, each tag is added to the reducer's
                                        ' inputs before any type check is made.
                                        red.InItems.Add(obj)
                                        ' mainT is cast before the TypeOf check. Every tag added
                                        ' to the array on this path is a Tube, so the cast holds.
                                        mainT = CType(obj, Tube)
                                        If TypeOf obj Is Tube Then
                                            With CType(obj, Tube)
                                                .OutItems.Add(red)
                                                ' Only tubes whose first input is an outdoor unit
                                                ' are flagged here. The single-outdoor-unit loop
                                                ' below flags every tube that enters a reducer.
                                                If .InItems.Count > 0 Then
                                                    If TypeOf .InItems.Item(0) Is OutdoorUnit Then
                                                        .IsConnectOutdoorUnit = True
                                                    End If
                                                End If
                                            End With
                                        End If
                                    Next
                                    ' Worked example: the tube leaving a branch ends on a reducer
                                    ' at (200, 300) with Count 1. The reducer takes that tube as
                                    ' input and mainT is set to that same tube. The reducer's
                                    ' onward tube is then pushed with its far end. mainT therefore
                                    ' stays on the tube before the reducer, not the one after it.
                                    Dim nextTubeShape As SdoShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, c.Point, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, red.InItems)
                                    If Not nextTubeShape Is Nothing Then
                                        Dim nextTube As Tube = CType(nextTubeShape.Tag, Tube)
                                        nextTube.InItems.Add(red)
                                        red.OutItems.Add(nextTube)
                                        ' 主配管を見つけたので、最初からやり直す
                                        Dim newPoint As SdoPoint
                                        If nextTubeShape.Vertexes.Item(0).Identical(c.Point) Then
                                            newPoint = nextTubeShape.Vertexes.Item(nextTubeShape.Vertexes.Count - 1)
                                        Else
                                            newPoint = nextTubeShape.Vertexes.Item(0)
                                        End If
                                        ' The new end is added before the old point is removed. If
                                        ' no onward tube is found, the reducer keeps its input,
                                        ' and the point stays in the array and is skipped on later
                                        ' passes.
                                        sdoPointAndCountArray.Add(newPoint, nextTube)
                                        sdoPointAndCountArray.Remove(c.Point)

                                        ' フラグをTrueにすることで、最初からまた始められる
                                        restartSearch = True
                                        Exit For
                                    End If

                                End If
                            End If
                        Next
                    Loop While restartSearch = True
#End Region
                ElseIf _tubingSystem.OutdoorUnits.Count = 1 Then
#Region " 初期動作部分 "

                    ' こちらのルーチンは室外機が一台の時の処理を行う
                    Dim restartSearch As Boolean
                    ' Single outdoor unit: only reducers are followed, since there are no outdoor
                    ' tubes to merge at a branch. Each reducer step replaces the open end with the
                    ' far end of the tube beyond the reducer and restarts.
                    Do
                        ' Same restart pattern as the multi-unit loop: a pass that makes no
                        ' reducer step ends the loop.
                        restartSearch = False
                        ' With one outdoor unit the array holds at most one entry. The start adds
                        ' one point at most, and every step adds one point and removes another.
                        For i As Integer = 0 To sdoPointAndCountArray.Count - 1

                            Dim c As PpgGlobalModule.SdoPointAndCount = sdoPointAndCountArray.Item(i)
                            If c.Count = 1 Then
                                Dim accessoriesShape As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, c.Point, PpgGlobalModule.ReservedLayerKeys.Accessories, SdoShapeTypes.イメージ, Nothing)
                                If Not accessoriesShape Is Nothing AndAlso TypeOf accessoriesShape.Tag Is Reducer Then
                                    Dim red As Reducer = CType(accessoriesShape.Tag, Reducer)
                                    For Each obj As Object In c.Tags
                                        red.InItems.Add(obj)
                                        ' As in the loop above, every tag on this path is a Tube,
                                        ' so the cast ahead of the TypeOf check holds.
                                        mainT = CType(obj, Tube)
                                        If TypeOf obj Is Tube Then
                                            With CType(obj, Tube)
                                                .OutItems.Add(red)
                                                .IsConnectOutdoorUnit = True
                                            End With
                                        End If
                                    Next
                                    Dim nextTubeShape As SdoShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, c.Point, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, red.InItems)
                                    If Not nextTubeShape Is Nothing Then
                                        Dim nextTube As Tube = CType(nextTubeShape.Tag, Tube)
                                        'レデューサーと接続する配管
                                        nextTube.InItems.Add(red)                       ' 配管の上流にレデューサ

                                        red.OutItems.Add(nextTube)                      ' レデューサの下流に配管
                                        ' 主配管を見つけたので、最初からやり直す
                                        Dim newPoint As SdoPoint
                                        If nextTubeShape.Vertexes.Item(0).Identical(c.Point) Then
                                            newPoint = nextTubeShape.Vertexes.Item(nextTubeShape.Vertexes.Count - 1)
                                        Else
                                            newPoint = nextTubeShape.Vertexes.Item(0)
                                        End If
                                        sdoPointAndCountArray.Add(newPoint, nextTube)
                                        sdoPointAndCountArray.Remove(c.Point)
                                        ' フラグをTrueにすることで、最初からまた始められる
                                        restartSearch = True
                                        Exit For
                                    End If

                                End If
                            End If
                        Next
                    Loop While restartSearch
#End Region
                End If

                '室外機のレデューサー接続を設定する
                If _tubingSystem.OutdoorUnitDivision.AutoCreationReducer Then
                    ' AutoCreationReducer comes from the system's own division. The division of
                    ' SetOutdoorUnit is consulted only for the ice storage mode key further down.
                    For Each shape As Reducer In _tubingSystem.Reducers
                        ' The tube is searched at the reducer pin. Only when that tube's first
                        ' input is an outdoor unit is the unit marked, so a reducer further from
                        ' the outdoor unit does not mark anything.
                        Dim tbS As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, shape.Shape.Pin, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, SdoShapeTypes.直角ポリライン, Nothing)
                        ' 管にレデューサがある場合を指定する
                        If Not tbS Is Nothing AndAlso TypeOf tbS.Tag Is Tube Then
                            Dim tmpTube As Tube = CType(tbS.Tag, Tube)

                            If tmpTube.InItems.Count > 0 Then
                                If TypeOf tmpTube.InItems.Item(0) Is OutdoorUnit Then
                                    CType(tmpTube.InItems.Item(0), OutdoorUnit).ReducerConnected = True
                                End If
                            End If
                        End If
                    Next
                End If

                ' Points from the outdoor-side walk are dropped here. From now on the array
                ' collects the upstream ends of indoor-side chains.
                sdoPointAndCountArray.Clear()
                ' With directIndoorFT everything below is skipped: triple branches, header joints,
                ' valves, HRBoxes, indoor links, ice storage units and the compound valve
                ' correction. MainTube is then never assigned from mainT.
                If directIndoorFT = False Then

#Region " 3way管の接続 "
                    ' Function point 0 of a triple branch is its inlet. The points from Out1 up to
                    ' key value 3 are its outlets.
                    For Each shape As TripleBranch In _tubingSystem.TripleBranches
                        Dim p As SdoPoint
                        Dim ts As SdoShape
                        ' Triple branches were not emptied in the clearing stage. Their lists are
                        ' therefore emptied here, just before they are rebuilt.
                        shape.InItems.Clear()
                        shape.OutItems.Clear()
                        p = shape.Shape.FunctionPoints.Item(0).Location
                        ts = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, p, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing)
                        If Not ts Is Nothing AndAlso TypeOf ts.Tag Is Tube Then
                            Dim t As Tube = CType(ts.Tag, Tube)
                            t.OutItems.Add(shape)
                            shape.InItems.Add(t)
                            Dim p2 As SdoPoint
                            If ts.Vertexes.Item(0).Identical(p) Then
                                p2 = ts.Vertexes.Item(ts.Vertexes.Count - 1)
                            Else
                                p2 = ts.Vertexes.Item(0)
                            End If
                            ' Only an outdoor unit image directly at the inlet tube's far end is
                            ' tested. A triple branch fed through a branch or a reducer does not
                            ' set MainTube here.
                            Dim u As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, p2, PpgGlobalModule.ReservedLayerKeys.Unit, SdoShapeTypes.イメージ, Nothing)
                            ' A tube from an outdoor unit into a triple branch becomes MainTube in
                            ' 国内 mode. The unit's outputs are replaced by this tube alone when it
                            ' is not already among them.
                            If Not u Is Nothing AndAlso TypeOf u.Tag Is OutdoorUnit Then
                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                    _tubingSystem.MainTube = t
                                    t.IsMainTube = True
                                End If
                                Dim oU As OutdoorUnit = CType(u.Tag, OutdoorUnit)
                                If oU.OutItems.Contains(t) = False Then
                                    t.InItems.Add(oU)
                                    oU.OutItems.Clear()
                                    oU.OutItems.Add(t)
                                End If
                            End If
                        End If
                        Dim f3 As PpgGlobalModule.TripleFunctionPointKeys = PpgGlobalModule.TripleFunctionPointKeys.Out1
                        Do
                            ' FunctionPoints is indexed by the key value. Each key from Out1 up to
                            ' 3 is therefore read as a point index on the triple branch shape.
                            p = shape.Shape.FunctionPoints.Item(f3).Location
                            ts = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, p, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing)
                            If Not ts Is Nothing AndAlso TypeOf ts.Tag Is Tube Then
                                Dim t As Tube = CType(ts.Tag, Tube)
                                t.InItems.Add(shape)
                                shape.OutItems.Add(t)
                                Dim p2 As SdoPoint
                                If ts.Vertexes.Item(0).Identical(p) Then
                                    p2 = ts.Vertexes.Item(ts.Vertexes.Count - 1)
                                Else
                                    p2 = ts.Vertexes.Item(0)
                                End If
                                ' An outlet tube whose far end is not an indoor unit image is
                                ' still linked as an output, but nothing beyond it is followed.
                                Dim u As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, p2, PpgGlobalModule.ReservedLayerKeys.Unit, SdoShapeTypes.イメージ, Nothing)
                                ' An indoor unit fed from a triple branch outlet loses any other
                                ' inputs; only this tube remains upstream of it.
                                If Not u Is Nothing AndAlso TypeOf u.Tag Is IndoorUnit Then
                                    Dim iU As IndoorUnit = CType(u.Tag, IndoorUnit)
                                    t.OutItems.Add(iU)
                                    iU.InItems.Clear()
                                    iU.InItems.Add(t)
                                End If
                            End If
                            ' The key is advanced by casting the incremented value back to the
                            ' enum type. The loop test then compares that value with 3.
                            f3 = CType(f3 + 1, PpgGlobalModule.TripleFunctionPointKeys)
                        Loop While f3 <= 3
                    Next
#End Region

                    ' The header joint, valve, HRBox, indoor unit, main tube, ice storage and
                    ' compound valve passes all run only when the drawing has no triple branches.
                    ' With triple branches, MainTube is only what the triple branch pass set.
                    If _tubingSystem.TripleBranches.Count = 0 Then
                        ' 続いてヘッダージョイントの接続に入る
                        For Each shape As HeaderJoint In _tubingSystem.HeaderJoints
                            Dim p As SdoPoint
                            Dim ts As SdoShape
                            'InItemは上流,OutItemは下流
                            shape.InItems.Clear()
                            shape.OutItems.Clear()
                            ' Header joint inputs are the function points from in1 up to key value
                            ' 1. Outputs are every point from out1 to the last one.
                            Dim i As PpgGlobalModule.HeaderJointFunctionPointKeys = PpgGlobalModule.HeaderJointFunctionPointKeys.in1
                            ' Each input point is searched with shape.InItems passed. When the
                            ' second input point is tried, an input taken at the first point is
                            ' the side already linked.
                            Do
                                p = shape.Shape.FunctionPoints(i).Location
                                ts = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, p, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, shape.InItems)
                                If Not ts Is Nothing AndAlso TypeOf ts.Tag Is Tube Then
                                    'ヘッダージョイントに入ってくる配管
                                    Dim t As Tube = CType(ts.Tag, Tube)
                                    shape.InItems.Add(t)     'ヘッダージョイントの上流
                                    t.OutItems.Add(shape)    '配管の下流
                                    Dim p2 As SdoPoint
                                    If ts.Vertexes.Item(0).Identical(p) Then
                                        p2 = ts.Vertexes.Item(ts.Vertexes.Count - 1)
                                    Else
                                        p2 = ts.Vertexes.Item(0)
                                    End If
                                    ' rUFlag stays True unless the tube was followed across a
                                    ' valve. In that case the point beyond the valve is recorded
                                    ' instead of p2.
                                    Dim rUFlag As Boolean = True

                                    ' The mode is read through _tubingSystem.Root here and in the
                                    ' HRBox pass, while most of the method reads _root.
                                    Select Case _tubingSystem.Root.ApplicationMode
                                        Case Root.ApplicationModeKeys.国内
                                            ' ヘッダージョイントの先に電磁弁、安全遮断弁キットがある場合そこに接続する
                                            Select Case _tubingSystem.OutdoorUnitDivisionID
                                                ' Only these two division IDs step across a solenoid
                                                ' valve or safety shutoff valve kit at the far end
                                                ' of a header joint input.
                                                Case 10038, 15027
                                                    ' The valve or kit is looked up as an image on the
                                                    ' accessory layer at the far end. At most one of
                                                    ' them is crossed for each header joint input.
                                                    Dim sol As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, p2, PpgGlobalModule.ReservedLayerKeys.Accessories, SdoShapeTypes.イメージ, Nothing)
                                                    If Not sol Is Nothing Then
                                                        If TypeOf sol.Tag Is SolenoidValve Then
                                                            Dim solv As SolenoidValve = CType(sol.Tag, SolenoidValve)
                                                            ' The header joint input is made the valve's output,
                                                            ' and the tube beyond the valve becomes its input.
                                                            ' The flow therefore runs through the valve toward
                                                            ' the header joint.
                                                            solv.OutItems.Add(t)
                                                            t.InItems.Add(solv)
                                                            Dim p3 As SdoShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, p2, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, solv.OutItems)
                                                            If Not p3 Is Nothing AndAlso TypeOf p3.Tag Is Tube Then
                                                                Dim tb As Tube = CType(p3.Tag, Tube)
                                                                tb.OutItems.Add(solv)
                                                                solv.InItems.Add(tb)
                                                                rUFlag = False
                                                                If p3.Vertexes.Item(0).Identical(p2) Then
                                                                    p2 = p3.Vertexes.Item(p3.Vertexes.Count - 1)
                                                                Else
                                                                    p2 = p3.Vertexes.Item(0)
                                                                End If
                                                                ' The open end recorded here is the far side of the
                                                                ' valve's other tube. It is stored with that tube
                                                                ' rather than with the header joint input.
                                                                sdoPointAndCountArray.Add(p2, tb)
                                                            End If
                                                        ElseIf TypeOf sol.Tag Is SafetyShutoffValveKit Then
                                                            Dim ssvKit As SafetyShutoffValveKit = CType(sol.Tag, SafetyShutoffValveKit)
                                                            ' The same crossing for a safety shutoff valve kit:
                                                            ' the input tube becomes the kit's output, and the
                                                            ' tube beyond it becomes the kit's input.
                                                            ssvKit.OutItems.Add(t)
                                                            t.InItems.Add(ssvKit)
                                                            Dim p3 As SdoShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, p2, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, ssvKit.OutItems)
                                                            If Not p3 Is Nothing AndAlso TypeOf p3.Tag Is Tube Then
                                                                Dim tb As Tube = CType(p3.Tag, Tube)
                                                                tb.OutItems.Add(ssvKit)
                                                                ssvKit.InItems.Add(tb)
                                                                rUFlag = False
                                                                If p3.Vertexes.Item(0).Identical(p2) Then
                                                                    p2 = p3.Vertexes.Item(p3.Vertexes.Count - 1)
                                                                Else
                                                                    p2 = p3.Vertexes.Item(0)
                                                                End If
                                                                sdoPointAndCountArray.Add(p2, tb)
                                                            End If
                                                        End If
                                                    End If
                                            End Select

                                            If rUFlag Then
                                                sdoPointAndCountArray.Add(p2, t)
                                            End If

                                        ' In 海外版 mode the far end is recorded without checking for
                                        ' valves. In any mode other than these two, nothing is
                                        ' recorded for this input.
                                        Case Root.ApplicationModeKeys.海外版
                                            sdoPointAndCountArray.Add(p2, t)

                                    End Select

                                    ' ヘッダージョイントの先にレデューサーがある場合
                                    Dim redShape As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, p2, PpgGlobalModule.ReservedLayerKeys.Accessories, SdoShapeTypes.イメージ, Nothing)
                                    ' The reducer test uses p2 as it stands after the mode step.
                                    ' In 国内 mode with a valve crossed, it therefore looks beyond
                                    ' the valve, not at the header joint tube's own far end.
                                    If Not redShape Is Nothing AndAlso TypeOf redShape.Tag Is Reducer Then
                                        Dim red As Reducer = CType(redShape.Tag, Reducer)
                                        red.OutItems.Add(t)
                                        t.InItems.Add(red)
                                        ' The reducer's other tube is searched with red.OutItems
                                        ' passed, and that list holds the tube just linked.
                                        Dim redTubeShape As SdoShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, p2, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, red.OutItems)
                                        If Not redTubeShape Is Nothing AndAlso TypeOf redTubeShape.Tag Is Tube Then
                                            Dim redTube As Tube = CType(redTubeShape.Tag, Tube)
                                            redTube.OutItems.Add(red)
                                            red.InItems.Add(redTube)
                                            If redTubeShape.Vertexes.Item(0).Identical(p2) Then
                                                p2 = redTubeShape.Vertexes.Item(redTubeShape.Vertexes.Count - 1)
                                            Else
                                                p2 = redTubeShape.Vertexes.Item(0)
                                            End If

                                            ' At most one more reducer is crossed. After the first
                                            ' reducer's onward tube, another reducer at its far
                                            ' end links one more tube, and the search stops. The
                                            ' final tube and its far end are recorded as an open
                                            ' end.
                                            For Each redc As Reducer In _tubingSystem.Reducers
                                                If Not redc Is red Then
                                                    If redc.Shape.Pin.Identical(p2) Then
                                                        If redc.OutItems.Contains(redTube) = False Then
                                                            redc.OutItems.Add(redTube)
                                                        End If

                                                        If redTube.InItems.Contains(redc) = False Then
                                                            redTube.InItems.Add(redc)
                                                        End If

                                                        For Each t2 As Tube In _tubingSystem.Tubes
                                                            ' Any tube other than redTube whose vertexes contain
                                                            ' p2 is taken, the first in Tubes order. Its
                                                            ' opposite end then becomes p2.
                                                            If Not t2 Is redTube AndAlso t2.Shape.Vertexes.Contains(p2, True) Then
                                                                If t2.OutItems.Contains(redc) = False Then
                                                                    t2.OutItems.Add(redc)
                                                                End If

                                                                If redc.InItems.Contains(t2) = False Then
                                                                    redc.InItems.Add(t2)
                                                                End If

                                                                ' redTube advances to the tube beyond the second
                                                                ' reducer, so the entry recorded below uses that
                                                                ' tube and its far end.
                                                                redTube = t2

                                                                If t2.Shape.Vertexes.Item(0).Identical(p2) Then
                                                                    p2 = t2.Shape.Vertexes.Item(t2.Shape.Vertexes.Count - 1)
                                                                Else
                                                                    p2 = t2.Shape.Vertexes.Item(0)
                                                                End If
                                                                Exit For
                                                            End If
                                                        Next

                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                            ' t is local to this input point. Replacing it only
                                            ' decides which tube is stored with p2 in the open-end
                                            ' array.
                                            t = redTube
                                            sdoPointAndCountArray.Add(p2, t)
                                        End If
                                    End If
                                End If
                                i = CType(i + 1, PpgGlobalModule.HeaderJointFunctionPointKeys)
                            Loop While i <= 1


                            Dim fs As PpgGlobalModule.HeaderJointFunctionPointKeys
                            Dim f As PpgGlobalModule.HeaderJointFunctionPointKeys
                            ' The last output key is the function point count minus 1, so a joint
                            ' drawn with more function points gets more outlets without a code
                            ' change.
                            fs = CType(shape.Shape.FunctionPoints.Count - 1, PpgGlobalModule.HeaderJointFunctionPointKeys)
                            f = PpgGlobalModule.HeaderJointFunctionPointKeys.out1
                            ' When the function point count leaves fs below out1, the body never
                            ' runs and the joint has no outputs.
                            Do While f <= fs
                                Dim p2 As SdoPoint
                                Dim ts2 As SdoShape
                                p2 = shape.Shape.FunctionPoints(f).Location
                                ' Each output tube is linked to the joint. Nothing beyond the
                                ' output is followed or recorded in this pass.
                                ts2 = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, p2, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, shape.OutItems)
                                If Not ts2 Is Nothing AndAlso TypeOf ts2.Tag Is Tube Then
                                    Dim t As Tube = CType(ts2.Tag, Tube)
                                    shape.OutItems.Add(t)   'ヘッダージョイントの下流
                                    t.InItems.Add(shape)    '配管の上流
                                End If
                                f = CType(f + 1, PpgGlobalModule.HeaderJointFunctionPointKeys)
                            Loop
                        Next

                        ' Collects the 3-way port tubes of all compound valves together. The
                        ' indoor pass and the indoor-side merge test membership in this list to
                        ' tell when a chain has reached a compound valve port.
                        Dim tempTubeListInit As New ArrayList
                        ' Holds, at the same index as tempTubeListInit, the port point at which
                        ' each tube was found.
                        Dim tempTubeListFunctionPointKey As New ArrayList
                        '複合電磁弁の接続を見る
                        For Each csv As CompoundSolenoidValve In _tubingSystem.CompoundSolenoidValves
                            Dim p As SdoPoint
                            Dim ts As SdoShape
                            'InItemは上流,OutItemは下流
                            csv.InItems.Clear()
                            csv.OutItems.Clear()
                            '３wayは上流流入
                            Dim i As PpgGlobalModule.CSVKitFunctionPointKeys = PpgGlobalModule.CSVKitFunctionPointKeys.inout3way1

                            ' Both 3-way port keys, from inout3way1 up to value 1, are tried.
                            ' Every tube found is kept, so one valve can add two entries to each
                            ' list.
                            Do
                                p = csv.Shape.FunctionPoints(i).Location
                                ts = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, p, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, csv.InItems)
                                If Not ts Is Nothing AndAlso TypeOf ts.Tag Is Tube Then
                                    Dim tubeWork As Tube = CType(ts.Tag, Tube)
                                    ' Tubes are only collected here, and the valve gets no input
                                    ' in this pass. The list passed to the search is therefore
                                    ' empty for both ports.
                                    tempTubeListInit.Add(tubeWork)
                                    tempTubeListFunctionPointKey.Add(p)
                                End If
                                i = CType(i + 1, PpgGlobalModule.CSVKitFunctionPointKeys)
                            Loop While i <= 1


                            ' Outlets are the ports from out2way1 up to key value 4.
                            Dim f As PpgGlobalModule.CSVKitFunctionPointKeys = PpgGlobalModule.CSVKitFunctionPointKeys.out2way1
                            Do
                                p = csv.Shape.FunctionPoints(f).Location
                                ts = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, p, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, csv.OutItems)
                                If Not ts Is Nothing AndAlso TypeOf ts.Tag Is Tube Then
                                    Dim t As Tube = CType(ts.Tag, Tube)
                                    ' Outlet tubes are linked as outputs of the valve. What lies
                                    ' beyond them is not followed here.
                                    csv.OutItems.Add(t)   '複合電磁弁のOUT側
                                    t.InItems.Add(csv)    '配管の上流
                                End If
                                f = CType(f + 1, PpgGlobalModule.CSVKitFunctionPointKeys)
                            Loop While f <= 4
                        Next

                        ' 続いてHRBoxの接続に入る
                        If (_root.HRBoxSupported) Then
                            For Each shape As HRBox In _tubingSystem.HRBoxes
                                Dim p As SdoPoint
                                Dim ts As SdoShape
                                'InItemは上流,OutItemは下流
                                shape.InItems.Clear()
                                shape.OutItems.Clear()
                                '３wayは上流流入

                                Dim i As PpgGlobalModule.HRBoxFunctionPointKeys = PpgGlobalModule.HRBoxFunctionPointKeys.inout3way1
                                ' The ports are tried from inout3way1 up to value 1, but the first
                                ' port with a tube ends the loop. A box therefore gets at most one
                                ' input.
                                Do
                                    p = shape.Shape.FunctionPoints(i).Location
                                    ts = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, p, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, shape.InItems)
                                    If Not ts Is Nothing AndAlso TypeOf ts.Tag Is Tube Then
                                        Dim tubeWork As Tube = CType(ts.Tag, Tube)
                                        shape.InItems.Add(tubeWork)
                                        tubeWork.OutItems.Add(shape)

                                        Dim p2 As SdoPoint
                                        If ts.Vertexes.Item(0).Identical(p) Then
                                            p2 = ts.Vertexes.Item(ts.Vertexes.Count - 1)
                                        Else
                                            p2 = ts.Vertexes.Item(0)
                                        End If
                                        Select Case _tubingSystem.Root.ApplicationMode
                                            Case Root.ApplicationModeKeys.海外版

                                                ' In 海外版 mode, a reducer at the far end is crossed,
                                                ' and at most one more reducer after it, as for
                                                ' header joints.
                                                Dim accessoriesShape As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, p2, PpgGlobalModule.ReservedLayerKeys.Accessories, SdoShapeTypes.イメージ, Nothing)
                                                If Not accessoriesShape Is Nothing AndAlso TypeOf accessoriesShape.Tag Is Reducer Then
                                                    ' solv holds the Reducer found at the far end of the
                                                    ' box's input tube.
                                                    Dim solv As Reducer = CType(accessoriesShape.Tag, Reducer)
                                                    solv.OutItems.Add(tubeWork)
                                                    tubeWork.InItems.Add(solv)
                                                    Dim p3 As SdoShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, p2, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, solv.OutItems)
                                                    If Not p3 Is Nothing AndAlso TypeOf p3.Tag Is Tube Then
                                                        Dim tb As Tube = CType(p3.Tag, Tube)
                                                        tb.OutItems.Add(solv)
                                                        solv.InItems.Add(tb)
                                                        If p3.Vertexes.Item(0).Identical(p2) Then
                                                            p2 = p3.Vertexes.Item(p3.Vertexes.Count - 1)
                                                        Else
                                                            p2 = p3.Vertexes.Item(0)
                                                        End If

                                                        ' Every reducer other than solv is compared with p2.
                                                        ' The first match is crossed, and then the search
                                                        ' ends.
                                                        For Each redc As Reducer In _tubingSystem.Reducers
                                                            If Not redc Is solv Then
                                                                If redc.Shape.Pin.Identical(p2) Then
                                                                    If redc.OutItems.Contains(tb) = False Then
                                                                        redc.OutItems.Add(tb)
                                                                    End If

                                                                    If tb.InItems.Contains(redc) = False Then
                                                                        tb.InItems.Add(redc)
                                                                    End If

                                                                    For Each t As Tube In _tubingSystem.Tubes
                                                                        ' The tube beyond that reducer is any other tube
                                                                        ' whose vertexes contain p2, taking the first in
                                                                        ' Tubes order.
                                                                        If Not t Is tb AndAlso t.Shape.Vertexes.Contains(p2, True) = True Then
                                                                            If t.OutItems.Contains(redc) = False Then
                                                                                t.OutItems.Add(redc)
                                                                            End If

                                                                            If redc.InItems.Contains(t) = False Then
                                                                                redc.InItems.Add(t)
                                                                            End If

                                                                            tb = t

                                                                            If t.Shape.Vertexes.Item(0).Identical(p2) Then
                                                                                p2 = t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 1)
                                                                            Else
                                                                                p2 = t.Shape.Vertexes.Item(0)
                                                                            End If
                                                                            Exit For
                                                                        End If

                                                                    Next


                                                                    Exit For
                                                                End If
                                                            End If
                                                        Next
                                                        ' tubeWork becomes the last tube reached. It is also
                                                        ' the tube that the branch fallback just below looks
                                                        ' at.
                                                        tubeWork = tb
                                                        sdoPointAndCountArray.Add(p2, tubeWork)

                                                    End If
                                                Else
                                                    ' With no reducer at the far end, the box's own
                                                    ' input tube is recorded. A reducer that has no
                                                    ' onward tube records nothing.
                                                    sdoPointAndCountArray.Add(p2, tubeWork)
                                                End If

                                                '前に分岐管がある時
                                                If _tubingSystem.IndoorUnits.Count < 2 AndAlso tubeWork.InItems.Count = 0 Then
                                                    For Each brn As Branch In _tubingSystem.Branches
                                                        If brn.Shape.Pin.Equals(p2) Then
                                                            tubeWork.InItems.Add(brn)
                                                            brn.OutItems.Add(tubeWork)
                                                            Exit For
                                                        End If
                                                    Next
                                                End If

                                            Case Root.ApplicationModeKeys.国内
                                                ' In 国内 mode no reducer is crossed, and the far end
                                                ' of the input tube is recorded directly.
                                                sdoPointAndCountArray.Add(p2, tubeWork)

                                        End Select

                                        ' Leaving after the first port with a tube skips the key
                                        ' increment, so the second port is not tried.
                                        Exit Do
                                    End If

                                    i = CType(i + 1, PpgGlobalModule.HRBoxFunctionPointKeys)
                                Loop While i <= 1


                                ' 3way(2way1)

                                Dim fs As PpgGlobalModule.HRBoxFunctionPointKeys
                                Dim f As PpgGlobalModule.HRBoxFunctionPointKeys
                                ' fs starts at out2way1. A box whose Master reports any other
                                ' count still has its first outlet searched.
                                fs = PpgGlobalModule.HRBoxFunctionPointKeys.out2way1
                                ' The number of HRBox outlets follows Master.IndoorUnits: 4, 6 or
                                ' 8 give out2way1 up to out2way4, out2way6 or out2way8. Any other
                                ' value leaves a single outlet, out2way1.
                                Dim out3wayCount As Integer = shape.Master.IndoorUnits
                                Select Case out3wayCount
                                    Case 4
                                        fs = PpgGlobalModule.HRBoxFunctionPointKeys.out2way4
                                    Case 6
                                        fs = PpgGlobalModule.HRBoxFunctionPointKeys.out2way6
                                    Case 8
                                        fs = PpgGlobalModule.HRBoxFunctionPointKeys.out2way8
                                End Select

                                f = PpgGlobalModule.HRBoxFunctionPointKeys.out2way1
                                Do While f <= fs
                                    p = shape.Shape.FunctionPoints(f).Location
                                    ' Searched with shape.OutItems passed, so outlets already
                                    ' taken are the side already linked.
                                    ts = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, p, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, shape.OutItems)

                                    If Not ts Is Nothing AndAlso TypeOf ts.Tag Is Tube Then
                                        Dim t As Tube = CType(ts.Tag, Tube)
                                        shape.OutItems.Add(t)   'HRBoxの下流
                                        t.InItems.Add(shape)    '配管の上流
                                    End If
                                    f = CType(f + 1, PpgGlobalModule.HRBoxFunctionPointKeys)
                                Loop
                            Next
                        End If

                        ' 続いて室内機に接続する配管の分岐
                        For Each indoor As IndoorUnit In _tubingSystem.IndoorUnits
                            ' The tube must start or end on the indoor pin. A tube that only
                            ' passes through the pin is ignored.
                            Dim indoorShape As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, indoor.Shape.Pin, reservedLayerKey, SdoShapeTypes.直角ポリライン, Nothing)
                            ' A shape with fewer than two vertexes has no far end and is skipped.
                            If Not indoorShape Is Nothing AndAlso indoorShape.Vertexes.Count >= 2 Then
                                ' t follows the walk upward from the indoor unit. The tube it
                                ' names last is stored with p3 as this chain's open end.
                                Dim t As Tube = Nothing
                                If indoorShape.Vertexes.Item(0).Identical(indoor.Shape.Pin) Or indoorShape.Vertexes.Item(indoorShape.Vertexes.Count - 1).Identical(indoor.Shape.Pin) Then
                                    ' A shape at the pin whose Tag is not a Tube records nothing
                                    ' for this indoor unit.
                                    If TypeOf (indoorShape.Tag) Is Tube Then
                                        t = CType(indoorShape.Tag, Tube)
                                        indoor.InItems.Add(t)
                                        t.OutItems.Add(indoor)
                                        Dim p3 As SdoPoint
                                        If indoorShape.Vertexes.Item(0).Identical(indoor.Shape.Pin) Then
                                            p3 = indoorShape.Vertexes.Item(indoorShape.Vertexes.Count - 1)
                                        Else
                                            p3 = indoorShape.Vertexes.Item(0)

                                        End If
                                        'アクセサリー処理

                                        Dim accessoriesShape As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, p3, PpgGlobalModule.ReservedLayerKeys.Accessories, SdoShapeTypes.イメージ, Nothing)
                                        ' At the far end only one of a solenoid valve, a safety
                                        ' shutoff valve kit or a reducer is handled. The valve and
                                        ' kit cases may then cross one reducer and one more after
                                        ' it. The reducer case may cross one more reducer.
                                        If Not accessoriesShape Is Nothing Then
                                            If TypeOf accessoriesShape.Tag Is SolenoidValve Then
                                                Dim solv As SolenoidValve = CType(accessoriesShape.Tag, SolenoidValve)

                                                ' The indoor tube becomes the valve's output. The
                                                ' tube beyond the valve, found with solv.OutItems
                                                ' passed, becomes its input.
                                                solv.OutItems.Add(t)

                                                t.InItems.Add(solv)
                                                Dim p4 As SdoShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, p3, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, solv.OutItems)
                                                If Not p4 Is Nothing AndAlso TypeOf p4.Tag Is Tube Then
                                                    ' t now names the tube above the valve. The later
                                                    ' steps and the recorded open end refer to that
                                                    ' tube.
                                                    t = CType(p4.Tag, Tube)
                                                    t.OutItems.Add(solv)
                                                    solv.InItems.Add(t)
                                                    If p4.Vertexes.Item(0).Identical(p3) Then
                                                        p3 = p4.Vertexes.Item(p4.Vertexes.Count - 1)
                                                    Else
                                                        p3 = p4.Vertexes.Item(0)
                                                    End If
                                                    ' A reducer right above the valve is linked with
                                                    ' Contains checks on every link it makes.
                                                    Dim redShape As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, p3, PpgGlobalModule.ReservedLayerKeys.Accessories, SdoShapeTypes.イメージ, Nothing)
                                                    If Not redShape Is Nothing AndAlso TypeOf redShape.Tag Is Reducer Then
                                                        Dim redc As Reducer = CType(redShape.Tag, Reducer)

                                                        If redc.OutItems.Contains(t) = False Then
                                                            redc.OutItems.Add(t)
                                                        End If

                                                        If t.InItems.Contains(redc) = False Then
                                                            t.InItems.Add(redc)
                                                        End If

                                                        Dim tb2 As Tube = Nothing

                                                        For Each t3 As Tube In _tubingSystem.Tubes
                                                            If Not t3 Is t Then
                                                                ' The tube after the reducer is found by matching
                                                                ' one of its end vertexes exactly to p3. The first
                                                                ' such tube in Tubes order is taken.
                                                                If t3.Shape.Vertexes.Item(0).Identical(p3) Then
                                                                    ' If neither end of any other tube is identical to
                                                                    ' p3, tb2 stays Nothing. The walk then stops at the
                                                                    ' reducer with t unchanged.
                                                                    tb2 = t3
                                                                    p3 = t3.Shape.Vertexes.Item(t3.Shape.Vertexes.Count - 1)
                                                                    Exit For
                                                                ElseIf t3.Shape.Vertexes.Item(t3.Shape.Vertexes.Count - 1).Identical(p3) Then
                                                                    tb2 = t3
                                                                    p3 = t3.Shape.Vertexes.Item(0)
                                                                    Exit For
                                                                End If

                                                            End If
                                                        Next

                                                        If Not tb2 Is Nothing Then

                                                            If tb2.OutItems.Contains(redc) = False Then
                                                                tb2.OutItems.Add(redc)
                                                            End If

                                                            If redc.InItems.Contains(tb2) = False Then
                                                                redc.InItems.Add(tb2)
                                                            End If

                                                            t = tb2
                                                            ' A second reducer at the new p3 is crossed through
                                                            ' any other tube whose vertexes contain p3, not only
                                                            ' a tube that ends there.
                                                            For Each t3 As Reducer In _tubingSystem.Reducers
                                                                If Not t3 Is redc Then
                                                                    If t3.Shape.Pin.Identical(p3) Then
                                                                        If t3.OutItems.Contains(t) = False Then
                                                                            t3.OutItems.Add(t)
                                                                        End If

                                                                        If t.InItems.Contains(t3) = False Then
                                                                            t.InItems.Add(t3)
                                                                        End If
                                                                        For Each t4 As Tube In _tubingSystem.Tubes
                                                                            If Not t4 Is t AndAlso t4.Shape.Vertexes.Contains(p3, True) Then
                                                                                If t4.OutItems.Contains(t3) = False Then
                                                                                    t4.OutItems.Add(t3)
                                                                                End If

                                                                                If t3.InItems.Contains(t4) = False Then
                                                                                    t3.InItems.Add(t4)
                                                                                End If

                                                                                ' t advances to the tube beyond the second reducer,
                                                                                ' and p3 moves to that tube's opposite end.
                                                                                t = t4
                                                                                If t4.Shape.Vertexes.Item(0).Identical(p3) Then
                                                                                    p3 = t4.Shape.Vertexes.Item(t4.Shape.Vertexes.Count - 1)
                                                                                Else
                                                                                    p3 = t4.Shape.Vertexes.Item(0)
                                                                                End If
                                                                                Exit For
                                                                            End If

                                                                        Next
                                                                        Exit For
                                                                    End If
                                                                End If
                                                            Next

                                                        End If


                                                    End If

                                                End If
                                            ElseIf TypeOf accessoriesShape.Tag Is SafetyShutoffValveKit Then

                                                Dim solv As SafetyShutoffValveKit = CType(accessoriesShape.Tag, SafetyShutoffValveKit)

                                                ' A kit that already has an output is not followed
                                                ' again. A second indoor unit reaching the same kit
                                                ' links only its own tube and stops there.
                                                If solv.OutItems.Count = 0 Then

                                                    ' The indoor tube becomes the kit's output. The tube
                                                    ' beyond the kit, searched with solv.OutItems
                                                    ' passed, becomes its input.
                                                    solv.OutItems.Add(t)
                                                    t.InItems.Add(solv)

                                                    Dim p4 As SdoShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, p3, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, solv.OutItems)

                                                    If Not p4 Is Nothing AndAlso TypeOf p4.Tag Is Tube Then
                                                        t = CType(p4.Tag, Tube)
                                                        t.OutItems.Add(solv)
                                                        solv.InItems.Add(t)
                                                        If p4.Vertexes.Item(0).Identical(p3) Then
                                                            p3 = p4.Vertexes.Item(p4.Vertexes.Count - 1)
                                                        Else
                                                            p3 = p4.Vertexes.Item(0)
                                                        End If

                                                        ' The reducer crossing after a kit follows the same
                                                        ' steps as the crossing after a solenoid valve.
                                                        Dim redShape As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, p3, PpgGlobalModule.ReservedLayerKeys.Accessories, SdoShapeTypes.イメージ, Nothing)
                                                        If Not redShape Is Nothing AndAlso TypeOf redShape.Tag Is Reducer Then
                                                            Dim redc As Reducer = CType(redShape.Tag, Reducer)

                                                            If redc.OutItems.Contains(t) = False Then
                                                                redc.OutItems.Add(t)
                                                            End If

                                                            If t.InItems.Contains(redc) = False Then
                                                                t.InItems.Add(redc)
                                                            End If

                                                            Dim tb2 As Tube = Nothing

                                                            For Each t3 As Tube In _tubingSystem.Tubes
                                                                If Not t3 Is t Then
                                                                    If t3.Shape.Vertexes.Item(0).Identical(p3) Then
                                                                        tb2 = t3
                                                                        p3 = t3.Shape.Vertexes.Item(t3.Shape.Vertexes.Count - 1)
                                                                        Exit For
                                                                    ElseIf t3.Shape.Vertexes.Item(t3.Shape.Vertexes.Count - 1).Identical(p3) Then
                                                                        tb2 = t3
                                                                        p3 = t3.Shape.Vertexes.Item(0)
                                                                        Exit For
                                                                    End If

                                                                End If
                                                            Next

                                                            If Not tb2 Is Nothing Then

                                                                If tb2.OutItems.Contains(redc) = False Then
                                                                    tb2.OutItems.Add(redc)
                                                                End If

                                                                If redc.InItems.Contains(tb2) = False Then
                                                                    redc.InItems.Add(tb2)
                                                                End If

                                                                t = tb2

                                                                For Each t3 As Reducer In _tubingSystem.Reducers
                                                                    If Not t3 Is redc Then
                                                                        If t3.Shape.Pin.Identical(p3) Then
                                                                            If t3.OutItems.Contains(t) = False Then
                                                                                t3.OutItems.Add(t)
                                                                            End If

                                                                            If t.InItems.Contains(t3) = False Then
                                                                                t.InItems.Add(t3)
                                                                            End If
                                                                            For Each t4 As Tube In _tubingSystem.Tubes


                                                                                If Not t4 Is t AndAlso t4.Shape.Vertexes.Contains(p3, True) Then

                                                                                    If t4.OutItems.Contains(t3) = False Then
                                                                                        t4.OutItems.Add(t3)
                                                                                    End If

                                                                                    If t3.InItems.Contains(t4) = False Then
                                                                                        t3.InItems.Add(t4)
                                                                                    End If

                                                                                    t = t4
                                                                                    If t4.Shape.Vertexes.Item(0).Identical(p3) Then
                                                                                        p3 = t4.Shape.Vertexes.Item(t4.Shape.Vertexes.Count - 1)
                                                                                    Else
                                                                                        p3 = t4.Shape.Vertexes.Item(0)
                                                                                    End If
                                                                                    Exit For
                                                                                End If

                                                                            Next
                                                                            Exit For
                                                                        End If
                                                                    End If
                                                                Next

                                                            End If


                                                        End If

                                                    End If
                                                End If


                                            ElseIf Not accessoriesShape Is Nothing AndAlso TypeOf accessoriesShape.Tag Is Reducer Then
                                                ' Here the reducer sits directly at the indoor
                                                ' tube's far end. Its first pair of links is added
                                                ' without Contains checks, and at most one more
                                                ' reducer is crossed after it.
                                                Dim redc As Reducer = CType(accessoriesShape.Tag, Reducer)

                                                redc.OutItems.Add(t)
                                                t.InItems.Add(redc)

                                                Dim p4 As SdoShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, p3, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, redc.OutItems)

                                                If Not p4 Is Nothing AndAlso TypeOf p4.Tag Is Tube Then
                                                    t = CType(p4.Tag, Tube)
                                                    t.OutItems.Add(redc)
                                                    redc.InItems.Add(t)

                                                    If p4.Vertexes.Item(0).Identical(p3) Then
                                                        p3 = p4.Vertexes.Item(p4.Vertexes.Count - 1)
                                                    Else
                                                        p3 = p4.Vertexes.Item(0)
                                                    End If

                                                    ' Every other reducer is compared with the new p3.
                                                    ' The first match is crossed, and then the search
                                                    ' ends.
                                                    For Each redc2 As Reducer In _tubingSystem.Reducers

                                                        If Not redc2 Is redc Then
                                                            If redc2.Shape.Pin.Identical(p3) Then
                                                                If redc2.OutItems.Contains(t) = False Then
                                                                    redc2.OutItems.Add(t)
                                                                End If

                                                                If t.InItems.Contains(redc2) = False Then
                                                                    t.InItems.Add(redc2)
                                                                End If

                                                                For Each t2 As Tube In _tubingSystem.Tubes

                                                                    If Not t2 Is t AndAlso t2.Shape.Vertexes.Contains(p3, True) Then

                                                                        If t2.OutItems.Contains(redc2) = False Then
                                                                            t2.OutItems.Add(redc2)
                                                                        End If

                                                                        If redc2.InItems.Contains(t2) = False Then
                                                                            redc2.InItems.Add(t2)
                                                                        End If

                                                                        t = t2
                                                                        If t2.Shape.Vertexes.Item(0).Identical(p3) Then
                                                                            p3 = t2.Shape.Vertexes.Item(t2.Shape.Vertexes.Count - 1)
                                                                        Else
                                                                            p3 = t2.Shape.Vertexes.Item(0)

                                                                        End If
                                                                        Exit For
                                                                    End If

                                                                Next
                                                                Exit For
                                                            End If
                                                        End If
                                                    Next
                                                End If

                                            End If
                                        End If

                                        '複合電磁弁に繋がる配管の時は、複合電磁弁を越えた配管まで進める
                                        If tempTubeListInit.Contains(t) Then
                                            ' The compound valve is looked up on the accessory
                                            ' layer at p3, which is the end of the chain's current
                                            ' tube.
                                            Dim tempSolenoidValveShapeSdo As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, p3, PpgGlobalModule.ReservedLayerKeys.Accessories, SdoShapeTypes.イメージ, Nothing)
                                            Dim tempSolenoidValveShapeFunctionSdoPoint As SdoPoint

                                            Dim tempSolenoidValveShapeFunctionPointNo As Integer = 0
                                            ' SearchFunctionPoint reports in
                                            ' tempSolenoidValveShapeFunctionPointNo which point of
                                            ' the valve p3 lies on. If p3 is on no ConnectPoint,
                                            ' the chain is not continued past the valve.
                                            If TypeOf tempSolenoidValveShapeSdo.Tag Is CompoundSolenoidValve AndAlso tempSolenoidValveShapeSdo.SearchFunctionPoint(p3, SdoFunctionPointTypes.ConnectPoint, False, False, tempSolenoidValveShapeFunctionPointNo, tempSolenoidValveShapeFunctionSdoPoint) Then

                                                Dim tempSolenoidValve As CompoundSolenoidValve = CType(tempSolenoidValveShapeSdo.Tag, CompoundSolenoidValve)

                                                ' The valve becomes the tube's input. The valve's
                                                ' own outputs keep only what the compound valve pass
                                                ' linked.
                                                t.InItems.Add(tempSolenoidValve)
                                                ' Port 0 and port 1 each continue from the other
                                                ' 3-way port. A match on any other port leaves p3
                                                ' where it was.
                                                If tempSolenoidValveShapeFunctionPointNo = 1 Then
                                                    p3 = tempSolenoidValveShapeSdo.FunctionPoints(0).Location
                                                ElseIf tempSolenoidValveShapeFunctionPointNo = 0 Then
                                                    p3 = tempSolenoidValveShapeSdo.FunctionPoints(1).Location
                                                End If

                                                ' The tube on the other port is found with no list
                                                ' argument. It becomes the valve's input and the
                                                ' chain's new upstream tube.
                                                Dim tempSolenoidValveLineSdo As SdoShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, p3, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing)
                                                If Not tempSolenoidValveLineSdo Is Nothing AndAlso TypeOf tempSolenoidValveLineSdo.Tag Is Tube Then
                                                    t = CType(tempSolenoidValveLineSdo.Tag, Tube)
                                                    t.OutItems.Add(tempSolenoidValve)
                                                    tempSolenoidValve.InItems.Add(t)
                                                    If tempSolenoidValveLineSdo.Vertexes.Item(0).Identical(p3) Then
                                                        p3 = tempSolenoidValveLineSdo.Vertexes.Item(tempSolenoidValveLineSdo.Vertexes.Count - 1)
                                                    Else
                                                        p3 = tempSolenoidValveLineSdo.Vertexes.Item(0)
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' Each indoor chain contributes one open end: the upstream
                                        ' point of its last tube.
                                        sdoPointAndCountArray.Add(p3, t)

                                    End If
                                End If
                            End If
                        Next

                        ' Each indoor-side merge appends the branch's Key text and a comma.
                        ' Branches whose keys print as 3 and then 7 give "3,7,".
                        Dim tempAcceptanceKey As String = ""


                        ' 室内機がある時は、次は入り口側へさかのぼる
                        ' ここでは、分岐菅がここにある時を吟味する
                        ' 管の終点か始点にある分岐管と繋がる管が主配管の候補となる
                        If (_tubingSystem.IndoorUnits.Count > 1) Then

                            ' Two indoor chains that meet at the same point, with a branch there,
                            ' become outputs of that branch. The tube coming into the branch
                            ' becomes the next open end. Each merge takes one tube out of the open
                            ' ends, so four indoor chains joined by three branches finish with a
                            ' single open end on the outdoor side.
                            Dim restartSearch As Boolean
                            ' Runs only with two or more indoor units. With one, the single chain
                            ' end is left in the array as it was recorded.
                            Do
                                restartSearch = False
                                ' The loop stops once the array holds more entries than the system
                                ' has tubes.
                                If sdoPointAndCountArray.Count > _tubingSystem.Tubes.Count Then
                                    Exit Do
                                End If
                                ' Same restart pattern as the outdoor merge: a successful step
                                ' edits the array and then leaves the For at once.
                                For i As Integer = 0 To sdoPointAndCountArray.Count - 1
                                    Dim c As PpgGlobalModule.SdoPointAndCount = sdoPointAndCountArray.Item(i)

                                    ' Count 2 here means two indoor chains end at the same point.
                                    ' Entries with any other count are never processed in this
                                    ' loop.
                                    If c.Count = 2 Then

                                        ' 分岐管を探す
                                        Dim branchShape As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, c.Point, PpgGlobalModule.ReservedLayerKeys.Branch, SdoShapeTypes.イメージ, Nothing)
                                        ' A Count 2 point without a branch image stays in the
                                        ' array, and no restart is requested because of it.
                                        If Not branchShape Is Nothing AndAlso TypeOf branchShape.Tag Is Branch Then
                                            ' 分岐管が見つかった
                                            Dim brn As Branch = CType(branchShape.Tag, Branch)
                                            ' Countが2なので、２つの配管は分岐管から出ている
                                            For Each obj As Object In c.Tags
                                                ' Tags become branch outputs before the type check.
                                                ' This is the outdoor merge with the direction
                                                ' reversed.
                                                brn.OutItems.Add(obj)
                                                If TypeOf obj Is Tube Then
                                                    CType(obj, Tube).InItems.Add(brn)

                                                End If
                                            Next
                                            tempAcceptanceKey = tempAcceptanceKey & brn.Key.ToString & ","         '更新

                                            ' 分岐管の次は主配管
                                            Dim nextTube As SdoShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, c.Point, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, brn.OutItems)
                                            ' With no tube above the branch, the branch keeps its
                                            ' new outputs but the point stays in the array.
                                            If Not nextTube Is Nothing Then
                                                Dim next_Tube As Tube = CType(nextTube.Tag, Tube)
                                                ' 管の下流に
                                                next_Tube.OutItems.Add(brn)
                                                ' 分岐管の上流に
                                                brn.InItems.Add(next_Tube)

                                                ' 分岐管からアクセサリー室内機といった方向へ続く
                                                Dim newPoint As SdoPoint
                                                If nextTube.Vertexes.Item(0).Identical(c.Point) Then
                                                    newPoint = nextTube.Vertexes.Item(nextTube.Vertexes.Count - 1)
                                                Else
                                                    newPoint = nextTube.Vertexes.Item(0)
                                                End If

                                                ' After the branch, the walk crosses either one
                                                ' valve or kit and up to two reducers after it, or
                                                ' one reducer followed by one more reducer, valve or
                                                ' kit. The last tube reached becomes the new open
                                                ' end.
                                                Dim accessoriesShape As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, newPoint, PpgGlobalModule.ReservedLayerKeys.Accessories, SdoShapeTypes.イメージ, Nothing)
                                                ' An accessory shape with no Tag is not crossed. The
                                                ' branch's upstream tube then stays the chain's end.
                                                If Not accessoriesShape Is Nothing AndAlso Not accessoriesShape.Tag Is Nothing Then

                                                    ' 電磁弁がアクセサリとして繋がる
                                                    If TypeOf accessoriesShape.Tag Is SolenoidValve Then

                                                        Dim sv As SolenoidValve = CType(accessoriesShape.Tag, SolenoidValve)

                                                        ' The tube above the branch becomes the valve's
                                                        ' output, and the tube above the valve becomes its
                                                        ' input.
                                                        sv.OutItems.Add(next_Tube)
                                                        next_Tube.InItems.Add(sv)
                                                        ' 電磁弁を越えると２方向管になる

                                                        Dim next_Tube2 As SdoShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, newPoint, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, sv.OutItems)
                                                        If Not next_Tube2 Is Nothing AndAlso TypeOf next_Tube2.Tag Is Tube Then
                                                            next_Tube = CType(next_Tube2.Tag, Tube)

                                                            next_Tube.OutItems.Add(sv)
                                                            sv.InItems.Add(next_Tube)

                                                            If next_Tube2.Vertexes.Item(0).Identical(newPoint) Then
                                                                newPoint = next_Tube2.Vertexes.Item(next_Tube2.Vertexes.Count - 1)
                                                            Else
                                                                newPoint = next_Tube2.Vertexes.Item(0)
                                                            End If

                                                            ' 電磁弁の先のレデューサー
                                                            Dim redShape1 As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, newPoint, PpgGlobalModule.ReservedLayerKeys.Accessories, SdoShapeTypes.イメージ, Nothing)
                                                            ' Reducers beyond the valve are identified with
                                                            ' GetObjectType rather than TypeOf. At most two in a
                                                            ' row are crossed.
                                                            If Not redShape1 Is Nothing AndAlso PpgGlobalModule.GetObjectType(redShape1.Tag) = PpgGlobalModule.ObjectTypeKeys.レデューサー Then
                                                                Dim red1 As Reducer = CType(redShape1.Tag, Reducer)
                                                                next_Tube.InItems.Add(red1)
                                                                red1.OutItems.Add(next_Tube)
                                                                Dim next_Tube3 As SdoShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, newPoint, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, red1.OutItems)
                                                                If Not next_Tube3 Is Nothing AndAlso PpgGlobalModule.GetObjectType(next_Tube3.Tag) = PpgGlobalModule.ObjectTypeKeys.配管 Then
                                                                    next_Tube = CType(next_Tube3.Tag, Tube)
                                                                    next_Tube.OutItems.Add(red1)
                                                                    red1.InItems.Add(next_Tube)
                                                                    If next_Tube3.Vertexes.Item(0).Identical(newPoint) Then
                                                                        newPoint = next_Tube3.Vertexes.Item(next_Tube3.Vertexes.Count - 1)
                                                                    Else
                                                                        newPoint = next_Tube3.Vertexes.Item(0)
                                                                    End If
                                                                    Dim redShape2 As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, newPoint, PpgGlobalModule.ReservedLayerKeys.Accessories, SdoShapeTypes.イメージ, Nothing)
                                                                    If Not redShape2 Is Nothing AndAlso PpgGlobalModule.GetObjectType(redShape2.Tag) = PpgGlobalModule.ObjectTypeKeys.レデューサー Then
                                                                        Dim red2 As Reducer = CType(redShape2.Tag, Reducer)
                                                                        next_Tube.InItems.Add(red2)
                                                                        red2.OutItems.Add(next_Tube)
                                                                        Dim next_Tube4 As SdoShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, newPoint, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, red2.OutItems)
                                                                        If Not next_Tube4 Is Nothing AndAlso PpgGlobalModule.GetObjectType(next_Tube4.Tag) = PpgGlobalModule.ObjectTypeKeys.配管 Then
                                                                            next_Tube = CType(next_Tube4.Tag, Tube)
                                                                            next_Tube.OutItems.Add(red2)
                                                                            red2.InItems.Add(next_Tube)
                                                                            If next_Tube4.Vertexes.Item(0).Identical(newPoint) Then
                                                                                newPoint = next_Tube4.Vertexes.Item(next_Tube4.Vertexes.Count - 1)
                                                                            Else
                                                                                newPoint = next_Tube4.Vertexes.Item(0)
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If

                                                        End If
                                                        '安全遮断弁
                                                    ElseIf TypeOf accessoriesShape.Tag Is SafetyShutoffValveKit Then

                                                        Dim solenoidValveKit As SafetyShutoffValveKit = CType(accessoriesShape.Tag, SafetyShutoffValveKit)

                                                        solenoidValveKit.OutItems.Add(next_Tube)
                                                        next_Tube.InItems.Add(solenoidValveKit)

                                                        ' The same crossing as for the solenoid valve: the
                                                        ' tube above the kit becomes its input, and up to
                                                        ' two reducers may follow.
                                                        Dim next_Tube2 As SdoShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, newPoint, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, solenoidValveKit.OutItems)
                                                        If Not next_Tube2 Is Nothing AndAlso TypeOf next_Tube2.Tag Is Tube Then
                                                            next_Tube = CType(next_Tube2.Tag, Tube)

                                                            next_Tube.OutItems.Add(solenoidValveKit)
                                                            solenoidValveKit.InItems.Add(next_Tube)

                                                            If next_Tube2.Vertexes.Item(0).Identical(newPoint) Then
                                                                newPoint = next_Tube2.Vertexes.Item(next_Tube2.Vertexes.Count - 1)
                                                            Else
                                                                newPoint = next_Tube2.Vertexes.Item(0)
                                                            End If

                                                            ' 安全遮断弁の先のレデューサー
                                                            Dim redShape1 As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, newPoint, PpgGlobalModule.ReservedLayerKeys.Accessories, SdoShapeTypes.イメージ, Nothing)
                                                            If Not redShape1 Is Nothing AndAlso PpgGlobalModule.GetObjectType(redShape1.Tag) = PpgGlobalModule.ObjectTypeKeys.レデューサー Then
                                                                Dim red1 As Reducer = CType(redShape1.Tag, Reducer)
                                                                next_Tube.InItems.Add(red1)
                                                                red1.OutItems.Add(next_Tube)
                                                                Dim next_Tube3 As SdoShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, newPoint, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, red1.OutItems)
                                                                If Not next_Tube3 Is Nothing AndAlso PpgGlobalModule.GetObjectType(next_Tube3.Tag) = PpgGlobalModule.ObjectTypeKeys.配管 Then
                                                                    next_Tube = CType(next_Tube3.Tag, Tube)
                                                                    next_Tube.OutItems.Add(red1)
                                                                    red1.InItems.Add(next_Tube)
                                                                    If next_Tube3.Vertexes.Item(0).Identical(newPoint) Then
                                                                        newPoint = next_Tube3.Vertexes.Item(next_Tube3.Vertexes.Count - 1)
                                                                    Else
                                                                        newPoint = next_Tube3.Vertexes.Item(0)
                                                                    End If
                                                                    Dim redShape2 As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, newPoint, PpgGlobalModule.ReservedLayerKeys.Accessories, SdoShapeTypes.イメージ, Nothing)
                                                                    If Not redShape2 Is Nothing AndAlso PpgGlobalModule.GetObjectType(redShape2.Tag) = PpgGlobalModule.ObjectTypeKeys.レデューサー Then
                                                                        Dim red2 As Reducer = CType(redShape2.Tag, Reducer)
                                                                        next_Tube.InItems.Add(red2)
                                                                        red2.OutItems.Add(next_Tube)
                                                                        Dim next_Tube4 As SdoShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, newPoint, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, red2.OutItems)
                                                                        If Not next_Tube4 Is Nothing AndAlso PpgGlobalModule.GetObjectType(next_Tube4.Tag) = PpgGlobalModule.ObjectTypeKeys.配管 Then
                                                                            next_Tube = CType(next_Tube4.Tag, Tube)
                                                                            next_Tube.OutItems.Add(red2)
                                                                            red2.InItems.Add(next_Tube)
                                                                            If next_Tube4.Vertexes.Item(0).Identical(newPoint) Then
                                                                                newPoint = next_Tube4.Vertexes.Item(next_Tube4.Vertexes.Count - 1)
                                                                            Else
                                                                                newPoint = next_Tube4.Vertexes.Item(0)
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                        ' レデューサー
                                                    ElseIf TypeOf accessoriesShape.Tag Is Reducer Then

                                                        ' Here the first reducer's links are added only when
                                                        ' missing, unlike in the valve and kit cases.
                                                        Dim red As Reducer = CType(accessoriesShape.Tag, Reducer)
                                                        If red.OutItems.Contains(next_Tube) = False Then
                                                            red.OutItems.Add(next_Tube)
                                                        End If
                                                        If next_Tube.InItems.Contains(red) = False Then
                                                            next_Tube.InItems.Add(red)
                                                        End If

                                                        Dim next_Tube2 As SdoShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, newPoint, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, red.OutItems)
                                                        If Not next_Tube2 Is Nothing AndAlso TypeOf next_Tube2.Tag Is Tube Then
                                                            next_Tube = CType(next_Tube2.Tag, Tube)
                                                            If next_Tube.OutItems.Contains(red) = False Then
                                                                next_Tube.OutItems.Add(red)
                                                            End If
                                                            If red.InItems.Contains(next_Tube) = False Then
                                                                red.InItems.Add(next_Tube)
                                                            End If

                                                            If next_Tube2.Vertexes.Item(0).Identical(newPoint) Then
                                                                newPoint = next_Tube2.Vertexes.Item(next_Tube2.Vertexes.Count - 1)
                                                            Else
                                                                newPoint = next_Tube2.Vertexes.Item(0)
                                                            End If

                                                            ' レデューサーの先のアクセサリー
                                                            Dim nextAccessoriesShape As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, newPoint, PpgGlobalModule.ReservedLayerKeys.Accessories, SdoShapeTypes.イメージ, Nothing)
                                                            ' After the reducer, exactly one more reducer, valve
                                                            ' or kit is crossed. Any other accessory type leaves
                                                            ' connectShape Nothing and newPoint unchanged.
                                                            If Not nextAccessoriesShape Is Nothing Then
                                                                Dim connectShape As SdoShape = Nothing
                                                                Select Case PpgGlobalModule.GetObjectType(nextAccessoriesShape.Tag)
                                                                    Case PpgGlobalModule.ObjectTypeKeys.レデューサー
                                                                        Dim red2 As Reducer = CType(nextAccessoriesShape.Tag, Reducer)
                                                                        red2.OutItems.Add(next_Tube)
                                                                        next_Tube.InItems.Add(red2)
                                                                        connectShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, newPoint, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, red2.OutItems)
                                                                        If Not connectShape Is Nothing AndAlso PpgGlobalModule.GetObjectType(connectShape.Tag) = PpgGlobalModule.ObjectTypeKeys.配管 Then
                                                                            next_Tube = CType(connectShape.Tag, Tube)
                                                                            next_Tube.OutItems.Add(red2)
                                                                            red2.InItems.Add(next_Tube)
                                                                        End If
                                                                    Case PpgGlobalModule.ObjectTypeKeys.電磁弁
                                                                        Dim sv As SolenoidValve = CType(nextAccessoriesShape.Tag, SolenoidValve)
                                                                        sv.OutItems.Add(next_Tube)
                                                                        next_Tube.InItems.Add(sv)
                                                                        connectShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, newPoint, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, sv.OutItems)
                                                                        If Not connectShape Is Nothing AndAlso PpgGlobalModule.GetObjectType(connectShape.Tag) = PpgGlobalModule.ObjectTypeKeys.配管 Then
                                                                            next_Tube = CType(connectShape.Tag, Tube)
                                                                            next_Tube.OutItems.Add(sv)
                                                                            sv.InItems.Add(next_Tube)
                                                                        End If
                                                                    Case PpgGlobalModule.ObjectTypeKeys.安全しゃ断弁キット
                                                                        Dim ssvKit As SafetyShutoffValveKit = CType(nextAccessoriesShape.Tag, SafetyShutoffValveKit)
                                                                        ssvKit.OutItems.Add(next_Tube)
                                                                        next_Tube.InItems.Add(ssvKit)
                                                                        connectShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, newPoint, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, ssvKit.OutItems)
                                                                        If Not connectShape Is Nothing AndAlso PpgGlobalModule.GetObjectType(connectShape.Tag) = PpgGlobalModule.ObjectTypeKeys.配管 Then
                                                                            next_Tube = CType(connectShape.Tag, Tube)
                                                                            next_Tube.OutItems.Add(ssvKit)
                                                                            ssvKit.InItems.Add(next_Tube)
                                                                        End If
                                                                End Select
                                                                ' newPoint moves to the far end of the tube found
                                                                ' beyond the second accessory.
                                                                If Not connectShape Is Nothing Then
                                                                    If connectShape.Vertexes.Item(0).Identical(newPoint) Then
                                                                        newPoint = connectShape.Vertexes.Item(connectShape.Vertexes.Count - 1)
                                                                    Else
                                                                        newPoint = connectShape.Vertexes.Item(0)
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                '複合電磁弁に繋がる配管の時
                                                If tempTubeListInit.Contains(next_Tube) Then
                                                    ' tempTubeListInit still holds the 3-way port tubes
                                                    ' gathered by the compound valve pass. It is not
                                                    ' cleared until the GHPSupport correction.
                                                    Dim csvShape As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, newPoint, PpgGlobalModule.ReservedLayerKeys.Accessories, SdoShapeTypes.イメージ, Nothing)
                                                    Dim csvFunctionPointNo As Integer = 0
                                                    Dim csvFunctionPoint As SdoPoint
                                                    ' Port 0 or 1 crosses to the other 3-way port. Ports
                                                    ' 2 to 4 leave the For with restartSearch set,
                                                    ' before any new end is added or the point is
                                                    ' removed.
                                                    If TypeOf csvShape.Tag Is CompoundSolenoidValve AndAlso csvShape.SearchFunctionPoint(newPoint, SdoFunctionPointTypes.ConnectPoint, False, False, csvFunctionPointNo, csvFunctionPoint) Then
                                                        Dim csvItem As CompoundSolenoidValve = CType(csvShape.Tag, CompoundSolenoidValve)
                                                        next_Tube.InItems.Add(csvItem)
                                                        If csvFunctionPointNo = 1 Then
                                                            newPoint = csvShape.FunctionPoints(0).Location
                                                        ElseIf csvFunctionPointNo = 0 Then
                                                            newPoint = csvShape.FunctionPoints(1).Location
                                                        ElseIf csvFunctionPointNo >= 2 And csvFunctionPointNo <= 4 Then
                                                            restartSearch = True
                                                            Exit For
                                                        End If
                                                        ' The tube on the other port is searched with no
                                                        ' list argument, as in the indoor pass.
                                                        Dim csvTubeShape As SdoShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, newPoint, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing)
                                                        If Not csvTubeShape Is Nothing AndAlso TypeOf csvTubeShape.Tag Is Tube Then
                                                            next_Tube = CType(csvTubeShape.Tag, Tube)
                                                            next_Tube.OutItems.Add(csvItem)
                                                            csvItem.InItems.Add(next_Tube)
                                                        End If
                                                    End If
                                                End If

                                                ' Adding the new end and removing the merged point
                                                ' keeps the list from holding the same branch twice.
                                                sdoPointAndCountArray.Add(newPoint, next_Tube)
                                                sdoPointAndCountArray.Remove(c.Point)

                                                ' フラグをTrueにすることで、最初からまた始められる
                                                restartSearch = True
                                                Exit For

                                            End If

                                        End If

                                    End If
                                Next
                            Loop While restartSearch = True

                        End If
                        ' 無事に主配管の入り口側の認識が出来た
                        ' MainTubeをキャッシュしておく
                        If mainT Is Nothing Then
                            ' When no merge set mainT, one outdoor unit with exactly one output
                            ' tube supplies it.
                            If _tubingSystem.OutdoorUnits.Count = 1 AndAlso _tubingSystem.OutdoorUnits.ItemAt(0).OutItems.Count = 1 Then
                                If TypeOf _tubingSystem.OutdoorUnits.ItemAt(0).OutItems.Item(0) Is Tube Then
                                    mainT = CType(_tubingSystem.OutdoorUnits.ItemAt(0).OutItems.Item(0), Tube)
                                End If
                            End If
                            ' In 海外版 mode with one outdoor unit, the branch directly downstream of
                            ' the main tube is flagged IsConnectOutdoorUnit. If the main tube has
                            ' no downstream item and there are fewer than two indoor units, its
                            ' far end is linked to the branch there.
                            If _tubingSystem.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso (mainT IsNot Nothing And _tubingSystem.OutdoorUnits.Count = 1) Then
                                If mainT.OutItems.Count > 0 AndAlso TypeOf mainT.OutItems.Item(0) Is Branch Then
                                    CType(mainT.OutItems.Item(0), Branch).IsConnectOutdoorUnit = True
                                End If
                                ' 主配管の下流が未接続の時は、主配管の他方の端にある分岐管に接続する
                                If _tubingSystem.MainTube IsNot Nothing AndAlso _tubingSystem.IndoorUnits.Count < 2 AndAlso mainT.OutItems.Count = 0 AndAlso _tubingSystem.MainTube.InItems.Count > 0 Then
                                    ' fromPoint becomes the pin of mainT's first input, the
                                    ' upstream end of the main tube.
                                    Dim fromPoint As SdoPoint = New SdoPoint(0D, 0D)
                                    Select Case PpgGlobalModule.GetObjectType(mainT.InItems.Item(0))
                                        Case PpgGlobalModule.ObjectTypeKeys.室外機
                                            fromPoint = CType(mainT.InItems.Item(0), OutdoorUnit).Shape.Pin
                                        Case PpgGlobalModule.ObjectTypeKeys.分岐菅
                                            fromPoint = CType(mainT.InItems.Item(0), Branch).Shape.Pin
                                    End Select
                                    ' fromPoint stays at (0, 0) when the first input is neither an
                                    ' outdoor unit nor a branch, and an X of 0 is read as not
                                    ' found. An upstream pin lying exactly at X = 0 is handled the
                                    ' same way.
                                    If fromPoint.X <> 0D Then
                                        Dim toPoint As SdoPoint = New SdoPoint(0D, 0D)
                                        ' With fromPoint on vertex 0, the last vertex is used. A
                                        ' main tube from (100, 50) to (100, 200) whose first input
                                        ' has its pin at (100, 50) gives toPoint (100, 200).
                                        If mainT.Shape.Vertexes.Item(0).Identical(fromPoint) Then
                                            toPoint = mainT.Shape.Vertexes.Item(mainT.Shape.Vertexes.Count - 1)
                                        ElseIf mainT.Shape.Vertexes.Item(mainT.Shape.Vertexes.Count - 1).Identical(fromPoint) Then
                                            toPoint = mainT.Shape.Vertexes.Item(0)
                                        End If
                                        ' The first branch in Branches order whose pin is
                                        ' identical to toPoint takes mainT as its input and is
                                        ' flagged as outdoor-connected.
                                        For Each brn As Branch In _tubingSystem.Branches
                                            If brn.Shape.Pin.Identical(toPoint) Then
                                                mainT.OutItems.Add(brn)
                                                brn.InItems.Add(mainT)
                                                brn.IsConnectOutdoorUnit = True
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        End If

                        ' In 国内 mode with one outdoor unit, the branch directly downstream of
                        ' mainT is flagged as outdoor-connected.
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                            ' And evaluates both sides, so the unit count is read even when mainT
                            ' is Nothing. The inner test is reached only when there is a mainT.
                            If mainT IsNot Nothing And _tubingSystem.OutdoorUnits.Count = 1 Then
                                If mainT.OutItems.Count > 0 AndAlso TypeOf mainT.OutItems.Item(0) Is Branch Then
                                    CType(mainT.OutItems.Item(0), Branch).IsConnectOutdoorUnit = True
                                End If
                            End If
                        End If

                        ' MainTube is overwritten with mainT even when mainT is Nothing; in that
                        ' case the ice storage and valve passes below do not run.
                        _tubingSystem.MainTube = mainT


                        If Not _tubingSystem.MainTube Is Nothing Then
                            ' 氷蓄熱モード
                            Dim div As Lorvolin.FixedDataObjects.FixedOutdoorUnitDivision = Nothing
                            ' The division of the set outdoor unit takes precedence over the
                            ' system's own division.
                            If _tubingSystem.SetOutdoorUnit Is Nothing Then
                                ' div is read only for the ice storage mode key just below.
                                div = _tubingSystem.OutdoorUnitDivision
                            Else
                                div = _tubingSystem.SetOutdoorUnit.Division
                            End If

                            ' Mode key 0 with at least one ice storage unit: only the first unit
                            ' is used. It must sit at the far end of a main tube that has no
                            ' downstream item and exactly one upstream item.
                            If div.IceThemalStorageUnitModeKey = 0 And _tubingSystem.IceThermalStorageUnits.Count > 0 Then
                                _tubingSystem.IceThermalStorageUnits.ItemAt(0).InItems.Clear()
                                _tubingSystem.IceThermalStorageUnits.ItemAt(0).OutItems.Clear()
                                ' And evaluates both counts. Only a main tube with no output and
                                ' exactly one input is extended to the ice storage unit.
                                If _tubingSystem.MainTube.OutItems.Count = 0 And _tubingSystem.MainTube.InItems.Count = 1 Then
                                    Dim icePoint As SdoPoint
                                    Dim sdo As SdoShape


                                    ' icePoint is the end of MainTube away from its input's pin.
                                    ' With the pin on vertex 0 the last vertex is used, otherwise
                                    ' vertex 0.
                                    If TypeOf _tubingSystem.MainTube.InItems.Item(0) Is Branch Then
                                        icePoint = If(CType(_tubingSystem.MainTube.InItems.Item(0), Branch).Shape.Pin.Identical(_tubingSystem.MainTube.Shape.Vertexes.Item(0)), _tubingSystem.MainTube.Shape.Vertexes.Item(_tubingSystem.MainTube.Shape.Vertexes.Count - 1), _tubingSystem.MainTube.Shape.Vertexes.Item(0))
                                    ElseIf TypeOf _tubingSystem.MainTube.InItems.Item(0) Is OutdoorUnit Then
                                        icePoint = If(CType(_tubingSystem.MainTube.InItems.Item(0), OutdoorUnit).Shape.Pin.Identical(_tubingSystem.MainTube.Shape.Vertexes.Item(0)), _tubingSystem.MainTube.Shape.Vertexes.Item(_tubingSystem.MainTube.Shape.Vertexes.Count - 1), _tubingSystem.MainTube.Shape.Vertexes.Item(0))
                                    End If
                                    ' The ice storage unit is looked up as an image on the Unit
                                    ' layer at that end.
                                    sdo = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, icePoint, PpgGlobalModule.ReservedLayerKeys.Unit, SdoShapeTypes.イメージ, Nothing)
                                    If Not sdo Is Nothing AndAlso TypeOf sdo.Tag Is IceThermalStorageUnit Then
                                        Dim i As IceThermalStorageUnit = CType(sdo.Tag, IceThermalStorageUnit)
                                        Dim index As Integer
                                        Dim ip As SdoPoint
                                        ' The function point the main tube arrives on is returned
                                        ' in index, and it is skipped when looking for the
                                        ' outgoing tube.
                                        If sdo.SearchFunctionPoint(icePoint, SdoFunctionPointTypes.ConnectPoint, False, False, index, ip) = True Then
                                            Dim f As Integer
                                            ' The main tube feeds the ice storage unit even when
                                            ' no tube leaving the unit is found below.
                                            _tubingSystem.MainTube.OutItems.Add(i)
                                            i.InItems.Add(_tubingSystem.MainTube)

                                            ' Only the first function point other than the one the
                                            ' main tube arrived on is tried, because every arm of
                                            ' the check leaves the loop. If that point's tube has
                                            ' no upstream item, it becomes MainTube, and the old
                                            ' main tube loses its flag and gets the 2-way colour.
                                            ' With points 0, 1 and 2 and the main tube on point 0,
                                            ' only point 1 is tried.
                                            For f = 0 To sdo.FunctionPoints.Count - 1
                                                If f <> index Then
                                                    Dim p As SdoPoint = sdo.FunctionPoints.Item(f).Location
                                                    Dim shp As SdoShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, p, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing)
                                                    If Not shp Is Nothing AndAlso TypeOf shp.Tag Is Tube Then
                                                        Dim t As Tube = CType(shp.Tag, Tube)
                                                        ' Only a tube that no earlier pass gave an input is
                                                        ' accepted. A tube already fed from elsewhere ends
                                                        ' the search without a link.
                                                        If t.InItems.Count = 0 Then
                                                            t.InItems.Add(i)
                                                            i.OutItems.Add(t)
                                                            _tubingSystem.MainTube.IsMainTube = False
                                                            _tubingSystem.MainTube.Shape.LineColor = PpgGlobalModule.SpgDrawingConfig.RefrigerantTube_2way
                                                            ' From here on, MainTube names the tube leaving the
                                                            ' ice storage unit. IsMainTube is set on it after
                                                            ' this pass.
                                                            _tubingSystem.MainTube = t
                                                            Exit For
                                                        Else
                                                            Exit For
                                                        End If
                                                    Else
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If


                            Else
                                ' 氷蓄熱ユニットと繋がる台数
                                Dim iceLastTube As Tube = Nothing
                                Dim iceNextPoint As SdoPoint

                                ' The indoor-side open ends are dropped. From here the array holds
                                ' ice storage tube ends.
                                sdoPointAndCountArray.Clear()
                                ' In other modes, each ice storage unit's tube is linked and its
                                ' far end is recorded.
                                For Each iceUnit As IceThermalStorageUnit In _tubingSystem.IceThermalStorageUnits
                                    '接続予定なので。最初に消去
                                    iceUnit.InItems.Clear()
                                    iceUnit.OutItems.Clear()
                                    ' 氷蓄熱ユニットにファンクションポイントが存在するか調べる
                                    Dim iceShape As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, iceUnit.Shape.Pin, reservedLayerKey, SdoShapeTypes.直角ポリライン, Nothing)
                                    ' 氷蓄熱ユニットに接する管が見つかる
                                    If Not iceShape Is Nothing AndAlso TypeOf iceShape.Tag Is Tube Then
                                        Dim t As Tube = CType(iceShape.Tag, Tube)
                                        iceUnit.OutItems.Add(t)
                                        t.InItems.Add(iceUnit)
                                        t.IsConnectIceThermalStorageUnit = True
                                        If iceShape.Vertexes.Item(0).Identical(iceUnit.Shape.Pin) Then
                                            iceNextPoint = iceShape.Vertexes.Item(iceShape.Vertexes.Count - 1)
                                        Else
                                            iceNextPoint = iceShape.Vertexes.Item(0)
                                        End If
                                        sdoPointAndCountArray.Add(iceNextPoint, t)
                                        ' With one ice storage unit, iceLastTube stays on that
                                        ' unit's own tube and iceNextPoint on its far end, since
                                        ' the merge runs only for two or more.
                                        iceLastTube = t
                                    End If
                                Next

                                ' 複数の氷蓄熱があり。それが下流にある事を示す
                                If _tubingSystem.IceThermalStorageUnits.Count > 1 Then

                                    Dim changeI As Boolean
                                    ' Reset so that only a merge sets it. If no two ice tubes meet
                                    ' at a branch, the branch link after the loop is skipped.
                                    iceLastTube = Nothing
                                    Do
                                        changeI = False
                                        ' Same restart pattern as the other merges, but only Count
                                        ' 2 entries are examined.
                                        For i As Integer = 0 To sdoPointAndCountArray.Count - 1
                                            Dim c As PpgGlobalModule.SdoPointAndCount = sdoPointAndCountArray.Item(i)
                                            If c.Count = 2 Then
                                                ' 2つの管が重なるこの位置には分岐管があった
                                                Dim branchShape As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, c.Point, PpgGlobalModule.ReservedLayerKeys.Branch, SdoShapeTypes.イメージ, Nothing)
                                                If Not branchShape Is Nothing AndAlso TypeOf branchShape.Tag Is Branch Then
                                                    Dim brn As Branch = CType(branchShape.Tag, Branch)
                                                    ' Countが2なので、２つの配管は分岐管に入っている

                                                    For Each obj As Object In c.Tags
                                                        ' Both ice tubes become branch inputs before the
                                                        ' type check, as in the outdoor merge.
                                                        brn.InItems.Add(obj)
                                                        If TypeOf obj Is Tube Then
                                                            With CType(obj, Tube)
                                                                .OutItems.Add(brn)
                                                                .IsConnectIceThermalStorageUnit = True
                                                            End With
                                                        End If
                                                    Next

                                                    brn.IsConnectIceThermalStorageUnit = True

                                                    ' 分岐管から伸びる新しい管
                                                    Dim tubeShape As SdoShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, c.Point, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, brn.InItems)
                                                    If Not tubeShape Is Nothing Then
                                                        Dim tb As Tube = CType(tubeShape.Tag, Tube)
                                                        ' この管は分岐管の下流に
                                                        tb.InItems.Add(brn)
                                                        ' iceLastTube follows the latest merge. After the
                                                        ' loop it is the tube leaving the last branch.
                                                        iceLastTube = tb

                                                        brn.OutItems.Add(tb)
                                                        ' さらにこの管に繋がっている管があるかもしれない

                                                        If tubeShape.Vertexes.Item(0).Identical(c.Point) = True Then
                                                            iceNextPoint = tubeShape.Vertexes.Item(tubeShape.Vertexes.Count - 1)
                                                        Else
                                                            iceNextPoint = tubeShape.Vertexes.Item(0)
                                                        End If
                                                        sdoPointAndCountArray.Add(iceNextPoint, tb)
                                                        sdoPointAndCountArray.Remove(c.Point)

                                                        ' フラグをTrueにすることで、最初からまた始められる
                                                        changeI = True
                                                        Exit For

                                                    End If
                                                End If
                                            End If
                                        Next
                                    Loop While changeI = True
                                End If
                                ' 氷蓄熱ユニットの下流に分岐管が存在する場合に来る
                                If Not iceLastTube Is Nothing Then
                                    ' iceNextPoint is the far end assigned last. A branch there
                                    ' that is not already flagged as outdoor-connected receives
                                    ' the ice tube. It also receives mainT when mainT ends on its
                                    ' pin. The tube at the pin that is not one of its inputs
                                    ' becomes its output.
                                    Dim branchShape As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, iceNextPoint, PpgGlobalModule.ReservedLayerKeys.Branch, SdoShapeTypes.イメージ, Nothing)
                                    ' Only a branch image at iceNextPoint is considered.
                                    If Not branchShape Is Nothing Then
                                        If TypeOf branchShape.Tag Is Branch Then
                                            Dim brn As Branch = CType(branchShape.Tag, Branch)
                                            If brn.IsConnectOutdoorUnit = False Then
                                                brn.InItems.Add(iceLastTube)
                                                iceLastTube.OutItems.Add(brn)
                                                iceLastTube.IsConnectIceThermalStorageUnit = True
                                                brn.IsConnectIceThermalStorageUnit = True
                                                If Not mainT Is Nothing Then
                                                    Dim LastOutDoor_TargetTube As SdoShape = mainT.Shape

                                                    ' mainT joins only if one of its end vertexes is
                                                    ' identical to the branch pin. Or evaluates both
                                                    ' comparisons.
                                                    If CType(brn.Shape, SdoShape).Pin.Identical(LastOutDoor_TargetTube.Vertexes.Item(0)) Or CType(brn.Shape, SdoShape).Pin.Identical(LastOutDoor_TargetTube.Vertexes.Item(LastOutDoor_TargetTube.Vertexes.Count - 1)) Then
                                                        ' ２方向に分かれる
                                                        brn.InItems.Add(mainT)
                                                        mainT.OutItems.Add(brn)
                                                    End If
                                                    ' 分岐管から出ていく配管を含める
                                                    LastOutDoor_TargetTube = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, CType(brn.Shape, SdoShape).Pin, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, brn.InItems)
                                                    If Not LastOutDoor_TargetTube Is Nothing AndAlso TypeOf LastOutDoor_TargetTube.Tag Is Tube Then
                                                        Dim tmpTube As Tube = CType(LastOutDoor_TargetTube.Tag, Tube)
                                                        ' The tube found leaves the branch. The ice tube,
                                                        ' and mainT when it ended on the pin, both feed it.
                                                        tmpTube.InItems.Add(brn)
                                                        brn.OutItems.Add(tmpTube)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            ' Set after the ice storage pass, because that pass may have replaced
                            ' MainTube.
                            _tubingSystem.MainTube.IsMainTube = True

                            ' The compound valve correction runs only with GHPSupport and at least
                            ' one compound valve.
                            If _root.GHPSupport = True AndAlso _tubingSystem.CompoundSolenoidValves.Count > 0 Then

                                ' Records whether rNextPoint was found. CorrectTubeConnectedState
                                ' is called with MainTube only when this is True.
                                Dim h3ShikiFlag As Boolean = False
                                Dim rNextPoint As SdoPoint

                                ' rNextPoint is the downstream end of MainTube. When its first
                                ' input is an outdoor unit or branch whose pin is on one end, the
                                ' other end is taken.
                                If _tubingSystem.MainTube.InItems.Count > 0 Then

                                    If TypeOf _tubingSystem.MainTube.InItems.Item(0) Is OutdoorUnit Then
                                        ' These tests compare points with Equals, whereas the
                                        ' walks above use Identical.
                                        If _tubingSystem.MainTube.Shape.Vertexes.Item(0).Equals(CType(_tubingSystem.MainTube.InItems.Item(0), OutdoorUnit).Shape.Pin) Then
                                            rNextPoint = _tubingSystem.MainTube.Shape.Vertexes.Item(_tubingSystem.MainTube.Shape.Vertexes.Count - 1)
                                            h3ShikiFlag = True
                                        ElseIf _tubingSystem.MainTube.Shape.Vertexes.Item(_tubingSystem.MainTube.Shape.Vertexes.Count - 1).Equals(CType(_tubingSystem.MainTube.InItems.Item(0), OutdoorUnit).Shape.Pin) Then
                                            rNextPoint = _tubingSystem.MainTube.Shape.Vertexes.Item(0)
                                            h3ShikiFlag = True
                                        End If
                                    ElseIf TypeOf _tubingSystem.MainTube.InItems.Item(0) Is Branch Then
                                        If _tubingSystem.MainTube.Shape.Vertexes.Item(0).Equals(CType(_tubingSystem.MainTube.InItems.Item(0), Branch).Shape.Pin) Then
                                            rNextPoint = _tubingSystem.MainTube.Shape.Vertexes.Item(_tubingSystem.MainTube.Shape.Vertexes.Count - 1)
                                            h3ShikiFlag = True
                                        ElseIf _tubingSystem.MainTube.Shape.Vertexes.Item(_tubingSystem.MainTube.Shape.Vertexes.Count - 1).Equals(CType(_tubingSystem.MainTube.InItems.Item(0), Branch).Shape.Pin) Then
                                            rNextPoint = _tubingSystem.MainTube.Shape.Vertexes.Item(0)
                                            h3ShikiFlag = True
                                        End If
                                    End If

                                End If

                                ' Otherwise the end of MainTube nearer to the pin of its first
                                ' downstream item is taken. Ends at (0, 0) and (100, 0) with a
                                ' branch at (90, 0) give distances 90 and 10, so (100, 0) is used.
                                ' A downstream type not listed here measures from (0, 0).
                                If h3ShikiFlag = False AndAlso _tubingSystem.MainTube.OutItems.Count > 0 Then
                                    Dim tmpPoint As SdoPoint

                                    ' tmpPoint is the pin of MainTube's first output for the six
                                    ' types listed.
                                    If TypeOf _tubingSystem.MainTube.OutItems.Item(0) Is Branch Then
                                        tmpPoint = CType(_tubingSystem.MainTube.OutItems.Item(0), Branch).Shape.Pin
                                    ElseIf TypeOf _tubingSystem.MainTube.OutItems.Item(0) Is HeaderJoint Then
                                        tmpPoint = CType(_tubingSystem.MainTube.OutItems.Item(0), HeaderJoint).Shape.Pin
                                    ElseIf TypeOf _tubingSystem.MainTube.OutItems.Item(0) Is CompoundSolenoidValve Then
                                        tmpPoint = CType(_tubingSystem.MainTube.OutItems.Item(0), CompoundSolenoidValve).Shape.Pin
                                    ElseIf TypeOf _tubingSystem.MainTube.OutItems.Item(0) Is SolenoidValve Then
                                        tmpPoint = CType(_tubingSystem.MainTube.OutItems.Item(0), SolenoidValve).Shape.Pin
                                    ElseIf TypeOf _tubingSystem.MainTube.OutItems.Item(0) Is SafetyShutoffValveKit Then
                                        tmpPoint = CType(_tubingSystem.MainTube.OutItems.Item(0), SafetyShutoffValveKit).Shape.Pin
                                    ElseIf TypeOf _tubingSystem.MainTube.OutItems.Item(0) Is Reducer Then
                                        tmpPoint = CType(_tubingSystem.MainTube.OutItems.Item(0), Reducer).Shape.Pin
                                    Else
                                        tmpPoint = New SdoPoint(0D, 0D)
                                    End If

                                    ' With equal distances the last vertex is chosen, because only
                                    ' a strictly smaller first distance picks vertex 0.
                                    Dim tmpDistance1 As Double = SdoTools.GetPointDistance(_tubingSystem.MainTube.Shape.Vertexes.Item(0), tmpPoint)
                                    Dim tmpDistance2 As Double = SdoTools.GetPointDistance(_tubingSystem.MainTube.Shape.Vertexes.Item(_tubingSystem.MainTube.Shape.Vertexes.Count - 1), tmpPoint)

                                    If tmpDistance1 < tmpDistance2 Then
                                        rNextPoint = _tubingSystem.MainTube.Shape.Vertexes.Item(0)
                                        h3ShikiFlag = True
                                    Else
                                        rNextPoint = _tubingSystem.MainTube.Shape.Vertexes.Item(_tubingSystem.MainTube.Shape.Vertexes.Count - 1)
                                        h3ShikiFlag = True
                                    End If

                                End If

                                ' CorrectTubeConnectedState is called with MainTube and its
                                ' downstream end before the compound valves are examined.
                                If h3ShikiFlag = True Then
                                    Call CorrectTubeConnectedState(_tubingSystem.MainTube, rNextPoint)

                                End If

                                ' Each compound valve's input is rebuilt: its inputs are cleared
                                ' and the tubes on its two 3-way ports are found again.
                                For Each tempCompoundSolenoidValve As CompoundSolenoidValve In _tubingSystem.CompoundSolenoidValves

                                    ' Counts the 3-way ports that have a tube: 0, 1 or 2. With 0,
                                    ' the valve keeps no input and no 3-way output.
                                    Dim tempCSVcount As Integer = 0
                                    ' Inputs are cleared again because the indoor pass and the
                                    ' indoor-side merge may have added tubes to this valve since
                                    ' the compound valve pass.
                                    tempCompoundSolenoidValve.InItems.Clear()
                                    tempCompoundSolenoidValve.Out3WayTube = Nothing

                                    ' The lists are cleared for each valve, so index 0 and index 1
                                    ' always refer to this valve's ports, in the order they were
                                    ' found.
                                    tempTubeListInit.Clear()
                                    tempTubeListFunctionPointKey.Clear()
                                    ' rubeCSV ends as the tube of the last port that had one. It
                                    ' is used only when exactly one port had a tube, so it is then
                                    ' that tube.
                                    Dim rubeCSV As Tube = Nothing

                                    Dim functionNoCSV As PpgGlobalModule.CSVKitFunctionPointKeys = PpgGlobalModule.CSVKitFunctionPointKeys.inout3way1
                                    Do
                                        Dim pointCSV As SdoPoint = tempCompoundSolenoidValve.Shape.FunctionPoints(functionNoCSV).Location
                                        ' The search is given the valve's inputs, which were just
                                        ' cleared and stay empty throughout this loop.
                                        Dim tsCSV As SdoShape = psw.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, pointCSV, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, tempCompoundSolenoidValve.InItems)
                                        If Not tsCSV Is Nothing AndAlso TypeOf tsCSV.Tag Is Tube Then
                                            tempCSVcount = tempCSVcount + 1
                                            rubeCSV = CType(tsCSV.Tag, Tube)
                                            tempTubeListInit.Add(rubeCSV)
                                            tempTubeListFunctionPointKey.Add(pointCSV)
                                        End If
                                        functionNoCSV = CType(functionNoCSV + 1, PpgGlobalModule.CSVKitFunctionPointKeys)
                                    Loop While functionNoCSV <= 1

                                    ' A single 3-way tube is always the input, and there is no
                                    ' 3-way output.
                                    If tempCSVcount = 1 Then
                                        rubeCSV.OutItems.Add(tempCompoundSolenoidValve)
                                        tempCompoundSolenoidValve.InItems.Add(rubeCSV)
                                        tempCompoundSolenoidValve.Out3WayTube = Nothing

                                    ElseIf tempCSVcount = 2 Then
                                        ' Index 0 is tried first. When both tubes qualify, the one
                                        ' found on the first port wins.
                                        Dim tubeArrayIndex As Integer = 0

                                        ' With two tubes, index 0 is tried first, then index 1. A
                                        ' tube that satisfies GetTopConnectedObjectType becomes
                                        ' the input and the other tube becomes the 3-way output.
                                        ' Failing that, a tube whose first downstream item is a
                                        ' solenoid valve or indoor unit becomes the 3-way output
                                        ' and the other becomes the input. If neither tube
                                        ' qualifies, the valve is left with no input and no 3-way
                                        ' output.
                                        Do
                                            Dim currentTube As Tube = CType(tempTubeListInit.Item(tubeArrayIndex), Tube)

                                            If GetTopConnectedObjectType(currentTube, PpgGlobalModule.ObjectTypeKeys.室外機, Nothing) Then
                                                currentTube.OutItems.Add(tempCompoundSolenoidValve)
                                                tempCompoundSolenoidValve.InItems.Add(currentTube)

                                                ' 1 - tubeArrayIndex picks the other port's tube:
                                                ' index 0 pairs with 1, and 1 pairs with 0.
                                                Dim joinTube As Tube = CType(tempTubeListInit.Item(1 - tubeArrayIndex), Tube)
                                                If joinTube.InItems.Contains(tempCompoundSolenoidValve) = False Then
                                                    joinTube.InItems.Add(tempCompoundSolenoidValve)
                                                End If
                                                tempCompoundSolenoidValve.Out3WayTube = joinTube

                                                ' CorrectTubeConnectedState is called with the end
                                                ' of the output tube away from the valve port.
                                                Dim destinationPoint As SdoPoint = CType(tempTubeListFunctionPointKey.Item(1 - tubeArrayIndex), SdoPoint)
                                                ' The end opposite the recorded port point is
                                                ' passed. With the port on vertex 0, the last vertex
                                                ' is used.
                                                If joinTube.Shape.Vertexes.Item(0).Identical(destinationPoint) = True Then
                                                    Call CorrectTubeConnectedState(joinTube, joinTube.Shape.Vertexes.Item(joinTube.Shape.Vertexes.Count - 1))
                                                    Exit Do
                                                ElseIf joinTube.Shape.Vertexes.Item(joinTube.Shape.Vertexes.Count - 1).Identical(destinationPoint) = True Then
                                                    Call CorrectTubeConnectedState(joinTube, joinTube.Shape.Vertexes.Item(0))
                                                    Exit Do
                                                End If

                                                ' Once one tube qualifies the loop ends, even when
                                                ' neither end of the other tube matches the recorded
                                                ' port point.
                                                Exit Do

                                            Else
                                                ' 電磁弁
                                                If currentTube.OutItems.Count > 0 AndAlso (TypeOf currentTube.OutItems.Item(0) Is SolenoidValve Or TypeOf currentTube.OutItems.Item(0) Is IndoorUnit) Then

                                                    ' Here the tested tube becomes the 3-way output and
                                                    ' the other port's tube the input. This is the
                                                    ' reverse of the case above.
                                                    currentTube.InItems.Add(tempCompoundSolenoidValve)
                                                    tempCompoundSolenoidValve.Out3WayTube = currentTube
                                                    Dim joinTube As Tube = CType(tempTubeListInit.Item(1 - tubeArrayIndex), Tube)
                                                    If joinTube.OutItems.Contains(tempCompoundSolenoidValve) = False Then
                                                        joinTube.OutItems.Add(tempCompoundSolenoidValve)
                                                    End If
                                                    tempCompoundSolenoidValve.InItems.Add(joinTube)

                                                    ' destinationPoint is the tested tube's own port
                                                    ' point, since in this case the output is
                                                    ' currentTube.
                                                    Dim destinationPoint As SdoPoint = CType(tempTubeListFunctionPointKey.Item(tubeArrayIndex), SdoPoint)
                                                    If currentTube.Shape.Vertexes.Item(0).Identical(destinationPoint) = True Then
                                                        Call CorrectTubeConnectedState(currentTube, currentTube.Shape.Vertexes.Item(currentTube.Shape.Vertexes.Count - 1))
                                                        Exit Do
                                                    ElseIf currentTube.Shape.Vertexes.Item(currentTube.Shape.Vertexes.Count - 1).Identical(destinationPoint) = True Then
                                                        Call CorrectTubeConnectedState(currentTube, currentTube.Shape.Vertexes.Item(0))
                                                        Exit Do
                                                    End If
                                                    Exit Do
                                                End If
                                            End If

                                            tubeArrayIndex = tubeArrayIndex + 1
                                        Loop While tubeArrayIndex <= 1
                                    End If
                                Next

                            End If

                            'HRBoxにも処理を行う
                            If (_root.HRBoxSupported) Then
                                If Not _tubingSystem.HRBoxes.Count = 0 Then
                                    ' Each box is handled on its own. Its dangling outputs are
                                    ' found first, then the branches at their far ends.
                                    For Each tempHRBox As HRBox In _tubingSystem.HRBoxes
                                        ' HRBox outputs that still lead nowhere are paired with
                                        ' their far end. The far end is found from whichever end
                                        ' touches one of the box's function points.
                                        Dim left_TargetTube As New System.Collections.Generic.Dictionary(Of Tube, SdoPoint)
                                        ' Only Tube outputs with no downstream item are collected.
                                        ' An output that already leads somewhere is left as it is.
                                        For Each outItem As Object In tempHRBox.OutItems
                                            If TypeOf outItem Is Tube Then
                                                Dim tempHRBoxOutTube As Tube = CType(outItem, Tube)
                                                If tempHRBoxOutTube.OutItems.Count = 0 Then
                                                    ' Ends are compared with Equals against each of the
                                                    ' box's function points in order. The first match
                                                    ' sets rPoint to the opposite end.
                                                    Dim rPoint As SdoPoint = Nothing
                                                    For Each frp As SdoFunctionPoint In tempHRBox.Shape.FunctionPoints
                                                        If tempHRBoxOutTube.Shape.Vertexes.Item(0).Equals(frp.Location) Then
                                                            rPoint = tempHRBoxOutTube.Shape.Vertexes.Item(tempHRBoxOutTube.Shape.Vertexes.Count - 1)
                                                            Exit For
                                                        End If
                                                        If tempHRBoxOutTube.Shape.Vertexes.Item(tempHRBoxOutTube.Shape.Vertexes.Count - 1).Equals(frp.Location) Then
                                                            rPoint = tempHRBoxOutTube.Shape.Vertexes.Item(0)
                                                            Exit For
                                                        End If
                                                    Next
                                                    left_TargetTube.Add(tempHRBoxOutTube, rPoint)
                                                End If
                                            End If
                                        Next

                                        If left_TargetTube.Count > 0 Then
                                            ' Keeps each branch once, even when several box
                                            ' outputs lead into it. Each branch therefore gains at
                                            ' most one indoor tube below.
                                            Dim branchList As New List(Of Branch)

                                            ' Each dangling output whose far end is a branch image
                                            ' becomes an input of that branch.
                                            For Each keyValue As KeyValuePair(Of Tube, SdoPoint) In left_TargetTube
                                                Dim left_TargetBranchShape As SdoShape = psw.SearchSdoShapeEx(_tubingSystem.SdoPage, keyValue.Value, PpgGlobalModule.ReservedLayerKeys.Branch, SdoShapeTypes.イメージ, Nothing)
                                                If Not left_TargetBranchShape Is Nothing AndAlso TypeOf left_TargetBranchShape.Tag Is Branch Then
                                                    Dim brn As Branch = CType(left_TargetBranchShape.Tag, Branch)
                                                    keyValue.Key.OutItems.Add(brn)
                                                    brn.InItems.Add(keyValue.Key)
                                                    If Not branchList.Contains(brn) Then
                                                        branchList.Add(brn)
                                                    End If
                                                End If
                                            Next

                                            ' Each branch reached this way takes the first tube in
                                            ' Tubes order that has no input, feeds an indoor unit
                                            ' and ends on the branch pin. Only one such tube is
                                            ' taken per branch.
                                            For Each brn As Branch In branchList

                                                For Each indoor As Tube In _tubingSystem.Tubes
                                                    ' Only tubes still without any input qualify, and
                                                    ' only the first output is tested for an indoor
                                                    ' unit.
                                                    If indoor.InItems.Count = 0 AndAlso indoor.OutItems.Count > 0 AndAlso TypeOf indoor.OutItems.Item(0) Is IndoorUnit Then
                                                        If indoor.Shape.Vertexes.Item(0).Equals(brn.Shape.Pin) OrElse indoor.Shape.Vertexes.Item(indoor.Shape.Vertexes.Count - 1).Equals(brn.Shape.Pin) Then
                                                            brn.OutItems.Add(indoor)
                                                            indoor.InItems.Add(brn)
                                                            Exit For
                                                        End If
                                                    End If
                                                Next
                                            Next

                                        End If
                                    Next

                                    ' HRBoxから出る配管が分岐管と双方向に接続している場合は接続を解除する
                                    For Each box As HRBox In _tubingSystem.HRBoxes
                                        ' Iterates backwards because entries are removed by index
                                        ' inside the loop.
                                        For idx As Integer = box.OutItems.Count - 1 To 0 Step -1
                                            ' Runs for every HRBox, including boxes the pairing
                                            ' loop above did not change.
                                            Dim outItem As Object = box.OutItems.Item(idx)
                                            If TypeOf outItem Is Tube Then
                                                Dim boxTube As Tube = CType(outItem, Tube)
                                                ' An HRBox output that leads into a branch which
                                                ' also lists it as an output is unlinked from both
                                                ' the box and the branch, and its own lists are
                                                ' cleared.
                                                If CheckTubeConnectObject(boxTube, True) = PpgGlobalModule.ObjectTypeKeys.分岐菅 Then
                                                    Dim boxBranch As Branch = CType(boxTube.OutItems.Item(0), Branch)
                                                    If boxBranch.OutItems.Contains(boxTube) Then
                                                        boxBranch.OutItems.Remove(boxTube)
                                                        box.OutItems.RemoveAt(idx)
                                                        boxTube.InItems.Clear()
                                                        boxTube.OutItems.Clear()
                                                        If boxBranch.InItems.Contains(boxTube) Then
                                                            boxBranch.InItems.Remove(boxTube)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next
                                    Next
                                End If
                            End If

                        End If
                    End If
                End If
#End Region
            End If
            ' Reached by all three paths; the early exits above skip it.
            _tubingSystem.TubingError = False

            ' 管種の設定を行う
            If _tubingSystem.OutdoorUnitDivision.Is3way Then
                ' Is3way is read from the system's own division.
                For Each unit As OutdoorUnit In _tubingSystem.OutdoorUnits
                    If unit.OutItems.Count > 0 Then
                        ' Only the first output of each outdoor unit is passed to RefreshTubeType,
                        ' and only when the unit has one.
                        RefreshTubeType(unit.OutItems.Item(0))
                    End If
                Next
                ' Only branch outputs that are tubes are typed in this loop. Other tubes keep the
                ' 2-way type and colour from the clearing stage, apart from what RefreshTubeType
                ' sets.
                For Each brn As Branch In _tubingSystem.Branches

                    ' 管の認識
                    For i As Integer = 0 To brn.OutItems.Count - 1
                        If PpgGlobalModule.GetObjectType(brn.OutItems.Item(i)) = PpgGlobalModule.ObjectTypeKeys.配管 Then
                            Dim tb As Tube = CType(brn.OutItems.Item(i), Tube)
                            ' A tube with a solenoid valve or 集合電磁弁 anywhere downstream is 3-way.
                            If GetBottomConnectedObjectType(tb, PpgGlobalModule.ObjectTypeKeys.電磁弁) OrElse GetBottomConnectedObjectType(tb, PpgGlobalModule.ObjectTypeKeys.集合電磁弁) Then
                                tb.Type = PpgGlobalModule.TubeTypes._3Way
                                tb.Shape.LineColor = PpgGlobalModule.SpgDrawingConfig.RefrigerantTube_3way
                            ElseIf GetBottomConnectedObjectType(tb, PpgGlobalModule.ObjectTypeKeys.HRBox) Then
                                If (_root.HRBoxSupported) Then
                                    tb.Type = PpgGlobalModule.TubeTypes._3Way
                                    tb.Shape.LineColor = PpgGlobalModule.SpgDrawingConfig.RefrigerantTube_3way
                                End If
                            Else
                                ' Tubes with none of those below are written back to 2-way, the
                                ' same state the clearing stage set.
                                tb.Type = PpgGlobalModule.TubeTypes._2Way
                                tb.Shape.LineColor = PpgGlobalModule.SpgDrawingConfig.RefrigerantTube_2way
                            End If
                        End If
                    Next i
                Next
            End If

            ' ＳＳＶ対象室内機設定
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                ' In 国内 mode, each kit is assigned to one indoor unit downstream of it: the only
                ' one, or the one with the shortest tube length back to the kit. Ties go to the
                ' unit listed first. Units not chosen keep the TargetSSV of Nothing set at the
                ' start.
                For Each ssvKit As SafetyShutoffValveKit In _tubingSystem.SafetyShutoffValveKits
                    Dim ssvIndoorUnits As List(Of IndoorUnit) = GetBottomConnectedIndoorUnits(ssvKit)
                    ' A kit with no indoor unit below it assigns nothing.
                    If ssvIndoorUnits.Count > 0 Then
                        If ssvIndoorUnits.Count = 1 Then
                            ' The kit is written on the indoor unit. When several kits choose the
                            ' same unit, the kit later in the list wins.
                            ssvIndoorUnits(0).TargetSSV = ssvKit
                        Else
                            ' With lengths 30, 18 and 25 the second unit is chosen. 30 replaces
                            ' MaxValue, 18 replaces 30, and 25 does not beat 18.
                            Dim ssv As Double = Double.MaxValue
                            Dim indoor As IndoorUnit = Nothing
                            For Each ii As IndoorUnit In ssvIndoorUnits
                                Dim d As Double = GetTopConnectedTubeLength(ii, ssvKit, False, Nothing)
                                If d < ssv Then
                                    ssv = d
                                    indoor = ii
                                End If
                            Next
                            indoor.TargetSSV = ssvKit
                        End If
                    End If
                Next
            End If

            ' レイヤーの表示状態を戻す
            _tubingSystem.SdoPage.Layers(PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing).Visible = originalVisibility1
            _tubingSystem.SdoPage.Layers(PpgGlobalModule.ReservedLayerKeys.Branch).Visible = originalVisibility2
            _tubingSystem.SdoPage.Layers(PpgGlobalModule.ReservedLayerKeys.Accessories).Visible = originalVisibility3
' The no-outdoor-unit jump arrives here before any clearing. The missing-division jump arrives
' after all lists have been cleared.
ExitSub:
        End Sub

#End Region

    End Class

End Namespace
