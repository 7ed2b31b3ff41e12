' Drawing mode keys: None is -1, 系統図 is 0 and 平面図 is 1.
Namespace DocumentObjects
Public Enum DrawingModeKeys
    None = -1
    ''' <summary>系統図</summary>
    系統図 = 0
    ''' <summary>平面図</summary>
    平面図 = 1
End Enum
End Namespace
