' Holds the hatch settings of a filled shape and draws them as parallel lines clipped to the
' shape's fill region. The settings are a pattern, a colour, a dash style, and a line width and
' spacing that can follow print scaling. Draw reads LineWidth and LineInterval, whose values come
' from the two SdoPrintValueScaling members that Refresh passes a scale to. The plain _lineWidth
' is used only while the width scaling reports no value. The same six values are copied by Import
' and round-tripped in a fixed order through ToBytes/FromBytes and WriteXml/LoadXml, so a new
' setting has to be added to all of them.
Imports System.Collections.Generic
Imports System.Drawing
Imports Belnedex.DrawingObjects.Utilities

<Serializable()> _
Public Class SdoHatching
    Implements IDisposable

#Region "列挙子"

    ''' <summary>
    ''' These numeric values are what ToBytes and WriteXml store for the pattern, so renumbering
    ''' them changes how saved data reads back. None makes CanHatching return False, and Draw builds
    ''' no path for it.
    ''' </summary>
    Public Enum Patterns

        None = 0

        ForwardDiagonal = 1

        BackwardDiagonal = 2

        Horizontal = 3

        Vertical = 4

        Diamond = 5

        Cross = 6

    End Enum

#End Region

#Region "定数定義"

    ''' <summary>
    ''' Strings given to the DisplayName attributes on the properties below.
    ''' </summary>
    Public class DisplayNames
        Public Const Pattern As String = "Pattern"

        Public Const LineColor As String = "LineColor"

        Public Const LineWidth As String = "LineWidth"

        Public Const LinePrintWidth As String = "LinePrintWidth"

        Public Const LineStyle As String = "LineStyle"

        Public Const LinePrintInterval As String = "LinePrintInterval"

    End Class

#End Region

#Region "フィールド定義"

    Private _pattern As Patterns = Patterns.None

    Private _lineColor As Color = Color.Black

    ''' <summary>
    ''' Unscaled width. The LineWidth getter returns it only when _linePrintWidth has no valid
    ''' value, while Import, ToBytes and WriteXml always use this raw field.
    ''' </summary>
    Private _lineWidth As Single = 0

    ''' <summary>
    ''' When its IsValue is True, its Value replaces _lineWidth in the LineWidth getter. Dispose
    ''' sets it to Nothing, after which members that read it cannot be used.
    ''' </summary>
    Private _linePrintWidth As New SdoPrintValueScaling()

    Private _lineStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid

    ''' <summary>
    ''' Spacing between hatch lines. LineInterval returns its Value, and LinePrintInterval edits the
    ''' print value of its first pair directly.
    ''' </summary>
    Private _linePrintInterval As New SdoPrintValueScaling()

    Private _isDisposed As Boolean = False

#End Region

#Region "コンストラクタ"

    ''' <summary>
    ''' Each scaling starts with one default pair, which LinePrintInterval relies on because it
    ''' reads and writes Items(0).
    ''' </summary>
    Public Sub New()
        _linePrintWidth.Items.Add(New SdoScalePrintValuePair(1, 0.1))

        _linePrintInterval.Items.Add(New SdoScalePrintValuePair(1, 2))
    End Sub

    ''' <summary>
    ''' Chains to New() first so the default pairs exist before the hatch style is mapped.
    ''' </summary>
    Public Sub New(ByVal hatchStyle As Drawing2D.HatchStyle)
         Me.New()

        Me.SetPattern(hatchStyle)
    End Sub

    ''' <summary>
    ''' Does not chain to New(), so the default pairs are not added here and the scalings' contents
    ''' come from Import.
    ''' </summary>
    Public Sub New(ByVal source As SdoHatching)
        Me.Import(source)
    End Sub

    Public Sub New(ByVal parent As System.Xml.XmlElement, ByVal args As SdoReadXmlIOArgs)
        ' If the LinePrintWidth or LinePrintInterval child element is absent, that scaling is
        ' given the default pair.
        Me.LoadXml(parent, args)
        If _linePrintWidth.Items.Count = 0 Then _linePrintWidth.Items.Add(New SdoScalePrintValuePair(1, 0.1))
        If _linePrintInterval.Items.Count = 0 Then _linePrintInterval.Items.Add(New SdoScalePrintValuePair(1, 2))
    End Sub

    ''' <summary>
    ''' Reads the fields in the order ToBytes writes them, passing the caller's startIndex by
    ''' reference through to the readers.
    ''' </summary>
    Public Sub New(ByVal bytes As Byte(), ByRef startIndex As Integer)
        Me.FromBytes(bytes, startIndex)
    End Sub

#End Region

#Region "Private/Protected関数定義"

    ''' <summary>
    ''' Releases the two scaling objects. _isDisposed turns every later call into a no-op.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If _isDisposed = False Then
            If disposing Then
            End If

            _linePrintWidth = Nothing
            _linePrintInterval = Nothing

            _isDisposed = True
        End If
    End Sub

#End Region

#Region "Public関数定義"

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Maps a GDI+ HatchStyle onto the smaller Patterns set, pairing each style with its light
    ''' variant (SmallGrid goes with Cross). Any other style, for example DiagonalCross, gives None,
    ''' so CanHatching then returns False.
    ''' </summary>
    Public Sub SetPattern(ByVal hatchStyle As Drawing2D.HatchStyle)
        Select Case hatchStyle
            Case Drawing2D.HatchStyle.Horizontal, Drawing2D.HatchStyle.LightHorizontal
                _pattern = Patterns.Horizontal

            Case Drawing2D.HatchStyle.Vertical, Drawing2D.HatchStyle.LightVertical
                _pattern = Patterns.Vertical

            Case Drawing2D.HatchStyle.ForwardDiagonal, Drawing2D.HatchStyle.LightDownwardDiagonal
                _pattern = Patterns.ForwardDiagonal

            Case Drawing2D.HatchStyle.BackwardDiagonal, Drawing2D.HatchStyle.LightUpwardDiagonal
                _pattern = Patterns.BackwardDiagonal

            Case Drawing2D.HatchStyle.Cross, Drawing2D.HatchStyle.SmallGrid
                _pattern = Patterns.Cross

            Case Drawing2D.HatchStyle.OutlinedDiamond
                _pattern = Patterns.Diamond

            Case Else
                _pattern = Patterns.None

        End Select
    End Sub

    Public Function CanHatching() As Boolean
        'パターン
        Return _pattern <> Patterns.None
    End Function

    <System.ComponentModel.DisplayName(DisplayNames.Pattern)> _
    Public Property Pattern() As Patterns
        Get
            Return _pattern
        End Get
        Set(ByVal value As Patterns)
            _pattern = value
        End Set
    End Property

    <System.ComponentModel.DisplayName(DisplayNames.LineColor)> _
    Public Property LineColor() As Color
        Get
            Return _lineColor
        End Get
        Set(ByVal value As Color)
            _lineColor = value
        End Set
    End Property

    <System.ComponentModel.DisplayName(DisplayNames.LineWidth)> _
    Public Property LineWidth() As Single
        Get
            Dim val As Single = _lineWidth

            ' Example: with _lineWidth 0.5 and a valid width scaling whose Value is 0.2, the
            ' getter returns 0.2. The setter changes only _lineWidth.
            If _linePrintWidth.IsValue() Then
                'PrintWidthが有効なら倍率計算後の値を返す
                val = _linePrintWidth.Value
            End If

            Return val
        End Get
        Set(ByVal value As Single)
            _lineWidth = value
        End Set
    End Property

    <System.ComponentModel.DisplayName(DisplayNames.LinePrintWidth)> _
    Public ReadOnly Property LinePrintWidth() As SdoPrintValueScaling
        Get
            Return _linePrintWidth
        End Get
    End Property

    <System.ComponentModel.DisplayName(DisplayNames.LineStyle)> _
    Public Property LineStyle() As Drawing2D.DashStyle
        Get
            Return _lineStyle
        End Get
        Set(ByVal value As Drawing2D.DashStyle)
            _lineStyle = value
        End Set
    End Property

    <System.ComponentModel.DisplayName(DisplayNames.LinePrintInterval)> _
    Public Property LinePrintInterval() As Double
        Get
            ' Only the first pair is read or written. Items must hold at least one pair, which
            ' New() and the XML constructor ensure.
            Return _linePrintInterval.Items(0).PrintValue
        End Get
        Set(ByVal value As Double)
            _linePrintInterval.Items(0).PrintValue = value
        End Set
    End Property

    Public ReadOnly Property LineInterval() As Single
        Get
            ' This scaled spacing is what Draw uses. Draw draws nothing when it is zero or
            ' negative.
            Return _linePrintInterval.Value()
        End Get
    End Property

    ''' <summary>
    ''' Draws each line direction as the outlines of every other interval-wide band, so the
    ''' rectangle edges land at each multiple of the interval. Every direction is drawn with one
    ''' pen, and the drawing is clipped to fillRegion.
    ''' </summary>
    Public Sub Draw(ByVal parentShape As SdoShape, ByVal fillRegion As Region, ByVal d As SdoShapeDrawArgs)
        Dim dv As SdoDevice = d.Device
        Dim rgn As SdoRectRegion = parentShape.RectRegion
        Dim patternInterval As Double = Me.LineInterval
        ' Returning here comes before the clip is set and the pen is created, so nothing needs
        ' undoing.
        If patternInterval <= 0 Then Return
        Dim hatchLineWidth As Single = Me.LineWidth

        Dim drawPen As SdoDrawPen = parentShape.CreateDrawPen(d, _lineColor, _lineStyle, hatchLineWidth)
        Dim g As Graphics = dv.Graph

        ' Replace discards any clip already on the Graphics. ResetClip at the end clears clipping
        ' entirely rather than restoring a previous clip.
        g.SetClip(fillRegion, Drawing2D.CombineMode.Replace)

        ' Diamond runs both diagonal blocks and Cross runs both straight blocks. Each block builds
        ' and disposes its own path.
        Select Case _pattern
            Case Patterns.ForwardDiagonal, Patterns.BackwardDiagonal, Patterns.Diamond

                If _pattern = Patterns.ForwardDiagonal OrElse _pattern = Patterns.Diamond Then
                    Dim patternPath As New Drawing2D.GraphicsPath(Drawing2D.FillMode.Winding)
                    ' The region's diagonal plus the pen width gives a band length long enough to
                    ' span the region once the path is rotated.
                    Dim regionDistance As Double = SdoTools.GetPointDistance(rgn.X1, rgn.Y1, rgn.X2, rgn.Y2) + hatchLineWidth
                    Dim gy1 As Double
                    Dim gy2 As Double

                    ' Rotating the region centre about point 1 gives the middle of the band, which
                    ' runs regionDistance/2 to either side of it.
                    Dim center As SdoPoint = rgn.ToPoint1()
                    Dim pt As SdoPoint = rgn.Center
                    pt.Rotation(center, SdoMath.Radians(-45))
                    gy1 = pt.Y - (regionDistance / 2)
                    gy2 = pt.Y + (regionDistance / 2)

                    ' Example: interval 2 and regionDistance 10 give bands 2–4, 6–8 and 10–12 from
                    ' center.X (i = 1, 3, 5). At i = 7 the offset is 14, so the loop stops,
                    ' leaving edges at 2, 4, 6, 8, 10 and 12. The j flag only swaps which corner
                    ' is passed first.
                    Dim i As Integer = 1
                    Dim j As Integer = 0
                    ' LineInterval is positive here. At zero or below, Draw returns before
                    ' reaching this loop.
                    Do
                        Dim offset1 As Double = patternInterval * i
                        If offset1 > regionDistance Then Exit Do

                        Dim offset2 As Double = patternInterval * (i + 1)
                        Dim pt1 As New SdoPoint(center.X + offset1, If(j = 0, gy1, gy2))
                        Dim pt2 As New SdoPoint(center.X + offset2, If(j = 0, gy2, gy1))
                        patternPath.AddRectangle(dv.GetDeviceRectangle(pt1, pt2))

                        i += 2
                        j = If(j = 0, 1, 0)
                    Loop

                    ' Rotates the whole path by −45 degrees about point 1 in device coordinates,
                    ' turning the vertical band edges into diagonals.
                    Dim mx as new Drawing2D.Matrix()
                    mx.RotateAt(-45, dv.GetDevicePoint(center))
                    patternPath.Transform(mx)
                    mx.Dispose()

                    g.DrawPath(drawPen.Pen, patternPath)

                    patternPath.Dispose()
                End If

                ' Mirrors the block above, with the pivot at corner (X1, Y2) and a rotation of +45
                ' degrees.
                If _pattern = Patterns.BackwardDiagonal OrElse _pattern = Patterns.Diamond Then
                    Dim patternLinePath As New Drawing2D.GraphicsPath(Drawing2D.FillMode.Winding)
                    Dim regionDistance As Double = SdoTools.GetPointDistance(rgn.X1, rgn.Y1, rgn.X2, rgn.Y2) + hatchLineWidth
                    Dim gy1 As Double
                    Dim gy2 As Double

                    Dim center As SdoPoint = New SdoPoint(rgn.X1, rgn.Y2)
                    Dim pt As SdoPoint = rgn.Center
                    pt.Rotation(center, SdoMath.Radians(45))
                    gy1 = pt.Y - (regionDistance / 2)
                    gy2 = pt.Y + (regionDistance / 2)

                    Dim i As Integer = 1
                    Dim j As Integer = 0
                    Do
                        Dim offset1 As Double = patternInterval * i
                        If offset1 > regionDistance Then Exit Do

                        Dim offset2 As Double = patternInterval * (i + 1)
                        Dim pt1 As New SdoPoint(center.X + offset1, If(j = 0, gy1, gy2))
                        Dim pt2 As New SdoPoint(center.X + offset2, If(j = 0, gy2, gy1))
                        patternLinePath.AddRectangle(dv.GetDeviceRectangle(pt1, pt2))

                        i += 2
                        j = If(j = 0, 1, 0)
                    Loop

                    Dim mx as new Drawing2D.Matrix()
                    mx.RotateAt(45, dv.GetDevicePoint(center))
                    patternLinePath.Transform(mx)
                    mx.Dispose()

                    g.DrawPath(drawPen.Pen, patternLinePath)

                    patternLinePath.Dispose()
                End If

            Case Patterns.Horizontal, Patterns.Vertical, Patterns.Cross
                If _pattern = Patterns.Horizontal OrElse _pattern = Patterns.Cross Then
                    Dim patternPath As New Drawing2D.GraphicsPath(Drawing2D.FillMode.Winding)
                    ' Bands step from Y1 by the interval until an offset exceeds the height. They
                    ' extend one pen width past each side so the line ends fall outside the clip.
                    ' Example: height 5 and interval 2 give only the band 2–4, since at i = 3 the
                    ' offset is 6.
                    Dim gLength As Double = rgn.Height
                    Dim lt As SdoPoint = rgn.ToPoint1()
                    Dim gx1 As Double = rgn.X1 - hatchLineWidth
                    Dim gx2 As Double = rgn.X2 + hatchLineWidth

                    Dim i As Integer = 1
                    Dim j As Integer = 0
                    Do
                        Dim offset1 As Double = patternInterval * i
                        If offset1 > gLength Then Exit Do

                        Dim offset2 As Double = patternInterval * (i + 1)
                        Dim pt1 As New SdoPoint(If(j = 0, gx1, gx2), lt.Y + offset1)
                        Dim pt2 As New SdoPoint(If(j = 0, gx2, gx1), lt.Y + offset2)
                        patternPath.AddRectangle(dv.GetDeviceRectangle(pt1, pt2))

                        i += 2
                        j = If(j = 0, 1, 0)
                    Loop

                    g.DrawPath(drawPen.Pen, patternPath)

                    patternPath.Dispose()
                End If

                If _pattern = Patterns.Vertical OrElse _pattern = Patterns.Cross Then
                    Dim patternPath As New Drawing2D.GraphicsPath(Drawing2D.FillMode.Winding)
                    ' Does the same in the other axis: bands step from X1 until an offset exceeds
                    ' the width, and extend one pen width beyond Y1 and Y2.
                    Dim gLength As Double = rgn.Width
                    Dim lt As SdoPoint = rgn.ToPoint1()
                    Dim gy1 As Double = rgn.Y1 - hatchLineWidth
                    Dim gy2 As Double = rgn.Y2 + hatchLineWidth

                    Dim i As Integer = 1
                    Dim j As Integer = 0
                    Do
                        Dim offset1 As Double = patternInterval * i
                        If offset1 > gLength Then Exit Do

                        Dim offset2 As Double = patternInterval * (i + 1)
                        Dim pt1 As New SdoPoint(lt.X + offset1, If(j = 0, gy1, gy2))
                        Dim pt2 As New SdoPoint(lt.X + offset2, If(j = 0, gy2, gy1))
                        patternPath.AddRectangle(dv.GetDeviceRectangle(pt1, pt2))

                        i += 2
                        j = If(j = 0, 1, 0)
                    Loop

                    g.DrawPath(drawPen.Pen, patternPath)

                    patternPath.Dispose()
                End If

        End Select

        g.ResetClip()

        drawPen.Dispose()
    End Sub

    ''' <summary>
    ''' Passes the scale to both scalings, whose Values are what LineWidth and LineInterval return.
    ''' </summary>
    Public Sub Refresh(ByVal scale As Double)
        _linePrintWidth.Refresh(scale)
        _linePrintInterval.Refresh(scale)
    End Sub

    ''' <summary>
    ''' Reads source._lineWidth directly because the LineWidth getter would return the scaled width.
    ''' The scalings are imported into this object's own instances.
    ''' </summary>
    Public Sub Import(ByVal source As SdoHatching)
        _pattern = source.Pattern
        _lineColor = source.LineColor
        _lineWidth = source._lineWidth

        _linePrintWidth.Import(source._linePrintWidth)

        _lineStyle = source.LineStyle

        _linePrintInterval.Import(source._linePrintInterval)
    End Sub

    ''' <summary>
    ''' Layout: pattern as Integer, colour, width as Single, width scaling, dash style as Integer,
    ''' interval scaling. FromBytes must read in exactly this order.
    ''' </summary>
    Public Function ToBytes() As Byte()
        Dim result As New List(Of Byte)()

        result.AddRange(SerializeTools.ToBytes(CInt(_pattern)))
        result.AddRange(SerializeTools.ToBytes(_lineColor))
        result.AddRange(SerializeTools.ToBytes(_lineWidth))
        result.AddRange(_linePrintWidth.ToBytes())
        result.AddRange(SerializeTools.ToBytes(CInt(_lineStyle)))
        result.AddRange(_linePrintInterval.ToBytes())

        Return result.ToArray()
    End Function

    ''' <summary>
    ''' Integer values are cast to the enums as read. startIndex advances through the shared
    ''' helpers.
    ''' </summary>
    Public Sub FromBytes(ByVal bytes As Byte(), ByRef startIndex As Integer)
        _pattern = CType(SerializeTools.ToInteger(bytes, startIndex), Patterns)
        _lineColor = SerializeTools.ToColor(bytes, startIndex)
        _lineWidth = SerializeTools.ToSingle(bytes, startIndex)
        _linePrintWidth.FromBytes(bytes, startIndex)
        _lineStyle = CType(SerializeTools.ToInteger(bytes, startIndex), Drawing2D.DashStyle)
        _linePrintInterval.FromBytes(bytes, startIndex)
    End Sub

    ''' <summary>
    ''' Reads the attributes written by WriteXml. A missing scaling child element leaves that
    ''' scaling as it was.
    ''' </summary>
    Public Overridable Sub LoadXml(ByVal parent As System.Xml.XmlElement, ByVal args As SdoReadXmlIOArgs)
        _pattern = CType(XmlTools.GetAttributeValueInteger(parent, "Pattern"), Patterns)
        _lineColor = XmlTools.GetAttributeValueColor(parent, "LineColor")
        _lineWidth = XmlTools.GetAttributeValueSingle(parent, "LineWidth")
        If XmlTools.ContainsChildElement(parent, "LinePrintWidth") Then _linePrintWidth.LoadXml(parent.Item("LinePrintWidth"), args)
        _lineStyle = CType(XmlTools.GetAttributeValueInteger(parent, "LineStyle"), Drawing2D.DashStyle)
        If XmlTools.ContainsChildElement(parent, "LinePrintInterval") Then _linePrintInterval.LoadXml(parent.Item("LinePrintInterval"), args)
    End Sub

    ''' <summary>
    ''' All attributes are written before the child elements, because XmlWriter does not accept
    ''' attributes once element content has started.
    ''' </summary>
    Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter, ByVal args As SdoWriteXmlIOArgs)
        XmlTools.WriteAttribute(writer, "Pattern", CInt(_pattern))
        XmlTools.WriteAttribute(writer, "LineColor", _lineColor, True)
        XmlTools.WriteAttribute(writer, "LineWidth", _lineWidth)
        XmlTools.WriteAttribute(writer, "LineStyle", CInt(_lineStyle))
        writer.WriteStartElement("LinePrintWidth")
        _linePrintWidth.WriteXml(writer, args)
        writer.WriteEndElement()
        writer.WriteStartElement("LinePrintInterval")
        _linePrintInterval.WriteXml(writer, args)
        writer.WriteEndElement()
    End Sub

#End Region

End Class
