''' <summary>
''' Holds the settings for repeated parallel copies of shapes (direction, distance, how the distance
''' is applied, and a copy count) and turns them into one displacement through GetOffset. With オフセット
''' the displacement is just Distance along the chosen axis. Otherwise the region's width or height
''' is added first, so each copy keeps a gap of Distance from the previous one. 上方向 is +Y and 下方向 is
''' −Y.
''' </summary>
<Serializable> _
Public Class SdoParallelCopyArgs
	Public Enum Directions As Integer
		右方向
		左方向
		上方向
		下方向
	End Enum
	Public Enum DistanceOptions As Integer
		オフセット
		図形サイズ加算
	End Enum
	Public Direction As Directions = Directions.右方向
	Public Distance As Double = 0.0
	Public DistanceOption As DistanceOptions = DistanceOptions.オフセット
	Public CopyCount As Integer = 1

	Public Sub New()

	End Sub
	''' <summary>
	''' interval and intervalOption are stored as Distance and DistanceOption.
	''' </summary>
	Public Sub New(ByVal direction As SdoParallelCopyArgs.Directions, _
				   ByVal interval As Double, _
				   ByVal intervalOption As SdoParallelCopyArgs.DistanceOptions, _
				   ByVal copyCount As Integer)
		Me.Direction = direction
		Me.Distance = interval
		Me.DistanceOption = intervalOption
		Me.CopyCount = copyCount
	End Sub
	''' <summary>
	''' Only one axis is ever non-zero. Example: with 図形サイズ加算, 左方向, Distance 5 and a region 40 wide,
	''' X = -(40 + 5) = -45 and Y = 0.
	''' </summary>
	Public Function GetOffset(ByVal shapesRectRegion As SdoRectRegion) As SdoPoint
        Dim offset As New SdoPoint(0.0, 0.0)

        If Me.DistanceOption = DistanceOptions.オフセット Then
            Select Case Me.Direction
                Case Directions.左方向
                    offset.X = -Me.Distance
                    offset.Y = 0.0
                Case Directions.下方向
                    offset.X = 0.0
                    offset.Y = -Me.Distance
                Case Directions.上方向
                    offset.X = 0.0
                    offset.Y = Me.Distance
                ' 右方向 and any undefined Directions value both fall here and move along +X.
                Case Else
                    offset.X = Me.Distance
                    offset.Y = 0.0
            End Select
        Else
            Dim rectRegion As SdoRectRegion = shapesRectRegion
            Select Case Me.Direction
                Case Directions.左方向
                    offset.X = -(rectRegion.Width + Me.Distance)
                    offset.Y = 0.0
                Case Directions.下方向
                    offset.X = 0.0
                    offset.Y = -(rectRegion.Height + Me.Distance)
                Case Directions.上方向
                    offset.X = 0.0
                    offset.Y = rectRegion.Height + Me.Distance
                Case Else
                    offset.X = rectRegion.Width + Me.Distance
                    offset.Y = 0.0
            End Select
        End If

        Return offset
    End Function
End Class
