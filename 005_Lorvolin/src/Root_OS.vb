' Root_OS adapts the shared Root base to the edition started by Program_OS. Its constructor
' forwards the command-line arguments with the mode key ApplicationModeKeys.海外版. Four read-only
' overrides return fixed Booleans that switch features on or off for this edition. A private enum
' gives each help page a fixed numeric topic ID, and a private function turns a HelpPageKeys value
' into that ID by name-for-name matching. Nothing in the class keeps state of its own, so every
' result depends only on its input.
Imports Belnedex

''' <summary>
''' Program_OS creates Root_OS once and then calls Run on it; every override here returns the same
''' value for the whole session.
''' </summary>
Public Class Root_OS
    Inherits Root

    '/*******************************************************************************

    Public Sub New(args() As String)
        ' The base constructor receives both the arguments and the mode key, so the edition is
        ' fixed when the object is built.
        MyBase.New(args, ApplicationModeKeys.海外版)
    End Sub

    '/*******************************************************************************
    '/* アプリケーション機能設定
    '/*******************************************************************************
    Public Overrides ReadOnly Property HRBoxSupported As Boolean
        Get
            ' A constant True, so every check of HRBoxSupported on this instance sees the feature
            ' switched on.
            Return True
        End Get
    End Property
    ''' <summary>
    ''' RenewalSupported and PowerWiringSupported both return a constant False here, so code that
    ''' checks them treats these features as off for this edition.
    ''' </summary>
    Public Overrides ReadOnly Property RenewalSupported As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property PowerWiringSupported As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' A constant True, like HRBoxSupported, so GHP support is reported as on.
    ''' </summary>
    Public Overrides ReadOnly Property GHPSupport As Boolean
        Get
            Return True
        End Get
    End Property
    '/*******************************************************************************

    Public Overrides Sub SetHelpTopic(ctrl As Control, pageKey As HelpPageKeys)

    End Sub

    ''' <summary>
    ''' Every member has an explicit value, so moving members within the enum does not change any
    ''' ID; the numbered members run from 176 to 247 with no gaps. Changing a value here changes the
    ''' number ConvertHelpPageKeyToHelpTopicID returns for that page.
    ''' </summary>
    Private Enum HelpTopicIDs
        ''' <summary>
        ''' none (0) is the fallback the converter returns for any HelpPageKeys value that has no
        ''' case.
        ''' </summary>
        none = 0
        取扱説明 = 176
        起動方法 = 177
        物件ファイル = 178
        物件ファイル_新規ファイル = 179
        物件ファイル_既存ファイル = 180
        画面構成 = 181
        画面構成_メニューバー = 182
        画面構成_ツールバー = 183
        画面構成_ツールボックス = 184
        画面構成_作図グリッド = 185
        画面構成_各種情報 = 186
        画面構成_エラーリスト = 187
        系統図の設定 = 188
        系統図の設定_系統の設定 = 189
        系統図の設定_系統の表示について = 190
        系統図の設定_系統のプロパティ = 191
        系統図の設定_系統の編集 = 192
        室外機の設定 = 193
        室外機の設定_室外機のプロパティ = 194
        室外機の設定_室外機のコピー = 195
        室外機の設定_室外機の移動 = 196
        室外機の設定_室外機の再設置 = 197
        室外機の設定_室外機の一括編集 = 198
        室内機の設定 = 199
        室内機の設定_室内機設定 = 200
        室内機の設定_室内機のコピー = 201
        室内機の設定_室内機の移動 = 202
        室内機の設定_室内機の一括編集 = 203
        系統図の作成 = 204
        冷媒配管系統図 = 205
        冷媒配管系統図_自動配管 = 206
        冷媒配管系統図_配管経路の作成 = 207
        冷媒配管系統図_配管の一括削除 = 208
        継手類の設定 = 209
        冷媒配管系統図_高低差入力 = 210
        冷媒配管系統図_配管長入力 = 211
        冷媒配管系統図_各種情報 = 212
        各種情報_配管のサイズアップ = 213
        操作配線系統図 = 214
        操作配線系統図_自動配線 = 215
        操作配線系統図_操作配線の作成 = 216
        操作配線系統図_操作配線の一括削除 = 217
        操作配線系統図_コントローラ類の設定 = 218
        操作配線系統図_コントローラ類のアドレス設定 = 219
        操作配線系統図_グループ制御の設定 = 220
        一覧編集 = 221
        一覧編集_系統 = 222
        一覧編集_室外機 = 223
        一覧編集_室内機 = 224
        実能力計算結果確認 = 225
        リンク = 226
        リンク_リンクの設定 = 227
        リンク_リンク系統一覧 = 228
        コメント = 229
        コメント_コメントの移動 = 230
        コメント_コメントの削除 = 231
        インポートとエクスポート = 232
        エクスポート = 233
        エクスポート_テキスト = 234
        エクスポート_DXF = 235
        インポート = 236
        環境設定 = 237
        環境設定_環境設定 = 238
        環境設定_環境設定の全般 = 239
        環境設定_環境設定のその他 = 240
        印刷 = 241
        印刷_印刷 = 242
        印刷_系統図印刷項目の編集 = 243
        印刷_印刷プレビュー = 244
        その他の画面 = 245
        バージョン情報 = 246
        コメント_プロパティ = 247
    End Enum

    ''' <summary>
    ''' Each HelpPageKeys member is matched to the HelpTopicIDs member with the same name. Because
    ''' both enums are matched by name and not by number, the two enums can list members in
    ''' different orders. A new help page needs both a HelpTopicIDs member and a Case here; without
    ''' the Case it silently maps to none.
    ''' </summary>
    Private Function ConvertHelpPageKeyToHelpTopicID(pageKey As HelpPageKeys) As HelpTopicIDs
        ' Starting at none makes 0 the result for any key with no case, so the function never
        ' throws for an unknown key.
        Dim topicID As HelpTopicIDs = HelpTopicIDs.none
        ' Select Case in VB does not fall through, so each Exit Select only leaves the block early
        ' and removing one would not change any result.
        Select Case pageKey
            Case HelpPageKeys.取扱説明
                topicID = HelpTopicIDs.取扱説明
                Exit Select
            Case HelpPageKeys.起動方法
                topicID = HelpTopicIDs.起動方法
                Exit Select
            Case HelpPageKeys.物件ファイル
                topicID = HelpTopicIDs.物件ファイル
                Exit Select
            Case HelpPageKeys.物件ファイル_新規ファイル
                topicID = HelpTopicIDs.物件ファイル_新規ファイル
                Exit Select
            Case HelpPageKeys.物件ファイル_既存ファイル
                topicID = HelpTopicIDs.物件ファイル_既存ファイル
                Exit Select
            Case HelpPageKeys.画面構成
                topicID = HelpTopicIDs.画面構成
                Exit Select
            Case HelpPageKeys.画面構成_メニューバー
                topicID = HelpTopicIDs.画面構成_メニューバー
                Exit Select
            Case HelpPageKeys.画面構成_ツールバー
                topicID = HelpTopicIDs.画面構成_ツールバー
                Exit Select
            Case HelpPageKeys.画面構成_ツールボックス
                topicID = HelpTopicIDs.画面構成_ツールボックス
                Exit Select

            ' The blank lines between cases do not affect matching; only the Case values do.
            Case HelpPageKeys.画面構成_作図グリッド
                topicID = HelpTopicIDs.画面構成_作図グリッド
                Exit Select
            Case HelpPageKeys.画面構成_各種情報
                topicID = HelpTopicIDs.画面構成_各種情報
                Exit Select

            Case HelpPageKeys.画面構成_エラーリスト
                topicID = HelpTopicIDs.画面構成_エラーリスト
                Exit Select

            Case HelpPageKeys.系統図の設定
                topicID = HelpTopicIDs.系統図の設定
                Exit Select
            Case HelpPageKeys.系統図の設定_系統の設定
                topicID = HelpTopicIDs.系統図の設定_系統の設定
                Exit Select
            Case HelpPageKeys.系統図の設定_系統の表示について
                topicID = HelpTopicIDs.系統図の設定_系統の表示について
                Exit Select
            Case HelpPageKeys.系統図の設定_系統のプロパティ
                topicID = HelpTopicIDs.系統図の設定_系統のプロパティ
                Exit Select
            Case HelpPageKeys.系統図の設定_系統の編集
                topicID = HelpTopicIDs.系統図の設定_系統の編集
                Exit Select
            Case HelpPageKeys.室外機の設定
                topicID = HelpTopicIDs.室外機の設定
                Exit Select
            Case HelpPageKeys.室外機の設定_室外機のプロパティ
                topicID = HelpTopicIDs.室外機の設定_室外機のプロパティ
                Exit Select
            Case HelpPageKeys.室外機の設定_室外機のコピー
                topicID = HelpTopicIDs.室外機の設定_室外機のコピー
                Exit Select
            Case HelpPageKeys.室外機の設定_室外機の移動
                topicID = HelpTopicIDs.室外機の設定_室外機の移動
                Exit Select
            Case HelpPageKeys.室外機の設定_室外機の再設置
                topicID = HelpTopicIDs.室外機の設定_室外機の再設置
                Exit Select
            Case HelpPageKeys.室外機の設定_室外機の一括編集
                topicID = HelpTopicIDs.室外機の設定_室外機の一括編集
                Exit Select
            Case HelpPageKeys.室内機の設定
                topicID = HelpTopicIDs.室内機の設定
                Exit Select
            Case HelpPageKeys.室内機の設定_室内機設定
                topicID = HelpTopicIDs.室内機の設定_室内機設定
                Exit Select
            Case HelpPageKeys.室内機の設定_室内機のコピー
                topicID = HelpTopicIDs.室内機の設定_室内機のコピー
                Exit Select
            Case HelpPageKeys.室内機の設定_室内機の移動
                topicID = HelpTopicIDs.室内機の設定_室内機の移動
                Exit Select
            Case HelpPageKeys.室内機の設定_室内機の一括編集
                topicID = HelpTopicIDs.室内機の設定_室内機の一括編集
                Exit Select
            Case HelpPageKeys.系統図の作成
                topicID = HelpTopicIDs.系統図の作成
                Exit Select
            Case HelpPageKeys.冷媒配管系統図
                topicID = HelpTopicIDs.冷媒配管系統図
                Exit Select
            Case HelpPageKeys.冷媒配管系統図_自動配管
                topicID = HelpTopicIDs.冷媒配管系統図_自動配管
                Exit Select
            Case HelpPageKeys.冷媒配管系統図_配管経路の作成
                topicID = HelpTopicIDs.冷媒配管系統図_配管経路の作成
                Exit Select
            Case HelpPageKeys.冷媒配管系統図_配管の一括削除
                topicID = HelpTopicIDs.冷媒配管系統図_配管の一括削除
                Exit Select
            Case HelpPageKeys.継手類の設定
                topicID = HelpTopicIDs.継手類の設定
                Exit Select
            Case HelpPageKeys.冷媒配管系統図_高低差入力
                topicID = HelpTopicIDs.冷媒配管系統図_高低差入力
                Exit Select
            Case HelpPageKeys.冷媒配管系統図_配管長入力
                topicID = HelpTopicIDs.冷媒配管系統図_配管長入力
                Exit Select
            Case HelpPageKeys.冷媒配管系統図_各種情報
                topicID = HelpTopicIDs.冷媒配管系統図_各種情報
                Exit Select
            ' This key and its ID use the 各種情報_ prefix, not the 冷媒配管系統図_ prefix, yet its value 213
            ' still falls inside the run of piping topics.
            Case HelpPageKeys.各種情報_配管のサイズアップ
                topicID = HelpTopicIDs.各種情報_配管のサイズアップ
                Exit Select
            Case HelpPageKeys.操作配線系統図
                topicID = HelpTopicIDs.操作配線系統図
                Exit Select
            Case HelpPageKeys.操作配線系統図_自動配線
                topicID = HelpTopicIDs.操作配線系統図_自動配線
                Exit Select
            Case HelpPageKeys.操作配線系統図_操作配線の作成
                topicID = HelpTopicIDs.操作配線系統図_操作配線の作成
                Exit Select
            Case HelpPageKeys.操作配線系統図_操作配線の一括削除
                topicID = HelpTopicIDs.操作配線系統図_操作配線の一括削除
                Exit Select
            Case HelpPageKeys.操作配線系統図_コントローラ類の設定
                topicID = HelpTopicIDs.操作配線系統図_コントローラ類の設定
                Exit Select
            Case HelpPageKeys.操作配線系統図_コントローラ類のアドレス設定
                topicID = HelpTopicIDs.操作配線系統図_コントローラ類のアドレス設定
                Exit Select
            Case HelpPageKeys.操作配線系統図_グループ制御の設定
                topicID = HelpTopicIDs.操作配線系統図_グループ制御の設定
                Exit Select
            Case HelpPageKeys.一覧編集
                topicID = HelpTopicIDs.一覧編集
                Exit Select
            Case HelpPageKeys.一覧編集_系統
                topicID = HelpTopicIDs.一覧編集_系統
                Exit Select
            Case HelpPageKeys.一覧編集_室外機
                topicID = HelpTopicIDs.一覧編集_室外機
                Exit Select
            Case HelpPageKeys.一覧編集_室内機
                topicID = HelpTopicIDs.一覧編集_室内機
                Exit Select
            Case HelpPageKeys.実能力計算結果確認
                topicID = HelpTopicIDs.実能力計算結果確認
                Exit Select
            Case HelpPageKeys.リンク
                topicID = HelpTopicIDs.リンク
                Exit Select
            Case HelpPageKeys.リンク_リンクの設定
                topicID = HelpTopicIDs.リンク_リンクの設定
                Exit Select
            Case HelpPageKeys.リンク_リンク系統一覧
                topicID = HelpTopicIDs.リンク_リンク系統一覧
                Exit Select
            Case HelpPageKeys.コメント
                topicID = HelpTopicIDs.コメント
                Exit Select
            ' The Case order differs from the enum order: コメント_プロパティ is checked right after コメント,
            ' but its ID is 247, the last value in the enum and not next to コメント's 229.
            Case HelpPageKeys.コメント_プロパティ
                topicID = HelpTopicIDs.コメント_プロパティ
                Exit Select
            Case HelpPageKeys.コメント_コメントの移動
                topicID = HelpTopicIDs.コメント_コメントの移動
                Exit Select
            Case HelpPageKeys.コメント_コメントの削除
                topicID = HelpTopicIDs.コメント_コメントの削除
                Exit Select
            Case HelpPageKeys.インポートとエクスポート
                topicID = HelpTopicIDs.インポートとエクスポート
                Exit Select
            Case HelpPageKeys.エクスポート
                topicID = HelpTopicIDs.エクスポート
                Exit Select
            Case HelpPageKeys.エクスポート_テキスト
                topicID = HelpTopicIDs.エクスポート_テキスト
                Exit Select
            Case HelpPageKeys.エクスポート_DXF
                topicID = HelpTopicIDs.エクスポート_DXF
                Exit Select
            Case HelpPageKeys.インポート
                topicID = HelpTopicIDs.インポート
                Exit Select
            Case HelpPageKeys.環境設定
                topicID = HelpTopicIDs.環境設定
                Exit Select
            Case HelpPageKeys.環境設定_環境設定
                topicID = HelpTopicIDs.環境設定_環境設定
                Exit Select
            Case HelpPageKeys.環境設定_環境設定の全般
                topicID = HelpTopicIDs.環境設定_環境設定の全般
                Exit Select
            Case HelpPageKeys.環境設定_環境設定のその他
                topicID = HelpTopicIDs.環境設定_環境設定のその他
                Exit Select
            Case HelpPageKeys.印刷
                topicID = HelpTopicIDs.印刷
                Exit Select
            Case HelpPageKeys.印刷_印刷
                topicID = HelpTopicIDs.印刷_印刷
                Exit Select
            Case HelpPageKeys.印刷_系統図印刷項目の編集
                topicID = HelpTopicIDs.印刷_系統図印刷項目の編集
                Exit Select
            Case HelpPageKeys.印刷_印刷プレビュー
                topicID = HelpTopicIDs.印刷_印刷プレビュー
                Exit Select
            Case HelpPageKeys.その他の画面
                topicID = HelpTopicIDs.その他の画面
                Exit Select
            ' バージョン情報 is the last case; it maps to 246, and no key maps to values outside 176 to
            ' 247 other than none.
            Case HelpPageKeys.バージョン情報
                topicID = HelpTopicIDs.バージョン情報
                Exit Select
        End Select

        ' The result is either a matched topic ID or none (0).
        Return topicID
    End Function

End Class
