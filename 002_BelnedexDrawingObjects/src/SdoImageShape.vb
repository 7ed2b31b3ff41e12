' Represents an image shape holding a plain Image, an SdoDivideImage or both, drawn into the
' rectangle whose four corners RefreshBefore stores in WorkDatas. Drawing maps three of those
' corners to device points for Graphics.DrawImage. The choice of corners encodes the horizontal
' and vertical flip flags that ReverseHorizon and ReverseVertical toggle. StandardDrawShape picks
' one color treatment per draw: grayscale, a single-color outline in place of the image, alpha
' scaling, or the image unchanged. Binary serialization stores either image objects or byte forms,
' and Deserialize accepts both; XML output writes each image to a file in the data subfolder once,
' and LoadXml reads it back through a shared dictionary.
Imports System
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Xml
Imports System.IO


''' <summary>
''' Imageオブジェクト情報
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class SdoImageShape
    Inherits SdoShape

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'メンバー定数
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ''' <summary>
    ''' 2015/01/11追加
    ''' アルファ比率の初期値
    ''' </summary>
    ''' <remarks></remarks>
    Protected Const _defaultAlphaRatio As Single = 1.0F


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'メンバー変数
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' 左右反転されているかを格納します。
    ''' </summary>
    ''' <remarks></remarks>
    Private _isReverseHorizon As Boolean = False

    ''' <summary>
    ''' 上下反転されているかを格納します。
    ''' </summary>
    ''' <remarks></remarks>
    Private _isReverseVertical As Boolean = False

    ''' <summary>
    ''' アルファ比率を格納します。
    ''' </summary>
    ''' <remarks></remarks>
    Private _alphaRatio As Single = _defaultAlphaRatio

    ''' <summary>
    ''' 画像を格納します。
    ''' </summary>
    ''' <remarks></remarks>
    Private _image As Image = Nothing

    ''' <summary>
    ''' 分割画像を格納します。
    ''' </summary>
    ''' <remarks></remarks>
    Private _divideImage As SdoDivideImage = Nothing

    ''' <summary>
    ''' 自身が解放されているかを格納します。
    ''' </summary>
    ''' <remarks></remarks>
    Private _isDisposed As Boolean = False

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
        ' Outline and fill are off by default; the image itself is drawn regardless of these
        ' flags.
        MyBase.New(ownerCollection, key, layerKey)
        Me.LineDraw = False
        Me.FillDraw = False
    End Sub

    ''' <summary>
    ''' オブジェクトの開放処理を続けます。
    ''' </summary>
    ''' <param name="disposing">Disposeメソッドから呼ばれた場合true</param>
    ''' <remarks></remarks>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only the first call does any work. The image and divided-image references are cleared
        ' without disposing them, because Import and the XML loading dictionary can hand the same
        ' objects to several shapes.
        If Me._isDisposed = False Then
            If disposing = True Then

            End If
            Me._image = Nothing
            Me._divideImage = Nothing
            Me._isDisposed = True
            MyBase.Dispose(disposing)
        End If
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
            Return SdoShapeTypes.イメージ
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

    ''' <summary>
    ''' 自身に画像が設定されているかを確認します。
    ''' </summary>
    ''' <returns>自身に画像が設定されている場合true</returns>
    ''' <remarks></remarks>
    Public Overridable Function IsImage() As Boolean
        ' True when either image kind is present.
        Dim result As Boolean = False

        'イメージが存在する場合
        If Image Is Nothing = False Then
            result = True
        ElseIf DivideImage Is Nothing = False Then
            'イメージが存在する場合
            result = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' 保持している画像の幅を取得します。存在しない場合0が設定されています。
    ''' </summary>
    ''' <value>保持している画像の幅</value>
    ''' <returns>保持している画像の幅</returns>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property ImageWidth As Integer
        Get
            ' The plain image takes precedence over the divided image; with neither present, the
            ' width is 0.
            Dim result As Integer = 0

            If Me.Image Is Nothing = False Then
                result = Me.Image.Width
            ElseIf Me.DivideImage Is Nothing = False Then
                result = Me.DivideImage.Width
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' 保持している画像の高さを取得します。存在しない場合0が設定されています。
    ''' </summary>
    ''' <value>保持している画像の高さ</value>
    ''' <returns>保持している画像の高さ</returns>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property ImageHeight As Integer
        Get
            ' Same precedence as ImageWidth; with neither image present, the height is 0.
            Dim result As Integer = 0

            If Me.Image Is Nothing = False Then
                result = Me.Image.Height
            ElseIf Me.DivideImage Is Nothing = False Then
                result = Me.DivideImage.Height
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' 2015/1/11追加
    ''' 2017/01/11修正
    ''' 透過率の再設定を行います。
    ''' 値は、0.0～1.0で設定し、0が透明、1が不透明となります。
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Property AlphaRatio() As Single
        Get
            Return _alphaRatio
        End Get
        Set(ByVal value As Single)
            ' The value is stored as given. StandardDrawShape applies it only when it is above 0
            ' and differs from 1, and LoadXml turns a non-positive value into 1.
            _alphaRatio = value
        End Set
    End Property

    ''' <summary>
    ''' 画像を取得/設定します。
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Property Image() As Image
        Get
            Return Me._image
        End Get
        Set(ByVal value As Image)
            ' Setting the image leaves DivideImage untouched, so both can be set at once.
            Me._image = value
        End Set
    End Property

    ''' <summary>
    ''' 分割画像を取得/設定します。
    ''' 2017/01/03追加
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Property DivideImage As SdoDivideImage
        Get
            Return Me._divideImage
        End Get
        Set(ByVal value As SdoDivideImage)
            Me._divideImage = value
        End Set
    End Property

    ''' <summary>
    ''' 2016/07/15追加
    ''' 左右反転しているかを取得します。
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property IsReverseHorizon() As Boolean
        Get
            ' The flag is changed only by ReverseHorizon, Import, Deserialize and LoadXml.
            Return Me._isReverseHorizon
        End Get
    End Property

    ''' <summary>
    ''' 2016/07/15追加
    ''' 上下反転しているかを取得します。
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property IsReverseVertical() As Boolean
        Get
            Return Me._isReverseVertical
        End Get
    End Property


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'イベント
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'メソッド
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' 水平方向の反転処理を行います。
    ''' </summary>
    ''' <param name="pinX">反転の基となるピンX座標</param>
    ''' <param name="ignoreSync">同期を無視する場合true</param>
    ''' <remarks></remarks>
    Public Overrides Sub ReverseHorizon(ByVal pinX As Double, Optional ByVal ignoreSync As Boolean = False)
        ' The base class mirrors the geometry first, and then the flag toggles, so two flips
        ' return it to False and to the original corner order.
        MyBase.ReverseHorizon(pinX, ignoreSync)
        _isReverseHorizon = Not _isReverseHorizon
    End Sub

    ''' <summary>
    ''' 垂直方向の反転処理を行います。
    ''' </summary>
    ''' <param name="pinY">反転の基となるピンY座標</param>
    ''' <param name="ignoreSync">同期を無視する場合true</param>
    ''' <remarks></remarks>
    Public Overrides Sub ReverseVertical(ByVal pinY As Double, Optional ByVal ignoreSync As Boolean = False)
        MyBase.ReverseVertical(pinY, ignoreSync)
        ' Same toggle as ReverseHorizon, for the vertical flag.
        _isReverseVertical = Not _isReverseVertical
    End Sub


    ''' <summary>
    ''' オブジェクトの内容コピーを行います。
    ''' </summary>
    ''' <param name="sourceItem">コピー元となるオブジェクトです。</param>
    ''' <remarks></remarks>
    Public Overrides Sub Import(ByVal sourceItem As SdoShape)
        ' A source that is not an image shape skips this part and only goes through the base
        ' Import.
        Dim imgShp As SdoImageShape = TryCast(sourceItem, SdoImageShape)

        If imgShp Is Nothing = False Then
            ' The image objects are shared by reference with the source shape, not duplicated.
            Me._image = imgShp._image
            Me._divideImage = imgShp._divideImage
            Me._isReverseHorizon = imgShp._isReverseHorizon
            Me._isReverseVertical = imgShp._isReverseVertical
            Me._alphaRatio = imgShp.AlphaRatio
        End If

        ' The base import runs after the image fields are copied.
        MyBase.Import(sourceItem)
    End Sub

    ''' <summary>
    ''' オブジェクトの情報をシリアライズ化します。
    ''' </summary>
    ''' <param name="isClipboardCopy">クリップボードコピー処理の場合true</param>
    ''' <returns>シリアライズ化した情報</returns>
    ''' <remarks></remarks>
    Public Overrides Function Serialize(ByVal isClipboardCopy As Boolean) As SdoSerializeData
        ' For clipboard copies, the image is stored as PNG bytes and the divided image through
        ' SdoDivideImage.Serialize. Otherwise the objects themselves are stored, and Deserialize
        ' accepts either form.
        Dim result As SdoSerializeData = MyBase.Serialize(isClipboardCopy)

        '2015/1/11追加
        If isClipboardCopy = True Then
            'クリップボードコピー処理の場合
            result.Add("Image", SdoImageInfo.ToPngImageBytes(Me.Image))
        Else
            '通常シリアライザー処理の場合
            result.AddObject("Image", Me.Image)
        End If

        '分割画像（ここはクリップボードやUndoにも使う可能性がある為クリップボードコピー処理として処理を行う）
        'NOTE:ユーザーがDivideImageに変更した場合を想定して追加
        '**そのままだと、他の人にわたった時に、画像データのみが受け渡しされ、DivideImageを著作権を持つものに請求なしで売却可能となる
        '**急遽追加
        If isClipboardCopy = True Then
            'クリップボードコピー処理の場合
            result.Add("DivideImage", SdoDivideImage.Serialize(Me.DivideImage))
        Else
            '通常シリアライザー処理の場合
            result.AddObject("DivideImage", Me.DivideImage)
        End If

        ' Flags and alpha are stored as byte arrays, which Deserialize reads back from offset 0.
        result.Add("IsReverseHorizon", Utilities.SerializeTools.ToBytes(_isReverseHorizon))
        result.Add("IsReverseVertical", Utilities.SerializeTools.ToBytes(_isReverseVertical))
        result.Add("AlphaRatio", Utilities.SerializeTools.ToBytes(_alphaRatio))

        Return result
    End Function

    ''' <summary>
    ''' オブジェクトの情報を復元します。
    ''' </summary>
    ''' <param name="datas">シリアライズ化したオブジェクト群コレクション</param>
    ''' <remarks></remarks>
    Protected Overrides Sub Deserialize(ByVal datas As SdoSerializeData)
        ' The base state is restored first.
        MyBase.Deserialize(datas)

        '2015/1/11追加
        '通常シリアライザー処理の場合
        Dim imageObj As Object = datas("Image")
        ' An Image object is taken as is and a byte array is turned into an image; any other value
        ' leaves Image unchanged.
        Dim img As Image = TryCast(imageObj, Image)
        If img Is Nothing = False Then
            'Imageオブジェクトの場合
            Me.Image = img
        Else
            'バイト配列の場合
            Dim imageBytes As Byte() = TryCast(imageObj, Byte())
            If imageBytes Is Nothing = False Then

                Me.Image = SdoImageInfo.CreateImage(imageBytes)
            End If
        End If


        '分割画像（ここはクリップボードやUndoにも使う可能性がある為クリップボードコピー処理として処理を行う）
        'NOTE:ユーザーがDivideImageに変更した場合を想定して追加
        '**そのままだと、他の人にわたった時に、画像データのみが受け渡しされ、DivideImageを著作権を持つものに請求なしで売却可能となる
        '**急遽追加
        Dim divideImageObj As Object = datas("DivideImage")
        Dim divImg As SdoDivideImage = TryCast(divideImageObj, SdoDivideImage)
        If divImg Is Nothing = False Then
            'SdoDivideImageオブジェクトの場合
            Me.DivideImage = divImg
        Else
            'バイト配列の場合
            Dim divideImageBytes As Byte() = TryCast(divideImageObj, Byte())
            If divideImageBytes Is Nothing = False Then
                Dim pos As Integer = 0
                ' Deserialization starts at offset 0 of the byte array.
                Me.DivideImage = SdoDivideImage.Deserialize(divideImageBytes, pos)
            End If
        End If

        ' A missing or non-byte-array entry leaves the current flag value.
        Dim horizonBytes As Byte() = TryCast(datas("IsReverseHorizon"), Byte())
        If horizonBytes Is Nothing = False Then
            Me._isReverseHorizon = Utilities.SerializeTools.ToBoolean(horizonBytes, 0)
        End If
        Dim verticalBytes As Byte() = TryCast(datas("IsReverseVertical"), Byte())
        If verticalBytes Is Nothing = False Then
            Me._isReverseVertical = Utilities.SerializeTools.ToBoolean(verticalBytes, 0)
        End If

        Dim bytes As Byte() = TryCast(datas("AlphaRatio"), Byte())
        If bytes Is Nothing = False Then
            ' Alpha is read as a Single from offset 0; unlike LoadXml, no fallback is applied here
            ' to zero or negative values.
            Me._alphaRatio = Utilities.SerializeTools.ToSingle(bytes, 0)
        End If
    End Sub

    ''' <summary>
    ''' 標準の図形描画が行われます。
    ''' </summary>
    ''' <param name="shape">対象のSdoShapeオブジェクト</param>
    ''' <param name="d">Shapeオブジェクト描画に必要なデータ群</param>
    ''' <remarks></remarks>
    Public Overrides Sub StandardDrawShape(ByVal shape As SdoShape, ByVal d As SdoShapeDrawArgs)
        Dim dev As SdoDevice = d.Device
        ' Only SdoImageShape instances are drawn; any other shape passed in produces nothing.
        Dim shp As SdoImageShape = TryCast(shape, SdoImageShape)
        If shp Is Nothing = False Then

            '線画描画
            If shp.LineDraw Then
                Dim pen As SdoDrawPen = shp.CreateDrawPen(d)

                ' Unrotated, the outline is the rectangle between work points 0 and 2, the
                ' left-bottom and right-top corners. Rotated, each consecutive pair is joined and
                ' the last point is joined back to the first.
                If shp.Angle = 0D Then
                    dev.DrawRectangle(pen.Pen, shp.WorkDatas.Item(0), shp.WorkDatas.Item(2))
                Else
                    If shp.WorkDatas.Count > 0 Then
                        For i As Integer = 0 To shp.WorkDatas.Count - 2
                            dev.DrawLine(pen.Pen, shp.WorkDatas.Item(i), shp.WorkDatas.Item(i + 1))
                        Next
                        dev.DrawLine(pen.Pen, shp.WorkDatas.Item(shp.WorkDatas.Count - 1), shp.WorkDatas.Item(0))
                    End If
                End If
                pen.Dispose()
            End If

            ' The branches below set a precedence: monochrome first, then an explicit shape color,
            ' then an alpha ratio, then the layer color. The alpha test reads this instance's
            ' _alphaRatio.
            If shp.IsImage Then
                Dim pen As Pen = Nothing
                Dim CMXImg As ImageAttributes = Nothing

                If d.Monochrome Then
                    'モノクロ描画の場合
                    '重たすぎるのでImageAttributesでどうにかする
                    CMXImg = New ImageAttributes
                    ' Grayscale is applied through a color matrix on ImageAttributes rather than
                    ' by converting the image.
                    CMXImg.SetColorMatrix(SdoTools.CreateGrayScaleImageColorMatrix())
                ElseIf SdoTools.IsColorEmpty(d.ShapeColor) = False Then
                    ' A shape color replaces the image with a single-color outline; a width of 0
                    ' makes GDI+ draw the thinnest line.
                    pen = New Pen(d.ShapeColor, 0.0F)
                ElseIf Me._alphaRatio > 0 AndAlso Me._alphaRatio <> 1.0F Then
                    '2015/01/11追加
                    '透過率が指定されている場合
                    Dim img As New ColorMatrix
                    ' An identity matrix except for the alpha entry: Matrix33 multiplies each
                    ' pixel's alpha, so a ratio of 0.5 halves it.
                    img.Matrix00 = 1.0F
                    img.Matrix11 = 1.0F
                    img.Matrix22 = 1.0F
                    img.Matrix33 = _alphaRatio
                    img.Matrix44 = 1.0F
                    CMXImg = New ImageAttributes
                    CMXImg.SetColorMatrix(img)
                Else
                    'レイヤーの色が割り当てられている場合
                    Dim lay As SdoLayer = shp.Layer
                    ' With no layer or an empty layer color, pen stays Nothing and the image is
                    ' drawn without attributes.
                    If lay Is Nothing = False Then
                        If SdoTools.IsColorEmpty(lay.DrawColor) = False Then
                            pen = New Pen(lay.DrawColor, 0.0F)
                        End If
                    End If
                End If

                ' When a pen is set, the image is replaced by lines through the work points.
                ' Otherwise the divided image is preferred over the plain image.
                If pen Is Nothing Then
                    '単色描画でない場合
                    If (Not shp.DivideImage Is Nothing) Then
                        shp.DivideImage.DrawImage(dev, shp.WorkDatas, d.ImageZoomQuality, CMXImg, d.CheckDivideImageInViewClipBounds)
                    Else
                        ' The plain image goes through the overload that reads four work points,
                        ' so WorkDatas must hold at least four.
                        shp.DrawImage(dev, shp.WorkDatas, d.ImageZoomQuality, CMXImg)
                    End If
                Else
                    '単色描画の場合
                    '画像を単色描画
                    dev.DrawLines(pen, shp.WorkDatas)
                    pen.Dispose()
                End If

                ' The attributes are disposed here after drawing; the pen is disposed in its own
                ' branch.
                If CMXImg Is Nothing = False Then
                    CMXImg.Dispose()
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' 単位X座標に対しX軸方向に倍率を、単位Y座標に対しY軸方向に倍率をかけて描画するための倍率を求めます。
    ''' 2017/3/23追加
    ''' </summary>
    ''' <param name="imageWidth">画像の幅</param>
    ''' <param name="destLeftTopPoint">変換前の左上座標</param>
    ''' <param name="destRightTopPoint">変換前の右上座標</param>
    ''' <returns>描画倍率</returns>
    ''' <remarks></remarks>
    Protected Shared Function GetImageDrawZoomRatio(ByVal imageWidth As Integer, ByVal destLeftTopPoint As Point, ByVal destRightTopPoint As Point) As Double
        ' The ratio is the device length of the destination top edge divided by the image width in
        ' pixels.
        Dim p1 As New SdoPoint(destLeftTopPoint)
        Dim p2 As New SdoPoint(destRightTopPoint)

        Dim lineAngle As Double = SdoTools.GetLineAngle(p1, p2)

        Dim w As Integer = 0

        ' A horizontal edge uses the X difference; a slanted one uses the point distance converted
        ' with CInt. Example: a 200-pixel-wide image drawn across 400 device pixels gives 2.0.
        If lineAngle = 0.0 Then
            w = Math.Abs(destRightTopPoint.X - destLeftTopPoint.X)
        Else
            w = CInt(SdoTools.GetPointDistance(p1, p2))
        End If

        ' VB's / on two Integers returns a Double, so the ratio keeps its fraction; for example,
        ' 150 / 200 gives 0.75.
        Return w / imageWidth
    End Function


    ''' <summary>
    ''' 画像の描画を行います。
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub DrawImage(ByVal device As SdoDevice, ByVal destP1 As SdoPoint, ByVal destP2 As SdoPoint, ByVal imageZoomQuality As ImageZoomQuality, ByVal imageAttr As System.Drawing.Imaging.ImageAttributes)
        'デバイス座標に変換
        Dim pt1 As Point = device.GetDevicePoint(destP1.X, destP1.Y)
        ' The four device corners are, in world terms, left-bottom, right-bottom, right-top and
        ' left-top, built from the two given corners.
        Dim pt2 As Point = device.GetDevicePoint(destP2.X, destP1.Y)
        Dim pt3 As Point = device.GetDevicePoint(destP2.X, destP2.Y)
        Dim pt4 As Point = device.GetDevicePoint(destP1.X, destP2.Y)

        Dim destPs(2) As Point

        ' Graphics.DrawImage places the image's upper-left, upper-right and lower-left corners on
        ' the three points, so the corners chosen here encode the flip.
        If Me._isReverseHorizon AndAlso Me._isReverseVertical Then
            '1.5.0.都合によって回転変換前に反転処理を行っている。その場合の対応(左右上下反転している場合)
            destPs(0) = pt2
            ' Both flags give right-bottom, left-bottom, right-top, which turns the image by half
            ' a turn.
            destPs(1) = pt1
            destPs(2) = pt3
            DrawImage(device.Graph, destPs, imageZoomQuality, imageAttr)
        ElseIf Me._isReverseHorizon Then
            '1.5.0.都合によって回転変換前に反転処理を行っている。その場合の対応(左右反転している場合)
            destPs(0) = pt3
            ' The horizontal flag gives right-top, left-top, right-bottom, which mirrors left and
            ' right.
            destPs(1) = pt4
            destPs(2) = pt2
            DrawImage(device.Graph, destPs, imageZoomQuality, imageAttr)
        ElseIf Me._isReverseVertical Then
            '1.5.0.都合によって回転変換前に反転処理を行っている。その場合の対応(上下反転している場合)
            destPs(0) = pt1
            ' The vertical flag gives left-bottom, right-bottom, left-top, which turns the image
            ' upside down.
            destPs(1) = pt2
            destPs(2) = pt4
            DrawImage(device.Graph, destPs, imageZoomQuality, imageAttr)
        Else
            '上記以外の場合
            destPs(0) = pt4
            ' No flag gives left-top, right-top, left-bottom, so the image stays upright.
            destPs(1) = pt3
            destPs(2) = pt1
            DrawImage(device.Graph, destPs, imageZoomQuality, imageAttr)
        End If
    End Sub

    ''' <summary>
    ''' 画像の描画を行います。2017/01/03追加
    ''' </summary>
    ''' <param name="device">描画デバイス</param>
    ''' <param name="destWps">描画座標の状態</param>
    ''' <param name="imageZoomQuality">拡大縮小時の画質状態</param>
    ''' <param name="imageAttr">任意のImageAttributes</param>
    ''' <remarks></remarks>
    Public Overloads Sub DrawImage(ByVal device As SdoDevice, ByVal destWps As SdoPointCollection, ByVal imageZoomQuality As ImageZoomQuality, ByVal imageAttr As System.Drawing.Imaging.ImageAttributes)
        'デバイス座標に変換
        Dim pt1 As Point = device.GetDevicePoint(destWps.Item(0))
        ' The work points are taken in the order RefreshBefore stores them (left-bottom,
        ' right-bottom, right-top, left-top), so the corner choices below match those of the
        ' two-point overload. Only the first four points are read.
        Dim pt2 As Point = device.GetDevicePoint(destWps.Item(1))
        Dim pt3 As Point = device.GetDevicePoint(destWps.Item(2))
        Dim pt4 As Point = device.GetDevicePoint(destWps.Item(3))

        Dim destPs(2) As Point

        'Graphicsの描画は一度に3点のデーターを基に描画を行う
        If Me._isReverseHorizon AndAlso Me._isReverseVertical Then
            '1.5.0.都合によって回転変換前に反転処理を行っている。その場合の対応(左右上下反転している場合)
            destPs(0) = pt2
            destPs(1) = pt1
            destPs(2) = pt3
            DrawImage(device.Graph, destPs, imageZoomQuality, imageAttr)
        ElseIf Me._isReverseHorizon Then
            '1.5.0.都合によって回転変換前に反転処理を行っている。その場合の対応(左右反転している場合)
            destPs(0) = pt3
            destPs(1) = pt4
            destPs(2) = pt2
            DrawImage(device.Graph, destPs, imageZoomQuality, imageAttr)
        ElseIf Me._isReverseVertical Then
            '1.5.0.都合によって回転変換前に反転処理を行っている。その場合の対応(上下反転している場合)
            destPs(0) = pt1
            destPs(1) = pt2
            destPs(2) = pt4
            DrawImage(device.Graph, destPs, imageZoomQuality, imageAttr)
        Else
            '上記以外の場合
            destPs(0) = pt4
            destPs(1) = pt3
            destPs(2) = pt1
            DrawImage(device.Graph, destPs, imageZoomQuality, imageAttr)
        End If
    End Sub

    ''' <summary>
    ''' 画像の描画を行います。
    ''' </summary>
    ''' <param name="g">描画デバイス</param>
    ''' <param name="destPs">描画座標の状態</param>
    ''' <param name="imageZoomQuality">拡大縮小時の画質状態</param>
    ''' <param name="imageAttr">任意のImageAttributes</param>
    ''' <remarks></remarks>
    Private Overloads Sub DrawImage(ByVal g As Graphics, ByVal destPs As Point(), ByVal imageZoomQuality As ImageZoomQuality, ByVal imageAttr As ImageAttributes)
        ' An image under a pixel (a low zoom) has no area to draw on: Mono's GDI+ aborts on it.
        If (destPs(1).X - destPs(0).X) * (destPs(2).Y - destPs(0).Y) = (destPs(1).Y - destPs(0).Y) * (destPs(2).X - destPs(0).X) Then Return
        '画像の拡大縮小にバイリニア補間を適用しないため追加
        '拡大縮小時の基本的な画質設定を割り当て
        Dim prevInp As Drawing2D.InterpolationMode = g.InterpolationMode
        ' Interpolation and pixel offset modes are saved and restored at the end only when a zoom
        ' quality is given; without one, the Graphics settings are left as they are.
        Dim prevPixo As Drawing2D.PixelOffsetMode = g.PixelOffsetMode
        If (imageZoomQuality) IsNot Nothing Then
            ' This overload always draws the plain _image, so _image must be set. A ratio of at
            ' least 1 selects the enlargement modes, and a ratio below 1 selects the reduction
            ' modes.
            If GetImageDrawZoomRatio(Me._image.Width, destPs(0), destPs(1)) >= 1.0 Then
                '拡大された場合
                g.InterpolationMode = imageZoomQuality.InInterpolationMode
                g.PixelOffsetMode = imageZoomQuality.InPixelOffsetMode
            Else
                '縮小された場合
                g.InterpolationMode = imageZoomQuality.OutInterpolationMode
                g.PixelOffsetMode = imageZoomQuality.OutPixelOffsetMode
            End If
        End If

        ' Mono's GDI+ places an image on three points without the world transform (a printed
        ' page's translation): the points are moved through it here instead.
        Dim worldTransform As Drawing2D.Matrix = Nothing
        If Type.GetType("Mono.Runtime") IsNot Nothing AndAlso Not g.Transform.IsIdentity Then
            worldTransform = g.Transform
            ' The point array is cloned before transforming so the caller's array is not changed.
            ' Graphics.Transform returns a copy, which is put back after drawing.
            destPs = CType(destPs.Clone(), Point())
            worldTransform.TransformPoints(destPs)
            g.ResetTransform()
        End If

        ' The source rectangle is the whole image in pixels.
        If imageAttr Is Nothing Then
            '変化なし
            g.DrawImage(Me._image, destPs, New Rectangle(0, 0, Me._image.Width, Me._image.Height), GraphicsUnit.Pixel)
        Else
            '画像描画
            g.DrawImage(Me._image, destPs, New Rectangle(0, 0, Me._image.Width, Me._image.Height), GraphicsUnit.Pixel, imageAttr)
        End If
        If worldTransform IsNot Nothing Then g.Transform = worldTransform

        '描画状態を戻す
        If imageZoomQuality Is Nothing = False Then
            g.InterpolationMode = prevInp
            g.PixelOffsetMode = prevPixo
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
        ' Without an image, or when full-view image dragging is off, only the rectangle outline is
        ' previewed.
        If IsImage() = False OrElse SdoRoot.IsImageDraggingFullView = False Then

            '追加(１)
            DrawMovingRectType(d, offsetX, offsetY)
        Else

            ' Unrotated, the image is drawn between the offset left-bottom and right-top corners
            ' without any attributes.
            If Me._angleRadians = 0.0# Then
                Dim lbp As SdoPoint = Me.GetLeftBottomPoint()
                Dim lbp2 As New SdoPoint(lbp.X + offsetX, lbp.Y + offsetY)
                Dim rtp2 As New SdoPoint(lbp.X + Width + offsetX, lbp.Y + Height + offsetY)

                '画像があれば描画
                If Me._image Is Nothing = False Then
                    DrawImage(d.Device, lbp2, rtp2, d.ImageZoomQuality, Nothing)
                ElseIf Me._divideImage Is Nothing = False Then
                    '2017/01/03追加したDivideImageの場合
                    Me._divideImage.DrawImage(d.Device, lbp2, rtp2, d.ImageZoomQuality, Nothing, True)
                End If

            Else
                '回転している場合
                Dim wps As SdoPointCollection = Me.WorkDatas.Clone
                ' Rotated, each point of a clone of WorkDatas is shifted by the offset. The
                ' appended first point is not read by this class's DrawImage overload, which uses
                ' items 0 to 3.
                For i As Integer = 0 To wps.Count - 1
                    wps.Item(i).Offset(offsetX, offsetY)
                Next
                '起点Pointを追加
                wps.Add(wps.Item(0))
                '画像があれば描画
                If Me._image Is Nothing = False Then
                    DrawImage(d.Device, wps, d.ImageZoomQuality, Nothing)
                ElseIf Me._divideImage Is Nothing = False Then
                    '2017/01/03追加したDivideImageの場合
                    Me._divideImage.DrawImage(d.Device, wps, d.ImageZoomQuality, Nothing, True)
                End If
            End If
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
        Dim wpLB As SdoPoint = GetLeftBottomPoint()
        Dim wpRT As SdoPoint = New SdoPoint(wpLB.X + Me.Width, wpLB.Y + Me.Height)

        ' Optimize is applied to the corner pair before the four points are written.
        wpLB.Optimize(wpRT)

        Me.WorkDatas.Clear()
        ' The corners are stored as left-bottom, right-bottom, right-top, left-top, which the
        ' image drawing and the outline (items 0 and 2) rely on. Example: left-bottom (0, 0),
        ' width 100 and height 50 give (0, 0), (100, 0), (100, 50), (0, 50).
        Me.WorkDatas.Add(wpLB.X, wpLB.Y)
        Me.WorkDatas.Add(wpRT.X, wpLB.Y)
        Me.WorkDatas.Add(wpRT.X, wpRT.Y)
        Me.WorkDatas.Add(wpLB.X, wpRT.Y)
    End Sub

    ''' <summary>
    ''' 指定されたXMLElementから自身の情報を読み込みます
    ''' </summary>
    ''' <param name="parent">読み込み対象のXmlElement</param>
    ''' <param name="args">読み込みに必要な引数群</param>
    ''' <remarks></remarks>
    Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement, ByVal args As SdoReadXmlIOArgs)
        MyBase.LoadXml(parent, args)

        ' Both images are cleared first, so a load without the automatic image action leaves the
        ' shape with no image.
        Me._image = Nothing
        Me._divideImage = Nothing

        'オートファイル処理で処理する場合
        '画像の読み込み、書き込みも行う
        If Me.Root IsNot Nothing AndAlso Me.Root.IsAutoImageAction AndAlso args Is Nothing = False Then
            ' Image elements are read only when the root has IsAutoImageAction set and args is
            ' given.
            Dim elem As XmlElement = Utilities.XmlTools.GetChildElement(parent, "Image")
            If elem Is Nothing = False Then
                Dim filename As String = Utilities.XmlTools.GetAttributeValueString(elem, "ImageFileName")

                ' StringToObjectDic travels in args through the whole load, so shapes naming the
                ' same file share one Image object.
                If args.StringToObjectDic.ContainsKey(filename) Then
                    'すでにファイル実体を読み込んでいる場合
                    Me._image = TryCast(args.StringToObjectDic(filename), Image)
                Else
                    'ファイル実体を読み込んでいない場合
                    '画像読み込み処理
                    Dim imageBytes As Byte() = Nothing
                    Dim filePath As String = Path.Combine(args.DataSubFolderPath, filename)
                    Try
                        ' The file is read only when its resolved path lies under the data
                        ' subfolder. A read or decode failure is caught and leaves _image as
                        ' Nothing.
                        If IsPathInFolder(args.DataSubFolderPath, filePath) Then
                            imageBytes = File.ReadAllBytes(filePath)
                            Me._image = SdoImageInfo.CreateImage(imageBytes)
                        End If
                    Catch ex As Exception

                    End Try
                    ' The result is recorded even when it is Nothing, so later shapes naming the
                    ' same file get Nothing without another read.
                    args.StringToObjectDic.Add(filename, Me._image)
                End If
            End If

            Dim divideElem As XmlElement = Utilities.XmlTools.GetChildElement(parent, "DivideImage")
            If divideElem Is Nothing = False Then
                Dim divideImageKey As String = Utilities.XmlTools.GetAttributeValueString(divideElem, "ImageName")

                ' Divided images are cached the same way by their ImageName; only the first
                ' element with a given name is read with FromXml.
                If args.StringToObjectDic.ContainsKey(divideImageKey) Then
                    'すでに分割画像を読み込んでいる場合
                    Me._divideImage = TryCast(args.StringToObjectDic(divideImageKey), SdoDivideImage)
                Else
                    'ファイル実体を読み込んでいない場合
                    Me._divideImage = SdoDivideImage.FromXml(divideElem, args)
                    args.StringToObjectDic.Add(divideImageKey, Me._divideImage)
                End If
            End If
        End If


        ' Flags and alpha are read whether or not images are loaded.
        Me._isReverseHorizon = Utilities.XmlTools.GetAttributeValueBoolean(parent, "IsReverseHorizon")
        Me._isReverseVertical = Utilities.XmlTools.GetAttributeValueBoolean(parent, "IsReverseVertical")
        Me._alphaRatio = Utilities.XmlTools.GetAttributeValueSingle(parent, "AlphaRatio")
        ' A zero or negative alpha read here becomes 1, fully opaque.
        If Me._alphaRatio <= 0 Then Me._alphaRatio = 1.0F
    End Sub

    ''' <summary>
    ''' 指定したファイルパスがフォルダ内に収まっているかを確認します。
    ''' </summary>
    ''' <param name="folderPath">基準となるフォルダパス</param>
    ''' <param name="filePath">確認するファイルパス</param>
    ''' <returns>フォルダ内に収まっている場合true</returns>
    ''' <remarks></remarks>
    Private Shared Function IsPathInFolder(ByVal folderPath As String, ByVal filePath As String) As Boolean
        ' An empty folder path stands for the current directory. Both paths are made absolute,
        ' which resolves any '..' segments before the comparison.
        Dim baseFull As String = Path.GetFullPath(If(String.IsNullOrEmpty(folderPath), ".", folderPath))
        ' The trailing separator stops a sibling folder that shares the prefix from matching; for
        ' example, base 'data' would otherwise accept 'data2/x.png'.
        If baseFull.EndsWith(Path.DirectorySeparatorChar.ToString()) = False Then
            baseFull &= Path.DirectorySeparatorChar
        End If
        Dim fileFull As String = Path.GetFullPath(filePath)
        ' The prefix test ignores case. A file path that resolves outside the folder, such as
        ' 'data/../x.png', returns False.
        Return fileFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Xml出力時に、属性を構成します。
    ''' </summary>
    ''' <param name="writer">使用するXmlWriterオブジェクト</param>
    ''' <param name="args">XML出力に必要な引数群</param>
    ''' <remarks></remarks>
    Public Overrides Sub WriteXmlAttribute(ByVal writer As System.Xml.XmlWriter, ByVal args As SdoWriteXmlIOArgs)
        MyBase.WriteXmlAttribute(writer, args)
        ' These are the attributes LoadXml reads back.
        Utilities.XmlTools.WriteAttribute(writer, "IsReverseHorizon", Me._isReverseHorizon)
        Utilities.XmlTools.WriteAttribute(writer, "IsReverseVertical", Me._isReverseVertical)
        Utilities.XmlTools.WriteAttribute(writer, "AlphaRatio", Me._alphaRatio.ToString)
    End Sub

    ''' <summary>
    ''' Xml出力時に、要素を構成します。
    ''' </summary>
    ''' <param name="writer">使用するXmlWriterオブジェクト</param>
    ''' <param name="args">XML出力に必要な引数群</param>
    ''' <remarks></remarks>
    Public Overrides Sub WriteXmlElement(ByVal writer As System.Xml.XmlWriter, ByVal args As SdoWriteXmlIOArgs)
        ' Base output comes first; image elements follow only under the same root and args
        ' conditions that LoadXml checks.
        MyBase.WriteXmlElement(writer, args)

        'オートファイル処理で処理する場合
        '画像の読み込み、書き込みも行う
        If Me.Root IsNot Nothing AndAlso Me.Root.IsAutoImageAction AndAlso args Is Nothing = False Then

            '画像書き込み
            If Me._image Is Nothing = False Then
                Dim filename As String = Nothing
                ' ObjectToStringDic maps each image object already written to its file name. An
                ' image shared by several shapes is therefore saved once, and each shape just
                ' refers to the name.
                If args.ObjectToStringDic.ContainsKey(Me._image) Then
                    filename = args.ObjectToStringDic(Me._image)
                Else
                    ' New names count the entries of both image kinds; with two entries already
                    ' present, the name is 'Image3.png'.
                    filename = "Image" & (args.ObjectToStringDic.Count + 1).ToString & ".png"
                    args.ObjectToStringDic.Add(Me._image, filename)

                    Try
                        ' The data subfolder is created the first time it is needed.
                        If Directory.Exists(args.DataSubFolderPath) = False Then
                            Directory.CreateDirectory(args.DataSubFolderPath)
                        End If

                        Dim filePath As String = Path.Combine(args.DataSubFolderPath, filename)
                        ' Write errors are passed on to the caller.
                        File.WriteAllBytes(filePath, SdoImageInfo.ToPngImageBytes(Me._image))
                    Catch ex As Exception
                        Throw
                    End Try
                End If
                ' The element records only the file name; LoadXml combines it with
                ' DataSubFolderPath.
                writer.WriteStartElement("Image")
                Utilities.XmlTools.WriteAttribute(writer, "ImageFileName", filename)
                writer.WriteEndElement()
            End If

            '分割画像の書き込み
            If Me._divideImage Is Nothing = False Then
                Dim divideImageKey As String = Nothing
                Dim isNew As Boolean = True
                ' A divided image that has already been written gets only its name. isNew limits
                ' the data to the first element with that name, which is also the first one
                ' LoadXml meets.
                If args.ObjectToStringDic.ContainsKey(Me._divideImage) Then
                    divideImageKey = args.ObjectToStringDic(Me._divideImage)
                    isNew = False
                Else
                    ' Keys share the counter with image file names; for example, 'DivideImage3'
                    ' follows two existing entries.
                    divideImageKey = "DivideImage" & (args.ObjectToStringDic.Count + 1).ToString
                    args.ObjectToStringDic.Add(Me._divideImage, divideImageKey)
                End If
                '呼び出し元に出力先の情報を設定
                writer.WriteStartElement("DivideImage")
                Utilities.XmlTools.WriteAttribute(writer, "ImageName", divideImageKey)
                '実データ書き込み
                If isNew Then Me._divideImage.WriteXml(writer, args, divideImageKey)
                writer.WriteEndElement()
            End If
        End If
    End Sub

End Class
