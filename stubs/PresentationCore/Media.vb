' Stand-in for WPF's PresentationCore (System.Windows.Media), which Mono does not ship. The drawing
' objects (002) name these types only in the signatures of conversions nothing calls at run time
' (SdoPointCollection and SdoRegion to and from WPF geometry); Mono's serializer still loads every
' method of a class it writes, as the clipboard copy of a tube's shape does. Placed next to each
' executable, it lets those signatures load; .NET Framework takes its own PresentationCore first.
Namespace System.Windows.Media

    ''' <summary>Named by SdoPointCollection's constructors.</summary>
    Public Class PointCollection
    End Class

    ''' <summary>Returned and taken by the ToMediaGeometry conversions.</summary>
    Public MustInherit Class Geometry
    End Class

End Namespace
