' Keeps one print area of a floor as a dotted rectangle on that floor's page. The shape's Tag
' points back to this object, so code that holds only the shape can reach it. Import copies
' another range's rectangle onto this floor. LoadXml rebuilds the rectangle from a "Shape" child
' element, and AppendXml writes it back there. The floor must be set first, either by the
' constructor or by Import, because both Import and LoadXml skip shape creation when it is
' Nothing.
Imports Belnedex.CadDrawing
Imports Belnedex.DrawingObjects

Namespace DocumentObjects
    <Serializable()>
    Public Class PrintRange
        Private _floor As Floor = Nothing
        Private _shape As SdoRectangleShape = Nothing

        Public Sub New(ByVal floor As Floor)
            _floor = floor
        End Sub

        Public Property Floor() As Floor
            Get
                Return _floor
            End Get
            Set(ByVal Value As Floor)
                _floor = Value
            End Set
        End Property

        Public Property Shape() As SdoRectangleShape
            Get
                Return _shape
            End Get
            Set(ByVal Value As SdoRectangleShape)
                _shape = Value
            End Set
        End Property

        ''' <summary>
        ''' The rectangle is created only when none exists yet, using the source's two corners and
        ''' layer. The source shape is then copied over it and the fixed dotted DodgerBlue style,
        ''' width 150 and empty print widths are forced, so every imported range looks the same
        ''' whatever the source held. A Nothing floor leaves the shape untouched, and item.Shape
        ''' must not be Nothing.
        ''' </summary>
        Public Sub Import(ByVal item As PrintRange, ByVal floor As Floor)
            _floor = floor
            If _floor IsNot Nothing Then
                If _shape Is Nothing Then
                    _shape = _floor.Page.Shapes.AddRectangle(item.Shape.RectRegion.ToPoint1, item.Shape.RectRegion.ToPoint2, item.Shape.LayerKey)
                End If
                _shape.Import(item.Shape)
                _shape.LineStyle = System.Drawing.Drawing2D.DashStyle.Dot
                _shape.LineColor = System.Drawing.Color.DodgerBlue
                _shape.LinePrintWidth.Items.Clear()
                _shape.LineWidth = 150
                _shape.Refresh()
                _shape.Tag = Me
            End If
        End Sub

        ''' <summary>
        ''' The stored shape is dropped when _floor is still Nothing, because there is no page to
        ''' add it to.
        ''' </summary>
        Public Sub LoadXml(ByVal parent As System.Xml.XmlElement)
            If parent.Item("Shape") IsNot Nothing Then
                If Not _floor Is Nothing Then
                    _shape = DirectCast(_floor.Page.Shapes.Add(parent.Item("Shape"), Nothing), SdoRectangleShape)
                    _shape.Tag = Me
                    _shape.Refresh()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Nothing is written without a shape, so a later LoadXml finds no "Shape" element and
        ''' creates none.
        ''' </summary>
        Public Sub AppendXml(ByVal parent As System.Xml.XmlElement)
            If _shape IsNot Nothing Then
                Dim e As System.Xml.XmlElement = Utilitys.XmlTools.AppendElement(parent, "Shape")
                _shape.AppendXml(e)
            End If
        End Sub
    End Class
End Namespace
