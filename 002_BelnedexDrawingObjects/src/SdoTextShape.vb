' Holds a text shape on a drawing page: the string, its font, colour, alignment and margins, and
' an optional leader line (the "text drawer line") that runs from a base point to the text box.
' RefreshBefore measures the text when the box is auto-sized or has no size, then computes the
' drawing anchor, the StringFormat and the four box corners in WorkDatas. RefreshAfter rebuilds
' the leader points from those corners, so a refresh must run before StandardDrawShape reads
' TextDraw, TextLeftTopPoint, TextStringFormat and WorkDatas. Binary and XML input and output
' carry the same attribute set. Move, rotate, flip and scale keep the leader points and function
' points in step with the pin.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Xml
Imports Belnedex.DrawingObjects.Utilities

''' <summary>文字オブジェクトクラス</summary>
<Serializable>
Public Class SdoTextShape
    Inherits SdoShape

    ''' <summary>文字列のデフォルトフォント名</summary>
    Public Shared DefaultTextFontName As String = "ＭＳ Ｐゴシック"

    ''' <summary>コンストラクタ</summary>
    ''' <param name="ownerCollection">所属コレクション</param>
    ''' <param name="key">オブジェクトのキー値</param>
    ''' <param name="layerKey">所属レイヤーのキー値</param>
    Public Sub New(ownerCollection As SdoShapeCollection, key As Integer, layerKey As Integer)
        ' Sets the defaults for a new text shape: anchored at its left-bottom corner, closed, with
        ' no outline and no fill. Only the text itself and, when enabled, the leader line are
        ' drawn.
        MyBase.New(ownerCollection, key, layerKey)
        Me.PinType = SdoShapePinTypes.LeftBottom
        Me.Closed = True
        Me.LineDraw = False
        Me.LineColor = Color.Empty
        Me.FillDraw = False
        Me.FillColor = Color.Empty
        '文字列をデフォルト値に設定する
        Me.TextFontName = DefaultTextFontName 'デフォルトのフォント名
        ' Root can be Nothing while the shape is not yet attached to a tree, so the constant
        ' default font height is the fallback.
        Me.TextFontHeight = If(Root IsNot Nothing, Root.DefaultTextFontHeight, SdoConstants.DefaultTextFontHeight) 'デフォルトのフォント高
        '文字列の枠線太さは0.1mmを設定する
        Me._textDrawerLinePrintWidth.Items.Add(New SdoScalePrintValuePair(1, 0.1))
    End Sub

    ''' <summary>
    ''' Guards Dispose so the references below are released, and the base Dispose is called, at most
    ''' once.
    ''' </summary>
    Private _isDisposed As Boolean = False

    ''' <summary>
    ''' Sets the two print-scaling objects and the leader point collection to Nothing. The
    ''' TextFontHeight and TextDrawerLineWidth getters dereference these fields, so the shape must
    ''' not be drawn, refreshed or read after disposal.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If Me._isDisposed = False Then
            If disposing Then
                '解放するものがあれば解放する
            End If
            Me._textFontPrintHeight = Nothing
            Me._textDrawerLinePrintWidth = Nothing
            Me.TextDrawerLinePoints = Nothing

            Me._isDisposed = True

            ' Called inside the guard, so a second Dispose does not reach the base class either.
            MyBase.Dispose(disposing)
        End If
    End Sub

    ''' <summary>オブジェクトの図形タイプを取得する</summary>
    Public Overrides ReadOnly Property ShapeType() As SdoShapeTypes
        Get
            Return SdoShapeTypes.テキスト
        End Get
    End Property
    ''' <summary>オブジェクトの次元を取得する</summary>
    Public Overrides ReadOnly Property ShapeDimension() As SdoShapeDimensions
        Get
            Return SdoShapeDimensions.次元2
        End Get
    End Property


#Region "Function_Property"
#Region "画面表示・印刷・クリップボードコピー時に適用される各プロパティ"
    ''' <summary>文字列の表示フォントの高さ取得・設定を行う</summary>
    Public Property TextFontHeight As Single
        Get
            ' The print-scaling value wins whenever IsValue is set. Otherwise the stored height is
            ' returned. Example: stored height 3.5 and print value 2.0 with IsValue True gives
            ' 2.0. Serialize and the XML writer store the field, not this result, so the print
            ' override never replaces the saved base height.
            Dim value As Single = Me._textFontHeight
            If Me._textFontPrintHeight.IsValue Then
                value = Me._textFontPrintHeight.Value
            End If
            Return value
        End Get
        Set(value As Single)
            ' Writes only the base field, so a getter call right after a set can still return the
            ' print-scaling value instead of the value just set.
            Me._textFontHeight = value
        End Set
    End Property
    ''' <summary>印刷用スケール対応文字列フォントの高さ(MM)</summary>
    Public ReadOnly Property TextFontPrintHeight As SdoPrintValueScaling
        Get
            ' The object returned here is refreshed with the page's paper scale in RefreshBefore,
            ' and Deserialize fills it through FromBytes.
            Return Me._textFontPrintHeight
        End Get
    End Property
    ''' <summary>文字列枠描画線幅取得・設定を行う</summary>
    ''' <remarks>デバイスでの幅も値を取得できるように設定できるようにする</remarks>
    Public Property TextDrawerLineWidth As Single
        Get
            ' Same rule as TextFontHeight: the print-scaling width, when it holds a value,
            ' replaces the stored leader width. CreateDrawPen in DrawTextDrawerLine therefore
            ' draws with the print width when one is active.
            Dim value As Single = Me._textDrawerLineWidth
            If Me._textDrawerLinePrintWidth.IsValue Then
                value = Me._textDrawerLinePrintWidth.Value
            End If
            Return value
        End Get
        Set(value As Single)
            ' Only the base field changes. The print-scaling width keeps its own value.
            Me._textDrawerLineWidth = value
        End Set
    End Property

    ''' <summary>線幅取得・設定を行う</summary>
    Public ReadOnly Property TextDrawerLinePrintWidth As SdoPrintValueScaling
        Get
            ' Refreshed with the paper scale in RefreshBefore, and filled by FromBytes or LoadXml
            ' when data is read.
            Return Me._textDrawerLinePrintWidth
        End Get
    End Property
    ''' <summary>変換後の文字列を取得する</summary>
    <NonSerialized>
    Public TextDraw As String = Nothing

    ''' <summary>左上座標を取得する</summary>
    Public ReadOnly Property TextLeftTopPoint As SdoPoint
        Get
            ' The anchor passed to DrawString, in world coordinates. It is not always the top-left
            ' corner: for right alignment it sits on the right edge inside the margin, and for
            ' centred alignment it sits at the centre of the inner box, matching the StringFormat
            ' alignment set at the same time in RefreshBefore.
            Return Me._textLeftTopPoint
        End Get
    End Property
    ''' <summary>
    ''' Excluded from binary serialization and recomputed on every RefreshBefore, so its value is
    ''' only meaningful after a refresh.
    ''' </summary>
    <NonSerialized>
    Private _textLeftTopPoint As New SdoPoint
    ''' <summary>文字列用書式設定を取得する</summary>
    Public ReadOnly Property TextStringFormat As StringFormat
        Get
            ' Stays Nothing until the first RefreshBefore creates it. After that the same instance
            ' is reused and its flags and alignments are rewritten on every refresh.
            Return Me._textStringFormat
        End Get
    End Property
    ''' <summary>
    ''' Not serialized. After binary deserialization this is Nothing until the next refresh.
    ''' </summary>
    <NonSerialized>
    Private _textStringFormat As StringFormat = Nothing
#End Region
#Region "印刷・クリップボードコピー時にのみ適用される各プロパティ"

    ''' <summary>文字列の取得・設定を行う</summary>
    Public Property Text As String
        Get
            ' Returns the stored string as is. Any macro substitution lives only in TextDraw.
            Return Me._text
        End Get
        Set(value As String)
            ' Strings longer than SdoConstants.TextMaxLength are cut to that length, so a string
            ' one character over the limit loses its last character. Nothing is stored unchanged.
            If value IsNot Nothing AndAlso value.Length > SdoConstants.TextMaxLength Then
                value = value.Substring(0, SdoConstants.TextMaxLength)
            End If
            Me._text = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, because RefreshBefore reads Text.Length and
    ''' IsMultiLineText calls IndexOf on it.
    ''' </summary>
    Private _text As String = "" 'デフォルト値
#End Region

#End Region

#Region "Function_Method"
#Region "基本"
#Region "オブジェクトコピー"
    ''' <summary>
    ''' オブジェクトから情報を取り込む
    ''' </summary>
    ''' <param name="sourceItem">コピー元オブジェクト</param>
    ''' <remarks></remarks>
    Public Overrides Sub Import(sourceItem As SdoShape)
        ' Base attributes come first. The string, the leader enable flag and the leader points are
        ' then taken only when the source is also a text shape. Font, colour, margins and the
        ' other styling come through ImportAttr, not here. The points are imported into this
        ' shape's existing collection, so the field is never reassigned.
        MyBase.Import(sourceItem)
        Dim sourceTextItem As SdoTextShape = TryCast(sourceItem, SdoTextShape)
        If sourceTextItem IsNot Nothing Then
            Me.Text = sourceTextItem.Text
            Me.TextDrawerLineDraw = sourceTextItem.TextDrawerLineDraw
            Me.TextDrawerLinePoints.Import(sourceTextItem.TextDrawerLinePoints)
        End If
    End Sub
    ''' <summary>
    ''' オブジェクトから各種属性情報を取り込む
    ''' </summary>
    ''' <param name="sourceItem">コピー元オブジェクト</param>
    ''' <remarks>グループ化している文字オブジェクトを一括設定する時に使用</remarks>
    Public Overrides Sub ImportAttr(sourceItem As SdoShape)
        ' Copies styling only. Text, the leader points, the leader enable flag and the base-point
        ' lock are not touched. Font height and leader width are copied as raw fields rather than
        ' through the properties, so a print-scaling value in the getter is not baked into the
        ' base value. The print-scaling objects are imported separately.
        MyBase.ImportAttr(sourceItem)
        Dim sourceShape As SdoTextShape = TryCast(sourceItem, SdoTextShape)
        If sourceShape IsNot Nothing Then
            With sourceShape
                Me.TextColor = .TextColor '文字列描画色
                Me.TextFontName = .TextFontName '文字列フォント名
                Me._textFontHeight = ._textFontHeight '文字列フォントの高さ
                Me._textFontPrintHeight.Import(._textFontPrintHeight) '印刷用スケール対応文字列フォントの高さ(MM)
                Me.TextFontStyle = .TextFontStyle '文字列フォントスタイル
                Me.TextHAligin = .TextHAligin '文字列水平方向位置
                Me.TextVAligin = .TextVAligin '文字列垂直方向位置
                Me.TextOrientation = .TextOrientation '文字列の向き
                Me.TextMarginLeft = .TextMarginLeft '文字列・左マージン
                Me.TextMarginTop = .TextMarginTop '文字列・上マージン
                Me.TextMarginRight = .TextMarginRight '文字列・右マージン
                Me.TextMarginBottom = .TextMarginBottom '文字列・下マージン
                Me.TextNonAutoSize = .TextNonAutoSize
                Me.TextShrinkToFit = .TextShrinkToFit
                Me.TextDrawerLineColor = .TextDrawerLineColor '文字列枠・表示線色
                Me.TextDrawerLineStyle = .TextDrawerLineStyle '文字列枠・表示線種類
                Me._textDrawerLineWidth = ._textDrawerLineWidth '文字列枠・表示線幅(mm)
                Me._textDrawerLinePrintWidth.Import(._textDrawerLinePrintWidth) '印刷用スケール対応文字列枠・表示線幅(mm)
                Me.TextDrawerLineType = .TextDrawerLineType '表示タイプ
                Me.TextDrawerLineTipType = .TextDrawerLineTipType '両端の処理タイプ
                Me.TextDrawerLineSize = .TextDrawerLineSize '幅(MM)
                Me.TextDrawerLineAngle = .TextDrawerLineAngle '角度(度)
                Me.IsTextMacro = .IsTextMacro '文字列にマクロを利用している事を表す
            End With
        End If
    End Sub
#End Region

#Region "Serialize・Deserialize"
    ''' <summary>
    ''' シリアライズ処理
    ''' </summary>
    ''' <param name="isClipboardCopy">クリップボードコピー時に実行されている事を表す</param>
    ''' <returns>シリアライズデータを返します。</returns>
    ''' <remarks>オーバーライド時は必ず基本クラスのプロシージャーを実行し、uBaseオブジェクトに追加し、取得したuBaseオブジェクトに情報を追加する事</remarks>
    Public Overrides Function Serialize(isClipboardCopy As Boolean) As SdoSerializeData
        ' The base data comes first, then one entry per attribute keyed by name. Font style and
        ' dash style are stored as Int32 bytes. Alignments, orientation, leader type and tip type
        ' are stored as single byte values, and Deserialize reads each key back with the same
        ' width.
        Dim data As SdoSerializeData = MyBase.Serialize(isClipboardCopy)
        data.Add("Text", Belnedex.DrawingObjects.Utilities.SerializeTools.ToBytes(Me.Text))
        data.Add("TextColor", Belnedex.DrawingObjects.Utilities.SerializeTools.ToBytes(Me.TextColor))
        data.Add("TextFontName", Belnedex.DrawingObjects.Utilities.SerializeTools.ToBytes(Me.TextFontName))
        ' The raw field is written, not the TextFontHeight getter, so a print-scaling override is
        ' saved separately under TextFontPrintHeight.
        data.Add("TextFontHeight", Belnedex.DrawingObjects.Utilities.SerializeTools.ToBytes(Me._textFontHeight))
        data.Add("TextFontPrintHeight", Me._textFontPrintHeight.ToBytes)
        data.Add("TextFontStyle", Belnedex.DrawingObjects.Utilities.SerializeTools.ToBytes(CInt(Me.TextFontStyle)))
        ' Enumeration values are narrowed with CByte, so any member of these enumerations has to
        ' fit in 0 to 255.
        data.Add("TextHAligin", CByte(Me.TextHAligin))
        data.Add("TextVAligin", CByte(Me.TextVAligin))
        data.Add("TextOrientation", CByte(Me.TextOrientation))
        data.Add("TextMarginLeft", Belnedex.DrawingObjects.Utilities.SerializeTools.ToBytes(Me.TextMarginLeft))
        data.Add("TextMarginTop", Belnedex.DrawingObjects.Utilities.SerializeTools.ToBytes(Me.TextMarginTop))
        data.Add("TextMarginRight", Belnedex.DrawingObjects.Utilities.SerializeTools.ToBytes(Me.TextMarginRight))
        data.Add("TextMarginBottom", Belnedex.DrawingObjects.Utilities.SerializeTools.ToBytes(Me.TextMarginBottom))
        data.Add("TextNonAutoSize", Belnedex.DrawingObjects.Utilities.SerializeTools.ToBytes(Me.TextNonAutoSize))
        data.Add("TextShrinkToFit", Belnedex.DrawingObjects.Utilities.SerializeTools.ToBytes(Me.TextShrinkToFit))
        data.Add("TextDrawerLineDraw", Belnedex.DrawingObjects.Utilities.SerializeTools.ToBytes(Me.TextDrawerLineDraw))
        data.Add("TextDrawerLineColor", Belnedex.DrawingObjects.Utilities.SerializeTools.ToBytes(Me.TextDrawerLineColor))
        data.Add("TextDrawerLineStyle", Belnedex.DrawingObjects.Utilities.SerializeTools.ToBytes(CInt(Me.TextDrawerLineStyle)))
        ' As with the font height, the raw leader width is stored and its print-scaling object
        ' follows as its own entry.
        data.Add("TextDrawerLineWidth", Belnedex.DrawingObjects.Utilities.SerializeTools.ToBytes(Me._textDrawerLineWidth))
        data.Add("TextDrawerLinePrintWidth", Me._textDrawerLinePrintWidth.ToBytes)
        data.Add("TextDrawerLineType", CByte(Me.TextDrawerLineType))
        data.Add("TextDrawerLineTipType", CByte(Me.TextDrawerLineTipType))
        ' The leader points are serialized by their collection's own ToBytes, and FromBytes reads
        ' them back in Deserialize.
        data.Add("TextDrawerLinePoints", Me.TextDrawerLinePoints.ToBytes)
        data.Add("TextDrawerLineBasePointMoveLock", Belnedex.DrawingObjects.Utilities.SerializeTools.ToBytes(Me.TextDrawerLineBasePointMoveLock))
        data.Add("TextDrawerLineSize", Belnedex.DrawingObjects.Utilities.SerializeTools.ToBytes(Me.TextDrawerLineSize))
        data.Add("TextDrawerLineAngle", Belnedex.DrawingObjects.Utilities.SerializeTools.ToBytes(Me.TextDrawerLineAngle))
        data.Add("IsTextMacro", Belnedex.DrawingObjects.Utilities.SerializeTools.ToBytes(Me.IsTextMacro))
        Return data
    End Function

    ''' <summary>
    ''' デシリアライズ処理
    ''' </summary>
    ''' <param name="datas">byte()型データのディクショナリに復元した情報を返します</param>
    ''' <remarks></remarks>
    Protected Overrides Sub Deserialize(datas As SdoSerializeData)
        ' Each entry is read with TryCast, so an entry that is not a byte array leaves the field
        ' at its current value. The read index is reset to 0 before each field because every entry
        ' is its own array starting at offset 0.
        MyBase.Deserialize(datas)
        Dim isCompleted As Boolean = True
        '文字列（byte()型）を復元する
        Dim data As Byte() = TryCast(datas("Text"), Byte())
        Dim index As Integer = 0
        If data IsNot Nothing Then
            ' Restored through the property, so the length limit applies to stored data as well.
            Me.Text = SerializeTools.ToString(data, index)
        End If
        '文字列描画色（byte()型）を復元する
        isCompleted = True
        data = TryCast(datas("TextColor"), Byte())
        index = 0
        If data IsNot Nothing Then
            Me.TextColor = SerializeTools.ToColor(data, index)
        End If
        '文字列フォント名（byte()型）を復元する
        isCompleted = True
        data = TryCast(datas("TextFontName"), Byte())
        index = 0
        If data IsNot Nothing Then
            Me.TextFontName = SerializeTools.ToString(data, index)
        End If
        '文字列フォントの高さ（byte()型）を復元する
        isCompleted = True
        data = TryCast(datas("TextFontHeight"), Byte())
        index = 0
        If data IsNot Nothing Then
            ' The setter writes the base field, matching the raw field that Serialize stored. A
            ' print override is restored separately just below.
            Me.TextFontHeight = SerializeTools.ToSingle(data, index)
        End If
        '印刷用スケール対応変数（byte()型）を復元する
        isCompleted = True
        data = TryCast(datas("TextFontPrintHeight"), Byte())
        index = 0
        If data IsNot Nothing Then
            ' Filled in place through FromBytes on the object the property returns.
            Me.TextFontPrintHeight.FromBytes(data, index)
        End If
        '文字列フォントスタイル（byte()型）を復元する
        isCompleted = True
        data = TryCast(datas("TextFontStyle"), Byte())
        index = 0
        If data IsNot Nothing Then
            ' Read as an Int32 to match the CInt write in Serialize.
            Me.TextFontStyle = CType(SerializeTools.ToInteger(data, index), FontStyle)
        End If
        '文字列水平方向位置（byte()型）を復元する
        isCompleted = True
        data = TryCast(datas("TextHAligin"), Byte())
        index = 0
        If data IsNot Nothing Then
            ' Read as one byte to match the CByte write in Serialize. The same holds for the
            ' vertical alignment, orientation, leader type and tip type below.
            Me.TextHAligin = CType(SerializeTools.ToByte(data, index), SdoTextHAlignTypes)
        End If
        '文字列垂直方向位置（byte()型）を復元する
        isCompleted = True
        data = TryCast(datas("TextVAligin"), Byte())
        index = 0
        If data IsNot Nothing Then
            Me.TextVAligin = CType(SerializeTools.ToByte(data, index), SdoTextVAlignTypes)
        End If
        '文字列の向き（byte()型）を復元する
        isCompleted = True
        data = TryCast(datas("TextOrientation"), Byte())
        index = 0
        If data IsNot Nothing Then
            Me.TextOrientation = CType(SerializeTools.ToByte(data, index), SdoTextOrientationTypes)
        End If
        '文字列・左マージン（Double型）を復元する
        isCompleted = True
        data = TryCast(datas("TextMarginLeft"), Byte())
        index = 0
        If data IsNot Nothing Then
            ' Margins are read as Double, the type of the margin fields.
            Me.TextMarginLeft = SerializeTools.ToDouble(data, index)
        End If
        '文字列・上マージン（Double型）を復元する
        isCompleted = True
        data = TryCast(datas("TextMarginTop"), Byte())
        index = 0
        If data IsNot Nothing Then
            Me.TextMarginTop = SerializeTools.ToDouble(data, index)
        End If
        '文字列・右マージン（Double型）を復元する
        isCompleted = True
        data = TryCast(datas("TextMarginRight"), Byte())
        index = 0
        If data IsNot Nothing Then
            Me.TextMarginRight = SerializeTools.ToDouble(data, index)
        End If
        '文字列・下マージン（Double型）を復元する
        isCompleted = True
        data = TryCast(datas("TextMarginBottom"), Byte())
        index = 0
        If data IsNot Nothing Then
            Me.TextMarginBottom = SerializeTools.ToDouble(data, index)
        End If
        '文字のサイズに自動に合わせない（Boolean型）を復元する
        isCompleted = True
        data = TryCast(datas("TextNonAutoSize"), Byte())
        index = 0
        If data IsNot Nothing Then
            Me.TextNonAutoSize = SerializeTools.ToBoolean(data, index)
        End If
        '文字列領域に文字を収める（英数字記号のみ有効）（Boolean型）を復元する
        isCompleted = True
        data = TryCast(datas("TextShrinkToFit"), Byte())
        index = 0
        If data IsNot Nothing Then
            Me.TextShrinkToFit = SerializeTools.ToBoolean(data, index)
        End If
        '表示の有無（Boolean型）を復元する
        isCompleted = True
        data = TryCast(datas("TextDrawerLineDraw"), Byte())
        index = 0
        If data IsNot Nothing Then
            Me.TextDrawerLineDraw = SerializeTools.ToBoolean(data, index)
        End If
        '文字列枠・表示線色（byte()型）を復元する
        isCompleted = True
        data = TryCast(datas("TextDrawerLineColor"), Byte())
        index = 0
        If data IsNot Nothing Then
            Me.TextDrawerLineColor = SerializeTools.ToColor(data, index)
        End If
        '文字列枠・表示線種類（byte()型）を復元する
        isCompleted = True
        data = TryCast(datas("TextDrawerLineStyle"), Byte())
        index = 0
        If data IsNot Nothing Then
            Me.TextDrawerLineStyle = CType(SerializeTools.ToInteger(data, index), DashStyle)
        End If
        '文字列枠・表示線幅(mm)（byte()型）を復元する
        isCompleted = True
        data = TryCast(datas("TextDrawerLineWidth"), Byte())
        index = 0
        If data IsNot Nothing Then
            ' As with the font height, only the base width is restored here. The print width
            ' follows from its own entry.
            Me.TextDrawerLineWidth = SerializeTools.ToSingle(data, index)
        End If
        '印刷用スケール対応変数（byte()型）を復元する
        isCompleted = True
        data = TryCast(datas("TextDrawerLinePrintWidth"), Byte())
        index = 0
        If data IsNot Nothing Then
            Me.TextDrawerLinePrintWidth.FromBytes(data, index)
        End If
        '表示タイプ（Byte型）を復元する
        isCompleted = True
        data = TryCast(datas("TextDrawerLineType"), Byte())
        index = 0
        If data IsNot Nothing Then
            Me.TextDrawerLineType = CType(SerializeTools.ToByte(data, index), SdoTextDrawerLineTypes)
        End If
        '両端の処理タイプ（byte()型）を復元する
        isCompleted = True
        data = TryCast(datas("TextDrawerLineTipType"), Byte())
        index = 0
        If data IsNot Nothing Then
            Me.TextDrawerLineTipType = CType(SerializeTools.ToByte(data, index), SdoTextDrawerLineTipTypes)
        End If
        '座標情報の複数要素を持つ（SdoPointCollection）を復元する
        isCompleted = True
        data = TryCast(datas("TextDrawerLinePoints"), Byte())
        index = 0
        If data IsNot Nothing Then
            ' The stored leader points are loaded into the existing collection.
            Me.TextDrawerLinePoints.FromBytes(data, index)
        End If
        '基点移動ロック（byte()型）を復元する
        isCompleted = True
        data = TryCast(datas("TextDrawerLineBasePointMoveLock"), Byte())
        index = 0
        If data IsNot Nothing Then
            Me.TextDrawerLineBasePointMoveLock = SerializeTools.ToBoolean(data, index)
        End If
        '幅（MM）（Double型）を復元する
        isCompleted = True
        data = TryCast(datas("TextDrawerLineSize"), Byte())
        index = 0
        If data IsNot Nothing Then
            ' Read as Single, matching the Single field that Serialize wrote.
            Me.TextDrawerLineSize = SerializeTools.ToSingle(data, index)
        End If
        '角度（度）（Double型）を復元する
        isCompleted = True
        data = TryCast(datas("TextDrawerLineAngle"), Byte())
        index = 0
        If data IsNot Nothing Then
            ' The arrow angle field is a Double and is read as one.
            Me.TextDrawerLineAngle = SerializeTools.ToDouble(data, index)
        End If
        '文字列にマクロを利用している事を表す（Boolean型）を復元する
        isCompleted = True
        data = TryCast(datas("IsTextMacro"), Byte())
        index = 0
        If data IsNot Nothing Then
            Me.IsTextMacro = SerializeTools.ToBoolean(data, index)
        End If
    End Sub
#End Region

#Region "XML入出力"
    ''' <summary>XMLから情報を読み込む</summary>
    ''' <param name="parent">読み込み元の要素</param>
    ''' <param name="args">読み込み引数</param>
    Public Overrides Sub LoadXml(parent As XmlElement, args As SdoReadXmlIOArgs)
        ' Reads every text attribute first and calls the base LoadXml last, the reverse of
        ' WriteXmlAttribute, which writes the base attributes first. What an absent attribute
        ' yields depends on the XmlTools readers.
        Me.Text = XmlTools.GetAttributeValueString(parent, "Text")
        Me.TextColor = XmlTools.GetAttributeValueColor(parent, "TextColor")
        Me.TextFontName = XmlTools.GetAttributeValueString(parent, "TextFontName")
        Me.TextFontHeight = XmlTools.GetAttributeValueSingle(parent, "TextFontHeight")
        ' The print-scaling child element is loaded only when present. Older XML without it keeps
        ' the values set by the constructor.
        If XmlTools.ContainsChildElement(parent, "TextFontPrintHeight") Then Me._textFontPrintHeight.LoadXml(parent("TextFontPrintHeight"), args)
        Me.TextFontStyle = CType(XmlTools.GetAttributeValueInteger(parent, "TextFontStyle"), FontStyle)
        Me.TextHAligin = CType(XmlTools.GetAttributeValueByte(parent, "TextHAligin"), SdoTextHAlignTypes)
        Me.TextVAligin = CType(XmlTools.GetAttributeValueByte(parent, "TextVAligin"), SdoTextVAlignTypes)
        Me.TextOrientation = CType(XmlTools.GetAttributeValueByte(parent, "TextOrientation"), SdoTextOrientationTypes)
        Me.TextMarginLeft = XmlTools.GetAttributeValueDouble(parent, "TextMarginLeft")
        Me.TextMarginTop = XmlTools.GetAttributeValueDouble(parent, "TextMarginTop")
        Me.TextMarginRight = XmlTools.GetAttributeValueDouble(parent, "TextMarginRight")
        Me.TextMarginBottom = XmlTools.GetAttributeValueDouble(parent, "TextMarginBottom")
        Me.TextNonAutoSize = XmlTools.GetAttributeValueBoolean(parent, "TextNonAutoSize")
        Me.TextShrinkToFit = XmlTools.GetAttributeValueBoolean(parent, "TextShrinkToFit")
        Me.TextDrawerLineColor = XmlTools.GetAttributeValueColor(parent, "TextDrawerLineColor")
        ' The leader colour is read just above so that, when the enable attribute is absent,
        ' drawing is switched on exactly when that colour is not empty. Example: an empty leader
        ' colour with no attribute gives False.
        If XmlTools.ContainsAttribute(parent, "TextDrawerLineDraw") Then
            Me.TextDrawerLineDraw = XmlTools.GetAttributeValueBoolean(parent, "TextDrawerLineDraw")
        Else
            '属性が無い場合は線色の有無で表示を判断する
            Me.TextDrawerLineDraw = Not SdoTools.IsColorEmpty(Me.TextDrawerLineColor)
        End If
        Me.TextDrawerLineStyle = CType(XmlTools.GetAttributeValueInteger(parent, "TextDrawerLineStyle"), DashStyle)
        Me.TextDrawerLineWidth = XmlTools.GetAttributeValueSingle(parent, "TextDrawerLineWidth")
        If XmlTools.ContainsChildElement(parent, "TextDrawerLinePrintWidth") Then Me._textDrawerLinePrintWidth.LoadXml(parent("TextDrawerLinePrintWidth"), args)
        Me.TextDrawerLineType = CType(XmlTools.GetAttributeValueByte(parent, "TextDrawerLineType"), SdoTextDrawerLineTypes)
        Me.TextDrawerLineTipType = CType(XmlTools.GetAttributeValueByte(parent, "TextDrawerLineTipType"), SdoTextDrawerLineTipTypes)
        ' The size is read through the Short reader and widened into the Single field.
        Me.TextDrawerLineSize = XmlTools.GetAttributeValueShort(parent, "TextDrawerLineSize")
        Me.TextDrawerLineAngle = XmlTools.GetAttributeValueDouble(parent, "TextDrawerLineAngle")
        ' Cleared before the optional child element is read, so XML without leader points leaves
        ' an empty list. GetTextDrawerLinePoints then starts again from the pin on the next
        ' RefreshAfter.
        Me.TextDrawerLinePoints.Clear()
        If XmlTools.ContainsChildElement(parent, "TextDrawerLinePoints") Then Me.TextDrawerLinePoints.LoadXml(parent("TextDrawerLinePoints"))
        Me.IsTextMacro = XmlTools.GetAttributeValueBoolean(parent, "IsTextMacro")
        ' The base attributes are applied after the text fields have been set.
        MyBase.LoadXml(parent, args)
    End Sub
    ''' <summary>XMLに属性情報を書き込む</summary>
    ''' <param name="writer">書き込み先</param>
    ''' <param name="args">書き込み引数</param>
    Public Overrides Sub WriteXmlAttribute(writer As XmlWriter, args As SdoWriteXmlIOArgs)
        ' Writes the base attributes before the text ones. The font height and leader width
        ' written are the raw fields, not the getter results.
        MyBase.WriteXmlAttribute(writer, args)
        XmlTools.WriteAttribute(writer, "Text", Me.Text)
        XmlTools.WriteAttribute(writer, "TextColor", Me.TextColor, True)
        XmlTools.WriteAttribute(writer, "TextFontName", Me.TextFontName)
        XmlTools.WriteAttribute(writer, "TextFontHeight", Me._textFontHeight)
        XmlTools.WriteAttribute(writer, "TextFontStyle", CInt(Me.TextFontStyle))
        XmlTools.WriteAttribute(writer, "TextHAligin", CByte(Me.TextHAligin))
        XmlTools.WriteAttribute(writer, "TextVAligin", CByte(Me.TextVAligin))
        XmlTools.WriteAttribute(writer, "TextOrientation", CByte(Me.TextOrientation))
        XmlTools.WriteAttribute(writer, "TextMarginLeft", Me.TextMarginLeft)
        XmlTools.WriteAttribute(writer, "TextMarginTop", Me.TextMarginTop)
        XmlTools.WriteAttribute(writer, "TextMarginRight", Me.TextMarginRight)
        XmlTools.WriteAttribute(writer, "TextMarginBottom", Me.TextMarginBottom)
        XmlTools.WriteAttribute(writer, "TextNonAutoSize", Me.TextNonAutoSize)
        XmlTools.WriteAttribute(writer, "TextShrinkToFit", Me.TextShrinkToFit)
        XmlTools.WriteAttribute(writer, "TextDrawerLineDraw", Me.TextDrawerLineDraw, True)
        XmlTools.WriteAttribute(writer, "TextDrawerLineColor", Me.TextDrawerLineColor, True)
        XmlTools.WriteAttribute(writer, "TextDrawerLineStyle", CInt(Me.TextDrawerLineStyle))
        XmlTools.WriteAttribute(writer, "TextDrawerLineWidth", Me._textDrawerLineWidth)
        XmlTools.WriteAttribute(writer, "TextDrawerLineType", CByte(Me.TextDrawerLineType))
        XmlTools.WriteAttribute(writer, "TextDrawerLineTipType", CByte(Me.TextDrawerLineTipType))
        XmlTools.WriteAttribute(writer, "TextDrawerLineSize", Me.TextDrawerLineSize, True)
        XmlTools.WriteAttribute(writer, "TextDrawerLineAngle", Me.TextDrawerLineAngle, True)
        XmlTools.WriteAttribute(writer, "IsTextMacro", Me.IsTextMacro)
    End Sub
    ''' <summary>XMLに子要素情報を書き込む</summary>
    ''' <param name="writer">書き込み先</param>
    ''' <param name="args">書き込み引数</param>
    Public Overrides Sub WriteXmlElement(writer As XmlWriter, args As SdoWriteXmlIOArgs)
        ' Both print-scaling elements are always written. The leader points element is written
        ' only when the list is non-empty, which matches LoadXml clearing the list and loading it
        ' only when the element exists.
        MyBase.WriteXmlElement(writer, args)
        writer.WriteStartElement("TextFontPrintHeight")
        Me._textFontPrintHeight.WriteXml(writer, args)
        writer.WriteEndElement()
        writer.WriteStartElement("TextDrawerLinePrintWidth")
        Me._textDrawerLinePrintWidth.WriteXml(writer, args)
        writer.WriteEndElement()
        If Me.TextDrawerLinePoints.Count <> 0 Then
            writer.WriteStartElement("TextDrawerLinePoints")
            Me.TextDrawerLinePoints.WriteXml(writer, args)
            writer.WriteEndElement()
        End If
    End Sub
#End Region

#End Region
#Region "文字サイズ関連"
    ''' <summary>指定でバイスのDPIでの文字列フォントの高さ(INCH)を取得する関数</summary>
    ''' <param name="dpi">DPI値</param>
    Public Overridable Function GetTextFontSizeInch(dpi As Single) As Single
        ' Divides the current TextFontHeight (print value included) by the dpi. Example: 192 at 96
        ' dpi gives 2. Single division by zero gives infinity or NaN rather than an exception.
        Return Me.TextFontHeight / dpi
    End Function
    ''' <summary>文字フォントサイズをデバイスの期待値に調整した文字フォントサイズを取得する</summary>
    ''' <param name="deviceHeight">変換するデバイスの値</param>
    ''' <param name="dpi">DPI値</param>
    Public Shared Function GetTextFontSize(deviceHeight As Single, dpi As Single) As Single
        ' Converts device units to points (multiply by 72, divide by dpi), then snaps the result
        ' through AdjustFontSize. Example: 10 at 300 dpi gives 2.4, which snaps to 2.25.
        Return AdjustFontSize(deviceHeight * 72.0F / dpi)
    End Function
    ''' <summary>文字フォントサイズを調整した文字フォントサイズを取得する</summary>
    ''' <param name="size">変換するサイズ値</param>
    Public Shared Function AdjustFontSize(size As Single) As Single
        ' Rounds to the nearest multiple of 0.75 with a minimum of 0.75. Math.Round rounds halves
        ' to even: 1.125 gives 1.5 (ratio 1.5 becomes 2), and 1.875 also gives 1.5 (ratio 2.5
        ' becomes 2). Example: 0.3 rounds to 0 and is raised to 0.75.
        size = CType((Math.Round(size / 0.75) * 0.75), Single)
        If size < 0.75 Then
            size = 0.75
        End If
        Return size
    End Function
#End Region

#Region "フォントスタイル関連"
    ''' <summary>太文字を適用する</summary>
    Public Overridable Property TextFontBold As Boolean
        Get
            ' Each style property tests or changes a single bit of TextFontStyle and leaves the
            ' other bits alone. Together the four properties are another view of the same field
            ' that is serialized.
            Return ((Me.TextFontStyle And FontStyle.Bold) = FontStyle.Bold)
        End Get
        Set(value As Boolean)
            ' Setting True ORs the bit in, and setting False clears it with And Not. Example: Bold
            ' Or Italic with bold set to False leaves Italic.
            Me.TextFontStyle = If(value, Me.TextFontStyle Or FontStyle.Bold, Me.TextFontStyle And Not FontStyle.Bold)
        End Set
    End Property
    ''' <summary>斜体を適用する</summary>
    Public Overridable Property TextFontItalic As Boolean
        Get
            Return ((Me.TextFontStyle And FontStyle.Italic) = FontStyle.Italic)
        End Get
        Set(value As Boolean)
            Me.TextFontStyle = If(value, Me.TextFontStyle Or FontStyle.Italic, Me.TextFontStyle And Not FontStyle.Italic)
        End Set
    End Property
    ''' <summary>打ち消し線を適用する</summary>
    Public Overridable Property TextFontStrikethrough As Boolean
        Get
            Return ((Me.TextFontStyle And FontStyle.Strikeout) = FontStyle.Strikeout)
        End Get
        Set(value As Boolean)
            Me.TextFontStyle = If(value, Me.TextFontStyle Or FontStyle.Strikeout, Me.TextFontStyle And Not FontStyle.Strikeout)
        End Set
    End Property
    ''' <summary>下線を適用する</summary>
    Public Overridable Property TextFontUnderLine As Boolean
        Get
            Return ((Me.TextFontStyle And FontStyle.Underline) = FontStyle.Underline)
        End Get
        Set(value As Boolean)
            Me.TextFontStyle = If(value, Me.TextFontStyle Or FontStyle.Underline, Me.TextFontStyle And Not FontStyle.Underline)
        End Set
    End Property
#End Region
#Region "描画関連"
    ''' <summary>通常図形の描画を行う</summary>
    ''' <param name="shape">描画対象オブジェクト</param>
    ''' <param name="d">描画引数</param>
    Public Overrides Sub StandardDrawShape(shape As SdoShape, d As SdoShapeDrawArgs)
        ' Draws the base shape first, then the text, then the leader line on top. The shape
        ' argument is cast with CType, so a shape that is not a text shape raises an
        ' InvalidCastException. TextDraw, TextLeftTopPoint, TextStringFormat and WorkDatas must
        ' already be set by a refresh.
        MyBase.StandardDrawShape(shape, d)
        Dim device As SdoDevice = d.Device
        Dim textShape As SdoTextShape = CType(shape, SdoTextShape)
        ' The font height is converted to device pixels. A result of zero or less means the text
        ' would be invisible at this zoom, so only the box outline is drawn in the Else branch.
        Dim fontHeight As Single = device.GetDeviceHeight(textShape.TextFontHeight)
        If fontHeight > 0 Then '文字列の高さがデバイスで0(mm)より大きい場合
            Dim font As Font = Nothing
            '文字列の描画（描画も回転を行う）
            Dim textPage As SdoPage = textShape.OwnerCollection.Page
            If textPage IsNot Nothing Then
                'キャッシュから存在するか確認を行い、存在しない場合追加するように対応する
                Dim cacheKeyText As String = textShape.TextFontName & vbLf & fontHeight.ToString & vbLf & CType(textShape.TextFontStyle, Integer).ToString()
                If textPage.TextFontCacheDic.ContainsKey(cacheKeyText) Then
                    font = textPage.TextFontCacheDic.Item(cacheKeyText)
                Else
                    font = New Font(textShape.TextFontName, fontHeight, textShape.TextFontStyle, GraphicsUnit.Pixel)
                    textPage.TextFontCacheDic.Add(cacheKeyText, font)
                End If
            Else
                font = New Font(textShape.TextFontName, fontHeight, textShape.TextFontStyle, GraphicsUnit.Pixel)
            End If
            ' A new brush is made for every draw and disposed after all branches have finished.
            Dim textBrush As Brush = textShape.CreateTextBrush(d)
            Dim leftBottom As SdoPoint = textShape.GetLeftBottomPoint
            ' With a fixed box the text is either shrunk to fit or clipped to the box. With an
            ' auto-sized box the box already fits the text, so it is drawn directly.
            If textShape.TextNonAutoSize Then
                Dim textPoint As Point = device.GetDevicePoint(textShape.TextLeftTopPoint)
                If textShape.TextShrinkToFit Then
                    '文字列をボックスに収まるように表示する処理を行う
                    Dim boxSizeD As Size = device.GetDeviceSize(textShape.Width - textShape.TextMarginLeft - textShape.TextMarginRight, textShape.Height - textShape.TextMarginTop - textShape.TextMarginBottom)
                    Dim shrinkFontHeight As Single = 0
                    ' Keeps the starting font, which may be cached, so that only fonts created
                    ' inside the loop are ever disposed.
                    Dim tempFont As Font = font
                    ' When the inner box has no area, shrinkFontHeight stays 0 and the check below
                    ' skips drawing entirely.
                    If boxSizeD.Width > 0 AndAlso boxSizeD.Height > 0 Then
                        shrinkFontHeight = fontHeight
                        ' Measures with unlimited width, then steps down 0.75 px at a time until
                        ' the text fits. Example: start at 12, no fit at 12 or 11.25, fit at 10.5,
                        ' so the text is drawn at 10.5. If the height reaches 0.75 or less, the
                        ' loop stops and the text is not drawn. A starting height of 0.75 px or
                        ' less is never drawn in this mode.
                        Do
                            Dim textSizeF As SizeF = d.Device.Graph.MeasureString(textShape.TextDraw, font, Integer.MaxValue, textShape.TextStringFormat)
                            If textSizeF.Width <= boxSizeD.Width AndAlso textSizeF.Height <= boxSizeD.Height Then
                                Exit Do
                            End If
                            shrinkFontHeight -= 0.75F
                            If shrinkFontHeight <= 0.75 Then
                                Exit Do
                            End If
                            ' Releases the previous loop font before replacing it, but never the
                            ' starting font.
                            If font IsNot tempFont Then font.Dispose()
                            font = New Font(textShape.TextFontName, shrinkFontHeight, textShape.TextFontStyle, GraphicsUnit.Pixel)
                        Loop
                    End If
                    ' Draws only when a height above 0.75 was found. Both the "did not fit" exit
                    ' and the "empty box" case fall through without drawing.
                    If shrinkFontHeight > 0.75 Then
                        If shape.Angle = 0 Then
                            d.Device.Graph.DrawString(textShape.TextDraw, font, textBrush, CType(textPoint, PointF), textShape.TextStringFormat)
                        Else
                            ' Saves the transform, then prepends translate-to-pin, rotate by the
                            ' negated angle, and translate-from-pin. Prepended operations apply
                            ' last-first, so points move to the pin origin, rotate and move back,
                            ' which turns the text about the pin. The saved matrix is put back
                            ' afterwards.
                            Dim tmix As System.Drawing.Drawing2D.Matrix = d.Device.Graph.Transform
                            Dim pinPoint As Point = device.GetDevicePoint(textShape.Pin)
                            d.Device.Graph.TranslateTransform(pinPoint.X, pinPoint.Y, MatrixOrder.Prepend)
                            d.Device.Graph.RotateTransform(CSng(-(textShape.Angle)), MatrixOrder.Prepend)
                            d.Device.Graph.TranslateTransform(CSng(-(pinPoint.X)), CSng(-(pinPoint.Y)), MatrixOrder.Prepend)
                            d.Device.Graph.DrawString(textShape.TextDraw, font, textBrush, CType(textPoint, PointF), textShape.TextStringFormat)
                            d.Device.Graph.Transform = tmix
                        End If
                    End If
                    ' Disposes the last font made by the loop. The starting font stays untouched.
                    If font IsNot tempFont Then font.Dispose()
                Else
                    ' The four corners in WorkDatas (left-bottom, right-bottom, right-top,
                    ' left-top, as set by RefreshBefore) become a closed polygon used as the clip,
                    ' so text that overflows the fixed box is cut at its edges. WorkDatas must
                    ' already hold four points.
                    Dim points As New List(Of Point)
                    points.Add(d.Device.GetDevicePoint(textShape.WorkDatas.Item(0)))
                    points.Add(d.Device.GetDevicePoint(textShape.WorkDatas.Item(1)))
                    points.Add(d.Device.GetDevicePoint(textShape.WorkDatas.Item(2)))
                    points.Add(d.Device.GetDevicePoint(textShape.WorkDatas.Item(3)))
                    points.Add(points.Item(0))
                    Dim clip As New GraphicsPath
                    clip.AddPolygon(points.ToArray)
                    d.Device.Graph.SetClip(clip)
                    If shape.Angle = 0 Then
                        d.Device.Graph.DrawString(textShape.TextDraw, font, textBrush, CType(textPoint, PointF), textShape.TextStringFormat)
                    Else
                        Dim tmix As System.Drawing.Drawing2D.Matrix = d.Device.Graph.Transform
                        Dim pinPoint As Point = device.GetDevicePoint(textShape.Pin)
                        d.Device.Graph.TranslateTransform(pinPoint.X, pinPoint.Y, MatrixOrder.Prepend)
                        d.Device.Graph.RotateTransform(CSng(-(textShape.Angle)), MatrixOrder.Prepend)
                        d.Device.Graph.TranslateTransform(CSng(-(pinPoint.X)), CSng(-(pinPoint.Y)), MatrixOrder.Prepend)
                        d.Device.Graph.DrawString(textShape.TextDraw, font, textBrush, CType(textPoint, PointF), textShape.TextStringFormat)
                        d.Device.Graph.Transform = tmix
                    End If
                    '領域のクリップを解除
                    d.Device.Graph.ResetClip()
                    ' ResetClip leaves the Graphics with an unlimited clip, so any clip a caller
                    ' had set before this draw has to be set again by that caller.
                    clip.Dispose()
                End If
            Else
                ' Auto-sized text is drawn at the anchor without shrinking or clipping, because
                ' RefreshBefore sized the box from the text.
                Dim textPoint As Point = device.GetDevicePoint(textShape.TextLeftTopPoint)
                If shape.Angle = 0 Then
                    d.Device.Graph.DrawString(textShape.TextDraw, font, textBrush, CType(textPoint, PointF), textShape.TextStringFormat)
                Else
                    Dim tmix As System.Drawing.Drawing2D.Matrix = d.Device.Graph.Transform
                    Dim pinPoint As Point = device.GetDevicePoint(textShape.Pin)
                    d.Device.Graph.TranslateTransform(pinPoint.X, pinPoint.Y, MatrixOrder.Prepend)
                    d.Device.Graph.RotateTransform(CSng(-(textShape.Angle)), MatrixOrder.Prepend)
                    d.Device.Graph.TranslateTransform(CSng(-(pinPoint.X)), CSng(-(pinPoint.Y)), MatrixOrder.Prepend)
                    d.Device.Graph.DrawString(textShape.TextDraw, font, textBrush, CType(textPoint, PointF), textShape.TextStringFormat)
                    d.Device.Graph.Transform = tmix
                End If
            End If
            ' Each branch above is done with the brush by this point.
            textBrush.Dispose()
        Else  '文字列の高さがデバイスで0以下の場合
            ' With invisible text and no shape outline, the box is still traced in the text colour
            ' so the object stays visible and selectable.
            If textShape.LineDraw = False Then
                '文字列の作業領域を描画する
                If shape.WorkDatas.Count >= 2 Then '点の数が２つ以上の場合のみ描画を行う
                    Dim mat As SdoDrawPen = textShape.CreateDrawPen(d, textShape.TextColor, DashStyle.Solid, 0)
                    ' The points are gathered into a new collection, and the first point is
                    ' appended to close the rectangle for DrawLines.
                    Dim points As New SdoPointCollection(textShape.WorkDatas)
                    points.Add(textShape.WorkDatas.Item(0)) '最後の点に最初の点を追加する
                    device.DrawLines(mat.Pen, points)
                    mat.Dispose()
                End If
            End If
        End If
        '文字列の枠線描画を行う
        If textShape.TextDrawerLineDraw = True Then
            ' The leader line is drawn after the text in every branch, so it appears on top.
            textShape.DrawTextDrawerLine(d)
        End If
        Return
    End Sub
    ''' <summary>文字列用ブラシの作成を作成する</summary>
    ''' <param name="d">描画引数</param>
    Public Function CreateTextBrush(d As SdoShapeDrawArgs) As Brush
        '文字列描画色の設定を行う
        Dim brushColor As Color = Me.TextColor
        ' Colour priority: the draw argument's ShapeColor, then the layer's draw colour, then the
        ' shape's own TextColor. Each GoTo skips the lower-priority choices once a colour that is
        ' not empty is found.
        If Not SdoTools.IsColorEmpty(d.ShapeColor) Then brushColor = d.ShapeColor : GoTo RETURN_BRUSH
        If Not SdoTools.IsColorEmpty(Me.Layer.DrawColor) Then brushColor = Me.Layer.DrawColor : GoTo RETURN_BRUSH
RETURN_BRUSH:
        'モノクロ表示と、背景色自動切り替えの設定を行う
        If d.Monochrome Then brushColor = SdoTools.ConvGrayScaleColor(brushColor)
        If Not SdoTools.IsColorEmpty(brushColor) Then
            Dim textColorArgb As Integer = brushColor.ToArgb
            ' Colours are compared by ARGB value, so any opaque black matches, not only the named
            ' colour. Black becomes white on dark paper.
            Dim isNext As Boolean = textColorArgb = Color.Black.ToArgb
            If isNext Then
                If d.PaperColorRightDarkMode = SdoColorRightDarkModes.Dark Then
                    brushColor = Color.White
                End If
            End If
            ' The test uses the original ARGB value, so a black that was just turned white is not
            ' turned back. White becomes black on light paper.
            isNext = textColorArgb = Color.White.ToArgb
            If isNext Then
                If d.PaperColorRightDarkMode = SdoColorRightDarkModes.Light Then
                    brushColor = Color.Black
                End If
            End If
        End If
        Return New SolidBrush(brushColor)
    End Function
    ''' <summary>文字列枠を描画する</summary>
    ''' <param name="d">描画引数</param>
    Public Overridable Sub DrawTextDrawerLine(d As SdoShapeDrawArgs)
        ' Tests the flag again, so callers may call this without checking it first. At least two
        ' points are needed, so a leader collapsed to its base point (base inside the box) draws
        ' nothing.
        If Me.TextDrawerLineDraw Then
            If Me.TextDrawerLinePoints.Count >= 2 Then
                Dim mat As SdoDrawPen = CreateDrawPen(d, Me.TextDrawerLineColor, Me.TextDrawerLineStyle, Me.TextDrawerLineWidth)
                d.Device.DrawLines(mat.Pen, Me.TextDrawerLinePoints)
                Select Case Me.TextDrawerLineTipType
                    Case SdoTextDrawerLineTipTypes.None
                    Case SdoTextDrawerLineTipTypes.Arrow, SdoTextDrawerLineTipTypes.FillArrow
                        ' The arrow head always sits at the first leader point, the base point,
                        ' and points along the first segment.
                        Dim targetTips As SdoPointCollection = GetTextDrawerLineArrowPoints(Me.TextDrawerLinePoints, Me.TextDrawerLineSize, Me.TextDrawerLineAngle)
                        If Me.TextDrawerLineTipType = SdoTextDrawerLineTipTypes.FillArrow Then
                            ' The filled arrow uses the pen's colour, closes the triangle with the
                            ' edge between the two wings, and then also gets the two side strokes
                            ' drawn below.
                            Dim tb As New SolidBrush(mat.Pen.Color)
                            d.Device.FillPolygon(tb, targetTips)
                            d.Device.DrawLine(mat.Pen, targetTips.Item(1), targetTips.Item(2))
                            tb.Dispose()
                        End If
                        d.Device.DrawLine(mat.Pen, targetTips.Item(0), targetTips.Item(1))
                        d.Device.DrawLine(mat.Pen, targetTips.Item(0), targetTips.Item(2))
                End Select
                ' The pen wrapper is disposed here, after the polyline and arrow strokes have been
                ' drawn.
                mat.Dispose()
            End If
        End If
    End Sub
#End Region

#Region "移動・回転・拡大縮小"
    ''' <summary>移動中の図形を描画するルーチン</summary>
    ''' <param name="d">描画引数</param>
    ''' <param name="offsetX">デバイスでの移動距離（X軸:-値で左移動）</param>
    ''' <param name="offsetY">デバイスでの移動距離（Y軸:-値で上移動）</param>
    Protected Overrides Sub DrawMovingMe(d As SdoMouseActionDrawArgs, offsetX As Double, offsetY As Double)
        'まず、オブジェクト自身の移動行う
        Me.DrawMovingRectType(d, offsetX, offsetY)
        ' While dragging, the box corners are shifted by the offset and the leader is rebuilt
        ' against the shifted box. The base point moves with the box unless the base-point lock is
        ' set, in which case it stays and only the leader's other end follows.
        If Me.TextDrawerLineDraw = True Then
            Dim points As SdoPointCollection = New SdoPointCollection(Me.WorkDatas)
            points.Offset(offsetX, offsetY)
            Dim movedLinePoints As SdoPointCollection = New SdoPointCollection(Me.TextDrawerLinePoints)
            If Me.TextDrawerLineBasePointMoveLock = False Then
                movedLinePoints.Item(0).Offset(offsetX, offsetY)
            End If
            Me.GetTextDrawerLinePoints(points, Me.TextDrawerLineType, movedLinePoints)
            ' A base point inside the moved box collapses the leader to one point, so there is
            ' nothing to preview.
            If movedLinePoints.Count < 2 Then Return
            d.Device.DrawLines(d.DrawPen, movedLinePoints)
        End If

    End Sub
    ''' <summary>編集ハンドルの移動中の図形を描画する</summary>
    ''' <param name="d">描画引数</param>
    ''' <param name="editHandle">編集ハンドル</param>
    ''' <param name="offsetX">デバイスでの移動距離（X軸:-値で左移動）</param>
    ''' <param name="offsetY">デバイスでの移動距離（Y軸:-値で上移動）</param>
    Public Overrides Sub DrawEditHandleMoving(d As SdoMouseActionDrawArgs, ByRef editHandle As SdoShapeEditHandle, offsetX As Double, offsetY As Double)
        ' Fixed boxes use the rectangle handle logic. Auto-sized boxes can only be moved as a
        ' whole or have their leader base point dragged through the adjustment handle added in
        ' CreateEditHandles.
        If Me.TextNonAutoSize Then
            Me.DrawEditHandleMovingOfRectType(d, editHandle, offsetX, offsetY)
        Else
            '通常の移動用ハンドルの値の取得を行う
            If editHandle.HandleType = SdoShapeEditHandleTypes.移動 Then
                '移動処理を行う
                Me.DrawMoving(d, offsetX, offsetY)
            Else
                Dim device As SdoDevice = d.Device
                'サイズ変更用の処理を行う
                If editHandle.HandleType = SdoShapeEditHandleTypes.調整点 Then
                    ' The preview builds its own collection from the leader points, moves its
                    ' first point (the base point) by the offset, and lets GetTextDrawerLinePoints
                    ' rebuild the rest against the current box.
                    Dim tempPoints As SdoPointCollection = New SdoPointCollection(Me.TextDrawerLinePoints)
                    tempPoints.Item(0).Offset(offsetX, offsetY)
                    Me.GetTextDrawerLinePoints(Me.WorkDatas, Me.TextDrawerLineType, tempPoints)
                    With tempPoints
                        For index As Integer = 0 To .Count - 2
                            device.DrawLine(d.DrawPen, .Item(index), .Item(index + 1))
                        Next
                    End With
                End If
            End If
        End If
        Return
    End Sub
    ''' <summary>編集ハンドルを利用して、図形サイズ変更処理を行う</summary>
    ''' <param name="editHandle">対象の編集ハンドル</param>
    ''' <param name="offsetX">X軸移動距離</param>
    ''' <param name="offsetY">Y軸移動距離</param>
    Public Overrides Sub MoveHandleOffset(ByRef editHandle As SdoShapeEditHandle, offsetX As Double, offsetY As Double)
        ' Mirrors DrawEditHandleMoving. For fixed boxes the rectangle math gives the new width,
        ' height and pin, and RefreshBefore keeps them because it only re-measures auto-sized or
        ' zero-size boxes.
        If Me.TextNonAutoSize Then
            Dim result As SdoRectangleShape.EditHandleMovedValues = Me.GetEditHandleMovedValuesOfRectType(editHandle, offsetX, offsetY)
            Me.Width = result.Width
            Me.Height = result.Height
            Me._pin = New SdoPoint(result.Pin)
        Else
            '通常の移動用ハンドルの値の取得を行う
            If editHandle.HandleType = SdoShapeEditHandleTypes.移動 Then
                '移動処理を行う
                Me.MoveOffset(offsetX, offsetY)
            Else
                If editHandle.HandleType = SdoShapeEditHandleTypes.調整点 Then
                    ' The stored base point is moved in place, then the rest of the leader is
                    ' recomputed against the current box corners.
                    With Me.TextDrawerLinePoints.Item(0)
                        .X = .X + offsetX
                        .Y = .Y + offsetY
                    End With
                    Me.GetTextDrawerLinePoints(Me.WorkDatas, Me.TextDrawerLineType, Me.TextDrawerLinePoints)
                End If
            End If
        End If
    End Sub
    ''' <summary>文字列枠の矢印出力用の座標群を取得する</summary>
    ''' <param name="targetPoints">対象の座標情報</param>
    ''' <param name="targetSize">矢印サイズ（MMの値）</param>
    ''' <param name="targetAngle">矢印の角度（0-360度までの間の値）</param>
    Public Function GetTextDrawerLineArrowPoints(targetPoints As SdoPointCollection, targetSize As Single, targetAngle As Double) As SdoPointCollection
        '描かれているエリアの計算を行う
        Dim result As New SdoPointCollection()
        ' The apex is the leader's first point. Each wing starts as a point targetSize to the +X
        ' side of the apex and is rotated about the apex to the line angle plus or minus half the
        ' arrow angle. Example: the default 60 degrees puts the wings at plus and minus 30 degrees
        ' from the first segment.
        result.Add(targetPoints.Item(0))
        Dim radians45 As Double = SdoMath.Radians(targetAngle / 2)
        Dim dummy As SdoPoint = targetPoints.Item(1)
        ' The segment angle must be taken before dummy's coordinates are overwritten for the wing
        ' construction.
        Dim angle1 As Double = SdoTools.GetLineAngle(result.Item(0), dummy)
        dummy.X = result.Item(0).X + targetSize
        dummy.Y = result.Item(0).Y
        result.Add(SdoTools.GetRotationPoint(dummy, result.Item(0), angle1 + radians45))
        result.Add(SdoTools.GetRotationPoint(dummy, result.Item(0), angle1 - radians45))
        Return result
    End Function
    ''' <summary>相対的に回転させる</summary>
    ''' <param name="center">中心座標</param>
    ''' <param name="relativeAngleRadians">相対角度（rad:ラジアン）</param>
    Friend Overrides Sub RotationRelative(center As SdoPoint, relativeAngleRadians As Double)

        ' Children are rotated first, but only those whose ParentAsync is False. Each child is
        ' refreshed right away so its cached geometry follows.
        For Each shapeKey As Integer In Me.ChildShapeKeys
            Dim childShape As SdoShape = Me._ownerCollection.Item(shapeKey)
            If childShape.ParentAsync = False Then
                childShape.RotationRelative(center, relativeAngleRadians)
                childShape.Refresh()
            End If
        Next

        ' A zero-size shape keeps its pin, angle and leader. Only its function points rotate
        ' below.
        If Me.Width <> 0.0R OrElse Me.Height <> 0.0R Then
            Me._pin = SdoTools.GetRotationPoint(Me._pin, center, relativeAngleRadians)
            If Me.ParentAsync = False Then
                ' The angle is accumulated in radians and normalized, and the degree value is
                ' derived from it so that both fields stay consistent.
                Me._angleRadians = SdoMath.RepairRadians(Me._angleRadians + relativeAngleRadians)
                Me._angle = SdoMath.Degrees(Me._angleRadians)
            End If
            With Me.TextDrawerLinePoints
                For index As Integer = 0 To .Count - 1
                    .Item(index) = SdoTools.GetRotationPoint(.Item(index), center, relativeAngleRadians)
                Next
            End With
        End If
        '機能座標の移動を行う
        For index As Integer = 0 To Me.FunctionPoints.Count - 1
            ' Function points are rotated even for a zero-size shape.
            Me.FunctionPoints.Item(index).Location = SdoTools.GetRotationPoint(Me.FunctionPoints.Item(index).Location, center, relativeAngleRadians)
        Next
    End Sub
    ''' <summary>左右反転を行う</summary>
    ''' <param name="pinX">基点位置</param>
    ''' <param name="ignoreSync">親オブジェクトとの同期を無視するかを指定する値</param>
    Public Overrides Sub ReverseHorizon(pinX As Double, Optional ignoreSync As Boolean = False)
        ' Children are always mirrored with ignoreSync False, so their own sync rule decides
        ' whether they flip their angle and anchor.
        For Each shapeKey As Integer In Me.ChildShapeKeys
            Dim childShape As SdoShape = Me._ownerCollection.Item(shapeKey)
            If childShape.ParentAsync = False Then
                childShape.ReverseHorizon(pinX, False)
                childShape.Refresh()
            End If
        Next
        ' Mirrors across x = pinX: x becomes 2 times pinX minus x. Example: pinX 10 and x 3 give
        ' 17. The result is rounded with the point rounding rule.
        Me._pin.X = SdoPoint.GetRoundPointValue((pinX * 2) - Me._pin.X)
        ' The angle and anchor flip unless this is a child (ParentShapeKey not -1) with
        ' ParentAsync set. ignoreSync forces the flip either way.
        If (Me.ParentShapeKey <> -1 AndAlso Me.ParentAsync) = False OrElse ignoreSync Then
            Me._angle = SdoTools.RoundAngleDegrees(SdoMath.RepairDegrees(-(Me._angle)))
            Me._angleRadians = SdoMath.Radians(Me._angle)
            ' Left and right anchors swap. Centre anchors are not listed and keep their type,
            ' because a horizontal mirror does not move them sideways.
            Select Case Me._pinType
                Case SdoShapePinTypes.LeftTop
                    Me._pinType = SdoShapePinTypes.RightTop
                Case SdoShapePinTypes.LeftMiddle
                    Me._pinType = SdoShapePinTypes.RightMiddle
                Case SdoShapePinTypes.LeftBottom
                    Me._pinType = SdoShapePinTypes.RightBottom
                Case SdoShapePinTypes.RightTop
                    Me._pinType = SdoShapePinTypes.LeftTop
                Case SdoShapePinTypes.RightMiddle
                    Me._pinType = SdoShapePinTypes.LeftMiddle
                Case SdoShapePinTypes.RightBottom
                    Me._pinType = SdoShapePinTypes.LeftBottom
            End Select
        End If
        ' The leader points and function points are mirrored with the same formula as the pin, so
        ' the leader stays attached after the flip.
        With Me.TextDrawerLinePoints
            For index As Integer = 0 To .Count - 1
                .Item(index).X = SdoPoint.GetRoundPointValue((pinX * 2) - .Item(index).X)
            Next
        End With
        '機能座標の移動を行う
        For index As Integer = 0 To Me.FunctionPoints.Count - 1
            Me.FunctionPoints.Item(index).Location.X = SdoPoint.GetRoundPointValue((pinX * 2) - Me.FunctionPoints.Item(index).Location.X)
        Next
    End Sub
    ''' <summary>上下反転を行う</summary>
    ''' <param name="pinY">基点位置</param>
    ''' <param name="ignoreSync">親オブジェクトとの同期を無視するかを指定する値</param>
    Public Overrides Sub ReverseVertical(pinY As Double, Optional ignoreSync As Boolean = False)
        For Each shapeKey As Integer In Me.ChildShapeKeys
            Dim childShape As SdoShape = Me._ownerCollection.Item(shapeKey)
            If childShape.ParentAsync = False Then
                childShape.ReverseVertical(pinY, False)
                childShape.Refresh()
            End If
        Next
        ' Mirrors across y = pinY. Example: pinY 5 and y 8 give 2.
        Me._pin.Y = SdoPoint.GetRoundPointValue((pinY * 2) - Me._pin.Y)
        If (Me.ParentShapeKey <> -1 AndAlso Me.ParentAsync) = False OrElse ignoreSync Then
            Me._angle = SdoTools.RoundAngleDegrees(SdoMath.RepairDegrees(-(Me._angle)))
            Me._angleRadians = SdoMath.Radians(Me._angle)
            ' Top and bottom anchors swap. Middle anchors are not listed and keep their type.
            Select Case Me._pinType
                Case SdoShapePinTypes.LeftTop
                    Me._pinType = SdoShapePinTypes.LeftBottom
                Case SdoShapePinTypes.LeftBottom
                    Me._pinType = SdoShapePinTypes.LeftTop
                Case SdoShapePinTypes.CenterTop
                    Me._pinType = SdoShapePinTypes.CenterBottom
                Case SdoShapePinTypes.CenterBottom
                    Me._pinType = SdoShapePinTypes.CenterTop
                Case SdoShapePinTypes.RightTop
                    Me._pinType = SdoShapePinTypes.RightBottom
                Case SdoShapePinTypes.RightBottom
                    Me._pinType = SdoShapePinTypes.RightTop
            End Select
        End If
        ' The leader points and function points are mirrored vertically with the same formula as
        ' the pin.
        With Me.TextDrawerLinePoints
            For index As Integer = 0 To .Count - 1
                .Item(index).Y = SdoPoint.GetRoundPointValue((pinY * 2) - .Item(index).Y)
            Next
        End With
        '機能座標の移動を行う
        For index As Integer = 0 To Me.FunctionPoints.Count - 1
            Me.FunctionPoints.Item(index).Location.Y = SdoPoint.GetRoundPointValue((pinY * 2) - Me.FunctionPoints.Item(index).Location.Y)
        Next
    End Sub

    ''' <summary>平行移動を行う</summary>
    ''' <param name="offsetX">移動量（X軸）</param>
    ''' <param name="offsetY">移動量（Y軸）</param>
    ''' <param name="isChildMove">子要素を平行移動するか指定するかを指定する値</param>
    Public Overrides Sub MoveOffset(offsetX As Double, offsetY As Double, isChildMove As Boolean)
        ' Children move only when asked, so a caller that moves them separately can skip them
        ' here.
        If isChildMove Then
            For Each shapeKey As Integer In Me.ChildShapeKeys
                Dim childShape As SdoShape = Me._ownerCollection.Item(shapeKey)
                childShape.MoveOffset(offsetX, offsetY)
                childShape.Refresh()
            Next
        End If
        Me._pin.X = Me._pin.X + offsetX
        Me._pin.Y = Me._pin.Y + offsetY
        Dim start As Integer = 0
        ' With the base-point lock set, the leader's first point stays put while the pin and the
        ' other leader points move. RefreshAfter clears the lock, so it only affects moves made
        ' before the next refresh.
        If Me.TextDrawerLineBasePointMoveLock = True Then start = 1
        For index As Integer = start To Me.TextDrawerLinePoints.Count - 1
            Me.TextDrawerLinePoints.Item(index).X = Me.TextDrawerLinePoints.Item(index).X + offsetX
            Me.TextDrawerLinePoints.Item(index).Y = Me.TextDrawerLinePoints.Item(index).Y + offsetY
        Next
        '機能座標の移動を行う
        For index As Integer = 0 To Me.FunctionPoints.Count - 1
            ' Function points always move with the shape, whatever the lock.
            Me.FunctionPoints.Item(index).Location.X = Me.FunctionPoints.Item(index).Location.X + offsetX
            Me.FunctionPoints.Item(index).Location.Y = Me.FunctionPoints.Item(index).Location.Y + offsetY
        Next
    End Sub
    ''' <summary>文字列枠の座標群を取得する</summary>
    ''' <param name="textWorkPoints">文字列の作業座標</param>
    ''' <param name="lineType">表示タイプ</param>
    ''' <param name="linePoints">文字列枠の座標群（基点を元に更新する）</param>
    Public Sub GetTextDrawerLinePoints(textWorkPoints As SdoPointCollection, lineType As SdoTextDrawerLineTypes, ByRef linePoints As SdoPointCollection)
        ' Expects the four box corners in the order RefreshBefore writes them: left-bottom,
        ' right-bottom, right-top, left-top. The base point is the existing first leader point, or
        ' the pin when the list is empty. A base point inside the box reduces the leader to that
        ' single point.
        Select Case lineType
            Case SdoTextDrawerLineTypes.Center
                With textWorkPoints
                    '文字列領域の中心を求める
                    Dim centerPoint As SdoPoint = Nothing
                    ' The box centre is the crossing of the two diagonals, corner 0 to 2 and
                    ' corner 1 to 3.
                    SdoTools.GetLineIntersectPoint(.Item(0), .Item(2), .Item(1), .Item(3), centerPoint)
                    Dim basePoint As SdoPoint = Nothing
                    If linePoints.Count = 0 Then
                        basePoint = Me.Pin
                    Else
                        basePoint = linePoints.Item(0)
                    End If
                    If SdoTools.PointInPolygon(textWorkPoints, basePoint.X, basePoint.Y) Then
                        linePoints.Clear()
                        linePoints.Add(basePoint)
                    Else
                        linePoints.Clear()
                        linePoints.Add(basePoint)
                        linePoints.Add(basePoint)
                        '基点と中心を結ぶ線と文字列領域の辺との交点を求める
                        Dim prevIndex As Integer = .Count - 1
                        ' Walks the edges starting with last-to-first and keeps the first edge
                        ' that the base-to-centre segment crosses, so the leader stops at the box
                        ' border. If no crossing is found, both points stay at the base point.
                        For index As Integer = 0 To .Count - 1
                            Dim crossPoint As SdoPoint = Nothing
                            If SdoTools.GetLineIntersectPoint(.Item(prevIndex), .Item(index), centerPoint, basePoint, crossPoint) Then
                                linePoints.Item(1) = crossPoint
                                Exit For
                            End If
                            prevIndex = index
                        Next
                    End If
                End With
                Return
            ' UnderLine falls through to the code after the Select. Any other type returns and
            ' leaves the points unchanged.
            Case SdoTextDrawerLineTypes.UnderLine
            Case Else
                Return
        End Select
        With textWorkPoints
            Dim basePoint As SdoPoint = Nothing
            If linePoints.Count = 0 Then
                basePoint = Me.Pin
            Else
                basePoint = linePoints.Item(0)
            End If
            If SdoTools.PointInPolygon(textWorkPoints, basePoint.X, basePoint.Y) Then
                linePoints.Clear()
                linePoints.Add(basePoint)
            Else
                linePoints.Clear(0)
                linePoints.Add(basePoint)
                '基点に最も近い頂点を求める
                Dim nearDistance As Double = 0
                Dim nearIndex As Integer = 0
                For index As Integer = 0 To .Count - 1
                    Dim distance As Double = SdoTools.GetPointDistance(.Item(index).X, .Item(index).Y, basePoint.X, basePoint.Y)
                    If distance < nearDistance OrElse index = 0 Then
                        nearIndex = index
                        nearDistance = distance
                    End If
                Next
                ' Near corner 0 the leader runs base, left-bottom, right-bottom, and near corner 1
                ' it runs base, right-bottom, left-bottom. Either way its last leg lies along the
                ' bottom edge, which gives the underline look.
                Select Case nearIndex
                    Case 0
                        linePoints.Add(.Item(0))
                        linePoints.Add(.Item(1))
                    Case 1
                        linePoints.Add(.Item(1))
                        linePoints.Add(.Item(0))
                    Case 2
                        linePoints.Add(.Item(1))
                        linePoints.Add(.Item(0))
                        Dim crossPoint As SdoPoint = Nothing
                        ' Only when the segment from the base to the right-bottom corner crosses
                        ' the top edge (corners 2 to 3) is the bend point moved. The distance is
                        ' the tangent of the angle difference times the box height, capped at the
                        ' bottom width. Example: height 10 at 45 degrees gives 10, or the width if
                        ' that is smaller.
                        If SdoTools.GetLineIntersectPoint(basePoint, .Item(1), .Item(2), .Item(3), crossPoint) Then
                            Dim diffAngle As Double = SdoTools.GetLineAngle(basePoint, .Item(2)) - SdoTools.GetLineAngle(.Item(2), .Item(1))
                            ' Angle differences are normalized into the range 0 to 2π before the
                            ' tangent is taken.
                            If diffAngle < 0 Then diffAngle += Math.PI * 2
                            nearDistance = Math.Abs(Math.Tan(diffAngle) * SdoTools.GetPointDistance(.Item(2), .Item(1)))
                            Dim maxDistance As Double = SdoTools.GetPointDistance(.Item(0), .Item(1))
                            If nearDistance > maxDistance Then nearDistance = maxDistance
                            linePoints.Item(1) = SdoTools.GetRotationPoint(New SdoPoint(.Item(1).X + nearDistance, .Item(1).Y), .Item(1), SdoTools.GetLineAngle(.Item(0), .Item(1)))
                        End If
                    Case Else
                        linePoints.Add(.Item(0))
                        linePoints.Add(.Item(1))
                        Dim crossPoint As SdoPoint = Nothing
                        ' The mirror case for a left-side base: the segment to the left-bottom
                        ' corner is tested against the top edge, and the left-bottom bend point is
                        ' replaced, with the distance capped at the bottom edge length.
                        If SdoTools.GetLineIntersectPoint(basePoint, .Item(0), .Item(2), .Item(3), crossPoint) Then
                            Dim diffAngle As Double = SdoTools.GetLineAngle(.Item(3), .Item(0)) - SdoTools.GetLineAngle(basePoint, .Item(3))
                            If diffAngle < 0 Then diffAngle += Math.PI * 2
                            nearDistance = Math.Abs(Math.Tan(diffAngle) * SdoTools.GetPointDistance(.Item(3), .Item(0)))
                            Dim maxDistance As Double = SdoTools.GetPointDistance(.Item(0), .Item(1))
                            If nearDistance > maxDistance Then nearDistance = maxDistance
                            linePoints.Item(1) = SdoTools.GetRotationPoint(New SdoPoint(.Item(0).X + nearDistance, .Item(0).Y), .Item(0), SdoTools.GetLineAngle(.Item(1), .Item(0)))
                        End If
                End Select
            End If
        End With
    End Sub
    ''' <summary>図形の拡大縮小処理を行う</summary>
    ''' <param name="pin">基点位置</param>
    ''' <param name="scaleXValue">拡大縮小率（Ｘ軸）</param>
    ''' <param name="scaleYValue">拡大縮小率（Ｙ軸）</param>
    Public Overrides Sub ChangeScale(pin As SdoPoint, scaleXValue As Double, scaleYValue As Double)
        ' Children are scaled first. Then the rectangle scaling updates the box and pin. Only the
        ' vertical factor scales the font height. Example: 5 at scaleY 1.5 becomes 7.5 whatever
        ' scaleX is. The print-scaling height is not changed here.
        For Each shapeKey As Integer In Me.ChildShapeKeys
            Dim childShape As SdoShape = Me._ownerCollection.Item(shapeKey)
            childShape.ChangeScale(pin, scaleXValue, scaleYValue)
            childShape.Refresh()
        Next
        Me.ChangeScaleSubForRectType(pin, scaleXValue, scaleYValue)
        Me._textFontHeight = CType((Me._textFontHeight * scaleYValue), Single)
        With Me.TextDrawerLinePoints
            For index As Integer = 0 To .Count - 1
                ' Each point is scaled about the pin: x becomes pin.X plus (x minus pin.X) times
                ' scaleX. Example: pin.X 10, x 14, scaleX 2 gives 18.
                .Item(index).X = pin.X + ((.Item(index).X - pin.X) * scaleXValue)
                .Item(index).Y = pin.Y + ((.Item(index).Y - pin.Y) * scaleYValue)
            Next
        End With
        '機能座標の移動を行う
        For index As Integer = 0 To Me.FunctionPoints.Count - 1
            Me.FunctionPoints.Item(index).Location.X = pin.X + ((Me.FunctionPoints.Item(index).Location.X - pin.X) * scaleXValue)
            Me.FunctionPoints.Item(index).Location.Y = pin.Y + ((Me.FunctionPoints.Item(index).Location.Y - pin.Y) * scaleYValue)
        Next
    End Sub
#End Region

#Region "描画・検索判定処理"
    ''' <summary>表示されている図形が検索領域に含まれるかを判定する</summary>
    ''' <param name="searchRectOptimize">検索領域</param>
    Public Overrides Function SearchOfVisible(ByRef searchRectOptimize As SdoRectRegion) As Boolean
        Dim result As Boolean = False
        ' The layer must be visible and the quick region test must pass before the box test. The
        ' leader counts as a hit only through its first segment, point 0 to point 1.
        If Me.Layer.Visible AndAlso Me.ContainsRectRegion(searchRectOptimize) Then
            If Me.RectInRegion(searchRectOptimize) Then
                result = True
            Else
                '文字列枠が検索領域にかかっているかを判定する
                If Me.TextDrawerLineDraw Then
                    With Me.TextDrawerLinePoints
                        If .Count >= 2 Then
                            If SdoTools.LineInRect(searchRectOptimize, .Item(0), .Item(1)) Then result = True
                        End If
                    End With
                End If
            End If
        End If
        Return result
    End Function
    ''' <summary>検索座標に近い頂点を検索する</summary>
    ''' <param name="searchPoint">検索座標</param>
    ''' <param name="returnp">見つかった頂点の座標</param>
    Public Overrides Function SearchPointTip(ByRef searchPoint As SdoPoint, ByRef returnp As SdoPoint) As Boolean
        Dim result As Boolean = False
        ' On a miss the caller gets its own search point back.
        returnp = searchPoint
        If Not Me.Layer.CanPointSearch Then
            Return result
        Else
            ' A fixed pixel margin is converted to world units on the screen device, so the hit
            ' square stays the same size on screen at any zoom.
            Dim marginX As Double = Me.Page.ScreenDevice.GetWorldWidth(SdoConstants.HitTestTipPointMarginPixel)
            Dim marginY As Double = Me.Page.ScreenDevice.GetWorldHeight(SdoConstants.HitTestTipPointMarginPixel)
            Dim searchRect As New SdoRectRegion(searchPoint.X - marginX, searchPoint.Y - marginY, searchPoint.X + marginX, searchPoint.Y + marginY)
            With Me.WorkDatas
                ' Corners are tried in WorkDatas order, and the first one inside the square wins.
                ' The leader base point is tried only after every corner misses.
                For index As Integer = 0 To .Count - 1
                    If SdoTools.PointInRect(searchRect, .Item(index).X, .Item(index).Y) Then
                        returnp = .Item(index)
                        result = True
                        Exit For
                    End If
                Next
            End With
            '文字列枠の基点を検索する
            If Not result Then
                If Me.TextDrawerLineDraw Then
                    If Me.TextDrawerLinePoints.Count > 0 Then
                        If SdoTools.PointInRect(searchRect, Me.TextDrawerLinePoints.Item(0).X, Me.TextDrawerLinePoints.Item(0).Y) Then
                            returnp = Me.TextDrawerLinePoints.Item(0)
                            result = True
                        End If
                    End If
                End If
            End If
            Return result
        End If
    End Function
    ''' <summary>図形が囲んでいる四角形領域を取得する</summary>
    ''' <param name="isLineWidth">線幅も含めた領域を返すかを指定する値</param>
    ''' <remarks></remarks>
    Protected Overrides Function GetRectRegion(Optional isLineWidth As Boolean = False) As SdoRectRegion
        ' The box comes from the four corners, optionally widened by the shape's line width. When
        ' the leader is drawn, every leader point extends the box.
        Dim rect As SdoRectRegion = Me.WorkDatas.GetRectRegion(If(isLineWidth, Me.LineWidth, 0))
        If Me.TextDrawerLineDraw Then
            For index As Integer = 0 To Me.TextDrawerLinePoints.Count - 1
                If Me.TextDrawerLinePoints.Item(index).X < rect.X1 Then rect.X1 = Me.TextDrawerLinePoints.Item(index).X
                If Me.TextDrawerLinePoints.Item(index).Y < rect.Y1 Then rect.Y1 = Me.TextDrawerLinePoints.Item(index).Y
                If Me.TextDrawerLinePoints.Item(index).X > rect.X2 Then rect.X2 = Me.TextDrawerLinePoints.Item(index).X
                If Me.TextDrawerLinePoints.Item(index).Y > rect.Y2 Then rect.Y2 = Me.TextDrawerLinePoints.Item(index).Y
            Next
            If isLineWidth Then
                If Me.TextDrawerLineWidth <> 0 Then
                    ' Half the leader width is added on every side. Example: width 0.5 widens each
                    ' side by 0.25.
                    Dim halfWidth As Double = Me.TextDrawerLineWidth / 2
                    rect.X1 = rect.X1 - halfWidth
                    rect.Y1 = rect.Y1 - halfWidth
                    rect.X2 = rect.X2 + halfWidth
                    rect.Y2 = rect.Y2 + halfWidth
                End If
            End If
        End If
        ' Normalizes the region's corners after the edges were pushed out independently.
        rect.Optimize()
        Return rect
    End Function
#End Region

#Region "オブジェクト編集用ハンドル関連"
    ''' <summary>編集ハンドルコレクションを作成する</summary>
    Public Overrides Sub CreateEditHandles()
        ' The handle collection is created on first use. The leader base point gets an adjustment
        ' handle, which MoveHandleOffset and DrawEditHandleMoving treat as a base-point drag.
        If Me._editHandles Is Nothing Then Me._editHandles = New SdoShapeEditHandleCollection()
        Me.CreateEditHandlesOfRectType(Not Me.TextNonAutoSize)
        If Me.TextDrawerLineDraw Then
            If Me.TextDrawerLinePoints.Count > 0 Then
                Me._editHandles.Add(SdoShapeEditHandleTypes.調整点, Me.TextDrawerLinePoints.Item(0), Me.MoveLocked, Me.SizeLocked)
            End If
        End If
        ' Connection handles are added only for top-level shapes or children with ParentAsync set.
        If Me.ParentShapeKey = -1 OrElse Me.ParentAsync Then
            Me.AddConnectPointEditHandle(Me._editHandles)
        End If
        For Each shapeKey As Integer In Me.ChildShapeKeys
            ' Child keys no longer present in the owner collection are skipped.
            If Me._ownerCollection.Contains(shapeKey) Then
                Dim childShape As SdoShape = Me._ownerCollection.Item(shapeKey)
                childShape.CreateEditHandles()
            End If
        Next
    End Sub
#End Region
#Region "更新処理"
    ''' <summary>文字列が複数行かを取得する</summary>
    Public ReadOnly Property IsMultiLineText As Boolean
        Get
            ' Only a line feed counts. A text with CR LF endings counts as multi-line, but one
            ' with bare CR does not.
            Return If(Me.Text.IndexOf(vbLf) < 0, False, True)
        End Get
    End Property
    ''' <summary>サイズをシートの拡大に合わせる再更新処理を行う</summary>
    Protected Overrides Sub RefreshBefore()
        ' The print-scaling values are refreshed first, with the page's paper scale or 1 when
        ' there is no page, because the TextFontHeight getter used in the measurement below may
        ' return the print value.
        If Me.Page IsNot Nothing Then
            Me._textFontPrintHeight.Refresh(Me.Page.PaperScale)
            Me._textDrawerLinePrintWidth.Refresh(Me.Page.PaperScale)
        Else
            Me._textFontPrintHeight.Refresh(1)
            Me._textDrawerLinePrintWidth.Refresh(1)
        End If
        ' An auto-sized box is always re-measured. A fixed box is re-measured only while its width
        ' or height is zero, so a new fixed box gets a starting size from its text.
        If Me.Width = 0 OrElse Me.Height = 0 OrElse Me.TextNonAutoSize = False Then
            'ボックスサイズが設定されていない時、文字列の描画を行って大きさから、ボックスのサイズを決める
            '文字列の左下位置を求めるようにする
            Dim image As New Bitmap(1, 1) '画像データの設定
            ' A 1x1 bitmap only supplies a Graphics for measuring. The font unit is Millimeter;
            ' MeasureString returns pixels (Mono's ignores a Millimeter PageUnit), which the
            ' bitmap's DPI turns into millimetres, the unit of Width, Height and the margins.
            Dim measureGraphics As Graphics = Graphics.FromImage(image)
            ' Measurement is done in pixels. The conversion to millimetres below uses the bitmap's
            ' DPI.
            measureGraphics.PageUnit = GraphicsUnit.Pixel
            Dim measureFormat As New StringFormat
            measureFormat.FormatFlags = measureFormat.FormatFlags Or StringFormatFlags.NoWrap
            ' Vertical text is measured with the vertical flag so that width and height come out
            ' in the orientation that is drawn.
            If Me.TextOrientation = SdoTextOrientationTypes.Vertical Then measureFormat.FormatFlags = measureFormat.FormatFlags Or StringFormatFlags.DirectionVertical
            ' The height is raised to at least 1, so a zero or negative font height still measures
            ' a usable box.
            Dim textFont As New Font(Me.TextFontName, System.Math.Max(Me.TextFontHeight, 1.0F), Me.TextFontStyle, GraphicsUnit.Millimeter)
            ' An empty string is measured as a single space, so the box never collapses to zero
            ' width.
            Dim textSizeF As SizeF = measureGraphics.MeasureString(If(Me.Text.Length = 0, " ", Me.Text), textFont, New PointF(0, 0), measureFormat)
            ' Pixels become millimetres by multiplying by 25.4 and dividing by the DPI, then the
            ' margins are added. Example: 96 px at 96 dpi gives 25.4 mm plus the left and right
            ' margins.
            Me.Width = textSizeF.Width * 25.4 / measureGraphics.DpiX + Me.TextMarginLeft + Me.TextMarginRight
            Me.Height = textSizeF.Height * 25.4 / measureGraphics.DpiY + Me.TextMarginTop + Me.TextMarginBottom
            textFont.Dispose()
            measureGraphics.Dispose()
            image.Dispose()
        End If
        ' TextDraw is rebuilt from Text on every refresh, so macros are always substituted from
        ' the original template.
        Me.TextDraw = Me.Text
        '文字列中に$マクロ対応を行う
        If Me.IsTextMacro Then
            If Me.Page IsNot Nothing Then
                ' $(Width) and $(Height) are replaced by the rounded box size, formatted with the
                ' root's macro format. This happens only when the shape has a page, because the
                ' format comes from the page's root.
                Me.TextDraw = Me.TextDraw.Replace("$(Width)", SdoPoint.GetRoundPointValue(Me.Width).ToString(Me.Page.Root.IsTextMacroFormat))
                Me.TextDraw = Me.TextDraw.Replace("$(Height)", SdoPoint.GetRoundPointValue(Me.Height).ToString(Me.Page.Root.IsTextMacroFormat))
            End If
        End If
        Dim leftBottom As SdoPoint = Me.GetLeftBottomPoint '左下座標を求める
        '描画座標、格納場所の更新
        If Me._textStringFormat Is Nothing Then Me._textStringFormat = New StringFormat()
        Me._textStringFormat.FormatFlags = StringFormatFlags.NoWrap
        ' For a fixed box the anchor follows both alignments. World Y grows upward, so the inner
        ' top is the bottom plus the height minus the top margin. Example: bottom-left (0,0), box
        ' 40 by 10, all margins 2, centred both ways gives anchor (20, 5).
        If Me.TextNonAutoSize Then
            '文字列矩形の座標計算を行う
            If Me.TextOrientation = SdoTextOrientationTypes.Horizontal Then
                Select Case Me.TextHAligin
                    Case SdoTextHAlignTypes.右揃え
                        Me._textLeftTopPoint.X = leftBottom.X + Me.Width - Me.TextMarginRight
                        Me._textStringFormat.Alignment = StringAlignment.Far
                    Case SdoTextHAlignTypes.中央揃え
                        Dim boxWidth As Double = Me.Width - (Me.TextMarginLeft + Me.TextMarginRight)
                        Me._textLeftTopPoint.X = leftBottom.X + Me.TextMarginLeft + boxWidth / 2
                        Me._textStringFormat.Alignment = StringAlignment.Center
                    Case Else
                        Me._textLeftTopPoint.X = leftBottom.X + Me.TextMarginLeft
                        Me._textStringFormat.Alignment = StringAlignment.Near
                End Select
                Select Case Me.TextVAligin
                    Case SdoTextVAlignTypes.下詰め
                        Me._textLeftTopPoint.Y = leftBottom.Y + Me.TextMarginBottom
                        Me._textStringFormat.LineAlignment = StringAlignment.Far
                    Case SdoTextVAlignTypes.中央揃え
                        Dim boxHeight As Double = Me.Height - (Me.TextMarginTop + Me.TextMarginBottom)
                        Me._textLeftTopPoint.Y = leftBottom.Y + Me.Height - Me.TextMarginTop - boxHeight / 2
                        Me._textStringFormat.LineAlignment = StringAlignment.Center
                    Case Else
                        Me._textLeftTopPoint.Y = leftBottom.Y + Me.Height - Me.TextMarginTop
                        Me._textStringFormat.LineAlignment = StringAlignment.Near
                End Select
            Else
                ' With DirectionVertical, the StringFormat's Alignment runs along the column
                ' (vertical) and LineAlignment across the columns (horizontal). That is why the
                ' horizontal choice sets LineAlignment here and the vertical choice sets
                ' Alignment.
                Select Case Me.TextHAligin
                    Case SdoTextHAlignTypes.右揃え
                        Me._textLeftTopPoint.X = leftBottom.X + Me.Width - Me.TextMarginRight
                        Me._textStringFormat.LineAlignment = StringAlignment.Far
                    Case SdoTextHAlignTypes.中央揃え
                        Dim boxWidth As Double = Me.Width - (Me.TextMarginLeft + Me.TextMarginRight)
                        Me._textLeftTopPoint.X = leftBottom.X + Me.TextMarginLeft + boxWidth / 2
                        Me._textStringFormat.LineAlignment = StringAlignment.Center
                    Case Else
                        Me._textLeftTopPoint.X = leftBottom.X + Me.TextMarginLeft
                        Me._textStringFormat.LineAlignment = StringAlignment.Near
                End Select
                Select Case Me.TextVAligin
                    Case SdoTextVAlignTypes.下詰め
                        Me._textLeftTopPoint.Y = leftBottom.Y + Me.TextMarginBottom
                        Me._textStringFormat.Alignment = StringAlignment.Far
                    Case SdoTextVAlignTypes.中央揃え
                        Dim boxHeight As Double = Me.Height - (Me.TextMarginTop + Me.TextMarginBottom)
                        Me._textLeftTopPoint.Y = leftBottom.Y + Me.Height - Me.TextMarginTop - boxHeight / 2
                        Me._textStringFormat.Alignment = StringAlignment.Center
                    Case Else
                        Me._textLeftTopPoint.Y = leftBottom.Y + Me.Height - Me.TextMarginTop
                        Me._textStringFormat.Alignment = StringAlignment.Near
                End Select
                Me._textStringFormat.FormatFlags = Me._textStringFormat.FormatFlags Or StringFormatFlags.DirectionVertical
            End If
        Else
            ' An auto-sized box already fits the text, so only the alignment along the text
            ' direction matters. The anchor starts at the inner top-left, and one axis is then
            ' adjusted.
            Me._textLeftTopPoint.X = leftBottom.X + Me.TextMarginLeft
            Me._textLeftTopPoint.Y = leftBottom.Y + Me.Height - Me.TextMarginTop
            Me._textStringFormat.LineAlignment = StringAlignment.Near
            If Me.TextOrientation = SdoTextOrientationTypes.Horizontal Then
                Select Case Me.TextHAligin
                    Case SdoTextHAlignTypes.右揃え
                        Me._textLeftTopPoint.X = leftBottom.X + Me.Width - Me.TextMarginRight
                        Me._textStringFormat.Alignment = StringAlignment.Far
                    Case SdoTextHAlignTypes.中央揃え
                        Dim boxWidth As Double = Me.Width - (Me.TextMarginLeft + Me.TextMarginRight)
                        Me._textLeftTopPoint.X = leftBottom.X + Me.TextMarginLeft + boxWidth / 2
                        Me._textStringFormat.Alignment = StringAlignment.Center
                    Case Else
                        Me._textLeftTopPoint.X = leftBottom.X + Me.TextMarginLeft
                        Me._textStringFormat.Alignment = StringAlignment.Near
                End Select
            Else
                Select Case Me.TextVAligin
                    Case SdoTextVAlignTypes.下詰め
                        Me._textLeftTopPoint.Y = leftBottom.Y + Me.TextMarginBottom
                        Me._textStringFormat.Alignment = StringAlignment.Far
                    Case SdoTextVAlignTypes.中央揃え
                        Dim boxHeight As Double = Me.Height - (Me.TextMarginTop + Me.TextMarginBottom)
                        Me._textLeftTopPoint.Y = leftBottom.Y + Me.Height - Me.TextMarginTop - boxHeight / 2
                        Me._textStringFormat.Alignment = StringAlignment.Center
                    Case Else
                        Me._textLeftTopPoint.Y = leftBottom.Y + Me.Height - Me.TextMarginTop
                        Me._textStringFormat.Alignment = StringAlignment.Near
                End Select
                Me._textStringFormat.FormatFlags = Me._textStringFormat.FormatFlags Or StringFormatFlags.DirectionVertical
            End If
        End If
        '作業座標の更新を行う
        Dim leftBottomWork As SdoPoint = Me.GetLeftBottomPoint '左下座標を求める
        ' The four corners are written in the fixed order left-bottom, right-bottom, right-top,
        ' left-top. The clip polygon, the outline, hit testing and GetTextDrawerLinePoints all
        ' depend on that order.
        Me.WorkDatas.Clear()
        Me.WorkDatas.Add(leftBottomWork.X, leftBottomWork.Y)
        Me.WorkDatas.Add(leftBottomWork.X + Me.Width, leftBottomWork.Y)
        Me.WorkDatas.Add(leftBottomWork.X + Me.Width, leftBottomWork.Y + Me.Height)
        Me.WorkDatas.Add(leftBottomWork.X, leftBottomWork.Y + Me.Height)

    End Sub
    ''' <summary>サイズをシートの拡大に合わせる再更新処理を実行後に行う</summary>
    Protected Overrides Sub RefreshAfter()
        ' The leader is rebuilt from the fresh corners only when it is drawn. The lock is cleared
        ' on every refresh, so MoveOffset honours it only until the next refresh. The base class
        ' then completes the refresh.
        If Me.TextDrawerLineDraw Then
            Me.GetTextDrawerLinePoints(Me.WorkDatas, Me.TextDrawerLineType, Me.TextDrawerLinePoints)
        End If
        Me.TextDrawerLineBasePointMoveLock = False
        MyBase.RefreshAfter()
    End Sub
#End Region
#End Region

#Region "プロパティー"
    ''' <summary>文字列の表示色</summary>
    Public TextColor As Color = Color.Black
    ''' <summary>文字列の表示フォント</summary>
    Public TextFontName As String = ""
    ''' <summary>文字列のフォントサイズ(MM)</summary>
    Protected _textFontHeight As Single = 0
    ''' <summary>
    ''' When this holds a value it replaces _textFontHeight in the TextFontHeight getter.
    ''' RefreshBefore refreshes it with the page's paper scale.
    ''' </summary>
    Protected _textFontPrintHeight As New SdoPrintValueScaling()
    ''' <summary>文字列のフォントスタイル</summary>
    Public TextFontStyle As FontStyle = FontStyle.Regular
    ''' <summary>文字列の水平方向表示位置</summary>
    Public TextHAligin As SdoTextHAlignTypes = SdoTextHAlignTypes.左揃え
    ''' <summary>文字列の垂直方向表示位置</summary>
    Public TextVAligin As SdoTextVAlignTypes = SdoTextVAlignTypes.上詰め
    ''' <summary>文字列の向き</summary>
    Public TextOrientation As SdoTextOrientationTypes = SdoTextOrientationTypes.Horizontal
    ''' <summary>文字列の左マージン(MM)</summary>
    Public TextMarginLeft As Double = 0
    ''' <summary>文字列の上マージン(MM)</summary>
    Public TextMarginTop As Double = 0
    ''' <summary>文字列の右マージン(MM)</summary>
    Public TextMarginRight As Double = 0
    ''' <summary>文字列の下マージン(MM)</summary>
    Public TextMarginBottom As Double = 0
    ''' <summary>文字列の大きさに合わせるかを指定する値</summary>
    Public TextNonAutoSize As Boolean = False
    ''' <summary>文字列領域に文字を収める（英数字記号のみ有効）</summary>
    Public TextShrinkToFit As Boolean = False
    ''' <summary>文字列枠の表示の有無</summary>
    Public TextDrawerLineDraw As Boolean = False
    ''' <summary>文字列枠の表示線色</summary>
    Public TextDrawerLineColor As Color = Color.Black
    ''' <summary>文字列枠の表示線種類</summary>
    Public TextDrawerLineStyle As DashStyle = DashStyle.Solid
    ''' <summary>文字列枠の表示線幅(mm)</summary>
    Protected _textDrawerLineWidth As Single = 0.0F
    ''' <summary>
    ''' Overrides _textDrawerLineWidth in the TextDrawerLineWidth getter when it holds a value. The
    ''' constructor seeds it with one scale and value pair, (1, 0.1).
    ''' </summary>
    Protected _textDrawerLinePrintWidth As New SdoPrintValueScaling()
    ''' <summary>表示タイプ</summary>
    Public TextDrawerLineType As SdoTextDrawerLineTypes = SdoTextDrawerLineTypes.UnderLine
    ''' <summary>両端の処理タイプ</summary>
    Public TextDrawerLineTipType As SdoTextDrawerLineTipTypes = SdoTextDrawerLineTipTypes.None
    ''' <summary>座標群</summary>
    Public TextDrawerLinePoints As SdoPointCollection = New SdoPointCollection(0)
    ''' <summary>基点移動ロック</summary>
    Public TextDrawerLineBasePointMoveLock As Boolean = False
    ''' <summary>幅（MM）</summary>
    Public TextDrawerLineSize As Single = 150
    ''' <summary>角度（度）</summary>
    Public TextDrawerLineAngle As Double = 60
    ''' <summary>文字列にマクロを利用している事を表す</summary>
    Public IsTextMacro As Boolean = False

#End Region


End Class
