' Represents an ellipse shape that draws either as an axis-aligned ellipse or, once rotated, as
' the closed polygon held in WorkDatas. RefreshBefore fills WorkDatas with points around the
' center found from the left-bottom point, width and height. Every rotated drawing path here reads
' those points, so each one depends on that refresh having run. StandardDrawShape paints in a
' fixed order: fill, then hatching clipped to a region, then the outline. The selection and move
' previews use the same unrotated/rotated split, and ChangeScale scales child shapes, the pin, the
' size and the function points about one given point.
Imports System
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.IO

''' <summary>
''' オブジェクト情報(楕円)
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class SdoEllipseShape
    Inherits SdoShape

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'メンバー定数
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'メンバー変数
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'コンストラクタ
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ''' <summary>
    ''' オブジェクトを初期化します。
    ''' </summary>
    ''' <param name="ownerCollection">Shapeコレクション</param>
    ''' <param name="key">キー情報</param>
    ''' <param name="layerKey">レイヤーキー情報</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal ownerCollection As SdoShapeCollection, ByVal key As Integer, ByVal layerKey As Integer)
        ' No ellipse-specific state is set; the owner collection, key and layer key all go to
        ' SdoShape.
        MyBase.New(ownerCollection, key, layerKey)

    End Sub


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'プロパティー
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ''' <summary>
    ''' この図形の形を表す値を取得します。
    ''' </summary>
    ''' <returns>図形の形</returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ShapeType() As SdoShapeTypes
        Get
            Return SdoShapeTypes.楕円
        End Get
    End Property

    ''' <summary>
    ''' 自身の次元を取得します。
    ''' </summary>
    ''' <value>自身の次元</value>
    ''' <returns>自身の次元</returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ShapeDimension As SdoShapeDimensions
        Get
            Return SdoShapeDimensions.次元2
        End Get
    End Property

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'イベント
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'メソッド
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ''' <summary>
    ''' 標準の図形描画が行われます。
    ''' </summary>
    ''' <param name="shape">対象のSdoShapeオブジェクト</param>
    ''' <param name="d">Shapeオブジェクト描画に必要なデータ群</param>
    ''' <remarks></remarks>
    Public Overrides Sub StandardDrawShape(ByVal shape As SdoShape, ByVal d As SdoShapeDrawArgs)
        Dim dev As SdoDevice = d.Device
        Dim si As SdoShape = shape

        ' The left-bottom point is the origin of the unrotated box. The device calls below take
        ' two opposite corners (x1, y1, x2, y2), not a width and height, so the right-top corner
        ' is passed as the origin plus Width and Height.
        Dim wpOffset As SdoPoint = si.GetLeftBottomPoint
        ' One region is shared by fill and hatching. When the shape is rotated, the region built
        ' for the fill is reused by the hatching and disposed once after both steps.
        Dim reg As Region = Nothing

        '塗りつぶし描画
        If d.FillDraw AndAlso si.FillDraw Then
            ' CreateFillBrush may return Nothing; the fill is then skipped, but hatching and
            ' outline still run.
            Dim br As Brush = si.CreateFillBrush(d)
            If br Is Nothing = False Then
                ' Only an exact zero angle takes the axis-aligned path; any other value, however
                ' small, goes through the fill region built from the shape.
                If si.Angle = 0D Then
                    '回転していない場合
                    dev.FillEllipse(br, wpOffset.X, wpOffset.Y, wpOffset.X + si.Width, wpOffset.Y + si.Height)
                Else
                    '回転している場合
                    reg = si.CreateFillRegion(dev)
                    If reg Is Nothing = False Then
                        dev.Graph.FillRegion(br, reg)
                    End If
                End If
                ' The brush is disposed here, whichever branch used it.
                br.Dispose()
            End If
        End If

        '変換ハッチング描画(作られたリージョンを返す)
        If si.Hatching.CanHatching Then
            '作られたリージョンを返す
            If si.Angle = 0D Then
                '回転していない場合
                Dim path As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath
                ' In the unrotated case no fill region exists yet, so the hatching region is built
                ' from the ellipse inscribed in the device rectangle of the two corners.
                path.AddEllipse(dev.GetDeviceRectangle(wpOffset.X, wpOffset.Y, wpOffset.X + si.Width, wpOffset.Y + si.Height))
                reg = New Region(path)
                path.Dispose()
            Else
                '回転している場合
                '既にあるのならそれを使う。
                If reg Is Nothing Then reg = si.CreateFillRegion(dev)
            End If
            If reg Is Nothing = False Then
                si.Hatching.Draw(shape, reg, d)
            End If
        End If
        ' Disposes whichever region the fill or hatching step created; nothing below uses it.
        If reg Is Nothing = False Then reg.Dispose()

        '線画描画
        If si.LineDraw Then
            Dim pen As SdoDrawPen = si.CreateDrawPen(d)
            If si.Angle = 0D Then
                '回転していない場合
                If pen.Pen.Width >= 3.0F AndAlso d.LineWidthEdgeDraw Then
                    ' Edge drawing for lines at least 3 wide: the compound array keeps two bands
                    ' at the stroke's edges, each 1/Width of the width, so each band is one unit
                    ' thick. Example: Width 4 gives margin 0.25 and bands 0–0.25 and 0.75–1,
                    ' leaving the middle half hollow.
                    Dim margin As Single = 1.0F / pen.Pen.Width
                    pen.Pen.CompoundArray = New Single() {0, margin, 1.0F - margin, 1.0F}
                End If
                dev.DrawEllipse(pen.Pen, wpOffset.X, wpOffset.Y, wpOffset.X + si.Width, wpOffset.Y + si.Height)
            Else
                '回転している場合
                If pen.Pen.Width >= 3.0F AndAlso d.LineWidthEdgeDraw Then
                    ' For a rotated thick line with edge drawing, the pen is narrowed to width 0.
                    ' The polygon built by SdoTools.GetRegionOfLines from the work points and
                    ' LineWidth is drawn instead, so only the outline of the thick stroke appears.
                    pen.Pen.Width = 0
                    Dim reg0 As SdoRegion = SdoTools.GetRegionOfLines(si.WorkDatas, True, si.LineWidth, si.CircleDivMinCount, si.CircleDivMaxLineLength)
                    dev.DrawPolygon(pen.Pen, reg0)
                Else
                    ' A new collection is built so that appending the first point to close the
                    ' loop does not grow WorkDatas; WorkDatas must hold at least one point.
                    Dim wps As SdoPointCollection = New SdoPointCollection(si.WorkDatas)
                    wps.Add(si.WorkDatas.Item(0))
                    dev.DrawLines(pen.Pen, wps)
                End If
            End If
            ' The pen wrapper is disposed after whichever branch drew.
            pen.Dispose()
        End If
        si = Nothing
    End Sub

    ''' <summary>
    ''' 選択状態の描画を行います。
    ''' </summary>
    ''' <param name="d">Shapeオブジェクト描画に必要なデータ群</param>
    ''' <remarks></remarks>
    Public Overrides Sub DrawSelection(ByVal d As SdoShapeSelectionDrawArgs)
        Dim dev As SdoDevice = d.Device

        ' Reads the _angle field directly: a zero angle draws the ellipse from its corners,
        ' otherwise the closed work-point polygon is drawn.
        If Me._angle = 0D Then
            Dim wpOffset As SdoPoint = GetLeftBottomPoint()
            ' Drawn twice, first with the base pen and then with the selection pen on top, giving
            ' a two-layer selection outline.
            dev.DrawEllipse(d.DrawPenOfBase, wpOffset.X, wpOffset.Y, wpOffset.X + Me.Width, wpOffset.Y + Me.Height)
            dev.DrawEllipse(d.DrawPen, wpOffset.X, wpOffset.Y, wpOffset.X + Me.Width, wpOffset.Y + Me.Height)
        Else
            '1.5.0.キー操作(１)
            Dim wps As SdoPointCollection = New SdoPointCollection(Me.WorkDatas)
            wps.Add(Me.WorkDatas.Item(0))
            ' Same two-pen order as the unrotated case, applied to the polygon closed by repeating
            ' its first point.
            dev.DrawLines(d.DrawPenOfBase, wps)
            dev.DrawLines(d.DrawPen, wps)
        End If
    End Sub

    ''' <summary>
    ''' 自身の移動描画を行います。
    ''' </summary>
    ''' <param name="d">Shapeオブジェクト描画に必要なデータ群</param>
    ''' <param name="offsetX">X方向移動量</param>
    ''' <param name="offsetY">Y方向移動量</param>
    ''' <remarks></remarks>
    Protected Overrides Sub DrawMovingMe(ByVal d As SdoMouseActionDrawArgs, ByVal offsetX As Double, ByVal offsetY As Double)
        Dim dev As SdoDevice = d.Device

        If Me._angle = 0D Then
            Dim wpOffset As SdoPoint = GetLeftBottomPoint()
            ' The preview adds the offset to both corners without changing the shape itself.
            dev.DrawEllipse(d.DrawPen, wpOffset.X + offsetX, wpOffset.Y + offsetY, wpOffset.X + Me.Width + offsetX, wpOffset.Y + Me.Height + offsetY)
        Else
            '1.5.0.キー操作(１)
            Dim wps As SdoPointCollection = New SdoPointCollection(Me.WorkDatas)
            wps.Add(Me.WorkDatas.Item(0))
            ' The offset is applied to the closed copy, leaving WorkDatas in place.
            wps.Offset(offsetX, offsetY)
            dev.DrawLines(d.DrawPen, wps)
        End If
    End Sub


    ''' <summary>
    ''' 編集ハンドル移動時の描画表示を行います。
    ''' </summary>
    ''' <param name="d">マウス動作で使用するパラメータ群</param>
    ''' <param name="editHandle">移動確認を行う編集ハンドル</param>
    ''' <param name="offsetX">X方向移動量</param>
    ''' <param name="offsetY">Y方向移動量</param>
    ''' <remarks></remarks>
    Public Overrides Sub DrawEditHandleMoving(ByVal d As SdoMouseActionDrawArgs, ByRef editHandle As SdoShapeEditHandle, ByVal offsetX As Double, ByVal offsetY As Double)
        '矩形系処理
        DrawEditHandleMovingOfRectType(d, editHandle, offsetX, offsetY)
    End Sub

    ''' <summary>
    ''' オブジェクト情報の再計算を実施します。
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub RefreshBefore()
        ' Half the width and half the height are the ellipse's semi-axes.
        Dim w As Double = Me.Width / 2.0
        Dim h As Double = Me.Height / 2.0

        Dim wp1 As SdoPoint = GetLeftBottomPoint()
        Dim wp2 As SdoPoint = New SdoPoint(wp1.X + Me.Width, wp1.Y + Me.Height)

        ' Optimize is applied to the corner pair before the center is taken from wp1.
        wp1.Optimize(wp2)

        ' Example: left-bottom (10, 20), width 40 and height 30 give semi-axes 20 and 15 and
        ' center (30, 35). The generated points replace WorkDatas, with their density set by
        ' CircleDivMinCount and CircleDivMaxLineLength.
        Dim wpCenter As SdoPoint = New SdoPoint(wp1.X + w, wp1.Y + h)

        'WorkWpに設定
        Me.WorkDatas.Import(SdoTools.CreateEllipsePoints(wpCenter, w, h, Me.CircleDivMinCount, Me.CircleDivMaxLineLength))
    End Sub

    ''' <summary>
    ''' 2017/01/11追加
    ''' オブジェクトの拡大縮小を実施します。
    ''' </summary>
    ''' <param name="pin">拡大縮小の基点となるピン座標</param>
    ''' <param name="scaleXValue">X方向拡大縮小率</param>
    ''' <param name="scaleYValue">Y方向拡大縮小率</param>
    ''' <remarks></remarks>
    Public Overrides Sub ChangeScale(ByVal pin As SdoPoint, ByVal scaleXValue As Double, ByVal scaleYValue As Double)
        '子図形がいる場合処理
        For Each key As Integer In Me.ChildShapeKeys
            ' Each child is fetched from the owner collection by key, scaled about the same point
            ' and refreshed at once, before this shape's own values change.
            Dim shp As SdoShape = _ownerCollection(key)
            'オブジェクトの拡大縮小
            shp.ChangeScale(pin, scaleXValue, scaleYValue)
            shp.Refresh()
        Next
        ' The pin moves so that its distance from the given point is multiplied by the scale.
        ' Example: point (0, 0), pin (10, 5) and scales 2 and 3 give pin (20, 15).
        _pin.X = (pin.X + (_pin.X - pin.X) * scaleXValue)
        _pin.Y = (pin.Y + (_pin.Y - pin.Y) * scaleYValue)

        ' Size scales by the same factors; this method does not rebuild the ellipse's own work
        ' points.
        Me.Width *= scaleXValue
        Me.Height *= scaleYValue

        '機能点
        For i As Integer = 0 To FunctionPoints.Count - 1
            ' Function points use the same formula as the pin.
            FunctionPoints(i).Location.X = (pin.X + (FunctionPoints(i).Location.X - pin.X) * scaleXValue)
            FunctionPoints(i).Location.Y = (pin.Y + (FunctionPoints(i).Location.Y - pin.Y) * scaleYValue)
        Next
    End Sub
End Class
