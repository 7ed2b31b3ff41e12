''' <summary>矩形</summary>
<Serializable()> _
Public Class SdoRectangleShape

    Inherits SdoShape

    ''' <summary>SdoRectangleShape クラスの新しいインスタンスを初期化します。</summary>
    ''' <param name="ownerCollection">所属する図形コレクション</param>
    ''' <param name="key">キー値</param>
    Public Sub New(ByVal ownerCollection As SdoShapeCollection, ByVal key As Integer, ByVal layerKey As Integer)
        MyBase.New(ownerCollection, key, layerKey)
    End Sub

    ''' <summary>(固定値) 図形タイプを返します。</summary>
    Public Overrides ReadOnly Property ShapeType() As SdoShapeTypes
        Get
            Return SdoShapeTypes.長方形
        End Get
    End Property

    ''' <summary>(固定値) 図形次元を返します。</summary>
    Public Overrides ReadOnly Property ShapeDimension() As SdoShapeDimensions
        Get
            Return SdoShapeDimensions.次元2
        End Get
    End Property

    ''' <summary>図形を描画します。</summary>
    ''' <param name="shape">描画する図形</param>
    ''' <param name="d">描画パラメータ</param>
    Public Overrides Sub StandardDrawShape(ByVal shape As SdoShape, ByVal d As SdoShapeDrawArgs)
        ' Fill, hatching and outline are drawn in that order. workRegion is shared, so a region
        ' built for a rotated fill is reused for hatching, and it is disposed before the outline
        ' is drawn.
        With d.Device
            With shape
                Dim workRegion As Region = Nothing

                '   塗り潰し
                If d.FillDraw AndAlso .FillDraw Then
                    ' When CreateFillBrush returns Nothing the fill is skipped. Otherwise the
                    ' brush is disposed right after this one use.
                    Dim fillBrush As Brush = .CreateFillBrush(d)

                    If fillBrush IsNot Nothing Then
                        '   四隅の座標が移動によってずれていない場合
                        If .Angle = 0 Then
                            With .WorkDatas
                                ' At Angle 0, WorkDatas items 0 and 2 are diagonal corners (see
                                ' RefreshBefore), so one axis-aligned rectangle fill covers the
                                ' shape.
                                d.Device.FillRectangle(fillBrush, .Item(0), .Item(2))
                            End With
                        Else
                            ' At any other angle, the region from CreateFillRegion is filled. A
                            ' Nothing region leaves the shape unfilled.
                            workRegion = .CreateFillRegion(d.Device)

                            If workRegion IsNot Nothing Then
                                d.Device.Graph.FillRegion(fillBrush, workRegion)
                            End If
                        End If

                        fillBrush.Dispose()
                    End If
                End If

                ' Hatching needs a region. One is created here only when the fill step did not
                ' already build it, for example at Angle 0 or with filling off.
                If shape.Hatching.CanHatching Then
                    If workRegion Is Nothing Then
                        workRegion = .CreateFillRegion(d.Device)
                    End If

                    If workRegion IsNot Nothing Then
                        shape.Hatching.Draw(shape, workRegion, d)
                    End If
                End If

                '   領域破棄
                If workRegion IsNot Nothing Then
                    workRegion.Dispose()
                End If

                '   線分
                If .LineDraw Then
                    Dim drawPen As SdoDrawPen = .CreateDrawPen(d)

                    If .Angle = 0 Then
                        With .WorkDatas
                            ' In edge mode, a pen of width 3 or more gets a compound array that
                            ' paints two bands, one at its outer edge and one at its inner edge,
                            ' each 1 unit wide. For width 4 the offset is 0.25, giving {0, 0.25,
                            ' 0.75, 1} and leaving the middle half empty.
                            If drawPen.Pen.Width >= 3 AndAlso d.LineWidthEdgeDraw Then
                                Dim offset As Single = 1 / drawPen.Pen.Width

                                drawPen.Pen.CompoundArray = New Single() {0, offset, 1 - offset, 1}
                            End If
                            d.Device.DrawRectangle(drawPen.Pen, .Item(0), .Item(2))
                        End With
                    Else
                        ' A rotated shape in edge mode is instead drawn as two rectangles with a
                        ' zero-width pen. One is offset outward and one inward by half of
                        ' LineWidth from the unrotated left-bottom corner, and each is rotated
                        ' about Pin by AngleRadians. With LineWidth 4, left-bottom (0,0), Width 10
                        ' and Height 6, the outer frame spans (-2,-2)-(12,8) and the inner
                        ' (2,2)-(8,4) before rotation.
                        If drawPen.Pen.Width >= 3 AndAlso d.LineWidthEdgeDraw Then
                            drawPen.Pen.Width = 0

                            Dim offset As Double = .LineWidth / 2
                            Dim points As New SdoPointCollection
                            Dim leftBottom As SdoPoint = .GetLeftBottomPoint
                            Dim startPoint As SdoPoint
                            Dim endPoint As SdoPoint

                            '   外枠
                            startPoint = leftBottom
                            endPoint = leftBottom

                            startPoint.Offset(-offset, -offset)
                            endPoint.Offset(shape.Width + offset, shape.Height + offset)

                            startPoint.Optimize(endPoint)

                            points.Clear()
                            points.Add(startPoint.X, startPoint.Y)
                            points.Add(endPoint.X, startPoint.Y)
                            points.Add(endPoint.X, endPoint.Y)
                            points.Add(startPoint.X, endPoint.Y)
                            ' The first corner is repeated as a fifth point because DrawLines
                            ' draws an open polyline; without it the frame would lack its closing
                            ' side.
                            points.Add(startPoint.X, startPoint.Y)

                            points.Rotation(shape.Pin, shape.AngleRadians)

                            d.Device.DrawLines(drawPen.Pen, points)

                            '   内枠
                            startPoint = leftBottom
                            endPoint = leftBottom

                            startPoint.Offset(offset, offset)
                            endPoint.Offset(shape.Width - offset, shape.Height - offset)

                            startPoint.Optimize(endPoint)

                            points.Clear()
                            points.Add(startPoint.X, startPoint.Y)
                            points.Add(endPoint.X, startPoint.Y)
                            points.Add(endPoint.X, endPoint.Y)
                            points.Add(startPoint.X, endPoint.Y)
                            points.Add(startPoint.X, startPoint.Y)

                            points.Rotation(shape.Pin, shape.AngleRadians)

                            d.Device.DrawLines(drawPen.Pen, points)
                        Else
                            ' A rotated outline outside edge mode is the four WorkDatas points
                            ' plus the first point again, drawn as one closed polyline.
                            Dim closedPoints As New SdoPointCollection(.WorkDatas)

                            closedPoints.Add(.WorkDatas.Item(0))

                            d.Device.DrawLines(drawPen.Pen, closedPoints)
                        End If
                    End If
                    drawPen.Dispose()
                End If
            End With
        End With
    End Sub

    ''' <summary>図形のオーナー コントロールから移動する際の図形を描画します。</summary>
    ''' <param name="d">描画パラメータ</param>
    ''' <param name="offsetX">Xオフセット値</param>
    ''' <param name="offsetY">Yオフセット値</param>
    Protected Overrides Sub DrawMovingMe(ByVal d As Belnedex.DrawingObjects.SdoMouseActionDrawArgs, ByVal offsetX As Double, ByVal offsetY As Double)
        ' The move preview and the handle preview both go to the base class's rectangle-type
        ' helpers.
        DrawMovingRectType(d, offsetX, offsetY)
    End Sub


    ''' <summary>図形のオーナー コントロールから新しい位置に編集ハンドルを移動する際の線を描画します。</summary>
    ''' <param name="d">描画パラメータ</param>
    ''' <param name="editHandle">移動する編集ハンドル</param>
    ''' <param name="offsetX">Xオフセット値</param>
    ''' <param name="offsetY">Yオフセット値</param>
    Public Overrides Sub DrawEditHandleMoving(ByVal d As SdoMouseActionDrawArgs, ByRef editHandle As SdoShapeEditHandle, ByVal offsetX As Double, ByVal offsetY As Double)
        DrawEditHandleMovingOfRectType(d, editHandle, offsetX, offsetY)
    End Sub


    ''' <summary>指定した固定点に対して、新しい座標の展開後の矩形のサイズを維持したまま、新しい座標の展開後のサイズを調整した座標を返します。</summary>
    ''' <param name="rectWidth">矩形の幅</param>
    ''' <param name="rectHeight">矩形の高さ</param>
    ''' <param name="oppositePoint">反対側の点</param>
    ''' <param name="handleMovedPoint">移動する座標</param>
    Public Shared Function GetAspectLockedCornerPoint(ByVal rectWidth As Double, ByVal rectHeight As Double, ByRef oppositePoint As SdoPoint, ByRef handleMovedPoint As SdoPoint) As SdoPoint
        ' Returns handleMovedPoint with one coordinate changed so the box from oppositePoint keeps
        ' the rectWidth:rectHeight ratio. zoom is 1 when the X and Y offsets share a sign, -1 when
        ' they differ, and 0 when either is zero. tempY matches the X offset and tempX matches the
        ' Y offset, and the larger box wins. A zero width or height leaves its derived value at
        ' the moved point. Example: for 4x2, opposite (0,0) and moved (6,1), tempY=3 and tempX=2,
        ' so the result is (6,3).
        Dim newPoint As New SdoPoint(handleMovedPoint)
        Dim zoom As Integer = Math.Sign(handleMovedPoint.X - oppositePoint.X) * Math.Sign(handleMovedPoint.Y - oppositePoint.Y)
        Dim tempY As Double = handleMovedPoint.Y
        Dim tempX As Double

        If rectWidth <> 0 Then
            Dim tempH As Double = (handleMovedPoint.X - oppositePoint.X) * rectHeight / rectWidth

            tempY = oppositePoint.Y + (tempH * zoom)
        End If

        tempX = handleMovedPoint.X

        If rectHeight <> 0 Then
            Dim tempW As Double = (handleMovedPoint.Y - oppositePoint.Y) * rectWidth / rectHeight

            tempX = oppositePoint.X + (tempW * zoom)
        End If

        If Math.Abs(handleMovedPoint.X - oppositePoint.X) >= Math.Abs(tempX - oppositePoint.X) Then
            newPoint.Y = tempY
        Else
            newPoint.X = tempX
        End If

        Return newPoint
    End Function

    Public Class EditHandleMovedValues
        Public FixedPoint As New SdoPoint
        Public Width As Double = 0
        Public Height As Double = 0
        Public Pin As New SdoPoint
        Public Points As New SdoPointCollection
    End Class

    ''' <summary>必要なデータを更新します。</summary>
    Protected Overrides Sub RefreshBefore()
        '   左下から右上への座標を生成します。
        Dim startPoint As SdoPoint = GetLeftBottomPoint()
        ' WorkDatas is rebuilt as four corners from GetLeftBottomPoint across Width and Height, in
        ' the order start, (end X, start Y), end, (start X, end Y), so items 0 and 2 are diagonal.
        ' For example, left-bottom (1,2) with Width 3 and Height 4 gives (1,2), (4,2), (4,6),
        ' (1,6).
        Dim endPoint As New SdoPoint(startPoint.X + Width, startPoint.Y + Height)

        startPoint.Optimize(endPoint)

        WorkDatas.Clear()
        WorkDatas.Add(startPoint.X, startPoint.Y)
        WorkDatas.Add(endPoint.X, startPoint.Y)
        WorkDatas.Add(endPoint.X, endPoint.Y)
        WorkDatas.Add(startPoint.X, endPoint.Y)
    End Sub

End Class
