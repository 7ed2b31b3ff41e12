Partial Class MainWindow
    Inherits Form

#Region " Windows フォーム デザイナ で生成されたコード "
#Region "メニュー項目対応"

#Region "プロジェクト（File）"

#Region "プロジェクト"
    ''' <summary>
    ''' プロジェクト（F）
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents fileMenuItem As ToolStripMenuItem

#End Region

#Region "新規登録"
    ''' <summary>
    ''' プロジェクト-新規登録メニュー項目
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents FileNewMenuItem As ToolStripMenuItem

#End Region

#Region "開く"
    ''' <summary>
    ''' ファイル-開くメニュー項目
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents FileOpenMenuItem As ToolStripMenuItem

#End Region

#Region "閉じる"
    ''' <summary>
    ''' ファイル-開くイメージウィンドウを閉じるメニュー項目
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents FileCloseMenuItem As ToolStripMenuItem

#End Region

#Region "区切り線"
    ''' <summary>
    ''' ファイル（F）メニューの区切り線
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents FileSeparator1 As ToolStripSeparator

#End Region

#Region "保存"
    ''' <summary>
    ''' プロジェクト-保存メニュー項目
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents FileSaveMenuItem As ToolStripMenuItem

#End Region

#Region "名前を付けて保存"
    ''' <summary>
    ''' プロジェクト-名前を付けて保存メニュー項目
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents FileSaveAsMenuItem As ToolStripMenuItem

#End Region

#Region "区切り線"
    ''' <summary>
    ''' ファイル（F）メニューの区切り線
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents FileSeparator2 As ToolStripSeparator


#End Region

#Region "印刷"
    ''' <summary>
    ''' プロジェクト-印刷メニュー項目
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents FilePrintMenuItem As ToolStripMenuItem

#End Region

#Region "ファイルアクセス履歴開始区切り線"
    ''' <summary>
    ''' ファイルアクセス履歴開始区切り線
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents FileAccessHistryStartSeparator As ToolStripSeparator
#End Region

#Region "ファイルアクセス履歴"
    ' ファイルアクセス履歴（1～9）メニュー項目には直接メニュー項目を設定せず、DropDownItems.Addで追加する
#End Region

#Region "ファイルアクセス履歴終了区切り線"
    ''' <summary>
    ''' ファイルアクセス履歴終了区切り線
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents FileAccessHistryEndSeparator As ToolStripSeparator
#End Region

#Region "終了"
    ''' <summary>
    ''' プロジェクト-アプリケーション終了メニュー項目
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents FileExitMenuItem As ToolStripMenuItem

#End Region

#End Region

#Region "編集(Edit)"

#Region "編集"
    ''' <summary>
    '''編集（E）
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents EditMenuItem As ToolStripMenuItem
#End Region

#Region "切り取り"
    ''' <summary>
    ''' 切り取り
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents EditCutMenuItem As ToolStripMenuItem
#End Region

#Region "コピー"
    ''' <summary>
    ''' コピー
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents EditCopyMenuItem As ToolStripMenuItem
#End Region

#Region "貼り付け"
    ''' <summary>
    ''' 貼り付け
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents EditPasteMenuItem As ToolStripMenuItem
#End Region

#Region "区切り線2"
    ''' <summary>
    '''貼り付け以降（D)メニューの区切り線
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents EditSeparator2 As ToolStripSeparator
#End Region

#Region "区切り線3"
    ''' <summary>
    '''条件設定（S)メニューの区切り線
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents EditSeparator3 As ToolStripSeparator
#End Region

#Region "削除"
    ''' <summary>
    ''' 削除
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents EditDeleteMenuItem As ToolStripMenuItem
#End Region

    Private WithEvents EditAllSelectMenuItem As ToolStripMenuItem

#End Region

#Region "ツール(Tool)"

#Region "ツール"
    ''' <summary>
    ''' ツール（T） 
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents ToolMenuItem As ToolStripMenuItem

#End Region

#Region "オプション"
    ''' <summary>
    ''' オプション
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents ToolOptionMenuItem As ToolStripMenuItem

#End Region

#End Region

#Region "ヘルプ(Help)"

#Region "ヘルプ"
    ''' <summary>
    ''' ヘルプ（H）
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents HelpMenuItem As ToolStripMenuItem

#End Region

#Region "遵法サポート(Help)"
    Private WithEvents helpHelpMenuItem As ToolStripMenuItem
    Private WithEvents helpSeparator1 As ToolStripSeparator
    Private WithEvents helpOpinionHomePageMenuItem As ToolStripMenuItem
    Private WithEvents helpLicenseSeparator As ToolStripSeparator

#End Region

#Region "バージョン情報"
    ''' <summary>
    ''' ヘルプ-バージョン情報
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents HelpAboutMenuItem As ToolStripMenuItem

#End Region

#End Region
#End Region


#Region "ツールバーボタン対応"

#Region "MainToolStrip"
    ''' <summary>
    ''' メインストリップ
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents MainToolStrip As ToolStrip

#End Region

#Region "全てのメニューより上の段のストリップ"

#Region "新規継承"
    ''' <summary>
    ''' 新規プロジェクト
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents FileNewToolButton As ToolStripButton
#End Region

#Region "開く"
    ''' <summary>
    ''' 開く
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents FileOpenToolButton As ToolStripButton
#End Region

#Region "保存"
    ''' <summary>
    ''' 保存
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents FileSaveToolButton As ToolStripButton
#End Region

#Region "区切線1"
    Private WithEvents ToolbarSeparator1 As ToolStripSeparator
#End Region

#Region "印刷"
    ''' <summary>
    ''' 印刷
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents FilePrintToolButton As ToolStripButton

#End Region

#Region "区切線2"
    Private WithEvents ToolbarSeparator2 As ToolStripSeparator
#End Region

#Region "切り取り"
    ''' <summary>
    ''' 切り取り
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents EditCutToolButton As ToolStripButton
#End Region

#Region "コピー"
    ''' <summary>
    ''' コピー
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents EditCopyToolButton As ToolStripButton
#End Region

#Region "貼り付け"
    ''' <summary>
    ''' 貼り付け
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents EditPasteToolButton As ToolStripButton
#End Region

#Region "区切線3"
    Private WithEvents ToolbarSeparator3 As ToolStripSeparator
#End Region

#Region "削除"
    ''' <summary>
    ''' 削除
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents EditDeleteToolButton As ToolStripButton
#End Region

#End Region

#End Region

#Region "イメージリスト"

#Region "機器ボタン用イメージリスト"
    Private WithEvents equipmentImageList As System.Windows.Forms.ImageList
#End Region

#Region "汎用ボタン用イメージリスト"
    Friend WithEvents general16x16ImageList As ImageList

#End Region

#End Region

#Region "その他の未分類項目"
    Friend WithEvents ViewErrorListMenuItem As ToolStripMenuItem
    Friend WithEvents ViewInfoMenuItem As ToolStripMenuItem
    Friend WithEvents MainStatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents MessageStatusLabel As ToolStripStatusLabel
    Friend WithEvents ClientAreaPanel As System.Windows.Forms.Panel
    Friend WithEvents MainSplitContainer As SplitContainer
    Friend WithEvents ToolgraphSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents EquipmentTreeView As System.Windows.Forms.TreeView
    Friend WithEvents ViewMenuItem As System.Windows.Forms.ToolStripMenuItem

#End Region
#End Region
End Class
