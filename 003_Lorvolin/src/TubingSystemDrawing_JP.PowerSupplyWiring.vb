' Redraws the power-supply wiring decorations of the Japanese tubing drawing on the FixingValves
' layer, rebuilding them from the current wires, switches and units each time it runs. It first
' deletes the wires that meet a SafetyShutoffValveKit shape from a previous pass and clears the
' layer. It then routes a new wire for each qualifying indoor unit through CreateSSV and refreshes
' the wiring connection. Last, it draws slash marks on wires, images and letters beside power
' switches, a letter on one outdoor-to-indoor wire, and pull boxes where wire ends meet. Each
' refresh of connections and polylines runs with the input mode set to 電源配線, and the previous mode
' is put back afterwards.
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FabricationShapes
Imports Belnedex.DrawingObjects
Imports PpgGlobalModule
Imports TALLALOR.Utility
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Media

Partial Public Class TubingSystemDrawing_JP
    Inherits TubingSystemDrawing
    Public Overrides Sub RefreshPowerSupplyWiringDecoration()


        ' Only the starting size passed to AddImage; each image added below then gets its own
        ' width and height.
        Dim scale As New SdoSize(20, 20)


        Dim powerShape As SdoImageShape = Nothing
        Dim hokanPoint As New SdoPoint
        Dim direction As LineDirectionKeys

        ' With no page there is nothing to clear or draw, so the method returns before touching
        ' any collection.
        If _tubingSystem.SdoPage Is Nothing Then
            Exit Sub
        End If

        '電源配線の配線形式の内容に応じて表示の操作を行う
        Dim powerSupplyWiringType As PowerSupplyWiringTypeKeys
        powerSupplyWiringType = _tubingSystem.PowerSupplyWiringType

        ' Wires are only collected during the scan and removed afterwards, so neither collection
        ' changes while it is being enumerated.
        Dim removeWireArray As New List(Of PowerWire)

        'PowerWireの装飾図形（続き）を元に戻しておく。
        For Each shape As SdoShape In _tubingSystem.SdoPage.Shapes
            ' A wire is collected when its first or last vertex is Identical to the pin of such a
            ' shape, so the scan relies on the FixingValves shapes still being present.
            If shape.LayerKey = ReservedLayerKeys.FixingValves Then
                If TypeOf shape.Tag Is SafetyShutoffValveKit Then
                    For Each pw As Lorvolin.DocumentObjects.PowerWire In _tubingSystem.PowerWires
                        If pw.Shape.Vertexes.Count > 0 Then
                            If pw.Shape.Vertexes.Item(0).Identical(shape.Pin) OrElse pw.Shape.Vertexes.Item(pw.Shape.Vertexes.Count - 1).Identical(shape.Pin) Then
                                removeWireArray.Add(pw)
                            End If
                        End If
                    Next
                End If
            End If
        Next

        For Each pw In removeWireArray
            ' Each collected wire is removed from both the page and the wire list, so the two stay
            ' in step.
            _tubingSystem.SdoPage.Shapes.Remove(pw.Shape, True)
            _tubingSystem.PowerWires.Remove(pw)
        Next


        ' The mode switch, polyline collection and connection refresh run only when wires were
        ' removed, so that the remaining wires are reconnected without them.
        If removeWireArray.Count > 0 Then
            Dim inputMode As InputModeTypes = _root.MainWindow.SdoWrapper.InputMode
            _root.MainWindow.SdoWrapper.InputMode = InputModeTypes.電源配線

            If _root.MainWindow.SdoWrapper.ActivePage IsNot Nothing Then
                _root.MainWindow.SdoWrapper.CollectPolylineShapes(_tubingSystem.SdoPage.Shapes, ReservedLayerKeys.PowerSupplyWires, Nothing, True)
            End If

            Dim powerPointArray As New List(Of Integer)
            _tubingSystem.Connection.RefreshPowerSupplyWiringConnection()
            _root.MainWindow.SdoWrapper.InputMode = inputMode

        End If

        ' Clearing the layer must come after the scan above, which reads the pins of these shapes;
        ' everything added below goes onto this freshly emptied layer.
        _root.MainWindow.SdoWrapper.RemoveShapesByLayerKey(_tubingSystem.SdoPage, ReservedLayerKeys.FixingValves)

        Dim flag As Boolean = False



        ' The query is deferred, so it is evaluated by the loop below, after the removals. It
        ' picks units that have a TargetSSV and exactly one incoming item, which is a PowerWire.
        Dim validPulls = From item As IndoorUnit In _tubingSystem.IndoorUnits
                         Where item.TargetSSV IsNot Nothing _
                         AndAlso item.PWInItems.Count = 1 _
                         AndAlso TypeOf item.PWInItems(0) Is PowerWire


        For Each targetUnit As IndoorUnit In validPulls
            Dim pw As PowerWire = DirectCast(targetUnit.PWInItems(0), PowerWire)
            ' A unit is skipped unless the segment leaving its pin is vertical and the pin's Y is
            ' not less than the next vertex's Y. For example, pin (100,300) with next vertex
            ' (100,200) passes, while next vertex (100,400) or (150,300) is skipped.
            If pw.Shape.Vertexes.Count > 1 Then
                If pw.Shape.Vertexes.Item(0).Identical(targetUnit.Shape.Pin) Then
                    If pw.Shape.Vertexes.Item(0).X <> pw.Shape.Vertexes.Item(1).X OrElse pw.Shape.Vertexes.Item(0).Y < pw.Shape.Vertexes.Item(1).Y Then
                        Continue For
                    End If
                ElseIf pw.Shape.Vertexes.Item(pw.Shape.Vertexes.Count - 1).X <> pw.Shape.Vertexes.Item(pw.Shape.Vertexes.Count - 2).X OrElse pw.Shape.Vertexes.Item(pw.Shape.Vertexes.Count - 1).Y < pw.Shape.Vertexes.Item(pw.Shape.Vertexes.Count - 2).Y Then
                    Continue For
                End If
            End If

            If pw.PWInItems.Count = 1 AndAlso TypeOf pw.PWInItems(0) Is PowerWire Then
                Dim inItem As PowerWire = DirectCast(pw.PWInItems(0), PowerWire)
                Dim dropPoint As New SdoPoint
                ' The drop point is the end of the feeding wire that meets the far end of pw, the
                ' end away from the unit pin. If that far end does not match the feeding wire's
                ' first vertex, its last vertex is taken.
                If pw.Shape.Vertexes.Item(0).Identical(targetUnit.Shape.Pin) Then
                    If pw.Shape.Vertexes.Item(pw.Shape.Vertexes.Count - 1).Identical(inItem.Shape.Vertexes.Item(0)) Then
                        dropPoint = inItem.Shape.Vertexes.Item(0)
                    Else
                        dropPoint = inItem.Shape.Vertexes.Item(inItem.Shape.Vertexes.Count - 1)
                    End If
                Else
                    If pw.Shape.Vertexes.Item(0).Identical(inItem.Shape.Vertexes.Item(0)) Then
                        dropPoint = inItem.Shape.Vertexes.Item(0)
                    Else
                        dropPoint = inItem.Shape.Vertexes.Item(inItem.Shape.Vertexes.Count - 1)
                    End If
                End If

                Dim isLeft As Boolean = False
                ' The segment of the feeding wire next to the drop point decides the side. If it
                ' is vertical the unit is skipped; if the wire runs on toward larger X, isLeft is
                ' True.
                If inItem.Shape.Vertexes.Item(0).Identical(dropPoint) Then
                    If inItem.Shape.Vertexes.Item(1).X = dropPoint.X Then
                        Continue For
                    ElseIf dropPoint.X < inItem.Shape.Vertexes.Item(1).X Then
                        isLeft = True
                    End If
                Else
                    If inItem.Shape.Vertexes.Item(inItem.Shape.Vertexes.Count - 2).X = dropPoint.X Then
                        Continue For
                    ElseIf dropPoint.X < inItem.Shape.Vertexes.Item(inItem.Shape.Vertexes.Count - 2).X Then
                        isLeft = True
                    End If
                End If

                Dim wirePoints As New List(Of SdoPoint)
                Dim outPDEnd As PowerWire = Nothing
                ' Looks for the first outgoing wire of the feeding wire whose segment is
                ' horizontal, at its first vertex when that vertex is the drop point and at its
                ' last segment otherwise.
                For Each outItem As Object In inItem.PWOutItems
                    If TypeOf outItem Is PowerWire Then
                        Dim pwEnd As PowerWire = DirectCast(outItem, PowerWire)
                        If dropPoint.Identical(pwEnd.Shape.Vertexes.Item(0)) Then
                            If pwEnd.Shape.Vertexes.Item(0).Y = pwEnd.Shape.Vertexes.Item(1).Y Then
                                outPDEnd = pwEnd
                                Exit For
                            End If
                        ElseIf pwEnd.Shape.Vertexes.Item(pwEnd.Shape.Vertexes.Count - 1).Y = pwEnd.Shape.Vertexes.Item(pwEnd.Shape.Vertexes.Count - 2).Y Then
                            outPDEnd = pwEnd
                            Exit For
                        End If
                    End If
                Next

                ' Every route ends 60 to the right of a reference X and 40 past the unit pin's Y.
                ' For example, drop point (100,200), another out wire and pin (100,300) give
                ' (160,200) and (160,340). If no horizontal out wire was found, the list stays
                ' empty.
                If isLeft Then
                    If outPDEnd IsNot Nothing Then
                        If outPDEnd.Key <> pw.Key Then
                            wirePoints.Add(New SdoPoint(dropPoint.X + 60, dropPoint.Y))
                            wirePoints.Add(New SdoPoint(dropPoint.X + 60, targetUnit.Shape.Pin.Y + 40))
                        Else
                            ' When outPDEnd is pw itself, the route starts from the pin's X when
                            ' the pin lies past the drop point in Y. Otherwise it starts from pw's
                            ' second vertex counted from the pin end (index 1, or Count-2 when the
                            ' pin is the last vertex).
                            If targetUnit.Shape.Pin.Y > dropPoint.Y Then
                                wirePoints.Add(New SdoPoint(targetUnit.Shape.Pin.X + 60, dropPoint.Y))
                                wirePoints.Add(New SdoPoint(targetUnit.Shape.Pin.X + 60, targetUnit.Shape.Pin.Y + 40))
                            Else
                                Dim hs As Integer = 1
                                If pw.Shape.Vertexes.Item(pw.Shape.Vertexes.Count - 1).Identical(targetUnit.Shape.Pin) Then
                                    hs = pw.Shape.Vertexes.Count - 2
                                End If
                                wirePoints.Add(New SdoPoint(pw.Shape.Vertexes.Item(hs).X, pw.Shape.Vertexes.Item(hs).Y))
                                wirePoints.Add(New SdoPoint(dropPoint.X + 60, pw.Shape.Vertexes.Item(hs).Y))
                                wirePoints.Add(New SdoPoint(dropPoint.X + 60, targetUnit.Shape.Pin.Y + 40))
                            End If
                        End If
                    End If
                Else
                    If outPDEnd IsNot Nothing Then
                        If outPDEnd.Key <> pw.Key Then
                            wirePoints.Add(New SdoPoint(dropPoint.X + 60, dropPoint.Y))
                            wirePoints.Add(New SdoPoint(dropPoint.X + 60, targetUnit.Shape.Pin.Y + 40))
                        Else
                            If targetUnit.Shape.Pin.Y > dropPoint.Y Then
                                wirePoints.Add(New SdoPoint(targetUnit.Shape.Pin.X, dropPoint.Y))
                                wirePoints.Add(New SdoPoint(targetUnit.Shape.Pin.X + 60, dropPoint.Y))
                                wirePoints.Add(New SdoPoint(targetUnit.Shape.Pin.X + 60, targetUnit.Shape.Pin.Y + 40))
                            Else
                                Dim hs As Integer = 1
                                If pw.Shape.Vertexes.Item(pw.Shape.Vertexes.Count - 1).Identical(targetUnit.Shape.Pin) Then
                                    hs = pw.Shape.Vertexes.Count - 2
                                End If
                                wirePoints.Add(New SdoPoint(targetUnit.Shape.Pin.X + 60, pw.Shape.Vertexes.Item(hs).Y))
                                wirePoints.Add(New SdoPoint(targetUnit.Shape.Pin.X + 60, targetUnit.Shape.Pin.Y + 40))
                            End If
                        End If
                    End If
                End If

                If wirePoints IsNot Nothing Then
                    ' CreateSSV receives the unit, its wire and the computed points; flag records
                    ' that at least one such wire was added, so connections are refreshed below.
                    CreateSSV(targetUnit, pw, wirePoints)
                    flag = True
                End If
            ElseIf pw.PWInItems.Count = 1 AndAlso TypeOf pw.PWInItems(0) Is PowerSwitch Then
                ' A wire fed by a switch qualifies only with exactly three vertices and its middle
                ' vertex directly above or below the pin. The route runs from that middle vertex
                ' 60 to the right, then to 40 past the pin's Y.
                If pw.Shape.Vertexes.Count = 3 Then
                    If pw.Shape.Vertexes.Item(1).X = targetUnit.Shape.Pin.X Then
                        Dim wirePoints As New List(Of SdoPoint)
                        wirePoints.Add(pw.Shape.Vertexes.Item(1))
                        wirePoints.Add(New SdoPoint(targetUnit.Shape.Pin.X + 60, pw.Shape.Vertexes.Item(1).Y))
                        wirePoints.Add(New SdoPoint(targetUnit.Shape.Pin.X + 60, targetUnit.Shape.Pin.Y + 40))

                        CreateSSV(targetUnit, pw, wirePoints)
                        flag = True
                    End If
                End If

            End If
        Next


        ' Added wires are gathered and reconnected under the 電源配線 input mode, and every wire shape
        ' is set up again for its type before the previous mode is restored.
        If flag Then
            Dim inputMode As InputModeTypes = _root.MainWindow.SdoWrapper.InputMode
            _root.MainWindow.SdoWrapper.InputMode = InputModeTypes.電源配線

            If _root.MainWindow.SdoWrapper.ActivePage IsNot Nothing Then
                _root.MainWindow.SdoWrapper.CollectPolylineShapes(_tubingSystem.SdoPage.Shapes, ReservedLayerKeys.PowerSupplyWires, Nothing, True)
            End If

            Dim powerPointArray As New List(Of Integer)
            _tubingSystem.Connection.RefreshPowerSupplyWiringConnection()
            For Each pw As Lorvolin.DocumentObjects.PowerWire In _tubingSystem.PowerWires
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pw.Shape, InputModeTypes.電源配線, pw.Type)
            Next
            _root.MainWindow.SdoWrapper.InputMode = inputMode
        End If



        For Each pw As PowerWire In _tubingSystem.PowerWires
            If pw.Shape IsNot Nothing Then
                ' The direction variable is read back after GetSdoPolylineHalfPoint, which sets it
                ' along with the returned point. Horizontal wires whose first outgoing item is an
                ' OutdoorUnit have the mark moved 20 up in Y.
                hokanPoint = _root.MainWindow.SdoWrapper.GetSdoPolylineHalfPoint(pw.Shape, direction, 0)
                If direction = LineDirectionKeys.Horizontal Then
                    If pw.PWOutItems.Count > 0 AndAlso TypeOf pw.PWOutItems(0) Is OutdoorUnit Then
                        hokanPoint.Y -= 20
                    End If
                End If

                ' Slanted wires get no marks. A 単相 wire gets 2 slashes and any other type gets 3,
                ' with the vertical flag following the wire's direction.
                If direction <> LineDirectionKeys.Slant Then
                    AddSlush(hokanPoint, If(pw.Type = PowerWireTypeKeys.単相, 2, 3), ReservedLayerKeys.FixingValves, If(pw.Type = PowerWireTypeKeys.単相, PpgGlobalModule.SpgDrawingConfig.PowerSupplyWire_Single, PpgGlobalModule.SpgDrawingConfig.PowerSupplyWire_Multiple), direction = LineDirectionKeys.Vertical)
                End If
            End If
        Next


        For Each ps As PowerSwitch In _tubingSystem.PowerSwitches
            If ps.Shape IsNot Nothing Then
                If ps.PWOutItems.Count > 0 AndAlso TypeOf ps.PWOutItems(0) Is PowerWire Then
                    Dim pw As PowerWire = DirectCast(ps.PWOutItems(0), PowerWire)

                    Dim outPointStart As New SdoPoint
                    Dim outPointEnd As New SdoPoint
                    Dim flg As Boolean = False
                    ' Only a wire that starts or ends exactly at the switch pin is handled, and
                    ' its segment next to the pin must be horizontal with nonzero length.
                    If ps.Shape.Pin.Identical(pw.Shape.Vertexes.Item(0)) Then
                        outPointStart = pw.Shape.Vertexes.Item(0)
                        outPointEnd = pw.Shape.Vertexes.Item(1)
                        flg = True
                    ElseIf ps.Shape.Pin.Identical(pw.Shape.Vertexes.Item(pw.Shape.Vertexes.Count - 1)) Then
                        outPointStart = pw.Shape.Vertexes.Item(pw.Shape.Vertexes.Count - 1)
                        outPointEnd = pw.Shape.Vertexes.Item(pw.Shape.Vertexes.Count - 2)
                        flg = True
                    End If

                    If flg AndAlso outPointStart.Y = outPointEnd.Y And outPointStart.X <> outPointEnd.X Then
                        ' isLeft means the wire leaves toward larger X, so the image goes on the
                        ' other side. For example, pin (500,100) with next vertex (700,100) puts
                        ' the image pin at (470,100) and the letter at (445,100).
                        Dim isLeft As Boolean = outPointStart.X < outPointEnd.X
                        powerShape = _tubingSystem.SdoPage.Shapes.AddImage(hokanPoint, scale, _root.ImageManager.GetImage("elb"), ReservedLayerKeys.FixingValves)
                        powerShape.PinType = SdoShapePinTypes.CenterMiddle
                        If isLeft Then
                            ' The offset of 30 is 10 plus half the 40-unit image width set just
                            ' below.
                            powerShape.Pin = New SdoPoint(ps.Shape.Pin.X - 10 - 20, ps.Shape.Pin.Y)
                        Else
                            powerShape.Pin = New SdoPoint(ps.Shape.Pin.X + 10 + 20, ps.Shape.Pin.Y)
                        End If
                        powerShape.Width = 40
                        powerShape.Height = 20
                        powerShape.Refresh()

                        ' The switch letter counts from "a" by IndexOf, so an IndexOf of 2 gives
                        ' "c".
                        Dim ps2 As Char = Chr(Asc("a") + ps.IndexOf)
                        Dim psStr As String = ps2.ToString
                        hokanPoint = New SdoPoint(powerShape.Pin.X + If(isLeft, -25, 25), powerShape.Pin.Y)
                        Dim r As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(hokanPoint.X, hokanPoint.Y, psStr, ReservedLayerKeys.FixingValves)
                        r.PinType = SdoShapePinTypes.CenterMiddle
                        r.TextFontName = _root.RootRunArgs.InformationFontName
                        r.TextFontHeight = CShort(_root.RootRunArgs.InfomationTextBaseHeight)
                        r.Refresh()

                        psStr = ps.SwitchText
                        If psStr.Length > 0 Then
                            Dim gShape As SdoShape = ps.Shape
                            ' SwitchText is anchored at the top corner of the switch shape on the
                            ' side away from the wire, and it grows outward through the mirrored
                            ' pin type.
                            hokanPoint = New SdoPoint(gShape.Pin.X + If(isLeft, -gShape.Width / 2, gShape.Width / 2), gShape.Pin.Y - gShape.Height / 2)
                            Dim rr As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(hokanPoint.X, hokanPoint.Y, psStr, ReservedLayerKeys.FixingValves)
                            rr.PinType = If(isLeft, SdoShapePinTypes.RightMiddle, SdoShapePinTypes.LeftMiddle)
                            rr.TextFontName = _root.RootRunArgs.InformationFontName
                            rr.TextFontHeight = 11
                            rr.Refresh()
                        End If

                        psStr = ps.ELBText
                        If psStr.Length > 0 Then
                            ' ELBText sits 5 inside the image's edge nearer the switch, at the
                            ' image's top. In the example above that is X 485, and the text grows
                            ' toward the switch.
                            hokanPoint = New SdoPoint(powerShape.Pin.X + If(isLeft, CType(powerShape.Width / 2 - 5, Double), CType(-powerShape.Width / 2 + 5, Double)), powerShape.Pin.Y - powerShape.Height / 2)
                            Dim rr As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(hokanPoint.X, hokanPoint.Y, psStr, ReservedLayerKeys.FixingValves)
                            rr.PinType = If(isLeft, SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.RightMiddle)
                            rr.TextFontName = _root.RootRunArgs.InformationFontName
                            rr.TextFontHeight = 11
                            rr.Refresh()
                        End If
                    End If
                End If
            End If
        Next

        Select Case _tubingSystem.PowerSupplyWiringType
            Case PowerSupplyWiringTypeKeys.COMA_COMB, PowerSupplyWiringTypeKeys.COMA_COMB1
                For Each pw As PowerWire In _tubingSystem.PowerWires
                    ' Only the first wire going from exactly one OutdoorUnit to exactly one
                    ' IndoorUnit is labelled, because Exit For stops the search.
                    If (pw.PWInItems.Count = 1 AndAlso TypeOf pw.PWInItems(0) Is OutdoorUnit) And (pw.PWOutItems.Count = 1 AndAlso TypeOf pw.PWOutItems(0) Is IndoorUnit) Then
                        ' The letter is offset from "a" by the number of power switches, so with
                        ' two switches it is "c".
                        Dim ps2 As Char = Chr(Asc("a") + _tubingSystem.PowerSwitches.Count)
                        Dim psStr As String = ps2.ToString
                        Dim direct As LineDirectionKeys
                        hokanPoint = _root.MainWindow.SdoWrapper.GetSdoPolylineHalfPoint(pw.Shape, direct, 0)
                        ' The label is moved 10 along the wire from its half point, and the pin
                        ' type puts it above horizontal wires and below vertical ones.
                        If direct = LineDirectionKeys.Horizontal Then
                            hokanPoint = New SdoPoint(hokanPoint.X + 10, hokanPoint.Y)
                        Else
                            hokanPoint = New SdoPoint(hokanPoint.X, hokanPoint.Y + 10)
                        End If
                        Dim r As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(hokanPoint.X, hokanPoint.Y, psStr, ReservedLayerKeys.FixingValves)
                        r.PinType = If(direct = LineDirectionKeys.Horizontal, SdoShapePinTypes.CenterBottom, SdoShapePinTypes.CenterTop)
                        r.TextFontName = _root.RootRunArgs.InformationFontName
                        r.TextFontHeight = CShort(_root.RootRunArgs.InfomationTextBaseHeight)
                        r.Refresh()
                        Exit For
                    End If
                Next
        End Select

        'Pullボックスの記入
        Dim sdoPointAndCountArray As New SdoPointAndCountArray
        For Each pw As PowerWire In _tubingSystem.PowerWires
            Dim isMultiOutdoor As Boolean = False
            ' For building-multi divisions, wires connected to any outdoor unit are left out of
            ' the pull box count.
            If IsBuildingMulti(_tubingSystem.OutdoorUnitDivision) Then
                Dim outdoors As New List(Of OutdoorUnit)
                _tubingSystem.Connection.GetPoweryWireConnectedOutdoorUnits(pw, outdoors)
                If outdoors.Count > 0 Then
                    isMultiOutdoor = True
                End If
            End If

            If pw.Shape IsNot Nothing AndAlso Not isMultiOutdoor Then
                ' Both end vertices of every counted wire go into the array.
                Call sdoPointAndCountArray.Add(pw.Shape.Vertexes.Item(0), Nothing)
                Call sdoPointAndCountArray.Add(pw.Shape.Vertexes.Item(pw.Shape.Vertexes.Count - 1), Nothing)
            End If
        Next

        For i As Integer = 0 To sdoPointAndCountArray.Count - 1
            Dim tmp As SdoPointAndCount = sdoPointAndCountArray.Item(i)
            ' An entry whose Count reaches 3 gets a 10 by 10 pull box image centred on that point.
            If tmp.Count >= 3 Then
                powerShape = _tubingSystem.SdoPage.Shapes.AddImage(hokanPoint, scale, _root.ImageManager.GetImage("pullbox"), ReservedLayerKeys.FixingValves)
                powerShape.Height = 10
                powerShape.Width = 10
                powerShape.PinType = SdoShapePinTypes.CenterMiddle
                powerShape.Pin = New SdoPoint(tmp.Point.X, tmp.Point.Y)
                powerShape.Refresh()
            End If
        Next

    End Sub


End Class
