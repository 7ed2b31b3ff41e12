Imports System.Windows.Forms
Imports Belnedex.DrawingObjects
Imports Lorvolin
Imports Lorvolin.DialogObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.PpgGlobalModule
Imports DrawingJobsTests

Namespace EquipmentPartsTests

    ''' <summary>
    ''' The equipment parts of the Japanese edition the sample systems did not reach: ice thermal
    ''' storage units, triple branches, controllers and adaptors, header joints; each from the
    ''' toolbox node the program builds for it, through the real main window (JapaneseSession).
    ''' </summary>
    <Collection("FixedDatas")>
    Public Class EquipmentPartsJobsTests

        ''' <summary>The toolbox node whose tag passes the test, as RefreshComponentTreeView_JP built it.</summary>
        Private Shared Function Node(ByVal s As JapaneseSession, ByVal test As Func(Of Object, Boolean)) As TreeNode
            Dim all As Func(Of TreeNodeCollection, IEnumerable(Of TreeNode)) = Nothing
            all = Function(nodes) nodes.Cast(Of TreeNode)().SelectMany(Function(n) {n}.Concat(all(n.Nodes)))
            Return all(s.Find(Of TreeView)("equipmentTreeView").Nodes).FirstOrDefault(Function(n) n.Tag IsNot Nothing AndAlso test(n.Tag))
        End Function

        Private Shared Sub Place(ByVal s As JapaneseSession, ByVal tag As Object, ByVal at As SdoPoint)
            s.Wrapper.StartUserShapeMode(tag)
            s.Click(at)
        End Sub

        Private Shared Sub SelectShapes(ByVal s As JapaneseSession, ByVal shape As SdoShape)
            s.Page.Selection.Clear()
            s.Page.Selection.Add(shape)
            s.Window.RefreshEditMenuEnabled()
        End Sub

        <Fact>
        Public Sub AnIceUnitFromTheToolboxOfAnIceDivisionTakesItsDialogsValues()
            Dim system As TubingSystem = Nothing
            JapaneseSession.Run(Sub(s)
                                    Place(s, FixedDatas.OutdoorUnits.Cast(Of FixedOutdoorUnit)().First(Function(u) u.ModelName = "AXI-224M"), New SdoPoint(300, 700))
                                    Place(s, Node(s, Function(t) TypeOf t Is FixedIceThermalStorageUnit).Tag, New SdoPoint(700, 700))
                                    JapaneseSession.Answer = Function(form)
                                                                 Dim dialog As IceThermalStorageUnitProperty = TryCast(form, IceThermalStorageUnitProperty)
                                                                 If dialog Is Nothing Then Return False
                                                                 dialog.roomNameTextBox.Text = "機械室"
                                                                 dialog.okButton.PerformClick()
                                                                 Return True
                                                             End Function
                                    SelectShapes(s, s.System.IceThermalStorageUnits.ItemAt(0).Shape)
                                    s.Menu("editPropertyMenuItem")
                                    JapaneseSession.Answer = Nothing
                                    system = s.System
                                End Sub)

            Dim unit As IceThermalStorageUnit = system.IceThermalStorageUnits.ItemAt(0)
            Assert.Equal({"IT-100", "機械室"}, {unit.Master.ModelName, unit.RoomName})
        End Sub

        <Fact>
        Public Sub ATripleBranchFromTheToolboxRotatesToTheDirectionChosenInThePopup()
            Dim directions As New List(Of BranchDirectionKeys), image As String = Nothing, inlet As Double = 0
            JapaneseSession.Run(Sub(s)
                                    s.Answers = {"Yes", "はい", "OK"}
                                    Place(s, FixedDatas.OutdoorUnits.Cast(Of FixedOutdoorUnit)().First(Function(u) u.ModelName = "AX-112S"), New SdoPoint(300, 700))
                                    Place(s, Node(s, Function(t) TypeOf t Is ShapeTagItem AndAlso CType(t, ShapeTagItem).ItemType = ObjectTypeKeys.トリプル AndAlso CType(t, ShapeTagItem).Count = 2).Tag, New SdoPoint(500, 500))
                                    Dim triple As TripleBranch = s.System.TripleBranches.ItemAt(0)
                                    directions.Add(triple.Direction)
                                    SelectShapes(s, triple.Shape)
                                    s.Window.popupRotateTripleRightMenuItem.PerformClick()
                                    directions.Add(triple.Direction)
                                    image = triple.GetImageKey()
                                    ' The connection refresh finds its inlet tube at function point 0, now on the right.
                                    inlet = triple.Shape.FunctionPoints(0).Location.X - triple.Shape.Pin.X
                                    ' A right click on it turns it again (the replaced shape stayed selected, and the undo step threw on it).
                                    Dim p As Drawing.Point = s.Page.ScreenDevice.GetDevicePoint(triple.Shape.Pin)
                                    s.Page._windowPictureBox_MouseDown(Nothing, New MouseEventArgs(MouseButtons.Right, 1, p.X, p.Y, 0))
                                    s.Page._windowPictureBox_MouseUp(Nothing, New MouseEventArgs(MouseButtons.Right, 1, p.X, p.Y, 0))
                                    s.Window.popupRotateTripleBottomMenuItem.PerformClick()
                                    directions.Add(triple.Direction)
                                End Sub)

            Assert.Equal({BranchDirectionKeys.Top, BranchDirectionKeys.Right, BranchDirectionKeys.Bottom}, directions.ToArray())
            Assert.Equal("triple_right", image)
            Assert.Equal(20.0, inlet)
        End Sub

        <Fact>
        Public Sub AnIceStorageSystemTubedAutomaticallySizesUpThroughItsIceUnit()
            Dim system As TubingSystem = Nothing
            JapaneseSession.Run(Sub(s)
                                    Place(s, FixedDatas.OutdoorUnits.Cast(Of FixedOutdoorUnit)().First(Function(u) u.ModelName = "AXI-224M"), New SdoPoint(300, 700))
                                    Place(s, Node(s, Function(t) TypeOf t Is FixedIceThermalStorageUnit).Tag, New SdoPoint(700, 500))
                                    For Each x As Double In {300, 700, 900}
                                        Place(s, FixedDatas.IndoorUnits.Cast(Of FixedIndoorUnit)().First(Function(u) u.ModelName = "AI-056C"), New SdoPoint(x, 300))
                                    Next
                                    ' The size-up after the tubing ran without its box "抽象化データへの変換に失敗しました" (the session fails on an unanswered box).
                                    s.Menu("toolAutoTubingMenuItem")
                                    system = s.System
                                End Sub)

            ' The outdoor unit feeds the ice unit, which feeds the main tube; both tubes take AXI-224M's sizes (19.05 / 9.52).
            Dim ice As IceThermalStorageUnit = system.IceThermalStorageUnits.ItemAt(0)
            Dim master As FixedOutdoorUnit = system.OutdoorUnits.ItemAt(0).Master
            For Each tb As Tube In {CType(ice.InItems(0), Tube), CType(ice.OutItems(0), Tube)}
                Assert.Equal({master.GasPipeSize, master.LiquidPipeSize}, {tb.Master.GasPipeSize, tb.Master.LiquidPipeSize})
            Next
            Assert.True(CType(ice.OutItems(0), Tube).IsMainTube)
        End Sub


        ''' <summary>
        ''' Layouts whose control wire pieces did not meet: the ice unit right of its outdoor unit, above
        ''' the indoor units (the wires' polyline collection never ended); below it, the indoor units to
        ''' its right (a stub past the turn); below and left of it, the indoor units to its left (the run
        ''' to them began 10 short of the turn).
        ''' </summary>
        <Theory>
        <InlineData(300, 700, 700, 700, "300,700,900", 300, "300,670 610,610")>
        <InlineData(300, 1100, 300, 700, "700,900", 700, "300,670 700,780")>
        <InlineData(1100, 700, 700, 300, "300,500", 300, "620,200 300,380")>
        Public Sub AnIceUnitsControlWireMeetsTheNextRunInEachLayout(ox As Double, oy As Double, ix As Double, iy As Double, indoorXs As String, indoorY As Double, wire As String)
            Dim ends As New List(Of String)
            JapaneseSession.Run(Sub(s)
                                    Place(s, FixedDatas.OutdoorUnits.Cast(Of FixedOutdoorUnit)().First(Function(u) u.ModelName = "AXI-224M"), New SdoPoint(ox, oy))
                                    Place(s, Node(s, Function(t) TypeOf t Is FixedIceThermalStorageUnit).Tag, New SdoPoint(ix, iy))
                                    For Each x As String In indoorXs.Split(","c)
                                        Place(s, FixedDatas.IndoorUnits.Cast(Of FixedIndoorUnit)().First(Function(u) u.ModelName = "AI-056C"), New SdoPoint(CDbl(x), indoorY))
                                    Next
                                    s.Menu("toolAutoTubingMenuItem")
                                    For Each w As ControlWire In s.System.ControlWires
                                        Dim v As SdoPointCollection = w.Shape.Vertexes
                                        ends.Add(v.Item(0).X & "," & v.Item(0).Y & " " & v.Item(v.Count - 1).X & "," & v.Item(v.Count - 1).Y)
                                    Next
                                End Sub)

            ' One wire runs between the two points, either way round.
            Assert.Contains(ends, Function(e) e = wire OrElse e = String.Join(" ", wire.Split(" "c).Reverse()))
        End Sub

        ''' <summary>
        ''' The tube parts of the toolbox on an auto-tubed system (AX-224M, two AI-056C): the ball valve
        ''' and the gas valve kit toggle on the clicked tube and take their models; the safety shutoff
        ''' kit splits the tube to a single unit (its capacity refuses the main tube) and is deleted and
        ''' undone; the power switch lands on the page. The valve modes end the unit placement still
        ''' running before them (the click pasted another indoor unit or power switch on the tube).
        ''' </summary>
        <Fact>
        Public Sub TheToolboxsTubePartsLandOnTheClickedTubeAndThePowerSwitchOnThePage()
            Dim seen As New List(Of String), boxes As New List(Of String)
            JapaneseSession.Run(Sub(s)
                                    JapaneseSession.Answer = Function(f)
                                                                 Dim field As Reflection.FieldInfo = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                                                 If field IsNot Nothing Then boxes.Add(CStr(field.GetValue(f)))
                                                                 Return False
                                                             End Function
                                    s.Answers = {"OK", "Yes", "はい"}
                                    s.PlaceSystem(2)
                                    s.Menu("toolAutoTubingMenuItem")
                                    boxes.Clear()
                                    Dim toUnit1 As Tube = s.System.Tubes.Cast(Of Tube)().First(Function(t) t.Shape.Vertexes.Count = 2)
                                    Dim toUnit2 As Tube = s.System.Tubes.Cast(Of Tube)().First(Function(t) t.Shape.Vertexes.Count = 3 AndAlso TypeOf t.OutItems.Item(0) Is IndoorUnit)
                                    ControllerJobsTests.ControllerJobsTests.Pick(s.Window, ControllerJobsTests.ControllerJobsTests.Device(ObjectTypeKeys.ボールバルブ))
                                    s.Click(New SdoPoint(300, 340))
                                    ControllerJobsTests.ControllerJobsTests.Pick(s.Window, ControllerJobsTests.ControllerJobsTests.Device(ObjectTypeKeys.ガス管弁キット))
                                    s.Click(New SdoPoint(500, 380))
                                    seen.Add(toUnit1.BallValveMaster.ModelName & " " & toUnit2.RAPValveMaster.ModelName & " " & s.System.IndoorUnits.Count)
                                    ' Hovering a valve shows its model (the tip cast the valve's tag item to a valve object).
                                    For Each valve As SdoShape In s.Page.Shapes.Cast(Of SdoShape)().Where(Function(sh) TypeOf sh.Tag Is ShapeTagItem AndAlso CType(sh.Tag, ShapeTagItem).SubItem IsNot Nothing).ToList()
                                        Dim p As Drawing.Point = s.Page.ScreenDevice.GetDevicePoint(valve.Pin)
                                        s.Page._windowPictureBox_MouseMove(Nothing, New MouseEventArgs(MouseButtons.None, 0, p.X, p.Y, 0))
                                    Next
                                    ' Two units below the main tube are more than SSV-56 takes; the tube to unit 2 takes it.
                                    ControllerJobsTests.ControllerJobsTests.Pick(s.Window, Function(t) TypeOf t Is FixedSafetyShutoffValveKit)
                                    s.Click(New SdoPoint(210, 500))
                                    ControllerJobsTests.ControllerJobsTests.Pick(s.Window, Function(t) TypeOf t Is FixedSafetyShutoffValveKit)
                                    s.Click(New SdoPoint(700, 340))
                                    Dim kit As SafetyShutoffValveKit = s.System.SafetyShutoffValveKits.ItemAt(0)
                                    seen.Add(kit.Master.ModelName & " " & s.System.SafetyShutoffValveKits.Count & " " & s.System.Tubes.Count)
                                    SelectShapes(s, kit.Shape)
                                    s.Menu("editDeleteMenuItem")
                                    seen.Add(s.System.SafetyShutoffValveKits.Count & " " & s.System.Tubes.Count)
                                    s.Menu("editUndoMenuItem")
                                    seen.Add(s.System.SafetyShutoffValveKits.Count & " " & s.System.Tubes.Count)
                                    ControllerJobsTests.ControllerJobsTests.Pick(s.Window, ControllerJobsTests.ControllerJobsTests.Device(ObjectTypeKeys.電源開閉器))
                                    s.Click(New SdoPoint(800, 700))
                                    Dim switch As PowerSwitch = s.System.PowerSwitches.ItemAt(0)
                                    seen.Add(switch.Shape.Pin.X & "," & switch.Shape.Pin.Y & " " & (switch.Shape.LayerKey = ReservedLayerKeys.PowerSupplyWiring))
                                    ' A second click with the ball valve takes it off again.
                                    ControllerJobsTests.ControllerJobsTests.Pick(s.Window, ControllerJobsTests.ControllerJobsTests.Device(ObjectTypeKeys.ボールバルブ))
                                    s.Click(New SdoPoint(300, 340))
                                    seen.Add(toUnit1.BallValveConnected & " " & (toUnit1.BallValveMaster Is Nothing) & " " & s.System.PowerSwitches.Count)
                                End Sub)

            Assert.Equal({"BV-22 RV-56 2", "SSV-56 1 4", "0 3", "1 4", "800,700 True", "False True 1"}, seen.ToArray())
            Assert.Equal({"下流の室内機の合計容量が安全しゃ断弁キットの容量を超えています。"}, boxes.ToArray())
        End Sub

        ''' <summary>The overseas toolbox's ball valve and gas valve kit on an auto-tubed system, hovered (the tip threw as in the Japanese edition).</summary>
        <Fact>
        Public Sub TheOverseasBallValveAndGasValveKitLandOnTheClickedTubes()
            Dim seen As New List(Of String)
            OverseasJobsTests.OverseasSession.Run(
                Sub(s)
                    s.Place("OX-224M", New SdoPoint(300, 700))
                    s.Place("OI-056C", New SdoPoint(300, 300))
                    s.Place("OI-056C", New SdoPoint(700, 300))
                    s.Menu("toolAutoTubingMenuItem")
                    ControllerJobsTests.ControllerJobsTests.Pick(s.Window, ControllerJobsTests.ControllerJobsTests.Device(ObjectTypeKeys.ボールバルブ))
                    s.Click(New SdoPoint(300, 340))
                    ControllerJobsTests.ControllerJobsTests.Pick(s.Window, ControllerJobsTests.ControllerJobsTests.Device(ObjectTypeKeys.ガス管弁キット))
                    s.Click(New SdoPoint(500, 380))
                    For Each tb As Tube In s.System.Tubes
                        If tb.BallValveConnected Then seen.Add(tb.BallValveMaster.ModelName)
                        If tb.RAPValveConnected Then seen.Add(tb.RAPValveMaster.ModelName)
                    Next
                    seen.Add(s.System.IndoorUnits.Count.ToString())
                    For Each valve As SdoShape In s.Page.Shapes.Cast(Of SdoShape)().Where(Function(sh) TypeOf sh.Tag Is ShapeTagItem AndAlso CType(sh.Tag, ShapeTagItem).SubItem IsNot Nothing).ToList()
                        s.Page._windowPictureBox_MouseMove(Nothing, s.MouseAt(valve.Pin, MouseButtons.None, 0))
                    Next
                End Sub)

            Assert.Equal({"BV-22", "RV-56", "2"}, seen.ToArray())
        End Sub

    End Class

End Namespace
