' Calculation mode keys, with gcum冷房 equal to 1 and gcum暖房 equal to 2.
Namespace DocumentObjects
Public Enum CalcUntenModeEnum
    gcum冷房 = 1
    gcum暖房 = 2
End Enum
End Namespace
