Imports System.Reflection
Imports System.Windows.Forms
Imports Belnedex.DrawingObjects
Imports Lorvolin
Imports Lorvolin.DialogObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports OverseasJobsTests
Imports PlanModeTests

Namespace OverseasPlanTests

    ''' <summary>
    ''' The plan (drawing-capture) jobs of the overseas edition, from its start: a new plan project
    ''' with the floor manager's automatic floors, units placed on a floor page from the overseas
    ''' masters and their DxfData, then the jobs that rest on the plan system.
    ''' </summary>
    <Collection("FixedDatas")>
    Public Class OverseasPlanJobsTests

        <Fact>
        Public Sub AnOverseasPlanSystemTubedAutomaticallyGeneratesASchematicSystemWithTheSameUnits()
            Dim systems As New List(Of TubingSystem)
            Run(2, Sub(s)
                   PlaceUnits(s, 2)
                   s.Menu("toolAutoTubingMenuItem")
                   s.Menu("toolGenerateSchematicMenuItem")
                   systems.AddRange(s.Root.ActiveDocument.TubingSystems.Cast(Of TubingSystem)())
               End Sub)

            Assert.Equal(2, systems.Count)
            Assert.Equal(DrawingModeKeys.平面図, systems(0).DrawingMode)
            Dim schematic As TubingSystem = systems(1)
            Assert.Equal(DrawingModeKeys.系統図, schematic.DrawingMode)
            Assert.Equal("OX-224M", schematic.OutdoorUnits.ItemAt(0).Master.ModelName)
            Assert.Equal({"OI-022C", "OI-022C"}, schematic.IndoorUnits.Cast(Of IndoorUnit)().Select(Function(iu) iu.Master.ModelName))
            ' Two 2.2 kW units take the smallest branch joint whose capacity holds them, on both systems.
            Assert.Equal({"BJ-22", "BJ-22"}, systems.Select(Function(ts) CType(ts.Branches.ItemAt(0), Branch).Master.ModelName))
        End Sub

        <Fact>
        Public Sub AnOverseasPlanSystemPrintsItsCaptureModeDiagramWithTheOverseasPanel()
            Dim pages As Integer
            Run(2, Sub(s)
                   PlaceUnits(s, 2)
                   s.Menu("toolAutoTubingMenuItem")
                   Dim diagram As PrintObjects.PrintDocumentBase = s.Root.ObjectCreator.CreatePrintCaptureModeSystemDiagram(s.Root, s.System)
                   Dim controller As New Drawing.Printing.PreviewPrintController()
                   diagram.PrintDocument.PrintController = controller
                   diagram.OutputMode = PrintObjects.PrintDocumentBase.OutputModes.Preview
                   diagram.Print()
                   pages = controller.GetPreviewPageInfo().Length
               End Sub)

            ' By default all floors go on one page, the overseas panel (sizes, lengths, joints, units) beside them.
            Assert.Equal(1, pages)
        End Sub

        <Fact>
        Public Sub AShortOverseasPlanSystemHasNoEquivalentLengthErrorAndAnOverLongOneHasIt()
            Dim listed As New List(Of Boolean)
            Run(2, Sub(s)
                   PlaceUnits(s, 2)
                   s.Menu("toolAutoTubingMenuItem")
                   For Each length As Double In {0, 120}
                       ' The drawn tubes are a few metres; then the main tube alone passes 90 m.
                       If length > 0 Then s.System.MainTube.Length = length
                       s.Wrapper.SetRefreshFlg_All(True)
                       s.Wrapper.AfterEditProcedure(False, Nothing, Nothing)
                       listed.Add(s.System.ErrorLists.Cast(Of ErrorListItem)().Any(Function(item) item.ErrorTypeKey = ErrorListTypeKeys.相当長90m超))
                   Next
               End Sub)

            Assert.Equal({False, True}, listed)
        End Sub

        <Fact>
        Public Sub ThePlanToolboxsRisersAndUpDownsTakeTheirDialogsAndTheCanvasMenuAndTubeJobsWork()
            Dim offered As New List(Of String), risers As New List(Of String), height As Decimal = -1
            Dim longer As Double, linked As String = "", length As Double, bends As New List(Of Integer), rooms As New List(Of String)
            Run(3, Sub(s)
                       PlaceUnits(s, 2)
                       offered.AddRange(ToolboxTags(s).Select(Function(t) t.ItemType.ToString()))
                       ' A free riser from 3F to the first floor offered (2F), then a branched riser from the canvas menu and its property.
                       s.Wrapper.StartUserShapeMode(ToolboxTags(s).First(Function(t) t.ItemType = ObjectTypeKeys.ライザー))
                       s.Click(New SdoPoint(10000, 9000))
                       Dim riser As Riser = s.System.Risers.Cast(Of Riser)().First(Function(r) r.Floor Is s.System.ActiveFloor)
                       For Each item As String In {"addRiserBranchSetToolStripMenuItem", "editPropertyMenuItem"}
                           JapaneseEditingTests.SchematicEditingJobsTests.SelectShapes(s.Page, s.Window, riser.Shape)
                           If item.StartsWith("edit") Then s.Menu(item) Else s.Window.addRiserBranchSetToolStripMenuItem.PerformClick()
                       Next
                       risers.AddRange(s.System.Risers.Cast(Of Riser)().Select(Function(r) r.Floor.FloorName & " " & r.State.ToString()))
                       height = CDec(riser.HeightAboveFloor)
                       ' An up/down dropped on the middle of the main tube's longest run, zoomed in.
                       s.Menu("toolAutoTubingMenuItem")
                       Dim before As Double = s.System.LengthCheckItems(TubingLengthCheckItemKeys.最大配管長).Value
                       Dim main As SdoShape = s.System.MainTube.Shape
                       Dim k As Integer = Enumerable.Range(0, main.Vertexes.Count - 1).OrderBy(Function(i) -SdoTools.GetPointDistance(main.Vertexes.Item(i), main.Vertexes.Item(i + 1))).First()
                       Dim at As New SdoPoint((main.Vertexes.Item(k).X + main.Vertexes.Item(k + 1).X) / 2, (main.Vertexes.Item(k).Y + main.Vertexes.Item(k + 1).Y) / 2)
                       s.Page.ZoomArea(New SdoRectRegion(at.X - 200, at.Y - 200, at.X + 200, at.Y + 200))
                       s.Wrapper.StartUserShapeMode(ToolboxTags(s).First(Function(t) t.ItemType = ObjectTypeKeys.立上り立下がり))
                       s.Click(at)
                       Dim ud As UpDown = s.System.UpDowns.ItemAt(0)
                       linked = String.Join(">", {ud.InItems(0), ud, ud.OutItems(0)}.Select(Function(o) If(TypeOf o Is Tube, "Tube", o.GetType().Name)))
                       longer = s.System.LengthCheckItems(TubingLengthCheckItemKeys.最大配管長).Value - before
                       ' The canvas menu's tube length on a branch tube, then a bend point where the cursor stands on it.
                       Dim branchTube As Tube = CType(s.System.IndoorUnits.ItemAt(0).InItems(0), Tube)
                       JapaneseEditingTests.SchematicEditingJobsTests.SelectShapes(s.Page, s.Window, branchTube.Shape)
                       s.Window.popupInputLengthMenuItem.PerformClick()
                       length = branchTube.Length
                       Dim line As SdoShape = branchTube.Shape
                       at = New SdoPoint((line.Vertexes.Item(0).X + line.Vertexes.Item(1).X) / 2, (line.Vertexes.Item(0).Y + line.Vertexes.Item(1).Y) / 2)
                       s.Page.ZoomArea(New SdoRectRegion(at.X - 200, at.Y - 200, at.X + 200, at.Y + 200))
                       Cursor.Position = s.Page.OwnerContainer.PointToScreen(s.Page.ScreenDevice.GetDevicePoint(at))
                       bends.Add(line.Vertexes.Count)
                       s.Window.RefreshEditMenuEnabled()
                       s.Window.popupAddBendPointToolStripMenuItem.PerformClick()
                       bends.Add(line.Vertexes.Count)
                       s.Menu("editRoomManagerMenuItem")
                       rooms.AddRange(s.Root.ActiveDocument.Rooms.Cast(Of Room)().Select(Function(r) r.RoomName))
                   End Sub,
                   Function(form)
                       If TypeOf form Is RiserPropertyDialog Then
                           Dim dialog As RiserPropertyDialog = CType(form, RiserPropertyDialog)
                           If dialog.CheckedFloor Is Nothing Then
                               dialog.floorListView.Items(0).Checked = True
                           Else
                               dialog.AboveHeightDirectInput = True
                               dialog.AbobeFloor = 1.2
                           End If
                           dialog.okButton.PerformClick()
                       ElseIf TypeOf form Is UpDownPropertyDialog Then
                           CType(form, UpDownPropertyDialog).UpDownHeight = 1.5D
                           CType(form, UpDownPropertyDialog).okButton.PerformClick()
                       ElseIf TypeOf form Is InputTubeLengthDialog Then
                           CType(form, InputTubeLengthDialog).TubeLength = 12.5
                           CType(form, InputTubeLengthDialog).okButton.PerformClick()
                       ElseIf TypeOf form Is RoomManagerDialog AndAlso form.Tag Is Nothing Then
                           form.Tag = form
                           CType(form, RoomManagerDialog).addRoomToolStripButton.PerformClick()
                           CType(form.Controls.Find("okButton", True)(0), Button).PerformClick()
                       Else
                           Return TypeOf form Is RoomManagerDialog
                       End If
                       Return True
                   End Function)

            ' The overseas plan toolbox offers the free tube, the up/down and the riser, no header joint or HR box.
            ' The free pair (3F down to 2F) and the branched set from its top riser down to 1F through a middle riser on 2F.
            Assert.Equal({"立上り立下がり", "ライザー"}, offered)
            Assert.Equal({"1F 下階", "2F 下階", "2F 中間階", "3F 上階", "3F 上階"}, risers.OrderBy(Function(r) r))
            Assert.Equal(1.2D, height)
            ' The tube ends at the up/down and goes on from it, so its height counts in the longest tubing.
            Assert.Equal("Tube>UpDown>Tube", linked)
            Assert.Equal(1.5, longer, 2)
            Assert.Equal(12.5, length)
            Assert.Equal(bends(0) + 1, bends(1))
            Assert.Single(rooms)
        End Sub

        <Fact>
        Public Sub AnUpDownDraggedAlongItsTubeTakesBothTubeEndsWithItAndKeepsTheirLength()
            Dim links As String = "", oldEnds As Integer = -1, lengths As New List(Of Double), errors As New List(Of String)
            Run(2, Sub(s)
                       PlaceUnits(s, 2)
                       s.Menu("toolAutoTubingMenuItem")
                       Dim main As SdoShape = s.System.MainTube.Shape
                       Dim k As Integer = Enumerable.Range(0, main.Vertexes.Count - 1).OrderBy(Function(i) -SdoTools.GetPointDistance(main.Vertexes.Item(i), main.Vertexes.Item(i + 1))).First()
                       Dim a As SdoPoint = main.Vertexes.Item(k), b As SdoPoint = main.Vertexes.Item(k + 1)
                       Dim at As New SdoPoint((2 * a.X + b.X) / 3, (2 * a.Y + b.Y) / 3), [to] As New SdoPoint((a.X + 2 * b.X) / 3, (a.Y + 2 * b.Y) / 3)
                       s.Page.ZoomArea(New SdoRectRegion(Math.Min(at.X, [to].X) - 400, Math.Min(at.Y, [to].Y) - 400, Math.Max(at.X, [to].X) + 400, Math.Max(at.Y, [to].Y) + 400))
                       s.Wrapper.StartUserShapeMode(ToolboxTags(s).First(Function(t) t.ItemType = ObjectTypeKeys.立上り立下がり))
                       s.Click(at)
                       s.Page._windowPictureBox_PreviewKeyDown(Nothing, New PreviewKeyDownEventArgs(Keys.Escape))
                       Dim ud As UpDown = s.System.UpDowns.ItemAt(0)
                       lengths.Add(s.System.Tubes.Cast(Of Tube)().Sum(Function(t) t.Length))
                       errors.Add(String.Join(",", s.System.ErrorLists.Cast(Of ErrorListItem)().Select(Function(e) e.ErrorTypeKey.ToString())))
                       ' The up/down placed a third of the way along the run, selected, is dragged to two thirds.
                       s.Page.Selection.Add(ud.Shape)
                       s.Page._windowPictureBox_MouseMove(Nothing, s.MouseAt(at, MouseButtons.None, 0))
                       s.Page._windowPictureBox_MouseDown(Nothing, s.MouseAt(at, MouseButtons.Left, 1))
                       s.Page._windowPictureBox_MouseMove(Nothing, s.MouseAt([to], MouseButtons.Left, 0))
                       s.Page._windowPictureBox_MouseUp(Nothing, s.MouseAt([to], MouseButtons.Left, 1))
                       Dim pin As SdoPoint = ud.Shape.Pin
                       links = s.System.UpDowns.Count & " " & String.Join(">", {ud.InItems(0), ud, ud.OutItems(0)}.Select(Function(o) If(TypeOf o Is Tube, "Tube", o.GetType().Name))) & " " &
                               CType(ud.InItems(0), Tube).Shape.Vertexes.Item(CType(ud.InItems(0), Tube).Shape.Vertexes.Count - 1).Identical(pin) & " " & CType(ud.OutItems(0), Tube).Shape.Vertexes.Item(0).Identical(pin)
                       oldEnds = s.System.Tubes.Cast(Of Tube)().Count(Function(t) t.Shape.Vertexes.Item(0).Identical(at) OrElse t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 1).Identical(at))
                       lengths.Add(s.System.Tubes.Cast(Of Tube)().Sum(Function(t) t.Length))
                       errors.Add(String.Join(",", s.System.ErrorLists.Cast(Of ErrorListItem)().Select(Function(e) e.ErrorTypeKey.ToString())))
                   End Sub,
                   Function(form)
                       If Not TypeOf form Is UpDownPropertyDialog Then Return False
                       CType(form, UpDownPropertyDialog).UpDownHeight = 1.5D
                       CType(form, UpDownPropertyDialog).okButton.PerformClick()
                       Return True
                   End Function)

            ' One up/down, at the new spot, with the tube before it ending there and the tube after it starting there; nothing is left at the old spot.
            Assert.Equal("1 Tube>UpDown>Tube True True", links)
            Assert.Equal(0, oldEnds)
            ' The drawn lengths are rounded per tube.
            Assert.InRange(lengths(1), lengths(0) - 0.05, lengths(0) + 0.05)
            ' No tube is left unconnected: the error list is the one the placed up/down had.
            Assert.Equal(errors(0), errors(1))
        End Sub

        ''' <summary>
        ''' The ball valve and the gas valve kit picked in the toolbox, clicked on plan tubes: the automatic
        ''' tubes run off the 10-unit grid (the click was rounded onto it and missed them), and the tip of the
        ''' valve drawn on its tube reads the tube behind its tag item (it cast the tag item to a valve object).
        ''' </summary>
        <Fact>
        Public Sub APlanTubeOffTheGridTakesTheValvesClickedOnItAndTheirTipsShow()
            Dim seen As New List(Of String), tips As New List(Of String), boxes As List(Of String) = Nothing
            Dim session As OverseasSession = Run(2, Sub(s)
                       PlaceUnits(s, 2)
                       s.Menu("toolAutoTubingMenuItem")
                       Dim main As SdoShape = s.System.MainTube.Shape, branch As Tube = CType(s.System.IndoorUnits.ItemAt(1).InItems(0), Tube)
                       Dim a As SdoPoint = main.Vertexes.Item(2), b As SdoPoint = main.Vertexes.Item(3), c As SdoPoint = branch.Shape.Vertexes.Item(1), d As SdoPoint = branch.Shape.Vertexes.Item(2)
                       seen.Add((a.X Mod 10 <> 0) & " " & (c.X Mod 10 <> 0))
                       ControllerJobsTests.ControllerJobsTests.Pick(s.Window, ControllerJobsTests.ControllerJobsTests.Device(ObjectTypeKeys.ボールバルブ))
                       s.Click(New SdoPoint(a.X + 7, (a.Y + b.Y) / 2))
                       ControllerJobsTests.ControllerJobsTests.Pick(s.Window, ControllerJobsTests.ControllerJobsTests.Device(ObjectTypeKeys.ガス管弁キット))
                       s.Click(New SdoPoint(c.X, (c.Y + d.Y) / 2 + 9))
                       seen.Add(s.System.MainTube.BallValveMaster.ModelName & " " & branch.RAPValveMaster.ModelName & " " & BallValveSymbols(s))
                       Dim tip As PropertyInfo = GetType(PPGDSSdoWrapper).GetProperty("_toolTip", BindingFlags.NonPublic Or BindingFlags.Instance)
                       For Each valve As SdoShape In s.Page.Shapes.Cast(Of SdoShape)().Where(Function(sh) TypeOf sh.Tag Is ShapeTagItem AndAlso CType(sh.Tag, ShapeTagItem).SubItem IsNot Nothing).ToList()
                           s.Page._windowPictureBox_MouseMove(Nothing, s.MouseAt(valve.Pin, MouseButtons.None, 0))
                           tips.Add(CType(tip.GetValue(s.Wrapper), ToolTip).ToolTipTitle)
                       Next
                       ' The same click again takes the ball valve off.
                       ControllerJobsTests.ControllerJobsTests.Pick(s.Window, ControllerJobsTests.ControllerJobsTests.Device(ObjectTypeKeys.ボールバルブ))
                       s.Click(New SdoPoint(a.X - 7, (a.Y + b.Y) / 2))
                       seen.Add(s.System.MainTube.BallValveConnected.ToString() & " " & BallValveSymbols(s))
                   End Sub)

            Assert.Equal({"True True", "BV-22 RV-56 1", "False 0"}, seen)
            Assert.Equal({"Ball valve", "Gas tube valve kit"}, tips.Distinct().OrderBy(Function(t) t))
            Assert.DoesNotContain(session.Seen, Function(text) text.Contains("cannot be placed"))
        End Sub

        ''' <summary>The ball-valve symbols on the active floor page (each refresh draws them anew).</summary>
        Private Shared Function BallValveSymbols(ByVal s As OverseasSession) As Integer
            Return s.Page.Shapes.Cast(Of SdoShape)().Count(Function(sh) TypeOf sh.Tag Is ShapeTagItem AndAlso CType(sh.Tag, ShapeTagItem).ItemType = ObjectTypeKeys.ボールバルブ)
        End Function

        ''' <summary>The tags of the plan toolbox's risers, up/downs, header joints and HR boxes, in their order.</summary>
        Private Shared Function ToolboxTags(ByVal s As OverseasSession) As IEnumerable(Of ShapeTagItem)
            Dim tree As TreeView = OverseasSession.Find(Of TreeView)(s.Window, "equipmentTreeView")
            Return tree.Nodes.Cast(Of TreeNode)().SelectMany(Function(n) n.Nodes.Cast(Of TreeNode)()).Select(Function(n) TryCast(n.Tag, ShapeTagItem)).
                Where(Function(t) t IsNot Nothing AndAlso {ObjectTypeKeys.立上り立下がり, ObjectTypeKeys.ライザー, ObjectTypeKeys.ヘッダー, ObjectTypeKeys.HRBox}.Contains(t.ItemType)).ToList()
        End Function

        Private Shared ReadOnly OutdoorAt As New SdoPoint(5000, 9000)
        Private Shared ReadOnly IndoorAt As SdoPoint() = {New SdoPoint(3000, 4000), New SdoPoint(8000, 4000), New SdoPoint(12000, 4000)}

        ''' <summary>One outdoor unit (OX-224M) and the given number of indoor units (OI-022C) placed on the active floor page.</summary>
        Private Shared Sub PlaceUnits(ByVal s As OverseasSession, ByVal indoorUnits As Integer)
            s.Place("OX-224M", OutdoorAt)
            For Each at As SdoPoint In IndoorAt.Take(indoorUnits)
                s.Place("OI-022C", at)
            Next
        End Sub

        ''' <summary>
        ''' The overseas session on a new plan project: the drawing-capture radio of the new-project
        ''' dialog, its floors made by the floor manager's automatic floors, all of them taken by the
        ''' first system.
        ''' </summary>
        Private Shared Function Run(ByVal floors As Integer, ByVal job As Action(Of OverseasSession), Optional ByVal more As Func(Of Form, Boolean) = Nothing) As OverseasSession
            Dim posted As New HashSet(Of Form)
            Return OverseasSession.Run(job, answer:=Function(form) (more IsNot Nothing AndAlso more(form)) OrElse PlanSession.Answer(form, floors, posted))
        End Function

    End Class

    ''' <summary>The overseas toolbox's controller node and the dialog of the adaptor it places.</summary>
    <Collection("FixedDatas")>
    Public Class OverseasControllerTests

        <Fact>
        Public Sub AControllerAdaptorPickedFromTheToolboxIsPlacedAndOpensItsDialog()
            Dim adaptors As New List(Of String)
            Dim session As OverseasSession = OverseasSession.Run(
                Sub(s)
                    s.Place("OX-224M", New SdoPoint(300, 700))
                    s.Click(New SdoPoint(300, 700), MouseButtons.Right)
                    ' The adaptor under the toolbox's controller node, clicked on its label.
                    Dim tree As TreeView = OverseasSession.Find(Of TreeView)(s.Window, "equipmentTreeView")
                    Dim node As TreeNode = tree.Nodes.Cast(Of TreeNode)().SelectMany(Function(n) n.Nodes.Cast(Of TreeNode)()).First(Function(n) TypeOf n.Tag Is FixedControllerAdaptor)
                    node.EnsureVisible()
                    GetType(MainWindow).GetMethod("equipmentTreeView_NodeMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                        Invoke(s.Window, {tree, New TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 1, node.Bounds.Left + 2, node.Bounds.Top + node.Bounds.Height \ 2)})
                    s.Click(New SdoPoint(900, 700))
                    s.Click(New SdoPoint(900, 700), MouseButtons.Right)
                    adaptors.AddRange(s.System.ControllerAdaptors.Cast(Of ControllerAdaptor)().Select(Function(ca) ca.Master.Text))
                    Dim shape As SdoShape = s.System.ControllerAdaptors.Cast(Of ControllerAdaptor)().Single().Shape
                    s.Click(shape.Pin)
                    s.Page._windowPictureBox_MouseDoubleClick(Nothing, s.MouseAt(shape.Pin, MouseButtons.Left, 2))
                End Sub)

            Assert.Equal({"AD-10"}, adaptors)
            Assert.Equal({"ControllerAdaptorProperty"}, session.Seen)
        End Sub

    End Class

End Namespace
