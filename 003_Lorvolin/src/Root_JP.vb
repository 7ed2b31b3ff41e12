''' <summary>
''' Specialises Root for the domestic Japanese edition. The constructor fixes the application mode,
''' and four overridden properties switch features on or off for this edition. The help section
''' keeps a private, numbered list of topics, and its conversion maps each HelpPageKeys member to
''' the HelpTopicIDs member with the same name.
''' </summary>
Public Class Root_JP
    Inherits Root

    Public Sub New(ByVal args As String())
        ' The mode is always 国内 for this edition. The text export writes its per-system totals
        ' block above the tube list only in 国内 mode, so changing the mode here changes the
        ' exported table.
        MyBase.New(args, Root.ApplicationModeKeys.国内)
    End Sub

    ''' <summary>
    ''' Returns False, so this edition reports no HR box support; RenewalSupported,
    ''' PowerWiringSupported and GHPSupport below all return True.
    ''' </summary>
    Public Overrides ReadOnly Property HRBoxSupported As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property RenewalSupported As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property PowerWiringSupported As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property GHPSupport As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides Sub SetHelpTopic(ctrl As System.Windows.Forms.Control, pageKey As HelpPageKeys)

    End Sub

    ''' <summary>
    ''' Help topic numbers for this edition. none is 0, and 取扱説明 is fixed at 475; every later member
    ''' takes the previous value plus one, so 起動方法 is 476 and the last member, バージョン情報, is 577.
    ''' Inserting, removing or reordering a member renumbers every member after it.
    ''' </summary>
    Private Enum HelpTopicIDs
        ''' <summary>
        ''' Returned by the conversion for any HelpPageKeys value that its Select Case does not
        ''' list.
        ''' </summary>
        none                                           ' 無し

        取扱説明 = 475
        起動方法
        物件ファイル
        物件ファイル_新規ファイル
        物件ファイル_既存ファイル
        画面構成
        画面構成_タイトルバー
        画面構成_メニューバー
        画面構成_ツールバー
        画面構成_ツールボックス
        画面構成_作図グリッド
        画面構成_各種情報
        画面構成_エラーリスト
        画面構成_ステータスバー
        メニュー
        メニュー_ファイル
        メニュー_編集
        メニュー_表示
        メニュー_ツール
        メニュー_ヘルプ
        ツールバー
        ツールボックス
        作図グリッド
        作図グリッドについて_冷媒配管系統図
        作図グリッドについて_操作配管系統図
        作図グリッドについて_電源配線系統図
        拡大縮小スクロールについて
        拡大縮小スクロールについて_各種情報
        拡大縮小スクロールについて_エラーリスト
        系統図の設定
        系統図の設定_系統の設定
        系統図の設定_系統の表示について
        系統図の設定_系統のプロパティ
        系統図の設定_系統の編集
        室外機の設定
        室外機の設定_室外機のプロパティ
        室外機の設定_室外機のコピー
        室外機の設定_室外機の移動
        室外機の設定_室外機の再設置
        室外機の設定_室外機の一括編集
        氷蓄熱ユニットの設定
        室内機の設定
        室内機の設定_室内機設定
        室内機の設定_室内機のコピー
        室内機の設定_室内機の移動
        室内機の設定_室内機の一括編集
        系統図の作成
        冷媒配管系統図
        冷媒配管系統図_自動配管
        冷媒配管系統図_配管経路の作成
        冷媒配管系統図_配管の一括削除
        継手類の設定
        継手類の設定_ヘッダー配管の設定
        継手類の設定_電磁弁の設定
        継手類の設定_ボールバルブの設定
        継手類の設定_ガス管弁キットの設定
        冷媒配管系統図_高低差入力
        冷媒配管系統図_配管長入力
        冷媒配管系統図_各種情報
        各種情報_冷媒配管長据付高低差
        各種情報_配管サイズ
        各種情報_継手類
        各種情報_配管のサイズアップ
        操作配線系統図
        操作配線系統図_自動配線
        操作配線系統図_操作配線の作成
        操作配線系統図_操作配線の一括削除
        操作配線系統図_コントローラ類の設定
        操作配線系統図_コントローラ類のアドレス設定
        操作配線系統図_グループ制御の設定
        電源配線系統図
        電源配線系統図_自動配線
        電源配線系統図_電源配線の作成
        電源配線系統図_電源配線の一括削除
        一覧編集
        一覧編集_系統
        一覧編集_室外機
        一覧編集_室内機
        実能力計算結果確認
        実能力計算結果確認_系統
        実能力計算結果確認_系統内容
        リンク
        リンク_リンクの設定
        リンク_リンク系統一覧
        コメント
        コメント_プロパティ
        コメント_コメントの移動
        コメント_コメントの削除
        インポートとエクスポート
        エクスポート
        エクスポート_テキスト
        エクスポート_DXF
        インポート
        環境設定
        環境設定_環境設定
        環境設定_環境設定の全般
        環境設定_環境設定のその他
        印刷
        印刷_印刷
        印刷_系統図印刷項目の編集
        印刷_印刷プレビュー
        その他の画面
        バージョン情報
    End Enum

    ''' <summary>
    ''' Matches each HelpPageKeys member to the HelpTopicIDs member of the same name, with one case
    ''' per name. The number returned therefore comes from the declaration order in HelpTopicIDs,
    ''' not from the values of HelpPageKeys. A new page key needs both a new enum member and a new
    ''' case here, or it falls through to none.
    ''' </summary>
    Private Function ConvertHelpPageKeyToHelpTopicID(ByVal pageKey As HelpPageKeys) As HelpTopicIDs
        ' Kept as the result when no case below matches.
        Dim helpTopicID As HelpTopicIDs = HelpTopicIDs.none
        Select Case pageKey
            Case HelpPageKeys.取扱説明
                helpTopicID = HelpTopicIDs.取扱説明
            ' Worked example: 起動方法 returns 476, the second numbered topic, and the two 物件ファイル
            ' sub-pages that follow return 478 and 479.
            Case HelpPageKeys.起動方法
                helpTopicID = HelpTopicIDs.起動方法
            Case HelpPageKeys.物件ファイル
                helpTopicID = HelpTopicIDs.物件ファイル
            Case HelpPageKeys.物件ファイル_新規ファイル
                helpTopicID = HelpTopicIDs.物件ファイル_新規ファイル
            Case HelpPageKeys.物件ファイル_既存ファイル
                helpTopicID = HelpTopicIDs.物件ファイル_既存ファイル
            ' 画面構成 is 480, and its seven sub-pages map to 481 through 487 in declaration order.
            Case HelpPageKeys.画面構成
                helpTopicID = HelpTopicIDs.画面構成
            Case HelpPageKeys.画面構成_タイトルバー
                helpTopicID = HelpTopicIDs.画面構成_タイトルバー
            Case HelpPageKeys.画面構成_メニューバー
                helpTopicID = HelpTopicIDs.画面構成_メニューバー
            Case HelpPageKeys.画面構成_ツールバー
                helpTopicID = HelpTopicIDs.画面構成_ツールバー
            Case HelpPageKeys.画面構成_ツールボックス
                helpTopicID = HelpTopicIDs.画面構成_ツールボックス
            Case HelpPageKeys.画面構成_作図グリッド
                helpTopicID = HelpTopicIDs.画面構成_作図グリッド
            Case HelpPageKeys.画面構成_各種情報
                helpTopicID = HelpTopicIDs.画面構成_各種情報
            Case HelpPageKeys.画面構成_エラーリスト
                helpTopicID = HelpTopicIDs.画面構成_エラーリスト
            Case HelpPageKeys.画面構成_ステータスバー
                helpTopicID = HelpTopicIDs.画面構成_ステータスバー
            ' メニュー is 489; its five sub-pages run from 490 for ファイル to 494 for ヘルプ.
            Case HelpPageKeys.メニュー
                helpTopicID = HelpTopicIDs.メニュー
            Case HelpPageKeys.メニュー_ファイル
                helpTopicID = HelpTopicIDs.メニュー_ファイル
            Case HelpPageKeys.メニュー_編集
                helpTopicID = HelpTopicIDs.メニュー_編集
            Case HelpPageKeys.メニュー_表示
                helpTopicID = HelpTopicIDs.メニュー_表示
            Case HelpPageKeys.メニュー_ツール
                helpTopicID = HelpTopicIDs.メニュー_ツール
            Case HelpPageKeys.メニュー_ヘルプ
                helpTopicID = HelpTopicIDs.メニュー_ヘルプ
            Case HelpPageKeys.ツールバー
                helpTopicID = HelpTopicIDs.ツールバー
            Case HelpPageKeys.ツールボックス
                helpTopicID = HelpTopicIDs.ツールボックス
            ' 作図グリッド is 497, and the three 作図グリッドについて pages are 498, 499 and 500. Names are
            ' matched by exact spelling, so 操作配管 must be spelled the same way in both enums.
            Case HelpPageKeys.作図グリッド
                helpTopicID = HelpTopicIDs.作図グリッド
            Case HelpPageKeys.作図グリッドについて_冷媒配管系統図
                helpTopicID = HelpTopicIDs.作図グリッドについて_冷媒配管系統図
            Case HelpPageKeys.作図グリッドについて_操作配管系統図
                helpTopicID = HelpTopicIDs.作図グリッドについて_操作配管系統図
            Case HelpPageKeys.作図グリッドについて_電源配線系統図
                helpTopicID = HelpTopicIDs.作図グリッドについて_電源配線系統図
            ' 拡大縮小スクロールについて is 501, and its two sub-pages are 502 and 503.
            Case HelpPageKeys.拡大縮小スクロールについて
                helpTopicID = HelpTopicIDs.拡大縮小スクロールについて
            Case HelpPageKeys.拡大縮小スクロールについて_各種情報
                helpTopicID = HelpTopicIDs.拡大縮小スクロールについて_各種情報
            Case HelpPageKeys.拡大縮小スクロールについて_エラーリスト
                helpTopicID = HelpTopicIDs.拡大縮小スクロールについて_エラーリスト
            ' 系統図の設定 is 504, and its four sub-pages run from 505 to 508.
            Case HelpPageKeys.系統図の設定
                helpTopicID = HelpTopicIDs.系統図の設定
            Case HelpPageKeys.系統図の設定_系統の設定
                helpTopicID = HelpTopicIDs.系統図の設定_系統の設定
            Case HelpPageKeys.系統図の設定_系統の表示について
                helpTopicID = HelpTopicIDs.系統図の設定_系統の表示について
            Case HelpPageKeys.系統図の設定_系統のプロパティ
                helpTopicID = HelpTopicIDs.系統図の設定_系統のプロパティ
            Case HelpPageKeys.系統図の設定_系統の編集
                helpTopicID = HelpTopicIDs.系統図の設定_系統の編集
            ' 室外機の設定 is 509, and its five sub-pages run from 510 to 514.
            Case HelpPageKeys.室外機の設定
                helpTopicID = HelpTopicIDs.室外機の設定
            Case HelpPageKeys.室外機の設定_室外機のプロパティ
                helpTopicID = HelpTopicIDs.室外機の設定_室外機のプロパティ
            Case HelpPageKeys.室外機の設定_室外機のコピー
                helpTopicID = HelpTopicIDs.室外機の設定_室外機のコピー
            Case HelpPageKeys.室外機の設定_室外機の移動
                helpTopicID = HelpTopicIDs.室外機の設定_室外機の移動
            Case HelpPageKeys.室外機の設定_室外機の再設置
                helpTopicID = HelpTopicIDs.室外機の設定_室外機の再設置
            Case HelpPageKeys.室外機の設定_室外機の一括編集
                helpTopicID = HelpTopicIDs.室外機の設定_室外機の一括編集
            ' 氷蓄熱ユニットの設定 has no sub-pages and sits at 515, between the outdoor unit group and the
            ' indoor unit group.
            Case HelpPageKeys.氷蓄熱ユニットの設定
                helpTopicID = HelpTopicIDs.氷蓄熱ユニットの設定
            ' 室内機の設定 is 516, and its four sub-pages run from 517 to 520.
            Case HelpPageKeys.室内機の設定
                helpTopicID = HelpTopicIDs.室内機の設定
            Case HelpPageKeys.室内機の設定_室内機設定
                helpTopicID = HelpTopicIDs.室内機の設定_室内機設定
            Case HelpPageKeys.室内機の設定_室内機のコピー
                helpTopicID = HelpTopicIDs.室内機の設定_室内機のコピー
            Case HelpPageKeys.室内機の設定_室内機の移動
                helpTopicID = HelpTopicIDs.室内機の設定_室内機の移動
            Case HelpPageKeys.室内機の設定_室内機の一括編集
                helpTopicID = HelpTopicIDs.室内機の設定_室内機の一括編集
            ' 系統図の作成 is 521; 冷媒配管系統図 follows at 522, and its first three sub-pages run from 523 to
            ' 525.
            Case HelpPageKeys.系統図の作成
                helpTopicID = HelpTopicIDs.系統図の作成
            Case HelpPageKeys.冷媒配管系統図
                helpTopicID = HelpTopicIDs.冷媒配管系統図
            Case HelpPageKeys.冷媒配管系統図_自動配管
                helpTopicID = HelpTopicIDs.冷媒配管系統図_自動配管
            Case HelpPageKeys.冷媒配管系統図_配管経路の作成
                helpTopicID = HelpTopicIDs.冷媒配管系統図_配管経路の作成
            Case HelpPageKeys.冷媒配管系統図_配管の一括削除
                helpTopicID = HelpTopicIDs.冷媒配管系統図_配管の一括削除
            ' 継手類の設定 is 526, and its four fitting pages run from 527 to 530.
            Case HelpPageKeys.継手類の設定
                helpTopicID = HelpTopicIDs.継手類の設定
            Case HelpPageKeys.継手類の設定_ヘッダー配管の設定
                helpTopicID = HelpTopicIDs.継手類の設定_ヘッダー配管の設定
            Case HelpPageKeys.継手類の設定_電磁弁の設定
                helpTopicID = HelpTopicIDs.継手類の設定_電磁弁の設定
            Case HelpPageKeys.継手類の設定_ボールバルブの設定
                helpTopicID = HelpTopicIDs.継手類の設定_ボールバルブの設定
            Case HelpPageKeys.継手類の設定_ガス管弁キットの設定
                helpTopicID = HelpTopicIDs.継手類の設定_ガス管弁キットの設定
            ' The height-difference, pipe-length and information pages of 冷媒配管系統図 come after the
            ' fittings group, at 531 to 533, not right after 522.
            Case HelpPageKeys.冷媒配管系統図_高低差入力
                helpTopicID = HelpTopicIDs.冷媒配管系統図_高低差入力
            Case HelpPageKeys.冷媒配管系統図_配管長入力
                helpTopicID = HelpTopicIDs.冷媒配管系統図_配管長入力
            Case HelpPageKeys.冷媒配管系統図_各種情報
                helpTopicID = HelpTopicIDs.冷媒配管系統図_各種情報
            ' The four 各種情報 pages run from 534 to 537.
            Case HelpPageKeys.各種情報_冷媒配管長据付高低差
                helpTopicID = HelpTopicIDs.各種情報_冷媒配管長据付高低差
            Case HelpPageKeys.各種情報_配管サイズ
                helpTopicID = HelpTopicIDs.各種情報_配管サイズ
            Case HelpPageKeys.各種情報_継手類
                helpTopicID = HelpTopicIDs.各種情報_継手類
            Case HelpPageKeys.各種情報_配管のサイズアップ
                helpTopicID = HelpTopicIDs.各種情報_配管のサイズアップ
            ' 操作配線系統図 is 538, and its six sub-pages run from 539 to 544.
            Case HelpPageKeys.操作配線系統図
                helpTopicID = HelpTopicIDs.操作配線系統図
            Case HelpPageKeys.操作配線系統図_自動配線
                helpTopicID = HelpTopicIDs.操作配線系統図_自動配線
            Case HelpPageKeys.操作配線系統図_操作配線の作成
                helpTopicID = HelpTopicIDs.操作配線系統図_操作配線の作成
            Case HelpPageKeys.操作配線系統図_操作配線の一括削除
                helpTopicID = HelpTopicIDs.操作配線系統図_操作配線の一括削除
            Case HelpPageKeys.操作配線系統図_コントローラ類の設定
                helpTopicID = HelpTopicIDs.操作配線系統図_コントローラ類の設定
            Case HelpPageKeys.操作配線系統図_コントローラ類のアドレス設定
                helpTopicID = HelpTopicIDs.操作配線系統図_コントローラ類のアドレス設定
            Case HelpPageKeys.操作配線系統図_グループ制御の設定
                helpTopicID = HelpTopicIDs.操作配線系統図_グループ制御の設定
            ' 電源配線系統図 is 545, and its three sub-pages run from 546 to 548.
            Case HelpPageKeys.電源配線系統図
                helpTopicID = HelpTopicIDs.電源配線系統図
            Case HelpPageKeys.電源配線系統図_自動配線
                helpTopicID = HelpTopicIDs.電源配線系統図_自動配線
            Case HelpPageKeys.電源配線系統図_電源配線の作成
                helpTopicID = HelpTopicIDs.電源配線系統図_電源配線の作成
            Case HelpPageKeys.電源配線系統図_電源配線の一括削除
                helpTopicID = HelpTopicIDs.電源配線系統図_電源配線の一括削除
            ' 一覧編集 is 549, and its three sub-pages run from 550 to 552.
            Case HelpPageKeys.一覧編集
                helpTopicID = HelpTopicIDs.一覧編集
            Case HelpPageKeys.一覧編集_系統
                helpTopicID = HelpTopicIDs.一覧編集_系統
            Case HelpPageKeys.一覧編集_室外機
                helpTopicID = HelpTopicIDs.一覧編集_室外機
            Case HelpPageKeys.一覧編集_室内機
                helpTopicID = HelpTopicIDs.一覧編集_室内機
            ' 実能力計算結果確認 is 553, followed by 554 and 555.
            Case HelpPageKeys.実能力計算結果確認
                helpTopicID = HelpTopicIDs.実能力計算結果確認
            Case HelpPageKeys.実能力計算結果確認_系統
                helpTopicID = HelpTopicIDs.実能力計算結果確認_系統
            Case HelpPageKeys.実能力計算結果確認_系統内容
                helpTopicID = HelpTopicIDs.実能力計算結果確認_系統内容
            ' リンク is 556, and its two sub-pages are 557 and 558.
            Case HelpPageKeys.リンク
                helpTopicID = HelpTopicIDs.リンク
            Case HelpPageKeys.リンク_リンクの設定
                helpTopicID = HelpTopicIDs.リンク_リンクの設定
            Case HelpPageKeys.リンク_リンク系統一覧
                helpTopicID = HelpTopicIDs.リンク_リンク系統一覧
            ' コメント is 559, and its three sub-pages run from 560 to 562.
            Case HelpPageKeys.コメント
                helpTopicID = HelpTopicIDs.コメント
            Case HelpPageKeys.コメント_プロパティ
                helpTopicID = HelpTopicIDs.コメント_プロパティ
            Case HelpPageKeys.コメント_コメントの移動
                helpTopicID = HelpTopicIDs.コメント_コメントの移動
            Case HelpPageKeys.コメント_コメントの削除
                helpTopicID = HelpTopicIDs.コメント_コメントの削除
            ' The import/export group runs from 563 to 567: the parent page, then エクスポート, テキスト and
            ' DXF, then インポート.
            Case HelpPageKeys.インポートとエクスポート
                helpTopicID = HelpTopicIDs.インポートとエクスポート
            Case HelpPageKeys.エクスポート
                helpTopicID = HelpTopicIDs.エクスポート
            Case HelpPageKeys.エクスポート_テキスト
                helpTopicID = HelpTopicIDs.エクスポート_テキスト
            Case HelpPageKeys.エクスポート_DXF
                helpTopicID = HelpTopicIDs.エクスポート_DXF
            Case HelpPageKeys.インポート
                helpTopicID = HelpTopicIDs.インポート
            ' 環境設定 is 568, and its three sub-pages run from 569 to 571.
            Case HelpPageKeys.環境設定
                helpTopicID = HelpTopicIDs.環境設定
            Case HelpPageKeys.環境設定_環境設定
                helpTopicID = HelpTopicIDs.環境設定_環境設定
            Case HelpPageKeys.環境設定_環境設定の全般
                helpTopicID = HelpTopicIDs.環境設定_環境設定の全般
            Case HelpPageKeys.環境設定_環境設定のその他
                helpTopicID = HelpTopicIDs.環境設定_環境設定のその他
            ' 印刷 is 572, and its three sub-pages run from 573 to 575.
            Case HelpPageKeys.印刷
                helpTopicID = HelpTopicIDs.印刷
            Case HelpPageKeys.印刷_印刷
                helpTopicID = HelpTopicIDs.印刷_印刷
            Case HelpPageKeys.印刷_系統図印刷項目の編集
                helpTopicID = HelpTopicIDs.印刷_系統図印刷項目の編集
            Case HelpPageKeys.印刷_印刷プレビュー
                helpTopicID = HelpTopicIDs.印刷_印刷プレビュー
            ' その他の画面 is 576, and バージョン情報 is 577, the highest topic number.
            Case HelpPageKeys.その他の画面
                helpTopicID = HelpTopicIDs.その他の画面
            Case HelpPageKeys.バージョン情報
                helpTopicID = HelpTopicIDs.バージョン情報
        End Select

        ' Holds none, numeric value 0, when no case matched.
        Return helpTopicID
    End Function

End Class
