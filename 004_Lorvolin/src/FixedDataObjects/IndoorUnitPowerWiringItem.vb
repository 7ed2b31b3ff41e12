' Stores one power wiring range entirely as strings: a minimum width and a six-slot width array,
' each with an _mm2 counterpart.
Namespace FixedDataObjects
    ''' <summary>
    ''' 室内機単相200V60Hz系時の電源配線適用範囲アイテム
    ''' </summary>
    <Serializable()>
    Public Class IndoorUnitPowerWiringItem
        Public MinWidth As String = ""
        ''' <summary>
        ''' New String(5) gives indexes 0 to 5, and every element starts as Nothing rather than an
        ''' empty string.
        ''' </summary>
        Public Width As String() = New String(5) {}
        Public MinWidth_mm2 As String = ""
        Public Width_mm2 As String() = New String(5) {}
    End Class
End Namespace
