' Defines two drawing shapes derived from SdoShape: a spline that passes through its vertices and
' a zero-dimensional marker that synchronises display position between drawings. Each class
' overrides RefreshBefore to fill WorkDatas, the point list later used for drawing and hit tests,
' and to set _pin. The spline turns each span between neighbouring vertices into a Bezier segment
' built by SdoTools from four consecutive points, while the marker imports a circle outline.
' During mouse editing, DrawEditHandleMoving previews the result and falls back to DrawMoving when
' the whole shape is dragged.
Option Strict On
Option Explicit On
Imports System.Drawing

''' <summary>
''' スプライン図形基本クラス
''' </summary>
<Serializable()> _
Public Class SdoSplineShape
    Inherits SdoShape


    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="ownerCollection">このプロパティの属するコレクション</param>
    ''' <param name="key">キー</param>
    Public Sub New(ByVal ownerCollection As SdoShapeCollection, ByVal key As Integer, ByVal layerKey As Integer)
        MyBase.New(ownerCollection, key, layerKey)
    End Sub

    ''' <summary>図形タイプ</summary>
    Public Overrides ReadOnly Property ShapeType() As SdoShapeTypes
        Get
            Return SdoShapeTypes.スプライン
        End Get
    End Property

    ''' <summary>次元</summary>
    Public Overloads Overrides ReadOnly Property ShapeDimension() As SdoShapeDimensions
        Get
            Return SdoShapeDimensions.次元1
        End Get
    End Property


#Region "イベントオーバーライド"
    ''' <summary>編集図形移動・編集ハンドル移動時の描画</summary>
    Public Overrides Sub DrawEditHandleMoving(ByVal d As SdoMouseActionDrawArgs, ByRef editHandle As SdoShapeEditHandle, ByVal offsetX As Double, ByVal offsetY As Double)
        ' Any handle other than 移動 reshapes the curve, so the preview is built from vertex
        ' positions in ps with the offset added only to the dragged vertex.
        If Not editHandle.HandleType = SdoShapeEditHandleTypes.移動 Then
            'ハンドル移動
            Dim dev As SdoDevice = d.Device
            ' ps holds Count+2 points: vertex n sits at n+1 and the first and last slots are outer
            ' control points; for example, 3 vertices give ps(0) to ps(4).
            Dim ps(Me.Vertexes.Count + 1) As SdoPoint
            'コント0 + 頂点 + コント1
            For n As Integer = 0 To Me.Vertexes.Count - 1
                ps(n + 1) = Me.Vertexes.Item(n)
            Next
            '移動対象のインデックス
            Dim psIndex As Integer = 0
            Select Case editHandle.HandleType
                Case SdoShapeEditHandleTypes.始点
                    psIndex = 0
                Case SdoShapeEditHandleTypes.終点
                    ' The end handle maps to the last vertex and the start handle to vertex 0,
                    ' while other handles carry their own vertex index.
                    psIndex = Me.Vertexes.Count - 1
                Case Else
                    psIndex = editHandle.VertexesPointIndex
            End Select
            'オフセット反映
            With ps(psIndex + 1)
                .X += offsetX
                .Y += offsetY
            End With

            'コントロール0・１
            ps(0) = ps(1)
            ps(ps.Length - 1) = ps(ps.Length - 2)

            ' One segment is drawn per adjacent vertex pair, as 25 straight pieces starting at the
            ' segment's first point; 3 vertices give segments from ps(0..3) and ps(1..4), 50 lines
            ' in all.
            For i As Integer = 1 To Me.Vertexes.Count - 1
                Dim cvt As SdoPoint4 = SdoTools.GetBezierCvt(ps(i - 1), ps(i), ps(i + 1), ps(i + 2))
                Dim pp As New SdoPoint(cvt.X1, cvt.Y1)
                For n As Integer = 1 To 25
                    Dim brz As SdoPoint = SdoTools.GetBezierData(cvt, n / 25)
                    dev.DrawLine(d.DrawPen, pp, brz)
                    pp = brz
                Next
            Next
        Else
            '移動
            DrawMoving(d, offsetX, offsetY)
        End If
    End Sub

    ''' <summary>頂点移動</summary>
    Public Overrides Sub MoveVertexePoint(ByVal vertexeIndex As Integer, ByVal newPoint As SdoPoint)
        ' Delegates to the shared routine of SdoLineShape, so spline vertices are edited the same
        ' way as line vertices.
        SdoLineShape.MoveVertexePoint(Me.Vertexes, vertexeIndex, newPoint)
    End Sub

    ''' <summary>描画・ヒット事前処理</summary>
    Protected Overrides Sub RefreshBefore()
        ' WorkDatas is rebuilt from scratch on every refresh.
        Me.WorkDatas.Clear()

        Select Case Me.Vertexes.Count
            ' Curves are produced only with three or more vertices; two or fewer are joined with
            ' straight lines.
            Case Is > 2
                '曲線描画パラメータの作成
                Dim ps(Me.Vertexes.Count + 1) As SdoPoint
                For i As Integer = 1 To Me.Vertexes.Count
                    ps(i) = New SdoPoint(Me.Vertexes.Item(i - 1).X, Me.Vertexes.Item(i - 1).Y)
                Next
                ' The same outer control point copying as the edit preview is used; ps(Count) is
                ' the last vertex.
                ps(0) = ps(1)
                ps(ps.Length - 1) = ps(Me.Vertexes.Count)

                For i As Integer = 1 To Me.Vertexes.Count - 1
                    Dim cvt As SdoPoint4 = SdoTools.GetBezierCvt(ps(i - 1), ps(i), ps(i + 1), ps(i + 2))
                    ' Each segment adds its start point and then SplineSeparateCount points ending
                    ' at its far vertex, so each joint vertex is added twice and left for
                    ' Optimize.
                    Me.WorkDatas.Add(cvt.X1, cvt.Y1)
                    For n As Integer = 1 To SdoConstants.SplineSeparateCount
                        Dim brz As SdoPoint = SdoTools.GetBezierData(cvt, n / SdoConstants.SplineSeparateCount)
                        Me.WorkDatas.Add(brz.X, brz.Y)
                    Next
                Next
            Case Else
                '直線表示
                For i As Integer = 0 To Me.Vertexes.Count - 1
                    Me.WorkDatas.Add(Me.Vertexes.Item(i).X, Me.Vertexes.Item(i).Y)
                Next
        End Select
        '複数点(ポリライン)の連続する同一点を削除するなど最適化する
        Me.WorkDatas.Optimize()
        '用紙貼付開始座標が自動の場合は算出
        If Not _pinType = SdoShapePinTypes.Custom Then
            ' The automatic pin is the centre of the bounding rectangle of the computed curve
            ' points, not of the vertices.
            _pin = Me.WorkDatas.GetRectRegion.Center
        End If
    End Sub

#End Region

End Class

''' <summary>
''' 図面間描画表示位置同期図形基本クラス
''' ※両方の図面とも１つである時のみ使用可能
''' </summary>
<Serializable()> _
Public Class SdoStartingPointShape
    Inherits SdoShape


    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="ownerCollection">このプロパティの属するコレクション</param>
    ''' <param name="key">キー</param>
    Public Sub New(ByVal ownerCollection As SdoShapeCollection, ByVal key As Integer, ByVal layerKey As Integer)
        MyBase.New(ownerCollection, key, layerKey)
    End Sub

    ''' <summary>図形タイプ</summary>
    Public Overrides ReadOnly Property ShapeType() As SdoShapeTypes
        Get
            Return SdoShapeTypes.図面間表示位置同期点
        End Get
    End Property

    ''' <summary>次元</summary>
    Public Overloads Overrides ReadOnly Property ShapeDimension() As SdoShapeDimensions
        Get
            Return SdoShapeDimensions.次元0
        End Get
    End Property


#Region "イベントオーバーライド"
    ''' <summary>標準の図形描画</summary>
    ''' <param name="shape">描画図形</param>
    ''' <param name="d">描画引数</param>
    Public Overrides Sub StandardDrawShape(ByVal shape As SdoShape, ByVal d As SdoShapeDrawArgs)
        ' The whole marker is skipped unless the draw arguments ask for starting points.
        If d.StartingPointDraw = False Then Exit Sub
        With DirectCast(shape, SdoStartingPointShape)
            Dim dev As SdoDevice = d.Device
            Dim dp As SdoDrawPen = .CreateDrawPen(d)
            Dim sp As New SdoPoint(.Center)
            Dim g As Graphics = dev.Graph
            ' The centre squares are drawn in device pixels and keep the same screen size, while
            ' the circles use drawing coordinates and scale with the view.
            Dim dpt As Point = dev.GetDevicePoint(sp)
            g.DrawRectangle(dp.Pen, dpt.X - 1, dpt.Y - 1, 2, 2)
            g.DrawRectangle(dp.Pen, dpt.X, dpt.Y, 1, 1)
            Dim mr As Double = .GetMaxRadius()
            ' The inner ring has three quarters of the maximum radius; a maximum of 8 gives 6.
            Dim r As Double = mr / 4 * 3
            ' DrawEllipse is given the opposite corners of the circle's bounding square.
            dev.DrawEllipse(dp.Pen, sp.X - r, sp.Y - r, sp.X + r, sp.Y + r)
            r = mr
            dev.DrawEllipse(dp.Pen, sp.X - r, sp.Y - r, sp.X + r, sp.Y + r)
        End With
    End Sub


    ''' <summary>自身の移動描画</summary>
    Protected Overrides Sub DrawMovingMe(ByVal d As SdoMouseActionDrawArgs, ByVal offsetX As Double, ByVal offsetY As Double)
        Dim dev As SdoDevice = d.Device
        Dim dp As Pen = d.DrawPen
        ' Same figure as StandardDrawShape, but with the centre shifted by the drag offset and
        ' drawn with the mouse action pen.
        Dim sp As New SdoPoint(Me.Center.X + offsetX, Me.Center.Y + offsetY)
        Dim g As Graphics = dev.Graph
        Dim dpt As Point = dev.GetDevicePoint(sp)
        g.DrawRectangle(dp, dpt.X - 1, dpt.Y - 1, 2, 2)
        g.DrawRectangle(dp, dpt.X, dpt.Y, 1, 1)
        Dim mr As Double = Me.GetMaxRadius()
        Dim r As Double = mr / 4 * 3
        dev.DrawEllipse(dp, sp.X - r, sp.Y - r, sp.X + r, sp.Y + r)
        r = mr
        dev.DrawEllipse(dp, sp.X - r, sp.Y - r, sp.X + r, sp.Y + r)
    End Sub

    ''' <summary>編集図形移動・編集ハンドル移動時の描画</summary>
    Public Overrides Sub DrawEditHandleMoving(ByVal d As SdoMouseActionDrawArgs, ByRef editHandle As SdoShapeEditHandle, ByVal offsetX As Double, ByVal offsetY As Double)
        '移動
        DrawMoving(d, offsetX, offsetY)
    End Sub

    ''' <summary>描画・ヒット事前処理</summary>
    Protected Overrides Sub RefreshBefore()
        'ヒット
        Me._pin = Me.Center
        ' Hit tests use a circle polygon at the outer radius, whose point count depends on
        ' CircleDivMinCount and CircleDivMaxLineLength.
        Me.WorkDatas.Import(SdoTools.CreateCirclePoints(Me.Center, Me.GetMaxRadius, Me.CircleDivMinCount, Me.CircleDivMaxLineLength))
    End Sub

    ''' <summary>範囲を返す</summary>
    Protected Overloads Overrides Function GetRectRegion(Optional ByVal isLineWidth As Boolean = False) As SdoRectRegion
        ' The region is a square of side 2r around the centre, whatever isLineWidth is; the upper
        ' Y value is passed second.
        Dim r As Double = Me.GetMaxRadius
        Dim res As New SdoRectRegion(Me.Center.X - r, Me.Center.Y + r, Me.Center.X + r, Me.Center.Y - r)
        res.Optimize()
        Return res
    End Function

#End Region

    ''' <summary>最大長</summary>
    Public Function GetMaxRadius() As Double
        ' The radius is a fixed constant and is the same for every instance.
        Return SdoConstants.ShapeStartingPointHarfMM
    End Function
End Class
