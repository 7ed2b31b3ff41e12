''' <summary>
''' Application mode keys numbered from 1: PAC_GHP, PAC and GHP.
''' </summary>
Public Enum AppModeKeys
    PAC_GHP = 1
    PAC = 2
    GHP = 3
End Enum
