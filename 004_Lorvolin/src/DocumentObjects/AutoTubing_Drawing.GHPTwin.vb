' Draws the two refrigerant tubes of a twin layout, one from each of two outdoor units to the
' first indoor unit. The outdoor unit further left, or the lower-Y one when both share an X,
' becomes the main unit and is piped to indoor function point 0. The other unit is piped to
' function point 1. Each tube is added to _ts.Tubes and given a new polyline on the current page,
' tagged back to the tube. Its vertices are filled in, then the shape is assigned and its length
' and drawing are refreshed.
Option Explicit On

Imports Lorvolin.PpgGlobalModule
Imports Belnedex.DrawingObjects
Imports Belnedex.CadRuntime.O19_12.Drawing
Imports Belnedex.CadDrawing.O19_12.Drawing
Imports Belnedex.CadDrawing.O19_12.Document
Imports Belnedex.CadDrawing.O19_12.Component
Imports Belnedex.BaseCollections

Namespace DocumentObjects
Partial Public Class AutoTubing_Drawing
    Inherits AutoTubing

    ' ツイン自動配管
    Protected Overrides Sub GHPTwinAutoTubing()
        ' 変数定義
        Dim inPt As SdoPoint
        Dim inTube As Tube
        Dim inPlShape As SdoPolylineShape
        Dim inIu As IndoorUnit
        Dim inMainOu As OutdoorUnit = Nothing
        Dim inSubOu As OutdoorUnit = Nothing
        Dim inLeft As Double
        Dim inRight As Double
        Dim inMainIdx As Integer

        inPt = New SdoPoint(0, 0)           ' 座標
        inIu = _ts.IndoorUnits.ItemAt(0)    ' 屋内機
        ' 左右の室外機確定
        If _ts.OutdoorUnits.Count = 2 Then
            ' The main and sub units are assigned only when exactly two outdoor units exist. Pins
            ' within 0.0001 in X count as stacked and are compared by Y. For example, pins at
            ' X=500 and X=200 make index 1 the main unit.
            inMainIdx = 0
            If Math.Abs(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.X - _ts.OutdoorUnits.ItemAt(1).Shape.Pin.X) < 0.0001 Then
                inMainIdx = If(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.Y < _ts.OutdoorUnits.ItemAt(1).Shape.Pin.Y, 0, 1)
            Else
                inMainIdx = If(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.X < _ts.OutdoorUnits.ItemAt(1).Shape.Pin.X, 0, 1)
            End If
            inMainOu = _ts.OutdoorUnits.ItemAt(inMainIdx)
            ' Because there are only indexes 0 and 1, subtracting from 1 gives the other unit.
            inSubOu = _ts.OutdoorUnits.ItemAt(1 - inMainIdx)
        End If

        ' 外枠座標設定
        inLeft = Math.Min(_iuRangeRect.Left, _ouRangeRect.Left)
        ' inLeft and inRight span both the indoor and outdoor ranges, so the detour routes below
        ' stay outside every unit.
        inRight = Math.Max(_iuRangeRect.Right, _ouRangeRect.Right)

        inTube = _ts.Tubes.Add()
        inTube.Floor = _currentFloor
        inPlShape = _currentPage.Shapes.AddPolyline(1)
        inPlShape.Tag = inTube
        ' The polyline is tagged with its tube and set up in refrigerant-tube input mode before
        ' any vertex is added.
        _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(inPlShape, InputModeTypes.冷媒配管, 0)       '<--2022.10.27 最終配管座標修正

        ' 座標確定
        inPlShape.Vertexes.Add(inMainOu.Shape.Pin)

        ' The direct route is used when the indoor pin Y is below the outdoor range bottom and the
        ' two outdoor units are not stacked. Otherwise the detour route runs around the outer
        ' edge.
        If inIu.Shape.Pin.Y < _ouRangeRect.Bottom And Math.Abs(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.X - _ts.OutdoorUnits.ItemAt(1).Shape.Pin.X) > 0.0001 Then

            ' If the outdoor range starts at or right of the indoor range, the horizontal run lies
            ' on the indoor range top. Otherwise it lies 1000 past the indoor pin, less
            ' _iuOffsetY.
            If _ouRangeRect.Left >= _iuRangeRect.Left Then
                inPlShape.Vertexes.Add(inMainOu.Shape.Pin.X, _iuRangeRect.Top)
                inPlShape.Vertexes.Add(inIu.Shape.FunctionPoints(0).Location.X, _iuRangeRect.Top)
            Else
                inPlShape.Vertexes.Add(inMainOu.Shape.Pin.X, inIu.Shape.Pin.Y + 1000.0# - _iuOffsetY)
                inPlShape.Vertexes.Add(inIu.Shape.FunctionPoints(0).Location.X, inIu.Shape.Pin.Y + 1000.0# - _iuOffsetY)
            End If

        Else
            ' The detour steps 1000 from the outdoor pin, adjusted by _ouOffsetY, then goes out to
            ' inLeft and across at the indoor level. For example, a pin Y of 5000 with a zero
            ' offset gives a run at 4000.
            inPlShape.Vertexes.Add(inMainOu.Shape.Pin.X, inMainOu.Shape.Pin.Y - 1000.0# + _ouOffsetY)
            inPlShape.Vertexes.Add(inLeft, inMainOu.Shape.Pin.Y - 1000.0# + _ouOffsetY)
            inPlShape.Vertexes.Add(inLeft, inIu.Shape.Pin.Y + 1000.0# - _iuOffsetY)
            inPlShape.Vertexes.Add(inIu.Shape.FunctionPoints(0).Location.X, inIu.Shape.Pin.Y + 1000.0# - _iuOffsetY)
        End If

        ' The route always ends exactly on the function point.
        inPlShape.Vertexes.Add(inIu.Shape.FunctionPoints(0).Location.X, inIu.Shape.FunctionPoints(0).Location.Y)

        inTube.Shape = inPlShape
        inTube.RefreshLength()
        inPlShape.Refresh()

        ' The second tube mirrors the first for the sub unit, using function point 1 and the
        ' right-hand edges.
        inTube = _ts.Tubes.Add()
        inTube.Floor = _currentFloor
        inPlShape = _currentPage.Shapes.AddPolyline(1)
        inPlShape.Tag = inTube
        _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(inPlShape, InputModeTypes.冷媒配管, 0)       '<--2022.10.27 最終配管座標修正

        ' 座標確定
        inPlShape.Vertexes.Add(inSubOu.Shape.Pin)

        If inIu.Shape.Pin.Y < _ouRangeRect.Bottom And Math.Abs(_ts.OutdoorUnits.ItemAt(0).Shape.Pin.X - _ts.OutdoorUnits.ItemAt(1).Shape.Pin.X) > 0.0001 Then
            If _ouRangeRect.Right <= _iuRangeRect.Right Then
                inPlShape.Vertexes.Add(inSubOu.Shape.Pin.X, _iuRangeRect.Top)
                inPlShape.Vertexes.Add(inIu.Shape.FunctionPoints(1).Location.X, _iuRangeRect.Top)
            Else
                inPlShape.Vertexes.Add(inSubOu.Shape.Pin.X, inIu.Shape.Pin.Y + 1000.0# - _iuOffsetY)
                inPlShape.Vertexes.Add(inIu.Shape.FunctionPoints(1).Location.X, inIu.Shape.Pin.Y + 1000.0# - _iuOffsetY)
            End If

        Else
            inPlShape.Vertexes.Add(inSubOu.Shape.Pin.X, inSubOu.Shape.Pin.Y - 1000.0# + _ouOffsetY)
            ' This detour runs along inRight, mirroring the main tube's left-side path.
            inPlShape.Vertexes.Add(inRight, inSubOu.Shape.Pin.Y - 1000.0# + _ouOffsetY)
            inPlShape.Vertexes.Add(inRight, inIu.Shape.Pin.Y + 1000.0# - _iuOffsetY)
            inPlShape.Vertexes.Add(inIu.Shape.FunctionPoints(1).Location.X, inIu.Shape.Pin.Y + 1000.0# - _iuOffsetY)
        End If

        inPlShape.Vertexes.Add(inIu.Shape.FunctionPoints(1).Location.X, inIu.Shape.FunctionPoints(1).Location.Y)

        inTube.Shape = inPlShape
        inTube.RefreshLength()
        inPlShape.Refresh()
    End Sub

End Class
End Namespace
