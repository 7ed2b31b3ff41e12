''' <summary>
''' Defines stencil shapes, their per-shape details and folders, each kept in a keyed collection
''' whose items resolve their integer keys against the shared FixedDatas tables; most of those
''' lookups return Nothing or skip the entry when a key has no match. A StencilShape owns one
''' StencilShapeDetailCollection, and each detail points to a custom shape, to layers and to a
''' link-object type. Every class copies state through Import and round-trips through XML, with
''' scalars written as attributes and nested lists as child elements. The loaders clear each list
''' before reading, so reloading never appends to stale entries. The collections search every
''' shape's details by link-object type and drawing-shape type, and the detail class builds
''' sequence-number labels for drawing text.
''' </summary>
<Serializable()> _
Public Class StencilShape
    Inherits Belnedex.BaseCollections.DataCountKeyObjectItemBase(Of StencilShapeCollection, StencilShape)

    ''' <summary>
    ''' Key into FixedDatas.StencilShapeFolders; Folder resolves it and gives Nothing when no folder
    ''' has this key.
    ''' </summary>
    Public FolderKey As Integer = 0

    ''' <summary>
    ''' Creates the owned detail collection bound to this shape, so ShapeDetails is set once
    ''' construction ends.
    ''' </summary>
    Public Sub New(ByVal ownerCollection As StencilShapeCollection, ByVal key As Integer)
        MyBase.New(ownerCollection, key)
        ' The overridden setter only writes MyBase.Text, so it can run before _shapeDetails
        ' exists.
        Me.Text = "新しいステンシル図形"
        _shapeDetails = New StencilShapeDetailCollection(Me)
    End Sub

    Public ReadOnly Property Folder() As StencilShapeFolder
        Get
            If Lorvolin.FixedDataObjects.FixedDatas.StencilShapeFolders.Contains(Me.FolderKey) = False Then
                Return Nothing
            End If
            Return Lorvolin.FixedDataObjects.FixedDatas.StencilShapeFolders(Me.FolderKey)
        End Get
    End Property

    ''' <summary>
    ''' When True, the Text getter shows the first detail's custom shape text in place of the stored
    ''' text.
    ''' </summary>
    Protected _textOfCustomShapeTextUse As Boolean = False
    ''' <summary>
    ''' Falls back to the stored base text when the flag is off, when there are no details, or when
    ''' the first detail's key does not resolve. Only the first detail counts: with the flag on and
    ''' detail 0 resolving to a shape whose text is "A", the getter returns "A" whatever was stored.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Dim ret As String = MyBase.Text
            If _textOfCustomShapeTextUse = True AndAlso Me.ShapeDetails.Count <> 0 Then
                Dim cs As CustomShape = Me.ShapeDetails.ItemAt(0).CustomShape
                If cs Is Nothing = False Then
                    ret = cs.Text
                End If
            End If
            Return ret
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Switching the flag does not change the stored base text; only the getter's choice changes.
    ''' </summary>
    Public Property TextOfCustomShapeTextUse() As Boolean
        Get
            Return _textOfCustomShapeTextUse
        End Get
        Set(ByVal value As Boolean)
            _textOfCustomShapeTextUse = value
        End Set
    End Property

    Protected _shapeDetails As StencilShapeDetailCollection = Nothing
    Public ReadOnly Property ShapeDetails() As StencilShapeDetailCollection
        Get
            Return _shapeDetails
        End Get
    End Property

    ''' <summary>
    ''' Builds a new list on each call, keeping detail order and skipping details whose key does not
    ''' resolve, so editing the list leaves the details unchanged.
    ''' </summary>
    Public ReadOnly Property CustomShapes() As List(Of CustomShape)
        Get
            Dim ret As New List(Of CustomShape)
            For Each detail As StencilShapeDetail In _shapeDetails
                Dim customShape As CustomShape = detail.CustomShape
                If customShape Is Nothing = False Then
                    ret.Add(customShape)
                End If
            Next
            Return ret
        End Get
    End Property

    Private _isSystemUse As Boolean = False
    Public Property IsSystemUse() As Boolean
        Get
            Return _isSystemUse
        End Get
        Set(ByVal value As Boolean)
            _isSystemUse = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing for an empty collection, otherwise the detail at position 0.
    ''' </summary>
    Public ReadOnly Property FirstShapeDetail() As StencilShapeDetail
        Get
            If _shapeDetails.Count <= 0 Then
                Return Nothing
            End If
            Return _shapeDetails.ItemAt(0)
        End Get
    End Property

    ''' <summary>
    ''' Gives Nothing both when there are no details and when the first detail's key does not
    ''' resolve; later details are not tried.
    ''' </summary>
    Public ReadOnly Property FirstCustomShape() As CustomShape
        Get
            If Me.FirstShapeDetail Is Nothing Then
                Return Nothing
            End If
            Return Me.FirstShapeDetail.CustomShape
        End Get
    End Property

    ''' <summary>
    ''' The detail collection stays owned by this shape; only its contents are imported from the
    ''' source.
    ''' </summary>
    Public Overrides Sub Import(ByVal item As StencilShape)
        MyBase.Import(item)
        Me.FolderKey = item.FolderKey
        Me._textOfCustomShapeTextUse = item._textOfCustomShapeTextUse
        Me._shapeDetails.Import(item._shapeDetails)
        Me._isSystemUse = item._isSystemUse
    End Sub

    ''' <summary>
    ''' The attribute is read as "TextOfUserShapeTextUse", and WriteXmlAttribute must keep that same
    ''' name.
    ''' </summary>
    Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement, ByVal args As Belnedex.BaseCollections.XmlIOArgs)
        MyBase.LoadXml(parent, args)
        Me.FolderKey = Belnedex.Utilities.XmlTools.GetAttributeValueInteger(parent, "FolderKey")
        Me._textOfCustomShapeTextUse = Belnedex.Utilities.XmlTools.GetAttributeValueBoolean(parent, "TextOfUserShapeTextUse")
        ' Cleared first so that a missing ShapeDetails element leaves an empty list instead of the
        ' previous details.
        Me._shapeDetails.Clear()
        If Belnedex.Utilities.XmlTools.ContainsChildElement(parent, "ShapeDetails") Then
            Me._shapeDetails.LoadXml(parent.Item("ShapeDetails"), args)
        End If
        Me._isSystemUse = Belnedex.Utilities.XmlTools.GetAttributeValueBoolean(parent, "IsSystemUse")
    End Sub
    Public Overrides Sub WriteXmlAttribute(ByVal writer As System.Xml.XmlWriter, ByVal args As Belnedex.BaseCollections.XmlIOArgs)
        ' Copies the resolved custom shape text into the stored base text before
        ' MyBase.WriteXmlAttribute runs, so the stored value matches what Text shows. This
        ' overwrites the stored text permanently, and it stays after the flag is later turned off.
        If Me._textOfCustomShapeTextUse = True Then
            Me.Text = Me.Text
        End If
        MyBase.WriteXmlAttribute(writer, args)
        Belnedex.Utilities.XmlTools.WriteAttribute(writer, "FolderKey", Me.FolderKey)
        Belnedex.Utilities.XmlTools.WriteAttribute(writer, "TextOfUserShapeTextUse", _textOfCustomShapeTextUse)
        Belnedex.Utilities.XmlTools.WriteAttribute(writer, "IsSystemUse", _isSystemUse)
    End Sub
    Public Overrides Sub WriteXmlElement(ByVal writer As System.Xml.XmlWriter, ByVal args As Belnedex.BaseCollections.XmlIOArgs)
        MyBase.WriteXmlElement(writer, args)
        ' The element is written only for a non-empty list; LoadXml reads a missing element as
        ' empty, so the round trip still holds.
        If Me._shapeDetails.Count <> 0 Then
            writer.WriteStartElement("ShapeDetails")
            Me._shapeDetails.WriteXml(writer, args)
            writer.WriteEndElement()
        End If
    End Sub
End Class

<Serializable()> _
Public Class StencilShapeCollection
    Inherits Belnedex.BaseCollections.DataCountKeyCollectionBase(Of StencilShapeCollection, StencilShape)

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Creates a shape owned by this collection under the given key.
    ''' </summary>
    Protected Overrides Function CreateItem(ByVal key As Integer, ByVal args As Belnedex.BaseCollections.ObjectCreateItemArgs) As Object
        Return New StencilShape(Me, key)
    End Function

    ''' <summary>
    ''' True when any shape has a detail whose CustomShapeKey equals customShape.Key, and the loop
    ''' stops at the first hit. customShape must not be Nothing once any shape has a detail.
    ''' </summary>
    Public Overridable Function ContainsCustomShapeKey(ByVal customShape As CustomShape) As Boolean
        Dim ret As Boolean = False
        For Each item As StencilShape In Me
            If item.ShapeDetails.ContainsCustomShapeKey(customShape) Then
                ret = True
                Exit For
            End If
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Passing SdoShapeTypes.None turns off the drawing-shape filter.
    ''' </summary>
    Public Function GetFirstItemDetail(ByVal productCalcTypeKey As ShapeLinkObjectTypeKeys) As StencilShapeDetail
        Return Me.GetFirstItemDetail(productCalcTypeKey, Belnedex.DrawingObjects.SdoShapeTypes.None)
    End Function
    ''' <summary>
    ''' Builds the full match list and takes its first entry, or returns Nothing when nothing
    ''' matches.
    ''' </summary>
    Public Function GetFirstItemDetail(ByVal productCalcTypeKey As ShapeLinkObjectTypeKeys, ByVal mainShapeType As Belnedex.DrawingObjects.SdoShapeTypes) As StencilShapeDetail
        Dim ret As StencilShapeDetail = Nothing
        Dim ary As List(Of StencilShapeDetail) = Me.GetItemDetails(productCalcTypeKey, mainShapeType)
        If ary.Count <> 0 Then
            ret = ary.Item(0)
        End If
        Return ret
    End Function
    Public Function GetItemDetails(ByVal productCalcTypeKey As ShapeLinkObjectTypeKeys) As List(Of StencilShapeDetail)
        Return Me.GetItemDetails(productCalcTypeKey, Belnedex.DrawingObjects.SdoShapeTypes.None)
    End Function
    ''' <summary>
    ''' Walks the shapes, then each shape's details, in collection order, keeping details whose
    ''' link-object type equals productCalcTypeKey. With a shape-type filter, details whose custom
    ''' shape key does not resolve are dropped.
    ''' </summary>
    Public Function GetItemDetails(ByVal productCalcTypeKey As ShapeLinkObjectTypeKeys, ByVal mainShapeType As Belnedex.DrawingObjects.SdoShapeTypes) As List(Of StencilShapeDetail)
        Dim ret As New List(Of StencilShapeDetail)

        For Each settingsStencilShape As StencilShape In Me
            For Each shapeDetail As StencilShapeDetail In settingsStencilShape.ShapeDetails
                If shapeDetail.ShapeLinkObjectTypeKey = productCalcTypeKey Then

                    If mainShapeType = Belnedex.DrawingObjects.SdoShapeTypes.None Then
                        ret.Add(shapeDetail)

                    Else
                        Dim customShape As CustomShape = shapeDetail.CustomShape
                        If customShape Is Nothing = False Then
                            ' A detail is added once for each matching shape, so a custom shape
                            ' holding two shapes of mainShapeType puts that detail in the result
                            ' twice.
                            For Each shape As Belnedex.DrawingObjects.SdoShape In customShape.Shapes
                                If shape.ShapeType = mainShapeType Then
                                    ret.Add(shapeDetail)
                                End If
                            Next
                        End If
                    End If

                End If
            Next
        Next

        Return ret
    End Function

End Class

<Serializable()> _
Public Class StencilShapeDetail
    Inherits Belnedex.BaseCollections.CountKeyObjectItemBase(Of StencilShapeDetailCollection, StencilShapeDetail)

    ''' <summary>
    ''' Key into FixedDatas.CustomShapes, persisted under the attribute name "UserShapeKey".
    ''' </summary>
    Public CustomShapeKey As Integer = 0
    ''' <summary>
    ''' Decides whether DrawingTextShape is written as a child element on save.
    ''' </summary>
    Public DrawingTextSetting As Boolean = False
    ''' <summary>
    ''' Created on demand by DrawingTextShape and reset to Nothing at the start of LoadXml.
    ''' </summary>
    Private _drawingTextShape As Belnedex.DrawingObjects.SdoTextShape = Nothing
    Public DrawingTextUnique As Boolean = False
    ''' <summary>
    ''' 通番の種類
    ''' </summary>
    ''' <remarks></remarks>
    Public DrawingTextUniqueType As Belnedex.Utilities.TextTools.IndexLabelTypes = Belnedex.Utilities.TextTools.IndexLabelTypes.HalfAlphanumeric
    ''' <summary>
    ''' 通番フォーマット（[*]を通し値に置換する、または単語の後ろに通し値をつける）
    ''' </summary>
    ''' <remarks></remarks>
    Public DrawingTextUniqueFormat As String = ""
    ''' <summary>
    ''' 通し値に２個目から設定する
    ''' </summary>
    ''' <remarks></remarks>
    Public DrawingTextUniqueSecondStart As Boolean = False

    Public Sub New(ByVal ownerCollection As StencilShapeDetailCollection, ByVal key As Integer)
        MyBase.New(ownerCollection, key)
    End Sub

    ''' <summary>
    ''' Returns Nothing when CustomShapeKey has no entry in the custom shape table.
    ''' </summary>
    Public ReadOnly Property CustomShape() As CustomShape
        Get
            If Lorvolin.FixedDataObjects.FixedDatas.CustomShapes.Contains(CustomShapeKey) = False Then
                Return Nothing
            End If
            Return Lorvolin.FixedDataObjects.FixedDatas.CustomShapes(CustomShapeKey)
        End Get
    End Property

    ''' <summary>
    ''' Lazily creates an empty text shape, so callers never receive Nothing.
    ''' </summary>
    Public ReadOnly Property DrawingTextShape() As Belnedex.DrawingObjects.SdoTextShape
        Get
            If _drawingTextShape Is Nothing Then
                _drawingTextShape = New Belnedex.DrawingObjects.SdoTextShape(Nothing, 0, 0)
            End If
            Return _drawingTextShape
        End Get
    End Property
    ''' <summary>
    ''' Returns the first SdoTextShape found by enumerating the given collection directly, or
    ''' Nothing; this detail's own state is not used.
    ''' </summary>
    Public Function GetCustomTextShape(ByVal shapes As Belnedex.DrawingObjects.SdoShapeCollection) As Belnedex.DrawingObjects.SdoTextShape
        Dim ret As Belnedex.DrawingObjects.SdoTextShape = Nothing
        For Each shape As Belnedex.DrawingObjects.SdoShape In shapes
            Dim text As Belnedex.DrawingObjects.SdoTextShape = TryCast(shape, Belnedex.DrawingObjects.SdoTextShape)
            If text Is Nothing = False Then
                ret = text
                Exit For
            End If
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Like GetCustomTextShape but searches parentShape.GetAllChildShapeList; parentShape must not
    ''' be Nothing.
    ''' </summary>
    Public Shared Function GetDrawingTextShape(ByVal parentShape As Belnedex.DrawingObjects.SdoShape) As Belnedex.DrawingObjects.SdoTextShape
        Dim ret As Belnedex.DrawingObjects.SdoTextShape = Nothing
        For Each shape As Belnedex.DrawingObjects.SdoShape In parentShape.GetAllChildShapeList
            Dim text As Belnedex.DrawingObjects.SdoTextShape = TryCast(shape, Belnedex.DrawingObjects.SdoTextShape)
            If text Is Nothing = False Then
                ret = text
                Exit For
            End If
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Joins the labels for indexes 0 to 2 with ", " and appends " ...". With uniqueSecondStart,
    ''' index 0 yields "", so no leading comma is added; texts T1 and T2 give "T1, T2 ...".
    ''' </summary>
    Public Shared Function GetDrawingTextUniqueSample(ByVal baseText As String, ByVal uniqueType As Belnedex.Utilities.TextTools.IndexLabelTypes, ByVal uniqueFormat As String, ByVal uniqueSecondStart As Boolean) As String
        Dim ret As String = ""
        For i As Integer = 0 To 2
            If ret.Length <> 0 Then
                ret &= ", "
            End If
            ret &= GetDrawingUniqueText(baseText, uniqueType, uniqueFormat, uniqueSecondStart, i)
        Next
        ret &= " ..."
        Return ret
    End Function

    ''' <summary>
    ''' Both instance overloads use DrawingTextShape.Text as the base, creating the shape if needed;
    ''' the second replaces only the format.
    ''' </summary>
    Public Function GetDrawingUniqueText(ByVal index As Integer) As String
        Return GetDrawingUniqueText(DrawingTextShape.Text, DrawingTextUniqueType, DrawingTextUniqueFormat, DrawingTextUniqueSecondStart, index)
    End Function
    Public Function GetDrawingUniqueText(ByVal index As Integer, ByVal uniqueFormat As String) As String
        Return GetDrawingUniqueText(DrawingTextShape.Text, DrawingTextUniqueType, uniqueFormat, DrawingTextUniqueSecondStart, index)
    End Function

    ''' <summary>
    ''' With uniqueSecondStart and index 0 the result is "", which drops even baseText. The
    ''' alphanumeric types shift index up by one before GetIndexLabel, and other types pass it
    ''' unchanged. uniqueFormat must not be Nothing.
    ''' </summary>
    Public Shared Function GetDrawingUniqueText(ByVal baseText As String, ByVal uniqueType As Belnedex.Utilities.TextTools.IndexLabelTypes, ByVal uniqueFormat As String, ByVal uniqueSecondStart As Boolean, ByVal index As Integer) As String
        Dim ret As String = ""

        If uniqueSecondStart = False OrElse index > 0 Then
            If uniqueType = Belnedex.Utilities.TextTools.IndexLabelTypes.HalfAlphanumeric OrElse uniqueType = Belnedex.Utilities.TextTools.IndexLabelTypes.FullAlphanumeric Then
                index += 1
            End If
            Dim unique As String = Belnedex.Utilities.TextTools.GetIndexLabel(index, uniqueType)
            ' Every "*" takes the label; otherwise the label goes after the format. If the label
            ' is L, base "P" with format "-*-" gives "P-L-", and format "-" gives "P-L".
            If uniqueFormat.IndexOf("*") >= 0 Then
                ret = baseText & uniqueFormat.Replace("*", unique)
            Else
                ret = baseText & uniqueFormat & unique
            End If
        End If

        Return ret
    End Function

    Public ReadOnly Property Layer() As Belnedex.DrawingObjects.SdoLayer
        Get
            ' Returns Nothing when LayerKey is not in MasterLayers.
            If Lorvolin.FixedDataObjects.FixedDatas.MasterLayers.Contains(Me.LayerKey) = False Then
                Return Nothing
            End If
            Return Lorvolin.FixedDataObjects.FixedDatas.MasterLayers(Me.LayerKey)
        End Get
    End Property

    Public LayerKey As Integer = -1
    ''' <summary>
    ''' Falls back to Layer when TextLayerKey does not resolve, so it can still be Nothing.
    ''' </summary>
    Public ReadOnly Property TextLayer() As Belnedex.DrawingObjects.SdoLayer
        Get
            If Lorvolin.FixedDataObjects.FixedDatas.MasterLayers.Contains(Me.TextLayerKey) = False Then
                Return Me.Layer
            End If
            Return Lorvolin.FixedDataObjects.FixedDatas.MasterLayers(Me.TextLayerKey)
        End Get
    End Property
    Public TextLayerKey As Integer = -1

    Protected _regionFindLayerKeys As New List(Of Integer)
    ''' <summary>
    ''' The getter returns a copy. The setter replaces the list, where Nothing or an empty array
    ''' clears it, and duplicate keys are kept.
    ''' </summary>
    Public Property RegionFindLayerKeys() As Integer()
        Get
            Return _regionFindLayerKeys.ToArray
        End Get
        Set(ByVal value As Integer())
            _regionFindLayerKeys.Clear()
            If value Is Nothing = False AndAlso value.Length <> 0 Then
                _regionFindLayerKeys.AddRange(value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Resolves the keys in order and skips any that MasterLayers does not contain.
    ''' </summary>
    Public ReadOnly Property RegionFindLayers() As Belnedex.DrawingObjects.SdoLayer()
        Get
            Dim ret As New List(Of Belnedex.DrawingObjects.SdoLayer)
            For Each layerKey As Integer In _regionFindLayerKeys
                If Lorvolin.FixedDataObjects.FixedDatas.MasterLayers.Contains(layerKey) Then
                    ret.Add(Lorvolin.FixedDataObjects.FixedDatas.MasterLayers(layerKey))
                End If
            Next
            Return ret.ToArray
        End Get
    End Property

    ''' <summary>
    ''' The field reference is fixed; its contents change only through Import, LoadXml and
    ''' RefreshShapeLinkObjectDetails.
    ''' </summary>
    Public ReadOnly ShapeLinkObjectDetails As New ShapeLinkObjectDetailCollection()
    Protected _shapeLinkObjectTypeKey As ShapeLinkObjectTypeKeys = ShapeLinkObjectTypeKeys.None
    Public Property ShapeLinkObjectTypeKey() As ShapeLinkObjectTypeKeys
        Get
            Return _shapeLinkObjectTypeKey
        End Get
        Set(ByVal value As ShapeLinkObjectTypeKeys)
            _shapeLinkObjectTypeKey = value
        End Set
    End Property
    Public ReadOnly Property ShapeLinkObjectType() As ShapeLinkObjectType
        Get
            ' Returns Nothing for None or for any key missing from the link-type table, including
            ' unknown values cast in LoadXml.
            If Lorvolin.FixedDataObjects.FixedDatas.ShapeLinkObjectTypes.Contains(_shapeLinkObjectTypeKey) = False Then
                Return Nothing
            End If
            Return Lorvolin.FixedDataObjects.FixedDatas.ShapeLinkObjectTypes(_shapeLinkObjectTypeKey)
        End Get
    End Property

    ''' <summary>
    ''' For each detail type of the link type that exists in the detail-type table, appends ",
    ''' Name=" followed by the quoted value or "" when the value is absent; Substring(2) then drops
    ''' the leading ", ". For type "T" with names X and Y and only X set to "1", the result is T:
    ''' X="1", Y="". It is empty when no link type resolves.
    ''' </summary>
    Public ReadOnly Property ShapeLinkObjectDetailsText() As String
        Get
            Dim ret As String = ""
            Dim linkObjectType As ShapeLinkObjectType = Me.ShapeLinkObjectType
            If linkObjectType Is Nothing = False Then
                For Each linkObjectDetailTypeKey As ShapeLinkObjectDetailTypeKeys In linkObjectType.DetailTypeKeys
                    If Lorvolin.FixedDataObjects.FixedDatas.ShapeLinkObjectDetailTypes.Contains(linkObjectDetailTypeKey) Then
                        ret &= ", " & Lorvolin.FixedDataObjects.FixedDatas.ShapeLinkObjectDetailTypes(linkObjectDetailTypeKey).Text & "="
                        If ShapeLinkObjectDetails.Contains(linkObjectDetailTypeKey) Then
                            ret &= """" & ShapeLinkObjectDetails.Item(linkObjectDetailTypeKey).Value & """"
                        Else
                            ret &= """"""
                        End If
                    End If
                Next
                If ret.Length = 0 Then
                    ret = linkObjectType.Text
                Else
                    ret = linkObjectType.Text & ": " & ret.Substring(2)
                End If
            End If
            Return ret
        End Get
    End Property
    ''' <summary>
    ''' Removes details whose key is not among the link type's DetailTypeKeys or whose Value is
    ''' empty, and clears all of them when no link type resolves.
    ''' </summary>
    Public Sub RefreshShapeLinkObjectDetails()
        Dim linkObjectType As ShapeLinkObjectType = Me.ShapeLinkObjectType
        If linkObjectType Is Nothing = False Then
            ' Walks backwards so that RemoveAt never shifts an index that has not been visited
            ' yet.
            For cnt As Integer = ShapeLinkObjectDetails.Count - 1 To 0 Step -1
                Dim linkDetail As ShapeLinkObjectDetail = ShapeLinkObjectDetails.ItemAt(cnt)
                If linkObjectType.DetailTypeKeys.Contains(linkDetail.Key) = False OrElse linkDetail.Value.Length = 0 Then
                    ShapeLinkObjectDetails.RemoveAt(cnt)
                End If
            Next
        Else
            ShapeLinkObjectDetails.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Marks this detail in the owning collection's SelectedItem field, which is neither imported
    ''' nor written to XML.
    ''' </summary>
    Public Sub [Select]()
        Me._ownerCollection.SelectedItem = Me
    End Sub

    ''' <summary>
    ''' Reading DrawingTextShape on both sides creates either text shape if needed; the region keys
    ''' are copied by value into this detail's own list.
    ''' </summary>
    Public Overrides Sub Import(ByVal item As StencilShapeDetail)
        MyBase.Import(item)
        With item
            Me.CustomShapeKey = .CustomShapeKey
            Me.DrawingTextSetting = .DrawingTextSetting
            Me.DrawingTextShape.Import(item.DrawingTextShape)
            Me.DrawingTextUnique = .DrawingTextUnique
            Me.DrawingTextUniqueType = .DrawingTextUniqueType
            Me.DrawingTextUniqueFormat = .DrawingTextUniqueFormat
            Me.DrawingTextUniqueSecondStart = .DrawingTextUniqueSecondStart
            Me.LayerKey = .LayerKey
            Me.TextLayerKey = .TextLayerKey
            Me._regionFindLayerKeys.Clear()
            Me._regionFindLayerKeys.AddRange(._regionFindLayerKeys)
            Me._shapeLinkObjectTypeKey = ._shapeLinkObjectTypeKey
            Me.ShapeLinkObjectDetails.Import(.ShapeLinkObjectDetails)
        End With
    End Sub

    Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement, ByVal args As Belnedex.BaseCollections.XmlIOArgs)
        MyBase.LoadXml(parent, args)
        Me.CustomShapeKey = Belnedex.Utilities.XmlTools.GetAttributeValueInteger(parent, "UserShapeKey")
        Me.DrawingTextSetting = Belnedex.Utilities.XmlTools.GetAttributeValueBoolean(parent, "DrawingTextSetting")
        ' Reset so the text shape is read from scratch. Without a DrawingTextShape element, it is
        ' rebuilt from the flat DrawingText attributes.
        Me._drawingTextShape = Nothing
        If Belnedex.Utilities.XmlTools.ContainsChildElement(parent, "DrawingTextShape") Then
            Me.DrawingTextShape.LoadXml(parent.Item("DrawingTextShape"), New Belnedex.DrawingObjects.SdoReadXmlIOArgs(args.FolderPath))
        Else
            Me.DrawingTextShape.Text = Belnedex.Utilities.XmlTools.GetAttributeValueString(parent, "DrawingText")
            Me.DrawingTextShape.TextFontHeight = Belnedex.Utilities.XmlTools.GetAttributeValueSingle(parent, "DrawingTextFontHeight")
            ' Negates the attribute, which defaults to False, so a missing attribute gives
            ' ParentAsync = True.
            Me.DrawingTextShape.ParentAsync = Not Belnedex.Utilities.XmlTools.GetAttributeValue(parent, "DrawingTextUniqueParentSync", False)
        End If
        Me.DrawingTextUnique = Belnedex.Utilities.XmlTools.GetAttributeValueBoolean(parent, "DrawingTextUnique")
        Me.DrawingTextUniqueType = DirectCast(Belnedex.Utilities.XmlTools.GetAttributeValueInteger(parent, "DrawingTextUniqueType"), Belnedex.Utilities.TextTools.IndexLabelTypes)
        Me.DrawingTextUniqueFormat = Belnedex.Utilities.XmlTools.GetAttributeValueString(parent, "DrawingTextUniqueFormat")
        Me.DrawingTextUniqueSecondStart = Belnedex.Utilities.XmlTools.GetAttributeValueBoolean(parent, "DrawingTextUniqueSecondStart")
        Me.LayerKey = Belnedex.Utilities.XmlTools.GetAttributeValueInteger(parent, "LayerKey")
        Me.TextLayerKey = Belnedex.Utilities.XmlTools.GetAttributeValueInteger(parent, "TextLayerKey")

        Me._regionFindLayerKeys.Clear()
        ' The single "RegionFindLayerKey" attribute takes priority over the child list; the writer
        ' only produces the list.
        If Belnedex.Utilities.XmlTools.ContainsAttribute(parent, "RegionFindLayerKey") Then
            Me._regionFindLayerKeys.Add(Belnedex.Utilities.XmlTools.GetAttributeValueInteger(parent, "RegionFindLayerKey"))
        ElseIf Belnedex.Utilities.XmlTools.ContainsChildElement(parent, "RegionFindLayerKeys") Then
            For Each element As System.Xml.XmlElement In parent.Item("RegionFindLayerKeys").ChildNodes
                ' Only children named "Item" are read, each giving one key from its "Key"
                ' attribute.
                If element.Name = "Item" Then
                    _regionFindLayerKeys.Add(Belnedex.Utilities.XmlTools.GetAttributeValueInteger(element, "Key"))
                End If
            Next
        End If

        ' The integer is cast without checking, so an unknown value is kept and
        ' ShapeLinkObjectType then returns Nothing.
        Me._shapeLinkObjectTypeKey = DirectCast(Belnedex.Utilities.XmlTools.GetAttributeValueInteger(parent, "ShapeLinkObjectTypeKey"), ShapeLinkObjectTypeKeys)
        Me.ShapeLinkObjectDetails.Clear()
        If Belnedex.Utilities.XmlTools.ContainsChildElement(parent, "ShapeLinkObjectDetails") Then
            Me.ShapeLinkObjectDetails.LoadXml(parent.Item("ShapeLinkObjectDetails"), args)
        End If
    End Sub
    ''' <summary>
    ''' Attribute names mirror LoadXml; the flat DrawingText attributes are not written, since the
    ''' text shape goes out as a child element.
    ''' </summary>
    Public Overrides Sub WriteXmlAttribute(ByVal writer As System.Xml.XmlWriter, ByVal args As Belnedex.BaseCollections.XmlIOArgs)
        MyBase.WriteXmlAttribute(writer, args)
        Belnedex.Utilities.XmlTools.WriteAttribute(writer, "UserShapeKey", Me.CustomShapeKey)
        Belnedex.Utilities.XmlTools.WriteAttribute(writer, "DrawingTextSetting", Me.DrawingTextSetting)
        Belnedex.Utilities.XmlTools.WriteAttribute(writer, "DrawingTextUnique", Me.DrawingTextUnique)
        Belnedex.Utilities.XmlTools.WriteAttribute(writer, "DrawingTextUniqueType", CInt(Me.DrawingTextUniqueType))
        Belnedex.Utilities.XmlTools.WriteAttribute(writer, "DrawingTextUniqueFormat", Me.DrawingTextUniqueFormat)
        Belnedex.Utilities.XmlTools.WriteAttribute(writer, "DrawingTextUniqueSecondStart", Me.DrawingTextUniqueSecondStart)
        Belnedex.Utilities.XmlTools.WriteAttribute(writer, "LayerKey", Me.LayerKey)
        Belnedex.Utilities.XmlTools.WriteAttribute(writer, "TextLayerKey", Me.TextLayerKey)
        Belnedex.Utilities.XmlTools.WriteAttribute(writer, "ShapeLinkObjectTypeKey", CInt(_shapeLinkObjectTypeKey))
    End Sub
    Public Overrides Sub WriteXmlElement(ByVal writer As System.Xml.XmlWriter, ByVal args As Belnedex.BaseCollections.XmlIOArgs)
        MyBase.WriteXmlElement(writer, args)
        ' When DrawingTextSetting is False, none of the text shape's contents are written.
        If Me.DrawingTextSetting = True Then
            writer.WriteStartElement("DrawingTextShape")
            Me.DrawingTextShape.WriteXml(writer, New Belnedex.DrawingObjects.SdoWriteXmlIOArgs(args.FolderPath))
            writer.WriteEndElement()
        End If
        If Me._regionFindLayerKeys.Count <> 0 Then
            writer.WriteStartElement("RegionFindLayerKeys")
            For Each layerKey As Integer In Me._regionFindLayerKeys
                writer.WriteStartElement("Item")
                Belnedex.Utilities.XmlTools.WriteAttribute(writer, "Key", layerKey)
                writer.WriteEndElement()
            Next
            writer.WriteEndElement()
        End If
        ' Prunes stale or empty link details before writing, so saving also changes this object.
        Me.RefreshShapeLinkObjectDetails()
        If Me.ShapeLinkObjectDetails.Count <> 0 Then
            writer.WriteStartElement("ShapeLinkObjectDetails")
            Me.ShapeLinkObjectDetails.WriteXml(writer, args)
            writer.WriteEndElement()
        End If
    End Sub
End Class

<Serializable()> _
Public Class StencilShapeDetailCollection
    Inherits Belnedex.BaseCollections.CountKeyCollectionBase(Of StencilShapeDetailCollection, StencilShapeDetail)

    ''' <summary>
    ''' Points to the owning shape, set in the constructor, and is also exposed through
    ''' StencilShape.
    ''' </summary>
    Public _stencilShape As StencilShape = Nothing
    Public Sub New(ByVal stencilShape As StencilShape)
        MyBase.New()
        Me._stencilShape = stencilShape
    End Sub
    Protected Overrides Function CreateItem(ByVal key As Integer, ByVal args As Belnedex.BaseCollections.ObjectCreateItemArgs) As Object
        Return New StencilShapeDetail(Me, key)
    End Function

    Public ReadOnly Property StencilShape() As StencilShape
        Get
            Return _stencilShape
        End Get
    End Property

    ''' <summary>
    ''' Compares keys rather than references; customShape must not be Nothing when the collection
    ''' has items.
    ''' </summary>
    Public Overridable Function ContainsCustomShapeKey(ByVal customShape As CustomShape) As Boolean
        Dim ret As Boolean = False
        For Each item As StencilShapeDetail In Me
            If item.CustomShapeKey = customShape.Key Then
                ret = True
                Exit For
            End If
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Compares the resolved CustomShape by reference, so a match needs the same instance held in
    ''' FixedDatas. Passing Nothing returns the first detail whose key does not resolve.
    ''' </summary>
    Public Function ItemOfCustomShape(ByVal customShape As CustomShape) As StencilShapeDetail
        Dim ret As StencilShapeDetail = Nothing
        For Each item As StencilShapeDetail In Me
            If item.CustomShape Is customShape Then
                ret = item
                Exit For
            End If
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Set by StencilShapeDetail.Select; Import and XML do not carry it.
    ''' </summary>
    Public SelectedItem As StencilShapeDetail = Nothing
End Class

''' <summary>
''' A folder holds only the key and data inherited from its base; shapes refer to it through
''' FolderKey.
''' </summary>
<Serializable()> _
Public Class StencilShapeFolder
    Inherits Belnedex.BaseCollections.DataCountKeyObjectItemBase(Of StencilShapeFolderCollection, StencilShapeFolder)
    Public Sub New(ByVal ownerCollection As StencilShapeFolderCollection, ByVal key As Integer)
        MyBase.New(ownerCollection, key)
    End Sub
End Class

<Serializable()> _
Public Class StencilShapeFolderCollection
    Inherits Belnedex.BaseCollections.DataCountKeyCollectionBase(Of StencilShapeFolderCollection, StencilShapeFolder)

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Creates a folder owned by this collection under the given key.
    ''' </summary>
    Protected Overrides Function CreateItem(ByVal key As Integer, ByVal args As Belnedex.BaseCollections.ObjectCreateItemArgs) As Object
        Return New StencilShapeFolder(Me, key)
    End Function
End Class
