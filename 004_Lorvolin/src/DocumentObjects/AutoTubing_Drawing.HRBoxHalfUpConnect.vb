' Connects the selected indoor units above and below an HR box to its outlet function points with
' new refrigerant tubing polylines. Selected units are split by pin Y into an above list and a
' below list, each sorted by pin X. Both lists are checked for count, alignment and vertical
' clearance before anything changes. Each unit's existing incoming tube, its size text and their
' shapes are then removed. One orthogonal polyline per unit is drawn from the unit pin through a
' staggered horizontal run to its function point, and the refrigerant tubing layer's polygon
' shapes are collected last.
Option Explicit On
Option Strict On

Imports Lorvolin.DocumentObjects.AutoTubing_Drawing
Imports Belnedex.DrawingObjects

Namespace DocumentObjects
Partial Public Class AutoTubing_Drawing
	Inherits AutoTubing

	''' <summary>
	''' 上下に配置された室内機をHRボックスへ接続する
	''' </summary>
	Protected Overrides Function HRBoxHalfUpAutoConnect(hrb As HRBox) As Boolean
		Dim hrbPoint As SdoPoint = hrb.Shape.Pin

		Dim vertex As SdoPoint = Nothing

		Dim tube As Tube = Nothing
		Dim line As SdoPolylineShape = Nothing
		' Keyed by pin X, so the values enumerate left to right; a second unit with the same X is
		' dropped, and the count check below then rejects the selection.
		Dim iuList As New SortedList(Of Double, IndoorUnit)
		Dim beList As New SortedList(Of Double, IndoorUnit)
		Dim xRightCount As Integer = 0
		Dim existError As Boolean
		Dim iu As IndoorUnit, be As IndoorUnit
		Dim rect As SdoRectangle, pin As SdoPoint
		Dim boundaryY As Double


		'室内機の収集
		For Each shape As SdoShape In _currentPage.Selection
			If TypeOf shape.Tag Is IndoorUnit = True Then
				' Counts every selected indoor unit, including any at exactly the box's Y, which
				' go into neither list; such a unit, or a duplicate X, makes the list total differ
				' from this count.
				xRightCount += 1
				pin = shape.Pin
				If hrbPoint.Y < pin.Y Then
					If (iuList.ContainsKey(pin.X) = False) Then
						iuList.Add(pin.X, CType(shape.Tag, IndoorUnit))
					End If
				ElseIf pin.Y < hrbPoint.Y Then
					If (beList.ContainsKey(pin.X) = False) Then
						beList.Add(pin.X, CType(shape.Tag, IndoorUnit))
					End If
				End If
			End If
		Next
		existError = False
		' Caps each side at four units, so the function point index used below stays within fp to
		' fp + 3.
		If iuList.Count > 4 OrElse beList.Count > 4 Then
			'縦方向２本以上は複数系統様に提供されている。
			existError = True
		ElseIf iuList.Count + beList.Count <> xRightCount Then
			'Y座標の高低にかかわらずX座標で分けてしまっているので、ずれていたらエラーとする。
			existError = True
		End If

		'＊エラー処理を確認してくださいメッセージ
		If existError = True Then
			MessageBox.Show(_root.TextManager.GetText(5017) & vbCrLf & _
				 _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), _
				   Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
			' Every validation failure returns before any tube is deleted, so a rejected call
			' leaves the drawing unchanged.
			Return False
		End If

		Dim iuLeft As New SdoRectangle(Double.MaxValue, 0, 0, Double.MaxValue)
		Dim beLeft As New SdoRectangle(Double.MaxValue, 0, 0, Double.MaxValue)

		'室内機の最大座標とHRボックスの座標の関係チェック
		If iuList.Count > 0 Then
			' Starts high so the loop keeps the smallest pin Y among the units above, which is the
			' one nearest the box.
			boundaryY = Double.MaxValue
			For Each iu In iuList.Values
				rect = GetBlokRect_Capture(iu.Shape.Pin)
				' Grows iuLeft to the combined extent of the units' block rectangles (smallest
				' Left and Bottom, largest Top and Right); only Bottom is used later, as the base
				' for the horizontal runs.
				If rect.Left < iuLeft.Left Then iuLeft.Left = rect.Left
				If rect.Top > iuLeft.Top Then iuLeft.Top = rect.Top
				If rect.Right > iuLeft.Right Then iuLeft.Right = rect.Right
				If rect.Bottom < iuLeft.Bottom Then iuLeft.Bottom = rect.Bottom
				If iu.Shape.Pin.Y < boundaryY Then
					boundaryY = iu.Shape.Pin.Y
				End If
			Next
			' Required vertical clearance is 100 * (8 + n). For 3 units above, the lowest pin
			' must be at least 1100 from the box pin.
			If Math.Abs(boundaryY - hrb.Shape.Pin.Y) < (100 * (8 + iuList.Count)) Then
				MessageBox.Show(_root.TextManager.GetText(5018).Replace("header", "HR Box") & vbCrLf & _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), _
				   Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
				Return False
			End If
		End If
		If beList.Count > 0 Then
			' Keeps the largest pin Y among the units below, the one nearest the box; with two
			' units below, the gap must reach 100 * (8 + 2) = 1000.
			boundaryY = 0
			For Each be In beList.Values
				rect = GetBlokRect_Capture(be.Shape.Pin)
				If rect.Left < beLeft.Left Then beLeft.Left = rect.Left
				If rect.Top > beLeft.Top Then beLeft.Top = rect.Top
				If rect.Right > beLeft.Right Then beLeft.Right = rect.Right
				If rect.Bottom < beLeft.Bottom Then beLeft.Bottom = rect.Bottom
				If be.Shape.Pin.Y > boundaryY Then
					boundaryY = be.Shape.Pin.Y
				End If
			Next
			If Math.Abs(hrb.Shape.Pin.Y - boundaryY) < (100 * (8 + beList.Count)) Then
				MessageBox.Show(_root.TextManager.GetText(5018).Replace("header", "HR Box") & vbCrLf & _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), _
				   Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
				Return False
			End If
		End If

		' A unit's first incoming item is treated as its tube only when it is a Tube. Its shape
		' and size-text shape are removed from the page only if still present, and then the size
		' text and the tube are dropped from the tubing system.
		For Each item As IndoorUnit In iuList.Values
			If item.InItems.Count > 0 AndAlso TypeOf item.InItems(0) Is Tube Then
				tube = CType(item.InItems(0), Tube)
				If tube.Shape IsNot Nothing Then
					If _currentPage.Shapes.Contains(tube.Shape) = True Then
						_currentPage.Shapes.Remove(tube.Shape, True)
					End If
				End If
				If tube.SizeText IsNot Nothing Then
					If tube.SizeText.Shape IsNot Nothing Then
						If _currentPage.Shapes.Contains(tube.SizeText.Shape) = True Then
							_currentPage.Shapes.Remove(tube.SizeText.Shape, True)
						End If
					End If
					_ts.Comments.Remove(tube.SizeText)
				End If
				_ts.Tubes.Remove(tube)
			End If
		Next

		' Same removal for the units below the box.
		For Each item As IndoorUnit In beList.Values
			If item.InItems.Count > 0 AndAlso TypeOf item.InItems(0) Is Tube Then
				tube = CType(item.InItems(0), Tube)
				If tube.Shape IsNot Nothing Then
					If _currentPage.Shapes.Contains(tube.Shape) = True Then
						_currentPage.Shapes.Remove(tube.Shape, True)
					End If
				End If
				If tube.SizeText IsNot Nothing Then
					If tube.SizeText.Shape IsNot Nothing Then
						If _currentPage.Shapes.Contains(tube.SizeText.Shape) = True Then
							_currentPage.Shapes.Remove(tube.SizeText.Shape, True)
						End If
					End If
					_ts.Comments.Remove(tube.SizeText)
				End If
				_ts.Tubes.Remove(tube)
			End If
		Next

		'配管を作成する
		Dim fp As HRBoxFunctionPointKeys
		Dim count As Integer
		If iuList.Count > 0 Then
			fp = HRBoxFunctionPointKeys.none
			' Above units start at out2way5 for HalfUp and at out2way1 for HalfUpLeft, while the
			' below units use the opposite one; the i-th unit from the left connects to function
			' point fp + i.
			If hrb.Direction = HRBoxDirectionKeys.HalfUp Then
				fp = HRBoxFunctionPointKeys.out2way5
			ElseIf hrb.Direction = HRBoxDirectionKeys.HalfUpLeft Then
				fp = HRBoxFunctionPointKeys.out2way1
			End If
			' count is the number of units lying left of their own function point; it selects
			' which height formula each run uses.
			count = 0
			For i As Integer = 0 To iuList.Count - 1
				If CType(iuList.Values(i).Shape, SdoShape).Pin.X < hrb.Shape.FunctionPoints(i + CInt(fp)).Location.X Then
					count += 1
				End If
			Next
			For i As Integer = 0 To iuList.Count - 1
				' One new tube per unit, tagged onto its polyline so the shape leads back to the
				' tube.
				tube = _ts.Tubes.Add
				tube.Floor = _currentFloor
				line = _currentPage.Shapes.AddPolyline(1)
				line.Tag = tube
				_root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(line, InputModeTypes.冷媒配管, 0)
				line.Vertexes.Add(CType(iuList.Values(i).Shape, SdoShape).Pin)
				' Measured from iuLeft.Bottom, units left of their point rise by 100 per index and
				' the others fall by 100; with count = 3 and four units, the offsets are 100, 200,
				' 300 and 300.
				If i < count Then
					'左側にHRボックスがある場合
					vertex = New SdoPoint(CType(iuList.Values(i).Shape, SdoShape).Pin.X, iuLeft.Bottom + (100 * (i - count + 4)))
				Else
					vertex = New SdoPoint(CType(iuList.Values(i).Shape, SdoShape).Pin.X, iuLeft.Bottom + (100 * (count + (3 - i))))
				End If
				line.Vertexes.Add(vertex)

				' A horizontal leg is added only when the unit's and function point's X differ by
				' more than 0.0001. Otherwise the line stays straight and count grows by one,
				' which moves the next unit into the i < count height formula.
				If Math.Abs(vertex.X - hrb.Shape.FunctionPoints(i + CInt(fp)).Location.X) > 0.0001 Then
					vertex = New SdoPoint(hrb.Shape.FunctionPoints(i + CInt(fp)).Location.X, vertex.Y)
					line.Vertexes.Add(vertex)
				Else
					'斜め接続でＸ座標が一致する場合は直交接続用の処理に変更
					count += 1
				End If

				' The final vertical leg keeps the function point's X and ends at its Y.
				line.Vertexes.Add(vertex.X, hrb.Shape.FunctionPoints(i + CInt(fp)).Location.Y) 'BOXへつなぐ
				tube.Shape = line
				' Length is refreshed only after the polyline has been assigned to the tube.
				tube.RefreshLength()
				line.Refresh()
			Next
		End If

		If beList.Count > 0 Then
			fp = HRBoxFunctionPointKeys.none
			If hrb.Direction = HRBoxDirectionKeys.HalfUp Then
				fp = HRBoxFunctionPointKeys.out2way1
			ElseIf hrb.Direction = HRBoxDirectionKeys.HalfUpLeft Then
				fp = HRBoxFunctionPointKeys.out2way5
			End If
			count = 0
			For i As Integer = 0 To beList.Count - 1
				If CType(beList.Values(i).Shape, SdoShape).Pin.X < hrb.Shape.FunctionPoints(i + CInt(fp)).Location.X Then
					count += 1
				End If
			Next
			For i As Integer = 0 To beList.Count - 1
				tube = _ts.Tubes.Add
				tube.Floor = _currentFloor
				line = _currentPage.Shapes.AddPolyline(1)
				line.Tag = tube
				_root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(line, InputModeTypes.冷媒配管, 0)
				line.Vertexes.Add(CType(beList.Values(i).Shape, SdoShape).Pin)
				' Measured from beLeft.Top - _iuOffsetY: with count = 2 and four units below, the
				' offsets are 100, 0, -100 and 0.
				If i < count Then
					'左側にHRボックスがある場合
					vertex = New SdoPoint(CType(beList.Values(i).Shape, SdoShape).Pin.X, beLeft.Top - _iuOffsetY + (100 * (count - i - 1)))
				Else
					vertex = New SdoPoint(CType(beList.Values(i).Shape, SdoShape).Pin.X, beLeft.Top - _iuOffsetY - 100 + (100 * (i - count)))
				End If
				line.Vertexes.Add(vertex)
				If Math.Abs(vertex.X - hrb.Shape.FunctionPoints(i + CInt(fp)).Location.X) > 0.0001 Then
					vertex = New SdoPoint(hrb.Shape.FunctionPoints(i + CInt(fp)).Location.X, vertex.Y)
					line.Vertexes.Add(vertex)
				Else
					' Same straight-line case as for the units above: count grows, so the next
					' unit uses the left-side formula.
					count += 1
				End If
				line.Vertexes.Add(vertex.X, hrb.Shape.FunctionPoints(i + CInt(fp)).Location.Y) 'BOXへつなぐ
				tube.Shape = line
				tube.RefreshLength()
				line.Refresh()
			Next
		End If

		'管を構成するcollectPolygonShapes
		_root.MainWindow.SdoWrapper.CollectPolygonShapes(_currentPage.Shapes, ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing, False)

		' Reached only when every selected indoor unit has passed the checks and been given a new
		' tube.
		Return True
	End Function

End Class
End Namespace
