' Calculation target keys in DocumentObjects, numbered one through three.
Namespace DocumentObjects
Public Enum CalcTargetEnum
    gcct温湿度条件補正値 = 1
    gcct室内外能力比補正値 = 2
    gcct相当長補正値 = 3
End Enum
End Namespace
