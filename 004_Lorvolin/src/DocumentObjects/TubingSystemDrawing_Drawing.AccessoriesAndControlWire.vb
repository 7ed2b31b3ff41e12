' Redraws the balance-pipe overlay for a tubing system drawing and reroutes three-way meetings in
' its control wiring. GenerateTubingAccessories first clears three reserved layers on every floor
' page. It then decides from the application mode and the outdoor-unit setup whether a balance
' pipe applies. If so, it redraws each qualifying tube as an offset copy, marks offset points
' where three pipe ends meet, and places one size label near the overlay. IsBalancePipeTube is the
' filter that picks those tubes. RefreshControlWire works on the tubing system's own page: it
' scans wire polylines for three-way meetings next to a unit or controller image, reroutes them,
' and restarts the scan after each change until a full pass changes nothing.
Imports Lorvolin.DocumentObjects
Imports Belnedex.CadRuntime.O19_12
Imports Belnedex.DrawingObjects.SdoShapeTypes
Imports Belnedex.DrawingObjects

Namespace DocumentObjects
Partial Public Class TubingSystemDrawing_Drawing
    Inherits TubingSystemDrawing

    ''' <summary>
    ''' Shapes on the two balance-tube layers and the tube accessories layer are removed from every
    ''' floor page before anything is drawn, so the output reflects the current tube model rather
    ''' than piling onto an earlier run.
    ''' </summary>
    Public Overrides Sub GenerateTubingAccessories()
        For Each fllo As Floor In _tubingSystem.FloorList.Values
            _root.MainWindow.SdoWrapper.RemoveShapesByLayerKey(fllo.Page, ReservedLayerKeys.TubeAccessories)
            _root.MainWindow.SdoWrapper.RemoveShapesByLayerKey(fllo.Page, ReservedLayerKeys.DrawingSchematicBalanceTube)
            _root.MainWindow.SdoWrapper.RemoveShapesByLayerKey(fllo.Page, ReservedLayerKeys.DrawingCaptureBalanceTube)
        Next fllo
        ' INTERVAL shifts each balance-pipe vertex by 50 in both X and Y so the overlay sits
        ' beside the tube. bt_offset and INTERVAL together position the size label. Bt_interval is
        ' the horizontal gap between a three-way point and its marker text.
        Dim INTERVAL As Integer = 50
        Dim bt_offset As Integer = 80
        Dim Bt_interval As Integer = 150

        Dim balancerPipeList As New List(Of SdoPoint)
        Dim conditionBalancePipe As Boolean = False
        Dim balaceTubeBaseFloor As Floor = Nothing
        ' In domestic mode (国内) a division is required. GHP divisions qualify only for the two
        ' GHP_EP hybrid group keys, while other types qualify directly; either way more than one
        ' outdoor unit is needed. Overseas mode (海外版) needs a non-GHP division and more than one
        ' outdoor unit. Any other mode leaves the flag False, so no overlay and no label are
        ' produced.
        Select Case _root.ApplicationMode
            Case Root.ApplicationModeKeys.国内
                If _tubingSystem.OutdoorUnitDivision IsNot Nothing Then
                    If _tubingSystem.OutdoorUnitDivision.Type = EnergyTypes.GHP Then
                        If _tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_EP_ハイブリッドシステム OrElse _tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル Then
                            conditionBalancePipe = _tubingSystem.OutdoorUnits.Count > 1
                        End If
                    Else
                        conditionBalancePipe = _tubingSystem.OutdoorUnits.Count > 1
                    End If
                End If
            Case Root.ApplicationModeKeys.海外版
                ' The If operator keeps the Type read from running when the division is Nothing,
                ' and the count comparison on the other side of And reads no division data.
                conditionBalancePipe = If(_tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso _tubingSystem.OutdoorUnitDivision.Type <> EnergyTypes.GHP, True, False) And _tubingSystem.OutdoorUnits.Count > 1
        End Select
        If conditionBalancePipe = True Then
            Dim balancer_pipe_tube_list As New List(Of Tube)
            ' Every tube is tested through IsBalancePipeTube. balaceTubeBaseFloor ends up as the
            ' floor of the last matching tube in enumeration order, and the size label is placed
            ' on that floor's page even when matches lie on several floors.
            For Each pipe_element As Tube In _tubingSystem.Tubes
                If IsBalancePipeTube(pipe_element) = True Then
                    balancer_pipe_tube_list.Add(pipe_element)
                    balaceTubeBaseFloor = pipe_element.Floor
                End If
            Next pipe_element
            ' This maps each floor to a count of how many balance-pipe ends (first or last offset
            ' vertex) land on each point; interior vertices are not counted.
            Dim balance_pipe_count_hash As New Dictionary(Of Floor, Dictionary(Of SdoPoint, Integer))
            For Each pipe_element As Tube In balancer_pipe_tube_list
                If pipe_element.Shape IsNot Nothing Then
                    Dim balancer_pipe_shape As SdoPolylineShape = pipe_element.Shape
                    Dim balancer_pipe_vertex_point_list As New List(Of SdoPoint)
                    ' Example: a vertex at (1000, 2000) becomes (1050, 2050). The shifted point
                    ' goes into this tube's list and, unless Contains already finds it, into
                    ' balancerPipeList, which later drives label placement across all floors.
                    For i As Integer = 0 To balancer_pipe_shape.Vertexes.Count - 1
                        Dim vertex_point As SdoPoint = balancer_pipe_shape.Vertexes.Item(i)
                        vertex_point.X += INTERVAL
                        vertex_point.Y += INTERVAL
                        balancer_pipe_vertex_point_list.Add(vertex_point)
                        If balancerPipeList.Contains(vertex_point) = False Then
                            balancerPipeList.Add(vertex_point)
                        End If
                    Next i

                    ' One straight line is drawn per consecutive pair of offset vertices, so n
                    ' vertices give n-1 segments. A one-vertex shape draws nothing, but its point
                    ' still counts as both start and end.
                    For counter As Integer = 1 To balancer_pipe_vertex_point_list.Count - 1
                        Dim pipe_line As SdoLineShape = pipe_element.Floor.Page.Shapes.AddLine(balancer_pipe_vertex_point_list.Item(counter - 1), balancer_pipe_vertex_point_list.Item(counter), -1)
                        Me.InitializeBaranceTubeShape(pipe_line)
                        pipe_line.Refresh()
                    Next counter

                    If balance_pipe_count_hash.ContainsKey(pipe_element.Floor) = False Then
                        balance_pipe_count_hash.Add(pipe_element.Floor, New Dictionary(Of SdoPoint, Integer))
                    End If

                    ' Both ends are counted, so a tube whose first and last offset points coincide
                    ' adds 2 to the same point.
                    If balance_pipe_count_hash(pipe_element.Floor).ContainsKey(balancer_pipe_vertex_point_list.Item(0)) = False Then
                        balance_pipe_count_hash(pipe_element.Floor).Add(balancer_pipe_vertex_point_list.Item(0), 0)
                    End If
                    balance_pipe_count_hash(pipe_element.Floor)(balancer_pipe_vertex_point_list.Item(0)) += 1

                    If balance_pipe_count_hash(pipe_element.Floor).ContainsKey(balancer_pipe_vertex_point_list.Item(balancer_pipe_vertex_point_list.Count - 1)) = False Then
                        balance_pipe_count_hash(pipe_element.Floor).Add(balancer_pipe_vertex_point_list.Item(balancer_pipe_vertex_point_list.Count - 1), 0)
                    End If
                    balance_pipe_count_hash(pipe_element.Floor)(balancer_pipe_vertex_point_list.Item(balancer_pipe_vertex_point_list.Count - 1)) += 1
                End If
            Next pipe_element
            ' Only points reached by exactly three pipe ends get a "[0]" marker, placed 150 to the
            ' right of the point. Two-end joins and meetings of four or more ends are not marked.
            For Each n_flloor As Floor In balance_pipe_count_hash.Keys
                For Each point_kvp As KeyValuePair(Of SdoPoint, Integer) In balance_pipe_count_hash(n_flloor)
                    If point_kvp.Value = 3 Then
                        Dim vertex_point As New SdoPoint(point_kvp.Key.X + Bt_interval, point_kvp.Key.Y)
                        Dim info_value As String = "[0]"

                        Dim info_text As SdoTextShape = n_flloor.Page.Shapes.AddText(vertex_point, info_value, ReservedLayerKeys.DrawingCaptureBalanceTube)
                        info_text.PinType = SdoShapePinTypes.CenterMiddle
                        info_text.TextFontName = _root.RootRunArgs.InformationFontName
                        ' Height is the debug base height times 10, cast to Short, then scaled by
                        ' the document's capture zoom ratio.
                        info_text.TextFontHeight = CShort(_root.RootRunArgs.DebugTextBaseHeight * 10) * _root.ActiveDocument.Properties.CaptureModeTextZoomRatio
                        info_text.TextColor = Drawing.Color.DarkGreen
                        info_text.Refresh()
                    End If
                Next point_kvp
            Next n_flloor
        End If

        ' This runs only when at least one balance-pipe vertex was collected, which also means
        ' balaceTubeBaseFloor was assigned in the loop above.
        If balancerPipeList.Count > 0 Then
            Dim left_upper_point As SdoPoint = balancerPipeList(0)
            Dim right_under_point As SdoPoint = balancerPipeList(0)
            Dim left_upper_center_point As SdoPoint = balancerPipeList(0)
            Dim left_under_point As SdoPoint = balancerPipeList(0)
            ' The first pass builds two reference corners from the collected points.
            ' left_under_point tracks minimum X, left_upper_center_point tracks maximum X, and
            ' both take the Y of each new minimum.
            For Each balancer_pipe_point As SdoPoint In balancerPipeList
                If balancer_pipe_point.X < left_under_point.X Then
                    left_under_point.X = balancer_pipe_point.X
                End If
                If balancer_pipe_point.X > left_upper_center_point.X Then
                    left_upper_center_point.X = balancer_pipe_point.X
                End If
                If balancer_pipe_point.Y < left_under_point.Y Then
                    left_under_point.Y = balancer_pipe_point.Y
                    left_upper_center_point.Y = balancer_pipe_point.Y
                End If
            Next balancer_pipe_point
            ' The second pass picks the collected point nearest to each corner, and the strict
            ' comparison keeps the earlier point on ties. Example: points (100,200), (300,150) and
            ' (200,400) give corners (100,150) and (300,150). right_under_point becomes (100,200)
            ' at distance 50, and left_upper_point becomes (300,150) at distance 0.
            For Each balancer_pipe_point As SdoPoint In balancerPipeList
                If SdoTools.GetPointDistance(left_upper_point, left_upper_center_point) > SdoTools.GetPointDistance(balancer_pipe_point, left_upper_center_point) Then
                    left_upper_point = balancer_pipe_point
                End If
                If SdoTools.GetPointDistance(right_under_point, left_under_point) > SdoTools.GetPointDistance(balancer_pipe_point, left_under_point) Then
                    right_under_point = balancer_pipe_point
                End If
            Next balancer_pipe_point

            ' Each coordinate of left_upper_point drops by 80 + 50 = 130.
            left_upper_point.Y -= bt_offset
            left_upper_point.Y -= INTERVAL
            left_upper_point.X -= bt_offset
            left_upper_point.X -= INTERVAL

            ' right_under_point has a net Y change of minus 130 and a net X change of plus 80 - 50
            ' = 30. Continuing the example, (100,200) becomes (130,70), which is the label's
            ' top-left corner under the LeftTop pin.
            right_under_point.Y -= bt_offset
            right_under_point.Y -= INTERVAL
            right_under_point.X += bt_offset
            right_under_point.X -= INTERVAL

            ' The label joins a resource text with the balance pipe size from the master division
            ' of the typical outdoor unit. Exactly one label is drawn per call, on the base
            ' floor's page.
            Dim info_value As String = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, 23) & " " & _root.TextManager.GetFormattedText(50324, {_tubingSystem.OutdoorUnits.Typical.MasterDivision.BalancePipeSize})
            Dim info_text As SdoTextShape = balaceTubeBaseFloor.Page.Shapes.AddText(right_under_point.X, right_under_point.Y, info_value, ReservedLayerKeys.DrawingCaptureBalanceTube)
            info_text.TextFontName = _root.RootRunArgs.InformationFontName
            info_text.TextFontHeight = CShort(_root.RootRunArgs.Drawing_InformationTextBaseHeight) * _root.ActiveDocument.Properties.CaptureModeTextZoomRatio
            info_text.PinType = SdoShapePinTypes.LeftTop
            info_text.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' A tube counts as a balance pipe when it connects to an outdoor unit and neither end vertex
    ''' has a Reducer-tagged image on the accessories layer. The outdoor-unit test returns first, so
    ''' the shape lookups run only for connected tubes, and those tubes need a shape with at least
    ''' one vertex.
    ''' </summary>
    Private Function IsBalancePipeTube(ByVal tb As Tube) As Boolean
        If tb.IsConnectOutdoorUnit = False Then
            Return False
        End If

        Dim checkShape As SdoShape = Nothing
        ' This looks up an image shape at the tube's first vertex. Only the Tag type decides the
        ' result, so a non-reducer accessory at that point does not exclude the tube.
        checkShape = _root.MainWindow.SdoWrapper.SearchSdoShapeEx(tb.Floor.Page, tb.Shape.Vertexes.Item(0), ReservedLayerKeys.Accessories, SdoShapeTypes.イメージ, Nothing)
        If checkShape IsNot Nothing AndAlso TypeOf checkShape.Tag Is Reducer Then
            Return False
        End If

        ' The same test is made at the last vertex; for a one-vertex shape, both lookups hit the
        ' same point.
        checkShape = _root.MainWindow.SdoWrapper.SearchSdoShapeEx(tb.Floor.Page, tb.Shape.Vertexes.Item(tb.Shape.Vertexes.Count - 1), ReservedLayerKeys.Accessories, SdoShapeTypes.イメージ, Nothing)
        If checkShape IsNot Nothing AndAlso TypeOf checkShape.Tag Is Reducer Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' When a pass changes anything, the shape scan is left and the Do loop starts a fresh scan of
    ''' the page, because shapes have been merged and vertex lists altered. The loop ends when a
    ''' full pass makes no change.
    ''' </summary>
    Public Overrides Sub RefreshControlWire()
        Dim findConnect As Boolean = False
        Dim horizontalLineSdo As SdoShape = Nothing
        Dim verticalTopSdo As SdoShape = Nothing
        Dim verticalBottomSdo As SdoShape = Nothing
        Dim slideLineShape As SdoShape = Nothing
        Do
            ' This flag is reset each pass and is the only signal that ends the Do loop.
            findConnect = False
            For Each n_shape As SdoShape In _tubingSystem.SdoPage.Shapes
                If n_shape.LayerKey = ReservedLayerKeys.Wires AndAlso n_shape.ShapeType = SdoShapeTypes.直角ポリライン Then
                    If n_shape.Vertexes.Count >= 2 Then
                        ' con_point_loop 0 examines the first end and its neighbour, and 1
                        ' examines the last end and its neighbour. Shapes with fewer than two
                        ' vertices are skipped because the neighbour lookup needs two.
                        For con_point_loop As Integer = 0 To 1
                            ' find_count starts at 1 because the current shape itself ends at
                            ' connect_point.
                            Dim find_count As Integer = 1
                            Dim connect_point As SdoPoint = If(con_point_loop = 0, n_shape.Vertexes.Item(0), n_shape.Vertexes.Item(n_shape.Vertexes.Count - 1))
                            Dim other_point As SdoPoint = If(con_point_loop = 0, n_shape.Vertexes.Item(1), n_shape.Vertexes.Item(n_shape.Vertexes.Count - 2))

                            ' The four direction slots are cleared for each end, so one end's
                            ' classification never carries over to the next.
                            horizontalLineSdo = Nothing
                            slideLineShape = Nothing
                            verticalTopSdo = Nothing
                            verticalBottomSdo = Nothing

                            ' The current shape is classified by where its end segment heads away
                            ' from the junction: smaller Y gives verticalTopSdo, larger Y gives
                            ' verticalBottomSdo, larger X gives horizontalLineSdo, and smaller X
                            ' gives slideLineShape. A zero-length end segment fills no slot.
                            If connect_point.X = other_point.X Then
                                If connect_point.Y > other_point.Y Then
                                    verticalTopSdo = n_shape
                                ElseIf connect_point.Y < other_point.Y Then
                                    verticalBottomSdo = n_shape
                                End If
                            ElseIf connect_point.X < other_point.X Then
                                horizontalLineSdo = n_shape
                            ElseIf connect_point.X > other_point.X Then
                                slideLineShape = n_shape
                            End If

                            ' Every other wire polyline with an end Identical to connect_point
                            ' raises find_count and is classified the same way from its own end
                            ' segment. A later shape heading the same way overwrites the slot, so
                            ' three ends can still leave a slot empty.
                            For Each crossLineShape As SdoShape In _tubingSystem.SdoPage.Shapes
                                If crossLineShape.LayerKey = ReservedLayerKeys.Wires AndAlso crossLineShape.ShapeType = SdoShapeTypes.直角ポリライン AndAlso crossLineShape IsNot n_shape Then
                                    Dim crossPoints(1) As SdoPoint
                                    If connect_point.Identical(crossLineShape.Vertexes.Item(0)) = True Then
                                        find_count += 1
                                        crossPoints(0) = crossLineShape.Vertexes.Item(0)
                                        crossPoints(1) = crossLineShape.Vertexes.Item(1)
                                    ElseIf connect_point.Identical(crossLineShape.Vertexes.Item(crossLineShape.Vertexes.Count - 1)) = True Then
                                        find_count += 1
                                        crossPoints(0) = crossLineShape.Vertexes.Item(crossLineShape.Vertexes.Count - 1)
                                        crossPoints(1) = crossLineShape.Vertexes.Item(crossLineShape.Vertexes.Count - 2)
                                    Else
                                        ' Shapes that touch the junction only in their interior,
                                        ' or not at all, are ignored.
                                        Continue For
                                    End If
                                    ' For a horizontal end segment, a neighbour to the right gives
                                    ' horizontalLineSdo and one to the left gives slideLineShape.
                                    ' A zero-length segment is counted but fills no slot.
                                    If crossPoints(0).Y = crossPoints(1).Y Then
                                        If crossPoints(1).X > connect_point.X Then
                                            horizontalLineSdo = crossLineShape
                                        ElseIf crossPoints(1).X < connect_point.X Then
                                            slideLineShape = crossLineShape
                                        End If
                                    ElseIf crossPoints(0).X = crossPoints(1).X Then
                                        If crossPoints(1).Y < connect_point.Y Then
                                            verticalTopSdo = crossLineShape
                                        ElseIf crossPoints(1).Y > connect_point.Y Then
                                            verticalBottomSdo = crossLineShape
                                        End If
                                    End If
                                End If
                            Next

                            ' Only exact three-way meetings are reworked; dead ends, two-shape
                            ' joins and four-way crossings stay untouched. The branches below need
                            ' a left-running arm plus either right-and-up, right-and-down, or
                            ' up-and-down arms.
                            If find_count = 3 Then
                                If slideLineShape IsNot Nothing And horizontalLineSdo IsNot Nothing And verticalTopSdo IsNot Nothing Then
                                    ' otherShapePoint is the far end of the upward arm. An image
                                    ' is looked up there, on the Unit layer first and the
                                    ' Controllers layer second.
                                    Dim otherShapePoint As New SdoPoint
                                    If connect_point.Identical(verticalTopSdo.Vertexes.Item(0)) = True Then
                                        otherShapePoint = verticalTopSdo.Vertexes.Item(verticalTopSdo.Vertexes.Count - 1)
                                    Else
                                        otherShapePoint = verticalTopSdo.Vertexes.Item(0)
                                    End If
                                    Dim keySdo As SdoShape = _root.MainWindow.SdoWrapper.SearchSdoShapeEx(_tubingSystem.SdoPage, otherShapePoint, ReservedLayerKeys.Unit, SdoShapeTypes.イメージ, Nothing)
                                    If keySdo Is Nothing Then
                                        keySdo = _root.MainWindow.SdoWrapper.SearchSdoShapeEx(_tubingSystem.SdoPage, otherShapePoint, ReservedLayerKeys.Controllers, SdoShapeTypes.イメージ, Nothing)
                                    End If
                                    If keySdo IsNot Nothing Then
                                        ' The junction must lie within 100 drawing units of the
                                        ' found image's pin; otherwise this T is left as is and
                                        ' the scan moves on.
                                        If SdoTools.GetPointDistance(connect_point, keySdo.Pin) <= 100 Then
                                            ' The far end is recomputed here; if the junction
                                            ' matches neither end of the arm, the value from the
                                            ' first lookup stays.
                                            If connect_point.Identical(verticalTopSdo.Vertexes.Item(0)) = True Then
                                                otherShapePoint = verticalTopSdo.Vertexes.Item(verticalTopSdo.Vertexes.Count - 1)
                                            ElseIf connect_point.Identical(verticalTopSdo.Vertexes.Item(verticalTopSdo.Vertexes.Count - 1)) Then
                                                otherShapePoint = verticalTopSdo.Vertexes.Item(0)
                                            End If

                                            ' The right-running arm's junction vertex moves 30
                                            ' right, and the upward arm's far end is put before
                                            ' it, or appended when the junction is the last
                                            ' vertex. Example: junction (500,300) with far end
                                            ' (500,100) turns (500,300),(800,300) into
                                            ' (500,100),(530,300),(800,300).
                                            If connect_point.Identical(horizontalLineSdo.Vertexes.Item(0)) Then
                                                horizontalLineSdo.Vertexes.Item(0).X += 30
                                                horizontalLineSdo.Vertexes.Insert(0, otherShapePoint)
                                            ElseIf connect_point.Identical(horizontalLineSdo.Vertexes.Item(horizontalLineSdo.Vertexes.Count - 1)) Then
                                                horizontalLineSdo.Vertexes.Item(horizontalLineSdo.Vertexes.Count - 1).X += 30
                                                horizontalLineSdo.Vertexes.Add(otherShapePoint)
                                            End If
                                            horizontalLineSdo.Refresh()
                                            ' The left arm and the upward arm are merged through
                                            ' CombineSdoPolyline, which is given the page's active
                                            ' undo buffer. That merge changes the shapes
                                            ' collection being scanned, which is why findConnect
                                            ' forces a rescan.
                                            _root.MainWindow.SdoWrapper.CombineSdoPolyline(_tubingSystem.SdoPage.Shapes, slideLineShape, verticalTopSdo, _tubingSystem.SdoPage.UndoBuffers.ActiveItem, False)
                                            findConnect = True
                                        End If
                                    End If

                                ElseIf slideLineShape IsNot Nothing And horizontalLineSdo IsNot Nothing And verticalBottomSdo IsNot Nothing Then
                                    ' This mirrors the branch above for a downward arm. The far
                                    ' end of verticalBottomSdo is checked for a nearby unit or
                                    ' controller and grafted onto the right-running arm, and the
                                    ' left arm is merged with the downward arm.
                                    Dim otherShapePoint As New SdoPoint
                                    If connect_point.Identical(verticalBottomSdo.Vertexes.Item(0)) = True Then
                                        otherShapePoint = verticalBottomSdo.Vertexes.Item(verticalBottomSdo.Vertexes.Count - 1)
                                    Else
                                        otherShapePoint = verticalBottomSdo.Vertexes.Item(0)
                                    End If
                                    Dim keySdo As SdoShape = _root.MainWindow.SdoWrapper.SearchSdoShapeEx(_tubingSystem.SdoPage, otherShapePoint, ReservedLayerKeys.Unit, SdoShapeTypes.イメージ, Nothing)
                                    If keySdo Is Nothing Then
                                        keySdo = _root.MainWindow.SdoWrapper.SearchSdoShapeEx(_tubingSystem.SdoPage, otherShapePoint, ReservedLayerKeys.Controllers, SdoShapeTypes.イメージ, Nothing)
                                    End If
                                    If keySdo IsNot Nothing Then
                                        If SdoTools.GetPointDistance(connect_point, keySdo.Pin) <= 100 Then
                                            If connect_point.Identical(verticalBottomSdo.Vertexes.Item(0)) = True Then
                                                otherShapePoint = verticalBottomSdo.Vertexes.Item(verticalBottomSdo.Vertexes.Count - 1)
                                            ElseIf connect_point.Identical(verticalBottomSdo.Vertexes.Item(verticalBottomSdo.Vertexes.Count - 1)) Then
                                                otherShapePoint = verticalBottomSdo.Vertexes.Item(0)
                                            End If

                                            If connect_point.Identical(horizontalLineSdo.Vertexes.Item(0)) Then
                                                horizontalLineSdo.Vertexes.Item(0).X += 30
                                                horizontalLineSdo.Vertexes.Insert(0, otherShapePoint)
                                            ElseIf connect_point.Identical(horizontalLineSdo.Vertexes.Item(horizontalLineSdo.Vertexes.Count - 1)) Then
                                                horizontalLineSdo.Vertexes.Item(horizontalLineSdo.Vertexes.Count - 1).X += 30
                                                horizontalLineSdo.Vertexes.Add(otherShapePoint)
                                            End If
                                            horizontalLineSdo.Refresh()
                                            _root.MainWindow.SdoWrapper.CombineSdoPolyline(_tubingSystem.SdoPage.Shapes, slideLineShape, verticalBottomSdo, _tubingSystem.SdoPage.UndoBuffers.ActiveItem, False)
                                            findConnect = True
                                        End If
                                    End If


                                ElseIf slideLineShape IsNot Nothing And verticalBottomSdo IsNot Nothing And verticalTopSdo IsNot Nothing Then
                                    ' With no right-running arm, the left arm takes the graft
                                    ' instead. Its junction vertex moves 30 to smaller X and the
                                    ' upward arm's far end is attached, after which the downward
                                    ' and upward arms are merged.
                                    Dim otherShapePoint As New SdoPoint
                                    If connect_point.Identical(verticalTopSdo.Vertexes.Item(0)) = True Then
                                        otherShapePoint = verticalTopSdo.Vertexes.Item(verticalTopSdo.Vertexes.Count - 1)
                                    Else
                                        otherShapePoint = verticalTopSdo.Vertexes.Item(0)
                                    End If
                                    Dim keySdo As SdoShape = _root.MainWindow.SdoWrapper.SearchSdoShapeEx(_tubingSystem.SdoPage, otherShapePoint, ReservedLayerKeys.Unit, SdoShapeTypes.イメージ, Nothing)
                                    If keySdo Is Nothing Then
                                        keySdo = _root.MainWindow.SdoWrapper.SearchSdoShapeEx(_tubingSystem.SdoPage, otherShapePoint, ReservedLayerKeys.Controllers, SdoShapeTypes.イメージ, Nothing)
                                    End If
                                    If keySdo IsNot Nothing Then
                                        If SdoTools.GetPointDistance(connect_point, keySdo.Pin) <= 100 Then
                                            If connect_point.Identical(verticalTopSdo.Vertexes.Item(0)) = True Then
                                                otherShapePoint = verticalTopSdo.Vertexes.Item(verticalTopSdo.Vertexes.Count - 1)
                                            ElseIf connect_point.Identical(verticalTopSdo.Vertexes.Item(verticalTopSdo.Vertexes.Count - 1)) Then
                                                otherShapePoint = verticalTopSdo.Vertexes.Item(0)
                                            End If

                                            If connect_point.Identical(slideLineShape.Vertexes.Item(0)) Then
                                                slideLineShape.Vertexes.Item(0).X -= 30
                                                slideLineShape.Vertexes.Insert(0, otherShapePoint)
                                            ElseIf connect_point.Identical(slideLineShape.Vertexes.Item(slideLineShape.Vertexes.Count - 1)) Then
                                                slideLineShape.Vertexes.Item(slideLineShape.Vertexes.Count - 1).X -= 30
                                                slideLineShape.Vertexes.Add(otherShapePoint)
                                            End If
                                            slideLineShape.Refresh()
                                            _root.MainWindow.SdoWrapper.CombineSdoPolyline(_tubingSystem.SdoPage.Shapes, verticalBottomSdo, verticalTopSdo, _tubingSystem.SdoPage.UndoBuffers.ActiveItem, False)
                                            findConnect = True
                                        End If
                                    End If
                                End If
                            Else

                            End If
                        Next
                    End If
                End If
                ' The shape scan is left once either end of a shape produced a change, since the
                ' merge has just altered the collection being enumerated. The Do loop then
                ' restarts from the first shape.
                If findConnect = True Then
                    Exit For
                End If
            Next
        Loop While findConnect = True
    End Sub

    ''' <summary>
    ''' The empty body means calls through the base type have no effect in this drawing, whatever
    ''' input mode is passed.
    ''' </summary>
    Public Overrides Sub RefreshUnitFunctionPoints(mode As PpgGlobalModule.InputModeTypes)

    End Sub


End Class
End Namespace
