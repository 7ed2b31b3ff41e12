Option Strict On
Option Explicit On
Imports System
''' <summary>
''' 接続可能オブジェクトの種別キー列挙体。
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Enum ShapeLinkObjectTypeKeys

    ''' <summary>
    ''' Values come in blocks of 100 per kind, as the range notes show. Unnumbered members take the
    ''' previous value plus one; for example, 分岐管_T型_下分岐 is 402. Inserting a line therefore
    ''' renumbers later members and changes serialized values.
    ''' </summary>
    None = 0

    '資料計測バー
    X計測バー = -101
    ''' <summary>
    ''' The measuring bars are negative, outside every positive per-kind block.
    ''' </summary>
    Y計測バー = -102

    ' 101 - 200
    ' 室
    ' 2010/02/12 Ver.1.0.1.52
    ' 室を接続可能オブジェクトタイプ＝０から配列第１としたため＋１対応
    室 = 101    ' 101                'Ver.1.0.1.62

    ' 201 - 300
    ' 室外機
    室外機 = 201 ' 201

    ' 301 - 400
    ' 室内機
    室内機 = 301 ' 301

    '全熱交換ユニット
    全熱交換ユニット = 351

    ' 401 - 500
    ' 分岐管
    分岐管_T型_横分岐 = 401 ' 401
    分岐管_T型_下分岐       ' 402  Ver.1.0.1.62
    分岐管_T型_上分岐       ' 403  Ver.1.0.1.62

    分岐管_Y型_横分岐 = 411 ' 411
    分岐管_Y型_下分岐       ' 412  Ver.1.0.1.62
    分岐管_Y型_上分岐       ' 413  Ver.1.0.1.62

    分岐管_4分岐ヘッダー_横分岐 = 421 ' 421
    分岐管_4分岐ヘッダー_下分岐       ' 422
    分岐管_4分岐ヘッダー_上分岐       ' 423

    分岐管_8分岐ヘッダー_横分岐 = 431 ' 431
    分岐管_8分岐ヘッダー_下分岐       ' 432
    分岐管_8分岐ヘッダー_上分岐       ' 433

    レデューサー = 451

    冷暖切替ユニット = 461

    ' 501 - 600
    ' 配管
    配管 = 501 ' 501

    ' 601 - 700
    ' 立ち上がり立ち下がり
    階間の立ち上がり = 601 ' 601  Ver.1.0.1.62
    階間の立ち下り = 602 ' 602  Ver.1.0.1.62
    階内の立ち上がり = 603 ' 603  Ver.1.0.1.62
    階内の立ち下り = 604 ' 604  Ver.1.0.1.62

    ' 701 - 800
    ' カスタム三分岐管
    カスタム分岐管_ツイン_横分岐 = 701 ' 701
    カスタム分岐管_ツイン_下分岐       ' 702  Ver.1.0.1.62
    カスタム分岐管_ツイン_上分岐       ' 703  Ver.1.0.1.62

    カスタム分岐管_トリプル_横分岐 = 711 ' 711
    カスタム分岐管_トリプル_下分岐       ' 712  Ver.1.0.1.62
    カスタム分岐管_トリプル_上分岐       ' 713  Ver.1.0.1.62

End Enum
