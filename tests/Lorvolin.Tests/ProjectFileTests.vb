Imports System.Reflection
Imports System.Windows.Forms
Imports Belnedex.DrawingObjects
Imports Lorvolin
Imports Lorvolin.DialogObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects

Namespace ProjectFileTests

    ''' <summary>
    ''' The project file jobs, played on each edition's running main window through its File menu,
    ''' its recent files and its command line.
    ''' </summary>
    <Collection("FixedDatas")>
    Public Class ProjectFileTests

        <Fact>
        Public Sub AProjectWithTwoSystemsIsSavedClosedAndOpenedAgainEqual()
            ' This edition name selects the Japanese setup in RunningEdition.Run: .ppg40jp files
            ' and 系統 as the system base name.
            Dim run As New RunningEdition("003_Lorvolin")
            Dim filePath As String = Path.Combine(run.Folder, "two systems.ppg40jp")
            Dim saved As String = "", opened As String = ""
            ' Steps run one per timer tick once the main window is up: new project, then fill two
            ' systems, save and close, then reopen from the recent-files entry, then describe.
            run.Run(Sub(root) run.Click("fileNewMenuItem"),
                    Sub(root)
                        ' Fill uses n to give each system its own indoor model, positions and tube
                        ' length, so mixing up the two systems would show in the description.
                        Fill(root, root.ActiveDocument.TubingSystems.ItemAt(0), 1)
                        run.Click("editSystemAddSchematicMenuItem")
                        Fill(root, root.ActiveDocument.TubingSystems.ItemAt(1), 2)
                        saved = Save(run, root, filePath)
                        run.Click("fileCloseMenuItem")
                    End Sub,
                    Sub(root) run.ClickRecent(filePath),
                    Sub(root) opened = Describe(root.ActiveDocument))

            ' Failures gathers step exceptions, UI-thread exceptions and unexpected dialogs;
            ' joining them puts any failure into the assertion message.
            Assert.Equal("", String.Join(vbLf, run.Failures))
            ' A ZIP archive begins with the bytes PK and stores its entry names as plain text, so
            ' these checks show the project was saved as a ZIP holding Data.xml.
            Assert.StartsWith("PK", File.ReadAllText(filePath))
            Assert.Contains("Data.xml", File.ReadAllText(filePath))
            ' The second system takes the base name plus its number and is followed by the model
            ' of the outdoor unit that Fill placed.
            Assert.Contains("系統2" & vbLf & "AX-224M", saved)
            ' The two descriptions match only if every unit, pin, tube length, vertex count and
            ' normal comment came back.
            Assert.Equal(saved, opened)
        End Sub

        <Fact>
        Public Sub AnOlderPlainXmlProjectOpensFromTheCommandLine()
            Dim run As New RunningEdition("003_Lorvolin")
            Dim saved As String = "", opened As String = ""
            run.Run(Sub(root) run.Click("fileNewMenuItem"),
                    Sub(root)
                        Fill(root, root.ActiveDocument.TubingSystems.ItemAt(0), 1)
                        saved = Save(run, root, Path.Combine(run.Folder, "new.ppg40jp"))
                    End Sub)
            Dim oldPath As String = Path.Combine(run.Folder, "old.ppg30jp")
            Using zip As New FileStream(Path.Combine(run.Folder, "new.ppg40jp"), FileMode.Open)
                ' The Data.xml entry is the project's XML, as the older versions wrote it on its own.
                Dim archive As Object = Activator.CreateInstance(Type.GetType("System.IO.Compression.ZipArchive, System.IO.Compression"), zip)
                Using entry As Stream = archive.GetEntry("Data.xml").Open(), copy As New FileStream(oldPath, FileMode.Create)
                    entry.CopyTo(copy)
                End Using
            End Using

            ' The second run gets the old file as its command line and opens it at start, so its
            ' only step describes the active project.
            Dim rerun As New RunningEdition("003_Lorvolin", oldPath)
            rerun.Run(Sub(root) opened = Describe(root.ActiveDocument))

            Assert.Equal("", String.Join(vbLf, run.Failures.Concat(rerun.Failures)))
            ' A byte order mark is trimmed before checking that the file begins as XML.
            Assert.StartsWith("<", File.ReadAllText(oldPath).TrimStart(ChrW(&HFEFF)))
            Assert.Equal(saved, opened)
        End Sub

        <Fact>
        Public Sub AProjectOfTheOtherEditionIsRefusedWithItsMessage()
            ' The overseas edition saves a .ppg20e project, which the Japanese edition then gets
            ' on its command line.
            Dim run As New RunningEdition("005_Lorvolin")
            Dim filePath As String = Path.Combine(run.Folder, "overseas.ppg20e")
            run.Run(Sub(root) run.Click("fileNewMenuItem"),
                    Sub(root) Save(run, root, filePath))

            Dim rerun As New RunningEdition("003_Lorvolin", filePath)
            Dim document As Document = Nothing
            rerun.Run(Sub(root) document = root.ActiveDocument)

            Assert.Equal("", String.Join(vbLf, run.Failures.Concat(rerun.Failures)))
            ' The refused file leaves no active project, and the only box noted is the refusal,
            ' which ends with the path.
            Assert.Null(document)
            Assert.Equal({"このファイルはEnglish_Lorvolinのファイルではありません。" & Environment.NewLine & Environment.NewLine & "物件ファイルを開けませんでした。ファイル: " & filePath}, rerun.Boxes)
        End Sub

        <Fact>
        Public Sub ExitAnsweredNoClosesWithoutWriting()
            Dim run As New RunningEdition("003_Lorvolin")
            Dim filePath As String = Path.Combine(run.Folder, "kept.ppg40jp")
            Dim bytes As Byte() = Nothing
            ' After the save, Fill changes the project. When the steps run out, PlayStep clicks
            ' File > Exit, and Answer meets the save prompt with No.
            run.Run(Sub(root) run.Click("fileNewMenuItem"),
                    Sub(root)
                        Save(run, root, filePath)
                        bytes = File.ReadAllBytes(filePath)
                        Fill(root, root.ActiveDocument.TubingSystems.ItemAt(0), 1)
                    End Sub)

            Assert.Equal("", String.Join(vbLf, run.Failures))
            Assert.Equal({"物件「kept.ppg40jp」は変更されています。" & Environment.NewLine & Environment.NewLine & "変更を保存しますか？"}, run.Boxes)
            ' The bytes are unchanged, so answering No wrote nothing to the file.
            Assert.Equal(bytes, File.ReadAllBytes(filePath))
        End Sub

        ''' <summary>Places an outdoor and an indoor unit joined by a tube and a text, on the layers the canvas uses.</summary>
        Private Shared Sub Fill(ByVal root As Root, ByVal ts As TubingSystem, ByVal n As Integer)
            ' Each shape's Tag points back at its document object, and the object holds its shape;
            ' both links are set for the units, the tube and the comment.
            Dim ou As OutdoorUnit = ts.OutdoorUnits.Add()
            ou.Master = FixedDatas.OutdoorUnits.ItemAt(0)
            ou.MasterDivision = ou.Master.Division
            ou.Shape = ts.SdoPage.Shapes.AddImage(New SdoPoint(100, 100 * n), root.ImageManager.GetImage(ou.Master.ImageKey), PpgGlobalModule.ReservedLayerKeys.Unit)
            ou.Shape.Tag = ou
            Dim iu As IndoorUnit = ts.IndoorUnits.Add()
            iu.Master = FixedDatas.IndoorUnits.ItemAt(n)
            iu.MasterDivision = iu.Master.Division
            iu.Shape = ts.SdoPage.Shapes.AddImage(New SdoPoint(500, 100 * n), root.ImageManager.GetImage(iu.Master.ImageKey), PpgGlobalModule.ReservedLayerKeys.Unit)
            iu.Shape.Tag = iu
            ' The tube runs level from the outdoor unit's pin to the indoor unit's pin, both at y
            ' = 100 × n.
            Dim line As SdoPolylineShape = ts.SdoPage.Shapes.AddRightAnglePolylineShape(PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing)
            line.Vertexes.Add(New SdoPoint(100, 100 * n))
            line.Vertexes.Add(New SdoPoint(500, 100 * n))
            Dim tb As Tube = ts.Tubes.Add()
            tb.Shape = line
            line.Tag = tb
            tb.Length = 12.5 * n
            Dim text As Comment = ts.Comments.Add()
            text.Shape = ts.SdoPage.Shapes.AddText(New SdoPoint(300, 100 * n + 50), "note " & n.ToString(), PpgGlobalModule.ReservedLayerKeys.FreeText_RefrigerantTubing)
            text.Shape.Tag = text
        End Sub

        ''' <summary>Saves the active project under the path through File > Save and describes it.</summary>
        Private Shared Function Save(ByVal run As RunningEdition, ByVal root As Root, ByVal filePath As String) As String
            ' The path is set before File > Save. Answer would note any Save As dialog as an
            ' unexpected modal form.
            root.ActiveDocument.FilePath = filePath
            run.Click("fileSaveMenuItem")
            Return Describe(root.ActiveDocument)
        End Function

        Private Shared Function Describe(ByVal doc As Document) As String
            ' The subject name comes first, then for each system its text, its units as model and
            ' pin, its tubes as length and vertex count, and only its comments in Normal status.
            Dim lines As New List(Of String) From {doc.Properties.SubjectName}
            For Each ts As TubingSystem In doc.TubingSystems
                lines.Add(ts.Text)
                lines.AddRange(ts.OutdoorUnits.Cast(Of OutdoorUnit)().Select(Function(unit) unit.Master.ModelName & " " & unit.Shape.Pin.ToString()))
                lines.AddRange(ts.IndoorUnits.Cast(Of IndoorUnit)().Select(Function(unit) unit.Master.ModelName & " " & unit.Shape.Pin.ToString()))
                lines.AddRange(ts.Tubes.Cast(Of Tube)().Select(Function(tb) tb.Length.ToString() & " " & tb.Shape.Vertexes.Count.ToString()))
                lines.AddRange(ts.Comments.Cast(Of Comment)().Where(Function(text) text.Status = CommentStatusKeys.Normal).Select(Function(text) text.Shape.Text))
            Next
            Return String.Join(vbLf, lines)
        End Function

    End Class

    ''' <summary>
    ''' Runs an edition through its root's Run, as its Program_*.Main does, on the edition's shipped
    ''' data, new settings and the given command line, plays a test's steps on the running main
    ''' window, one a timer tick, and leaves through File > Exit. The project dialog gets a name and
    ''' OK, the region prompt OK; message boxes are noted and answered No; anything else fails.
    ''' </summary>
    Friend Class RunningEdition
        ''' <summary>
        ''' Each instance gets its own new temporary folder for saved files and settings.
        ''' </summary>
        Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "Lorvolin.Tests." & Guid.NewGuid().ToString("N"))
        Public ReadOnly Boxes As New List(Of String)
        Public ReadOnly Failures As New List(Of String)
        Private ReadOnly _edition As String
        Private ReadOnly _commandLine As String
        Private _root As Root
        Private _steps As Queue(Of Action(Of Root))
        ''' <summary>
        ''' Counts every PlayStep tick, including waiting ones; at 200 ms a tick, 300 ticks is the
        ''' one-minute limit.
        ''' </summary>
        Private _ticks As Integer

        Public Sub New(ByVal edition As String, Optional ByVal commandLine As String = "")
            _edition = edition
            _commandLine = commandLine
            Directory.CreateDirectory(Folder)
        End Sub

        Public Sub Run(ByVal ParamArray steps As Action(Of Root)())
            _steps = New Queue(Of Action(Of Root))(steps)
            ' The shipped data sits beside the test host only for the run; the list returned here
            ' lets Finally remove it again.
            Dim placed As List(Of String) = MasterDataTests.ShippedData.PlaceNextToTestHost(_edition)
            ' Any edition other than 003_Lorvolin is set up as the overseas one.
            Dim japanese As Boolean = _edition = "003_Lorvolin"
            Dim rra As New RootRunArgs With {.MaxAddChargeCount = 6, .MaxSizeUpIndex = 6, .HRBoxSizeUpIndex = 6,
                .MasterDataBasePath = Application.StartupPath & "\MasterData\master.mdb", .PictureTopFolder = Application.StartupPath & "\Pictures",
                .DefaultFileExtension = If(japanese, ".ppg40jp", ".ppg20e"), .DataSet = If(japanese, "Japanese_Lorvolin", "English_Lorvolin"),
                .NewSystemBaseName = If(japanese, "系統", "System")}
            ' The Excel master path points at the same database file as the master data path.
            rra.MasterDataExcelFilePath = rra.MasterDataBasePath
            Dim settings As String = Environment.GetEnvironmentVariable("XDG_DATA_HOME")
            ' The old value is kept and put back in Finally, while the edition writes its settings
            ' into this run's folder.
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", Folder)
            If japanese Then
                rra.ObjectCreator = New ObjectCreator_JP(Nothing)
                _root = New Root_JP({_commandLine})
            Else
                rra.ObjectCreator = New ObjectCreator_OS(Nothing)
                _root = New Root_OS({_commandLine})
            End If
            ' Mono holds a timer while its tick runs, so the dialogs a step opens are answered by a second one.
            Dim failed As Threading.ThreadExceptionEventHandler = Sub(sender, e) Failures.Add(e.Exception.ToString())
            ' PlayStep ticks every 200 ms and Answer every 100 ms; Using disposes both timers once
            ' Run returns.
            Using timer As New Timer With {.Interval = 200}, answerer As New Timer With {.Interval = 100}
                AddHandler timer.Tick, AddressOf PlayStep
                AddHandler answerer.Tick, AddressOf Answer
                ' Exceptions on the UI thread are noted as failures instead of opening an error
                ' dialog.
                AddHandler Application.ThreadException, failed
                timer.Start()
                answerer.Start()
                Try
                    ' Returns only when the application exits, through File > Exit or through the
                    ' time limit in PlayStep.
                    _root.Run(rra)
                Finally
                    RemoveHandler Application.ThreadException, failed
                    DrawingJobsTests.Release()
                    Environment.SetEnvironmentVariable("XDG_DATA_HOME", settings)
                    MasterDataTests.ShippedData.Remove(placed)
                End Try
            End Using
        End Sub

        ''' <summary>Clicks the main menu's item of that name.</summary>
        Public Sub Click(ByVal name As String)
            DrawingJobsTests.Menu(_root.MainWindow, name)
        End Sub

        ''' <summary>Clicks the File menu's recent-file entry for the path.</summary>
        Public Sub ClickRecent(ByVal filePath As String)
            Dim menu As MenuStrip = CType(_root.MainWindow.Controls.Find("mainMenuStrip", True)(0), MenuStrip)
            ' A recent entry matches when its Tag equals the path, and items without a Tag never
            ' match. If nothing matches, First throws, and PlayStep notes that as a failure.
            CType(menu.Items("fileMenuItem"), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem)().First(Function(item) filePath.Equals(item.Tag)).PerformClick()
        End Sub

        Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
            ' Works on a copy of the open forms, because answering closes forms during the loop.
            For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                If form.GetType().Name = "MessageBoxForm" Then
                    ' The text comes from the box form's non-public msgbox_text field; setting
                    ' DialogResult to No then closes the modal box.
                    Boxes.Add(CStr(form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)))
                    form.DialogResult = DialogResult.No
                ElseIf form.GetType().Name = "filePropertyDialog" Then
                    form.Controls.Find("projectNameTextBox", True)(0).Text = "TestProject"
                    CType(form.Controls.Find("schematicRadioButton", True)(0), RadioButton).Checked = True
                    CType(form.Controls.Find("okButton", True)(0), Button).PerformClick()
                ElseIf TypeOf form Is RegionSetting Then
                    CType(form.Controls.Find("ok_Button", True)(0), Button).PerformClick()
                ElseIf form.Modal Then
                    Failures.Add(form.GetType().Name & ": " & form.Text)
                    form.Close()
                End If
            Next
        End Sub

        ' A failure is noted, never thrown, so no error box waits.
        Private Sub PlayStep(ByVal sender As Object, ByVal e As EventArgs)
            _ticks += 1
            ' 300 ticks of 200 ms make a minute; exiting lets the run end with this failure noted.
            If _ticks = 300 Then Failures.Add("not done within a minute") : Application.Exit()
            Dim window As MainWindow = _root.MainWindow
            DrawingJobsTests.StopTimers(window)
            ' Steps wait while the main window is missing or hidden or the splash screen is still
            ' open.
            If window Is Nothing OrElse Not window.Visible OrElse Application.OpenForms.OfType(Of SplashScreen)().Any() Then Return
            Try
                ' One step per tick; once the queue is empty, every tick clicks File > Exit until
                ' the application closes.
                If _steps.Count > 0 Then _steps.Dequeue()(_root) Else Click("fileExitMenuItem")
            Catch ex As Exception
                Failures.Add(ex.ToString())
                ' Clearing the queue sends the next tick straight to Exit.
                _steps.Clear()
            End Try
        End Sub
    End Class

End Namespace
