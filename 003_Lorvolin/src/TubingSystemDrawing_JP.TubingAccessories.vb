' Redraws the accessory graphics of a tubing system on its drawing page. It first empties the two
' reserved balance-pipe layers. When the application mode, the outdoor-unit division and the unit
' count call for it, it draws connector lines and a balance pipe size label beneath the row or
' rows of outdoor units. It then decides which tubes carry a cleanless piping kit, and stacks kit,
' ball valve, RAP valve and EEE valve symbols along each tube. The symbol step reads the tube
' flags that the cleanless step writes, so these steps must run in this order. Every shape added
' goes onto one of the two layers cleared at the start, so calling the method again replaces the
' graphics instead of duplicating them.
Option Strict Off
Option Explicit On

Imports Lorvolin.DocumentObjects
Imports Lorvolin.PpgGlobalModule

Partial Public Class TubingSystemDrawing_JP
    Inherits TubingSystemDrawing

    ''' <summary>
    ''' Reads unit pin positions, tube polylines and accessory flags from _tubingSystem, so unit and
    ''' tube shapes must already exist on the page before this runs.
    ''' </summary>
    Public Overrides Sub GenerateTubingAccessories()

        'pbs
        Me._root.MainWindow.SdoWrapper.RemoveShapesByLayerKey(Me._tubingSystem.SdoPage, ReservedLayerKeys.BalancePipeSize)
        ' Connector lines and labels go on BalancePipeSizeShape and accessory images on
        ' BalancePipeSize; emptying both first gives every run a blank starting state.
        Me._root.MainWindow.SdoWrapper.RemoveShapesByLayerKey(Me._tubingSystem.SdoPage, ReservedLayerKeys.BalancePipeSizeShape)

        ' True only for systems with more than one outdoor unit. In 国内 mode this covers non-GHP
        ' divisions, and GHP divisions in one of the two hybrid groups. In 海外版 mode it covers
        ' non-GHP divisions only. Any other mode leaves it False.
        Dim BPSShapeAdditional = False
        Select Case Me._root.ApplicationMode
            Case Root.ApplicationModeKeys.国内
                If Me._tubingSystem.OutdoorUnitDivision IsNot Nothing Then
                    ' A GHP division outside the two hybrid groups keeps the flag False, whatever
                    ' the unit count.
                    If Me._tubingSystem.OutdoorUnitDivision.Type = EnergyTypes.GHP Then
                        If Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_EP_ハイブリッドシステム OrElse Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル Then
                            BPSShapeAdditional = Me._tubingSystem.OutdoorUnits.Count > 1
                        End If
                    Else
                        BPSShapeAdditional = Me._tubingSystem.OutdoorUnits.Count > 1
                    End If
                End If
            Case Root.ApplicationModeKeys.海外版
                ' Uses non-short-circuit And, so the unit count is read even when the division is
                ' missing; the flag still needs both parts to be True.
                BPSShapeAdditional = (Me._tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso Me._tubingSystem.OutdoorUnitDivision.Type <> EnergyTypes.GHP) And Me._tubingSystem.OutdoorUnits.Count > 1
        End Select
        If BPSShapeAdditional Then
            ' The label text needs the typical unit's BalancePipeSize, so a missing master
            ' division or an empty size skips all connector drawing.
            If Me._tubingSystem.OutdoorUnits.Typical.MasterDivision IsNot Nothing Then
                If Me._tubingSystem.OutdoorUnits.Typical.MasterDivision.BalancePipeSize.Length > 0 Then
                    ' Set to True when the 1600-size PAC_UX4 layout below takes over, which stops
                    ' the single-row path from drawing as well.
                    Dim normal As Boolean = False
                    If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        If Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_UX4_設備用 OrElse Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル Then
                            If Me._tubingSystem.SetOutdoorUnit IsNot Nothing Then
                                If Me._tubingSystem.SetOutdoorUnit.UnitSize = 1600 Then
                                    ' Collects at most two distinct pin Y values, with 0 meaning
                                    ' "not yet seen". A third distinct Y clears aligned and ends
                                    ' the scan. Example: units at Y 200, 200 and 500 give y = 200,
                                    ' y2 = 500 and aligned True.
                                    Dim aligned As Boolean = True
                                    Dim y As Double = 0
                                    Dim y2 As Double = 0
                                    For Each unit As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                                        If y = 0 Then
                                            y = unit.Shape.Pin.Y
                                        Else
                                            If unit.Shape.Pin.Y <> y Then
                                                If y2 = 0 Then
                                                    y2 = unit.Shape.Pin.Y
                                                Else
                                                    If unit.Shape.Pin.Y <> y2 Then
                                                        aligned = False
                                                        Exit For
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                    ' If every unit shares one Y, y2 stays 0. The pass for that
                                    ' level then matches no unit unless one sits at Y 0, leaves
                                    ' xValues empty and draws nothing.
                                    Dim yLevels() As Double = New Double() {y, y2}
                                    If aligned Then
                                        For Each yLevel As Double In yLevels
                                            ' Keyed by pin X, so Values come back in ascending X
                                            ' order. SortedList.Add throws ArgumentException on a
                                            ' duplicate key, so two units with the same X on one
                                            ' row raise an exception here.
                                            Dim xValues As Generic.SortedList(Of Double, Double) = New Generic.SortedList(Of Double, Double)
                                            Dim xMin As Double = Double.MaxValue
                                            Dim xMax As Double = 0
                                            Dim x As Double = 0
                                            Dim y_1stLineEnd As Double = 0

                                            Dim sdoTextShape As Belnedex.DrawingObjects.SdoShape = Nothing

                                            For Each unit As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                                                ' Only units on the current row contribute stubs and
                                                ' X values, so each row gets its own separate
                                                ' connector.
                                                If unit.Shape.Pin.Y = yLevel Then
                                                    xValues.Add(unit.Shape.Pin.X, unit.Shape.Pin.X)
                                                    'lines
                                                    x = unit.Shape.Pin.X + 10
                                                    If x < xMin Then
                                                        xMin = x
                                                    End If
                                                    If x > xMax Then
                                                        xMax = x
                                                    End If
                                                    ' Each unit gets a vertical stub 10 to the right of
                                                    ' its pin X, running from its pin Y to Y minus 40.
                                                    ' The stub end is shared by the horizontal segments
                                                    ' and the label.
                                                    y_1stLineEnd = unit.Shape.Pin.Y - 40
                                                    sdoTextShape = Me._tubingSystem.SdoPage.Shapes.AddLine(x, unit.Shape.Pin.Y, x, y_1stLineEnd, -1)
                                                    Me._root.MainWindow.SdoWrapper.InitializeSpgSdoLineShape(sdoTextShape, InputModeTypes.PolylineHVMode, 0)
                                                    sdoTextShape.LayerKey = ReservedLayerKeys.BalancePipeSizeShape
                                                    sdoTextShape.Refresh()
                                                End If
                                            Next unit
                                            Dim x1, x2 As Double

                                            ' Joins the stub ends with horizontal segments at
                                            ' y_1stLineEnd. For X values 100, 300 and 500, index 0
                                            ' gives 110 to 295, index 1 gives 305 to 495, and the
                                            ' last index gives 505 to 510. A single unit at X 100
                                            ' gives 115 to 110, because index 0 is also the last
                                            ' index.
                                            For index As Integer = 0 To xValues.Count - 1

                                                If index = xValues.Count - 1 Then
                                                    x1 = xValues.Values(xValues.Count - 1) + 5
                                                    x2 = xValues.Values(xValues.Count - 1) + 10
                                                Else
                                                    x1 = xValues.Values(index)
                                                    x2 = xValues.Values(index + 1)
                                                End If

                                                If index = 0 Then
                                                    x1 = x1 + 10
                                                ElseIf index < xValues.Count - 1 Then
                                                    x1 = x1 + 5
                                                End If
                                                If index < xValues.Count - 1 Then
                                                    x2 = x2 - 5
                                                End If

                                                sdoTextShape = Me._tubingSystem.SdoPage.Shapes.AddLine(x1, y_1stLineEnd, x2, y_1stLineEnd, -1)
                                                Me._root.MainWindow.SdoWrapper.InitializeSpgSdoLineShape(sdoTextShape, InputModeTypes.PolylineHVMode, 0)
                                                sdoTextShape.LayerKey = ReservedLayerKeys.BalancePipeSizeShape
                                                sdoTextShape.Refresh()
                                            Next

                                            ' The label is drawn only on rows with at least two
                                            ' units. It is centred between the first two sorted X
                                            ' values, at the stub end plus 5 in Y; for X 100 and
                                            ' 300 it is pinned at X 200.
                                            If xValues.Values.Count > 1 Then
                                                ' The label is a resource text, a space, and then
                                                ' message 50324 formatted with the typical unit's
                                                ' balance pipe size.
                                                Dim text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, 23) & " " & Me._root.TextManager.GetFormattedText(50324, {Me._tubingSystem.OutdoorUnits.Typical.MasterDivision.BalancePipeSize})
                                                Dim point As Belnedex.DrawingObjects.SdoPoint = New Belnedex.DrawingObjects.SdoPoint((xValues.Values(0) + xValues.Values(1)) / 2, y_1stLineEnd + 5)

                                                Dim sdoTextShapeDebug As Belnedex.DrawingObjects.SdoTextShape = Me._tubingSystem.SdoPage.Shapes.AddText(point.X, point.Y, text, ReservedLayerKeys.BalancePipeSizeShape)
                                                sdoTextShapeDebug.TextFontName = Me._root.RootRunArgs.InformationFontName
                                                sdoTextShapeDebug.TextFontHeight = CShort(Me._root.RootRunArgs.NormalTextBaseHeight)
                                                sdoTextShapeDebug.PinType = 5 'center
                                                sdoTextShapeDebug.Pin = New Belnedex.DrawingObjects.SdoPoint((xValues.Values(0) + xValues.Values(1)) / 2, y_1stLineEnd + 5)
                                                sdoTextShapeDebug.Refresh()
                                            End If

                                        Next

                                    End If
                                    ' Set for every 1600-size unit in these groups, even when the
                                    ' units span more than two rows and nothing was drawn.
                                    normal = True
                                End If
                            End If
                        End If
                    End If
                    If normal = False Then
                        ' The generic path draws only when every unit shares one pin Y; units
                        ' spread over several rows get no connector lines or label.
                        Dim aligned As Boolean = True
                        Dim y As Double = 0
                        For Each unit As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                            If y = 0 Then
                                y = unit.Shape.Pin.Y
                            Else
                                If unit.Shape.Pin.Y <> y Then
                                    aligned = False
                                    Exit For
                                End If
                            End If
                        Next

                        If aligned Then
                            Dim xValues As Generic.SortedList(Of Double, Double) = New Generic.SortedList(Of Double, Double)
                            Dim xMin As Double = Double.MaxValue
                            Dim xMax As Double = 0
                            Dim x As Double = 0
                            Dim y_1stLineEnd As Double = 0

                            Dim sdoTextShape As Belnedex.DrawingObjects.SdoShape = Nothing

                            For Each unit As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                                ' Unlike the two-row path, every unit is added here, and a
                                ' duplicate X still makes Add throw.
                                xValues.Add(unit.Shape.Pin.X, unit.Shape.Pin.X)
                                'lines
                                x = unit.Shape.Pin.X + 10
                                If x < xMin Then
                                    xMin = x
                                End If
                                If x > xMax Then
                                    xMax = x
                                End If
                                ' All units share one Y here, so every stub ends at the same
                                ' y_1stLineEnd that the segments and label use.
                                y_1stLineEnd = unit.Shape.Pin.Y - 40
                                sdoTextShape = Me._tubingSystem.SdoPage.Shapes.AddLine(x, unit.Shape.Pin.Y, x, y_1stLineEnd, -1)
                                Me._root.MainWindow.SdoWrapper.InitializeSpgSdoLineShape(sdoTextShape, InputModeTypes.PolylineHVMode, 0)
                                sdoTextShape.LayerKey = ReservedLayerKeys.BalancePipeSizeShape
                                sdoTextShape.Refresh()
                            Next unit
                            Dim x1, x2 As Double

                            ' Same segment layout as the two-row path: for X 100, 300 and 500 the
                            ' segments run 110 to 295, 305 to 495 and 505 to 510.
                            For index As Integer = 0 To xValues.Count - 1

                                If index = xValues.Count - 1 Then
                                    x1 = xValues.Values(xValues.Count - 1) + 5
                                    x2 = xValues.Values(xValues.Count - 1) + 10
                                Else
                                    x1 = xValues.Values(index)
                                    x2 = xValues.Values(index + 1)
                                End If

                                If index = 0 Then
                                    x1 = x1 + 10
                                ElseIf index < xValues.Count - 1 Then
                                    x1 = x1 + 5
                                End If
                                If index < xValues.Count - 1 Then
                                    x2 = x2 - 5
                                End If

                                sdoTextShape = Me._tubingSystem.SdoPage.Shapes.AddLine(x1, y_1stLineEnd, x2, y_1stLineEnd, -1)
                                Me._root.MainWindow.SdoWrapper.InitializeSpgSdoLineShape(sdoTextShape, InputModeTypes.PolylineHVMode, 0)
                                sdoTextShape.LayerKey = ReservedLayerKeys.BalancePipeSizeShape
                                sdoTextShape.Refresh()

                                ' With three or more units, each interior unit gets a dark green
                                ' "[0]" marker 30 to the right of its pin X on the stub-end line,
                                ' sized by DebugTextBaseHeight. The first and last units get none.
                                If xValues.Count > 2 Then
                                    If index <> 0 AndAlso index <> xValues.Count - 1 Then
                                        Dim tubeTextShape As Belnedex.DrawingObjects.SdoTextShape = Me._tubingSystem.SdoPage.Shapes.AddText(xValues.Values(index) + 30, y_1stLineEnd, "[0]", ReservedLayerKeys.BalancePipeSizeShape)

                                        tubeTextShape.PinType = 5 'center
                                        tubeTextShape.TextFontName = Me._root.RootRunArgs.InformationFontName
                                        tubeTextShape.TextFontHeight = CShort(Me._root.RootRunArgs.DebugTextBaseHeight)
                                        tubeTextShape.TextColor = Drawing.Color.DarkGreen
                                        tubeTextShape.Refresh()
                                    End If
                                End If
                            Next
                            ' BPSShapeAdditional guarantees more than one unit, and Add rejects
                            ' duplicate X values, so xValues holds at least two entries and
                            ' Values(1) exists.
                            Dim text = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, 23) & " " & Me._root.TextManager.GetFormattedText(50324, {Me._tubingSystem.OutdoorUnits.Typical.MasterDivision.BalancePipeSize})
                            Dim point As Belnedex.DrawingObjects.SdoPoint = New Belnedex.DrawingObjects.SdoPoint((xValues.Values(0) + xValues.Values(1)) / 2, y_1stLineEnd + 5)

                            Dim sdoTextShapeDebug As Belnedex.DrawingObjects.SdoTextShape = Me._tubingSystem.SdoPage.Shapes.AddText(point.X, point.Y, text, ReservedLayerKeys.BalancePipeSizeShape)
                            sdoTextShapeDebug.TextFontName = Me._root.RootRunArgs.InformationFontName
                            sdoTextShapeDebug.TextFontHeight = CShort(Me._root.RootRunArgs.NormalTextBaseHeight)
                            sdoTextShapeDebug.PinType = 5 'center
                            sdoTextShapeDebug.Pin = New Belnedex.DrawingObjects.SdoPoint((xValues.Values(0) + xValues.Values(1)) / 2, y_1stLineEnd + 5)
                            sdoTextShapeDebug.Refresh()
                        End If
                    End If

                End If
            End If


        End If

        ' With no division, no tube carries a cleanless kit, so the flag and master are cleared on
        ' every tube.
        If Me._tubingSystem.OutdoorUnitDivision Is Nothing Then
            For Each aTube As Tube In Me._tubingSystem.Tubes
                aTube.CleanlessPipingKitConnected = False
                aTube.CleanlessPipingKitMaster = Nothing
            Next
        Else
            ' Only units with a non-empty kit value are touched. Their first outgoing tube is
            ' reset here, and its master is filled later by the symbol loop.
            For Each unit As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                If unit.Master.CleanlessPipingKit <> "" Then
                    Dim firstTube As Tube = Nothing
                    If unit.OutItems.Count > 0 Then
                        firstTube = unit.OutItems(0)
                        firstTube.CleanlessPipingKitConnected = False
                        firstTube.CleanlessPipingKitMaster = Nothing
                    End If
                    ' The tube is flagged only when IsNaizo returns False for the kit; otherwise
                    ' no kit symbol is drawn on that tube below.
                    If Not FixedDataObjects.FixedDatas.CleanlessPipingKits.IsNaizo(unit.Master.CleanlessPipingKit) Then
                        If unit.OutItems.Count > 0 Then
                            firstTube.CleanlessPipingKitConnected = True
                        End If
                    End If
                End If
            Next
        End If

        'ball valve,RAP and Cleanless PipingKit
        For Each tubeItem As Tube In Me._tubingSystem.Tubes
            ' Counts the symbols to stack on this tube so the whole group can be centred on the
            ' tube's half point.
            Dim accessoriesCount As Integer = 0
            If tubeItem.BallValveConnected Then
                accessoriesCount += 1
            End If
            If tubeItem.RAPValveConnected Then
                accessoriesCount += 1
            End If
            If tubeItem.EEEValveConnected Then
                accessoriesCount += 1
            End If
            If tubeItem.CleanlessPipingKitConnected Then
                accessoriesCount += 1
            End If
            If accessoriesCount > 0 Then
                Dim halfPointDirection As LineDirectionKeys
                Dim halfLength As Double = 0
                ' Returns the midpoint of the tube polyline and fills halfPointDirection with the
                ' direction of the segment it lies on; that direction picks the image variants
                ' below.
                Dim pinPoint As Belnedex.DrawingObjects.SdoPoint = Me._root.MainWindow.SdoWrapper.GetSdoPolylineHalfPoint(tubeItem.Shape, halfPointDirection, halfLength)
                ' Moves the start back by half the stack at 15 per symbol. Example: three
                ' accessories on a vertical segment start at Y + 22.5 (VB / is floating division).
                ' The ball, RAP and EEE valves then each step Y down by 15, and the kit steps 20.
                If halfPointDirection = LineDirectionKeys.Vertical Then
                    pinPoint.Y += 15 * accessoriesCount / 2
                Else
                    pinPoint.X -= 15 * accessoriesCount / 2
                End If

                If tubeItem.CleanlessPipingKitConnected Then
                    Dim inPoint As Belnedex.DrawingObjects.SdoPoint
                    Dim outdoorUnitPoint As Belnedex.DrawingObjects.SdoPoint
                    ' The kit is drawn only when the tube's first incoming item is an outdoor
                    ' unit. Otherwise it still counts toward centring, but nothing is placed and
                    ' pinPoint does not advance.
                    If tubeItem.InItems.Count > 0 Then
                        If TypeOf tubeItem.InItems(0) Is OutdoorUnit Then
                            Dim connectedUnit As OutdoorUnit = tubeItem.InItems(0)
                            ' Finds which end of the polyline touches the unit pin. inPoint is
                            ' that end vertex and outdoorUnitPoint the vertex next to it, so
                            ' together they describe the tube's first segment off the unit.
                            If tubeItem.Shape.Vertexes.Item(0).Identical(connectedUnit.Shape.Pin) Then
                                inPoint = tubeItem.Shape.Vertexes.Item(0)
                                outdoorUnitPoint = tubeItem.Shape.Vertexes.Item(1)
                            Else
                                inPoint = tubeItem.Shape.Vertexes.Item(tubeItem.Shape.Vertexes.Count - 1)
                                outdoorUnitPoint = tubeItem.Shape.Vertexes.Item(tubeItem.Shape.Vertexes.Count - 2)
                            End If
                            ' The kit image goes at the midpoint of that first segment only when
                            ' inPoint.X Mod 200 equals 100; otherwise it stays at (0, 0). Example:
                            ' inPoint (300, 400) and neighbour (300, 600) give (300, 500).
                            Dim inPinPoint As Belnedex.DrawingObjects.SdoPoint = New Belnedex.DrawingObjects.SdoPoint(0, 0)
                            If inPoint.X Mod 200 = 100 Then
                                inPinPoint = New Belnedex.DrawingObjects.SdoPoint((inPoint.X + outdoorUnitPoint.X) / 2, (inPoint.Y + outdoorUnitPoint.Y) / 2)
                            End If
                            Dim lineDirection As LineDirectionKeys
                            ' The direction of the first segment picks the image: vertical
                            ' segments use the vertical image, and horizontal and slant segments
                            ' use the left-facing one.
                            If inPoint.Y = outdoorUnitPoint.Y Then
                                lineDirection = LineDirectionKeys.Horizontal
                            ElseIf inPoint.X = outdoorUnitPoint.X Then
                                lineDirection = LineDirectionKeys.Vertical
                            Else
                                lineDirection = LineDirectionKeys.Slant
                            End If
                            Dim cleanless As Belnedex.DrawingObjects.SdoShape = Me._root.MainWindow.SdoWrapper.SpgAddSdoImageShape(Me._tubingSystem.SdoPage.Shapes, inPinPoint, If(lineDirection = LineDirectionKeys.Vertical, "cleanless_pipingkit", "cleanless_pipingkit_left"), ObjectTypeKeys.洗浄レス配管キット, ReservedLayerKeys.BalancePipeSize)
                            ' The tag's SubItem links the image back to its tube; the valve tags
                            ' below follow the same pattern.
                            Dim cleanlessTagItem As ShapeTagItem = New ShapeTagItem(ObjectTypeKeys.洗浄レス配管キット, Nothing)
                            cleanlessTagItem.SubItem = tubeItem
                            cleanless.Tag = cleanlessTagItem
                            ' The stack position advances by 20 even though the kit image is
                            ' pinned at inPinPoint, not at pinPoint.
                            If halfPointDirection = LineDirectionKeys.Vertical Then
                                pinPoint.Y -= 20
                            Else
                                pinPoint.X += 20
                            End If
                            ' Every kit registered under this unit's key gets the new shape, and
                            ' the tube takes that kit's master, which the earlier reset left as
                            ' Nothing.
                            For Each kit As CleanlessPipingKit In Me._tubingSystem.CleanlessPipingKits
                                If kit.OutdoorUnitKey = connectedUnit.Key Then
                                    kit.Shape = cleanless
                                    tubeItem.CleanlessPipingKitMaster = kit.Master
                                End If
                            Next
                        End If
                    End If
                End If

                ' The ball valve comes first in the stack, in a vertical or horizontal form
                ' matching the half-point segment.
                If tubeItem.BallValveConnected Then
                    Dim ballValve As Belnedex.DrawingObjects.SdoShape = Me._root.MainWindow.SdoWrapper.SpgAddSdoImageShape(Me._tubingSystem.SdoPage.Shapes, pinPoint, If(halfPointDirection = LineDirectionKeys.Vertical, "ballvalve_v", "ballvalve_h"), ObjectTypeKeys.ボールバルブ, ReservedLayerKeys.BalancePipeSize)
                    Dim ballValveTagItem As ShapeTagItem = New ShapeTagItem(ObjectTypeKeys.ボールバルブ, Nothing)
                    ballValveTagItem.SubItem = tubeItem
                    ballValve.Tag = ballValveTagItem
                    If halfPointDirection = LineDirectionKeys.Vertical Then
                        pinPoint.Y -= 15
                    Else
                        pinPoint.X += 15
                    End If
                End If

                ' The RAP valve uses one image for both directions. Its shape is stored on the
                ' tube, and the stored shape is cleared when this tube has other accessories but
                ' no RAP valve.
                If tubeItem.RAPValveConnected Then
                    Dim rapValue As Belnedex.DrawingObjects.SdoShape = Me._root.MainWindow.SdoWrapper.SpgAddSdoImageShape(Me._tubingSystem.SdoPage.Shapes, pinPoint, "rap_valve", ObjectTypeKeys.ガス管弁キット, ReservedLayerKeys.BalancePipeSize)
                    Dim rapValueTagItem As ShapeTagItem = New ShapeTagItem(ObjectTypeKeys.ガス管弁キット, Nothing)
                    rapValueTagItem.SubItem = tubeItem
                    rapValue.Tag = rapValueTagItem
                    If halfPointDirection = LineDirectionKeys.Vertical Then
                        pinPoint.Y -= 15
                    Else
                        pinPoint.X += 15
                    End If
                    tubeItem.RAPValveShape = rapValue
                Else
                    tubeItem.RAPValveShape = Nothing
                End If

                ' The EEE valve is placed after any ball and RAP valves, so it gets the smallest Y
                ' on vertical tubes and the largest X on horizontal ones.
                If tubeItem.EEEValveConnected Then
                    Dim eeeValve As Belnedex.DrawingObjects.SdoShape = Me._root.MainWindow.SdoWrapper.SpgAddSdoImageShape(Me._tubingSystem.SdoPage.Shapes, pinPoint, If(halfPointDirection = LineDirectionKeys.Vertical, "eeevalve_v", "eeevalve_h"), ObjectTypeKeys.EEEバルブ, ReservedLayerKeys.BalancePipeSize)
                    Dim eeeValueTagItem As ShapeTagItem = New ShapeTagItem(ObjectTypeKeys.EEEバルブ, Nothing)
                    eeeValueTagItem.SubItem = tubeItem
                    eeeValve.Tag = eeeValueTagItem
                    If halfPointDirection = LineDirectionKeys.Vertical Then
                        pinPoint.Y -= 15
                    Else
                        pinPoint.X += 15
                    End If
                End If
            End If
        Next
    End Sub

End Class
