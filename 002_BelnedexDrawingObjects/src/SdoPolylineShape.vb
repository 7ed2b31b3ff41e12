''' <summary>ポリライン</summary>
<Serializable()> _
Public Class SdoPolylineShape

    Inherits SdoShape

    ''' <summary>SdoPolylineShape クラスの新しいインスタンスを初期化します。</summary>
    ''' <param name="ownerCollection">所属する図形コレクション</param>
    ''' <param name="key">キー値</param>
    Public Sub New(ByVal ownerCollection As SdoShapeCollection, ByVal key As Integer, ByVal layerKey As Integer)
        MyBase.New(ownerCollection, key, layerKey)
    End Sub

    ''' <summary>(固定値) 図形タイプを返します。</summary>
    Public Overrides ReadOnly Property ShapeType() As SdoShapeTypes
        Get
            Return SdoShapeTypes.ポリライン
        End Get
    End Property

    ''' <summary>(固定値) 図形次元を返します。</summary>
    Public Overrides ReadOnly Property ShapeDimension() As SdoShapeDimensions
        Get
            Return SdoShapeDimensions.次元1
        End Get
    End Property

    ''' <summary>図形のオーナー コントロールから新しい位置に編集ハンドルを移動する際の線を描画します。</summary>
    ''' <param name="d">描画パラメータ</param>
    ''' <param name="editHandle">移動する編集ハンドル</param>
    ''' <param name="offsetX">Xオフセット値</param>
    ''' <param name="offsetY">Yオフセット値</param>
    ''' <remarks>ポリラインは終点指定ドラッグ有りなので終点判定をします。</remarks>
    Public Overrides Sub DrawEditHandleMoving(ByVal d As SdoMouseActionDrawArgs, ByRef editHandle As SdoShapeEditHandle, ByVal offsetX As Double, ByVal offsetY As Double)
        ' A move handle previews the whole shape. Any other handle previews the polyline with one
        ' vertex shifted.
        If editHandle.HandleType = SdoShapeEditHandleTypes.移動 Then
            DrawMoving(d, offsetX, offsetY)
        Else
            With d.Device
                ' The preview is drawn from a collection constructed from Vertexes, not from
                ' Vertexes itself.
                Dim points As New SdoPointCollection(Me.Vertexes)
                Dim index As Integer = 0

                ' Start maps to index 0 and end to the last index. Any other handle uses its own
                ' VertexesPointIndex, so endpoint and vertex handles share one path.
                Select Case editHandle.HandleType
                    Case SdoShapeEditHandleTypes.始点
                        index = 0
                    Case SdoShapeEditHandleTypes.終点
                        index = Me.Vertexes.Count - 1
                    Case Else
                        index = editHandle.VertexesPointIndex
                End Select

                points.Item(index).Offset(offsetX, offsetY)

                ' Segments join consecutive points, and Closed adds a segment from the last point
                ' back to the first. For 3 points that gives 0-1 and 1-2, plus 2-0 when closed.
                For i As Integer = 0 To points.Count - 2
                    .DrawLine(d.DrawPen, points.Item(i), points.Item(i + 1))
                Next
                If Me.Closed Then
                    .DrawLine(d.DrawPen, points.Item(points.Count - 1), points.Item(0))
                End If
            End With
        End If
    End Sub

    ''' <summary>指定した編集ハンドルを指定されたオフセット値分横・縦に移動します。</summary>
    ''' <param name="editHandle">移動する編集ハンドル</param>
    ''' <param name="offsetX">Xオフセット値</param>
    ''' <param name="offsetY">Yオフセット値</param>
    Public Overrides Sub MoveHandleOffset(ByRef editHandle As SdoShapeEditHandle, ByVal offsetX As Double, ByVal offsetY As Double)
        '   移動かどうか
        If editHandle.HandleType = SdoShapeEditHandleTypes.移動 Then
            ' A move handle offsets the whole shape through the base MoveOffset.
            MoveOffset(offsetX, offsetY)
        Else
            Dim index As Integer = 0

            '   終点判定
            Select Case editHandle.HandleType
                Case SdoShapeEditHandleTypes.始点
                    index = 0
                Case SdoShapeEditHandleTypes.終点
                    index = Me.Vertexes.Count - 1
                Case Else
                    index = editHandle.VertexesPointIndex
            End Select

            ' The chosen vertex is offset directly in Vertexes, using the same index mapping as
            ' the preview. FunctionPoints is cleared once the vertex has changed.
            Me.Vertexes.Item(index).Offset(offsetX, offsetY)

            Me.FunctionPoints.Clear()
        End If
    End Sub

    ''' <summary>指定した頂点を指定した座標に移動します。</summary>
    ''' <param name="vertexeIndex">頂点インデックス</param>
    ''' <param name="newPoint">新しい座標</param>
    Public Overrides Sub MoveVertexePoint(ByVal vertexeIndex As Integer, ByVal newPoint As SdoPoint)
        ' This uses SdoLineShape's shared routine, which ignores out-of-range indexes and does not
        ' rewrite an identical point.
        SdoLineShape.MoveVertexePoint(Me.Vertexes, vertexeIndex, newPoint)
    End Sub

    ''' <summary>必要なデータを更新します。</summary>
    Protected Overrides Sub RefreshBefore()
        ' WorkDatas is rebuilt on each refresh. It holds the raw vertices when corners are not
        ' rounded or there are fewer than 3 vertices. Otherwise, each vertex that has two
        ' neighbours is replaced by the points of a rounded corner.
        WorkDatas.Clear()

        If VertexCornerType = SdoVertexCornerTypes.なし OrElse Me.Vertexes.Count < 3 Then
            WorkDatas.Import(Me.Vertexes)
        Else
            ' The circle division settings default to the SdoConstants values and are taken from
            ' Root when the shape has one.
            Dim circleDivMinCount As Integer = SdoConstants.CircleDivMinCount
            Dim circleDivMaxLineLength As Integer = SdoConstants.CircleDivMaxLineLength
            Dim p0, p2 As Integer

            If Root IsNot Nothing Then
                circleDivMinCount = Root.CircleDivMinCount
                circleDivMaxLineLength = Root.CircleDivMaxLineLength
            End If

            ' For each vertex, p0 and p2 are its neighbours. Because Count is at least 3 here,
            ' only one of them can fall out of range, hence the ElseIf. A closed polyline wraps
            ' around: with 4 vertices, i=0 uses 3 as p0 and i=3 uses 0 as p2. An open polyline
            ' leaves them out of range, so its first and last vertices are copied unrounded.
            For i As Integer = 0 To Me.Vertexes.Count - 1
                p0 = i - 1
                p2 = i + 1

                '   範囲補正
                If p0 < 0 Then
                    If Me.Closed Then
                        p0 = Me.Vertexes.Count - 1
                    End If
                ElseIf p2 > Me.Vertexes.Count - 1 Then
                    If Me.Closed Then
                        p2 = 0
                    End If
                End If

                ' When both neighbours are valid, the corner at i becomes the points returned by
                ' CreateCircleCornerPoints for VertexCornerRadius.
                If p0 >= 0 AndAlso p2 <= Me.Vertexes.Count - 1 Then
                    WorkDatas.AddRange( _
                        SdoTools.CreateCircleCornerPoints( _
                            Me.Vertexes.Item(p0), _
                            Me.Vertexes.Item(i), _
                            Me.Vertexes.Item(p2), _
                            VertexCornerRadius, _
                            circleDivMinCount, _
                            circleDivMaxLineLength))
                Else
                    WorkDatas.Add(Me.Vertexes.Item(i))
                End If
            Next
        End If

        ' Unless the pin type is Custom, the pin becomes the centre of the bounding rectangle of
        ' WorkDatas, which already includes the rounded corners.
        If _pinType <> SdoShapePinTypes.Custom Then
            _pin = WorkDatas.GetRectRegion().Center
        End If
    End Sub

End Class
