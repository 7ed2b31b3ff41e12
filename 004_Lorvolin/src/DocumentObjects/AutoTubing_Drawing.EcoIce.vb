' Draws refrigerant tubes between exactly one outdoor unit, one ice thermal storage unit and all
' indoor units on the current page, each pipe as its own Tube with its own polyline on the current
' floor. A side flag picks the function point of the storage unit that the outdoor line reaches,
' and the outer column the pipes run along. The outdoor leg is drawn first. Then come indoor
' risers, merged into one horizontal header per distinct riser height. A vertical trunk takes the
' headers down or up to the storage unit level, and a last pipe joins the storage unit's other
' function point to that trunk.
Option Strict On

Imports Belnedex.DrawingObjects

Namespace DocumentObjects

	Partial Public Class AutoTubing_Drawing
		Inherits AutoTubing

#Region "EcoIce自動配管"
		''' <summary>
		''' Works only with the range rectangles, the offsets, the floor and the page held by the
		''' class. Every pipe repeats one pattern: it adds a Tube, adds a polyline tagged with it,
		''' sets the polyline up in refrigerant pipe mode, adds vertices, assigns the shape, then
		''' refreshes the length and redraws.
		''' </summary>
		Protected Overrides Sub EcoIceAutoTubing()
			' Any count other than one for either unit stops before anything is drawn; Or
			' evaluates both counts.
			If (_ts.OutdoorUnits.Count <> 1) Or (_ts.IceThermalStorageUnits.Count <> 1) Then
				MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 25) _
				 & vbCrLf & _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), _
				 Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Exit Sub
			End If

			Dim lastPoint As SdoPoint
			Dim tube As Tube
			Dim pl As SdoPolylineShape
			Dim ou As OutdoorUnit = _ts.OutdoorUnits.ItemAt(0)
			Dim itsu As IceThermalStorageUnit = _ts.IceThermalStorageUnits.ItemAt(0)

			Dim optimiseIuSide As Boolean = True
			Dim rangeCenter As New SdoPoint(_iuRangeRect.Left + (_iuRangeRect.Right - _iuRangeRect.Left) / 2, _iuRangeRect.Bottom + (_iuRangeRect.Top - _iuRangeRect.Bottom) / 2)
			' With equal heights the flag is True only when the outdoor unit lies left of the
			' storage unit. Otherwise it compares against the indoor range centre: outdoor X 300
			' with centre 500 gives True, X 700 gives False, and X exactly at the centre gives
			' True.
			If Math.Abs(ou.Shape.Pin.Y - itsu.Shape.Pin.Y) < 0.0001 Then
				If ou.Shape.Pin.X - itsu.Shape.Pin.X < 0 Then
					optimiseIuSide = True
				Else
					optimiseIuSide = False
				End If
			Else
				If Math.Abs(ou.Shape.Pin.X - rangeCenter.X) < 0.0001 Then
					optimiseIuSide = True
				ElseIf ou.Shape.Pin.X - rangeCenter.X < 0 Then
					optimiseIuSide = True
				ElseIf ou.Shape.Pin.X - rangeCenter.X > 0 Then
					optimiseIuSide = False
				End If
			End If

			Dim optimiseIuSideSame As Boolean = True
			' False only when the storage unit lies right of the indoor range centre.
			If itsu.Shape.Pin.X - rangeCenter.X > 0 Then optimiseIuSideSame = False

			Dim outOfRange As Boolean = False
			' Set True when the outdoor pin lies strictly inside all four edges of _iuRangeRect; a
			' pin on an edge leaves it False.
			If ou.Shape.Pin.X - _iuRangeRect.Left > 0 And _iuRangeRect.Right - ou.Shape.Pin.X > 0 And _iuRangeRect.Top - ou.Shape.Pin.Y > 0 And ou.Shape.Pin.Y - _iuRangeRect.Bottom > 0 Then outOfRange = True

			Dim outOfRangeIsu As Boolean = False
			' Tests only the X span of _iuRangeRect, not its height.
			If itsu.Shape.Pin.X - _iuRangeRect.Left > 0 And _iuRangeRect.Right - itsu.Shape.Pin.X > 0 Then outOfRangeIsu = True

			' Leftmost and rightmost edges over the outdoor, indoor and storage ranges, used as
			' outer columns that clear all three areas.
			Dim optimiseIuSideForBalanced As Double = Math.Min(Math.Min(_ouRangeRect.Left, _iuRangeRect.Left), Math.Min(_iuRangeRect.Left, _itsuRangeRect.Left))
			Dim optimiseOuSideForBalanced As Double = Math.Max(Math.Max(_ouRangeRect.Right, _iuRangeRect.Right), Math.Max(_iuRangeRect.Right, _itsuRangeRect.Right))
			Dim nextShapeIndex As Integer

			'室外機
			tube = _ts.Tubes.Add
			tube.Floor = _currentFloor
			pl = _currentPage.Shapes.AddPolyline(1)
			pl.Tag = tube
			_root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)
			pl.Vertexes.Add(ou.Shape.Pin)
			' Drops 1000 below the outdoor pin, shifted by _ouOffsetY.
			lastPoint = New SdoPoint(ou.Shape.Pin.X, ou.Shape.Pin.Y - 1000 + _ouOffsetY)
			pl.Vertexes.Add(lastPoint)
			tube.Shape = pl
			tube.RefreshLength()
			pl.Refresh()

			' Runs only when the two units differ in height, so the line detours out to the outer
			' column on the flag's side before dropping to the storage unit's level.
			If Math.Abs(ou.Shape.Pin.Y - itsu.Shape.Pin.Y) > 0.0001 Then
				tube = _ts.Tubes.Add
				tube.Floor = _currentFloor
				pl = _currentPage.Shapes.AddPolyline(1)
				pl.Tag = tube
				_root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)
				pl.Vertexes.Add(lastPoint)
				lastPoint = New SdoPoint(If(optimiseIuSide, optimiseIuSideForBalanced, optimiseOuSideForBalanced), lastPoint.Y)
				pl.Vertexes.Add(lastPoint)
				' The index resolves to function point 0 when optimiseIuSide is True and to 1
				' otherwise.
				lastPoint = New SdoPoint(lastPoint.X, itsu.Shape.FunctionPoints(1 - CInt(If(optimiseIuSide, 1, 0))).Location.Y - 1000 + _ouOffsetY)
				pl.Vertexes.Add(lastPoint)
				tube.Shape = pl
				tube.RefreshLength()
				pl.Refresh()

			End If

			'IsuとOu間距離を接続前に取得
			tube = _ts.Tubes.Add
			tube.Floor = _currentFloor
			pl = _currentPage.Shapes.AddPolyline(1)
			pl.Tag = tube
			_root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)
			pl.Vertexes.Add(lastPoint)
			' Finishes the outdoor line horizontally to that same function point, then vertically
			' onto it.
			lastPoint = New SdoPoint(itsu.Shape.FunctionPoints(1 - CInt(If(optimiseIuSide, 1, 0))).Location.X, lastPoint.Y)
			pl.Vertexes.Add(lastPoint)
			lastPoint = New SdoPoint(lastPoint.X, itsu.Shape.FunctionPoints(1 - CInt(If(optimiseIuSide, 1, 0))).Location.Y)
			pl.Vertexes.Add(lastPoint)
			tube.Shape = pl
			tube.RefreshLength()
			pl.Refresh()

			nextShapeIndex = 1 - CInt(If(optimiseIuSide, 0, 1))

			'室内機
			'室外機と氷蓄熱装置の配管を繋げるために高さが近い室内機の配管をシフトさせて対応する必要あり
			Dim heightAfterOverlapShift As New SortedList(Of Double, Double)
			' Each indoor unit gets a riser 1000 above its pin, less _iuOffsetY.
			For Each iu As IndoorUnit In _ts.IndoorUnits
				tube = _ts.Tubes.Add
				tube.Floor = _currentFloor
				pl = _currentPage.Shapes.AddPolyline(1)
				pl.Tag = tube
				_root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)
				pl.Vertexes.Add(iu.Shape.Pin)
				lastPoint = New SdoPoint(iu.Shape.Pin.X, iu.Shape.Pin.Y + 1000 - _iuOffsetY)
				pl.Vertexes.Add(lastPoint)
				tube.Shape = pl
				tube.RefreshLength()
				pl.Refresh()

				'Y座標ごとにX座標の大まかな位置調整
				If Not heightAfterOverlapShift.ContainsKey(lastPoint.Y) Then
					heightAfterOverlapShift.Add(lastPoint.Y, lastPoint.X)
				Else
					If optimiseIuSide Then
						If optimiseIuSide = optimiseIuSideSame And Not outOfRangeIsu And Not outOfRange Then
							If lastPoint.X > heightAfterOverlapShift(lastPoint.Y) Then heightAfterOverlapShift(lastPoint.Y) = lastPoint.X
						Else
							If lastPoint.X < heightAfterOverlapShift(lastPoint.Y) Then heightAfterOverlapShift(lastPoint.Y) = lastPoint.X
						End If
					Else
						If optimiseIuSide = optimiseIuSideSame And Not outOfRangeIsu And Not outOfRange Then
							If lastPoint.X < heightAfterOverlapShift(lastPoint.Y) Then heightAfterOverlapShift(lastPoint.Y) = lastPoint.X
						Else
							If lastPoint.X > heightAfterOverlapShift(lastPoint.Y) Then heightAfterOverlapShift(lastPoint.Y) = lastPoint.X
						End If
					End If
				End If
			Next

			' SortedList keeps heights ascending, so index 0 is the lowest header.
			For i As Integer = 0 To heightAfterOverlapShift.Count - 1
				tube = _ts.Tubes.Add
				tube.Floor = _currentFloor
				pl = _currentPage.Shapes.AddPolyline(1)
				pl.Tag = tube
				_root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)
				pl.Vertexes.Add(heightAfterOverlapShift.Values(i), heightAfterOverlapShift.Keys(i))
				' When the flag agrees with the storage unit's side and neither unit lies within
				' the indoor range, the header ends at the indoor range edge on that side.
				' Otherwise it ends at the outer column opposite the flag.
				If optimiseIuSide = optimiseIuSideSame And Not outOfRangeIsu And Not outOfRange Then
					pl.Vertexes.Add(If(optimiseIuSideSame, _iuRangeRect.Left, _iuRangeRect.Right), heightAfterOverlapShift.Keys(i))
				Else
					pl.Vertexes.Add(If(optimiseIuSide, optimiseOuSideForBalanced, optimiseIuSideForBalanced), heightAfterOverlapShift.Keys(i))
				End If
				tube.Shape = pl
				tube.RefreshLength()
				pl.Refresh()
			Next

			'氷蓄熱装置
			'オーバーラップした室内機と高さを同じするため
			If itsu.Shape.Pin.Y >= heightAfterOverlapShift.Keys(0) And itsu.Shape.Pin.Y <= heightAfterOverlapShift.Keys(heightAfterOverlapShift.Count - 1) Then
				For i As Integer = 0 To 1
					nextShapeIndex = If(i = 0, 0, heightAfterOverlapShift.Count - 1)
					tube = _ts.Tubes.Add
					tube.Floor = _currentFloor
					pl = _currentPage.Shapes.AddPolyline(1)
					pl.Tag = tube
					_root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)
					If optimiseIuSide = optimiseIuSideSame And Not outOfRangeIsu And Not outOfRange Then
						pl.Vertexes.Add(If(optimiseIuSideSame, _iuRangeRect.Left, _iuRangeRect.Right), heightAfterOverlapShift.Keys(nextShapeIndex))
						pl.Vertexes.Add(If(optimiseIuSideSame, _iuRangeRect.Left, _iuRangeRect.Right), _itsuRangeRect.Bottom + _ouOffsetY)
					Else
						pl.Vertexes.Add(If(optimiseIuSide, optimiseOuSideForBalanced, optimiseIuSideForBalanced), heightAfterOverlapShift.Keys(nextShapeIndex))
						pl.Vertexes.Add(If(optimiseIuSide, optimiseOuSideForBalanced, optimiseIuSideForBalanced), _itsuRangeRect.Bottom + _ouOffsetY)
					End If
					tube.Shape = pl
					tube.RefreshLength()
					pl.Refresh()
				Next

			Else
				nextShapeIndex = 0
				' Starts from the header farthest from the storage range bottom, so a single
				' vertical crosses every header height.
				If _itsuRangeRect.Bottom < heightAfterOverlapShift.Keys(nextShapeIndex) Then nextShapeIndex = heightAfterOverlapShift.Count - 1
				tube = _ts.Tubes.Add
				tube.Floor = _currentFloor
				pl = _currentPage.Shapes.AddPolyline(1)
				pl.Tag = tube
				_root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)
				If optimiseIuSide = optimiseIuSideSame And Not outOfRangeIsu And Not outOfRange Then
					'新たに配管を作りiceThermalStorageUnit配置側に寄せその下を横に繋げる
					pl.Vertexes.Add(If(optimiseIuSideSame, _iuRangeRect.Left, _iuRangeRect.Right), heightAfterOverlapShift.Keys(nextShapeIndex))
					pl.Vertexes.Add(If(optimiseIuSideSame, _iuRangeRect.Left, _iuRangeRect.Right), _itsuRangeRect.Bottom + _ouOffsetY)
				Else
					'最も近い下のY座標を室内機リストから取得し、それに合わせて中央に向ける
					pl.Vertexes.Add(If(optimiseIuSide, optimiseOuSideForBalanced, optimiseIuSideForBalanced), heightAfterOverlapShift.Keys(nextShapeIndex))
					pl.Vertexes.Add(If(optimiseIuSide, optimiseOuSideForBalanced, optimiseIuSideForBalanced), _itsuRangeRect.Bottom + _ouOffsetY)
				End If
				tube.Shape = pl
				tube.RefreshLength()
				pl.Refresh()

			End If
			' Uses the storage unit's other function point (1 when optimiseIuSide, 0 otherwise),
			' drops to the storage level and runs across to the same column the trunk used.
			tube = _ts.Tubes.Add
			tube.Floor = _currentFloor
			pl = _currentPage.Shapes.AddPolyline(1)
			pl.Tag = tube
			_root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)
			pl.Vertexes.Add(itsu.Shape.FunctionPoints(1 - CInt(If(optimiseIuSide, 0, 1))).Location.X, itsu.Shape.FunctionPoints(1 - CInt(If(optimiseIuSide, 0, 1))).Location.Y)
			pl.Vertexes.Add(itsu.Shape.FunctionPoints(1 - CInt(If(optimiseIuSide, 0, 1))).Location.X, _itsuRangeRect.Bottom + _ouOffsetY)
			If optimiseIuSide = optimiseIuSideSame And Not outOfRangeIsu And Not outOfRange Then
				pl.Vertexes.Add(If(optimiseIuSideSame, _iuRangeRect.Left, _iuRangeRect.Right), _itsuRangeRect.Bottom + _ouOffsetY)
			Else
				pl.Vertexes.Add(If(optimiseIuSide, optimiseOuSideForBalanced, optimiseIuSideForBalanced), _itsuRangeRect.Bottom + _ouOffsetY)
			End If
			tube.Shape = pl
			tube.RefreshLength()
			pl.Refresh()

		End Sub
#End Region

	End Class

End Namespace
