Imports System.Windows.Forms
Imports Lorvolin
Imports Lorvolin.DialogObjects
Imports Lorvolin.FixedDataObjects

Namespace StartupTests

    ''' <summary>
    ''' Each edition starts through its root's Run, as its Program_*.Main does, on the edition's shipped
    ''' data and with new settings (a first start), and leaves through File > Exit.
    ''' </summary>
    <Collection("FixedDatas")>
    Public Class EditionStartupTests

        <Fact>
        Public Sub TheJapaneseEditionOpensItsMainWindowOnTheStartPageAndExits()
            Dim start As New EditionStart("003_Lorvolin")
            Dim root As Root = start.Run(Function() New Root_JP({""}),
                New RootRunArgs With {.ObjectCreator = New ObjectCreator_JP(Nothing), .MaxAddChargeCount = 6, .MaxSizeUpIndex = 6, .HRBoxSizeUpIndex = 6})

            Assert.Equal({"ツールボックス", "ファイル", "新規作成", "開く"}, start.Seen)
            Assert.Empty(start.OtherWindows)
            Assert.True(start.Loaded)
            Assert.Null(root.MainWindow)
            ' FormClosed saved the window and splitter state before the settings were written.
            Assert.Contains("<SplitterState", File.ReadAllText(Path.Combine(root.LocalApplicationDataFolderPath, "Program.config")))
        End Sub

        <Fact>
        Public Sub TheOverseasEditionAsksForTheDefaultRegionOnFirstStartAndKeepsIt()
            Dim start As New EditionStart("005_Lorvolin")
            Dim root As Root = start.Run(Function() New Root_OS({""}),
                New RootRunArgs With {.ObjectCreator = New ObjectCreator_OS(Nothing), .MaxAddChargeCount = 7, .MaxSizeUpIndex = 9, .HRBoxSizeUpIndex = 7})

            Assert.Equal({"Toolbox", "File", "New File", "Open File"}, start.Seen)
            Assert.Empty(start.OtherWindows)
            Assert.True(start.Loaded)
            Assert.True(start.RegionAsked)
            Using config As New AppConfig(root.LocalApplicationDataFolderPath, Lorvolin.Root.ApplicationModeKeys.海外版)
                Assert.Equal(DefaultRegionForNewProjectsKeys.Oceania, config.DefaultRegionForNewProjects)
            End Using
        End Sub

        ''' <summary>
        ''' Help > Version Information shows the running executable's version in the text master's
        ''' sentence and its copyright, which each edition's executable takes from the core. Under the
        ''' test host there is no entry assembly, and My.Application reads the core that calls it.
        ''' </summary>
        <Fact>
        Public Sub VersionInformationShowsTheRunningVersionAndTheCoreCopyright()
            Dim labels As New Dictionary(Of String, String)
            DrawingJobsTests.JapaneseSession.Answer =
                Function(form)
                    If Not TypeOf form Is AboutDialog Then Return False
                    For Each name As String In {"versionLabel", "copyrightLabel"}
                        labels(name) = form.Controls.Find(name, True)(0).Text
                    Next
                    form.Close()
                    Return True
                End Function
            DrawingJobsTests.JapaneseSession.Run(Sub(s) s.Menu("helpAboutMenuItem"))

            Dim running As Reflection.Assembly = If(Reflection.Assembly.GetEntryAssembly(), GetType(Root).Assembly)
            Dim version As Version = running.GetName().Version
            Assert.Equal(String.Format("{0}.{1}{2} (リリース {3})", version.Major, version.Minor, version.Build, version.Revision), labels("versionLabel"))
            Assert.Equal(Copyright(running), labels("copyrightLabel"))
            Assert.Equal("Copyright ©Lorvolin 2019", Copyright(GetType(Root).Assembly))
            Assert.Equal(Copyright(GetType(Root).Assembly), Copyright(GetType(Root_JP).Assembly))
            Assert.Equal(Copyright(GetType(Root).Assembly), Copyright(GetType(Root_OS).Assembly))
        End Sub

        ''' <summary>
        ''' Help > Manager Mode takes its code from the program's .config (the tests' own code there), and
        ''' the code turns manager mode on.
        ''' </summary>
        <Fact>
        Public Sub TheManagerCodeOfTheProgramsConfigTurnsManagerModeOn()
            Dim managerMode As Boolean = False
            DrawingJobsTests.JapaneseSession.Run(
                Sub(s)
                    ' The result message is closed.
                    DrawingJobsTests.JapaneseSession.Answer = Function(form)
                                                                  form.Close()
                                                                  Return True
                                                              End Function
                    Using dialog As New PasswordInputDialog(s.Root)
                        dialog.Show()
                        dialog.Controls.Find("_passTextBox", True)(0).Text = "TEST90"
                        CType(dialog.Controls.Find("_okButton", True)(0), Button).PerformClick()
                    End Using
                    managerMode = s.Root.ActiveDocument.Properties.ManagerMode
                End Sub)

            Assert.True(managerMode)
        End Sub

        Private Shared Function Copyright(ByVal program As Reflection.Assembly) As String
            Return CType(Attribute.GetCustomAttribute(program, GetType(Reflection.AssemblyCopyrightAttribute)), Reflection.AssemblyCopyrightAttribute)?.Copyright
        End Function

    End Class

    ''' <summary>
    ''' File > Export Text File, all boxes selected, writes each list of the project to a file of
    ''' the export folder named by the subject and the text master's name of the list.
    ''' </summary>
    <Collection("FixedDatas")>
    Public Class TextFileJobsTests

        <Fact>
        Public Sub TheTextExportWritesEachListUnderItsName()
            Dim folder As String = Path.Combine(Path.GetTempPath(), "Lorvolin.Tests." & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(folder)
            Dim seen As New List(Of String), files As String() = Nothing
            ' OK shows its message box while the dialog stays open: the box is answered first.
            DrawingJobsTests.JapaneseSession.Answer =
                Function(form)
                    Dim message As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                    If seen.Count = 0 AndAlso TypeOf form Is TextExportDialog Then
                        seen.Add(form.Text)
                        CType(form.Controls.Find("selectAllButton", True)(0), Button).PerformClick()
                        form.BeginInvoke(New MethodInvoker(AddressOf CType(form.Controls.Find("OK_Button", True)(0), Button).PerformClick))
                    ElseIf seen.Count > 0 AndAlso message IsNot Nothing Then
                        seen.Add(PlanModeTests.PlanSession.BoxText(message))
                        message.Close()
                    Else
                        Return TypeOf form Is TextExportDialog
                    End If
                    Return True
                End Function
            Try
                DrawingJobsTests.JapaneseSession.Run(Sub(s)
                                                         s.PlaceSystem(1)
                                                         s.Menu("toolAutoTubingMenuItem")
                                                         s.Root.AppConfig.TextExportFolderPath = folder
                                                         s.Menu("fileExportTextFileMenuItem")
                                                     End Sub)
                files = Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal).ToArray()
            Finally
                Directory.Delete(folder, True)
            End Try

            Assert.Equal({"エクスポート", "テキストファイルのエクスポートが正常に終了しました。"}, seen)
            Assert.Equal({"_室内機.csv", "_室外機.csv", "_実能力計算表.csv", "_冷媒配管系統図集計表(詳細).csv", "_冷媒配管系統図集計表.csv", "_系統.csv"}.OrderBy(Function(f) f, StringComparer.Ordinal), files)
        End Sub

    End Class

    ''' <summary>
    ''' Runs an edition's root until its main window is up with its master data and images loaded,
    ''' notes the toolbox and start page texts, and exits from File > Exit. Root.Run reads its data
    ''' next to the running executable (under dotnet test, the test host), so the edition's
    ''' SystemData.xml, MasterData and Pictures are put there for the run. The region prompt is
    ''' answered with Oceania, and any other window (a message box) is noted and closed.
    ''' </summary>
    Friend Class EditionStart
        Public ReadOnly Seen As New List(Of String)
        Private ReadOnly _steps As New DrawingJobsTests.SessionSteps
        Public ReadOnly OtherWindows As List(Of String) = _steps.Failures
        Public RegionAsked As Boolean
        Public Loaded As Boolean
        Private ReadOnly _edition As String

        Public Sub New(ByVal edition As String)
            _edition = edition
        End Sub

        Public Function Run(ByVal createRoot As Func(Of Root), ByVal rra As RootRunArgs) As Root
            Dim placed As List(Of String) = MasterDataTests.ShippedData.PlaceNextToTestHost(_edition)
            rra.MasterDataBasePath = Application.StartupPath & "\MasterData\master.mdb"
            rra.MasterDataExcelFilePath = rra.MasterDataBasePath
            rra.PictureTopFolder = Application.StartupPath & "\Pictures"
            Dim settings As String = Environment.GetEnvironmentVariable("XDG_DATA_HOME")
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Path.GetTempPath(), "Lorvolin.Tests." & Guid.NewGuid().ToString("N")))
            Dim root As Root = createRoot()
            Using timer As Timer = _steps.Start(250, Sub() Drive(root))
                Try
                    root.Run(rra)
                Finally
                    DrawingJobsTests.Release()
                    Environment.SetEnvironmentVariable("XDG_DATA_HOME", settings)
                    MasterDataTests.ShippedData.Remove(placed)
                End Try
            End Using
            Return root
        End Function

        ' Runs on every tick until Run returns; the texts are noted in a step of their own before the exit.
        Private Sub Drive(ByVal root As Root)
            _steps.Drive(root, Sub() Note(root))
            For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                If TypeOf form Is RegionSetting Then
                    RegionAsked = True
                    CType(form.Controls.Find("settingRegionRadioButton3", True)(0), RadioButton).Checked = True
                    CType(form.Controls.Find("ok_Button", True)(0), Button).PerformClick()
                    Return
                ElseIf Not TypeOf form Is MainWindow AndAlso Not TypeOf form Is SplashScreen Then
                    OtherWindows.Add(form.GetType().Name & ": " & form.Text)
                    form.Close()
                    Return
                End If
            Next
        End Sub

        Private Sub Note(ByVal root As Root)
            Loaded = root.ImageManager IsNot Nothing AndAlso FixedDatas.OutdoorUnits.Count > 0
            Seen.Add(root.MainWindow.Controls.Find("toolBoxLabel", True)(0).Text)
            Dim startPage As ListView = CType(root.MainWindow.Controls.Find("nonActiveDocumentListView", True)(0), ListView)
            Seen.Add(startPage.Groups(0).Header)
            Seen.AddRange(startPage.Items.Cast(Of ListViewItem)().Select(Function(item) item.Text))
        End Sub
    End Class

End Namespace
