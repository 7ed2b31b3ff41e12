''' <summary>
''' Starts the Japanese edition. It copies the command-line arguments that follow the executable
''' name, turns on visual styles, and fills a RootRunArgs with this edition's file locations, limits
''' and fonts. It then hands that RootRunArgs to Root_JP.Run.
''' </summary>
Friend Module Program_JP

    Public Root As Root_JP = Nothing

    <STAThread()>
    Public Sub Main()
        ' With no arguments this stays a one-element array holding an empty string, so Root_JP
        ' never receives an empty array.
        Dim runArgs As String() = {""}

        If Environment.GetCommandLineArgs.Length >= 2 Then
            ' The upper bound is Length - 2, which gives Length - 1 slots; for example, the
            ' executable plus two arguments gives a two-element array filled from index 1 onward.
            runArgs = New String(Environment.GetCommandLineArgs.Length - 2) {}
            For index As Integer = 1 To Environment.GetCommandLineArgs.Length - 1
                runArgs(index - 1) = Environment.GetCommandLineArgs(index)
            Next index
        End If

        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)

        Dim rra As New RootRunArgs
        rra.ApplicationIcon = My.Resources.ApplicationIcon_JP
        ' Root is still Nothing when it is passed here, because the Root_JP instance is created
        ' only just before Run.
        rra.ObjectCreator = New ObjectCreator_JP(Root)
        rra.MasterDataBasePath = Application.StartupPath & "\MasterData\spgdsmdt(japanese_Melbetec).mdb"
        rra.MasterDataExcelFilePath = Application.StartupPath & "\MasterData\spgdsmdt(Japanese_Melbetec)Ver4.xls"
        rra.PictureTopFolder = Application.StartupPath & "\Pictures"
        rra.CADDataTopFolder = Application.StartupPath & "\DxfData"
        rra.ManualFilePath = Application.StartupPath & "\Documents\ppg40Jp_manual.pdf"
        rra.EquipmentListTemplatePath = Application.StartupPath & "\Template\EquipmentList.xlsx"
        rra.DefaultFileExtension = ".ppg40jp"
        rra.DataSet = "Japanese_Lorvolin"
        rra.MaxAddChargeCount = 6
        rra.MaxSizeUpIndex = 6
        rra.HRBoxSizeUpIndex = 6
        rra.NormalTextBaseHeight = 18
        rra.InfomationTextBaseHeight = 18
        rra.DebugTextBaseHeight = 15
        rra.StockNumberDefaultPrefix_PAC = "CS-"
        rra.NewSystemBaseName = "系統"
        rra.InformationFontName = "MS UI Gothic"
        rra.InformationFontSize = 9.0F
        rra.IsTrialVersion = False

        Root = New Root_JP(runArgs)
        Root.Run(rra)
    End Sub

End Module
