' Draws two refrigerant tubes from a pair of outdoor units to the first indoor unit. Each tube is
' a right-angle polyline that starts at an outdoor unit pin and ends at one of the indoor unit's
' two connection points. The outdoor unit that sorts first gets connection point 0, and the other
' gets point 1. The vertices in between depend on the indoor and outdoor range rectangles and the
' offset fields.
Imports System.Windows.Forms
Imports Lorvolin.Sdo.PpgGlobalModule
Imports Lorvolin.DocumentObjects

Imports Belnedex.DrawingObjects
Imports Belnedex.BaseCollections
Imports Belnedex.CadDrawing.O19_12


Namespace DocumentObjects
Partial Public Class AutoTubing


#Region "メンバー変数"
	'管理情報

#End Region

#Region "トリプルツイン自動配管"
	'======================================================
	' トリプルツイン自動配管
	'======================================================
	Protected Overridable Sub GHPTwinAutoTubing()


		Dim iuPinFront As SdoPoint

		iuPinFront = New SdoPoint(0, 0)
		'室内機
		Dim iu As IndoorUnit = _ts.IndoorUnits.ItemAt(0)

		Dim t As Tube
		Dim pl As SdoPolylineShape
		' These stay Nothing unless there are exactly two outdoor units.
		Dim ou0 As OutdoorUnit = Nothing ' Outdoor(0)
		Dim ou1 As OutdoorUnit = Nothing ' Outdoor(1)
		Dim leftBaseX As Double
		Dim rightBaseX As Double

		' 室外機が２分岐の並列時
		If _ts.OutdoorUnits.Count = 2 Then
			' X座標が同じ場合がある。その場合はY座標を比較する
			If Math.Abs(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.X - _ts.OutdoorUnits.ItemAt(1).Shape.Pin.X) < 0.0001 Then
				' Y座標が小さい方を優先してOutdoor0とする
				Dim ad As Integer = If(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.Y < _ts.OutdoorUnits.ItemAt(1).Shape.Pin.Y, 0, 1)
				' Where the X values match within 0.0001, the lower Y comes first. For example,
				' pins at Y 30 and Y 10 give ad = 1, so item 1 becomes ou0.
				ou0 = _ts.OutdoorUnits.ItemAt(ad)
				ou1 = _ts.OutdoorUnits.ItemAt(1 - ad)
			Else
				' X座標が小さい方を優先してOutdoor0とする
				Dim ad As Integer = If(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.X < _ts.OutdoorUnits.ItemAt(1).Shape.Pin.X, 0, 1)
				' Otherwise the smaller X comes first. For example, X 50 and X 200 make the unit
				' at X 50 ou0.
				ou0 = _ts.OutdoorUnits.ItemAt(ad)
				ou1 = _ts.OutdoorUnits.ItemAt(1 - ad)
			End If
		End If

		' These are the outer detour columns, taken from both ranges. For example, range lefts of
		' 100 and 80 give 80.
		leftBaseX = Math.Min(_iuRangeRect.Left, _ouRangeRect.Left)
		rightBaseX = Math.Max(_iuRangeRect.Right, _ouRangeRect.Right)


		t = _ts.Tubes.Add
		pl = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
		' The tube and its shape reference each other, through Tag and through Shape.
		pl.Tag = t
		t.Shape = pl
		_root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)
		pl.Vertexes.Add(ou0.Shape.Pin)


		'*************************************************************************
		' 屋外機の範囲に室内機がないか
		'*************************************************************************
		If iu.Shape.Pin.Y < _ouRangeRect.Bottom And Math.Abs(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.X - _ts.OutdoorUnits.ItemAt(1).Shape.Pin.X) > 0.0001 Then
			' This is the direct route, taken when the indoor unit is above the outdoor range
			' bottom and the two units are in different columns. The horizontal run sits at the
			' indoor range top only when the outdoor range does not extend further left.
			If _ouRangeRect.Left >= _iuRangeRect.Left Then
				pl.Vertexes.Add(ou0.Shape.Pin.X, _iuRangeRect.Top)
				pl.Vertexes.Add(iu.Shape.FunctionPoints(0).Location.X, _iuRangeRect.Top)
			Else
				pl.Vertexes.Add(ou0.Shape.Pin.X, (iu.Shape.Pin.Y + 100) - (_iuOffsetY))
				pl.Vertexes.Add(iu.Shape.FunctionPoints(0).Location.X, (iu.Shape.Pin.Y + 100) - (_iuOffsetY))
			End If
		Else
			' Otherwise the tube leaves the outdoor unit, moves out to the leftmost column, and
			' then comes across at the indoor level.
			pl.Vertexes.Add(ou0.Shape.Pin.X, (ou0.Shape.Pin.Y - 100) + (_ouOffsetY))
			pl.Vertexes.Add(leftBaseX, (ou0.Shape.Pin.Y - 100) + (_ouOffsetY))
			pl.Vertexes.Add(leftBaseX, (iu.Shape.Pin.Y + 100) - (_iuOffsetY))
			pl.Vertexes.Add(iu.Shape.FunctionPoints(0).Location.X, (iu.Shape.Pin.Y + 100) - (_iuOffsetY))
		End If

		' 室内接続口に接続
		pl.Vertexes.Add(iu.Shape.FunctionPoints(0).Location.X, iu.Shape.FunctionPoints(0).Location.Y)

		' Refresh runs only once all vertices have been added.
		pl.Refresh()

		t = _ts.Tubes.Add
		pl = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
		pl.Tag = t
		t.Shape = pl
		_root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(pl, InputModeTypes.冷媒配管, 0)
		pl.Vertexes.Add(ou1.Shape.Pin)

		'*************************************************************************
		' 屋外機より右に室内機がある
		'*************************************************************************
		If iu.Shape.Pin.Y < _ouRangeRect.Bottom And Math.Abs(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.X - _ts.OutdoorUnits.ItemAt(1).Shape.Pin.X) > 0.0001 Then
			' This mirrors the first tube, checking the right edges instead.
			If _ouRangeRect.Right <= _iuRangeRect.Right Then
				pl.Vertexes.Add(ou1.Shape.Pin.X, _iuRangeRect.Top)
				pl.Vertexes.Add(iu.Shape.FunctionPoints(1).Location.X, _iuRangeRect.Top)
			Else
				pl.Vertexes.Add(ou1.Shape.Pin.X, (iu.Shape.Pin.Y + 100) - (_iuOffsetY))
				pl.Vertexes.Add(iu.Shape.FunctionPoints(1).Location.X, (iu.Shape.Pin.Y + 100) - (_iuOffsetY))
			End If
		Else
			' The detour uses the rightmost column, so this tube stays on the opposite side from
			' the first.
			pl.Vertexes.Add(ou1.Shape.Pin.X, (ou1.Shape.Pin.Y - 100) + (_ouOffsetY))
			pl.Vertexes.Add(rightBaseX, (ou1.Shape.Pin.Y - 100) + (_ouOffsetY))
			pl.Vertexes.Add(rightBaseX, (iu.Shape.Pin.Y + 100) - (_iuOffsetY))
			pl.Vertexes.Add(iu.Shape.FunctionPoints(1).Location.X, (iu.Shape.Pin.Y + 100) - (_iuOffsetY))
		End If

		' 室内接続口に接続
		pl.Vertexes.Add(iu.Shape.FunctionPoints(1).Location.X, iu.Shape.FunctionPoints(1).Location.Y)
		pl.Refresh()

	End Sub
#End Region

End Class
End Namespace
