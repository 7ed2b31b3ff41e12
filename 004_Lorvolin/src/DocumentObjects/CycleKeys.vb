Option Explicit On 

Namespace DocumentObjects
''' <summary>
''' 周波数列挙体.
''' </summary>
''' <remarks></remarks>
Public Enum CycleKeys
    ''' <summary>50(Hz)の場合.</summary>
    Hz50 = 1
    ''' <summary>60(Hz)の場合.</summary>
    Hz60
End Enum
End Namespace
