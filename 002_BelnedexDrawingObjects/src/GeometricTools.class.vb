' Keeps a growable list of SdoPoint values in a public array whose length is the capacity, with
' only the first Count slots holding points. Add and Insert grow the array through AddAllocate,
' while Remove shifts the tail down without shrinking it. Most matching uses SdoPoint.Identical,
' which compares within a tolerance; Sort() and the exact lookups use SdoPoint ordering and value
' equality instead. The remaining methods measure the shape (bounds, nearest point, longest edge,
' length), convert it to lines, WPF points and a frozen PathGeometry, and round-trip it through
' bytes and XML.
Imports System.Windows
Imports Belnedex.DrawingObjects.Utilities

<Serializable()>
Public Class SdoPointCollection
	''' <summary>
	''' Length is the capacity, and slots at Count or beyond can hold points left over from Remove
	''' or Clear(n), so readers must stop at Count rather than Item.Length.
	''' </summary>
	Public Item() As SdoPoint = {}
	Private _count As Integer = 0

	Public Sub New()
	End Sub
	Public Sub New(ByVal allocateSize As Integer)
		Me.Clear(allocateSize)
	End Sub
	Public Sub New(ByVal source As SdoPointCollection)
		Me.Import(source)
	End Sub
	Public Sub New(ByVal parent As Xml.XmlElement)
		Me.LoadXml(parent)
	End Sub
	Public Sub New(ByVal bytes() As Byte,
				   ByRef startIndex As Integer)
		Me.FromBytes(bytes, startIndex)
	End Sub
	Public Sub New(ByVal ps As Media.PointCollection)
		Me.New(ps, False)
	End Sub
	Public Sub New(ByVal ps As Media.PointCollection,
				   ByVal isRound As Boolean)
		If ps Is Nothing OrElse
			ps.Count <= 0 Then Exit Sub
		For i As Integer = 0 To ps.Count - 1
			If isRound Then
				Me.Add(SdoPoint.GetRoundPointValue(ps(i).X), SdoPoint.GetRoundPointValue(ps(i).Y))
			Else
				Me.Add(ps(i).X, ps(i).Y)
			End If
		Next
	End Sub

	Public Function Clone() As SdoPointCollection
		Return New SdoPointCollection(Me)
	End Function
	''' <summary>
	''' Sets the array length to exactly allocateSize and keeps the points that still fit; zero or a
	''' negative size empties it. _count is not changed here, so a caller that shrinks must lower it
	''' too.
	''' </summary>
	Private Sub Allocate(ByVal allocateSize As Integer)
		If allocateSize > 0 Then
			If Me.Item Is Nothing Then
				ReDim Me.Item(0 To allocateSize - 1)
			ElseIf allocateSize <> Me.Item.Length Then
				ReDim Preserve Me.Item(0 To allocateSize - 1)
			End If
		Else
			If Me.Item Is Nothing Then
				Me.Item = {}
			Else
				Array.Resize(Me.Item, 0)
			End If
		End If
	End Sub
	''' <summary>
	''' Makes room for a write at index _count by growing to twice the needed size: 3 points in a
	''' 3-slot array grow to (3+1)*2 = 8 slots.
	''' </summary>
	Private Sub AddAllocate()
		If Me.Item Is Nothing Then
			Me.Allocate(1)
		ElseIf _count + 1 > Me.Item.Length Then
			Me.Allocate((_count + 1) * 2)
		End If
	End Sub
	Public Sub Clear()
		Me.Clear(0)
	End Sub
	Public Sub Clear(ByVal allocateSize As Integer)
		Me.Allocate(allocateSize)
		_count = 0
	End Sub
	Public ReadOnly Property Count() As Integer
		Get
			Return _count
		End Get
	End Property
	''' <summary>
	''' Indexes the backing array with no Count check, so an index between Count and the capacity
	''' returns a leftover slot instead of failing.
	''' </summary>
	Default Public Property Point(ByVal index As Integer) As SdoPoint
		Get
			Return Me.Item(index)
		End Get
		Set(ByVal value As SdoPoint)
			Me.Item(index) = value
		End Set
	End Property
	''' <summary>
	''' Copies the whole source array, including slots past source.Count, so the capacity matches
	''' the source; SdoPoint is a structure, so the copied points are independent values.
	''' </summary>
	Public Sub Import(ByVal source As SdoPointCollection)
		If source Is Nothing OrElse
			source.Item Is Nothing Then
			Me.Allocate(0)
			_count = 0
		Else
			Me.Allocate(source.Item.Length)
			Array.Copy(source.Item, Me.Item, source.Item.Length)
			_count = source.Count
		End If
	End Sub
	''' <summary>
	''' Compares position by position with the tolerance test, so the same points in another order
	''' or from another start are unequal; ShiftCompare accepts a rotated start.
	''' </summary>
	Public Function IsEquals(ByVal source As SdoPointCollection) As Boolean
		IsEquals = False
		If source Is Nothing Then Exit Function
		If _count <> source.Count Then Exit Function
		IsEquals = True
		For i As Integer = 0 To _count - 1
			If Not Me.Item(i).Identical(source.Item(i)) Then
				IsEquals = False
				Exit For
			End If
		Next
	End Function
	''' <summary>
	''' With tolerance each live point is tested by Identical; without it Array.IndexOf searches the
	''' whole array for an exact match, and a hit at Count or beyond is ignored.
	''' </summary>
	Public Function Contains(ByVal p As SdoPoint,
							 ByVal tolerance As Boolean) As Boolean
		Contains = False
		If tolerance Then
			'許容範囲によるチェック
			For i As Integer = 0 To _count - 1
				If Me.Item(i).Identical(p) Then
					Contains = True
					Exit For
				End If
			Next
		Else
			Dim index As Integer
			'完全一致によるチェック
			index = Array.IndexOf(Me.Item, p)
			If index >= 0 AndAlso index < _count Then Contains = True
		End If
	End Function
	''' <summary>
	''' A miss from Array.IndexOf is already -1, and a match found only past Count also comes back
	''' as -1.
	''' </summary>
	Public Function IndexOf(ByVal p As SdoPoint,
					  ByVal tolerance As Boolean) As Integer
		IndexOf = -1
		If tolerance Then
			'許容範囲によるチェック
			For i As Integer = 0 To _count - 1
				If Me.Item(i).Identical(p) Then
					IndexOf = i
					Exit For
				End If
			Next
		Else
			Dim index As Integer
			'完全一致によるチェック
			index = Array.IndexOf(Me.Item, p)
			If index < _count Then
				IndexOf = index
			End If
		End If
	End Function
	Public Sub Add(ByVal x As Double,
				   ByVal y As Double)
		Me.AddAllocate()
		With Me.Item(_count)
			.X = x
			.Y = y
		End With
		_count += 1
	End Sub
	Public Sub Add(ByRef p As SdoPoint)
		Me.AddAllocate()
		Me.Item(_count) = p
		_count += 1
	End Sub
	Public Sub AddRange(ByVal ps As SdoPointCollection)
		Dim p As SdoPoint
		For i As Integer = 0 To ps._count - 1
			p = ps.Item(i)
			Me.Add(p)
		Next
	End Sub
	Public Sub AddRange(ByVal ps As IEnumerable(Of SdoPoint))
		Dim p As SdoPoint
		For Each p In ps
			Me.Add(p)
		Next
	End Sub
	Public Sub Merge(ByVal p As SdoPoint,
					 ByVal tolerance As Boolean)
		If Not Me.Contains(p, tolerance) Then
			Me.Add(p)
		End If
	End Sub
	Public Sub Merge(ByVal ps As SdoPointCollection,
					 ByVal tolerance As Boolean)
		Dim p As SdoPoint
		For i As Integer = 0 To ps._count - 1
			p = ps.Item(i)
			Me.Merge(p, tolerance)
		Next
	End Sub
	Public Sub Insert(ByVal index As Integer,
					  ByRef p As SdoPoint)
		Me.Insert(index, p.X, p.Y)
	End Sub
	Public Sub Insert(ByVal index As Integer,
					  ByVal x As Double,
					  ByVal y As Double)
		Me.AddAllocate()
		If _count > 0 Then
			' Moves the points from index up one slot; AddAllocate has already made room.
			' Inserting at 1 into A,B,C copies B,C into slots 2 and 3, then writes the new point
			' at 1.
			Array.Copy(Me.Item, index, Me.Item, index + 1, _count - index)
		End If
		With Me.Item(index)
			.X = x
			.Y = y
		End With
		_count += 1
	End Sub
	Public Sub Remove(ByVal index As Integer)
		If _count <= 0 Then Exit Sub
		Array.Copy(Me.Item, index + 1, Me.Item, index, _count - index - 1)
		_count -= 1
	End Sub
	Public Sub Remove(ByVal index As Integer, ByVal removeCount As Integer)
		If _count <= 0 OrElse
			removeCount <= 0 Then Exit Sub
		' Moves the _count - index - removeCount points after the removed run down onto index: for
		' 6 points, Remove(1, 2) copies items 3 to 5 into slots 1 to 3, and Count becomes 4.
		Array.Copy(Me.Item, index + removeCount, Me.Item, index, _count - index - 1 - (removeCount - 1))
		_count -= removeCount
	End Sub
	Public Sub Offset(ByRef dp As SdoPoint)
		Me.Offset(dp.X, dp.Y)
	End Sub
	Public Sub Offset(ByVal dx As Double,
					  ByVal dy As Double)
		For i As Integer = 0 To _count - 1
			Me.Item(i).Offset(dx, dy)
		Next
	End Sub
	Public Sub RoundPoint()
		For i As Integer = 0 To _count - 1
			Me.Item(i).RoundPoint()
		Next
	End Sub
	Public Function GetRectRegion() As SdoRectRegion
		Return Me.GetRectRegion(0)
	End Function
	''' <summary>
	''' Builds a min/max box from the first point, then widens each side by half the line width so
	''' that a stroke fits inside. Points (0,0) and (10,5) with width 2 give (-1,-1)-(11,6); an
	''' empty collection gives a zero box, still widened.
	''' </summary>
	Public Function GetRectRegion(ByVal lineWidth As Double) As SdoRectRegion
		GetRectRegion = New SdoRectRegion(0, 0, 0, 0)
		If _count > 0 Then
			GetRectRegion.X1 = Me.Item(0).X
			GetRectRegion.Y1 = Me.Item(0).Y
			GetRectRegion.X2 = Me.Item(0).X
			GetRectRegion.Y2 = Me.Item(0).Y
			For i As Integer = 1 To _count - 1
				If Me.Item(i).X < GetRectRegion.X1 Then
					GetRectRegion.X1 = Me.Item(i).X
				End If
				If Me.Item(i).Y < GetRectRegion.Y1 Then
					GetRectRegion.Y1 = Me.Item(i).Y
				End If
				If Me.Item(i).X > GetRectRegion.X2 Then
					GetRectRegion.X2 = Me.Item(i).X
				End If
				If Me.Item(i).Y > GetRectRegion.Y2 Then
					GetRectRegion.Y2 = Me.Item(i).Y
				End If
			Next
		End If
		If lineWidth <> 0 Then
			Dim orgr As Double
			orgr = lineWidth / 2
			GetRectRegion.X1 -= orgr
			GetRectRegion.Y1 -= orgr
			GetRectRegion.X2 += orgr
			GetRectRegion.Y2 += orgr
		End If
	End Function
	''' <summary>
	''' Returns -1 when empty; on a tie the earliest index wins, because only a strictly smaller
	''' distance replaces the best one.
	''' </summary>
	Public Function GetNearPointIndex(ByVal p As SdoPoint) As Integer
		GetNearPointIndex = -1
		If _count > 0 Then
			GetNearPointIndex = 0
			Dim dist As Double
			dist = SdoTools.GetPointDistance(p, Me.Item(0))
			For i As Integer = 1 To _count - 1
				Dim idist As Double
				idist = SdoTools.GetPointDistance(p, Me.Item(i))
				If idist < dist Then
					dist = idist
					GetNearPointIndex = i
				End If
			Next
		End If
	End Function
	''' <summary>
	''' Returns the start index of the longest edge between consecutive points. With close the edge
	''' from the last point back to the first also counts, reported as Count - 1. A single point
	''' gives 0, and on a tie the earlier edge wins.
	''' </summary>
	Public Function GetMaxDistancePointIndex(ByVal close As Boolean) As Integer
		GetMaxDistancePointIndex = -1
		If _count > 0 Then
			GetMaxDistancePointIndex = 0
			Dim maxDist As Double = 0
			For i As Integer = 0 To _count - 2
				Dim dist As Double
				dist = SdoTools.GetPointDistance(Me.Item(i), Me.Item(i + 1))
				If dist > maxDist Then
					maxDist = dist
					GetMaxDistancePointIndex = i
				End If
			Next
			If close Then
				Dim dist As Double
				dist = SdoTools.GetPointDistance(Me.Item(_count - 1), Me.Item(0))
				If dist > maxDist Then
					maxDist = dist
					GetMaxDistancePointIndex = _count - 1
				End If
			End If
		End If
	End Function
	Public Function GetMaxDistanceLine(ByVal close As Boolean) As SdoLine
		GetMaxDistanceLine = New SdoLine(New SdoPoint(0, 0), New SdoPoint(0, 0))
		Dim i As Integer
		i = Me.GetMaxDistancePointIndex(close)
		If i >= 0 Then
			GetMaxDistanceLine.P1 = Me.Item(i)
			i += 1
			If i >= _count Then i = 0
			GetMaxDistanceLine.P2 = Me.Item(i)
		End If
	End Function
	''' <summary>
	''' Selection sort by distance from basePoint, nearest first: each pass swaps the closest
	''' remaining point into slot i. The swaps can reorder points that lie at equal distances.
	''' </summary>
	Public Sub Sort(ByVal basePoint As SdoPoint)
		For i As Integer = 0 To _count - 2
			Dim dist As Double
			Dim index As Integer
			dist = SdoTools.GetPointDistance(basePoint, Me.Item(i))
			index = i
			For j As Integer = i + 1 To _count - 1
				Dim jdist As Double
				jdist = SdoTools.GetPointDistance(basePoint, Me.Item(j))
				If jdist < dist Then
					dist = jdist
					index = j
				End If
			Next
			If index <> i Then
				Dim p As New SdoPoint
				p = Me.Item(i)
				Me.Item(i) = Me.Item(index)
				Me.Item(index) = p
			End If
		Next
	End Sub
	Public Sub Sort()
		Array.Sort(Me.Item, 0, _count)
	End Sub
	''' <summary>
	''' True when ps is the same cycle started at another point. For each point here that matches
	''' ps(0), it walks forward and wraps around: with A,B,C here and B,C,A in ps, i = 1, then C and
	''' A match. A reversed order does not match.
	''' </summary>
	Public Function ShiftCompare(ByVal ps As SdoPointCollection) As Boolean
		'座標のシフトがあっても、同一と見なした場合に真とする
		ShiftCompare = False
		If _count = 0 AndAlso
			ps.Count = 0 Then
			ShiftCompare = True
		ElseIf _count = ps.Count Then
			'要素数が同じ場合

			For i As Integer = 0 To _count - 1
				'一致する頂点を見つける
				If Me.Item(i).Identical(ps.Item(0)) Then
					'一致する頂点を見つけた場合

					'要素の比較を開始する頂点（a頂点）の位置を設定
					Dim ai As Integer
					ai = i + 1 : If ai >= _count Then ai = 0
					ShiftCompare = True
					For j As Integer = 1 To ps.Count - 1
						If ai >= _count Then ai = 0
						If Not Me.Item(ai).Identical(ps.Item(j)) Then
							ShiftCompare = False
							Exit For
						End If
						ai += 1
					Next
					If ShiftCompare Then Exit For
				End If
			Next
		End If
	End Function
	''' <summary>
	''' Walks backward and collapses each run of points that match the run's last point within
	''' tolerance, keeping the earliest point of the run: in A,B,B',B'' where the B points match,
	''' Remove(2, 2) leaves A,B. The first and last points are never compared with each other.
	''' </summary>
	Public Sub Optimize()
		'同一の座標を削除する
		Dim i As Integer
		i = _count - 1
		Do While 1 <= i
			Dim headIndex As Integer
			'最初の位置を調べる
			headIndex = i
			Do While 0 < headIndex
				'調べた位置の前の要素を取得する
				If Me.Item(i).Identical(Me.Item(headIndex - 1)) Then
					'座標が同一の場合、比較位置を前に1つ進める。
					headIndex -= 1
				Else
					'座標が同一でない場合、while文直後に進む。
					Exit Do
				End If
			Loop
			'削除する要素があるかをチェック
			If i <> headIndex Then
				Me.Remove(headIndex + 1, i - headIndex)
				i = headIndex
			End If
			i -= 1
		Loop
	End Sub
	Public Sub Rotation(ByRef pin As SdoPoint,
						ByVal angle As Double)
		If angle = 0 Then Exit Sub
		For i As Integer = 0 To _count - 1
			Me.Item(i) = SdoTools.GetRotationPoint(Me.Item(i), pin, angle)
		Next
	End Sub
	Public Function GetTotalDistance() As Double
		GetTotalDistance = 0
		For i As Integer = 0 To _count - 2
			GetTotalDistance += SdoTools.GetPointDistance(Me.Item(i), Me.Item(i + 1))
		Next
	End Function
	''' <summary>
	''' A single point also counts as closed, since it is compared with itself; an empty collection
	''' does not.
	''' </summary>
	Public Function IsClosed() As Boolean
		IsClosed = False
		If _count > 0 Then
			If Me.Item(0).Identical(Me.Item(_count - 1)) Then
				IsClosed = True
			End If
		End If
	End Function
	Public Function ToPolygonLineList() As List(Of SdoLine)
		'閉じた形の線集合に変換する
		Return Me.ToLineList(True)
	End Function
	''' <summary>
	''' With close and only one point, the result is a single zero-length line.
	''' </summary>
	Public Function ToLineList(ByVal close As Boolean) As List(Of SdoLine)
		ToLineList = New List(Of SdoLine)
		For i As Integer = 0 To _count - 2
			ToLineList.Add(
				New SdoLine(Item(i), Item(i + 1)))
		Next
		If close AndAlso _count > 0 Then
			ToLineList.Add(
				New SdoLine(Item(_count - 1), Item(0)))
		End If
	End Function
	Public Function ToBytes() As Byte()
		Dim bytes As New List(Of Byte)
		bytes.AddRange(SerializeTools.ToBytes(_count))
		For i As Integer = 0 To _count - 1
			bytes.AddRange(Item(i).ToBytes)
		Next
		Return bytes.ToArray
	End Function
	''' <summary>
	''' Clears first, then reads the count and that many points, handing the same startIndex to each
	''' reader, so the layout must match ToBytes: the count, then the points in order.
	''' </summary>
	Public Sub FromBytes(ByVal bytes() As Byte,
						 ByRef startIndex As Integer)
		Me.Clear()
		Dim itemCount As Integer
		itemCount = SerializeTools.ToInteger(bytes, startIndex)
		For i As Integer = 0 To itemCount - 1
			Dim p As New SdoPoint(bytes, startIndex)
			Me.Add(p)
		Next
	End Sub
	Public Sub LoadXml(ByVal parent As Xml.XmlElement)
		Me.Clear(0)
		For Each element As Xml.XmlElement In parent.ChildNodes
			If element.Name = "Item" Then
				Dim p As New SdoPoint(element)
				Me.Add(p)
			End If
		Next
	End Sub
	Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter,
						ByVal args As SdoWriteXmlIOArgs)
		For i As Integer = 0 To _count - 1
			writer.WriteStartElement("Item")
			Me.Item(i).WriteXml(writer, args)
			writer.WriteEndElement()
		Next
	End Sub
	Public Function ToMediaPoints() As Windows.Point()
		Return Me.ToMediaPoints(False)
	End Function
	Public Function ToMediaPoints(ByVal isRound As Boolean) As Windows.Point()
		Dim ps As New List(Of Windows.Point)
		For i As Integer = 0 To _count - 1
			If isRound Then
				ps.Add(New Windows.Point(Me.Item(i).ToRoundX, Me.Item(i).ToRoundY))
			Else
				ps.Add(New Windows.Point(Me.Item(i).X, Me.Item(i).Y))
			End If
		Next
		If Me.IsClosed AndAlso
			_count > 0 Then
			If Not Me.Item(0).Identical(Me.Item(_count - 1)) Then
				ps.Add(New Windows.Point(ps(0).X, ps(0).Y))
			End If
		End If
		Return ps.ToArray
	End Function
	Public Function ToMediaGeometry() As Media.Geometry
		Return Me.ToMediaGeometry(False)
	End Function
	Public Function ToMediaGeometry(ByVal isClosed As Boolean) As Media.Geometry
		Return Me.ToMediaGeometry(isClosed, False)
	End Function
	''' <summary>
	''' Returns Nothing when empty. Otherwise it builds one PathFigure that starts at the first
	''' point and holds all points in one PolyLineSegment, with Nonzero fill; isClosed sets whether
	''' the figure closes. Freezing makes the geometry unmodifiable and usable from other threads.
	''' </summary>
	Public Function ToMediaGeometry(ByVal isClosed As Boolean,
									ByVal isRound As Boolean) As Media.Geometry
		ToMediaGeometry = Nothing
		If _count = 0 Then Exit Function
		Dim ps() As Windows.Point
		ps = Me.ToMediaPoints(isRound)
		Dim segment As New Media.PolyLineSegment(ps, False)
		Dim figure As New Media.PathFigure(ps(0), New Media.PathSegment() {segment}, isClosed)
		ToMediaGeometry = New Media.PathGeometry
		DirectCast(ToMediaGeometry, Media.PathGeometry).FillRule = Media.FillRule.Nonzero
		DirectCast(ToMediaGeometry, Media.PathGeometry).Figures.Add(figure)
		If ToMediaGeometry.CanFreeze Then ToMediaGeometry.Freeze()
	End Function
End Class
