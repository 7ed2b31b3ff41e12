' Implements three line-editing commands on the page's selection: trimming an overhanging end back
' to a crossing, extending an end out to a crossing, and splitting segments and arcs at every
' crossing with other selected shapes. Each command reads the current selection and finds
' crossings with the SdoTools geometry helpers. It records the pre-edit state of each shape it
' changes in an undo buffer before changing it. On success it redraws and raises the selection
' event; on failure it shows a warning dialog. DivideLine also raises the moving, moved, adding
' and added shape events, and restores shapes from its undo buffer when a handler cancels.
Option Strict Off
Imports System.Windows.Forms

Partial Public NotInheritable Class SdoPage
    Implements System.IDisposable

    ''' <summary>
    ''' Signature for a handler that receives the mouse event arguments of a selection action.
    ''' </summary>
    Public Delegate Sub ActionMouseSelectionDelegate(ByVal e As MouseEventArgs)

#Region "直線ツール系"
#Region "はみ出し線調整処理"
    ''' --------------------------------------------------
    ''' <summary>
    ''' はみ出し線調整処理を行います。
    ''' </summary>
    ''' <returns>調整結果</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' <para>2014/07/13 はみ出し線調整は上を優先に変換</para>
    ''' </history>
    ''' --------------------------------------------------
    Public Function TrimLine() As Boolean
        ' Stays False unless a crossing is found and a vertex is moved, and it picks both the
        ' redraw and the warning branches at the end.
        Dim result As Boolean = False

        ' The command needs exactly two shapes, one overhanging line and one boundary; any other
        ' count falls straight through to the warning.
        Dim selList As SdoShapeList = _selection.GetShapeListOfLineEdit()
        If selList.Count = 2 Then
            ' Best candidate so far across both shapes, so either selected shape may end up being
            ' the one trimmed.
            Dim trimLineShape As SdoShape = Nothing                 'はみ出し線図形
            Dim trimLineLength As Double = Double.MaxValue          'はみ出し線の長さ
            Dim trimLineVertexIndex As Integer = -1                 'はみ出し線となる頂点
            Dim trimCrossPoint As New SdoPoint                      'はみ出し線の交点座標
            Dim trimLineCrossPointDistance As Double = Double.MaxValue  'はみ出し線の端点と交点との間隔
            For Each sel As SdoShape In selList
                Dim lineList As New List(Of SdoLine)
                Select Case sel.ShapeType
                    Case SdoShapeTypes.線分
                        If sel.Vertexes.Count >= 2 Then
                            ' The end segments are built so that P2 is the endpoint that may move:
                            ' list index 0 stands for the start vertex and index 1 for the last
                            ' vertex, which is how the write-back below maps it.
                            lineList.Add(New SdoLine(sel.Vertexes.Item(1), sel.Vertexes.Item(0)))
                            lineList.Add(New SdoLine(sel.Vertexes.Item(sel.Vertexes.Count - 2), _
                                                     sel.WorkDatas.Item(sel.Vertexes.Count - 1)))
                        End If
                End Select
                ' Shapes that are not segments, or have fewer than two vertexes, give no end
                ' segments and are only used as boundaries.
                If lineList.Count >= 2 Then
                    For Each sel2 As SdoShape In selList
                        If sel2 IsNot sel Then
                            Dim lineList2 As List(Of SdoLine) = sel2.GetAllLineList()
                            For i As Integer = 0 To lineList.Count - 1
                                Dim l1_1 As SdoPoint = lineList(i).P1
                                Dim l1_2 As SdoPoint = lineList(i).P2
                                For i2 As Integer = 0 To lineList2.Count - 1
                                    Dim l2_1 As SdoPoint = lineList2(i2).P1
                                    Dim l2_2 As SdoPoint = lineList2(i2).P2
                                    ' End-to-end touches and collinear overlaps give no single
                                    ' crossing, so they are skipped before the intersection is
                                    ' computed.
                                    If SdoTools.LineTipOnLineTip(l1_1, l1_2, l2_1, l2_2) = False AndAlso _
                                            SdoTools.LineOverlap(l1_1, l1_2, l2_1, l2_2) = False Then
                                        Dim lp As New SdoPoint
                                        If SdoTools.GetLineIntersectPoint(l1_1, l1_2, l2_1, l2_2, lp) Then
                                            ' The crossing must not sit on either end of the end
                                            ' segment; a boundary that only touches there gives
                                            ' nothing to cut.
                                            If l1_1.Identical(lp) = False AndAlso _
                                                    l1_2.Identical(lp) = False Then
                                                ' Distance from the movable endpoint to the
                                                ' crossing; a zero distance means the end already
                                                ' lies on the boundary.
                                                Dim d As Double = SdoTools.GetPointDistance(l1_2, lp)
                                                If d > 0 Then
                                                    ' A candidate replaces the recorded one when either
                                                    ' its distance or its end-segment length is smaller
                                                    ' than the recorded value. Example: vertexes
                                                    ' (0,0),(10,0) crossed at (2,0) give first end
                                                    ' segment (10,0)->(0,0) and d = 2.
                                                    If d < trimLineCrossPointDistance OrElse lineList(i).Length < trimLineLength Then
                                                        trimLineShape = sel
                                                        trimLineLength = lineList(i).Length
                                                        trimCrossPoint = lp
                                                        trimLineVertexIndex = i
                                                        trimLineCrossPointDistance = d
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            Next
                        End If
                    Next
                End If
            Next
            ' An index of -1 means no crossing qualified, so nothing is edited and no undo entry
            ' is created.
            If trimLineVertexIndex >= 0 Then
                Dim ub As SdoUndoBuffer = _undoBuffers.Create()
                ' The shape's pre-edit state goes into the undo buffer before its vertex is
                ' overwritten, so the buffer holds what undo must restore.
                ub.AddShape(SdoUndoActionTypes.Edit, trimLineShape.Key, True, False)
                _undoBuffers.Add(ub)
                ' Index 0 moves the first vertex and index 1 the last vertex; in the example
                ' above, vertex 0 becomes (2,0) and the 2-unit overhang is removed.
                trimLineShape.Vertexes.Item(If(trimLineVertexIndex = 0, 0, trimLineShape.Vertexes.Count - 1)) = trimCrossPoint
                ' Refresh lets the shape rebuild its derived data after its vertex was written
                ' directly.
                trimLineShape.Refresh()
                result = True
            End If
        End If

        If result Then
            Draw()
            OnShapeSelected(EventArgs.Empty)
        Else
            MessageBox.Show("はみ出し線または境界線が選択されていません。", Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        Return result
    End Function
#End Region
#Region "延長線調整処理"
    ''' --------------------------------------------------
    ''' <summary>
    ''' 延長線調整処理を行います。
    ''' </summary>
    ''' <returns>調整結果</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' <para>2014/07/13 延長線調整は上を優先に変換</para>
    ''' </history>
    ''' --------------------------------------------------
    Public Function ExtendLine() As Boolean
        ' Turns True only when one shape has its end moved onto an extended crossing.
        Dim result As Boolean = False

        Dim selList As SdoShapeList = _selection.GetShapeListOfLineEdit()
        ' Exactly two shapes are needed, one to extend and one to act as the boundary.
        If selList.Count = 2 Then
            For Each sel As SdoShape In selList
                Dim lineList As New List(Of SdoLine)
                Select Case sel.ShapeType
                    Case SdoShapeTypes.線分
                        If sel.Vertexes.Count >= 2 Then
                            ' Same end-segment layout as TrimLine: P2 is the movable endpoint, and
                            ' index 0 maps to the first vertex and index 1 to the last.
                            lineList.Add(New SdoLine(sel.Vertexes.Item(1), sel.Vertexes.Item(0)))
                            lineList.Add(New SdoLine(sel.Vertexes.Item(sel.Vertexes.Count - 2), _
                                                     sel.WorkDatas.Item(sel.Vertexes.Count - 1)))
                        End If
                End Select
                If lineList.Count >= 2 Then
                    ' Reset for each shape, so the nearest crossing is searched separately for
                    ' each candidate shape.
                    Dim targetLineIndex As Integer = -1                     '延長線とならなる頂点
                    Dim targetLineCrossPoint As New SdoPoint
                    Dim targetLineCrossPointDistance As Double = Double.MaxValue    '延長線の端点と交点との間隔
                    For Each sel2 As SdoShape In selList
                        If sel2 IsNot sel Then
                            Dim boundaryLineList As List(Of SdoLine) = sel2.GetAllLineList()
                            For i As Integer = 0 To lineList.Count - 1
                                Dim l1_1 As SdoPoint = lineList(i).P1
                                Dim l1_2 As SdoPoint = lineList(i).P2
                                For i2 As Integer = 0 To boundaryLineList.Count - 1
                                    Dim l2_1 As SdoPoint = boundaryLineList(i2).P1
                                    Dim l2_2 As SdoPoint = boundaryLineList(i2).P2
                                    If SdoTools.LineTipOnLineTip(l1_1, l1_2, l2_1, l2_2) = False AndAlso _
                                            SdoTools.LineOverlap(l1_1, l1_2, l2_1, l2_2) = False Then
                                        Dim lp As New SdoPoint
                                        ' Uses the extended-intersection helper rather than the
                                        ' plain segment intersection used by TrimLine, so
                                        ' crossings beyond the segment's own end can qualify.
                                        If SdoTools.GetLineExtendIntersectPoint(l1_1, l1_2, l2_1, l2_2, lp) Then
                                            Dim d As Double = SdoTools.GetPointDistance(l1_2, lp)
                                            ' Only the nearest crossing that actually moves the
                                            ' endpoint is kept; d = 0 means the end already
                                            ' touches the boundary.
                                            If d > 0 AndAlso d < targetLineCrossPointDistance Then
                                                targetLineIndex = i
                                                targetLineCrossPoint = lp
                                                targetLineCrossPointDistance = d
                                            End If
                                        End If
                                    End If
                                Next
                            Next
                        End If
                    Next

                    If targetLineIndex >= 0 Then
                        Dim ub As SdoUndoBuffer = _undoBuffers.Create()
                        ' The pre-edit state is recorded before the vertex is changed so undo can
                        ' restore it.
                        ub.AddShape(SdoUndoActionTypes.Edit, sel.Key, True, False)
                        _undoBuffers.Add(ub)
                        sel.Vertexes.Item(If(targetLineIndex = 0, 0, sel.Vertexes.Count - 1)) = targetLineCrossPoint
                        sel.Refresh()
                        result = True

                        ' Stops after the first shape in selection order that can be extended, so
                        ' a single call edits at most one shape.
                        Exit For
                    End If
                End If
            Next
        End If

        If result Then
            Draw()
            OnShapeSelected(EventArgs.Empty)
        Else
            MessageBox.Show("延長線または境界線が選択されていません。", Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        Return result
    End Function
#End Region
#Region "交点分割処理"
    ''' --------------------------------------------------
    ''' <summary>
    ''' 交点分割処理を行います。
    ''' </summary>
    ''' <returns>分割結果</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' <para>2014/07/15 結果取得処理を直接の分割処理に変更</para>
    ''' </history>
    ''' --------------------------------------------------
    Public Function DivideLine() As Boolean
        Dim result As Boolean = False

        ' Only shapes selected on their own are used: top-level segments and arcs become split
        ' targets, and every one of them, targets included, also serves as a boundary.
        Dim targetList As New SdoShapeList  '個別選択された分割対象図形群
        Dim boundaryList As New SdoShapeList    '個別選択された境界図形群
        For Each sel As SdoShape In _selection
            If _selection.IsIndependentSelect(sel) Then
                '分割対象図形設定
                If sel.ShapeType = SdoShapeTypes.線分 OrElse sel.ShapeType = SdoShapeTypes.円弧 Then
                    ' A ParentShapeKey of -1 marks a top-level shape; child shapes are never split
                    ' directly.
                    If sel.ParentShapeKey = -1 Then
                        targetList.Add(sel)
                    End If
                End If
                '境界図形設定
                boundaryList.Add(sel)
            End If
        Next
        ' One undo buffer collects every edit and addition of this call; it is pushed only if no
        ' event handler cancels.
        Dim ub As SdoUndoBuffer = _undoBuffers.Create()
        Dim addedShapeList As New SdoShapeList
        ' Holds every new copy, pieces and their child copies, for the add events, the selection
        ' and a possible rollback.
        Dim allTargetShapeList As New SdoShapeList
        For Each sel As SdoShape In targetList
            Dim targetLineList As New SdoPointCollection
            '抽出処理
            For Each tlt As SdoLine In sel.GetAllLineList()
                Dim targetLineCrossPointList As New SdoPointCollection
                For Each bol As SdoShape In boundaryList
                    ' A shape is never split by itself.
                    If sel IsNot bol Then
                        For Each bolt As SdoLine In bol.GetAllLineList()
                            If SdoTools.LineTipOnLineTip(tlt.P1, _
                                                      tlt.P2, _
                                                      bolt.P1, _
                                                      bolt.P2) = False AndAlso _
                                    SdoTools.LineOverlap(tlt.P1, _
                                                         tlt.P2, _
                                                         bolt.P1, _
                                                         bolt.P2) = False Then
                                Dim crossPoint As New SdoPoint
                                If SdoTools.GetLineIntersectPoint(tlt.P1, _
                                                                  tlt.P2, _
                                                                  bolt.P1, _
                                                                  bolt.P2, _
                                                                  crossPoint) Then
                                    targetLineCrossPointList.Add(crossPoint)
                                End If
                            End If
                        Next
                    End If
                Next
                ' Crossings of each component line are ordered along that line, starting from its
                ' P1, before they are appended, so consecutive points bound consecutive pieces.
                targetLineCrossPointList.Sort(tlt.P1)
                targetLineList.AddRange(targetLineCrossPointList)
            Next
            ' Under Option Strict Off a nonzero count is True; a target with no crossing is left
            ' unchanged.
            If targetLineList.Count Then
                Dim allTargetWorkDatas As New Dictionary(Of SdoShape, SdoPoint)
                '図形が線分の場合のピン座標の分割率を保持
                If sel.ShapeType = SdoShapeTypes.線分 Then
                    Dim rcTarget As SdoRectRegion = sel.RectRegion
                    For Each allTarget As SdoShape In sel.GetAllChildShapeList()
                        Dim xd As Double = If(rcTarget.Width = 0, 0, (allTarget.Pin.X - rcTarget.X1) / rcTarget.Width)
                        Dim yd As Double = If(rcTarget.Height = 0, 0, (allTarget.Pin.Y - rcTarget.Y1) / rcTarget.Height)
                        If allTargetWorkDatas.ContainsKey(allTarget) = False Then allTargetWorkDatas.Add(allTarget, New SdoPoint(xd, yd))
                    Next
                End If

                '対象線分の分割処理
                targetLineList.Optimize()
                ' The original end vertex is kept before it is overwritten, because it becomes the
                ' far end of the last piece.
                Dim targetLastPoint As SdoPoint = sel.Vertexes.Item(1)
                ub.AddShape(SdoUndoActionTypes.Edit, sel.Key, True, False)
                If sel.ShapeType = SdoShapeTypes.線分 Then
                    ' The original shape becomes the first piece, from its start vertex to the
                    ' first crossing.
                    sel.Vertexes.Item(1) = targetLineList.Item(0)
                ElseIf sel.ShapeType = SdoShapeTypes.円弧 Then
                    ' For an arc, the end angle is recomputed from the centre to the first
                    ' crossing so the angle matches the new end vertex.
                    Dim ta As Double = SdoTools.GetLineAngle(sel.Center, targetLineList.Item(0))
                    CType(sel, SdoArcShape).EndAngle = ta
                    sel.Vertexes.Item(1) = targetLineList.Item(0)
                End If
                sel.Refresh()
                ' Edited originals are reported as a change with zero offset, not as additions.
                addedShapeList.Add(sel)
                '分割対象および扱い子線分の子図形ピン係数再設定
                Dim targetRc As SdoRectRegion = sel.RectRegion
                For Each allTarget As SdoShape In sel.GetAllChildShapeList()
                    If allTargetWorkDatas.ContainsKey(allTarget) Then
                        Dim xd As Double = allTargetWorkDatas.Item(allTarget).X
                        Dim yd As Double = allTargetWorkDatas.Item(allTarget).Y
                        ' A fraction of 0 keeps the old coordinate; any other fraction is scaled
                        ' into the shortened rectangle. Example: 0.25 over a new rectangle X1 = 0,
                        ' Width = 20 gives X = 5.
                        Dim x As Double = If(xd = 0, allTarget.Pin.X, targetRc.X1 + targetRc.Width * xd)
                        Dim y As Double = If(yd = 0, allTarget.Pin.Y, targetRc.Y1 + targetRc.Height * yd)
                        allTarget.Pin = New SdoPoint(x, y)
                    Else
                        ' Children with no stored fraction, which covers every child of an arc
                        ' target, are centred on the new rectangle.
                        allTarget.Pin = New SdoPoint(targetRc.Center)
                    End If
                    allTarget.Refresh()
                Next

                '残りの分割線分複製処理
                Dim allTargetCopyList As New SdoShapeList
                ' Copying the shape together with all its descendants gives each new piece its own
                ' copies of the children.
                allTargetCopyList.Add(sel)
                allTargetCopyList.AddRange(sel.GetAllChildShapeList())
                ' One copy per crossing. Piece div runs from crossing div to crossing div+1, and
                ' the last runs to the saved end. Example: (0,0)-(10,0) crossed at x = 2, 5 and 8
                ' leaves the original as 0–2 and adds copies 5, 8 and 10 long ends: 2–5, 5–8 and
                ' 8–10.
                For div As Integer = 0 To targetLineList.Count - 1
                    Dim copyLayerList As List(Of SdoLayer) = Nothing
                    Dim newGroupedCopyList As SdoShapeList = _shapes.AddShapesCopy(allTargetCopyList, Nothing, copyLayerList)
                    Dim shape As SdoShape = Nothing
                    For Each gs As SdoShape In newGroupedCopyList
                        ' The first copy with the target's shape type is taken as the piece; the
                        ' remaining copies are treated as its children.
                        If gs.ShapeType = sel.ShapeType Then
                            shape = gs
                            Exit For
                        End If
                    Next
                    '分割図形設定
                    If shape.ShapeType = SdoShapeTypes.線分 Then
                        shape.Vertexes.Item(0) = targetLineList.Item(div + 0)
                        If div < targetLineList.Count - 1 Then
                            shape.Vertexes.Item(1) = targetLineList.Item(div + 1)
                        Else
                            shape.Vertexes.Item(1) = targetLastPoint
                        End If
                    ElseIf shape.ShapeType = SdoShapeTypes.円弧 Then
                        ' Arc pieces get start and end angles taken from the centre toward their
                        ' two end points, and their vertexes are set to match.
                        Dim sa As Double = SdoTools.GetLineAngle(shape.Center, targetLineList.Item(div + 0))
                        Dim ea As Double
                        If div < targetLineList.Count - 1 Then
                            ea = SdoTools.GetLineAngle(shape.Center, targetLineList.Item(div + 1))
                        Else
                            ea = SdoTools.GetLineAngle(shape.Center, targetLastPoint)
                        End If
                        CType(shape, SdoArcShape).StartAngle = sa
                        CType(shape, SdoArcShape).EndAngle = ea
                        shape.Vertexes.Item(0) = targetLineList.Item(div + 0)
                        If div < targetLineList.Count - 1 Then
                            shape.Vertexes.Item(1) = targetLineList.Item(div + 1)
                        Else
                            shape.Vertexes.Item(1) = targetLastPoint
                        End If
                    End If
                    shape.Refresh()
                    '子図形ピン係数再設定
                    Dim rcCopy As SdoRectRegion = shape.RectRegion
                    For Each c As SdoShape In newGroupedCopyList
                        If c IsNot shape Then
                            If allTargetWorkDatas.Count > 0 Then
                                ' A child copy reuses the fraction of the first recorded original
                                ' child with the same shape type, and falls back to the rectangle
                                ' centre when nothing was recorded.
                                For Each key As SdoShape In allTargetWorkDatas.Keys
                                    If key.ShapeType = c.ShapeType Then
                                        Dim xd As Double = allTargetWorkDatas.Item(key).X
                                        Dim yd As Double = allTargetWorkDatas.Item(key).Y
                                        Dim x As Double = If(xd = 0, c.Pin.X, rcCopy.X1 + rcCopy.Width * xd)
                                        Dim y As Double = If(yd = 0, c.Pin.Y, rcCopy.Y1 + rcCopy.Height * yd)
                                        c.Pin = New SdoPoint(x, y)
                                        Exit For
                                    End If
                                Next
                            Else
                                c.Pin = New SdoPoint(rcCopy.Center)
                            End If
                            c.Refresh()
                        End If
                    Next
                    allTargetShapeList.AddRange(newGroupedCopyList)
                    ' New pieces become boundaries too, so targets handled later in this loop are
                    ' also cut where they cross these pieces.
                    boundaryList.Add(shape)
                Next

            End If
        Next
        If allTargetShapeList.Count Then
            Dim al As New List(Of SdoLayer)
            ' e1 reports the edited originals as a change and e2 the copies as a paste; e2 starts
            ' with an empty layer list for handlers to fill in.
            Dim e1 As New SdoOffsetCancelShapesEventArgs(ShapeEventActionTypes.Change, ub, New SdoPoint(0, 0), addedShapeList, _activeActionArgument)
            Dim e2 As New SdoCancelShapesEventArgs(ShapeEventActionTypes.Paste, ub, al, allTargetShapeList, _activeActionArgument)
            OnShapeMoving(e1)
            ' Moved and Adding are raised only when Moving was not cancelled, so a cancel on e1
            ' skips the adding stage entirely.
            If e1.Cancel = False Then
                OnShapeMoved(New SdoShapesEventArgs(ShapeEventActionTypes.Change, ub, addedShapeList, _activeActionArgument))
                OnShapeAdding(e2)
            End If
            If e1.Cancel = False AndAlso e2.Cancel = False Then
                ' The layers and shapes that handlers left in e2 are recorded as additions, so
                ' undo removes exactly what the event reports.
                For Each lr As SdoLayer In e2.LayerList
                    ub.AddLayer(SdoUndoActionTypes.Add, lr)
                Next
                For Each s As SdoShape In e2.ShapeList
                    ub.AddShape(SdoUndoActionTypes.Add, s.Key, False, False)
                Next
                OnShapeAdded(New SdoShapesEventArgs(ShapeEventActionTypes.Paste, ub, allTargetShapeList, _activeActionArgument))
                _undoBuffers.Add(ub)

                For Each s As SdoShape In allTargetShapeList
                    s.Select()
                Next
                result = True
            Else
                ' Rollback: top-level copies are removed from the shape collection; their child
                ' copies are not removed one by one here.
                For Each s As SdoShape In allTargetShapeList
                    If s.ParentShapeKey = -1 Then
                        _shapes.Remove(s, True)
                    End If
                Next
                'UnDo
                For Each ud As SdoUndoBufferItem In ub
                    Dim shape As SdoShape = SdoShape.FromSerializeData(ud.ShapeSerializeDatas)
                    _shapes.Item(shape.Key).Import(shape)
                    _shapes.Item(shape.Key).Refresh()
                Next
            End If

            Draw()
            OnShapeSelected(EventArgs.Empty)
        Else
            ' Reached when no target had any crossing, including when nothing suitable was
            ' selected.
            MessageBox.Show("交点分割対象の線が選択されていません。", Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        Return result
    End Function
    ''' <summary>
    ''' Pairs a shape with an integer previous key, which defaults to -1 when none is given.
    ''' </summary>
    Private Class UndoOrderInfo
        Public Shape As SdoShape = Nothing
        Public ShapePrevKey As Integer = -1
        Public Sub New(ByVal shape As SdoShape, ByVal shapePrevKey As Integer)
            Me.Shape = shape
            Me.ShapePrevKey = shapePrevKey
        End Sub
    End Class
#End Region
#End Region
End Class
