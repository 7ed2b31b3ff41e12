''' <summary>
''' Selects printing of either the 系統図 (1) or the comments (2).
''' </summary>
Public Enum SystemDiagramPrintModeKeys
    ''' <summary>系統図の印刷を行います</summary>
    系統図 = 1
    ''' <summary>コメントの印刷を行います</summary>
    コメント = 2
End Enum
