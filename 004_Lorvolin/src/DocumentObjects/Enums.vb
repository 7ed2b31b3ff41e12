' Named constants for the document model: error kinds, size-up reasons, tubing-length check items,
' pipe calculation patterns, regions, and display and layout options, plus two value structures.
' Most enums give each member an explicit number. ErrorListTypeKeys instead numbers its members
' implicitly from 0 in declaration order, so any stored or compared value depends on that order.
' Several enums have no member equal to 0, so a variable of that type that has not been assigned
' matches no name.
Namespace DocumentObjects
    ''' <summary>
    ''' エラーのタイプ　ERROR_TEXT.KEY列 ERROR_TYPE_CLEAR.ERROR_TYPE
    ''' </summary>
    ''' <remarks>List Classで利用</remarks>
    Public Enum ErrorListTypeKeys
        室外機接続台数 = 0
        室内機接続台数
        氷蓄熱ユニット未設置
        室外機品番未確定
        室内外ユニット配置位置
        室外機単独設置不可
        ツイン接続専用室内機
        室外機組コンビネーション
        室外機設置不可
        ''' <summary>
        ''' Implicit numbering gives this member the value 9, counting 室外機接続台数 as 0.
        ''' </summary>
        GHP大空間室内機台数
        大容量室内機単独設置
        GHPハイパワー室外組合せ
        冷媒配管接続
        終端未設定
        冷媒配管重複
        スター配線
        ''' <summary>
        ''' Removing or reordering any member here shifts the value of every member after it.
        ''' </summary>
        BN1_3WAY_グループ制御エラー '下位互換用！！！　20190929追加
        BN1_3WAY_リモコンエラー '下位互換用！！！　20190929追加
        操作配線_終端エラー    '下位互換用！！！　20190929追加
        冷媒配管長_据付高低差
        室内外容量比
        メイン配管長
        最大配管長
        第一分岐から最長最短
        分岐から室内機
        第二分岐から室内機
        総和長
        限界濃度
        限界濃度_最下層階
        室外室内高低差
        室内間高低差
        室外蓄熱高低差
        蓄熱配管長
        蓄熱配管長差
        室外蓄熱最大高低差
        蓄熱間最大高低差
        B形最大配管長
        相当長90m超のエラー
        相当長90m超
        主管50m超
        室外接続配管_最長最短
        電磁弁_室内機_30m超
        室内機単独設置エラー
        現地手配レデューサ必要警告
        室内外機世代間チェック
        室内最低床面積      '20200206 再度表示で追加
        GHP_マルチフロア混在設置_224_280複数 'GHP追加20201020
        GHP_マルチフロア混在設置_容量比100超 'GHP追加20201020
        GHP_マルチフロア混在設置_容量比120超 'GHP追加20201020　標準仕様書では制約条件16 に該当
        GHP_ハイフレッシュ_容量比100超 'GHP追加20201020　標準仕様書では制約条件16 に該当
        GHP_直膨コイル_容量比130超 'GHP追加20201020　標準仕様書では制約条件16 に該当
        GHP_ハイフレッシュ_容量比全室内機40超 'GHP追加20201020　標準仕様書では制約条件16 に該当
        GHP_ハイフレッシュ_容量比最小室外機50未満 'GHP追加20201020　標準仕様書では制約条件16 に該当
        GHP_ハイフレッシュ_容量比室外機合計超 'GHP追加20201022　標準仕様書では制約条件16 に該当
        GHP_SYSTEM2_SYSTEM3_要ガス管弁キット 'GHP追加20201022　標準仕様書では制約条件30 に該当
        GHP_SYSTEM3_接続制限 'GHP追加 20201022　標準仕様書では制約条件19 に該当
        GHP_高低差70m_マルチ_室外機容量 'GHP追加20201022　標準仕様書では制約条件20 に該当
        GHP_高低差70m_ハイフレッシュ_容量制限 'GHP追加20201022　標準仕様書では制約条件20 に該当
        GHP_集合電磁弁接続室内機容量超過 'GHP追加20201022　標準仕様書では制約条件22 に該当
        GHP_リニューアル_室内配管_6_35_15超 'GHP追加20201022　標準仕様書では制約条件28 に該当
        GHP_リニューアル_最終分岐_室内間高低差_4m超 'GHP追加20201022　標準仕様書では制約条件27 に該当
        GHP_リニューアル_6_35配管接続室内機合計容量_8kw超 'GHP追加20201022　標準仕様書では制約条件26 に該当
        GHP_現地手配オイル追加必要警告
        'S5追加-------20212211-------
        S5室内外組合せアドレス
        S6グループ制御用アドレス
        SCMCS6
        SW2集中制御用アドレス
        ICインテリジェントコントローラ
        電源開閉器
        室内合計電流オーバー
        リニューアル判定_配管サイズエラー
        '外気エラー-------20230125-------
        外気条件_夏季DBエラー
        外気条件_冬季DBエラー
        外気条件_夏季WBエラー
        外気条件_冬季WBエラー
        '-------------------------------------------------
        'ver.1.0.1.9
        リニューアル判定_分岐後の主配管径エラー
        GHP_3way_電磁弁配下の分岐
        'ver.1.0.1.10
        キャプチャ_分岐配管の高さ不一致
        キャプチャ_系統フロア未選択
        キャプチャ_垂直点に配管が接続
        キャプチャ_垂直点の接続先なし
        キャプチャ_立上り立下りが配管上に配置
        キャプチャ_垂直点の長さがマイナス
        キャプチャ_室外機複数フロア
        キャプチャ_氷蓄熱室外機フロア違い
        'ver.1.0.1.21
        PAC_UXE3_電磁弁接続室内機容量超過
        安全しゃ断弁キットエラー
        ' Checked by size-up, the error list and the schematic conversion; appended so that
        ' the values above stay as they are.
        _2分岐管_1分岐管
        ''' <summary>
        ''' The leading underscore is required because a Visual Basic identifier cannot begin with a
        ''' digit.
        ''' </summary>
        _2分岐管_2分岐管以上
        _2分岐管_設定器
        トリプル
        メイン枝別室内機容量オーバー
        単線結線未入力
        単線結線間違い
        分離設定漏れ
        限界流速
        動力配線
        各機器電源配線
    End Enum


    ''' <summary>
    ''' クラス　BranchChoices用パラメータ　計算用パラメータ設定時に利用（想定）
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure GHP_CalcParameterType
        ''' <summary>
        ''' Dim inside a Structure declares public fields, so a new instance starts with every
        ''' Double at 0 and UNTEN_MODE at its enum's value 0.
        ''' </summary>
        Dim OUT_CAP As Double           '室外機能力
        Dim OUT_CAP_TRUE As Double
        Dim IN_CAP As Double
        Dim IN_CAP_TRUE As Double
        Dim OUT_TEMP As Double
        Dim IN_TEMP As Double
        Dim PIPE_LEN_H As Double
        Dim PIPE_LEN_L As Double
        Dim UNTEN_MODE As CalcUntenModeEnum
        Dim CalcPatternKey As PpgGlobalModule.CalcPatternKeys
        Dim PipeCalcPatternID As Integer
        Dim GHPIndoorCoefPattern As Integer
    End Structure


    ''' <summary>
    ''' Neither member is 0, so an unassigned InOutKeys variable holds 0, which names neither
    ''' direction.
    ''' </summary>
    Public Enum InOutKeys
        上流 = 1
        下流 = 2
    End Enum

    ''' <summary>
    ''' None is -1 and 上階 is 0, so an unassigned variable reads as 上階, not None.
    ''' </summary>
    Public Enum RiserStateKeys
        None = -1
        上階 = 0
        下階 = 1
        中間階 = 2

    End Enum
    Public Enum UseBranchTypes
        NewBranch = 1
        OldBranch = 2
    End Enum
    Public Enum LinkDirectionKeys
        Left = 0
        Right = 1
    End Enum
    ''' <summary>
    ''' No member is 0, so None must be assigned explicitly; the default value names nothing.
    ''' </summary>
    Public Enum MultiControllerKeys
        None = -1
        MultiController = 1
        ONOFFController = 2
    End Enum
    ''' <summary>
    ''' None is 1 here, not 0, so a default-initialized UnitLocation is not None.
    ''' </summary>
    Public Enum UnitLocation
        None = 1
        Left = 2
        Top = 3
        Right = 4
        Bottom = 5
        TopLeft = 6
    End Enum

    ''' <summary>
    ''' Hide is 0, so it is the value an unassigned TextDisplayModes holds.
    ''' </summary>
    Public Enum TextDisplayModes
        Hide = 0
        Code = 1
        Size = 2
        Model = 3
    End Enum

    Public Enum RatedCapacityTypes
        潜熱 = 0
        顕熱 = 1
    End Enum


    ''' <summary>
    ''' First and Last alias 相当長90m超 and HRBox接続室内機容量50以上, which gives the range 1 to 9 for
    ''' iterating over the real types; None (0) lies outside it.
    ''' </summary>
    Public Enum SizeUpTypes
        None = 0
        相当長90m超 = 1
        メイン配管長50m超 = 2
        室内機接続配管長30m超 = 3
        室内機接続配管長30m超_特定機種 = 4
        電磁弁上流側配管室内機配管長30m超 = 5
        デルタL40m超 = 6
        室内機係数1_2超 = 7
        室内外機容量比130超 = 8       '20201223 追加
        HRBox接続室内機容量50以上 = 9
        First = 1
        ''' <summary>
        ''' A new size-up type needs Last raised to its value, or a loop from First to Last skips
        ''' it.
        ''' </summary>
        Last = 9
    End Enum

    Public Enum SizeUpKinds
        相当長90超 = 1
        主配管50超 = 2
        係数12超 = 3
        デルタL40超 = 4
    End Enum

    Public Enum IndoorUnitHotCapacityTypeEnum
        gciuhct標準 = 1
        gciuhct計算 = 2
        gciuhctカタログ = 3        '20190923 追加
    End Enum

    Public Enum PipeCalcPatternEnum
        gclcpKM冷房90m超 = 1
        gclcpKM冷房90m以下 = 2
        gclcpKM暖房90m超 = 3
        gclcpKM暖房90m以下 = 4
        gclcp3WAY暖房 = 5
        gclcp3WAY暖房560 = 6
    End Enum

    ''' <summary>
    ''' None is 0 and is the default; the 50 Hz and 60 Hz general areas take 2 and 4, with Oceania
    ''' between them at 3.
    ''' </summary>
    Public Enum RegionKeys
        None = 0
        Europe = 1
        General_area_50Hz = 2 '20180724
        Oceania = 3
        General_area_60Hz = 4  '20180724
    End Enum

    ''' <summary>
    ''' Numbers are explicit and run 1 to 29, so the next item takes 30. They differ from
    ''' ErrorListTypeKeys for shared names: メイン配管長 is 1 here but 21 there, so the two enums cannot
    ''' be converted by casting.
    ''' </summary>
    Public Enum TubingLengthCheckItemKeys '配管長チェック項目番号
        メイン配管長 = 1
        最大配管長 = 2
        最大配管相当長 = 3
        第一分岐から最長最短 = 4
        分岐から室内機 = 5
        室外接続配管最長最短 = 6
        電磁弁_室内 = 7
        第二分岐から室内機 = 8
        室外室内高低差 = 9
        室内間高低差 = 10
        室外蓄熱高低差 = 11
        蓄熱配管長 = 12
        蓄熱配管長差 = 13
        室外蓄熱最大高低差 = 14
        蓄熱間最大高低差 = 15
        総和長 = 16
        安全しゃ断弁キット_室内機 = 17
        '冷媒充填判定
        限界濃度 = 18
        限界濃度_最下階 = 19
        出荷時充填分 = 20
        最大冷媒量 = 21
        各室外機から第一分岐最大 = 22
        分岐_電磁弁_室内 = 23
        第一分岐から室内機最大 = 24
        総冷媒量 = 25
        '室内機床面積判定
        室内最低床面積 = 26
        '吐出管追加判定
        吐出管追加冷媒量 = 27
        '室内外容量比判定
        内外容量比_上限 = 28
        内外容量比_下限 = 29
    End Enum

    ''' <summary>
    ''' Friend limits use to this assembly; dval is Nothing in a new instance until an array is
    ''' allocated for it.
    ''' </summary>
    Friend Structure Xdatastruct
        Dim dname As String
        Dim dnum As Integer
        Dim dval() As Double
    End Structure

End Namespace
