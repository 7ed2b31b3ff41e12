' Draws the live preview while a set of shapes is dragged or pasted, snapping the whole move to
' nearby points. DrawMovingPasteShapes collects candidate points from each moved shape, shifted by
' the raw mouse delta, and runs SearchPoint on each. It picks one best hit and turns it into a
' single correction for the whole move, then searches again at the corrected positions before
' drawing the shapes and their snap marks. It can also record which line tips landed on connect
' points. DrawSnapMark, DrawPoleLine and DrawConnectPointGuideLine draw overlay marks on the
' device graphics. The remaining routines draw the selection frame, copy the back device onto the
' front one, repaint the window control and convert a pixel margin into a world-space search
' rectangle.
Option Explicit On
Option Strict On

Imports System.Math
Imports System.Drawing.Imaging
Imports System.Collections.Generic
Imports Belnedex.DrawingObjects.SdoSnap

Partial Public NotInheritable Class SdoPage
    Implements IDisposable


#Region "メンバー変数 作画関係"


#End Region

#Region "関連付けられたテスト用ビットマップデータ"

#End Region

#Region "全体移動描画"
    ''' <summary>
    ''' Returns True only when the moved shapes were drawn. mouseMoveLocation is passed ByRef and is
    ''' rewritten at the end with the snapped position. lineTipConnectionInfoDic is an output that
    ''' is cleared and then refilled on every call.
    ''' </summary>
    Public Function DrawMovingPasteShapes(ByVal d As SdoMouseActionDrawArgs, _
                        ByVal shapes As SdoShapeCollection, _
                         ByVal mouseDownLocation As SdoPoint, _
                        ByRef mouseMoveLocation As SdoPoint, _
                        ByVal lineTipConnectionInfoDic As Dictionary(Of SdoShape, SdoLineTipConnectionInfo())) As Boolean
        Dim r As Boolean = False
        ' Raw drag delta in world units; snapping may later add a correction to it.
        Dim x As Double = mouseMoveLocation.X - mouseDownLocation.X
        Dim y As Double = mouseMoveLocation.Y - mouseDownLocation.Y
        Dim lineIndexDic As Dictionary(Of SdoShape, Integer())
        Dim pntDatas As List(Of SdoSearchPointDatas)
        Dim foundPointDatas As List(Of SdoSearchFoundPointDatas)
        Dim lineTipSearch As Boolean

        ' Cleared before any early exit, so entries from an earlier mouse move never outlive this
        ' call, even when shapes is Nothing or empty.
        lineTipConnectionInfoDic.Clear()
        If shapes IsNot Nothing AndAlso shapes.Count <> 0 Then

            lineTipSearch = False
            lineIndexDic = New Dictionary(Of SdoShape, Integer())
            pntDatas = New List(Of SdoSearchPointDatas)
            foundPointDatas = New List(Of SdoSearchFoundPointDatas)

            ' With point search disabled no candidates are built, lineTipSearch stays False and
            ' the shapes move by the raw delta with no marks.
            If ActionSearchPointEnabled Then
                ' Template for candidates that must not look for right-angle connect points; each
                ' candidate copies it after SearchPoint has been set.
                Dim spdatm1 As New SdoSearchPointDatas
                With spdatm1
                    .SearchPrevPoint = New SdoPoint
                    .SearchPrevPointFlag = False
                    .SearchPoint = New SdoPoint
                    .RightAngleActionMode = False
                    .NormalPointSearch = True
                    .GridLineSearch = True
                    .FunctionPointSearch = True
                    .RightAngleNearConnectPointSearch = False
                    .FunctionPointType = SdoFunctionPointTypes.ConnectPoint
                    .AllowSnaps = If(Root Is Nothing, Nothing, Root.AllowSnaps)
                End With
                ' Second template, differing only in RightAngleNearConnectPointSearch = True; it
                ' is used for line endpoints and connect points.
                Dim spdatm2 As New SdoSearchPointDatas
                With spdatm2
                    .SearchPrevPoint = New SdoPoint
                    .SearchPrevPointFlag = False
                    .SearchPoint = New SdoPoint
                    .RightAngleActionMode = False
                    .NormalPointSearch = True
                    .GridLineSearch = True
                    .FunctionPointSearch = True
                    .RightAngleNearConnectPointSearch = True
                    .FunctionPointType = SdoFunctionPointTypes.ConnectPoint
                    .AllowSnaps = If(Root Is Nothing, Nothing, Root.AllowSnaps)
                End With

                For Each shp As SdoShape In shapes
                    Dim startpcnt As Integer
                    Dim spdat As SdoSearchPointDatas
                    Dim spdat2 As SdoSearchPointDatas
                    ' Index of this shape's first candidate; together with pntDatas.Count - 1 it
                    ' gives an inclusive range, stored below for line shapes.
                    startpcnt = pntDatas.Count
                    ' Skips the geometric points of a child shape unless it is ParentAsync and its
                    ' parent is not part of the moved set. Connect points further down are still
                    ' collected for skipped shapes.
                    If shp.ParentShapeKey <> -1 AndAlso Not (shp.ParentAsync AndAlso Not shapes.Contains(shp.ParentShapeKey)) Then
                    Else
                        Select Case shp.ShapeType
                            Case SdoShapeTypes.線分
                                ' Both endpoints and the midpoint need at least two work points; a
                                ' shorter line adds nothing here.
                                If shp.WorkDatas.Count >= 2 Then
                                    If (shp.NonSnapFlags And SdoShapeNonSnapFlags.端点) <> 0 Then
                                    Else
                                        spdatm2.SearchPoint = shp.WorkDatas.Item(0)
                                        spdatm2.SearchPoint.Offset(x, y)
                                        spdat = New SdoSearchPointDatas(spdatm2)
                                        spdat.FunctionPointSearch = True
                                        pntDatas.Add(spdat)
                                    End If
                                    If (shp.NonSnapFlags And SdoShapeNonSnapFlags.中点) <> 0 Then
                                    Else
                                        ' The midpoint is taken between work points 0 and 1 only,
                                        ' not between the first and last points.
                                        spdatm2.SearchPoint = SdoTools.GetMiddlePoint(shp.WorkDatas.Item(0), shp.WorkDatas.Item(1))
                                        spdatm2.SearchPoint.Offset(x, y)
                                        spdat = New SdoSearchPointDatas(spdatm2)
                                        ' Midpoints are marked FunctionPointSearch = False, so
                                        ' they never count as line tips when connections are
                                        ' recorded later.
                                        spdat.FunctionPointSearch = False
                                        pntDatas.Add(spdat)
                                    End If
                                    If (shp.NonSnapFlags And SdoShapeNonSnapFlags.端点) <> 0 Then
                                    Else
                                        spdatm2.SearchPoint = shp.WorkDatas.Item(shp.WorkDatas.Count - 1)
                                        spdatm2.SearchPoint.Offset(x, y)
                                        spdat = New SdoSearchPointDatas(spdatm2)
                                        spdat.FunctionPointSearch = True
                                        pntDatas.Add(spdat)
                                    End If
                                End If

                            ' Polylines add their ends as tip candidates and, under the 交点 flag,
                            ' their interior vertices at indices 1 to Count - 2. With exactly two
                            ' points the interior loop runs zero times.
                            Case SdoShapeTypes.ポリライン, SdoShapeTypes.直角ポリライン
                                If shp.WorkDatas.Count >= 2 Then
                                    If (shp.NonSnapFlags And SdoShapeNonSnapFlags.端点) <> 0 Then
                                    Else
                                        spdatm2.SearchPoint = shp.WorkDatas.Item(0)
                                        spdatm2.SearchPoint.Offset(x, y)
                                        spdat = New SdoSearchPointDatas(spdatm2)
                                        spdat.FunctionPointSearch = True
                                        pntDatas.Add(spdat)
                                    End If
                                    If (shp.NonSnapFlags And SdoShapeNonSnapFlags.交点) <> 0 Then
                                    Else
                                        For i As Integer = 1 To shp.WorkDatas.Count - 2
                                            spdatm2.SearchPoint = shp.WorkDatas.Item(i)
                                            spdatm2.SearchPoint.Offset(x, y)
                                            spdat = New SdoSearchPointDatas(spdatm2)
                                            spdat.FunctionPointSearch = False
                                            pntDatas.Add(spdat)
                                        Next
                                    End If
                                    If (shp.NonSnapFlags And SdoShapeNonSnapFlags.端点) <> 0 Then
                                    Else
                                        spdatm2.SearchPoint = shp.WorkDatas.Item(shp.WorkDatas.Count - 1)
                                        spdatm2.SearchPoint.Offset(x, y)
                                        spdat = New SdoSearchPointDatas(spdatm2)
                                        spdat.FunctionPointSearch = True
                                        pntDatas.Add(spdat)
                                    End If
                                End If

                            ' Every vertex of a 領域 is a candidate, built from the template without
                            ' the right-angle connect-point search.
                            Case SdoShapeTypes.領域
                                If (shp.NonSnapFlags And SdoShapeNonSnapFlags.交点) <> 0 Then
                                Else
                                    For i As Integer = 0 To shp.WorkDatas.Count - 1
                                        spdatm1.SearchPoint = shp.WorkDatas.Item(i)
                                        spdatm1.SearchPoint.Offset(x, y)

                                        spdat = New SdoSearchPointDatas(spdatm1)
                                        spdat.FunctionPointSearch = False
                                        pntDatas.Add(spdat)
                                    Next
                                End If

                            Case SdoShapeTypes.スプライン
                                ' The guard on Count < 2 also protects the loop below: its step is
                                ' Count - 1 and would be zero for a single point.
                                If (shp.NonSnapFlags And SdoShapeNonSnapFlags.端点) <> 0 OrElse shp.WorkDatas.Count < 2 Then
                                Else
                                    ' Stepping by Count - 1 visits only the first and last work
                                    ' points; for example, 5 points give indices 0 and 4.
                                    For i As Integer = 0 To shp.WorkDatas.Count - 1 Step shp.WorkDatas.Count - 1
                                        spdatm2.SearchPoint = shp.WorkDatas.Item(i)
                                        spdatm2.SearchPoint.Offset(x, y)

                                        spdat = New SdoSearchPointDatas(spdatm2)
                                        spdat.FunctionPointSearch = True
                                        pntDatas.Add(spdat)
                                    Next
                                End If

                            Case SdoShapeTypes.円弧
                                ' For an arc, the center handle is governed by the 中心点 flag and
                                ' every other edit handle by the 中点 flag.
                                If shp.EditHandles IsNot Nothing Then
                                    For i As Integer = 0 To shp.EditHandles.Count - 1
                                        If shp.EditHandles.Item(i).HandleType = SdoShapeEditHandleTypes.中心点 Then
                                            If (shp.NonSnapFlags And SdoShapeNonSnapFlags.中心点) <> 0 Then
                                            Else
                                                spdatm1.SearchPoint = shp.EditHandles.Item(i).Point
                                                spdatm1.SearchPoint.Offset(x, y)

                                                spdat = New SdoSearchPointDatas(spdatm1)
                                                spdat.FunctionPointSearch = False
                                                pntDatas.Add(spdat)
                                            End If
                                        Else
                                            If (shp.NonSnapFlags And SdoShapeNonSnapFlags.中点) <> 0 Then
                                            Else
                                                spdatm1.SearchPoint = shp.EditHandles(i).Point
                                                spdatm1.SearchPoint.Offset(x, y)

                                                spdat = New SdoSearchPointDatas(spdatm1)
                                                spdat.FunctionPointSearch = False
                                                pntDatas.Add(spdat)
                                            End If
                                        End If
                                    Next
                                End If

                            Case SdoShapeTypes.円
                                If (shp.NonSnapFlags And SdoShapeNonSnapFlags.中心点) <> 0 Then
                                Else
                                    spdatm1.SearchPoint = shp.Center
                                    spdatm1.SearchPoint.Offset(x, y)

                                    spdat = New SdoSearchPointDatas(spdatm1)
                                    spdat.FunctionPointSearch = False
                                    pntDatas.Add(spdat)
                                End If
                                If (shp.NonSnapFlags And SdoShapeNonSnapFlags.中点) <> 0 Then
                                Else
                                    ' Samples every (Count \ 8)-th work point around the circle;
                                    ' for example, 64 work points give step 8 and indices 0, 8, …
                                    ' 56, which is eight points.
                                    For i As Integer = 0 To shp.WorkDatas.Count - 1 Step shp.WorkDatas.Count \ 8
                                        spdatm1.SearchPoint = shp.WorkDatas.Item(i)
                                        spdatm1.SearchPoint.Offset(x, y)

                                        spdat = New SdoSearchPointDatas(spdatm1)
                                        spdat.FunctionPointSearch = False
                                        pntDatas.Add(spdat)
                                    Next
                                End If

                            Case SdoShapeTypes.楕円
                                If (shp.NonSnapFlags And SdoShapeNonSnapFlags.中心点) <> 0 Then
                                Else
                                    ' The ellipse center is the pin shifted by the CenterMiddle
                                    ' pin offset, rather than a Center property.
                                    spdatm1.SearchPoint = shp.Pin
                                    spdatm1.SearchPoint.Offset(shp.GetPinOffset(SdoShapePinTypes.CenterMiddle))
                                    spdatm1.SearchPoint.Offset(x, y)

                                    spdat = New SdoSearchPointDatas(spdatm1)
                                    spdat.FunctionPointSearch = False
                                    pntDatas.Add(spdat)

                                End If
                                If (shp.NonSnapFlags And SdoShapeNonSnapFlags.中点) <> 0 Then
                                Else
                                    For i As Integer = 0 To shp.WorkDatas.Count - 1 Step shp.WorkDatas.Count \ 8
                                        spdatm1.SearchPoint = shp.WorkDatas.Item(i)
                                        spdatm1.SearchPoint.Offset(x, y)

                                        spdat = New SdoSearchPointDatas(spdatm1)
                                        spdat.FunctionPointSearch = False
                                        pntDatas.Add(spdat)
                                    Next
                                End If

                            Case SdoShapeTypes.長方形, SdoShapeTypes.テキスト, SdoShapeTypes.イメージ, SdoShapeTypes.グループ
                                Dim pinType As SdoShapePinTypes

                                ' Walks the nine pin positions: four corners, four edge midpoints
                                ' and the center. Each group is gated by its own flag: corners by
                                ' 端点, edge midpoints by 中点 and the center by 中心点.
                                For i As Integer = 0 To 8
                                    ' A default value so pinType is always assigned before the
                                    ' Select below, even though every i from 0 to 8 has a case.
                                    pinType = SdoShapePinTypes.LeftBottom
                                    Select Case i
                                        Case 0
                                            pinType = SdoShapePinTypes.LeftBottom
                                        Case 1
                                            pinType = SdoShapePinTypes.CenterBottom
                                        Case 2
                                            pinType = SdoShapePinTypes.RightBottom

                                        Case 3
                                            pinType = SdoShapePinTypes.RightMiddle
                                        Case 4
                                            pinType = SdoShapePinTypes.RightTop
                                        Case 5
                                            pinType = SdoShapePinTypes.CenterTop

                                        Case 6
                                            pinType = SdoShapePinTypes.LeftTop
                                        Case 7
                                            pinType = SdoShapePinTypes.LeftMiddle

                                        Case 8
                                            pinType = SdoShapePinTypes.CenterMiddle
                                    End Select

                                    Select Case pinType
                                        Case SdoShapePinTypes.CenterMiddle
                                            If (shp.NonSnapFlags And SdoShapeNonSnapFlags.中心点) <> 0 Then
                                            Else
                                                spdatm1.SearchPoint = shp.Pin
                                                spdatm1.SearchPoint.Offset(shp.GetPinOffset(pinType))
                                                spdatm1.SearchPoint.Offset(x, y)

                                                spdat = New SdoSearchPointDatas(spdatm1)
                                                spdat.FunctionPointSearch = False
                                                pntDatas.Add(spdat)

                                            End If
                                        Case SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.CenterTop, _
                                    SdoShapePinTypes.CenterBottom, SdoShapePinTypes.RightMiddle
                                            If (shp.NonSnapFlags And SdoShapeNonSnapFlags.中点) <> 0 Then
                                            Else
                                                spdatm1.SearchPoint = shp.Pin
                                                spdatm1.SearchPoint.Offset(shp.GetPinOffset(pinType))
                                                spdatm1.SearchPoint.Offset(x, y)

                                                spdat = New SdoSearchPointDatas(spdatm1)
                                                spdat.FunctionPointSearch = False
                                                pntDatas.Add(spdat)
                                            End If

                                        Case Else
                                            If (shp.NonSnapFlags And SdoShapeNonSnapFlags.端点) <> 0 Then
                                            Else
                                                spdatm1.SearchPoint = shp.Pin
                                                spdatm1.SearchPoint.Offset(shp.GetPinOffset(pinType))
                                                spdatm1.SearchPoint.Offset(x, y)

                                                spdat = New SdoSearchPointDatas(spdatm1)
                                                spdat.FunctionPointSearch = False
                                                pntDatas.Add(spdat)
                                            End If

                                    End Select
                                Next
                                If shp.ShapeType = SdoShapeTypes.テキスト Then
                                    Dim textShape As SdoTextShape = DirectCast(shp, SdoTextShape)
                                    ' Text shapes also offer the first point of their drawer line,
                                    ' but only when that line is drawn, has points and its base
                                    ' point is not move-locked.
                                    If Not textShape.TextDrawerLineBasePointMoveLock AndAlso textShape.TextDrawerLineDraw AndAlso textShape.TextDrawerLinePoints.Count > 0 Then
                                        If (shp.NonSnapFlags And SdoShapeNonSnapFlags.端点) <> 0 Then
                                        Else
                                            spdatm1.SearchPoint = textShape.TextDrawerLinePoints.Item(0)
                                            spdatm1.SearchPoint.Offset(x, y)

                                            spdat = New SdoSearchPointDatas(spdatm1)
                                            spdat.FunctionPointSearch = False
                                            pntDatas.Add(spdat)
                                        End If
                                    End If
                                End If

                            Case SdoShapeTypes.点, SdoShapeTypes.図面間表示位置同期点
                                If (shp.NonSnapFlags And SdoShapeNonSnapFlags.中心点) <> 0 Then
                                Else
                                    spdatm1.SearchPoint = shp.Center
                                    spdatm1.SearchPoint.Offset(x, y)

                                    spdat = New SdoSearchPointDatas(spdatm1)
                                    spdat.FunctionPointSearch = False
                                    pntDatas.Add(spdat)
                                End If
                        End Select
                    End If

                    ' Connect points are gathered for every shape, including children skipped
                    ' above. Only function points of type ConnectPoint are used, and they are
                    ' always tip candidates (FunctionPointSearch = True).
                    If (shp.NonSnapFlags And SdoShapeNonSnapFlags.接続点) <> 0 Then
                    Else
                        For i As Integer = 0 To shp.FunctionPoints.Count - 1
                            Dim fp As SdoFunctionPoint = shp.FunctionPoints(i)
                            If fp.Type = SdoFunctionPointTypes.ConnectPoint Then
                                spdatm2.SearchPoint = fp.Location
                                spdatm2.SearchPoint.Offset(x, y)

                                spdat2 = New SdoSearchPointDatas(spdatm2)
                                spdat2.FunctionPointSearch = True
                                pntDatas.Add(spdat2)
                            End If
                        Next
                    End If

                    ' Only line-type shapes get a recorded candidate range. A shape that added
                    ' nothing gets start > end, so later loops over its range run zero times.
                    If SdoLineTipConnectionInfo.IsLineTypeShape(shp) Then
                        Call lineIndexDic.Add(shp, New Integer() {startpcnt, pntDatas.Count - 1})
                    End If
                Next

                ' First pass. foundPointDatas stays index-aligned with pntDatas because a miss
                ' adds Nothing at that index.
                For Each spd In pntDatas
                    Dim pntd As New SdoSearchFoundPointDatas
                    If SearchPoint(spd, pntd, True) Then
                        Call foundPointDatas.Add(pntd)
                        lineTipSearch = True
                    Else
                        Call foundPointDatas.Add(Nothing)
                    End If
                Next
                ' Picks the single best hit. A smaller SnapType value wins regardless of distance.
                ' On an equal SnapType, more right-angle connect points wins. Distance decides
                ' only when the current best has none, and a distance within IdenticalPointValue
                ' of the best does not replace it, so the earlier candidate keeps a tie.
                If lineTipSearch Then
                    Dim minDistance As Double = Double.MaxValue
                    Dim minIndex As Integer = -1
                    ' A sentinel; the first real hit is taken through the minIndex < 0 branch
                    ' anyway.
                    Dim minSnapType As SdoSnapTypes = SdoSnapTypes.MaxValue
                    Dim minRightAngleNearConnectPointCount As Integer = 0

                    For i As Integer = 0 To pntDatas.Count - 1
                        Dim edge As Boolean = False
                        Dim distance As Double

                        ' Hits whose SnapType is None are ignored, so minIndex can stay -1 even
                        ' though lineTipSearch is True.
                        If foundPointDatas(i) IsNot Nothing AndAlso foundPointDatas(i).SnapType <> SdoSnapTypes.None Then
                            distance = SdoTools.GetPointDistance(pntDatas(i).SearchPoint, foundPointDatas(i).FoundPoint)
                            If minIndex < 0 Then
                                edge = True
                            ElseIf foundPointDatas(i).SnapType < minSnapType Then
                                edge = True
                            ElseIf foundPointDatas(i).SnapType = minSnapType Then
                                If foundPointDatas(i).RightAngleNearConnectPoints IsNot Nothing _
                                        AndAlso foundPointDatas(i).RightAngleNearConnectPoints.Count > minRightAngleNearConnectPointCount Then
                                    edge = True
                                ElseIf minRightAngleNearConnectPointCount = 0 Then
                                    If Not SdoPoint.IdenticalPointValue(distance, minDistance) AndAlso distance < minDistance Then
                                        edge = True
                                    End If
                                End If
                            End If
                        End If
                        If edge Then
                            minIndex = i
                            minDistance = distance
                            minSnapType = foundPointDatas(i).SnapType
                            If foundPointDatas(i).RightAngleNearConnectPoints IsNot Nothing Then
                                minRightAngleNearConnectPointCount = foundPointDatas(i).RightAngleNearConnectPoints.Count
                            Else
                                minRightAngleNearConnectPointCount = 0
                            End If
                        End If

                    Next
                    ' The correction that moves the chosen candidate exactly onto its found point.
                    ' It stays (0, 0) when no hit qualified.
                    Dim adjustPoint As New SdoPoint
                    If minIndex >= 0 Then
                        ' For example, a candidate at (10.3, 5.0) that found (10.0, 5.0) gives an
                        ' adjustment of (-0.3, 0), applied to the whole move.
                        adjustPoint = New SdoPoint(foundPointDatas(minIndex).FoundPoint.X - pntDatas(minIndex).SearchPoint.X, _
                        foundPointDatas(minIndex).FoundPoint.Y - pntDatas(minIndex).SearchPoint.Y)
                        ' In right-angle mode only one axis of the correction is kept. If the
                        ' mouse has any X movement, the Y correction is dropped; otherwise the X
                        ' correction is dropped.
                        If _root IsNot Nothing AndAlso _root.RightAngleActionMode Then
                            If mouseMoveLocation.X <> mouseDownLocation.X Then
                                adjustPoint.Y = 0
                            Else
                                adjustPoint.X = 0
                            End If
                        End If
                        ' The final delta is the raw delta plus the correction; it is used for
                        ' drawing and written back to mouseMoveLocation.
                        x = mouseMoveLocation.X - mouseDownLocation.X + adjustPoint.X
                        y = mouseMoveLocation.Y - mouseDownLocation.Y + adjustPoint.Y
                    End If
                    ' Second pass, run only when the final move is non-zero. Every candidate is
                    ' shifted by the correction and searched again, so the marks match where the
                    ' points actually end up.
                    If Not SdoPoint.IdenticalPointValue(x, 0) OrElse Not SdoPoint.IdenticalPointValue(y, 0) Then
                        For j As Integer = 0 To pntDatas.Count - 1
                            pntDatas(j).SearchPoint.Offset(adjustPoint)
                            Dim foundPointDatas2 As New SdoSearchFoundPointDatas
                            If SearchPoint(pntDatas(j), foundPointDatas2, True) Then
                                Dim backup As SdoPoint = pntDatas(j).SearchPoint
                                ' A hit that coincides with the shifted candidate is kept as it
                                ' is. Other hits are kept only in the 水平垂直先の接続点 case, and only
                                ' when they share the candidate's X or Y.
                                If foundPointDatas2.FoundPoint.Identical(backup) Then
                                ElseIf foundPointDatas2.SnapType = SdoSnapTypes.水平垂直先の接続点 Then
                                    ' When X is shared, the extra connect points are filtered to
                                    ' those on the same X, and the found point's Y is moved onto
                                    ' the candidate. This makes the mark sit on the candidate
                                    ' while pointing along the vertical.
                                    If foundPointDatas2.FoundPoint.IdenticalX(backup.X) Then
                                        For i As Integer = foundPointDatas2.RightAngleNearConnectPoints.Count - 1 To 0 Step -1
                                            If Not foundPointDatas2.RightAngleNearConnectPoints.Item(i).IdenticalX(backup.X) Then
                                                foundPointDatas2.RightAngleNearConnectPoints.RemoveAt(i)
                                            End If
                                        Next

                                        foundPointDatas2.FoundPoint.Y = backup.Y
                                        foundPointDatas2.RightAngleNearConnectPoint = foundPointDatas2.FoundPoint
                                    ElseIf foundPointDatas2.FoundPoint.IdenticalY(backup.Y) Then
                                        For i As Integer = foundPointDatas2.RightAngleNearConnectPoints.Count - 1 To 0 Step -1
                                            If Not foundPointDatas2.RightAngleNearConnectPoints.Item(i).IdenticalY(backup.Y) Then
                                                foundPointDatas2.RightAngleNearConnectPoints.RemoveAt(i)
                                            End If
                                        Next

                                        foundPointDatas2.FoundPoint.X = backup.X
                                        foundPointDatas2.RightAngleNearConnectPoint = foundPointDatas2.FoundPoint
                                    Else
                                        ' Neither coordinate lines up with the candidate after the
                                        ' correction, so the hit no longer applies and is dropped.
                                        foundPointDatas2 = Nothing
                                    End If
                                Else
                                    foundPointDatas2 = Nothing
                                End If
                            End If
                            ' Overwrites the first-pass result at this index, including when this
                            ' search found nothing.
                            foundPointDatas(j) = foundPointDatas2
                        Next
                    End If
                End If
            End If

            ' Nothing is drawn, and False is returned, when the final move is zero and the shapes
            ' already belong to this page. Shapes from another page, as in a paste, are still
            ' drawn at zero offset.
            If SdoPoint.IdenticalPointValue(x, 0) AndAlso SdoPoint.IdenticalPointValue(y, 0) AndAlso shapes.Page Is Me Then
            Else
                shapes.DrawMoving(d, x, y)
                If lineTipSearch Then
                    If IsAutoLineTipConnection Then
                        ' For each line shape, looks only at its own candidate range. Of those,
                        ' only tip candidates (endpoints and connect points) whose hit is a 接続点 on
                        ' a shape are recorded, as the shape key plus function point index. Lines
                        ' with no such hit get no entry.
                        For Each kv As KeyValuePair(Of SdoShape, Integer()) In lineIndexDic
                            Dim si As Integer = kv.Value(0)
                            Dim ei As Integer = kv.Value(1)
                            Dim connectInfo As List(Of SdoLineTipConnectionInfo) = Nothing
                            For i As Integer = si To ei
                                If pntDatas(i).FunctionPointSearch Then
                                    If foundPointDatas(i) IsNot Nothing AndAlso foundPointDatas(i).Shape IsNot Nothing AndAlso foundPointDatas(i).SnapType = SdoSnapTypes.接続点 Then
                                        If connectInfo Is Nothing Then
                                            connectInfo = New List(Of SdoLineTipConnectionInfo)
                                        End If
                                        Call connectInfo.Add(New SdoLineTipConnectionInfo(foundPointDatas(i).Shape.Key, foundPointDatas(i).FunctionPointIndex))
                                    End If
                                End If
                            Next
                            If connectInfo IsNot Nothing Then
                                Call lineTipConnectionInfoDic.Add(kv.Key, connectInfo.ToArray)
                            End If
                        Next
                    End If
                    ' All other marks are drawn first and 接続点 marks in a second loop, so
                    ' connect-point marks are painted on top.
                    For i As Integer = 0 To foundPointDatas.Count - 1
                        If foundPointDatas(i) IsNot Nothing Then
                            If foundPointDatas(i).SnapType <> SdoSnapTypes.None AndAlso foundPointDatas(i).SnapType <> SdoSnapTypes.接続点 Then
                                DrawSearchPointSnapMark(pntDatas(i), foundPointDatas(i))
                            End If
                        End If
                    Next
                    For i As Integer = 0 To foundPointDatas.Count - 1
                        If foundPointDatas(i) IsNot Nothing Then
                            If foundPointDatas(i).SnapType = SdoSnapTypes.接続点 Then
                                DrawSearchPointSnapMark(pntDatas(i), foundPointDatas(i))
                            End If
                        End If
                    Next

                End If
                r = True
            End If
        End If
        ' Write-back of the final position: down location plus the final delta. Without snapping
        ' this equals the incoming move location.
        mouseMoveLocation.X = mouseDownLocation.X + x
        mouseMoveLocation.Y = mouseDownLocation.Y + y

        Return r
    End Function

#End Region

#Region "スナップマークの表示"

    ''' <summary>
    ''' 矩形選択枠を表示します。
    ''' </summary>
    ''' <param name="p1">選択枠の始点</param>
    ''' <param name="p2">選択枠の終点</param>
    ''' <remarks></remarks>
    Public Sub DrawSelectionRect(ByRef p1 As SdoPoint, ByRef p2 As SdoPoint)
        ' Draws on the page's stored draw args rather than on arguments passed in, so those args
        ' must be set before this is called.
        Dim md As SdoMouseActionDrawArgs = _mouseActionDrawArgs

        Dim d = md.Device

        Dim dp1 As System.Drawing.Point = d.GetDevicePoint(p1)
        Dim dp2 As System.Drawing.Point = d.GetDevicePoint(p2)


        Dim g As System.Drawing.Graphics = md.Device.Graph
        ' Drawing the four edges from the two device corners works whatever corner p1 and p2 are,
        ' so no normalisation of the corners is needed.
        g.DrawLine(md.SelectionRectPen, dp1.X, dp2.Y, dp2.X, dp2.Y)
        g.DrawLine(md.SelectionRectPen, dp1.X, dp1.Y, dp1.X, dp2.Y)
        g.DrawLine(md.SelectionRectPen, dp2.X, dp1.Y, dp2.X, dp2.Y)
        g.DrawLine(md.SelectionRectPen, dp1.X, dp1.Y, dp2.X, dp1.Y)
    End Sub

    ''' <summary>
    ''' Draws a ray from startp to the edge of the view, in the direction of endp. For example,
    ''' device points (100, 50) and (40, 50) share a row, so the line runs to (0, 50).
    ''' </summary>
    Private Sub DrawPoleLine(ByVal d As SdoMouseActionDrawArgs, ByRef startp As SdoPoint, ByRef endp As SdoPoint)
        Dim device As SdoDevice = d.Device
        Dim sp As System.Drawing.Point = device.GetDevicePoint(startp)
        Dim ep As System.Drawing.Point = device.GetDevicePoint(endp)
        Dim dep As New System.Drawing.Point
        ' The test is on rounded device pixels, so world points that fall on the same pixel row
        ' count as horizontal. Any other pair is treated as vertical, and endp's X is ignored.
        If sp.Y = ep.Y Then
            If sp.X < ep.X Then
                dep = New System.Drawing.Point(device.ViewDeviceWidth, sp.Y)
            Else
                dep = New System.Drawing.Point(0, sp.Y)
            End If
        Else
            If sp.Y < ep.Y Then
                dep = New System.Drawing.Point(sp.X, device.ViewDeviceHeight)
            Else
                dep = New System.Drawing.Point(sp.X, 0)
            End If
        End If
        device.Graph.DrawLine(d.PoleLinePen, sp, dep)
    End Sub
    Private Sub DrawConnectPointGuideLine(ByVal d As SdoMouseActionDrawArgs, _
                                                 ByRef startp As SdoPoint, _
                                                 ByVal endps As List(Of SdoPoint))
        ' A Nothing list means there are no guide lines; an empty list also draws nothing.
        If endps Is Nothing Then
            Exit Sub
        End If
        Dim device As SdoDevice = d.Device
        Dim sp As System.Drawing.Point = device.GetDevicePoint(startp)

        ' Each line runs from the same start pixel to one connect point, using the pole-line pen.
        For Each endp As SdoPoint In endps
            Dim ep As System.Drawing.Point = device.GetDevicePoint(endp)

            device.Graph.DrawLine(d.PoleLinePen, sp, ep)
        Next

    End Sub

    ''' <summary>
    ''' Draws a glyph at the found point, chosen by SnapType and sized from a fixed half-size in
    ''' pixels, so marks keep the same screen size at any zoom. It then adds boxes for right-angle
    ''' connect points and a pole cross when needed.
    ''' </summary>
    Friend Overloads Sub DrawSnapMark(ByVal d As SdoMouseActionDrawArgs, ByVal searchFoundPointDatas As SdoSearchFoundPointDatas, ByVal poleContact As Boolean)
        Dim harfPixelW As Integer = SdoConstants.DrawSnapMarkHarfPixel
        Dim harfPixelH As Integer = SdoConstants.DrawSnapMarkHarfPixel
        Dim g As System.Drawing.Graphics = d.Device.Graph

        Dim rp As System.Drawing.Point = d.Device.GetDevicePoint(searchFoundPointDatas.FoundPoint)

        Select Case searchFoundPointDatas.SnapType
            Case SdoSnapTypes.直交点, SdoSnapTypes.端点の表示なしの交点
                Dim pen1 As Pen = d.SnapIntersectPointPen
                g.DrawLine(pen1, rp.X - harfPixelW, rp.Y - harfPixelH, rp.X + harfPixelW, rp.Y + harfPixelH)
                g.DrawLine(pen1, rp.X - harfPixelW, rp.Y + harfPixelH, rp.X + harfPixelW, rp.Y - harfPixelH)
            Case SdoSnapTypes.端点
                Dim pen2 As Pen = d.SnapTipPointPen
                ' The width 2 * half + 1 keeps the box symmetric around the centre pixel; for
                ' example, a half-size of 4 gives a box starting at rp.X - 4 that is 9 pixels
                ' wide.
                g.DrawRectangle(pen2, rp.X - harfPixelW, rp.Y - harfPixelH, harfPixelW * 2 + 1, harfPixelH * 2 + 1)
            Case SdoSnapTypes.中点
                Dim pen3 As Pen = d.SnapMiddlePointPen
                ' The midpoint triangle is 1.2 times larger than the other marks; for example, a
                ' half-size of 4 gives CInt(4.8) = 5.
                Dim w As Integer = CInt(harfPixelW * 1.2)
                Dim h As Integer = CInt(harfPixelH * 1.2)
                g.DrawLine(pen3, rp.X, rp.Y - h, rp.X - w, rp.Y + h)
                g.DrawLine(pen3, rp.X - w, rp.Y + h, rp.X + w, rp.Y + h)
                g.DrawLine(pen3, rp.X + w, rp.Y + h, rp.X, rp.Y - h)
            Case SdoSnapTypes.中心点
                Dim pen4 As Pen = d.SnapMiddlePointPen
                g.DrawEllipse(pen4, rp.X - harfPixelW, rp.Y - harfPixelH, harfPixelW * 2 + 1, harfPixelH * 2 + 1)
            Case SdoSnapTypes.接続点
                ' A connect-point hit also outlines the bounding rectangle of the topmost owner of
                ' the target shape, grown by the half-size on each side, so the user sees which
                ' shape will be connected.
                Dim sp As SdoShape = searchFoundPointDatas.Shape
                If sp IsNot Nothing Then
                    Dim rect As System.Drawing.Rectangle = d.Device.GetDeviceRectangle(sp.TopMost.RectRegion)
                    rect.X -= harfPixelW
                    rect.Y -= harfPixelH
                    rect.Width += harfPixelW * 2 + 1
                    rect.Height += harfPixelH * 2 + 1
                    g.DrawRectangle(d.SnapConnectPointShapePen, rect)
                End If
                Dim pen5 As Pen = d.SnapConnectPointPen
                g.DrawRectangle(pen5, rp.X - harfPixelW, rp.Y - harfPixelH, harfPixelW * 2 + 1, harfPixelH * 2 + 1)
            Case SdoSnapTypes.直角時の接続点
                Dim pen6 As Pen = d.SnapRightAngleNearConnectPointPen
                g.DrawRectangle(pen6, rp.X - harfPixelW, rp.Y - harfPixelH, harfPixelW * 2 + 1, harfPixelH * 2 + 1)
            Case SdoSnapTypes.線上
                Dim pen7 As Pen = d.SnapOnLinePointPen
                g.DrawRectangle(pen7, rp.X - harfPixelW, rp.Y - harfPixelH, harfPixelW * 2 + 1, harfPixelH * 2 + 1)
                g.DrawLine(pen7, rp.X - harfPixelW, rp.Y - harfPixelH, rp.X + harfPixelW, rp.Y + harfPixelH)
                g.DrawLine(pen7, rp.X - harfPixelW, rp.Y + harfPixelH, rp.X + harfPixelW, rp.Y - harfPixelH)
            Case SdoSnapTypes.交点, SdoSnapTypes.線上の交点
                Dim pen8 As Pen = d.SnapOnLinePointPen
                g.DrawLine(pen8, rp.X - harfPixelW, rp.Y - harfPixelH, rp.X + harfPixelW, rp.Y + harfPixelH)
                g.DrawLine(pen8, rp.X - harfPixelW, rp.Y + harfPixelH, rp.X + harfPixelW, rp.Y - harfPixelH)
                ' The two extra horizontal bars below and above the cross are what set the 交点 mark
                ' apart from the 直交点 cross.
                g.DrawLine(pen8, rp.X - harfPixelW, rp.Y + harfPixelH, rp.X + harfPixelW, rp.Y + harfPixelH)
                g.DrawLine(pen8, rp.X - harfPixelW, rp.Y - harfPixelH + 1, rp.X + harfPixelW + 1, rp.Y - harfPixelH + 1)
            ' These snap types draw no glyph of their own, but still fall through to the
            ' right-angle and pole parts below.
            Case SdoSnapTypes.スナップなし
            Case SdoSnapTypes.全点線上
            Case SdoSnapTypes.DrawMoveSingle
        End Select

        ' Each right-angle connect point gets its own box. The pole cross at the found point is
        ' drawn here only when poleContact is False, because the block below draws it otherwise,
        ' so the cross appears once when either condition holds.
        If searchFoundPointDatas.RightAngleNearConnectPoints IsNot Nothing AndAlso searchFoundPointDatas.RightAngleNearConnectPoints.Count <> 0 Then
            Dim pen As Pen = d.SnapRightAngleNearConnectPointPen

            For Each p In searchFoundPointDatas.RightAngleNearConnectPoints
                Dim rp2 As System.Drawing.Point = d.Device.GetDevicePoint(p)

                g.DrawRectangle(pen, rp2.X - harfPixelW, rp2.Y - harfPixelH, harfPixelW * 2 + 1, harfPixelH * 2 + 1)
            Next

            If Not poleContact Then
                Dim pen2 As Pen = d.SnapPoleLineOnPointPen
                g.DrawLine(pen2, rp.X - harfPixelW, rp.Y - harfPixelH, rp.X + harfPixelW, rp.Y + harfPixelH)
                g.DrawLine(pen2, rp.X - harfPixelW, rp.Y + harfPixelH, rp.X + harfPixelW, rp.Y - harfPixelH)
            End If
        End If
        If poleContact Then
            Dim pen9 As Pen = d.SnapPoleLineOnPointPen
            g.DrawLine(pen9, rp.X - harfPixelW, rp.Y - harfPixelH, rp.X + harfPixelW, rp.Y + harfPixelH)
            g.DrawLine(pen9, rp.X - harfPixelW, rp.Y + harfPixelH, rp.X + harfPixelW, rp.Y - harfPixelH)
        End If

    End Sub

#End Region

#Region "描画デバイス関連"

    ''' <summary>
    ''' バックグラウンドビットマップを再表示します
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearWindowSurface()
        ' Copies the whole back-device image onto the front device's graphics, sized to the front
        ' bitmap. This erases every overlay drawn on the front, such as snap marks and pole lines.
        UpdateScreenDevice()
        _backDevice.CopySurface(_frontDevice.Graph, New Rectangle(0, 0, _frontDevice.Bitmap.Width, _frontDevice.Bitmap.Height))

        ' Marks the front device as the surface holding the current image.
        _isFrontDeviceActive = True
    End Sub

    ''' <summary>
    ''' ウィンドウサーフェスの再描画要求を行います
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RefreshWindowSurface()
        ' Invalidate followed by Update forces an immediate synchronous repaint. A missing or
        ' hidden control is skipped silently.
        If _windowPictureBox IsNot Nothing AndAlso _windowPictureBox.Visible Then
            _windowPictureBox.Invalidate()
            _windowPictureBox.Update()
        End If
    End Sub

    ''' <summary>
    ''' ポイント付近に配置された検索範囲矩形を作成します
    ''' </summary>
    ''' <param name="point">検索されるポイント</param>
    ''' <param name="pixelMargin">検索範囲を示す余白(Pixel単位の固定値)</param>
    ''' <returns>検索範囲</returns>
    ''' <remarks></remarks>
    Public Function CreateSearchRect(ByRef point As SdoPoint, ByVal pixelMargin As Integer) As SdoRectRegion
        Dim mx As Double
        Dim my As Double

        ' The pixel margin is converted to world units through the back device, so the search area
        ' keeps the same size on screen at any zoom.
        mx = _backDevice.GetWorldWidth(pixelMargin)
        my = _backDevice.GetWorldHeight(pixelMargin)

        ' For example, a 5-pixel margin where 1 pixel is 0.2 world units gives mx = my = 1, so a
        ' point at (10, 20) yields the region (9, 19)-(11, 21).
        Return New SdoRectRegion(point.X - mx, point.Y - my, point.X + mx, point.Y + my)
    End Function

#End Region

End Class
