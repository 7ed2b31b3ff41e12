''' <summary>
''' 図形の種類。値は XML の "ShapeType" (Integer) とシリアライズデータに保存されるため変更しないこと。
''' </summary>
Public Enum SdoShapeTypes
    None = 0
    線分 = 1
    円弧 = 2
    スプライン = 3
    ポリライン = 4
    直角ポリライン = 5
    CADページ = 11
    グループ = 91
    長方形 = 21
    円 = 22
    楕円 = 23
    点 = 31
    図面間表示位置同期点 = 32
    領域 = 41
    テキスト = 51
    イメージ = 61
    カスタム図形1 = 101
    カスタム図形2 = 102
    カスタム図形3 = 103
    カスタム図形4 = 104
    カスタム図形5 = 105
    カスタム図形6 = 106
    カスタム図形7 = 107
    カスタム図形8 = 108
    カスタム図形9 = 109
    カスタム図形10 = 110
End Enum

''' <summary>
''' ピンの位置。値は Byte で保存される。LeftTop から RightBottom までは連続した値で、
''' Home/End キーが +1/-1 で巡回する。
''' </summary>
Public Enum SdoShapePinTypes
    LeftTop = 0
    CenterTop = 1
    RightTop = 2
    LeftMiddle = 3
    CenterMiddle = 4
    RightMiddle = 5
    LeftBottom = 6
    CenterBottom = 7
    RightBottom = 8
    Custom = 9
End Enum

''' <summary>EDIT用ハンドルの種類。0 (None) は移動と同じに扱われる。</summary>
Public Enum SdoShapeEditHandleTypes
    None = 0
    移動 = 1
    始点 = 2
    終点 = 3
    中心点 = 4
    調整点 = 5
    結合点 = 6
    左上 = 11
    上中 = 12
    右上 = 13
    左中 = 14
    右中 = 15
    左下 = 16
    下中 = 17
    右下 = 18
End Enum

''' <summary>機能点の種類。値は Byte で保存される。</summary>
Public Enum SdoFunctionPointTypes
    ConnectPoint = 0
    LocationPoint = 1
End Enum

''' <summary>図形の次元。Line は線として扱う図形 (次元1) を表す。</summary>
Public Enum SdoShapeDimensions
    次元0 = 0
    次元1 = 1
    次元2 = 2
    Line = 次元1
End Enum

''' <summary>図形イベントの発生要因</summary>
Public Enum ShapeEventActionTypes
    Input = 0
    Paste = 1
    Delete = 2
    Move = 3
    EditHandleMove = 4
    Change = 5
    Group = 6
    UndoRedo = 7
End Enum

''' <summary>
''' 作図操作の種類。None は 0。線を描く操作 (単線 11、ポリライン類 21〜23) とテキスト (51) の値は
''' 呼び出し側が数値で参照する。
''' </summary>
Public Enum SdoActionModes
    None = 0
    ' Selecting is the page's resting mode: the core tests None where the page sets 選択.
    選択 = 0
    単線 = 11
    折線 = 12
    長方形の線分 = 13
    円弧 = 14
    円弧2 = 15
    長方形 = 16
    円 = 17
    楕円 = 18
    ポリライン = 21
    直角ポリライン = 22
    スプライン = 23
    点 = 31
    図面間表示位置同期点 = 32
    領域 = 41
    テキスト = 51
    貼り付け = 61
    貼り付け_JsArea = 62
    貼り付け_JsShape = 63
    接続ポイント = 71
    所在ポイント = 72
    計測 = 81
End Enum

''' <summary>
''' 用紙の種類。値は System.Drawing.Printing.PaperKind の値と同じ (PaperKind に無い用紙は
''' PaperKind と重ならない値)。Unknown (= PaperKind.Custom) は元の用紙サイズを使うカスタム用紙。
''' </summary>
Public Enum SdoPaperKeys
    Unknown = 0
    Original = Unknown
    Letter = 1
    A3 = 8
    A4 = 9
    B4 = 12
    B5 = 13
    A2 = 66
    User = 256
    A1 = 1001
    B1 = 1011
    B2 = 1012
    B3 = 1013
End Enum

''' <summary>用紙方向。値は Integer で保存される。</summary>
Public Enum SdoPaperOrientations
    Portrait = 1
    Landscape = 2
End Enum

''' <summary>操作モード。Disable と ReadOnly は利用側が自分で扱うモードで、ページは何もしない。</summary>
Public Enum SdoOperationModes
    None = 0
    ' The page's normal shape editing: the core tests None where the page tests Shape.
    Shape = 0
    CustomShape = 2
    Draw = 3
    HandScroll = 4
    AreaZoom = 5
    Disable = 6
    [ReadOnly] = 7
End Enum

''' <summary>
''' スナップの種類。0 (None) はスナップなしで、値の小さいものほど優先される。MaxValue は番兵。
''' </summary>
Public Enum SdoSnapTypes
    None = 0
    接続点 = 1
    指標点 = 2
    端点 = 3
    交点 = 4
    中点 = 5
    中心点 = 6
    水平垂直先の接続点 = 7
    直角時の接続点 = 8
    極点 = 9
    直交点 = 10
    端点の表示なしの交点 = 11
    線上の交点 = 12
    線上点_直角 = 13
    線上点 = 14
    線上 = 15
    全点線上 = 16
    グリッド交点 = 17
    グリッド線上点 = 18
    円弧2角度スナップ = 19
    DrawMoveSingle = 20
    スナップなし = 21
    MaxValue = Integer.MaxValue
End Enum

''' <summary>UNDO の操作種類</summary>
Public Enum SdoUndoActionTypes
    None = 0
    Add = 1
    Delete = 2
    Edit = 3
End Enum

''' <summary>UNDO の対象種類</summary>
Public Enum SdoUndoObjectTypes
    None = 0
    Shape = 1
    Layer = 2
End Enum

''' <summary>テキスト引出し線の種類。値は Byte で保存される。</summary>
Public Enum SdoTextDrawerLineTypes
    UnderLine = 0
    Center = 1
End Enum

''' <summary>テキスト引出し線の両端の処理。値は Byte で保存される。</summary>
Public Enum SdoTextDrawerLineTipTypes
    None = 0
    Arrow = 1
    OpenArrow = 2
    FillArrow = 3
End Enum

''' <summary>グリッドの起点。値は Integer で保存される。既定の 0 は原点。</summary>
Public Enum GridStartingPointTypes
    StartingPointShape = 1
End Enum

''' <summary>頂点の角の処理。値は Byte で保存される。</summary>
Public Enum SdoVertexCornerTypes
    なし = 0
    角 = 1
End Enum

''' <summary>文字列の水平方向位置。値は Byte で保存される。</summary>
Public Enum SdoTextHAlignTypes
    左揃え = 0
    中央揃え = 1
    右揃え = 2
End Enum

''' <summary>文字列の垂直方向位置。値は Byte で保存される。</summary>
Public Enum SdoTextVAlignTypes
    上詰め = 0
    中央揃え = 1
    下詰め = 2
End Enum

''' <summary>文字列の向き。値は Byte で保存される。</summary>
Public Enum SdoTextOrientationTypes
    Horizontal = 0
    Vertical = 1
End Enum

''' <summary>スナップしない点の種類 (ビットフラグ)。値は Short で保存される。</summary>
<Flags()>
Public Enum SdoShapeNonSnapFlags
    None = 0
    端点 = 1
    中点 = 2
    中心点 = 4
    交点 = 8
    接続点 = 16
    All = 端点 Or 中点 Or 中心点 Or 交点 Or 接続点
End Enum

''' <summary>図形操作の例外の種類</summary>
Public Enum SdoShapeActionExceptionTypes
    None = 0
    ExistRegion = 1
    NonCreateRegion = 2
End Enum

''' <summary>等間隔配置の基準</summary>
Public Enum SdoIntervalBaseTypes
    Left = 0
    Right = 1
    Top = 2
    Bottom = 3
End Enum

''' <summary>整列の基準</summary>
Public Enum SdoAlignTypes
    Left = 0
    Right = 1
    Top = 2
End Enum

''' <summary>旧形式 (V4.9.4未満) の塗りつぶし種類。値は Byte で保存されていた。</summary>
Public Enum SdoFillTypes
    Hatch = 1
End Enum

''' <summary>
''' 用紙色の明暗。Dark は黒を白に、Light (Bright) は白を黒に置き換えて描く。
''' OuterPrintMode (0) は置き換えない。
''' </summary>
Public Enum SdoColorRightDarkModes
    OuterPrintMode = 0
    Dark = 1
    Light = 2
    Bright = Light
End Enum

''' <summary>DXF の STYLE テーブルの標準フラグ (グループコード 70)</summary>
Public Enum DirextDXFTextStyleType
    None = 0
    VerticalText = 4
End Enum

''' <summary>SdoShape.ZOrder の位置。0 は背面へ送る。</summary>
Public Enum SdoShapeZOrderConstants
    sdoSendToBack = 0
End Enum
