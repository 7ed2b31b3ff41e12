' Keeps the application's user settings in a per-user Program.config file and exposes them as
' typed properties and load/save helpers. The constructor opens the file through
' Utilitys.ConfigFile, builds default text offsets, section flags and colors, then overlays
' whatever the file holds. Dispose writes those cached values back and calls Save. Other settings,
' such as folder paths, form bounds, splitter distances and printer choices, go straight to the
' ConfigFile on each access and reach disk on the next Save. Nested Names classes hold the group,
' item and attribute names each entry is stored under. Option Strict Off lets stored strings and
' Integers flow into enum, Integer and Boolean members without explicit casts.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Owns one ConfigFile for its whole lifetime. Any member that touches _configFile must run between
''' construction and Dispose, because Dispose sets it to Nothing.
''' </summary>
Public Class AppConfig
    Implements IDisposable

    ''' <summary>
    ''' Fallback texts for settings the user can change. The Private constructor means the class
    ''' serves only through its Shared fields.
    ''' </summary>
    Public Class DefaultDatas
        ''' <summary>
        ''' Returned by the OutputExcelFileNameAddText property when the GeneralOption group has no
        ''' stored value for it.
        ''' </summary>
        Public Shared ReadOnly OutputExcelFileNameAddText As String = " ポイント法計算書"
        Public Shared ReadOnly OuterWallSymbolFormat As String = "OW-1"
        Public Shared ReadOnly RoofSymbolFormat As String = "RW-1"
        Public Shared ReadOnly WindowpaneSymbolFormat As String = "OG-1"
        Public Shared ReadOnly SunshadeSymbolFormat As String = "S-1"
        ''' <summary>
        ''' Private, so no instance of DefaultDatas can be created from outside the class.
        ''' </summary>
        Private Sub New()
        End Sub
    End Class

#Region "定数宣言"

    '''<summary>構成ファイル名</summary>
    Protected ReadOnly _configFileName As String = "Program.config"
    ''' <summary>
    ''' Group name under which Print_ColorMode reads and writes the ColorMode attribute, without
    ''' needing a dialog instance.
    ''' </summary>
    Protected ReadOnly _printDialogName As String = "printDialog"

    '''<summary>文書ファイル履歴キー名</summary>
    Protected Class FileAccessHistryNames
        ''' <summary>
        ''' Group holding the recent-document entries. Each entry's value name is BaseValue followed
        ''' by its number, so entry 3 is stored as "Item3".
        ''' </summary>
        Public Shared ReadOnly Key As String = "DocumentFileAccessHistrys"
        '''<summary>アイテム数がnの時の名前</summary>
        Public Shared ReadOnly BaseValue As String = "Item"
        Private Sub New()
        End Sub
    End Class

    '''<summary>一般グループ項目名</summary>
    Protected Class GeneralOptionNames
        ''' <summary>
        ''' Group for general options. Each other field here is a value name inside this group, read
        ''' and written through GetValue and SetValue.
        ''' </summary>
        Public Shared ReadOnly Key As String = "GeneralOption"
        Public Shared ReadOnly AppModeValue As String = "AppMode"
        Public Shared ReadOnly SystemDiagramPrintModeValue As String = "SystemDiagramPrintMode"
        Public Shared ReadOnly AlwaysReleaseBackground As String = "AlwaysReleaseBackground"
        Public Shared ReadOnly DefaultFegionForNewProjectsValue As String = "DefaultFegionForNewProjectsValue"
        Public Shared ReadOnly Notes As String = "Notes"
        Public Shared ReadOnly Disclaimer As String = "Disclaimer"
        Public Shared ReadOnly Clauses As String = "Clauses"
        Public Shared ReadOnly DefaultFrequencyValue As String = "DefaultFrequency"    'PPG Delete 国内設定はProjectのRegionで管理
        Public Shared ReadOnly DefaultGasTypeValue As String = "DefaultGasType"    'PPG Add 2014/10/01 国内はプロジェクトの[項目情報]より「冷媒種類」を取得。UTを考慮。
        Public Shared ReadOnly DefaultVoltageValue As String = "DefaultVoltage"    'PPG Delete 国内設定はProjectのRegionで管理
        Public Shared ReadOnly CompanyNameValue As String = "CompanyName"
        Public Shared ReadOnly CurrentFolderPathValue As String = "CurrentFolderPath"    'PPG Add 2017/02/01
        Public Shared ReadOnly TextExportFolderPathValue As String = "TextExportFolderPath"    'PPG Add 2017/02/01
        Public Shared ReadOnly DXFExportFolderPathValue As String = "DXFExportFolderPath"    'PPG Add 2017/02/01
        Public Shared ReadOnly OutputExcelFileNameAddTextValue As String = "OutputExcelFileNameAddText"    'PPG Add 2014/10/01
        Public Shared ReadOnly ControlConfigSaveValue As String = "ControlConfigSave"    'PPG Add 2017/02/01
        Public Shared ReadOnly NotShowRenewalInfo As String = "NotShowRenewalInfo"    'PPG Add 2017/02/01

        Private Sub New()
        End Sub
    End Class
    '''<summary>環境カラーキー名</summary>
    Protected Class EnvironmentColorNames
        ''' <summary>
        ''' Group for drawing colors. Each value holds a color's ARGB as an upper-case hex string,
        ''' in the form ToArgb.ToString("X") produces.
        ''' </summary>
        Public Shared ReadOnly Key As String = "EnvironmentColors"
        '''<summary>背景色キー名</summary>
        Public Shared ReadOnly BackGroundColorValue As String = "BackGround"
        Public Shared ReadOnly MarginColorValue As String = "Margin"
        Public Shared ReadOnly GridColorValue As String = "Grid"
        Public Shared ReadOnly BlockBorderColorValue As String = "BlockBorderColor"
        Public Shared ReadOnly SystemBorderColorValue As String = "SystemBorderColor"
        Public Shared ReadOnly PageCenterColorValue As String = "PageCenterColor"
        'PPG Add 2017/03/01 Start
        Public Shared ReadOnly CaptureModeUnitBackColor As String = "CaptureModeUnitBackColor"
        Public Shared ReadOnly RefrigerantTube2WayColorValue As String = "RefrigerantTube2WayColor"
        Public Shared ReadOnly RefrigerantTube3WayColorValue As String = "RefrigerantTube3WayColor"
        Public Shared ReadOnly ControlWireColorValue As String = "ControlWireColor"
        Public Shared ReadOnly GroupingWireColorValue As String = "GroupingWireColor"
        Public Shared ReadOnly PowerSupplyWireSingleColorValue As String = "PowerSupplyWireSingleColor"
        Public Shared ReadOnly PowerSupplyWireMultipleColorValue As String = "PowerSupplyWireMultipleColor"
        'PPG Add 2017/03/01 E n d
        'PPG Add 2017/12/25 Start
        Public Shared ReadOnly NonEditCellBackColorValue As String = "NonEditCellBackColor"
        Public Shared ReadOnly PointTableChoiceBorderColorValue As String = "PointTableChoiceBorderColor"
        Public Shared ReadOnly PointsGoodForeColorValue As String = "PointsGoodForeColor"
        Public Shared ReadOnly PointsBadForeColorValue As String = "PointsBadForeColor"
        'PPG Add 2017/12/25 End
        Private Sub New()
        End Sub
    End Class

    Private Class DrawingEditerOptionNames
        Public Shared ReadOnly Key As String = "DrawingEditerOption"
        Public Shared ReadOnly MouseWheelZoomRate As String = "MouseWheelZoomRate"
        Public Shared ReadOnly SelectShapeVisibleType As String = "SelectShapeVisibleType"
        ''' <summary>
        ''' Built from Key during type initialization, giving the nested group path
        ''' "DrawingEditerOption\CadUseFileFindFolderPaths". Shared field initializers run in
        ''' declaration order, so Key must stay above this line; otherwise Key is still Nothing here
        ''' and the path loses its first part.
        ''' </summary>
        Public Shared ReadOnly CadUseFileFindFolderPathsKey As String = Key & "\CadUseFileFindFolderPaths"
    End Class

    '''<summary>フォームバウンドキー名</summary>
    Protected Class FormBoundNames
        ''' <summary>
        ''' Item name stored inside a group named after each form's Name. The X, Y, Width, Height
        ''' and WindowState attributes hang off this item.
        ''' </summary>
        Public Shared ReadOnly Key As String = "FormBounds"
        '''<summary>X座標キー名</summary>
        Public Shared ReadOnly XValue As String = "X"
        '''<summary>Y座標キー名</summary>
        Public Shared ReadOnly YValue As String = "Y"
        '''<summary>幅キー名</summary>
        Public Shared ReadOnly WidthValue As String = "Width"
        '''<summary>高さキー名</summary>
        Public Shared ReadOnly HeightValue As String = "Height"
        Public Shared ReadOnly WindowStateValue As String = "WindowState"
        Private Sub New()
        End Sub
    End Class

    '''<summary>メインスプリッターキー名</summary>
    Protected Class MainWindowSplitterNames
        ''' <summary>
        ''' Item name stored under the main window's Name group. Each splitter distance is one
        ''' attribute of this item.
        ''' </summary>
        Public Shared ReadOnly Key As String = "SplitterState"
        '''<summary>ツールボックスとグラフィックのスプリッター</summary>
        Public Shared ReadOnly ToolboxAndGraph As String = "ToolAndGraph"
        '''<summary>グラフィックとエラーリストのスプリッター</summary>
        Public Shared ReadOnly GraphAndErrorList As String = "GraphAndErrorlist"
        Public Shared ReadOnly MainAndInfomation As String = "MainAndInformation"
    End Class

    '''<summary>テキストオフセット</summary>
    Protected Class TextOffsetNames
        ''' <summary>
        ''' Group for label offsets; each label has an item whose X and Y attributes hold the
        ''' offset. Only the seven normal-mode labels have names here, so capture-mode offsets are
        ''' never stored in the file.
        ''' </summary>
        Public Shared ReadOnly Key As String = "TextOffsetSettings"
        Public Shared ReadOnly OutdoorUnit_DrawingNumber As String = "OutdoorUnit_DrawingNumber"
        Public Shared ReadOnly OutdoorUnit_ModelName As String = "OutdoorUnit_ModelName"
        Public Shared ReadOnly OutdoorUnit_Comment As String = "OutdoorUnit_Comment"

        '''<summary>室内機模型のセクション-図番キー名</summary>
        Public Shared ReadOnly IndoorUnit_DrawingNumber As String = "IndoorUnit_DrawingNumber"
        '''<summary>室内機模型のセクション-機種名キー名</summary>
        Public Shared ReadOnly IndoorUnit_ModelName As String = "IndoorUnit_ModelName"
        '''<summary>室内機模型のセクション-室名キー名</summary>
        Public Shared ReadOnly IndoorUnit_RoomName As String = "IndoorUnit_RoomName"

        Public Shared ReadOnly IndoorUnit_Comment As String = "IndoorUnit_Comment"

        '''<summary>X座標キー名</summary>
        Public Shared ReadOnly XValue As String = "X"
        '''<summary>Y座標キー名</summary>
        Public Shared ReadOnly YValue As String = "Y"
    End Class

    '''<summary>系統図セクション named</summary>
    Protected Class SystemDiagramSectionNames
        ''' <summary>
        ''' Group for the per-section print flags. Each section has its own item, and its flag is
        ''' read from that item's Value attribute.
        ''' </summary>
        Public Shared ReadOnly Key As String = "SystemDiagramSectionSettings"
        '''<summary>冷媒配管－配管サイズ項目名</summary>
        Public Shared ReadOnly TubingSize As String = "TubingSize"
        '''<summary>冷媒配管－配管長チェック項目名</summary>
        Public Shared ReadOnly TubingLengthCheck As String = "TubingLengthCheck"
        '''<summary>冷媒配管－継ぎ手一覧項目名</summary>
        Public Shared ReadOnly BranchList As String = "BranchList"
        '''<summary>冷媒配管－機器一覧項目名</summary>
        Public Shared ReadOnly UnitList As String = "UnitList"
        '''<summary>操作配線－線種項目名</summary>
        Public Shared ReadOnly WireList As String = "WireList"
        '''<summary>操作配線－コントローラー一覧項目名</summary>
        Public Shared ReadOnly ControllerList As String = "ControllerList"
        '''<summary>属性値キー名</summary>
        Public Shared ReadOnly Value As String = "Value"
    End Class

    '''<summary>プリンター設定グループ項目名</summary>
    Protected Class PrintDialogSettingNames
        ''' <summary>
        ''' Item name under a print dialog's Name group. PrinterName, PaperSize, ColorMode and
        ''' Quality are its attributes.
        ''' </summary>
        Public Shared ReadOnly Key As String = "PrintDialogSettings"
        '''<summary>DefaultPrinter項目名</summary>
        Public Shared ReadOnly PrinterName As String = "PrinterName"
        Public Shared ReadOnly PaperSize As String = "PaperSize"    'PPG Add 2014/10/01
        Public Shared ReadOnly ColorMode As String = "ColorMode"    'PPG Add 2016/06/01
        Public Shared ReadOnly Quality As String = "Quality"    'PPG Add 2016/06/01
    End Class
#End Region

    ''' <summary>
    ''' Indexes the fourteen label offsets held by TextOffsets. Values 0 to 6 are the normal drawing
    ''' labels, and 7 to 13 are the capture-mode versions of the same labels in the same order.
    ''' </summary>
    Public Enum TextOffsetKeys As Integer
        OutdoorUnit_DrawingNumber = 0
        OutdoorUnit_ModelName = 1
        OutdoorUnit_Comment = 2
        IndoorUnit_DrawingNumber = 3
        IndoorUnit_RoomName = 4
        IndoorUnit_ModelName = 5
        IndoorUnit_Comment = 6
        OutdoorUnit_DrawingNumber_CaptureMode = 7
        OutdoorUnit_ModelName_CaptureMode = 8
        OutdoorUnit_Comment_CaptureMode = 9
        IndoorUnit_DrawingNumber_CaptureMode = 10
        IndoorUnit_RoomName_CaptureMode = 11
        IndoorUnit_ModelName_CaptureMode = 12
        IndoorUnit_Comment_CaptureMode = 13
        ''' <summary>
        ''' min and max alias the first and last members so that loops can cover the whole range. A
        ''' new key needs max raised as well, or TextOffsets will leave it out.
        ''' </summary>
        min = 0
        max = 13
    End Enum

    ''' <summary>
    ''' Holds a default offset for every TextOffsetKeys label, keyed and sorted by key. AppConfig
    ''' then replaces the normal-mode entries with values loaded from the file.
    ''' </summary>
    Protected Class TextOffsets
        '------------------------------------------------------------------------------
        ' メンバー定数
        '------------------------------------------------------------------------------
        Private _points As SortedList(Of TextOffsetKeys, Belnedex.DrawingObjects.SdoPoint) = Nothing

        ''' <summary>
        ''' Fills one entry per key from min to max, so any later lookup with a defined key finds a
        ''' point.
        ''' </summary>
        Public Sub New()
            '-----------------------------------------------------------
            ' メンバーの初期化
            '-----------------------------------------------------------
            _points = New SortedList(Of TextOffsetKeys, Belnedex.DrawingObjects.SdoPoint)
            Dim point As Belnedex.DrawingObjects.SdoPoint = Nothing
            ' Each value from 0 to 13 has its own Case. A key without one would reuse the previous
            ' iteration's point, and SortedList.Add throws if the same key is added twice.
            For key As TextOffsetKeys = TextOffsetKeys.min To TextOffsetKeys.max
                ' ポイントをセット
                Select Case key
                    Case TextOffsetKeys.OutdoorUnit_DrawingNumber
                        point = New Belnedex.DrawingObjects.SdoPoint(40, -70)
                    Case TextOffsetKeys.OutdoorUnit_ModelName
                        point = New Belnedex.DrawingObjects.SdoPoint(-40, 40)
                    Case TextOffsetKeys.OutdoorUnit_Comment
                        point = New Belnedex.DrawingObjects.SdoPoint(30, -40)

                    Case TextOffsetKeys.IndoorUnit_DrawingNumber
                        point = New Belnedex.DrawingObjects.SdoPoint(40, -30)
                    Case TextOffsetKeys.IndoorUnit_RoomName
                        point = New Belnedex.DrawingObjects.SdoPoint(40, -10)
                    Case TextOffsetKeys.IndoorUnit_ModelName
                        point = New Belnedex.DrawingObjects.SdoPoint(-95, 40)
                    Case TextOffsetKeys.IndoorUnit_Comment
                        point = New Belnedex.DrawingObjects.SdoPoint(20, -80)

                    ' Capture-mode defaults are the normal ones multiplied by ten. For example,
                    ' OutdoorUnit_DrawingNumber (40, -70) becomes (400, -700), and
                    ' IndoorUnit_ModelName (-95, 40) becomes (-950, 400).
                    Case TextOffsetKeys.OutdoorUnit_DrawingNumber_CaptureMode
                        point = New Belnedex.DrawingObjects.SdoPoint(400, -700)
                    Case TextOffsetKeys.OutdoorUnit_ModelName_CaptureMode
                        point = New Belnedex.DrawingObjects.SdoPoint(-400, 400)
                    Case TextOffsetKeys.OutdoorUnit_Comment_CaptureMode
                        point = New Belnedex.DrawingObjects.SdoPoint(300, -400)

                    Case TextOffsetKeys.IndoorUnit_DrawingNumber_CaptureMode
                        point = New Belnedex.DrawingObjects.SdoPoint(400, -300)
                    Case TextOffsetKeys.IndoorUnit_RoomName_CaptureMode
                        point = New Belnedex.DrawingObjects.SdoPoint(400, -100)
                    Case TextOffsetKeys.IndoorUnit_ModelName_CaptureMode
                        point = New Belnedex.DrawingObjects.SdoPoint(-950, 400)
                    Case TextOffsetKeys.IndoorUnit_Comment_CaptureMode
                        point = New Belnedex.DrawingObjects.SdoPoint(200, -800)
                End Select
                ' Adds every key in ascending order, so Points lists them sorted from 0 to 13.
                _points.Add(key, point)
            Next
        End Sub

        ''' <summary>
        ''' Returns the live list, so any assignment through Points.Item changes the offsets that
        ''' AppConfig later writes back.
        ''' </summary>
        Public ReadOnly Property Points() As SortedList(Of TextOffsetKeys, Belnedex.DrawingObjects.SdoPoint)
            Get
                Return _points
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Holds one print flag per SystemDiagramSectionKeys value. All flags are True until
    ''' GetSystemDiagramSectionSettings overlays the stored values.
    ''' </summary>
    Protected Class SystemDiagramSections
        '------------------------------------------------------------------------------
        ' メンバー定数
        '------------------------------------------------------------------------------
        Private _flags As SortedList(Of SystemDiagramSectionKeys, Boolean) = Nothing

        Public Sub New()
            '-----------------------------------------------------------
            ' メンバーの初期化
            '-----------------------------------------------------------
            _flags = New SortedList(Of SystemDiagramSectionKeys, Boolean)

            ' Every key from First to Last gets an entry, so the getters used as fallbacks while
            ' reading the file always find their key.
            For key As SystemDiagramSectionKeys = SystemDiagramSectionKeys.First To SystemDiagramSectionKeys.Last
                _flags.Add(key, True)
            Next
        End Sub

        Public ReadOnly Property Flags() As SortedList(Of SystemDiagramSectionKeys, Boolean)
            Get
                Return _flags
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Plain holder passed between GetDrawingPaperSizeDatas and SetDrawingPaperSizeDatas. Its
    ''' defaults apply only to instances built elsewhere, because GetDrawingPaperSizeDatas
    ''' overwrites every property.
    ''' </summary>
    Public Class DrawingPaperSizeDatas
        Public Property PaperKey As Belnedex.DrawingObjects.SdoPaperKeys = Belnedex.DrawingObjects.SdoPaperKeys.A3
        Public Property PaperOrientation As Belnedex.DrawingObjects.SdoPaperOrientations = Belnedex.DrawingObjects.SdoPaperOrientations.Landscape
        ''' <summary>
        ''' Assigning Nothing to a Size structure gives its default value: width 0 and height 0.
        ''' </summary>
        Public Property PaperOriginalSize As Size = Nothing
        Public Property PaperScale As Double = 1.0
    End Class

    ''' <summary>
    ''' Group and value names under which the drawing paper settings are stored.
    ''' </summary>
    Public Class DrawingPaperSizePropertyNames
        '''<summary>作図用紙サイズグループ項目名</summary>
        Public Shared ReadOnly Key As String = "DrawingPaperSizeProperties"

        Public Shared ReadOnly PaperKey As String = "PaperKey"
        Public Shared ReadOnly PaperOrientation As String = "PaperOrientation"
        Public Shared ReadOnly PaperOriginalSizeWidth As String = "PaperOriginalSizeWidth"
        Public Shared ReadOnly PaperOriginalSizeHeight As String = "PaperOriginalSizeHeight"
        Public Shared ReadOnly PaperScale As String = "PaperScale"
    End Class

    '____________________________________________________________________________
    '
    '   　　　　　　　　　　　　　一時ファイル
    '____________________________________________________________________________
    '
    Private Class TemporaryFileInfoNames
        ''' <summary>
        ''' Group listing temporary files and folders. Each entry is an "Item" value, and its Path
        ''' and Type attributes identify it.
        ''' </summary>
        Public Shared ReadOnly Key As String = "TemporaryFiles"
        Public Shared ReadOnly Item As String = "Item"
        Public Shared ReadOnly Path As String = "Path"
        Public Shared ReadOnly Type As String = "Type"

    End Class

#Region "スクリーン"

    ''' <summary>
    ''' Sequential layout keeps the fields in Win32 order, which marshaling WINDOWPLACEMENT through
    ''' SetWindowPlacement relies on. RECT and POINT are nested inside it, so none of these fields
    ''' may be reordered.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Protected Structure RECT
        '''<summary>左上座標のX座標</summary>
        Public left As Integer
        '''<summary>左上座標のY座標</summary>
        Public top As Integer
        '''<summary>右下座標のX座標</summary>
        Public right As Integer
        '''<summary>右下座標のY座標</summary>
        Public bottom As Integer
    End Structure

    '''<summary>座標を設定するための構造体
    ''' <remarks>構造体の名前空間は関係ない</remarks></summary>
    <StructLayout(LayoutKind.Sequential)>
    Protected Structure POINT
        '''<summary>X座標</summary>
        Public x As Integer
        '''<summary>Y座標</summary>
        Public y As Integer
    End Structure

    '''<summary>ウインドウの表示状態を設定するための構造体</summary>
    <StructLayout(LayoutKind.Sequential)>
    Protected Structure WINDOWPLACEMENT
        '''<summary>構造体のサイズ</summary>
        Public length As UInteger
        '''<summary>(このままでよい)</summary>
        Public flags As UInteger
        '''<summary>表示状態(通常時:SW_RESTORE/最小化:SW_SHOWMINIMIZED/最大化:SW_SHOWMAXIMIZED)</summary>
        Public showCmd As UInteger
        '''<summary>最小化状態の左上座標</summary>
        Public ptMinPosition As POINT
        '''<summary>最大化状態の左上座標</summary>
        Public ptMaxPosition As POINT
        '''<summary>通常時の位置とサイズ</summary>
        Public rcNormalPosition As RECT
    End Structure

    'ウインドウの状態を取得
    Protected Shared Function GetWindowPlacement(ByVal hWnd As IntPtr, ByRef lpwndpl As WINDOWPLACEMENT) As Boolean
        ' Mono has no user32.dll: the form's restored bounds stand for the normal position.
        Dim bounds As System.Drawing.Rectangle = DirectCast(Control.FromHandle(hWnd), Form).RestoreBounds
        ' Only rcNormalPosition is filled, from Form.RestoreBounds, so a maximized or minimized
        ' form reports its normal-state rectangle. The other fields keep whatever the caller set.
        ' The handle must belong to a Form in this process; otherwise Control.FromHandle yields
        ' Nothing and reading RestoreBounds throws.
        lpwndpl.rcNormalPosition.left = bounds.Left
        lpwndpl.rcNormalPosition.top = bounds.Top
        lpwndpl.rcNormalPosition.right = bounds.Right
        lpwndpl.rcNormalPosition.bottom = bounds.Bottom
        ' Always returns True; this method has no failure path.
        Return True
    End Function
    'ウインドウの状態を設定
    Protected Declare Function SetWindowPlacement Lib "user32.dll" (ByVal hWnd As IntPtr, ByRef lpwndpl As WINDOWPLACEMENT) As Boolean

#End Region

    '------------------------------------------------------------------------------
    ' メンバー変数
    '------------------------------------------------------------------------------
    Private _appMode As AppModeKeys = AppModeKeys.PAC_GHP  'PPG
    ''' <summary>
    ''' Decides which mode-specific settings the constructor and Dispose handle. Only
    ''' Root.ApplicationModeKeys.海外版 reads and writes the default region.
    ''' </summary>
    Private _applicationMode As Root.ApplicationModeKeys = Root.ApplicationModeKeys.国内
    ''' <summary>
    ''' Set in the constructor and reset to Nothing by Dispose. That reset also makes a second
    ''' Dispose call do nothing.
    ''' </summary>
    Protected _configFile As Utilitys.ConfigFile = Nothing
    ''' <summary>
    ''' Within this class it is only Reset and marked Saved while loading. The color values
    ''' themselves live in PpgGlobalModule.SpgDrawingConfig.
    ''' </summary>
    Protected _environmentColors As EnvironmentColors = Nothing
    ''' <summary>
    ''' Cached label offsets, loaded in the constructor and written back by SetTextOffsets during
    ''' Dispose.
    ''' </summary>
    Protected _textOffsets As TextOffsets = Nothing
    ''' <summary>
    ''' Cached section print flags, loaded in the constructor and written back by
    ''' SetSystemDiagramSectionSettings during Dispose.
    ''' </summary>
    Protected _systemDiagramSections As SystemDiagramSections = Nothing

    ''' <summary>
    ''' Cached value: the constructor loads it from GeneralOption and Dispose writes it back. A
    ''' change made through the property therefore reaches the file only at Dispose.
    ''' </summary>
    Protected _systemDiagramPrintMode As SystemDiagramPrintModeKeys = SystemDiagramPrintModeKeys.系統図 'PPG Add 2014/10/01 系統図印刷設定

    ''' <summary>
    ''' Stays None unless the application mode is Root.ApplicationModeKeys.海外版, because the
    ''' constructor reads it only in that mode.
    ''' </summary>
    Protected _defaultRegionForNewProjects As DefaultRegionForNewProjectsKeys = DefaultRegionForNewProjectsKeys.None  'PPG Add 2016/01/01

    ''' <summary>
    ''' Empty until the constructor reads them. A missing value stays empty because "" is the
    ''' fallback passed to GetValue.
    ''' </summary>
    Protected _notes As String = ""
    Protected _disclaimer As String = ""
    Protected _clauses As String = ""
    'PPG Add 2017/10/01 Start
    Protected _alwaysReleaseBackground As Boolean = False
    'PPG Add 2017/10/01 End

    '*****************************************************************************
    '機能:構築処理
    '引数:localApplicationDataFolderPath: ローカルのアクセス履歴を含むアプリケーションデータのフォルダのパス
    '     applicationMode: アプリケーションのモード
    '戻値:なし
    '
    '備考:
    '*****************************************************************************
    Public Sub New(ByVal localApplicationDataFolderPath As String, ByVal applicationMode As Root.ApplicationModeKeys)
        ' Stored first because both the ConfigFile construction and the region check below depend
        ' on it.
        _applicationMode = applicationMode
        '------------------------------------------------------------------------------
        ' メンバーの初期化
        '------------------------------------------------------------------------------
        Dim configFilePath As String = System.IO.Path.Combine(localApplicationDataFolderPath, _configFileName)
        ' Program.config sits in the given folder, and applicationMode is passed on to ConfigFile
        ' as well.
        _configFile = New Utilitys.ConfigFile(configFilePath, False, applicationMode)

        ' Order matters here: each container is created before its Get method runs.
        ' GetEnvironmentColors calls Reset on its container, and the other two Get methods read
        ' their current entries as fallbacks.
        _environmentColors = New EnvironmentColors()
        Call GetEnvironmentColors() 'カラー
        _textOffsets = New TextOffsets()    'テキストオフセット
        Call GetTextOffsets()
        _systemDiagramSections = New SystemDiagramSections()    'Add 2017/02/01 系統図セクション
        Call GetSystemDiagramSectionSettings()  'Add 2017/02/01 系統図セクション

        'レガシーProgram.configのサポートフラグの項目を読み込みます.古いProgram.configでサポートされている場合は、メニュー-ファイル-支援ツールにチェックが入ります.
        _appMode = Utilitys.ConvertValue.ToInt(_configFile.GetValue(GeneralOptionNames.Key, GeneralOptionNames.AppModeValue, (1).ToString))  'PPG

        ' The fallback "1" is converted with ToInt and assigned to the enum as is, which Option
        ' Strict Off allows. A missing value therefore gives the enum member numbered 1.
        _systemDiagramPrintMode = Utilitys.ConvertValue.ToInt(_configFile.GetValue(GeneralOptionNames.Key, GeneralOptionNames.SystemDiagramPrintModeValue, (1).ToString))    'PPG Add 2014/10/01 Start 系統図印刷設定

        ' In any other application mode the default region stays None, and Dispose does not write
        ' it, so an existing stored value is left untouched.
        If _applicationMode = Root.ApplicationModeKeys.海外版 Then
            _defaultRegionForNewProjects = Utilitys.ConvertValue.ToInt(_configFile.GetValue(GeneralOptionNames.Key, GeneralOptionNames.DefaultFegionForNewProjectsValue, (0).ToString))  'PPG Add 2016/01/01
        End If
        _notes = _configFile.GetValue(GeneralOptionNames.Key, GeneralOptionNames.Notes, "")
        _disclaimer = _configFile.GetValue(GeneralOptionNames.Key, GeneralOptionNames.Disclaimer, "")
        _clauses = _configFile.GetValue(GeneralOptionNames.Key, GeneralOptionNames.Clauses, "")
        'PPG Add 2017/10/01 Start
        _alwaysReleaseBackground = _configFile.GetValue(GeneralOptionNames.Key, GeneralOptionNames.AlwaysReleaseBackground, False)
        'PPG Add 2017/10/01 End
    End Sub

    '*****************************************************************************
    '機能:消滅処理
    '引数:なし
    '戻値:なし
    '
    '備考:
    '*****************************************************************************
    Protected Overrides Sub Finalize()
        '------------------------------------------------------------------------------
        ' 終了処理を行う
        '------------------------------------------------------------------------------
        Call Dispose()

        '------------------------------------------------------------------------------
        ' 親クラスの処理を行う
        '------------------------------------------------------------------------------
        MyBase.Finalize()
    End Sub

    '*****************************************************************************
    '機能:オブジェクトコレクタに回収される時の処理
    '引数:なし
    '戻値:なし
    '
    '備考:
    '*****************************************************************************
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Guards against a second call. Dispose sets _configFile to Nothing at the end, so the
        ' finalizer's call after an explicit Dispose skips all writing.
        If _configFile IsNot Nothing Then
            'レガシーProgram.configのサポートフラグの項目を書き込みます.
            _configFile.SetValue(GeneralOptionNames.Key, GeneralOptionNames.AppModeValue, CInt(_appMode).ToString)

            ' Enums are written as their integer text. For example, a print mode whose value is 1
            ' is written as "1", which the constructor reads back with ToInt.
            _configFile.SetValue(GeneralOptionNames.Key, GeneralOptionNames.SystemDiagramPrintModeValue, CInt(_systemDiagramPrintMode).ToString)    'PPG Add 2014/10/01 系統図印刷設定

            ' Mirrors the constructor: the region is written only in the same mode in which it was
            ' read.
            If _applicationMode = Root.ApplicationModeKeys.海外版 Then
                _configFile.SetValue(GeneralOptionNames.Key, GeneralOptionNames.DefaultFegionForNewProjectsValue, CInt(_defaultRegionForNewProjects).ToString)    'Add 2016/01/01
            End If

            ' Empty strings are written too, so clearing a field in memory also clears it in the
            ' file.
            _configFile.SetValue(GeneralOptionNames.Key, GeneralOptionNames.Notes, _notes)
            _configFile.SetValue(GeneralOptionNames.Key, GeneralOptionNames.Disclaimer, _disclaimer)
            _configFile.SetValue(GeneralOptionNames.Key, GeneralOptionNames.Clauses, _clauses)
            'PPG Add 2017/10/01 Start
            _configFile.SetValue(GeneralOptionNames.Key, GeneralOptionNames.AlwaysReleaseBackground, _alwaysReleaseBackground.ToString)
            'PPG Add 2017/10/01 End

            Call SetSystemDiagramSectionSettings()  'Add 2017/02/01 系統図セクション
            ' Together with the section-flag write just above, these write the cached offsets and
            ' the shared colors into the ConfigFile. They must run before Save below, or their
            ' changes would not reach disk.
            Call SetTextOffsets()
            Call SetEnvironmentColors()

            '-----------------------------------------------------------
            ' 構成ファイルを閉じる
            '-----------------------------------------------------------
            _configFile.Save()

            '-----------------------------------------------------------
            ' コンフィグファイルを初期化
            '-----------------------------------------------------------
            _configFile = Nothing
        End If
    End Sub

    '*****************************************************************************
    '機能:モードキー
    '備考: PPG Add 
    '*****************************************************************************
    Public Property AppMode() As AppModeKeys
        Get
            ' Held in memory only; the new mode is written to the file when Dispose runs.
            Return _appMode
        End Get
        Set(ByVal value As AppModeKeys)
            '------------------------------------------------------------------------------
            ' モードを設定
            '------------------------------------------------------------------------------
            _appMode = value
        End Set
    End Property

    '*****************************************************************************
    '機能:モードキー
    '備考: PPG Add 
    '*****************************************************************************
    Public Property SystemDiagramPrintMode() As SystemDiagramPrintModeKeys
        Get
            Return _systemDiagramPrintMode
        End Get
        Set(ByVal value As SystemDiagramPrintModeKeys)
            '------------------------------------------------------------------------------
            ' モードを設定
            '------------------------------------------------------------------------------
            _systemDiagramPrintMode = value
        End Set
    End Property

    '*****************************************************************************
    '機能:
    '備考: PPG Add
    '*****************************************************************************
    Public Property DefaultRegionForNewProjects() As DefaultRegionForNewProjectsKeys
        Get
            ' Outside Root.ApplicationModeKeys.海外版, a value set here is kept only in memory,
            ' because Dispose writes it for that mode only.
            Return _defaultRegionForNewProjects
        End Get
        Set(ByVal value As DefaultRegionForNewProjectsKeys)
            _defaultRegionForNewProjects = value
        End Set
    End Property

    '*****************************************************************************
    '機能:
    '備考: PPG Add
    '*****************************************************************************
    Public Property Notes() As String
        Get
            Return _notes
        End Get
        Set(ByVal value As String)
            _notes = value
        End Set
    End Property
    Public Property Disclaimer() As String
        Get
            Return _disclaimer
        End Get
        Set(ByVal value As String)
            _disclaimer = value
        End Set
    End Property
    Public Property Clauses() As String
        Get
            Return _clauses
        End Get
        Set(ByVal value As String)
            _clauses = value
        End Set
    End Property

    '*****************************************************************************
    '機能:ConfigFileクラスオブジェクト
    '備考: PPG Modify (PROPERTY) Private → Public
    '*****************************************************************************
    Public ReadOnly Property File() As Utilitys.ConfigFile
        Get
            ' Gives direct access to the underlying ConfigFile. After Dispose it returns Nothing.
            Return _configFile
        End Get
    End Property

    '*****************************************************************************
    '機能:環境カラー
    '備考:
    '*****************************************************************************
    Public ReadOnly Property EnvironmentColors() As EnvironmentColors
        Get
            ' Exposes the container that the constructor Resets and marks Saved. The drawing
            ' colors themselves are read from and written to PpgGlobalModule.SpgDrawingConfig.
            Return _environmentColors
        End Get
    End Property

    '*****************************************************************************
    '機能:保存されているすべてのアクセス履歴を削除する
    '備考:
    '*****************************************************************************
    Public Sub ClearFileAccessHistrys()
        ' Removes the whole history group at once, whatever numbers its entries use.
        _configFile.DeleteKey(FileAccessHistryNames.Key)
    End Sub

    '*****************************************************************************
    '機能:アクセス履歴を読み込む
    '備考:
    '*****************************************************************************
    Public Function GetFileAccessHistry(ByVal number As Integer) As String
        ' Entry n is read from the value name "Item" & n, so number 2 reads "Item2". "" is passed
        ' as the fallback for a missing entry.
        Return _configFile.GetValue(FileAccessHistryNames.Key, _
                                    FileAccessHistryNames.BaseValue & number.ToString(), _
                                    "")
    End Function

    '*****************************************************************************
    '機能:アクセス履歴を書き込む
    '備考:
    '*****************************************************************************
    Public Sub SetFileAccessHistry(ByVal number As Integer, ByVal filePath As String)
        ' Writes or overwrites the entry with the name "Item" & number, so callers choose the
        ' numbering. Nothing here shifts other entries.
        _configFile.SetValue(FileAccessHistryNames.Key, _
                             FileAccessHistryNames.BaseValue & number.ToString(), _
                             filePath)
    End Sub

#Region "   フォルダパス   PPG Add 2017/02/01"

    '*****************************************************************************
    '機能:直前に開いていたフォルダのパス
    '備考: PPG Add
    '*****************************************************************************
    Public Property CurrentFolderPath() As String
        Get
            ' Reads the file on every access and falls back to the user's Documents folder
            ' (SpecialFolder.Personal) when nothing is stored. The setter writes straight into the
            ' ConfigFile, and the value is persisted by the next Save call, as in Dispose.
            Return _configFile.GetValue(GeneralOptionNames.Key, GeneralOptionNames.CurrentFolderPathValue, Environment.GetFolderPath(Environment.SpecialFolder.Personal))
        End Get
        Set(ByVal value As String)
            _configFile.SetValue(GeneralOptionNames.Key, GeneralOptionNames.CurrentFolderPathValue, value)
        End Set
    End Property

    '*****************************************************************************
    '機能:計算書テキスト出力を行った時に使用するフォルダのパス
    '備考: PPG Add
    '*****************************************************************************
    Public Property TextExportFolderPath() As String
        Get
            ' Same read-through pattern as CurrentFolderPath, using its own value name and the
            ' same Documents folder fallback.
            Return _configFile.GetValue(GeneralOptionNames.Key, GeneralOptionNames.TextExportFolderPathValue, Environment.GetFolderPath(Environment.SpecialFolder.Personal))
        End Get
        Set(ByVal value As String)
            _configFile.SetValue(GeneralOptionNames.Key, GeneralOptionNames.TextExportFolderPathValue, value)
        End Set
    End Property

    '*****************************************************************************
    '機能:dxf出力を行った時に使用するフォルダのパス
    '備考: PPG Add
    '*****************************************************************************
    Public Property DXFExportFolderPath() As String
        Get
            ' Same read-through pattern as CurrentFolderPath, using its own value name for the DXF
            ' export folder.
            Return _configFile.GetValue(GeneralOptionNames.Key, GeneralOptionNames.DXFExportFolderPathValue, Environment.GetFolderPath(Environment.SpecialFolder.Personal))
        End Get
        Set(ByVal value As String)
            _configFile.SetValue(GeneralOptionNames.Key, GeneralOptionNames.DXFExportFolderPathValue, value)
        End Set
    End Property

#End Region

    '*****************************************************************************
    '機能:デフォルト周波数
    '備考: PPG Add
    '*****************************************************************************
    Public Property DefaultFrequency() As PpgGlobalModule.FrequencyKeys
        Get
            ' Stored as the integer text of the enum, and a missing value gives 0. CInt throws
            ' InvalidCastException if the stored text is not numeric.
            Return CInt(_configFile.GetValue(GeneralOptionNames.Key, GeneralOptionNames.DefaultFrequencyValue, (0).ToString))
        End Get
        Set(ByVal value As PpgGlobalModule.FrequencyKeys)
            _configFile.SetValue(GeneralOptionNames.Key, GeneralOptionNames.DefaultFrequencyValue, CInt(value).ToString)
        End Set
    End Property

    'PPG Add 2014/10/01 Start 
    Public Property DefaultGasType() As String
        Get
            ' Falls back to the first entry of FixedDataObjects.FixedDatas.GasTypes when nothing
            ' is stored.
            Return _configFile.GetValue(GeneralOptionNames.Key, GeneralOptionNames.DefaultGasTypeValue, FixedDataObjects.FixedDatas.GasTypes(0))
        End Get
        Set(ByVal value As String)
            _configFile.SetValue(GeneralOptionNames.Key, GeneralOptionNames.DefaultGasTypeValue, value)
        End Set
    End Property
    'PPG Add 2014/10/01 End 

    'PPG Add 2020/01/14 Start
    Public Property NotShowRenewalInfo() As Boolean
        Get
            ' Passes False as the fallback, and passes the Boolean itself when writing.
            Return _configFile.GetValue(GeneralOptionNames.Key, GeneralOptionNames.NotShowRenewalInfo, False)
        End Get
        Set(ByVal value As Boolean)
            _configFile.SetValue(GeneralOptionNames.Key, GeneralOptionNames.NotShowRenewalInfo, value)
        End Set
    End Property
    'PPG Add 2020/01/14 End

    'PPG Move 2014/10/01 Move プロジェクト情報を印刷、または出力する場合の一文。
    Public Property CompanyName() As String
        Get
            Return _configFile.GetValue(GeneralOptionNames.Key, GeneralOptionNames.CompanyNameValue, "")
        End Get
        Set(ByVal value As String)
            _configFile.SetValue(GeneralOptionNames.Key, GeneralOptionNames.CompanyNameValue, value)
        End Set
    End Property

    'PPG Add 2014/10/01 Start ファイル名 計算書Excel出力時の付記
    Public Property OutputExcelFileNameAddText() As String
        Get
            ' Falls back to DefaultDatas.OutputExcelFileNameAddText, so a file with no stored
            ' value returns that text rather than an empty string.
            Return _configFile.GetValue(GeneralOptionNames.Key, GeneralOptionNames.OutputExcelFileNameAddTextValue, DefaultDatas.OutputExcelFileNameAddText)
        End Get
        Set(ByVal value As String)
            _configFile.SetValue(GeneralOptionNames.Key, GeneralOptionNames.OutputExcelFileNameAddTextValue, value)
        End Set
    End Property
    'PPG Add 2014/10/01 End

    'PPG Add 2017/02/01 Start
    Public Property ControlConfigSave() As Boolean
        Get
            ' Falls back to True when nothing is stored, unlike the other Boolean options here,
            ' which fall back to False.
            Return _configFile.GetValue(GeneralOptionNames.Key, GeneralOptionNames.ControlConfigSaveValue, True)
        End Get
        Set(ByVal value As Boolean)
            _configFile.SetValue(GeneralOptionNames.Key, GeneralOptionNames.ControlConfigSaveValue, value)
        End Set
    End Property
    'PPG Add 2017/02/01 End


#Region "   系統図各セクションの印刷するしないの設定"

    '*****************************************************************************
    '機能:グループに関連つく項目の読み込み処理
    '戻値:なし
    '
    '備考: PPG Add
    '*****************************************************************************
    Protected Sub GetSystemDiagramSectionSettings()
        ' Each flag's current value, True from the SystemDiagramSections constructor, serves as
        ' the fallback text, so a section missing from the file keeps printing. The stored Value
        ' attribute is converted with ToBool.
        _systemDiagramSections.Flags.Item(SystemDiagramSectionKeys.冷媒配管_配管サイズ) = _
            Utilitys.ConvertValue.ToBool(_configFile.GetAttr(SystemDiagramSectionNames.Key, SystemDiagramSectionNames.TubingSize, SystemDiagramSectionNames.Value, _systemDiagramSections.Flags.Item(SystemDiagramSectionKeys.冷媒配管_配管サイズ).ToString))
        _systemDiagramSections.Flags.Item(SystemDiagramSectionKeys.冷媒配管_配管長チェック) = _
            Utilitys.ConvertValue.ToBool(_configFile.GetAttr(SystemDiagramSectionNames.Key, SystemDiagramSectionNames.TubingLengthCheck, SystemDiagramSectionNames.Value, _systemDiagramSections.Flags.Item(SystemDiagramSectionKeys.冷媒配管_配管長チェック).ToString))
        _systemDiagramSections.Flags.Item(SystemDiagramSectionKeys.冷媒配管_継ぎ手一覧) = _
            Utilitys.ConvertValue.ToBool(_configFile.GetAttr(SystemDiagramSectionNames.Key, SystemDiagramSectionNames.BranchList, SystemDiagramSectionNames.Value, _systemDiagramSections.Flags.Item(SystemDiagramSectionKeys.冷媒配管_継ぎ手一覧).ToString))
        _systemDiagramSections.Flags.Item(SystemDiagramSectionKeys.冷媒配管_機器一覧) = _
            Utilitys.ConvertValue.ToBool(_configFile.GetAttr(SystemDiagramSectionNames.Key, SystemDiagramSectionNames.UnitList, SystemDiagramSectionNames.Value, _systemDiagramSections.Flags.Item(SystemDiagramSectionKeys.冷媒配管_機器一覧).ToString))
        _systemDiagramSections.Flags.Item(SystemDiagramSectionKeys.操作配線_線種) = _
            Utilitys.ConvertValue.ToBool(_configFile.GetAttr(SystemDiagramSectionNames.Key, SystemDiagramSectionNames.WireList, SystemDiagramSectionNames.Value, _systemDiagramSections.Flags.Item(SystemDiagramSectionKeys.操作配線_線種).ToString))
        _systemDiagramSections.Flags.Item(SystemDiagramSectionKeys.操作配線_コントローラ一覧) = _
            Utilitys.ConvertValue.ToBool(_configFile.GetAttr(SystemDiagramSectionNames.Key, SystemDiagramSectionNames.ControllerList, SystemDiagramSectionNames.Value, _systemDiagramSections.Flags.Item(SystemDiagramSectionKeys.操作配線_コントローラ一覧).ToString))
    End Sub

    '*****************************************************************************
    '機能:グループに関連つく項目の書き込み処理
    '戻値:なし
    '
    '備考: PPG Add
    '*****************************************************************************
    Protected Sub SetSystemDiagramSectionSettings()
        ' Writes each of the six flags as "True" or "False" under the same group and item names
        ' that the reader uses.
        _configFile.SetValue(SystemDiagramSectionNames.Key, _
                            SystemDiagramSectionNames.TubingSize, _
                            _systemDiagramSections.Flags.Item(SystemDiagramSectionKeys.冷媒配管_配管サイズ).ToString)
        _configFile.SetValue(SystemDiagramSectionNames.Key, _
                             SystemDiagramSectionNames.TubingLengthCheck, _
                             _systemDiagramSections.Flags.Item(SystemDiagramSectionKeys.冷媒配管_配管長チェック).ToString)
        _configFile.SetValue(SystemDiagramSectionNames.Key, _
                             SystemDiagramSectionNames.BranchList, _
                             _systemDiagramSections.Flags.Item(SystemDiagramSectionKeys.冷媒配管_継ぎ手一覧).ToString)
        _configFile.SetValue(SystemDiagramSectionNames.Key, _
                             SystemDiagramSectionNames.UnitList, _
                             _systemDiagramSections.Flags.Item(SystemDiagramSectionKeys.冷媒配管_機器一覧).ToString)
        _configFile.SetValue(SystemDiagramSectionNames.Key, _
                             SystemDiagramSectionNames.WireList, _
                             _systemDiagramSections.Flags.Item(SystemDiagramSectionKeys.操作配線_線種).ToString)
        _configFile.SetValue(SystemDiagramSectionNames.Key, _
                             SystemDiagramSectionNames.ControllerList, _
                             _systemDiagramSections.Flags.Item(SystemDiagramSectionKeys.操作配線_コントローラ一覧).ToString)
    End Sub

#End Region

#Region "TextOffset"
    '*****************************************************************************
    '機能: 
    '戻値:なし
    '
    '備考:
    '*****************************************************************************
    Protected Sub GetTextOffsets()
        ' Reads only the seven normal-mode labels; capture-mode keys 7 to 13 keep the defaults set
        ' by the TextOffsets constructor. For each label, the current point supplies the fallback
        ' X and Y, so a missing attribute leaves that coordinate unchanged.
        Dim x As Integer = 0        'Add 2017/02/01
        Dim y As Integer = 0        'Add 2017/02/01
        x = Utilitys.ConvertValue.ToInt(_configFile.GetAttr(TextOffsetNames.Key, TextOffsetNames.OutdoorUnit_ModelName, TextOffsetNames.XValue, _textOffsets.Points.Item(TextOffsetKeys.OutdoorUnit_ModelName).X.ToString))
        y = Utilitys.ConvertValue.ToInt(_configFile.GetAttr(TextOffsetNames.Key, TextOffsetNames.OutdoorUnit_ModelName, TextOffsetNames.YValue, _textOffsets.Points.Item(TextOffsetKeys.OutdoorUnit_ModelName).Y.ToString))
        'PPG Add 2017/08/01 Start
        If y > 40 Then
            ' After loading, the outdoor model name's Y is capped at 40: a stored 55 becomes 40,
            ' while -10 stays -10. X is not limited, and no other label is capped.
            y = 40
        End If
        'PPG Add 2017/08/01 End
        _textOffsets.Points.Item(TextOffsetKeys.OutdoorUnit_ModelName) = New Belnedex.DrawingObjects.SdoPoint(x, y)
        ' Each label is replaced with a new point built from the loaded X and Y. ToInt converts
        ' the attribute text into numbers.
        x = Utilitys.ConvertValue.ToInt(_configFile.GetAttr(TextOffsetNames.Key, TextOffsetNames.OutdoorUnit_DrawingNumber, TextOffsetNames.XValue, _textOffsets.Points.Item(TextOffsetKeys.OutdoorUnit_DrawingNumber).X.ToString))
        y = Utilitys.ConvertValue.ToInt(_configFile.GetAttr(TextOffsetNames.Key, TextOffsetNames.OutdoorUnit_DrawingNumber, TextOffsetNames.YValue, _textOffsets.Points.Item(TextOffsetKeys.OutdoorUnit_DrawingNumber).Y.ToString))
        _textOffsets.Points.Item(TextOffsetKeys.OutdoorUnit_DrawingNumber) = New Belnedex.DrawingObjects.SdoPoint(x, y)
        x = Utilitys.ConvertValue.ToInt(_configFile.GetAttr(TextOffsetNames.Key, TextOffsetNames.OutdoorUnit_Comment, TextOffsetNames.XValue, _textOffsets.Points.Item(TextOffsetKeys.OutdoorUnit_Comment).X.ToString))
        y = Utilitys.ConvertValue.ToInt(_configFile.GetAttr(TextOffsetNames.Key, TextOffsetNames.OutdoorUnit_Comment, TextOffsetNames.YValue, _textOffsets.Points.Item(TextOffsetKeys.OutdoorUnit_Comment).Y.ToString))
        _textOffsets.Points.Item(TextOffsetKeys.OutdoorUnit_Comment) = New Belnedex.DrawingObjects.SdoPoint(x, y)

        ' Indoor labels follow the same pattern, without any cap.
        x = Utilitys.ConvertValue.ToInt(_configFile.GetAttr(TextOffsetNames.Key, TextOffsetNames.IndoorUnit_ModelName, TextOffsetNames.XValue, _textOffsets.Points.Item(TextOffsetKeys.IndoorUnit_ModelName).X.ToString))
        y = Utilitys.ConvertValue.ToInt(_configFile.GetAttr(TextOffsetNames.Key, TextOffsetNames.IndoorUnit_ModelName, TextOffsetNames.YValue, _textOffsets.Points.Item(TextOffsetKeys.IndoorUnit_ModelName).Y.ToString))
        _textOffsets.Points.Item(TextOffsetKeys.IndoorUnit_ModelName) = New Belnedex.DrawingObjects.SdoPoint(x, y)
        x = Utilitys.ConvertValue.ToInt(_configFile.GetAttr(TextOffsetNames.Key, TextOffsetNames.IndoorUnit_DrawingNumber, TextOffsetNames.XValue, _textOffsets.Points.Item(TextOffsetKeys.IndoorUnit_DrawingNumber).X.ToString))
        y = Utilitys.ConvertValue.ToInt(_configFile.GetAttr(TextOffsetNames.Key, TextOffsetNames.IndoorUnit_DrawingNumber, TextOffsetNames.YValue, _textOffsets.Points.Item(TextOffsetKeys.IndoorUnit_DrawingNumber).Y.ToString))
        _textOffsets.Points.Item(TextOffsetKeys.IndoorUnit_DrawingNumber) = New Belnedex.DrawingObjects.SdoPoint(x, y)
        x = Utilitys.ConvertValue.ToInt(_configFile.GetAttr(TextOffsetNames.Key, TextOffsetNames.IndoorUnit_RoomName, TextOffsetNames.XValue, _textOffsets.Points.Item(TextOffsetKeys.IndoorUnit_RoomName).X.ToString))
        y = Utilitys.ConvertValue.ToInt(_configFile.GetAttr(TextOffsetNames.Key, TextOffsetNames.IndoorUnit_RoomName, TextOffsetNames.YValue, _textOffsets.Points.Item(TextOffsetKeys.IndoorUnit_RoomName).Y.ToString))
        _textOffsets.Points.Item(TextOffsetKeys.IndoorUnit_RoomName) = New Belnedex.DrawingObjects.SdoPoint(x, y)
        x = Utilitys.ConvertValue.ToInt(_configFile.GetAttr(TextOffsetNames.Key, TextOffsetNames.IndoorUnit_Comment, TextOffsetNames.XValue, _textOffsets.Points.Item(TextOffsetKeys.IndoorUnit_Comment).X.ToString))
        y = Utilitys.ConvertValue.ToInt(_configFile.GetAttr(TextOffsetNames.Key, TextOffsetNames.IndoorUnit_Comment, TextOffsetNames.YValue, _textOffsets.Points.Item(TextOffsetKeys.IndoorUnit_Comment).Y.ToString))
        _textOffsets.Points.Item(TextOffsetKeys.IndoorUnit_Comment) = New Belnedex.DrawingObjects.SdoPoint(x, y)
    End Sub

    '*****************************************************************************
    '機能:
    '戻値:なし
    '
    '備考:
    '*****************************************************************************
    Protected Sub SetTextOffsets()
        ' Writes X and Y as decimal text for the same seven labels that GetTextOffsets reads.
        ' Capture-mode offsets are not written.
        _configFile.SetAttr(TextOffsetNames.Key, TextOffsetNames.OutdoorUnit_ModelName, TextOffsetNames.XValue, _textOffsets.Points.Item(TextOffsetKeys.OutdoorUnit_ModelName).X.ToString)
        _configFile.SetAttr(TextOffsetNames.Key, TextOffsetNames.OutdoorUnit_ModelName, TextOffsetNames.YValue, _textOffsets.Points.Item(TextOffsetKeys.OutdoorUnit_ModelName).Y.ToString)
        _configFile.SetAttr(TextOffsetNames.Key, TextOffsetNames.OutdoorUnit_DrawingNumber, TextOffsetNames.XValue, _textOffsets.Points.Item(TextOffsetKeys.OutdoorUnit_DrawingNumber).X.ToString)
        _configFile.SetAttr(TextOffsetNames.Key, TextOffsetNames.OutdoorUnit_DrawingNumber, TextOffsetNames.YValue, _textOffsets.Points.Item(TextOffsetKeys.OutdoorUnit_DrawingNumber).Y.ToString)
        _configFile.SetAttr(TextOffsetNames.Key, TextOffsetNames.OutdoorUnit_Comment, TextOffsetNames.XValue, _textOffsets.Points.Item(TextOffsetKeys.OutdoorUnit_Comment).X.ToString)
        _configFile.SetAttr(TextOffsetNames.Key, TextOffsetNames.OutdoorUnit_Comment, TextOffsetNames.YValue, _textOffsets.Points.Item(TextOffsetKeys.OutdoorUnit_Comment).Y.ToString)

        _configFile.SetAttr(TextOffsetNames.Key, TextOffsetNames.IndoorUnit_ModelName, TextOffsetNames.XValue, _textOffsets.Points.Item(TextOffsetKeys.IndoorUnit_ModelName).X.ToString)
        _configFile.SetAttr(TextOffsetNames.Key, TextOffsetNames.IndoorUnit_ModelName, TextOffsetNames.YValue, _textOffsets.Points.Item(TextOffsetKeys.IndoorUnit_ModelName).Y.ToString)
        _configFile.SetAttr(TextOffsetNames.Key, TextOffsetNames.IndoorUnit_DrawingNumber, TextOffsetNames.XValue, _textOffsets.Points.Item(TextOffsetKeys.IndoorUnit_DrawingNumber).X.ToString)
        _configFile.SetAttr(TextOffsetNames.Key, TextOffsetNames.IndoorUnit_DrawingNumber, TextOffsetNames.YValue, _textOffsets.Points.Item(TextOffsetKeys.IndoorUnit_DrawingNumber).Y.ToString)
        _configFile.SetAttr(TextOffsetNames.Key, TextOffsetNames.IndoorUnit_RoomName, TextOffsetNames.XValue, _textOffsets.Points.Item(TextOffsetKeys.IndoorUnit_RoomName).X.ToString)
        _configFile.SetAttr(TextOffsetNames.Key, TextOffsetNames.IndoorUnit_RoomName, TextOffsetNames.YValue, _textOffsets.Points.Item(TextOffsetKeys.IndoorUnit_RoomName).Y.ToString)
        _configFile.SetAttr(TextOffsetNames.Key, TextOffsetNames.IndoorUnit_Comment, TextOffsetNames.XValue, _textOffsets.Points.Item(TextOffsetKeys.IndoorUnit_Comment).X.ToString)
        _configFile.SetAttr(TextOffsetNames.Key, TextOffsetNames.IndoorUnit_Comment, TextOffsetNames.YValue, _textOffsets.Points.Item(TextOffsetKeys.IndoorUnit_Comment).Y.ToString)
    End Sub
#End Region

#Region "   環境カラー"

    '*****************************************************************************
    '機能:環境カラーの読み込み処理
    '戻値:なし
    '
    '備考:
    '*****************************************************************************
    Protected Sub GetEnvironmentColors()
        ' Colors are read into the shared PpgGlobalModule.SpgDrawingConfig. Each read passes the
        ' color currently held there, as hex ARGB text, as the fallback, so a missing value leaves
        ' that color unchanged.
        _environmentColors.Reset()
        ' Integer.Parse with AllowHexSpecifier turns the eight-digit hex text back into the signed
        ' ARGB integer. For opaque white, ToArgb is -1, which is written as "FFFFFFFF" and parsed
        ' back to -1, and FromArgb(-1) gives white again. Text that is not hex makes Integer.Parse
        ' throw FormatException, which propagates out of the constructor.
        PpgGlobalModule.SpgDrawingConfig.PaperColor = System.Drawing.Color.FromArgb(Integer.Parse(_configFile.GetValue(EnvironmentColorNames.Key, _
                                                                                                                       EnvironmentColorNames.BackGroundColorValue, PpgGlobalModule.SpgDrawingConfig.PaperColor.ToArgb.ToString("X")), Globalization.NumberStyles.AllowHexSpecifier))

        PpgGlobalModule.SpgDrawingConfig.MarginColor = System.Drawing.Color.FromArgb(Integer.Parse(_configFile.GetValue(EnvironmentColorNames.Key, _
                                                                                                                       EnvironmentColorNames.MarginColorValue, PpgGlobalModule.SpgDrawingConfig.MarginColor.ToArgb.ToString("X")), Globalization.NumberStyles.AllowHexSpecifier))

        PpgGlobalModule.SpgDrawingConfig.GridLightColor = System.Drawing.Color.FromArgb(Integer.Parse(_configFile.GetValue(EnvironmentColorNames.Key, _
                                                                                                                       EnvironmentColorNames.GridColorValue, PpgGlobalModule.SpgDrawingConfig.GridLightColor.ToArgb.ToString("X")), Globalization.NumberStyles.AllowHexSpecifier))

        ' The "Grid" value holds GridLightColor, and the "BlockBorderColor" value holds GridColor.
        ' SetEnvironmentColors uses the same pairing, so each color round-trips to its own entry.
        PpgGlobalModule.SpgDrawingConfig.GridColor = System.Drawing.Color.FromArgb(Integer.Parse(_configFile.GetValue(EnvironmentColorNames.Key, _
                                                                                                                       EnvironmentColorNames.BlockBorderColorValue, PpgGlobalModule.SpgDrawingConfig.GridColor.ToArgb.ToString("X")), Globalization.NumberStyles.AllowHexSpecifier))

        PpgGlobalModule.SpgDrawingConfig.SystemBorderColor = System.Drawing.Color.FromArgb(Integer.Parse(_configFile.GetValue(EnvironmentColorNames.Key, _
                                                                                                                       EnvironmentColorNames.SystemBorderColorValue, PpgGlobalModule.SpgDrawingConfig.SystemBorderColor.ToArgb.ToString("X")), Globalization.NumberStyles.AllowHexSpecifier))

        PpgGlobalModule.SpgDrawingConfig.PageCenterColor = System.Drawing.Color.FromArgb(Integer.Parse(_configFile.GetValue(EnvironmentColorNames.Key, _
                                                                                                                       EnvironmentColorNames.PageCenterColorValue, PpgGlobalModule.SpgDrawingConfig.PageCenterColor.ToArgb.ToString("X")), Globalization.NumberStyles.AllowHexSpecifier))

        ' The remaining colors follow the same read pattern, each under its own value name.
        PpgGlobalModule.SpgDrawingConfig.CaptureModeUnitBackground = System.Drawing.Color.FromArgb(Integer.Parse(_configFile.GetValue(EnvironmentColorNames.Key,
                                                                                                                      EnvironmentColorNames.CaptureModeUnitBackColor, PpgGlobalModule.SpgDrawingConfig.CaptureModeUnitBackground.ToArgb.ToString("X")), Globalization.NumberStyles.AllowHexSpecifier))

        PpgGlobalModule.SpgDrawingConfig.RefrigerantTube_2way = System.Drawing.Color.FromArgb(Integer.Parse(_configFile.GetValue(EnvironmentColorNames.Key,
                                                                                                                      EnvironmentColorNames.RefrigerantTube2WayColorValue, PpgGlobalModule.SpgDrawingConfig.RefrigerantTube_2way.ToArgb.ToString("X")), Globalization.NumberStyles.AllowHexSpecifier))

        PpgGlobalModule.SpgDrawingConfig.RefrigerantTube_3way = System.Drawing.Color.FromArgb(Integer.Parse(_configFile.GetValue(EnvironmentColorNames.Key,
                                                                                                                      EnvironmentColorNames.RefrigerantTube3WayColorValue, PpgGlobalModule.SpgDrawingConfig.RefrigerantTube_3way.ToArgb.ToString("X")), Globalization.NumberStyles.AllowHexSpecifier))

        PpgGlobalModule.SpgDrawingConfig.ControlWire = System.Drawing.Color.FromArgb(Integer.Parse(_configFile.GetValue(EnvironmentColorNames.Key,
                                                                                                                      EnvironmentColorNames.ControlWireColorValue, PpgGlobalModule.SpgDrawingConfig.ControlWire.ToArgb.ToString("X")), Globalization.NumberStyles.AllowHexSpecifier))

        PpgGlobalModule.SpgDrawingConfig.GroupingWire = System.Drawing.Color.FromArgb(Integer.Parse(_configFile.GetValue(EnvironmentColorNames.Key,
                                                                                                                      EnvironmentColorNames.GroupingWireColorValue, PpgGlobalModule.SpgDrawingConfig.GroupingWire.ToArgb.ToString("X")), Globalization.NumberStyles.AllowHexSpecifier))

        PpgGlobalModule.SpgDrawingConfig.PowerSupplyWire_Single = System.Drawing.Color.FromArgb(Integer.Parse(_configFile.GetValue(EnvironmentColorNames.Key,
                                                                                                                      EnvironmentColorNames.PowerSupplyWireSingleColorValue, PpgGlobalModule.SpgDrawingConfig.PowerSupplyWire_Single.ToArgb.ToString("X")), Globalization.NumberStyles.AllowHexSpecifier))

        PpgGlobalModule.SpgDrawingConfig.PowerSupplyWire_Multiple = System.Drawing.Color.FromArgb(Integer.Parse(_configFile.GetValue(EnvironmentColorNames.Key,
                                                                                                                      EnvironmentColorNames.PowerSupplyWireMultipleColorValue, PpgGlobalModule.SpgDrawingConfig.PowerSupplyWire_Multiple.ToArgb.ToString("X")), Globalization.NumberStyles.AllowHexSpecifier))
        ' Set only after every color has been read without an exception.
        _environmentColors.Saved = True
    End Sub

    '*****************************************************************************
    '機能:環境カラーの書き込み処理
    '戻値:なし
    '
    '備考:
    '*****************************************************************************
    Protected Sub SetEnvironmentColors()
        ' Writes each shared color as ToArgb.ToString("X"), the format GetEnvironmentColors
        ' parses. Value names and pairings must stay identical to the reader's.
        _configFile.SetValue(EnvironmentColorNames.Key, _
                             EnvironmentColorNames.BackGroundColorValue, _
                             PpgGlobalModule.SpgDrawingConfig.PaperColor.ToArgb.ToString("X"))
        _configFile.SetValue(EnvironmentColorNames.Key, _
                             EnvironmentColorNames.MarginColorValue, _
                             PpgGlobalModule.SpgDrawingConfig.MarginColor.ToArgb.ToString("X"))
        _configFile.SetValue(EnvironmentColorNames.Key, _
                             EnvironmentColorNames.GridColorValue, _
                             PpgGlobalModule.SpgDrawingConfig.GridLightColor.ToArgb.ToString("X"))
        _configFile.SetValue(EnvironmentColorNames.Key, _
                             EnvironmentColorNames.BlockBorderColorValue, _
                             PpgGlobalModule.SpgDrawingConfig.GridColor.ToArgb.ToString("X"))
        _configFile.SetValue(EnvironmentColorNames.Key, _
                             EnvironmentColorNames.SystemBorderColorValue, _
                             PpgGlobalModule.SpgDrawingConfig.SystemBorderColor.ToArgb.ToString("X"))
        _configFile.SetValue(EnvironmentColorNames.Key, _
                             EnvironmentColorNames.PageCenterColorValue, _
                             PpgGlobalModule.SpgDrawingConfig.PageCenterColor.ToArgb.ToString("X"))

        _configFile.SetValue(EnvironmentColorNames.Key, _
                             EnvironmentColorNames.CaptureModeUnitBackColor, _
                             PpgGlobalModule.SpgDrawingConfig.CaptureModeUnitBackground.ToArgb.ToString("X"))
        _configFile.SetValue(EnvironmentColorNames.Key, _
                             EnvironmentColorNames.RefrigerantTube2WayColorValue, _
                             PpgGlobalModule.SpgDrawingConfig.RefrigerantTube_2way.ToArgb.ToString("X"))
        _configFile.SetValue(EnvironmentColorNames.Key, _
                             EnvironmentColorNames.RefrigerantTube3WayColorValue, _
                             PpgGlobalModule.SpgDrawingConfig.RefrigerantTube_3way.ToArgb.ToString("X"))
        _configFile.SetValue(EnvironmentColorNames.Key, _
                             EnvironmentColorNames.ControlWireColorValue, _
                             PpgGlobalModule.SpgDrawingConfig.ControlWire.ToArgb.ToString("X"))
        _configFile.SetValue(EnvironmentColorNames.Key, _
                             EnvironmentColorNames.GroupingWireColorValue, _
                             PpgGlobalModule.SpgDrawingConfig.GroupingWire.ToArgb.ToString("X"))
        _configFile.SetValue(EnvironmentColorNames.Key, _
                             EnvironmentColorNames.PowerSupplyWireSingleColorValue, _
                             PpgGlobalModule.SpgDrawingConfig.PowerSupplyWire_Single.ToArgb.ToString("X"))
        _configFile.SetValue(EnvironmentColorNames.Key, _
                             EnvironmentColorNames.PowerSupplyWireMultipleColorValue, _
                             PpgGlobalModule.SpgDrawingConfig.PowerSupplyWire_Multiple.ToArgb.ToString("X"))
    End Sub

#End Region

#Region "   フォームバウンド"

    '*****************************************************************************
    '機能:フォームに関連つく項目の読み込み処理
    '引数:なし
    '戻値:なし
    '
    '備考:
    '*****************************************************************************
    Public Function GetFormLocation(ByVal form As Form) As System.Drawing.Point
        ' Settings sit under a group named after form.Name, so two forms with the same Name share
        ' one stored position. The form's current location is the fallback, and the attribute is
        ' converted to Integer implicitly under Option Strict Off.
        Dim x As Integer = _configFile.GetAttr(form.Name, _
                                               FormBoundNames.Key, _
                                               FormBoundNames.XValue, _
                                               form.Location.X)
        Dim y As Integer = _configFile.GetAttr(form.Name, _
                                               FormBoundNames.Key, _
                                               FormBoundNames.YValue, _
                                               form.Location.Y)
        Return New System.Drawing.Point(x, y)
    End Function

    '*****************************************************************************
    '機能:フォームに関連つく項目の読み込み処理
    '備考:
    '*****************************************************************************
    Public Function GetFormSize(ByVal form As Form) As Size
        ' Same pattern as GetFormLocation, falling back to the form's current width and height.
        Dim width As Integer = _configFile.GetAttr(form.Name, _
                                                   FormBoundNames.Key, _
                                                   FormBoundNames.WidthValue, _
                                                   form.Size.Width)
        Dim height As Integer = _configFile.GetAttr(form.Name, _
                                                    FormBoundNames.Key, _
                                                    FormBoundNames.HeightValue, _
                                                    form.Size.Height)
        Return New Size(width, height)
    End Function

    '*****************************************************************************
    '機能:ウィンドウの状態に関連つく項目の読み込み処理
    '備考:
    '*****************************************************************************
    Public Function GetFormWindowState(ByVal form As Form, ByVal defaultFormWindowState As FormWindowState) As FormWindowState
        ' The default state is passed as its integer value, and the stored integer is converted
        ' back to FormWindowState on return.
        Return _configFile.GetAttr(form.Name, _
                                   FormBoundNames.Key, _
                                   FormBoundNames.WindowStateValue, _
                                   CInt(defaultFormWindowState))
    End Function

    '*****************************************************************************
    '機能:フォームに関連つく項目の書き込み処理
    '戻値:なし
    '
    '備考:
    '*****************************************************************************
    Public Sub SetFormBounds(ByVal form As Form)
        Dim wndpl As WINDOWPLACEMENT = Nothing
        ' length is set to the structure size as the Win32 WINDOWPLACEMENT convention expects. The
        ' managed GetWindowPlacement above fills only rcNormalPosition.
        wndpl.length = CUInt(Marshal.SizeOf(wndpl))
        ' Uses the restore bounds rather than the current bounds, so a maximized form saves its
        ' normal-state rectangle.
        GetWindowPlacement(form.Handle, wndpl)

        _configFile.SetAttr(form.Name, _
                            FormBoundNames.Key, _
                            FormBoundNames.XValue, _
                            wndpl.rcNormalPosition.left)
        _configFile.SetAttr(form.Name, _
                            FormBoundNames.Key, _
                            FormBoundNames.YValue, _
                            wndpl.rcNormalPosition.top)
        ' Width and height come from the rectangle's edges; for example, left 100 and right 900
        ' give a width of 800.
        _configFile.SetAttr(form.Name, _
                            FormBoundNames.Key, _
                            FormBoundNames.WidthValue, _
                            wndpl.rcNormalPosition.right - wndpl.rcNormalPosition.left)
        _configFile.SetAttr(form.Name, _
                            FormBoundNames.Key, _
                            FormBoundNames.HeightValue, _
                            wndpl.rcNormalPosition.bottom - wndpl.rcNormalPosition.top)
        ' Stored as an integer, separately from the normal-state bounds, so the state and the
        ' normal size can both be restored.
        _configFile.SetAttr(form.Name, _
                            FormBoundNames.Key, _
                            FormBoundNames.WindowStateValue, _
                            CInt(form.WindowState))
    End Sub

#End Region

#Region "メインスプリッター"

    '*****************************************************************************
    '機能:メインスプリッター状態を設定する
    '備考:
    '*****************************************************************************
    Public Sub GetMainWindowSplitterState(ByVal form As MainWindow)
        ' Each splitter distance falls back to its current value. Nothing here checks a stored
        ' value against the container's current size before it is applied.
        form.mainSplitContainer.SplitterDistance = _configFile.GetAttr(form.Name, _
                                                                         MainWindowSplitterNames.Key, _
                                                                         MainWindowSplitterNames.MainAndInfomation, _
                                                                         form.mainSplitContainer.SplitterDistance)

        form.toolgraphSplitContainer.SplitterDistance = _configFile.GetAttr(form.Name, _
                                                                         MainWindowSplitterNames.Key, _
                                                                         MainWindowSplitterNames.ToolboxAndGraph, _
                                                                         form.toolgraphSplitContainer.SplitterDistance)
        form.grapherrorSplitContainer.SplitterDistance = _configFile.GetAttr(form.Name, _
                                                                         MainWindowSplitterNames.Key, _
                                                                         MainWindowSplitterNames.GraphAndErrorList, _
                                                                         form.grapherrorSplitContainer.SplitterDistance)
    End Sub

    '*****************************************************************************
    '機能:メインスプリッター状態を設定する
    '備考:
    '*****************************************************************************
    Public Sub SetMainWindowSplitterState(ByVal form As MainWindow)
        ' Writes the three distances as decimal text under the same form.Name group, mirroring
        ' GetMainWindowSplitterState.
        _configFile.SetAttr(form.Name, _
                            MainWindowSplitterNames.Key, _
                            MainWindowSplitterNames.MainAndInfomation, _
                            form.mainSplitContainer.SplitterDistance.ToString)
        _configFile.SetAttr(form.Name, _
                            MainWindowSplitterNames.Key, _
                            MainWindowSplitterNames.ToolboxAndGraph, _
                            form.toolgraphSplitContainer.SplitterDistance.ToString)
        _configFile.SetAttr(form.Name, _
                            MainWindowSplitterNames.Key, _
                            MainWindowSplitterNames.GraphAndErrorList, _
                            form.grapherrorSplitContainer.SplitterDistance.ToString)
    End Sub

#End Region

#Region "プリンタ設定"

    '*****************************************************************************
    '機能:プリンタ設定の読み込み処理
    '備考:
    '*****************************************************************************
    Public Sub GetPrintDialogSettings(ByVal form As DialogObjects.printDialog)
        ' The saved printer is selected only if the combo box lists it. If the list lacks it, the
        ' current choice stays in place.
        Dim printerName As String = _configFile.GetAttr(form.Name, _
                                                        PrintDialogSettingNames.Key, _
                                                        PrintDialogSettingNames.PrinterName, _
                                                        "")
        If form.printerComboBox.Items.Contains(printerName) Then
            form.printerComboBox.Text = printerName
        End If
        ' The paper size is stored as the integer of its PaperKind, with A4 as the fallback. CInt
        ' and then CType turn the attribute text back into the enum.
        Dim savedKind As Printing.PaperKind = CType(CInt(_configFile.GetAttr(form.Name, _
                                                     PrintDialogSettingNames.Key, _
                                                     PrintDialogSettingNames.PaperSize, _
                                                     CInt(Printing.PaperKind.A4).ToString)), _
                                                       System.Drawing.Printing.PaperKind)    'PPG Add 2014/10/01
        ' Selects the first listed paper with the same Kind. If none matches, the combo box keeps
        ' its current selection.
        For Each paper As Printing.PaperSize In form.paperSizeComboBox.Items
            If paper.Kind = savedKind Then
                form.paperSizeComboBox.SelectedItem = paper
                Exit For
            End If
        Next

        ' The color button is checked when the stored text converts to True. Any other result,
        ' including the "False" fallback, checks the monochrome button.
        If Utilitys.ConvertValue.ToBool(_configFile.GetAttr(form.Name, _
                                                            PrintDialogSettingNames.Key, _
                                                            PrintDialogSettingNames.ColorMode, _
                                                            "False")) Then     'PPG Add 2016/06/01 Start 
            form.colorRadioButton.Checked = True
        Else
            form.monochromeRadioButton.Checked = True
        End If

        ' The quality index falls back to "1" and is applied only when it lies between 0 and Count
        ' - 1. With three items, a stored 2 is selected, while 5 or -1 is ignored.
        Dim qualityIndex As Integer = Utilitys.ConvertValue.ToInt(_configFile.GetAttr(form.Name, _
                                                                PrintDialogSettingNames.Key, _
                                                                PrintDialogSettingNames.Quality, _
                                                                "1"))   'PPG Add 2016/06/01 End
        If qualityIndex >= 0 And qualityIndex <= form.qualityComboBox.Items.Count - 1 Then
            form.qualityComboBox.SelectedIndex = qualityIndex
        End If
    End Sub

    '*****************************************************************************
    '機能: 印刷の品質
    '戻値:なし
    '
    '備考: PPG Add 2016/06/01
    '*****************************************************************************
    Public ReadOnly Property PrintQuality() As Integer
        Get
            ' Reads the same attribute as GetPrintDialogSettings, but under the literal group
            ' "printDialog". It therefore matches only what was saved from a dialog whose Name is
            ' that text.
            Return Utilitys.ConvertValue.ToInt(_configFile.GetAttr("printDialog", _
                                                                   PrintDialogSettingNames.Key, _
                                                                   PrintDialogSettingNames.Quality, _
                                                                   "1"))
        End Get
    End Property

    '*****************************************************************************
    '機能:プリンタ設定の書き込み処理
    '引数:なし
    '戻値:なし
    '
    '備考:
    '*****************************************************************************
    Public Sub SetPrintDialogSettings(ByVal form As DialogObjects.printDialog)
        ' Everything is written as text: the Boolean as "True" or "False", the PaperKind as its
        ' integer, and the quality as an index string.
        _configFile.SetAttr(form.Name, _
                            PrintDialogSettingNames.Key, _
                            PrintDialogSettingNames.PrinterName, _
                            form.printerComboBox.Text)
        _configFile.SetAttr(form.Name, _
                            PrintDialogSettingNames.Key, _
                            PrintDialogSettingNames.ColorMode, _
                            form.colorRadioButton.Checked.ToString)     'PPG Add 2016/06/01 Start


        ' A paper size must be selected, because SelectedItem is cast to PaperSize and its Kind is
        ' read directly.
        Dim paper As Printing.PaperSize = CType(form.paperSizeComboBox.SelectedItem, Printing.PaperSize)
        _configFile.SetAttr(form.Name, _
                            PrintDialogSettingNames.Key, _
                            PrintDialogSettingNames.PaperSize, _
                            CInt(paper.Kind).ToString)    'PPG Add 2014/10/01

        ' With nothing selected, SelectedIndex is -1. That value is stored and later skipped by
        ' the range check in GetPrintDialogSettings.
        _configFile.SetAttr(form.Name, _
                            PrintDialogSettingNames.Key, _
                            PrintDialogSettingNames.Quality, _
                            form.qualityComboBox.SelectedIndex.ToString)    'PPG Add 2016/06/01 End
    End Sub

    '*****************************************************************************
    '機能:印刷アプリケーション - 図面処理 - カラー設定
    '備考:PPG Add 2016/06/01
    '*****************************************************************************
    Public Property Print_ColorMode() As Boolean
        Get
            ' Reads and writes the ColorMode attribute under _printDialogName. This is the same
            ' place SetPrintDialogSettings writes when the dialog's Name is "printDialog".
            Return Utilitys.ConvertValue.ToBool(_configFile.GetAttr(_printDialogName, _
                                    PrintDialogSettingNames.Key, _
                                    PrintDialogSettingNames.ColorMode, _
                                                   "False"))
        End Get
        Set(value As Boolean)
            _configFile.SetAttr(_printDialogName, _
                                PrintDialogSettingNames.Key, _
                                PrintDialogSettingNames.ColorMode, _
                                value.ToString)
        End Set
    End Property

#End Region

#Region "処理"

    '*****************************************************************************
    '機能:フォームがスクリーンから外れた時の座標を設定する
    '引数:なし
    '戻値:なし
    '
    '備考:
    '*****************************************************************************
    Public Sub SetFormPosInScreen(ByVal form As Form)
        'スクリーン座標範囲を取得する
        Dim workingArea As Rectangle = Screen.GetWorkingArea(form)
        ' Acts only when some edge lies outside the working area of the screen showing the form;
        ' otherwise the position is left alone.
        If form.Left < workingArea.Left OrElse _
           form.Right > workingArea.Right OrElse _
           form.Top < workingArea.Top OrElse _
           form.Bottom > workingArea.Bottom Then
            Dim left As Integer = form.Left
            'フォームがスクリーンの右に外れている場合
            If form.Right > workingArea.Right Then
                ' Shifts the form left just enough to put its right edge on the working area's
                ' right edge. For example, with an area from 0 to 1920 and a form at left 1800
                ' with width 400, right is 2200, so left becomes 1520.
                left = workingArea.Right - (form.Right - form.Left)
            End If
            '座標がマイナスになる場合はスクリーン範囲内の最も左に移動する
            If left < workingArea.Left Then
                ' A form wider than the area would otherwise get a left edge beyond the area's
                ' left; width 2000 gives -80. It is pinned to the left edge instead, and its right
                ' side stays off-screen.
                left = workingArea.Left
            End If

            Dim top As Integer = form.Top
            'フォームがスクリーンの下に外れている場合
            If form.Bottom > workingArea.Bottom Then
                ' Vertical placement uses the same two steps: first the bottom edge, then the top.
                top = workingArea.Bottom - (form.Bottom - form.Top)
            End If
            '座標がマイナスになる場合はスクリーン範囲内の最も上に移動する
            If top < workingArea.Top Then
                top = workingArea.Top
            End If

            ' Only the position changes; the size is never adjusted.
            form.Left = left
            form.Top = top
        End If
    End Sub

#End Region

    '*****************************************************************************
    '機能:テキストオフセット
    '引数:なし
    '戻値:なし
    '
    '備考:
    '*****************************************************************************
    Default Public Property TextOffset(ByVal key As TextOffsetKeys) As Belnedex.DrawingObjects.SdoPoint
        Get
            ' Returns the stored point for the key. Every TextOffsetKeys value from 0 to 13 has an
            ' entry, so a lookup with a defined key always finds one.
            Return _textOffsets.Points.Item(key)
        End Get
        Set(ByVal point As Belnedex.DrawingObjects.SdoPoint)
            ' Stores a new point built from the given X and Y rather than the passed object.
            ' Normal-mode changes reach the file through SetTextOffsets in Dispose; capture-mode
            ' changes stay in memory.
            _textOffsets.Points.Item(key) = New Belnedex.DrawingObjects.SdoPoint(point.X, point.Y)
        End Set
    End Property

    '*****************************************************************************
    '機能:系統図の印刷する各セクション
    '備考:
    '*****************************************************************************
    Public Property PrintSystemDiagramSection(ByVal key As SystemDiagramSectionKeys) As Boolean
        Get
            ' Backed by the SystemDiagramSections list, so changes made here are written by
            ' SetSystemDiagramSectionSettings during Dispose.
            Return _systemDiagramSections.Flags.Item(key)
        End Get
        Set(ByVal value As Boolean)
            _systemDiagramSections.Flags.Item(key) = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a new DrawingPaperSizeDatas from the DrawingPaperSizeProperties group. The fallbacks
    ''' are 8 for the paper key, 2 for the orientation, 210 by 297 for the original size, and "100"
    ''' for the scale. Integers are assigned to the enum properties implicitly.
    ''' </summary>
    Public Function GetDrawingPaperSizeDatas() As DrawingPaperSizeDatas
        Dim datas As New DrawingPaperSizeDatas
        With File
            ' プロパティを読み込む
            ' 用紙サイズ
            datas.PaperKey = .GetValue(DrawingPaperSizePropertyNames.Key, _
                                                  DrawingPaperSizePropertyNames.PaperKey, _
                                                  8)
            datas.PaperOrientation = .GetValue(DrawingPaperSizePropertyNames.Key, _
                                                                  DrawingPaperSizePropertyNames.PaperOrientation, _
                                                                  2)


            '用紙サイズ　幅
            Dim width As Integer = .GetValue(DrawingPaperSizePropertyNames.Key, _
                                                            DrawingPaperSizePropertyNames.PaperOriginalSizeWidth, _
                                                            210)
            '用紙サイズ　高さ
            Dim height As Integer = .GetValue(DrawingPaperSizePropertyNames.Key, _
                                                             DrawingPaperSizePropertyNames.PaperOriginalSizeHeight, _
                                                             297)
            datas.PaperOriginalSize = New Size(width, height)

            ' 表示比率
            datas.PaperScale = Utilitys.ConvertValue.ToDouble(.GetValue(DrawingPaperSizePropertyNames.Key, _
                                                                        DrawingPaperSizePropertyNames.PaperScale, _
                                                                        "100"))
        End With
        Return datas
    End Function

    ''' <summary>
    ''' Writes each property back under the value names GetDrawingPaperSizeDatas reads, with enums
    ''' as integers and the scale as text. No Save is called here.
    ''' </summary>
    Public Sub SetDrawingPaperSizeDatas(ByVal datas As DrawingPaperSizeDatas)
        With File
            .SetValue(DrawingPaperSizePropertyNames.Key, _
                      DrawingPaperSizePropertyNames.PaperKey, _
                      CInt(datas.PaperKey))
            .SetValue(DrawingPaperSizePropertyNames.Key, _
                      DrawingPaperSizePropertyNames.PaperOrientation, _
                      CInt(datas.PaperOrientation))
            .SetValue(DrawingPaperSizePropertyNames.Key, _
                      DrawingPaperSizePropertyNames.PaperOriginalSizeWidth, _
                      datas.PaperOriginalSize.Width)
            .SetValue(DrawingPaperSizePropertyNames.Key, _
                      DrawingPaperSizePropertyNames.PaperOriginalSizeHeight, _
                      datas.PaperOriginalSize.Height)
            .SetValue(DrawingPaperSizePropertyNames.Key, _
                      DrawingPaperSizePropertyNames.PaperScale, _
                      datas.PaperScale.ToString)
        End With
    End Sub
    '____________________________________________________________________________
    '
    '   　　　　　　　　　　　　　一時ファイル - 一時ファイルの削除
    '____________________________________________________________________________
    '
    Public Sub ClearTemporaryFileInfo()
        ' Walks the recorded entries by index from last to first. Each file or folder still on
        ' disk is deleted before the group itself is removed.
        For n As Integer = _configFile.GetValueCount(TemporaryFileInfoNames.Key) - 1 To 0 Step -1
            Dim folderPath As String = _configFile.GetAttr(TemporaryFileInfoNames.Key, n, TemporaryFileInfoNames.Path, CType(Nothing, String))
            ' Entries without a Path attribute return the Nothing fallback and are skipped.
            If folderPath IsNot Nothing Then
                If System.IO.Directory.Exists(folderPath) Then
                    Try
                        ' Folders are deleted recursively. Any exception is swallowed, so the
                        ' remaining entries are still processed.
                        System.IO.Directory.Delete(folderPath, True)
                    Catch
                    End Try
                ElseIf System.IO.File.Exists(folderPath) Then
                    Try
                        System.IO.File.Delete(folderPath)
                    Catch
                    End Try
                End If
            End If
        Next
        ' The whole group is removed even when some deletions failed, so entries for items that
        ' could not be deleted are dropped from the file too.
        _configFile.DeleteKey(TemporaryFileInfoNames.Key)
    End Sub

    '____________________________________________________________________________
    '
    '   　　　　　　　　　　　　　一時ファイル - 一時ファイル情報の追加
    '____________________________________________________________________________
    '
    Public Sub AddTemporaryFileInfo(ByVal temporaryFile As TempFile)
        ' Passes the file's full path and type on to the overload below.
        AddTemporaryFileInfo(temporaryFile.FullPath, temporaryFile.TempType)
    End Sub

    ''' <summary>
    ''' Appends a new "Item" entry with Type and Path attributes. Duplicates are not checked, so the
    ''' same path can be recorded twice.
    ''' </summary>
    Public Sub AddTemporaryFileInfo(ByVal fullPath As String, ByVal tempType As TempFile.TempTypes)
        ' 属性を追加
        Dim attributes As Utilitys.ConfigFile.AttrItem() = New Utilitys.ConfigFile.AttrItem() _
            {
                New Utilitys.ConfigFile.AttrItem(TemporaryFileInfoNames.Type, _
                                                 tempType.ToString),
                New Utilitys.ConfigFile.AttrItem(TemporaryFileInfoNames.Path, _
                                                 fullPath)
            }
        _configFile.AddValueAttr(TemporaryFileInfoNames.Key, TemporaryFileInfoNames.Item, attributes)
        ' Saved at once, so the record is on disk without waiting for Dispose, and
        ' ClearTemporaryFileInfo can find it in a later run.
        _configFile.Save()
    End Sub

    '____________________________________________________________________________
    '
    '   　　　　　　　　　　　　　一時ファイル - 一時ファイル情報の削除
    '____________________________________________________________________________
    '
    Public Sub RemoveTemporaryFileInfo(ByVal temporaryFile As TempFile)
        RemoveTemporaryFileInfo(temporaryFile.FullPath, temporaryFile.TempType)
    End Sub

    Public Sub RemoveTemporaryFileInfo(ByVal fullPath As String, ByVal tempType As TempFile.TempTypes)
        ' Counting down keeps the indexes not yet visited valid, even if deleting an entry moves
        ' later entries up.
        For n As Integer = _configFile.GetValueCount(TemporaryFileInfoNames.Key) - 1 To 0 Step -1
            '　属性の合致するアイテムを削除
            Dim tType As TempFile.TempTypes = If(_configFile.GetAttr(TemporaryFileInfoNames.Key, n,
                                                             TemporaryFileInfoNames.Type, CType(Nothing, String)) = Utilitys.TemporaryType.Folder.ToString,
                                                  TempFile.TempTypes.Folder, TempFile.TempTypes.File)
            ' tType is Folder only when the stored Type equals the name of
            ' Utilitys.TemporaryType.Folder; any other or missing Type counts as File. Only
            ' entries of the requested type are compared further.
            If tType = tempType Then
                Dim path As String = _configFile.GetAttr(TemporaryFileInfoNames.Key, n, TemporaryFileInfoNames.Path, CType(Nothing, String))
                ' Paths are compared ignoring case through ToLower. Every matching entry is
                ' removed, duplicates included.
                If path IsNot Nothing AndAlso path.ToLower = fullPath.ToLower Then
                    _configFile.DeleteValue(TemporaryFileInfoNames.Key, n)
                End If
            End If
        Next
        ' Saves even when nothing matched.
        _configFile.Save()
    End Sub

    ''' <summary>
    ''' Collects the CAD file search folders stored as Item1, Item2, and so on under the nested
    ''' DrawingEditerOption group, each in its own Path attribute.
    ''' </summary>
    Public Function GetDrawingEditerCadUseFileFindFolderPaths() As IEnumerable(Of String)
        Dim ret As New List(Of String)
        Dim i As Integer = 1
        Do
            Dim text As String = _configFile.GetAttr(DrawingEditerOptionNames.CadUseFileFindFolderPathsKey, "Item" & i.ToString(), "Path", "")
            ' Stops at the first missing or empty entry. With Item1 and Item2 set and Item3
            ' absent, two paths are returned even if Item4 exists.
            If text.Length = 0 Then
                Exit Do
            End If
            ret.Add(text)
            ' Numbering starts at 1, and the loop reads at most Item1 through Item100.
            i += 1
        Loop While i <= 100
        Return ret
    End Function

End Class
