''' <summary>図形を特定するためのキー値を格納する定数クラス</summary>
<Serializable()> _
Public Class SdoShapeKey
    ''' <summary>レイヤー クラスでのマウスヒットテストが未実行の時に設定される値</summary>
    Public Const HitTestInit As Integer = -2

    ''' <summary>図形が未選択時のキー値など</summary>
    Public Const None As Integer = -1
End Class
