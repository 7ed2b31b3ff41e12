Option Strict On
Option Explicit On

Namespace DocumentObjects
    ''' <summary>
    ''' 起動日の種別キー列挙体.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum DateClassKeys
        ''' <summary>なし.</summary>
        None = 0
        ''' <summary>システムの設定日</summary>
        System = 1
        ''' <summary>ユーザーの入力日</summary>
        Input = 2
    End Enum
End Namespace
