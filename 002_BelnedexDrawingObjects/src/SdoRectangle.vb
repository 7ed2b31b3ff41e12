''' <summary>
''' 左・上・右・下で表すワールド座標の矩形 (Y は上向きのため Top が Bottom より大きい)
''' </summary>
<Serializable()>
Public Structure SdoRectangle
	Public Left As Double
	Public Top As Double
	Public Right As Double
	Public Bottom As Double

	Public Sub New(ByVal left As Double, ByVal top As Double, ByVal right As Double, ByVal bottom As Double)
		Me.Left = left
		Me.Top = top
		Me.Right = right
		Me.Bottom = bottom
	End Sub
End Structure
