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

        <Fact>
        Public Sub TheWizardFindsAnOutdoorUnitForTwoIndoorUnitsAndFinishAddsThemPiped()
            Dim system As TubingSystem = Nothing
            Dim session As OverseasSession = OverseasSession.Run(Sub(s) system = s.System, useWizard:=True)

            ' Two 2.2 kW units take 55 % of the small multi unit; the larger ones stay under their 50 % minimum.
            Assert.Equal({"OX-080M"}, session.Offered)
            Assert.Equal("OX-080M", system.OutdoorUnits.ItemAt(0).Master.ModelName)
            Assert.Equal({"OI-022C", "OI-022C"}, system.IndoorUnits.Cast(Of IndoorUnit)().Select(Function(iu) iu.Master.ModelName))
            For Each iu As IndoorUnit In system.IndoorUnits
                Assert.IsType(Of Tube_OS)(iu.InItems(0))
            Next
            Assert.NotEmpty(system.OutdoorUnits.ItemAt(0).OutItems)
            Assert.Equal(1, system.Branches.Count)
        End Sub

        <Fact>
        Public Sub ADoubleClickOnAnIndoorUnitOpensItsDialogOnceThePlacingIsLeft()
            Dim placedWhilePlacing As Integer
            Dim refused As String = ""
            Dim session As OverseasSession = OverseasSession.Run(
                Sub(s)
                    refused = s.Text(TextResourceKeys.全般, 9)
                    s.Place("OX-224M", New SdoPoint(300, 700))
                    s.Place("OI-022C", New SdoPoint(700, 300))
                    ' Still placing: a click on the unit's cell is another unit refused there.
                    s.Click(New SdoPoint(700, 300))
                    placedWhilePlacing = s.System.IndoorUnits.Count
                    s.Click(New SdoPoint(700, 300), MouseButtons.Right)
                    s.Click(New SdoPoint(700, 300))
                    s.Page._windowPictureBox_MouseDoubleClick(Nothing, s.MouseAt(New SdoPoint(700, 300), MouseButtons.Left, 2))
                End Sub)

            Assert.Equal(1, placedWhilePlacing)
            Assert.Equal({refused, "IndoorUnitProperty"}, session.Seen)
        End Sub

        <Fact>
        Public Sub AnHRBoxFromTheToolboxGetsItsPortsAndARightClickTurnsItUp()
            Dim ports As New List(Of Integer)
            Dim direction As HRBoxDirectionKeys = HRBoxDirectionKeys.AllDown
            OverseasSession.Run(
                Sub(s)
                    s.Place("OX-224R", New SdoPoint(300, 700))
                    Dim master As FixedHRBox = FixedDatas.HRBoxes.Cast(Of FixedHRBox)().First()
                    s.Wrapper.StartUserShapeMode(New ShapeTagItem(ObjectTypeKeys.HRBox, master) With {.Count = master.IndoorUnits})
                    s.Click(New SdoPoint(500, 300))
                    s.Click(New SdoPoint(500, 300), MouseButtons.Right)
                    Dim box As HRBox = s.System.HRBoxes.Cast(Of HRBox)().Single()
                    ports.Add(box.Shape.FunctionPoints.Count)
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
            Dim box As HRBox = Nothing
            Dim system As TubingSystem = Nothing
            OverseasSession.Run(
                Sub(s)
                    s.Place("OX-224R", New SdoPoint(300, 700))
                    Dim master As FixedHRBox = FixedDatas.HRBoxes.Cast(Of FixedHRBox)().First()
                    s.Wrapper.StartUserShapeMode(New ShapeTagItem(ObjectTypeKeys.HRBox, master) With {.Count = master.IndoorUnits})
                    s.Click(New SdoPoint(500, 500))
                    s.Click(New SdoPoint(500, 500), MouseButtons.Right)
                    s.Place("OI-022C", New SdoPoint(300, 300))
                    s.Click(New SdoPoint(700, 300))
                    s.Click(New SdoPoint(700, 300), MouseButtons.Right)
                    system = s.System
                    box = system.HRBoxes.Cast(Of HRBox)().Single()
                    s.Page.Selection.Clear()
                    s.Page.Selection.Add(box.Shape)
                    For Each iu As IndoorUnit In system.IndoorUnits
                        s.Page.Selection.Add(iu.Shape)
                    Next
                    ' The canvas menu's "Auto Tubing for HRBox Joint".
                    GetType(MainWindow).GetMethod("popupAutoHRBoxTubingMenuItem_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(s.Window, {Nothing, EventArgs.Empty})
                End Sub)

            Assert.Equal(2, box.OutItems.Count)
            For Each iu As IndoorUnit In system.IndoorUnits
                Assert.Contains(iu.InItems(0), box.OutItems.Cast(Of Object)())
            Next
        End Sub

    End Class

    ''' <summary>
    ''' Runs Root_OS as Program_OS.Main does, on the edition's shipped data and new settings (the
    ''' region prompt answered); once the main window is up it makes a new schematic project through
    ''' File > New, answers the wizard's offer (the wizard then driven page by page to Finish), runs
    ''' the job and leaves through File > Exit. Message boxes are noted and answered Yes; other
    ''' dialogs are noted and closed. A second timer answers, as Mono holds a timer while its tick runs.
    ''' </summary>
    Friend Class OverseasSession
        Public Root As Root
        Public Window As MainWindow
        Public ReadOnly Seen As New List(Of String)
        Public ReadOnly Offered As New List(Of String)
        Private ReadOnly _failures As New List(Of String)
        Private _useWizard As Boolean
        Private _answer As Func(Of Form, Boolean)
        Private _step As Integer
        Private _ticks As Integer

        Public Shared Function Run(ByVal job As Action(Of OverseasSession), Optional ByVal useWizard As Boolean = False, Optional ByVal answer As Func(Of Form, Boolean) = Nothing) As OverseasSession
            Dim data As String = Path.Combine(MasterDataTests.ShippedData.RepositoryFolder(), "005_Lorvolin", "src", "Data")
            Dim placed As List(Of String) = MasterDataTests.ShippedData.PlaceNextToTestHost("005_Lorvolin")
            Dim rra As New RootRunArgs With {.ObjectCreator = New ObjectCreator_OS(Nothing), .MaxAddChargeCount = 7, .MaxSizeUpIndex = 9, .HRBoxSizeUpIndex = 7,
                .MasterDataBasePath = Path.Combine(data, "MasterData", "master.mdb"), .PictureTopFolder = Application.StartupPath & "\Pictures", .CADDataTopFolder = Path.Combine(data, "DxfData"),
                .NewSystemBaseName = "System", .DataSet = "English_Lorvolin", .DefaultFileExtension = ".ppg20e",
                .NormalTextBaseHeight = 15, .InfomationTextBaseHeight = 15, .DebugTextBaseHeight = 15, .InformationFontName = "Arial", .InformationFontSize = 8.0F}
            rra.MasterDataExcelFilePath = rra.MasterDataBasePath
            Dim settings As String = Environment.GetEnvironmentVariable("XDG_DATA_HOME")
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Path.GetTempPath(), "Lorvolin.Tests." & Guid.NewGuid().ToString("N")))
            For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                form.Dispose()
            Next
            Dim session As New OverseasSession With {.Root = New Root_OS({""}), ._useWizard = useWizard, ._answer = answer}
            Dim failed As Threading.ThreadExceptionEventHandler = Sub(sender, e) session._failures.Add(e.Exception.ToString())
            Using timer As New Timer With {.Interval = 250}, answerer As New Timer With {.Interval = 100}
                AddHandler timer.Tick, Sub() session.Drive(job)
                AddHandler answerer.Tick, Sub()
                                              Try
                                                  session.Answer()
                                              Catch ex As Exception
                                                  session._failures.Add(ex.ToString())
                                              End Try
                                          End Sub
                AddHandler Application.ThreadException, failed
                timer.Start()
                answerer.Start()
                Try
                    session.Root.Run(rra)
                Finally
                    RemoveHandler Application.ThreadException, failed
                    DrawingJobsTests.StopTimers(session.Root.MainWindow)
                    Environment.SetEnvironmentVariable("XDG_DATA_HOME", settings)
                    MasterDataTests.ShippedData.Remove(placed)
                End Try
            End Using
            Assert.Empty(session._failures)
            Return session
        End Function

        Private Sub Drive(ByVal job As Action(Of OverseasSession))
            _ticks += 1
            If _ticks = 480 Then _failures.Add("no exit within two minutes")
            If _ticks >= 480 AndAlso _ticks Mod 40 = 0 Then DrawingJobsTests.Leave(Root)
            Window = Root.MainWindow
            If Window Is Nothing OrElse Not Window.Visible OrElse Application.OpenForms.Count > 1 Then Return
            If _step = 0 Then
                _step = 1
                Window.BeginInvoke(New MethodInvoker(Sub() Menu("fileNewMenuItem")))
            ElseIf _step = 1 AndAlso Root.ActiveDocument IsNot Nothing AndAlso Wrapper IsNot Nothing AndAlso Wrapper.ActivePage IsNot Nothing Then
                _step = 2
                Window.BeginInvoke(New MethodInvoker(Sub() RunJob(job)))
            End If
        End Sub

        Private Sub RunJob(ByVal job As Action(Of OverseasSession))
            Try
                job(Me)
            Catch ex As Exception
                _failures.Add(ex.ToString())
            End Try
            ' The new project is never saved, so the exit asks nothing.
            GetType(MainWindow).GetField("_documentCloseValidationCancel", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Window, True)
            Menu("fileExitMenuItem")
        End Sub

        ' Answers the last opened dialog, one a tick; the wizard takes one step a tick.
        Private Sub Answer()
            For Each form As Form In Application.OpenForms.Cast(Of Form)().Reverse().ToList()
                If TypeOf form Is MainWindow OrElse TypeOf form Is SplashScreen OrElse Not form.Visible Then Continue For
                If _answer IsNot Nothing AndAlso _answer(form) Then Return
                If TypeOf form Is RegionSetting Then
                    Find(Of Button)(form, "ok_Button").PerformClick()
                ElseIf form.GetType().Name = "filePropertyDialog" Then
                    Find(Of RadioButton)(form, "schematicRadioButton").Checked = True
                    Find(Of Button)(form, "okButton").PerformClick()
                ElseIf form.GetType().Name = "MessageBoxForm" Then
                    Dim text As String = CStr(form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form))
                    Dim offer As Boolean = text = Me.Text(TextResourceKeys.画面_系統図作成ウィザード, 44)
                    If Not offer Then Seen.Add(text)
                    form.DialogResult = If(offer AndAlso Not _useWizard, DialogResult.No, DialogResult.Yes)
                ElseIf TypeOf form Is WizardMainDialog Then
                    StepWizard(CType(form, WizardMainDialog))
                ElseIf TypeOf form Is CreateIndoorUnitDialog Then
                    ' Two indoor units of the dialog's first model, then Close.
                    Find(Of Button)(form, "OKButton").PerformClick()
                    Find(Of Button)(form, "OKButton").PerformClick()
                    Find(Of Button)(form, "CloseButton").PerformClick()
                Else
                    Seen.Add(form.GetType().Name)
                    form.Close()
                End If
                Return
            Next
        End Sub

        Private Sub StepWizard(ByVal wizard As WizardMainDialog)
            Dim [next] As Button = Find(Of Button)(wizard, "_nextButton")
            Select Case wizard.CurrentPageKey
                Case WizardPageKeys.室外機選択
                    If wizard.OutdoorUnitDivision Is Nothing Then
                        ' A click on the first division of the tree, as the mouse gives it.
                        Dim node As TreeNode = Find(Of TreeView)(wizard, "OutdoorUnitDivisionTreeView").Nodes(0).Nodes(0)
                        GetType(WizardSelectOutdoorUnitPage).GetMethod("OutdoorUnitDivisionTreeView_NodeMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).
                            Invoke(wizard.ActivePage, {node.TreeView, New TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 1, 0, 0)})
                        Return
                    End If
                Case WizardPageKeys.室内機一覧
                    If Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(wizard, "UnitInformationC1FlexGrid").Rows.Count = 2 Then
                        wizard.BeginInvoke(New MethodInvoker(Sub() Find(Of Button)(wizard, "AddButton").PerformClick()))
                        Return
                    End If
                Case WizardPageKeys.室外機一覧
                    Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(wizard, "UnitInformationC1FlexGrid")
                    For row As Integer = 1 To grid.Rows.Count - 1
                        Offered.Add(CType(grid.GetData(row, WizardOutdoorUnitListPage.ColumnName.master), FixedOutdoorUnit).ModelName)
                    Next
                    If Not Find(Of Button)(wizard, "_finishButton").Enabled Then
                        _failures.Add(Find(Of Label)(wizard, "ErrorMassegeLabel").Text)
                        wizard.Close()
                    End If
                    Find(Of Button)(wizard, "_finishButton").PerformClick()
                    Return
            End Select
            [next].PerformClick()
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
                Return Root.ActiveDocument.ActiveSystem
            End Get
        End Property

        Public Function Text(ByVal key As TextResourceKeys, ByVal index As Integer) As String
            Return Root.TextManager.GetText(key, index)
        End Function

        ''' <summary>Clicks a menu item of the main window, wherever it sits in the menus.</summary>
        Public Sub Menu(ByVal name As String)
            Dim items As New List(Of ToolStripItem)(Find(Of MenuStrip)(Window, "mainMenuStrip").Items.Cast(Of ToolStripItem)())
            Do
                Dim item As ToolStripItem = items.FirstOrDefault(Function(i) i.Name = name)
                If item IsNot Nothing Then item.PerformClick() : Return
                items = items.OfType(Of ToolStripMenuItem)().SelectMany(Function(i) i.DropDownItems.Cast(Of ToolStripItem)()).ToList()
            Loop While items.Count > 0
            Throw New ArgumentException(name)
        End Sub

        Public Function MouseAt(ByVal at As SdoPoint, ByVal button As MouseButtons, ByVal clicks As Integer) As MouseEventArgs
            Dim p As Drawing.Point = Page.ScreenDevice.GetDevicePoint(at)
            Return New MouseEventArgs(button, clicks, p.X, p.Y, 0)
        End Function

        ''' <summary>A click on the page at a world point, with the move before it that the mouse makes.</summary>
        Public Sub Click(ByVal at As SdoPoint, Optional ByVal button As MouseButtons = MouseButtons.Left)
            Page._windowPictureBox_MouseMove(Nothing, MouseAt(at, MouseButtons.None, 0))
            Page._windowPictureBox_MouseDown(Nothing, MouseAt(at, button, 1))
            Page._windowPictureBox_MouseUp(Nothing, MouseAt(at, button, 1))
        End Sub

        ''' <summary>A unit of that model picked in the toolbox and placed at the point.</summary>
        Public Sub Place(ByVal model As String, ByVal at As SdoPoint)
            Dim master As Object = FixedDatas.OutdoorUnits.Cast(Of FixedOutdoorUnit)().FirstOrDefault(Function(u) u.ModelName = model)
            If master Is Nothing Then master = FixedDatas.IndoorUnits.Cast(Of FixedIndoorUnit)().First(Function(u) u.ModelName = model)
            Wrapper.StartUserShapeMode(master)
            Click(at)
        End Sub

        Public Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
            Return CType(parent.Controls.Find(name, True)(0), T)
        End Function
    End Class

End Namespace
