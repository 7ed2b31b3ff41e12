Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Belnedex.DrawingObjects.Utilities
Imports Belnedex.DrawingObjects
Imports Belnedex.DrawingObjects.BaseCollections

Namespace DocumentObjects

    Partial Public Class TubingSystemConnection_Drawing
        Inherits TubingSystemConnection

        ''' <summary>
        ''' Rebuilds the In/Out links of every item in the tubing system from the drawing. It first
        ''' clears all links. It then classifies the system as M1 box, PAC, quad or general. It
        ''' walks risers from outdoor units down and from indoor units up, and merges the recorded
        ''' ends at branches and reducers. After that it marks main tubes, splices in storage units
        ''' and compound valves, and sets 3-way types. Links are found by comparing shape points
        ''' with Identical or Equals, so a tube end that does not match a pin under that comparison
        ''' stays unconnected.
        ''' </summary>
        Public Overrides Sub RefreshConnections()
            ' A cancelled edit leaves every existing link, flag and colour untouched.
            If Me._tubingSystem.AfterEditEventCancel Then
                ' Leaving here happens before any layer is switched on and before TubingError is
                ' raised. The layer visibility of every floor page and the error flag therefore
                ' keep the values they had when the edit was cancelled, and no list, colour, type
                ' or main-tube set is touched on this path.
                Exit Sub
            End If

            ' Every shape search and every riser walk in this method is given this one wrapper,
            ' taken from the main window once at the start. The main window is not read again, so
            ' the same wrapper serves the whole rebuild, including the outdoor side, the indoor
            ' side and the clean-up passes.
            Dim shapeWrapper As PPGDSSdoWrapper = Me._root.MainWindow.SdoWrapper
            ' The three flags select one connection path below. The classification sets at most
            ' one of them, and all stay False outside 国内 mode.
            Dim isM1Box As Boolean = False
            ' Besides choosing the quad path in the classification, isQuad changes two later steps
            ' of the general path. The multi-unit outdoor merge links an indoor unit found at each
            ' new riser end, and the whole indoor side, from the triple branches onward, is
            ' skipped while isQuad is True.
            Dim isQuad = False
            ' isPAC can become True only for the two PAC_UX4 keys, in 国内 mode, when the set
            ' outdoor unit's UnitSize is 850, 1120 or 1400. Since the Select Case picks one case,
            ' isM1Box is then False, and the PAC path below replaces the general path entirely.
            Dim isPAC As Boolean = False
            ' This maps each page to the far ends reached by riser walks, together with the tubes
            ' that reached them. The merge loops consume it, and it is cleared between the outdoor
            ' side and the indoor side.
            Dim oldRisers As New Dictionary(Of SdoPage, PpgGlobalModule.SdoPointAndCountArray)

            ' With no outdoor units nothing is cleared, so all items keep the links from the last
            ' rebuild.
            If Me._tubingSystem.OutdoorUnits.Count <> 0 Then
                ' Each of the three dictionaries maps a Floor object to the Visible value that one
                ' layer of its page had before this rebuild. They are written only in the loop
                ' below and read only in the restore loop at the very end of the division branch.
                Dim floorPageTubingLayerState As New Dictionary(Of Floor, Boolean)
                ' This dictionary holds the Branch layer state. That layer matters because the
                ' merge loops, the PAC climb and the storage link all look up branch shapes on it
                ' at a merged or reached point.
                Dim floorPageBranchLayerState As New Dictionary(Of Floor, Boolean)
                ' This dictionary holds the Accessories layer state. The solenoid valve, safety
                ' kit and compound valve lookups all search that layer for group shapes at the far
                ' end of a tube.
                Dim floorPageAccessoriesLayerState As New Dictionary(Of Floor, Boolean)

                ' genGroupKeys gathers the distinct positive GenerateGroupKey values of every
                ' device that the reset loops below visit. Example: keys 3, 3, 0 and 5 met in that
                ' order leave the list as 3 and 5, because zero fails the positive test and the
                ' second 3 is already present.
                Dim genGroupKeys As List(Of Integer)
                ' Layers 1, 13 and 11 of every floor page are forced visible for the rebuild. Each
                ' floor's earlier state is kept so it can be put back, and that restore happens
                ' only at the end of the division branch below. Dictionary.Add throws
                ' ArgumentException if the same floor is met twice.
                For Each floor As Floor In Me._tubingSystem.FloorList.Values
                    ' The current visibility is read before the layer is switched on, so the value
                    ' saved is the user's own setting and not the True written on the next line.
                    ' With the two statements swapped, the restore at the end would leave every
                    ' one of these layers visible.
                    floorPageTubingLayerState.Add(floor, floor.Page.Layers(PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing).Visible)
                    ' Only the RefrigerantTubing, Branch and Accessories layers are forced on. The
                    ' Unit layer, which the outdoor, indoor and storage unit lookups also search,
                    ' keeps whatever visibility it had for the whole rebuild.
                    floor.Page.Layers(PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing).Visible = True
                    floorPageBranchLayerState.Add(floor, floor.Page.Layers(PpgGlobalModule.ReservedLayerKeys.Branch).Visible)
                    floor.Page.Layers(PpgGlobalModule.ReservedLayerKeys.Branch).Visible = True
                    floorPageAccessoriesLayerState.Add(floor, floor.Page.Layers(PpgGlobalModule.ReservedLayerKeys.Accessories).Visible)
                    floor.Page.Layers(PpgGlobalModule.ReservedLayerKeys.Accessories).Visible = True
                Next

                ' The list is created only after the layer loop has finished and before the first
                ' reset loop, which is the first place that adds keys to it.
                genGroupKeys = New List(Of Integer)

                ' Every list is cleared before any link is added, because the passes below only
                ' call Add and would otherwise duplicate the links from the previous run.
                For Each device As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                    ' An outdoor unit's OutItems is filled again later by the riser search at its
                    ' pin. On the general path the triple-branch pass may clear it once more and
                    ' leave a single tube in it.
                    device.InItems.Clear()
                    device.OutItems.Clear()
                    ' ReducerConnected is reset here because it is set again only when
                    ' AutoCreationReducer finds a reducer on this unit's riser.
                    device.ReducerConnected = False
                    ' The same positive-and-not-yet-listed test is repeated in every reset loop of
                    ' this block, so a key shared by, for example, an outdoor unit and a tube is
                    ' stored once, at the position of its first occurrence in loop order.
                    If device.GenerateGroupKey > 0 AndAlso genGroupKeys.Contains(device.GenerateGroupKey) = False Then
                        genGroupKeys.Add(device.GenerateGroupKey)
                    End If
                Next

                ' Indoor units get only their two lists cleared; no flag, type or colour is reset
                ' for them. In the PAC_UX4 case the classification below may also rebuild their
                ' function points before any link is made.
                For Each device As IndoorUnit In Me._tubingSystem.IndoorUnits
                    device.InItems.Clear()
                    device.OutItems.Clear()
                    If device.GenerateGroupKey > 0 AndAlso genGroupKeys.Contains(device.GenerateGroupKey) = False Then
                        genGroupKeys.Add(device.GenerateGroupKey)
                    End If
                Next

                ' Storage units are cleared here and cleared once more when the storage pass runs.
                ' The single-storage path clears only the first unit again, while the
                ' multi-storage path clears every storage unit again before linking.
                For Each device As IceThermalStorageUnit In Me._tubingSystem.IceThermalStorageUnits
                    device.InItems.Clear()
                    device.OutItems.Clear()
                    If device.GenerateGroupKey > 0 AndAlso genGroupKeys.Contains(device.GenerateGroupKey) = False Then
                        genGroupKeys.Add(device.GenerateGroupKey)
                    End If
                Next

                For Each device As Tube In Me._tubingSystem.Tubes
                    ' Tubes start as non-main, 2-way and unconnected. The later passes set
                    ' IsMainTube, the connection flags, the 3-way type and the colour only where
                    ' the new links call for it.
                    device.IsMainTube = False
                    ' Both connection flags start False here. The outdoor riser searches, the
                    ' outdoor merges and the PAC climb set IsConnectOutdoorUnit again, and only
                    ' the storage pass near the end sets IsConnectIceThermalStorageUnit on a tube.
                    device.IsConnectIceThermalStorageUnit = False
                    device.IsConnectOutdoorUnit = False
                    device.InItems.Clear()
                    device.OutItems.Clear()
                    device.Shape.LineColor = PpgGlobalModule.SpgDrawingConfig.RefrigerantTube_2way
                    ' The type and the colour are written as a pair, so a tube that no later pass
                    ' retypes is both typed _2Way and drawn in the 2-way colour. The 3-way typing
                    ' near the end writes the same pair whenever it changes a tube's type.
                    device.Type = PpgGlobalModule.TubeTypes._2Way
                    ' In 海外版 mode, the HR box master held by a tube is disposed and dropped on
                    ' every rebuild. An exception from Dispose is ignored so that one failure does
                    ' not stop the reset, and the field is cleared either way.
                    If (_root.ApplicationMode = Root.ApplicationModeKeys.海外版) Then
                        ' The master is released only when the tube holds one. Tubes without a
                        ' master skip the Try block, and tubes in any mode other than 海外版 keep
                        ' their master untouched by this rebuild.
                        If (Not (device.bkHRBoxMaster Is Nothing)) Then
                            Try
                                device.bkHRBoxMaster.Dispose()
                            Catch ex As Exception
                            End Try
                            device.bkHRBoxMaster = Nothing
                        End If
                    End If
                    ' Points the drawing shape back at its tube. The searches below cast shape.Tag
                    ' to Tube, so a shape whose tag is not its Tube is never linked.
                    If device.Shape IsNot Nothing Then device.Shape.Tag = device
                    If device.GenerateGroupKey > 0 AndAlso genGroupKeys.Contains(device.GenerateGroupKey) = False Then
                        genGroupKeys.Add(device.GenerateGroupKey)
                    End If
                Next

                ' Only IsConnectOutdoorUnit is reset on branches. IsConnectIceThermalStorageUnit
                ' on a branch is not touched by this loop, so a True written by an earlier rebuild
                ' stays until the storage pass writes it again.
                For Each device As Branch In Me._tubingSystem.Branches
                    device.InItems.Clear()
                    device.OutItems.Clear()
                    device.IsConnectOutdoorUnit = False
                    If device.GenerateGroupKey > 0 AndAlso genGroupKeys.Contains(device.GenerateGroupKey) = False Then
                        genGroupKeys.Add(device.GenerateGroupKey)
                    End If
                Next

                ' Header joints are cleared here and again at the start of their own pass. This
                ' early clear covers the paths where that pass never runs: M1 box, PAC, quad, and
                ' any system that has at least one triple branch.
                For Each device As HeaderJoint In Me._tubingSystem.HeaderJoints
                    device.InItems.Clear()
                    device.OutItems.Clear()
                    If device.GenerateGroupKey > 0 AndAlso genGroupKeys.Contains(device.GenerateGroupKey) = False Then
                        genGroupKeys.Add(device.GenerateGroupKey)
                    End If
                Next

                ' Solenoid valves have no pass of their own. They get links only when a
                ' header-joint inlet walk, an indoor-unit walk or the indoor merge meets one as a
                ' group shape on the Accessories layer.
                For Each device As SolenoidValve In Me._tubingSystem.SolenoidValves
                    device.InItems.Clear()
                    device.OutItems.Clear()
                    If device.GenerateGroupKey > 0 AndAlso genGroupKeys.Contains(device.GenerateGroupKey) = False Then
                        genGroupKeys.Add(device.GenerateGroupKey)
                    End If
                Next

                For Each device As CompoundSolenoidValve In Me._tubingSystem.CompoundSolenoidValves
                    device.InItems.Clear()
                    device.OutItems.Clear()
                    ' Out3WayTube is rebuilt by the compound-valve direction pass. Clearing it
                    ' here keeps a tube from an earlier run from lingering when that pass does not
                    ' run.
                    device.Out3WayTube = Nothing
                    If device.GenerateGroupKey > 0 AndAlso genGroupKeys.Contains(device.GenerateGroupKey) = False Then
                        genGroupKeys.Add(device.GenerateGroupKey)
                    End If

                Next

                ' Safety shutoff kits are reset only in 国内 mode. In other modes their lists are
                ' left as they were.
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    For Each device As SafetyShutoffValveKit In Me._tubingSystem.SafetyShutoffValveKits
                        device.InItems.Clear()
                        device.OutItems.Clear()
                        If device.GenerateGroupKey > 0 AndAlso genGroupKeys.Contains(device.GenerateGroupKey) = False Then
                            genGroupKeys.Add(device.GenerateGroupKey)
                        End If
                    Next
                End If

                ' HR boxes are reset only when HRBoxSupported is set.
                If _root.HRBoxSupported = True Then
                    For Each device As HRBox In Me._tubingSystem.HRBoxes
                        device.InItems.Clear()
                        device.OutItems.Clear()
                        ' Cleared for the same reason as the compound valves' Out3WayTube.
                        device.Out3WayTube = Nothing
                        If device.GenerateGroupKey > 0 AndAlso genGroupKeys.Contains(device.GenerateGroupKey) = False Then
                            genGroupKeys.Add(device.GenerateGroupKey)
                        End If
                    Next
                End If

                ' Reducers are relinked only as walks pass through them: the PAC feed search, both
                ' outdoor merge loops, the HR-box inlets in 海外版 mode, the indoor-unit walks and
                ' the indoor merge.
                For Each device As Reducer In Me._tubingSystem.Reducers
                    device.InItems.Clear()
                    device.OutItems.Clear()
                    If device.GenerateGroupKey > 0 AndAlso genGroupKeys.Contains(device.GenerateGroupKey) = False Then
                        genGroupKeys.Add(device.GenerateGroupKey)
                    End If
                Next

                ' No statement in this method adds a riser to a list directly. The riser check at
                ' the end works on whatever the helper calls placed in these lists during the
                ' rebuild.
                For Each device As Riser In Me._tubingSystem.Risers
                    device.InItems.Clear()
                    device.OutItems.Clear()
                    If device.GenerateGroupKey > 0 AndAlso genGroupKeys.Contains(device.GenerateGroupKey) = False Then
                        genGroupKeys.Add(device.GenerateGroupKey)
                    End If
                Next

                ' This method never adds to an UpDown's lists itself, so after this clear they
                ' hold only what the helper calls add during the rebuild.
                For Each device As UpDown In Me._tubingSystem.UpDowns
                    device.InItems.Clear()
                    device.OutItems.Clear()
                    If device.GenerateGroupKey > 0 AndAlso genGroupKeys.Contains(device.GenerateGroupKey) = False Then
                        genGroupKeys.Add(device.GenerateGroupKey)
                    End If
                Next

                ' Main tubes are cleared so that SetMainTubes starts from an empty set. The
                ' fallback further on tests MainTubes.Count = 0 to decide whether it must pick a
                ' main tube itself.
                Me._tubingSystem.MainTubesClear()

                ' All linking, and the restore of layer visibility, happen only when the system
                ' has an outdoor unit division.
                If Me._tubingSystem.OutdoorUnitDivision IsNot Nothing Then
                    ' TubingError stays True for the whole rebuild. It is cleared only when the
                    ' rebuild reaches the end of the division branch, so an exception on the way
                    ' leaves it True.
                    Me._tubingSystem.TubingError = True
                    ' The classification applies to 国内 mode only. In any other mode all three
                    ' flags stay False and the general path runs.
                    Select Case Me._tubingSystem.GroupKey
                        ' These three keys select the M1 box path whatever the number of outdoor
                        ' units. The large-capacity keys further down need exactly two outdoor
                        ' units to reach the same path.
                        Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_M1ダクト32_40馬力, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_M1ダクト40馬力, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_マルチ_リニューアル32HP
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                isM1Box = True
                            End If
                        ' Any other unit count for these two keys, or any mode other than 国内,
                        ' leaves all three flags False, so the general path runs without the quad
                        ' extras.
                        Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_M1_Wマルチ60馬力, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_Wマルチ_リニューアル60HP
                            ' For these keys, isQuad also needs exactly four outdoor units.
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso _tubingSystem.OutdoorUnits.Count = 4 Then
                                isQuad = True
                            End If
                        ' The same count rule applies to every key in this list, so all of them
                        ' behave alike: the choice depends only on the mode and on how many
                        ' outdoor units the system holds.
                        Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1大容量, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_大容量, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大容量, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1大容量_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_大容量ダクト_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大容量_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1大容量, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1大容量_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2大容量_リニューアル
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                ' For the large-capacity keys, 2 units select isM1Box and 4 select
                                ' isQuad. Any other count leaves both False.
                                Select Case Me._tubingSystem.OutdoorUnits.Count
                                    ' Two units select isM1Box, so a two-unit system with one of
                                    ' these keys is linked unit by unit straight to indoor units,
                                    ' with no branch merge and no main-tube pass.
                                    Case 2
                                        isM1Box = True
                                    ' Four units select isQuad, so the general path runs with
                                    ' indoor units linked at each merged riser end, and the whole
                                    ' indoor side from the triple branches onward is skipped.
                                    Case 4
                                        isQuad = True
                                End Select
                            End If
                        ' For these two keys the choice rests on the set outdoor unit's UnitSize
                        ' rather than on the number of outdoor units in the system.
                        Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル
                            ' A set outdoor unit is needed to read UnitSize from. Without one, no
                            ' flag is set.
                            If (_root.ApplicationMode = Root.ApplicationModeKeys.国内) AndAlso (_tubingSystem.SetOutdoorUnit IsNot Nothing) Then
                                ' Only UnitSize is read from the set outdoor unit. The number of
                                ' outdoor units in the system plays no part in this case, unlike
                                ' the W multi and large-capacity keys.
                                Dim setSize As Integer = _tubingSystem.SetOutdoorUnit.UnitSize
                                ' Sizes 850, 1120 and 1400 select isPAC, and 1600 selects isQuad.
                                ' Any other size selects neither, and the general path runs.
                                Select Case setSize
                                    Case 850, 1120, 1400
                                        ' The Count test guards only the point rebuild. isPAC is
                                        ' set below even with no indoor units, and the PAC path
                                        ' then makes no links at all, because it requires exactly
                                        ' one indoor unit.
                                        If _tubingSystem.IndoorUnits.Count > 0 Then
                                            For Each indoorUnit As IndoorUnit In _tubingSystem.IndoorUnits
                                                ' An indoor unit without exactly two function points
                                                ' gets two input points 300 units left and right of
                                                ' its pin. Example: a pin at (1000, 500) gives (700,
                                                ' 500) and (1300, 500). A unit that already has two
                                                ' points keeps them, wherever they sit.
                                                If indoorUnit.Shape.FunctionPoints.Count <> 2 Then
                                                    ' Clearing first means a unit with one, three or
                                                    ' more points ends up with exactly the two new
                                                    ' connect points. Every point it had before,
                                                    ' whatever its type, is dropped, and the new points
                                                    ' carry an empty label.
                                                    indoorUnit.Shape.FunctionPoints.Clear()
                                                    indoorUnit.Shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, indoorUnit.Shape.Pin.X - 300, indoorUnit.Shape.Pin.Y, 0.0, False, False, "")
                                                    indoorUnit.Shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, indoorUnit.Shape.Pin.X + 300, indoorUnit.Shape.Pin.Y, 0.0, False, False, "")
                                                    ' Refresh is called only for units whose points were
                                                    ' rebuilt, and only after both new points are in
                                                    ' place.
                                                    indoorUnit.Shape.Refresh()
                                                End If
                                            Next
                                        End If
                                        ' isPAC is set after every indoor unit has been brought to
                                        ' two points, so the PAC walk over the single indoor
                                        ' unit's function points sees exactly two of them.
                                        isPAC = True
                                    ' This size gets the same point rebuild as the smaller sizes
                                    ' but takes the quad path.
                                    Case 1600
                                        ' Size 1600 gets the same point rebuild, so indoor units
                                        ' in such a system also end with two points, although the
                                        ' quad path itself walks only from outdoor unit pins.
                                        If _tubingSystem.IndoorUnits.Count > 0 Then
                                            For Each indoorUnit As IndoorUnit In _tubingSystem.IndoorUnits
                                                If indoorUnit.Shape.FunctionPoints.Count <> 2 Then
                                                    indoorUnit.Shape.FunctionPoints.Clear()
                                                    indoorUnit.Shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, indoorUnit.Shape.Pin.X - 300, indoorUnit.Shape.Pin.Y, 0.0, False, False, "")
                                                    indoorUnit.Shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, indoorUnit.Shape.Pin.X + 300, indoorUnit.Shape.Pin.Y, 0.0, False, False, "")
                                                    indoorUnit.Shape.Refresh()
                                                End If
                                            Next
                                        End If
                                        ' Here isQuad is set without any check on the number of
                                        ' outdoor units, unlike the W multi and large-capacity
                                        ' keys, which require exactly four.
                                        isQuad = True
                                End Select
                            End If
                    End Select

                    ' In the M1 box path, each outdoor unit is linked straight to the tube at its
                    ' pin and, once the riser is accepted, to an indoor unit at the far end. No
                    ' branch, reducer, valve, storage or main-tube pass runs in this path.
                    If isM1Box Then
                        If (_root.ApplicationMode = Root.ApplicationModeKeys.国内) Then
                            Dim page As SdoPage = Nothing
                            For Each outdoorUnit As OutdoorUnit In _tubingSystem.OutdoorUnits
                                ' Every outdoor unit is searched on the first unit's page.
                                If page Is Nothing Then
                                    page = outdoorUnit.Floor.Page
                                End If
                                ' The unit's own OutItems, emptied by the reset, is passed as the
                                ' last argument. A found shape is used only when its tag is a
                                ' Tube, which the tube reset arranged for each tube in the
                                ' system's list by pointing its shape's tag back at it.
                                Dim tube As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(page, outdoorUnit.Shape.Pin, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, outdoorUnit.OutItems)

                                If tube IsNot Nothing AndAlso TypeOf tube.Tag Is Tube Then
                                    Dim riserTube As Tube = DirectCast(tube.Tag, Tube)
                                    ' The link is written on both objects: the unit lists the tube
                                    ' as an output and the tube lists the unit as an input. Most
                                    ' links in this method are made as such a pair of Add calls,
                                    ' one on each side.
                                    outdoorUnit.OutItems.Add(riserTube)
                                    riserTube.InItems.Add(outdoorUnit)
                                    riserTube.IsConnectOutdoorUnit = True

                                    ' The far end is vertex 0 unless vertex 0 lies on the pin, in
                                    ' which case it is the last vertex. Example: vertices (0, 0),
                                    ' (0, 500) and (800, 500) with the pin at (0, 0) give (800,
                                    ' 500).
                                    Dim bottomTubeVertex As SdoPoint = tube.Vertexes.Item(0)
                                    ' Identical is the end test used through most of the method. A
                                    ' few steps near the end, in the compound-valve direction
                                    ' pass, the 海外版 branch check and the HR-box clean-up, use
                                    ' Equals instead.
                                    If bottomTubeVertex.Identical(outdoorUnit.Shape.Pin) Then
                                        bottomTubeVertex = tube.Vertexes.Item(tube.Vertexes.Count - 1)
                                    End If
                                    ' The indoor unit is looked up only when the downstream walk
                                    ' from the far end is accepted. A rejected walk leaves the
                                    ' riser linked to its outdoor unit alone, with no output.
                                    If SetRiserToDownstream(shapeWrapper, riserTube, page, bottomTubeVertex) Then
                                        ' The indoor unit is found as an image shape on the Unit
                                        ' layer at the far end. Its tag must be an IndoorUnit, so
                                        ' any other unit shape sitting there is ignored.
                                        Dim targetUnit As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoShapeEx(page, bottomTubeVertex, PpgGlobalModule.ReservedLayerKeys.Unit, SdoShapeTypes.イメージ, Nothing)
                                        If targetUnit IsNot Nothing AndAlso (TypeOf targetUnit.Tag Is IndoorUnit) Then
                                            Dim indoorUnit As IndoorUnit = DirectCast(targetUnit.Tag, IndoorUnit)
                                            ' The indoor side is guarded against a duplicate link;
                                            ' the tube side is not.
                                            If indoorUnit.InItems.Contains(riserTube) = False Then
                                                indoorUnit.InItems.Add(riserTube)
                                            End If
                                            riserTube.OutItems.Add(indoorUnit)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Else
                        ' The PAC path runs only in 国内 mode with exactly one indoor unit.
                        ' Otherwise no links are made beyond the reset.
                        If isPAC Then
                            ' These locals are shared by both phases of the PAC path. The walk
                            ' from the indoor unit finds getBranch, and the feed search and the
                            ' climb then start from that branch.
                            Dim getIndoorUnit As IndoorUnit
                            Dim getBranch, nextBranch As Branch
                            Dim getTube As Tube
                            Dim page As SdoPage
                            If (_root.ApplicationMode = Root.ApplicationModeKeys.国内) AndAlso (_tubingSystem.IndoorUnits.Count = 1) Then
                                ' ItemAt(0) is the only indoor unit here, since the condition
                                ' above requires a count of exactly one.
                                getIndoorUnit = _tubingSystem.IndoorUnits.ItemAt(0)
                                getBranch = Nothing
                                ' page is the indoor unit's page and serves the tube search at
                                ' each function point. page2 below is the found tube's own floor
                                ' page and serves that tube's upstream walk.
                                page = getIndoorUnit.Floor.Page
                                ' Both function points of the single indoor unit are followed
                                ' upstream toward a shared branch.
                                For Each functionPoint As SdoFunctionPoint In getIndoorUnit.Shape.FunctionPoints
                                    ' The indoor unit's InItems is the last argument. On the
                                    ' second function point it already holds the tube linked at
                                    ' the first one.
                                    Dim tube As SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(page, functionPoint.Location, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, getIndoorUnit.InItems)
                                    If tube IsNot Nothing AndAlso TypeOf tube.Tag Is Tube Then
                                        getTube = DirectCast(tube.Tag, Tube)
                                        Dim page2 As SdoPage = getTube.Floor.Page
                                        getTube.OutItems.Add(getIndoorUnit)
                                        getIndoorUnit.InItems.Add(getTube)
                                        ' The far end is vertex 0 unless vertex 0 is identical to
                                        ' the function point, in which case the last vertex is
                                        ' taken. Example: vertices (700, 500) and (700, 2000) with
                                        ' the point at (700, 500) give (700, 2000).
                                        Dim bottomTubeVertex = tube.Vertexes.Item(0)
                                        If bottomTubeVertex.Identical(functionPoint.Location) Then
                                            bottomTubeVertex = tube.Vertexes.Item(tube.Vertexes.Count - 1)
                                        End If
                                        ' A rejected upstream walk leaves this tube linked to the
                                        ' indoor unit only; it is never attached to a branch in
                                        ' this loop.
                                        If SetRiserToUpstream(shapeWrapper, getTube, page2, bottomTubeVertex) Then
                                            ' The branch is searched for only once, from the first
                                            ' tube whose upstream walk is accepted. Any later tube
                                            ' from the other function point is attached to that
                                            ' same branch.
                                            If getBranch Is Nothing Then
                                                ' The branch is the first one in the system's
                                                ' collection whose pin is identical to the far end.
                                                ' Later branches at the same point are not
                                                ' considered.
                                                For Each branch As Branch In _tubingSystem.Branches
                                                    If branch.Shape.Pin.Identical(bottomTubeVertex) Then
                                                        getBranch = branch
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                            ' When no branch was found, this tube gets no input,
                                            ' and getBranch stays Nothing, so the second function
                                            ' point repeats the branch search from its own tube.
                                            If getBranch IsNot Nothing Then
                                                getBranch.OutItems.Add(getTube)
                                                getTube.InItems.Add(getBranch)
                                            End If
                                        End If
                                    End If
                                Next
                                ' With no branch found from either function point the PAC path
                                ' ends here, and only the indoor unit and its tubes carry links
                                ' from this rebuild.
                                If getBranch IsNot Nothing Then
                                    ' topConnectedMainTube will mark the tube where the main run
                                    ' starts and connectedBranch the branch above it. Both stay
                                    ' Nothing when the scan below finds no feed path, and then the
                                    ' climb does not run.
                                    Dim topConnectedMainTube As Tube = Nothing
                                    Dim connectedBranch As Branch = Nothing
                                    ' Each tube touching the branch pin that is not already one of
                                    ' its outputs becomes one of its inputs. The feed side is
                                    ' found by elimination, not by a walk. The scan stops at the
                                    ' first feed tube that leads to a branch.
                                    For Each tube As Tube In _tubingSystem.Tubes
                                        ' The floor page is read for every tube in the system,
                                        ' including tubes that never touch the branch pin.
                                        Dim tubeFloor As Floor = tube.Floor
                                        Dim page2 As SdoPage = tubeFloor.Page
                                        ' This test asks whether the branch pin is among the
                                        ' tube's vertices, so a pin on a middle vertex also
                                        ' matches. The tubes linked from the indoor side are then
                                        ' excluded by the OutItems check.
                                        If tube.Shape.Vertexes.Contains(getBranch.Shape.Pin, True) Then
                                            If getBranch.OutItems.Contains(tube) = False Then
                                                ' Every tube that passes both checks is made an
                                                ' input of the branch, even when its upstream walk
                                                ' below is rejected.
                                                getBranch.InItems.Add(tube)
                                                tube.OutItems.Add(getBranch)
                                                ' If the pin lies on a middle vertex, neither end is
                                                ' identical to it, and vertex 0 is taken as the far
                                                ' end.
                                                Dim bottomTubeVertex = tube.Shape.Vertexes.Item(0)
                                                If bottomTubeVertex.Identical(getBranch.Shape.Pin) Then
                                                    bottomTubeVertex = tube.Shape.Vertexes.Item(tube.Shape.Vertexes.Count - 1)
                                                End If
                                                ' A branch at the far end of the feed tube ends the
                                                ' search, and that tube becomes the top of the main
                                                ' run.
                                                If SetRiserToUpstream(shapeWrapper, tube, page2, bottomTubeVertex) Then
                                                    ' Only the first branch whose pin is identical to
                                                    ' the feed tube's far end is linked, and
                                                    ' connectedBranch records it for the climb.
                                                    For Each nextBranch In _tubingSystem.Branches
                                                        If nextBranch.Shape.Pin.Identical(bottomTubeVertex) Then
                                                            tube.InItems.Add(nextBranch)
                                                            nextBranch.OutItems.Add(tube)
                                                            connectedBranch = nextBranch
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                                ' Without a branch above, a reducer at the far end
                                                ' is tried. The feed tube is then marked main, and
                                                ' the tube leading into the reducer becomes the top
                                                ' only if its other end is at a branch.
                                                If connectedBranch Is Nothing Then
                                                    '次のレデューサーを探す
                                                    For Each reducer As Reducer In _tubingSystem.Reducers
                                                        ' A reducer is taken only when its pin is identical
                                                        ' to the feed tube's far end. Unlike the outdoor
                                                        ' merges, this search is not limited to the feed
                                                        ' tube's page.
                                                        If reducer.Shape.Pin.Identical(bottomTubeVertex) Then
                                                            tube.InItems.Add(reducer)
                                                            reducer.OutItems.Add(tube)
                                                            ' The feed tube is marked main as soon as a reducer
                                                            ' is found above it, before it is known whether a
                                                            ' branch lies beyond the reducer.
                                                            tube.IsMainTube = True
                                                            '２本目の配管を探す
                                                            For Each nextTube As Tube In _tubingSystem.Tubes
                                                                ' The feed tube itself is skipped, since one of its
                                                                ' own vertices is the reducer pin.
                                                                If nextTube IsNot tube Then
                                                                    ' The second tube at the reducer is taken without an
                                                                    ' upstream walk; only its far end is checked for a
                                                                    ' branch.
                                                                    If nextTube.Shape.Vertexes.Contains(reducer.Shape.Pin, True) = True Then
                                                                        ' Every other tube touching the reducer pin becomes
                                                                        ' an input of the reducer, whether or not a branch
                                                                        ' is found at its far end. The scan goes on until
                                                                        ' one of them leads to a branch.
                                                                        reducer.InItems.Add(nextTube)
                                                                        nextTube.OutItems.Add(reducer)
                                                                        bottomTubeVertex = nextTube.Shape.Vertexes.Item(0)
                                                                        If bottomTubeVertex.Identical(reducer.Shape.Pin) Then
                                                                            bottomTubeVertex = nextTube.Shape.Vertexes.Item(nextTube.Shape.Vertexes.Count - 1)
                                                                        End If
                                                                        For Each nextBranch In _tubingSystem.Branches
                                                                            If nextBranch.Shape.Pin.Identical(bottomTubeVertex) Then
                                                                                nextTube.InItems.Add(nextBranch)
                                                                                nextBranch.OutItems.Add(nextTube)
                                                                                connectedBranch = nextBranch
                                                                                ' The tube above the reducer, not the feed tube
                                                                                ' below it, becomes the top of the main run.
                                                                                topConnectedMainTube = nextTube
                                                                                Exit For
                                                                            End If
                                                                        Next
                                                                        ' Both loops are left as soon as a branch is found
                                                                        ' above the reducer, so a second reducer at the same
                                                                        ' point is not tried.
                                                                        If connectedBranch IsNot Nothing Then
                                                                            Exit For
                                                                        End If
                                                                    End If
                                                                End If
                                                            Next
                                                            If connectedBranch IsNot Nothing Then
                                                                Exit For
                                                            End If
                                                        End If
                                                    Next
                                                Else
                                                    ' This Else also runs for a later feed tube once
                                                    ' connectedBranch was set through a reducer on an
                                                    ' earlier one. That later tube then replaces
                                                    ' topConnectedMainTube, and the scan stops there.
                                                    topConnectedMainTube = tube
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    Next
                                    ' This runs only when a top tube was found. connectedBranch is
                                    ' always set whenever topConnectedMainTube is, so the climb
                                    ' below can start from it. The top tube and the tubes
                                    ' SetMainTubes adds from it form the main run.
                                    If topConnectedMainTube IsNot Nothing Then
                                        ' The top tube is flagged main here, before SetMainTubes
                                        ' is called with it, so the flag is set whatever
                                        ' SetMainTubes does with the tube.
                                        topConnectedMainTube.IsMainTube = True
                                        SetMainTubes(shapeWrapper, topConnectedMainTube)
                                        Dim page2 As SdoPage = Nothing

                                        ' All outdoor units are searched on the first unit's page.
                                        ' A riser that ends on a branch marks that branch as fed
                                        ' from an outdoor unit.
                                        For Each outdoorUnit As OutdoorUnit In _tubingSystem.OutdoorUnits
                                            If page2 Is Nothing Then
                                                page2 = outdoorUnit.Floor.Page
                                            End If
                                            ' As in the other paths, the unit's emptied OutItems
                                            ' is the last argument, and only a Tube tag is
                                            ' accepted as the riser.
                                            Dim tube As SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(page2, outdoorUnit.Shape.Pin, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, outdoorUnit.OutItems)
                                            If tube IsNot Nothing AndAlso TypeOf tube.Tag Is Tube Then
                                                Dim riserTube As Tube = DirectCast(tube.Tag, Tube)
                                                riserTube.IsConnectOutdoorUnit = True
                                                riserTube.InItems.Add(outdoorUnit)
                                                outdoorUnit.OutItems.Add(riserTube)

                                                ' No riser walk is made here; the far end is taken
                                                ' directly and compared with each branch pin.
                                                Dim bottomTubeVertex As SdoPoint = tube.Vertexes.Item(0)
                                                If bottomTubeVertex.Identical(outdoorUnit.Shape.Pin) Then
                                                    bottomTubeVertex = tube.Vertexes.Item(tube.Vertexes.Count - 1)
                                                End If
                                                ' Only the first branch with an identical pin is
                                                ' linked, and it is flagged as fed from an outdoor
                                                ' unit. A riser ending anywhere else stays linked to
                                                ' its outdoor unit alone.
                                                For Each branch As Branch In _tubingSystem.Branches
                                                    If branch.Shape.Pin.Identical(bottomTubeVertex) Then
                                                        branch.InItems.Add(riserTube)
                                                        riserTube.OutItems.Add(branch)
                                                        branch.IsConnectOutdoorUnit = True
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                        Next
                                        ' The climb starts from the branch found above the main
                                        ' run. connectedBranch2 moves upward round by round while
                                        ' connectedBranch keeps the first branch.
                                        Dim connectedBranch2 As Branch = connectedBranch
                                        Dim connectedTube As Tube = Nothing
                                        ' This loop climbs from branch to branch. A tube at the
                                        ' current branch pin that is in neither of its lists
                                        ' becomes that branch's feed. A branch at the tube's far
                                        ' end then becomes the current one and gets the tube as an
                                        ' output. The loop stops when no such tube is left or when
                                        ' no branch sits at the far end. The Contains checks keep
                                        ' a tube from being taken twice, which is what ends the
                                        ' loop.
                                        While (True)
                                            ' Both values are reset at the start of each round.
                                            ' connectedTube tells the checks after the For whether
                                            ' any new tube was found, and page is taken from the
                                            ' first such tube.
                                            connectedTube = Nothing
                                            page = Nothing
                                            For Each tube As Tube In _tubingSystem.Tubes
                                                ' The branch pin may lie on any vertex of the tube.
                                                ' Tubes already in either list of the current branch
                                                ' are skipped, so each tube is taken at most once
                                                ' per branch.
                                                If tube.Shape.Vertexes.Contains(connectedBranch2.Shape.Pin, True) = True Then
                                                    If (connectedBranch2.InItems.Contains(tube) = False) AndAlso (connectedBranch2.OutItems.Contains(tube) = False) Then
                                                        Dim bottomTubeVertex As SdoPoint = tube.Shape.Vertexes.Item(0)
                                                        If bottomTubeVertex.Identical(connectedBranch2.Shape.Pin) Then
                                                            bottomTubeVertex = tube.Shape.Vertexes.Item(tube.Shape.Vertexes.Count - 1)
                                                        End If

                                                        ' The tube is recorded and linked as the branch's
                                                        ' input before its far end is checked, so it stays
                                                        ' linked even when no branch is found there.
                                                        connectedTube = tube
                                                        connectedBranch2.InItems.Add(tube)
                                                        tube.OutItems.Add(connectedBranch2)
                                                        ' Every tube the climb passes through is flagged as
                                                        ' connected to an outdoor unit, whether or not a
                                                        ' branch is found above it.
                                                        tube.IsConnectOutdoorUnit = True

                                                        If page Is Nothing Then
                                                            page = tube.Floor.Page
                                                        End If
                                                        ' The branch at the far end is found as an image
                                                        ' shape on the Branch layer, on the page of the
                                                        ' first tube this round, not by comparing pins as
                                                        ' the earlier PAC searches do.
                                                        Dim branchShape As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoShapeEx(page, bottomTubeVertex, PpgGlobalModule.ReservedLayerKeys.Branch, SdoShapeTypes.イメージ, Nothing)
                                                        If branchShape IsNot Nothing Then
                                                            If branchShape.Tag IsNot Nothing Then
                                                                If TypeOf branchShape.Tag Is Branch Then
                                                                    ' The tube becomes an output of the new branch, and
                                                                    ' the next round searches from that branch's pin.
                                                                    connectedBranch2 = DirectCast(branchShape.Tag, Branch)
                                                                    connectedBranch2.OutItems.Add(tube)
                                                                    tube.InItems.Add(connectedBranch2)
                                                                    Exit For
                                                                End If
                                                            End If
                                                        End If
                                                        ' Setting connectedBranch2 to Nothing makes the test
                                                        ' after the For end the climb.
                                                        connectedBranch2 = Nothing
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                            If connectedTube Is Nothing Then
                                                Exit While
                                            ElseIf connectedBranch2 Is Nothing Then
                                                Exit While
                                            End If
                                        End While
                                    End If
                                End If
                            End If
                        Else
                            ' In the general path, each outdoor unit on its own page gets the tube
                            ' at its pin as its riser. A single outdoor unit's riser is marked
                            ' main at once, and every accepted riser end is recorded in oldRisers.
                            For Each outdoorUnit As OutdoorUnit In _tubingSystem.OutdoorUnits
                                ' Unlike the M1 box and PAC paths, each outdoor unit here is
                                ' searched on its own floor page, so units on different floors
                                ' each find a riser on their own page.
                                Dim page As SdoPage = outdoorUnit.Floor.Page
                                Dim tube As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(page, outdoorUnit.Shape.Pin, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, outdoorUnit.OutItems)
                                If tube IsNot Nothing AndAlso TypeOf tube.Tag Is Tube Then
                                    Dim riserTube As Tube = DirectCast(tube.Tag, Tube)
                                    outdoorUnit.OutItems.Add(riserTube)
                                    riserTube.InItems.Add(outdoorUnit)
                                    riserTube.IsConnectOutdoorUnit = True
                                    ' With one outdoor unit its riser is marked main straight
                                    ' away. With several, no riser is marked here, and main tubes
                                    ' come from the merge below.
                                    If _tubingSystem.OutdoorUnits.Count = 1 Then
                                        riserTube.IsMainTube = True
                                    End If

                                    ' This new point is always overwritten by one of the two ends
                                    ' below.
                                    Dim bottomTubeVertex As SdoPoint = New SdoPoint()
                                    ' If neither end of the riser is identical to the pin, vertex
                                    ' 0 is taken as the far end.
                                    If riserTube.Shape.Vertexes.Item(0).Identical(outdoorUnit.Shape.Pin) Then
                                        bottomTubeVertex = riserTube.Shape.Vertexes.Item(riserTube.Shape.Vertexes.Count - 1)
                                    Else
                                        bottomTubeVertex = riserTube.Shape.Vertexes.Item(0)
                                    End If
                                    ' A rejected downstream walk leaves the riser linked to its
                                    ' unit but records nothing, so that riser takes no part in the
                                    ' merge below.
                                    If SetRiserToDownstream(shapeWrapper, riserTube, page, bottomTubeVertex) Then
                                        ' oldRisers is keyed by page. For each far end a riser
                                        ' walk reached, it holds the tubes that arrived there. The
                                        ' merge loops read Count of each entry: 2 looks for a
                                        ' branch, 1 looks for a reducer. Example: two outdoor
                                        ' risers both ending at point A give one entry for A with
                                        ' Count 2.
                                        If oldRisers.ContainsKey(page) = False Then oldRisers.Add(page, New PpgGlobalModule.SdoPointAndCountArray)
                                        oldRisers(page).Add(bottomTubeVertex, riserTube)
                                    End If
                                End If
                            Next

                            ' With several outdoor units, the risers recorded above are joined
                            ' step by step downstream. Two ends at a branch become that branch's
                            ' inputs, and the tube leaving the branch becomes main. Its far end
                            ' then replaces the merged point. Example: risers from two units
                            ' ending at A, a branch at A and a tube A–B leaving it replace A by B,
                            ' and the next pass continues from B.
                            If _tubingSystem.OutdoorUnits.Count > 1 Then
                                'U1エコダン、ハイパワー、HPなど
                                Dim reconnected As Boolean = False
                                ' The copy is taken once before the first pass. Only its keys are
                                ' enumerated; each page's list is always read and changed through
                                ' oldRisers itself.
                                Dim bufSdoPointAndCountArray As New Dictionary(Of SdoPage, PpgGlobalModule.SdoPointAndCountArray)(oldRisers)
                                Do
                                    ' reconnected records whether any point was merged during this
                                    ' pass over the pages. A pass with no merge ends the Do.
                                    reconnected = False
                                    ' This enumerates a copy of the dictionary, not oldRisers
                                    ' itself. The body may add a new page to oldRisers, and adding
                                    ' to a Dictionary while its own Keys are being enumerated
                                    ' throws InvalidOperationException. The copy is refreshed
                                    ' after each pass, so pages added during a pass are visited on
                                    ' the next one.
                                    For Each page As SdoPage In bufSdoPointAndCountArray.Keys
                                        ' The upper bound of a VB For is read once, when the loop
                                        ' starts. A successful merge changes oldRisers(page) and
                                        ' leaves this For with Exit For, so the loop never indexes
                                        ' the changed list with the old bound. The outer Do then
                                        ' repeats until a full pass over every page merges
                                        ' nothing.
                                        For pointCount As Integer = 0 To oldRisers(page).Count - 1
                                            ' The entry is read by index from the live list in
                                            ' oldRisers, not from the copy.
                                            Dim sdoPointAndCount As PpgGlobalModule.SdoPointAndCount = oldRisers(page).Item(pointCount)
                                            ' Count 2 means two recorded tubes ended at the same
                                            ' point, and the code treats that point as a merge
                                            ' that needs a Branch shape. A point without a Branch
                                            ' tag is skipped and stays in the list, so it is
                                            ' looked at again on every pass.
                                            If sdoPointAndCount.Count = 2 Then
                                                ' The branch is looked up as an image shape on the
                                                ' Branch layer at the merged point, on the page the
                                                ' point was recorded for.
                                                Dim branchShape As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoShapeEx(page, sdoPointAndCount.Point, PpgGlobalModule.ReservedLayerKeys.Branch, SdoShapeTypes.イメージ, Nothing)
                                                If branchShape Is Nothing OrElse TypeOf branchShape.Tag IsNot Branch Then
                                                    Continue For
                                                End If
                                                ' Every recorded tag becomes an input of the branch.
                                                ' Only tags that are Tubes get the branch as an
                                                ' output and the outdoor flag, so any other tag is
                                                ' linked on the branch side only.
                                                Dim oldBranch As Branch = DirectCast(branchShape.Tag, Branch)
                                                For Each obj As Object In sdoPointAndCount.Tags
                                                    oldBranch.InItems.Add(obj)
                                                    If TypeOf obj Is Tube Then
                                                        Dim tobj As Tube = DirectCast(obj, Tube)
                                                        tobj.OutItems.Add(oldBranch)
                                                        tobj.IsConnectOutdoorUnit = True
                                                    End If
                                                Next
                                                ' The branch itself is flagged as fed from an
                                                ' outdoor unit before its outgoing tube is searched.
                                                oldBranch.IsConnectOutdoorUnit = True
                                                ' The branch's outgoing tube is passed to
                                                ' SetMainTubes, and its far end replaces the merged
                                                ' point.
                                                Dim mainTube As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(page, sdoPointAndCount.Point, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, oldBranch.InItems)
                                                If mainTube IsNot Nothing Then
                                                    ' The tag is cast without a TypeOf test, so a
                                                    ' non-Tube tag on the found shape raises
                                                    ' InvalidCastException, which ends the rebuild with
                                                    ' TubingError still True and the three layers still
                                                    ' forced on.
                                                    Dim tobj As Tube = DirectCast(mainTube.Tag, Tube)

                                                    tobj.InItems.Add(oldBranch)
                                                    ' SetMainTubes is given only the tube leaving each
                                                    ' merged branch. The risers from the units
                                                    ' themselves are not passed to it in this loop.
                                                    SetMainTubes(shapeWrapper, tobj)
                                                    oldBranch.OutItems.Add(tobj)
                                                    Dim riserBottomPoint As SdoPoint
                                                    If mainTube.Vertexes.Item(0).Identical(sdoPointAndCount.Point) Then
                                                        riserBottomPoint = mainTube.Vertexes.Item(mainTube.Vertexes.Count - 1)
                                                    Else
                                                        riserBottomPoint = mainTube.Vertexes.Item(0)
                                                    End If
                                                    ' The merged point is removed whether or not the
                                                    ' walk below is accepted. Only an accepted walk
                                                    ' records a new end and raises reconnected.
                                                    oldRisers(page).Remove(sdoPointAndCount.Point)
                                                    If SetRiserToDownstream(shapeWrapper, tobj, page, riserBottomPoint) Then
                                                        If oldRisers.ContainsKey(page) = False Then
                                                            oldRisers.Add(page, New PpgGlobalModule.SdoPointAndCountArray)
                                                        End If
                                                        ' The new end is recorded with the outgoing tube
                                                        ' alone, so it reaches Count 2 only if another
                                                        ' recorded end already shares that point.
                                                        oldRisers(page).Add(riserBottomPoint, tobj)
                                                        ' With isQuad set, an indoor unit sitting at the new
                                                        ' end is linked directly to the tube.
                                                        If isQuad Then
                                                            Dim targetUnit As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoShapeEx(page, riserBottomPoint, PpgGlobalModule.ReservedLayerKeys.Unit, SdoShapeTypes.イメージ, Nothing)
                                                            If targetUnit IsNot Nothing AndAlso TypeOf targetUnit.Tag Is IndoorUnit Then
                                                                Dim indoorUnit As IndoorUnit = DirectCast(targetUnit.Tag, IndoorUnit)
                                                                indoorUnit.InItems.Add(tobj)
                                                                tobj.OutItems.Add(indoorUnit)
                                                            End If
                                                        End If
                                                        ' A successful merge ends the For over this page's
                                                        ' points at once. The remaining pages of the current
                                                        ' copy are still visited in this pass.
                                                        reconnected = True
                                                        Exit For
                                                    End If
                                                End If
                                            ElseIf sdoPointAndCount.Count = 1 Then
                                                ' point1 starts as the recorded end and is moved to
                                                ' the reducer's far side below, so after a merge it
                                                ' names the new end.
                                                Dim point1 As SdoPoint = sdoPointAndCount.Point
                                                Dim oldReducer As Reducer = Nothing
                                                ' The reducer must be on the same page as the
                                                ' recorded end and have a pin identical to it. The
                                                ' first such reducer in collection order is used.
                                                For Each reducer As Reducer In _tubingSystem.Reducers
                                                    If reducer.Floor.Page Is page Then
                                                        If reducer.Shape.Pin.Identical(point1) Then
                                                            oldReducer = reducer
                                                            Exit For
                                                        End If
                                                    End If
                                                Next
                                                ' Every tube recorded at the point feeds the reducer
                                                ' and is passed to SetMainTubes. The tube leaving
                                                ' the reducer is then followed, and its far end
                                                ' replaces the point.
                                                If oldReducer IsNot Nothing Then
                                                    ' Every tag recorded at the point becomes an input
                                                    ' of the reducer and is passed to SetMainTubes as it
                                                    ' stands. Only Tube tags get the reducer added to
                                                    ' their outputs.
                                                    For Each obj As Object In sdoPointAndCount.Tags
                                                        oldReducer.InItems.Add(obj)
                                                        SetMainTubes(shapeWrapper, obj)
                                                        If TypeOf obj Is Tube Then
                                                            DirectCast(obj, Tube).OutItems.Add(oldReducer)
                                                        End If
                                                    Next
                                                    ' The reducer's InItems, which now holds the feeding
                                                    ' tubes, is the last argument of the search at the
                                                    ' reducer pin.
                                                    Dim mainTube As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(page, point1, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, oldReducer.InItems)
                                                    If mainTube IsNot Nothing Then
                                                        ' As in the branch case, the tag is cast without a
                                                        ' TypeOf test, so a non-Tube tag raises
                                                        ' InvalidCastException.
                                                        Dim obj As Tube = DirectCast(mainTube.Tag, Tube)
                                                        obj.InItems.Add(oldReducer)
                                                        oldReducer.OutItems.Add(obj)


                                                        ' Here too the point is removed before the walk, and
                                                        ' a rejected walk leaves nothing recorded in its
                                                        ' place.
                                                        oldRisers(page).Remove(point1)
                                                        If mainTube.Vertexes.Item(0).Identical(point1) Then
                                                            point1 = mainTube.Vertexes.Item(mainTube.Vertexes.Count - 1)
                                                        Else
                                                            point1 = mainTube.Vertexes.Item(0)
                                                        End If
                                                        If SetRiserToDownstream(shapeWrapper, obj, page, point1) Then
                                                            If oldRisers.ContainsKey(page) = False Then
                                                                oldRisers.Add(page, New PpgGlobalModule.SdoPointAndCountArray)
                                                            End If
                                                            oldRisers(page).Add(point1, obj)
                                                            reconnected = True
                                                            Exit For
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next
                                    Next
                                    bufSdoPointAndCountArray = New Dictionary(Of SdoPage, PpgGlobalModule.SdoPointAndCountArray)(oldRisers)
                                Loop While reconnected = True
                            ElseIf _tubingSystem.OutdoorUnits.Count = 1 Then
                                ' With one outdoor unit only Count 1 entries are handled, passing
                                ' through reducers. Count 2 entries are left as they are.
                                Dim reconnected As Boolean
                                ' This loop has the same shape as the multi-unit one: a copy of
                                ' the pages, a live list per page, and a pass repeated until
                                ' nothing merges.
                                Dim bufSdoPointAndCountArray As New Dictionary(Of SdoPage, PpgGlobalModule.SdoPointAndCountArray)(oldRisers)
                                Do
                                    reconnected = False
                                    For Each page As SdoPage In bufSdoPointAndCountArray.Keys
                                        For pointCount As Integer = 0 To oldRisers(page).Count - 1
                                            Dim sdoPointAndCount As PpgGlobalModule.SdoPointAndCount = oldRisers(page).Item(pointCount)
                                            If sdoPointAndCount.Count = 1 Then
                                                Dim oldReducer As Reducer = Nothing
                                                For Each reducer As Reducer In _tubingSystem.Reducers
                                                    If reducer.Floor.Page Is page Then
                                                        If reducer.Shape.Pin.Identical(sdoPointAndCount.Point) Then
                                                            oldReducer = reducer
                                                            Exit For
                                                        End If
                                                    End If
                                                Next
                                                ' With no reducer at the point, the entry stays in
                                                ' the list and is looked at again on every later
                                                ' pass.
                                                If oldReducer IsNot Nothing Then
                                                    For Each obj As Object In sdoPointAndCount.Tags
                                                        oldReducer.InItems.Add(obj)
                                                        SetMainTubes(shapeWrapper, obj)
                                                        If TypeOf obj Is Tube Then
                                                            Dim o As Tube = DirectCast(obj, Tube)
                                                            o.OutItems.Add(oldReducer)
                                                            ' Unlike the multi-unit loop, the tubes here are
                                                            ' also flagged as connected to the outdoor unit.
                                                            o.IsConnectOutdoorUnit = True
                                                        End If
                                                    Next
                                                    Dim mainTube As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(page, sdoPointAndCount.Point, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, oldReducer.InItems)
                                                    If mainTube IsNot Nothing Then
                                                        Dim obj As Tube = DirectCast(mainTube.Tag, Tube)
                                                        obj.InItems.Add(oldReducer)
                                                        oldReducer.OutItems.Add(obj)

                                                        Dim point2 As SdoPoint
                                                        If mainTube.Vertexes.Item(0).Identical(sdoPointAndCount.Point) Then
                                                            point2 = mainTube.Vertexes.Item(mainTube.Vertexes.Count - 1)
                                                        Else
                                                            point2 = mainTube.Vertexes.Item(0)
                                                        End If
                                                        ' The point is removed before the walk, as in the
                                                        ' multi-unit loop, so a rejected walk leaves no
                                                        ' entry for it.
                                                        oldRisers(page).Remove(sdoPointAndCount.Point)
                                                        If SetRiserToDownstream(shapeWrapper, obj, page, point2) Then
                                                            If oldRisers.ContainsKey(page) = False Then
                                                                oldRisers.Add(page, New PpgGlobalModule.SdoPointAndCountArray)
                                                            End If
                                                            oldRisers(page).Add(point2, obj)
                                                            reconnected = True
                                                            Exit For
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next
                                    Next
                                    bufSdoPointAndCountArray = New Dictionary(Of SdoPage, PpgGlobalModule.SdoPointAndCountArray)(oldRisers)
                                Loop While reconnected = True
                            End If

                            ' Only the first input of the tube at each reducer pin is checked.
                            ' When that input is an outdoor unit, the unit gets ReducerConnected.
                            If _tubingSystem.OutdoorUnitDivision.AutoCreationReducer Then
                                For Each reducer As Reducer In _tubingSystem.Reducers
                                    Dim page As SdoPage = reducer.Floor.Page
                                    ' Each reducer is searched on its own floor page, with its
                                    ' OutItems as the last argument. The first input is read only
                                    ' when the tube has at least one.
                                    Dim tube As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(page, reducer.Shape.Pin, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, reducer.OutItems)
                                    If tube IsNot Nothing AndAlso TypeOf tube.Tag Is Tube Then
                                        Dim riserTube As Tube = DirectCast(tube.Tag, Tube)
                                        If riserTube.InItems.Count > 0 AndAlso TypeOf riserTube.InItems.Item(0) Is OutdoorUnit Then
                                            DirectCast(riserTube.InItems.Item(0), OutdoorUnit).ReducerConnected = True
                                        End If
                                    End If
                                Next
                            End If
                            ' The outdoor-side ends are no longer needed here; the indoor-side
                            ' passes record into the same dictionary.
                            oldRisers.Clear()

                            ' With isQuad set, triple branches are not relinked and every pass
                            ' nested inside this If is skipped. Quad systems get only the links
                            ' made by the outdoor-side walks and merges above.
                            If isQuad = False Then
                                ' Each triple branch's inlet and three outlets are handled on its
                                ' own floor page. This loop records nothing in oldRisers, so the
                                ' indoor merge never sees its ends.
                                For Each tripleBranch As TripleBranch In _tubingSystem.TripleBranches
                                    ' Triple branches are not part of the reset at the start of
                                    ' the method, so their links are cleared here, and only on
                                    ' this path.
                                    tripleBranch.InItems.Clear()
                                    tripleBranch.OutItems.Clear()

                                    ' Function point 0 is the inlet, and Out1 to Out3 below are
                                    ' the outlets.
                                    Dim pointIn As SdoPoint = tripleBranch.Shape.FunctionPoints(0).Location
                                    Dim tube1 As Belnedex.DrawingObjects.SdoShape
                                    Dim page As SdoPage = tripleBranch.Floor.Page

                                    'In
                                    Dim riserPoint As SdoPoint
                                    ' Nothing is passed as the last argument here, so the inlet
                                    ' search gets no list from the triple branch.
                                    tube1 = shapeWrapper.SearchSdoPolylineShapeByVertex(page, pointIn, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing)
                                    If tube1 IsNot Nothing AndAlso TypeOf tube1.Tag Is Tube Then
                                        Dim t As Tube = DirectCast(tube1.Tag, Tube)
                                        ' The inlet tube is linked as feeding the triple branch
                                        ' before any walk; a rejected walk keeps that link.
                                        t.OutItems.Add(tripleBranch)
                                        tripleBranch.InItems.Add(t)
                                        If tube1.Vertexes.Item(0).Identical(pointIn) = True Then
                                            riserPoint = tube1.Vertexes.Item(tube1.Vertexes.Count - 1)
                                        Else
                                            riserPoint = tube1.Vertexes.Item(0)
                                        End If
                                        ' The upstream walk starts from the inlet tube's far end,
                                        ' and the unit lookup is made at that same point on the
                                        ' Unit layer.
                                        If SetRiserToUpstream(shapeWrapper, t, page, riserPoint) Then
                                            Dim riserShape As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoShapeEx(page, riserPoint, PpgGlobalModule.ReservedLayerKeys.Unit, SdoShapeTypes.イメージ, Nothing)
                                            If Not riserShape Is Nothing Then
                                                If TypeOf riserShape.Tag Is OutdoorUnit Then
                                                    ' The main run is started from this tube only in 国内
                                                    ' mode.
                                                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then SetMainTubes(shapeWrapper, t)
                                                    Dim parentOutdoorUnit As OutdoorUnit = DirectCast(riserShape.Tag, OutdoorUnit)
                                                    If parentOutdoorUnit.OutItems.Contains(t) = False Then
                                                        t.InItems.Add(parentOutdoorUnit)
                                                        ' The outdoor unit's earlier outputs are dropped so
                                                        ' this tube becomes its only output, but only when
                                                        ' the tube was not already listed.
                                                        parentOutdoorUnit.OutItems.Clear()
                                                        parentOutdoorUnit.OutItems.Add(t)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' The For runs over the enum keys Out1 to Out3 and uses each
                                    ' as a function point index, so a triple-branch shape with
                                    ' fewer points raises an exception on the indexing.
                                    For out As PpgGlobalModule.TripleFunctionPointKeys = PpgGlobalModule.TripleFunctionPointKeys.Out1 To PpgGlobalModule.TripleFunctionPointKeys.Out3
                                        ' page is set to the same floor page on each outlet, and
                                        ' pointIn is reused for the outlet's location.
                                        page = tripleBranch.Floor.Page
                                        pointIn = tripleBranch.Shape.FunctionPoints(out).Location
                                        tube1 = shapeWrapper.SearchSdoPolylineShapeByVertex(page, pointIn, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing)
                                        If Not tube1 Is Nothing AndAlso TypeOf tube1.Tag Is Tube Then
                                            Dim t As Tube = DirectCast(tube1.Tag, Tube)
                                            t.InItems.Add(tripleBranch)
                                            tripleBranch.OutItems.Add(t)
                                            ' riserPoint2 is the outlet tube's far end: the last
                                            ' vertex when vertex 0 is identical to the outlet
                                            ' point, otherwise vertex 0.
                                            Dim riserPoint2 As SdoPoint
                                            If tube1.Vertexes.Item(0).Identical(pointIn) = True Then
                                                riserPoint2 = tube1.Vertexes.Item(tube1.Vertexes.Count - 1)
                                            Else
                                                riserPoint2 = tube1.Vertexes.Item(0)
                                            End If
                                            ' The downstream walk is started from the outlet point
                                            ' pointIn itself, while the indoor-unit lookup below
                                            ' is made at the far end riserPoint2.
                                            If SetRiserToDownstream(shapeWrapper, t, page, pointIn) Then
                                                Dim indoorUnitShape As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoShapeEx(page, riserPoint2, PpgGlobalModule.ReservedLayerKeys.Unit, SdoShapeTypes.イメージ, Nothing)
                                                If Not indoorUnitShape Is Nothing Then
                                                    If TypeOf indoorUnitShape.Tag Is IndoorUnit Then
                                                        Dim indoorUnit As IndoorUnit = DirectCast(indoorUnitShape.Tag, IndoorUnit)
                                                        t.OutItems.Add(indoorUnit)
                                                        ' On the indoor side the same replacement applies:
                                                        ' the unit ends up with this tube as its only input.
                                                        indoorUnit.InItems.Clear()
                                                        indoorUnit.InItems.Add(t)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                Next

                                ' Almost all later passes run only when the system has no triple
                                ' branches. That covers header joints, compound-valve collection,
                                ' HR boxes, the indoor-side walks and merge, the main-tube
                                ' fallback, storage units, the compound-valve direction pass and
                                ' the HR-box clean-up. A single triple branch anywhere skips all
                                ' of them, and the method goes straight to clearing TubingError.
                                If _tubingSystem.TripleBranches.Count = 0 Then
                                    ' Header joints are handled on their own floor page. Their
                                    ' inlets are walked and recorded for the indoor-side merge,
                                    ' and their outlets are linked without a walk.
                                    For Each headerJoint As HeaderJoint In _tubingSystem.HeaderJoints
                                        Dim pointIn As SdoPoint
                                        Dim pageBase As SdoPage
                                        Dim tube As Belnedex.DrawingObjects.SdoShape
                                        ' The lists are cleared again here, so any link added to a
                                        ' header joint since the reset is dropped before the
                                        ' inlets are scanned.
                                        headerJoint.InItems.Clear()
                                        headerJoint.OutItems.Clear()
                                        pageBase = headerJoint.Floor.Page

                                        ' The For covers the keys from in1 to in2, and each key is
                                        ' used directly as the function point index.
                                        For pointFunction As PpgGlobalModule.HeaderJointFunctionPointKeys = PpgGlobalModule.HeaderJointFunctionPointKeys.in1 To PpgGlobalModule.HeaderJointFunctionPointKeys.in2
                                            pointIn = headerJoint.Shape.FunctionPoints(pointFunction).Location
                                            ' Inlets in1 and in2 are followed. Each tube found
                                            ' feeds the header joint, and its far end is recorded
                                            ' for the indoor-side merge only when the downstream
                                            ' walk is accepted.
                                            tube = shapeWrapper.SearchSdoPolylineShapeByVertex(pageBase, pointIn, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, headerJoint.InItems)
                                            If Not (tube Is Nothing) AndAlso TypeOf tube.Tag Is Tube Then
                                                Dim t As Tube = DirectCast(tube.Tag, Tube)
                                                ' The tube is linked as an input before any walk, so
                                                ' it stays an input even when its downstream walk is
                                                ' rejected and nothing is recorded.
                                                headerJoint.InItems.Add(t)
                                                t.OutItems.Add(headerJoint)
                                                Dim riserPoint As SdoPoint
                                                ' The far end is the vertex away from the inlet
                                                ' point; if vertex 0 is identical to the inlet, the
                                                ' last vertex is used.
                                                If tube.Vertexes.Item(0).Identical(pointIn) = True Then
                                                    riserPoint = tube.Vertexes.Item(tube.Vertexes.Count - 1)
                                                Else
                                                    riserPoint = tube.Vertexes.Item(0)
                                                End If
                                                If SetRiserToDownstream(shapeWrapper, t, pageBase, riserPoint) Then
                                                    ' lowerEnd starts True, so the header-side end is
                                                    ' recorded unless a valve step below records a point
                                                    ' further down.
                                                    Dim lowerEnd As Boolean = True
                                                    ' The mode read here comes from the tubing system's
                                                    ' Root, while most of the method reads the _root
                                                    ' field of this class.
                                                    Select Case _tubingSystem.Root.ApplicationMode
                                                        Case Root.ApplicationModeKeys.国内
                                                            ' Two division IDs get a valve check at the far end,
                                                            ' and the numbers are matched as they stand. When a
                                                            ' solenoid valve or safety shutoff kit sits there
                                                            ' and the tube beyond it is accepted, the point past
                                                            ' the valve is recorded instead, and lowerEnd stops
                                                            ' the header end from being recorded as well.
                                                            Select Case _tubingSystem.OutdoorUnitDivisionID
                                                                Case 10038, 15027
                                                                    ' Valves are found as group shapes on the
                                                                    ' Accessories layer at the far end. Only
                                                                    ' SolenoidValve and SafetyShutoffValveKit tags are
                                                                    ' handled; any other tag leaves lowerEnd True.
                                                                    Dim ShutoffShape As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoShapeEx(pageBase, riserPoint, PpgGlobalModule.ReservedLayerKeys.Accessories, SdoShapeTypes.グループ, Nothing)
                                                                    If Not (ShutoffShape Is Nothing) Then
                                                                        If TypeOf ShutoffShape.Tag Is SolenoidValve Then
                                                                            ' The header tube becomes the valve's output and the
                                                                            ' tube found beyond the valve becomes its input, so
                                                                            ' links run from the far side of the valve toward
                                                                            ' the header joint.
                                                                            Dim shutoffTube As SolenoidValve = DirectCast(ShutoffShape.Tag, SolenoidValve)
                                                                            shutoffTube.OutItems.Add(t)
                                                                            t.InItems.Add(shutoffTube)
                                                                            ' The valve's OutItems, which now holds the header
                                                                            ' tube, is the last argument of the search beyond
                                                                            ' the valve.
                                                                            Dim tube2 As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(pageBase, riserPoint, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, shutoffTube.OutItems)
                                                                            If Not (tube2 Is Nothing) AndAlso TypeOf tube2.Tag Is Tube Then
                                                                                Dim t2 As Tube = DirectCast(tube2.Tag, Tube)
                                                                                t2.OutItems.Add(shutoffTube)
                                                                                shutoffTube.InItems.Add(t2)
                                                                                ' riserPoint moves to the far end of the tube beyond
                                                                                ' the valve before its walk, so it has moved even if
                                                                                ' the walk is rejected.
                                                                                If tube2.Vertexes.Item(0).Identical(riserPoint) = True Then
                                                                                    riserPoint = tube2.Vertexes.Item(tube2.Vertexes.Count - 1)
                                                                                Else
                                                                                    riserPoint = tube2.Vertexes.Item(0)
                                                                                End If
                                                                                If SetRiserToDownstream(shapeWrapper, t2, pageBase, riserPoint) Then
                                                                                    ' When the walk beyond the valve is rejected,
                                                                                    ' lowerEnd stays True, and the record below pairs
                                                                                    ' the header tube t with riserPoint as already moved
                                                                                    ' past the valve.
                                                                                    lowerEnd = False
                                                                                    If oldRisers.ContainsKey(pageBase) = False Then oldRisers.Add(pageBase, New PpgGlobalModule.SdoPointAndCountArray)
                                                                                    oldRisers(pageBase).Add(riserPoint, t2)
                                                                                End If
                                                                            End If

                                                                        Else
                                                                            If TypeOf ShutoffShape.Tag Is SafetyShutoffValveKit Then
                                                                                ' The safety kit is handled the same way as the
                                                                                ' solenoid valve above, with the kit's OutItems
                                                                                ' passed to the search beyond it.
                                                                                Dim shutoffValve As SafetyShutoffValveKit = DirectCast(ShutoffShape.Tag, SafetyShutoffValveKit)
                                                                                shutoffValve.OutItems.Add(t)
                                                                                t.InItems.Add(shutoffValve)
                                                                                Dim tube2 As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(pageBase, riserPoint, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, shutoffValve.OutItems)
                                                                                If Not (tube2 Is Nothing) AndAlso TypeOf tube2.Tag Is Tube Then
                                                                                    Dim t2 As Tube = DirectCast(tube2.Tag, Tube)
                                                                                    t2.OutItems.Add(shutoffValve)
                                                                                    shutoffValve.InItems.Add(t2)
                                                                                    If tube2.Vertexes.Item(0).Identical(riserPoint) = True Then
                                                                                        riserPoint = tube2.Vertexes.Item(tube2.Vertexes.Count - 1)
                                                                                    Else
                                                                                        riserPoint = tube2.Vertexes.Item(0)
                                                                                    End If
                                                                                    If SetRiserToDownstream(shapeWrapper, t2, pageBase, riserPoint) Then
                                                                                        lowerEnd = False
                                                                                        If oldRisers.ContainsKey(pageBase) = False Then oldRisers.Add(pageBase, New PpgGlobalModule.SdoPointAndCountArray)
                                                                                        oldRisers(pageBase).Add(riserPoint, t2)
                                                                                    End If
                                                                                End If

                                                                            End If
                                                                        End If
                                                                    End If
                                                            End Select
                                                            ' The pair recorded is riserPoint and the header
                                                            ' tube t. When a valve tube was found but its walk
                                                            ' was rejected, riserPoint already lies past the
                                                            ' valve.
                                                            If lowerEnd Then
                                                                If oldRisers.ContainsKey(pageBase) = False Then oldRisers.Add(pageBase, New PpgGlobalModule.SdoPointAndCountArray)
                                                                oldRisers(pageBase).Add(riserPoint, t)
                                                            End If
                                                        ' In 海外版 mode the header end is recorded without any
                                                        ' valve check. In any other mode nothing is recorded
                                                        ' for this inlet.
                                                        Case Root.ApplicationModeKeys.海外版
                                                            ' Here the far end is recorded without any accessory
                                                            ' search, so a valve at the header joint's far end
                                                            ' is not linked by this pass in 海外版 mode.
                                                            If oldRisers.ContainsKey(pageBase) = False Then oldRisers.Add(pageBase, New PpgGlobalModule.SdoPointAndCountArray)
                                                            oldRisers(pageBase).Add(riserPoint, t)
                                                    End Select

                                                End If
                                            End If
                                        Next

                                        ' The outlet range runs to the last function point the
                                        ' shape actually has, so header joints with any number of
                                        ' outlets are covered. Outlets are linked without any
                                        ' riser walk.
                                        For pointFunction As PpgGlobalModule.HeaderJointFunctionPointKeys = PpgGlobalModule.HeaderJointFunctionPointKeys.out1 To headerJoint.Shape.FunctionPoints.Count - 1
                                            ' Each outlet is searched with the header joint's
                                            ' OutItems as the last argument, and the tube found
                                            ' becomes an output of the header joint.
                                            pointIn = headerJoint.Shape.FunctionPoints(pointFunction).Location
                                            tube = shapeWrapper.SearchSdoPolylineShapeByVertex(headerJoint.Floor.Page, pointIn, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, headerJoint.OutItems)
                                            If Not tube Is Nothing AndAlso TypeOf tube.Tag Is Tube Then
                                                Dim t As Tube = DirectCast(tube.Tag, Tube)
                                                headerJoint.OutItems.Add(t)
                                                t.InItems.Add(headerJoint)
                                            End If
                                        Next

                                    Next

                                    ' These lists hold the tubes on each compound valve's 3-way
                                    ' points, together with those points. The tubes are not linked
                                    ' here; the indoor-side walks use the lists to notice when a
                                    ' walk has reached a compound valve.
                                    Dim shutoffTubes As New ArrayList()
                                    Dim shutoffPoints As New ArrayList()

                                    ' Each compound valve is scanned on its own floor page. Its
                                    ' 3-way points only fill the two shared lists, and its 2-way
                                    ' outlets are linked.
                                    For Each sv As CompoundSolenoidValve In _tubingSystem.CompoundSolenoidValves
                                        Dim tube As Belnedex.DrawingObjects.SdoShape
                                        Dim point1 As SdoPoint
                                        ' The reset already cleared these lists; clearing them
                                        ' again drops any link added to the valve since then.
                                        sv.InItems.Clear()
                                        sv.OutItems.Clear()
                                        Dim pageBase As SdoPage = sv.Floor.Page

                                        For svPointIndex As PpgGlobalModule.CSVKitFunctionPointKeys = PpgGlobalModule.CSVKitFunctionPointKeys.inout3way1 To PpgGlobalModule.CSVKitFunctionPointKeys.inout3way2
                                            point1 = sv.Shape.FunctionPoints(svPointIndex).Location
                                            ' sv.InItems is the last argument and is not added to
                                            ' in this loop, so both 3-way searches receive an
                                            ' empty list.
                                            tube = shapeWrapper.SearchSdoPolylineShapeByVertex(pageBase, point1, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, sv.InItems)
                                            If Not tube Is Nothing AndAlso TypeOf tube.Tag Is Tube Then
                                                Dim t As Tube = DirectCast(tube.Tag, Tube)
                                                ' The two lists are filled together, so the tube and
                                                ' the point at the same index belong together. A
                                                ' 3-way point with no tube adds nothing to either
                                                ' list.
                                                shutoffTubes.Add(t)
                                                shutoffPoints.Add(point1)
                                            End If
                                        Next

                                        ' The upper bound is the literal 4, not an enum key, so
                                        ' the outlets scanned run from out2way1 to function point
                                        ' 4. A tube is linked as an outlet only when the upstream
                                        ' walk from the valve point is accepted.
                                        For svPointIndex As Integer = PpgGlobalModule.CSVKitFunctionPointKeys.out2way1 To 4
                                            ' The literal bound means a valve shape with fewer
                                            ' points than that bound raises an exception on the
                                            ' indexing.
                                            point1 = sv.Shape.FunctionPoints(svPointIndex).Location
                                            tube = shapeWrapper.SearchSdoPolylineShapeByVertex(pageBase, point1, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, sv.OutItems)
                                            ' pageBase is set again after each search, to the same
                                            ' floor page it already held.
                                            pageBase = sv.Floor.Page
                                            If Not tube Is Nothing AndAlso TypeOf tube.Tag Is Tube Then
                                                Dim t As Tube = DirectCast(tube.Tag, Tube)
                                                ' The upstream walk here starts from the valve's own
                                                ' function point, not from the tube's far end as
                                                ' most other passes do.
                                                If SetRiserToUpstream(shapeWrapper, t, pageBase, point1) = True Then
                                                    sv.OutItems.Add(t)
                                                    t.InItems.Add(sv)
                                                End If
                                            End If
                                        Next
                                    Next

                                    ' HR boxes are linked only when HRBoxSupported is set, the
                                    ' same condition that governed their reset.
                                    If _root.HRBoxSupported = True Then
                                        For Each device As HRBox In _tubingSystem.HRBoxes
                                            ' The lists are cleared again so that this pass alone
                                            ' decides the box's links on this path.
                                            device.InItems.Clear()
                                            device.OutItems.Clear()

                                            Dim pageBase As SdoPage = device.Floor.Page
                                            ' Inlets inout3way1 and inout3way2 are tried in order,
                                            ' and each tube found feeds the box.
                                            For pointIndex As PpgGlobalModule.HRBoxFunctionPointKeys = PpgGlobalModule.HRBoxFunctionPointKeys.inout3way1 To PpgGlobalModule.HRBoxFunctionPointKeys.inout3way2
                                                ' Function point keys are used directly as indexes
                                                ' into the box shape's points.
                                                Dim point1 As SdoPoint = device.Shape.FunctionPoints(pointIndex).Location
                                                ' The box's InItems is the last argument; on the
                                                ' first inlet point it is still empty.
                                                Dim tube As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(pageBase, point1, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, device.InItems)
                                                If tube IsNot Nothing AndAlso TypeOf tube.Tag Is Tube Then
                                                    Dim t As Tube = DirectCast(tube.Tag, Tube)
                                                    device.InItems.Add(t)
                                                    t.OutItems.Add(device)
                                                    Dim pointUp As SdoPoint
                                                    If tube.Vertexes.Item(0).Identical(point1) = True Then
                                                        pointUp = tube.Vertexes.Item(tube.Vertexes.Count - 1)
                                                    Else
                                                        pointUp = tube.Vertexes.Item(0)
                                                    End If
                                                    If SetRiserToUpstream(shapeWrapper, t, pageBase, pointUp) = False Then
                                                        ' A rejected upstream walk ends the inlet scan. The
                                                        ' tube stays linked to the box as an input, but no
                                                        ' point is recorded for it and the remaining inlet
                                                        ' point is not tried.
                                                        Exit For
                                                    End If
                                                    ' In 国内 mode the inlet tube's far end is recorded as
                                                    ' it is. In 海外版 mode up to two reducers above it are
                                                    ' passed first, and the point beyond them is
                                                    ' recorded.
                                                    Select Case _tubingSystem.Root.ApplicationMode
                                                        ' In 国内 mode the inlet tube's far end is recorded as
                                                        ' soon as the upstream walk is accepted, without any
                                                        ' reducer or branch step.
                                                        Case Root.ApplicationModeKeys.国内
                                                            If oldRisers.ContainsKey(pageBase) = False Then
                                                                oldRisers.Add(pageBase, New PpgGlobalModule.SdoPointAndCountArray)
                                                            End If
                                                            oldRisers(pageBase).Add(pointUp, t)
                                                        Case Root.ApplicationModeKeys.海外版
                                                            ' The reducer must be on the box's page and have a
                                                            ' pin identical to pointUp. The first such reducer
                                                            ' in collection order is taken.
                                                            Dim containedReducer As Reducer = Nothing
                                                            For Each loopRedducer As Reducer In _tubingSystem.Reducers
                                                                If loopRedducer.Floor.Page Is pageBase Then
                                                                    If loopRedducer.Shape.Pin.Identical(pointUp) Then
                                                                        containedReducer = loopRedducer
                                                                        Exit For
                                                                    End If
                                                                End If
                                                            Next
                                                            If containedReducer IsNot Nothing Then
                                                                containedReducer.OutItems.Add(t)
                                                                t.InItems.Add(containedReducer)
                                                                ' The reducer's OutItems, now holding the inlet
                                                                ' tube, is the last argument of the search above the
                                                                ' reducer.
                                                                Dim tube2 As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(pageBase, pointUp, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, containedReducer.OutItems)
                                                                If tube2 IsNot Nothing AndAlso TypeOf tube2.Tag Is Tube Then
                                                                    Dim t2 As Tube = DirectCast(tube2.Tag, Tube)
                                                                    t2.OutItems.Add(containedReducer)
                                                                    containedReducer.InItems.Add(t2)
                                                                    ' pointUp moves to the far end of the tube above the
                                                                    ' reducer.
                                                                    If tube2.Vertexes.Item(0).Identical(pointUp) Then
                                                                        pointUp = tube2.Vertexes.Item(tube2.Vertexes.Count - 1)
                                                                    Else
                                                                        pointUp = tube2.Vertexes.Item(0)
                                                                    End If
                                                                    ' If no tube is found above the reducer, or this
                                                                    ' walk is rejected, nothing is recorded for the
                                                                    ' inlet, and t stays the inlet tube for the branch
                                                                    ' check below.
                                                                    If SetRiserToUpstream(shapeWrapper, t2, pageBase, pointUp) Then
                                                                        ' This second reducer search is not limited to the
                                                                        ' current page.
                                                                        For Each nextReducer As Reducer In _tubingSystem.Reducers
                                                                            If nextReducer IsNot containedReducer Then
                                                                                If nextReducer.Shape.Pin.Identical(pointUp) Then
                                                                                    ' The Contains tests keep the second reducer and the
                                                                                    ' tube above the first one from being linked to each
                                                                                    ' other twice.
                                                                                    If nextReducer.OutItems.Contains(t2) = False Then nextReducer.OutItems.Add(t2)
                                                                                    If t2.InItems.Contains(nextReducer) = False Then t2.InItems.Add(nextReducer)
                                                                                    ' The next pipe is the first other tube, on any
                                                                                    ' page, whose vertices contain pointUp. Its far end
                                                                                    ' becomes the new pointUp.
                                                                                    For Each nextPipe As Tube In _tubingSystem.Tubes
                                                                                        If nextPipe IsNot t2 Then
                                                                                            If nextPipe.Shape.Vertexes.Contains(pointUp, True) Then
                                                                                                If nextPipe.OutItems.Contains(nextReducer) = False Then nextPipe.OutItems.Add(nextReducer)
                                                                                                If nextReducer.InItems.Contains(nextPipe) = False Then nextReducer.InItems.Add(nextPipe)
                                                                                                t2 = nextPipe
                                                                                                If nextPipe.Shape.Vertexes.Item(0).Identical(pointUp) Then
                                                                                                    pointUp = nextPipe.Shape.Vertexes.Item(nextPipe.Shape.Vertexes.Count - 1)
                                                                                                Else
                                                                                                    pointUp = nextPipe.Shape.Vertexes.Item(0)
                                                                                                End If
                                                                                                ' The result of this walk is not checked. t2 and
                                                                                                ' pointUp have already moved to the next pipe, and
                                                                                                ' they are what gets recorded below.
                                                                                                SetRiserToUpstream(shapeWrapper, t2, pageBase, pointUp)
                                                                                                Exit For
                                                                                            End If
                                                                                        End If
                                                                                    Next
                                                                                    ' Only the first matching second reducer is
                                                                                    ' followed, whether or not a next pipe was found
                                                                                    ' above it.
                                                                                    Exit For
                                                                                End If
                                                                            End If
                                                                        Next
                                                                        ' The tube recorded, and used for the branch check
                                                                        ' below, is the last one reached above the reducers.
                                                                        t = t2

                                                                        If oldRisers.ContainsKey(pageBase) = False Then
                                                                            oldRisers.Add(pageBase, New PpgGlobalModule.SdoPointAndCountArray)
                                                                        End If
                                                                        oldRisers(pageBase).Add(pointUp, t)
                                                                    End If
                                                                End If
                                                            Else
                                                                ' With no reducer at pointUp, the inlet tube's far
                                                                ' end is recorded as it is.
                                                                If oldRisers.ContainsKey(pageBase) = False Then oldRisers.Add(pageBase, New PpgGlobalModule.SdoPointAndCountArray)
                                                                oldRisers(pageBase).Add(pointUp, t)
                                                            End If
                                                            ' A branch at pointUp is attached only when there
                                                            ' are fewer than two indoor units and the tube still
                                                            ' has no input. This match uses Equals, where the
                                                            ' other passes use Identical.
                                                            If _tubingSystem.IndoorUnits.Count >= 2 OrElse t.InItems.Count <> 0 Then
                                                            Else
                                                                ' The loop variable is named Branch, like the type.
                                                                ' Pins are compared with Equals, and only the first
                                                                ' match is linked.
                                                                For Each Branch As Branch In _tubingSystem.Branches
                                                                    If Branch.Shape.Pin.Equals(pointUp) Then
                                                                        t.InItems.Add(Branch)
                                                                        Branch.OutItems.Add(t)
                                                                        Exit For
                                                                    End If
                                                                Next
                                                            End If
                                                    End Select
                                                    ' This leaves after the first inlet point whose tube
                                                    ' was accepted, in either mode. Each HR box gets at
                                                    ' most one inlet tube, and the second 3-way point is
                                                    ' not scanned once the first succeeded.
                                                    Exit For
                                                End If
                                            Next

                                            ' The outlets scanned follow the master's indoor-unit
                                            ' count. A count of 4, 6 or 8 selects out2way4,
                                            ' out2way6 or out2way8 as the last point, and any
                                            ' other count scans out2way1 only. Example: a master
                                            ' with 6 indoor units scans out2way1 to out2way6.
                                            Dim lastPointIndex As PpgGlobalModule.HRBoxFunctionPointKeys = PpgGlobalModule.HRBoxFunctionPointKeys.out2way1
                                            Select Case device.Master.IndoorUnits
                                                Case 4
                                                    lastPointIndex = PpgGlobalModule.HRBoxFunctionPointKeys.out2way4
                                                Case 6
                                                    lastPointIndex = PpgGlobalModule.HRBoxFunctionPointKeys.out2way6
                                                Case 8
                                                    lastPointIndex = PpgGlobalModule.HRBoxFunctionPointKeys.out2way8
                                            End Select
                                            For pointIndex As PpgGlobalModule.HRBoxFunctionPointKeys = PpgGlobalModule.HRBoxFunctionPointKeys.out2way1 To lastPointIndex
                                                Dim pointBranch As SdoPoint = device.Shape.FunctionPoints(pointIndex).Location
                                                ' Each outlet tube is searched on the box's page,
                                                ' with the box's OutItems as the last argument, and
                                                ' is linked without any walk.
                                                Dim tubeBranch As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(pageBase, pointBranch, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, device.OutItems)
                                                If tubeBranch IsNot Nothing AndAlso TypeOf tubeBranch.Tag Is Tube Then
                                                    Dim t As Tube = DirectCast(tubeBranch.Tag, Tube)
                                                    device.OutItems.Add(t)
                                                    t.InItems.Add(device)
                                                End If
                                            Next
                                        Next
                                    End If

                                    ' page3 is set for every indoor unit, so each unit is searched
                                    ' on its own floor page.
                                    Dim page3 As SdoPage = Nothing
                                    ' Each indoor unit's tube is walked upstream through at most
                                    ' one valve and a few reducers, and the point reached is
                                    ' recorded for the indoor-side merge.
                                    For Each indoorUnit As IndoorUnit In _tubingSystem.IndoorUnits
                                        page3 = indoorUnit.Floor.Page
                                        Dim tube1 As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(page3, indoorUnit.Shape.Pin, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, indoorUnit.InItems)
                                        If Not tube1 Is Nothing Then
                                            ' A tube with fewer than two vertices has no far end,
                                            ' so it is skipped.
                                            If tube1.Vertexes.Count >= 2 Then
                                                ' The pin must sit on the first or the last vertex.
                                                ' A tube that passes through the pin in mid-run is
                                                ' ignored.
                                                If tube1.Vertexes.Item(0).Identical(indoorUnit.Shape.Pin) = True Or tube1.Vertexes.Item(tube1.Vertexes.Count - 1).Identical(indoorUnit.Shape.Pin) = True Then
                                                    ' Only a Tube tag is linked. The end test above has
                                                    ' already rejected tubes that merely pass through
                                                    ' the pin.
                                                    If TypeOf tube1.Tag Is Tube Then
                                                        Dim t As Tube = DirectCast(tube1.Tag, Tube)
                                                        indoorUnit.InItems.Add(t)
                                                        t.OutItems.Add(indoorUnit)

                                                        Dim riserPoint As SdoPoint
                                                        If tube1.Vertexes.Item(0).Identical(indoorUnit.Shape.Pin) = True Then
                                                            riserPoint = tube1.Vertexes.Item(tube1.Vertexes.Count - 1)
                                                        Else
                                                            riserPoint = tube1.Vertexes.Item(0)
                                                        End If
                                                        ' Nothing is recorded for this unit unless this
                                                        ' first upstream walk is accepted. With a rejected
                                                        ' walk only the indoor-side link above remains.
                                                        If SetRiserToUpstream(shapeWrapper, t, page3, riserPoint) Then
                                                            ' The accessory at the tube's far end is looked up
                                                            ' once, as a group shape on the Accessories layer,
                                                            ' and its tag type picks one of three walks.
                                                            Dim accessoryShape As SdoShape = shapeWrapper.SearchSdoShapeEx(page3, riserPoint, PpgGlobalModule.ReservedLayerKeys.Accessories, SdoShapeTypes.グループ, Nothing)
                                                            ' The reducer-only search in the final Else runs
                                                            ' only when an accessory shape is found here whose
                                                            ' tag is neither valve type. With no accessory shape
                                                            ' at the point, the walk stops at the first tube.
                                                            If Not accessoryShape Is Nothing Then
                                                                If TypeOf accessoryShape.Tag Is SolenoidValve Then
                                                                    ' The valve becomes the indoor tube's input and the
                                                                    ' tube its output, so links run from the far side of
                                                                    ' the valve toward the indoor unit.
                                                                    Dim s As SolenoidValve = DirectCast(accessoryShape.Tag, SolenoidValve)
                                                                    s.OutItems.Add(t)
                                                                    t.InItems.Add(s)
                                                                    ' The search beyond the valve passes the valve's
                                                                    ' OutItems, which now holds the indoor tube.
                                                                    Dim tube2 As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(page3, riserPoint, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, s.OutItems)
                                                                    If tube2 IsNot Nothing AndAlso TypeOf tube2.Tag Is Tube Then
                                                                        ' t moves to the tube beyond the valve, so from here
                                                                        ' on the tube recorded is that one or a tube above
                                                                        ' it.
                                                                        t = DirectCast(tube2.Tag, Tube)
                                                                        t.OutItems.Add(s)
                                                                        s.InItems.Add(t)
                                                                        If tube2.Vertexes.Item(0).Identical(riserPoint) = True Then
                                                                            riserPoint = tube2.Vertexes.Item(tube2.Vertexes.Count - 1)
                                                                        Else
                                                                            riserPoint = tube2.Vertexes.Item(0)
                                                                        End If
                                                                        ' The reducer check after the valve runs only if the
                                                                        ' walk from the tube beyond the valve is accepted;
                                                                        ' otherwise t and riserPoint stay at that tube and
                                                                        ' its far end.
                                                                        If SetRiserToUpstream(shapeWrapper, t, page3, riserPoint) Then
                                                                            Dim containedReducer As Reducer = Nothing
                                                                            For Each loopRedducer As Reducer In _tubingSystem.Reducers
                                                                                ' The reducer must lie on page3 and have a pin
                                                                                ' identical to riserPoint; the first match in
                                                                                ' collection order is used.
                                                                                If loopRedducer.Floor.Page Is page3 Then
                                                                                    If loopRedducer.Shape.Pin.Identical(riserPoint) Then
                                                                                        containedReducer = loopRedducer
                                                                                        Exit For
                                                                                    End If
                                                                                End If
                                                                            Next
                                                                            If containedReducer IsNot Nothing Then
                                                                                ' The Contains tests add each side of the reducer
                                                                                ' link once, even when an earlier pass already
                                                                                ' linked the two.
                                                                                If containedReducer.OutItems.Contains(t) = False Then containedReducer.OutItems.Add(t)
                                                                                If t.InItems.Contains(containedReducer) = False Then t.InItems.Add(containedReducer)


                                                                                ' The next pipe is the first tube on the same page
                                                                                ' whose first or last vertex lies exactly on the
                                                                                ' reducer point, and the riser point moves to its
                                                                                ' other end.
                                                                                Dim nextPipe As Tube = Nothing
                                                                                For Each tube As Tube In _tubingSystem.Tubes
                                                                                    If page3 Is tube.Floor.Page Then
                                                                                        If tube IsNot t Then
                                                                                            If tube.Shape.Vertexes.Item(0).Identical(riserPoint) Then
                                                                                                nextPipe = tube
                                                                                                riserPoint = tube.Shape.Vertexes.Item(tube.Shape.Vertexes.Count - 1)
                                                                                                Exit For
                                                                                            ElseIf tube.Shape.Vertexes.Item(tube.Shape.Vertexes.Count - 1).Identical(riserPoint) Then
                                                                                                nextPipe = tube
                                                                                                riserPoint = tube.Shape.Vertexes.Item(0)
                                                                                                Exit For
                                                                                            End If
                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                                ' With no tube at the reducer pin, t stays the tube
                                                                                ' below the reducer and riserPoint stays at the pin.
                                                                                If nextPipe IsNot Nothing Then
                                                                                    If nextPipe.OutItems.Contains(containedReducer) = False Then nextPipe.OutItems.Add(containedReducer)
                                                                                    If containedReducer.InItems.Contains(nextPipe) = False Then containedReducer.InItems.Add(nextPipe)


                                                                                    ' t moves to the pipe above the reducer before its
                                                                                    ' walk, so that pipe is recorded even when the walk
                                                                                    ' is rejected.
                                                                                    t = nextPipe
                                                                                    If SetRiserToUpstream(shapeWrapper, t, page3, riserPoint) Then
                                                                                        ' At most one further reducer, on the same page, is
                                                                                        ' passed before the walk stops.
                                                                                        For Each nextReducer As Reducer In _tubingSystem.Reducers
                                                                                            If page3 Is nextReducer.Floor.Page Then
                                                                                                If nextReducer IsNot containedReducer Then
                                                                                                    If nextReducer.Shape.Pin.Identical(riserPoint) = True Then
                                                                                                        If nextReducer.OutItems.Contains(t) = False Then nextReducer.OutItems.Add(t)
                                                                                                        If t.InItems.Contains(nextReducer) = False Then t.InItems.Add(nextReducer)

                                                                                                        ' The pipe above the second reducer is the first
                                                                                                        ' other tube on page3 whose vertices contain
                                                                                                        ' riserPoint. No walk is made from it until the
                                                                                                        ' second upstream call after the accessory steps.
                                                                                                        For Each nextpipe2 As Tube In _tubingSystem.Tubes
                                                                                                            If page3 Is nextpipe2.Floor.Page Then
                                                                                                                If nextpipe2 IsNot t Then
                                                                                                                    If nextpipe2.Shape.Vertexes.Contains(riserPoint, True) = True Then
                                                                                                                        If nextpipe2.OutItems.Contains(nextReducer) = False Then nextpipe2.OutItems.Add(nextReducer)
                                                                                                                        If nextReducer.InItems.Contains(nextpipe2) = False Then nextReducer.InItems.Add(nextpipe2)
                                                                                                                        t = nextpipe2
                                                                                                                        If nextpipe2.Shape.Vertexes.Item(0).Identical(riserPoint) = True Then
                                                                                                                            riserPoint = nextpipe2.Shape.Vertexes.Item(nextpipe2.Shape.Vertexes.Count - 1)
                                                                                                                        Else
                                                                                                                            riserPoint = nextpipe2.Shape.Vertexes.Item(0)
                                                                                                                        End If
                                                                                                                        Exit For
                                                                                                                    End If
                                                                                                                End If
                                                                                                            End If
                                                                                                        Next
                                                                                                        ' Only the first matching second reducer is
                                                                                                        ' followed.
                                                                                                        Exit For
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                        Next
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                ElseIf TypeOf accessoryShape.Tag Is SafetyShutoffValveKit Then
                                                                    ' This branch repeats the solenoid valve steps one
                                                                    ' for one, with the safety kit in place of the
                                                                    ' valve.
                                                                    Dim shutoffValve As SafetyShutoffValveKit = DirectCast(accessoryShape.Tag, SafetyShutoffValveKit)
                                                                    shutoffValve.OutItems.Add(t)
                                                                    t.InItems.Add(shutoffValve)
                                                                    Dim tube2 As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(page3, riserPoint, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, shutoffValve.OutItems)
                                                                    If tube2 IsNot Nothing AndAlso TypeOf tube2.Tag Is Tube Then
                                                                        t = DirectCast(tube2.Tag, Tube)
                                                                        t.OutItems.Add(shutoffValve)
                                                                        shutoffValve.InItems.Add(t)
                                                                        If tube2.Vertexes.Item(0).Identical(riserPoint) = True Then
                                                                            riserPoint = tube2.Vertexes.Item(tube2.Vertexes.Count - 1)
                                                                        Else
                                                                            riserPoint = tube2.Vertexes.Item(0)
                                                                        End If
                                                                        If SetRiserToUpstream(shapeWrapper, t, page3, riserPoint) Then
                                                                            Dim containedReducer As Reducer = Nothing
                                                                            For Each loopRedducer As Reducer In _tubingSystem.Reducers
                                                                                If loopRedducer.Floor.Page Is page3 Then
                                                                                    If loopRedducer.Shape.Pin.Identical(riserPoint) Then
                                                                                        containedReducer = loopRedducer
                                                                                        Exit For
                                                                                    End If
                                                                                End If
                                                                            Next
                                                                            If containedReducer IsNot Nothing Then
                                                                                If containedReducer.OutItems.Contains(t) = False Then containedReducer.OutItems.Add(t)
                                                                                If t.InItems.Contains(containedReducer) = False Then t.InItems.Add(containedReducer)


                                                                                Dim nextPipe As Tube = Nothing
                                                                                For Each tube As Tube In _tubingSystem.Tubes
                                                                                    If page3 Is tube.Floor.Page Then
                                                                                        If tube IsNot t Then
                                                                                            If tube.Shape.Vertexes.Item(0).Identical(riserPoint) Then
                                                                                                nextPipe = tube
                                                                                                riserPoint = tube.Shape.Vertexes.Item(tube.Shape.Vertexes.Count - 1)
                                                                                                Exit For
                                                                                            ElseIf tube.Shape.Vertexes.Item(tube.Shape.Vertexes.Count - 1).Identical(riserPoint) Then
                                                                                                nextPipe = tube
                                                                                                riserPoint = tube.Shape.Vertexes.Item(0)
                                                                                                Exit For
                                                                                            End If
                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                                If nextPipe IsNot Nothing Then
                                                                                    If nextPipe.OutItems.Contains(containedReducer) = False Then nextPipe.OutItems.Add(containedReducer)
                                                                                    If containedReducer.InItems.Contains(nextPipe) = False Then containedReducer.InItems.Add(nextPipe)


                                                                                    t = nextPipe
                                                                                    If SetRiserToUpstream(shapeWrapper, t, page3, riserPoint) Then
                                                                                        For Each nextReducer As Reducer In _tubingSystem.Reducers
                                                                                            If page3 Is nextReducer.Floor.Page Then
                                                                                                If nextReducer IsNot containedReducer Then
                                                                                                    If nextReducer.Shape.Pin.Identical(riserPoint) = True Then
                                                                                                        If nextReducer.OutItems.Contains(t) = False Then nextReducer.OutItems.Add(t)
                                                                                                        If t.InItems.Contains(nextReducer) = False Then t.InItems.Add(nextReducer)

                                                                                                        For Each nextpipe2 As Tube In _tubingSystem.Tubes
                                                                                                            If page3 Is nextpipe2.Floor.Page Then
                                                                                                                If nextpipe2 IsNot t Then
                                                                                                                    If nextpipe2.Shape.Vertexes.Contains(riserPoint, True) = True Then
                                                                                                                        If nextpipe2.OutItems.Contains(nextReducer) = False Then nextpipe2.OutItems.Add(nextReducer)
                                                                                                                        If nextReducer.InItems.Contains(nextpipe2) = False Then nextReducer.InItems.Add(nextpipe2)
                                                                                                                        t = nextpipe2
                                                                                                                        If nextpipe2.Shape.Vertexes.Item(0).Identical(riserPoint) = True Then
                                                                                                                            riserPoint = nextpipe2.Shape.Vertexes.Item(nextpipe2.Shape.Vertexes.Count - 1)
                                                                                                                        Else
                                                                                                                            riserPoint = nextpipe2.Shape.Vertexes.Item(0)
                                                                                                                        End If
                                                                                                                        Exit For
                                                                                                                    End If
                                                                                                                End If
                                                                                                            End If
                                                                                                        Next
                                                                                                        Exit For
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                        Next
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                Else
                                                                    ' This reducer search runs when the accessory at the
                                                                    ' point is neither valve type. After the first
                                                                    ' reducer at most one more is passed, and that
                                                                    ' second search is not limited to the page.
                                                                    Dim tReducer As Reducer = Nothing
                                                                    For Each reducer As Reducer In _tubingSystem.Reducers
                                                                        If reducer.Floor.Page Is page3 Then
                                                                            If reducer.Shape.Pin.Identical(riserPoint) Then
                                                                                tReducer = reducer
                                                                                Exit For
                                                                            End If
                                                                        End If
                                                                    Next
                                                                    If tReducer IsNot Nothing Then
                                                                        ' The reducer becomes the indoor tube's input here
                                                                        ' without a Contains test, unlike the reducer steps
                                                                        ' after a valve.
                                                                        tReducer.OutItems.Add(t)
                                                                        t.InItems.Add(tReducer)
                                                                        ' The tube above the reducer is found by the shape
                                                                        ' search with the reducer's OutItems as the last
                                                                        ' argument, not by the vertex scan used after a
                                                                        ' valve.
                                                                        Dim tube3 As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(page3, riserPoint, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, tReducer.OutItems)
                                                                        If tube3 IsNot Nothing AndAlso TypeOf tube3.Tag Is Tube Then
                                                                            t = DirectCast(tube3.Tag, Tube)
                                                                            t.OutItems.Add(tReducer)
                                                                            tReducer.InItems.Add(t)
                                                                            If tube3.Vertexes.Item(0).Identical(riserPoint) = True Then
                                                                                riserPoint = tube3.Vertexes.Item(tube3.Vertexes.Count - 1)
                                                                            Else
                                                                                riserPoint = tube3.Vertexes.Item(0)
                                                                            End If
                                                                            If SetRiserToUpstream(shapeWrapper, t, page3, riserPoint) Then
                                                                                For Each nextReducer As Reducer In _tubingSystem.Reducers
                                                                                    If nextReducer IsNot tReducer Then
                                                                                        If nextReducer.Shape.Pin.Identical(riserPoint) Then
                                                                                            If nextReducer.OutItems.Contains(t) = False Then nextReducer.OutItems.Add(t)
                                                                                            If t.InItems.Contains(nextReducer) = False Then t.InItems.Add(nextReducer)
                                                                                            ' The pipe above the second reducer is the first
                                                                                            ' other tube whose vertices contain riserPoint, and
                                                                                            ' no walk is made from it here.
                                                                                            For Each nextPipe As Tube In _tubingSystem.Tubes
                                                                                                If nextPipe IsNot t Then
                                                                                                    If nextPipe.Shape.Vertexes.Contains(riserPoint, True) = True Then
                                                                                                        If nextPipe.OutItems.Contains(nextReducer) = False Then nextPipe.OutItems.Add(nextReducer)
                                                                                                        If nextReducer.InItems.Contains(nextPipe) = False Then nextReducer.InItems.Add(nextPipe)
                                                                                                        t = nextPipe
                                                                                                        If nextPipe.Shape.Vertexes.Item(0).Identical(riserPoint) = True Then
                                                                                                            riserPoint = nextPipe.Shape.Vertexes.Item(nextPipe.Shape.Vertexes.Count - 1)
                                                                                                        Else
                                                                                                            riserPoint = nextPipe.Shape.Vertexes.Item(0)
                                                                                                        End If
                                                                                                        Exit For
                                                                                                    End If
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
                                                            End If
                                                            ' This is a second upstream call at the point
                                                            ' reached so far. The compound-valve step inside
                                                            ' runs only when t is one of the tubes found earlier
                                                            ' on a valve's 3-way points.
                                                            If SetRiserToUpstream(shapeWrapper, t, page3, riserPoint) Then
                                                                ' Only tubes gathered from compound valves' 3-way
                                                                ' points enter this step; any other tube ends the
                                                                ' walk at the current point.
                                                                If shutoffTubes.Contains(t) Then
                                                                    ' The compound valve is looked up as a group shape
                                                                    ' on the Accessories layer at the point the walk
                                                                    ' reached.
                                                                    Dim shut As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoShapeEx(page3, riserPoint, PpgGlobalModule.ReservedLayerKeys.Accessories, SdoShapeTypes.グループ, Nothing)
                                                                    Dim funcIndex As Integer = 0
                                                                    Dim shutoff As SdoPoint
                                                                    ' SearchFunctionPoint reports which input point of
                                                                    ' the valve the walk hit. For index 0 or 1 the walk
                                                                    ' continues from the valve's function point 0.
                                                                    If TypeOf shut.Tag Is CompoundSolenoidValve AndAlso shut.SearchFunctionPoint(riserPoint, SdoFunctionPointTypes.ConnectPoint, False, False, funcIndex, shutoff) = True Then
                                                                        Dim cSV As CompoundSolenoidValve = DirectCast(shut.Tag, CompoundSolenoidValve)
                                                                        ' Only the tube side of this link is written here;
                                                                        ' the valve does not list t as an output.
                                                                        t.InItems.Add(cSV)
                                                                        ' Index 1 and index 0 both move riserPoint to the
                                                                        ' valve's function point 0. For any other index
                                                                        ' riserPoint stays where the walk ended, and the
                                                                        ' search below runs there.
                                                                        If funcIndex = 1 Then
                                                                            riserPoint = shut.FunctionPoints(0).Location
                                                                        ElseIf funcIndex = 0 Then
                                                                            riserPoint = shut.FunctionPoints(0).Location
                                                                        End If
                                                                        ' The tube at the valve's function point 0 is linked
                                                                        ' as the valve's feed, with no exclusion list.
                                                                        Dim tube3 As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(page3, riserPoint, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing)
                                                                        If Not tube3 Is Nothing AndAlso TypeOf tube3.Tag Is Tube Then
                                                                            ' The tube found at the new point becomes the
                                                                            ' valve's input and t moves to it; the result of its
                                                                            ' upstream walk is not used.
                                                                            t = DirectCast(tube3.Tag, Tube)
                                                                            t.OutItems.Add(cSV)
                                                                            cSV.InItems.Add(t)
                                                                            If tube3.Vertexes.Item(0).Identical(riserPoint) = True Then
                                                                                riserPoint = tube3.Vertexes.Item(tube3.Vertexes.Count - 1)
                                                                            Else
                                                                                riserPoint = tube3.Vertexes.Item(0)
                                                                            End If
                                                                            SetRiserToUpstream(shapeWrapper, t, page3, riserPoint)
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                            ' The point is recorded whenever the first upstream
                                                            ' walk from the indoor unit was accepted, whatever
                                                            ' happened in the valve, reducer and compound-valve
                                                            ' steps. It is always the last point reached, paired
                                                            ' with the last tube reached.
                                                            If oldRisers.ContainsKey(page3) = False Then oldRisers.Add(page3, New PpgGlobalModule.SdoPointAndCountArray)
                                                            oldRisers(page3).Add(riserPoint, t)
                                                        End If
                                                    End If
                                                End If
                                            End If

                                        End If
                                    Next

                                    If _tubingSystem.IndoorUnits.Count > 1 Then
                                        ' This is the indoor-side merge, mirroring the outdoor
                                        ' one. Two recorded ends at a branch become its outputs.
                                        ' The branch's incoming tube is walked upward through
                                        ' valves and reducers, and the point reached replaces the
                                        ' merged one. It runs only with two or more indoor units.
                                        Dim bufOldRisers As New Dictionary(Of SdoPage, PpgGlobalModule.SdoPointAndCountArray)(oldRisers)
                                        Dim reconnected As Boolean
                                        Do
                                            reconnected = False
                                            For Each page As SdoPage In bufOldRisers.Keys
                                                ' p is read once per page from oldRisers and is the
                                                ' list that the merge below adds to and removes
                                                ' from.
                                                Dim p As PpgGlobalModule.SdoPointAndCountArray = oldRisers(page)
                                                ' Exit Do leaves the whole merge, not only this
                                                ' page, so no page is merged once any page holds
                                                ' more points than there are tubes.
                                                If p.Count > _tubingSystem.Tubes.Count Then
                                                    'ドキ対策（常に旧形段配管数が出力される。）
                                                    Exit Do
                                                End If
                                                ' The bound p.Count - 1 is read once, so after a
                                                ' merge changes p the For is left with Exit For.
                                                For pointCount As Integer = 0 To p.Count - 1
                                                    Dim sdoPointAndCount As PpgGlobalModule.SdoPointAndCount = p.Item(pointCount)
                                                    ' A point reached by two recorded tubes is treated
                                                    ' as a branch whose outputs are those two tubes.
                                                    If sdoPointAndCount.Count = 2 Then
                                                        Dim branchShape As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoShapeEx(page, sdoPointAndCount.Point, PpgGlobalModule.ReservedLayerKeys.Branch, SdoShapeTypes.イメージ, Nothing)
                                                        If branchShape Is Nothing OrElse TypeOf branchShape.Tag IsNot Branch Then
                                                            Continue For
                                                        End If
                                                        ' Each recorded tag is added as an output of the
                                                        ' branch; only Tube tags get the branch back as
                                                        ' their input.
                                                        Dim oldBranch As Branch = DirectCast(branchShape.Tag, Branch)
                                                        For Each obj As Object In sdoPointAndCount.Tags
                                                            oldBranch.OutItems.Add(obj)
                                                            If TypeOf obj Is Tube Then
                                                                DirectCast(obj, Tube).InItems.Add(oldBranch)
                                                            End If
                                                        Next
                                                        ' The branch's OutItems, now holding the recorded
                                                        ' tubes, is the last argument of the search for the
                                                        ' branch's feed tube.
                                                        Dim mainTube As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(page, sdoPointAndCount.Point, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, oldBranch.OutItems)
                                                        If mainTube IsNot Nothing Then
                                                            ' The tag is cast without a TypeOf test, so a
                                                            ' non-Tube tag raises InvalidCastException.
                                                            Dim obj As Tube = DirectCast(mainTube.Tag, Tube)

                                                            ' The found tube becomes the branch's input, and the
                                                            ' walk upward continues from its far end point2.
                                                            obj.OutItems.Add(oldBranch)
                                                            oldBranch.InItems.Add(obj)
                                                            Dim point2 As SdoPoint
                                                            If mainTube.Vertexes.Item(0).Identical(sdoPointAndCount.Point) = True Then
                                                                point2 = mainTube.Vertexes.Item(mainTube.Vertexes.Count - 1)
                                                            Else
                                                                point2 = mainTube.Vertexes.Item(0)
                                                            End If
                                                            ' When this walk is rejected nothing is recorded or
                                                            ' removed, so the point stays in p with the branch
                                                            ' already given its outputs.
                                                            If SetRiserToUpstream(shapeWrapper, obj, page, point2) = True Then
                                                                ' From the branch's feed end, a solenoid valve or
                                                                ' safety kit is passed first, followed by up to two
                                                                ' reducers. With any other accessory, one reducer is
                                                                ' passed and then one more reducer, solenoid valve
                                                                ' or kit, chosen by GetObjectType. With no accessory
                                                                ' shape the walk stops at the feed tube.
                                                                Dim child As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoShapeEx(page, point2, PpgGlobalModule.ReservedLayerKeys.Accessories, SdoShapeTypes.グループ, Nothing)
                                                                If child IsNot Nothing AndAlso child.Tag IsNot Nothing Then
                                                                    If TypeOf child.Tag Is SolenoidValve Then
                                                                        Dim solenoidValve As SolenoidValve = DirectCast(child.Tag, SolenoidValve)
                                                                        ' The valve becomes the feed tube's input, and the
                                                                        ' tube beyond it becomes the valve's input, so the
                                                                        ' links run toward the branch.
                                                                        solenoidValve.OutItems.Add(obj)
                                                                        obj.InItems.Add(solenoidValve)
                                                                        Dim mainTube2 As SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(page, point2, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, solenoidValve.OutItems)
                                                                        If mainTube2 IsNot Nothing AndAlso TypeOf mainTube2.Tag Is Tube Then
                                                                            obj = DirectCast(mainTube2.Tag, Tube)
                                                                            obj.OutItems.Add(solenoidValve)
                                                                            solenoidValve.InItems.Add(obj)
                                                                            If mainTube2.Vertexes.Item(0).Identical(point2) = True Then
                                                                                point2 = mainTube2.Vertexes.Item(mainTube2.Vertexes.Count - 1)
                                                                            Else
                                                                                point2 = mainTube2.Vertexes.Item(0)
                                                                            End If
                                                                            ' The reducer after the valve is searched only when
                                                                            ' the walk from the tube beyond the valve is
                                                                            ' accepted.
                                                                            If SetRiserToUpstream(shapeWrapper, obj, page, point2) = True Then
                                                                                Dim oReducer As Reducer = Nothing
                                                                                For Each reducer As Reducer In _tubingSystem.Reducers
                                                                                    If reducer.Floor.Page Is page Then
                                                                                        If reducer.Shape.Pin.Identical(point2) Then
                                                                                            oReducer = reducer
                                                                                            Exit For
                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                                If oReducer IsNot Nothing Then
                                                                                    obj.InItems.Add(oReducer)
                                                                                    oReducer.OutItems.Add(obj)
                                                                                    Dim otube As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(page, point2, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, oReducer.OutItems)
                                                                                    ' The tube type is checked here with GetObjectType
                                                                                    ' against 配管 rather than with TypeOf.
                                                                                    If otube IsNot Nothing AndAlso PpgGlobalModule.GetObjectType(otube.Tag) = PpgGlobalModule.ObjectTypeKeys.配管 Then
                                                                                        obj = DirectCast(otube.Tag, Tube)
                                                                                        obj.OutItems.Add(oReducer)
                                                                                        oReducer.InItems.Add(obj)
                                                                                        If otube.Vertexes.Item(0).Identical(point2) = True Then
                                                                                            point2 = otube.Vertexes.Item(otube.Vertexes.Count - 1)
                                                                                        Else
                                                                                            point2 = otube.Vertexes.Item(0)
                                                                                        End If
                                                                                        ' A second reducer is passed only after an accepted
                                                                                        ' walk from the tube above the first one; the tube
                                                                                        ' above the second reducer is taken without a
                                                                                        ' further walk.
                                                                                        If SetRiserToUpstream(shapeWrapper, obj, page, point2) = True Then
                                                                                            Dim oReducer2 As Reducer = Nothing
                                                                                            For Each reducer As Reducer In _tubingSystem.Reducers
                                                                                                If reducer.Floor.Page Is page Then
                                                                                                    If reducer.Shape.Pin.Identical(point2) Then
                                                                                                        oReducer2 = reducer
                                                                                                        Exit For
                                                                                                    End If
                                                                                                End If
                                                                                            Next
                                                                                            If oReducer2 IsNot Nothing Then
                                                                                                obj.InItems.Add(oReducer2)
                                                                                                oReducer2.OutItems.Add(obj)
                                                                                                Dim otube2 As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(page, point2, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, oReducer2.OutItems)
                                                                                                If otube2 IsNot Nothing AndAlso PpgGlobalModule.GetObjectType(otube2.Tag) = PpgGlobalModule.ObjectTypeKeys.配管 Then
                                                                                                    obj = DirectCast(otube2.Tag, Tube)
                                                                                                    obj.OutItems.Add(oReducer2)
                                                                                                    oReducer2.InItems.Add(obj)
                                                                                                    If otube2.Vertexes.Item(0).Identical(point2) = True Then
                                                                                                        point2 = otube2.Vertexes.Item(otube2.Vertexes.Count - 1)
                                                                                                    Else
                                                                                                        point2 = otube2.Vertexes.Item(0)
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                        End If
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    ElseIf TypeOf child.Tag Is SafetyShutoffValveKit Then
                                                                        ' The variable is named solenoidValve but holds the
                                                                        ' safety kit; the steps are the same as in the
                                                                        ' solenoid valve branch.
                                                                        Dim solenoidValve As SafetyShutoffValveKit = DirectCast(child.Tag, SafetyShutoffValveKit)
                                                                        solenoidValve.OutItems.Add(obj)
                                                                        obj.InItems.Add(solenoidValve)
                                                                        Dim mainTube2 As SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(page, point2, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, solenoidValve.OutItems)
                                                                        If mainTube2 IsNot Nothing AndAlso TypeOf mainTube2.Tag Is Tube Then
                                                                            obj = DirectCast(mainTube2.Tag, Tube)
                                                                            obj.OutItems.Add(solenoidValve)
                                                                            solenoidValve.InItems.Add(obj)
                                                                            If mainTube2.Vertexes.Item(0).Identical(point2) = True Then
                                                                                point2 = mainTube2.Vertexes.Item(mainTube2.Vertexes.Count - 1)
                                                                            Else
                                                                                point2 = mainTube2.Vertexes.Item(0)
                                                                            End If
                                                                            If SetRiserToUpstream(shapeWrapper, obj, page, point2) = True Then
                                                                                Dim oReducer As Reducer = Nothing
                                                                                For Each reducer As Reducer In _tubingSystem.Reducers
                                                                                    If reducer.Floor.Page Is page Then
                                                                                        If reducer.Shape.Pin.Identical(point2) Then
                                                                                            oReducer = reducer
                                                                                            Exit For
                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                                If oReducer IsNot Nothing Then
                                                                                    obj.InItems.Add(oReducer)
                                                                                    oReducer.OutItems.Add(obj)
                                                                                    Dim otube As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(page, point2, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, oReducer.OutItems)
                                                                                    If otube IsNot Nothing AndAlso PpgGlobalModule.GetObjectType(otube.Tag) = PpgGlobalModule.ObjectTypeKeys.配管 Then
                                                                                        obj = DirectCast(otube.Tag, Tube)
                                                                                        obj.OutItems.Add(oReducer)
                                                                                        oReducer.InItems.Add(obj)
                                                                                        If otube.Vertexes.Item(0).Identical(point2) = True Then
                                                                                            point2 = otube.Vertexes.Item(otube.Vertexes.Count - 1)
                                                                                        Else
                                                                                            point2 = otube.Vertexes.Item(0)
                                                                                        End If
                                                                                        If SetRiserToUpstream(shapeWrapper, obj, page, point2) = True Then
                                                                                            Dim oReducer2 As Reducer = Nothing
                                                                                            For Each reducer As Reducer In _tubingSystem.Reducers
                                                                                                If reducer.Floor.Page Is page Then
                                                                                                    If reducer.Shape.Pin.Identical(point2) Then
                                                                                                        oReducer2 = reducer
                                                                                                        Exit For
                                                                                                    End If
                                                                                                End If
                                                                                            Next
                                                                                            If oReducer2 IsNot Nothing Then
                                                                                                obj.InItems.Add(oReducer2)
                                                                                                oReducer2.OutItems.Add(obj)
                                                                                                Dim otube2 As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(page, point2, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, oReducer2.OutItems)
                                                                                                If otube2 IsNot Nothing AndAlso PpgGlobalModule.GetObjectType(otube2.Tag) = PpgGlobalModule.ObjectTypeKeys.配管 Then
                                                                                                    obj = DirectCast(otube2.Tag, Tube)
                                                                                                    obj.OutItems.Add(oReducer2)
                                                                                                    oReducer2.InItems.Add(obj)
                                                                                                    If otube2.Vertexes.Item(0).Identical(point2) = True Then
                                                                                                        point2 = otube2.Vertexes.Item(otube2.Vertexes.Count - 1)
                                                                                                    Else
                                                                                                        point2 = otube2.Vertexes.Item(0)
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                        End If
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    Else
                                                                        ' With an accessory other than either valve type,
                                                                        ' the reducer at point2 is looked up by its pin on
                                                                        ' the same page.
                                                                        Dim oReducer As Reducer = Nothing
                                                                        For Each reducer As Reducer In _tubingSystem.Reducers
                                                                            If reducer.Floor.Page Is page Then
                                                                                If reducer.Shape.Pin.Identical(point2) Then
                                                                                    oReducer = reducer
                                                                                    Exit For
                                                                                End If
                                                                            End If
                                                                        Next
                                                                        If oReducer IsNot Nothing Then
                                                                            If oReducer.OutItems.Contains(obj) = False Then oReducer.OutItems.Add(obj)
                                                                            If obj.InItems.Contains(oReducer) = False Then obj.InItems.Add(oReducer)
                                                                            Dim otube As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(page, point2, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, oReducer.OutItems)
                                                                            If otube IsNot Nothing AndAlso TypeOf otube.Tag Is Tube Then
                                                                                obj = DirectCast(otube.Tag, Tube)
                                                                                If obj.OutItems.Contains(oReducer) = False Then obj.OutItems.Add(oReducer)
                                                                                If oReducer.InItems.Contains(obj) = False Then oReducer.InItems.Add(obj)
                                                                                If otube.Vertexes.Item(0).Identical(point2) = True Then
                                                                                    point2 = otube.Vertexes.Item(otube.Vertexes.Count - 1)
                                                                                Else
                                                                                    point2 = otube.Vertexes.Item(0)
                                                                                End If
                                                                                ' After the reducer, one more accessory at the new
                                                                                ' point is followed, chosen by GetObjectType:
                                                                                ' レデューサー, 電磁弁 or 安全しゃ断弁キット.
                                                                                If SetRiserToUpstream(shapeWrapper, obj, page, point2) Then
                                                                                    Dim accessory As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoShapeEx(page, point2, PpgGlobalModule.ReservedLayerKeys.Accessories, SdoShapeTypes.グループ, Nothing)
                                                                                    If accessory IsNot Nothing Then
                                                                                        Dim nextTube As Belnedex.DrawingObjects.SdoShape = Nothing
                                                                                        ' Any other object type leaves nextTube Nothing, so
                                                                                        ' point2 stays at the far end of the tube above the
                                                                                        ' reducer.
                                                                                        Select Case PpgGlobalModule.GetObjectType(accessory.Tag)
                                                                                            Case PpgGlobalModule.ObjectTypeKeys.レデューサー
                                                                                                Dim nextReducer As Reducer = DirectCast(accessory.Tag, Reducer)
                                                                                                nextReducer.OutItems.Add(obj)
                                                                                                obj.InItems.Add(nextReducer)
                                                                                                nextTube = shapeWrapper.SearchSdoPolylineShapeByVertex(page, point2, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, nextReducer.OutItems)
                                                                                                If nextTube IsNot Nothing AndAlso PpgGlobalModule.GetObjectType(nextTube.Tag) = PpgGlobalModule.ObjectTypeKeys.配管 Then
                                                                                                    obj = DirectCast(nextTube.Tag, Tube)
                                                                                                    obj.OutItems.Add(nextReducer)
                                                                                                    nextReducer.InItems.Add(obj)
                                                                                                End If
                                                                                            Case PpgGlobalModule.ObjectTypeKeys.電磁弁
                                                                                                Dim nextValve As SolenoidValve = DirectCast(accessory.Tag, SolenoidValve)
                                                                                                nextValve.OutItems.Add(obj)
                                                                                                obj.InItems.Add(nextValve)
                                                                                                nextTube = shapeWrapper.SearchSdoPolylineShapeByVertex(page, point2, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, nextValve.OutItems)
                                                                                                If nextTube IsNot Nothing AndAlso PpgGlobalModule.GetObjectType(nextTube.Tag) = PpgGlobalModule.ObjectTypeKeys.配管 Then
                                                                                                    obj = DirectCast(nextTube.Tag, Tube)
                                                                                                    obj.OutItems.Add(nextValve)
                                                                                                    nextValve.InItems.Add(obj)
                                                                                                End If
                                                                                            Case PpgGlobalModule.ObjectTypeKeys.安全しゃ断弁キット
                                                                                                Dim nextKit As SafetyShutoffValveKit = DirectCast(accessory.Tag, SafetyShutoffValveKit)
                                                                                                nextKit.OutItems.Add(obj)
                                                                                                obj.InItems.Add(nextKit)
                                                                                                nextTube = shapeWrapper.SearchSdoPolylineShapeByVertex(page, point2, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, nextKit.OutItems)
                                                                                                If nextTube IsNot Nothing AndAlso PpgGlobalModule.GetObjectType(nextTube.Tag) = PpgGlobalModule.ObjectTypeKeys.配管 Then
                                                                                                    obj = DirectCast(nextTube.Tag, Tube)
                                                                                                    obj.OutItems.Add(nextKit)
                                                                                                    nextKit.InItems.Add(obj)
                                                                                                End If
                                                                                        End Select
                                                                                        ' point2 moves whenever a shape was found, even when
                                                                                        ' its tag failed the 配管 test and obj was left
                                                                                        ' unchanged.
                                                                                        If nextTube IsNot Nothing Then
                                                                                            If nextTube.Vertexes.Item(0).Identical(point2) = True Then
                                                                                                point2 = nextTube.Vertexes.Item(nextTube.Vertexes.Count - 1)
                                                                                            Else
                                                                                                point2 = nextTube.Vertexes.Item(0)
                                                                                            End If
                                                                                        End If
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                                ' If the final tube is one of a compound valve's
                                                                ' 3-way tubes, the walk is carried through the valve
                                                                ' to the tube at its function point 0.
                                                                If SetRiserToUpstream(shapeWrapper, obj, page, point2) Then
                                                                    ' As in the indoor-unit walk, the compound-valve
                                                                    ' step runs only for a tube gathered from a 3-way
                                                                    ' point.
                                                                    If shutoffTubes.Contains(obj) Then
                                                                        Dim shut As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoShapeEx(page, point2, PpgGlobalModule.ReservedLayerKeys.Accessories, SdoShapeTypes.グループ, Nothing)
                                                                        Dim funcIndex As Integer = 0
                                                                        Dim shutoff As SdoPoint
                                                                        If TypeOf shut.Tag Is CompoundSolenoidValve AndAlso shut.SearchFunctionPoint(point2, SdoFunctionPointTypes.ConnectPoint, False, False, funcIndex, shutoff) = True Then
                                                                            Dim cSV As CompoundSolenoidValve = DirectCast(shut.Tag, CompoundSolenoidValve)
                                                                            obj.InItems.Add(cSV)
                                                                            If funcIndex = 1 Then
                                                                                point2 = shut.FunctionPoints(0).Location
                                                                            ElseIf funcIndex = 0 Then
                                                                                point2 = shut.FunctionPoints(0).Location
                                                                            ElseIf funcIndex >= 2 And funcIndex <= 4 Then
                                                                                ' For indexes 2 to 4 the merge of this point is
                                                                                ' given up: nothing is recorded and the merged point
                                                                                ' is not removed, but reconnected is raised so the
                                                                                ' Do runs another pass.
                                                                                reconnected = True
                                                                                Exit For
                                                                            End If
                                                                            ' The tube at the valve's function point 0 becomes
                                                                            ' obj and the valve's input; the result of its
                                                                            ' upstream walk is not used.
                                                                            Dim tube3 As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(page, point2, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing)
                                                                            If Not tube3 Is Nothing AndAlso TypeOf tube3.Tag Is Tube Then
                                                                                obj = DirectCast(tube3.Tag, Tube)
                                                                                obj.OutItems.Add(cSV)
                                                                                cSV.InItems.Add(obj)
                                                                                SetRiserToUpstream(shapeWrapper, obj, page, point2)
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                                ' The new end is recorded before the merged point is
                                                                ' removed. Exit For then leaves because p has
                                                                ' changed, and the Do restarts the scan from a fresh
                                                                ' copy of the keys.
                                                                If oldRisers.ContainsKey(page) = False Then oldRisers.Add(page, New PpgGlobalModule.SdoPointAndCountArray)
                                                                oldRisers(page).Add(point2, obj)
                                                                p.Remove(sdoPointAndCount.Point)
                                                                reconnected = True
                                                                Exit For
                                                            End If
                                                        End If
                                                    End If
                                                Next
                                            Next
                                            bufOldRisers = New Dictionary(Of SdoPage, PpgGlobalModule.SdoPointAndCountArray)(oldRisers)
                                        Loop While reconnected = True
                                    End If

                                    ' This fallback and everything below run only when the merges
                                    ' above left no main tube.
                                    If _tubingSystem.MainTubes.Count = 0 Then
                                        ' This is the fallback when no main tube was set. With
                                        ' exactly one outdoor unit feeding exactly one tube, that
                                        ' tube starts the main run and is walked downstream from
                                        ' its far end.
                                        If _tubingSystem.OutdoorUnits.Count = 1 AndAlso _tubingSystem.OutdoorUnits.ItemAt(0).OutItems.Count = 1 AndAlso TypeOf (_tubingSystem.OutdoorUnits.ItemAt(0).OutItems.Item(0)) Is Tube Then
                                            Dim tube As Tube = DirectCast(_tubingSystem.OutdoorUnits.ItemAt(0).OutItems.Item(0), Tube)
                                            ' SetMainTubes is called before the walk, and the
                                            ' walk's result is not used.
                                            SetMainTubes(shapeWrapper, tube)
                                            Dim pageR As SdoPage = tube.Floor.Page
                                            Dim p2 As SdoPoint
                                            ' The far end is the vertex away from the outdoor
                                            ' unit's pin.
                                            If tube.Shape.Vertexes.Item(0).Identical(_tubingSystem.OutdoorUnits.ItemAt(0).Shape.Pin) Then
                                                p2 = tube.Shape.Vertexes.Item(tube.Shape.Vertexes.Count - 1)
                                            Else
                                                p2 = tube.Shape.Vertexes.Item(0)
                                            End If
                                            SetRiserToDownstream(shapeWrapper, tube, pageR, p2)
                                        End If

                                        ' This applies only in 海外版 mode with main tubes and a
                                        ' single outdoor unit. Both checks use And, so both sides
                                        ' are always evaluated.
                                        If _tubingSystem.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso _tubingSystem.MainTubes.Count > 0 And _tubingSystem.OutdoorUnits.Count = 1 Then
                                            'リニューアルの場合HRボックス以降に分岐が存在する場合バグるので直す。２２．１２
                                            If (Not _tubingSystem.OutMainTube Is Nothing) AndAlso _tubingSystem.OutMainTube.OutItems.Count > 0 AndAlso TypeOf (_tubingSystem.OutMainTube.OutItems.Item(0)) Is Branch Then
                                                ' The first output of the main outlet is marked as
                                                ' fed from an outdoor unit only when it is a branch.
                                                DirectCast(_tubingSystem.OutMainTube.OutItems.Item(0), Branch).IsConnectOutdoorUnit = True
                                            End If
                                            ' With fewer than two indoor units and a main outlet
                                            ' that leads nowhere yet, the outlet is walked
                                            ' downstream from the end away from the main inlet's
                                            ' source. A branch found there is linked and marked as
                                            ' fed from an outdoor unit.
                                            If _tubingSystem.MainTubes.Count > 0 AndAlso _tubingSystem.IndoorUnits.Count < 2 Then
                                                ' The condition reads MainTube's InItems, while the
                                                ' source point below is read from InMainTube's first
                                                ' input.
                                                If _tubingSystem.OutMainTube IsNot Nothing AndAlso _tubingSystem.OutMainTube.OutItems.Count = 0 AndAlso _tubingSystem.MainTube.InItems.Count > 0 Then
                                                    ' pF stays at (0, 0) when the main inlet's first
                                                    ' input is neither an outdoor unit nor a branch. The
                                                    ' X <> 0 test below is what skips that case, so a
                                                    ' source pin lying exactly on X = 0 is skipped as
                                                    ' well.
                                                    Dim pF As New SdoPoint(0, 0)
                                                    ' GetObjectType picks the source: 室外機 gives the
                                                    ' outdoor unit's pin and 分岐菅 the branch's pin.
                                                    Select Case PpgGlobalModule.GetObjectType(_tubingSystem.InMainTube.InItems.Item(0))
                                                        Case PpgGlobalModule.ObjectTypeKeys.室外機
                                                            pF = DirectCast(_tubingSystem.InMainTube.InItems.Item(0), OutdoorUnit).Shape.Pin
                                                        Case PpgGlobalModule.ObjectTypeKeys.分岐菅
                                                            pF = DirectCast(_tubingSystem.InMainTube.InItems.Item(0), Branch).Shape.Pin
                                                    End Select
                                                    If pF.X <> 0 Then
                                                        Dim pE As New SdoPoint(0, 0)
                                                        ' pE is the OutMainTube end away from pF. If neither
                                                        ' end of OutMainTube matches pF, pE keeps (0, 0) and
                                                        ' the downstream walk starts from there.
                                                        If _tubingSystem.OutMainTube.Shape.Vertexes.Item(0).Identical(pF) Then
                                                            pE = _tubingSystem.OutMainTube.Shape.Vertexes.Item(_tubingSystem.OutMainTube.Shape.Vertexes.Count - 1)
                                                        Else
                                                            If _tubingSystem.OutMainTube.Shape.Vertexes.Item(_tubingSystem.OutMainTube.Shape.Vertexes.Count - 1).Identical(pF) Then
                                                                pE = _tubingSystem.OutMainTube.Shape.Vertexes.Item(0)

                                                            End If
                                                        End If
                                                        ' The walk is made on OutMainTube's own floor page
                                                        ' from pE, and a branch is linked only if the walk
                                                        ' is accepted.
                                                        Dim pageT As SdoPage = _tubingSystem.OutMainTube.Floor.Page
                                                        If SetRiserToDownstream(shapeWrapper, _tubingSystem.OutMainTube, pageT, pE) Then

                                                            For Each Branch As Branch In _tubingSystem.Branches
                                                                ' Only the first branch whose pin is identical to pE
                                                                ' is linked.
                                                                If Branch.Shape.Pin.Identical(pE) Then
                                                                    _tubingSystem.OutMainTube.OutItems.Add(Branch)
                                                                    Branch.InItems.Add(_tubingSystem.OutMainTube)
                                                                    Branch.IsConnectOutdoorUnit = True
                                                                    Exit For
                                                                End If
                                                            Next

                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If

                                    ' This runs in 国内 mode whether or not the fallback above ran.
                                    ' It needs at least one tube, one outdoor unit and a main
                                    ' outlet.
                                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso _tubingSystem.Tubes.Count > 0 And _tubingSystem.OutdoorUnits.Count = 1 AndAlso _tubingSystem.OutMainTube IsNot Nothing Then
                                        'リニューアルの場合HRボックス以降に分岐が存在する場合バグるので直す。２２．１２
                                        If (Not _tubingSystem.OutMainTube Is Nothing) AndAlso _tubingSystem.OutMainTube.OutItems.Count > 0 AndAlso TypeOf (_tubingSystem.OutMainTube.OutItems.Item(0)) Is Branch Then
                                            ' As in the 海外版 step above, only a branch that is the
                                            ' first output is flagged.
                                            DirectCast(_tubingSystem.OutMainTube.OutItems.Item(0), Branch).IsConnectOutdoorUnit = True
                                        End If
                                    End If


                                    ' The storage handling, the IsMainTube loop, the
                                    ' compound-valve direction pass and the HR-box clean-up all
                                    ' need at least one main tube.
                                    If _tubingSystem.MainTubes.Count > 0 Then
                                        ' The division is taken from SetOutdoorUnit when one is
                                        ' set, otherwise from the system's own division.
                                        Dim ouDivision As Lorvolin.FixedDataObjects.FixedOutdoorUnitDivision = Nothing
                                        If _tubingSystem.SetOutdoorUnit IsNot Nothing Then
                                            ouDivision = _tubingSystem.SetOutdoorUnit.Division
                                        Else
                                            ouDivision = _tubingSystem.OutdoorUnitDivision
                                        End If
                                        ' A storage mode key of 0 with storage units present takes
                                        ' the single-storage path, which only ever handles the
                                        ' first storage unit. Any other key, or no storage units,
                                        ' takes the multi-storage path below.
                                        If ouDivision.IceThemalStorageUnitModeKey = 0 And _tubingSystem.IceThermalStorageUnits.Count > 0 Then
                                            'エンタルピー制御ユニットがなければ蓄熱を作成しない。２４．２
                                            _tubingSystem.IceThermalStorageUnits.ItemAt(0).InItems.Clear()
                                            ' Only the first storage unit is cleared and
                                            ' considered here; any further storage units keep the
                                            ' empty lists left by the reset.
                                            _tubingSystem.IceThermalStorageUnits.ItemAt(0).OutItems.Clear()
                                            'シングル蓄熱
                                            If _tubingSystem.OutMainTube IsNot Nothing AndAlso _tubingSystem.OutMainTube.OutItems.Count = 0 AndAlso _tubingSystem.InMainTube IsNot Nothing AndAlso _tubingSystem.InMainTube.InItems.Count = 1 Then
                                                Dim pageS As SdoPage = Nothing
                                                Dim pointS As SdoPoint
                                                ' pointS depends on the first input's type and on
                                                ' which end of InMainTube it sits at. Example: a
                                                ' branch pin identical to InMainTube's vertex 0 and
                                                ' a first output that is not a riser give
                                                ' InMainTube's last vertex.
                                                If TypeOf _tubingSystem.InMainTube.InItems.Item(0) Is Branch Then
                                                    If DirectCast(_tubingSystem.InMainTube.InItems.Item(0), Branch).Shape.Pin.Identical(_tubingSystem.InMainTube.Shape.Vertexes.Item(0)) Then
                                                        If _tubingSystem.InMainTube.OutItems.Count > 0 AndAlso TypeOf _tubingSystem.InMainTube.OutItems.Item(0) Is Riser Then
                                                            ' With a riser as InMainTube's first output, pointS
                                                            ' comes from OutMainTube instead: its end that is
                                                            ' not identical to the pin of its first input, cast
                                                            ' to Riser.
                                                            pointS = If(DirectCast(_tubingSystem.OutMainTube.InItems.Item(0), Riser).Shape.Pin.Identical(_tubingSystem.OutMainTube.Shape.Vertexes.Item(0)), _tubingSystem.OutMainTube.Shape.Vertexes.Item(_tubingSystem.OutMainTube.Shape.Vertexes.Count - 1), _tubingSystem.OutMainTube.Shape.Vertexes.Item(0))
                                                        Else
                                                            pointS = _tubingSystem.InMainTube.Shape.Vertexes.Item(_tubingSystem.InMainTube.Shape.Vertexes.Count - 1)
                                                        End If
                                                    Else
                                                        If _tubingSystem.InMainTube.OutItems.Count > 0 AndAlso TypeOf _tubingSystem.InMainTube.OutItems.Item(0) Is Riser Then
                                                            pointS = If(DirectCast(_tubingSystem.OutMainTube.InItems.Item(0), Riser).Shape.Pin.Identical(_tubingSystem.OutMainTube.Shape.Vertexes.Item(0)), _tubingSystem.OutMainTube.Shape.Vertexes.Item(_tubingSystem.OutMainTube.Shape.Vertexes.Count - 1), _tubingSystem.OutMainTube.Shape.Vertexes.Item(0))
                                                        Else
                                                            pointS = _tubingSystem.InMainTube.Shape.Vertexes.Item(0)
                                                        End If
                                                    End If
                                                    ' The storage search is made on OutMainTube's floor
                                                    ' page, even when pointS was taken from InMainTube.
                                                    pageS = _tubingSystem.OutMainTube.Floor.Page
                                                ElseIf TypeOf _tubingSystem.InMainTube.InItems.Item(0) Is OutdoorUnit Then
                                                    ' An outdoor unit as the first input gives the same
                                                    ' four choices as a branch.
                                                    If DirectCast(_tubingSystem.InMainTube.InItems.Item(0), OutdoorUnit).Shape.Pin.Identical(_tubingSystem.InMainTube.Shape.Vertexes.Item(0)) Then
                                                        If _tubingSystem.InMainTube.OutItems.Count > 0 AndAlso TypeOf _tubingSystem.InMainTube.OutItems.Item(0) Is Riser Then
                                                            pointS = If(DirectCast(_tubingSystem.OutMainTube.InItems.Item(0), Riser).Shape.Pin.Identical(_tubingSystem.OutMainTube.Shape.Vertexes.Item(0)), _tubingSystem.OutMainTube.Shape.Vertexes.Item(_tubingSystem.OutMainTube.Shape.Vertexes.Count - 1), _tubingSystem.OutMainTube.Shape.Vertexes.Item(0))
                                                        Else
                                                            pointS = _tubingSystem.InMainTube.Shape.Vertexes.Item(_tubingSystem.InMainTube.Shape.Vertexes.Count - 1)
                                                        End If
                                                    Else
                                                        If _tubingSystem.InMainTube.OutItems.Count > 0 AndAlso TypeOf _tubingSystem.InMainTube.OutItems.Item(0) Is Riser Then
                                                            pointS = If(DirectCast(_tubingSystem.OutMainTube.InItems.Item(0), Riser).Shape.Pin.Identical(_tubingSystem.OutMainTube.Shape.Vertexes.Item(0)), _tubingSystem.OutMainTube.Shape.Vertexes.Item(_tubingSystem.OutMainTube.Shape.Vertexes.Count - 1), _tubingSystem.OutMainTube.Shape.Vertexes.Item(0))
                                                        Else
                                                            pointS = _tubingSystem.InMainTube.Shape.Vertexes.Item(0)
                                                        End If
                                                    End If
                                                    pageS = _tubingSystem.OutMainTube.Floor.Page
                                                End If
                                                ' The storage unit is found by its shape at pointS
                                                ' on the Unit layer. Any other tag there leaves the
                                                ' storage unit unconnected for this rebuild.
                                                Dim unitShape As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoShapeEx(pageS, pointS, PpgGlobalModule.ReservedLayerKeys.Unit, SdoShapeTypes.イメージ, Nothing)
                                                ' SearchFunctionPoint reports, through funcIndex,
                                                ' which of the storage unit's points lies at pointS;
                                                ' the splice runs only when a point is hit.
                                                If Not (unitShape Is Nothing) AndAlso TypeOf (unitShape.Tag) Is IceThermalStorageUnit Then
                                                    Dim itsu As IceThermalStorageUnit = DirectCast(unitShape.Tag, IceThermalStorageUnit)
                                                    Dim funcIndex As Integer = 0
                                                    Dim hit As SdoPoint
                                                    If unitShape.SearchFunctionPoint(pointS, SdoFunctionPointTypes.ConnectPoint, False, False, funcIndex, hit) = True Then
                                                        ' The main inlet also gets the storage unit as an
                                                        ' output when it has a first output that is not a
                                                        ' riser; a main inlet that is the main outlet itself
                                                        ' gets it once, below.
                                                        If _tubingSystem.InMainTube.OutItems.Count > 0 AndAlso Not TypeOf (_tubingSystem.InMainTube.OutItems.Item(0)) Is Riser Then
                                                            _tubingSystem.InMainTube.OutItems.Add(itsu) 'メインIn配管のOut側があるかもしれない
                                                        End If
                                                        ' The main outlet now feeds the storage unit, and
                                                        ' the storage unit takes the main outlet as its
                                                        ' input.
                                                        _tubingSystem.OutMainTube.OutItems.Add(itsu)   'メインOut配管のOut側に蓄熱入って流れを逆にする
                                                        itsu.InItems.Add(_tubingSystem.OutMainTube)
                                                        'もう一方の配管を探す
                                                        For itp As Integer = 0 To unitShape.FunctionPoints.Count - 1 'もう一方のファンクションポイントの探す
                                                            ' Only the first function point other than the hit
                                                            ' one is tried. Exit For leaves after it whether or
                                                            ' not a tube was linked.
                                                            If itp <> funcIndex Then
                                                                Dim pointD As SdoPoint = unitShape.FunctionPoints.Item(itp).Location
                                                                ' Nothing is the last argument, so no list is passed
                                                                ' to this search.
                                                                Dim shape1 As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(pageS, pointD, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing)
                                                                If Not shape1 Is Nothing AndAlso TypeOf shape1.Tag Is Tube Then
                                                                    Dim mt As Tube = DirectCast(shape1.Tag, Tube)
                                                                    ' A tube that already has an input is left alone, so
                                                                    ' the storage unit never takes over an existing
                                                                    ' upstream link.
                                                                    If mt.InItems.Count = 0 Then
                                                                        mt.InItems.Add(itsu)
                                                                        itsu.OutItems.Add(mt)
                                                                        ' SetMainTubes is called with the tube leaving the
                                                                        ' storage unit.
                                                                        SetMainTubes(shapeWrapper, mt)
                                                                        ' Clearing IsMainTube in this loop does not last.
                                                                        ' Once the storage block ends, the loop that follows
                                                                        ' sets IsMainTube back to True for every tube in
                                                                        ' MainTubes. What remains of this loop is the 2-way
                                                                        ' line colour on the main tubes whenever a single
                                                                        ' storage unit is spliced into the run. Each of the
                                                                        ' two statements is written twice; the second write
                                                                        ' of the same value changes nothing.
                                                                        For Each f As Tube In _tubingSystem.MainTubes
                                                                            f.IsMainTube = False
                                                                            f.IsMainTube = False
                                                                            f.Shape.LineColor = PpgGlobalModule.SpgDrawingConfig.RefrigerantTube_2way
                                                                            f.Shape.LineColor = PpgGlobalModule.SpgDrawingConfig.RefrigerantTube_2way
                                                                        Next
                                                                    End If
                                                                End If
                                                                Exit For
                                                            End If
                                                        Next
                                                    End If
                                                End If
                                            End If
                                        Else
                                            ' This path treats storage units like outdoor units:
                                            ' risers from their pins, a merge at branches, and a
                                            ' link from the top tube into the main run.
                                            Dim topConnectedMainTube As Tube = Nothing
                                            Dim riserBottomPoint As SdoPoint
                                            ' oldRisers still holds the indoor-side ends; clearing
                                            ' it lets the storage risers be merged on their own.
                                            oldRisers.Clear()

                                            Dim pageBase As SdoPage = Nothing
                                            For Each device As IceThermalStorageUnit In Me._tubingSystem.IceThermalStorageUnits
                                                ' These lists were cleared in the reset and are
                                                ' cleared again because this pass is the only one
                                                ' that links storage units. oldRisers was cleared
                                                ' just above for the same reason.
                                                device.InItems.Clear()
                                                device.OutItems.Clear()

                                                pageBase = device.Floor.Page
                                                ' Storage units are treated like outdoor units. The
                                                ' tube at the pin is their riser, and its accepted
                                                ' far end is recorded for merging.
                                                Dim riserTube As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(pageBase, device.Shape.Pin, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, device.OutItems)

                                                ' Only a Tube tag is accepted as a storage unit's
                                                ' riser, as with outdoor units.
                                                If riserTube IsNot Nothing AndAlso TypeOf riserTube.Tag Is Tube Then
                                                    Dim riserTube2 As Tube = DirectCast(riserTube.Tag, Tube)
                                                    device.OutItems.Add(riserTube2)
                                                    riserTube2.InItems.Add(device)
                                                    riserTube2.IsConnectIceThermalStorageUnit = True

                                                    riserBottomPoint = riserTube.Vertexes.Item(0)

                                                    If riserBottomPoint.Identical(device.Shape.Pin) Then
                                                        riserBottomPoint = riserTube.Vertexes.Item(riserTube.Vertexes.Count - 1)
                                                    End If
                                                    If SetRiserToDownstream(shapeWrapper, riserTube2, pageBase, riserBottomPoint) Then

                                                        If oldRisers.ContainsKey(pageBase) = False Then oldRisers.Add(pageBase, New PpgGlobalModule.SdoPointAndCountArray)
                                                        oldRisers(pageBase).Add(riserBottomPoint, riserTube2)
                                                        ' With a single storage unit this riser is the top
                                                        ' tube. With several, the value is reset below so
                                                        ' that only a tube produced by a branch merge can be
                                                        ' the top.
                                                        topConnectedMainTube = riserTube2
                                                    End If

                                                End If

                                            Next


                                            If _tubingSystem.IceThermalStorageUnits.Count > 1 Then

                                                ' Cleared so that a plain riser from one of several
                                                ' storage units is never taken as the top; only a
                                                ' branch merge sets it again.
                                                topConnectedMainTube = Nothing

                                                Dim bufSdoPointAndCountArray As New Dictionary(Of SdoPage, PpgGlobalModule.SdoPointAndCountArray)(oldRisers)
                                                Dim reconnected As Boolean
                                                Do
                                                    reconnected = False
                                                    For Each page As SdoPage In bufSdoPointAndCountArray.Keys
                                                        For pointCount As Integer = 0 To oldRisers(page).Count - 1
                                                            Dim sdoPointAndCount As PpgGlobalModule.SdoPointAndCount = oldRisers(page).Item(pointCount)
                                                            ' Two storage risers meeting at a branch feed it.
                                                            ' The branch's outgoing tube replaces the point, as
                                                            ' in the outdoor-side merge, with the storage flags
                                                            ' instead of the outdoor ones.
                                                            If sdoPointAndCount.Count = 2 Then
                                                                Dim branchShape As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoShapeEx(page, sdoPointAndCount.Point, PpgGlobalModule.ReservedLayerKeys.Branch, SdoShapeTypes.イメージ, Nothing)
                                                                If branchShape Is Nothing OrElse TypeOf branchShape.Tag IsNot Branch Then
                                                                    Continue For
                                                                End If
                                                                Dim oldBranch As Branch = DirectCast(branchShape.Tag, Branch)
                                                                ' As in the outdoor merge, every tag becomes a
                                                                ' branch input, and only Tube tags get the link back
                                                                ' and the storage flag.
                                                                For Each obj As Object In sdoPointAndCount.Tags
                                                                    oldBranch.InItems.Add(obj)
                                                                    If TypeOf obj Is Tube Then
                                                                        Dim tobj As Tube = DirectCast(obj, Tube)
                                                                        tobj.OutItems.Add(oldBranch)
                                                                        tobj.IsConnectIceThermalStorageUnit = True
                                                                    End If
                                                                Next
                                                                oldBranch.IsConnectIceThermalStorageUnit = True
                                                                Dim mainTube As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(page, sdoPointAndCount.Point, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, oldBranch.InItems)
                                                                If mainTube IsNot Nothing Then
                                                                    ' The tag is cast without a TypeOf test, as in the
                                                                    ' outdoor merge.
                                                                    Dim tobj As Tube = DirectCast(mainTube.Tag, Tube)
                                                                    tobj.InItems.Add(oldBranch)
                                                                    ' topConnectedMainTube is overwritten at each merge,
                                                                    ' so after the loop it is the tube leaving the last
                                                                    ' merged branch.
                                                                    topConnectedMainTube = tobj
                                                                    oldBranch.OutItems.Add(tobj)

                                                                    If mainTube.Vertexes.Item(0).Identical(sdoPointAndCount.Point) Then
                                                                        riserBottomPoint = mainTube.Vertexes.Item(mainTube.Vertexes.Count - 1)
                                                                    Else
                                                                        riserBottomPoint = mainTube.Vertexes.Item(0)
                                                                    End If
                                                                    ' The merged point is removed before the walk; a
                                                                    ' rejected walk leaves topConnectedMainTube set
                                                                    ' while nothing new is recorded.
                                                                    oldRisers(page).Remove(sdoPointAndCount.Point)
                                                                    If SetRiserToDownstream(shapeWrapper, topConnectedMainTube, page, riserBottomPoint) Then
                                                                        If oldRisers.ContainsKey(page) = False Then
                                                                            oldRisers.Add(page, New PpgGlobalModule.SdoPointAndCountArray)
                                                                        End If
                                                                        oldRisers(page).Add(riserBottomPoint, topConnectedMainTube)
                                                                        reconnected = True
                                                                        Exit For
                                                                    End If
                                                                End If
                                                            End If
                                                        Next
                                                    Next
                                                    bufSdoPointAndCountArray = New Dictionary(Of SdoPage, PpgGlobalModule.SdoPointAndCountArray)(oldRisers)
                                                Loop While reconnected = True
                                            End If
                                            ' With no storage units, or with several that never
                                            ' merged, this is Nothing and no storage link to the
                                            ' main run is made.
                                            If topConnectedMainTube IsNot Nothing Then
                                                ' riserBottomPoint is its last value in this block:
                                                ' the far end of the single storage riser, or of the
                                                ' tube from the last merge.
                                                Dim t As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoShapeEx(topConnectedMainTube.Floor.Page, riserBottomPoint, PpgGlobalModule.ReservedLayerKeys.Branch, SdoShapeTypes.イメージ, Nothing)
                                                If Not t Is Nothing AndAlso TypeOf t.Tag Is Branch Then
                                                    Dim b As Branch = DirectCast(t.Tag, Branch)
                                                    ' A branch already fed from an outdoor unit is not
                                                    ' relinked to the storage side.
                                                    If b.IsConnectOutdoorUnit = False Then
                                                        ' The storage top tube feeds the branch, and both
                                                        ' carry the storage flag.
                                                        b.InItems.Add(topConnectedMainTube)
                                                        topConnectedMainTube.OutItems.Add(b)
                                                        topConnectedMainTube.IsConnectIceThermalStorageUnit = True
                                                        b.IsConnectIceThermalStorageUnit = True
                                                        If _tubingSystem.MainTubes.Count > 0 Then
                                                            Dim c As Belnedex.DrawingObjects.SdoShape
                                                            ' c first holds OutMainTube's shape for the end test
                                                            ' and is then reused for the result of the search
                                                            ' below.
                                                            c = _tubingSystem.OutMainTube.Shape
                                                            ' The branch is tied into the main run only when its
                                                            ' pin is on either end of OutMainTube.
                                                            If b.Shape.Pin.Identical(c.Vertexes.Item(0)) Or b.Shape.Pin.Identical(c.Vertexes.Item(c.Vertexes.Count - 1)) Then
                                                                ' Or evaluates both end tests. The branch lists
                                                                ' InMainTube as an input while OutMainTube lists the
                                                                ' branch as an output.
                                                                b.InItems.Add(_tubingSystem.InMainTube)
                                                                _tubingSystem.OutMainTube.OutItems.Add(b)
                                                            End If
                                                            ' The tube leaving the branch is searched on
                                                            ' OutMainTube's page, with the branch's InItems as
                                                            ' the last argument, and becomes the branch's
                                                            ' output.
                                                            c = shapeWrapper.SearchSdoPolylineShapeByVertex(_tubingSystem.OutMainTube.Floor.Page, b.Shape.Pin, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, b.InItems)
                                                            If c IsNot Nothing AndAlso TypeOf c.Tag Is Tube Then
                                                                Dim obj As Tube = DirectCast(c.Tag, Tube)
                                                                obj.InItems.Add(b)
                                                                b.OutItems.Add(obj)
                                                            End If
                                                        End If

                                                    End If
                                                End If
                                            End If
                                        End If
                                        ' This runs after both storage branches. It therefore
                                        ' overrides any IsMainTube = False written above,
                                        ' including the reset done when a single storage unit was
                                        ' spliced in. Line colours set there are left as they are,
                                        ' so a main tube can end up flagged main while drawn in
                                        ' the 2-way colour.
                                        For Each tube As Tube In _tubingSystem.MainTubes
                                            tube.IsMainTube = True
                                        Next

                                        ' This runs only with GHPSupport and at least one compound
                                        ' valve. p is the main-run point handed to
                                        ' CorrectTubeConnectedState, and f records whether one was
                                        ' found.
                                        If _root.GHPSupport Then
                                            ' Without compound valves the whole direction pass is
                                            ' skipped and p is never computed.
                                            If _tubingSystem.CompoundSolenoidValves.Count > 0 Then
                                                Dim f As Boolean = False
                                                Dim p As SdoPoint
                                                ' p is chosen from the inlet only when InMainTube
                                                ' exists and has an input; otherwise the fallback
                                                ' below decides.
                                                If _tubingSystem.InMainTube IsNot Nothing Then
                                                    If _tubingSystem.InMainTube.InItems.Count > 0 Then
                                                        ' p is chosen from which end of InMainTube meets its
                                                        ' first input, an outdoor unit or a branch, and from
                                                        ' whether its first output is a riser. With a riser,
                                                        ' p is an end of OutMainTube. Without one, p is the
                                                        ' other end of InMainTube.
                                                        If TypeOf _tubingSystem.InMainTube.InItems.Item(0) Is OutdoorUnit Then
                                                            ' Equals is used here instead of Identical for the
                                                            ' end tests.
                                                            If _tubingSystem.InMainTube.Shape.Vertexes.Item(0).Equals(DirectCast(_tubingSystem.InMainTube.InItems.Item(0), OutdoorUnit).Shape.Pin) Then
                                                                ' With a riser as InMainTube's first output, p is
                                                                ' taken from OutMainTube, using the pin of its first
                                                                ' input cast to OutdoorUnit.
                                                                If TypeOf _tubingSystem.InMainTube.OutItems.Item(0) Is Riser Then
                                                                    If _tubingSystem.OutMainTube.Shape.Vertexes.Item(0).Equals(DirectCast(_tubingSystem.OutMainTube.InItems.Item(0), OutdoorUnit).Shape.Pin) Then
                                                                        p = _tubingSystem.OutMainTube.Shape.Vertexes.Item(_tubingSystem.OutMainTube.Shape.Vertexes.Count - 1)
                                                                    Else
                                                                        p = _tubingSystem.OutMainTube.Shape.Vertexes.Item(0)
                                                                    End If
                                                                Else
                                                                    ' Without a riser, p is the end of InMainTube away
                                                                    ' from the outdoor unit.
                                                                    p = _tubingSystem.InMainTube.Shape.Vertexes.Item(_tubingSystem.InMainTube.Shape.Vertexes.Count - 1)
                                                                End If
                                                                f = True
                                                            ElseIf _tubingSystem.InMainTube.Shape.Vertexes.Item(_tubingSystem.InMainTube.Shape.Vertexes.Count - 1).Equals(DirectCast(_tubingSystem.InMainTube.InItems.Item(0), OutdoorUnit).Shape.Pin) Then
                                                                If TypeOf _tubingSystem.InMainTube.OutItems.Item(0) Is Riser Then
                                                                    If _tubingSystem.OutMainTube.Shape.Vertexes.Item(0).Equals(DirectCast(_tubingSystem.OutMainTube.InItems.Item(0), OutdoorUnit).Shape.Pin) Then
                                                                        p = _tubingSystem.OutMainTube.Shape.Vertexes.Item(_tubingSystem.OutMainTube.Shape.Vertexes.Count - 1)
                                                                    Else
                                                                        p = _tubingSystem.OutMainTube.Shape.Vertexes.Item(0)
                                                                    End If
                                                                Else
                                                                    p = _tubingSystem.InMainTube.Shape.Vertexes.Item(0)
                                                                End If
                                                                f = True
                                                            End If
                                                        ElseIf TypeOf _tubingSystem.InMainTube.InItems.Item(0) Is Branch Then
                                                            ' The branch cases mirror the outdoor-unit ones, but
                                                            ' cast OutMainTube's first input to Riser instead.
                                                            If _tubingSystem.InMainTube.Shape.Vertexes.Item(0).Equals(DirectCast(_tubingSystem.InMainTube.InItems.Item(0), Branch).Shape.Pin) Then
                                                                If TypeOf _tubingSystem.InMainTube.OutItems.Item(0) Is Riser Then
                                                                    If _tubingSystem.OutMainTube.Shape.Vertexes.Item(0).Equals(DirectCast(_tubingSystem.OutMainTube.InItems.Item(0), Riser).Shape.Pin) Then
                                                                        p = _tubingSystem.OutMainTube.Shape.Vertexes.Item(_tubingSystem.OutMainTube.Shape.Vertexes.Count - 1)
                                                                    Else
                                                                        p = _tubingSystem.OutMainTube.Shape.Vertexes.Item(0)
                                                                    End If
                                                                Else
                                                                    p = _tubingSystem.InMainTube.Shape.Vertexes.Item(_tubingSystem.InMainTube.Shape.Vertexes.Count - 1)
                                                                End If
                                                                f = True
                                                            ElseIf _tubingSystem.InMainTube.Shape.Vertexes.Item(_tubingSystem.InMainTube.Shape.Vertexes.Count - 1).Equals(DirectCast(_tubingSystem.InMainTube.InItems.Item(0), Branch).Shape.Pin) Then
                                                                If TypeOf _tubingSystem.InMainTube.OutItems.Item(0) Is Riser Then
                                                                    If _tubingSystem.OutMainTube.Shape.Vertexes.Item(0).Equals(DirectCast(_tubingSystem.OutMainTube.InItems.Item(0), Riser).Shape.Pin) Then
                                                                        p = _tubingSystem.OutMainTube.Shape.Vertexes.Item(_tubingSystem.OutMainTube.Shape.Vertexes.Count - 1)
                                                                    Else
                                                                        p = _tubingSystem.OutMainTube.Shape.Vertexes.Item(0)
                                                                    End If
                                                                Else
                                                                    p = _tubingSystem.InMainTube.Shape.Vertexes.Item(0)
                                                                End If
                                                                f = True
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                                ' This is the fallback when no inlet rule matched. p
                                                ' becomes the OutMainTube end nearer the pin of its
                                                ' first output. Example: ends at (0, 0) and (0,
                                                ' 1000) with the output pin at (0, 900) give d1 =
                                                ' 900 and d2 = 100, so p is (0, 1000).
                                                If f = False Then
                                                    If _tubingSystem.OutMainTube IsNot Nothing AndAlso _tubingSystem.OutMainTube.OutItems.Count > 0 Then
                                                        Dim p1 As SdoPoint
                                                        ' p1 is the pin of OutMainTube's first output when
                                                        ' it is one of the six listed types.
                                                        If TypeOf _tubingSystem.OutMainTube.OutItems.Item(0) Is Branch Then
                                                            p1 = DirectCast(_tubingSystem.OutMainTube.OutItems.Item(0), Branch).Shape.Pin
                                                        ElseIf TypeOf _tubingSystem.OutMainTube.OutItems.Item(0) Is HeaderJoint Then
                                                            p1 = DirectCast(_tubingSystem.OutMainTube.OutItems.Item(0), HeaderJoint).Shape.Pin
                                                        ElseIf TypeOf _tubingSystem.OutMainTube.OutItems.Item(0) Is CompoundSolenoidValve Then
                                                            p1 = DirectCast(_tubingSystem.OutMainTube.OutItems.Item(0), CompoundSolenoidValve).Shape.Pin
                                                        ElseIf TypeOf _tubingSystem.OutMainTube.OutItems.Item(0) Is SolenoidValve Then
                                                            p1 = DirectCast(_tubingSystem.OutMainTube.OutItems.Item(0), SolenoidValve).Shape.Pin
                                                        ElseIf TypeOf _tubingSystem.OutMainTube.OutItems.Item(0) Is SafetyShutoffValveKit Then
                                                            p1 = DirectCast(_tubingSystem.OutMainTube.OutItems.Item(0), SafetyShutoffValveKit).Shape.Pin
                                                        ElseIf TypeOf _tubingSystem.OutMainTube.OutItems.Item(0) Is Reducer Then
                                                            p1 = DirectCast(_tubingSystem.OutMainTube.OutItems.Item(0), Reducer).Shape.Pin
                                                        Else
                                                            ' An output of any other type leaves p1 at (0, 0),
                                                            ' so the end nearer the origin is chosen.
                                                            p1 = New SdoPoint(0, 0)
                                                        End If
                                                        ' When d1 equals d2 the last vertex is chosen.
                                                        Dim d1 As Double = SdoTools.GetPointDistance(_tubingSystem.OutMainTube.Shape.Vertexes.Item(0), p1)
                                                        Dim d2 As Double = SdoTools.GetPointDistance(_tubingSystem.OutMainTube.Shape.Vertexes.Item(_tubingSystem.OutMainTube.Shape.Vertexes.Count - 1), p1)
                                                        If d1 < d2 Then
                                                            p = _tubingSystem.OutMainTube.Shape.Vertexes.Item(0)
                                                            f = True
                                                        Else
                                                            p = _tubingSystem.OutMainTube.Shape.Vertexes.Item(_tubingSystem.OutMainTube.Shape.Vertexes.Count - 1)
                                                            f = True
                                                        End If
                                                    End If
                                                End If
                                                ' CorrectTubeConnectedState runs only when a point
                                                ' was found. With no main inlet and no main outlet
                                                ' output, it is not called.
                                                If f = True Then CorrectTubeConnectedState(_tubingSystem.MainTube, p)

                                                ' Each compound valve is now redone: its 3-way tubes
                                                ' are found again and the flow direction through the
                                                ' valve is decided.
                                                For Each csv As CompoundSolenoidValve In _tubingSystem.CompoundSolenoidValves
                                                    ' cnt counts the 3-way tubes found for this valve.
                                                    Dim cnt As Integer = 0
                                                    Dim page As SdoPage = csv.Floor.Page
                                                    ' Only the inputs and Out3WayTube are reset. The
                                                    ' outputs linked by the 2-way outlet scan earlier
                                                    ' stay.
                                                    csv.InItems.Clear()
                                                    csv.Out3WayTube = Nothing
                                                    ' The shared lists are reused for each valve, so
                                                    ' after this loop they hold only the last valve's
                                                    ' 3-way tubes and points.
                                                    shutoffTubes.Clear()
                                                    shutoffPoints.Clear()
                                                    Dim finalTube As Tube = Nothing
                                                    'In
                                                    Dim point As SdoPoint
                                                    ' The valve's InItems, cleared just above and added
                                                    ' to only after this loop, is the last argument.
                                                    For svPointIndex As PpgGlobalModule.CSVKitFunctionPointKeys = PpgGlobalModule.CSVKitFunctionPointKeys.inout3way1 To PpgGlobalModule.CSVKitFunctionPointKeys.inout3way2
                                                        point = csv.Shape.FunctionPoints(svPointIndex).Location
                                                        Dim tube As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoPolylineShapeByVertex(page, point, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, csv.InItems)
                                                        If Not tube Is Nothing AndAlso TypeOf tube.Tag Is Tube Then
                                                            ' finalTube keeps the last tube found, which is the
                                                            ' only one when cnt ends at 1.
                                                            finalTube = DirectCast(tube.Tag, Tube)
                                                            cnt += 1
                                                            shutoffTubes.Add(finalTube)
                                                            shutoffPoints.Add(point)
                                                        End If
                                                    Next
                                                    ' cnt counts the 3-way points that have a tube. A
                                                    ' count of 1 takes the reversed case, 2 decides the
                                                    ' direction per tube, and 0 links nothing.
                                                    If cnt = 1 Then
                                                        '片側にしか配管がない→流れ逆
                                                        finalTube.OutItems.Add(csv)
                                                        ' The single tube feeds the valve, and Out3WayTube
                                                        ' stays Nothing.
                                                        csv.InItems.Add(finalTube)
                                                        csv.Out3WayTube = Nothing
                                                        Dim p2 As New SdoPoint()
                                                        ' The walk starts from the tube end away from the
                                                        ' valve pin; when vertex 0 is not identical to the
                                                        ' pin, vertex 0 is used.
                                                        If finalTube.Shape.Vertexes.Item(0).Identical(csv.Shape.Pin) Then
                                                            p2 = finalTube.Shape.Vertexes.Item(finalTube.Shape.Vertexes.Count - 1)
                                                        Else
                                                            p2 = finalTube.Shape.Vertexes.Item(0)
                                                        End If
                                                        ' The result of this walk is not used.
                                                        SetRiserToUpstream(shapeWrapper, finalTube, finalTube.Floor.Page, p2)
                                                    ElseIf cnt = 2 Then
                                                        For cntp As Integer = 0 To 1
                                                            ' shutoffTubes holds this valve's tubes in 3-way
                                                            ' point order, so when cnt is 2, index 0 is the tube
                                                            ' at inout3way1.
                                                            Dim finalTube2 As Tube = DirectCast(shutoffTubes.Item(cntp), Tube)
                                                            Dim topObject As Object = Nothing
                                                            ' The tube whose top reaches an outdoor unit feeds
                                                            ' the valve, and the other 3-way tube becomes
                                                            ' Out3WayTube. Index 1 - cntp selects that other
                                                            ' tube and its point: cntp 0 gives 1 and cntp 1
                                                            ' gives 0.
                                                            If GetTopConnectedObjectType(finalTube2, PpgGlobalModule.ObjectTypeKeys.室外機, topObject) Then
                                                                '流れはcsv側
                                                                finalTube2.OutItems.Add(csv)
                                                                csv.InItems.Add(finalTube2)
                                                                ' The other tube lists the valve as an input once,
                                                                ' guarded by Contains, and becomes Out3WayTube; the
                                                                ' valve's OutItems is not given it here.
                                                                Dim outTube As Tube = DirectCast(shutoffTubes.Item(1 - cntp), Tube)
                                                                If outTube.InItems.Contains(csv) = False Then outTube.InItems.Add(csv)
                                                                csv.Out3WayTube = outTube
                                                                ' fp1 is the other tube's 3-way point, so fp2 is
                                                                ' that tube's end away from the valve.
                                                                Dim fp1 As SdoPoint = DirectCast(shutoffPoints.Item(1 - cntp), SdoPoint)
                                                                Dim fp2 As SdoPoint
                                                                ' If neither end of the outlet tube is identical to
                                                                ' its 3-way point, no walk is made and the links
                                                                ' above stay.
                                                                If outTube.Shape.Vertexes.Item(0).Identical(fp1) Then
                                                                    fp2 = outTube.Shape.Vertexes.Item(outTube.Shape.Vertexes.Count - 1)
                                                                    If SetRiserToDownstream(shapeWrapper, outTube, outTube.Floor.Page, fp2) = True Then
                                                                        ' CorrectTubeConnectedState is given the outlet tube
                                                                        ' and its far end after an accepted downstream walk.
                                                                        CorrectTubeConnectedState(outTube, outTube.Shape.Vertexes.Item(outTube.Shape.Vertexes.Count - 1))
                                                                    End If
                                                                ElseIf outTube.Shape.Vertexes.Item(outTube.Shape.Vertexes.Count - 1).Identical(fp1) Then
                                                                    fp2 = outTube.Shape.Vertexes.Item(0)
                                                                    If SetRiserToDownstream(shapeWrapper, outTube, outTube.Floor.Page, fp2) = True Then
                                                                        CorrectTubeConnectedState(outTube, outTube.Shape.Vertexes.Item(0))
                                                                    End If
                                                                End If
                                                                ' The first tube that reaches an outdoor unit
                                                                ' decides the direction, and the other index is not
                                                                ' tested.
                                                                Exit For
                                                            Else
                                                                ' A tube whose first output is a solenoid valve or
                                                                ' an indoor unit is taken as the outlet, and the
                                                                ' other 3-way tube as the feed. If neither tube
                                                                ' passes either test, the valve gets no inputs and
                                                                ' no Out3WayTube.
                                                                If finalTube2.OutItems.Count > 0 AndAlso (TypeOf finalTube2.OutItems.Item(0) Is SolenoidValve = True Or TypeOf finalTube2.OutItems.Item(0) Is IndoorUnit = True) Then
                                                                    '流れは逆さま
                                                                    finalTube2.InItems.Add(csv)
                                                                    ' This tube becomes the outlet: it lists the valve
                                                                    ' as an input, and the other tube feeds the valve.
                                                                    csv.Out3WayTube = finalTube2
                                                                    Dim outTube As Tube = DirectCast(shutoffTubes.Item(1 - cntp), Tube)
                                                                    If outTube.OutItems.Contains(csv) = False Then outTube.OutItems.Add(csv)
                                                                    csv.InItems.Add(outTube)
                                                                    ' Here fp1 is this tube's own 3-way point, and fp2
                                                                    ' its end away from the valve.
                                                                    Dim fp1 As SdoPoint = DirectCast(shutoffPoints.Item(cntp), SdoPoint)
                                                                    Dim fp2 As SdoPoint
                                                                    If finalTube2.Shape.Vertexes.Item(0).Identical(fp1) Then
                                                                        fp2 = finalTube2.Shape.Vertexes.Item(finalTube2.Shape.Vertexes.Count - 1)
                                                                        ' A rejected downstream walk leaves the For and
                                                                        ' skips CorrectTubeConnectedState. The links made
                                                                        ' above stay.
                                                                        If SetRiserToDownstream(shapeWrapper, finalTube2, finalTube2.Floor.Page, fp2) = False Then
                                                                            Exit For
                                                                        Else
                                                                            CorrectTubeConnectedState(finalTube2, fp2)
                                                                        End If
                                                                    ElseIf finalTube2.Shape.Vertexes.Item(finalTube2.Shape.Vertexes.Count - 1).Identical(fp1) Then
                                                                        fp2 = finalTube2.Shape.Vertexes.Item(0)
                                                                        If SetRiserToDownstream(shapeWrapper, finalTube2, finalTube2.Floor.Page, fp2) = False Then
                                                                            Exit For
                                                                        Else
                                                                            CorrectTubeConnectedState(finalTube2, fp2)
                                                                        End If
                                                                    End If
                                                                    ' Leaving here means the second tube is not tested
                                                                    ' once the first passed the output-type test.
                                                                    Exit For
                                                                End If
                                                            End If
                                                        Next
                                                    End If

                                                Next
                                            End If
                                        End If

                                        ' The clean-up runs only with HRBoxSupported set and at
                                        ' least one HR box.
                                        If _root.HRBoxSupported Then
                                            If _tubingSystem.HRBoxes.Count > 0 Then
                                                For Each device As HRBox In _tubingSystem.HRBoxes
                                                    ' shutoffPoints2 maps each box output that leads
                                                    ' nowhere yet to that tube's end away from the box.
                                                    Dim shutoffPoints2 As New Dictionary(Of Tube, SdoPoint)
                                                    For Each obj As Object In device.OutItems
                                                        If TypeOf obj Is Tube Then
                                                            Dim t As Tube = DirectCast(obj, Tube)
                                                            ' Only box outputs that lead nowhere yet are
                                                            ' extended downstream.
                                                            If t.OutItems.Count = 0 Then
                                                                Dim p2 As New SdoPoint
                                                                ' The far end is the vertex opposite whichever box
                                                                ' function point the tube touches. A tube touching
                                                                ' none of them keeps a new SdoPoint.
                                                                For Each fp As SdoFunctionPoint In device.Shape.FunctionPoints
                                                                    If t.Shape.Vertexes.Item(0).Equals(fp.Location) Then
                                                                        p2 = t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 1)
                                                                        Exit For
                                                                    ElseIf t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 1).Equals(fp.Location) Then
                                                                        p2 = t.Shape.Vertexes.Item(0)
                                                                        Exit For
                                                                    End If
                                                                Next
                                                                ' Dictionary.Add throws ArgumentException if the
                                                                ' same tube appears twice in the box outputs.
                                                                shutoffPoints2.Add(t, p2)
                                                            End If
                                                        End If
                                                    Next
                                                    If shutoffPoints2.Count > 0 Then
                                                        ' branchs collects the branches reached from this
                                                        ' box's outputs, each once.
                                                        Dim branchs As New List(Of Branch)
                                                        For Each pair As KeyValuePair(Of Tube, SdoPoint) In shutoffPoints2
                                                            Dim p As SdoPoint = pair.Value
                                                            Dim page1 As SdoPage = pair.Key.Floor.Page
                                                            ' Each open output is walked downstream from its far
                                                            ' end on its own page; a branch at that end becomes
                                                            ' its output.
                                                            If SetRiserToDownstream(shapeWrapper, pair.Key, page1, p) Then
                                                                Dim b As Belnedex.DrawingObjects.SdoShape = shapeWrapper.SearchSdoShapeEx(page1, p, PpgGlobalModule.ReservedLayerKeys.Branch, SdoShapeTypes.イメージ, Nothing)
                                                                If Not b Is Nothing AndAlso TypeOf b.Tag Is Branch Then
                                                                    Dim br As Branch = DirectCast(b.Tag, Branch)
                                                                    pair.Key.OutItems.Add(br)
                                                                    br.InItems.Add(pair.Key)
                                                                    ' Each branch is kept once, even when several box
                                                                    ' outputs reach it.
                                                                    If branchs.Contains(br) = False Then branchs.Add(br)
                                                                End If
                                                            End If
                                                        Next
                                                        For Each br As Branch In branchs
                                                            For Each t As Tube In _tubingSystem.Tubes
                                                                ' Each branch takes at most one tube. It takes the
                                                                ' first tube with no input whose first output is an
                                                                ' indoor unit and that touches the branch pin.
                                                                If t.InItems.Count = 0 AndAlso t.OutItems.Count > 0 AndAlso TypeOf t.OutItems.Item(0) Is IndoorUnit Then
                                                                    ' Equals is used for the end test, and only the two
                                                                    ' ends of the tube are compared.
                                                                    If t.Shape.Vertexes.Item(0).Equals(br.Shape.Pin) OrElse t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 1).Equals(br.Shape.Pin) Then
                                                                        br.OutItems.Add(t)
                                                                        t.InItems.Add(br)
                                                                        Exit For
                                                                    End If
                                                                End If
                                                            Next
                                                        Next
                                                    End If
                                                Next

                                                For Each device As HRBox In _tubingSystem.HRBoxes
                                                    ' Counting down keeps the indexes of the items not
                                                    ' yet visited valid while RemoveAt shortens
                                                    ' device.OutItems. Counting up would skip the item
                                                    ' that slides into the removed slot.
                                                    For cnt4 As Integer = device.OutItems.Count - 1 To 0 Step -1
                                                        Dim obj As Object = device.OutItems.Item(cnt4)
                                                        If TypeOf obj Is Tube Then
                                                            Dim t As Tube = DirectCast(obj, Tube)
                                                            ' A box output that a branch also lists as its own
                                                            ' output is detached from the box and from that
                                                            ' branch, and both of its lists are emptied. The
                                                            ' tube ends with no links at all, including any
                                                            ' downstream link it had.
                                                            If CheckTubeConnectObject(t, True) = PpgGlobalModule.ObjectTypeKeys.分岐菅 Then
                                                                ' When CheckTubeConnectObject reports 分岐菅, the
                                                                ' tube's first output is cast to Branch.
                                                                Dim br As Branch = DirectCast(t.OutItems.Item(0), Branch)
                                                                If br.OutItems.Contains(t) Then
                                                                    br.OutItems.Remove(t)
                                                                    device.OutItems.RemoveAt(cnt4)
                                                                    t.InItems.Clear()
                                                                    t.OutItems.Clear()
                                                                    If br.InItems.Contains(t) Then
                                                                        br.InItems.Remove(t)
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
                        End If
                    End If

                    ' Every path reaches this point: M1 box, PAC, quad and general. The flag set
                    ' before classification is lowered only here.
                    Me._tubingSystem.TubingError = False

                    ' 3-way typing runs only for divisions with Is3way. Otherwise tubes keep the
                    ' type set during the reset.
                    If Me._tubingSystem.OutdoorUnitDivision.Is3way Then
                        ' Only outdoor units with at least one output take part.
                        For Each ou As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                            If ou.OutItems.Count > 0 Then
                                ' Only the first output of each outdoor unit is passed to
                                ' RefreshTubeType.
                                RefreshTubeType(ou.OutItems(0))
                            End If
                        Next

                        ' Every tube output of every branch is retyped by what it leads to.
                        For Each br As Branch In _tubingSystem.Branches
                            For cnt As Integer = 0 To br.OutItems.Count - 1
                                ' Outputs that GetObjectType does not report as 配管 are left as
                                ' they are.
                                If PpgGlobalModule.GetObjectType(br.OutItems(cnt)) = PpgGlobalModule.ObjectTypeKeys.配管 Then
                                    Dim t As Tube = DirectCast(br.OutItems(cnt), Tube)
                                    ' OrElse skips the second lookup when the first one already
                                    ' found a solenoid valve.
                                    If GetBottomConnectedObjectType(t, PpgGlobalModule.ObjectTypeKeys.電磁弁) OrElse
                                       GetBottomConnectedObjectType(t, PpgGlobalModule.ObjectTypeKeys.集合電磁弁) Then
                                        ' A tube whose bottom reaches a 電磁弁 or a 集合電磁弁 is typed
                                        ' 3-way and drawn in the 3-way colour.
                                        t.Type = PpgGlobalModule.TubeTypes._3Way
                                        t.Shape.LineColor = PpgGlobalModule.SpgDrawingConfig.RefrigerantTube_3way
                                    ElseIf GetBottomConnectedObjectType(t, PpgGlobalModule.ObjectTypeKeys.HRBox) Then
                                        'HRBoxの場合のモジュール挿入かつ、系統で3分岐を採用する場合、HR配下の機種に3分岐菅になる機種が含まれている場合、3分岐接続を行う。
                                        If _root.HRBoxSupported = True Then
                                            ' Without HRBoxSupported, a tube above an HR box keeps
                                            ' whatever type and colour it already had.
                                            t.Type = PpgGlobalModule.TubeTypes._3Way
                                            t.Shape.LineColor = PpgGlobalModule.SpgDrawingConfig.RefrigerantTube_3way
                                        End If
                                    Else
                                        ' Tubes leading to any other object are set back to 2-way,
                                        ' even if RefreshTubeType made them 3-way above.
                                        t.Type = PpgGlobalModule.TubeTypes._2Way
                                        t.Shape.LineColor = PpgGlobalModule.SpgDrawingConfig.RefrigerantTube_2way
                                    End If
                                End If
                            Next
                        Next
                    End If

                    ' Risers are checked after the 3-way typing, on every path.
                    For Each riser As Riser In Me._tubingSystem.Risers
                        ' Only risers whose first input is a tube are checked. A riser whose top
                        ' does not reach an outdoor unit loses its links, and so does its
                        ' ConnectedRiser.
                        If riser.InItems.Count > 0 AndAlso TypeOf riser.InItems.Item(0) Is Tube Then
                            Dim outdoorUnits As New List(Of Object)
                            ' GetTopConnectedCheckOutdoorunit is given the riser and a fresh list;
                            ' a False result clears both lists of the riser and of its
                            ' ConnectedRiser.
                            If GetTopConnectedCheckOutdoorunit(riser, outdoorUnits) = False Then
                                riser.InItems.Clear()
                                riser.OutItems.Clear()
                                riser.ConnectedRiser.InItems.Clear()
                                riser.ConnectedRiser.OutItems.Clear()
                            End If
                        End If
                    Next

                    ' The restore runs only here, after the riser check, so every pass above runs
                    ' with the three layers forced on.
                    For Each floor2 As Floor In _tubingSystem.FloorList.Values
                        ' This puts back each floor's saved visibility. Dictionary.Item throws
                        ' KeyNotFoundException for a floor added to FloorList after the states
                        ' were saved.
                        floor2.Page.Layers(PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing).Visible = floorPageTubingLayerState.Item(floor2)
                        floor2.Page.Layers(PpgGlobalModule.ReservedLayerKeys.Branch).Visible = floorPageBranchLayerState.Item(floor2)
                        floor2.Page.Layers(PpgGlobalModule.ReservedLayerKeys.Accessories).Visible = floorPageAccessoriesLayerState.Item(floor2)
                    Next

                End If
            End If
        End Sub
    End Class 'TubingSystemConnection_Drawing
End Namespace
