''' <summary>
''' None is -1 and the modes are 1 to 3, so the default 0 matches no member.
''' </summary>
Public Enum BackgroundAdjustModeKeys
    None = -1
    ''' <summary>
    ''' 横方向に合わせて読み込みます。
    ''' </summary>
    横 = 1
    ''' <summary>
    ''' 縦方向に合わせて読み込みます。
    ''' </summary>
    縦
    ''' <summary>
    ''' 縦横両方から大きい方に合わせて読み込みます。
    ''' </summary>
    両方
End Enum
