Namespace DocumentObjects
''' <summary>
''' Information is 0, so an unset level reads as Information.
''' </summary>
Public Enum ErrorLevelKeys
    ''' <summary>情報 </summary>
    Information = 0
    ''' <summary> 注意 </summary>
    Exclamation = 1
    ''' <summary>異常 </summary>
    Critical = 2
    ''' <summary> 要チェック </summary>
    Check = 3
End Enum
End Namespace
