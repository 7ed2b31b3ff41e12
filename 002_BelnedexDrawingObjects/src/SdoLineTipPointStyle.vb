' Defines line-tip decorations. Each style is a keyed item holding template shapes, and the
' collection's constructor builds the stock arrow, circle, square and rhombus styles.
' SdoLineTipPointStyleInfo is what refers to a style by key with its own scale. Drawing goes from
' Info.Draw to a deep clone of each template; SetDrawShape then pins the clone at the tip, applies
' the scale and a minimum size relative to the line width, and turns it toward the line angle. The
' Info resolves its key through SdoRoot.LineTipPointStyles on every access.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Xml
Imports Belnedex.BaseCollections
<Serializable()> _
Public Class SdoLineTipPointStyle
    Inherits DataCountKeyObjectItemBase(Of SdoLineTipPointStyleCollection, SdoLineTipPointStyle)

    ''' <summary>
    ''' "なし"を表します。
    ''' </summary>
    Public Const NoneKey As Integer = 0
    ''' <summary>
    ''' 複数の選択を示します。
    ''' </summary>
    Public Const PluralKey As Integer = -1

    ''' <summary>
    ''' 線幅・最小選択比
    ''' </summary>
    Public LineWidthMinScale As Double = 2

    ''' <summary>
    ''' Cap setting carried with the style and copied by Import; among the stock styles, only the
    ''' arrow sets AdjustableArrowCapUse.
    ''' </summary>
    Public LineCap As LineCap = LineCap.Round

    Public AdjustableArrowCapUse As Boolean = False

    ''' <summary>
    ''' Template shapes in style-local coordinates; Draw clones them so these stay unchanged.
    ''' </summary>
    Protected _shapeList As SdoShapeList

    Public Sub New(ByVal ownerCollection As SdoLineTipPointStyleCollection, ByVal key As Integer)
        MyBase.New(ownerCollection, key)

        Me._shapeList = New SdoShapeList

    End Sub

    Public ReadOnly Property ShapeList() As SdoShapeList
        Get
            Return _shapeList
        End Get
    End Property
#Region "インスタンスのコピー"

    Public Overrides Sub Import(ByVal item As SdoLineTipPointStyle)
        MyBase.Import(item)

        ' Cleared before AddRange so the result mirrors the source list instead of appending to
        ' the shapes already held.
        Me._shapeList.Clear()
        Me._shapeList.AddRange(item._shapeList)
        LineWidthMinScale = item.LineWidthMinScale
        LineCap = item.LineCap
        AdjustableArrowCapUse = item.AdjustableArrowCapUse
    End Sub

#End Region

End Class

Public Class SdoLineTipPointStyleCollection
    Inherits DataCountKeyCollectionBase(Of SdoLineTipPointStyleCollection, SdoLineTipPointStyle)


    Public Sub New()
        ' 矢印
        Dim lineTipPointStyleArrow As SdoLineTipPointStyle = Me.Add("矢印")
        ' Triangle with its point at the origin and its base 300 units back along negative x, so
        ' the point sits on the custom pin and the body trails behind it at angle 0.
        Dim shapeArrow As SdoPolylineShape = New SdoPolylineShape(Nothing, -1, -1)
        shapeArrow.PinTypeDirect = SdoShapePinTypes.Custom
        shapeArrow.PinDirect = New SdoPoint(0, 0)
        shapeArrow.Vertexes.Add(0, 0)
        shapeArrow.Vertexes.Add(-300, 150)
        shapeArrow.Vertexes.Add(-300, -150)
        shapeArrow.FillDraw = True
        shapeArrow.FillColor = Color.Black
        shapeArrow.Closed = True
        shapeArrow.Refresh()
        lineTipPointStyleArrow.ShapeList.Add(shapeArrow)
        lineTipPointStyleArrow.AdjustableArrowCapUse = True
        ' 円
        Dim lineTipPointStyleCircle As SdoLineTipPointStyle = Me.Add("円")
        ' Circle of radius 150, giving the same 300-unit extent as the other stock styles; centre
        ' and pin are both at the origin.
        Dim shapeCircle As New SdoCircleShape(Nothing, -1, -1)
        shapeCircle.PinType = SdoShapePinTypes.CenterMiddle
        shapeCircle.Pin = New SdoPoint(0, 0)
        shapeCircle.Center = shapeCircle.Pin
        shapeCircle.Radius = 150
        shapeCircle.FillDraw = True
        shapeCircle.FillColor = Color.Black
        shapeCircle.Closed = True
        shapeCircle.Refresh()
        lineTipPointStyleCircle.ShapeList.Add(shapeCircle)
        ' 四角
        Dim lineTipPointStyleSquare As SdoLineTipPointStyle = Me.Add("四角")
        ' 300 by 300 square centred on the origin.
        Dim shapeSquare As New SdoRectangleShape(Nothing, -1, -1)
        shapeSquare.PinType = SdoShapePinTypes.CenterMiddle
        shapeSquare.Pin = New SdoPoint(0, 0)
        shapeSquare.Width = 300
        shapeSquare.Height = 300
        shapeSquare.FillDraw = True
        shapeSquare.FillColor = Color.Black
        shapeSquare.Closed = True
        shapeSquare.Refresh()
        lineTipPointStyleSquare.ShapeList.Add(shapeSquare)
        ' 菱形
        Dim lineTipPointStyleRhombus As SdoLineTipPointStyle = Me.Add("菱形")
        ' Diamond with vertices 150 units out on each axis, centred on the origin.
        Dim shapeRhombus As SdoPolylineShape = New SdoPolylineShape(Nothing, -1, -1)
        shapeRhombus.PinType = SdoShapePinTypes.CenterMiddle
        shapeRhombus.Pin = New SdoPoint(0, 0)
        shapeRhombus.Vertexes.Add(150, 0)
        shapeRhombus.Vertexes.Add(0, 150)
        shapeRhombus.Vertexes.Add(-150, 0)
        shapeRhombus.Vertexes.Add(0, -150)
        shapeRhombus.FillDraw = True
        shapeRhombus.FillColor = Color.Black
        shapeRhombus.Closed = True
        shapeRhombus.Refresh()
        lineTipPointStyleRhombus.ShapeList.Add(shapeRhombus)
    End Sub

    Protected Overrides Function CreateItem(ByVal key As Integer) As Object
        Return New SdoLineTipPointStyle(Me, key)
    End Function

End Class

<Serializable()> _
Public Class SdoLineTipPointStyleInfo
    ''' <summary>
    ''' Key of the referenced style; when no style has that key, Text treats 0 as none and -1 as
    ''' multiple.
    ''' </summary>
    Public Key As Integer = 0
    ''' <summary>
    ''' Extra scale factors; 1 means unchanged and lets SetDrawShape skip ChangeScale.
    ''' </summary>
    Public ScaleWidth As Double = 1
    Public ScaleHeight As Double = 1

    Public Sub New()
    End Sub

    Public Sub New(ByVal key As Integer)
        Me.Key = key
    End Sub

    Public Sub New(ByVal key As Integer, ByVal scaleWidth As Double, ByVal scaleHeight As Double)
        Me.Key = key
        Me.ScaleWidth = scaleWidth
        Me.ScaleHeight = scaleHeight
    End Sub

    Public ReadOnly Property Text() As String
        Get
            ''''''''''''''''''''''''''''''''''''''''''''''
            Dim retString As String = ""

            ''''''''''''''''''''''''''''''''''''''''''''''
            Dim tp As SdoLineTipPointStyle = LineTipPointStyle
            If tp IsNot Nothing Then
                retString = tp.Text
            Else
                ' Fallback labels when the key resolves to no style: -1 for multiple settings, 0
                ' for none, and anything else for undetermined.
                Select Case Key
                    Case -1
                        retString = "(複数の設定)"
                    Case 0
                        retString = "(なし)"
                    Case Else
                        retString = "(不定)"
                End Select
            End If
            ''''''''''''''''''''''''''''''''''''''''''''''
            Return retString
        End Get
    End Property

    Public Function Compare(ByVal item As SdoLineTipPointStyleInfo) As Boolean
        ''''''''''''''''''''''''''''''''''''''''''''''
        Dim retBool As Boolean = False

        ''''''''''''''''''''''''''''''''''''''''''''''
        If item IsNot Nothing Then
            ' Exact floating-point equality on the scales; Nothing compares unequal.
            If Key = item.Key AndAlso ScaleWidth = item.ScaleWidth AndAlso ScaleHeight = item.ScaleHeight Then
                retBool = True
            End If
        End If
        ''''''''''''''''''''''''''''''''''''''''''''''
        Return retBool
    End Function

    Public ReadOnly Property LineTipPointStyle() As SdoLineTipPointStyle
        Get
            ' Looked up on each access, so a style removed from the shared collection makes this
            ' Nothing.
            Return If(SdoRoot.LineTipPointStyles.Contains(Key), SdoRoot.LineTipPointStyles(Key), Nothing)
        End Get
    End Property

    ''' <summary>
    ''' 線先端の形状を描画します。
    ''' </summary>
    ''' <param name="d">描画引数</param>
    ''' <param name="drawPen">描画色のペン</param>
    ''' <param name="lineWidth">線幅</param>
    ''' <param name="tipPoint">先端座標</param>
    ''' <param name="anglePoint">角度座標</param>
    Public Sub Draw(ByVal d As SdoShapeDrawArgs, ByVal drawPen As Pen, ByVal lineWidth As Single, ByVal tipPoint As SdoPoint, ByVal anglePoint As SdoPoint)
        Dim lineTipPointStyle As SdoLineTipPointStyle = Me.LineTipPointStyle
        If Not (lineTipPointStyle Is Nothing) Then
            For Each shape As SdoShape In lineTipPointStyle.ShapeList
                ' Cloned so that changing color, pin, scale and angle does not alter the shared
                ' template.
                Dim drawTip As SdoShape = shape.DeepClone
                drawTip.LineColor = drawPen.Color
                ' Fill is recolored only for filled templates, so outline-only shapes stay
                ' unfilled.
                If (drawTip.FillDraw = True) Then
                    drawTip.FillColor = drawPen.Color
                End If
                SetDrawShape(drawTip, lineWidth, tipPoint, anglePoint)
                drawTip.Draw(d)
            Next
        End If
    End Sub

    Public Sub SetDrawShape(ByRef shape As SdoShape, ByVal lineWidth As Single, ByVal tipPoint As SdoPoint, ByVal anglePoint As SdoPoint)
        shape.Pin = tipPoint
        ' ChangeScale is passed ScaleHeight before ScaleWidth.
        If (ScaleWidth <> 1 OrElse ScaleHeight <> 1) Then
            shape.ChangeScale(tipPoint, ScaleHeight, ScaleWidth)
        End If
        ' Enforces a minimum size: the tip's smaller side must be at least lineWidth times
        ' LineWidthMinScale. For example, a 300-unit tip on a 200-wide line gives 1.5, below the
        ' default 2, so it is scaled by 200*2/300, the factor that brings 300 up to 400. A
        ' lineWidth of 0 makes the ratio infinite and skips this step.
        Dim baseScale As Double = Math.Min(shape.RectRegion.Width, shape.RectRegion.Height)
        Dim scale As Double = baseScale / lineWidth
        If (scale < LineTipPointStyle.LineWidthMinScale) Then
            scale = lineWidth * LineTipPointStyle.LineWidthMinScale / baseScale
            shape.ChangeScale(tipPoint, scale, scale)
        End If
        ' Adds the line direction to the template's own angle; the value from GetLineAngle is
        ' converted with SdoMath.Degrees, so it is taken as radians.
        shape.Angle += SdoMath.Degrees(SdoTools.GetLineAngle(anglePoint, tipPoint))
        shape.Refresh()
    End Sub

#Region "インスタンスのコピー"

    Public Sub Import(ByRef source As SdoLineTipPointStyleInfo)
        Me.Key = source.Key
        Me.ScaleWidth = source.ScaleWidth
        Me.ScaleHeight = source.ScaleHeight

    End Sub

#End Region

#Region "従来比較互換用"

    Public Function ToBytes() As Byte()
        Dim bytes As List(Of Byte) = New List(Of Byte)

        ' Layout is the integer key, then two doubles; FromBytes reads them in the same order.
        bytes.AddRange(Utilities.SerializeTools.ToBytes(Key))
        bytes.AddRange(Utilities.SerializeTools.ToBytes(ScaleWidth))
        bytes.AddRange(Utilities.SerializeTools.ToBytes(ScaleHeight))
        Return bytes.ToArray
    End Function

    Public Sub FromBytes(ByVal bytes As Byte(), ByRef startIndex As Integer)
        ' startIndex is ByRef and threaded through the three reads in the same order that ToBytes
        ' writes.
        Key = Utilities.SerializeTools.ToInteger(bytes, startIndex)
        ScaleWidth = Utilities.SerializeTools.ToDouble(bytes, startIndex)
        ScaleHeight = Utilities.SerializeTools.ToDouble(bytes, startIndex)
    End Sub

    Public Sub LoadXml(ByVal parent As XmlElement)
        Key = Utilities.XmlTools.GetAttributeValueInteger(parent, "Key")
        ScaleWidth = Utilities.XmlTools.GetAttributeValueDouble(parent, "ScaleWidth")
        ScaleHeight = Utilities.XmlTools.GetAttributeValueDouble(parent, "ScaleHeight")
    End Sub

#End Region

#Region "XML出力"

    Public Sub WriteXml(ByVal writer As XmlWriter, ByVal args As SdoWriteXmlIOArgs)
        ' Uses the same attribute names that LoadXml reads back.
        Utilities.XmlTools.WriteAttribute(writer, "Key", Key)
        Utilities.XmlTools.WriteAttribute(writer, "ScaleWidth", ScaleWidth, True)
        Utilities.XmlTools.WriteAttribute(writer, "ScaleHeight", ScaleHeight, True)
    End Sub

#End Region

End Class
