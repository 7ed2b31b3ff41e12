Imports System.Runtime.Serialization
Imports System.Collections.Generic
Imports System.Linq
Imports System.Drawing
Imports Belnedex.DrawingObjects.Utilities

#Region "Shapeコレクション"
''' <summary>
''' Keeps the shapes of one page in drawing order. The linked list _items runs from the first shape
''' painted to the last, which is on top. _keyItems maps each shape key to its list node, so
''' lookups, reordering and removal by key need no scan. Keys come from _keyServer through
''' CreateKey. Three further key lists mark starting-point, function-point and line-tip-connection
''' shapes, and Remove, Clear and Import keep them in step. The class also traces closed regions
''' from loose lines, searches hit and connection points, draws, and reads and writes XML and
''' serialized data.
''' </summary>
<Serializable()> _
Public Class SdoShapeCollection
    Implements IEnumerable(Of SdoShape), IDisposable, ISerializable
#Region "DataMember"
    ''' <summary>
    ''' The owning page. Root, ActiveLayerKey, the layer matching in AddShapesCopy and the
    ''' linked-page part of the function-point searches all read it. SearchPointIntersect and
    ''' DrawPageLinkConnectPoints read its members directly, so they need a page to be set.
    ''' </summary>
    <NonSerialized()> _
    Private _page As SdoPage = Nothing
    ''' <summary>
    ''' Layer collection given at construction. Only the Layers property reads it here; every layer
    ''' test in this class goes through each shape's own Layer property.
    ''' </summary>
    <NonSerialized()> _
    Private _layers As SdoLayerCollection = Nothing
    ''' <summary>
    ''' The page's selection. Only RefreshSelectionByLayerChanged uses it, so that method needs a
    ''' collection built with a selection.
    ''' </summary>
    <NonSerialized()> _
    Private _selection As SdoShapeSelection = Nothing
    ''' <summary>
    ''' When False, ActiveLayerKey always reports -1, even with a page. The one-argument
    ''' constructor, and so deserialization, set it True.
    ''' </summary>
    Private _isActiveLayerKey As Boolean = True
    ''' <summary>
    ''' Seed handed to SdoKeyServer when the collection is built. It is a constant, so every
    ''' collection starts its key server the same way.
    ''' </summary>
    Private Const _startKey As Integer = 0
    ''' <summary>
    ''' Invariant: every node here is also in _keyItems under its shape's Key, and the dictionary
    ''' holds nothing else. Add, Remove and Clear keep the two in step. The SetOrder methods move
    ''' the same node object, so the dictionary needs no update after a reorder.
    ''' </summary>
    <NonSerialized()> _
    Private _items As LinkedList(Of SdoShape) = Nothing
    <NonSerialized()> _
    Private _keyItems As Dictionary(Of Integer, LinkedListNode(Of SdoShape)) = Nothing
    ''' <summary>
    ''' Hands out new keys and records keys in use. CreateKey either asks it for a fresh key or
    ''' registers a given one, Add(shape) registers the key again, and Clear resets it.
    ''' </summary>
    Private _keyServer As SdoKeyServer = Nothing
    ''' <summary>
    ''' Keys of starting-point shapes; StartingPoint reads only the first entry. None of the Add
    ''' methods in this class fill these three lists, and the loops that read them test Contains
    ''' before calling Item.
    ''' </summary>
    Private _startingPointShapeKeys As SdoShapeKeyList = Nothing
    ''' <summary>
    ''' Keys of shapes that carry function points. The connect-point searches and the function-point
    ''' drawing walk this list in its own order, not in drawing order.
    ''' </summary>
    Private _functionPointShapeKeys As SdoShapeKeyList = Nothing
    ''' <summary>
    ''' Keys of shapes with line-tip connection info. Within this class only Remove, Clear, Import
    ''' and the public property touch it.
    ''' </summary>
    Private _lineTipConnectionInfoShapeKeys As SdoShapeKeyList = Nothing
    ''' <summary>
    ''' Makes the body of Dispose(Boolean) run once; later calls do nothing. Import copies it from
    ''' the source collection.
    ''' </summary>
    Private _isDisposed As Boolean = False
#End Region
#Region "Constracter"
    ''' <summary>
    ''' Builds every container up front, so Add, Remove and the searches work straight away. page,
    ''' layers and selection may each be Nothing; Root then reports Nothing and ActiveLayerKey -1.
    ''' </summary>
    Public Sub New(ByVal page As SdoPage, _
        ByVal layers As SdoLayerCollection, _
        ByVal selection As SdoShapeSelection, _
        ByVal isActiveLayerKey As Boolean)
        _page = page
        _layers = layers
        _selection = selection
        _isActiveLayerKey = isActiveLayerKey
        _items = New LinkedList(Of SdoShape)
        _keyItems = New Dictionary(Of Integer, LinkedListNode(Of SdoShape))
        _keyServer = New SdoKeyServer(_startKey)
        _startingPointShapeKeys = New SdoShapeKeyList
        _functionPointShapeKeys = New SdoShapeKeyList
        _lineTipConnectionInfoShapeKeys = New SdoShapeKeyList
    End Sub
    ''' <summary>
    ''' Takes Layers and Selection from the page, or Nothing for both when page is Nothing, and
    ''' always follows the page's active layer.
    ''' </summary>
    Public Sub New(ByVal page As SdoPage)
        Me.New(page, If(page Is Nothing, Nothing, page.Layers), If(page Is Nothing, Nothing, page.Selection), True)
    End Sub
#End Region
#Region "Serialize"
    ''' <summary>
    ''' Rebuilt with no page, so Root, Layers and Selection are Nothing until they are set.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        ' デシリアライズ
        Me.New(Nothing)
        ' Reads the "Items" entry written by GetObjectData: one byte array per shape, in drawing
        ' order. SerializationInfo.GetValue throws if the entry is missing. TryCast turns a value
        ' of another type into Nothing, which leaves the collection empty.
        Dim listData As List(Of Byte()) = TryCast(info.GetValue("Items", GetType(List(Of Byte()))), List(Of Byte()))
        If listData IsNot Nothing Then
            For i As Integer = 0 To listData.Count - 1
                ' Each byte array is decoded into a free-standing shape that does not belong to
                ' any collection yet.
                Dim serData As New SdoSerializeData(listData(i))
                Dim work As SdoShape = SdoShape.FromSerializeData(serData)
                ' Each shape is read into a temporary, then rebuilt through Add so it belongs
                ' to this collection under its saved key. Import then copies the rest,
                ' including the layer key.
                Dim target As SdoShape = Add(work.ShapeType, work.Key, -1)
                target.Import(work)
            Next
        End If
        ' Refreshing waits until every shape has been added, so each root is refreshed with the
        ' whole list in place rather than part way through.
        RefreshAll()
    End Sub
#End Region
#Region "Dispose"
    ''' <summary>
    ''' 解放処理をする
    ''' </summary>
    ''' <remarks>GC.SupperssFinalizeをCallすること</remarks>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The body runs only on the first call. It drops every reference the collection holds and
        ' does not dispose the shapes themselves.
        If Not Me._isDisposed Then
            If disposing Then
            End If
            ' Once these are Nothing, enumeration and most members throw NullReferenceException.
            ' So DisposeItems must run before Dispose if the shapes are also to be disposed.
            Me._items = Nothing
            Me._keyItems = Nothing
            Me._keyServer = Nothing
            Me._startingPointShapeKeys = Nothing
            Me._functionPointShapeKeys = Nothing
            Me._lineTipConnectionInfoShapeKeys = Nothing
            Me._layers = Nothing
            Me._selection = Nothing
            Me._page = Nothing
            Me._isDisposed = True
        End If
    End Sub
    ''' <summary>
    ''' Public entry of the dispose pattern: releases through Dispose(True), then tells the runtime
    ''' that no finalization is needed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        ' ガベージコレクタに、GC.Collect()が呼ばれた時点での オブジェクトの状態に整理する作業をさせる。
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>含まれるオブジェクトを全て解放する</summary>
    Public Sub DisposeItems()
        ' Each shape is disposed but stays in the list, so Count and enumeration still see it
        ' until Clear or Remove takes it out.
        For Each item As SdoShape In Me
            item.Dispose()
        Next
    End Sub
#End Region
#Region "IEnumerable(Of SdoShape)"
    ''' <summary>
    ''' Enumerates in drawing order, from the shape painted first to the top one. The LinkedList
    ''' enumerator throws InvalidOperationException if the list changes during the loop, which is
    ''' why RemoveAll and LoadXml collect shapes first and remove them afterwards.
    ''' </summary>
    Public Overridable Function GetEnumerator() As IEnumerator(Of SdoShape) Implements System.Collections.Generic.IEnumerable(Of SdoShape).GetEnumerator
        Return Me._items.GetEnumerator
    End Function
    ''' <summary>
    ''' The non-generic form required by IEnumerable; it returns the same list enumerator.
    ''' </summary>
    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me._items.GetEnumerator
    End Function
#End Region
#Region "Property"
    ''' <summary>
    ''' Nothing when the collection has no page, as after deserialization.
    ''' </summary>
    Public ReadOnly Property Root() As SdoRoot
        Get
            Return If(Me._page Is Nothing, Nothing, Me._page.Root)
        End Get
    End Property
    ''' <summary>
    ''' The setter is Friend, so only code in this assembly can attach a page, for example to a
    ''' collection deserialized without one.
    ''' </summary>
    Public Property Page() As SdoPage
        Get
            Return Me._page
        End Get
        Friend Set(ByVal value As SdoPage)
            Me._page = value
        End Set
    End Property
    '***** ページアクティブレイヤーキー取得 *****
    Public ReadOnly Property ActiveLayerKey() As Integer
        Get
            ' -1 when this collection does not follow the page's active layer, or has no page.
            Dim actkey As Integer = -1
            If Me._isActiveLayerKey Then
                If Me.Page IsNot Nothing Then
                    ' The page owns the active layer; this collection keeps no copy, so a change
                    ' on the page shows here at once.
                    actkey = Me.Page.ActiveLayerKey
                End If
            End If
            Return actkey
        End Get
    End Property
    '***** レイヤーコレクション取得 *****
    Public Property Layers() As SdoLayerCollection
        Get
            ' Returned as given at construction or set later. It is not derived from Page, so the
            ' two are set independently.
            Return _layers
        End Get
        Friend Set(ByVal value As SdoLayerCollection)
            Me._layers = value
        End Set
    End Property
    ''' <summary>
    ''' There is no setter, so a collection built without a selection, such as a deserialized one,
    ''' keeps Nothing here.
    ''' </summary>
    Public ReadOnly Property Selection() As SdoShapeSelection
        Get
            Return Me._selection
        End Get
    End Property
#End Region
#Region "Search"

    ''' <summary>レイヤーキー毎のシェイプの数を取得する</summary>
    Public Function GetCountOfLayerKeys() As Dictionary(Of Integer, Integer)
        ' Example: shapes on layers 1, 1 and 4 give {1: 2, 4: 1}.
        Dim counts As New Dictionary(Of Integer, Integer)
        For Each shp As SdoShape In Me
            ' Layers with no shapes do not appear in the result, so a caller indexing the
            ' dictionary with such a layer gets KeyNotFoundException.
            If counts.ContainsKey(shp.LayerKey) Then
                counts(shp.LayerKey) += 1
            Else
                counts.Add(shp.LayerKey, 1)
            End If
        Next
        Return counts
    End Function
    ''' <summary>レイヤーキー毎のシェイプの数を取得する</summary>
    Public Function GetCountOfLayerKey(ByVal layerKey As Integer) As Integer
        ' A full scan on every call. An unknown layer key gives 0.
        Dim cnt As Integer = 0
        For Each shp As SdoShape In Me
            If shp.LayerKey = layerKey Then
                cnt += 1
            End If
        Next
        Return cnt
    End Function
    ''' <summary>同一レイヤー内で指定した種類以外のシェイプが存在するかを確認する</summary>
    Public Function IsOtherContains(ByVal shapeType As SdoShapeTypes, ByVal layer As SdoLayer) As Boolean
        ' Stops at the first shape of another type. An empty collection, or a layer whose shapes
        ' are all of shapeType, gives False.
        Dim ret As Boolean = False
        For Each shp As SdoShape In Me
            ' A Nothing layer means every layer is checked.
            If (layer Is Nothing) OrElse shp.LayerKey = layer.Key Then
                If shp.ShapeType <> shapeType Then
                    ret = True
                    Exit For
                End If
            End If
        Next
        Return ret
    End Function
#End Region
#Region "Contains"
    ''' <summary>キーの存在を調べる</summary>
    Public Overridable Function Contains(ByVal item As SdoShape) As Boolean
        ' Matches by key only, so another shape object carrying the same Key also counts as
        ' contained. item must not be Nothing.
        Return Me._keyItems.ContainsKey(item.Key)
    End Function
    ''' <summary>キーの存在を調べる</summary>
    Public Overridable Function Contains(ByVal key As Integer) As Boolean
        ' Used by Remove and by the key-list loops to avoid the KeyNotFoundException that Item
        ' throws for an unknown key.
        Return Me._keyItems.ContainsKey(key)
    End Function

#End Region
#Region "Create"
    ''' <summary>キーを生成する、keyを指定するとそのキーを登録する</summary>
    Public Overridable Function CreateKey(Optional ByVal key As Integer = -1) As Integer
        ' -1 is the "generate" marker, so it can never be requested as an explicit key.
        If key = -1 Then
            ' In both branches the value returned is the key the new shape will carry.
            key = Me._keyServer.Create
        Else
            Me._keyServer.Regist(key)
        End If
        Return key
    End Function
#End Region
#Region "RegistShape"
    ''' <summary>
    ''' The node is appended, so the new shape is drawn last and sits on top. The key must be
    ''' unused; Dictionary.Add throws on a duplicate.
    ''' </summary>
    Public Sub Add(ByVal shape As SdoShape)
        ' AddLast returns the new node, and the dictionary stores that node, so later lookups by
        ' key land straight on it.
        Me._keyItems.Add(shape.Key, Me._items.AddLast(shape))
        ' Registers the key even when CreateKey already did, so a shape the caller built with its
        ' own key also reserves that key.
        Me._keyServer.Regist(shape.Key)
    End Sub
#End Region
#Region "Shape追加"
    ''' <summary>
    ''' key -1 asks the key server for a new key; any other key is registered as given.
    ''' </summary>
    Public Overridable Function Add(ByVal shapeType As SdoShapeTypes, Optional ByVal key As Integer = -1, Optional ByVal layerKey As Integer = -1) As SdoShape
        ' The key is taken from CreateKey before the shape exists, then whatever CreateShape
        ' currently points to builds it. Replacing the delegate therefore changes what every
        ' Add(shapeType) call builds, including deserialization, XML loading, copying and Import.
        Dim shp As SdoShape = SdoShapeCollection.CreateShape(Me, shapeType, Me.CreateKey(key), layerKey)
        Me.Add(shp)
        Return shp
    End Function
    ''' <summary>シェイプ生成デリゲート</summary>
    Public Delegate Function CreateShapeDelegate(ByVal shapes As SdoShapeCollection, ByVal shapeType As SdoShapeTypes, ByVal key As Integer, ByVal layerKey As Integer) As SdoShape
    ''' <summary>シェイプデリゲート</summary>
    <NonSerialized()> _
    Public Shared CreateShape As CreateShapeDelegate = AddressOf SdoShapeCollection.CreateShapeStandard
    ''' <summary>
    ''' Puts CreateShapeStandard back after a custom delegate was installed.
    ''' </summary>
    Public Shared Sub ResetCreateShapeDelegate()
        SdoShapeCollection.CreateShape = AddressOf SdoShapeCollection.CreateShapeStandard
    End Sub
    ''' <summary>
    ''' An unlisted type returns Nothing, which Add cannot register.
    ''' </summary>
    Public Shared Function CreateShapeStandard(ByVal shapes As SdoShapeCollection, ByVal shapeType As SdoShapeTypes, ByVal key As Integer, ByVal layerKey As Integer) As SdoShape
        Dim shp As SdoShape = Nothing
        ' One case per shape type, each passing the collection, key and layer key straight to the
        ' shape's constructor.
        Select Case shapeType
            Case SdoShapeTypes.線分
                shp = New SdoLineShape(shapes, key, layerKey)
            Case SdoShapeTypes.円弧
                shp = New SdoArcShape(shapes, key, layerKey)
            Case SdoShapeTypes.スプライン
                shp = New SdoSplineShape(shapes, key, layerKey)
            Case SdoShapeTypes.ポリライン
                shp = New SdoPolylineShape(shapes, key, layerKey)
            Case SdoShapeTypes.直角ポリライン
                shp = New SdoRightAnglePolylineShape(shapes, key, layerKey)
            Case SdoShapeTypes.長方形
                shp = New SdoRectangleShape(shapes, key, layerKey)
            Case SdoShapeTypes.円
                shp = New SdoCircleShape(shapes, key, layerKey)
            Case SdoShapeTypes.楕円
                shp = New SdoEllipseShape(shapes, key, layerKey)
            Case SdoShapeTypes.点
                shp = New SdoPointShape(shapes, key, layerKey)
            Case SdoShapeTypes.図面間表示位置同期点
                shp = New SdoStartingPointShape(shapes, key, layerKey)
            Case SdoShapeTypes.領域
                shp = New SdoRegionShape(shapes, key, layerKey)
            Case SdoShapeTypes.テキスト
                shp = New SdoTextShape(shapes, key, layerKey)
            Case SdoShapeTypes.イメージ
                shp = New SdoImageShape(shapes, key, layerKey)
            Case SdoShapeTypes.グループ
                shp = New SdoGroupShape(shapes, key, layerKey)
        End Select
        Return shp
    End Function
#End Region
#Region "再生成"
    ''' <summary>シェイプを再生成する</summary>
    Public Function RecreateShape(ByVal oldShape As SdoShape, ByVal newShapeType As SdoShapeTypes) As SdoShape
        ' LinkedList.Find compares from the first node onward, so the cost grows with the position
        ' of oldShape.
        Dim newShape As SdoShape = Nothing
        Dim lln As LinkedListNode(Of SdoShape) = Me._items.Find(oldShape)
        ' When oldShape is not in the list, nothing changes and Nothing is returned.
        If lln IsNot Nothing Then
            ' The new shape gets the old key and layer key but none of the old shape's other data;
            ' the caller has to copy that if it is needed.
            newShape = SdoShapeCollection.CreateShape(Me, newShapeType, oldShape.Key, oldShape.LayerKey)
            ' The node stays in place, so drawing order is kept and the dictionary entry for the
            ' key now yields the new shape. The old shape is not disposed, and its key stays in
            ' the three key lists.
            lln.Value = newShape
        End If
        Return newShape
    End Function
#End Region
#Region "Xmlからの追加"
    Public Overridable Function Add(ByVal parent As System.Xml.XmlElement, ByVal args As SdoReadXmlIOArgs) As SdoShape
        ' The saved Key is reused, so parent, child and connection keys read from the file refer
        ' to the same shapes; LoadXml below then checks child keys against Contains.
        Dim shapeType As SdoShapeTypes = CType(XmlTools.GetAttributeValueInteger(parent, "ShapeType"), SdoShapeTypes)
        Dim key As Integer = XmlTools.GetAttributeValueInteger(parent, "Key")
        ' The shape is created on layer -1, and only afterwards does LoadXml read the element into
        ' it.
        Dim shp As SdoShape = Add(shapeType, key, -1)
        shp.LoadXml(parent, args)
        Return shp
    End Function
#End Region
#Region "AddLine"
    Public Function AddLine(ByVal p1 As SdoPoint, ByVal p2 As SdoPoint, Optional ByVal layerKey As Integer = -1) As SdoLineShape
        Return AddLine(p1.X, p1.Y, p2.X, p2.Y, layerKey)
    End Function
    Public Function AddLine(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, Optional ByVal layerKey As Integer = -1) As SdoLineShape
        ' The shape joins the collection before its vertexes are set, and Refresh runs once both
        ' endpoints are in. Example: (0,0) to (10,5) gives vertexes [(0,0),(10,5)] on an open
        ' line.
        Dim shp As New SdoLineShape(Me, Me.CreateKey, layerKey) : Me.Add(shp)
        With shp
            .Closed = False
            .Vertexes.Clear()
            .Vertexes.Add(x1, y1)
            .Vertexes.Add(x2, y2)
            .Refresh()
        End With
        Return shp
    End Function
#End Region
#Region "AddArc"
    ''' <summary>
    ''' The angles are taken from the centre towards each point, while radius is passed on as given,
    ''' so the stored points need not lie on that circle.
    ''' </summary>
    Public Function AddArc(ByVal center As SdoPoint, ByVal radius As Double, ByVal startPoint As SdoPoint, ByVal endPoint As SdoPoint, Optional ByVal layerKey As Integer = -1) As SdoArcShape
        Dim startAngle As Double = SdoTools.GetLineAngle(center, startPoint)
        Dim endAngle As Double = SdoTools.GetLineAngle(center, endPoint)
        Return AddArc(center, radius, startAngle, endAngle, startPoint, endPoint, layerKey)
    End Function
    ''' <summary>
    ''' The endpoints are computed on the circle at the given angles, so on this path the points and
    ''' angles always agree.
    ''' </summary>
    Public Function AddArc(ByVal center As SdoPoint, ByVal radius As Double, ByVal startAngle As Double, ByVal endAngle As Double, Optional ByVal layerKey As Integer = -1) As SdoArcShape
        Dim startPoint As SdoPoint = SdoTools.GetCircleOnPoint(center, radius, startAngle)
        Dim endPoint As SdoPoint = SdoTools.GetCircleOnPoint(center, radius, endAngle)
        Return AddArc(center, radius, startAngle, endAngle, startPoint, endPoint, layerKey)
    End Function
    ''' <summary>
    ''' Both public overloads end here, so an arc always stores its two endpoints as vertexes and
    ''' its angles separately.
    ''' </summary>
    Private Function AddArc(ByVal center As SdoPoint, ByVal radius As Double, ByVal startAngle As Double, ByVal endAngle As Double, ByVal startPoint As SdoPoint, ByVal endPoint As SdoPoint, Optional ByVal layerKey As Integer = -1) As SdoArcShape
        Dim shp As New SdoArcShape(Me, Me.CreateKey, layerKey) : Me.Add(shp)
        With shp
            .Radius = radius
            .Center = center
            ' Arcs start unfilled and open.
            .FillColor = Color.Empty
            .Closed = False
            .Vertexes.Clear()
            .Vertexes.Add(startPoint)
            .Vertexes.Add(endPoint)
            .StartAngle = startAngle
            .EndAngle = endAngle
            .Refresh()
        End With
        Return shp
    End Function
#End Region
#Region "AddSpline"
    ''' <summary>
    ''' Returns an empty spline that is already in the collection; the caller adds the vertexes and
    ''' refreshes.
    ''' </summary>
    Public Function AddSpline(Optional ByVal layerKey As Integer = -1) As SdoSplineShape
        Dim shp As New SdoSplineShape(Me, Me.CreateKey, layerKey) : Me.Add(shp)
        Return shp
    End Function
#End Region
#Region "AddPolyline"
    Public Function AddPolyline(Optional ByVal layerKey As Integer = -1) As SdoPolylineShape
        Dim shp As New SdoPolylineShape(Me, Me.CreateKey, layerKey) : Me.Add(shp)
        Return shp
    End Function
    ''' <summary>
    ''' Unlike the other Add methods, the vertexes, the Closed flag and Refresh are applied before
    ''' the shape joins the collection.
    ''' </summary>
    Public Function AddPolyline(ByVal points As SdoPointCollection, ByVal isClosed As Boolean, Optional ByVal layerKey As Integer = -1) As SdoPolylineShape
        Dim shp As New SdoPolylineShape(Me, Me.CreateKey, layerKey)
        shp.Vertexes.Import(points)
        shp.Closed = isClosed
        shp.Refresh()
        Me.Add(shp)
        Return shp
    End Function
#End Region
#Region "AddRightAnglePolylineShape"
    ''' <summary>山型のポリラインシェイプを作成する</summary>
    Public Function AddRightAnglePolylineShape(Optional ByVal layerKey As Integer = -1) As SdoPolylineShape
        ' The return type is SdoPolylineShape, so callers need a cast to reach
        ' SdoRightAnglePolylineShape members.
        Dim shp As New SdoRightAnglePolylineShape(Me, Me.CreateKey, layerKey) : Me.Add(shp)
        Return shp
    End Function
#End Region
#Region "AddRectangle"
    Public Function AddRectangle(ByVal p1 As SdoPoint, ByVal p2 As SdoPoint, Optional ByVal layerKey As Integer = -1) As SdoRectangleShape
        Return AddRectangle(p1.X, p1.Y, p2.X, p2.Y, layerKey)
    End Function
    Public Function AddRectangle(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, Optional ByVal layerKey As Integer = -1) As SdoRectangleShape
        Dim shp As New SdoRectangleShape(Me, Me.CreateKey, layerKey) : Me.Add(shp)
        With shp
            ' The pin is the centre of the box spanned by the two corners, and Width and Height
            ' are its sides. Example: corners (2,0) and (10,4) give pin (6,2), width 8 and height
            ' 4.
            Dim rect As New SdoRectRegion(x1, y1, x2, y2)
            rect.Optimize()
            .PinTypeDirect = SdoShapePinTypes.CenterMiddle
            .PinDirect = rect.Center
            .Width = rect.Width
            .Height = rect.Height
            .FillColor = Color.Empty
            .Closed = True
            .Refresh()
        End With
        Return shp
    End Function
#End Region
#Region "AddCircle"
    Public Function AddCircle(ByVal center As SdoPoint, ByVal radius As Double, Optional ByVal layerKey As Integer = -1) As SdoCircleShape
        Return AddCircle(center.X, center.Y, radius, layerKey)
    End Function
    ''' <summary>
    ''' The pin type is set before Center and Radius, and Refresh runs after all of them.
    ''' </summary>
    Public Function AddCircle(ByVal centerX As Double, ByVal centerY As Double, ByVal radius As Double, Optional ByVal layerKey As Integer = -1) As SdoCircleShape
        Dim shp As New SdoCircleShape(Me, Me.CreateKey, layerKey) : Me.Add(shp)
        With shp
            .PinTypeDirect = SdoShapePinTypes.CenterMiddle
            .Center = New SdoPoint(centerX, centerY)
            .Radius = radius
            .FillColor = Color.Empty
            .Closed = True
            .Refresh()
        End With
        Return shp
    End Function
#End Region
#Region "AddEllipse"
    Public Function AddEllipse(ByVal p1 As SdoPoint, ByVal p2 As SdoPoint, Optional ByVal layerKey As Integer = -1) As SdoEllipseShape
        Return AddEllipse(p1.X, p1.Y, p2.X, p2.Y, layerKey)
    End Function
    Public Function AddEllipse(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, Optional ByVal layerKey As Integer = -1) As SdoEllipseShape
        Dim shp As New SdoEllipseShape(Me, Me.CreateKey, layerKey) : Me.Add(shp)
        With shp
            ' Same layout as AddRectangle: the ellipse fills the box between the two corners and
            ' is centred on its middle.
            Dim rect As New SdoRectRegion(x1, y1, x2, y2)
            rect.Optimize()
            .PinTypeDirect = SdoShapePinTypes.CenterMiddle
            .PinDirect = rect.Center
            .Width = rect.Width
            .Height = rect.Height
            .FillColor = Color.Empty
            .Closed = True
            .Refresh()
        End With
        Return shp
    End Function
#End Region
#Region "AddPoint"
    Public Function AddPoint(ByVal p As SdoPoint, Optional ByVal layerKey As Integer = -1) As SdoPointShape
        Return AddPoint(p.X, p.Y, layerKey)
    End Function
    ''' <summary>
    ''' A point shape is open and carries only its Center.
    ''' </summary>
    Public Function AddPoint(ByVal x As Double, ByVal y As Double, Optional ByVal layerKey As Integer = -1) As SdoPointShape
        Dim shp As New SdoPointShape(Me, Me.CreateKey, layerKey) : Me.Add(shp)
        With shp
            .Center = New SdoPoint(x, y)
            .Closed = False
            .Refresh()
        End With
        Return shp
    End Function
#End Region
#Region "図面間表示位置同期点"
    Public Function AddStartingPoint(ByVal p As SdoPoint, Optional ByVal layerKey As Integer = -1) As SdoStartingPointShape
        Return AddStartingPoint(p.X, p.Y, layerKey)
    End Function
    Public Function AddStartingPoint(ByVal x As Double, ByVal y As Double, Optional ByVal layerKey As Integer = -1) As SdoStartingPointShape
        ' Starting points are open, pinned at their middle and drawn in red.
        Dim shp As New SdoStartingPointShape(Me, Me.CreateKey, layerKey) : Me.Add(shp)
        With shp
            .Center = New SdoPoint(x, y)
            .PinType = SdoShapePinTypes.CenterMiddle
            .Closed = False
            .LineColor = Color.Red
            .Refresh()
        End With
        Return shp
    End Function
#End Region
#Region "AddRegion"
    Public Function AddRegion(ByVal region As SdoRegion, Optional ByVal layerKey As Integer = -1) As SdoRegionShape
        ' Passes the region's outline, hole array and hole count on unchanged.
        Return AddRegion(region.Points, region.ChildPoints, region.ChildPointCount, layerKey)
    End Function
    Public Function AddRegion(ByVal vertexes As SdoPointCollection, _
            ByVal vertexesChilds As SdoPointCollection(), ByVal vertexesChildCount As Integer, _
            Optional ByVal layerKey As Integer = -1) As SdoRegionShape

        Dim shp As New SdoRegionShape(Me, Me.CreateKey, layerKey) : Me.Add(shp)
        With shp
            '表示関連
            .PinType = SdoShapePinTypes.LeftBottom
            ' The pin is the vertex nearest the first corner of the optimized bounding box.
            ' With no vertex found, the pin is left as it was.
            Dim pinIndex As Integer
            With vertexes
                Dim rect As SdoRectRegion = vertexes.GetRectRegion
                rect = rect.ToOptimize
                pinIndex = .GetNearPointIndex(rect.ToPoint1)
            End With
            If 0 <= pinIndex Then
                .PinDirect = vertexes.Item(pinIndex)
            End If
            ' Regions are drawn without an outline and filled with blue at alpha 128, so shapes
            ' below show through. Size and aspect are locked, while moving stays allowed.
            .LineColor = Color.Empty
            .LineStyle = Drawing2D.DashStyle.Solid
            .LineWidth = 0.0F
            .FillColor = Color.FromArgb(128, Color.Blue)
            .Closed = True
            .SizeLocked = True
            .MoveLocked = False
            .AspectLocked = True
            '領域
            .Vertexes.Clear()
            ' Outline and holes are emptied first, so the shape ends up with exactly the data
            ' passed in.
            .VertexesChildsClear()
            .Vertexes.Import(vertexes)
            ' Only the first vertexesChildCount holes are read, so vertexesChilds must have at
            ' least that many entries.
            For i As Integer = 0 To vertexesChildCount - 1
                ' Each hole's points are copied one at a time into hole index i.
                For ChildIndex As Integer = 0 To vertexesChilds(i).Count - 1
                    .VertexesChildAdd(i, _
                        vertexesChilds(i).Item(ChildIndex).X, _
                        vertexesChilds(i).Item(ChildIndex).Y)
                Next
            Next
            ' Refresh runs once, after the outline and all holes are set.
            .Refresh()
        End With
        Return shp
    End Function
#End Region
#Region "AddText"
    Public Function AddText(ByVal p As SdoPoint, ByVal text As String, Optional ByVal layerKey As Integer = -1) As SdoTextShape
        Return AddText(p.X, p.Y, text, layerKey)
    End Function
    ''' <summary>
    ''' The pin is set to the given point before Text, and Refresh runs after both.
    ''' </summary>
    Public Function AddText(ByVal x As Double, ByVal y As Double, ByVal text As String, Optional ByVal layerKey As Integer = -1) As SdoTextShape
        Dim shp As New SdoTextShape(Me, Me.CreateKey, layerKey) : Me.Add(shp)
        With shp
            .Pin = New SdoPoint(x, y)
            .Text = text
            .Refresh()
        End With
        Return shp
    End Function
#End Region
#Region "AddImage"
    Public Function AddImage(ByVal location As SdoPoint, ByVal image As Image, _
        Optional ByVal layerKey As Integer = -1) As SdoImageShape

        ' The image's pixel width and height are used directly as the world size.
        Return AddImage(location, New SdoSize(image.Width, image.Height), image, layerKey)
    End Function
    Public Function AddImage(ByVal location As SdoPoint, ByVal size As SdoSize, ByVal image As Image, _
        Optional ByVal layerKey As Integer = -1) As SdoImageShape

        ' The image is pinned at location with a LeftBottom pin type and sized from size. Example:
        ' location (5,5) with size 100×50 gives Width 100, Height 50 and the pin at (5,5).
        Dim shp As New SdoImageShape(Me, Me.CreateKey, layerKey) : Me.Add(shp)
        With shp
            '表示関連
            Dim rect As New SdoRectRegion(location.X, location.Y, location.X + size.Width, location.Y + size.Height)
            rect.Optimize()
            .PinTypeDirect = SdoShapePinTypes.LeftBottom
            .PinDirect = location
            .Width = size.Width
            .Height = size.Height
            .LineColor = Color.Empty
            .FillColor = Color.Empty
            .Closed = True
            .Image = image
            .Refresh()
        End With
        Return shp
    End Function
    Public Function AddImage(ByVal location As SdoPoint, _
        ByVal divideImage As SdoDivideImage, Optional ByVal layerKey As Integer = -1) As SdoImageShape

        ' The world size is taken from the divided image's Width and Height.
        Return AddImage(location, New SdoSize(divideImage.Width, divideImage.Height), divideImage, layerKey)
    End Function
    Public Function AddImage(ByVal location As SdoPoint, ByVal size As SdoSize, _
         ByVal divideImage As SdoDivideImage, Optional ByVal layerKey As Integer = -1) As SdoImageShape

        ' Same steps as the Image overload, but divideImage is stored in DivideImage instead of
        ' Image.
        Dim shp As New SdoImageShape(Me, Me.CreateKey, layerKey) : Me.Add(shp)
        With shp
            '表示関連
            Dim rect As New SdoRectRegion(location.X, location.Y, location.X + size.Width, location.Y + size.Height)
            rect.Optimize()
            .PinTypeDirect = SdoShapePinTypes.LeftBottom
            .PinDirect = location
            .Width = size.Width
            .Height = size.Height
            .LineColor = Color.Empty
            .FillColor = Color.Empty
            .Closed = True
            .DivideImage = divideImage
            .Refresh()
        End With
        Return shp
    End Function
#End Region
#Region "Addグループ"
    Public Function AddGroup(ByVal childList As SdoShapeList, Optional ByVal layerKey As Integer = -1) As SdoGroupShape
        ' The group is added first, so it exists even when childList is Nothing or empty; it then
        ' stays in the collection with no children.
        Dim groupShape As New SdoGroupShape(Me, Me.CreateKey, layerKey) : Me.Add(groupShape)
        If (childList IsNot Nothing) AndAlso (childList.Count <> 0) Then
            'グループにする
            Me.SetGroup(groupShape, childList)
        End If
        Return groupShape
    End Function
    ''' <summary>指定されたシェイプをグループにする</summary>
    Public Sub SetGroup(ByVal item As SdoGroupShape, ByVal childList As SdoShapeList)
        ' A non-group item, or a Nothing or empty child list, leaves item untouched.
        If item.ShapeType <> SdoShapeTypes.グループ Then Return
        If childList Is Nothing OrElse childList.Count = 0 Then Return
        '矩形及び領域の算出
        Dim isRect As Boolean = False
        ' InitMaxMin starts the box at inverted extremes, so the first child that is counted sets
        ' all four sides.
        Dim rect As New SdoRectRegion
        rect.InitMaxMin()
        For Each shp As SdoShape In childList
            With shp
                ' ParentAsync children do not shape the box, but they still become children in the
                ' loop below.
                If Not .ParentAsync Then
                    If .RectRegion.X1 < rect.X1 Then
                        rect.X1 = .RectRegion.X1
                    End If
                    If .RectRegion.Y1 < rect.Y1 Then
                        rect.Y1 = .RectRegion.Y1
                    End If
                    If .RectRegion.X2 > rect.X2 Then
                        rect.X2 = .RectRegion.X2
                    End If
                    If .RectRegion.Y2 > rect.Y2 Then
                        rect.Y2 = .RectRegion.Y2
                    End If
                    isRect = True
                End If
            End With
        Next
        With item
            '表示関連設定
            .PinType = SdoShapePinTypes.CenterMiddle
            ' The pin is the centre of the children's box. Children spanning x 2..10 and y
            ' 0..4 give width 8, height 4 and pin (6,2). If every child is ParentAsync, the
            ' group gets zero size at the origin.
            If isRect Then
                .Width = rect.X2 - rect.X1
                .Height = rect.Y2 - rect.Y1
                .Pin = New SdoPoint(rect.X1 + .Width / 2.0R, rect.Y1 + .Height / 2.0R)
            Else
                .Width = 0.0R : .Height = 0.0R
                .Pin = New SdoPoint(0.0R, 0.0R)
            End If
            .LineColor = Color.Empty
            .FillColor = Color.Empty
            .Closed = True
            'グループへの追加
            For Each cshp As SdoShape In childList
                ' Every child in childList, ParentAsync or not, takes this group's key as parent
                ' and is appended to its child list; child keys already there are kept.
                cshp.ParentShapeKey = item.Key
                item.ChildShapeKeys.Add(cshp.Key)
            Next
            ' Refresh runs only after all children are attached.
            item.Refresh()
        End With

    End Sub
#End Region
#Region "シェイプコピー"
    ''' <summary>シェイプリストを追加（コピー）する</summary>
    Public Function AddShapeCopy(ByVal sourceShape As SdoShape, Optional ByVal destLayer As SdoLayer = Nothing, Optional ByRef addedLayerList As List(Of SdoLayer) = Nothing, Optional ByVal isAllChildCopy As Boolean = True) As SdoShapeList
        ' With isAllChildCopy the source is copied together with all its descendants, source
        ' first. Without it only the source is copied, and AddShapesCopy then drops its child keys
        ' because they have no copies.
        Dim sourceShapes As SdoShapeList = Nothing
        If isAllChildCopy Then
            sourceShapes = sourceShape.GetAllChildShapeList
            sourceShapes.Insert(0, sourceShape) '自身を先頭に追加
        Else
            sourceShapes = New SdoShapeList
            sourceShapes.Add(sourceShape)
        End If
        Return Me.AddShapesCopy(sourceShapes, destLayer, addedLayerList)
    End Function
    ''' <summary>シェイプリストを追加（コピー）する</summary>
    Public Function AddShapesCopy(ByVal sourceShapes As IEnumerable(Of SdoShape), _
        Optional ByVal destLayer As SdoLayer = Nothing, _
        Optional ByRef addedLayerList As List(Of SdoLayer) = Nothing) As SdoShapeList

        ' The copies are listed in the same order as the sources.
        Dim destShapes As New SdoShapeList
        ' addedLayerList is always replaced, so a list passed in is never appended to.
        addedLayerList = New List(Of SdoLayer)
        Dim sourceLayers As SdoLayerCollection = Nothing
        ' destLayers maps a layer Text to its destination layer. It stays Nothing unless no
        ' destLayer is given, this collection has a page, and at least one source shape has a
        ' page.
        Dim destLayers As Dictionary(Of String, SdoLayer) = Nothing

        'コピー先のレイヤが無い場合はシェイプに対応するレイヤのみコピー
        If (destLayer Is Nothing) AndAlso (Me._page IsNot Nothing) Then
            '対象シェイプのレイヤを求める
            For Each shp As SdoShape In sourceShapes
                ' Shapes whose collection has no page contribute no layer.
                If shp.OwnerCollection.Page IsNot Nothing Then
                    If sourceLayers Is Nothing Then
                        ' The layer list of the first page-owned source shape is the one
                        ' walked below.
                        sourceLayers = shp.OwnerCollection.Page.Layers
                    End If
                    Dim slayer As SdoLayer = shp.Layer
                    If destLayers Is Nothing Then
                        destLayers = New Dictionary(Of String, SdoLayer)
                    End If
                    ' Layers are matched by Text, so two source layers with the same text map to
                    ' one destination layer.
                    If Not destLayers.ContainsKey(slayer.Text) Then
                        destLayers.Add(slayer.Text, Nothing)
                    End If
                End If
            Next
        End If
        '対象シェイプのレイヤをコピー
        If (destLayers IsNot Nothing) AndAlso (sourceLayers IsNot Nothing) Then
            ' The walk follows the first source page's layer order, so newly created layers are
            ' added in that order.
            For Each slayer As SdoLayer In sourceLayers
                If destLayers.ContainsKey(slayer.Text) Then
                    ' An existing layer with the same Text is reused; only newly created
                    ' layers are reported in addedLayerList.
                    Dim dlayer As SdoLayer = Me._page.Layers.ItemOfText(slayer.Text)
                    If dlayer Is Nothing Then
                        ' A missing layer is created and takes the source layer's settings through
                        ' Import.
                        dlayer = Me._page.Layers.Add
                        dlayer.Import(slayer)
                        addedLayerList.Add(dlayer)
                    End If
                    destLayers(slayer.Text) = dlayer
                End If
            Next
        End If
        'シェイプのコピー
        Dim keyLink As New Dictionary(Of Integer, Integer)
        For Each sshp As SdoShape In sourceShapes
            '追加先シェイプのレイヤ取得
            Dim dlayer As SdoLayer = Nothing
            ' With matching in use, each copy goes to the layer found for its source layer's Text.
            ' Otherwise it goes to destLayer, then to the page's active layer, and to layer -1
            ' when neither exists.
            If destLayers IsNot Nothing Then
                dlayer = destLayers(sshp.Layer.Text)
            Else
                dlayer = destLayer
                If (dlayer Is Nothing) AndAlso (Me._page IsNot Nothing) Then
                    dlayer = Me._page.ActiveLayer
                End If
            End If
            ' No key is passed, so every copy gets a key from the key server rather than the
            ' source's. keyLink records the old key against the new one for the remapping below.
            Dim dshp As SdoShape = Me.Add(sshp.ShapeType, , If(dlayer IsNot Nothing, dlayer.Key, -1))
            destShapes.Add(dshp)
            ' Import also copies the source layer key, so the destination layer key chosen by
            ' Add is restored after it.
            Dim oldLayerKey As Integer = dshp.LayerKey
            dshp.Import(sshp)
            dshp.LayerKey = oldLayerKey
            ' Each source shape may appear only once; Dictionary.Add throws ArgumentException
            ' on a repeated key.
            keyLink.Add(sshp.Key, dshp.Key)
        Next
        'キーの変換
        For Each shp As SdoShape In destShapes
            '親シェイプキー
            If shp.ParentShapeKey <> -1 Then
                ' A parent outside the copied set becomes -1, so that copy turns into a root
                ' shape.
                If keyLink.ContainsKey(shp.ParentShapeKey) Then
                    shp.ParentShapeKey = keyLink(shp.ParentShapeKey)
                Else
                    shp.ParentShapeKey = -1
                End If
            End If
            '子シェイプキー
            If shp.ChildShapeKeys.Count <> 0 Then
                ' The old child keys are set aside, then the list is rebuilt with new keys, and
                ' children outside the copied set are dropped. Example: with 5→12 and 6→13 in
                ' keyLink, children {5, 7} become {12}.
                Dim bkChildKeys As New SdoShapeKeyList(shp.ChildShapeKeys)
                shp.ChildShapeKeys.Clear()
                For Each key As Integer In bkChildKeys
                    If keyLink.ContainsKey(key) Then
                        shp.ChildShapeKeys.Add(keyLink(key))
                    End If
                Next
            End If
            'ライントップ接続情報シェイプキー
            If shp.LineStartTipConnectionInfo IsNot Nothing Then
                ' A tip connected to a copied shape is pointed at the copy; a tip connected to a
                ' shape outside the set loses its connection.
                Dim key As Integer = shp.LineStartTipConnectionInfo.ConnectedShapeKey
                If keyLink.ContainsKey(key) Then
                    shp.LineStartTipConnectionInfo.ConnectedShapeKey = keyLink(key)
                Else
                    shp.LineStartTipConnectionInfo = Nothing
                End If
            End If
            If shp.LineEndTipConnectionInfo IsNot Nothing Then
                Dim key As Integer = shp.LineEndTipConnectionInfo.ConnectedShapeKey
                If keyLink.ContainsKey(key) Then
                    shp.LineEndTipConnectionInfo.ConnectedShapeKey = keyLink(key)
                Else
                    shp.LineEndTipConnectionInfo = Nothing
                End If
            End If
        Next
        ' Only roots are refreshed, as in RefreshAll.
        For Each shp As SdoShape In destShapes
            If shp.ParentShapeKey = -1 Then
                shp.Refresh(True)
            End If
        Next
        Return destShapes
    End Function
#End Region
#Region "Clear"
    ''' <summary>
    ''' Empties the list, the key index, the key server and all three key lists together, keeping
    ''' them in step. The shapes themselves are not disposed.
    ''' </summary>
    Public Overridable Sub Clear()
        Me._items.Clear()
        Me._keyItems.Clear()
        Me._keyServer.Clear()
        Me._startingPointShapeKeys.Clear()
        Me._functionPointShapeKeys.Clear()
        Me._lineTipConnectionInfoShapeKeys.Clear()
    End Sub
#End Region
#Region "Remove"
    ''' <summary>シェイプを削除する</summary>
    Public Overridable Sub Remove(ByVal shape As SdoShape, Optional ByVal childRemove As Boolean = True)
        ' Removes by the shape's key, so whatever shape holds that key here is the one removed.
        Me.Remove(shape.Key, childRemove)
    End Sub
    ''' <summary>キーを指定してシェイプを削除する</summary>
    Public Overridable Sub Remove(ByVal key As Integer, _
        Optional ByVal childRemove As Boolean = True)

        ' An unknown key does nothing, so removing the same key twice has no further effect.
        If Me.Contains(key) Then
            ' The shape is fetched before anything changes; its key then leaves the three key
            ' lists before the shape leaves the list.
            Dim item As SdoShape = Me.Item(key)
            '専用リストの削除
            Me._startingPointShapeKeys.Remove(key)
            Me._functionPointShapeKeys.Remove(key)
            Me._lineTipConnectionInfoShapeKeys.Remove(key)
            If childRemove Then
                ' Walking backwards keeps the remaining indexes valid if removing a child also
                ' shortens this list.
                For i As Integer = item.ChildShapeKeys.Count - 1 To 0 Step -1
                    ' The recursive call uses the default childRemove, so grandchildren go too.
                    ' Example: a group with children [4, 7], where 7 is a group holding 9, removes
                    ' 9 and 7, then 4, then the group itself.
                    Me.Remove(item.ChildShapeKeys(i))
                Next
            End If
            '親シェイプの設定
            item.ParentShape = Nothing
            'コレクションからの削除
            Me._items.Remove(Me._keyItems(key))
            ' The node was unlinked through its dictionary entry, so no search was needed; the
            ' entry itself is removed last.
            Me._keyItems.Remove(key)
        End If
    End Sub

#End Region
#Region "RemovelAll"
    ''' <summary>レイヤキーを指定して全てのシェイプを削除する</summary>
    Public Overridable Sub RemoveAll(ByVal layerKey As Integer)
        ' Keys are collected first, so removing shapes does not change the list being walked.
        For Each key As Integer In Me.GetLayerShapeKeys(layerKey)
            Me.Remove(key)
        Next
    End Sub
#End Region
#Region "GetLayerShapeList"
    ''' <summary>レイヤに含まれるシェイプ一覧を取得する</summary>
    Public Function GetLayerShapeKeys(ByVal layerKey As Integer) As SdoShapeKeyList
        ' Keys come out in drawing order; a layer with no shapes gives an empty list.
        Dim lst As New SdoShapeKeyList
        For Each shp As SdoShape In Me._items
            If shp.LayerKey = layerKey Then
                lst.Add(shp.Key)
            End If
        Next
        Return lst
    End Function
    ''' <summary>レイヤに含まれるシェイプ一覧を取得する</summary>
    Public Function GetLayerShapeList(ByVal layerKey As Integer) As SdoShapeList
        ' Same scan as GetLayerShapeKeys, but returns the shapes themselves.
        Dim lst As New SdoShapeList
        For Each shp As SdoShape In Me._items
            If shp.LayerKey = layerKey Then
                lst.Add(shp)
            End If
        Next
        Return lst
    End Function
#End Region
#Region "Item同期点"
    ''' <summary>
    ''' Throws KeyNotFoundException for an unknown key; TryItem returns Nothing instead.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal key As Integer) As SdoShape
        Get
            Return Me._keyItems(key).Value
        End Get
    End Property
    Public Function TryItem(ByVal key As Integer) As SdoShape
        ' An unknown key gives Nothing instead of the exception Item throws.
        Dim rtn As SdoShape = Nothing
        If Me._keyItems.ContainsKey(key) Then
            rtn = Me._keyItems(key).Value
        End If
        Return rtn
    End Function
#End Region
#Region "同じ領域を持つシェイプを取得する"
    ''' <summary>同じ領域を持つシェイプを取得する</summary>
    Public Function GetEqualRegionShapeList(ByVal vertexes As SdoPointCollection, _
        ByVal vertexesChilds As SdoPointCollection(), ByVal vertexesChildCount As Integer) As SdoShapeList
        Dim shapes As SdoShapeList = Nothing
        ' Walks from the top shape down, so matches are listed topmost first. With no match the
        ' result is Nothing, not an empty list.
        Dim llNode As LinkedListNode(Of SdoShape) = Me._items.Last
        Do While llNode IsNot Nothing
            With llNode.Value
                If .ShapeType = SdoShapeTypes.領域 Then
                    Dim area As SdoRegionShape = DirectCast(llNode.Value, SdoRegionShape)
                    ' Only region shapes are compared, using the same outline, hole array and hole
                    ' count that AddRegion takes.
                    If area.CompareRegion(vertexes, vertexesChilds, vertexesChildCount) Then
                        If shapes Is Nothing Then
                            shapes = New SdoShapeList
                        End If
                        shapes.Add(llNode.Value)
                    End If
                End If
            End With
            llNode = llNode.Previous
        Loop
        Return shapes
    End Function
#End Region
#Region "dp8　閉領域内部点指定自動検出"
#Region "CreateRegionVertexes"

    ''' <summary>2本のラインが重なっているかを判定する</summary>
    Private Shared Function CheckLineOverlap(ByVal l1 As SdoLine, ByVal l2 As SdoLine) As Boolean
        ' A thin wrapper so MergeLongLines can hand two SdoLine values to the point-based overlap
        ' test.
        Return SdoTools.LineOverlap(l1.P1, l1.P2, l2.P1, l2.P2)
    End Function
    ''' <summary>シェイプを構成する点リストから線のリストを作成する</summary>
    Private Function CreateLineList(ByVal shp As SdoShape) As List(Of SdoLine)
        ' Builds one edge for each pair of consecutive work points, plus the closing edge for
        ' Closed shapes, and skips zero-length edges. Example: three distinct points give two
        ' edges when open and three when closed.
        Dim lines As New List(Of SdoLine)
        With shp
            Dim StepCount As Integer = 1 '指定単位毎の間を結ぶラインを取得
            For i As Integer = 0 To .WorkDatas.Count - 1
                Dim p1Index As Integer = i
                Dim p2Index As Integer
                If p1Index < .WorkDatas.Count - 1 Then
                    p2Index = p1Index + StepCount
                Else
                    If .Closed Then
                        p2Index = 0
                    Else
                        Exit For
                    End If
                End If
                If Not .WorkDatas.Item(p1Index).Identical(.WorkDatas.Item(p2Index)) Then
                    Dim l As New SdoLine(.WorkDatas.Item(p1Index), .WorkDatas.Item(p2Index)) : lines.Add(l)
                    p1Index = p2Index
                End If
            Next i
        End With
        Return lines
    End Function
    ''' <summary>重複していない長線を取得する</summary>
    Public Shared Function MergeLongLines(ByVal sourceLines As List(Of SdoLine)) As List(Of SdoLine)
        '無駄線・同一線削除
        Dim l1 As New List(Of SdoLine)
        ' Reduces a pile of lines to one line per overlapping bundle. Exact duplicates and
        ' zero-length lines are removed, the rest are sorted, each ungrouped line gathers the
        ' lines overlapping it, and each group is replaced by one line between its farthest
        ' endpoints.
        Dim l1inexist As New Dictionary(Of String, String)
        For Each line As SdoLine In sourceLines
            ' A line from a point to itself is dropped here.
            If Not line.P1.Identical(line.P2) Then
                ' GetKey is the line's identity for duplicate removal, so a line seen before under
                ' the same key is dropped.
                Dim lineKey As String = line.GetKey
                If Not l1inexist.ContainsKey(lineKey) Then
                    l1inexist.Add(lineKey, Nothing)
                    l1.Add(line)
                End If
            End If
        Next
        ''長さでソート
        l1.Sort(AddressOf SdoLine.CompareLongLength)
        '重なっている線のリストの作成
        Dim ll As New List(Of List(Of SdoLine))
        Dim llinexist As New Dictionary(Of String, String)
        ' Each line not yet grouped starts a group and pulls in every ungrouped line that
        ' overlaps it. Overlap is tested against the group's first line only.
        For i As Integer = 0 To l1.Count - 1
            Dim key As String = l1(i).GetKey
            If Not llinexist.ContainsKey(key) Then
                'キーの登録
                llinexist.Add(key, Nothing)
                Dim addLineList As New List(Of SdoLine)
                '先頭の線を追加
                addLineList.Add(l1(i))
                For j As Integer = 0 To l1.Count - 1
                    ' Equals skips the line itself; the key test below also skips other lines that
                    ' share its key.
                    If l1(i).Equals(l1(j)) Then Continue For
                    Dim key2 As String = l1(j).GetKey
                    If Not llinexist.ContainsKey(key2) Then
                        If key <> key2 Then
                            If CheckLineOverlap(l1(i), l1(j)) Then
                                'キーの登録
                                llinexist.Add(key2, Nothing)
                                addLineList.Add(l1(j)) '重なっている線を追加
                            End If
                        End If
                    End If
                Next
                ll.Add(addLineList)
            End If
        Next
        Dim l2 As New List(Of SdoLine)
        '最も長い線のみ抽出
        For Each ol As List(Of SdoLine) In ll
            ' A group of one line is kept as it is.
            If ol.Count < 2 Then
                '1本の場合
                l2.Add(ol(0))
            Else
                '複数存在する場合
                Dim p1 As New SdoPoint(ol(0).P1)
                Dim p2 As New SdoPoint(ol(0).P2)
                ' p1 to p2 grows whenever an endpoint of another line in the group lies farther
                ' from the opposite end. Example: (0,0)-(4,0) with (3,0)-(8,0) starts at length 4;
                ' (8,0) is 8 from p1, so p2 becomes (8,0) and the result is (0,0)-(8,0).
                Dim lastLength As Double = SdoTools.GetPointDistance(p1, p2)
                For i As Integer = 1 To ol.Count - 1
                    Dim lp1 As SdoPoint = ol(i).P1
                    Dim lp2 As SdoPoint = ol(i).P2
                    Dim pointExists As Boolean = True
                    Dim length11 As Double = SdoTools.GetPointDistance(p1, lp1)
                    If length11 > lastLength Then
                        lastLength = length11
                        p2 = New SdoPoint(lp1)
                    End If
                    Dim length12 As Double = SdoTools.GetPointDistance(p1, lp2)
                    If length12 > lastLength Then
                        lastLength = length12
                        p2 = New SdoPoint(lp2)
                    End If
                    Dim length21 As Double = SdoTools.GetPointDistance(p2, lp1)
                    If length21 > lastLength Then
                        lastLength = length21
                        p1 = New SdoPoint(lp1)
                    End If
                    Dim length22 As Double = SdoTools.GetPointDistance(p2, lp2)
                    If length22 > lastLength Then
                        lastLength = length22
                        p1 = New SdoPoint(lp2)
                    End If
                Next
                l2.Add(New SdoLine(p1, p2)) '最も長い線をリストに追加
            End If
        Next
        Return l2
    End Function
    ''' <summary>交点で線を分割したリストを返す</summary>
    Public Shared Function DivideLines(ByVal lines As List(Of SdoLine)) As List(Of SdoLine)
        ''分割線一覧登録
        Dim listDivideLines As New List(Of SdoLine)
        ' Every line is checked against every other line, so the cost grows with the square of the
        ' line count.
        For Each line As SdoLine In lines
            Dim points As New SdoPointCollection
            For Each compareLine As SdoLine In lines
                If line.Equals(compareLine) Then
                    Continue For
                End If
                ' Lines that only meet end to end need no split. Overlapping lines have no
                ' single crossing point.
                If SdoTools.LineTipOnLineTip(line.P1, line.P2, compareLine.P1, compareLine.P2) Then
                    Continue For
                End If
                If SdoTools.LineOverlap(line.P1, line.P2, compareLine.P1, compareLine.P2) Then
                    Continue For
                End If
                ' ip receives the crossing only when GetLineIntersectPoint returns True.
                Dim ip As SdoPoint = Nothing
                '交点の取得
                If SdoTools.GetLineIntersectPoint(line.P1, line.P2, compareLine.P1, compareLine.P2, ip) Then
                    points.Add(ip)
                End If
            Next
            ' A line with no crossing is kept whole.
            If points.Count = 0 Then
                '交点が存在しない場合、自身を追加
                listDivideLines.Add(line)
            Else
                '交点が存在した場合、X昇順に整列し、ライン間に追加
                points.Sort(line.P1)
                points.Optimize()
                ' Example: (0,0)-(10,0) crossed at x = 3 and x = 7 gives (0,0)-(3,0),
                ' (3,0)-(7,0) and (7,0)-(10,0).
                listDivideLines.Add(New SdoLine(line.P1, points.Item(0)))
                For i As Integer = 0 To points.Count - 1
                    listDivideLines.Add(New SdoLine(points.Item(i), If(i < points.Count - 1, points.Item(i + 1), line.P2)))
                Next
            End If
        Next
        ''重複している線を除く。
        Dim listNewDivideLines As New Dictionary(Of String, SdoLine)
        For Each DivideLine As SdoLine In listDivideLines
            ' A crossing exactly at an endpoint yields a zero-length piece, which is dropped
            ' here.
            If DivideLine.P1.Identical(DivideLine.P2) Then
                Continue For
            End If
            Dim LineKey As String = DivideLine.GetKey
            If Not listNewDivideLines.ContainsKey(LineKey) Then
                listNewDivideLines.Add(LineKey, DivideLine)
            End If
        Next
        ' The count only shrinks when something was dropped, so the list is rebuilt only then.
        If listNewDivideLines.Count < listDivideLines.Count Then
            listDivideLines.Clear()
            listDivideLines.AddRange(listNewDivideLines.Values)
        End If
        Return listDivideLines
    End Function

    ''' <summary>
    ''' Builds the edge list from shapes on the layers in findLayerKeys whose layer is visible.
    ''' Only line-dimension shapes are used, leaving out regions and text. underShape is the
    ''' shape lowest in drawing order among those with an edge overlapping an outline or hole
    ''' edge. The ByRef outputs are reset first, so a False result leaves an empty outline and
    ''' Nothing.
    ''' </summary>
    Friend Function CreateRegionVertexes(ByVal InnerX As Double, ByVal InnerY As Double, _
        ByVal findLayerKeys As Integer(), _
        ByRef vertexes As SdoPointCollection, ByRef vertexesChilds As SdoPointCollection(), ByRef vertexesChildCount As Integer, _
        ByRef underShape As SdoShape) As Boolean
        '初期化
        vertexes = New SdoPointCollection
        ' An empty array, matching the hole count of 0.
        vertexesChilds = New SdoPointCollection() {}
        vertexesChildCount = 0
        underShape = Nothing

        '線分シェイプの取得
        Dim lst As New SdoShapeList
        ' Walked from the top shape down, so lst holds the candidates in reverse drawing order.
        Dim pos As LinkedListNode(Of SdoShape) = Me._items.Last
        Do While pos IsNot Nothing
            With pos.Value
                Dim isSearch As Boolean = False
                ' findLayerKeys must not be Nothing; Array.IndexOf throws
                ' ArgumentNullException on a null array.
                If (Array.IndexOf(findLayerKeys, .LayerKey) >= 0) Then
                    ' Shapes on a hidden layer are ignored even when their layer key is listed.
                    If .Layer.Visible Then
                        isSearch = True
                    End If
                End If
                If isSearch Then
                    ' Only shapes of Line dimension supply edges, and among them regions and text
                    ' are skipped.
                    Select Case .ShapeDimension
                        Case SdoShapeDimensions.Line
                            Select Case .ShapeType
                                Case SdoShapeTypes.領域, SdoShapeTypes.テキスト
                                    'skip
                                Case Else
                                    lst.Add(pos.Value)
                            End Select
                    End Select
                End If
            End With
            pos = pos.Previous
        Loop
        ' With no shape to take edges from there is nothing to trace, and the outputs stay as
        ' reset above.
        If lst.Count = 0 Then
            Return False
        End If
        ' Edges join consecutive WorkDatas points. The closing edge back to the first point is
        ' added only for Closed shapes, and zero-length edges are skipped.
        Dim lines As New List(Of SdoLine)
        For Each shp As SdoShape In lst
            With shp
                Dim StepCount As Integer = 1 '指定単位毎の間を結ぶラインを取得
                For i As Integer = 0 To .WorkDatas.Count - 1
                    Dim p1Index As Integer = i
                    Dim p2Index As Integer
                    If p1Index < .WorkDatas.Count - 1 Then
                        p2Index = p1Index + StepCount
                    Else
                        If .Closed Then
                            p2Index = 0
                        Else
                            Exit For
                        End If
                    End If
                    If Not .WorkDatas.Item(p1Index).Identical(.WorkDatas.Item(p2Index)) Then
                        Dim l As New SdoLine(.WorkDatas.Item(p1Index), .WorkDatas.Item(p2Index)) : lines.Add(l)
                        p1Index = p2Index
                    End If
                Next i
            End With
        Next
        ' The shared overload does the tracing and imports its outline into the fresh vertexes
        ' created above.
        Dim ret As Boolean = SdoShapeCollection.CreateRegionVertexes(InnerX, InnerY, lines, vertexes, vertexesChilds, vertexesChildCount)
        If ret Then
            '下側シェイプの検出
            Dim beforeShapeIndex As Integer = -1
            ' Caches GetZOrderPosition, which scans the whole list on every call.
            Dim shapeIndexes As New Dictionary(Of Integer, Integer)
            Dim isFind As Boolean = True
            ' The outline is turned into its edges, so that each shape edge can be tested for
            ' overlap with it.
            Dim vertexesLines As List(Of SdoLine) = vertexes.ToPolygonLineList
            ' A shape touching the outline in several places is costed once, because shapeIndexes
            ' keeps its position after the first lookup.
            For Each shp As SdoShape In lst
                '外枠領域
                For Each skl As SdoLine In shp.WorkDatas.ToLineList(shp.Closed)
                    For Each dkl As SdoLine In vertexesLines
                        If SdoTools.LineOverlap(dkl.P1, dkl.P2, skl.P1, skl.P2) Then
                            If Not shapeIndexes.ContainsKey(shp.Key) Then
                                shapeIndexes.Add(shp.Key, Me.GetZOrderPosition(shp))
                            End If
                            Dim currentShapeIndex As Integer = shapeIndexes(shp.Key)
                            ' A lower index is earlier in drawing order, so it is further
                            ' back. Shapes at positions 3 and 7 both touching the outline give
                            ' the one at 3.
                            If underShape Is Nothing OrElse currentShapeIndex < beforeShapeIndex Then
                                underShape = shp
                                beforeShapeIndex = currentShapeIndex
                            End If
                        End If
                    Next
                Next
            Next
            '内枠領域
            If vertexesChildCount > 0 Then
                ' Holes are checked the same way, so a shape that bounds only a hole can still be
                ' the lowest.
                For Each shp As SdoShape In lst
                    For Each skl As SdoLine In shp.WorkDatas.ToLineList(shp.Closed)
                        For ci As Integer = 0 To vertexesChildCount - 1
                            For Each ckl As SdoLine In vertexesChilds(ci).ToPolygonLineList
                                If SdoTools.LineOverlap(ckl.P1, ckl.P2, skl.P1, skl.P2) Then
                                    If Not shapeIndexes.ContainsKey(shp.Key) Then
                                        shapeIndexes.Add(shp.Key, Me.GetZOrderPosition(shp))
                                    End If
                                    Dim currentShapeIndex As Integer = shapeIndexes(shp.Key)
                                    If underShape Is Nothing OrElse currentShapeIndex < beforeShapeIndex Then
                                        underShape = shp
                                        beforeShapeIndex = currentShapeIndex
                                    End If
                                End If
                            Next
                        Next
                    Next
                Next
            End If

        End If
        ' underShape can only be set when ret is True.
        Return ret

    End Function
    ''' <summary>
    ''' Traces the closed outline around (InnerX, InnerY) from loose lines. Overlapping lines
    ''' are merged and lines are split at crossings. An upward ray from the inner point then
    ''' finds the nearest line above it, and the graph is walked from there. The outline goes to
    ''' vertexes and holes to vertexesChilds(0 .. vertexesChildCount - 1). vertexes must already
    ''' be a collection, because results are imported into it. Returns False for an empty
    ''' lineList or when no positive loop contains the point.
    ''' </summary>
    Public Shared Function CreateRegionVertexes(ByVal InnerX As Double, ByVal InnerY As Double, _
        ByVal lineList As List(Of SdoLine), _
        ByRef vertexes As SdoPointCollection, _
        ByRef vertexesChilds As SdoPointCollection(), _
        ByRef vertexesChildCount As Integer) As Boolean

        '検索範囲（初期値）
        Dim MaxPoint As New SdoPoint(Double.MinValue, Double.MinValue)
        ' The highest X and Y over all endpoints. Only the Y is used afterwards, as the top of the
        ' upward ray.
        For Each l As SdoLine In lineList
            If l.P1.X > MaxPoint.X Then
                MaxPoint.X = l.P1.X
            End If
            If l.P2.X > MaxPoint.X Then
                MaxPoint.X = l.P2.X
            End If
            If l.P1.Y > MaxPoint.Y Then
                MaxPoint.Y = l.P1.Y
            End If
            If l.P2.Y > MaxPoint.Y Then
                MaxPoint.Y = l.P2.Y
            End If
        Next
        '対象がない場合
        If lineList.Count = 0 Then Return False
        '無駄線及び重なっている線の削除
        Dim l1 As List(Of SdoLine) = SdoShapeCollection.MergeLongLines(lineList)
        '重なり部分の削除
        Dim l2 As List(Of SdoLine) = SdoShapeCollection.DivideLines(l1)

        '検索用ラインリストと一覧の作成
        Dim lines As New List(Of SdoRegionDivideLine)
        Dim linePositions As New List(Of SdoRegionDivideLinePosition)

        For Each line As SdoLine In l2
            Dim workl As New SdoRegionDivideLine(line)
            lines.Add(workl)
            ' Each line is listed once per endpoint, so the walk can reach a line from either
            ' end.
            linePositions.Add(New SdoRegionDivideLinePosition(workl, 0))
            linePositions.Add(New SdoRegionDivideLinePosition(workl, 1))
        Next
        '線分リストを 左下->右->上->左->下の順にソート
        linePositions.Sort()

        ' Two slots, one for each direction a walk from the start line can take;
        ' FindRegionVertexes clears and refills both on every call.
        Dim VertexesList As New List(Of SdoPointCollection)
        VertexesList.Clear()
        VertexesList.Add(New SdoPointCollection)
        VertexesList.Add(New SdoPointCollection)
        Dim innerPoint As New SdoPoint(InnerX, InnerY) '内部点
        ' A vertical segment from the inner point up to the highest Y of any line. Any line
        ' above the point that spans x = InnerX meets it.
        Dim maxPoint2 As New SdoPoint(InnerX, MaxPoint.Y) 'X座標が同じで最も上側にある点

        '領域を構成する線の座標を格納する
        Dim TmpVertexesChilds As SdoPointCollection() = {New SdoPointCollection}

        Do
            ' firstIndex -1 means no crossing found yet; firstPoint starts at its default value
            ' and is replaced by the first hit.
            Dim firstIndex As Integer = -1
            Dim firstPoint As New SdoPoint
            '内部点を通り上方向に伸びる直線に接する線を求める
            For cnt As Integer = 0 To lines.Count - 1
                ' Each pass of the outer loop looks for the line nearest above the inner point
                ' that still has an unused direction.
                With lines.Item(cnt)
                    ' A cheap pre-filter before the intersection test: the line must span
                    ' InnerX and have at least one end not below InnerY.
                    If (InnerX >= .Item(0).X AndAlso InnerX <= .Item(1).X) OrElse _
                        (InnerX >= .Item(1).X AndAlso InnerX <= .Item(0).X) Then
                        If InnerY <= .Item(0).Y OrElse InnerY <= .Item(1).Y Then
                            ' A line used in both directions already belongs to a traced loop
                            ' and cannot start a new one.
                            If Not (.Invalid(0) AndAlso .Invalid(1)) Then
                                Dim iPoint As New SdoPoint
                                If SdoTools.GetLineIntersectPoint(innerPoint, maxPoint2, .Item(0), .Item(1), iPoint) Then
                                    ' The lowest crossing above the point is the nearest
                                    ' boundary. The firstIndex = -1 test lets the first hit
                                    ' win whatever firstPoint started as.
                                    If iPoint.Y < firstPoint.Y OrElse firstIndex = -1 Then
                                        firstPoint = iPoint
                                        firstIndex = cnt
                                    End If
                                End If
                            End If

                        End If
                    End If
                End With
            Next

            '対象が無い場合ループを抜ける
            If firstIndex < 0 Then
                ' No line above the point is left, so there is no enclosing boundary; with
                ' vertexes still empty the method then returns False.
                Exit Do
            End If
            ' If neither walk yields a loop the pass changes nothing else, and the ray is cast
            ' again with the walked directions now marked as used.
            If FindRegionVertexes(lines, linePositions, firstIndex, VertexesList) Then

                ' flgPlus holds each slot's signed area; the sign tells which way the walk turned
                ' round its loop.
                Dim flgPlus(1) As Double 'FlgPlus≒面積（方向）
                Dim psi As Integer = 0
                For psi = 0 To 1
                    ' An empty slot keeps area 0, so it counts as neither outline nor hole.
                    If VertexesList.Item(psi).Count > 0 Then
                        flgPlus(psi) = SdoTools.GetPolygonArea(VertexesList.Item(psi))
                        ' An area within 1e-8 of zero counts as zero. Such a walk went out and
                        ' back along the same lines and encloses nothing.
                        If flgPlus(psi) > -0.00000001 AndAlso flgPlus(psi) < 0.00000001 Then '面積が０の場合
                            VertexesList.Item(psi).Clear()
                        End If
                    End If
                Next

                '線分が閉じていない場合、ループを抜ける
                If VertexesList.Item(0).Count = 0 AndAlso VertexesList.Item(1).Count = 0 Then
                    Exit Do
                End If
                '領域内の処理
                For psi = 0 To 1
                    If VertexesList.Item(psi).Count > 0 Then
                        ' Only a loop with positive signed area that contains the inner point
                        ' is taken as the outline.
                        If flgPlus(psi) > 0 Then
                            ' On a match, Exit For leaves psi at that slot. A For loop that runs
                            ' out leaves psi at 2, so each "psi <= 1" test after these loops means
                            ' a match was found.
                            If SdoTools.PointInPolygon(VertexesList.Item(psi), InnerX, InnerY) Then
                                vertexes.Import(VertexesList.Item(psi))
                                Exit For
                            End If
                        End If
                    End If
                Next
                '領域を取得できた場合、ループを抜ける
                If psi <= 1 Then Exit Do
                '外枠・内枠の処理
                For psi = 0 To 1
                    ' Reached only when no slot became the outline; this looks for a slot with a
                    ' negative loop.
                    If VertexesList.Item(psi).Count > 0 Then
                        ' A negative loop is kept as a hole. After it is stored, the outer Do
                        ' casts the ray again. The used directions now exclude that loop's
                        ' lines, so the next nearest line is found.
                        If flgPlus(psi) < 0 Then
                            Exit For
                        End If
                    End If
                Next
                ' psi now names the slot holding the hole. A walk with no negative loop stores
                ' nothing, and the ray is cast again.
                If psi <= 1 Then
                    '一時用領域頂点座標リストに内枠を追加する
                    Dim AddSeq As Integer = 0 '内枠座標登録位置
                    Dim psj As Integer = 0
                    ' The other slot is reused as scratch for a reversed copy of the hole.
                    If psi = 0 Then
                        AddSeq = 1
                    Else
                        AddSeq = 0
                    End If

                    ' Importing first gives the scratch slot the hole's length, so the reversal
                    ' loop can overwrite it entry by entry.
                    VertexesList.Item(AddSeq).Import(VertexesList.Item(psi))
                    Dim Seq1 As Integer = VertexesList.Item(AddSeq).Count - 1
                    ' Reverses the order: a hole A,B,C,D is stored in the scratch slot as
                    ' D,C,B,A.
                    For psj = 0 To VertexesList.Item(AddSeq).Count - 1
                        VertexesList.Item(AddSeq).Item(psj) = VertexesList.Item(psi).Item(Seq1)
                        Seq1 -= 1
                    Next

                    ' A hole whose first point lies inside an already stored hole is nested
                    ' within it and is not added.
                    For psj = 0 To vertexesChildCount - 1
                        ' Containment is tested against TmpVertexesChilds, the reversed copies of
                        ' the stored holes.
                        If SdoTools.PointInPolygon(TmpVertexesChilds(psj), VertexesList.Item(psi).Item(0).X, VertexesList.Item(psi).Item(0).Y) Then
                            Exit For
                        End If
                    Next
                    ' psj past the last index means no stored hole contained the new hole's first
                    ' point.
                    If psj > vertexesChildCount - 1 Then
                        ' Older holes that lie inside the new one are dropped. Walking
                        ' downward means shifting the later entries never skips an unchecked
                        ' index.
                        For psj = vertexesChildCount - 1 To 0 Step -1
                            ' Only the first point of each older hole is tested, so an older hole
                            ' counts as inside the new one when that point is.
                            If SdoTools.PointInPolygon(VertexesList.Item(AddSeq), vertexesChilds(psj).Item(0).X, vertexesChilds(psj).Item(0).Y) Then
                                For psk As Integer = psj To vertexesChildCount - 2
                                    vertexesChilds(psk).Import(vertexesChilds(psk + 1))
                                    TmpVertexesChilds(psk).Import(TmpVertexesChilds(psk + 1))
                                Next
                                vertexesChildCount -= 1
                            End If
                        Next
                        ' ReDim takes an upper bound, so this gives vertexesChildCount + 1
                        ' slots and the new hole goes in the last one. Example: count 2 gives
                        ' slots 0..2, the hole goes into slot 2, and count becomes 3.
                        ReDim Preserve vertexesChilds(vertexesChildCount)
                        ReDim Preserve TmpVertexesChilds(vertexesChildCount)
                        vertexesChilds(vertexesChildCount) = New SdoPointCollection
                        ' vertexesChilds keeps the hole in walk order. TmpVertexesChilds keeps
                        ' the reversed copy, which is used only for the containment tests.
                        vertexesChilds(vertexesChildCount).Import(VertexesList.Item(psi)) '内枠
                        TmpVertexesChilds(vertexesChildCount) = New SdoPointCollection
                        TmpVertexesChilds(vertexesChildCount).Import(VertexesList.Item(AddSeq))
                        vertexesChildCount += 1
                    End If
                End If
            End If
        Loop
        ' No outline was found around the inner point.
        If vertexes.Count = 0 Then Return False

        ''***** 一覧から検索範囲x,yの最大、最小を取得する *****
        Dim MaxMin As New SdoRectRegion
        ' Bounding box of the outline. It starts from the first point, so an ElseIf is enough
        ' for each axis.
        MaxMin.X1 = vertexes.Item(0).X
        MaxMin.Y1 = vertexes.Item(0).Y
        MaxMin.X2 = vertexes.Item(0).X
        MaxMin.Y2 = vertexes.Item(0).Y
        For q As Integer = 1 To vertexes.Count - 1
            With vertexes.Item(q)
                If .X < MaxMin.X1 Then
                    MaxMin.X1 = .X
                ElseIf .X > MaxMin.X2 Then
                    MaxMin.X2 = .X
                End If
                If .Y < MaxMin.Y1 Then
                    MaxMin.Y1 = .Y
                ElseIf .Y > MaxMin.Y2 Then
                    MaxMin.Y2 = .Y
                End If
            End With
        Next
        ''領域に含まれる内枠があれば処理する
        For q As Integer = 0 To lines.Count - 1
            ' Second pass: lines not yet used in both directions, lying wholly inside the
            ' outline's box and touching none of its edges, are islands. Each one is walked like
            ' above, and any negative loop it closes is stored as a hole.
            With lines.Item(q)
                If .Invalid(0) AndAlso .Invalid(1) Then '内枠が消されている場合処理をしない
                Else
                    ' Both endpoints must lie in the box, so a line crossing the box edge is
                    ' skipped.
                    If SdoTools.PointInRect(MaxMin, .Item(0).X, .Item(0).Y) Then
                        If SdoTools.PointInRect(MaxMin, .Item(1).X, .Item(1).Y) Then
                            '線分のブロック
                            Dim PointCnt As Integer = vertexes.Count - 1
                            Dim LineCnt As Integer = 0
                            For LineCnt = 0 To vertexes.Count - 1
                                If SdoTools.LineContactLine(vertexes.Item(PointCnt), vertexes.Item(LineCnt), .Item(0), .Item(1)) Then
                                    Exit For
                                End If
                                PointCnt = LineCnt
                            Next
                            ' The loop ran to the end, so no outline edge touched this line.
                            If LineCnt > vertexes.Count - 1 Then
                                ' The line's first endpoint must also lie inside the outline
                                ' polygon itself, not just inside its box.
                                If SdoTools.PointInPolygon(vertexes, .Item(0).X, .Item(0).Y) Then
                                    ' The walk starts from line q and marks the directions it
                                    ' uses, so later lines of the same island fail the Invalid
                                    ' test above and are not walked again.
                                    If FindRegionVertexes(lines, linePositions, q, VertexesList) Then
                                        Dim flgPlus(1) As Double 'FlgPlus≒面積（方向）
                                        LineCnt = 0
                                        Dim psi As Integer = 0
                                        For psi = 0 To 1
                                            If VertexesList.Item(psi).Count > 0 Then
                                                flgPlus(psi) = SdoTools.GetPolygonArea(VertexesList.Item(psi))
                                                If flgPlus(psi) > -0.00000001 AndAlso flgPlus(psi) < 0.00000001 Then '面積が０の場合
                                                    VertexesList.Item(psi).Clear()
                                                End If
                                            End If
                                        Next
                                        '内枠の処理
                                        For psi = 0 To 1
                                            If VertexesList.Item(psi).Count > 0 Then
                                                If flgPlus(psi) < 0 Then
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                        ' Same hole storing as in the first pass: reversal into
                                        ' the scratch slot, the nesting test, and dropping older
                                        ' holes that fall inside the new one.
                                        If psi <= 1 Then
                                            '一時用領域頂点座標リストに内枠を追加する
                                            Dim AddSeq As Integer = 0 '内枠座標登録位置
                                            Dim psj As Integer = 0
                                            If psi = 0 Then
                                                AddSeq = 1
                                            Else
                                                AddSeq = 0
                                            End If

                                            VertexesList.Item(AddSeq).Import(VertexesList.Item(psi))
                                            Dim Seq1 As Integer = VertexesList.Item(AddSeq).Count - 1
                                            For psj = 0 To VertexesList.Item(AddSeq).Count - 1
                                                VertexesList.Item(AddSeq).Item(psj) = VertexesList.Item(psi).Item(Seq1)
                                                Seq1 -= 1
                                            Next

                                            For psj = 0 To vertexesChildCount - 1
                                                If SdoTools.PointInPolygon(TmpVertexesChilds(psj), VertexesList.Item(psi).Item(0).X, VertexesList.Item(psi).Item(0).Y) Then
                                                    Exit For
                                                End If
                                            Next
                                            If psj > vertexesChildCount - 1 Then
                                                For psj = vertexesChildCount - 1 To 0 Step -1
                                                    If SdoTools.PointInPolygon(VertexesList.Item(AddSeq), vertexesChilds(psj).Item(0).X, vertexesChilds(psj).Item(0).Y) Then
                                                        For psk As Integer = psj To vertexesChildCount - 2
                                                            vertexesChilds(psk).Import(vertexesChilds(psk + 1))
                                                            TmpVertexesChilds(psk).Import(TmpVertexesChilds(psk + 1))
                                                        Next
                                                        vertexesChildCount -= 1
                                                    End If
                                                Next
                                                ReDim Preserve vertexesChilds(vertexesChildCount)
                                                ReDim Preserve TmpVertexesChilds(vertexesChildCount)
                                                vertexesChilds(vertexesChildCount) = New SdoPointCollection
                                                vertexesChilds(vertexesChildCount).Import(VertexesList.Item(psi)) '領域
                                                TmpVertexesChilds(vertexesChildCount) = New SdoPointCollection
                                                TmpVertexesChilds(vertexesChildCount).Import(VertexesList.Item(AddSeq))
                                                vertexesChildCount += 1
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                        End If
                    End If
                End If
            End With
        Next

        ' The outline was found; the hole count may be zero.
        Return True
    End Function
    ''' <summary>
    ''' Walks the divided line graph from one start line, once from each end, into vertexList(1)
    ''' and then vertexList(0). Every step marks the direction just taken on its line as used.
    ''' So across all calls that share workLineList, a line can be walked at most once each way.
    ''' A walk ends when the next line would repeat a used direction, or when no line meets the
    ''' current point. Returns True when at least one slot holds a loop of three or more points.
    ''' </summary>
    Private Shared Function FindRegionVertexes(ByVal workLineList As List(Of SdoRegionDivideLine), _
        ByVal sortLineIndexes As List(Of SdoRegionDivideLinePosition), _
        ByVal startWorkLineIndex As Integer, _
        ByVal vertexList As List(Of SdoPointCollection)) As Boolean

        ' The shared slot list is cleared and rebuilt on every call, so the previous walk's
        ' results are gone.
        vertexList.Clear()
        vertexList.Add(New SdoPointCollection)
        vertexList.Add(New SdoPointCollection)
        ' startPointIndex 1 runs first: it starts at Item(1) and heads for Item(0), filling slot 1;
        ' startPointIndex 0 walks the other way into slot 0. A pass is skipped when the direction
        ' leaving that end has already been used.
        For startPointIndex As Integer = 1 To 0 Step -1
            ' This direction was walked before, so its slot stays empty.
            If workLineList.Item(startWorkLineIndex).Invalid(startPointIndex) Then Continue For
            Dim currentPoint As SdoPoint = workLineList.Item(startWorkLineIndex).Item(startPointIndex)  '開始座標（カレント座標）
            Dim currentLine As SdoRegionDivideLine = Nothing
            Dim currentPointIndex As Integer = Nothing
            ' currentPointIndex names the end the walk is heading for on the current line.
            currentLine = workLineList.Item(startWorkLineIndex) : currentPointIndex = If(startPointIndex = 0, 1, 0)
            ' PmtTmp gathers the walk's points, starting with the end the walk leaves from.
            Dim PmtTmp As New SdoPointCollection(1024)
            PmtTmp.Add(currentPoint)
            Dim oldPoint As SdoPoint = currentPoint
            Do
                'カレントラインを無効にする
                If currentPointIndex = 0 Then '開始座標がライン設定座標１である場合、
                    ' Invalid(k) means the line has already been left from end k: heading for end
                    ' 0 means it was left from end 1, and the reverse.
                    currentLine.Invalid(1) = True '座標２を無効にする
                Else
                    currentLine.Invalid(0) = True '座標１を無効にする
                End If
                With currentLine
                    '次参照座標＆座標登録
                    Dim nextPoint As SdoPoint = currentLine.Item(currentPointIndex)
                    ' The end just reached becomes the next point of the loop.
                    PmtTmp.Add(nextPoint)
                    '２座標間の角度を求める
                    Dim beforeAngle As Double = SdoTools.GetLineAngle(nextPoint, oldPoint)
                    ' beforeAngle, taken just above, points from the new point back along the line
                    ' walked; candidate lines below are measured against it.
                    oldPoint = nextPoint
                    '次座標と同じX座標を持つラインを求める
                    Dim currentCheckLn As SdoRegionDivideLine = currentLine
                    ' Cleared so that, when no line meets the new point, it stays Nothing and the
                    ' walk ends.
                    currentLine = Nothing
                    Dim i As Integer
                    Dim first As Integer = 0
                    Dim last As Integer = sortLineIndexes.Count - 1

                    Dim midIndex As Integer = 0
                    ' Binary search on X only, over linePositions as sorted by
                    ' CreateRegionVertexes. Any entry whose X is identical to nextPoint.X
                    ' stops the search.
                    Do While first <= last
                        ' Int of the middle index; when the loop exits on a match, midIndex is
                        ' left on the entry whose X matched.
                        midIndex = Int((first + last) / 2)

                        Dim pqPoint As New SdoPoint
                        pqPoint.X = sortLineIndexes.Item(midIndex).Point.X
                        If SdoPoint.IdenticalPointValue(pqPoint.X, nextPoint.X) Then
                            Exit Do
                        ElseIf pqPoint.X < nextPoint.X Then
                            first = midIndex + 1
                        Else
                            last = midIndex - 1
                        End If
                    Loop
                    ' No endpoint has this X. currentLine is already Nothing, so this Exit Do
                    ' leaves the walk itself, keeping the point just added.
                    If last < first Then
                        '見つからなかった場合の処理
                        Exit Do
                    End If

                    ' X座標が重なっている最左のラインを求める
                    For i = midIndex - 1 To 0 Step -1
                        ' Steps back to the first entry of the run with equal X. i ends one before
                        ' the run, or at -1 when the run starts at index 0, and the forward scan
                        ' then starts at i + 1.
                        Dim pqPoint As New SdoPoint
                        pqPoint.X = sortLineIndexes.Item(i).Point.X
                        If Not SdoPoint.IdenticalPointValue(pqPoint.X, nextPoint.X) Then
                            Exit For
                        End If
                    Next

                    ' X座標が重なっている残りのライン中で一番上にある点のラインを求める
                    ' 1.現ラインと同じ座標を持つ線
                    ' 2.現ラインを現ポイントの時計回り側にする必要がある
                    ' 3.１と２を満たすもの
                    '     ＊条件は条件の項目順にあてはめ、複数該当するものは、最も上に伸びる線を抽出する
                    Dim currentAngle As Double = 0.0R
                    ' Scan the run forward. Entries with the same X but another Y are passed
                    ' over; the first entry with a different X ends the scan.
                    For q As Integer = i + 1 To sortLineIndexes.Count - 1
                        ' Each sorted entry stands for one end of a line; incParm is that end.
                        Dim workLine As SdoRegionDivideLine = sortLineIndexes.Item(q).DivideLine
                        Dim incParm As Integer = sortLineIndexes.Item(q).PointIndex
                        Dim point As SdoPoint = workLine.Item(incParm)

                        ' Only ends lying exactly on the new point are candidates; incParm is
                        ' flipped to the far end, which is where the walk would go next.
                        If point.Identical(nextPoint) Then
                            If incParm = 0 Then
                                incParm = 1
                            Else
                                incParm = 0
                            End If
                            '2.現ラインを現ポイントの時計回り側にする必要がある
                            '  現ライン座標１＝nextpointか確認してパラメータ設定する
                            '現ラインと対象としているラインとの角度
                            Dim workAngle As Double = 0.0R
                            ' The line just arrived on scores 0, so it wins only when no other
                            ' line meets this point. At a dead end the walk turns back along
                            ' the same line.
                            If currentCheckLn Is workLine Then
                                workAngle = 0.0R
                            Else
                                ' neji is the candidate's far end, which gives its direction from
                                ' the new point.
                                Dim neji As SdoPoint = workLine.Item(incParm)
                                ' Wrapped into 0 to 2π. Example: beforeAngle 3.0 and a
                                ' candidate at 1.0 give -2.0 + 2π ≈ 4.28. The largest angle
                                ' wins, so the walk takes the same extreme turn at every
                                ' junction.
                                workAngle = SdoTools.GetLineAngle(nextPoint, neji) - beforeAngle
                                If workAngle < 0.0R Then workAngle += (Math.PI * 2)
                            End If


                            If workAngle > currentAngle OrElse currentLine Is Nothing Then
                                currentAngle = workAngle
                                currentLine = workLine
                                currentPointIndex = incParm
                            End If
                        Else
                            point.Y = nextPoint.Y
                            If Not point.Identical(nextPoint) Then
                                Exit For
                            End If
                        End If
                    Next

                    ' Tmpi is the end the walk would leave from on the chosen line. If that
                    ' direction is already used, the way has been taken before and the walk
                    ' ends.
                    If currentLine IsNot Nothing Then
                        Dim Tmpi As Integer = 0
                        If currentPointIndex = 0 Then
                            Tmpi = 1
                        Else
                            Tmpi = 0
                        End If
                        ' A walk that would retrace a used direction stops here, and the loop
                        ' condition below ends it.
                        If currentLine.Invalid(Tmpi) Then currentLine = Nothing
                    End If
                End With
            Loop While currentLine IsNot Nothing
            ' Drops the last point appended; on a closed walk it repeats the starting point.
            PmtTmp.Remove(PmtTmp.Count - 1)

            ' Fewer than three points cannot enclose an area, so the slot stays empty.
            If PmtTmp.Count >= 3 Then
                '***** PmtTmp内の頂点一覧に重複があればそれを削除する *****
                Dim Space As String = Strings.Space(PmtTmp.Count)
                ' Space holds one character per point: a blank keeps the point and an asterisk
                ' removes it.
                Dim Seq1 As Integer = 0
                Do
                    ' InStr is 1-based, so subtracting 1 gives the 0-based index of the next
                    ' live point at or after Seq1, or -1 when there is none.
                    Seq1 = InStr(1 + Seq1, Space, " ") - 1
                    If Seq1 < 0 Then
                        Exit Do
                    End If
                    Dim Seq2 As Integer = InStr(1 + Seq1 + 1, Space, " ") - 1
                    If Seq2 < 0 Then
                        ' Wraps to the first live point. If that is Seq1 itself, only one live
                        ' point is left and the scan stops.
                        Seq2 = InStr(1, Space, " ") - 1
                        If Seq2 = Seq1 Then
                            Exit Do
                        End If
                    End If
                    Seq2 = InStr(1 + Seq2 + 1, Space, " ") - 1
                    If Seq2 < 0 Then
                        Seq2 = InStr(1, Space, " ") - 1
                        If Seq2 = Seq1 Then
                            Exit Do
                        End If
                    End If
                    ' Seq2 is two live points after Seq1, wrapping round. If the two are equal,
                    ' the walk went out and back (A, B, A), so the middle point and the repeat are
                    ' marked. Example: P, Q, P, R marks Q and the second P, leaving P, R.
                    If PmtTmp.Item(Seq1).Identical(PmtTmp.Item(Seq2)) Then
                        Dim Seq3 As Integer = InStr(1 + Seq1 + 1, Space, " ") - 1
                        If Seq3 < 0 Then
                            Seq3 = InStr(1, Space, " ") - 1
                        End If
                        ' The Mid statement replaces only as many characters as "*" has, so
                        ' one mark is set and Space never changes length.
                        Mid(Space, 1 + Seq3, &H7FFFFFFF) = "*"
                        Mid(Space, 1 + Seq2, &H7FFFFFFF) = "*"
                        ' After a removal the scan restarts from the first point, because marking
                        ' can expose a new out-and-back pair.
                        Seq1 = -1
                    End If
                    Seq1 += 1
                Loop

                ' With no marks, every point is kept. With some live points left, only those
                ' are copied, and fewer than three clears the slot. When every point is
                ' marked, the slot stays empty.
                If Len(LTrim(Space)) = 0 Then
                    vertexList.Item(startPointIndex).Import(PmtTmp)
                ElseIf InStr(Space, " ") <> 0 Then
                    With vertexList.Item(startPointIndex)
                        .Clear(PmtTmp.Count)
                        For Seq1 = 0 To PmtTmp.Count - 1
                            If Mid$(Space, 1 + Seq1, 1) = " " Then
                                .Add(PmtTmp.Item(Seq1))
                            End If
                        Next
                        If .Count < 3 Then
                            .Clear()
                        End If
                    End With
                End If
            End If
        Next
        ' True when either direction produced a usable loop.
        Return vertexList(0).Count > 0 OrElse vertexList(1).Count > 0
    End Function

#End Region
    ''' <summary>
    ''' Checks shapes in function-point list order and returns the first whose top-most ancestor
    ''' hits searchRect. The shape returned is the listed shape, not that ancestor.
    ''' </summary>
    Public Function SearchConnectPointShape(ByRef searchRect As SdoRectRegion) As SdoShape
        Dim rshp As SdoShape = Nothing
        For Each key As Integer In Me._functionPointShapeKeys
            If Me.Contains(key) Then
                Dim shp As SdoShape = Me(key)
                If shp.TopMost.Search(searchRect, True) Then
                    rshp = shp
                    Exit For
                End If
            End If
        Next
        Return rshp
    End Function
    ''' <summary>
    ''' Finds the nearest function point on this page, then on each linked page. A later hit
    ''' replaces the current one only when it is strictly closer, so on a tie the first hit is
    ''' kept.
    ''' </summary>
    Friend Function SearchFunctionPoint(ByRef searchPoint As SdoPoint, ByRef searchRect As SdoRectRegion, _
        ByVal searchPointType As SdoFunctionPointTypes, _
        ByVal nonSearchShapes As SdoSearchPointDatas.NonSearchShapeCollection, _
        ByRef foundShape As SdoShape, ByRef foundPointIndex As Integer, ByRef foundPoint As SdoPoint) As Boolean
        Dim find As Boolean = False
        foundShape = Nothing
        foundPoint = New SdoPoint
        foundPointIndex = -1
        Dim minDistance As Double = Double.MaxValue
        ' This page is searched first, with both extra flags False. It is the only pass whose hit
        ' also returns a shape and a point index.
        For i As Integer = 0 To Me._functionPointShapeKeys.Count - 1
            Dim key As Integer = Me._functionPointShapeKeys(i)
            If Me.Contains(key) Then
                Dim fshp As SdoShape = Me.Item(key)
                If Not nonSearchShapes.Contains(fshp) Then
                    Dim workFpIndex As Integer = -1
                    Dim workPoint As New SdoPoint
                    Dim workDistance As Double = 0.0R
                    If fshp.SearchFunctionPoint(searchPoint, searchRect, searchPointType, False, False, workFpIndex, workPoint, workDistance) Then
                        If workDistance < minDistance Then
                            foundShape = fshp
                            foundPointIndex = workFpIndex
                            foundPoint = workPoint
                            minDistance = workDistance
                            find = True
                        End If
                    End If
                End If
            End If
        Next

        If Me._page IsNot Nothing AndAlso Me._page.ConnectPointLinkPages IsNot Nothing Then
            '表示位置同期ON、かつ同期点がある場合
            Dim checkStartingPoint As Boolean = Me.IsStartingPoint()
            Dim currentStartingPoint As SdoPoint = Me.StartingPoint
            For Each plink As SdoPage In Me._page.ConnectPointLinkPages
                ' The page's own entry in its link list is skipped, so its shapes are not searched
                ' twice.
                If plink Is Me._page Then Continue For
                Dim plinkShapes As SdoShapeCollection = plink.Shapes
                Dim plinkShapeKeys As SdoShapeKeyList = plinkShapes.FunctionPointShapeKeys
                Dim diffPoint As New SdoPoint
                ' diffPoint is the linked page's starting point minus this page's. It stays
                ' (0,0) unless both pages have one.
                If checkStartingPoint Then
                    If plinkShapes.IsStartingPoint Then
                        Dim workStartingPoint As SdoPoint = plinkShapes.StartingPoint
                        If Not workStartingPoint.Identical(currentStartingPoint) Then
                            diffPoint.X = (workStartingPoint.X - currentStartingPoint.X)
                            diffPoint.Y = (workStartingPoint.Y - currentStartingPoint.Y)
                        End If
                    End If
                End If
                Dim diffSearchPoint As New SdoPoint(searchPoint.X + diffPoint.X, searchPoint.Y + diffPoint.Y)
                Dim diffSearchRect As New SdoRectRegion(searchRect.X1 + diffPoint.X, searchRect.Y1 + diffPoint.Y, searchRect.X2 + diffPoint.X, searchRect.Y2 + diffPoint.Y)
                ' Each linked page's shapes are looked up in that page's own collection with its
                ' own keys.
                For i As Integer = 0 To plinkShapeKeys.Count - 1
                    Dim key As Integer = plinkShapeKeys(i)
                    If plinkShapes.Contains(key) Then
                        Dim fshp As SdoShape = plinkShapes.Item(key)
                        If Not nonSearchShapes.Contains(fshp) Then
                            Dim workFpPoint As New SdoPoint
                            Dim workDistance As Double = 0.0R
                            ' The untranslated position is tried first. Only if that finds
                            ' nothing is the search repeated at the position shifted by
                            ' diffPoint.
                            If fshp.SearchFunctionPoint(searchPoint, searchRect, searchPointType, True, True, Nothing, workFpPoint, workDistance) Then
                                If workDistance < minDistance Then
                                    ' A point on another page has no shape or index here, so
                                    ' only the point is returned.
                                    foundShape = Nothing
                                    foundPointIndex = -1
                                    foundPoint = workFpPoint
                                    minDistance = workDistance
                                    find = True
                                End If
                            Else
                                If fshp.SearchFunctionPoint(diffSearchPoint, diffSearchRect, searchPointType, True, False, Nothing, workFpPoint, workDistance) Then
                                    If workDistance < minDistance Then
                                        ' Moves the hit back into this page's coordinates.
                                        ' Example: starts (0,0) and (5,2), search (1,1)
                                        ' becomes (6,3), and a hit at (6,3) returns (1,1).
                                        workFpPoint.Offset(-diffPoint.X, -diffPoint.Y)
                                        foundShape = Nothing
                                        foundPointIndex = -1
                                        foundPoint = workFpPoint
                                        minDistance = workDistance
                                        find = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        End If

        Return find
    End Function
    ''' <summary>ラインコントロールの２重線作成時の精度が高いラインコネクトポイントをページリンクも考慮して検索する</summary>
    Friend Function SearchRightAngleNearConnectPoint(ByRef searchPoint As SdoPoint, ByRef searchRect As SdoRectRegion, _
            ByVal nonSearchShapes As SdoSearchPointDatas.NonSearchShapeCollection, _
            ByRef foundPoint As SdoPoint, ByRef foundPoints As List(Of SdoPoint)) As Boolean

        ' X and Y are tracked separately. Each keeps its smallest distance and every point at that
        ' distance, so equal candidates pile up. Example: X distances 3, 3, then 2 keep only the
        ' points of the last.
        Dim minDistanceXPoints As New List(Of SdoPoint)
        Dim minDistanceX As Double = Double.MaxValue
        Dim minDistanceYPoints As New List(Of SdoPoint)
        Dim minDistanceY As Double = Double.MaxValue
        For i As Integer = 0 To Me._functionPointShapeKeys.Count - 1
            Dim key As Integer = Me._functionPointShapeKeys(i)
            If Me.Contains(key) Then
                Dim fshp As SdoShape = Me.Item(key)
                If Not nonSearchShapes.Contains(fshp) Then
                    Dim workFpPointsForX As New List(Of SdoPoint)
                    Dim workDistanceForX As Double = 0.0R
                    Dim workFpPointsForY As New List(Of SdoPoint)
                    Dim workDistanceForY As Double = 0.0R
                    If fshp.SearchRightAngleNearConnectPoint(searchPoint, searchRect, _
                                False, False, _
                                workFpPointsForX, workDistanceForX, _
                                workFpPointsForY, workDistanceForY) Then
                        ' A strictly smaller distance replaces the list; an equal one adds to it.
                        If workDistanceForX < minDistanceX Then
                            minDistanceXPoints.Clear()
                            minDistanceXPoints.AddRange(workFpPointsForX)
                            minDistanceX = workDistanceForX
                        ElseIf workDistanceForX = minDistanceX Then
                            minDistanceXPoints.AddRange(workFpPointsForX)
                        End If
                        If workDistanceForY < minDistanceY Then
                            minDistanceYPoints.Clear()
                            minDistanceYPoints.AddRange(workFpPointsForY)
                            minDistanceY = workDistanceForY
                        ElseIf workDistanceForY = minDistanceY Then
                            minDistanceYPoints.AddRange(workFpPointsForY)
                        End If
                    End If
                End If
            End If
        Next

        If Me._page IsNot Nothing AndAlso Me._page.ConnectPointLinkPages IsNot Nothing Then
            '表示位置同期ON、かつ同期点がある場合
            Dim checkStartingPoint As Boolean = Me.IsStartingPoint()
            Dim currentStartingPoint As SdoPoint = Me.StartingPoint
            For Each plink As SdoPage In Me._page.ConnectPointLinkPages
                If plink Is Me._page Then Continue For
                Dim plinkShapes As SdoShapeCollection = plink.Shapes
                Dim plinkShapeKeys As SdoShapeKeyList = plinkShapes.FunctionPointShapeKeys
                Dim diffPoint As New SdoPoint
                If checkStartingPoint Then
                    If plinkShapes.IsStartingPoint Then
                        Dim workStartingPoint As SdoPoint = plinkShapes.StartingPoint
                        If Not workStartingPoint.Identical(currentStartingPoint) Then
                            diffPoint.X = (workStartingPoint.X - currentStartingPoint.X)
                            diffPoint.Y = (workStartingPoint.Y - currentStartingPoint.Y)
                        End If
                    End If
                End If
                Dim diffSearchPoint As New SdoPoint(searchPoint.X + diffPoint.X, searchPoint.Y + diffPoint.Y)
                Dim diffSearchRect As New SdoRectRegion(searchRect.X1 + diffPoint.X, searchRect.Y1 + diffPoint.Y, searchRect.X2 + diffPoint.X, searchRect.Y2 + diffPoint.Y)
                For i As Integer = 0 To plinkShapeKeys.Count - 1
                    Dim key As Integer = plinkShapeKeys(i)
                    If plinkShapes.Contains(key) Then
                        Dim fshp As SdoShape = plinkShapes.Item(key)
                        If Not nonSearchShapes.Contains(fshp) Then
                            'キーポイント検索で検索
                            Dim workFpPointsForX As New List(Of SdoPoint)
                            Dim workDistanceForX As Double = 0.0R
                            Dim workFpPointsForY As New List(Of SdoPoint)
                            Dim workDistanceForY As Double = 0.0R
                            ' As in SearchFunctionPoint, the untranslated search runs first, and
                            ' the search shifted by diffPoint runs only if it finds nothing.
                            If fshp.SearchRightAngleNearConnectPoint(searchPoint, searchRect, _
                                        True, True, _
                                        workFpPointsForX, workDistanceForX, _
                                        workFpPointsForY, workDistanceForY) Then
                                If workDistanceForX < minDistanceX Then
                                    minDistanceXPoints.Clear()
                                    minDistanceXPoints.AddRange(workFpPointsForX)
                                    minDistanceX = workDistanceForX
                                ElseIf workDistanceForX = minDistanceX Then
                                    minDistanceXPoints.AddRange(workFpPointsForX)
                                End If
                                If workDistanceForY < minDistanceY Then
                                    minDistanceYPoints.Clear()
                                    minDistanceYPoints.AddRange(workFpPointsForY)
                                    minDistanceY = workDistanceForY
                                ElseIf workDistanceForY = minDistanceY Then
                                    minDistanceYPoints.AddRange(workFpPointsForY)
                                End If
                            Else
                                If fshp.SearchRightAngleNearConnectPoint(diffSearchPoint, diffSearchRect, _
                                        True, False, _
                                        workFpPointsForX, workDistanceForX, _
                                        workFpPointsForY, workDistanceForY) Then
                                    'diffPoint分移動
                                    For j As Integer = 0 To workFpPointsForX.Count - 1
                                        workFpPointsForX(j) = New SdoPoint(workFpPointsForX(j).X - diffPoint.X, _
                                                                           workFpPointsForX(j).Y - diffPoint.Y)
                                    Next
                                    For j As Integer = 0 To workFpPointsForY.Count - 1
                                        workFpPointsForY(j) = New SdoPoint(workFpPointsForY(j).X - diffPoint.X, _
                                                                           workFpPointsForY(j).Y - diffPoint.Y)
                                    Next
                                    If workDistanceForX < minDistanceX Then
                                        minDistanceXPoints.Clear()
                                        minDistanceXPoints.AddRange(workFpPointsForX)
                                        minDistanceX = workDistanceForX
                                    ElseIf workDistanceForX = minDistanceX Then
                                        minDistanceXPoints.AddRange(workFpPointsForX)
                                    End If
                                    If workDistanceForY < minDistanceY Then
                                        minDistanceYPoints.Clear()
                                        minDistanceYPoints.AddRange(workFpPointsForY)
                                        minDistanceY = workDistanceForY
                                    ElseIf workDistanceForY = minDistanceY Then
                                        minDistanceYPoints.AddRange(workFpPointsForY)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        End If
        ' foundPoint starts at searchPoint. Its X and Y are each snapped to the first nearest
        ' point on that axis, if one exists.
        foundPoint = searchPoint
        ' A list passed in is cleared and reused; Nothing gets a new list.
        If foundPoints Is Nothing Then
            foundPoints = New List(Of SdoPoint)
        Else
            foundPoints.Clear()
        End If
        If minDistanceXPoints.Count <> 0 Then
            foundPoint.X = minDistanceXPoints(0).X
            foundPoints.AddRange(minDistanceXPoints)
        End If
        If minDistanceYPoints.Count <> 0 Then
            foundPoint.Y = minDistanceYPoints(0).Y
            foundPoints.AddRange(minDistanceYPoints)
        End If
        ' With no candidates foundPoints becomes Nothing and False is returned, though
        ' foundPoint is still set.
        If foundPoints.Count = 0 Then
            foundPoints = Nothing
        End If
        Return foundPoints IsNot Nothing
    End Function
#End Region
#Region "EnumIndex"
    Public ReadOnly Property Count() As Integer
        Get
            ' The number of shapes in the list, which equals the number of keys in the dictionary.
            Return Me._items.Count
        End Get
    End Property
    Public Function IsStartingPoint() As Boolean
        ' True when any key is listed, whether or not a shape with that key is present.
        Return Me._startingPointShapeKeys.Count <> 0
    End Function
    ''' <summary>
    ''' Uses the first starting-point shape only, and gives (0,0) when there is none.
    ''' </summary>
    Public ReadOnly Property StartingPoint() As SdoPoint
        Get
            Dim ret As New SdoPoint(0.0R, 0.0R)
            If Me._startingPointShapeKeys.Count <> 0 Then
                ' Item throws if the first listed key has no shape here.
                ret = Me.Item(Me._startingPointShapeKeys.Item(0)).Center
            End If
            Return ret
        End Get
    End Property
    Public ReadOnly Property StartingPointShapeKeys() As SdoShapeKeyList
        Get
            Return Me._startingPointShapeKeys
        End Get
    End Property
    Public ReadOnly Property FunctionPointShapeKeys() As SdoShapeKeyList
        Get
            Return Me._functionPointShapeKeys
        End Get
    End Property
    Public ReadOnly Property LineTipConnectionInfoShapeKeys() As SdoShapeKeyList
        Get
            Return Me._lineTipConnectionInfoShapeKeys
        End Get
    End Property
    ''' <summary>
    ''' The shape drawn first, at the bottom; Nothing when the collection is empty.
    ''' </summary>
    Public Function First() As SdoShape
        Dim shp As SdoShape = Nothing
        If Me._items.First IsNot Nothing Then
            shp = Me._items.First.Value
        End If
        Return shp
    End Function
    ''' <summary>
    ''' The top shape, drawn last; Nothing when the collection is empty.
    ''' </summary>
    Public Function Last() As SdoShape
        Dim shp As SdoShape = Nothing
        If Me._items.Last IsNot Nothing Then
            shp = Me._items.Last.Value
        End If
        Return shp
    End Function
    Public Function [Next](ByVal item As SdoShape) As SdoShape
        Dim shp As SdoShape = Nothing
        ' item must be in this collection, because the dictionary throws KeyNotFoundException for
        ' an unknown key. The top shape gives Nothing.
        If Me._keyItems(item.Key).Next IsNot Nothing Then
            shp = Me._keyItems(item.Key).Next.Value
        End If
        Return shp
    End Function
    Public Function Previous(ByVal item As SdoShape) As SdoShape
        Dim shp As SdoShape = Nothing
        ' Same contract as Next, towards the bottom. Search and the hit tests use it to walk down
        ' from the top.
        If Me._keyItems(item.Key).Previous IsNot Nothing Then
            shp = Me._keyItems(item.Key).Previous.Value
        End If
        Return shp
    End Function
    Public Function PreviousKey(ByVal key As Integer) As Integer
        Dim beforeKey As Integer = -1
        ' Key of the shape drawn just before; -1 for the bottom shape.
        If Me._keyItems(key).Previous IsNot Nothing Then
            beforeKey = Me._keyItems(key).Previous.Value.Key
        End If
        Return beforeKey
    End Function
#End Region
#Region "SetOrder"
    ''' <summary>指定されたシェイプ座標を前に変更する</summary>
    Public Sub SetOrderFront(ByVal item As SdoShape, ByVal backItem As SdoShape)
        ' With backItem Nothing the shape goes to the start of the list and is drawn first;
        ' otherwise it goes just after backItem. The node itself moves, so the dictionary entry
        ' for the key stays valid.
        Dim LLNPosition As LinkedListNode(Of SdoShape) = Me._keyItems(item.Key)
        If backItem Is Nothing Then
            If LLNPosition IsNot Me._items.First Then
                Me._items.Remove(LLNPosition)
                Me._items.AddFirst(LLNPosition)
            End If
        Else
            ' Adding a node after itself, once removed, would throw InvalidOperationException.
            If Not item Is backItem Then
                Me._items.Remove(LLNPosition)
                Me._items.AddAfter(Me._keyItems(backItem.Key), LLNPosition)
            End If
        End If
    End Sub
    ''' <summary>指定されたシェイプ座標を後ろに変更する</summary>
    Public Sub SetOrderBack(ByVal item As SdoShape, ByVal frontItem As SdoShape)
        ' With frontItem Nothing the node goes to the end and is drawn last, on top; otherwise it
        ' goes just before frontItem. The existing node is moved in both cases, so the dictionary
        ' needs no change.
        Dim LLNPosition As LinkedListNode(Of SdoShape) = Me._keyItems(item.Key)
        If frontItem Is Nothing Then
            If Not item Is Me._items.Last Then
                Me._items.Remove(LLNPosition)
                Me._items.AddLast(LLNPosition)
            End If
        Else
            If Not item Is frontItem Then
                Me._items.Remove(LLNPosition)
                Me._items.AddBefore(Me._keyItems(frontItem.Key), LLNPosition)
            End If
        End If
    End Sub
#End Region
#Region "GetZOrderPosition"
    ''' <summary>
    ''' 0 is the first shape drawn. A shape not in the list gives Count.
    ''' </summary>
    Public Function GetZOrderPosition(ByVal shape As SdoShape) As Integer
        ' Counts nodes until shape is found by reference, so the cost grows with its depth in the
        ' list.
        Dim idx As Integer = 0
        For Each shp As SdoShape In Me._items
            If shp Is shape Then
                Exit For
            End If
            idx += 1
        Next
        Return idx
    End Function
#End Region
#Region "Search"
    ''' <summary>ヒットテスト ※未使用</summary>
    Public Function HitTest(ByRef hitPoint As SdoPoint) As SdoShape
        Dim rtn As SdoShape = Nothing
        ' Walks down from the top shape and returns the first hit whose layer can be edited;
        ' Nothing when there is none.
        If 0 < Me._items.Count Then
            Dim g As SdoShape = Me.Last
            Do While g IsNot Nothing
                '操作可能レイヤの確認
                If g.Layer.CanEdit Then
                    'ポイントテスト
                    If g.HitTest(hitPoint) Then
                        rtn = g
                        Exit Do
                    End If
                End If
                g = Me.Previous(g)
            Loop
        End If
        Return rtn
    End Function
    ''' <summary>ヒットテスト ※未使用</summary>
    Public Function HitTest(ByRef hitRect As SdoRectRegion) As SdoShape

        Dim rtn As SdoShape = Nothing
        ' HitTestShapeList is told to stop at the first hit, so the list holds at most the topmost
        ' visible match.
        Dim shps As SdoShapeList = HitTestShapeList(hitRect, True)
        If 0 < shps.Count Then
            rtn = shps.Item(0)
        End If
        Return rtn
    End Function
    ''' <summary> "バー内で表示可能なシェイプ" を検索する</summary>
    Public Function HitTestShapeList(ByRef hitRect As SdoRectRegion, ByVal isFirstHitExit As Boolean) As SdoShapeList
        ' Walks from the top down, so the list is topmost first. Only shapes on layers that are
        ' both visible and enabled count.
        Dim retShapes As New SdoShapeList
        If Me._items.Count > 0 Then
            Dim g As SdoShape = Me.Last
            Do While g IsNot Nothing
                With g.Layer
                    If .Visible AndAlso .Enabled Then
                        If g.SearchOfVisible(hitRect) Then
                            retShapes.Add(g)
                            If isFirstHitExit Then
                                Exit Do
                            End If
                        End If
                    End If
                End With
                g = Me.Previous(g)
            Loop
        End If
        Return retShapes
    End Function
    ''' <summary>ヒットテスト</summary>
    Public Function Search(ByVal hitPoint As SdoPoint) As SdoShape
        ' Uses the standard hit margin around the point and starts from the top shape.
        Return Search(hitPoint, Nothing, SdoConstants.HitTestShapeMarginMM)
    End Function
    Public Function Search(ByVal hitPoint As SdoPoint, ByVal startItem As SdoShape) As SdoShape
        Return Search(hitPoint, startItem, SdoConstants.HitTestShapeMarginMM)
    End Function
    ''' <summary>ヒットテスト</summary>
    Public Function Search(ByVal hitPoint As SdoPoint, ByVal startItem As SdoShape, _
        ByVal permitted As Double) As SdoShape
        ' A square of half-width permitted: point (10,10) with 0.5 gives
        ' (9.5,9.5)-(10.5,10.5).
        Dim hitRect As New SdoRectRegion(hitPoint.X - permitted, hitPoint.Y - permitted, hitPoint.X + permitted, hitPoint.Y + permitted)
        Return Me.Search(hitRect, startItem)
    End Function
    ''' <summary>ヒットテスト</summary>
    Public Function Search(ByVal hitRect As SdoRectRegion) As SdoShape
        Return Search(hitRect, Nothing)
    End Function
    ''' <summary>ヒットテスト</summary>
    Public Function Search(ByVal hitRect As SdoRectRegion, ByVal startItem As SdoShape) As SdoShape
        ' There is no layer test here, unlike HitTestShapeList; any shape whose Search matches
        ' counts.
        Dim rtn As SdoShape = Nothing
        If Me._items.Count > 0 Then
            Dim g As SdoShape = Nothing
            If startItem Is Nothing Then
                g = Last()
            Else
                ' Starting below startItem lets repeated calls step through overlapping
                ' shapes. startItem must be in this collection.
                g = Previous(startItem)
            End If
            Do While g IsNot Nothing
                If g.Search(hitRect) Then
                    rtn = g
                    Exit Do
                End If
                g = Previous(g)
            Loop
        End If
        Return rtn
    End Function
    ''' <summary>ヒットテスト</summary>
    Public Function SearchShapeList(ByVal hitRect As SdoRectRegion) As SdoShapeList
        ' Collects every match, topmost first, with no layer test.
        Dim rtn As New SdoShapeList
        If Me._items.Count > 0 Then
            Dim g As SdoShape = Me.Last
            Do While g IsNot Nothing
                If g.Search(hitRect) Then rtn.Add(g)
                g = Me.Previous(g)
            Loop
        End If
        Return rtn
    End Function
    ''' <summary>ヒットテスト</summary>
    Public Function SearchPointIntersect(ByVal searchItem As SdoShape, ByRef searchPoint As SdoPoint, ByRef foundPoint As SdoPoint) As Boolean
        foundPoint = New SdoPoint(0.0R, 0.0R)
        ' Only these six shape types are tested; any other type returns False with foundPoint at
        ' (0,0).
        If searchItem.ShapeType <> SdoShapeTypes.線分 AndAlso _
            searchItem.ShapeType <> SdoShapeTypes.直角ポリライン AndAlso _
            searchItem.ShapeType <> SdoShapeTypes.ポリライン AndAlso _
            searchItem.ShapeType <> SdoShapeTypes.円 AndAlso _
            searchItem.ShapeType <> SdoShapeTypes.長方形 AndAlso _
            searchItem.ShapeType <> SdoShapeTypes.イメージ Then
            Return False
        End If
        '初期値
        Dim minIntersectDistanceX As Double = _page.ScreenDevice.GetWorldWidth(SdoConstants.HitTestIntersectPointMarginPixel)
        ' The margin is a fixed pixel count that the page's screen device turns into a world width
        ' and height, so this method needs a page.
        Dim minIntersectDistanceY As Double = _page.ScreenDevice.GetWorldHeight(SdoConstants.HitTestIntersectPointMarginPixel)
        Dim intersectRect As New SdoRectRegion(searchPoint.X - minIntersectDistanceX, searchPoint.Y - minIntersectDistanceY, searchPoint.X + minIntersectDistanceX, searchPoint.Y + minIntersectDistanceY)
        ' A quick bounding test before any edges are walked.
        If Not searchItem.ContainsRectRegion(intersectRect) Then
            Return False
        End If
        '検索シェイプの各ラインについて処理する
        With searchItem.WorkDatas
            For i As Integer = 0 To .Count - 1
                '対象ラインの設定
                Dim nextIndex As Integer = 0
                ' Edges wrap from the last point back to the first whether or not the shape is
                ' Closed.
                If i <> .Count - 1 Then
                    nextIndex = i + 1
                End If
                ' Edges wrap from the last point back to the first. Only edges of searchItem that
                ' reach the search box are tested against other shapes.
                If SdoTools.LineInRect(intersectRect, .Item(i), .Item(nextIndex)) Then
                    '検出領域と接触しており、交点のあるシェイプを求める
                    Dim shp As SdoShape = Me.Last
                    Do While shp IsNot Nothing
                        ' Shapes on layers that do not allow point search are passed over.
                        If shp.Layer.CanPointSearch Then
                            'グループ、テキスト以外の場合
                            If shp.ContainsRectRegion(intersectRect) AndAlso _
                                    shp.ShapeType <> SdoShapeTypes.グループ AndAlso _
                                    shp.ShapeType <> SdoShapeTypes.テキスト Then
                                For ri As Integer = 0 To shp.WorkDatas.Count - 1

                                    Dim shpNextIndex As Integer = 0

                                    If ri <> shp.WorkDatas.Count - 1 Then
                                        shpNextIndex = ri + 1
                                    End If
                                    Dim PD1 As SdoPoint = shp.WorkDatas.Item(ri)
                                    Dim PD2 As SdoPoint = shp.WorkDatas.Item(shpNextIndex)
                                    ' Edges that merely share an endpoint are skipped, so corners
                                    ' where lines meet do not count as crossings.
                                    If SdoTools.LineContactLine(.Item(i), .Item(nextIndex), PD1, PD2) Then
                                        '接点は特異点でないか
                                        If .Item(i).Identical(PD1) Then Continue For
                                        If .Item(i).Identical(PD2) Then Continue For
                                        If .Item(nextIndex).Identical(PD1) Then Continue For
                                        If .Item(nextIndex).Identical(PD2) Then Continue For

                                        Dim ip As New SdoPoint
                                        SdoTools.GetLineIntersectPoint(.Item(i), .Item(nextIndex), PD1, PD2, ip)
                                        ' The first crossing found, walking from the topmost
                                        ' shape down, is returned, not the nearest one.
                                        If SdoTools.PointInRect(intersectRect, ip.X, ip.Y) Then
                                            foundPoint = ip
                                            Return True
                                        End If
                                    End If
                                Next
                            End If
                        End If
                        shp = Me.Previous(shp)
                    Loop
                End If
            Next
        End With
        Return False
    End Function
#End Region
#Region "表示"
    ''' <summary>
    ''' Painted in list order, so later shapes cover earlier ones. Shapes whose view rectangle
    ''' does not touch the device view are skipped.
    ''' </summary>
    Public Sub Draw(ByVal d As SdoShapeDrawArgs)
        ' Draw and DrawBackground split shapes by their layer's Background flag, so a shape on a
        ' visible layer is painted by only one of them.
        If Not d.PrintMode Then
            For Each shp As SdoShape In Me._items
                With shp.Layer
                    If Not .Background Then
                        If .Visible Then
                            '表示可能範囲内に含まれる場合、表示処理を行う
                            If shp.ViewRectRegion.IsContact(d.Device.ViewWorldRectRegion) Then
                                shp.Draw(d)
                            End If
                        End If
                    End If
                End With
            Next
        Else
            For Each shp As SdoShape In Me._items
                With shp.Layer
                    If Not .Background Then
                        ' In print mode the layer must also be marked Printed.
                        If .Visible AndAlso .Printed Then
                            '表示可能範囲内に含まれる場合、表示処理を行う
                            If shp.ViewRectRegion.IsContact(d.Device.ViewWorldRectRegion) Then
                                shp.Draw(d)
                            End If
                        End If
                    End If
                End With
            Next
        End If
    End Sub
    Public Sub DrawBackground(ByVal d As SdoShapeDrawArgs)
        ' The same rules as Draw, applied to background layers only.
        If Not d.PrintMode Then
            For Each shp As SdoShape In Me._items
                With shp.Layer
                    If .Background Then
                        If .Visible Then
                            '表示可能範囲内に含まれる場合、表示処理を行う
                            If shp.ViewRectRegion.IsContact(d.Device.ViewWorldRectRegion) Then
                                shp.Draw(d)
                            End If
                        End If
                    End If
                End With
            Next
        Else
            For Each shp As SdoShape In Me._items
                With shp.Layer
                    If .Background Then
                        If .Visible AndAlso .Printed Then
                            '表示可能範囲内に含まれる場合、表示処理を行う
                            If shp.ViewRectRegion.IsContact(d.Device.ViewWorldRectRegion) Then
                                shp.Draw(d)
                            End If
                        End If
                    End If
                End With
            Next
        End If
    End Sub
    Public Sub DrawFunctionPoints(ByVal d As SdoShapeDrawArgs)
        ' Function points are drawn in key-list order for shapes on visible layers, with no offset
        ' and no view-area test.
        For i As Integer = 0 To Me._functionPointShapeKeys.Count - 1
            Dim key As Integer = Me._functionPointShapeKeys.Item(i)
            If Me.Contains(key) Then
                With Me.Item(key)
                    If .Layer.Visible Then
                        .DrawFunctionPoints(d, 0.0R, 0.0R)
                    End If
                End With
            End If
        Next
    End Sub
    ''' <summary>
    ''' The colour is the layer DrawColor when set, even in monochrome. Otherwise it is
    ''' d.ShapeColor, or magenta, with magenta turned grey in monochrome.
    ''' </summary>
    Public Sub DrawPageLinkConnectPoints(ByVal d As SdoShapeDrawArgs, ByVal shapeOnly As Boolean, ByVal pageLinkLocationFixed As Boolean)
        Dim dev As SdoDevice = d.Device
        Dim g As Graphics = dev.Graph
        Dim backPen As New Pen(Me._page.EnvironmentColors.Paper, 1.0F)
        Dim defColor As Color = Color.Magenta
        If d.Monochrome Then
            defColor = SdoTools.ConvGrayScaleColor(defColor)
        ElseIf Not SdoTools.IsColorEmpty(d.ShapeColor) Then
            defColor = d.ShapeColor
        End If
        ' A copy of the draw arguments with function points and fill turned off, used only for the
        ' shapeOnly drawing below.
        Dim convd As New SdoShapeDrawArgs(d.Device, d)
        convd.FunctionPointsDraw = False
        convd.FillDraw = False
        For i As Integer = 0 To Me._functionPointShapeKeys.Count - 1
            Dim key As Integer = Me._functionPointShapeKeys.Item(i)
            If Me.Contains(key) Then
                Dim fshp As SdoShape = Me.Item(key)
                With fshp
                    If .FunctionPoints.Count > 0 Then
                        If .Layer.Visible Then
                            Dim hasPageLink As Boolean = False
                            For pi As Integer = 0 To .FunctionPoints.Count - 1
                                With .FunctionPoints(pi)
                                    ' Only page-link points whose PageLinkLocationFixed equals the
                                    ' argument are drawn or counted.
                                    If .PageLink AndAlso .PageLinkLocationFixed = pageLinkLocationFixed Then
                                        If Not shapeOnly Then
                                            Dim br As Brush = Nothing
                                            Dim c As Color = defColor
                                            If Not SdoTools.IsColorEmpty(fshp.Layer.DrawColor) Then
                                                c = fshp.Layer.DrawColor
                                            End If
                                            br = New SolidBrush(c)
                                            ' The world location is turned into device pixels for
                                            ' the marker.
                                            Dim p As Point = dev.GetDevicePoint(.Location.X, .Location.Y)
                                            ' With half-size 3 the marker fills 7×7 pixels from
                                            ' p - 3. It is framed in paper colour from p - 4
                                            ' with size 8.
                                            g.FillRectangle(br, p.X - SdoConstants.ShapeConnectPointHarfPixel, p.Y - SdoConstants.ShapeConnectPointHarfPixel,
                                                SdoConstants.ShapeConnectPointHarfPixel * 2 + 1, SdoConstants.ShapeConnectPointHarfPixel * 2 + 1)
                                            g.DrawRectangle(backPen, p.X - SdoConstants.ShapeConnectPointHarfPixel - 1, p.Y - SdoConstants.ShapeConnectPointHarfPixel - 1,
                                                SdoConstants.ShapeConnectPointHarfPixel * 2 + 2, SdoConstants.ShapeConnectPointHarfPixel * 2 + 2)
                                            ' A brush is made and freed for each point, because
                                            ' the colour can differ from layer to layer.
                                            br.Dispose()
                                        End If
                                        hasPageLink = True
                                    End If
                                End With
                            Next
                            ' With shapeOnly, the top-most ancestor and all its descendants
                            ' are drawn with fill and function points turned off, in place of
                            ' the markers.
                            If shapeOnly AndAlso hasPageLink Then
                                '接続点を含むシェイプの描画
                                Dim shp As SdoShape = .TopMost
                                shp.Draw(convd)
                                If shp.ChildShapeKeys.Count <> 0 Then
                                    For Each childShp As SdoShape In shp.GetAllChildShapeList
                                        childShp.Draw(convd)
                                    Next
                                End If
                            End If
                        End If
                    End If
                End With
            End If
        Next
        ' The pen lives for the whole call and is freed at the end.
        backPen.Dispose()
    End Sub

    ''' <summary>シェイプの移動・サイズ変更中に点や領域を描画する</summary>
    Public Sub DrawMoving(ByVal d As SdoMouseActionDrawArgs, ByVal offsetX As Double, ByVal offsetY As Double)
        ' Root shapes are always drawn; a child only when neither its parent nor its top-most
        ' ancestor is in this collection. LinkedList.Contains scans the list, so each of those
        ' tests costs a full pass.
        For Each shp As SdoShape In Me._items
            Dim isDraw As Boolean = False
            If shp.ParentShapeKey = -1 Then
                isDraw = True
            ElseIf Not Me._items.Contains(shp.ParentShape) AndAlso Not Me._items.Contains(shp.TopMost) Then
                isDraw = True
            End If
            If isDraw Then
                shp.DrawMoving(d, offsetX, offsetY)
            End If
        Next
    End Sub
    Public Sub RefreshAll()
        For Each shp As SdoShape In Me._items
            ' Only shapes with no parent are refreshed, each with Refresh(True).
            If shp.ParentShapeKey = -1 Then
                shp.Refresh(True)
            End If
        Next
    End Sub
    Public Sub RefreshAllText()
        For Each shp As SdoShape In Me._items
            ' Only text shapes are refreshed, each with the default Refresh.
            If shp.ShapeType = SdoShapeTypes.テキスト Then
                shp.Refresh()
            End If
        Next
    End Sub
    Public Sub RefreshSelectionByLayerChanged()
        ' ToArray takes a snapshot first, so removing from Selection does not disturb the loop.
        ' Selected shapes that are not in this collection stay selected.
        For Each shp As SdoShape In Me.Selection.ToArray()
            If Me.Contains(shp) Then
                If Not shp.Layer.CanEdit Then
                    Me.Selection.Remove(shp)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Every child key must exist, because Item throws on a missing one.
    ''' </summary>
    Public Sub SetLayerKey(ByVal item As SdoShape, ByVal layerKey As Integer)
        With item
            ''レイヤキーの書き込み
            .LayerKey = layerKey
            ''子供シェイプが存在する場合、再帰的にレイヤキーの書き込み
            For Each key As Integer In .ChildShapeKeys
                ' The recursion reaches every descendant, so a group moves to the new layer
                ' together with all its children.
                Me.SetLayerKey(Me.Item(key), layerKey)
            Next
        End With
    End Sub
#End Region
#Region "移動・拡大・縮小・回転"
    ''' <summary>
    ''' Divides by ScaleSize: 10 at scale 2 gives 5. Being Double division, a ScaleSize of 0 gives
    ''' an infinite or NaN result rather than an exception.
    ''' </summary>
    Public Function GetLengthToScaleLength(ByVal Length As Double, ByVal ScaleSize As Double) As Double
        Return Length / ScaleSize
    End Function
    ''' <summary>
    ''' The inverse of GetLengthToScaleLength: 5 at scale 2 gives 10.
    ''' </summary>
    Public Function GetScaleLengthToLength(ByVal ScaleLength As Double, ByVal ScaleSize As Double) As Double
        Return ScaleLength * ScaleSize
    End Function

    ''' <summary>シェイプを移動する</summary>
    Public Sub MoveOffset(ByVal offsetX As Double, ByVal offsetY As Double)
        For Each shp As SdoShape In Me._items
            ' Only root shapes are offset and refreshed in this loop; children are not offset
            ' here.
            If shp.ParentShapeKey = -1 Then
                shp.MoveOffset(offsetX, offsetY)
                shp.Refresh()
            End If
        Next
    End Sub
#End Region
#Region "FunctionPoints"
    ''' <summary>
    ''' The shape's own points come first, then each child's, depth first in child-key order.
    ''' Example: a group G with children A and B gives G's points, then A's, then B's. Every key
    ''' must exist, since Item throws.
    ''' </summary>
    Public Function GetFunctionPoints(ByVal key As Integer) As SdoFunctionPoints
        Dim fps As New SdoFunctionPoints
        fps.Import(Me.Item(key).FunctionPoints)
        For Each childKey As Integer In Me.Item(key).ChildShapeKeys
            fps.AddRange(GetFunctionPoints(childKey))
        Next
        Return fps
    End Function
    Public Function GetLocationPoint(ByVal key As Integer) As SdoPoint
        Dim lp As New SdoPoint
        Dim fps As SdoFunctionPoints = Me.GetFunctionPoints(key)
        Dim i As Integer = 0
        With fps
            For i = 0 To .Count - 1
                ' The first LocationPoint in that order wins, so a group's own location point is
                ' preferred over its children's.
                If .Item(i).Type = SdoFunctionPointTypes.LocationPoint Then
                    lp = .Item(i).Location : Exit For
                End If
            Next
        End With
        ' The For loop leaves i at Count when no LocationPoint exists, so the rectangle centre
        ' is used. Example: (0,0)-(10,4) gives (5,2).
        If i >= fps.Count Then
            With Me.Item(key).RectRegion
                lp.X = (.X1 + .X2) / 2.0R
                lp.Y = (.Y1 + .Y2) / 2.0R
            End With
        End If

        Return lp
    End Function
#End Region
#Region "ShapeRange"
    Public Function GetAllRangeRect() As SdoRectRegion
        Return Me.GetAllRangeRect(False)
    End Function
    Public Function GetAllRangeRect(ByVal lineWithInclude As Boolean) As SdoRectRegion
        ' An empty collection gives (0,0)-(0,0) rather than the inverted extremes of
        ' InitMaxMin.
        Dim r As New SdoRectRegion(0.0R, 0.0R, 0.0R, 0.0R)
        If Me._items.Count > 0 Then
            r.InitMaxMin()
            For Each shp As SdoShape In Me._items
                With shp
                    Dim shpr As New SdoRectRegion(.RectRegion)
                    If lineWithInclude Then
                        ' Half the line width is added on every side. Width 2 widens each edge
                        ' by 1.
                        If .LineDraw AndAlso .LineWidth <> 0.0R Then
                            Dim lineWd As Double = .LineWidth / 2.0R
                            shpr.X1 -= lineWd
                            shpr.Y1 -= lineWd
                            shpr.X2 += lineWd
                            shpr.Y2 += lineWd
                        End If
                    End If
                    If shpr.X1 < r.X1 Then
                        r.X1 = shpr.X1
                    End If
                    If shpr.Y1 < r.Y1 Then
                        r.Y1 = shpr.Y1
                    End If
                    If shpr.X2 > r.X2 Then
                        r.X2 = shpr.X2
                    End If
                    If shpr.Y2 > r.Y2 Then
                        r.Y2 = shpr.Y2
                    End If
                End With
            Next
            ' Optimize runs once, after every shape has widened the box.
            r.Optimize()
        End If
        Return r
    End Function
#End Region
#Region "GetTopBottomShape"
    Public Function GetBottomMostDrawShape(ByVal shapeType As SdoShapeTypes) As SdoShape
        Return Me.GetBottomMostDrawShape(shapeType, Nothing)
    End Function
    ''' <summary>図面上の最下部に描画されているシェイプを取得する</summary>
    Public Function GetBottomMostDrawShape(ByVal shapeType As SdoShapeTypes, ByVal excludeShapeList As SdoShapeList) As SdoShape
        Dim rtn As SdoShape = Nothing
        ' Walks from the bottom, so the first match in list order is the lowest drawn shape of
        ' that type; Nothing when none matches.
        For Each shp As SdoShape In Me._items
            If excludeShapeList Is Nothing OrElse Not excludeShapeList.Contains(shp) Then
                If shp.ShapeType = shapeType Then
                    rtn = shp
                    Exit For
                End If
            End If
        Next
        Return rtn
    End Function
    Public Function GetTopMostDrawShape(ByVal shapeType As SdoShapeTypes) As SdoShape
        Return Me.GetTopMostDrawShape(shapeType, Nothing)
    End Function
    ''' <summary>図面上の最上部に描画されているシェイプを取得する</summary>
    Public Function GetTopMostDrawShape(ByVal shapeType As SdoShapeTypes, ByVal excludeShapeList As SdoShapeList) As SdoShape
        Dim rtn As SdoShape = Nothing
        ' Walks from the top down, so the first match is the highest drawn shape of that type;
        ' Nothing when none matches.
        Dim pos As LinkedListNode(Of SdoShape) = Me._items.Last
        Do While pos IsNot Nothing
            If excludeShapeList Is Nothing OrElse Not excludeShapeList.Contains(pos.Value) Then
                If pos.Value.ShapeType = shapeType Then
                    rtn = pos.Value
                    Exit Do
                End If
            End If
            pos = pos.Previous
        Loop
        Return rtn
    End Function
#End Region
    ''' <summary>指定範囲内にあるシェイプを取得</summary>
    Public Function GetRectInVisibleShapeList(ByRef rectRegion As SdoRectRegion) As SdoShapeList

        Dim rtn As New SdoShapeList
        ' No layer test; shapes come out in drawing order, bottom first.
        For Each shp As SdoShape In Me._items
            If shp.SearchOfVisible(rectRegion) Then
                rtn.Add(shp)
            End If
        Next

        Return rtn
    End Function

#Region "Import"
    ''' <summary>
    ''' Keys, layer keys and order are kept as in the source, and the disposed flag is copied
    ''' too.
    ''' </summary>
    Public Overridable Sub Import(ByVal sourceCollection As SdoShapeCollection)
        ' Clears first, so the collection ends up holding only copies of the source's shapes.
        Me.Clear()
        With sourceCollection
            Me._isDisposed = ._isDisposed
            For Each sshp As SdoShape In ._items
                ' Each shape is rebuilt here with the source's key and layer key and then filled
                ' through Import, so the new shapes are separate objects from the source's.
                Dim dshp As SdoShape = Me.Add(sshp.ShapeType, sshp.Key, sshp.LayerKey)
                dshp.Import(sshp)
            Next
            ' The key lists are copied after the shapes, so their keys refer to shapes that now
            ' exist.
            Me._startingPointShapeKeys.Import(._startingPointShapeKeys)
            Me._functionPointShapeKeys.Import(._functionPointShapeKeys)
            Me._lineTipConnectionInfoShapeKeys.Import(._lineTipConnectionInfoShapeKeys)
        End With
        ' Root shapes are refreshed once every shape is in place.
        Me.RefreshAll()
    End Sub
#End Region
#Region "Xmlの読み込み"
    ''' <summary>
    ''' Every child node must be an element; For Each casts each one to XmlElement and throws
    ''' InvalidCastException otherwise.
    ''' </summary>
    Public Overridable Sub LoadXml(ByVal parent As System.Xml.XmlElement, ByVal args As SdoReadXmlIOArgs)

        ' Starts empty, so reading into a used collection does not add to what was there.
        Me.Clear()
        For Each ne As System.Xml.XmlElement In parent.ChildNodes
            ' Each element becomes a shape through Add(XmlElement), which keeps its saved key.
            Me.Add(ne, args)
        Next
        '削除用リスト作成と存在しない子供のシェイプキーを削除
        Dim removeKeys As New List(Of SdoShape)
        For Each shp As SdoShape In Me
            With shp
                '存在しない子供のシェイプキーを削除
                For i As Integer = .ChildShapeKeys.Count - 1 To 0 Step -1
                    ' Walks backwards, so RemoveAt does not shift indexes that are still to be
                    ' checked.
                    Dim childKey As Integer = .ChildShapeKeys(i)
                    If Not Me.Contains(childKey) Then
                        .ChildShapeKeys.RemoveAt(i)
                        ' A missing child is reported through HasError instead of failing the
                        ' load.
                        args.HasError = True
                    End If
                Next
                ' A group left with no existing children is removed and reported through
                ' HasError.
                If .ShapeType = SdoShapeTypes.グループ AndAlso .ChildShapeKeys.Count = 0 Then
                    removeKeys.Add(shp)
                    args.HasError = True
                End If
            End With
        Next
        '削除処理
        For Each shp As SdoShape In removeKeys
            ' Removal waits until the enumeration above has finished, because changing the list
            ' inside For Each throws. Such a group has no children left, so only the group itself
            ' goes.
            Me.Remove(shp)
        Next
        ' Refresh runs after the cleanup, so groups removed above are not refreshed.
        RefreshAll()
    End Sub
    ''' <summary>
    ''' Each shape goes into an "Item" element in drawing order. LoadXml reads every child
    ''' element whatever its name.
    ''' </summary>
    Public Overridable Sub WriteXml(ByVal writer As System.Xml.XmlWriter, ByVal args As SdoWriteXmlIOArgs)
        For Each shp As SdoShape In Me
            ' One element per shape; the shape writes its own attributes and content inside it.
            writer.WriteStartElement("Item")
            shp.WriteXml(writer, args)
            writer.WriteEndElement()
        Next
    End Sub
#End Region
#Region "GetObjectData"
    ''' <summary>
    ''' With ISerializable only the "Items" entry is written; the field attributes above do not
    ''' decide what is stored. The special key lists are not written.
    ''' </summary>
    Public Sub GetObjectData(ByVal info As SerializationInfo, _
     ByVal context As StreamingContext) Implements _
     ISerializable.GetObjectData
        Dim listData As New List(Of Byte())
        ' Shapes are written in list order, so the drawing order comes back on load.
        For Each shp As SdoShape In Me._items
            ' Each shape serializes itself, and ToBytes gives the array stored in the list.
            Dim seData As SdoSerializeData = shp.Serialize(True)
            listData.Add(seData.ToBytes)
        Next
        ' The constructor that takes SerializationInfo reads this entry back under the same name.
        info.AddValue("Items", listData)
    End Sub
#End Region
End Class
#End Region
