' Base wrapper that adds project-specific state and events on top of SdoWrapperBase. It declares
' events for the hosting form, Protected fields shared by derived wrappers (tooltip content, the
' current action mode, one-shot refresh flags, and the controls used for pipe editing), and layout
' constants. The constructor finishes setting up the drawing surface: environment colors from
' SpgDrawingConfig, default text height from the root's run arguments, and edit-box dimensions
' taken from a resource image. Because the class is Partial and its fields are Protected, other
' parts and subclasses can read and write this state directly.
Imports Lorvolin.DocumentObjects
Imports Lorvolin.DocumentObjects.HRBox
Imports Lorvolin.DocumentObjects.OutdoorUnit
Imports Belnedex.DrawingObjects
Imports Belnedex.CadDrawing


''' <summary>
''' ランボーワークの全てのSdoWrapperの基本クラス
''' </summary>
''' <remarks></remarks>
Partial Public Class PPGDSSdoWrapper
    Inherits SdoWrapperBase

    ''' <summary>
    ''' ExchangeChip選択時にWrapper_MouseMoveで使用。_textBoxの対象シェイプを保持
    ''' </summary>
    ''' <remarks></remarks>
    Protected _directShapeMoved As Boolean = False

#Region "イベント定義（追加）"
    ''' <summary>
    ''' Each event's signature comes from its named delegate type, and subscribers attach with
    ''' AddHandler or WithEvents.
    ''' </summary>
    Public Event ActionModeChanged As ActionModeChangedEventHandler                                 'アクションモード変更通知
    Public Event ShowContextMenu As ShowContextMenuEventHandler                                     'コンテキストメニュー通知
    Public Event ShowCapacityErrorContextMenu As ShowCapacityErrorContextMenuEventHandler           '計算不可能時のコンテキストメニュー通知
    Public Event ZoomChanged As ZoomChangedEventHandler                                             'ズーム変更通知
    Public Event ShapeSelected As ShapeSelectedEventHandler                                         'シェイプ選択通知
    Public Event RefreshResult As RefreshResultEventHandler                                         'RefreshResult要求
    Public Event RefreshToolBox As RefreshToolBoxEventHandler                                       'ToolBox更新(DesignSpecFormからの呼び出し用)
    Public Event RefreshStatusMessage As RefreshStatusMessageEventHandler                           'StatusMessage更新(DesignSpecFormからの呼び出し用)


#End Region

#Region "コントロール変数・定数"

    '共通（ツールチップ関連）
    ''' <summary>
    ''' ツールチップ自身がもつテキストプロパティの使用を避けるためツールチップの
    ''' テキストをここで持つ
    '''  全クラスで使用するので、クラス内ではなくSDOラッパークラスで定義
    ''' </summary>
    ''' <remarks></remarks>
    Protected _toolTipText As String = ""

    ''' <summary>
    ''' ツールチップのアイコン画像（必要なクラスについて設定）
    ''' </summary>
    ''' <remarks></remarks>
    Protected _toolTipIconImage As Image = Nothing


#End Region


#Region "処理モード（実際（＋描画）処理と、参照(Validated)時で共通に実行できる処理を基本クラスで実施)"

    ''' <summary>
    ''' 描画モード
    ''' </summary>
    ''' <remarks>SdoWrapperActionModeKeysに定義されている内容を使用する</remarks>
    Protected _sdoWrapperActionMode As SdoWrapperActionModeKeys = SdoWrapperActionModeKeys.Normal

    ''' <summary>
    ''' 連続描画が続行される場合フラグがFalseのままとなる
    ''' </summary>
    ''' <remarks></remarks>
    Protected _shapeAddChainStopFlg As Boolean = False


#End Region

#Region "ToolTips,TextBox"
    ''' <summary>
    ''' 共通エディットボックス（ランボーワークの狭いエディットでもテキストファイルの変換で対応できなかったオブジェクトはこれを使用しないこと）
    ''' </summary>
    ''' <remarks></remarks>
    ''' 
    Protected WithEvents _textBox As TextBox = Nothing

    ''' <summary>
    ''' 共通(ゲージ)ツールヒント
    ''' </summary>
    ''' <remarks></remarks>
    Protected WithEvents _toolTip As ToolTip = Nothing

#End Region

#Region "Control定数（Protectedで定義するのは継承クラスで必要と思われるもの）"
    ''' <summary>
    ''' Tooltip offsets are compile-time constants so derived wrappers can position tooltips the
    ''' same way; the vertical margin is 7 and the horizontal margin is 25.
    ''' </summary>
    Protected Const _tooltipMarginV As Single = 7.0F
    Protected Const _tooltipMarginH As Single = 25.0F
    ''' <summary>
    ''' When passed as the duration argument of ToolTip.Show, this value is read as milliseconds, so
    ''' the tooltip stays for four seconds.
    ''' </summary>
    Protected Const _toolTipShowTime As Integer = 4000

#End Region

#Region "refreshフラグ(Result欄更新針対象Property)"

    '各プロパティはワンタイムの更新判定をかけるため「戻り値」の設定をしている
    ''' <summary>
    ''' Branch(枝部)情報が変更された場合refleshを必要とする。
    ''' </summary>
    ''' <remarks></remarks>
    Protected _refreshBranch As Boolean = False

    ''' <summary>
    ''' Connection(接続部)情報が変更された場合refleshを必要とする。
    ''' </summary>
    ''' <remarks></remarks>
    Protected _refreshConnection As Boolean = False

    ''' <summary>
    ''' ModelName(達磨番号)
    ''' </summary>
    ''' <remarks></remarks>
    Protected _refreshModelName As Boolean = False

    ''' <summary>
    ''' GenerateAccessories(付属品)
    ''' </summary>
    ''' <remarks>効果場所 : AccessoriesTableのReferenceのみでの参照</remarks>
    Protected _refreshGenerateAccessories As Boolean = False

    ''' <summary>
    ''' 計算結果表示用Control更新
    ''' </summary>
    ''' <remarks></remarks>
    Protected _refreshResult As Boolean = False

    ''' <summary>
    ''' エラーリスト表示用Controlのリフレッシュ
    ''' </summary>
    ''' <remarks></remarks>
    Protected _refreshErrorList As Boolean = False

    ''' <summary>
    ''' AutoRAPvalveオプションの変更があったか？
    ''' </summary>
    ''' <remarks>Control更新のためのイベント発生に使用している</remarks>
    Protected _refreshAutoRAPValve As Boolean = False

    ''' <summary>
    ''' HRBoxにチョイスする配管の変更があったか？
    ''' </summary>
    ''' <remarks>Control更新のためのイベント発生に使用している</remarks>
    Protected _refreshHRBoxConnectTube As Boolean = False
    ''' <summary>
    ''' RefDeltaLを自動的にサイズアップする配管の変更があったか？
    ''' </summary>
    ''' <remarks>Control更新のためのイベント発生に使用している</remarks>
    Protected _refreshDeltaLSizeUp As Boolean = False
    ''' <summary>
    ''' 室内機の配管サイズを自動的にサイズアップする変更があったか？
    ''' </summary>
    ''' <remarks>Control更新のためのイベント発生に使用している</remarks>
    Protected _refreshIndoorUnitValueSizeUp As Boolean = False
    ''' <summary>
    ''' サイズアップするかのチェックを変更を行ったか
    ''' </summary>
    ''' <remarks>Control更新のため、イベントを発生させるために使用</remarks>
    Protected _refreshSizeUp As Boolean = True

    ''' <summary>
    ''' 主管サイズアップするかのチェックに変更があったかを保持する
    ''' </summary>
    ''' <remarks>Control更新のため、イベントを発生させるために使用</remarks>
    Protected _refreshMainTubeSizeUp As Boolean = False

    ''' <summary>
    ''' クリーンレス配管キットの選択変更があったか
    ''' </summary>
    ''' <remarks>Control更新のため、イベントを発生させるために使用</remarks>
    Protected _refreshCleanlessPipingKit As Boolean = False

    ''' <summary>
    ''' Elevationを変更するかのチェックを変更を行ったか
    ''' </summary>
    ''' <remarks>13列Control更新のため、イベントを発生させるために使用</remarks>
    Protected _refreshElevation As Boolean = False

#End Region

#Region "配管変更、挿入ボックス（スピンコントロール含む）コントロール"

    '// 標準流量　/　密度　/　<その他別の流量> 流量計算画面
    Protected _gpLabel As Label = Nothing ' 標準流量
    Protected _lpLabel As Label = Nothing ' 密度
    Protected _xLabel As Label = Nothing ' エンタルピー

    ' マッハ
    Protected _machLabel As Label = Nothing

    ' プレサイズ
    Protected _preSizeLabel As Label = Nothing

    ' ジャグレンサイズ
    Protected _JgRenSizeLabel As Label = Nothing

    '// コンボボックス変更をTextModifyのchgTextが書き換えるため不具合の原因になるフラグ(PipingSizeSelect:LeaveEventHandler用待避処理)
    Protected _comboChg As Boolean = False

    'プルダウンのキーダウン判定用
    Protected _combKeyDwn As Boolean = False

    ' PipeDiameter関連
    Protected WithEvents _pictBox As PictureBox = Nothing
    ''' <summary>
    ''' As WithEvents fields, assigning a new ComboBox detaches Handles-bound methods from the old
    ''' instance and attaches them to the new one, and assigning Nothing detaches them.
    ''' </summary>
    Protected WithEvents _gazCombo As ComboBox = Nothing
    Protected WithEvents _liqCombo As ComboBox = Nothing

    ' Undo記録用
    Protected _forDeltaLUndoReducer As Reducer = Nothing   ' マルチコンボ用
    ''' <summary>
    ''' Both reducers start as Nothing, so code using them for undo has to handle the unset case.
    ''' </summary>
    Protected _forMainUndoReducer As Reducer = Nothing   ' マルチコンボ用

    ''' <summary>
    ''' -1 marks "no saved index", matching the ComboBox.SelectedIndex value for no selection, so a
    ''' stored -1 can be compared or restored directly.
    ''' </summary>
    Protected _bkIdxGz As Integer = -1
    Protected _bkIdxLq As Integer = -1

    ''' <summary>
    ''' Opaque dark blue (alpha 255, RGB 0,0,139) is the unselected line color, and Cyan at 217
    ''' replaces it when a line is selected.
    ''' </summary>
    Protected _normalLineColor As Color = Color.FromArgb(255, 0, 0, 139)
    Protected _selectLineColor As Color = Color.Cyan


#End Region

#Region "プロパティ"

    ''' <summary>
    ''' Unlike the buttons below, this PictureBox is not WithEvents, so no Handles clause can bind
    ''' to it; handlers would need AddHandler.
    ''' </summary>
    Protected _selectBranchBox As PictureBox = Nothing

    ''' <summary>
    ''' 枝分岐用ボタン
    ''' </summary>
    ''' <remarks>
    ''' BranchImageSet:EventHandler:Handles:_selectTees.Click,_selectBranch.Click
    ''' </remarks>
    Protected WithEvents _selectBranch As Button = Nothing

    ''' <summary>
    ''' 継手用ボタン
    ''' </summary>
    ''' <remarks>
    ''' BranchImageSet:EventHandler:Handles:_selectTees.Click,_selectBranch.Click
    ''' </remarks>
    Protected WithEvents _selectTees As Button = Nothing

    ''' <summary>
    ''' スクロールバー実行判定（従来機能：スクロールバー実行時true　その他のColor（フォーカス）操作時falseとしていたもの、スクロールバー実行判定関数内にてスクロールバーが最大の時、以降のcolor操作に対し本overrideを行い表示を制御していたもの）
    ''' </summary>
    Protected _afterScroll As Boolean = False

    ''' <summary>
    ''' WithEvents lets Handles clauses follow whichever flow combo instance is assigned here.
    ''' </summary>
    Protected WithEvents _disCombo As ComboBox = Nothing                    '流量コンボ
    Protected _dsLabel As Label = Nothing    '流量計算時の単位

    ''' <summary>
    ''' サブウィンドウ編集ボックスサイズの保存
    ''' </summary>
    Protected _pipeEditWidth2Way As Integer = 0
    ''' <summary>
    ''' The 3-way width is not loaded on its own; the constructor derives it from the 2-way width.
    ''' </summary>
    Protected _pipeEditWidth3Way As Integer = 0
    Protected _pipeEditHeight As Integer = 0
    ''' <summary>
    ''' Defaults to False, so the 2-way width applies until this flag is set.
    ''' </summary>
    Protected _3wayInput As Boolean = False



#End Region

#Region "パラメータ/変換済み書式関取得関連"
    ''' <summary>
    ''' 背景画像表示
    ''' </summary>
    ''' <remarks></remarks>
    Protected _showBackgroundImage As Boolean = True

    ''' <summary>
    ''' オリジン表示
    ''' </summary>
    ''' <remarks></remarks>
    Protected _showOrigin As Boolean = True

#End Region

#Region "コンストラクタ"
    ''' <summary>
    ''' MyBase.New must run first, because the steps below rely on _sdo and _root, which this class
    ''' uses without ever assigning them.
    ''' </summary>
    Public Sub New(ByVal root As Root)
        MyBase.New(root)


        ' The colors are read into a local, edited, and then assigned back as a whole, so the
        ' property setter receives all three changes together.
        Dim ec As SdoEnvironmentColors = Me._sdo.EnvironmentColors
        'ランボーワークの背景色：絵の周囲の色
        ec.Background = SpgDrawingConfig.MarginColor

        'ランボーワーク用紙色＝描画色（透過50%）
        ec.PaperBorder = Color.Empty
        ' PaperBorder was set to Color.Empty just above, so the paper is drawn with a fill color
        ' from the config and no border color.
        ec.Paper = SpgDrawingConfig.PaperColor

        ' Without this write-back, the edits made to ec would not be passed to the drawing object.
        Me._sdo.EnvironmentColors = ec

        '初期フォントに使用する文字の高さ
        Me._sdo.DefaultTextFontHeight = Me._root.RootRunArgs.NormalTextBaseHeight

        'サブウィンドウ編集ボックスサイズの保存
        Using bg As Image = My.Resources.FloatingWindowBackground
            ' Only the image's width and height are kept; the Using block disposes the image once
            ' they are read, so no image handle stays held by the wrapper.
            _pipeEditWidth2Way = bg.Width
            _pipeEditHeight = bg.Height
        End Using
        ' Integer times Double gives a Double, which is implicitly converted back to Integer with
        ' banker's rounding: for example, a width of 200 gives 260, and 205 gives 266.5, which
        ' rounds to 266.
        _pipeEditWidth3Way = _pipeEditWidth2Way * 1.3

    End Sub
#End Region

End Class
