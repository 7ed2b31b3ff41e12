Imports System.Reflection
Imports System.Windows.Forms
Imports Belnedex.DrawingObjects
Imports Lorvolin
Imports Lorvolin.DialogObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects

Namespace DrawingJobsTests

    ''' <summary>
    ''' The drawing jobs of the Japanese edition, from its start: a new schematic project, units
    ''' placed from the toolbox's masters and tubes drawn on the page as the mouse does it, then
    ''' the edit, size-up and error-check steps the program runs after every edit.
    ''' </summary>
    <Collection("FixedDatas")>
    Public Class SchematicDrawingJobsTests

        ' Cell centres of the canvas (200 units a cell): the outdoor unit above, three indoor units below.
        Private Shared ReadOnly OutdoorAt As New SdoPoint(300, 700)
        Private Shared ReadOnly IndoorAt As SdoPoint() = {New SdoPoint(300, 300), New SdoPoint(700, 300), New SdoPoint(900, 300)}

        <Fact>
        Public Sub TubesDrawnBetweenAnOutdoorUnitTwoBranchesAndThreeIndoorUnitsGetTheMasterDataSizes()
            Dim system As TubingSystem = Nothing
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(3)
                                    s.DrawLine(OutdoorAt, New SdoPoint(300, 450))
                                    s.DrawLine(New SdoPoint(300, 450), IndoorAt(0))
                                    s.DrawLine(New SdoPoint(300, 450), New SdoPoint(700, 450))
                                    s.DrawLine(New SdoPoint(700, 450), IndoorAt(1))
                                    s.DrawLine(New SdoPoint(700, 450), New SdoPoint(900, 450), IndoorAt(2))
                                    system = s.System
                                End Sub)

            Assert.Equal(2, system.Branches.Count)
            Assert.Equal(5, system.Tubes.Count)
            For Each tb As Tube In system.Tubes
                Dim upstream As Object = tb.InItems(0)
                Dim downstream As Object = tb.OutItems(0)
                If TypeOf upstream Is OutdoorUnit Then
                    ' The main tube takes the outdoor unit's own sizes (AX-224M: 19.05 / 9.52).
                    Dim master As FixedOutdoorUnit = CType(upstream, OutdoorUnit).Master
                    Assert.Equal(master.GasPipeSize, tb.Master.GasPipeSize)
                    Assert.Equal(master.LiquidPipeSize, tb.Master.LiquidPipeSize)
                ElseIf TypeOf downstream Is IndoorUnit Then
                    ' A tube to an indoor unit takes that unit's sizes (AI-056C: 12.7 / 6.35).
                    Dim master As FixedIndoorUnit = CType(downstream, IndoorUnit).Master
                    Assert.Equal(master.GasPipeSize, tb.Master.GasPipeSize)
                    Assert.Equal(master.LiquidPipeSize, tb.Master.LiquidPipeSize)
                Else
                    ' Between the branches: 2 x 5.6 kW downstream, the 7.1 kW row of Size Branch to Branch.
                    Assert.Equal(15.88D, tb.Master.GasPipeSize)
                    Assert.Equal(9.52D, tb.Master.LiquidPipeSize)
                End If
            Next
        End Sub

        ''' <summary>
        ''' A tube drawn from the second indoor unit to the middle of the first unit's tube splits that tube
        ''' there; undone and redone, both pieces are back as split. (The piece split off was recorded
        ''' before it had its vertices, and came back empty.)
        ''' </summary>
        <Fact>
        Public Sub ABranchDrawnToTheMiddleOfATubeIsRedoneToItsPieces()
            Dim tubes As New List(Of String)
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(2)
                                    s.DrawLine(OutdoorAt, IndoorAt(0))
                                    ' Zoomed in, the line's last click lands on the tube.
                                    s.Page.ZoomArea(New SdoRectRegion(200, 300, 800, 700))
                                    s.DrawLine(IndoorAt(1), New SdoPoint(700, 500), New SdoPoint(300, 500))
                                    ' The page's own undo and redo, as Edit > Undo and Redo run them.
                                    For Each [step] As Action In {Sub() Return, AddressOf s.Page.Undo, AddressOf s.Page.Redo}
                                        [step]()
                                        tubes.Add(String.Join(" ", s.System.Tubes.Cast(Of Tube)().OrderBy(Function(t) t.Shape.Key).Select(Function(t) String.Join(";", Enumerable.Range(0, t.Shape.Vertexes.Count).Select(Function(k) t.Shape.Vertexes.Item(k).X & "," & t.Shape.Vertexes.Item(k).Y)))))
                                    Next
                                End Sub)

            Assert.Equal(3, tubes(0).Split(" "c).Length)
            Assert.Equal(tubes(0), tubes(2))
        End Sub

        <Fact>
        Public Sub AnOverLongTubeRaisesItsErrorInTheListAndShorteningItClearsIt()
            Dim listed As New List(Of Integer)
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(1)
                                    s.DrawLine(OutdoorAt, IndoorAt(0))
                                    For Each length As Double In {200, 30}
                                        ' AX-224M allows 150 m of piping.
                                        s.System.Tubes.ItemAt(0).Length = length
                                        s.Wrapper.SetRefreshFlg_All(True)
                                        s.Wrapper.AfterEditProcedure(False, Nothing, Nothing)
                                        listed.Add(s.System.ErrorLists.Cast(Of ErrorListItem)().Count(Function(item) item.ErrorTypeKey = ErrorListTypeKeys.最大配管長))
                                        listed.Add(s.Find(Of ListView)("errorListView").Items.Count)
                                    Next
                                End Sub)

            ' The error list shows one row more while the tube is too long (the single indoor unit's low capacity ratio stays listed).
            Assert.Equal(1, listed(0))
            Assert.Equal(0, listed(2))
            Assert.Equal(listed(3) + 1, listed(1))
        End Sub

        <Fact>
        Public Sub ACopiedIndoorUnitPastesAsANewUnitAndUndoAndRedoTakeItAwayAndBack()
            Dim counts As New List(Of Integer)
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(1)
                                    s.Page.Selection.Add(s.System.IndoorUnits.ItemAt(0).Shape)
                                    s.Menu("editCopyMenuItem")
                                    s.Menu("editPasteMenuItem")
                                    s.Click(IndoorAt(1))
                                    counts.Add(s.System.IndoorUnits.Count)
                                    s.Menu("editUndoMenuItem")
                                    counts.Add(s.System.IndoorUnits.Count)
                                    s.Menu("editRedoMenuItem")
                                    counts.Add(s.System.IndoorUnits.Count)
                                    counts.Add(s.Page.Shapes.Cast(Of SdoShape)().Count(Function(shape) TypeOf shape.Tag Is IndoorUnit))
                                End Sub)

            Assert.Equal({2, 1, 2, 2}, counts)
        End Sub

        <Fact>
        Public Sub TheFirstEditAfterAutomaticTubingUndoneCanBeRedone()
            Dim counts As New List(Of Integer)
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(3)
                                    DeleteUndoRedo(s, IndoorAt(2), counts)
                                End Sub)

            Assert.Equal({2, 3, 2}, counts)
        End Sub

        <Fact>
        Public Sub ADeleteTakingATubesSizeTextWithoutTheTubeIsRefusedWholeAndKeepsTheUnitItTook()
            Dim counts As New List(Of Integer)
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(2)
                                    s.Menu("toolAutoTubingMenuItem")
                                    ' The size text of the main tube, which stays, then an indoor unit: the page hands the unit over first.
                                    Dim main As Tube = s.System.Tubes.Cast(Of Tube)().First(Function(t) TypeOf t.InItems(0) Is OutdoorUnit)
                                    JapaneseEditingTests.SchematicEditingJobsTests.SelectShapes(s, main.SizeText.Shape, s.System.IndoorUnits.ItemAt(0).Shape)
                                    s.Menu("editDeleteMenuItem")
                                    counts.Add(s.System.IndoorUnits.Count)
                                    counts.Add(s.Page.Shapes.Cast(Of SdoShape)().Count(Function(shape) TypeOf shape.Tag Is IndoorUnit))
                                End Sub)

            Assert.Equal({2, 2}, counts)
        End Sub

        ''' <summary>
        ''' Automatic tubing clears the history, so the delete of the unit clicked at is the page's first
        ''' edit; the Normal mode ends the unit placing, as picking a tool does, so the click selects. The
        ''' indoor-unit count after the delete, its undo and its redo is added to counts.
        ''' </summary>
        Friend Shared Sub DeleteUndoRedo(ByVal s As JapaneseSession, ByVal at As SdoPoint, ByVal counts As List(Of Integer))
            s.Menu("toolAutoTubingMenuItem")
            s.Wrapper.SdoWrapperActionMode = PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal
            s.Click(at)
            For Each item As String In {"editDeleteMenuItem", "editUndoMenuItem", "editRedoMenuItem"}
                s.Menu(item)
                counts.Add(s.System.IndoorUnits.Count)
            Next
        End Sub

        <Fact>
        Public Sub AutomaticTubingConnectsEveryPlacedUnit()
            Dim system As TubingSystem = Nothing
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(3)
                                    s.Menu("toolAutoTubingMenuItem")
                                    system = s.System
                                End Sub)

            Assert.Equal(3, system.IndoorUnits.Count)
            Assert.NotEmpty(system.OutdoorUnits.ItemAt(0).OutItems)
            For Each iu As IndoorUnit In system.IndoorUnits
                Assert.IsType(Of Tube)(iu.InItems(0))
            Next
            Assert.Equal(2, system.Branches.Count)
        End Sub

        <Fact>
        Public Sub ALineDraggedOnAPageWithoutUnitsMovesAlone()
            Dim starts As New List(Of Double)
            JapaneseSession.Run(Sub(s)
                                    ' The page's first click ends the line input it starts, so one click on the empty page goes first.
                                    s.Click(New SdoPoint(100, 100))
                                    s.DrawLine(New SdoPoint(300, 300), New SdoPoint(300, 500))
                                    s.DrawLine(New SdoPoint(700, 300), New SdoPoint(700, 500))
                                    ' The Normal mode ends the line input, as picking a tool does; then the first tube is pressed, moved
                                    ' 200 to the right with the button held, and let go.
                                    s.Wrapper.SdoWrapperActionMode = PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal
                                    ViewJobsTests.WindowViewTests.Drag(s.Page, New SdoPoint(300, 350), New SdoPoint(500, 350))
                                    For Each tb As Tube In s.System.Tubes
                                        starts.Add(tb.Shape.Vertexes.Item(0).X)
                                    Next
                                End Sub)

            starts.Sort()
            Assert.Equal({500.0, 700.0}, starts)
        End Sub

        ''' <summary>
        ''' Control wires meeting in a T 90 below an indoor unit, the upright leg ending on the unit, and
        ''' a wire away from them drawn before that leg: the control-wire refresh moves the right leg's end
        ''' 30 to the right and runs it from the unit, and joins the left leg and the upright one into one
        ''' wire. (The wire away from the T, with no end there, was taken as its left leg: nothing joined.)
        ''' </summary>
        <Fact>
        Public Sub AControlWireTBelowAUnitJoinsItsLeftAndUprightLegsWhenAnotherWireLiesAwayFromIt()
            Dim wires As New List(Of String)
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(1)
                                    Dim t As New SdoPoint(300, 390)
                                    For Each points As SdoPoint() In {({t, New SdoPoint(500, 390)}), ({New SdoPoint(100, 390), t}), ({New SdoPoint(1000, 900), New SdoPoint(1100, 900)}), ({t, IndoorAt(0)})}
                                        Dim wire As SdoPolylineShape = s.Page.Shapes.AddRightAnglePolylineShape(PpgGlobalModule.ReservedLayerKeys.ControlWiring)
                                        For Each point As SdoPoint In points
                                            wire.Vertexes.Add(point)
                                        Next
                                        wire.Refresh()
                                        s.Wrapper.AddControlWireByShape(wire)
                                    Next
                                    s.System.Drawing.RefreshControlWire()
                                    For Each wire As ControlWire In s.System.ControlWires
                                        wires.Add(String.Join(";", Enumerable.Range(0, wire.Shape.Vertexes.Count).Select(Function(k) wire.Shape.Vertexes.Item(k).X & "," & wire.Shape.Vertexes.Item(k).Y)))
                                    Next
                                End Sub)

            Assert.Equal({"300,300;330,390;500,390", "100,390;300,390;300,300", "1000,900;1100,900"}, wires.ToArray())
        End Sub

    End Class

    ''' <summary>
    ''' Runs Root_JP as Program_JP.Main does, on the edition's shipped data and new settings; once
    ''' the main window is up it makes a new schematic project through File > New (its dialog
    ''' answered with OK), runs the job, and leaves through File > Exit. Root.Run reads the text
    ''' master and SystemData.xml next to the running executable, so they are put there for the
    ''' run. A confirmation is answered Yes; any other window fails the test.
    ''' </summary>
    Friend Module SessionWindows
        ''' <summary>
        ''' Stops the main window's timers: the window never disposes its components (the program
        ''' ends with it), so its memory-figure timer, a full collection each second, would tick on
        ''' through every later test of the run and slow it to a standstill.
        ''' </summary>
        Public Sub StopTimers(ByVal window As MainWindow)
            If window Is Nothing Then Return
            For Each field As FieldInfo In GetType(MainWindow).GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).Where(Function(f) f.FieldType Is GetType(Timer))
                CType(field.GetValue(window), Timer)?.Dispose()
            Next
        End Sub

        ''' <summary>
        ''' After a run: disposes the top-level windows it left besides the closed main window (menu
        ''' drop-downs, context menus, tool tips, forms); each would keep its X window and the whole
        ''' session alive.
        ''' </summary>
        Public Sub Release()
            Dim windows As Collections.Hashtable = CType(GetType(NativeWindow).GetField("window_collection", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), Collections.Hashtable)
            For Each window As Object In windows.Values.Cast(Of Object)().ToList()
                Dim owner As Control = CType(window.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(window), Control)
                If owner IsNot Nothing AndAlso owner.Parent Is Nothing AndAlso owner.GetType() IsNot GetType(Control) Then owner.Dispose()
            Next
        End Sub

        ''' <summary>Clicks a menu item of the main window, wherever it sits in the menus.</summary>
        Public Sub Menu(ByVal window As MainWindow, ByVal name As String)
            Dim items As New List(Of ToolStripItem)(CType(window.Controls.Find("mainMenuStrip", True)(0), MenuStrip).Items.Cast(Of ToolStripItem)())
            Do
                Dim item As ToolStripItem = items.FirstOrDefault(Function(i) i.Name = name)
                If item IsNot Nothing Then item.PerformClick() : Return
                items = items.OfType(Of ToolStripMenuItem)().SelectMany(Function(i) i.DropDownItems.Cast(Of ToolStripItem)()).ToList()
            Loop While items.Count > 0
            Throw New ArgumentException(name)
        End Sub
    End Module

    ''' <summary>
    ''' The steps of a session, posted one by one onto the main window from a timer, and File > Exit
    ''' after them. A step is posted only once the one before has returned and no other window is
    ''' open, so it runs in the main window's own loop: Mono ends Application.Run only when the main
    ''' window closes from that loop. (A job posted while File > New still waited in the modal loop
    ''' of a dialog just answered ran there, and its exit left the loop waiting for good.) Past two
    ''' minutes the failure is noted, the other windows are closed every ten seconds, and the exit
    ''' is the next step.
    ''' </summary>
    Friend Class SessionSteps
        Public ReadOnly Failures As New List(Of String)
        Private _ticks As Integer
        Private _step As Integer
        Private _running As Boolean

        ''' <summary>A started timer running the action; a failure is noted, never thrown, as Mono never ticks a timer again whose tick threw.</summary>
        Public Function Start(ByVal interval As Integer, ByVal action As Action) As Timer
            Dim timer As New Timer With {.Interval = interval}
            AddHandler timer.Tick, Sub() Note(action)
            timer.Start()
            Return timer
        End Function

        ''' <summary>Runs on every tick, also inside the modal loops the steps open.</summary>
        Public Sub Drive(ByVal root As Root, ParamArray ByVal steps As Action())
            _ticks += 1
            If _ticks = 480 Then Failures.Add("no exit within two minutes")
            If _ticks >= 480 AndAlso _ticks Mod 40 = 0 Then
                For Each form As Form In Application.OpenForms.Cast(Of Form)().Reverse().ToList()
                    If form IsNot root.MainWindow Then form.Close()
                Next
            End If
            Dim window As MainWindow = root.MainWindow
            StopTimers(window)
            If _running OrElse window Is Nothing OrElse Not window.Visible OrElse Application.OpenForms.Count > 1 Then Return
            If _ticks >= 480 Then _step = steps.Length
            If _step > steps.Length Then Return
            ' The new project is never saved, so the exit asks nothing.
            Dim [step] As Action = If(_step < steps.Length, steps(_step), Sub()
                                                                               GetType(MainWindow).GetField("_documentCloseValidationCancel", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(window, True)
                                                                               Menu(window, "fileExitMenuItem")
                                                                           End Sub)
            _step += 1
            _running = True
            window.BeginInvoke(New MethodInvoker(Sub()
                                                     Note([step])
                                                     _running = False
                                                 End Sub))
        End Sub

        Private Sub Note(ByVal action As Action)
            Try
                action()
            Catch ex As Exception
                Failures.Add(ex.ToString())
            End Try
        End Sub
    End Class

    Friend Class JapaneseSession
        Public Root As Root
        Public Window As MainWindow
        ''' <summary>Answers a dialog a job opens (True when it did); other windows go on as below.</summary>
        Public Shared Answer As Func(Of Form, Boolean)
        Private ReadOnly _steps As New SessionSteps
        Private ReadOnly _failures As List(Of String) = _steps.Failures
        ''' <summary>The button texts a confirmation is answered with.</summary>
        Public Answers As String() = {"Yes", "はい"}

        Public Shared Sub Run(ByVal job As Action(Of JapaneseSession))
            Dim data As String = Path.Combine(MasterDataTests.ShippedData.RepositoryFolder(), "003_Lorvolin", "src", "Data")
            Dim placed As List(Of String) = MasterDataTests.ShippedData.PlaceNextToTestHost("003_Lorvolin")
            Dim rra As New RootRunArgs With {.ObjectCreator = New ObjectCreator_JP(Nothing), .MaxAddChargeCount = 6, .MaxSizeUpIndex = 6, .HRBoxSizeUpIndex = 6,
                .MasterDataBasePath = Path.Combine(data, "MasterData", "master.mdb"), .PictureTopFolder = Path.Combine(data, "Pictures"), .CADDataTopFolder = Path.Combine(data, "DxfData"),
                .NewSystemBaseName = "系統", .DataSet = "Japanese_Lorvolin", .DefaultFileExtension = ".ppg40jp",
                .NormalTextBaseHeight = 18, .InfomationTextBaseHeight = 18, .DebugTextBaseHeight = 15, .InformationFontName = "MS UI Gothic", .InformationFontSize = 9.0F}
            rra.MasterDataExcelFilePath = rra.MasterDataBasePath
            Dim settings As String = Environment.GetEnvironmentVariable("XDG_DATA_HOME")
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Path.GetTempPath(), "Lorvolin.Tests." & Guid.NewGuid().ToString("N")))
            ' A window an earlier run left open would stand in this run's way.
            For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                form.Dispose()
            Next
            Dim session As New JapaneseSession With {.Root = New Root_JP({""})}
            ' The answers take a timer of their own, as Mono holds a timer while its tick runs.
            Using timer As Timer = session._steps.Start(250, Sub() session.Drive(job)), answerer As Timer = session._steps.Start(250, AddressOf session.Reply)
                Try
                    session.Root.Run(rra)
                Finally
                    Answer = Nothing
                    Release()
                    Environment.SetEnvironmentVariable("XDG_DATA_HOME", settings)
                    MasterDataTests.ShippedData.Remove(placed)
                End Try
            End Using
            Assert.Empty(session._failures)
        End Sub

        Private Sub Drive(ByVal job As Action(Of JapaneseSession))
            Window = Root.MainWindow
            _steps.Drive(Root, Sub() Menu("fileNewMenuItem"), Sub() job(Me))
        End Sub

        ' Answers the first window open besides the main window, one a tick.
        Private Sub Reply()
            For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                If TypeOf form Is MainWindow OrElse TypeOf form Is SplashScreen Then Continue For
                Dim buttons As List(Of Button) = Controls(Of Button)(form)
                If Answer IsNot Nothing AndAlso Answer(form) Then
                ElseIf form.GetType().Name = "filePropertyDialog" Then
                    buttons.First(Function(b) b.Name = "okButton").PerformClick()
                ElseIf buttons.Any(Function(b) Answers.Any(Function(a) b.Text.Contains(a))) Then
                    buttons.First(Function(b) Answers.Any(Function(a) b.Text.Contains(a))).PerformClick()
                Else
                    _failures.Add(form.GetType().Name & ": " & form.Text & " " & String.Join(" ", Controls(Of Control)(form).Select(Function(c) c.Text)))
                    form.Close()
                End If
                Return
            Next
        End Sub

        Public ReadOnly Property Wrapper As PPGDSSdoWrapper
            Get
                Return Window.SdoWrapper
            End Get
        End Property

        Public ReadOnly Property Page As SdoPage
            Get
                Return Wrapper.ActivePage
            End Get
        End Property

        Public ReadOnly Property System As TubingSystem
            Get
                Return Root.ActiveDocument.TubingSystems.ItemAt(0)
            End Get
        End Property

        Public Function Find(Of T As Control)(ByVal name As String) As T
            Return CType(Window.Controls.Find(name, True)(0), T)
        End Function

        ''' <summary>Clicks a menu item of the main window, wherever it sits in the menus.</summary>
        Public Sub Menu(ByVal name As String)
            SessionWindows.Menu(Window, name)
        End Sub

        ''' <summary>A left click on the page at a world point, with the move before it that the mouse makes.</summary>
        Public Sub Click(ByVal at As SdoPoint)
            Dim p As Drawing.Point = Page.ScreenDevice.GetDevicePoint(at)
            Page._windowPictureBox_MouseMove(Nothing, New MouseEventArgs(MouseButtons.None, 0, p.X, p.Y, 0))
            Page._windowPictureBox_MouseDown(Nothing, New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0))
            Page._windowPictureBox_MouseUp(Nothing, New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0))
        End Sub

        ''' <summary>One outdoor unit (AX-224M) and the given number of indoor units (AI-056C), placed from their masters.</summary>
        Public Sub PlaceSystem(ByVal indoorUnits As Integer)
            Wrapper.StartUserShapeMode(FixedDatas.OutdoorUnits.Cast(Of FixedOutdoorUnit)().First(Function(u) u.ModelName = "AX-224M"))
            Click(New SdoPoint(300, 700))
            Dim indoor As FixedIndoorUnit = FixedDatas.IndoorUnits.Cast(Of FixedIndoorUnit)().First(Function(u) u.ModelName = "AI-056C")
            For Each x As Double In {300, 700, 900}.Take(indoorUnits)
                Wrapper.StartUserShapeMode(indoor)
                Click(New SdoPoint(x, 300))
            Next
        End Sub

        ''' <summary>A tube drawn through the given points in the line input mode, ended with Enter.</summary>
        Public Sub DrawLine(ParamArray ByVal points As SdoPoint())
            Menu("editInputLineMenuItem")
            For Each point As SdoPoint In points
                Click(point)
            Next
            Page._windowPictureBox_PreviewKeyDown(Nothing, New PreviewKeyDownEventArgs(Keys.Enter))
        End Sub

        Private Shared Function Controls(Of T As Control)(ByVal parent As Control) As List(Of T)
            Dim found As New List(Of T)
            For Each child As Control In parent.Controls
                If TypeOf child Is T Then found.Add(CType(child, T))
                found.AddRange(Controls(Of T)(child))
            Next
            Return found
        End Function
    End Class

End Namespace
