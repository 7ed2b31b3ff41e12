''' <summary>直線</summary>
<Serializable()> _
Public Class SdoLineShape

    Inherits SdoShape

    ''' <summary>SdoLineShape クラスの新しいインスタンスを初期化します。</summary>
    ''' <param name="ownerCollection">所属する図形コレクション</param>
    ''' <param name="key">キー値</param>
    Public Sub New(ByVal ownerCollection As SdoShapeCollection, ByVal key As Integer, ByVal layerKey As Integer)
        MyBase.New(ownerCollection, key, layerKey)
    End Sub

    ''' <summary>(固定値) 図形タイプを返します。</summary>
    Public Overrides ReadOnly Property ShapeType() As SdoShapeTypes
        Get
            Return SdoShapeTypes.線分
        End Get
    End Property

    ''' <summary>(固定値) 図形次元を返します。</summary>
    Public Overrides ReadOnly Property ShapeDimension() As SdoShapeDimensions
        Get
            Return SdoShapeDimensions.次元1
        End Get
    End Property

    ''' <summary>図形を描画します。</summary>
    ''' <param name="shape">描画する図形。通常は自分自身ですが、直線終端記号から描画するためグル呼び出しする場合があります。</param>
    ''' <param name="d">描画パラメータ</param>
    Public Overrides Sub StandardDrawShape(ByVal shape As SdoShape, ByVal d As SdoShapeDrawArgs)
        ' Everything is read from the shape argument rather than from Me, so this routine can draw
        ' a shape other than itself. With LineDraw off, neither the line nor its tip symbols are
        ' drawn.
        If shape.LineDraw Then
            ' Both tip style infos go into the pen. That one pen is then used for the line body
            ' and for both tip symbols, which is why it is disposed only after the tips are drawn.
            Dim drawPen As SdoDrawPen = shape.CreateDrawPen(d, shape.LineStartTipPointStyleInfo, shape.LineEndTipPointStyleInfo)

            With shape.WorkDatas
                Dim width_1dot As Boolean = False

                ' In edge mode, a pen of width 3 or more is not drawn at full width. Its width is
                ' set to 0 and the outline of the band the line would cover is traced instead. For
                ' example, a width-5 line shows as a thin outline around a 5-unit-wide band.
                If drawPen.Pen.Width >= 3 AndAlso d.LineWidthEdgeDraw Then
                    drawPen.Pen.Width = 0

                    width_1dot = True
                End If
                If width_1dot Then
                    ' The outline polygon comes from the two work points, the shape's LineWidth
                    ' and its circle division settings, and is drawn with the zero-width pen set
                    ' above.
                    d.Device.DrawLines(drawPen.Pen, SdoTools.GetRegionOfLine(.Item(0), .Item(1), shape.LineWidth, shape.CircleDivMinCount, shape.CircleDivMaxLineLength))
                Else
                    ' In the ordinary case, a single segment runs from work point 0 to work point
                    ' 1 with the full pen.
                    d.Device.DrawLine(drawPen.Pen, .Item(0), .Item(1))
                End If

                ' The start tip is anchored at point 0 with point 1 as its second reference, and
                ' the end tip at point 1 with point 0. Each symbol is placed from its own end
                ' toward the other, and both use the pen as it is now, possibly at width 0.
                If shape.LineStartTipPointStyleInfo.LineTipPointStyle IsNot Nothing Then
                    shape.LineStartTipPointStyleInfo.Draw(d, drawPen.Pen, shape.LineWidth, .Item(0), .Item(1))
                End If
                If shape.LineEndTipPointStyleInfo.LineTipPointStyle IsNot Nothing Then
                    shape.LineEndTipPointStyleInfo.Draw(d, drawPen.Pen, shape.LineWidth, .Item(1), .Item(0))
                End If
            End With

            drawPen.Dispose()
        End If
    End Sub

    ''' <summary>図形のオーナー コントロールから移動する際の線を描画します。</summary>
    ''' <param name="d">描画パラメータ</param>
    ''' <param name="offsetX">Xオフセット値</param>
    ''' <param name="offsetY">Yオフセット値</param>
    Protected Overrides Sub DrawMovingMe(ByVal d As SdoMouseActionDrawArgs, ByVal offsetX As Double, ByVal offsetY As Double)
        With WorkDatas
            ' For the move preview, both endpoints are shifted by the same offset into new local
            ' points, and WorkDatas itself is not changed. For example, (0,0)-(10,0) with offset
            ' (3,2) previews (3,2)-(13,2).
            Dim p1 As New SdoPoint(.Item(0).X + offsetX, .Item(0).Y + offsetY)
            Dim p2 As New SdoPoint(.Item(1).X + offsetX, .Item(1).Y + offsetY)

            d.Device.DrawLine(d.DrawPen, p1, p2)
        End With
    End Sub

    ''' <summary>図形のオーナー コントロールから新しい位置に編集ハンドルを移動する際の線を描画します。</summary>
    ''' <param name="d">描画パラメータ</param>
    ''' <param name="editHandle">移動する編集ハンドル</param>
    ''' <param name="offsetX">Xオフセット値</param>
    ''' <param name="offsetY">Yオフセット値</param>
    ''' <remarks>直線は終点指定ドラッグ有りなので終点判定をします。</remarks>
    Public Overrides Sub DrawEditHandleMoving(ByVal d As SdoMouseActionDrawArgs, ByRef editHandle As SdoShapeEditHandle, ByVal offsetX As Double, ByVal offsetY As Double)
        ' A move handle previews the whole shape through DrawMoving. A start handle shifts point
        ' 0, and any other handle type falls into Case Else and is treated as the end point.
        If editHandle.HandleType = SdoShapeEditHandleTypes.移動 Then
            DrawMoving(d, offsetX, offsetY)
        Else
            With WorkDatas
                Select Case editHandle.HandleType
                    Case SdoShapeEditHandleTypes.始点
                        Dim moved As New SdoPoint(.Item(0).X + offsetX, .Item(0).Y + offsetY)

                        d.Device.DrawLine(d.DrawPen, moved, .Item(1))

                    Case Else
                        Dim moved As New SdoPoint(.Item(1).X + offsetX, .Item(1).Y + offsetY)

                        d.Device.DrawLine(d.DrawPen, .Item(0), moved)
                End Select
            End With
        End If
    End Sub

    ''' <summary>指定した頂点を指定した座標に移動します。</summary>
    ''' <param name="vertexeIndex">頂点インデックス</param>
    ''' <param name="newPoint">新しい座標</param>
    Public Overrides Sub MoveVertexePoint(ByVal vertexeIndex As Integer, ByVal newPoint As SdoPoint)
        ' This delegates to the shared overload, which SdoPolylineShape also calls with its own
        ' vertices.
        MoveVertexePoint(Me.Vertexes, vertexeIndex, newPoint)
    End Sub

    ''' <summary>指定した頂点コレクションの頂点を指定した頂点にインデックスに重複点を許さず移動します。</summary>
    ''' <param name="vertexes">頂点コレクション</param>
    ''' <param name="vertexeIndex">頂点インデックス</param>
    ''' <param name="newPoint">新しい座標</param>
    Public Overloads Shared Sub MoveVertexePoint(ByVal vertexes As SdoPointCollection, ByVal vertexeIndex As Integer, ByVal newPoint As SdoPoint)
        ' An index outside 0..Count-1 is ignored, and a point identical to the current one is not
        ' written. Otherwise a New SdoPoint built from newPoint replaces the entry, so the stored
        ' vertex is a different instance from the caller's argument.
        If vertexeIndex >= 0 AndAlso vertexeIndex < vertexes.Count Then
            If vertexes.Item(vertexeIndex).Identical(newPoint) = False Then
                vertexes.Item(vertexeIndex) = New SdoPoint(newPoint)
            End If
        End If
    End Sub

    ''' <summary>必要なデータを更新します。</summary>
    Protected Overrides Sub RefreshBefore()
        ' Unless the pin type is Custom, the pin is reset to the midpoint of the two vertices; for
        ' example, (0,0) and (10,4) give (5,2). This reads Vertexes, not WorkDatas. Drawing later
        ' reads items 0 and 1 of WorkDatas, so two vertices are required.
        If _pinType <> SdoShapePinTypes.Custom Then
            _pin.X = (Vertexes.Item(0).X + Vertexes.Item(1).X) / 2
            _pin.Y = (Vertexes.Item(0).Y + Vertexes.Item(1).Y) / 2
        End If

        WorkDatas.Import(Vertexes)
    End Sub

    ''' <summary>カレント図形を元に、図形の広がりを示す矩形領域を返します。</summary>
    ''' <returns>ViewRectRegion プロパティ値</returns>
    Protected Overrides Function GetViewRectRegion() As SdoRectRegion
        ' The extent starts from the rectangle of the line itself. When the line is drawn, it
        ' grows to include every shape of each tip symbol as it would be placed at its end.
        Dim region As SdoRectRegion = GetRectRegion(True)
        Dim points As SdoPointCollection

        If LineDraw Then
            points = WorkDatas

            '  始点側
            If LineStartTipPointStyleInfo IsNot Nothing AndAlso LineStartTipPointStyleInfo.LineTipPointStyle IsNot Nothing Then
                With LineStartTipPointStyleInfo.LineTipPointStyle
                    For Each origShape As SdoShape In .ShapeList
                        ' Each template shape is deep-cloned before SetDrawShape positions it, so
                        ' the measurement does not move the tip style's own shapes.
                        Dim stShape As SdoShape = origShape.DeepClone

                        LineStartTipPointStyleInfo.SetDrawShape(stShape, LineWidth, points.Item(0), points.Item(1))

                        region.AddMaxMin(stShape.ViewRectRegion)
                    Next
                End With
            End If
            '  終点側
            If LineEndTipPointStyleInfo IsNot Nothing AndAlso LineEndTipPointStyleInfo.LineTipPointStyle IsNot Nothing Then
                With LineEndTipPointStyleInfo.LineTipPointStyle
                    For Each origShape As SdoShape In .ShapeList
                        Dim stShape As SdoShape = origShape.DeepClone

                        ' The end side passes point 1 then point 0, the same order
                        ' StandardDrawShape uses, so the measured symbol matches the drawn one.
                        LineEndTipPointStyleInfo.SetDrawShape(stShape, LineWidth, points.Item(1), points.Item(0))

                        region.AddMaxMin(stShape.ViewRectRegion)
                    Next
                End With
            End If
        End If

        Return region
    End Function

End Class
