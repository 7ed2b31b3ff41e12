Imports System.Reflection
Imports System.Windows.Forms
Imports Belnedex.DrawingObjects
Imports Lorvolin
Imports Lorvolin.DialogObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.PpgGlobalModule

Namespace OverseasJobsTests

    ''' <summary>
    ''' The schematic jobs of the overseas edition, from its start: a new schematic project, the
    ''' unit-selection wizard it offers, units placed from the toolbox's masters and the edits on them.
    ''' </summary>
    <Collection("FixedDatas")>
    Public Class OverseasSchematicJobsTests

        ''' <summary>
        ''' Runs with useWizard on, so Answer answers the wizard offer Yes and StepWizard drives the
        ''' pages. On the indoor-unit list page, while its grid holds exactly two rows, Add is
        ''' clicked instead of Next. The CreateIndoorUnitDialog it opens is answered with OK twice,
        ''' which gives two units of the dialog's first model. On the outdoor-unit list page, the
        ''' offered models are recorded and Finish is clicked.
        ''' </summary>
        <Fact>
        Public Sub TheWizardFindsAnOutdoorUnitForTwoIndoorUnitsAndFinishAddsThemPiped()
            ' The job only captures the active system while the session runs. The asserts below
            ' read it after Run has returned and the main window has gone.
            Dim system As TubingSystem = Nothing
            Dim session As OverseasSession = OverseasSession.Run(Sub(s) system = s.System, useWizard:=True)

            ' Two 2.2 kW units take 55 % of the small multi unit; the larger ones stay under their 50 % minimum.
            Assert.Equal({"OX-080M"}, session.Offered)
            ' The single model the wizard offered is the one Finish placed as the outdoor unit.
            Assert.Equal("OX-080M", system.OutdoorUnits.ItemAt(0).Master.ModelName)
            Assert.Equal({"OI-022C", "OI-022C"}, system.IndoorUnits.Cast(Of IndoorUnit)().Select(Function(iu) iu.Master.ModelName))
            For Each iu As IndoorUnit In system.IndoorUnits
                ' The first incoming item of each indoor unit being a Tube_OS shows that Finish
                ' piped the unit as well as placing it.
                Assert.IsType(Of Tube_OS)(iu.InItems(0))
            Next
            ' The outdoor unit has outgoing tubing, and one branch splits it to the two indoor
            ' units.
            Assert.NotEmpty(system.OutdoorUnits.ItemAt(0).OutItems)
            ' Two indoor units need exactly one split, so any other branch count means the wizard
            ' laid the tubing out differently.
            Assert.Equal(1, system.Branches.Count)
        End Sub

        <Fact>
        Public Sub TheRegionChosenAtFirstStartGivesANewProjectItsFrequency()
            ' Each pass is a complete session with fresh settings, so the region prompt appears
            ' again and the frequency of each new project is appended in loop order.
            Dim found As New List(Of Object)
            ' General area 60Hz, then Europe.
            For Each region As String In {"settingRegionRadioButton4", "settingRegionRadioButton1"}
                ' The answer takes over only the RegionSetting form. Returning True stops Answer's
                ' default for it, which would otherwise click OK without choosing a region.
                OverseasSession.Run(
                    Sub(s) found.Add(s.Root.ActiveDocument.Properties.Cycle),
                    answer:=Function(form)
                                ' Any other form returns False and gets Answer's default handling,
                                ' including the filePropertyDialog and the wizard offer of File >
                                ' New.
                                If TypeOf form IsNot RegionSetting Then Return False
                                OverseasSession.Find(Of RadioButton)(form, region).Checked = True
                                OverseasSession.Find(Of Button)(form, "ok_Button").PerformClick()
                                Return True
                            End Function)
            Next

            ' The order matches the loop: the first radio button gives Hz60 and the second gives
            ' Hz50.
            Assert.Equal(New Object() {CycleKeys.Hz60, CycleKeys.Hz50}, found)
        End Sub

        <Fact>
        Public Sub TheOpenProjectsPropertiesTakeTheirNewNameWithoutTheNewProjectsWizardOffer()
            ' root stays Nothing until the job starts. The answer uses this to ignore the dialogs
            ' of the initial File > New, so neither the new project's properties nor its wizard
            ' offer are touched or counted.
            Dim root As Root = Nothing
            ' offers counts every form whose box text equals the wizard offer text while the job
            ' runs.
            Dim offers As Integer, name As String = ""
            OverseasSession.Run(Sub(s)
                                    root = s.Root
                                    ' File > Properties on the already open project opens the same
                                    ' filePropertyDialog that File > New uses.
                                    s.Menu("filePropertyMenuItem")
                                    name = root.ActiveDocument.Properties.SubjectName
                                End Sub,
                                answer:=Function(form)
                                            If root Is Nothing Then Return False
                                            ' The name is filled in, but the answer still returns
                                            ' False. Answer's default for this dialog then selects
                                            ' the schematic radio button and clicks OK, which
                                            ' applies the new name.
                                            If form.GetType().Name = "filePropertyDialog" Then OverseasSession.Find(Of TextBox)(form, "projectNameTextBox").Text = "Renamed"
                                            ' Compared with the text at index 44 of that key,
                                            ' which is the same text Answer recognises as the
                                            ' wizard offer.
                                            If PlanModeTests.PlanSession.BoxText(form) = root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 44) Then offers += 1
                                            Return False
                                        End Function)

            Assert.Equal("Renamed", name)
            ' Zero shows that renaming an open project never brings up the new project's wizard
            ' offer.
            Assert.Equal(0, offers)
        End Sub

        <Fact>
        Public Sub ADoubleClickOnAnIndoorUnitOpensItsDialogOnceThePlacingIsLeft()
            ' The indoor unit count is taken while placing is still on, right after the refused
            ' click.
            Dim placedWhilePlacing As Integer
            Dim refused As String = ""
            Dim session As OverseasSession = OverseasSession.Run(
                Sub(s)
                    ' The expected refusal message is read from the text resources, so the
                    ' assertion does not depend on the language data set.
                    refused = s.Text(TextResourceKeys.全般, 9)
                    ' Place leaves the toolbox placing mode on after its click, so the second
                    ' click at the same point is another placement attempt.
                    s.Place("OX-224M", New SdoPoint(300, 700))
                    s.Place("OI-022C", New SdoPoint(700, 300))
                    ' Still placing: a click on the unit's cell is another unit refused there.
                    s.Click(New SdoPoint(700, 300))
                    placedWhilePlacing = s.System.IndoorUnits.Count
                    ' The right click ends placing. The next left click then selects the unit
                    ' instead of trying to place one.
                    s.Click(New SdoPoint(700, 300), MouseButtons.Right)
                    s.Click(New SdoPoint(700, 300))
                    ' The handler is called directly with a two-click event. This opens
                    ' IndoorUnitProperty, which Answer notes by type name and closes.
                    s.Page._windowPictureBox_MouseDoubleClick(Nothing, s.MouseAt(New SdoPoint(700, 300), MouseButtons.Left, 2))
                End Sub)

            ' Only the first OI-022C was placed; the second attempt on the same cell was refused.
            Assert.Equal(1, placedWhilePlacing)
            ' Seen keeps the order: first the refusal message box text, then the name of the
            ' dialog the double-click opened.
            Assert.Equal({refused, "IndoorUnitProperty"}, session.Seen)
        End Sub

        <Fact>
        Public Sub AnHRBoxFromTheToolboxGetsItsPortsAndARightClickTurnsItUp()
            Dim ports As New List(Of Integer)
            ' Starts at AllDown, so AllUp below can only come from reading the turned box.
            Dim direction As HRBoxDirectionKeys = HRBoxDirectionKeys.AllDown
            OverseasSession.Run(
                Sub(s)
                    s.Place("OX-224R", New SdoPoint(300, 700))
                    ' The first HR box master is used, with Count set to its IndoorUnits so the
                    ' placed box gets one port for each of them.
                    Dim master As FixedHRBox = FixedDatas.HRBoxes.Cast(Of FixedHRBox)().First()
                    s.Wrapper.StartUserShapeMode(New ShapeTagItem(ObjectTypeKeys.HRBox, master) With {.Count = master.IndoorUnits})
                    s.Click(New SdoPoint(500, 300))
                    ' The right click at the same point ends placing mode before the box is read
                    ' back.
                    s.Click(New SdoPoint(500, 300), MouseButtons.Right)
                    ' Single throws unless exactly one box was placed.
                    Dim box As HRBox = s.System.HRBoxes.Cast(Of HRBox)().Single()
                    ports.Add(box.Shape.FunctionPoints.Count)
                    ' The box is selected at its pin first, so the right click then acts on the
                    ' box alone.
                    s.Click(box.Shape.Pin)
                    s.Click(box.Shape.Pin, MouseButtons.Right)
                    ports.Add(box.Shape.FunctionPoints.Count)
                    direction = box.Direction
                End Sub)

            ' The two side ports and one for each of the HB-4's four indoor units, before and after the turn.
            Assert.Equal({6, 6}, ports)
            Assert.Equal(HRBoxDirectionKeys.AllUp, direction)
        End Sub

        <Fact>
        Public Sub AutomaticTubingForAnHRBoxJointPipesTheSelectedIndoorUnitsFromIt()
            ' box and system are captured inside the job so the asserts can check the tubing after
            ' Run returns.
            Dim box As HRBox = Nothing
            Dim system As TubingSystem = Nothing
            Dim offered As Boolean = False
            OverseasSession.Run(
                Sub(s)
                    ' PlaceHRBoxAboveTwoUnits leaves the box facing down, 200 above the two indoor
                    ' units.
                    box = PlaceHRBoxAboveTwoUnits(s)
                    system = s.System
                    offered = RunHRBoxJointTubing(s)
                End Sub)

            Assert.True(offered)
            ' One outgoing tube per selected indoor unit, and each unit's first incoming item must
            ' be one of those tubes.
            Assert.Equal(2, box.OutItems.Count)
            For Each iu As IndoorUnit In system.IndoorUnits
                Assert.Contains(iu.InItems(0), box.OutItems.Cast(Of Object)())
            Next
        End Sub

        <Fact>
        Public Sub AnHRBoxTurnedUpByARightClickAboveItsIndoorUnitsIsRefusedAndGetsNoTubes()
            Dim box As HRBox = Nothing
            Dim refused As String = Nothing
            Dim session As OverseasSession = OverseasSession.Run(
                Sub(s)
                    ' Same layout as the previous test, but here the box is turned up before the
                    ' joint tubing is run.
                    box = PlaceHRBoxAboveTwoUnits(s)
                    ' A right click on the box alone turns its ports up.
                    s.Click(box.Shape.Pin)
                    s.Click(box.Shape.Pin, MouseButtons.Right)
                    RunHRBoxJointTubing(s)
                    ' Only the start of each noted text is compared, so the message may carry more
                    ' text after this resource text.
                    refused = s.Root.TextManager.GetText(5017)
                End Sub)

            ' An up-facing box must lie below its indoor units: "Auto tubing cannot be run on this layout."
            Assert.Equal(HRBoxDirectionKeys.AllUp, box.Direction)
            Assert.Contains(session.Seen, Function(t) t.StartsWith(refused))
            ' A refused run leaves the box with no outgoing tubes.
            Assert.Empty(box.OutItems)
        End Sub

        <Fact>
        Public Sub TheThreePipeTubesOfAHeatRecoverySystemShowTheirDischargeSizeInTheirSizeLabels()
            Dim labels As String() = Nothing
            OverseasSession.Run(
                Sub(s)
                    ' The full automatic tubing is used here instead of the HR box joint tubing.
                    ' The pipe sizes are then shown so each tube's SizeText shape holds its label.
                    PlaceHRBoxAboveTwoUnits(s)
                    s.Menu("toolAutoTubingMenuItem")
                    s.Menu("viewShowPipeSizesMenuItem")
                    ' Each label is prefixed with the tube type and the list is sorted. The
                    ' assertion therefore checks five tubes regardless of the order of Tubes.
                    labels = s.System.Tubes.Cast(Of Tube)().Select(Function(t) t.Type.ToString() & " " & t.SizeText.Shape.Text).OrderBy(Function(x) x).ToArray()
                End Sub)

            ' The OX-224R's main tube and the tubes to its solenoid valves are 3-pipe (gas, discharge, liquid); the valves feed the units by 2 pipes.
            Assert.Equal({"_2Way G:12.7/L:6.35", "_2Way G:12.7/L:6.35", "_3Way G:15.88/D:12.7/L:9.52", "_3Way G:15.88/D:12.7/L:9.52", "_3Way G:19.05/D:15.88/L:9.52"}, labels)
        End Sub

        ''' <summary>An outdoor unit, an HB-4 (facing down) and, 200 below it, two indoor units, all from the toolbox.</summary>
        Private Shared Function PlaceHRBoxAboveTwoUnits(ByVal s As OverseasSession) As HRBox
            ' Also places the OX-224R at (300,700), 200 below the box at (500,500).
            PlaceHRBox(s, New SdoPoint(500, 500))
            ' Place leaves OI-022C placing on. The click at (700,300) therefore places a second
            ' unit of the same model, and the right click ends placing.
            s.Place("OI-022C", New SdoPoint(300, 300))
            s.Click(New SdoPoint(700, 300))
            s.Click(New SdoPoint(700, 300), MouseButtons.Right)
            ' Single throws unless exactly one HR box exists.
            Return s.System.HRBoxes.Cast(Of HRBox)().Single()
        End Function

        ''' <summary>An OX-224R and, at the point given, the first HR box of the master, placed from the toolbox.</summary>
        Friend Shared Sub PlaceHRBox(ByVal s As OverseasSession, ByVal at As SdoPoint)
            ' Both callers rely on the outdoor unit being at (300,700).
            s.Place("OX-224R", New SdoPoint(300, 700))
            Dim master As FixedHRBox = FixedDatas.HRBoxes.Cast(Of FixedHRBox)().First()
            ' The HR box goes in through a ShapeTagItem with a port count, while units from Place
            ' go in as bare masters.
            s.Wrapper.StartUserShapeMode(New ShapeTagItem(ObjectTypeKeys.HRBox, master) With {.Count = master.IndoorUnits})
            s.Click(at)
            ' The right click ends the placing mode, so later clicks do not add more boxes.
            s.Click(at, MouseButtons.Right)
        End Sub

        ''' <summary>
        ''' A rubber band round the box and the units, a right click on a unit (the canvas menu) and its
        ''' "Auto Tubing for HRBox Joint"; returns whether the menu offered the item.
        ''' </summary>
        Private Shared Function RunHRBoxJointTubing(ByVal s As OverseasSession) As Boolean
            ' World corners (150,580) and (850,220) are turned into device pixels. Their band
            ' spans x 150–850 and y 220–580, which holds the box at (500,500) and the units at
            ' (300,300) and (700,300), but not the outdoor unit at (300,700).
            Dim a As Drawing.Point = s.Page.ScreenDevice.GetDevicePoint(New SdoPoint(150, 580)), b As Drawing.Point = s.Page.ScreenDevice.GetDevicePoint(New SdoPoint(850, 220))
            ' A hover, a press, a drag with the left button held and a release: the same event
            ' order the mouse gives for a rubber band selection.
            s.Page._windowPictureBox_MouseMove(Nothing, New MouseEventArgs(MouseButtons.None, 0, a.X, a.Y, 0))
            s.Page._windowPictureBox_MouseDown(Nothing, New MouseEventArgs(MouseButtons.Left, 1, a.X, a.Y, 0))
            s.Page._windowPictureBox_MouseMove(Nothing, New MouseEventArgs(MouseButtons.Left, 0, b.X, b.Y, 0))
            s.Page._windowPictureBox_MouseUp(Nothing, New MouseEventArgs(MouseButtons.Left, 1, b.X, b.Y, 0))
            ' The right click falls beside the unit at (700,300), so the canvas menu opens with
            ' the band's selection still in place.
            s.Click(New SdoPoint(725, 315), MouseButtons.Right)
            ' Availability is read before the click, so the caller can tell the item was offered
            ' even when the tubing it starts is refused.
            Dim offered As Boolean = s.Window.popupAutoHRBoxTubingMenuItem.Available
            s.Window.popupAutoHRBoxTubingMenuItem.PerformClick()
            ' The popup is closed so that later simulated clicks reach the page instead of the
            ' menu strip.
            s.Window.popupEditMenuStrip.Close()
            Return offered
        End Function

    End Class

    ''' <summary>
    ''' Runs Root_OS as Program_OS.Main does, on the edition's shipped data and new settings (the
    ''' region prompt answered); once the main window is up it makes a new schematic project through
    ''' File > New, answers the wizard's offer (the wizard then driven page by page to Finish), runs
    ''' the job and leaves through File > Exit. Message boxes are noted and answered Yes; other
    ''' dialogs are noted and closed. A second timer answers, as Mono holds a timer while its tick runs.
    ''' </summary>
    Friend Class OverseasSession
        ''' <summary>
        ''' Set before Run starts the application. The job and the answers reach the project only
        ''' through it.
        ''' </summary>
        Public Root As Root
        ''' <summary>
        ''' Filled in by Drive on each of its ticks, from Root.MainWindow.
        ''' </summary>
        Public Window As MainWindow
        ''' <summary>
        ''' Texts of message boxes other than the wizard offer, then type names of the dialogs
        ''' Answer closed, in the order they appeared.
        ''' </summary>
        Public ReadOnly Seen As New List(Of String)
        ''' <summary>
        ''' Model names listed on the wizard's outdoor-unit list page, in grid row order.
        ''' </summary>
        Public ReadOnly Offered As New List(Of String)
        Private ReadOnly _steps As New DrawingJobsTests.SessionSteps
        ''' <summary>
        ''' The same list object as the steps' failures. Errors recorded here, by the thread
        ''' exception handler and by the steps all reach the one Assert.Empty at the end of Run.
        ''' </summary>
        Private ReadOnly _failures As List(Of String) = _steps.Failures
        Private _useWizard As Boolean
        ''' <summary>
        ''' Consulted first for each dialog. True means the dialog was handled and the default
        ''' answers are skipped for that tick.
        ''' </summary>
        Private _answer As Func(Of Form, Boolean)

        ''' <summary>
        ''' Root.Run keeps the message loop until the main window exits. Everything between that
        ''' start and the exit happens in the two timers' ticks: Drive every 250 ms and Answer every
        ''' 100 ms.
        ''' </summary>
        Public Shared Function Run(ByVal job As Action(Of OverseasSession), Optional ByVal useWizard As Boolean = False, Optional ByVal answer As Func(Of Form, Boolean) = Nothing) As OverseasSession
            ' The shipped data is read from the repository's source tree rather than from the
            ' build output.
            Dim data As String = Path.Combine(MasterDataTests.ShippedData.RepositoryFolder(), "005_Lorvolin", "src", "Data")
            ' The returned list names what was copied next to the test host, so exactly those
            ' files are removed afterwards.
            Dim placed As List(Of String) = MasterDataTests.ShippedData.PlaceNextToTestHost("005_Lorvolin")
            Dim rra As New RootRunArgs With {.ObjectCreator = New ObjectCreator_OS(Nothing), .MaxAddChargeCount = 7, .MaxSizeUpIndex = 9, .HRBoxSizeUpIndex = 7,
                .MasterDataBasePath = Path.Combine(data, "MasterData", "master.mdb"), .PictureTopFolder = Application.StartupPath & "\Pictures", .CADDataTopFolder = Path.Combine(data, "DxfData"),
                .NewSystemBaseName = "System", .DataSet = "English_Lorvolin", .DefaultFileExtension = ".ppg20e",
                .NormalTextBaseHeight = 15, .InfomationTextBaseHeight = 15, .DebugTextBaseHeight = 15, .InformationFontName = "Arial", .InformationFontSize = 8.0F}
            ' The Excel master path is pointed at the same database file as the master database
            ' path.
            rra.MasterDataExcelFilePath = rra.MasterDataBasePath
            ' The caller's value is kept so the Finally block can restore it, even when it was
            ' unset.
            Dim settings As String = Environment.GetEnvironmentVariable("XDG_DATA_HOME")
            ' A fresh folder per run, named with a 32-digit Guid, gives every session new
            ' settings. This is why the region prompt appears at each start.
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Path.GetTempPath(), "Lorvolin.Tests." & Guid.NewGuid().ToString("N")))
            ' Copied with ToList because disposing a form removes it from OpenForms during the
            ' loop. Forms left over from earlier sessions would otherwise be answered as if they
            ' were this session's.
            For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                form.Dispose()
            Next
            Dim session As New OverseasSession With {.Root = New Root_OS({""}), ._useWizard = useWizard, ._answer = answer}
            ' Exceptions raised on the UI thread are recorded instead of ending the run, and
            ' Assert.Empty reports them after cleanup.
            Dim failed As Threading.ThreadExceptionEventHandler = Sub(sender, e) session._failures.Add(e.Exception.ToString())
            ' Both timers are disposed after Run returns. Each is created by the shared steps with
            ' its own interval and callback.
            Using timer As Timer = session._steps.Start(250, Sub() session.Drive(job)), answerer As Timer = session._steps.Start(100, AddressOf session.Answer)
                AddHandler Application.ThreadException, failed
                Try
                    session.Root.Run(rra)
                Finally
                    ' The handler, the environment variable and the placed files are restored in
                    ' Finally, so a failed session still leaves the next one a clean start.
                    RemoveHandler Application.ThreadException, failed
                    DrawingJobsTests.Release()
                    Environment.SetEnvironmentVariable("XDG_DATA_HOME", settings)
                    MasterDataTests.ShippedData.Remove(placed)
                End Try
            End Using
            ' Checked only after the cleanup, so a failure never leaves the settings folder
            ' override or the copied data behind.
            Assert.Empty(session._failures)
            Return session
        End Function

        Private Sub Drive(ByVal job As Action(Of OverseasSession))
            ' The main window exists only once Root.Run is under way, so it is read on the tick
            ' instead of before Run.
            Window = Root.MainWindow
            ' The shared steps get the File > New step and the job. The new-project dialogs those
            ' steps open are left to Answer on its own timer.
            _steps.Drive(Root, Sub() Menu("fileNewMenuItem"), Sub() job(Me))
        End Sub

        ' Answers the last opened dialog, one a tick; the wizard takes one step a tick.
        Private Sub Answer()
            ' OpenForms is walked in reverse, newest first, skipping the main window, the splash
            ' screen and hidden forms. Only the first form left is answered; later dialogs wait
            ' for later ticks.
            For Each form As Form In Application.OpenForms.Cast(Of Form)().Reverse().ToList()
                If TypeOf form Is MainWindow OrElse TypeOf form Is SplashScreen OrElse Not form.Visible Then Continue For
                ' A custom answer that returns False can still edit the dialog first and let the
                ' defaults below press OK, as the rename test does.
                If _answer IsNot Nothing AndAlso _answer(form) Then Return
                If TypeOf form Is RegionSetting Then
                    Find(Of Button)(form, "ok_Button").PerformClick()
                ElseIf form.GetType().Name = "filePropertyDialog" Then
                    ' The schematic radio button is chosen so that each File > New makes a
                    ' schematic project.
                    Find(Of RadioButton)(form, "schematicRadioButton").Checked = True
                    Find(Of Button)(form, "okButton").PerformClick()
                ElseIf form.GetType().Name = "MessageBoxForm" Then
                    ' The message text is read from the form's non-public msgbox_text field by
                    ' reflection.
                    Dim text As String = CStr(form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form))
                    Dim offer As Boolean = text = Me.Text(TextResourceKeys.画面_系統図作成ウィザード, 44)
                    If Not offer Then Seen.Add(text)
                    ' Setting DialogResult closes the modal box. The wizard offer gets No unless
                    ' the session was started with useWizard, and every other box gets Yes.
                    form.DialogResult = If(offer AndAlso Not _useWizard, DialogResult.No, DialogResult.Yes)
                ElseIf TypeOf form Is WizardMainDialog Then
                    StepWizard(CType(form, WizardMainDialog))
                ElseIf TypeOf form Is CreateIndoorUnitDialog Then
                    ' Two indoor units of the dialog's first model, then Close.
                    Find(Of Button)(form, "OKButton").PerformClick()
                    Find(Of Button)(form, "OKButton").PerformClick()
                    Find(Of Button)(form, "CloseButton").PerformClick()
                Else
                    ' Any dialog not matched above is noted by type name and closed. Tests use
                    ' this to tell which dialog a gesture opened.
                    Seen.Add(form.GetType().Name)
                    form.Close()
                End If
                ' One form per tick, so a dialog opened by this answer waits for the next tick.
                Return
            Next
        End Sub

        ''' <summary>
        ''' Each tick takes at most one wizard action. Pages whose condition is not yet met act and
        ''' return; otherwise the Select falls through to Next at the end.
        ''' </summary>
        Private Sub StepWizard(ByVal wizard As WizardMainDialog)
            Dim [next] As Button = Find(Of Button)(wizard, "_nextButton")
            Select Case wizard.CurrentPageKey
                Case WizardPageKeys.室外機選択
                    ' With no division chosen yet, the tree click is made and the tick ends. On
                    ' the next tick the division is set and the page moves on with Next.
                    If wizard.OutdoorUnitDivision Is Nothing Then
                        ' A click on the first division of the tree, as the mouse gives it.
                        Dim node As TreeNode = Find(Of TreeView)(wizard, "OutdoorUnitDivisionTreeView").Nodes(0).Nodes(0)
                        ' The private handler is invoked by reflection on the active page, with
                        ' the event a left click on that node would raise.
                        GetType(WizardSelectOutdoorUnitPage).GetMethod("OutdoorUnitDivisionTreeView_NodeMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).
                            Invoke(wizard.ActivePage, {node.TreeView, New TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 1, 0, 0)})
                        Return
                    End If
                Case WizardPageKeys.室内機一覧
                    ' While the grid holds exactly two rows, Add is clicked. Once
                    ' CreateIndoorUnitDialog has added units, the row count changes and the page
                    ' moves on with Next.
                    If Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(wizard, "UnitInformationC1FlexGrid").Rows.Count = 2 Then
                        ' BeginInvoke posts the click so that this timer's tick returns before the
                        ' modal dialog opens. The dialog can then still be answered while it is
                        ' shown.
                        wizard.BeginInvoke(New MethodInvoker(Sub() Find(Of Button)(wizard, "AddButton").PerformClick()))
                        Return
                    End If
                Case WizardPageKeys.室外機一覧
                    Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(wizard, "UnitInformationC1FlexGrid")
                    ' Rows start at 1, so row 0 is never read as a model.
                    For row As Integer = 1 To grid.Rows.Count - 1
                        Offered.Add(CType(grid.GetData(row, WizardOutdoorUnitListPage.ColumnName.master), FixedOutdoorUnit).ModelName)
                    Next
                    ' A disabled Finish means the wizard refused its selection. The page's error
                    ' text becomes a session failure and the wizard is closed.
                    If Not Find(Of Button)(wizard, "_finishButton").Enabled Then
                        _failures.Add(Find(Of Label)(wizard, "ErrorMassegeLabel").Text)
                        wizard.Close()
                    End If
                    Find(Of Button)(wizard, "_finishButton").PerformClick()
                    Return
            End Select
            [next].PerformClick()
        End Sub

        ''' <summary>
        ''' These properties are read live on each use, so after a system or page switch they follow
        ''' the window's current wrapper, page and active system.
        ''' </summary>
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
                Return Root.ActiveDocument.ActiveSystem
            End Get
        End Property

        ''' <summary>
        ''' Reads the same text resources the application shows, so expected messages follow the
        ''' loaded data set.
        ''' </summary>
        Public Function Text(ByVal key As TextResourceKeys, ByVal index As Integer) As String
            Return Root.TextManager.GetText(key, index)
        End Function

        ''' <summary>Clicks a menu item of the main window, wherever it sits in the menus.</summary>
        Public Sub Menu(ByVal name As String)
            DrawingJobsTests.Menu(Window, name)
        End Sub

        ''' <summary>
        ''' Converts a world point into device pixels of the active page's screen device, with no
        ''' wheel delta. The click count is passed through, so 2 gives a double-click event.
        ''' </summary>
        Public Function MouseAt(ByVal at As SdoPoint, ByVal button As MouseButtons, ByVal clicks As Integer) As MouseEventArgs
            Dim p As Drawing.Point = Page.ScreenDevice.GetDevicePoint(at)
            Return New MouseEventArgs(button, clicks, p.X, p.Y, 0)
        End Function

        ''' <summary>A click on the page at a world point, with the move before it that the mouse makes.</summary>
        Public Sub Click(ByVal at As SdoPoint, Optional ByVal button As MouseButtons = MouseButtons.Left)
            Page._windowPictureBox_MouseMove(Nothing, MouseAt(at, MouseButtons.None, 0))
            Page._windowPictureBox_MouseDown(Nothing, MouseAt(at, button, 1))
            ' MouseDown and MouseUp both carry one click. A double click is sent separately
            ' through MouseAt with a count of 2.
            Page._windowPictureBox_MouseUp(Nothing, MouseAt(at, button, 1))
        End Sub

        ''' <summary>A unit of that model picked in the toolbox and placed at the point.</summary>
        Public Sub Place(ByVal model As String, ByVal at As SdoPoint)
            ' Outdoor masters are searched first and then indoor masters. First throws when the
            ' model is in neither, so a wrong model name fails the job.
            Dim master As Object = FixedDatas.OutdoorUnits.Cast(Of FixedOutdoorUnit)().FirstOrDefault(Function(u) u.ModelName = model)
            If master Is Nothing Then master = FixedDatas.IndoorUnits.Cast(Of FixedIndoorUnit)().First(Function(u) u.ModelName = model)
            ' The bare master starts placing mode. That mode stays on after the click, so callers
            ' end it with a right click or Escape.
            Wrapper.StartUserShapeMode(master)
            Click(at)
        End Sub

        Public Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
            ' Searches all nested controls and takes the first match. No match throws on the
            ' index, and a match of another type throws on the cast.
            Return CType(parent.Controls.Find(name, True)(0), T)
        End Function
    End Class

    ''' <summary>
    ''' The editing jobs of the overseas edition's schematic mode, from its start (OverseasSession):
    ''' systems, unit dialogs, hand-drawn tubes with their inputs and checks, control wiring, moves; and
    ''' the plan toolbar's rotation of units.
    ''' </summary>
    <Collection("FixedDatas")>
    Public Class OverseasEditingJobsTests

        Private Shared Function Member(Of T)(ByVal owner As Object, ByVal name As String) As T
            ' Delegates to the Japanese editing tests' helper so both editions look up dialog
            ' members the same way.
            Return JapaneseEditingTests.SchematicEditingJobsTests.Member(Of T)(owner, name)
        End Function

        Private Shared Sub SelectShapes(ByVal s As OverseasSession, ParamArray ByVal shapes As SdoShape())
            ' Also called with no shapes, before the error list row is double-clicked.
            JapaneseEditingTests.SchematicEditingJobsTests.SelectShapes(s.Page, s.Window, shapes)
        End Sub

        ''' <summary>A line through the points in the input mode of the current view, ended with Enter.</summary>
        Private Shared Sub DrawLine(ByVal s As OverseasSession, ParamArray ByVal points As SdoPoint())
            ' The menu item enters line input. Each click adds a vertex, and Enter ends the line.
            s.Menu("editInputLineMenuItem")
            For Each point As SdoPoint In points
                s.Click(point)
            Next
            s.Page._windowPictureBox_PreviewKeyDown(Nothing, New PreviewKeyDownEventArgs(Keys.Enter))
        End Sub

        ''' <summary>Types into the page's inline input box and ends it with the key (Escape closes any box left).</summary>
        Private Shared Sub Inline(ByVal s As OverseasSession, ByVal text As String, ByVal key As Keys)
            ' Only the first text box on the page's client area is handled; when no box is open,
            ' nothing happens. Nothing as the text leaves the box's content as it is.
            For Each box As TextBox In s.Page.WindowClient.Controls.OfType(Of TextBox)().ToList()
                If text IsNot Nothing Then box.Text = text
                ' OnKeyDown is protected, so it is invoked by reflection to send the key the way
                ' typing would.
                box.GetType().GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {New KeyEventArgs(key)})
                Return
            Next
        End Sub

        ''' <summary>OX-224M below three indoor units (OI-056C, OI-056C, OI-071C), tubed by hand through two branches.</summary>
        Private Shared Sub DrawSystem(ByVal s As OverseasSession)
            ' The units are placed first, and Escape ends placing before any line is drawn.
            s.Place("OX-224M", New SdoPoint(300, 700))
            s.Place("OI-056C", New SdoPoint(300, 300))
            s.Place("OI-056C", New SdoPoint(700, 300))
            s.Place("OI-071C", New SdoPoint(900, 300))
            s.Page._windowPictureBox_PreviewKeyDown(Nothing, New PreviewKeyDownEventArgs(Keys.Escape))
            ' The trunk runs from the outdoor unit up to (300,450). The lines meeting there and at
            ' (700,450) give the system its two branches and five tubes.
            DrawLine(s, New SdoPoint(300, 700), New SdoPoint(300, 450))
            DrawLine(s, New SdoPoint(300, 450), New SdoPoint(300, 300))
            DrawLine(s, New SdoPoint(300, 450), New SdoPoint(700, 450))
            DrawLine(s, New SdoPoint(700, 450), New SdoPoint(700, 300))
            DrawLine(s, New SdoPoint(700, 450), New SdoPoint(900, 450), New SdoPoint(900, 300))
        End Sub

        Private Shared Function TubeSizes(ByVal system As TubingSystem) As String()
            ' Each entry reads "first in item type>first out item type:gas/liquid" and the list is
            ' sorted. Every tube must therefore have at least one item at each end.
            Return system.Tubes.Cast(Of Tube)().Select(Function(t) t.InItems(0).GetType().Name & ">" & t.OutItems(0).GetType().Name & ":" & t.Master.GasPipeSize & "/" & t.Master.LiquidPipeSize).OrderBy(Function(x) x).ToArray()
        End Function

        <Fact>
        Public Sub HandDrawnTubesTakeTheOverseasSizesAndTheLengthInputsAndChecksReachTheErrorList()
            Dim found As New List(Of Object)
            Dim sizes As String() = Nothing
            Dim session As OverseasSession = OverseasSession.Run(
                Sub(s)
                    ' DrawSystem is the three-unit layout with two branches.
                    DrawSystem(s)
                    sizes = TubeSizes(s.System)
                    ' Every tube is unmeasured: the check opens the first one's inline input, and Enter goes to the next.
                    s.Menu("ToolPipingLengthCheckMenuItem")
                    ' The wrapper's action mode shows that the check opened the length input.
                    found.Add(s.Wrapper.SdoWrapperActionMode)
                    ' "12" with Return sets the first tube to 12 m and moves the input on. Escape
                    ' then closes the box left open.
                    Inline(s, "12", Keys.Return)
                    Inline(s, Nothing, Keys.Escape)
                    found.Add(s.System.Tubes.ItemAt(0).Length)
                    ' The canvas menu's length input on the main tube: 160 m is past the OX-224M's 150 m.
                    Dim main As Tube = s.System.Tubes.Cast(Of Tube)().Single(Function(t) TypeOf t.InItems(0) Is OutdoorUnit)
                    ' Only the main tube is selected, so the canvas menu's length input acts on it
                    ' alone.
                    SelectShapes(s, main.Shape)
                    s.Window.popupInputLengthMenuItem.PerformClick()
                    Inline(s, "160", Keys.Return)
                    Inline(s, Nothing, Keys.Escape)
                    ' Single asserts that exactly one error was listed after the 160 m entry.
                    Dim item As ErrorListItem = s.System.ErrorLists.Cast(Of ErrorListItem)().Single()
                    found.Add(item.ErrorTypeKey)
                    ' A double-click on its row selects the object it names.
                    Dim list As ListView = OverseasSession.Find(Of ListView)(s.Window, "errorListView")
                    SelectShapes(s)
                    list.Items(0).Selected = True
                    ' The private double-click handler is invoked with the list as sender and its
                    ' first row selected beforehand.
                    GetType(MainWindow).GetMethod("errorListView_MouseDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(s.Window, {list, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)})
                    ' A reference comparison: the selected shape's Tag must be the very object the
                    ' error item names.
                    found.Add(s.Page.Selection.Item(0).Tag Is item.RelatedObject)
                    ' Elevation input on an indoor unit, then every length entered: the check has nothing left to open.
                    SelectShapes(s, s.System.IndoorUnits.ItemAt(0).Shape)
                    s.Window.popupInputHeightMenuItem.PerformClick()
                    Inline(s, "20.5", Keys.Return)
                    Inline(s, Nothing, Keys.Escape)
                    found.Add(s.System.IndoorUnits.ItemAt(0).Elevation)
                    ' The others stand at 0 m: the 20.5 m between indoor units is listed as the pane shows it.
                    found.Add(s.System.ErrorLists.Cast(Of ErrorListItem)().Single(Function(e) e.ErrorTypeKey = ErrorListTypeKeys.冷媒配管長_据付高低差).ErrorMessage)
                    For Each t As Tube In s.System.Tubes
                        ' Only unmeasured tubes get 10 m; the 12 m and 160 m entries stay. The
                        ' second check then finds nothing to open and shows the message that is
                        ' the only text in Seen.
                        If t.Length = 0 Then t.Length = 10
                    Next
                    s.Menu("ToolPipingLengthCheckMenuItem")
                End Sub)

            Assert.Equal({"Branch>Branch:15.88/9.52", "Branch>IndoorUnit_OS:12.7/6.35", "Branch>IndoorUnit_OS:12.7/6.35", "Branch>IndoorUnit_OS:15.88/9.52", "OutdoorUnit_OS>Branch:19.05/9.52"}, sizes)
            ' The order of found is the job's order: mode, first length, error key, selection
            ' match, elevation and message.
            Assert.Equal(New Object() {PPGDSSdoWrapper.SdoWrapperActionModeKeys.配管長入力, 12.0, ErrorListTypeKeys.最大配管長, True, 20.5, "Height difference between indoor units 20.5m exceeds the limit of 15m."}, found.ToArray())
            Assert.Equal({"All tubing lengths have been entered."}, session.Seen)
        End Sub

        <Fact>
        Public Sub TheCanvasMenusSizeUpGivesTheMainTubeOfASizeUpGroupTheNextRowAndItsLabelShowsIt()
            Dim sizes As New List(Of Decimal)
            Dim label As String = Nothing
            OverseasSession.Run(
                Sub(s)
                    ' OX-224N's division stands in group O30, one the edition's size-up steps (356 and 396 get no step).
                    s.Place("OX-224N", New SdoPoint(300, 700))
                    ' Two indoor units and two branch lines give a single branch, reached by the
                    ' main tube from (300,700) to (300,450).
                    s.Place("OI-056C", New SdoPoint(300, 300))
                    s.Place("OI-056C", New SdoPoint(700, 300))
                    s.Page._windowPictureBox_PreviewKeyDown(Nothing, New PreviewKeyDownEventArgs(Keys.Escape))
                    DrawLine(s, New SdoPoint(300, 700), New SdoPoint(300, 450))
                    DrawLine(s, New SdoPoint(300, 450), New SdoPoint(300, 300))
                    DrawLine(s, New SdoPoint(300, 450), New SdoPoint(700, 450), New SdoPoint(700, 300))
                    ' The main tube is the one whose first incoming item is the outdoor unit.
                    Dim main As Tube = s.System.Tubes.Cast(Of Tube)().Single(Function(t) TypeOf t.InItems(0) Is OutdoorUnit)
                    sizes.Add(main.Master.GasPipeSize)
                    s.Page._windowPictureBox_PreviewKeyDown(Nothing, New PreviewKeyDownEventArgs(Keys.Escape))
                    ' (300,510) lies on the main tube, between y 700 and y 450, so the canvas menu
                    ' opens for it.
                    s.Click(New SdoPoint(300, 510), MouseButtons.Right)
                    s.Window.popupTubeSizeUpMenuItem.PerformClick()
                    sizes.Add(main.Master.GasPipeSize)
                    ' The size label is read after the size-up, so it must show the new row.
                    label = main.SizeText.Shape.Text
                End Sub)

            ' Row D (19.05); its size-up key leads to row E (22.22).
            Assert.Equal({19.05D, 22.22D}, sizes)
            Assert.Equal("E", label)
        End Sub

        <Fact>
        Public Sub ATubeOverThirtyMetresFromABranchedHRBoxIsSizedUpAfterItsLengthIsEntered()
            Dim sizes As New List(Of Decimal)
            OverseasSession.Run(
                Sub(s)
                    ' The box sits at (700,500), with the OX-224R at (300,700).
                    OverseasSchematicJobsTests.PlaceHRBox(s, New SdoPoint(700, 500))
                    s.Place("OI-071C", New SdoPoint(500, 300))
                    ' OI-071C placing is still on, so this click adds the second indoor unit at
                    ' (900,300).
                    s.Click(New SdoPoint(900, 300))
                    s.Page._windowPictureBox_PreviewKeyDown(Nothing, New PreviewKeyDownEventArgs(Keys.Escape))
                    ' A branch feeds the first indoor unit and the HR box's side port; the box's joint tubing feeds the second unit.
                    DrawLine(s, New SdoPoint(300, 700), New SdoPoint(300, 600))
                    DrawLine(s, New SdoPoint(300, 600), New SdoPoint(500, 600), New SdoPoint(500, 300))
                    ' The line ends at (660,500), 40 left of the box placed at (700,500).
                    DrawLine(s, New SdoPoint(300, 600), New SdoPoint(300, 500), New SdoPoint(660, 500))
                    SelectShapes(s, s.System.HRBoxes.Cast(Of HRBox)().Single().Shape, s.System.IndoorUnits.ItemAt(1).Shape)
                    ' The private click handler is called directly instead of through the canvas
                    ' menu, acting on the box and second unit selected just before.
                    GetType(MainWindow).GetMethod("popupAutoHRBoxTubingMenuItem_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(s.Window, {Nothing, EventArgs.Empty})
                    ' The second unit's first incoming tube is the one the joint tubing made.
                    Dim far As Tube = CType(s.System.IndoorUnits.ItemAt(1).InItems(0), Tube)
                    sizes.Add(far.Master.GasPipeSize)
                    SelectShapes(s, far.Shape)
                    s.Window.popupInputLengthMenuItem.PerformClick()
                    ' 40 m is entered, so that tube now runs over thirty metres from the branched
                    ' box.
                    Inline(s, "40", Keys.Return)
                    Inline(s, Nothing, Keys.Escape)
                    sizes.Add(far.Master.GasPipeSize)
                End Sub)

            ' The HR box rule of the automatic size-up after each edit: 15.88 becomes the next row's 19.05.
            Assert.Equal({15.88D, 19.05D}, sizes)
        End Sub

        <Fact>
        Public Sub AModelChangedInAUnitDialogIsKeptAndItsTubesAreResized()
            Dim found As New List(Of String)
            OverseasSession.Run(
                Sub(s)
                    DrawSystem(s)
                    ' Each unit is selected and its property dialog opened through the Edit menu.
                    ' The answer below changes it and presses OK.
                    SelectShapes(s, s.System.OutdoorUnits.ItemAt(0).Shape)
                    s.Menu("editPropertyMenuItem")
                    SelectShapes(s, s.System.IndoorUnits.ItemAt(0).Shape)
                    s.Menu("editPropertyMenuItem")
                    found.Add(s.System.OutdoorUnits.ItemAt(0).Master.ModelName)
                    ' Model name, drawing number and elevation joined with spaces, checked in one
                    ' string.
                    found.Add(s.System.IndoorUnits.ItemAt(0).Master.ModelName & " " & s.System.IndoorUnits.ItemAt(0).DrawingNumber & " " & s.System.IndoorUnits.ItemAt(0).Elevation)
                    found.AddRange(TubeSizes(s.System))
                End Sub,
                answer:=Function(dialog)
                            ' The outdoor unit becomes the OX-280M, the first indoor unit the last model of its division, with a drawing number and an elevation.
                            If dialog.GetType().Name = "OutdoorUnitProperty" Then
                                ' Index 1 of the outdoor unit list is the model the expected
                                ' result names.
                                Member(Of ComboBox)(dialog, "outdoorUnitComboBox").SelectedIndex = 1
                            ElseIf dialog.GetType().Name = "IndoorUnitProperty" Then
                                Dim models As ComboBox = Member(Of ComboBox)(dialog, "indoorUnitComboBox")
                                ' The last index of the list the dialog offers.
                                models.SelectedIndex = models.Items.Count - 1
                                Member(Of TextBox)(dialog, "drawingNumberTextBox").Text = "A-1"
                                Member(Of TextBox)(dialog, "elevationTextBox").Text = "2.5"
                            Else
                                ' Other dialogs fall through to Answer's defaults.
                                Return False
                            End If
                            Member(Of Button)(dialog, "okButton").PerformClick()
                            Return True
                        End Function)

            ' The main tube takes the OX-280M's 22.22 and the first indoor unit's tube the OI-071C's 15.88.
            Assert.Equal({"OX-280M", "OI-071C A-1 2.5", "Branch>Branch:15.88/9.52", "Branch>IndoorUnit_OS:12.7/6.35", "Branch>IndoorUnit_OS:15.88/9.52",
                          "Branch>IndoorUnit_OS:15.88/9.52", "OutdoorUnit_OS>Branch:22.22/9.52"}, found)
        End Sub

        <Fact>
        Public Sub ControlWiresDrawnByHandAndAutomaticallyGoWithDeleteAllOfTheirModeOnly()
            Dim counts As New List(Of Integer)
            OverseasSession.Run(
                Sub(s)
                    DrawSystem(s)
                    ' Switches to control wiring, so the line drawn next becomes a control wire
                    ' and not a tube.
                    s.Menu("viewControlWiringMenuItem")
                    ' One line through four points counts as a single wire.
                    DrawLine(s, New SdoPoint(300, 700), New SdoPoint(500, 700), New SdoPoint(500, 300), New SdoPoint(300, 300))
                    counts.Add(s.System.ControlWires.Count)
                    s.Menu("toolAutoTubingMenuItem")
                    counts.Add(s.System.ControlWires.Count)
                    ' Clear in wiring mode removes the wires and leaves all five tubes.
                    s.Menu("toolClearMenuItem")
                    counts.Add(s.System.ControlWires.Count)
                    counts.Add(s.System.Tubes.Count)
                    s.Menu("viewRefrigerantTubingMenuItem")
                    ' Back in the refrigerant tubing view, the same command removes the tubes.
                    s.Menu("toolClearMenuItem")
                    counts.Add(s.System.Tubes.Count)
                End Sub)

            ' Automatic wiring links the outdoor unit and each indoor unit in turn: three units, five wires.
            Assert.Equal({1, 5, 0, 5, 0}, counts)
        End Sub

        <Fact>
        Public Sub AMovedSystemKeepsItsTubingUndoAndRedoMoveItBackAndAMovedBranchLineDropsItsBranch()
            Dim found As New List(Of String)
            OverseasSession.Run(
                Sub(s)
                    DrawSystem(s)
                    Dim shapes As New SdoShapeList()
                    For Each shape As SdoShape In s.Page.Shapes
                        ' Only tubes and units are moved; branches are not in the list.
                        If TypeOf shape.Tag Is Tube OrElse TypeOf shape.Tag Is IndoorUnit OrElse TypeOf shape.Tag Is OutdoorUnit Then shapes.Add(shape)
                    Next
                    ' The state reads as outdoor unit pin X : branches : tubes : tubes with
                    ' exactly one item at each end.
                    Dim state As Func(Of String) = Function() s.System.OutdoorUnits.ItemAt(0).Shape.Pin.X & ":" & s.System.Branches.Count & ":" & s.System.Tubes.Count & ":" & s.System.Tubes.Cast(Of Tube)().Count(Function(t) t.InItems.Count = 1 AndAlso t.OutItems.Count = 1)
                    s.Page._windowPictureBox_PreviewKeyDown(Nothing, New PreviewKeyDownEventArgs(Keys.Escape))
                    ' Moving by 400 along X takes the outdoor unit's pin from 300 to 700, while
                    ' all five tubes stay joined at both ends.
                    s.Page.MoveShapes(shapes, New SdoPoint(400, 0))
                    found.Add(state())
                    ' Undo puts the pin back at 300 and redo returns it to 700, with the counts
                    ' unchanged.
                    s.Menu("editUndoMenuItem")
                    found.Add(state())
                    s.Menu("editRedoMenuItem")
                    found.Add(state())
                    ' The last indoor unit's tube, dragged up off its branch: the two tubes left there join.
                    Dim branchLine As Tube = CType(s.System.IndoorUnits.ItemAt(2).InItems(0), Tube)
                    ' Moving the third unit's tube up by 100 leaves one branch and four tubes,
                    ' three of them connected at both ends.
                    s.Page.MoveShapes(New SdoShapeList(branchLine.Shape), New SdoPoint(0, 100))
                    found.Add(state())
                End Sub)

            ' Every tube stays connected through the move and back; the dragged tube is left loose beside three connected ones.
            Assert.Equal({"700:2:5:5", "300:2:5:5", "700:2:5:5", "700:1:4:3"}, found)
        End Sub

        <Fact>
        Public Sub PlanUnitsTurnByFortyFiveDegreesFromTheToolbarWithinAFullTurn()
            Dim angles As New List(Of Double)
            ' Handed to the plan session's answer, which keeps its own record of forms there.
            Dim posted As New HashSet(Of Form)
            OverseasSession.Run(
                Sub(s)
                    ' The larger coordinates place the units in the plan's world space.
                    s.Place("OX-224M", New SdoPoint(5000, 9000))
                    s.Place("OI-022C", New SdoPoint(3000, 4000))
                    Dim unit As SdoShape = s.System.IndoorUnits.ItemAt(0).Shape
                    SelectShapes(s, unit)
                    ' One left turn gives 45 degrees.
                    s.Window.rotateLeftToolStripButton.PerformClick()
                    angles.Add(unit.Angle)
                    s.Window.rotateRightToolStripButton.PerformClick()
                    ' Two right turns from 45 go to -45, which is kept within a full turn as 315.
                    s.Window.rotateRightToolStripButton.PerformClick()
                    angles.Add(unit.Angle)
                End Sub,
                answer:=Function(form) PlanModeTests.PlanSession.Answer(form, 1, posted))

            Assert.Equal({45.0, 315.0}, angles)
        End Sub

        <Fact>
        Public Sub SystemsAreAddedCopiedReorderedByTabResizedAndDeleted()
            Dim names As New List(Of String)
            Dim pins As New List(Of Double)
            OverseasSession.Run(
                Sub(s)
                    Dim systems As TubingSystems = s.Root.ActiveDocument.TubingSystems
                    Dim tabs As TabControl = OverseasSession.Find(Of TabControl)(s.Window, "systemC1DockingTab")
                    ' The string lists each system's name and tube count in document order, then
                    ' the tab texts, so both orders are checked together.
                    Dim order As Func(Of String) = Function() String.Join(",", systems.Cast(Of TubingSystem)().Select(Function(t) t.Text & ":" & t.Tubes.Count)) & "|" & String.Join(",", tabs.TabPages.Cast(Of TabPage)().Select(Function(p) p.Text))
                    DrawSystem(s)
                    ' The added system is empty, and selecting the first tab makes the copy
                    ' duplicate System1 and its five tubes.
                    s.Menu("editSystemAddSchematicMenuItem")
                    tabs.SelectedIndex = 0
                    s.Menu("editSystemCopyMenuItem")
                    names.Add(order())
                    ' The copy (third tab) is dragged onto the first tab.
                    JapaneseEditingTests.SchematicEditingJobsTests.DragTab(tabs, 2, 0)
                    names.Add(order())
                    pins.Add(s.System.OutdoorUnits.ItemAt(0).Shape.Pin.Y)
                    ' The system's property dialog is answered below. The active system's pin
                    ' moves from 700 to 1100.
                    s.Menu("editSystemPropertyMenuItem")
                    pins.Add(s.System.OutdoorUnits.ItemAt(0).Shape.Pin.Y)
                    ' The delete removes System3, the active system after the drag.
                    s.Menu("editSystemDeleteMenuItem")
                    names.Add(order())
                End Sub,
                answer:=Function(dialog)
                            ' Other dialogs get Answer's defaults.
                            If dialog.GetType().Name <> "systemPropertyDialog" Then Return False
                            ' Two blocks more move every shape of the system up by 400.
                            Member(Of NumericUpDown)(dialog, "blockSizeNumericUpDown").Value += 2
                            Member(Of Button)(dialog, "okButton").PerformClick()
                            Return True
                        End Function)

            Assert.Equal({"System1:5,System2:0,System3:5|System1,System2,System3", "System3:5,System1:5,System2:0|System3,System1,System2", "System1:5,System2:0|System1,System2"}, names)
            Assert.Equal({700.0, 1100.0}, pins)
        End Sub

        <Fact>
        Public Sub TheCopyOfAHandMadeSystemOpensOnItsUnits()
            Dim seen As New List(Of Boolean)
            OverseasSession.Run(
                Sub(s)
                    s.Menu("editSystemAddSchematicMenuItem")
                    ' The units go where the new system's page opens, as a user places them.
                    Dim c As SdoPoint = s.Page.ScreenDevice.ViewWorldCenter
                    s.Place("OX-224R", New SdoPoint(c.X, c.Y - 150))
                    For Each x As Double In {c.X - 250, c.X, c.X + 250}
                        s.Place("OI-056C", New SdoPoint(x, c.Y + 150))
                    Next
                    ' Escape ends the placing before the copy.
                    s.Page._windowPictureBox_PreviewKeyDown(Nothing, New PreviewKeyDownEventArgs(Keys.Escape))
                    s.Menu("editSystemCopyMenuItem")
                    ' The view rectangle is read after the copy, when the copy's page is shown.
                    Dim view As SdoRectRegion = s.Page.ScreenDevice.ViewWorldRectRegion.ToOptimize()
                    ' Each indoor unit of the now active system must have its pin inside that
                    ' view.
                    seen.AddRange(s.System.IndoorUnits.Cast(Of IndoorUnit)().Select(Function(iu) view.InPoint(iu.Shape.Pin)))
                End Sub)

            Assert.Equal({True, True, True}, seen)
        End Sub

    End Class

End Namespace
