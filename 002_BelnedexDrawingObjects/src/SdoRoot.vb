' Holds the editor-wide settings of the drawing environment: colours, header font, snap, zoom,
' print margins, curve division and behaviour flags, together with the active page and two shared
' device surfaces. Most members are plain get/set pairs over private fields whose defaults come
' from SdoConstants or from literals. A few add rules: ActivePage raises ActivePageChanged only
' when the reference changes, IsSharedUpdateDeviceSurface accepts values only while
' IsSharedDeviceSurface is True, and PrinterHardMargins stores a new instance. Dispose releases
' the two surfaces and the header font, and the line-tip style collection is a single instance
' shared by all SdoRoot objects.
Imports System.Drawing

''' <summary>
''' 全体情報管理クラス
''' </summary>
Public Class SdoRoot
    Implements IDisposable

    ''' <summary>
    ''' 画像ドラッグ時に全体を表示するか？
    ''' </summary>
    Public Shared IsImageDraggingFullView As Boolean = True

    ''' <summary>
    ''' A public field with no change notification; new instances start in Draw mode.
    ''' </summary>
    Public OperationMode As SdoOperationModes = SdoOperationModes.Draw

    ''' <summary>
    ''' 線分先端点スタイルのコレクション データ用変数
    ''' </summary>
    Private Shared _lineTipPointStyles As SdoLineTipPointStyleCollection = Nothing

    ''' <summary>
    ''' インスタンス解放済みフラグ
    ''' </summary>
    Private _isDisposed As Boolean

    ''' <summary>
    ''' インスタンス作成処理
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Cleared so that the first call to Dispose(Boolean) releases the resources.
        _isDisposed = False

        ' The constructor overrides colours of the SdoEnvironmentColors that the field initializer
        ' created. The workspace background follows the Windows system colour for application
        ' workspaces.
        _environmentColors.Background = SystemColors.AppWorkspace
        ' Both layer colours use the same opaque grey, with R = G = B = 192 and alpha 255 from the
        ' three-argument FromArgb.
        _environmentColors.BackgroundLayer = Color.FromArgb(192, 192, 192)
        _environmentColors.ReferenceViewLayer = Color.FromArgb(192, 192, 192)

        _environmentColors.Paper = Color.White
        _environmentColors.PaperBorder = Color.Black
        _environmentColors.PaperHeader = Color.Black
        ' Color is a structure, so the hard-margin colour receives a copy of the paper colour as
        ' it is now. Later changes to Paper do not carry over.
        _environmentColors.PaperHardMargin = _environmentColors.Paper

        ' The header font is a GDI+ resource owned by this instance. Dispose releases whatever
        ' font PaperHeaderFont holds at that time.
        _paperHeaderFont = New Font("MS UI Gothic", 9)

        ' Created once here. AllowSnaps has no setter, so callers change options on this instance
        ' rather than replacing it.
        _allowSnaps = New SdoAllowSnaps
    End Sub
    ''' <summary>
    ''' インスタンス解放処理
    ''' </summary>
    ''' <param name="disposing">
    ''' マネージオブジェクト解放フラグ
    ''' </param>
    ''' <remarks></remarks>
    Protected Overridable Overloads Sub Dispose( _
        ByVal disposing As Boolean)
        ' The flag makes every call after the first do nothing, so Dispose may be called more than
        ' once.
        If _isDisposed = False Then
            If disposing = True Then
            End If

            ' The active page is only dropped, not disposed. It is cleared through the field, so
            ' ActivePageChanged is not raised during disposal.
            _activePage = Nothing
            ' Surfaces assigned through the Friend properties are disposed together with this
            ' instance, and each field is set to Nothing.
            If Not (_sharedFrontDeviceSurface Is Nothing) Then
                _sharedFrontDeviceSurface.Dispose()
                _sharedFrontDeviceSurface = Nothing
            End If
            If Not (_sharedBackDeviceSurface Is Nothing) Then
                _sharedBackDeviceSurface.Dispose()
                _sharedBackDeviceSurface = Nothing
            End If

            If Not (_paperHeaderFont Is Nothing) Then
                _paperHeaderFont.Dispose()
                _paperHeaderFont = Nothing
            End If

            ' Set last, so a later call skips all of the release steps above.
            _isDisposed = True
        End If
    End Sub
    ''' <summary>
    ''' インスタンス解放処理
    ''' </summary>
    ''' <remarks>
    ''' このメソッドコール後、
    ''' GC（ガベージコレクタ）にこのインスタンスの
    ''' ファイナライザ（デストラクタ）実行の
    ''' 抑制リクエストを送信します。
    ''' </remarks>
    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        ' Releases the resources first, then tells the garbage collector not to run a finalizer
        ' for this object.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' アクティブヘッドページ設定を変更した時に発生するイベント定義
    ''' </summary>
    ''' <param name="sender">
    ''' イベント発生元オブジェクト
    ''' </param>
    ''' <param name="e">
    ''' イベントパラメータクラス
    ''' </param>
    ''' <remarks></remarks>
    Public Event ActivePageChanged( _
                    ByVal sender As Object, _
                    ByVal e As EventArgs)

    ''' <summary>
    ''' ActivePage用データ記憶
    ''' </summary>
    ''' <remarks></remarks>
    Private _activePage As SdoPage
    ''' <summary>
    ''' アクティブヘッドページ取得・設定
    ''' </summary>
    Public Property ActivePage() As Belnedex.DrawingObjects.SdoPage
        Get
            Return _activePage
        End Get
        Set(ByVal value As Belnedex.DrawingObjects.SdoPage)
            ' The check compares references, so assigning the page that is already active, or
            ' Nothing when none is set, raises no event.
            If Not (_activePage Is value) Then
                _activePage = value
                Me.OnActivePageChanged(EventArgs.Empty)
            End If
        End Set
    End Property
    ''' <summary>
    ''' ActivePageChanged イベント発生処理
    ''' </summary>
    ''' <param name="e">
    ''' EventArgs 値
    ''' </param>
    ''' <remarks></remarks>
    Protected Sub OnActivePageChanged(ByVal e As EventArgs)
        ' Listeners receive this SdoRoot as sender, after the new page has already been stored.
        RaiseEvent ActivePageChanged(Me, e)
    End Sub

    ''' <summary>
    ''' ＧＤＩ描画サポート有りフラグを取得・設定
    ''' </summary>
    Public Property IsGdiScreemDrawingSupported() As Boolean
        Get
            Return _isGdiScreemDrawingSupported
        End Get
        Set(ByVal value As Boolean)
            _isGdiScreemDrawingSupported = value
        End Set
    End Property
    ''' <summary>
    ''' ＧＤＩ描画サポート有りフラグデータ用変数
    ''' </summary>
    ''' <remarks></remarks>
    Private _isGdiScreemDrawingSupported As Boolean = True

    ''' <summary>
    ''' 共有デバイスサーフェス有りフラグを取得・設定
    ''' </summary>
    Public Property IsSharedDeviceSurface() As Boolean
        Get
            Return _isSharedDeviceSurface
        End Get
        Set(ByVal value As Boolean)
            _isSharedDeviceSurface = value
        End Set
    End Property
    ''' <summary>
    ''' 共有デバイスサーフェス有りフラグデータ用変数
    ''' </summary>
    ''' <remarks></remarks>
    Private _isSharedDeviceSurface As Boolean = True

    ''' <summary>
    ''' レイヤー間の表示位置と選択領域を同一にするか？フラグを取得・設定
    ''' </summary>
    Public Property IsSyncViewLocation() As Boolean
        Set(value As Boolean)
            _isSyncViewLocation = value
        End Set
        Get
            Return _isSyncViewLocation
        End Get
    End Property
    ''' <summary>
    ''' レイヤー間の表示位置と選択領域を同一にするか？フラグ データ用変数
    ''' </summary>
    Private _isSyncViewLocation As Boolean = False

    ''' <summary>
    ''' A plain flag over _isAutoLineTipConnection, False for new instances.
    ''' </summary>
    Public Property IsAutoLineTipConnection As Boolean
        Set(value As Boolean)
            _isAutoLineTipConnection = value
        End Set
        Get
            Return _isAutoLineTipConnection
        End Get
    End Property
    ''' <summary>
    ''' ヒモの接続点を自動接続する / しない フラグ データ用変数
    ''' </summary>
    Private _isAutoLineTipConnection As Boolean = False

    ''' <summary>
    ''' スタンプのダイナミック描画の可 / 不可 を示す値を取得・設定
    ''' </summary>
    Public Property IsAutoImageAction() As Boolean
        Set(value As Boolean)
            _isAutoImageAction = value
        End Set
        Get
            Return _isAutoImageAction
        End Get
    End Property
    ''' <summary>
    ''' スタンプのダイナミック描画の可 / 不可 を示す値のデータ用変数
    ''' </summary>
    ''' <remarks></remarks>
    Private _isAutoImageAction As Boolean = True

    ''' <summary>
    ''' アンドウ回数
    ''' </summary>
    Private _maxUndoCount As Integer = SdoConstants.DefaultMaxUndoCount

    ''' <summary>
    ''' キーボードの複数キー押下による図形移動の 可 / 不可 を示す値のデータ用変数
    ''' </summary>
    Private _isKeybordActionShapeMove As Boolean = False

    ''' <summary>
    ''' キーボードの複数キー押下による図形移動の 可 / 不可 を示す値を取得・設定
    ''' </summary>
    Public Property IsKeybordActionShapeMove() As Boolean
        Get
            Return _isKeybordActionShapeMove
        End Get
        Set(ByVal Value As Boolean)
            _isKeybordActionShapeMove = Value
        End Set
    End Property
    ''' <summary>
    ''' 他アプリケーションからの図形貼り付けの 可 / 不可 を示す値のデータ用変数
    ''' </summary>
    Private _isOtherAppShapePaste As Boolean = False

    ''' <summary>
    ''' 他アプリケーションからの図形貼り付けの 可 / 不可 を示す値を取得・設定
    ''' </summary>
    Public Property IsOtherAppShapePaste() As Boolean
        Get
            Return _isOtherAppShapePaste
        End Get
        Set(ByVal Value As Boolean)
            ' Visual Basic is case-insensitive, so value and Value name the same parameter.
            _isOtherAppShapePaste = value
        End Set
    End Property

    ''' <summary>
    ''' 直角モード フラグを取得・設定
    ''' </summary>
    Public Property RightAngleActionMode() As Boolean
        Get
            Return _rightAngleActionMode
        End Get
        Set(ByVal Value As Boolean)
            _rightAngleActionMode = Value
        End Set
    End Property
    ''' <summary>
    ''' 直角モード フラグ データ用変数
    ''' </summary>
    Private _rightAngleActionMode As Boolean = False

    ''' <summary>
    ''' 共有デバイスサーフェス（裏面）を取得・設定
    ''' </summary>
    Friend Property SharedBackDeviceSurface() As SdoDeviceSurface
        Get
            Return _sharedBackDeviceSurface
        End Get
        Set(ByVal value As SdoDeviceSurface)
            _sharedBackDeviceSurface = value
        End Set
    End Property
    ''' <summary>
    ''' 共有デバイスサーフェス（裏面）データ用変数
    ''' </summary>
    ''' <remarks></remarks>
    Private _sharedBackDeviceSurface As SdoDeviceSurface = Nothing

    ''' <summary>
    ''' 共有デバイスサーフェス（前面）を取得・設定
    ''' </summary>
    Friend Property SharedFrontDeviceSurface() As SdoDeviceSurface
        Get
            Return _sharedFrontDeviceSurface
        End Get
        Set(ByVal value As SdoDeviceSurface)
            _sharedFrontDeviceSurface = value
        End Set
    End Property
    ''' <summary>
    ''' 共有デバイスサーフェス（前面）データ用変数
    ''' </summary>
    ''' <remarks></remarks>
    Private _sharedFrontDeviceSurface As SdoDeviceSurface = Nothing

    ''' <summary>
    ''' 共有デバイスサーフェス更新処理 可 / 不可 を示す値を取得・設定
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property IsSharedUpdateDeviceSurface() As Boolean
        Get
            Return _isSharedUpdateDeviceSurface
        End Get
        Set(ByVal value As Boolean)
            ' While IsSharedDeviceSurface is False, assignments are ignored and the last accepted
            ' value is still returned, True by default.
            If _isSharedDeviceSurface Then
                _isSharedUpdateDeviceSurface = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' 共有デバイスサーフェス更新処理 可 / 不可 を示す値 データ用変数
    ''' </summary>
    Private _isSharedUpdateDeviceSurface As Boolean = True

    ''' <summary>
    ''' 環境色クラスを取得・設定
    ''' </summary>
    ''' <remarks></remarks>
    Public Property EnvironmentColors() As SdoEnvironmentColors
        Get
            Return _environmentColors
        End Get
        Set(ByVal value As SdoEnvironmentColors)
            _environmentColors = value
        End Set
    End Property
    ''' <summary>
    ''' 環境色クラスデータ 用変数
    ''' </summary>
    Private _environmentColors As New SdoEnvironmentColors

    ''' <summary>
    ''' 図形へのヘッダー情報描画用フォント情報を取得・設定
    ''' </summary>
    Public Property PaperHeaderFont() As Font
        Get
            Return _paperHeaderFont
        End Get
        Set(ByVal value As Font)
            _paperHeaderFont = value
        End Set
    End Property
    ''' <summary>
    ''' 図形へのヘッダー情報描画用フォント情報 データ用変数
    ''' </summary>
    ''' <remarks></remarks>
    Private _paperHeaderFont As Font = Nothing

    ''' <summary>
    ''' 領域外へのマウス移動時にオートスクロール動作を行うか
    ''' </summary>
    Public Property AutoScroll() As Boolean
        Get
            Return _autoScroll
        End Get
        Set(ByVal Value As Boolean)
            _autoScroll = Value
        End Set
    End Property
    ''' <summary>
    ''' 領域外へのマウス移動時にオートスクロール動作を行うか データ用変数
    ''' </summary>
    ''' <remarks></remarks>
    Private _autoScroll As Boolean = False

    ''' <summary>
    ''' 文字図形デフォルトの描画時のフォント高さを取得・設定
    ''' </summary>
    Public Property DefaultTextFontHeight() As Single
        Get
            Return _defaultTextFontHeight
        End Get
        Set(ByVal value As Single)
            _defaultTextFontHeight = value
        End Set
    End Property
    ''' <summary>
    ''' 文字図形デフォルトの描画時のフォント高さ データ用変数
    ''' </summary>
    Private _defaultTextFontHeight As Single = SdoConstants.DefaultTextFontHeight

    ''' <summary>
    ''' 図形分割時の線分の長さ（スケール50センチ）を取得・設定
    ''' </summary>
    Public Property CircleDivMaxLineLength() As Integer
        Get
            Return _circleDivMaxLineLength
        End Get
        Set(ByVal value As Integer)
            ' Stored as given with no range check; new instances take their value from
            ' SdoConstants.CircleDivMaxLineLength.
            _circleDivMaxLineLength = value
        End Set
    End Property
    ''' <summary>
    ''' 図形分割時の線分の長さ（スケール50センチ）データ用変数
    ''' </summary>
    ''' <remarks></remarks>
    Private _circleDivMaxLineLength As Integer = _
            SdoConstants.CircleDivMaxLineLength

    ''' <summary>
    ''' 図形分割時の最小分割数を取得・設定
    ''' </summary>
    Public Property CircleDivMinCount() As Integer
        Get
            Return _circleDivMinCount
        End Get
        Set(ByVal value As Integer)
            ' Stored as given with no range check; new instances take their value from
            ' SdoConstants.CircleDivMinCount.
            _circleDivMinCount = value
        End Set
    End Property
    ''' <summary>
    ''' 図形分割時の最小分割数 データ用変数
    ''' </summary>
    ''' <remarks></remarks>
    Private _circleDivMinCount As Integer = _
            SdoConstants.CircleDivMinCount

    ''' <summary>
    ''' スナップ点の調整をサポートするマウス操作の種別を取得
    ''' </summary>
    Public ReadOnly Property AllowSnaps() As SdoAllowSnaps
        Get
            Return _allowSnaps
        End Get
    End Property
    ''' <summary>
    ''' スナップ点の調整をサポートするマウス操作の種別 データ用変数
    ''' </summary>
    Private _allowSnaps As SdoAllowSnaps = Nothing

    ''' <summary>
    ''' プリンタ印刷時のハードマージンを取得・設定
    ''' </summary>
    ''' <remarks></remarks>
    Public Property PrinterHardMargins() As SdoMargins
        Get
            Return _printerHardMargins
        End Get
        Set(ByVal value As SdoMargins)
            ' Stores a new SdoMargins built from value rather than value itself, while the getter
            ' hands out the stored instance directly.
            _printerHardMargins = _
                    New SdoMargins(value)
        End Set
    End Property
    ''' <summary>
    ''' プリンタ印刷時のハードマージン データ用変数
    ''' </summary>
    Private _printerHardMargins As New SdoMargins(0, 0, 0, 0)

    ''' <summary>
    ''' マウスホイールのスクロール動作でのズームアップ率を取得・設定
    ''' </summary>
    Public Property MouseWheelZoomRate() As Double
        Get
            Return _mouseWheelZoomRate
        End Get
        Set(ByVal value As Double)
            ' Stored as given with no range check; the default comes from
            ' SdoConstants.MouseWheelZoomRate.
            _mouseWheelZoomRate = value
        End Set
    End Property
    ''' <summary>
    ''' マウスホイールのスクロール動作でのズームアップ率 データ用変数
    ''' </summary>
    Private _mouseWheelZoomRate As Double = SdoConstants.MouseWheelZoomRate

    ''' <summary>
    ''' 線分先端点スタイルのコレクションを取得
    ''' </summary>
    ''' <returns></returns>
    Public Shared ReadOnly Property LineTipPointStyles As SdoLineTipPointStyleCollection
        Get
            ' Created on first read and then kept in a Shared field, so every SdoRoot sees the
            ' same collection and the same changes to it.
            If _lineTipPointStyles Is Nothing Then
                _lineTipPointStyles = New SdoLineTipPointStyleCollection()
            End If
            Return _lineTipPointStyles
        End Get
    End Property

    ''' <summary>
    ''' プリンターのハードマージンのオフセットを考慮するか？
    ''' </summary>
    ''' <returns></returns>
    Public Property IsPrinterHardMarginOffset As Boolean
        Set(value As Boolean)
            _isPrinterHardMarginOffset = value
        End Set
        Get
            Return _isPrinterHardMarginOffset
        End Get
    End Property

    ''' <summary>
    ''' プリンターのハードマージンのオフセットを考慮するか？
    ''' </summary>
    ''' <returns></returns>
    Private _isPrinterHardMarginOffset As Boolean = False

    ''' <summary>
    ''' An auto-property holding a .NET custom numeric format string: group separators and exactly
    ''' four decimals. For example, 1234.5 formats as 1,234.5000 under a culture that groups with
    ''' commas.
    ''' </summary>
    Public Property IsTextMacroFormat As String = "#,##0.0000"
End Class
