''' <summary>直角ポリライン</summary>
<Serializable()> _
Public Class SdoRightAnglePolylineShape

    Inherits SdoPolylineShape

    ''' <summary>SdoRightAnglePolylineShape クラスの新しいインスタンスを初期化します。</summary>
    ''' <param name="ownerCollection">所属する図形コレクション</param>
    ''' <param name="key">キー値</param>
    Public Sub New(ByVal ownerCollection As SdoShapeCollection, ByVal key As Integer, ByVal layerKey As Integer)
        MyBase.New(ownerCollection, key, layerKey)
    End Sub

    ''' <summary>(固定値) 図形タイプを返します。</summary>
    Public Overrides ReadOnly Property ShapeType() As SdoShapeTypes
        Get
            Return SdoShapeTypes.直角ポリライン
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
    ''' <remarks>直角ポリラインは終点指定ドラッグ有りなので終点判定をします。</remarks>
    Public Overrides Sub DrawEditHandleMoving(ByVal d As SdoMouseActionDrawArgs, ByRef editHandle As SdoShapeEditHandle, ByVal offsetX As Double, ByVal offsetY As Double)
        If editHandle.HandleType = SdoShapeEditHandleTypes.移動 Then
            DrawMoving(d, offsetX, offsetY)
        Else
            With d.Device
                Dim points As New SdoPointCollection(Me.Vertexes)
                Dim index As Integer = 0
                Dim isStartEnd As Boolean = False

                ' This uses the same index mapping as SdoPolylineShape, plus isStartEnd to mark
                ' the two endpoint handles.
                Select Case editHandle.HandleType
                    Case SdoShapeEditHandleTypes.始点
                        index = 0
                        isStartEnd = True
                    Case SdoShapeEditHandleTypes.終点
                        index = Me.Vertexes.Count - 1
                        isStartEnd = True
                    Case Else
                        index = editHandle.VertexesPointIndex
                End Select

                ' The offset point is handed to one of the shared routines below. Those routines
                ' rebuild the preview collection under the right-angle rules before it is drawn.
                Dim moved As SdoPoint = points.Item(index)

                moved.Offset(offsetX, offsetY)

                ' When the page's IsRAPolylineMoveEndpointsAddVertexesMode is on and an endpoint
                ' is dragged, MoveVertexePointAddVertexes adds a segment at that end. Otherwise
                ' the orthogonalizing MoveVertexePoint runs. MoveHandleOffset makes the same
                ' choice, so the preview matches what is applied.
                If OwnerCollection.Page.IsRAPolylineMoveEndpointsAddVertexesMode AndAlso isStartEnd Then
                    MoveVertexePointAddVertexes(points, index, moved)
                Else
                    MoveVertexePoint(points, index, moved)
                End If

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
    ''' <remarks>直角ポリラインは変更可能点最小数が２点なので２点以下になる場合、予め配置してある法線点を挿入する。</remarks>
    Public Overrides Sub MoveHandleOffset(ByRef editHandle As SdoShapeEditHandle, ByVal offsetX As Double, ByVal offsetY As Double)
        '   移動かどうか
        If editHandle.HandleType = SdoShapeEditHandleTypes.移動 Then
            MoveOffset(offsetX, offsetY)
        Else
            Dim index As Integer = 0
            Dim isStartEnd As Boolean = False

            '   終点判定
            Select Case editHandle.HandleType
                Case SdoShapeEditHandleTypes.始点
                    index = 0
                    isStartEnd = True
                Case SdoShapeEditHandleTypes.終点
                    index = Me.Vertexes.Count - 1
                    isStartEnd = True
                Case Else
                    index = editHandle.VertexesPointIndex
            End Select

            Dim moved As SdoPoint = Me.Vertexes.Item(index)

            moved.Offset(offsetX, offsetY)

            ' This is the same choice as in the preview, applied to Vertexes itself, and
            ' FunctionPoints is cleared afterwards.
            If OwnerCollection.Page.IsRAPolylineMoveEndpointsAddVertexesMode AndAlso isStartEnd Then
                MoveVertexePointAddVertexes(Me.Vertexes, index, moved)
            Else
                MoveVertexePoint(Me.Vertexes, index, moved)
            End If

            Me.FunctionPoints.Clear()
        End If
    End Sub

    ''' <summary>指定した頂点を指定した座標に移動します。</summary>
    ''' <param name="vertexeIndex">頂点インデックス</param>
    ''' <param name="newPoint">新しい座標</param>
    ''' <remarks>直角ポリラインは終点指定後、頂点が３点以上になると編集地点から２点が直交していなければならない。</remarks>
    Public Overrides Sub MoveVertexePoint(ByVal vertexeIndex As Integer, ByVal newPoint As SdoPoint)
        ' This resolves to this class's shared overload, so vertex moves follow the right-angle
        ' rules rather than SdoLineShape's plain replacement.
        MoveVertexePoint(Me.Vertexes, vertexeIndex, newPoint)
    End Sub

    ''' <summary>指定した頂点コレクションの頂点を指定した頂点にインデックスに重複点を許さず移動します。</summary>
    ''' <param name="vertexes">頂点コレクション</param>
    ''' <param name="vertexeIndex">頂点インデックス</param>
    ''' <param name="newPoint">新しい座標</param>
    ''' <remarks>直角ポリラインは終点指定後、頂点が３点以上になると編集地点から２点が直交していなければならない。</remarks>
    Public Overloads Shared Sub MoveVertexePoint(ByVal vertexes As SdoPointCollection, ByVal vertexeIndex As Integer, ByVal newPoint As SdoPoint)
        ' Before anything moves, this records whether the first and last segments are vertical
        ' (equal X). If a diagonal at either end must later be split, these flags choose the split
        ' direction so the end segments keep their orientation. At least two vertices are needed.
        Dim sideStartX As Boolean = vertexes.Item(0).IdenticalX(vertexes.Item(1).X)
        Dim sideEndX As Boolean = vertexes.Item(vertexes.Count - 1).IdenticalX(vertexes.Item(vertexes.Count - 2).X)

        '   移動前にコピー
        Dim moveOldPoint As SdoPoint = vertexes.Item(vertexeIndex)

        ' The old position, taken just before this write, lets neighbours that were aligned with
        ' it follow the move.
        vertexes.Item(vertexeIndex) = newPoint

        '   移動した指定座標が直交でない場合連動移動直交判定
        If vertexeIndex >= 2 Then
            ' The previous neighbour follows only when the index is 2 or more, and the next
            ' neighbour only when the index is Count-3 or less, so vertex 0 and the last vertex
            ' are never dragged along. A neighbour that shared the old X takes the new X;
            ' otherwise one that shared the old Y takes the new Y. Example:
            ' (0,0),(10,0),(10,10),(20,10) with index 2 moved to (12,10): vertex 1 becomes (12,0),
            ' and vertex 3 is last, so it stays.
            If vertexes.Item(vertexeIndex - 1).IdenticalX(moveOldPoint.X) Then
                vertexes.Item(vertexeIndex - 1).X = newPoint.X
            ElseIf vertexes.Item(vertexeIndex - 1).IdenticalY(moveOldPoint.Y) Then
                vertexes.Item(vertexeIndex - 1).Y = newPoint.Y
            End If
        End If
        If vertexeIndex <= vertexes.Count - 3 Then
            If vertexes.Item(vertexeIndex + 1).IdenticalX(moveOldPoint.X) Then
                vertexes.Item(vertexeIndex + 1).X = newPoint.X
            ElseIf vertexes.Item(vertexeIndex + 1).IdenticalY(moveOldPoint.Y) Then
                vertexes.Item(vertexeIndex + 1).Y = newPoint.Y
            End If
        End If

        ' Repeatedly take the first segment that is neither vertical nor horizontal and replace it
        ' with a three-segment step through its midpoint. The scan restarts from the beginning
        ' because the inserts shift indexes, and the loop ends once every segment is axis-aligned.
        Do
            Dim insertOKOnce As Boolean = False

            For loopIndex As Integer = 0 To vertexes.Count - 2
                Dim point1 As SdoPoint = vertexes.Item(loopIndex)
                Dim point2 As SdoPoint = vertexes.Item(loopIndex + 1)

                If Not (point1.IdenticalX(point2.X) Or point1.IdenticalY(point2.Y)) Then
                    Dim middle As SdoPoint = SdoTools.GetMiddlePoint(point1, point2)
                    Dim sepX As Boolean = False

                    ' When sepX is True the step goes vertical-horizontal-vertical; when False it
                    ' goes horizontal-vertical-horizontal. End segments use the recorded
                    ' orientation, and inner segments start along their longer axis. Example: an
                    ' inner segment (0,0) to (10,4) has dx 10 >= dy 4, so (5,0) and (5,4) are
                    ' inserted.
                    If loopIndex = 0 Then
                        sepX = sideStartX
                    ElseIf loopIndex + 1 = vertexes.Count - 1 Then
                        sepX = sideEndX
                    Else
                        If Math.Abs(point1.X - point2.X) >= Math.Abs(point1.Y - point2.Y) Then
                            sepX = False
                        Else
                            sepX = True
                        End If
                    End If

                    If sepX Then
                        vertexes.Insert(loopIndex + 1, point1.X, middle.Y)
                        vertexes.Insert(loopIndex + 2, point2.X, middle.Y)
                    Else
                        vertexes.Insert(loopIndex + 1, middle.X, point1.Y)
                        vertexes.Insert(loopIndex + 2, middle.X, point2.Y)
                    End If

                    insertOKOnce = True

                    Exit For
                End If
            Next

            If insertOKOnce = False Then
                Exit Do
            End If
        Loop

        With vertexes

            '   節点直角数を調整する
            Dim compare As SdoPoint = .Item(.Count - 1)

            ' Walking backwards, any inner point equal to the next kept point is removed, while
            ' the first and last points stay. Then, when at least 3 points remain, a second point
            ' equal to the first is removed.
            For ir As Integer = .Count - 2 To 1 Step -1
                If vertexes.Item(ir).Identical(compare) Then
                    vertexes.Remove(ir)
                Else
                    compare = .Item(ir)
                End If
            Next

            '   連続する重複点を削除する
            If .Count >= 3 Then
                If .Item(0).Identical(vertexes.Item(1)) Then
                    vertexes.Remove(1)
                End If
            End If
        End With

        Dim deleteOKOnce As Boolean

        ' This removes any inner point that shares X with both neighbours or Y with both, meaning
        ' it lies in a straight run. It restarts after each removal until none is left; for
        ' example, (0,0),(5,0),(10,0) loses (5,0).
        Do
            deleteOKOnce = False

            With vertexes
                For loopIndex As Integer = 1 To .Count - 2
                    Dim point0 As SdoPoint = .Item(loopIndex - 1)
                    Dim point1 As SdoPoint = .Item(loopIndex)
                    Dim point2 As SdoPoint = .Item(loopIndex + 1)

                    If (point1.IdenticalX(point0.X) AndAlso point1.IdenticalX(point2.X)) _
                            OrElse (point1.IdenticalY(point0.Y) AndAlso point1.IdenticalY(point2.Y)) Then
                        vertexes.Remove(loopIndex)
                        deleteOKOnce = True

                        Exit For
                    End If
                Next
            End With
        Loop While deleteOKOnce
    End Sub

    ''' <summary>指定した頂点を指定した座標に移動し、直角になるように内角を調整します。</summary>
    ''' <param name="vertexes">頂点コレクション</param>
    ''' <param name="vertexeIndex">頂点インデックス</param>
    ''' <param name="newPoint">新しい座標</param>
    ''' <remarks>直角ポリラインは終点指定後、頂点が２点の時内角を調整し、終点を直角にする。</remarks>
    Public Shared Sub MoveVertexePointAddVertexes(ByVal vertexes As SdoPointCollection, ByVal vertexeIndex As Integer, ByVal newPoint As SdoPoint)
        ' For endpoint drags, side1 and side2 pick the first segment for index 0 and the last
        ' segment for the last index.
        Dim side1, side2 As Integer

        If vertexeIndex = 0 Then
            side1 = vertexeIndex
            side2 = vertexeIndex + 1
        ElseIf vertexeIndex = vertexes.Count - 1 Then
            side1 = vertexeIndex - 1
            side2 = vertexeIndex
        End If

        ' The segment angle in degrees, after RepairDegrees, decides which coordinate the existing
        ' endpoint takes. Strictly between 45 and 135 or between 225 and 315 it takes the new Y;
        ' otherwise it takes the new X. Either way it slides along its own segment, which keeps
        ' its direction.
        Dim degree As Double = SdoMath.RepairDegrees(SdoMath.Degrees(SdoTools.GetLineAngle(vertexes.Item(side1), vertexes.Item(side2))))

        If (degree > 45 AndAlso degree < 135) OrElse (degree > 225 AndAlso degree < 315) Then
            vertexes.Item(vertexeIndex).Y = newPoint.Y
        Else
            vertexes.Item(vertexeIndex).X = newPoint.X
        End If

        ' newPoint is then added beyond the end, inserted at 0 or appended, forming a new segment
        ' from the slid endpoint to the drop point. Example: if segment (0,0)-(0,10) falls in the
        ' Y case, a drop at (5,20) moves (0,10) to (0,20) and appends (5,20). The Count check uses
        ' the count before the append.
        If vertexeIndex = 0 Then
            vertexes.Insert(0, newPoint)
        ElseIf vertexeIndex = vertexes.Count - 1 Then
            vertexes.Add(newPoint)
        End If

        With vertexes

            '   節点直角数を調整する
            Dim compare As SdoPoint = .Item(.Count - 1)

            ' This is the same cleanup as in MoveVertexePoint. A drop on the line of the end
            ' segment, such as (0,20) in the example above, yields a duplicate point that is
            ' removed here, so no extra vertex remains.
            For ir As Integer = .Count - 2 To 1 Step -1
                If vertexes.Item(ir).Identical(compare) Then
                    vertexes.Remove(ir)
                Else
                    compare = .Item(ir)
                End If
            Next

            '   連続する重複点を削除する
            If .Count >= 3 Then
                If .Item(0).Identical(vertexes.Item(1)) Then
                    vertexes.Remove(1)
                End If
            End If
        End With

        Dim deleteOKOnce As Boolean

        Do
            deleteOKOnce = False

            With vertexes
                For loopIndex As Integer = 1 To .Count - 2
                    Dim point0 As SdoPoint = .Item(loopIndex - 1)
                    Dim point1 As SdoPoint = .Item(loopIndex)
                    Dim point2 As SdoPoint = .Item(loopIndex + 1)

                    If (point1.IdenticalX(point0.X) AndAlso point1.IdenticalX(point2.X)) _
                            OrElse (point1.IdenticalY(point0.Y) AndAlso point1.IdenticalY(point2.Y)) Then
                        vertexes.Remove(loopIndex)
                        deleteOKOnce = True

                        Exit For
                    End If
                Next
            End With
        Loop While deleteOKOnce
    End Sub

    ''' <summary>ペナルティ線を引く方向</summary>
    Friend Enum DrawModes
        ''' <summary>描画しない</summary>
        None

        ''' <summary>X方向に線を引く</summary>
        XType

        ''' <summary>Y方向に線を引く</summary>
        YType
    End Enum


End Class
