' Object item key enumeration whose single member, None, equals zero.
Namespace BaseCollections
Public Enum ObjectItemKey
    None = 0
End Enum
End Namespace
