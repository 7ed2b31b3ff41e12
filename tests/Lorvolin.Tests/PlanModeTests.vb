Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports Belnedex.DrawingObjects
Imports C1.Win.C1FlexGrid
Imports DrawingJobsTests
Imports Lorvolin
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.PrintObjects
Imports Lorvolin.DialogObjects
Imports Lorvolin.DocumentObjects
Imports ViewJobsTests

Namespace PlanModeTests

    Public Class FloorManagerTests

        ''' <summary>
        ''' The new-project dialog's floor button opens the floor manager modally on the document
        ''' it hands in; a floor added there and confirmed with OK must stay in that document, which
        ''' the new plan-mode project takes its floors from.
        ''' </summary>
        <Fact>
        Public Sub AFloorAddedInTheModalFloorManagerStaysInTheDocumentAfterOk()
            Dim root As New WindowTestRoot()
            Dim document As Document = root.ActiveDocument
            Using dialog As New FloorManagerDialog(root, document, True, False)
                AddHandler dialog.Shown, Sub()
                                             dialog.addFloorToolStripButton.PerformClick()
                                             dialog.mainGrid.SetCellCheck(1, 2, CheckEnum.Checked)
                                             CType(dialog.Controls.Find("okButton", True)(0), Windows.Forms.Button).PerformClick()
                                         End Sub
                Assert.Equal(Windows.Forms.DialogResult.OK, dialog.ShowDialog())
            End Using

            Assert.Equal(1, document.Floors.Count)
            Assert.True(document.Floors.ItemAt(0).IsGLFloor)
        End Sub

    End Class

    ''' <summary>
    ''' The plan (drawing-capture) jobs of the Japanese edition, from its start: a new plan project
    ''' whose floors the floor manager makes, units placed on a floor page, then the jobs that rest
    ''' on a plan system.
    ''' </summary>
    <Collection("FixedDatas")>
    Public Class PlanDrawingJobsTests

        <Fact>
        Public Sub ANewPlanProjectTakesTheAutomaticFloorsAndItsUnitsGoOnTheActiveFloor()
            Dim floors As New List(Of String), system As TubingSystem = Nothing, onActiveFloor As New List(Of Boolean)
            PlanSession.Run(3, Sub(s)
                                   PlanSession.PlaceUnits(s, 2)
                                   floors.AddRange(s.Root.ActiveDocument.Floors.Cast(Of Floor)().Select(Function(f) f.FloorName & If(f.IsGLFloor, " GL", "")))
                                   system = s.System
                                   Dim page As SdoPage = s.System.ActiveFloor.Page
                                   onActiveFloor.Add(page.Shapes.Contains(s.System.OutdoorUnits.ItemAt(0).Shape))
                                   onActiveFloor.AddRange(s.System.IndoorUnits.Cast(Of IndoorUnit)().Select(Function(unit) page.Shapes.Contains(unit.Shape)))
                               End Sub)

            Assert.Equal({"3F", "2F", "1F GL"}, floors)
            Assert.Equal(3, system.FloorList.Count)
            Assert.Equal(DrawingModeKeys.平面図, system.DrawingMode)
            Assert.Equal({True, True, True}, onActiveFloor)
        End Sub

        <Fact>
        Public Sub APlanSystemIsAddedOnTheChosenFloorsAndAPlanSystemIsCopiedWithItsUnits()
            Dim systems As New List(Of String)
            PlanSession.Run(2, Sub(s)
                                   PlanSession.PlaceUnits(s, 2)
                                   s.Menu("editSystemAddCaptureMenuItem")
                                   s.Window.systemC1DockingTab.SelectedIndex = 0
                                   s.Menu("editSystemCopyMenuItem")
                                   systems.AddRange(s.Root.ActiveDocument.TubingSystems.Cast(Of TubingSystem)().Select(
                                       Function(ts) String.Format("{0} {1} {2} {3}+{4}", ts.Text, ts.DrawingMode, ts.FloorList.Count, ts.OutdoorUnits.Count, ts.IndoorUnits.Count)))
                               End Sub)

            Assert.Equal({"系統1 平面図 2 1+2", "系統2 平面図 2 0+0", "系統3 平面図 2 1+2"}, systems)
        End Sub

        <Fact>
        Public Sub AutomaticTubingInPlanBranchesFromTheOutdoorUnitToEveryIndoorUnit()
            Dim system As TubingSystem = Nothing, errors As Integer = -1
            PlanSession.Run(2, Sub(s)
                                   PlanSession.PlaceUnits(s, 2)
                                   s.Menu("toolAutoTubingMenuItem")
                                   system = s.System
                                   errors = s.System.ErrorLists.Count
                               End Sub)

            ' Sized up and checked after the edit, the wired system has no error left.
            Assert.Equal(0, errors)
            Assert.Equal(3, system.Tubes.Count)
            Assert.Equal(1, system.Branches.Count)
            Assert.IsType(Of Tube)(system.OutdoorUnits.ItemAt(0).OutItems(0))
            For Each iu As IndoorUnit In system.IndoorUnits
                Assert.IsType(Of Tube)(iu.InItems(0))
                Assert.Same(system.ActiveFloor, CType(iu.InItems(0), Tube).Floor)
            Next
        End Sub

        <Fact>
        Public Sub ATubeDrawnByHandFromTheOutdoorUnitToAnIndoorUnitConnectsBoth()
            Dim tube As Tube = Nothing, indoor As IndoorUnit = Nothing, outdoor As OutdoorUnit = Nothing
            PlanSession.Run(2, Sub(s)
                                   PlanSession.PlaceUnits(s, 1)
                                   outdoor = s.System.OutdoorUnits.ItemAt(0)
                                   indoor = s.System.IndoorUnits.ItemAt(0)
                                   ' Plan mode offers the free-angle line (Ctrl+D), from pin to pin.
                                   s.Menu("editInputFreeAngleLineMenuItem")
                                   For Each at As SdoPoint In {outdoor.Shape.Pin, New SdoPoint(outdoor.Shape.Pin.X, indoor.Shape.Pin.Y), indoor.Shape.Pin}
                                       s.Click(at)
                                   Next
                                   s.Page._windowPictureBox_PreviewKeyDown(Nothing, New PreviewKeyDownEventArgs(Keys.Enter))
                                   tube = s.System.Tubes.ItemAt(0)
                               End Sub)

            Assert.Same(outdoor, tube.InItems(0))
            Assert.Same(indoor, tube.OutItems(0))
            Assert.Same(tube, indoor.InItems(0))
        End Sub

        ''' <summary>
        ''' A tube drawn by hand from the second indoor unit to the middle of the first unit's tube splits
        ''' that tube there; undone, the page holds the first tube whole again. (The split recorded the
        ''' tube it shortened as deleted, so the undo added it a second time under its key and threw.)
        ''' Redone, both pieces are back as split. (The piece split off was recorded before it had its
        ''' vertices, and came back empty.)
        ''' </summary>
        <Fact>
        Public Sub ABranchDrawnToTheMiddleOfAPlanTubeIsUndoneToTheWholeTubeAndRedoneToItsPieces()
            Dim tubes As New List(Of String)
            PlanSession.Run(2, Sub(s)
                                   PlanSession.PlaceUnits(s, 2)
                                   Dim ou As OutdoorUnit = s.System.OutdoorUnits.ItemAt(0), iu0 As IndoorUnit = s.System.IndoorUnits.ItemAt(0), iu1 As IndoorUnit = s.System.IndoorUnits.ItemAt(1)
                                   Dim shown As Func(Of String) = Function() String.Join(" ", s.System.Tubes.Cast(Of Tube)().OrderBy(Function(t) t.Shape.Key).Select(Function(t) String.Join(";", Enumerable.Range(0, t.Shape.Vertexes.Count).Select(Function(k) CInt(t.Shape.Vertexes.Item(k).X) & "," & CInt(t.Shape.Vertexes.Item(k).Y)))))
                                   For Each line As Integer In {0, 1}
                                       Dim v As SdoPointCollection = If(line = 0, Nothing, s.System.Tubes.ItemAt(0).Shape.Vertexes)
                                       ' The second line ends on the first tube's upright run, 30 % of the way down.
                                       Dim points As SdoPoint() = If(line = 0, {ou.Shape.Pin, New SdoPoint(ou.Shape.Pin.X, iu0.Shape.Pin.Y), iu0.Shape.Pin},
                                                                     {iu1.Shape.Pin, New SdoPoint(iu1.Shape.Pin.X, v.Item(0).Y * 0.3 + v.Item(1).Y * 0.7), New SdoPoint(v.Item(0).X, v.Item(0).Y * 0.3 + v.Item(1).Y * 0.7)})
                                       s.Menu("editInputFreeAngleLineMenuItem")
                                       For Each at As SdoPoint In points
                                           s.Click(at)
                                       Next
                                       s.Page._windowPictureBox_PreviewKeyDown(Nothing, New PreviewKeyDownEventArgs(Keys.Enter))
                                       tubes.Add(shown())
                                   Next
                                   ' The page's own undo and redo, as Edit > Undo and Redo run them.
                                   s.Page.Undo()
                                   tubes.Add(shown())
                                   s.Page.Redo()
                                   tubes.Add(shown())
                               End Sub)

            Assert.Equal(3, tubes(1).Split(" "c).Length)
            Assert.Equal(tubes(0), tubes(2))
            Assert.Equal(tubes(1), tubes(3))
        End Sub

        <Fact>
        Public Sub AutomaticTubingJoinsUnitsOnTwoFloorsThroughAPairOfRisers()
            Dim risers As New List(Of String), fed As New List(Of Boolean), linked As New List(Of Boolean)
            Dim errors As Integer = -1, branches As Integer = -1, heightDifference As Double = -1
            Dim filePath As String = Path.Combine(Path.GetTempPath(), "Lorvolin.Tests." & Guid.NewGuid().ToString("N") & ".ppg40jp")
            Dim states As New List(Of String)
            PlanSession.Run(2, Sub(s)
                                   ' Two indoor units beside the outdoor unit: the trunk to the riser must keep its branch apart from the first unit's.
                                   PlanSession.PlaceUnits(s, 2)
                                   ' The outdoor unit stands 1 m above its floor (an indoor unit level with it would read as unset, 0).
                                   s.System.OutdoorUnits.ElevationAboveFloor = 1
                                   s.System.SetActiveFloorTab(s.System.FloorList.Values.Last())
                                   ' Three on the other floor: its tubes are found on its own page, not on the page that holds a shape of the same key, so it branches too.
                                   For Each at As SdoPoint In PlanSession.IndoorAt
                                       s.Wrapper.StartUserShapeMode(FixedDatas.IndoorUnits.Cast(Of FixedIndoorUnit)().First(Function(u) u.ModelName = "AI-056C"))
                                       s.Click(at)
                                   Next
                                   s.Menu("toolAutoTubingMenuItem")
                                   risers.AddRange(s.System.Risers.Cast(Of Riser)().Select(Function(r) r.Floor.FloorName))
                                   fed.AddRange(s.System.IndoorUnits.Cast(Of IndoorUnit)().Select(Function(iu) iu.InItems.Count = 1 AndAlso TypeOf iu.InItems(0) Is Tube))
                                   linked.AddRange(s.System.Risers.Cast(Of Riser)().Select(Function(r) r.InItems.Count = 1 AndAlso r.OutItems.Count = 1))
                                   errors = s.System.ErrorLists.Count
                                   branches = s.System.Branches.Count
                                   heightDifference = s.System.LengthCheckItems(TubingLengthCheckItemKeys.室内間高低差).Value
                                   ' Saved and opened again, the project comes back the same.
                                   states.Add(Describe(s.System))
                                   s.Root.ActiveDocument.FilePath = filePath
                                   s.Menu("fileSaveMenuItem")
                                   s.Menu("fileCloseMenuItem")
                                   CType(s.Find(Of MenuStrip)("mainMenuStrip").Items("fileMenuItem"), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem)().First(Function(item) filePath.Equals(item.Tag)).PerformClick()
                                   states.Add(Describe(s.Root.ActiveDocument.TubingSystems.ItemAt(0)))
                               End Sub)

            File.Delete(filePath)
            Assert.Equal({"1F", "2F"}, risers.OrderBy(Function(name) name))
            Assert.Equal({True, True, True, True, True}, fed)
            Assert.Equal(4, branches)
            ' The connection search finds each riser (a group found through its ring) and joins the tubes through it.
            Assert.Equal({True, True}, linked)
            Assert.Equal(0, errors)
            ' The indoor units of the two floors stand one floor (5 m) apart.
            Assert.Equal(5.0, heightDifference)
            ' The length label of the short trunk between the two branches of the upper floor stands off its line, so on
            ' opening it hides no branch point (a text there counts as a joint).
            Assert.Equal(states(0), states(1))
        End Sub

        <Theory>
        <InlineData(False)>
        <InlineData(True)>
        Public Sub AutomaticTubingOfATripleLayoutDrawsItsTripleBranchOnOneFloorAndTellsItsRefusalOverTwo(ByVal twoFloors As Boolean)
            Dim refusal As String = Nothing, told As Integer = 0, system As TubingSystem = Nothing
            PlanSession.Run(2, Sub(s)
                                   ' A single outdoor unit of a division that allows a triple branch, with three indoor units.
                                   s.Wrapper.StartUserShapeMode(FixedDatas.OutdoorUnits.Cast(Of FixedOutdoorUnit)().First(Function(u) u.ModelName = "AX-112S"))
                                   s.Click(PlanSession.OutdoorAt)
                                   For Each model As String In {"AI-056C", "AI-036C", "AI-022C"}
                                       If model = "AI-022C" AndAlso twoFloors Then s.System.SetActiveFloorTab(s.System.FloorList.Values.Last())
                                       s.Wrapper.StartUserShapeMode(FixedDatas.IndoorUnits.Cast(Of FixedIndoorUnit)().First(Function(u) u.ModelName = model))
                                       s.Click(PlanSession.IndoorAt(s.System.IndoorUnits.Count))
                                   Next
                                   refusal = s.Root.TextManager.GetText(5017) & vbCrLf & s.Root.TextManager.GetText(27430)
                                   s.Menu("toolAutoTubingMenuItem")
                                   system = s.System
                               End Sub,
                               Function(form, posted)
                                   If refusal Is Nothing OrElse PlanSession.BoxText(form) <> refusal Then Return False
                                   told += 1
                                   CType(form.Controls.Cast(Of Control)().First(Function(c) TypeOf c Is Button), Button).PerformClick()
                                   Return True
                               End Function)

            ' On one floor the triple branch joins the three units; over two floors the user is told the plan can't, once.
            Assert.Equal(If(twoFloors, 1, 0), told)
            Assert.Equal(If(twoFloors, 0, 1), system.TripleBranches.Count)
            For Each iu As IndoorUnit In system.IndoorUnits
                Assert.Equal(Not twoFloors, iu.InItems.Count > 0)
            Next
        End Sub

        ''' <summary>The branch count, error count, each riser's links and each tube's gas and liquid sizes.</summary>
        Private Shared Function Describe(ByVal ts As TubingSystem) As String
            Return String.Format("branches {0}, errors {1}; ", ts.Branches.Count, ts.ErrorLists.Count) &
                String.Join(" ", ts.Risers.Cast(Of Riser)().Select(Function(r) r.InItems.Count & "/" & r.OutItems.Count)) & "; " &
                String.Join(" ", ts.Tubes.Cast(Of Tube)().Select(Function(t) If(t.BaseMaster Is Nothing, "-", t.BaseMaster.GasPipeSize & "/" & t.BaseMaster.LiquidPipeSize)))
        End Function

        <Fact>
        Public Sub ATubedPlanSystemGeneratesASchematicSystemWithTheSameUnits()
            Dim systems As New List(Of TubingSystem)
            Dim shapes As New List(Of Integer)
            PlanSession.Run(2, Sub(s)
                                   PlanSession.PlaceUnits(s, 2)
                                   s.Menu("toolAutoTubingMenuItem")
                                   Dim page As SdoPage = s.System.SdoPage
                                   shapes.Add(page.Shapes.Count)
                                   s.Menu("toolGenerateSchematicMenuItem")
                                   shapes.Add(page.Shapes.Count)
                                   systems.AddRange(s.Root.ActiveDocument.TubingSystems.Cast(Of TubingSystem)())
                               End Sub)

            Assert.Equal(2, systems.Count)
            Dim schematic As TubingSystem = systems(1)
            Assert.Equal(DrawingModeKeys.系統図, schematic.DrawingMode)
            Assert.IsNotType(Of TubingSystemConnection_Drawing)(schematic.Connection)
            Assert.Equal("AX-224M", schematic.OutdoorUnits.ItemAt(0).Master.ModelName)
            Assert.Equal(2, schematic.IndoorUnits.Count)
            Assert.Equal(systems(0).Tubes.Count, schematic.Tubes.Count)
            Assert.Equal(1, schematic.Branches.Count)
            ' The conversion's scratch tubes leave no shapes on the plan system's floor page.
            Assert.Equal(shapes(0), shapes(1))
        End Sub

        <Fact>
        Public Sub ATubedPlanSystemPrintsItsCaptureModeDiagramAPageAFloor()
            Dim pages As Integer, floors As Integer
            Dim singleFloorPages As New List(Of Integer)
            PlanSession.Run(2, Sub(s)
                                   PlanSession.PlaceUnits(s, 2)
                                   s.Menu("toolAutoTubingMenuItem")
                                   Dim diagram As PrintDocumentBase = s.Root.ObjectCreator.CreatePrintCaptureModeSystemDiagram(s.Root, s.System)
                                   Dim controller As New PreviewPrintController()
                                   diagram.PrintDocument.PrintController = controller
                                   diagram.OutputMode = PrintDocumentBase.OutputModes.Preview
                                   diagram.Print()
                                   pages = controller.GetPreviewPageInfo().Length
                                   floors = s.System.FloorList.Count
                                   ' One floor a page, shown twice after the preview dialog's Reset: each showing prints every floor.
                                   Dim capture As PrintCaptureModeSystemDiagram = CType(diagram, PrintCaptureModeSystemDiagram)
                                   capture.PageMode = PrintCaptureModeSystemDiagram.CaptureModeDiagramPageSettings.SingleFloor
                                   For showing As Integer = 1 To 2
                                       capture.Reset()
                                       controller = New PreviewPrintController()
                                       diagram.PrintDocument.PrintController = controller
                                       diagram.Print()
                                       singleFloorPages.Add(controller.GetPreviewPageInfo().Length)
                                   Next
                               End Sub)

            Assert.Equal(floors, pages)
            Assert.Equal({floors, floors}, singleFloorPages)
        End Sub

        <Fact>
        Public Sub TheFloorManagersOkLeavesATubedFloorPageDrawnAsItWasOverItsUnits()
            Dim before As New List(Of String), after As New List(Of String)
            PlanSession.Run(2, Sub(s)
                                   PlanSession.PlaceUnits(s, 2)
                                   s.Menu("toolAutoTubingMenuItem")
                                   before.AddRange(OverUnits(s))
                                   s.Menu("editFloorManagerMenuItem")
                                   after.AddRange(OverUnits(s))
                               End Sub)

            ' The units, rebuilt on the floor page, are drawn as before; a connected unit has no red frame of an unconnected one;
            ' the branch's "[n]" label, refreshed again, keeps the size it was made with.
            Assert.Equal(3, after.Where(Function(shape) shape.StartsWith("SdoImageShape 10 ")).Count())
            Assert.Equal(before, after)
        End Sub

        <Fact>
        Public Sub TheFloorManagersOkRebuildsASolenoidValveOnItsFloorPageOnce()
            Dim valveShapes As Integer
            PlanSession.Run(2, Sub(s)
                                   PlanSession.PlaceUnits(s, 2)
                                   s.Menu("toolAutoTubingMenuItem")
                                   ' A valve as the toolbox adds it on the active floor.
                                   Dim valve As SolenoidValve = s.System.SolenoidValves.Add()
                                   valve.Floor = s.System.ActiveFloor
                                   valve.Shape = s.Wrapper.SpgAddSdoImageShape(s.System.ActiveFloor.Page.Shapes, New SdoPoint(5000, 7000), "solenoid_valve", ObjectTypeKeys.電磁弁, ReservedLayerKeys.Accessories)
                                   valve.Shape.Tag = valve
                                   s.Menu("editFloorManagerMenuItem")
                                   valveShapes = s.System.ActiveFloor.Page.Shapes.Cast(Of SdoShape)().Count(Function(shape) shape.Tag Is valve)
                               End Sub)

            Assert.Equal(1, valveShapes)
        End Sub

        ''' <summary>Each shape the active floor page draws over a unit or on the branch information layer: its type, layer and bounds.</summary>
        Private Shared Function OverUnits(ByVal s As JapaneseSession) As List(Of String)
            Dim units As List(Of SdoRectRegion) = s.System.OutdoorUnits.Cast(Of OutdoorUnit)().Select(Function(u) u.Shape.RectRegion).Concat(
                s.System.IndoorUnits.Cast(Of IndoorUnit)().Select(Function(u) u.Shape.RectRegion)).ToList()
            Return s.System.ActiveFloor.Page.Shapes.Cast(Of SdoShape)().Where(Function(shape) shape.Layer.Visible AndAlso (shape.LayerKey = ReservedLayerKeys.BranchInfomation OrElse units.Any(Function(r) r.IsContact(shape.RectRegion)))).Select(
                Function(shape) String.Format("{0} {1} {2:F0} {3:F0} {4:F0} {5:F0}", shape.GetType().Name, shape.LayerKey, shape.RectRegion.X1, shape.RectRegion.Y1, shape.RectRegion.X2, shape.RectRegion.Y2)).OrderBy(Function(shape) shape).ToList()
        End Function

        <Fact>
        Public Sub APlanDxfExportDrawsEachUnitFromTheDetailLinesOfItsDxfData()
            Dim folder As String = Path.Combine(Path.GetTempPath(), "Lorvolin.Tests." & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(folder)
            Dim units As Integer
            PlanSession.Run(2, Sub(s)
                                   PlanSession.PlaceUnits(s, 2)
                                   s.Menu("toolAutoTubingMenuItem")
                                   units = s.System.OutdoorUnits.Count + s.System.IndoorUnits.Count
                                   s.Menu("fileExportDXFFileMenuItem")
                               End Sub,
                               Function(form, posted) ExportDxf(form, posted, folder))

            ' Each unit of the shipped DxfData is four DETAIL lines, and the floor page has no other LINE.
            Dim exported As String() = Directory.GetFiles(folder, "*.dxf")
            Assert.Equal(2, exported.Length)
            Assert.Equal(units * 4, exported.Sum(Function(f) File.ReadAllLines(f).Count(Function(line) line.Trim() = "LINE")))
        End Sub

        <Fact>
        Public Sub AReopenedPlanProjectShowsItsFloorPage()
            Dim filePath As String = Path.Combine(Path.GetTempPath(), "Lorvolin.Tests." & Guid.NewGuid().ToString("N") & ".ppg40jp")
            Dim shown As Color, grey As Color
            PlanSession.Run(2, Sub(s)
                                   PlanSession.PlaceUnits(s, 2)
                                   s.Root.ActiveDocument.FilePath = filePath
                                   s.Menu("fileSaveMenuItem")
                                   s.Menu("fileCloseMenuItem")
                                   CType(s.Find(Of MenuStrip)("mainMenuStrip").Items("fileMenuItem"), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem)().First(Function(item) filePath.Equals(item.Tag)).PerformClick()
                                   Application.DoEvents()
                                   ' What the screen shows at the corner of the floor page's window.
                                   Dim box As Control = s.Page.OwnerContainer.Controls(0).Controls.Cast(Of Control)().First(Function(c) TypeOf c Is PictureBox)
                                   Using shot As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(shot)
                                       g.CopyFromScreen(box.PointToScreen(New Point(2, 2)), Point.Empty, New Size(1, 1))
                                       shown = shot.GetPixel(0, 0)
                                   End Using
                                   grey = box.Parent.BackColor
                               End Sub)

            ' A window that is never shown leaves the grey of the panel under it; the page paints its own background.
            Assert.NotEqual(grey.ToArgb(), shown.ToArgb())
        End Sub

        Private Shared Function ExportDxf(ByVal form As Form, ByVal posted As HashSet(Of Form), ByVal folder As String) As Boolean
            If TypeOf form Is DXFExportDialog Then
                Dim dialog As DXFExportDialog = CType(form, DXFExportDialog)
                If Not posted.Add(form) Then
                    dialog.closeButton.PerformClick()
                    Return True
                End If
                dialog.DrawingCaptureModeRadioButton.Checked = True
                For Each floorNode As TreeNode In dialog.exportItemTreeView.Nodes(0).Nodes
                    floorNode.Checked = True
                Next
                dialog.exportFolderTextBox.Text = folder
                form.BeginInvoke(New MethodInvoker(AddressOf dialog.exportButton.PerformClick))
                Return True
            End If
            ' The message that the export ended well.
            If Not PlanSession.BoxText(form).Contains("DXF") Then Return False
            CType(form.Controls.Cast(Of Control)().First(Function(c) TypeOf c Is Button), Button).PerformClick()
            Return True
        End Function

    End Class

    ''' <summary>
    ''' The Japanese session on a new plan project: the drawing-capture radio of the new-project
    ''' dialog, its floors made by the floor manager's automatic floors, all of them taken by the
    ''' first system; the offer to save at once is answered No.
    ''' </summary>
    Friend Module PlanSession
        Public ReadOnly OutdoorAt As New SdoPoint(5000, 9000)
        Public ReadOnly IndoorAt As SdoPoint() = {New SdoPoint(3000, 4000), New SdoPoint(8000, 4000), New SdoPoint(12000, 4000)}

        Public Sub Run(ByVal floors As Integer, ByVal job As Action(Of JapaneseSession), Optional ByVal more As Func(Of Form, HashSet(Of Form), Boolean) = Nothing)
            Dim posted As New HashSet(Of Form)
            JapaneseSession.Answer = Function(form) (more IsNot Nothing AndAlso more(Application.OpenForms.Cast(Of Form)().Last(), posted)) OrElse Answer(form, floors, posted)
            JapaneseSession.Run(job)
        End Sub

        Public Function Answer(ByVal form As Form, ByVal floors As Integer, ByVal posted As HashSet(Of Form)) As Boolean
            ' The window on top is the one waiting for an answer.
            form = Application.OpenForms.Cast(Of Form)().Last()
            Select Case form.GetType().Name
                Case "filePropertyDialog"
                    Dim dialog As filePropertyDialog = CType(form, filePropertyDialog)
                    If dialog.Document IsNot Nothing AndAlso dialog.Document.Floors.Count > 0 Then
                        dialog.okButton.PerformClick()
                    ElseIf posted.Add(form) Then
                        dialog.drawingCaptureRadioButton.Checked = True
                        form.BeginInvoke(New MethodInvoker(AddressOf dialog._floorManagerButton.PerformClick))
                    End If
                Case "FloorManagerDialog"
                    Dim dialog As FloorManagerDialog = CType(form, FloorManagerDialog)
                    If dialog.mainGrid.Rows.Count > 1 Then
                        Press(form, "okButton")
                    ElseIf posted.Add(form) Then
                        form.BeginInvoke(New MethodInvoker(AddressOf dialog.autoCreateButton.PerformClick))
                    End If
                Case "floorAutoGenerateDialog"
                    CType(form, floorAutoGenerateDialog).floorNumericUpDown.Value = floors
                    Press(form, "okButton")
                Case "systemPropertyDialog"
                    For Each item As ListViewItem In CType(form, systemPropertyDialog).floorListView.Items
                        item.Checked = True
                    Next
                    Press(form, "okButton")
                Case "MessageBoxForm"
                    ' The offer to save the new project at once is answered No.
                    If Not BoxText(form).Contains("保存しますか") AndAlso BoxText(form) <> "Save the project file now?" Then Return False
                    Press(form, "No")
                Case Else
                    Return False
            End Select
            Return True
        End Function

        ''' <summary>One outdoor unit (AX-224M) and the given number of indoor units (AI-056C) placed on the active floor page.</summary>
        Public Sub PlaceUnits(ByVal s As JapaneseSession, ByVal indoorUnits As Integer)
            s.Wrapper.StartUserShapeMode(FixedDatas.OutdoorUnits.Cast(Of FixedOutdoorUnit)().First(Function(u) u.ModelName = "AX-224M"))
            s.Click(OutdoorAt)
            Dim indoor As FixedIndoorUnit = FixedDatas.IndoorUnits.Cast(Of FixedIndoorUnit)().First(Function(u) u.ModelName = "AI-056C")
            For Each at As SdoPoint In IndoorAt.Take(indoorUnits)
                s.Wrapper.StartUserShapeMode(indoor)
                s.Click(at)
            Next
        End Sub

        ''' <summary>The text of a message box (Mono's MessageBoxForm), else "".</summary>
        Public Function BoxText(ByVal form As Form) As String
            If form.GetType().Name <> "MessageBoxForm" Then Return ""
            Return CStr(form.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form))
        End Function

        Private Sub Press(ByVal form As Form, ByVal nameOrText As String)
            CType(All(form).First(Function(c) TypeOf c Is Button AndAlso (c.Name = nameOrText OrElse c.Text = nameOrText)), Button).PerformClick()
        End Sub

        Private Function All(ByVal parent As Control) As IEnumerable(Of Control)
            Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(All(c)))
        End Function
    End Module

    ''' <summary>
    ''' The tools of the Japanese plan: risers, up/downs and header joints from the plan toolbox, the
    ''' canvas menu's jobs on them and on tubes, Edit > Property and the room manager, each dialog
    ''' answered as a user would.
    ''' </summary>
    <Collection("FixedDatas")>
    Public Class PlanToolJobsTests

        <Fact>
        Public Sub AFreeRiserPairsTwoFloorsABranchedRiserReachesTheThirdAndTheRiserPropertySetsItsHeight()
            Dim free As New List(Of String), branched As New List(Of String), height As Decimal = -1
            PlanSession.Run(3, Sub(s)
                                   PlanSession.PlaceUnits(s, 1)
                                   s.Wrapper.StartUserShapeMode(ToolboxNode(s, ObjectTypeKeys.ライザー))
                                   s.Click(New SdoPoint(10000, 9000))
                                   free.AddRange(s.System.Risers.Cast(Of Riser)().Select(Function(r) r.Floor.FloorName & ">" & r.ConnectedRiser.Floor.FloorName))
                                   Dim riser As Riser = s.System.Risers.Cast(Of Riser)().First(Function(r) r.Floor Is s.System.ActiveFloor)
                                   ' The riser is picked on its ring for the canvas menu's branched riser, and again for Edit > Property.
                                   s.Page.ZoomArea(New SdoRectRegion(riser.Shape.Pin.X - 400, riser.Shape.Pin.Y - 400, riser.Shape.Pin.X + 400, riser.Shape.Pin.Y + 400))
                                   s.Click(New SdoPoint(riser.Shape.Pin.X - 100, riser.Shape.Pin.Y))
                                   s.Window.addRiserBranchSetToolStripMenuItem.PerformClick()
                                   branched.AddRange(s.System.Risers.Cast(Of Riser)().Skip(2).Select(Function(r) r.Floor.FloorName & " " & r.State.ToString()))
                                   s.Page._windowPictureBox_PreviewKeyDown(Nothing, New PreviewKeyDownEventArgs(Keys.Escape))
                                   s.Click(New SdoPoint(riser.Shape.Pin.X - 100, riser.Shape.Pin.Y))
                                   s.Menu("editPropertyMenuItem")
                                   height = CDec(riser.HeightAboveFloor)
                               End Sub,
                               Function(form, posted)
                                   If Not TypeOf form Is RiserPropertyDialog Then Return False
                                   Dim dialog As RiserPropertyDialog = CType(form, RiserPropertyDialog)
                                   If dialog.CheckedFloor Is Nothing Then
                                       dialog.floorListView.Items(0).Checked = True
                                   Else
                                       ' An existing riser's dialog shows its floor checked; its height is entered.
                                       dialog.AboveHeightDirectInput = True
                                       dialog.AbobeFloor = 1.2
                                   End If
                                   dialog.okButton.PerformClick()
                                   Return True
                               End Function)

            ' From 3F to the first floor offered (2F), then from that riser to the floor left (1F), through a middle riser on 2F only.
            Assert.Equal({"3F>2F", "2F>3F"}, free)
            Assert.Equal({"1F 下階", "2F 中間階", "3F 上階"}, branched.OrderBy(Function(r) r))
            Assert.Equal(1.2D, height)
        End Sub

        <Fact>
        Public Sub AnUpDownPlacedOnAPlanTubeTakesItsDialogHeightAndItsPropertyTurnsItIntoAFall()
            Dim placed As String = "", edited As String = "", onTube As Boolean
            PlanSession.Run(2, Sub(s)
                                   PlanSession.PlaceUnits(s, 1)
                                   s.Menu("toolAutoTubingMenuItem")
                                   Dim tube As Tube = s.System.Tubes.ItemAt(0)
                                   Dim a As SdoPoint = tube.Shape.Vertexes.Item(2), b As SdoPoint = tube.Shape.Vertexes.Item(3)
                                   Dim at As New SdoPoint((a.X + b.X) / 2, (a.Y + b.Y) / 2)
                                   ' Zoomed in, as the symbol must be dropped on the tube's line.
                                   s.Page.ZoomArea(New SdoRectRegion(at.X - 200, at.Y - 200, at.X + 200, at.Y + 200))
                                   s.Wrapper.StartUserShapeMode(ToolboxNode(s, ObjectTypeKeys.立上り立下がり))
                                   s.Click(at)
                                   s.Page._windowPictureBox_PreviewKeyDown(Nothing, New PreviewKeyDownEventArgs(Keys.Escape))
                                   Dim ud As UpDown = s.System.UpDowns.ItemAt(0)
                                   placed = ud.UpDownType.ToString() & " " & ud.UpDownHeight
                                   onTube = Enumerable.Range(0, tube.Shape.Vertexes.Count).Any(Function(k) tube.Shape.Vertexes.Item(k).Identical(ud.Shape.Pin))
                                   ' Its own texts cover the symbol, so it is taken with a selection box, then Edit > Property.
                                   WindowViewTests.Drag(s.Page, New SdoPoint(at.X - 120, at.Y + 400), New SdoPoint(at.X + 120, at.Y - 120))
                                   s.Menu("editPropertyMenuItem")
                                   edited = ud.UpDownType.ToString() & " " & ud.UpDownHeight & " " & s.Page.Shapes.Contains(ud.Shape)
                               End Sub,
                               Function(form, posted)
                                   If Not TypeOf form Is UpDownPropertyDialog Then Return False
                                   Dim dialog As UpDownPropertyDialog = CType(form, UpDownPropertyDialog)
                                   dialog.UpDownHeight = If(dialog.UpDownHeight = 0, 1.5D, -2D)
                                   dialog.okButton.PerformClick()
                                   Return True
                               End Function)

            Assert.Equal("立上り 1.50", placed)
            Assert.True(onTube)
            Assert.Equal("立下がり -2.00 True", edited)
        End Sub

        <Fact>
        Public Sub AHeaderJointsAutomaticTubingJoinsTheSelectedIndoorUnitsToItsOutletsOnTheFloor()
            Dim tubes As New List(Of String), errors As Integer = -1
            PlanSession.Run(2, Sub(s)
                                   PlanSession.PlaceUnits(s, 2)
                                   s.Wrapper.StartUserShapeMode(ToolboxNode(s, ObjectTypeKeys.ヘッダー))
                                   s.Click(New SdoPoint(5500, 6500))
                                   s.Page._windowPictureBox_PreviewKeyDown(Nothing, New PreviewKeyDownEventArgs(Keys.Escape))
                                   Dim header As HeaderJoint = s.System.HeaderJoints.ItemAt(0)
                                   s.Page.Selection.Add(header.Shape)
                                   For Each iu As IndoorUnit In s.System.IndoorUnits
                                       s.Page.Selection.Add(iu.Shape)
                                   Next
                                   s.Window.popupAutoHeaderJointTubingMenuItem.PerformClick()
                                   tubes.AddRange(s.System.Tubes.Cast(Of Tube)().Select(Function(t) String.Format("{0} {1}>{2} {3}", t.Floor.FloorName, t.InItems(0).GetType().Name, t.OutItems(0).GetType().Name,
                                       Enumerable.Range(2, 4).First(Function(k) header.Shape.FunctionPoints(k).Location.Identical(t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 1))))))
                                   ' The main tube drawn by hand from the outdoor unit to the header's inlet completes the system.
                                   Dim inlet As SdoPoint = header.Shape.FunctionPoints(0).Location, ou As SdoPoint = s.System.OutdoorUnits.ItemAt(0).Shape.Pin
                                   s.Menu("editInputFreeAngleLineMenuItem")
                                   For Each at As SdoPoint In {ou, New SdoPoint(inlet.X - 500, ou.Y), New SdoPoint(inlet.X - 500, inlet.Y), inlet}
                                       s.Click(at)
                                   Next
                                   s.Page._windowPictureBox_PreviewKeyDown(Nothing, New PreviewKeyDownEventArgs(Keys.Enter))
                                   errors = s.System.ErrorLists.Count
                               End Sub)

            ' Left to right, the indoor units take the header's first outlets.
            Assert.Equal({"2F HeaderJoint>IndoorUnit 2", "2F HeaderJoint>IndoorUnit 3"}, tubes)
            Assert.Equal(0, errors)
        End Sub

        <Fact>
        Public Sub ABendPointIsAddedWhereTheCursorIsOnAPlanTubeAndRemovedAgain()
            Dim counts As New List(Of Integer), added As Boolean, enabled As New List(Of Boolean)
            PlanSession.Run(2, Sub(s)
                                   PlanSession.PlaceUnits(s, 1)
                                   s.Menu("toolAutoTubingMenuItem")
                                   Dim line As SdoShape = s.System.Tubes.ItemAt(0).Shape
                                   Dim at As New SdoPoint(line.Vertexes.Item(2).X, (line.Vertexes.Item(2).Y + line.Vertexes.Item(3).Y) / 2)
                                   s.Page.ZoomArea(New SdoRectRegion(at.X - 200, at.Y - 200, at.X + 200, at.Y + 200))
                                   ' The canvas menu acts where the cursor stood when it opened.
                                   Cursor.Position = s.Page.OwnerContainer.PointToScreen(s.Page.ScreenDevice.GetDevicePoint(at))
                                   counts.Add(line.Vertexes.Count)
                                   s.Window.RefreshEditMenuEnabled()
                                   s.Window.popupAddBendPointToolStripMenuItem.PerformClick()
                                   counts.Add(line.Vertexes.Count)
                                   ' On the tube's line, within a screen pixel of the cursor.
                                   added = Math.Abs(line.Vertexes.Item(3).X - at.X) < 0.001 AndAlso Math.Abs(line.Vertexes.Item(3).Y - at.Y) < 2
                                   s.Window.RefreshEditMenuEnabled()
                                   enabled.Add(s.Window.popupAddBendPointToolStripMenuItem.Enabled)
                                   enabled.Add(s.Window.popupRemoveBendPointToolStripMenuItem.Enabled)
                                   s.Window.popupRemoveBendPointToolStripMenuItem.PerformClick()
                                   counts.Add(line.Vertexes.Count)
                               End Sub)

            Assert.Equal({6, 7, 6}, counts)
            Assert.True(added)
            ' On the new bend point only its removal is offered.
            Assert.Equal({False, True}, enabled)
        End Sub

        <Fact>
        Public Sub ATubeLengthEnteredInItsDialogStandsAsADirectInput()
            Dim length As Double, direct As Boolean, shown As Double
            PlanSession.Run(2, Sub(s)
                                   PlanSession.PlaceUnits(s, 1)
                                   s.Menu("toolAutoTubingMenuItem")
                                   Dim tube As Tube = s.System.Tubes.ItemAt(0)
                                   Dim at As New SdoPoint(tube.Shape.Vertexes.Item(2).X, (tube.Shape.Vertexes.Item(2).Y + tube.Shape.Vertexes.Item(3).Y) / 2)
                                   s.Page.ZoomArea(New SdoRectRegion(at.X - 200, at.Y - 200, at.X + 200, at.Y + 200))
                                   s.Page._windowPictureBox_PreviewKeyDown(Nothing, New PreviewKeyDownEventArgs(Keys.Escape))
                                   s.Click(at)
                                   s.Window.popupInputLengthMenuItem.PerformClick()
                                   length = tube.Length
                                   direct = tube.IsDirectInput
                               End Sub,
                               Function(form, posted)
                                   If Not TypeOf form Is InputTubeLengthDialog Then Return False
                                   Dim dialog As InputTubeLengthDialog = CType(form, InputTubeLengthDialog)
                                   shown = dialog.TubeLength
                                   dialog.TubeLength = 12.5
                                   dialog.okButton.PerformClick()
                                   Return True
                               End Function)

            ' The dialog showed the drawn length (6.98 m); the entered one replaces it.
            Assert.Equal(6.98, shown)
            Assert.Equal(12.5, length)
            Assert.True(direct)
        End Sub

        <Fact>
        Public Sub TheRoomManagerAddsMovesAndRemovesRoomsAndGivesThemTheirFloors()
            Dim rooms As New List(Of String)
            PlanSession.Run(2, Sub(s)
                                   s.Menu("editRoomManagerMenuItem")
                                   rooms.AddRange(s.Root.ActiveDocument.Rooms.Cast(Of Room)().Select(Function(r) r.RoomName & "@" & If(r.Floor Is Nothing, "", r.Floor.FloorName)))
                               End Sub,
                               Function(form, posted)
                                   If Not TypeOf form Is RoomManagerDialog Then Return False
                                   If Not posted.Add(form) Then Return True
                                   Dim dialog As RoomManagerDialog = CType(form, RoomManagerDialog)
                                   For i As Integer = 1 To 3
                                       dialog.addRoomToolStripButton.PerformClick()
                                   Next
                                   ' The second room goes on the first floor listed (2F) and moves to the top; the third is removed.
                                   dialog.mainGrid(2, 2) = 1
                                   dialog.mainGrid.Select(2, 1)
                                   dialog.moveUpToolStripButton.PerformClick()
                                   dialog.mainGrid.Select(3, 1)
                                   dialog.removeRoomToolStripButton.PerformClick()
                                   CType(form.Controls.Find("okButton", True)(0), Button).PerformClick()
                                   Return True
                               End Function)

            Assert.Equal({"ルーム(1)@2F", "ルーム@"}, rooms)
        End Sub

        <Fact>
        Public Sub AFloorPagesFirstEditUndoneCanBeRedoneWhetherItDeletedOrPlacedAUnit()
            Dim counts As New List(Of Integer)
            PlanSession.Run(2, Sub(s)
                                   PlanSession.PlaceUnits(s, 2)
                                   SchematicDrawingJobsTests.DeleteUndoRedo(s, PlanSession.IndoorAt(1), counts)
                                   ' Automatic tubing again, then a placed unit is the floor page's first edit.
                                   s.Menu("toolAutoTubingMenuItem")
                                   s.Wrapper.StartUserShapeMode(FixedDatas.IndoorUnits.Cast(Of FixedIndoorUnit)().First(Function(u) u.ModelName = "AI-056C"))
                                   s.Click(PlanSession.IndoorAt(2))
                                   counts.Add(s.System.IndoorUnits.Count)
                                   For Each item As String In {"editUndoMenuItem", "editRedoMenuItem"}
                                       s.Menu(item)
                                       counts.Add(s.System.IndoorUnits.Count)
                                   Next
                               End Sub)

            Assert.Equal({1, 2, 1, 2, 1, 2}, counts)
        End Sub

        ''' <summary>
        ''' A plan system of an ice storage division with its storage unit at the end of the main
        ''' tube from the outdoor unit (the single-storage path). The plan toolbox's ice unit lands
        ''' as a bare symbol, so the test gives it its unit and its two side points, as a pasted one
        ''' has; the connection refresh read the empty outputs of the main outlet and threw.
        ''' </summary>
        <Fact>
        Public Sub APlanIceUnitAtTheEndOfTheMainTubeFromTheOutdoorUnitIsLinkedBetweenItsTwoTubes()
            Dim links As New List(Of String)
            PlanSession.Run(2, Sub(s)
                                   s.Wrapper.StartUserShapeMode(FixedDatas.OutdoorUnits.Cast(Of FixedOutdoorUnit)().First(Function(u) u.ModelName = "AXI-224M"))
                                   s.Click(PlanSession.OutdoorAt)
                                   s.Wrapper.StartUserShapeMode(FixedDatas.IndoorUnits.Cast(Of FixedIndoorUnit)().First(Function(u) u.ModelName = "AI-056C"))
                                   s.Click(PlanSession.IndoorAt(1))
                                   Dim master As FixedIceThermalStorageUnit = FixedDatas.IceThermalStorageUnits.Cast(Of FixedIceThermalStorageUnit)().First()
                                   Dim shape As SdoShape = s.Wrapper.SpgAddSdoImageShape(s.Page.Shapes, New SdoPoint(9000, 7000), New SdoSize(600, 600), s.Root.ImageManager.GetImage(master.ImageKey), ObjectTypeKeys.氷蓄熱ユニット, ReservedLayerKeys.Unit, master.ImageKey)
                                   shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, 8700, 7000, 0, False, False, "")
                                   shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, 9300, 7000, 0, False, False, "")
                                   Dim ice As IceThermalStorageUnit = s.System.IceThermalStorageUnits.Add
                                   ice.Master = master
                                   ice.Floor = s.System.ActiveFloor
                                   ice.Shape = shape
                                   shape.Tag = ice
                                   Dim ou As OutdoorUnit = s.System.OutdoorUnits.ItemAt(0), iu As IndoorUnit = s.System.IndoorUnits.ItemAt(0)
                                   For Each line As SdoPoint() In {New SdoPoint() {ou.Shape.Pin, New SdoPoint(8700, ou.Shape.Pin.Y), New SdoPoint(8700, 7000)},
                                                                   New SdoPoint() {New SdoPoint(9300, 7000), New SdoPoint(9300, iu.Shape.Pin.Y), iu.Shape.Pin}}
                                       s.Menu("editInputFreeAngleLineMenuItem")
                                       For Each at As SdoPoint In line
                                           s.Click(at)
                                       Next
                                       s.Page._windowPictureBox_PreviewKeyDown(Nothing, New PreviewKeyDownEventArgs(Keys.Enter))
                                   Next
                                   For Each items As ArrayList In {ou.OutItems, ice.InItems, ice.OutItems, iu.InItems}
                                       links.Add(String.Join(",", items.Cast(Of Object)().Select(Function(o) o.GetType().Name)))
                                   Next
                               End Sub)

            ' The outdoor unit feeds the ice unit, which feeds the indoor unit, each through one tube.
            Assert.Equal({"Tube", "Tube", "Tube", "Tube"}, links)
        End Sub

        ''' <summary>The tag of the plan toolbox's node for a riser, an up/down or a header joint.</summary>
        Private Shared Function ToolboxNode(ByVal s As JapaneseSession, ByVal type As ObjectTypeKeys) As ShapeTagItem
            Dim nodes As IEnumerable(Of TreeNode) = s.Find(Of TreeView)("equipmentTreeView").Nodes.Cast(Of TreeNode)()
            Return nodes.SelectMany(Function(n) n.Nodes.Cast(Of TreeNode)()).Select(Function(n) TryCast(n.Tag, ShapeTagItem)).First(Function(t) t IsNot Nothing AndAlso t.ItemType = type)
        End Function

    End Class

End Namespace
