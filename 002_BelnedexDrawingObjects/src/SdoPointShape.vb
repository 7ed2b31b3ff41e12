''' <summary>点</summary>
<Serializable()> _
Public Class SdoPointShape

    Inherits SdoShape

    ''' <summary>SdoPointShape クラスの新しいインスタンスを初期化します。</summary>
    ''' <param name="ownerCollection">所属する図形コレクション</param>
    ''' <param name="key">キー値</param>
    Public Sub New(ByVal ownerCollection As SdoShapeCollection, ByVal key As Integer, ByVal layerKey As Integer)
        MyBase.New(ownerCollection, key, layerKey)
    End Sub

    ''' <summary>(固定値) 図形タイプを返します。</summary>
    Public Overrides ReadOnly Property ShapeType() As SdoShapeTypes
        Get
            Return SdoShapeTypes.点
        End Get
    End Property

    ''' <summary>(固定値) 図形次元を返します。</summary>
    Public Overrides ReadOnly Property ShapeDimension() As SdoShapeDimensions
        Get
            Return SdoShapeDimensions.次元0
        End Get
    End Property

    ''' <summary>図形を描画します。</summary>
    ''' <param name="shape">描画する図形</param>
    ''' <param name="d">描画パラメータ</param>
    Public Overrides Sub StandardDrawShape(ByVal shape As SdoShape, ByVal d As SdoShapeDrawArgs)
        ' A point has no length, so it is drawn as a horizontal segment one device unit long,
        ' starting at the device position of Center. The selection and move previews below use the
        ' same form.
        With shape
            If .LineDraw = True Then
                With d.Device
                    ' The pen is created for each call and disposed right after the single draw.
                    Dim drawPen As SdoDrawPen = shape.CreateDrawPen(d)
                    Dim temp As Point = .GetDevicePoint(shape.Center)

                    .Graph.DrawLine(drawPen.Pen, temp.X, temp.Y, temp.X + 1, temp.Y)

                    drawPen.Dispose()
                End With
            End If
        End With
    End Sub

    ''' <summary>図形選択の描画を行います。</summary>
    ''' <param name="d">図形選択描画パラメータ</param>
    Public Overrides Sub DrawSelection(ByVal d As SdoShapeSelectionDrawArgs)
        With d.Device
            ' Selection is shown by redrawing the same one-unit segment with the selection pen,
            ' not by edit handles.
            Dim temp As Point = .GetDevicePoint(Me.Center)

            .Graph.DrawLine(d.DrawPen, temp.X, temp.Y, temp.X + 1, temp.Y)
        End With
    End Sub

    ''' <summary>図形のオーナー コントロールから移動する際の線を描画します。</summary>
    ''' <param name="d">描画パラメータ</param>
    ''' <param name="offsetX">Xオフセット値</param>
    ''' <param name="offsetY">Yオフセット値</param>
    Protected Overrides Sub DrawMovingMe(ByVal d As SdoMouseActionDrawArgs, ByVal offsetX As Double, ByVal offsetY As Double)
        With d.Device
            ' The offset is applied to Center in shape coordinates before conversion to device
            ' coordinates, so the preview follows the drag while Center itself is unchanged.
            Dim temp As Point = .GetDevicePoint(Me.Center.X + offsetX, Me.Center.Y + offsetY)

            .Graph.DrawLine(d.DrawPen, temp.X, temp.Y, temp.X + 1, temp.Y)
        End With
    End Sub

    ''' <summary>図形のオーナー コントロールから新しい位置に編集ハンドルを移動する際の線を描画します。</summary>
    ''' <param name="d">描画パラメータ</param>
    ''' <param name="editHandle">移動する編集ハンドル</param>
    ''' <param name="offsetX">Xオフセット値</param>
    ''' <param name="offsetY">Yオフセット値</param>
    ''' <remarks>点には終点指定ドラッグ無し</remarks>
    Public Overrides Sub DrawEditHandleMoving(ByVal d As SdoMouseActionDrawArgs, ByRef editHandle As SdoShapeEditHandle, ByVal offsetX As Double, ByVal offsetY As Double)
        ' Every handle type, including start and end, is handled as a move of the whole point.
        DrawMoving(d, offsetX, offsetY)
    End Sub

    ''' <summary>必要なデータを更新します。</summary>
    Protected Overrides Sub RefreshBefore()
        ' Pin is set to Center on every refresh, without the Custom pin type check that the line
        ' and polyline shapes make.
        _pin = Me.Center
    End Sub

End Class
