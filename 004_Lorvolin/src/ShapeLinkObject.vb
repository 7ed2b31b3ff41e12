' Holds the link information attached to a drawn shape and its text shape on a floor's page, and
' manages a keyed collection of such objects. ShapeLinkObject stores only floor, shape and
' text-shape keys. It resolves the Floor, Page, Shape, TextShape and Layer objects lazily and
' caches them behind flags until Refresh, LoadXml or a setter resets them.
' ShapeLinkObjectSelecter.Refresh clears every item's caches and then hands each item the
' collection. ConnectionPoints needs that collection to match this object's connect points against
' the same points on other items. Shape tags written by SetShapeTagDatas let the collection map a
' shape back to its primary link object.
Option Strict Off

Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Belnedex.DrawingObjects
Imports Belnedex.Utilities
Imports Lorvolin.DocumentObjects

#Region "ShapeLinkObject"

''' <summary>リンク図形情報オブジェクトの基本クラス</summary>
<Serializable()> _
Public MustInherit Class ShapeLinkObject
    Inherits ModelIntKeyListItem

    ''' <summary>
    ''' Excluded from binary serialization, so after deserialization the document reference is
    ''' Nothing and Floor resolves to Nothing until _document is reassigned.
    ''' </summary>
    <NonSerialized()> _
    Protected _document As Document

    Sub New(ByVal document As Document, _
            ByVal objectTypeKey As ShapeLinkObjectTypeKeys)
        ' The document must not be Nothing, because its UndoManager is read before the field is
        ' stored.
        MyBase.New(document.UndoManager)

        _document = document
        _objectTypeKey = objectTypeKey
    End Sub

    ''' <summary>リンク図形情報オブジェクトの名称</summary>
    Public MustOverride ReadOnly Property ObjectName() As String

    ''' <summary>情報オブジェクトの種類キー</summary>
    Public Property ObjectTypeKey() As ShapeLinkObjectTypeKeys
        Get
            Return _objectTypeKey
        End Get
        Set(ByVal Value As ShapeLinkObjectTypeKeys)
            _objectTypeKey = Value
        End Set
    End Property

    ''' <summary>
    ''' None until a constructor or the setter assigns a type; WriteXml writes it as an integer and
    ''' CreateFromXml reads it back to choose what to create.
    ''' </summary>
    Private _objectTypeKey As ShapeLinkObjectTypeKeys = ShapeLinkObjectTypeKeys.None

    ''' <summary>図形グループの主オブジェクトかどうか</summary>
    Public Property IsShapeGroupPrimary() As Boolean
        Get
            Return _isShapeGroupPrimary
        End Get
        Set(ByVal Value As Boolean)
            _isShapeGroupPrimary = Value
        End Set
    End Property

    ''' <summary>テーブルで表示する文字列
    ''' テキストを持つshapelinkobjectの場合、オーバーライドしてテキストを返す
    ''' </summary>
    Public Overridable Property Text() As String
        Get
            ' The base implementation simply forwards to the text shape, so reading and writing
            ' Text goes through TextShapeText and records no undo entry.
            Return TextShapeText
        End Get
        Set(ByVal Value As String)
            TextShapeText = Value
        End Set
    End Property

    ''' <summary>現在のshapelinkobjectに設定されているtextshapeの文字列</summary>
    Public Property TextShapeText() As String
        Get
            ' デフォルトでは空文字を返す
            Dim s As String = ""

            ' Resolved through the cached TextShape property, so a stale key or missing page
            ' yields Nothing and the getter returns the empty string.
            Dim tsp As SdoTextShape = TextShape

            If Not tsp Is Nothing Then

                s = tsp.Text

            End If

            Return s

        End Get
        Set(ByVal value As String)
            ' Passes False, so assigning text through the property changes the shape without
            ' adding an undo buffer.
            SetTextShapeContants(value, False)
        End Set
    End Property

    ''' <summary>set the shapelinkobject's textshape with specified text.
    ''' </summary>
    ''' <param name="newText"></param>
    ''' <param name="modifyUndo">whether to modify the undo table</param>
    Protected Sub SetTextShapeContants(ByVal newText As String, ByVal modifyUndo As Boolean)

        ' Does nothing when no text shape resolves, so setting text on an object without one is
        ' silently ignored.
        Dim tsp As SdoTextShape = TextShape

        If Not tsp Is Nothing Then

            ' The undo buffers belong to the page that owns the text shape, not to the page cached
            ' by the Page property.
            Dim ownerPage As SdoPage = tsp.OwnerCollection.Page

            'Undo 記録のチェック
            If tsp.Text <> newText Then

                ' The undo entry and the final refresh target the outermost shape containing the
                ' text, so the whole composite is captured and redrawn.
                Dim topMostShape As SdoShape = tsp.TopMost

                ' The buffer is created and added before the text changes, so undo can restore the
                ' earlier state of the top shape.
                If modifyUndo = True Then
                    Dim buff As SdoUndoBuffer = ownerPage.UndoBuffers.Create

                    buff.AddShape(SdoUndoActionTypes.Edit, _
                                    topMostShape.Key, True, False)

                    ownerPage.UndoBuffers.Add(buff)
                End If

                ' Skipped entirely when the text is unchanged, so no undo entry or refresh is
                ' produced for identical text.
                tsp.Text = newText

                '計算用ワークを操作したときはNonSnapFlagを設定する
                'スナップポイントの再設定を抑制するため
                tsp.NonSnapFlags = SdoShapeNonSnapFlags.All

                ' The text shape is refreshed first and the top shape afterwards with True, so the
                ' container is recomputed after its child has its new text.
                tsp.Refresh()

                topMostShape.Refresh(True)

            End If

        End If

    End Sub

    ''' <summary>リンクオブジェクトのshape属性を生成するときに
    ''' textshape生成に使われる文字列をつくる
    ''' overridableなので、各shapelinkobjectによってオーバーライドする。
    ''' </summary>
    ''' <returns></returns>
    Public Overridable Function CreateTextShapeContants() As String

        ' Overridable; the base implementation supplies empty text for a newly built text shape.
        Return ""

    End Function

    ''' <summary>リンク情報オブジェクトが設定されている階のキー</summary>
    ''' <remarks></remarks>
    Public ReadOnly Property FloorKey() As ModelIntKey
        Get
            Return _floorKey
        End Get
    End Property
    ''' <summary>キー</summary>
    Private _floorKey As ModelIntKey = 0


    ''' <summary>リンク情報オブジェクトが設定されている階</summary>
    ''' <remarks></remarks>
    Public Property Floor() As Floor
        Get
            ' Resolved only once per reset; when the document is missing or has no floor with
            ' _floorKey, Nothing is cached and returned until Refresh or LoadXml clears
            ' _isFloorSet.
            If Not _isFloorSet Then
                If (Not _document Is Nothing AndAlso _document.Floors.Contains(_floorKey)) Then
                    _floor = _document.Floors.Item(_floorKey)
                Else
                    _floor = Nothing
                End If
                _isFloorSet = True
            End If
            Return _floor
        End Get
        Set(ByVal Value As Floor)
            ' A Nothing floor stores key 0, which is what FloorKey reports and WriteXml writes for
            ' an unassigned floor.
            _floor = Value
            If Value Is Nothing Then
                _floorKey = 0
            Else
                _floorKey = Value.Key
            End If
            _isFloorSet = True

            '階を変更したとき、pageはきりかえる必要がある
            _page = Nothing
            ' Clearing the page flag makes the next Page read derive the page from the new floor;
            ' the shape and text-shape caches are left untouched here.
            _isPageSet = False

        End Set
    End Property
    <NonSerialized()> _
    Private _floor As Floor = Nothing

    <NonSerialized()> _
    Private _isFloorSet As Boolean = False


    ''' <summary>リンク図形情報オブジェクトが設定されている図</summary>
    ''' <remarks></remarks>
    Protected ReadOnly Property Page() As SdoPage
        Get
            ' Derived from Floor.Page, so the page is Nothing whenever the floor cannot be
            ' resolved.
            If Not _isPageSet Then
                _page = Nothing
                If Not Floor Is Nothing Then
                    _page = Floor.Page
                End If
                _isPageSet = True
            End If
            Return _page
        End Get
    End Property

    <NonSerialized()> _
    Private _page As SdoPage

    <NonSerialized()> _
    Private _isPageSet As Boolean

    ''' <summary>作画図形のキー</summary>
    ''' <remarks></remarks>
    Public ReadOnly Property ShapeKey() As Integer
        Get
            Return _shapeKey
        End Get
    End Property
    ''' <summary>
    ''' -1 marks no shape, both initially and after the setter receives Nothing or RemoveShapes
    ''' runs.
    ''' </summary>
    Private _shapeKey As Integer = -1

    ''' <summary>作画図形</summary>
    ''' <remarks></remarks>
    Public Property Shape() As SdoShape
        Get

            ' Looks the key up on the current page once and caches the result, including Nothing
            ' when the page lacks the key; later reads reuse it until Refresh or LoadXml.
            If Not _isShapeSetting Then

                _shape = Nothing

                Dim currentPage As SdoPage = Me.Page

                If Not currentPage Is Nothing Then

                    If currentPage.Shapes.Contains(_shapeKey) Then

                        _shape = currentPage.Shapes.Item(_shapeKey)

                    End If

                End If

                _isShapeSetting = True

            End If

            Return _shape

        End Get
        Set(ByVal value As SdoShape)

            _shape = value

            ' The key follows the assigned shape so that WriteXml persists it and a later lookup
            ' after Refresh finds the same shape.
            If value Is Nothing Then
                _shapeKey = -1
            Else
                _shapeKey = value.Key
            End If

            _isShapeSetting = True

        End Set
    End Property
    <NonSerialized()> _
    Private _shape As SdoShape = Nothing

    <NonSerialized()> _
    Private _isShapeSetting As Boolean

    ''' <summary>テキスト図形のキー</summary>
    ''' <remarks></remarks>
    Public ReadOnly Property TextShapeKey() As Integer
        Get
            Return _textShapeKey
        End Get
    End Property
    Private _textShapeKey As Integer = -1

    ''' <summary>テキスト図形</summary>
    ''' <remarks></remarks>
    Public Property TextShape() As SdoTextShape
        Get
            ' Same lazy lookup as Shape, but TryCast yields Nothing when the keyed shape exists
            ' but is not an SdoTextShape.
            If Not _isTextShapeSetting Then
                _textShape = Nothing
                Dim currentPage As SdoPage = Me.Page
                If Not currentPage Is Nothing Then
                    If currentPage.Shapes.Contains(_textShapeKey) Then
                        _textShape = TryCast(currentPage.Shapes.Item(_textShapeKey), SdoTextShape)
                    End If
                End If
                _isTextShapeSetting = True
            End If
            Return _textShape
        End Get
        Set(ByVal value As SdoTextShape)
            _textShape = value
            If value Is Nothing Then
                _textShapeKey = -1
            Else
                _textShapeKey = value.Key
            End If
            _isTextShapeSetting = True
        End Set
    End Property
    <NonSerialized()> _
    Private _textShape As SdoTextShape = Nothing

    <NonSerialized()> _
    Private _isTextShapeSetting As Boolean

    ''' <summary>
    ''' Removes the body shape, then the text shape, from their owning collections and resets the
    ''' keys to -1; the resolved flags stay set, so the properties keep returning Nothing without
    ''' another lookup.
    ''' </summary>
    Public Sub RemoveShapes()

        If Not Shape Is Nothing Then
            Shape.OwnerCollection.Remove(Shape, True)
            _shapeKey = -1
            _shape = Nothing
        End If
        If Not TextShape Is Nothing Then
            TextShape.OwnerCollection.Remove(TextShape, True)
            _textShapeKey = -1
            _textShape = Nothing
        End If
    End Sub

    ''' <summary>テキスト図形を作成するときに
    ''' テキスト図形を格納するレイヤをつくる
    ''' </summary>
    ''' <param name="sourceLayer">テキスト図形を新規作成するためのひな型にするレイヤ</param>
    ''' <param name="addedLayerList">すでに追加したレイヤ</param>
    ''' <returns></returns>
    Public Overridable Function CreateTextLayer(ByVal sourceLayer As SdoLayer, _
        ByVal addedLayerList As List(Of SdoLayer)) As SdoLayer

        ' Overridable hook; the base implementation creates no layer and returns Nothing.
        Return Nothing

    End Function

    ''' <summary>リンク情報オブジェクトのtextshapeを作成する</summary>
    ''' <param name="layer"></param>
    ''' <returns></returns>
    Public Overridable Function CreateTextShape(ByVal layer As SdoLayer) As SdoTextShape

        Return Nothing

    End Function

    ''' <summary>リンク情報オブジェクトが設定されている図形のレイヤー</summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Layer() As SdoLayer
        Get
            ' Taken from the resolved body shape and cached; Nothing when there is no shape.
            If Not _isLayerSetting Then
                _layer = Nothing
                If Not Shape Is Nothing Then
                    _layer = Shape.Layer
                End If
                _isLayerSetting = True
            End If
            Return _layer
        End Get
    End Property
    <NonSerialized()> _
    Private _layer As SdoLayer

    <NonSerialized()> _
    Private _isLayerSetting As Boolean

    ''' <summary>
    ''' プロパティ記述子情報取得
    ''' </summary>
    Public ReadOnly Property PropertyDescriptors() As PropertyDescriptorCollection
        Get

            ' Double-checked locking: the outer test avoids the lock once the collection exists,
            ' and the inner test stops two threads that both passed the outer test from computing
            ' it twice.
            If (_propertyDescriptors Is Nothing) Then
                SyncLock _propertyDescriptorsLockObj
                    If (_propertyDescriptors Is Nothing) Then
                        _propertyDescriptors = TypeDescriptor.GetProperties(Me)
                    End If
                End SyncLock
            End If
            Return _propertyDescriptors

        End Get
    End Property

    ''' <summary>プロパティ記述子情報</summary>
    <NonSerialized()> _
    Private _propertyDescriptors As PropertyDescriptorCollection = Nothing

    ''' <summary>プロパティ記述子情報をロックするためのオブジェクト</summary>
    <NonSerialized()> _
    Private _propertyDescriptorsLockObj As Object = New Object

    ''' <summary>
    ''' The lock object is not serialized, and field initializers do not run during formatter
    ''' deserialization, so without this it would be Nothing and SyncLock would throw.
    ''' </summary>
    <OnDeserialized()> _
    Private Sub OnDeserializedRestoreLock(ByVal context As StreamingContext)
        _propertyDescriptorsLockObj = New Object
    End Sub


    ''' <summary>
    ''' リンク情報関数点
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly Property FunctionPoints() As List(Of SdoFunctionPoint)
        Get
            ' Built once and cached until Refresh; when no shape resolves, an empty list is
            ' cached.
            If _functionPointList Is Nothing Then
                _functionPointList = New List(Of SdoFunctionPoint)

                Dim ownShape As SdoShape = Me.Shape
                If Not ownShape Is Nothing Then
                    Dim shapeList As SdoShapeList = ownShape.GetAllChildShapeList
                    shapeList.Insert(0, ownShape)


                    ' Endpoints are gathered only when the own shape is not a グループ shape; for one,
                    ' only the children's connect points from the loop below are used.
                    If ownShape.ShapeType <> SdoShapeTypes.グループ Then

                        '図面縁端点の入力を行うため両端点のみ処理を行う。v3.0.0.2
                        For Each item As SdoShape In shapeList
                            ' For a line-type shape, the first and last vertexes become connect
                            ' points; with four vertexes, indexes 0 and 3 are added and the middle
                            ' two are not.
                            If SdoLineTipConnectionInfo.IsLineTypeShape(item) Then
                                Dim point1 As SdoFunctionPoint = New SdoFunctionPoint(SdoFunctionPointTypes.ConnectPoint, _
                                                                       item.Vertexes.Item(0))
                                Dim point2 As SdoFunctionPoint = New SdoFunctionPoint(SdoFunctionPointTypes.ConnectPoint, _
                                                                       item.Vertexes.Item(item.Vertexes.Count - 1))

                                _functionPointList.Add(point1)
                                _functionPointList.Add(point2)

                            End If
                        Next

                    End If


                    '線の接続や組み合わせによる接続

                    For Each childShape As SdoShape In shapeList
                        ' Every shape in the list, the own shape first and then all children,
                        ' contributes its existing function points of type ConnectPoint.
                        For i As Integer = 0 To childShape.FunctionPoints.Count - 1
                            Dim sdoFunctionPoint As SdoFunctionPoint = childShape.FunctionPoints(i)
                            If sdoFunctionPoint.Type = SdoFunctionPointTypes.ConnectPoint Then
                                _functionPointList.Add(sdoFunctionPoint)
                            End If
                        Next
                    Next

                End If
            End If
            Return _functionPointList
        End Get
    End Property
    <NonSerialized()> _
    Private _functionPointList As List(Of SdoFunctionPoint) = Nothing

    ''' <summary>
    ''' Assigned by ShapeLinkObjectSelecter.Refresh and cleared by Refresh, so ConnectionPoints has
    ''' candidates only after the collection has refreshed this item.
    ''' </summary>
    Private _selecter As ShapeLinkObjectSelecter = Nothing

    ''' <summary>
    ''' リンク対象オブジェクトリスト設定プロパティ
    ''' （管理用クラスから設定する）
    ''' </summary>
    ''' <remarks></remarks>
    Public WriteOnly Property Selecter() As ShapeLinkObjectSelecter
        Set(ByVal Value As ShapeLinkObjectSelecter)
            _selecter = Value
        End Set
    End Property

    ''' <summary>
    ''' リンク接続点
    ''' </summary>
    <Serializable()> _
    Public Class ConnectionPoint
        ''' <summary>
        ''' Pairs one of this object's connect points with the link objects found at the same
        ''' location.
        ''' </summary>
        Public ReadOnly FunctionPoint As SdoFunctionPoint = Nothing
        Sub New(ByVal functionPoint As SdoFunctionPoint)
            Me.FunctionPoint = functionPoint
        End Sub
        Public ReadOnly LinkItems As New LinkItemCollection
    End Class

    ''' <summary>リンク項目コレクション</summary>
    <Serializable()> _
    Public Class LinkItemCollection
        Inherits List(Of ShapeLinkObject)

        ''' <summary>指定された型のリンク項目を持っているか？</summary>
        ''' <typeparam name="TItem">リンク項目の型</typeparam>
        ''' <returns>持っているならtrue、持っていないならfalse</returns>
        Public Function ContainsItem(Of TItem As ShapeLinkObject)() As Boolean
            ' TypeOf matches subclasses too, so asking for a base type returns True if any derived
            ' item is present; an empty collection gives False.
            Dim contains As Boolean = False
            For Each item As ShapeLinkObject In Me
                If TypeOf item Is TItem Then
                    contains = True
                    Exit For
                End If
            Next
            Return contains
        End Function

        ''' <summary>指定された型のリンク項目を取得する</summary>
        ''' <typeparam name="TItem">リンク項目の型</typeparam>
        ''' <returns>リンク項目、存在しない場合はnullを返す</returns>
        Public Function GetItem(Of TItem As ShapeLinkObject)() As TItem
            ' Returns the first item in list order assignable to TItem, or Nothing when none
            ' matches.
            Dim item As TItem = Nothing
            For Each checkedItem In Me
                If TypeOf checkedItem Is TItem Then
                    item = CType(checkedItem, TItem)
                    Exit For
                End If
            Next
            Return item
        End Function

        ''' <summary>指定された型のリンク項目をリスト化</summary>
        ''' <typeparam name="TItem">リンク項目の型</typeparam>
        ''' <returns>指定されたリンク項目のリスト</returns>
        Public Function ToList(Of TItem As ShapeLinkObject)() As List(Of TItem)
            ' Keeps every item assignable to TItem in list order; unlike the collection-level
            ' ToList, no shape check is applied.
            Dim items As New List(Of TItem)()
            For Each checkedItem In Me
                Dim item As TItem = TryCast(checkedItem, TItem)
                If Not item Is Nothing Then
                    items.Add(item)
                End If
            Next
            Return items
        End Function
    End Class

    ''' <summary>
    ''' リンク接続有り無しの判定
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>コピー時に接続ありが選択されていなければリンクオブジェクトの関数点を無効にする
    ''' このため、関数をとりだした</remarks>
    Public Function IsConnectedLinkObject() As Boolean

        ' Reading ConnectionPoints here triggers its full computation when it is not cached yet;
        ' the result is True as soon as one point has at least one linked item.
        Dim ret As Boolean = False
        For Each p As ConnectionPoint In ConnectionPoints
            If p.LinkItems.Count <> 0 Then
                ret = True
                Exit For
            End If
        Next
        Return ret

    End Function

    ''' <summary>
    ''' リンク接続点コレクション
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Property ConnectionPoints() As List(Of ConnectionPoint)
        Get
            ' Computed once and cached; if no Selecter has been assigned yet, an empty list is
            ' cached and stays until Refresh clears it.
            If _connectionPoints Is Nothing Then
                _connectionPoints = New List(Of ConnectionPoint)

                If Not _selecter Is Nothing Then
                    '関数点
                    For Each functionPoint In FunctionPoints
                        'リンク対象オブジェクト検索
                        Dim linkItems As New List(Of ShapeLinkObject)
                        'ページ上に図形があるオブジェクト検索
                        Dim existPageLink As Boolean = False
                        For Each item As ShapeLinkObject In _selecter.Items
                            ' Skips this object itself and any item whose shape does not resolve.
                            If (item IsNot Me) AndAlso Not item.Shape Is Nothing Then
                                ' The location is given in this object's floor page, and the other
                                ' item converts it to its own page by offset, so Me.Floor must
                                ' resolve here.
                                Dim targetFunctionPoint As SdoFunctionPoint = item.GetFunctionPoint(Me.Floor.Page, functionPoint.Location)
                                If Not targetFunctionPoint Is Nothing Then
                                    'リンク対象オブジェクト追加v2.0.0.8
                                    linkItems.Add(item)
                                    'ページ上に図形がある場合はRefreshが必要v2.0.0.8
                                    If targetFunctionPoint.PageLink Then
                                        ' One page-linked match is enough to keep every matching
                                        ' item for this point, whatever their floors.
                                        existPageLink = True
                                    End If
                                End If
                            End If
                        Next
                        ' A function point with no matches produces no ConnectionPoint.
                        If linkItems.Count <> 0 Then
                            If existPageLink Then
                                Dim connectionPoint1 As New ConnectionPoint(functionPoint)
                                connectionPoint1.LinkItems.AddRange(linkItems) 'v2.0.0.8
                                _connectionPoints.Add(connectionPoint1)
                            Else
                                'Refreshは行わない階内だけにする v2.0.0.8
                                '階内に直さないと誤接続v3.0.0.0
                                Dim connectionPoint1 As ConnectionPoint = Nothing
                                ' Without a page link, only items whose Floor is the same object
                                ' as this one are kept. With matches A and B on this floor and C
                                ' on another, the point links A and B; if none share the floor, no
                                ' point is added.
                                For Each item As ShapeLinkObject In linkItems
                                    If item.Floor Is Me.Floor Then
                                        If connectionPoint1 Is Nothing Then
                                            connectionPoint1 = New ConnectionPoint(functionPoint)
                                            _connectionPoints.Add(connectionPoint1)
                                        End If
                                        connectionPoint1.LinkItems.Add(item)
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If

            End If
            Return _connectionPoints
        End Get

        Protected Friend Set(ByVal value As List(Of ConnectionPoint))
            ' Lets code in the same assembly or in derived types replace the cached list directly,
            ' bypassing the computation in the getter.
            _connectionPoints = value
        End Set

    End Property
    <NonSerialized()> _
    Private _connectionPoints As List(Of ConnectionPoint) = Nothing

    ''' <summary>
    ''' オブジェクト文字列
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function ToString() As String

        ' Uses the key inherited from ModelIntKeyListItem as the display string.
        Return Key.ToString()

    End Function

    ''' <summary>
    ''' Body tagging runs first so that the group's primary flags are settled before the text shape
    ''' is tagged.
    ''' </summary>
    Public Sub SetShapeTagDatas(ByVal groupLinkObjects As ShapeLinkObject())
        '本体図形の場合
        SetBodyShapeTagDatas(groupLinkObjects)
        'テキストshapeの場合
        SetTextShapeTagDatas()
    End Sub

    ''' <summary>
    ''' Does nothing without a resolved body shape, leaving the group members' primary flags
    ''' unchanged.
    ''' </summary>
    Public Sub SetBodyShapeTagDatas(ByVal groupLinkObjects As ShapeLinkObject())
        If Not Shape Is Nothing Then
            If (Not groupLinkObjects Is Nothing) Then
                For i As Integer = 0 To groupLinkObjects.Length - 1
                    ' Every other member of the group loses primary status, leaving this object as
                    ' the only primary for the shared shape.
                    If (Not groupLinkObjects(i) Is Nothing AndAlso groupLinkObjects(i) IsNot Me) Then
                        groupLinkObjects(i).IsShapeGroupPrimary = False
                    End If
                Next
            End If
            ' The tag links the shape back to this object and to the whole group, which
            ' ItemOfShape and IsRecalc rely on.
            Shape.Tag = New ShapeTagData(Me, groupLinkObjects, ShapeTagData.UseTypes.Body)
        End If
    End Sub

    ''' <summary>
    ''' The text shape is tagged with no group, only this object, and marked as the Text use type.
    ''' </summary>
    Public Sub SetTextShapeTagDatas()
        If Not TextShape Is Nothing Then
            '子供図形と切り離したtextshapeを設定する
            '（リンクオブジェクトを取得するため）
            TextShape.Tag = New ShapeTagData(Me, _
                Nothing, ShapeTagData.UseTypes.Text)
        End If

    End Sub

    Public ReadOnly Property BodyShapeCenter() As SdoPoint
        Get
            ' Computed once and cached until Refresh; without a shape the center stays at (0, 0).
            If Not _isBodyShapeCenterSetting Then
                Dim rootShape = Shape
                If Not rootShape Is Nothing Then
                    Dim targetList = New SdoShapeList(rootShape)
                    '裏部材,背景図形、子供図形をコレクション
                    targetList.AddRange(rootShape.GetAllChildShapeList)
                    ' Iterates backwards so that RemoveAt does not shift unvisited items; グループ and
                    ' 長方形 shapes are dropped before the bounding range is taken.
                    For i = targetList.Count - 1 To 0 Step -1
                        Dim item = targetList(i)
                        If item.ShapeType = SdoShapeTypes.グループ OrElse _
                            item.ShapeType = SdoShapeTypes.長方形 Then
                            targetList.RemoveAt(i)
                        End If
                    Next
                    ' The center of the combined range rectangle of the remaining shapes becomes
                    ' the cached center.
                    _bodyShapeCenter = targetList.GetRangeRect.Center
                Else
                    _bodyShapeCenter = New SdoPoint(0, 0) 'コード解析対応

                End If
                _isBodyShapeCenterSetting = True
            End If
            Return _bodyShapeCenter
        End Get
    End Property
    <NonSerialized()> _
    Private _bodyShapeCenter As New SdoPoint(0, 0) 'コード解析対応

    <NonSerialized()> _
    Private _isBodyShapeCenterSetting As Boolean = False


    ''' <summary>点が図形の線分上にあればtrueを返す</summary>
    Public Shared Function PointOnLine(ByVal shape As SdoShape, ByVal point As SdoPoint) As Boolean
        ' Tests each pair of consecutive work-data points as a segment. With points P0, P1, P2 it
        ' checks P0-P1 and then P1-P2; with fewer than two points no segment is tested and False
        ' is returned.
        Dim result As Boolean = False

        For i = 0 To shape.WorkDatas.Count - 2
            If SdoTools.PointOnLine(point, shape.WorkDatas.Item(i), shape.WorkDatas.Item(i + 1)) Then
                result = True
                Exit For
            End If
        Next

        Return result

    End Function


    ''' <summary>関数点を検索</summary>
    ''' <param name="sourcePage">検索元ページ</param>
    ''' <param name="location">検索元ページの座標</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFunctionPoint(ByVal sourcePage As SdoPage, ByVal location As SdoPoint) As SdoFunctionPoint

        '検索元ページから作成ページのオフセットを求める
        Dim pageOffset As SdoPoint = sourcePage.GetPageOffset(Me.Floor.Page)
        'オフセット測定
        Dim findLocation As SdoPoint = location
        ' Shifts the caller's location by the offset between the source page and this object's
        ' floor page, so it can be compared with this object's stored function points.
        findLocation.Offset(pageOffset)

        ' Returns the first cached function point whose location is identical to the shifted
        ' location, or Nothing.
        Dim functionPoint As SdoFunctionPoint = Nothing
        For Each item In Me.FunctionPoints
            If item.Location.Identical(findLocation) Then
                functionPoint = item
                Exit For
            End If
        Next

        Return functionPoint

    End Function


    ''' <summary>
    ''' リンク対象図形の最初の本体図形を取得
    ''' </summary>
    Protected Overridable Function GetFirstBodyShape() As SdoShape

        ' For a グループ shape, returns the first child in GetAllChildShapeList order that is not 長方形;
        ' if every child is 長方形, the group itself is returned.
        Dim bodyShape As SdoShape = Me.Shape
        If Not bodyShape Is Nothing AndAlso bodyShape.ShapeType = SdoShapeTypes.グループ Then
            For Each checkShape As SdoShape In bodyShape.GetAllChildShapeList
                If checkShape.ShapeType <> SdoShapeTypes.長方形 Then
                    bodyShape = checkShape
                    Exit For
                End If
            Next
        End If

        Return bodyShape

    End Function

    ''' <summary>
    ''' Clears every lazy cache, so the next reads re-resolve floor, page, shapes, layer, center,
    ''' function points and connection points from the stored keys.
    ''' </summary>
    Public Overridable Sub Refresh()
        _isBodyShapeCenterSetting = False
        _isFloorSet = False
        _isShapeSetting = False
        _isPageSet = False
        _isTextShapeSetting = False
        _isLayerSetting = False
        _functionPointList = Nothing
        ' The selecter is dropped as well, so ShapeLinkObjectSelecter.Refresh must assign it after
        ' calling this, or ConnectionPoints will find no candidates.
        _selecter = Nothing
        _connectionPoints = Nothing
    End Sub

    ''' <summary>textshapecontantsを再設定する</summary>
    Public Overridable Sub RefreshTextShapeContants()

    End Sub

    ''' <summary>他のリンク図形情報オブジェクトから値を取り込む
    ''' </summary>
    ''' <param name="source"></param>
    Public Overridable Sub Import(ByVal source As ShapeLinkObject)
        ' The base implementation copies only the group-primary flag from the source.
        _isShapeGroupPrimary = source._isShapeGroupPrimary

    End Sub

    ''' <summary>XMLデータから読込を行う。</summary>
    Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement, ByVal args As ModelXmlIOArgs)
        ' ObjectTypeKey is not read here; CreateFromXml consumes it earlier to decide which object
        ' to construct.
        MyBase.LoadXml(parent, args)

        ' Each key falls back to its current value when the attribute is absent, and the matching
        ' flag is cleared so the next property read resolves the new key.
        _floorKey = XmlTools.GetAttributeValue(parent, "FloorKey", CInt(_floorKey))
        _isFloorSet = False
        _shapeKey = XmlTools.GetAttributeValue(parent, "ShapeKey", _shapeKey)
        _isShapeSetting = False
        _textShapeKey = XmlTools.GetAttributeValue(parent, "TextShapeKey", _textShapeKey)
        _isTextShapeSetting = False

        ' A missing attribute keeps the current value, which is True for a newly constructed
        ' object.
        _isShapeGroupPrimary = XmlTools.GetAttributeValue(parent, "IsShapeGroupPrimary", _isShapeGroupPrimary)
    End Sub

    ''' <summary>オブジェクトの要素データをXMLデータに書込む。</summary>
    Public Overrides Sub WriteXml(ByVal writer As Xml.XmlWriter, ByVal args As ModelXmlIOArgs)
        ' ObjectTypeKey is written first so that CreateFromXml can read it from the element's
        ' attributes on load.
        MyBase.WriteXml(writer, args)

        'リンク図形情報オブジェクトの種類キー
        XmlTools.WriteAttribute(writer, "ObjectTypeKey", CInt(_objectTypeKey))
        XmlTools.WriteAttribute(writer, "FloorKey", CInt(_floorKey), True)
        XmlTools.WriteAttribute(writer, "ShapeKey", _shapeKey, True)
        XmlTools.WriteAttribute(writer, "TextShapeKey", _textShapeKey, True)
        XmlTools.WriteAttribute(writer, "IsShapeGroupPrimary", _isShapeGroupPrimary, True)
    End Sub

    ''' <summary>
    ''' Shared factory used by CreateFromXml with the type key read from XML; this implementation
    ''' returns Nothing for every key.
    ''' </summary>
    Public Shared Function Create(ByVal document As Document, _
                                  ByVal objectTypeKey As ShapeLinkObjectTypeKeys) As ShapeLinkObject

        Return Nothing

    End Function

    ''' <summary>
    ''' True by default, so every object starts as primary until SetBodyShapeTagDatas on another
    ''' member of its group clears the flag.
    ''' </summary>
    Private _isShapeGroupPrimary As Boolean = True

End Class

#End Region

#Region "ShapeLinkObjectSelecter"

''' <summary>リンク図形情報オブジェクトを管理するためのコレクションクラス</summary>
<Serializable()> _
Public Class ShapeLinkObjectSelecter
    Inherits ModelIntKeySelecter(Of ShapeLinkObject)

    ''' <summary>
    ''' Not serialized; IsRecalc and CreateFromXml depend on it, so the collection must be built
    ''' through the constructor.
    ''' </summary>
    <NonSerialized()> _
    Private _document As Document = Nothing

    ''' <param name="document"></param>
    Public Sub New(ByVal document As Document)
        MyBase.New(document.UndoManager)
        _document = document

        ' The handler vetoes writing items whose shape no longer resolves, so XML output omits
        ' link objects whose shapes were deleted.
        AddHandler Me.Items.QueryWriteXmlItem, AddressOf _items_QueryWriteXmlItem
    End Sub

    ''' <summary>図形が削除されていないリンク図形情報オブジェクトの数</summary>
    ''' <remarks>削除されたリンク図形情報オブジェクトをXMLに出力しないで、Keyを詰めたときに、コンストラクタ側のカウンタを合わせるため</remarks>
    Public ReadOnly Property CountOfValid() As Integer
        Get
            ' Counts the same items that the write handler lets through, namely those whose Shape
            ' resolves.
            Dim count As Integer = 0
            For Each item In Me.Items
                If Not item.Shape Is Nothing Then
                    count += 1
                End If
            Next
            Return count
        End Get
    End Property

    ''' <summary>図形からリンク情報オブジェクトの検索</summary>
    ''' <param name="shape"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ItemOfShape(ByVal shape As SdoShape) As ShapeLinkObject
        ' The shape must not be Nothing, because its Tag is read directly.
        Dim result As ShapeLinkObject = Nothing

        'まず図形のタグに格納されている主リンク情報オブジェクトの検索を行う
        Dim tagData As ShapeTagData = TryCast(shape.Tag, ShapeTagData)
        ' The fast path takes the primary object named in the shape's tag; if there is no tag or
        ' its key is not in this collection, a linear scan follows.
        If Not tagData Is Nothing AndAlso _
            Items.Contains(tagData.PrimaryLinkObject.Key) Then
            result = Items(tagData.PrimaryLinkObject.Key)

        Else

            ' The scan compares resolved shapes by reference and returns the first item whose
            ' Shape is this exact object, or Nothing.
            For Each s In Me.Items
                If s.Shape Is shape Then
                    result = s
                    Exit For
                End If
            Next

        End If


        Return result
    End Function

    ''' <summary>指定された型のリンク情報オブジェクトをリスト化</summary>
    ''' <typeparam name="T">リンク情報オブジェクトの型</typeparam>
    ''' <returns>リンク情報オブジェクトのリスト</returns>
    Public Function ToList(Of T As ShapeLinkObject)() As List(Of T)
        ' Items whose shape does not resolve are excluded along with items of other types.
        Dim resultList As New List(Of T)()
        For Each [item] In Me.Items
            Dim targetItem As T = TryCast([item], T)
            If Not targetItem Is Nothing AndAlso Not targetItem.Shape Is Nothing Then
                resultList.Add(targetItem)
            End If
        Next
        Return resultList
    End Function

    ''' <summary>指定された階のリンク情報オブジェクトリスト化</summary>
    ''' <param name="floor">指定する階</param>
    ''' <returns>指定した階のリンク情報オブジェクトのリスト</returns>
    Public Function ToListInFloor(ByVal floor As Floor) As List(Of ShapeLinkObject)
        Return ToListInFloor(Of ShapeLinkObject)(floor)
    End Function

    ''' <summary>指定された型と階でリンク情報オブジェクトのリスト化</summary>
    ''' <typeparam name="T">リンク情報オブジェクトの型</typeparam>
    ''' <param name="floor">指定する階</param>
    ''' <returns>指定された型と階のリンク情報オブジェクトのリスト</returns>
    Public Function ToListInFloor(Of T As ShapeLinkObject)(ByVal floor As Floor) As List(Of T)
        ' Floors are compared by reference, so an item is included only if its resolved Floor is
        ' the same object as the argument and its shape resolves.
        Dim resultList As New List(Of T)()
        For Each [item] In Me.Items
            Dim targetItem As T = TryCast([item], T)
            If Not targetItem Is Nothing AndAlso targetItem.Floor Is floor AndAlso Not targetItem.Shape Is Nothing Then
                resultList.Add(targetItem)
            End If
        Next
        Return resultList
    End Function

    ''' <summary>コレクションに含まれるすべてのリンク情報オブジェクトのRefreshメソッドを呼び出す</summary>
    Public Sub Refresh()

        ' Clearing each item's caches includes its selecter reference, so reassigning Me
        ' afterwards is required for ConnectionPoints to work.
        For Each [item] In Me.Items
            [item].Refresh()

            [item].Selecter = Me

        Next

    End Sub

    ''' <summary>shapelinkobjectに含まれるすべてのitemの
    ''' textshapecontantsを再設定する
    ''' </summary>
    Public Sub RefreshTextShapeContants()

        ' Delegates to each item's overridable hook; the base hook does nothing.
        For Each item In Me.Items
            item.RefreshTextShapeContants()
        Next

    End Sub


    ''' <summary>
    ''' 再計算が必要な図形か？を返す
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsRecalc(ByVal shapeList As SdoShapeList) As Boolean

        Dim ret As Boolean = False

        ' Checks only the first shape's page; an empty list, or a page that belongs to no floor of
        ' the document, returns False without scanning.
        If shapeList.Count <> 0 AndAlso Not _document.Floors.ItemOfPage(shapeList.Item(0).OwnerCollection.Page) Is Nothing Then
            For Each shape As SdoShape In shapeList
                ' A 図面間表示位置同期点 shape sets the result but scanning continues, while the first shape
                ' carrying ShapeTagData stops the loop; either one alone makes the result True.
                If shape.ShapeType = SdoShapeTypes.図面間表示位置同期点 Then
                    ret = True
                ElseIf TypeOf shape.Tag Is ShapeTagData Then
                    ret = True
                    Exit For
                End If
            Next

        End If

        Return ret
    End Function

    ''' <summary>
    ''' 指定された階のリンク情報オブジェクトについて
    ''' 図形にタグデータを設定するメソッド
    ''' </summary>
    ''' <param name="floorSelecter">対象とする階のコレクション</param>
    ''' <remarks></remarks>
    Public Sub LoadShapeTags(ByVal floorSelecter As Floors)

        ' Items are visited in collection order, so the first primary member of a shared shape
        ' tags it and clears the other members' flags first. With A and B on one shape, A tags it
        ' and B is then skipped as no longer primary.
        For Each linkObj In Me.Items

            ' Only items whose floor key is in the given floors and that are still primary are
            ' processed.
            If floorSelecter.Contains(linkObj.FloorKey) AndAlso linkObj.IsShapeGroupPrimary Then
                linkObj.SetShapeTagDatas(Me.GetSameShapeItems(linkObj.Shape))
            End If
        Next

    End Sub

    ''' <summary>図面ファイルからXMLデータの読込において、
    ''' XMLから子ノードを取り出し、オブジェクトに変換するために使用する。</summary>
    ''' <param name="parent">親ノード</param>
    ''' <returns>生成したインスタンス</returns>
    ''' <remarks></remarks>
    Public Overrides Function CreateFromXml(ByVal parent As System.Xml.XmlElement, ByVal args As ModelXmlIOArgs) As Object
        ' Returns Nothing when the element has no ObjectTypeKey attribute or Create yields no
        ' object, and LoadXml is called only on a created object.
        Dim linkObject As ShapeLinkObject = Nothing
        Dim attr As Xml.XmlAttribute = parent.Attributes.Item("ObjectTypeKey")
        If Not attr Is Nothing Then
            Dim objectTypeKey As ShapeLinkObjectTypeKeys = _
                ConvertValue.ToInt(attr.Value)
            linkObject = ShapeLinkObject.Create(_document, objectTypeKey)
            If Not linkObject Is Nothing Then
                linkObject.LoadXml(parent, args)
            End If
        End If
        Return linkObject
    End Function

    Private Sub _items_QueryWriteXmlItem(ByVal sender As Object, _
                                         ByVal e As QueryModelItemEventArgs(Of ShapeLinkObject))
        ' Cancelling here is what keeps shape-less items out of the written XML.
        If e.Item.Shape Is Nothing Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' 指定した作画図形を持っているすべてのリンク情報オブジェクトを取得する
    ''' </summary>
    ''' <param name="shape">作画図形</param>
    ''' <returns>検索結果の配列</returns>
    ''' <remarks></remarks>
    Public Function GetSameShapeItems(ByVal shape As SdoShape) As ShapeLinkObject()
        ' A Nothing shape yields an empty array.
        Dim list As New List(Of ShapeLinkObject)

        If Not shape Is Nothing Then

            For Each linkObject In Me.Items
                ' Comparison is by reference on each item's resolved Shape, so the result includes
                ' the item that owns the shape itself.
                If linkObject.Shape Is shape Then
                    list.Add(linkObject)
                End If
            Next

        End If

        Return list.ToArray()
    End Function

End Class

#End Region
