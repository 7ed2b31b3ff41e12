''' <summary>
''' Serializable detail type key enumeration whose only member, None, equals zero.
''' </summary>
<Serializable()> _
Public Enum ShapeLinkObjectDetailTypeKeys
    None = 0
End Enum
