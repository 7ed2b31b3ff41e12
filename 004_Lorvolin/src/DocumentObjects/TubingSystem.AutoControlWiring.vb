' Rebuilds the control wiring of one tubing system on its drawing page. AutoControlWiring clears
' the existing control wiring and gathers the shapes of outdoor units, ice thermal storage units
' and indoor units into three lists. It then visits each controller-type device owned by this
' system and gives it a new wire that starts at its pin; when the outdoor division is single and
' of PAC type and the device shares the outdoor unit's block row, the wire runs on to the typical
' outdoor unit, otherwise the device's shape joins the indoor list. AutoControlWiringCreate then
' measures each list's bounds and corner shapes, classifies how the groups lie relative to each
' other and passes that geometry to the per-segment routines. Finally the wiring layer is
' collected and refreshed, line styles may switch to dash-dot, and decorations are refreshed last.
Imports System.Runtime.Serialization.Formatters.Binary

Imports Belnedex.BaseCollections
Imports Belnedex.DrawingObjects


Namespace DocumentObjects

    Partial Public Class TubingSystem
        Inherits DocumentDataCountKeyObjectItemBase(Of TubingSystems, TubingSystem)



        Public Overridable Sub AutoControlWiring()

            ' Runs before any wire is added, so nothing this method creates can be removed by the
            ' clear.
            Drawing.ClearControlWiringObjects()
            Dim controlWire As ControlWire
            Dim w As SdoPolylineShape
            Dim p1 As SdoPoint
            ' 　　OUユニット
            Dim ouRectList As New List(Of SdoShape)
            ' 　　Itsu-Linkユニット(O2)
            Dim o2RectList As New List(Of SdoShape)

            ' 　　ＩＵユニット
            Dim iuRectList As New List(Of SdoShape)

            ' These three lists are the only inputs AutoControlWiringCreate gets; the indoor list
            ' is also extended below with controller shapes, so it must stay open until every
            ' device loop has run.
            For Each ou As OutdoorUnit In _outdoorUnits
                ouRectList.Add(ou.Shape)
            Next
            For Each o2 As IceThermalStorageUnit In _iceThermalStorageUnits
                o2RectList.Add(o2.Shape)
            Next
            For Each iu As IndoorUnit In _indoorUnits
                iuRectList.Add(iu.Shape)
            Next

            Dim ouRect As PpgGlobalModule.SdoRectangle
            ' Block rectangle around the typical outdoor unit's pin, used by each device loop to
            ' test whether a device lies in the same row (equal Top and Bottom) as the outdoor
            ' unit.
            ouRect = GetBlockRect(OutdoorUnits.Typical.Shape.Pin)
            Dim ue As Boolean = False
            ' ue is True only for a non-multi PAC division; when it is False, no device can take
            ' the direct route and every device shape goes to the indoor group.
            If OutdoorUnitDivision.IsMulti = False AndAlso OutdoorUnitDivision.Type = EnergyTypes.PAC Then
                ue = True
            End If

            For Each ic As IntelligentController In _ownerCollection.Document.IntelligentControllers
                ' Identity comparison, so only devices owned by this exact instance are wired;
                ' devices of other tubing systems in the document are skipped.
                If ic.TubingSystem Is Me Then
                    Dim icRect As PpgGlobalModule.SdoRectangle
                    icRect = GetBlockRect(ic.Shape.Pin)

                    ' Each device gets its own ControlWire record; the polyline's Tag points back
                    ' to the record and the record's Shape points to the polyline, so either can
                    ' be reached from the other.
                    controlWire = _controlWires.Add()

                    ' Created on the ControlWiring reserved layer, which is the layer collected
                    ' after wiring and the one whose line style may later change.
                    w = _sdoPage.Shapes.AddRightAnglePolylineShape(ReservedLayerKeys.ControlWiring)
                    w.Tag = controlWire
                    controlWire.Shape = w

                    ' Sets up the polyline in the 操作配線 input mode with 0 as the last argument
                    ' before any vertex is added.
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(w, PpgGlobalModule.InputModeTypes.操作配線, 0)
                    w.Vertexes.Add(ic.Shape.Pin)

                    ' The second vertex keeps the pin's X and offsets Y by 100 - 20 = 80; for a
                    ' pin at (500, 300) it is (500, 380). This two-vertex stub is created
                    ' whichever branch follows.
                    p1 = New SdoPoint(ic.Shape.Pin.X, ic.Shape.Pin.Y + 100 - 20)
                    w.Vertexes.Add(p1)
                    ' The direct route needs ue and an exact match of both Top and Bottom with the
                    ' outdoor block; any difference, however small, sends the device to the indoor
                    ' group.
                    If ue AndAlso ouRect.Top = icRect.Top AndAlso ouRect.Bottom = icRect.Bottom Then
                        ' Third vertex sits 30 units to the device's side of the outdoor block's
                        ' horizontal centre: with Left 0, Right 200 and a pin X of 400, the centre
                        ' is 100 and X becomes 130; a pin X of 50 gives 70.
                        p1.X = (ouRect.Left + ouRect.Right) / 2
                        If ic.Shape.Pin.X > p1.X Then
                            p1.X += 30
                        Else
                            p1.X -= 30
                        End If
                        w.Vertexes.Add(p1)
                        ' Final vertex lands on the typical outdoor unit's pin X at the outdoor
                        ' block's vertical centre, closing the wire at the outdoor unit.
                        p1.X = OutdoorUnits.Typical.Shape.Pin.X
                        p1.Y = (ouRect.Top + ouRect.Bottom) / 2
                        w.Vertexes.Add(p1)
                        ' Refresh is called only for wires that take the direct route.
                        w.Refresh()
                    Else
                        ' In this case the wire keeps only its two-vertex stub, and the controller
                        ' is grouped with the indoor units, so AutoControlWiringCreate routes it.
                        iuRectList.Add(ic.Shape)
                    End If

                End If
            Next
            ' Multi controllers follow the same steps as intelligent controllers: a new wire and
            ' stub, then either the direct route or a place in the indoor group.
            For Each mtCont As MultiController In _ownerCollection.Document.MultiControllers
                If mtCont.TubingSystem Is Me Then
                    Dim mtContRect As PpgGlobalModule.SdoRectangle
                    mtContRect = GetBlockRect(mtCont.Shape.Pin)
                    controlWire = _controlWires.Add()

                    w = _sdoPage.Shapes.AddRightAnglePolylineShape(ReservedLayerKeys.ControlWiring)
                    w.Tag = controlWire
                    controlWire.Shape = w

                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(w, PpgGlobalModule.InputModeTypes.操作配線, 0)
                    w.Vertexes.Add(mtCont.Shape.Pin)

                    p1 = New SdoPoint(mtCont.Shape.Pin.X, mtCont.Shape.Pin.Y + 100 - 20)
                    w.Vertexes.Add(p1)
                    If ue AndAlso ouRect.Top = mtContRect.Top AndAlso ouRect.Bottom = mtContRect.Bottom Then
                        p1.X = (ouRect.Left + ouRect.Right) / 2
                        If mtCont.Shape.Pin.X > p1.X Then
                            p1.X += 30
                        Else
                            p1.X -= 30
                        End If
                        w.Vertexes.Add(p1)
                        p1.X = OutdoorUnits.Typical.Shape.Pin.X
                        p1.Y = (ouRect.Top + ouRect.Bottom) / 2
                        w.Vertexes.Add(p1)
                        w.Refresh()
                    Else
                        iuRectList.Add(mtCont.Shape)
                    End If
                End If
            Next
            ' System controllers are handled with the same stub, row test and direct-or-indoor
            ' choice.
            For Each sysCont As SystemController In _ownerCollection.Document.SystemControllers
                If sysCont.TubingSystem Is Me Then
                    Dim sysContRect As PpgGlobalModule.SdoRectangle
                    sysContRect = GetBlockRect(sysCont.Shape.Pin)
                    controlWire = _controlWires.Add()

                    w = _sdoPage.Shapes.AddRightAnglePolylineShape(ReservedLayerKeys.ControlWiring)
                    w.Tag = controlWire
                    controlWire.Shape = w

                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(w, PpgGlobalModule.InputModeTypes.操作配線, 0)
                    w.Vertexes.Add(sysCont.Shape.Pin)

                    p1 = New SdoPoint(sysCont.Shape.Pin.X, sysCont.Shape.Pin.Y + 100 - 20)
                    w.Vertexes.Add(p1)
                    If ue AndAlso ouRect.Top = sysContRect.Top AndAlso ouRect.Bottom = sysContRect.Bottom Then
                        p1.X = (ouRect.Left + ouRect.Right) / 2
                        If sysCont.Shape.Pin.X > p1.X Then
                            p1.X += 30
                        Else
                            p1.X -= 30
                        End If
                        w.Vertexes.Add(p1)
                        p1.X = OutdoorUnits.Typical.Shape.Pin.X
                        p1.Y = (ouRect.Top + ouRect.Bottom) / 2
                        w.Vertexes.Add(p1)
                        w.Refresh()
                    Else
                        iuRectList.Add(sysCont.Shape)

                    End If

                End If
            Next
            ' Schedule timers are handled with the same stub, row test and direct-or-indoor
            ' choice.
            For Each sTimer As ScheduleTimer In _ownerCollection.Document.ScheduleTimers
                If sTimer.TubingSystem Is Me Then
                    Dim sTimerRect As PpgGlobalModule.SdoRectangle
                    sTimerRect = GetBlockRect(sTimer.Shape.Pin)
                    controlWire = _controlWires.Add()

                    w = _sdoPage.Shapes.AddRightAnglePolylineShape(ReservedLayerKeys.ControlWiring)
                    w.Tag = controlWire
                    controlWire.Shape = w

                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(w, PpgGlobalModule.InputModeTypes.操作配線, 0)

                    w.Vertexes.Add(sTimer.Shape.Pin)
                    p1 = New SdoPoint(sTimer.Shape.Pin.X, sTimer.Shape.Pin.Y + 100 - 20)
                    w.Vertexes.Add(p1)

                    If ue AndAlso ouRect.Top = sTimerRect.Top AndAlso ouRect.Bottom = sTimerRect.Bottom Then

                        p1.X = (ouRect.Left + ouRect.Right) / 2
                        If sTimer.Shape.Pin.X > p1.X Then
                            p1.X += 30
                        Else
                            p1.X -= 30
                        End If
                        w.Vertexes.Add(p1)
                        p1.X = OutdoorUnits.Typical.Shape.Pin.X
                        p1.Y = (ouRect.Top + ouRect.Bottom) / 2
                        w.Vertexes.Add(p1)
                        w.Refresh()
                    Else
                        iuRectList.Add(sTimer.Shape)
                    End If
                End If
            Next
            ' ゲートウェイ
            For Each gWay As GateWay In _ownerCollection.Document.GateWays
                ' Gateways are handled with the same stub, row test and direct-or-indoor choice.
                If gWay.TubingSystem Is Me Then
                    Dim gWayRect As PpgGlobalModule.SdoRectangle
                    gWayRect = GetBlockRect(gWay.Shape.Pin)

                    controlWire = _controlWires.Add()

                    w = _sdoPage.Shapes.AddRightAnglePolylineShape(ReservedLayerKeys.ControlWiring)
                    w.Tag = controlWire
                    controlWire.Shape = w

                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(w, PpgGlobalModule.InputModeTypes.操作配線, 0)

                    w.Vertexes.Add(gWay.Shape.Pin)
                    p1 = New SdoPoint(gWay.Shape.Pin.X, gWay.Shape.Pin.Y + 100 - 20)
                    w.Vertexes.Add(p1)
                    If ue AndAlso ouRect.Top = gWayRect.Top AndAlso ouRect.Bottom = gWayRect.Bottom Then
                        p1.X = (ouRect.Left + ouRect.Right) / 2
                        If gWay.Shape.Pin.X > p1.X Then
                            p1.X += 30
                        Else
                            p1.X -= 30
                        End If
                        w.Vertexes.Add(p1)
                        p1.X = OutdoorUnits.Typical.Shape.Pin.X
                        p1.Y = (ouRect.Top + ouRect.Bottom) / 2
                        w.Vertexes.Add(p1)
                        w.Refresh()

                    Else
                        iuRectList.Add(gWay.Shape)

                    End If
                End If
            Next
            ' Communication adapters are handled with the same stub, row test and direct-or-indoor
            ' choice.
            For Each comAda As ComunicationAdapter In _ownerCollection.Document.ComunicationAdapters
                If comAda.TubingSystem Is Me Then
                    Dim comAdaRect As PpgGlobalModule.SdoRectangle
                    comAdaRect = GetBlockRect(comAda.Shape.Pin)
                    controlWire = _controlWires.Add()

                    w = _sdoPage.Shapes.AddRightAnglePolylineShape(ReservedLayerKeys.ControlWiring)
                    w.Tag = controlWire
                    controlWire.Shape = w

                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(w, PpgGlobalModule.InputModeTypes.操作配線, 0)

                    w.Vertexes.Add(comAda.Shape.Pin)
                    p1 = New SdoPoint(comAda.Shape.Pin.X, comAda.Shape.Pin.Y + 100 - 20)
                    w.Vertexes.Add(p1)

                    If ue AndAlso ouRect.Top = comAdaRect.Top AndAlso ouRect.Bottom = comAdaRect.Bottom Then
                        p1.X = (ouRect.Left + ouRect.Right) / 2
                        If comAda.Shape.Pin.X > p1.X Then
                            p1.X += 30
                        Else
                            p1.X -= 30
                        End If
                        w.Vertexes.Add(p1)
                        p1.X = OutdoorUnits.Typical.Shape.Pin.X
                        p1.Y = (ouRect.Top + ouRect.Bottom) / 2
                        w.Vertexes.Add(p1)
                        w.Refresh()
                    Else
                        iuRectList.Add(comAda.Shape)
                    End If
                End If
            Next

            ' Controller adaptors come from this system's own collection, get no wire of their own
            ' and always join the indoor group, whatever the value of ue.
            For Each ca As ControllerAdaptor In _controllerAdaptors
                iuRectList.Add(ca.Shape)
            Next

            ' Must run after every device loop, because it reads the final indoor list.
            AutoControlWiringCreate(ouRectList, o2RectList, iuRectList)

            ' Collects the control-wiring layer's shapes once all of this system's wires exist;
            ' the same call is repeated after RefreshControlWire so the collection reflects the
            ' refreshed wires.
            _root.MainWindow.SdoWrapper.CollectPolygonShapes(_sdoPage.Shapes, ReservedLayerKeys.ControlWiring, Nothing, Nothing, False)

            Drawing.RefreshControlWire()
            _root.MainWindow.SdoWrapper.CollectPolygonShapes(_sdoPage.Shapes, ReservedLayerKeys.ControlWiring, Nothing, Nothing, False)

            ' Requires power wiring support; the inner And evaluates both the group-key and the
            ' wiring-type comparisons, and only when both match is the style changed.
            If _root.PowerWiringSupported AndAlso (OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_E形エスパシオ And _powerSupplyWiringTypeKey = PowerSupplyWiringTypeKeys.電源配線3線式) Then
                '電源３線式の場合制御配線を「一点鎖線」にする
                For Each controlWire In _controlWires
                    ' Records without a polyline are skipped, since only a shape carries a line
                    ' style.
                    If controlWire.Shape IsNot Nothing Then
                        controlWire.Shape.LineStyle = System.Drawing.Drawing2D.DashStyle.DashDot
                        controlWire.Shape.Refresh()
                    End If
                Next
            End If
            ' Runs last so decorations are drawn over the final geometry and line styles.
            Drawing.RefreshControlWiringDecoration()
        End Sub
        ''' <summary>
        ''' Measures the bounding rectangle and corner shapes of the outdoor, O2 and indoor lists,
        ''' classifies how the outdoor group lies relative to the next group as a UnitLocation, and
        ''' passes that geometry to the routines that draw each wiring segment. Nothing is drawn
        ''' unless both the outdoor and indoor corner shapes are found.
        ''' </summary>
        Protected Sub AutoControlWiringCreate(ouRectList As List(Of SdoShape), o2RectList As List(Of SdoShape), iuRectList As List(Of SdoShape))
            ' 室外ユニットグループ
            Dim ou0 As SdoShape = OutdoorUnits.Typical.Shape
            ' Bounding rectangle of all outdoor shapes; getUnitRangeRectMostPoint then fills the
            ' four corner shapes and the vertical-stacking flag from the list and this rectangle.
            Dim ouUnitRect As PpgGlobalModule.SdoRectangle = getUnitRangeRect(ouRectList)

            Dim ouTopLeft As SdoShape = Nothing
            Dim ouTopRight As SdoShape = Nothing
            Dim ouBottomLeft As SdoShape = Nothing
            Dim ouBottomRight As SdoShape = Nothing
            Dim isOUStackedVertically = False
            getUnitRangeRectMostPoint(ouRectList, ouUnitRect, ouTopLeft, ouTopRight, ouBottomLeft, ouBottomRight, isOUStackedVertically)

            ' ITSU-Linkユニットグループ
            Dim ouUnitRect2 As PpgGlobalModule.SdoRectangle
            ' The O2 rectangle and corners stay empty and Nothing unless the O2 list has entries,
            ' and they are used only in the O2 branch below.
            ouUnitRect2 = New PpgGlobalModule.SdoRectangle
            Dim ou2TopLeft As SdoShape = Nothing
            Dim ou2TopRight As SdoShape = Nothing
            Dim ou2BottomLeft As SdoShape = Nothing
            Dim ou2BottomRight As SdoShape = Nothing
            Dim isO2StackedVertically = False
            If (o2RectList IsNot Nothing) AndAlso o2RectList.Count > 0 Then
                ' O2ユニットグループ
                ouUnitRect2 = getUnitRangeRect(o2RectList)
                getUnitRangeRectMostPoint(o2RectList, ouUnitRect2, ou2TopLeft, ou2TopRight, ou2BottomLeft, ou2BottomRight, isO2StackedVertically)
            End If
            ' IUユニットグループ
            Dim iuUnitRect As PpgGlobalModule.SdoRectangle
            ' The indoor rectangle covers indoor units plus any controllers added by
            ' AutoControlWiring, so controller positions widen the indoor group's bounds.
            iuUnitRect = getUnitRangeRect(iuRectList)

            Dim iuTopLeft As SdoShape = Nothing
            Dim iuTopRight As SdoShape = Nothing
            Dim iuBottomLeft As SdoShape = Nothing
            Dim iuBottomRight As SdoShape = Nothing
            Dim isIUStackedVertically = False
            getUnitRangeRectMostPoint(iuRectList, iuUnitRect, iuTopLeft, iuTopRight, iuBottomLeft, iuBottomRight, isIUStackedVertically)

            ' Guards every later Pin access: for example, an empty indoor list leaves iuTopLeft as
            ' Nothing and no wiring is drawn.
            If ouTopLeft IsNot Nothing AndAlso ouBottomRight IsNot Nothing AndAlso iuTopLeft IsNot Nothing AndAlso iuBottomRight IsNot Nothing Then
                ' (室外=>内機)の結線
                Dim startShape As SdoShape = Nothing
                ' withShape starts False and no shown code changes it before it is passed on.
                Dim withShape As Boolean = False
                Dim ouLocation As UnitLocation = UnitLocation.None
                Dim iuLocation As UnitLocation = UnitLocation.None
                ' With O2 units present, wiring runs outdoor to O2 and then O2 to indoor; without
                ' them, outdoor connects directly to indoor.
                If (o2RectList IsNot Nothing) AndAlso o2RectList.Count > 0 Then
                    ' 室外O2 : 室外I2 : 室内U : 室内I ＝ 1 : 1 : 1 : N

                    ' 室外O2 : 室外I2
                    startShape = ouTopRight
                    ' Tests are taken in order and the first match wins, leaving None if none
                    ' match. Example: outdoor top-right Y 500, O2 top-left Y 300, outdoor Left 0
                    ' and O2 Right 800 give Top. Equal Y values with the outdoor bottom-right X at
                    ' or left of the O2 top-left X give Left.
                    If ouTopRight.Pin.Y > ou2TopLeft.Pin.Y AndAlso ouUnitRect.Left < ouUnitRect2.Right Then
                        ouLocation = UnitLocation.Top
                    ElseIf ouTopRight.Pin.Y < ou2TopLeft.Pin.Y AndAlso ouTopRight.Pin.Y <> ou2TopLeft.Pin.Y AndAlso ouTopRight.Pin.Y < ouUnitRect2.Bottom Then
                        ouLocation = UnitLocation.Bottom
                    ElseIf ouBottomRight.Pin.X <= ou2TopLeft.Pin.X AndAlso ouBottomRight.Pin.Y = ou2TopLeft.Pin.Y Then
                        ouLocation = UnitLocation.Left
                    ElseIf ouBottomRight.Pin.X > ou2TopLeft.Pin.X AndAlso ouBottomRight.Pin.Y >= ou2TopLeft.Pin.Y AndAlso ouBottomRight.Pin.Y >= ouUnitRect2.Bottom - 100 Then
                        ouLocation = UnitLocation.Right
                    End If

                    ' 室内U : 室内I
                    If ou2TopRight.Pin.Y > iuTopLeft.Pin.Y Then
                        ' The O2 group is classified against the indoor group with the same
                        ' ordered tests, except that the Right case requires the O2 bottom-right Y
                        ' to be at or above-or-equal-in-value the indoor top-left Y (<=) rather
                        ' than >=.
                        iuLocation = UnitLocation.Top
                    ElseIf ou2TopRight.Pin.Y < iuTopLeft.Pin.Y AndAlso ou2TopRight.Pin.Y <> iuTopLeft.Pin.Y AndAlso ou2TopRight.Pin.Y < iuUnitRect.Bottom Then
                        iuLocation = UnitLocation.Bottom
                    ElseIf ou2BottomRight.Pin.X <= iuTopLeft.Pin.X AndAlso ou2BottomRight.Pin.Y = iuTopLeft.Pin.Y Then
                        iuLocation = UnitLocation.Left
                    ElseIf ou2BottomRight.Pin.X > iuTopLeft.Pin.X AndAlso ou2BottomRight.Pin.Y <= iuTopLeft.Pin.Y AndAlso ou2BottomRight.Pin.Y >= iuUnitRect.Bottom - 100 Then
                        iuLocation = UnitLocation.Right
                    End If


                    ' 室外O2 : 室外I2 : 室内U : 室内I ＝ 1 : 1 : 1 : N


                    If (ouLocation = UnitLocation.Left AndAlso iuLocation = UnitLocation.Top) Or ouLocation = UnitLocation.Right Then

                        ' (室外O2/I2=>室内U/I)の表面での配線
                        AutoControlWiringCreateOu(ouRectList, ouUnitRect, startShape, ouBottomRight, ouUnitRect2, ou2TopLeft, ouLocation, isOUStackedVertically, iuLocation)

                        ' (室外O2=>室外I2)の結線
                        AutoControlWiringCreateItsuLink(o2RectList, ouUnitRect, startShape, ou0, ouBottomRight, ouUnitRect2, ou2TopLeft, ou2BottomLeft, ouLocation, iuLocation)
                    Else
                        ' (室外O2/I2=>室内U/I)の表面での配線
                        AutoControlWiringCreateOu(ouRectList, ouUnitRect, startShape, ouBottomRight, ouUnitRect2, ou2TopLeft, ouLocation, isOUStackedVertically, UnitLocation.None)

                        ' (室外O2=>室外I2)の結線
                        AutoControlWiringCreateItsuLink(o2RectList, ouUnitRect, startShape, ou0, ouBottomRight, ouUnitRect2, ou2TopLeft, ou2BottomLeft, ouLocation, iuLocation)
                    End If

                    ' (室外O2/I2=>室内U/I)の室外側の結線
                    startShape = ou2TopRight
                    ' The starting corner for the O2-to-indoor run is chosen by successive
                    ' overrides, so their order matters. Example: ouLocation Left, iuLocation Left
                    ' gives BottomRight here, the Top check does nothing, then the Left rule keeps
                    ' BottomRight and rewrites iuLocation to Right.
                    If iuLocation = UnitLocation.Left Then
                        startShape = ou2BottomRight
                    End If

                    ' An outdoor group above the O2 group reverts to the top-right corner even
                    ' when the indoor group is on the left.
                    If ouLocation = UnitLocation.Top AndAlso iuLocation = UnitLocation.Left Then
                        startShape = ou2TopRight
                    End If

                    ' Any classified indoor location is overridden to Right when the outdoor group
                    ' is Left, and the following calls see that rewritten value.
                    If ouLocation = UnitLocation.Left AndAlso iuLocation <> UnitLocation.None Then
                        startShape = ou2BottomRight
                        iuLocation = UnitLocation.Right
                    End If

                    ' Clearing ouLocation here means the O2, link and indoor routines below
                    ' receive None as their outdoor location in the Right/Right case.
                    If ouLocation = UnitLocation.Right AndAlso iuLocation = UnitLocation.Right Then
                        ouLocation = UnitLocation.None
                    End If
                    ' (室外O2=>室内U/I)の結線
                    AutoControlWiringCreateOu_O2(o2RectList, ouUnitRect2, startShape, ou2BottomRight, iuUnitRect, iuTopLeft, iuLocation, isO2StackedVertically, ouLocation)

                    ' (室外O2/I2=>室内U/I)の室内側の結線
                    AutoControlWiringCreateOuIuLink(ouUnitRect2, iuUnitRect, startShape, iuTopLeft, iuLocation, withShape, ouLocation)

                    ' 室内ユニットグループの表面での配線
                    AutoControlWiringCreateIu(iuRectList, iuUnitRect, iuTopLeft, iuBottomRight, ouUnitRect2, startShape, iuLocation)
                Else
                    ' 室外O2 : 室外I2 : 室内U : 室内I ＝ 1 : 1 : 1 : N

                    ' 室外O2 : 室外I2
                    startShape = ouTopRight
                    ' Without O2 units, the outdoor group is classified directly against the
                    ' indoor group using the tests applied to O2 and indoor above, including the
                    ' <= comparison in the Right case.
                    If ouTopRight.Pin.Y > iuTopLeft.Pin.Y Then
                        ouLocation = UnitLocation.Top
                    ElseIf ouTopRight.Pin.Y < iuTopLeft.Pin.Y AndAlso ouTopRight.Pin.Y <> iuTopLeft.Pin.Y AndAlso ouTopRight.Pin.Y < iuUnitRect.Bottom Then
                        ouLocation = UnitLocation.Bottom
                    ElseIf ouBottomRight.Pin.X <= iuTopLeft.Pin.X AndAlso ouBottomRight.Pin.Y = iuTopLeft.Pin.Y Then
                        ouLocation = UnitLocation.Left
                    ElseIf ouBottomRight.Pin.X > iuTopLeft.Pin.X AndAlso ouBottomRight.Pin.Y <= iuTopLeft.Pin.Y AndAlso ouBottomRight.Pin.Y >= iuUnitRect.Bottom - 100 Then
                        ouLocation = UnitLocation.Right
                    End If


                    ' (室外O2/I2=>室内U/I)の表面での配線
                    AutoControlWiringCreateOu(ouRectList, ouUnitRect, startShape, ouBottomRight, iuUnitRect, iuTopLeft, ouLocation, isOUStackedVertically, UnitLocation.None)

                    ' (室外O2/I2=>室内U/I)の室内側の結線
                    AutoControlWiringCreateOuIuLink(ouUnitRect, iuUnitRect, startShape, iuTopLeft, ouLocation, isOUStackedVertically, UnitLocation.None)

                    ' 室内ユニットグループの表面での配線
                    AutoControlWiringCreateIu(iuRectList, iuUnitRect, iuTopLeft, iuBottomRight, ouUnitRect, startShape, ouLocation)

                End If
            End If

        End Sub
    End Class

End Namespace
