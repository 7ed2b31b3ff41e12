' Application root that other objects reach for shared services and settings. The constructor
' works out the version, per-version local data folder, command-line file and default printer, and
' sets up the PDF license and CAD runtime. Run then builds the text manager, splash screen,
' commands, configuration, documents, dialogs and main window, and blocks in the message loop.
' When the window closes, Run disposes those objects. Dispose separately releases the active
' document and the shared CAD services. Wait cursors are tracked on a shared per-form stack, so
' nested Begin/End pairs restore cursors correctly.
Imports System.Drawing.Printing
Imports System.IO

Imports Belnedex.CadDrawing
Imports Belnedex.CadRuntime
Imports Lorvolin.DialogObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.Utilitys

Public Class Root

    ''' <summary>Rootの仲間うちから参照できます</summary>
    Protected Class Constants
        ''' <summary>
        ''' Shared settings only; the private constructor below prevents creating instances.
        ''' </summary>
        Public Shared ReadOnly programSeriesNameFolder As String = "Lorvolin"
        Public Shared ReadOnly InstallFolderRegistryName As String = "InstallFolder"
        Public Shared ReadOnly ProductName As String = "PPGDS"
        Private Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' 国内 and 海外版 choose the product subfolder in Initialize; None adds no product folder.
    ''' </summary>
    Public Enum ApplicationModeKeys
        None
        国内
        海外版
    End Enum

    ''' <summary>
    ''' Set by Initialize from Application.ProductVersion.
    ''' </summary>
    Protected _majorVersion As String = ""
    Protected _minorVersion As String = ""

    Protected _localApplicationDataFolderPath As String = ""
    Protected _commandLineFilePath As String = ""

    Protected _activePrinterName As String = ""

    ''' <summary>スプラッシュスクリーン</summary>
    Protected WithEvents _splashScreen As SplashScreen = Nothing

    ''' <summary>ヘルプ</summary>
    Protected _helpProvider As HelpProvider = Nothing

    ''' <summary>一時保存場所</summary>
    Protected _temporaryFiles As TemporaryFiles = Nothing

    ''' <summary>アプリケーション関連データ</summary>
    Protected _appConfig As AppConfig = Nothing

    ''' <summary>プロジェクト</summary>
    Protected _documents As DocumentObjects.Documents = Nothing

    ''' <summary>ダイアログコレクション</summary>
    Protected _dialogs As Dialogs = Nothing

    ''' <summary>メインウィンドウ</summary>
    Protected _mainWindow As MainWindow = Nothing

    ''' <summary>テキスト管理クラス</summary>
    Protected _textManager As TextManager = Nothing
    Protected _imageManager As ImageManager = Nothing

    ''' <summary>コマンドクラス</summary>
    Protected _commands As Commands = Nothing

    Protected _objectCreator As ObjectCreator = Nothing

    ''' <summary>実行時のコマンドライン引数</summary>
    Protected _rootRunArgs As RootRunArgs = Nothing

    ''' <summary>アクティブプロジェクトに関するデータ</summary>
    Protected _masterData As ExcelMasterDatabase

    ''' <summary>
    ''' Raised only through OnActiveSystemChanged.
    ''' </summary>
    Public Event ActiveSystemChanged(activeSystem As TubingSystem)

    ''' <summary>起動時に開始するアプリケーションのモード</summary>
    Private _ApplicationMode As ApplicationModeKeys = ApplicationModeKeys.None
    Public ReadOnly Property ApplicationMode As ApplicationModeKeys
        Get
            Return _ApplicationMode
        End Get
    End Property

    ''' <summary>
    ''' Initialize runs before _ApplicationMode is set, so it must use the appMode argument rather
    ''' than the property. The global module then receives the same mode.
    ''' </summary>
    Public Sub New(args As String(), appMode As ApplicationModeKeys)
        Initialize(args, appMode)
        _ApplicationMode = appMode
        PpgGlobalModule.ApplicationMode = Me.ApplicationMode
    End Sub

    Protected Sub Initialize(args As String(), appMode As ApplicationModeKeys)
        Dim pv As String = Application.ProductVersion
        Dim i As Integer = pv.IndexOf(".")
        Dim p As Integer = pv.IndexOf(".", i + 1)
        _majorVersion = pv.Substring(0, i)
        _minorVersion = pv.Substring(i + 1, p - i - 1)
        ' Created once here and exposed through DiagramDrawingContainer.
        _diagramDrawingContainer = New Panel()

        ' Example result for 国内 and version 3.1: LocalApplicationData\Lorvolin\PPGDS\3.1; any
        ' other mode leaves out the product folder.
        _localApplicationDataFolderPath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        _localApplicationDataFolderPath = Path.Combine(_localApplicationDataFolderPath, Constants.programSeriesNameFolder)
        Select Case appMode
            Case ApplicationModeKeys.国内
                _localApplicationDataFolderPath = Path.Combine(_localApplicationDataFolderPath, "PPGDS")
            Case ApplicationModeKeys.海外版
                _localApplicationDataFolderPath = Path.Combine(_localApplicationDataFolderPath, "PPGDS_E")
            Case Else
        End Select
        ' Relies on the version fields set above.
        _localApplicationDataFolderPath = Path.Combine(_localApplicationDataFolderPath, Me.MajorAndMinorVersion)

        ' Only the first argument is used, as a file path; the others are ignored.
        If args.Length > 0 Then _commandLineFilePath = args(0)

        ' The default printer name is read only when a printer is installed; otherwise it stays
        ' empty.
        If PrinterSettings.InstalledPrinters.Count > 0 Then
            Dim pd As New PrintDocument
            _activePrinterName = pd.PrinterSettings.PrinterName
        End If

        ' Both run during construction, before Run creates any window.
        SetLicenseOfAsposeDlls()
        InitializeTeighaRuntime()
    End Sub

    ''' <summary>
    ''' The CAD services are Shared fields, so this sets up one pair for the process; Dispose
    ''' releases them.
    ''' </summary>
    Private Shared Sub InitializeTeighaRuntime()
        _cadRuntimeServices = New CadRuntimeServices()
        _cadPageServices = New Belnedex.CadDrawing.CadPageServices
    End Sub

    ''' <summary>
    ''' Any failure to load the Aspose.Pdf license is swallowed, so startup continues without it.
    ''' </summary>
    Private Shared Sub SetLicenseOfAsposeDlls()
        Try
            Dim pdfLicense As New Aspose.Pdf.License
            pdfLicense.SetLicense("Aspose.Pdf.lic")
            pdfLicense.Embedded = True

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>関連図を表すSdoPage の描画・編集で利用する</summary>
    Private _diagramDrawingContainer As Panel = Nothing
    Public ReadOnly Property DiagramDrawingContainer As Panel
        Get
            Return _diagramDrawingContainer
        End Get
    End Property

    Protected _activeSdoPage As Belnedex.DrawingObjects.SdoPage = Nothing
    Public Property ActiveSdoPage As Belnedex.DrawingObjects.SdoPage
        Get
            Return _activeSdoPage
        End Get
        Set(value As Belnedex.DrawingObjects.SdoPage)
            _activeSdoPage = value
        End Set
    End Property

    Public ReadOnly Property Commands As Commands
        Get
            Return _commands
        End Get
    End Property

    ''' <summary>バージョン情報を取得します</summary>
    Public ReadOnly Property MajorVersion As String
        Get
            Return _majorVersion
        End Get
    End Property
    Public ReadOnly Property MinorVersion As String
        Get
            Return _minorVersion
        End Get
    End Property
    Public ReadOnly Property MajorAndMinorVersion As String
        Get
            Return _majorVersion + "." + _minorVersion
        End Get
    End Property


    Public ReadOnly Property LocalApplicationDataFolderPath As String
        Get
            Return _localApplicationDataFolderPath
        End Get
    End Property

    Public ReadOnly Property CommandLineFilePath As String
        Get
            Return _commandLineFilePath
        End Get
    End Property

    Public ReadOnly Property ObjectCreator As ObjectCreator
        Get
            Return _objectCreator
        End Get
    End Property

    Public ReadOnly Property RootRunArgs As RootRunArgs
        Get
            Return _rootRunArgs
        End Get
    End Property

    Public Property MasterData As ExcelMasterDatabase
        Get
            Return _masterData
        End Get
        Set(value As ExcelMasterDatabase)
            _masterData = value
        End Set
    End Property

    ''' <summary>画面_メイン_ツールメニューのメニュー_機能 のHRBoxフラグ</summary>
    Private _HRBoxSupported As Boolean

    ''' <summary>画面_メイン_ツールメニューのメニュー_機能 の省エネフラグ</summary>
    Private _RenewalSupported As Boolean

    ''' <summary>画面_メイン_ツールメニューのメニュー_機能 の動力配線フラグ</summary>
    Private _PowerWiringSupported As Boolean

    ''' <summary>画面_メイン_ツールメニューのメニュー_機能 のGHPフラグ</summary>
    Private _GHPSupport As Boolean

    ''' <summary>
    ''' Overridable, so a subclass can report support for these menu functions differently.
    ''' </summary>
    Public Overridable ReadOnly Property HRBoxSupported As Boolean
        Get
            Return _HRBoxSupported
        End Get
    End Property

    Public Overridable ReadOnly Property RenewalSupported As Boolean
        Get
            Return _RenewalSupported
        End Get
    End Property

    Public Overridable ReadOnly Property PowerWiringSupported As Boolean
        Get
            Return _PowerWiringSupported
        End Get
    End Property

    Public Overridable ReadOnly Property GHPSupport As Boolean
        Get
            Return _GHPSupport
        End Get
    End Property

    Public Property ActivePrinterName As String
        Get
            Return _activePrinterName
        End Get
        Set(value As String)
            _activePrinterName = value
        End Set
    End Property

    ''' <summary>
    ''' Run must be called once after construction; it blocks until the main window closes, then
    ''' disposes what it created.
    ''' </summary>
    Public Overridable Sub Run(rra As RootRunArgs)
        _rootRunArgs = rra
        _objectCreator = _rootRunArgs.ObjectCreator

        '最初に言語を切り替えて使用するテキストリソースを作成
        Dim textMasterPath = Application.StartupPath + "\MasterData\PPGDSTextMaster.txt"
        _textManager = New TextManager(Me, textMasterPath)

        ' Shown and painted before the heavier construction below, so the user sees it during
        ' startup.
        _splashScreen = New SplashScreen(Me, 500)
        _splashScreen.Show()
        _splashScreen.Refresh()

        '[画面コンポーネントプロパティ設定]
        _commands = New Commands(Me)

        '以下、UIコンポーネントをインスタンス生成
        _temporaryFiles = New TemporaryFiles
        ' Uses the per-mode, per-version folder computed in Initialize.
        _appConfig = New AppConfig(_localApplicationDataFolderPath, ApplicationMode)

        _documents = New Documents(Me)
        _dialogs = New Dialogs(Me)

        ' The window receives the command-line file path to open.
        _mainWindow = New MainWindow(Me, _commandLineFilePath)
        _mainWindow.Icon = rra.ApplicationIcon

        ' Recreates the page services if Dispose has cleared them. The shape factory delegate must
        ' be set before any page builds shapes in the message loop.
        If _cadPageServices Is Nothing Then _cadPageServices = New Belnedex.CadDrawing.CadPageServices ' shapeの作成方法を定義する遅延read関数を指定しておく
        Belnedex.DrawingObjects.SdoShapeCollection.CreateShape =
            AddressOf Belnedex.CadDrawing.CadPageServices.CreateShapeExtension

        If _splashScreen IsNot Nothing Then
            _splashScreen.Owner = _mainWindow
        End If
        ' Blocks until the main window closes.
        Application.Run(_mainWindow)

        _mainWindow.Dispose()
        _mainWindow = Nothing

        _documents.Dispose()
        _documents = Nothing

        _appConfig.Dispose()
        _appConfig = Nothing

        _temporaryFiles.Dispose()
        _temporaryFiles = Nothing

        _textManager.Dispose()
        _textManager = Nothing

        ' The image manager exists only if InitializeImageManager was called.
        If _imageManager IsNot Nothing Then
            _imageManager.Dispose()
            _imageManager = Nothing
        End If

    End Sub

    ''' <summary>解放処理</summary>
    Public Sub Dispose()

        'Documentは他のオブジェクトと循環参照の関係にある
        If _documents.ActiveItem IsNot Nothing Then
            _documents.ActiveItem.Dispose()
        End If

        'teighaの終了処理
        If _cadPageServices IsNot Nothing Then
            _cadPageServices.Dispose()
            _cadPageServices = Nothing
        End If
        If _cadRuntimeServices IsNot Nothing Then
            _cadRuntimeServices.Dispose()
            _cadRuntimeServices = Nothing
        End If
    End Sub

    ''' <summary>スプラッシュスクリーン</summary>
    Public Property SplashScreen As SplashScreen
        Get
            Return _splashScreen
        End Get
        Set(value As SplashScreen)
            _splashScreen = value
        End Set
    End Property

    ''' <summary>ヘルプ</summary>
    Friend ReadOnly Property HelpProvider As HelpProvider
        Get
            Return _helpProvider
        End Get
    End Property

    ''' <summary>各コントロールがフォーカスを戴いたときにrootに移譲してください</summary>
    ''' <param name="ctrl">各コントロールはMe固定</param>
    ''' <param name="pageKey"><see cref="HelpPageKeys"/>の値を指定してください</param>
    Public Overridable Sub SetHelpTopic(ctrl As System.Windows.Forms.Control, pageKey As HelpPageKeys)

    End Sub

    ''' <summary>一時保存場所</summary>
    Friend ReadOnly Property TemporaryFiles As TemporaryFiles
        Get
            Return _temporaryFiles
        End Get
    End Property

    Public ReadOnly Property AppConfig As AppConfig
        Get
            Return _appConfig
        End Get
    End Property

    Public ReadOnly Property TextManager As TextManager
        Get
            Return _textManager
        End Get
    End Property

    Public ReadOnly Property ImageManager As ImageManager
        Get
            Return _imageManager
        End Get
    End Property

    ''' <summary>
    ''' Needs Run to have set _rootRunArgs, because the picture folder comes from it.
    ''' </summary>
    Public Sub InitializeImageManager()
        _imageManager = New ImageManager(Me, _rootRunArgs.PictureTopFolder)
    End Sub

    Public ReadOnly Property Documents As DocumentObjects.Documents
        Get
            Return _documents
        End Get
    End Property

    ''' <summary>
    ''' Needs Run to have created Documents; it returns the collection's active item.
    ''' </summary>
    Public ReadOnly Property ActiveDocument As DocumentObjects.Document
        Get
            Return Documents.ActiveItem
        End Get
    End Property

    Public ReadOnly Property Dialogs As Dialogs
        Get
            Return _dialogs
        End Get
    End Property

    Public ReadOnly Property MainWindow As MainWindow
        Get
            Return _mainWindow
        End Get
    End Property

    ''' <summary>
    ''' Closes and disposes the splash when it signals, and clears the field so later checks see
    ''' Nothing.
    ''' </summary>
    Private Sub _splashScreen_CloseSplash() Handles _splashScreen.CloseSplash
        If _splashScreen IsNot Nothing Then
            _splashScreen.Close()
            _splashScreen.Dispose()
            _splashScreen = Nothing
        End If
    End Sub

    Public Sub OnActiveSystemChanged(activeSystem As DocumentObjects.TubingSystem)
        RaiseEvent ActiveSystemChanged(activeSystem)
    End Sub

    ''' <summary>標準96dpiから現在の設定解像度への変換比率</summary>
    Private Shared _envDpiPar96Dpi As Double = 1.0

    ''' <summary>
    ''' Scales a 96-dpi pixel value by the stored ratio. With the ratio at its initial 1.0, values
    ''' pass through unchanged; with 1.25, 16 becomes 20.
    ''' </summary>
    Public Function GetEnvDpiPixel(pixelValue As Integer) As Integer
        Return CInt(pixelValue * _envDpiPar96Dpi)
    End Function

    Public ReadOnly Property EnvDpiPar96Dpi As Double
        Get
            Return _envDpiPar96Dpi
        End Get
    End Property

    ''' <summary>
    ''' WaitCursorの残りをきれいにする。ApplicationのIdle処理で実行されるTrycatchブロック内でエラー発生したときに使う。
    ''' </summary>
    Public Sub ClearWaitCursor()
        If _waitCursorFormStack IsNot Nothing Then
            _waitCursorFormStack.Clear()
        End If
    End Sub

    ''' <summary>システムプロセス処理中カーソル設定</summary>
    ''' <remarks>Form.ActiveFormに対してカーソルを設定する</remarks>
    Private Shared _waitCursorFormStack As Stack(Of Form)
    Public Sub BeginWaitCursor()
        BeginWaitCursor(False)
    End Sub
    ''' <summary>
    ''' isAnotherThread shows AppStarting instead of WaitCursor; the cursor is set only when a form
    ''' is active.
    ''' </summary>
    Public Sub BeginWaitCursor(isAnotherThread As Boolean)
        Dim af As Form = Form.ActiveForm
        If _waitCursorFormStack Is Nothing Then
            _waitCursorFormStack = New System.Collections.Generic.Stack(Of Form)
        End If
        _waitCursorFormStack.Push(af)
        Dim cursor As Cursor = Nothing
        If af IsNot Nothing Then
            If isAnotherThread Then
                cursor = Cursors.AppStarting
            Else
                cursor = Cursors.WaitCursor
            End If
            af.Cursor = cursor
        End If
    End Sub

    ''' <summary>
    ''' The default cursor is restored only when the popped form is no longer deeper in the stack,
    ''' so nested calls on one form keep the wait cursor until the outermost End. The stack is
    ''' dropped when empty.
    ''' </summary>
    Public Sub EndWaitCursor()
        If _waitCursorFormStack IsNot Nothing Then
            Dim tmp = _waitCursorFormStack.Pop()
            If tmp IsNot Nothing AndAlso Not _waitCursorFormStack.Contains(tmp) Then
                tmp.Cursor = Cursors.Default
            End If
            If _waitCursorFormStack.Count = 0 Then
                _waitCursorFormStack = Nothing
            End If
        End If
    End Sub

    Private Shared _waitCursorCounterDic As Dictionary(Of String, Integer) = Nothing

    Private Shared _cadRuntimeServices As Belnedex.CadRuntime.CadRuntimeServices = Nothing

    Private Shared _cadPageServices As Belnedex.CadDrawing.CadPageServices = Nothing

    ''' <summary>クリップボードをクリアする</summary>
    Public Sub ResetClipboard()
        If Clipboard.GetDataObject() IsNot Nothing Then
            Clipboard.Clear()
        End If
    End Sub
End Class
