' Describes special points attached to a drawing shape and a list of them, and stores them in two
' forms: a sequential binary encoding and XML. ToBytes writes fields in a fixed order, and
' FromBytes reads them back in that same order through a shared ByRef cursor, so a collection's
' bytes are a count followed by each point's bytes and nested readers resume where the previous
' one stopped. Copies are made by a byte round trip. The XML form writes attributes onto an
' element the caller has opened. The XML form does not carry Tag.
Option Explicit On
Option Strict On
Option Infer Off
Imports System.Drawing
Imports System.Text.Encoding
Imports System.Security.Permissions

Imports System.Xml
Imports System.Xml.Serialization
Imports Belnedex.DrawingObjects.Utilities
<Serializable()>
Partial Public Class SdoFunctionPoint
    Public Type As SdoFunctionPointTypes = SdoFunctionPointTypes.ConnectPoint   '機能点の種類
    Public Location As New SdoPoint '機能点の座標

    Public Height As Double = 0 '機能点の高さ(0の場合、図形の高さが出力される)
    Public PageLink As Boolean = False '頁連結出力するか否か（AutoCAD）
    Public PageLinkLocationFixed As Boolean = False '頁連結位置固定フラグ（AutoCAD）

    ''' <summary>
    ''' Being ReadOnly, the list reference cannot be replaced, so FromBytes and LoadXml clear it and
    ''' refill it instead.
    ''' </summary>
    Public ReadOnly ReconnectionShapeLayerNames As New List(Of String)    '再接続を行う図形のレイヤー名リスト（AutoCAD）
    Public Note As String = ""          '備考
    ''' <summary>
    ''' Travels only through the binary form via SerializeTools; WriteXml skips it and LoadXml
    ''' leaves it untouched.
    ''' </summary>
    Public Tag As Object = Nothing
    ''' <summary>
    ''' The field default is False, but the explicit constructors set True and LoadXml falls back to
    ''' True when the attribute is absent.
    ''' </summary>
    Public IsVisible As Boolean = False '対象範囲外で一旦非表示にするかのフラグ
    ''' <summary>
    ''' Delegates to the full constructor with height 0 (the single literal 0.0F widens to Double),
    ''' no page linking, an empty note and no tag.
    ''' </summary>
    Public Sub New(
        ByVal pointType As SdoFunctionPointTypes,
        ByVal location As SdoPoint
        )
        Me.New(pointType,
            location,
            0.0F,
            False,
            False,
            "",
            Nothing
        )
    End Sub
    Public Sub New(
        ByVal pointType As SdoFunctionPointTypes,
        ByVal location As SdoPoint,
        ByVal height As Double,
        ByVal pageLink As Boolean,
        ByVal pageLinkLocationFixed As Boolean,
        ByVal note As String,
        ByVal tag As Object
        )
        MyBase.New()

        Me.Type = pointType
        Me.Location = location
        Me.Height = height
        Me.PageLink = pageLink
        Me.PageLinkLocationFixed = pageLinkLocationFixed

        Me.Note = note
        Me.Tag = tag

        ' Points built through these constructors start visible, overriding the field default.
        Me.IsVisible = True
    End Sub
    ''' <summary>
    ''' Only the members LoadXml reads are set; Tag keeps its default of Nothing.
    ''' </summary>
    Public Sub New(ByVal parent As XmlElement)
        Me.LoadXml(parent)
    End Sub
    ''' <summary>
    ''' Copies by serializing the source to bytes and reading them back, so the new point gets its
    ''' own layer-name list and its own Location filled by FromBytes.
    ''' </summary>
    Public Sub New(ByVal source As SdoFunctionPoint)
        Me.Import(source)
    End Sub
    ''' <summary>
    ''' startIndex is advanced past this point's bytes, so the caller can go on reading what
    ''' follows.
    ''' </summary>
    Public Sub New(ByVal bytes() As Byte, ByRef startIndex As Int32)
        Me.FromBytes(bytes, startIndex)
    End Sub
    ''' <summary>
    ''' The field order here is the format: type as one byte, location, height, the two page-link
    ''' flags, the layer-name count and names, note, tag, visibility. FromBytes must read in exactly
    ''' this order, and the enum is narrowed to Byte, so its values are expected to fit in 0 to 255.
    ''' </summary>
    Public Function ToBytes() As Byte()
        Dim r As New List(Of Byte)
        r.AddRange(SerializeTools.ToBytes(CType(Me.Type, Byte)))
        r.AddRange(Me.Location.ToBytes)

        r.AddRange(SerializeTools.ToBytes(Me.Height))
        r.AddRange(SerializeTools.ToBytes(Me.PageLink))
        r.AddRange(SerializeTools.ToBytes(Me.PageLinkLocationFixed))

        ' The count prefix tells FromBytes how many strings follow; an empty list writes only the
        ' prefix.
        r.AddRange(SerializeTools.ToBytes(Me.ReconnectionShapeLayerNames.Count))
        For Each l As String In Me.ReconnectionShapeLayerNames
            r.AddRange(SerializeTools.ToBytes(l))
        Next

        r.AddRange(SerializeTools.ToBytes(Me.Note))
        r.AddRange(SerializeTools.ToBytes(Me.Tag))
        r.AddRange(SerializeTools.ToBytes(Me.IsVisible))

        Return r.ToArray()
    End Function
    ''' <summary>
    ''' Each SerializeTools read advances startIndex by the bytes it consumed, so reading out of the
    ''' ToBytes order would misread every later field.
    ''' </summary>
    Public Sub FromBytes(ByVal bytes() As Byte, ByRef startIndex As Int32)
        Me.Type = CType(SerializeTools.ToByte(bytes, startIndex), SdoFunctionPointTypes)
        ' Location is filled in place rather than replaced with a new instance.
        Me.Location.FromBytes(bytes, startIndex)

        Me.Height = SerializeTools.ToDouble(bytes, startIndex)
        Me.PageLink = SerializeTools.ToBoolean(bytes, startIndex)
        Me.PageLinkLocationFixed = SerializeTools.ToBoolean(bytes, startIndex)

        ' Without clearing, names already in the list would stay ahead of the decoded ones.
        Me.ReconnectionShapeLayerNames.Clear()

        Dim isNotNothing As Boolean = True
        Dim n As Integer = SerializeTools.ToInteger(bytes, startIndex)
        ' A count of 0 reads no strings and leaves the list empty.
        For i As Integer = 0 To n - 1
            Dim l As String = SerializeTools.ToString(bytes, startIndex)
            Me.ReconnectionShapeLayerNames.Add(l)
        Next

        Me.Note = SerializeTools.ToString(bytes, startIndex)
        Me.Tag = SerializeTools.ToObject(bytes, startIndex)
        Me.IsVisible = SerializeTools.ToBoolean(bytes, startIndex)
    End Sub
    ''' <summary>
    ''' The source is only read; its bytes are decoded from index 0 of a fresh array into this
    ''' instance.
    ''' </summary>
    Public Sub Import(ByVal sourceItem As SdoFunctionPoint)
        Dim bytes() As Byte = sourceItem.ToBytes
        Dim startIndex As Int32 = 0
        Me.FromBytes(bytes, startIndex)
    End Sub
    ''' <summary>
    ''' Scalar values come from attributes of parent, and the location and layer names come from its
    ''' child elements. Unlike FromBytes, Location is replaced by a new SdoPoint built from the
    ''' child element named Location.
    ''' </summary>
    Public Sub LoadXml(ByVal parent As XmlElement)
        Me.Type = CType(XmlTools.GetAttributeValueByte(parent, "Type"), SdoFunctionPointTypes)
        Me.Location = New SdoPoint(parent("Location"))
        Me.Height = XmlTools.GetAttributeValueDouble(parent, "Height")
        Me.PageLink = XmlTools.GetAttributeValueBoolean(parent, "PageLink")
        Me.PageLinkLocationFixed = XmlTools.GetAttributeValueBoolean(parent, "PageLinkLocationFixed")
        Me.IsVisible = XmlTools.GetAttributeValue(parent, "IsVisible", True)
        Me.ReconnectionShapeLayerNames.Clear()
        If XmlTools.ContainsChildElement(parent, "ReconnectionShapeLayerNames") = True Then
            For Each n As XmlNode In parent("ReconnectionShapeLayerNames").ChildNodes
                ' TryCast filters out non-element nodes such as whitespace or comments, and only
                ' Item elements that carry a LayerName attribute add a name.
                Dim e As XmlElement = TryCast(n, XmlElement)
                If Not e Is Nothing Then
                    If e.Name = "Item" Then
                        If XmlTools.ContainsAttribute(e, "LayerName") = True Then
                            Me.ReconnectionShapeLayerNames.Add(XmlTools.GetAttributeValueString(e, "LayerName"))
                        End If
                    End If
                End If
            Next
        End If
        Me.Note = XmlTools.GetAttributeValueString(parent, "Note")
    End Sub
    ''' <summary>
    ''' The caller opens and closes the element. All attributes are written before any child element
    ''' because an XmlWriter can only add attributes while the start tag is still open.
    ''' </summary>
    Public Sub WriteXml(ByVal writer As XmlWriter, ByVal args As SdoWriteXmlIOArgs)
        XmlTools.WriteAttribute(writer, "Type", CType(Me.Type, Byte))
        XmlTools.WriteAttribute(writer, "Height", Me.Height)
        XmlTools.WriteAttribute(writer, "PageLink", Me.PageLink)
        XmlTools.WriteAttribute(writer, "PageLinkLocationFixed", Me.PageLinkLocationFixed)
        XmlTools.WriteAttribute(writer, "Note", Me.Note)
        XmlTools.WriteAttribute(writer, "IsVisible", Me.IsVisible)

        writer.WriteStartElement("Location")
        Me.Location.WriteXml(writer, args)
        writer.WriteEndElement()    'Location

        ' The list element is left out when empty; LoadXml treats a missing element as an empty
        ' list, so an empty list round-trips unchanged.
        If Me.ReconnectionShapeLayerNames.Count <> 0 Then
            writer.WriteStartElement("ReconnectionShapeLayerNames")
            For Each l As String In Me.ReconnectionShapeLayerNames
                writer.WriteStartElement("Item")
                XmlTools.WriteAttribute(writer, "LayerName", l)
                writer.WriteEndElement()    'Item
            Next
            writer.WriteEndElement()  'ReconnectionShapeLayerNames
        End If
    End Sub

    Public Delegate Sub DrawConnectPointDelegate(ByVal e As SdoDrawConnectPointArgs)
    ''' <summary>
    ''' Shared by all instances and Nothing until set, so every function point uses the same drawing
    ''' hook.
    ''' </summary>
    Public Shared DrawConnectPoint As DrawConnectPointDelegate = Nothing

End Class
''' <summary>
''' Wraps a private List and exposes indexing, lookup, copying and the same binary and XML forms,
''' delegating each item's work to SdoFunctionPoint.
''' </summary>
<Serializable()>
Public Class SdoFunctionPoints
    Implements IEnumerable(Of SdoFunctionPoint)

    Private _items As New List(Of SdoFunctionPoint)
#Region "constructors"
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Deep copy: Import clears this list and AddRange copies each source point.
    ''' </summary>
    Public Sub New(ByVal sourceCollection As SdoFunctionPoints)
        Me.New()
        Me.Import(sourceCollection)
    End Sub
    Public Sub New(ByVal parent As XmlElement)
        Me.New()
        Me.LoadXml(parent)
    End Sub
    Public Sub New(ByVal bytes() As Byte, ByRef startIndex As Int32)
        Me.New()
        Me.FromBytes(bytes, startIndex)
    End Sub
#End Region
    Public Sub Clear()
        Me._items.Clear()
    End Sub
#Region "functions"
    ''' <summary>
    ''' An index outside 0 to Count-1 throws from the underlying List.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Int32) As SdoFunctionPoint
        Get
            Return Me._items(index)
        End Get
    End Property
    Public ReadOnly Property Count() As Int32
        Get
            Return Me._items.Count
        End Get
    End Property

    ''' <summary>
    ''' Stops at the first point of the given type; an empty collection returns False.
    ''' </summary>
    Public Function Contains(ByVal pointType As SdoFunctionPointTypes) As Boolean
        Dim result As Boolean = False
        For i As Int32 = 0 To Me._items.Count - 1
            Dim fp As SdoFunctionPoint = Me._items(i)
            If fp.Type = pointType Then
                result = True
                Exit For
            End If
        Next
        Return result
    End Function
    ''' <summary>
    ''' Both the type and Identical location must match on the same point; a match of the type with
    ''' a different location keeps searching.
    ''' </summary>
    Public Function Contains(ByVal pointType As SdoFunctionPointTypes, ByVal point As SdoPoint) As Boolean
        Dim result As Boolean = False
        For i As Int32 = 0 To Me._items.Count - 1
            Dim fp As SdoFunctionPoint = Me._items(i)
            If fp.Type = pointType Then
                If fp.Location.Identical(point) = True Then
                    result = True
                    Exit For
                End If
            End If
        Next
        Return result
    End Function
    ''' <summary>
    ''' resultPoint is assigned only when a LocationPoint exists, otherwise the caller's value stays
    ''' as it was. For example, with a ConnectPoint at (0,0) followed by a LocationPoint at (5,5),
    ''' the result is True and resultPoint gets the second point's location.
    ''' </summary>
    Public Function FirstLocationPoint(ByRef resultPoint As SdoPoint) As Boolean
        Dim result As Boolean = False
        For i As Int32 = 0 To Me._items.Count - 1
            Dim fp As SdoFunctionPoint = Me._items(i)
            If fp.Type = SdoFunctionPointTypes.LocationPoint Then
                result = True
                resultPoint = fp.Location
                Exit For
            End If
        Next
        Return result
    End Function
    Public Sub Import(ByVal sourceCollection As SdoFunctionPoints)
        Me.Clear()
        Me.AddRange(sourceCollection)
    End Sub

    ''' <summary>
    ''' Stores the given instance itself, unlike AddRange, which stores copies.
    ''' </summary>
    Public Sub Add(ByVal item As SdoFunctionPoint)
        Me._items.Add(item)
    End Sub
    Public Function Add(
        ByVal pointType As SdoFunctionPointTypes,
        ByVal x As Double,
        ByVal y As Double,
        Optional ByVal height As Double = 0,
        Optional ByVal pageLink As Boolean = False,
        Optional ByVal pageLinkLocationFixed As Boolean = False,
        Optional ByVal tag As String = ""
        ) As SdoFunctionPoint
        ' The note is always empty here, and the string tag is stored as the point's Tag object.
        Dim fp As New SdoFunctionPoint(pointType, New SdoPoint(x, y), height, pageLink, pageLinkLocationFixed, "", tag)
        Me._items.Add(fp)
        Return fp
    End Function

    ''' <summary>
    ''' Each point is copied through the copy constructor, so later changes to the source collection
    ''' do not reach these items.
    ''' </summary>
    Public Sub AddRange(ByVal sourceCollection As SdoFunctionPoints)
        For Each e As SdoFunctionPoint In sourceCollection
            Me._items.Add(New SdoFunctionPoint(e))
        Next
    End Sub
    Public Sub Remove(ByVal index As Integer)
        Me._items.RemoveAt(index)
    End Sub

    ''' <summary>
    ''' Rounds each stored location in place.
    ''' </summary>
    Public Sub RoundPoint()
        For Each fp As SdoFunctionPoint In Me._items
            fp.Location.RoundPoint()
        Next
    End Sub
#End Region
#Region "Serializers"
    ''' <summary>
    ''' Count prefix, then each point's encoding, which FromBytes reads back in the same sequence.
    ''' </summary>
    Public Function ToBytes() As Byte()
        Dim r As New List(Of Byte)
        r.AddRange(SerializeTools.ToBytes(Me._items.Count))
        For i As Int32 = 0 To Me._items.Count - 1
            r.AddRange(Me._items(i).ToBytes)
        Next
        Return r.ToArray()
    End Function
    Public Sub FromBytes(ByVal bytes() As Byte, ByRef startIndex As Int32)
        Me.Clear()

        ' With a Nothing array the collection is left empty and startIndex is not moved.
        If bytes Is Nothing = False Then
            Dim n As Integer = SerializeTools.ToInteger(bytes, startIndex)
            For i As Integer = 0 To n - 1
                Me.Add(New SdoFunctionPoint(bytes, startIndex))
            Next
        End If
    End Sub
    Public Sub LoadXml(ByVal parent As XmlElement)
        Me._items.Clear()

        ' Only child elements named Item become points, each read by SdoFunctionPoint.LoadXml.
        For Each e As XmlElement In parent.ChildNodes
            If e.Name = "Item" Then
                Me._items.Add(New SdoFunctionPoint(e))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Wraps each point in its own Item element, the shape LoadXml expects.
    ''' </summary>
    Public Sub WriteXml(ByVal writer As XmlWriter, ByVal args As SdoWriteXmlIOArgs)
        For Each fp As SdoFunctionPoint In Me._items
            writer.WriteStartElement("Item")
            fp.WriteXml(writer, args)
            writer.WriteEndElement()   'Item
        Next
    End Sub
#End Region
#Region "Foreach support"
    ''' <summary>
    ''' Returns the List's own enumerator, so adding or removing items during a For Each throws.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of SdoFunctionPoint) Implements System.Collections.Generic.IEnumerable(Of SdoFunctionPoint).GetEnumerator
        Return Me._items.GetEnumerator
    End Function

    Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me._items.GetEnumerator
    End Function
#End Region


End Class
''' <summary>
''' Bundles the shape's draw arguments with a function point, its index and its location, for
''' passing to the shared DrawConnectPoint hook.
''' </summary>
<Serializable()>
Public Class SdoDrawConnectPointArgs
    Public SdoShapeDrawArgs As SdoShapeDrawArgs
    Public Location As SdoPoint
    Public FunctionPointIndex As Integer
    Public FunctionPoint As SdoFunctionPoint
    Public Shape As SdoShape
    Public Sub New(ByVal d As SdoShapeDrawArgs, ByVal location As SdoPoint, ByVal index As Integer, ByVal fp As SdoFunctionPoint, ByVal shape As SdoShape)
        Me.SdoShapeDrawArgs = d
        Me.Location = location
        Me.FunctionPointIndex = index
        Me.FunctionPoint = fp
        Me.Shape = shape
    End Sub
End Class
