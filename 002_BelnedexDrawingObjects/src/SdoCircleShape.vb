' Draws and edits a full circle described by Center and Radius. The standard drawing routine
' fills, hatches and strokes the shape handed to it. The selection and drag previews draw straight
' from Center and Radius, and RefreshBefore turns the circle into a closed outline of points in
' WorkDatas.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Belnedex.DrawingObjects.Utilities


    ''' <summary>
    ''' </summary>
    ''' <remarks></remarks>
<Serializable()>
Public Class SdoCircleShape
    Inherits SdoShape

    Public Sub New(ByVal ownerCollection As SdoShapeCollection, ByVal key As Integer, ByVal layerKey As Integer)
        MyBase.New(ownerCollection, key, layerKey)
        ' The circle is marked closed from construction.
        Closed = True
    End Sub

    Public Overrides ReadOnly Property ShapeType() As SdoShapeTypes
        Get
            Return SdoShapeTypes.円
        End Get
    End Property

    '図形の基本寸法（０：点、１：線、２：面、３：立体）
    Public Overrides ReadOnly Property ShapeDimension() As SdoShapeDimensions
        Get
            Return SdoShapeDimensions.次元1
        End Get
    End Property

#Region "描画"

    ''' <summary>
    ''' Every value is read from the shape argument, not from Me.
    ''' </summary>
    Public Overrides Sub StandardDrawShape(ByVal shape As SdoShape, ByVal d As SdoShapeDrawArgs)
        Dim device = d.Device
        Dim cir = shape

        '塗りつぶし
        If d.FillDraw AndAlso cir.FillDraw Then
            ' Filling needs both the draw arguments and the shape to allow it; when
            ' CreateFillBrush returns Nothing the fill is skipped.
            Dim brush = cir.CreateFillBrush(d)
            If brush IsNot Nothing Then
                device.FillCircle(brush, cir.Center, cir.Radius)
                brush.Dispose()
            End If
        End If

        If cir.Hatching.CanHatching Then
            Dim gp = New GraphicsPath
            ' The hatch region is the ellipse inscribed in RectRegion, converted to device
            ' coordinates.
            gp.AddEllipse(device.GetDeviceRectangle(cir.RectRegion.X1, cir.RectRegion.Y1, cir.RectRegion.X2, cir.RectRegion.Y2))
            Dim reg As Region = New Region(gp)
            gp.Dispose()
            If reg IsNot Nothing Then
                cir.Hatching.Draw(shape, reg, d)
                reg.Dispose()
            End If
        End If

        '線
        If cir.LineDraw Then
            Dim pen = cir.CreateDrawPen(d)
            ' For thick pens with edge drawing on, the compound array strokes only two thin bands
            ' at the edges; for example, width 4 gives j = 0.25 and {0, 0.25, 0.75, 1}, that is
            ' two bands one unit wide.
            If pen.Pen.Width >= 3 AndAlso d.LineWidthEdgeDraw Then
                Dim j = 1 / pen.Pen.Width
                pen.Pen.CompoundArray = {0, j, 1 - j, 1}
            End If
            device.DrawCircle(pen.Pen, cir.Center, cir.Radius)
            pen.Dispose()
        End If
        cir = Nothing
    End Sub

    ''' <summary>
    ''' 図形が選択されている時の描画
    ''' </summary>
    ''' <param name="d">描画情報クラス</param>
    ''' <remarks></remarks>
    Public Overrides Sub DrawSelection(ByVal d As SdoShapeSelectionDrawArgs)
        ' The base pen is drawn first and the selection pen over it, so the outline shows two
        ' layers.
        d.Device.DrawCircle(d.DrawPenOfBase, Center, Radius)
        d.Device.DrawCircle(d.DrawPen, Center, Radius)
    End Sub

    Protected Overrides Sub DrawMovingMe(ByVal d As SdoMouseActionDrawArgs, ByVal offsetX As Double, ByVal offsetY As Double)
        d.Device.DrawCircle(d.DrawPen, _
                            Center.X + offsetX, Center.Y + offsetY, _
                            Radius)
    End Sub

#End Region
#Region " 図形編集ハンドルの移動時の描画 "

    ''' <summary>
    ''' 編集ハンドルの移動時の図形の描画
    ''' </summary>
    ''' <param name="d">描画情報クラス</param>
    ''' <remarks></remarks>
    Public Overrides Sub DrawEditHandleMoving(ByVal d As SdoMouseActionDrawArgs, ByRef editHandle As SdoShapeEditHandle, _
                                  ByVal offsetX As Double, ByVal offsetY As Double)
        If editHandle.HandleType = SdoShapeEditHandleTypes.移動 Then
            DrawMoving(d, offsetX, offsetY)
            Exit Sub
        End If

        Dim device = d.Device
        '各線のハンドルに従って線を移動
        If _editHandles.Count = 0 Then
            ' With no handles, the drag offset itself is the radius, drawn along with the radius
            ' line.
            device.DrawCircle(d.DrawPen, Center, Math.Sqrt(offsetX ^ 2 + offsetY ^ 2))
            device.DrawLine(d.DrawPen, Center.X, Center.Y, Center.X + offsetX, Center.Y + offsetY)
        Else
            ' Otherwise the first handle of the dragged type is used; the radius is its distance
            ' from Center after the offset, e.g. Center (0,0), handle (10,0) and offset (0,5) give
            ' √125 ≈ 11.18.
            For j = 0 To _editHandles.Count - 1
                If _editHandles.Item(j).HandleType = editHandle.HandleType Then
                    Dim r = Math.Sqrt((_editHandles.Item(j).Point.X + offsetX - Center.X) ^ 2 + (_editHandles.Item(j).Point.Y + offsetY - Center.Y) ^ 2)
                    device.DrawCircle(d.DrawPen, Center, r)
                    device.DrawLine(d.DrawPen, Center.X, Center.Y, _
                                    _editHandles.Item(j).Point.X + offsetX, _
                                    _editHandles.Item(j).Point.Y + offsetY)
                    Exit For
                End If
            Next
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The pin follows Center unless it is Custom, and WorkDatas receives a closed ring of points
    ''' around the circle.
    ''' </summary>
    Protected Overrides Sub RefreshBefore()
        '基点の再計算
        If Not (_pinType = SdoShapePinTypes.Custom) Then
            _pin = Center
        End If
        '円の外形点群を作成
        WorkDatas.Import(SdoTools.CreateCirclePoints(Center, Radius, CircleDivMinCount, CircleDivMaxLineLength))
    End Sub


End Class
