''' <summary>
''' Program_OS is the startup module for this edition. It copies the command-line arguments without
''' the executable path, turns on the WinForms visual settings, and fills one RootRunArgs with fixed
''' paths, limits, text sizes and names. It then builds Root_OS from the arguments and hands the
''' settings to Run, which holds control for the rest of the session. The shared Root field is set
''' only after every setting is filled in.
''' </summary>
Friend Module Program_OS

    Public Root As Root_OS = Nothing

    Public Sub Main()

        ' The default is a one-element array holding an empty string, so Root_OS always gets a
        ' non-empty array even when no arguments are given.
        Dim args() As String = {""}
        If System.Environment.GetCommandLineArgs.Length >= 2 Then
            ReDim args(System.Environment.GetCommandLineArgs.Length - 2)
            ' GetCommandLineArgs puts the executable path at index 0, so copying starts at 1; for
            ' "app.exe a b" the length is 3, ReDim gives indices 0..1, and args becomes {"a",
            ' "b"}.
            For i As Integer = 1 To System.Environment.GetCommandLineArgs.Length - 1
                args(i - 1) = System.Environment.GetCommandLineArgs(i)
            Next i
        End If

        ' These two WinForms calls must run before any window is created, so they come before Root
        ' is built or run.
        System.Windows.Forms.Application.EnableVisualStyles()
        System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(False)
        '/*******************************************************************************
        Dim runargs As New RootRunArgs
        '/******************************
        '/* アプリケーション環境設定
        '/******************************
        runargs.ApplicationIcon = My.Resources.ApplicationIcon_OS
        '/******************************
        '/* オブジェクトクリエイター
        '/******************************
        runargs.ObjectCreator = New ObjectCreator_OS(Root)
        '/******************************
        '/* マスターデータベースパス設定
        '/******************************
        runargs.MasterDataBasePath = System.Windows.Forms.Application.StartupPath & "\MasterData\spgdsmdt(english_Melbetec).mdb"
        ' Every data path is built from StartupPath, so the MasterData, Pictures, DxfData,
        ' Documents and Template folders must sit beside the executable.
        runargs.MasterDataExcelFilePath = System.Windows.Forms.Application.StartupPath & "\MasterData\spgdsmdt(english_Melbetec)Ver2.xls"   'マスターデータEXcelパス 設定追加
        '/******************************
        '/* 仕様・資料等パス設定
        '/******************************
        runargs.PictureTopFolder = System.Windows.Forms.Application.StartupPath & "\Pictures"
        runargs.CADDataTopFolder = System.Windows.Forms.Application.StartupPath & "\DxfData"
        runargs.ManualFilePath = System.Windows.Forms.Application.StartupPath & "\Documents\ppg20Eng_manual.pdf"
        '/******************************
        '/* 機器リスト設定
        '/******************************
        runargs.EquipmentListTemplatePath = System.Windows.Forms.Application.StartupPath & "\Template\EquipmentList.xlsx"
        '/******************************
        '/* ファイル保存時の拡張子を設定
        '/******************************
        runargs.DefaultFileExtension = ".ppg20e"
        '/******************************
        '/* 製品仕向地設定
        '/******************************
        runargs.DataSet = "English_Lorvolin"
        '/******************************
        '/* 増設チャージ数設定
        '/******************************
        runargs.MaxAddChargeCount = 7
        '/******************************
        '/* 最大サイズアップ設定
        '/******************************
        runargs.MaxSizeUpIndex = 9
        ' The fixed index limits used by this edition are set here; HRBoxSizeUpIndex is set
        ' separately from MaxSizeUpIndex.
        runargs.HRBoxSizeUpIndex = 7
        '/******************************
        '/* 各サイズ文字設定
        '/******************************
        runargs.NormalTextBaseHeight = 15.0!
        ' The three text base heights use the Single suffix (!) and are all 15 here.
        runargs.InfomationTextBaseHeight = 15.0!
        runargs.DebugTextBaseHeight = 15.0!
        '/******************************
        '/* ストック品番プレフィックス設定
        '/******************************
        runargs.StockNumberDefaultPrefix_PAC = "SPW-"
        '/******************************
        '/* 新規物件作成時に付けるベース名設定
        '/******************************
        runargs.NewSystemBaseName = "System"
        '/******************************
        '/* 各種情報文字高さ設定
        '/******************************
        runargs.InformationFontName = "Arial"
        runargs.InformationFontSize = 8.0!
        '/******************************
        '/* 体験版フラグ設定
        '/******************************
        runargs.IsTrialVersion = False
        '/*******************************************************************************
        Root = New Root_OS(args)
        ' Root is assigned before Run is called, so Root holds the running instance for the whole
        ' session.
        Root.Run(runargs)

    End Sub

End Module
