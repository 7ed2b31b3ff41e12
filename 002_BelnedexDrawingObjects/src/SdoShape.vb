Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Math
Imports System.Text
Imports System.Xml
Imports Belnedex.DrawingObjects.Utilities

''' <summary>
''' 図形オブジェクト
''' </summary>
<Serializable()> _
Public MustInherit Class SdoShape
    Implements IDisposable

#Region " 変数 "
    ''' <summary>親のコレクション</summary>
    ''' <remarks>親のコレクションへの参照。シリアライズデータには持たない。</remarks>
    <NonSerialized()> Protected _ownerCollection As SdoShapeCollection = Nothing
    ''' <summary>一意なキー</summary>
    Public ReadOnly Key As Integer = -1
    ''' <summary>レイヤキー</summary>
    Protected _layerKey As Integer = -1
    ''' <summary>レイヤ</summary>
    Protected _layer As SdoLayer = Nothing
    ''' <summary>親キー</summary>
    Protected _parentShapeKey As Integer = -1
    ''' <summary>子キー集合</summary>
    Public ChildShapeKeys As New SdoShapeKeyList
    ''' <summary>ピン</summary>
    Protected _pin As New SdoPoint(0.0, 0.0)
    ''' <summary>ピンタイプ</summary>
    Protected _pinType As SdoShapePinTypes = SdoShapePinTypes.CenterMiddle
    ''' <summary>円弧Iソアの時の始点終点のピン位置</summary>
    Protected _pinLocation As New SdoPoint(0.0, 0.0)
    ''' <summary>頂点</summary>
    Public Vertexes As New SdoPointCollection(0)
    ''' <summary>頂点角の状態</summary>
    Public VertexCornerType As SdoVertexCornerTypes = SdoVertexCornerTypes.角
    ''' <summary>頂点角のRADIUS値</summary>
    Public VertexCornerRadius As Single = 0.0!
    ''' <summary>頂点子配列</summary>
    Public VertexesChilds(-1) As SdoPointCollection
    ''' <summary>頂点子配列の数</summary>
    Public VertexesChildCount As Integer = 0
    ''' <summary>基準の底面ライン</summary>
    Public FloorLine As Double = 0.0
    ''' <summary>幅</summary>
    Public Width As Double = 0.0
    ''' <summary>高さ</summary>
    Public Height As Double = 0.0
    ''' <summary>中心点</summary>
    Public Center As New SdoPoint(0.0, 0.0)
    ''' <summary>半径</summary>
    Public Radius As Double = 0.0
    ''' <summary>角度</summary>
    Protected _angle As Double = 0.0
    ''' <summary>角度</summary>
    Protected _angleRadians As Double = 0.0
    ''' <summary>閉じている時:True</summary>
    Public Closed As Boolean = False
    ''' <summary>機能POINT</summary>
    Public FunctionPoints As New SdoFunctionPoints
    ''' <summary>線描画する時:True</summary>
    Public LineDraw As Boolean = True
    ''' <summary>線色</summary>
    Public LineColor As Color = Color.Black
    ''' <summary>線種類</summary>
    Public LineStyle As DashStyle = DashStyle.Solid
    ''' <summary>線幅</summary>
    Protected _lineWidth As Single = 0.0!
    ''' <summary>線幅</summary>
    Protected _linePrintWidth As New SdoPrintValueScaling
    ''' <summary>線幅測定点をPIXCELにする時:True</summary>
    Public LineWidthIsPixel As Boolean = False
    ''' <summary>線の始点の終端形状</summary>
    Public LineStartTipPointStyleInfo As New SdoLineTipPointStyleInfo
    ''' <summary>線の終点の終端形状</summary>
    Public LineEndTipPointStyleInfo As New SdoLineTipPointStyleInfo
    ''' <summary>始点の接続情報</summary>
    Friend LineStartTipConnectionInfo As SdoLineTipConnectionInfo = Nothing
    ''' <summary>終点の接続情報</summary>
    Friend LineEndTipConnectionInfo As SdoLineTipConnectionInfo = Nothing
    ''' <summary>塗潰色描画する時:True</summary>
    Public FillDraw As Boolean = False
    ''' <summary>塗潰色</summary>
    Public FillColor As Color = Color.FromArgb(0)
    ''' <summary>網掛け</summary>
    Protected _hatching As New SdoHatching
    ''' <summary>サイズ非変更の時:True</summary>
    Public SizeLocked As Boolean = False
    ''' <summary>位置非変更の時:True</summary>
    Public MoveLocked As Boolean = False
    ''' <summary>アスペクト比ロック時:True</summary>
    Public AspectLocked As Boolean = False
    ''' <summary>図形群内に入れることができない時:True</summary>
    Public GroupLocked As Boolean = False
    ''' <summary>図形群内に入れる時、自身を同期させない時:True</summary>
    Public ParentAsync As Boolean = False
    ''' <summary>スナップを行わない点の場所のフラグ</summary>
    Public NonSnapFlags As SdoShapeNonSnapFlags = SdoShapeNonSnapFlags.None
    ''' <summary>ユーザーのタグ</summary>
    Public Tag As Object = Nothing
    ''' <summary>線幅が図面の拡大縮小の影響を受けない時の幅がある時:幅、ない時:0.0</summary>
    Public ConstantWidth As Double = 0.0

    ''' <summary>WORLD座標の矩形領域情報</summary>
    ''' <remarks>SEARCH実行時の速度UPの為、後述する「WorkDatas」を元に作成する</remarks>
    <NonSerialized()> Public RectRegion As New SdoRectRegion(0.0, 0.0, 0.0, 0.0)
    ''' <summary>WORLD座標の不要部分を除外したSCREEN表示用の矩形領域情報</summary>
    <NonSerialized()> Public ViewRectRegion As New SdoRectRegion(0.0, 0.0, 0.0, 0.0)
    ''' <summary>作業用のPOINT情報</summary>
    ''' <remarks>RECTREGION情報や後述するSCREEN座標で保持する情報は、ここから抽出する</remarks>
    <NonSerialized()> Public WorkDatas As New SdoPointCollection(0)
    ''' <summary>作業用のPOINT子配列情報</summary>
    <NonSerialized()> Public WorkDataChilds(-1) As SdoPointCollection
    ''' <summary>作業用のPOINT子配列情報の数</summary>
    <NonSerialized()> Public WorkDataChildCount As Integer = 0
    ''' <summary>EDIT用ハンドル</summary>
    <NonSerialized()> Protected _editHandles As SdoShapeEditHandleCollection = Nothing

    ''' <summary>描画デリゲート</summary>
    ''' <remarks>この値はSERIALIZEしない。高速化の為に関数でなくデリゲートに変更。</remarks>
    <NonSerialized()> _
    Public DrawShape As DrawShapeDelegate = AddressOf StandardDrawShape

#End Region

    ''' <summary>図形タイプ</summary>
    Public MustOverride ReadOnly Property ShapeType() As SdoShapeTypes

    ''' <summary>元形状次元</summary>
    Public MustOverride ReadOnly Property ShapeDimension() As SdoShapeDimensions

    ''' <summary>EDIT用ハンドルの移動時の表示を行う</summary>
    ''' <param name="d">描画のために必要な情報を格納するオブジェクト</param>
    ''' <param name="editHandle">EDIT用ハンドル</param>
    ''' <param name="offsetX">オフセットX</param>
    ''' <param name="offsetY">オフセットY</param>
    Public MustOverride Sub DrawEditHandleMoving(ByVal d As SdoMouseActionDrawArgs, ByRef editHandle As SdoShapeEditHandle, ByVal offsetX As Double, ByVal offsetY As Double)

    ''' <summary>更新処理前の処理</summary>
    Protected MustOverride Sub RefreshBefore()

    ''' <summary>図形種類情報</summary>
    <NonSerialized()> _
    Public Shared ReadOnly ShapeTypeItems As New SdoShapeTypeItemCollection()

    ''' <summary>コンストラクタ</summary>
    ''' <param name="ownerCollection">所属コレクション</param>
    ''' <param name="key">キー</param>
    ''' <param name="layerKey">レイヤキー:-1でアクティブレイヤ</param>
    Public Sub New(ByVal ownerCollection As SdoShapeCollection, ByVal key As Integer, ByVal layerKey As Integer)
        ' The owner must be stored before any LayerKey assignment, because the LayerKey setter
        ' resolves the SdoLayer object through _ownerCollection; with no owner, Layer stays
        ' Nothing whatever key is stored.
        _ownerCollection = ownerCollection
        Me.Key = key
        ' A layerKey of -1 asks for the collection's active layer; without a collection the key is
        ' left at -1 here and is handled by the check below.
        If layerKey = -1 Then
            If _ownerCollection IsNot Nothing Then
                Me.LayerKey = _ownerCollection.ActiveLayerKey
            End If
        Else
            Me.LayerKey = layerKey
        End If
        ' If the active layer key was itself -1, or no collection was given, the shape falls back
        ' to layer 0, so LayerKey is never -1 after construction. Example: New(Nothing, 5, -1)
        ' ends with LayerKey 0 and Layer Nothing, because the setter finds no collection to
        ' resolve against.
        If Me.LayerKey = -1 Then
            Me.LayerKey = 0
        End If
        ' Seeds the print-width scaling with one scale/value pair so a new shape has an entry from
        ' the start; LoadXml clears these items before reading, so a shape loaded from XML keeps
        ' only the pairs stored there.
        Me._linePrintWidth.Items.Add(New SdoScalePrintValuePair(1.0, 0.1))
    End Sub

#Region " IDisposable "
    ''' <summary>オブジェクトが既に破棄されているか</summary>
    Private _isDisposed As Boolean = False

    ''' <summary>リソースを破棄します。</summary>
    ''' <param name="disposing">TRUEの場合、リソースを破棄する</param>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' _isDisposed makes Dispose idempotent: a second call finds the flag set and does nothing.
        If _isDisposed = False Then
            If disposing = True Then

            End If

            ' オブジェクトを既に破棄したとみなす。
            _ownerCollection = Nothing
            ' After this block the shape no longer reaches its layer, collection, geometry,
            ' styles, cached regions or edit handles; members that read these fields must not be
            ' called on a disposed shape, since they would meet Nothing.
            _layer = Nothing
            ChildShapeKeys = Nothing
            Vertexes = Nothing
            VertexesChilds = Nothing
            FunctionPoints = Nothing
            _linePrintWidth = Nothing
            LineStartTipPointStyleInfo = Nothing
            LineEndTipPointStyleInfo = Nothing
            LineStartTipConnectionInfo = Nothing
            LineEndTipConnectionInfo = Nothing
            _hatching = Nothing
            NonSnapFlags = Nothing
            Tag = Nothing
            RectRegion = Nothing
            ViewRectRegion = Nothing
            WorkDatas = Nothing
            WorkDataChilds = Nothing
            _editHandles = Nothing

            ' The flag is set only after every reference has been cleared.
            _isDisposed = True
        End If
    End Sub

    ''' <summary>リソースを破棄します</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs the shared cleanup with disposing True; GC.SuppressFinalize then tells the runtime
        ' that no finalizer call is needed for this object.
        Dispose(True)

        ' ファイナライザ不要
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region " 基本情報関連 "
    ''' <summary>所属図形コレクション</summary>
    Public Overridable Property OwnerCollection() As SdoShapeCollection
        Get
            Return _ownerCollection
        End Get
        Friend Set(ByVal value As SdoShapeCollection)
            ' The Friend setter lets the library move a shape into a collection, for example after
            ' DeepClone or FromSerializeData, which build shapes with no owner. It does not
            ' re-resolve Layer, so LayerKey must be assigned again afterwards for Layer to come
            ' from the new collection.
            _ownerCollection = value
        End Set
    End Property
    ''' <summary>ROOTノード</summary>
    Protected Overridable ReadOnly Property Root() As SdoRoot
        Get
            ' Root, Page and Selection all return Nothing for a shape that has no owner
            ' collection, so callers need to check before use; CircleDivMinCount and
            ' CircleDivMaxLineLength below fall back to constants in that case.
            Return If(_ownerCollection IsNot Nothing, _ownerCollection.Root, Nothing)
        End Get
    End Property

    ''' <summary>PAGEノード</summary>
    Protected Overridable ReadOnly Property Page() As SdoPage
        Get
            ' Page is needed by the search routines for their screen-pixel margins and by Refresh
            ' for the paper scale.
            Return If(_ownerCollection IsNot Nothing, _ownerCollection.Page, Nothing)
        End Get
    End Property

    ''' <summary>COPY処理をサポートする時:True</summary>
    Public Overridable ReadOnly Property IsCopySupported() As Boolean
        Get
            ' Base shapes support copy, resize, scaling, reversing and rotation; derived types
            ' override these flags to turn an operation off.
            Return True
        End Get
    End Property

    ''' <summary>拡縮=サイズ変更をサポートする時:True</summary>
    Public Overridable ReadOnly Property IsResizeSupported() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>ピンの位置で固定して、縦、横、倍率を変えて拡大縮小できる時:True</summary>
    Public Overridable ReadOnly Property IsChangeScaleSupported() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>反転をサポートする時:True</summary>
    Public Overridable ReadOnly Property IsReverseSupported() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>回転をサポートする時:True</summary>
    Public Overridable ReadOnly Property IsRotationSupported() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>レイヤキー</summary>
    Public Overridable Property LayerKey() As Integer
        Get
            Return _layerKey
        End Get
        Set(ByVal value As Integer)
            ' Stores the key first and then resolves the layer object. If the collection, its
            ' Layers, or that key is missing, Layer becomes Nothing while LayerKey still holds the
            ' requested value.
            _layerKey = value
            If _ownerCollection IsNot Nothing AndAlso _ownerCollection.Layers IsNot Nothing AndAlso _ownerCollection.Layers.Contains(_layerKey) = True Then
                _layer = _ownerCollection.Layers(_layerKey)
            Else
                _layer = Nothing
            End If
        End Set
    End Property

    ''' <summary>レイヤ</summary>
    Public Overridable ReadOnly Property Layer() As SdoLayer
        Get
            ' Layer is the object cached by the LayerKey setter; it does not follow later changes
            ' to the collection's layers until LayerKey is assigned again.
            Return _layer
        End Get
    End Property

    ''' <summary>選択図形情報</summary>
    Protected Overridable ReadOnly Property Selection() As SdoShapeSelection
        Get
            Return If(_ownerCollection IsNot Nothing, _ownerCollection.Selection, Nothing)
        End Get
    End Property

    ''' <summary>作業点状況をEDIT用ハンドルにして返す</summary>
    Public Overridable ReadOnly Property EditHandles() As SdoShapeEditHandleCollection
        Get
            ' Stays Nothing until CreateEditHandles has run, which RefreshAfter does at the end of
            ' every Refresh.
            Return _editHandles
        End Get
    End Property

    ''' <summary>図形タイプに該当する図形種類情報</summary>
    Public Overridable ReadOnly Property ShapeTypeItem() As SdoShapeTypeItem
        Get
            ' Looks the current ShapeType up in the shared static catalog, which all shapes use.
            Return ShapeTypeItems(ShapeType)
        End Get
    End Property

    ''' <summary>円を構成するORIDIVNO線分の最小数</summary>
    Public ReadOnly Property CircleDivMinCount() As Integer
        Get
            ' Detached shapes fall back to SdoConstants, so circle subdivision values are
            ' available to GetRegionOfLines even before the shape joins a tree.
            Return If(Root IsNot Nothing, Root.CircleDivMinCount, SdoConstants.CircleDivMinCount)
        End Get
    End Property

    ''' <summary>円を構成する最大LENGTH</summary>
    Public ReadOnly Property CircleDivMaxLineLength() As Integer
        Get
            Return If(Root IsNot Nothing, Root.CircleDivMaxLineLength, SdoConstants.CircleDivMaxLineLength)
        End Get
    End Property

    ''' <summary>全体RECTに一部でも重なっているか</summary>
    Public Function ContainsRectRegion(ByRef rectRegion As SdoRectRegion) As Boolean
        ' Delegates with line width 0, so only the bare RectRegion is compared.
        Return ContainsRectRegion(rectRegion, 0.0)
    End Function

    ''' <summary>全体RECTに一部でも重なっているか</summary>
    Public Function ContainsRectRegion(ByRef rectRegion As SdoRectRegion, ByVal lineWidth As Double) As Boolean
        ' Starts as overlapping; any one of the four separation tests below turns the result
        ' False.
        Dim bRtn = True
        Dim offsetW As Double
        ' Half the line width pads each side of this shape's RectRegion, since a stroke reaches
        ' half its width beyond the geometry. Example: lineWidth 4 gives offsetW 2, so a box
        ' ending at X2 10 still overlaps a search rect starting at X1 11.5, because 10 + 2 is not
        ' less than 11.5.
        offsetW = lineWidth / 2.0
        ' Shapes of dimension 次元0 skip the tests and report an overlap for any rectangle; finer
        ' filtering is left to the caller.
        Select Case ShapeDimension
            Case SdoShapeDimensions.次元0
                'プレビュー表示では描画幅は考慮せず
            Case Else
                ' Axis-aligned separation test: the boxes are apart only when this one lies wholly
                ' left of, below, right of or above the other. The comparisons are strict, so
                ' boxes that only touch at an edge count as overlapping.
                If Me.RectRegion.X2 + offsetW < rectRegion.X1 Then
                    bRtn = False
                ElseIf Me.RectRegion.Y2 + offsetW < rectRegion.Y1 Then
                    bRtn = False
                ElseIf Me.RectRegion.X1 - offsetW > rectRegion.X2 Then
                    bRtn = False
                ElseIf Me.RectRegion.Y1 - offsetW > rectRegion.Y2 Then
                    bRtn = False
                End If
        End Select
        Return bRtn
    End Function

    ''' <summary>HITTEST検索</summary>
    Public Overridable Function HitTest(ByRef hitPoint As SdoPoint) As Boolean
        ' The base hit test uses only the bounding RectRegion, so a point inside the box but away
        ' from a diagonal line still hits; derived types may override with an exact test.
        Return SdoTools.PointInRect(RectRegion, hitPoint)
    End Function
#End Region

#Region " グループ関連 "
    ''' <summary>親キー</summary>
    Public Property ParentShapeKey() As Integer
        Get
            Return _parentShapeKey
        End Get
        Set(ByVal value As Integer)
            ' Sets only the key. Unlike the ParentShape setter, it leaves the old and new parents'
            ' ChildShapeKeys untouched, so the caller must keep both sides of the link in step.
            _parentShapeKey = value
        End Set
    End Property

    ''' <summary>親</summary>
    Public Property ParentShape() As SdoShape
        Get
            ' Resolves the key through the collection; Nothing for a detached shape, a key of -1,
            ' or a key the collection does not contain.
            If _ownerCollection IsNot Nothing AndAlso _ownerCollection.Contains(_parentShapeKey) = True Then
                Return _ownerCollection.Item(_parentShapeKey)    'Nothingのこともある
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As SdoShape)
            ' Acts only when the parent actually changes; assigning Nothing always runs, while
            ' assigning the shape already referenced by _parentShapeKey is skipped.
            If value Is Nothing OrElse value.Key <> _parentShapeKey Then
                ' The old parent must be looked up before _parentShapeKey is overwritten, because
                ' ParentShape resolves through that key.
                Dim oldParentShape = Me.ParentShape
                If value Is Nothing Then
                    _parentShapeKey = -1
                Else
                    _parentShapeKey = value.Key
                End If
                ' Moves this shape's key from the old parent's ChildShapeKeys into the new
                ' parent's, so the parent's child list matches the new key.
                Me.SetParentShape(oldParentShape, value)
            End If
        End Set
    End Property
    ''' <summary>親子設定</summary>
    Protected Sub SetParentShape(ByVal oldParentShape As SdoShape, ByVal newParentShape As SdoShape)
        ' Each side is touched only if that parent is still in the owning collection; the method
        ' reads _ownerCollection without a check, so it requires an owner.
        If oldParentShape IsNot Nothing Then
            If _ownerCollection.Contains(oldParentShape.Key) = True Then
                ' Checked removal and checked add keep ChildShapeKeys free of duplicates, so
                ' calling this twice for the same pair leaves the lists unchanged.
                If oldParentShape.ChildShapeKeys.Contains(Me.Key) = True Then
                    oldParentShape.ChildShapeKeys.Remove(Me.Key)
                End If
            End If
        End If
        If newParentShape IsNot Nothing Then
            If _ownerCollection.Contains(newParentShape.Key) = True Then
                If newParentShape.ChildShapeKeys.Contains(Me.Key) = False Then
                    newParentShape.ChildShapeKeys.Add(Me.Key)
                End If
            End If
        End If
    End Sub
#End Region

#Region " 線の始点、終点の接続情報関連 "

    ''' <summary>ラインTIPの接続情報をクリアー</summary>
    ''' <param name="tipType">線の始点か終点</param>
    Public Sub ClearLineTipConnectedInfo(tipType As SdoLineTipConnectionInfo.TipTypes)

        ' Any tipType other than 始点 clears the end-tip connection.
        If tipType = SdoLineTipConnectionInfo.TipTypes.始点 Then
            LineStartTipConnectionInfo = Nothing
        Else
            LineEndTipConnectionInfo = Nothing
        End If

    End Sub

    ''' <summary>ラインTIPの接続情報を設定</summary>
    ''' <param name="tipType">線の始点か終点</param>
    ''' <param name="connectedShape">接続している図形</param>
    ''' <param name="connectedFunctionPointIndex">接続している機能点（-1の時、解除）</param>
    ''' <returns>True:OK、False:NG</returns>
    Public Function SetLineTipConnectedInfo(tipType As SdoLineTipConnectionInfo.TipTypes, connectedShape As SdoShape,
                                                    connectedFunctionPointIndex As Integer) As Boolean

        ' The result stays False, and neither connection info nor vertexes change, when
        ' connectedShape is Nothing or the index is out of range; an index of -1 therefore fails
        ' here, and ClearLineTipConnectedInfo is the call that removes a connection.
        Dim bRtn As Boolean = False
        If connectedShape IsNot Nothing Then
            ' Valid indexes run from 0 to the connected shape's FunctionPoints.Count minus 1.
            ' Example: a shape with 4 function points accepts 0 to 3; 4 and -1 fail.
            If connectedFunctionPointIndex >= 0 AndAlso connectedFunctionPointIndex < connectedShape.FunctionPoints.Count Then
                ' The function point's current location becomes this line's endpoint, so the line
                ' tip lands exactly on the connected shape's point.
                Dim connectedP = connectedShape.FunctionPoints(connectedFunctionPointIndex).Location
                If tipType = SdoLineTipConnectionInfo.TipTypes.始点 Then
                    ' An existing info object is updated in place; a new one is created only when
                    ' the tip had no connection yet.
                    If LineStartTipConnectionInfo Is Nothing Then
                        LineStartTipConnectionInfo = New SdoLineTipConnectionInfo(connectedShape.Key, connectedFunctionPointIndex)
                    Else
                        LineStartTipConnectionInfo.ConnectedShapeKey = connectedShape.Key
                        LineStartTipConnectionInfo.ConnectedFunctionPointIndex = connectedFunctionPointIndex
                    End If
                    ' Only Vertexes is changed here; WorkDatas, RectRegion and the edit handles
                    ' catch up on the next Refresh.
                    Vertexes.Item(0) = connectedP
                Else
                    If LineEndTipConnectionInfo Is Nothing Then
                        LineEndTipConnectionInfo = New SdoLineTipConnectionInfo(connectedShape.Key, connectedFunctionPointIndex)
                    Else
                        LineEndTipConnectionInfo.ConnectedShapeKey = connectedShape.Key
                        LineEndTipConnectionInfo.ConnectedFunctionPointIndex = connectedFunctionPointIndex
                    End If
                    ' The end tip is the last vertex, so Vertexes must already hold at least one
                    ' point.
                    Vertexes.Item(Vertexes.Count - 1) = connectedP
                End If
                bRtn = True
            End If
        End If
        Return bRtn
    End Function

#End Region

#Region " 描画関連処理 "


    ''' <summary>描画(実体・選択どちらか)</summary>
    Public Overridable Sub Draw(ByVal d As SdoShapeDrawArgs)
        ' Drawing goes through the DrawShape delegate rather than straight to StandardDrawShape,
        ' so the routine can be replaced per shape; ImportAttr copies the delegate along with the
        ' other attributes.
        DrawShape.Invoke(Me, d)
    End Sub

    ''' <summary>実体を描画</summary>
    ''' <remarks>SdoShapeDrawArgs.DrawSelectionがTrueの時、描画しない。描画を行いたい時は、「DrawSelection」を使用すること</remarks>
    ''' <param name="shape">描画する図形</param>
    ''' <param name="d">描画のために必要な情報を格納するオブジェクト</param>
    Public Overridable Sub StandardDrawShape(ByVal shape As SdoShape, ByVal d As SdoShapeDrawArgs)
        ' The device carries the Graphics and the world-to-device conversion used by every draw
        ' call below.
        Dim device = d.Device

        ' All reads go through the shape argument, not Me, because a copied delegate can be bound
        ' to another instance's method while being invoked for this shape; using the argument
        ' keeps drawing on the shape that was passed.
        With shape

            '面
            If .Closed = True Then
                ' The fill region is built at most once per draw and shared by the fill and the
                ' hatching; it is disposed at the end of the closed-shape branch whichever of them
                ' created it.
                Dim fillRgn As Region = Nothing
                ' A fill needs both the draw-call switch in d and the shape's own FillDraw flag.
                If d.FillDraw = True Then
                    If .FillDraw = True Then
                        Dim fillBrash = .CreateFillBrush(d)
                        ' CreateFillBrush is Overridable and may return Nothing; then no fill is
                        ' painted, but hatching below can still run.
                        If fillBrash IsNot Nothing Then       'Nothingの場合だってある
                            fillRgn = .CreateFillRegion(device)
                            If fillRgn IsNot Nothing Then
                                ' Exceptions from FillRegion are caught and dropped, so a failed
                                ' fill does not stop the hatching and outline that follow.
                                Try
                                    device.Graph.FillRegion(fillBrash, fillRgn)
                                Catch ex As Exception
                                End Try
                            End If
                            ' The brush is created per call and disposed here right after use.
                            fillBrash.Dispose()
                        End If
                    End If
                End If
                ' Hatching does not depend on the fill switches; when both apply, the hatching is
                ' painted after, and so over, the fill.
                If shape.Hatching.CanHatching = True Then
                    If fillRgn Is Nothing Then
                        ' Builds the region here only if the fill step did not already create it.
                        fillRgn = .CreateFillRegion(device)
                    End If
                    If fillRgn IsNot Nothing Then
                        shape.Hatching.Draw(shape, fillRgn, d)
                    End If
                End If
                If fillRgn IsNot Nothing Then
                    fillRgn.Dispose()
                End If
            End If
            '線
            If .LineDraw = True Then
                ' Fewer than two work points cannot form a segment, so nothing is stroked; the
                ' child-ring loop sits inside this check and is skipped too.
                If .WorkDatas.Count >= 2 Then

                    Dim penInfo As SdoDrawPen = Nothing
                    If .Closed = True Then
                        '閉じている時は、線終端装飾は表示しない
                        penInfo = .CreateDrawPen(d)
                    Else
                        ' Open lines pass the start and end tip styles so the pen can carry end
                        ' decorations; closed outlines get a plain pen.
                        penInfo = .CreateDrawPen(d, .LineStartTipPointStyleInfo, .LineEndTipPointStyleInfo)
                    End If
                    '線幅3以上の時は、境界線だけ描画し、ベース分は線幅0の処理を行う
                    Dim lineWidthEdgeDraw = False
                    ' In edge mode, a pen at least 3 wide is reduced to width 0 and the stroke is
                    ' drawn as the outline of the region GetRegionOfLines builds from the work
                    ' points and LineWidth. Example: a 5-wide pen with d.LineWidthEdgeDraw True
                    ' draws only the thin border of a 5-wide band instead of a solid stroke.
                    If penInfo.Pen.Width >= 3.0F AndAlso d.LineWidthEdgeDraw = True Then
                        penInfo.Pen.Width = 0.0!
                        lineWidthEdgeDraw = True
                    End If

                    If .Closed = False Then
                        If lineWidthEdgeDraw = True Then
                            '開いている場合、端サイズを描画
                            Dim rgn As SdoRegion = SdoTools.GetRegionOfLines(.WorkDatas, False, .LineWidth, .CircleDivMinCount, .CircleDivMaxLineLength)
                            ' The region's point list is drawn as a polyline, giving the band's
                            ' border.
                            device.DrawLines(penInfo.Pen, rgn.Points)
                        Else
                            '開いていてグラフィックス実装の関数の属性:False
                            device.DrawLines(penInfo.Pen, .WorkDatas)
                        End If

                        ' The start decoration receives the first two work points, so it is
                        ' oriented along the first segment; the end decoration below gets the last
                        ' point and the one before it.
                        If .LineStartTipPointStyleInfo.LineTipPointStyle IsNot Nothing Then
                            '始点の装飾の描く
                            .LineStartTipPointStyleInfo.Draw(d, penInfo.Pen, .LineWidth, .WorkDatas.Item(0), .WorkDatas.Item(1))
                        End If
                        If .LineEndTipPointStyleInfo.LineTipPointStyle IsNot Nothing Then
                            '終点の装飾の描く
                            .LineEndTipPointStyleInfo.Draw(d, penInfo.Pen, .LineWidth, .WorkDatas.Item(.WorkDatas.Count - 1), .WorkDatas.Item(.WorkDatas.Count - 2))
                        End If
                    Else
                        ' Closed outlines in edge mode draw the region as a polygon, while the
                        ' normal path closes the ring itself.
                        If lineWidthEdgeDraw = True Then
                            '閉じている時、境界線を描く
                            Dim polygonRgn As SdoRegion = SdoTools.GetRegionOfLines(.WorkDatas, True, .LineWidth, .CircleDivMinCount, .CircleDivMaxLineLength)
                            device.DrawPolygon(penInfo.Pen, polygonRgn)
                        Else
                            '閉じていてグラフィックス実装の関数の属性:True
                            If .WorkDatas.Item(0).Identical(.WorkDatas.Item(.WorkDatas.Count - 1)) = True Then
                                '最初と最後が同一の場合は、そのまま線を描く
                                device.DrawLines(penInfo.Pen, .WorkDatas)
                            Else
                                '先頭の頂点を最後に追加して描く
                                Dim workData = New SdoPointCollection(.WorkDatas)
                                ' A copy gets the first point appended so DrawLines closes the
                                ' ring; WorkDatas itself is left unchanged.
                                workData.Add(.WorkDatas.Item(0))
                                device.DrawLines(penInfo.Pen, workData)
                            End If
                        End If
                    End If

                    ' Child rings are always drawn closed, whatever Closed says for the main ring,
                    ' and empty rings are skipped.
                    For i = 0 To .WorkDataChildCount - 1
                        If .WorkDataChilds(i).Count > 0 Then
                            If lineWidthEdgeDraw = True Then
                                Dim polygonRgn As SdoRegion = SdoTools.GetRegionOfLines(.WorkDataChilds(i), True, .LineWidth, .CircleDivMinCount, .CircleDivMaxLineLength)
                                device.DrawPolygon(penInfo.Pen, polygonRgn)
                            Else
                                '閉じている時、頂点を追加してから描画
                                Dim workData = New SdoPointCollection(.WorkDataChilds(i))
                                ' Appending the ring's first point to a copy closes the child
                                ' outline without altering WorkDataChilds.
                                workData.Add(.WorkDataChilds(i).Item(0))
                                device.DrawLines(penInfo.Pen, workData)
                            End If
                        End If
                    Next

                    '開放
                    penInfo.Dispose()

                End If
            End If

        End With

    End Sub

    ''' <summary>選択表示を行う</summary>
    ''' <param name="d">描画のために必要な情報を格納するオブジェクト</param>
    Public Overridable Sub DrawSelection(ByVal d As SdoShapeSelectionDrawArgs)
        ' Selection drawing uses device coordinates directly, with the two pens provided in d.
        Dim device = d.Device

        ' Only the main ring needs two points; the child rings below are drawn regardless of it.
        If WorkDatas.Count >= 2 Then

            If Closed = False Then
                '開いている時

                With d.Device.GetDevicePoints(WorkDatas)
                    ' Each path is drawn twice with the same points, first with the base pen and
                    ' then with the main pen painted over it.
                    device.Graph.DrawLines(d.DrawPenOfBase, .ToArray)
                    device.Graph.DrawLines(d.DrawPen, .ToArray)
                End With

            Else
                '閉じている時は、先頭を追加
                Dim workData = New SdoPointCollection(WorkDatas)
                ' Closed shapes get their first point appended to a copy, so the selection outline
                ' closes.
                workData.Add(WorkDatas.Item(0))

                With d.Device.GetDevicePoints(workData)
                    device.Graph.DrawLines(d.DrawPenOfBase, .ToArray)
                    device.Graph.DrawLines(d.DrawPen, .ToArray)
                End With

            End If

        End If

        ' Child rings are outlined as closed rings with the same two-pen pass; empty rings are
        ' skipped.
        For i = 0 To WorkDataChildCount - 1
            If WorkDataChilds(i).Count > 0 Then

                '閉じている時、頂点を追加してから描画
                Dim workData = New SdoPointCollection(WorkDataChilds(i))
                workData.Add(WorkDataChilds(i).Item(0))

                With d.Device.GetDevicePoints(workData)
                    device.Graph.DrawLines(d.DrawPenOfBase, .ToArray)
                    device.Graph.DrawLines(d.DrawPen, .ToArray)
                End With

            End If
        Next

    End Sub

    ''' <summary>塗潰情報生成</summary>
    ''' <param name="d">描画のために必要な情報を格納するオブジェクト</param>
    ''' <returns>塗潰情報</returns>
    Public Overridable Function CreateFillBrush(ByVal d As SdoShapeDrawArgs) As Brush
        Dim brush As Brush = Nothing

        ' Colour priority is d.ShapeColor if not empty, then the layer's DrawColor if not empty,
        ' then FillColor. Example: FillColor red, layer DrawColor blue and an empty d.ShapeColor
        ' give a blue brush.
        Dim brushColor = FillColor

        If SdoTools.IsColorEmpty(d.ShapeColor) = False Then
            brushColor = d.ShapeColor
        Else
            If Layer IsNot Nothing Then
                If SdoTools.IsColorEmpty(Layer.DrawColor) = False Then
                    brushColor = Layer.DrawColor
                End If
            End If
        End If

        ' Monochrome output converts whichever colour was chosen to its grey equivalent.
        If d.Monochrome = True Then
            brushColor = SdoTools.ConvGrayScaleColor(brushColor)
        End If

        ' The base version always returns a new SolidBrush; the caller owns it and disposes it.
        brush = New SolidBrush(brushColor)
        Return brush
    End Function

    ''' <summary>描画ペン生成</summary>
    ''' <param name="d">描画のために必要な情報を格納するオブジェクト</param>
    ''' <returns>図形描画情報:Nothingの時、描画は行わない</returns>
    Public Overridable Function CreateDrawPen(ByVal d As SdoShapeDrawArgs) As SdoDrawPen
        ' Every CreateDrawPen overload ends in SdoDrawPen.FromParam with this shape's Layer and
        ' LineWidthIsPixel. Here LineWidth is the property, so a print-scaled width takes priority
        ' over _lineWidth.
        Return SdoDrawPen.FromParam(d, Layer, LineColor, LineStyle, LineWidth, LineWidthIsPixel, Nothing, Nothing)
    End Function

    ''' <summary>ペン生成（始点、終点の装飾が付いている場合、装飾関連の情報も持つバージョン）</summary>
    ''' <param name="d">描画のために必要な情報を格納するオブジェクト</param>
    ''' <param name="lineStartTipPointStyleInfo">線の始点の装飾情報</param>
    ''' <param name="lineEndTipPointStyleInfo">線の終点の装飾情報</param>
    ''' <returns>図形描画情報:Nothingの時、描画は行わない</returns>
    Public Overridable Function CreateDrawPen(ByVal d As SdoShapeDrawArgs, ByVal lineStartTipPointStyleInfo As SdoLineTipPointStyleInfo,
                                              ByVal lineEndTipPointStyleInfo As SdoLineTipPointStyleInfo) As SdoDrawPen
        ' Same as the plain overload but passes the tip styles so the returned pen can carry end
        ' decorations.
        Return SdoDrawPen.FromParam(d, Layer, LineColor, LineStyle, LineWidth, LineWidthIsPixel, lineStartTipPointStyleInfo, lineEndTipPointStyleInfo)
    End Function

    ''' <summary>ペン生成(PREVIEW描画等で使用)</summary>
    ''' <param name="d">描画のために必要な情報を格納するオブジェクト</param>
    ''' <param name="lineColor">線の色</param>
    ''' <param name="lineStyle">線の描画の種類</param>
    ''' <param name="lineWidth">線幅</param>
    ''' <returns>図形描画情報:Nothingの時、描画は行わない</returns>
    Public Overridable Function CreateDrawPen(ByVal d As SdoShapeDrawArgs, ByVal lineColor As Color, ByVal lineStyle As DashStyle, ByVal lineWidth As Single) As SdoDrawPen
        ' The preview overloads take colour, style and width from the caller but still use this
        ' shape's layer and LineWidthIsPixel.
        Return SdoDrawPen.FromParam(d, Layer, lineColor, lineStyle, lineWidth, LineWidthIsPixel, Nothing, Nothing)
    End Function


    ''' <summary>ペン生成(PREVIEW描画等で使用:始点、終点の装飾が付いている場合)</summary>
    ''' <param name="d">描画のために必要な情報を格納するオブジェクト</param>
    ''' <param name="lineColor">線の色</param>
    ''' <param name="lineStyle">線の描画の種類</param>
    ''' <param name="lineWidth">線幅</param>
    ''' <param name="lineStartTipPointStyleInfo">線の始点の装飾情報</param>
    ''' <param name="lineEndTipPointStyleInfo">線の終点の装飾情報</param>
    ''' <returns>図形描画情報:Nothingの時、描画は行わない</returns>
    Public Overridable Function CreateDrawPen(ByVal d As SdoShapeDrawArgs, ByVal lineColor As Color, ByVal lineStyle As DashStyle, ByVal lineWidth As Single,
                                              ByVal lineStartTipPointStyleInfo As SdoLineTipPointStyleInfo,
                                              ByVal lineEndTipPointStyleInfo As SdoLineTipPointStyleInfo) As SdoDrawPen
        ' Preview variant that also passes tip styles, for drawing a decorated line with
        ' caller-chosen colour, style and width.
        Return SdoDrawPen.FromParam(d, Layer, lineColor, lineStyle, lineWidth, LineWidthIsPixel, lineStartTipPointStyleInfo, lineEndTipPointStyleInfo)
    End Function

#Region " DrawFunctionPoints "
    ''' <summary>機能点描画</summary>
    ''' <param name="d">描画のために必要な情報を格納するオブジェクト</param>
    Public Overridable Sub DrawFunctionPoints(ByVal d As SdoShapeDrawArgs, Optional ByVal offsetX As Double = 0.0, Optional offsetY As Double = 0.0)

        ' Function points are drawn when the collection has no layers, when this shape's key is
        ' not among them, or when the layer shows function points; OrElse stops before Layer is
        ' read in the first two cases. This line reads _ownerCollection without a check, so it
        ' needs an owner.
        If _ownerCollection.Layers Is Nothing OrElse _ownerCollection.Layers.Contains(LayerKey) = False OrElse Layer.FunctionPointsVisible = True Then
            Dim device = d.Device

            ' Hidden function points are skipped; visible ones are drawn shifted by the offset,
            ' which DrawMoving uses for previews.
            For i = 0 To FunctionPoints.Count - 1
                Dim fp = FunctionPoints.Item(i)
                If fp.IsVisible = True Then
                    Dim p = fp.Location
                    ' The offset is applied to the local p for drawing; the stored function-point
                    ' locations are not reassigned here.
                    p.Offset(offsetX, offsetY)
                    '機能点の図形依存部の描画
                    If fp.Type = SdoFunctionPointTypes.ConnectPoint Then
                        'ユーザー拡張される場合
                        If SdoFunctionPoint.DrawConnectPoint IsNot Nothing Then
                            ' When the shared SdoFunctionPoint.DrawConnectPoint delegate is
                            ' installed it replaces the built-in cross for all shapes, receiving
                            ' d, the offset location, the index, the function point and this
                            ' shape.
                            SdoFunctionPoint.DrawConnectPoint.Invoke(New SdoDrawConnectPointArgs(d, p, i, fp, Me))
                        Else
                            DrawConnectPoint(d, p, i)
                        End If
                    Else
                        ' Points that are not connect points are drawn as a filled, outlined
                        ' circle with the pen and brush supplied in d.
                        DrawLocationPoint(device, d.LocationPointDrawPen, d.LocationPointFillBrash, p)
                    End If
                End If
            Next
        End If

    End Sub


    ''' <summary>接続点点の描画を行う</summary>
    ''' <param name="d">描画のために必要な情報を格納するオブジェクト</param>
    ''' <param name="location">点の場所</param>
    ''' <param name="index">点のインデックス番号</param>
    Protected Overridable Sub DrawConnectPoint(ByVal d As SdoShapeDrawArgs, ByVal location As SdoPoint, ByVal index As Integer)
        Dim device = d.Device
        Dim drawPen = d.ConnectPointDrawPen
        Dim backPen = d.ConnectPointBackPen


        '中心点を求める
        Dim pixelLocation = device.GetDevicePoint(location)

        ' Builds a square of plus or minus ShapeConnectPointHarfPixel pixels around the device
        ' point; the cross is drawn along its two diagonals.
        Dim x1 = pixelLocation.X - SdoConstants.ShapeConnectPointHarfPixel
        Dim y1 = pixelLocation.Y - SdoConstants.ShapeConnectPointHarfPixel
        Dim x2 = pixelLocation.X + SdoConstants.ShapeConnectPointHarfPixel
        Dim y2 = pixelLocation.Y + SdoConstants.ShapeConnectPointHarfPixel

        ' The background diagonals are one pixel longer at each end and drawn first, so the back
        ' pen frames the tips of the foreground cross. Example: half size 4 at pixel (100,100)
        ' draws the back lines from 95 to 105 and the cross from 96 to 104.
        With device.Graph
            '端をカバーする背景
            .DrawLine(backPen, x1 - 1, y1 - 1, x2 + 1, y2 + 1)
            .DrawLine(backPen, x1 - 1, y2 + 1, x2 + 1, y1 - 1)

            'バツを描く
            .DrawLine(drawPen, x1, y1, x2, y2)
            .DrawLine(drawPen, x1, y2, x2, y1)
        End With

    End Sub

    ''' <summary>特異点の描画を行う</summary>
    ''' <param name="device">デバイス</param>
    ''' <param name="pointDrawPen">描画に使用するペン</param>
    ''' <param name="backgroundFillBrash">背景色で塗潰すブラシ</param>
    ''' <param name="location">点の場所</param>
    Protected Overridable Sub DrawLocationPoint(ByVal device As SdoDevice, ByVal pointDrawPen As Pen, ByVal backgroundFillBrash As Brush,
                                                ByVal location As SdoPoint)
        ' The background circle is filled before the outline is drawn, and both use the same
        ' radius argument, so the marker covers whatever lies under it.
        device.FillCircle(backgroundFillBrash, location, 10)   '図形と重なった時、機能点があるか見ずらい為
        device.DrawCircle(pointDrawPen, location, 10)
    End Sub

#End Region

    ''' <summary>移動時の表示を行う</summary>
    ''' <param name="d">描画のために必要な情報を格納するオブジェクト</param>
    ''' <param name="offsetX">移動量</param>
    ''' <param name="offsetY">移動量</param>
    Public Overridable Sub DrawMoving(ByVal d As SdoMouseActionDrawArgs, ByVal offsetX As Double, ByVal offsetY As Double)
        ' A shape on a hidden layer skips its own outline, but its children and function points
        ' are still drawn below, each child checking its own layer. A shape without a layer is
        ' drawn.
        If Layer Is Nothing OrElse Layer.Visible = True Then
            DrawMovingMe(d, offsetX, offsetY)
        End If

        For Each childKey In ChildShapeKeys
            ' Every child previews with the same offset, so a moved parent shows its whole
            ' subtree; this indexer expects each child key to be in the collection.
            _ownerCollection(childKey).DrawMoving(d, offsetX, offsetY)
        Next
        ' Function points are drawn shifted by the same offset, so they move with the preview.
        DrawFunctionPoints(d, offsetX, offsetY)
    End Sub

    ''' <summary>移動時の表示を行う（自身だけ）</summary>
    ''' <param name="d">描画のために必要な情報を格納するオブジェクト</param>
    ''' <param name="offsetX">移動量</param>
    ''' <param name="offsetY">移動量</param>
    Protected Overridable Sub DrawMovingMe(ByVal d As SdoMouseActionDrawArgs, ByVal offsetX As Double, ByVal offsetY As Double)
        Dim device = d.Device

        ' Draws world-space segments between consecutive work points shifted by the offset, then
        ' the closing segment when Closed.
        If WorkDatas.Count > 0 Then
            With WorkDatas
                ' The loop stops at Count minus 2 so i + 1 stays in range; a single point draws no
                ' segment.
                For i = 0 To .Count - 2
                    device.DrawLine(d.DrawPen, .Item(i).X + offsetX, .Item(i).Y + offsetY, .Item(i + 1).X + offsetX, .Item(i + 1).Y + offsetY)
                Next
            End With

            If Closed = True Then
                With WorkDatas
                    device.DrawLine(d.DrawPen, .Item(.Count - 1).X + offsetX, .Item(.Count - 1).Y + offsetY, .Item(0).X + offsetX, .Item(0).Y + offsetY)
                End With
            End If
        End If

        ' Child rings are closed unconditionally, including the segment from their last point back
        ' to the first.
        For i = 0 To WorkDataChildCount - 1
            If WorkDataChilds(i).Count > 0 Then

                With WorkDataChilds(i)
                    For j = 0 To .Count - 2
                        device.DrawLine(d.DrawPen, .Item(j).X + offsetX, .Item(j).Y + offsetY, .Item(j + 1).X + offsetX, .Item(j + 1).Y + offsetY)
                    Next
                    device.DrawLine(d.DrawPen, .Item(.Count - 1).X + offsetX, .Item(.Count - 1).Y + offsetY, .Item(0).X + offsetX, .Item(0).Y + offsetY)
                End With

            End If
        Next

    End Sub

    ''' <summary>矩形・楕円タイプの画像の移動時の表示を行う</summary>
    ''' <param name="d">描画のために必要な情報を格納するオブジェクト</param>
    ''' <param name="offsetX">オフセットX</param>
    ''' <param name="offsetY">オフセットY</param>
    Protected Overridable Sub DrawMovingRectType(ByVal d As SdoMouseActionDrawArgs, ByVal offsetX As Double, ByVal offsetY As Double)
        Dim device = d.Device

        ' An unrotated shape previews as an axis-aligned rectangle from its left-bottom corner; a
        ' rotated one previews by shifting a clone of WorkDatas, since its outline is no longer
        ' aligned with the axes.
        If _angleRadians = 0 Then
            Dim workPoint = GetLeftBottomPoint()

            ' Example: left-bottom (10,20), Width 30, Height 5 and offset (1,1) give corners
            ' (11,21) and (41,26).
            Dim cs1 = New SdoPoint(workPoint.X + offsetX, workPoint.Y + offsetY)
            Dim cs2 = New SdoPoint(workPoint.X + Width + offsetX, workPoint.Y + Height + offsetY)
            device.DrawRectangle(d.DrawPen, cs1, cs2)
        Else
            '回転している場合
            Dim workDatas2 = WorkDatas.Clone
            ' Only the cloned points are shifted, so WorkDatas itself keeps its positions during
            ' the preview.
            For i = 0 To workDatas2.Count - 1
                workDatas2.Item(i).Offset(offsetX, offsetY)
            Next
            ' Appending the first point closes the rotated outline for DrawLines.
            workDatas2.Add(workDatas2.Item(0))

            device.DrawLines(d.DrawPen, workDatas2)
        End If

    End Sub

    ''' <summary>矩形・楕円タイプの画像のEDIT用ハンドルの移動時の表示を行う</summary>
    ''' <param name="d">描画のために必要な情報を格納するオブジェクト</param>
    ''' <param name="editHandle">EDIT用ハンドル</param>
    ''' <param name="offsetX">オフセットX</param>
    ''' <param name="offsetY">オフセットY</param>
    Public Overridable Sub DrawEditHandleMovingOfRectType(ByVal d As SdoMouseActionDrawArgs, ByRef editHandle As SdoShapeEditHandle, ByVal offsetX As Double, ByVal offsetY As Double)

        ' The move handle previews a simple translation; any other handle previews the resized
        ' shape by applying the drag to a throw-away copy.
        If editHandle.HandleType = SdoShapeEditHandleTypes.移動 Then
            DrawMoving(d, offsetX, offsetY)
        Else

            ' A temporary collection on the same page receives a copy of this shape, so the
            ' preview never changes the real shape.
            Dim backupShapes = New SdoShapeCollection(Page)
            'BUG 子図形付の図形の時、listに含まれていることを前提としているため、親が含まれないと子が無視される
            Dim copiedLayers As List(Of SdoLayer) = Nothing
            backupShapes.AddShapeCopy(Me, Nothing, copiedLayers, True)
            ' The first shape in the temporary collection is taken as the copy of this shape, to
            ' which the handle offset is applied.
            Dim backupShape = backupShapes.First()

            'MOVE
            backupShape.MoveHandleOffset(editHandle, offsetX, offsetY)

            '枠情報再取得
            backupShapes.RefreshAll()

            '背景レイヤの図形から表示
            For Each shape In backupShapes

                ' Two passes draw background-layer shapes first and the rest second, so foreground
                ' shapes paint over background ones; each pass skips hidden layers and shapes
                ' outside the visible world area.
                Dim shapeLayer = shape.Layer
                If shapeLayer.Background = True Then
                    If shapeLayer.Visible = True Then
                        ' ViewRectRegion, which includes the line width, is tested against the
                        ' device's visible world rectangle so copies off screen are not drawn.
                        If shape.ViewRectRegion.IsContact(d.Device.ViewWorldRectRegion) = True Then
                            Select Case shape.ShapeType
                                Case SdoShapeTypes.テキスト, SdoShapeTypes.イメージ, SdoShapeTypes.グループ

                                    '矩形タイプの図形の時、頂点でない点を指定して線を描くとおかしな表示になる
                                    '（完全に同じでない頂点で描画するとおかしいのと上と同じ事象）
                                    '理由まではわからないが、移動中は枠を表示するだけなので
                                    '有りが回避策
                                    shape.DrawMovingMe(d, 0, 0)
                                Case Else
                                    ' Other types are drawn through their normal Draw path.
                                    shape.Draw(d)
                            End Select
                        End If
                    End If
                End If
            Next

            '背景レイヤでない図形から表示
            For Each shape In backupShapes

                ' Second pass over the same copies, drawing everything not on a background layer.
                Dim shapeLayer = shape.Layer
                If shapeLayer.Background = False Then
                    If shapeLayer.Visible = True Then
                        If shape.ViewRectRegion.IsContact(d.Device.ViewWorldRectRegion) = True Then
                            Select Case shape.ShapeType
                                Case SdoShapeTypes.テキスト, SdoShapeTypes.イメージ, SdoShapeTypes.グループ

                                    '矩形タイプの図形の時、頂点でない点を指定して線を描くとおかしな表示になる
                                    '（完全に同じでない頂点で描画するとおかしいのと上と同じ事象）
                                    '理由まではわからないが、移動中は枠を表示するだけなので
                                    '有りが回避策
                                    shape.DrawMovingMe(d, 0, 0)
                                Case Else
                                    shape.Draw(d)
                            End Select
                        End If
                    End If
                End If
            Next

            '後始末
            backupShapes.DisposeItems()
            ' DisposeItems releases the copied shapes and Dispose the temporary collection; both
            ' exist only for this one preview.
            backupShapes.Dispose()
        End If
    End Sub
#End Region

#Region " 図形データ編集中の処理 "

    ''' <summary>矩形・楕円タイプの画像のEDIT用ハンドルの移動後の値を求める</summary>
    ''' <param name="editHandle">EDIT用ハンドル</param>
    ''' <param name="offsetX">オフセットX</param>
    ''' <param name="offsetY">オフセットY</param>
    ''' <returns>移動後の値</returns>
    Public Overridable Function GetEditHandleMovedValuesOfRectType(ByRef editHandle As SdoShapeEditHandle, ByVal offsetX As Double, ByVal offsetY As Double) As SdoRectangleShape.EditHandleMovedValues
        ' The result carries new Width, Height and Pin, the fixed point and a closed outline, all
        ' in world coordinates.
        Dim values = New SdoRectangleShape.EditHandleMovedValues
        Dim shape = Me
        ' The dragged position is the handle's point plus the mouse offset.
        Dim handlePoint = New SdoPoint(editHandle.Point.X + offsetX, editHandle.Point.Y + offsetY)
        ' Rotating by the negative angle about the pin maps the drag into the shape's own frame,
        ' where the rectangle is axis-aligned and each handle moves one or two edges. Example: at
        ' 90° a world-space vertical drag becomes a drag along the frame's X axis.
        handlePoint.Rotation(shape.Pin, -shape.AngleRadians)   '回転していないことにする

        ' The unrotated rectangle spans Width and Height from the left-bottom point; Y grows
        ' upward in this frame, so Y1 is the bottom edge and Y2 the top.
        Dim workPoint = shape.GetLeftBottomPoint()
        Dim rectOfNonRotation = New SdoRectRegion(workPoint.X, workPoint.Y, workPoint.X + shape.Width, workPoint.Y + shape.Height)
        Dim fixedPoint As New SdoPoint

        ' Each handle overwrites the edges it drags and records the opposite point as fixed: a
        ' corner fixes the diagonal corner, a side handle fixes the midpoint of the opposite side.
        ' Example: 左下 on (0,0)-(10,4) dragged to (-2,-1) gives (-2,-1)-(10,4) with fixed point
        ' (10,4).
        Select Case editHandle.HandleType
            Case SdoShapeEditHandleTypes.左下
                rectOfNonRotation.X1 = handlePoint.X
                rectOfNonRotation.Y1 = handlePoint.Y
                fixedPoint = New SdoPoint(rectOfNonRotation.X2, rectOfNonRotation.Y2)
                'ピン位置の調整はしない

            Case SdoShapeEditHandleTypes.左中
                rectOfNonRotation.X1 = handlePoint.X
                fixedPoint = New SdoPoint(rectOfNonRotation.X2, (rectOfNonRotation.Y1 + rectOfNonRotation.Y2) / 2.0)
                'ピン位置の調整はしない

            Case SdoShapeEditHandleTypes.左上
                rectOfNonRotation.X1 = handlePoint.X
                rectOfNonRotation.Y2 = handlePoint.Y
                fixedPoint = New SdoPoint(rectOfNonRotation.X2, rectOfNonRotation.Y1)
                'ピン位置の調整はしない

            Case SdoShapeEditHandleTypes.上中
                rectOfNonRotation.Y2 = handlePoint.Y
                fixedPoint = New SdoPoint((rectOfNonRotation.X1 + rectOfNonRotation.X2) / 2.0, rectOfNonRotation.Y1)
                'ピン位置の調整はしない

            Case SdoShapeEditHandleTypes.右上
                rectOfNonRotation.X2 = handlePoint.X
                rectOfNonRotation.Y2 = handlePoint.Y
                fixedPoint = New SdoPoint(rectOfNonRotation.X1, rectOfNonRotation.Y1)
                'ピン位置の調整はしない

            Case SdoShapeEditHandleTypes.右中
                rectOfNonRotation.X2 = handlePoint.X
                fixedPoint = New SdoPoint(rectOfNonRotation.X1, (rectOfNonRotation.Y1 + rectOfNonRotation.Y2) / 2.0)
                'ピン位置の調整はしない

            Case SdoShapeEditHandleTypes.右下
                rectOfNonRotation.X2 = handlePoint.X
                rectOfNonRotation.Y1 = handlePoint.Y
                fixedPoint = New SdoPoint(rectOfNonRotation.X1, rectOfNonRotation.Y2)
                'ピン位置の調整はしない
            Case SdoShapeEditHandleTypes.下中
                rectOfNonRotation.Y1 = handlePoint.Y
                fixedPoint = New SdoPoint((rectOfNonRotation.X1 + rectOfNonRotation.X2) / 2.0, rectOfNonRotation.Y2)
                'ピン位置の調整はしない
        End Select

        ' With AspectLocked, side handles rescale the other dimension about the rectangle's centre
        ' line, and corner handles replace the dragged corner with the point
        ' SdoRectangleShape.GetAspectLockedCornerPoint computes from the original size, the fixed
        ' point and the dragged point.
        If shape.AspectLocked = True Then

            'アスペクト比が変更されてしまう時は、幅または高さを変更して、アスペクト比を変えない
            Select Case editHandle.HandleType
                Case SdoShapeEditHandleTypes.左中, SdoShapeEditHandleTypes.右中
                    '高さを変更して、アスペクト比を保つ
                    If shape.Width <> 0 Then
                        ' Example: original 10×4 and a side drag to width 15 give height 15 × 4 /
                        ' 10 = 6, centred on the old middle Y. A zero original Width skips the
                        ' adjustment, which avoids a division by zero.
                        Dim newRectH = rectOfNonRotation.Width * shape.Height / shape.Width
                        Dim centerY = (rectOfNonRotation.Y1 + rectOfNonRotation.Y2) / 2.0
                        rectOfNonRotation.Y1 = centerY - (newRectH / 2.0)
                        rectOfNonRotation.Y2 = centerY + (newRectH / 2.0)
                    End If

                Case SdoShapeEditHandleTypes.上中, SdoShapeEditHandleTypes.下中

                    ' Vertical handles do the same the other way: new width = height × Width /
                    ' Height about the centre X, skipped when the original Height is 0.
                    If shape.Height <> 0 Then
                        '幅を変更して、アスペクト比を保つ
                        Dim newRectW = rectOfNonRotation.Height * shape.Width / shape.Height
                        Dim centerX = (rectOfNonRotation.X1 + rectOfNonRotation.X2) / 2.0
                        rectOfNonRotation.X1 = centerX - (newRectW / 2.0)
                        rectOfNonRotation.X2 = centerX + (newRectW / 2.0)
                    End If

                Case SdoShapeEditHandleTypes.左下
                    ' Corner handles keep the diagonal fixed and move only the dragged corner's
                    ' two edges to the aspect-locked point.
                    Dim pCorner = SdoRectangleShape.GetAspectLockedCornerPoint(shape.Width, shape.Height, fixedPoint, handlePoint)
                    rectOfNonRotation.X1 = pCorner.X
                    rectOfNonRotation.Y1 = pCorner.Y

                Case SdoShapeEditHandleTypes.左上
                    Dim pCorner = SdoRectangleShape.GetAspectLockedCornerPoint(shape.Width, shape.Height, fixedPoint, handlePoint)
                    rectOfNonRotation.X1 = pCorner.X
                    rectOfNonRotation.Y2 = pCorner.Y

                Case SdoShapeEditHandleTypes.右上
                    Dim pCorner = SdoRectangleShape.GetAspectLockedCornerPoint(shape.Width, shape.Height, fixedPoint, handlePoint)
                    rectOfNonRotation.X2 = pCorner.X
                    rectOfNonRotation.Y2 = pCorner.Y

                Case SdoShapeEditHandleTypes.右下
                    Dim pCorner = SdoRectangleShape.GetAspectLockedCornerPoint(shape.Width, shape.Height, fixedPoint, handlePoint)
                    rectOfNonRotation.X2 = pCorner.X
                    rectOfNonRotation.Y1 = pCorner.Y

            End Select
        End If

        'W H 等の位置を揃える
        rectOfNonRotation.Optimize()

        ' The new pin is placed on the resized unrotated rectangle at the spot PinType names: X
        ' from the left edge, centre or right edge, Y from the top, middle or bottom.
        Dim newPin As New SdoPoint(0.0, 0.0)

        Select Case shape.PinType
            Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.LeftBottom
                newPin.X = rectOfNonRotation.X1
            Case SdoShapePinTypes.CenterTop, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.CenterBottom
                ' Example: a CenterMiddle pin on (-2,-1)-(10,4) gets X (−2 + 10) / 2 = 4 here and
                ' Y 1.5 below.
                newPin.X = (rectOfNonRotation.X1 + rectOfNonRotation.X2) / 2.0
            Case SdoShapePinTypes.RightTop, SdoShapePinTypes.RightMiddle, SdoShapePinTypes.RightBottom
                newPin.X = rectOfNonRotation.X2
        End Select

        Select Case shape.PinType
            Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.CenterTop, SdoShapePinTypes.RightTop
                newPin.Y = rectOfNonRotation.Y2
            Case SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.RightMiddle
                newPin.Y = (rectOfNonRotation.Y1 + rectOfNonRotation.Y2) / 2.0
            Case SdoShapePinTypes.LeftBottom, SdoShapePinTypes.CenterBottom, SdoShapePinTypes.RightBottom
                newPin.Y = rectOfNonRotation.Y1
        End Select

        '結果を代入
        values.Width = rectOfNonRotation.Width
        ' Width and Height come from the unrotated rectangle, so they are independent of the
        ' angle.
        values.Height = rectOfNonRotation.Height
        values.Pin = newPin

        '矩形を回転
        values.Pin.Rotation(shape.Pin, shape.AngleRadians)   '回転を戻す
        ' The pin, fixed point and outline are rotated back by the angle about the original pin,
        ' undoing the step at the top, so callers receive world coordinates.
        values.FixedPoint = New SdoPoint(fixedPoint)
        values.FixedPoint.Rotation(shape.Pin, shape.AngleRadians)   '回転を戻す
        values.Points.Clear()
        ' Five points trace bottom-left, top-left, top-right, bottom-right and back to the start,
        ' giving a closed outline for DrawLines.
        values.Points.Add(rectOfNonRotation.X1, rectOfNonRotation.Y1)
        values.Points.Add(rectOfNonRotation.X1, rectOfNonRotation.Y2)
        values.Points.Add(rectOfNonRotation.X2, rectOfNonRotation.Y2)
        values.Points.Add(rectOfNonRotation.X2, rectOfNonRotation.Y1)
        values.Points.Add(rectOfNonRotation.X1, rectOfNonRotation.Y1)
        values.Points.Rotation(shape.Pin, shape.AngleRadians)   '回転を戻す

        Return values
    End Function
#End Region

    ''' <summary>実体の領域を返す</summary>
    ''' <returns>WINDOW座標</returns>
    Public Overridable Function CreateFillRegion(ByVal device As SdoDevice) As Region
        ' Returns a GDI+ region in device coordinates, or Nothing when there is nothing to fill.
        Dim rgn As Region = Nothing

        ' Only closed shapes have a fill region; open ones return Nothing, which StandardDrawShape
        ' treats as no fill and no hatching.
        If Closed = True Then
            Dim pointsMe = device.GetDevicePoints(WorkDatas)
            ' Fewer than three device points cannot enclose an area, so Nothing is returned.
            If pointsMe IsNot Nothing AndAlso pointsMe.Length >= 3 Then
                Dim grPath As New GraphicsPath
                grPath.AddPolygon(pointsMe)
                rgn = New Region(grPath)
                ' The path is needed only to build the region and is disposed right after.
                grPath.Dispose()

                For i = 0 To WorkDataChildCount - 1
                    Dim points = device.GetDevicePoints(WorkDataChilds(i))
                    If points IsNot Nothing AndAlso points.Length >= 3 Then
                        Dim grPath2 As New GraphicsPath
                        grPath2.AddPolygon(points)
                        ' Each child ring with at least three points is excluded from the main
                        ' region, cutting a hole; smaller child rings are ignored.
                        rgn.Exclude(grPath2)
                        grPath2.Dispose()
                    End If
                Next
            End If
        End If

        Return rgn
    End Function

    ''' <summary>ピン</summary>
    Public Overridable Property Pin() As SdoPoint
        Get
            Return _pin
        End Get
        Set(ByVal value As SdoPoint)
            ' Setting the pin moves the whole shape: MoveOffset shifts geometry, children and
            ' function points by the difference, then the pin takes the new value. Example: pin
            ' (5,5) set to (8,4) moves everything by (3,-1); an equal value does nothing.
            If value.X <> _pin.X OrElse value.Y <> _pin.Y Then
                MoveOffset(value.X - _pin.X, value.Y - _pin.Y)
                ' For 次元2 shapes MoveOffset has already shifted _pin by the same difference, so
                ' this assignment leaves it at the requested value.
                _pin = value
            End If
        End Set
    End Property

    ''' <summary>ピン</summary>
    ''' <remarks>関連する機能POINT等のオフセット計算を行わないVERSION 読込や頂点変更で使用</remarks>
    Public Overridable WriteOnly Property PinDirect() As SdoPoint
        Set(ByVal value As SdoPoint)
            ' Nothing else moves, so the pin's relation to the geometry changes; because Refresh
            ' rotates WorkDatas about the pin, the shape should be refreshed afterwards.
            _pin = value
        End Set
    End Property

    ''' <summary>指定ピンタイプとの移動量</summary>
    ''' <param name="pinType">指定ピンタイプ</param>
    ''' <returns>オフセット</returns>
    Public Overridable Function GetPinOffset(ByVal pinType As SdoShapePinTypes) As SdoPoint
        ' Returns the world vector from the current pin to the spot pinType would occupy. It is
        ' zero for 次元0, for 線分 and 円弧, and when both types name the same spot.
        Dim pinOffset As New SdoPoint(0.0, 0.0)

        If ShapeDimension <> SdoShapeDimensions.次元0 Then
            Select Case ShapeType
                Case SdoShapeTypes.線分, SdoShapeTypes.円弧

                Case Else
                    ' X part: from a right-side pin, a centre target is -Width/2 and a left target
                    ' -Width; from a left-side pin the signs flip; from a centre pin both are half
                    ' widths.
                    Select Case _pinType
                        Case SdoShapePinTypes.RightTop, SdoShapePinTypes.RightMiddle, SdoShapePinTypes.RightBottom
                            Select Case pinType
                                Case SdoShapePinTypes.RightTop, SdoShapePinTypes.RightMiddle, SdoShapePinTypes.RightBottom
                                    pinOffset.X = 0.0
                                Case SdoShapePinTypes.CenterTop, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.CenterBottom
                                    pinOffset.X = -Width / 2.0
                                Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.LeftBottom
                                    pinOffset.X = -Width
                            End Select

                        Case SdoShapePinTypes.CenterTop, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.CenterBottom
                            Select Case pinType
                                Case SdoShapePinTypes.RightTop, SdoShapePinTypes.RightMiddle, SdoShapePinTypes.RightBottom
                                    pinOffset.X = Width / 2.0
                                Case SdoShapePinTypes.CenterTop, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.CenterBottom
                                    pinOffset.X = 0.0
                                Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.LeftBottom
                                    pinOffset.X = -Width / 2.0
                            End Select

                        Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.LeftBottom
                            Select Case pinType
                                Case SdoShapePinTypes.RightTop, SdoShapePinTypes.RightMiddle, SdoShapePinTypes.RightBottom
                                    pinOffset.X = Width
                                Case SdoShapePinTypes.CenterTop, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.CenterBottom
                                    pinOffset.X = Width / 2.0
                                Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.LeftBottom
                                    pinOffset.X = 0.0
                            End Select
                    End Select

                    ' Y part uses the same scheme with top above bottom: from a top pin a middle
                    ' target is -Height/2 and a bottom target -Height.
                    Select Case _pinType
                        Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.CenterTop, SdoShapePinTypes.RightTop
                            Select Case pinType
                                Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.CenterTop, SdoShapePinTypes.RightTop
                                    pinOffset.Y = 0.0
                                Case SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.RightMiddle
                                    pinOffset.Y = -Height / 2.0
                                Case SdoShapePinTypes.LeftBottom, SdoShapePinTypes.CenterBottom, SdoShapePinTypes.RightBottom
                                    pinOffset.Y = -Height
                            End Select

                        Case SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.RightMiddle
                            Select Case pinType
                                Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.CenterTop, SdoShapePinTypes.RightTop
                                    pinOffset.Y = Height / 2.0
                                Case SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.RightMiddle
                                    pinOffset.Y = 0.0
                                Case SdoShapePinTypes.LeftBottom, SdoShapePinTypes.CenterBottom, SdoShapePinTypes.RightBottom
                                    pinOffset.Y = -Height / 2.0
                            End Select

                        Case SdoShapePinTypes.LeftBottom, SdoShapePinTypes.CenterBottom, SdoShapePinTypes.RightBottom
                            Select Case pinType
                                Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.CenterTop, SdoShapePinTypes.RightTop
                                    pinOffset.Y = Height
                                Case SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.RightMiddle
                                    pinOffset.Y = Height / 2.0
                                Case SdoShapePinTypes.LeftBottom, SdoShapePinTypes.CenterBottom, SdoShapePinTypes.RightBottom
                                    pinOffset.Y = 0.0
                            End Select
                    End Select

                    ' Example: a CenterMiddle pin on a 10×4 shape with target LeftBottom gives
                    ' (-5,-2). With a nonzero angle the vector is rotated about the origin by that
                    ' angle so it follows the rotated outline.
                    If _angleRadians <> 0 Then
                        '回転を加味する
                        pinOffset = SdoTools.GetRotationPoint(pinOffset, New SdoPoint(0.0, 0.0), _angleRadians)
                    End If
            End Select
        End If

        Return pinOffset
    End Function

    ''' <summary>指定ピンタイプの現状のピン位置に対しての相対位置</summary>
    ''' <param name="pinType">指定ピンタイプ</param>
    ''' <returns>オフセット</returns>
    Public Function GetPinTypeRelativeLocation(ByVal pinType As SdoShapePinTypes) As SdoPoint
        ' Unlike GetPinOffset, this ignores the current pin type and measures in the shape's frame
        ' from the right-bottom corner.
        Dim relativeLocation As New SdoPoint(0.0, 0.0)

        If ShapeDimension <> SdoShapeDimensions.次元0 Then
            Select Case ShapeType
                Case SdoShapeTypes.線分, SdoShapeTypes.円弧

                Case Else
                    ' X is 0 for right pins, Width/2 for centre pins and Width for left pins; Y is
                    ' 0 for bottom, Height/2 for middle and Height for top. Example: LeftTop on a
                    ' 10×4 shape gives (10,4) before rotation.
                    Select Case pinType
                        Case SdoShapePinTypes.RightTop, SdoShapePinTypes.RightMiddle, SdoShapePinTypes.RightBottom
                            relativeLocation.X = 0.0
                        Case SdoShapePinTypes.CenterTop, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.CenterBottom
                            relativeLocation.X = Width / 2.0
                        Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.LeftBottom
                            relativeLocation.X = Width
                    End Select

                    Select Case pinType
                        Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.CenterTop, SdoShapePinTypes.RightTop
                            relativeLocation.Y = Height
                        Case SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.RightMiddle
                            relativeLocation.Y = Height / 2.0
                        Case SdoShapePinTypes.LeftBottom, SdoShapePinTypes.CenterBottom, SdoShapePinTypes.RightBottom
                            relativeLocation.Y = 0.0
                    End Select

                    ' With a nonzero angle the vector is rotated about the origin, so it matches
                    ' the rotated outline.
                    If _angleRadians <> 0 Then
                        '回転を加味する
                        relativeLocation = SdoTools.GetRotationPoint(relativeLocation, New SdoPoint(0.0, 0.0), _angleRadians)
                    End If
            End Select
        End If

        Return relativeLocation
    End Function

    ''' <summary>(利用者コード向け)ピンをピンタイプが示す位置に移動</summary>
    ''' <param name="pinType">移動先のピンタイプ</param>
    ''' <remarks>次元0または次元1の時、何もしない</remarks>
    Public Overridable Sub SetPinAndPinType(ByVal pinType As SdoShapePinTypes)
        ' Moves only the pin and its type, not the geometry, so the shape stays put while the pin
        ' lands on the new anchor.
        Dim offset = GetPinOffset(pinType)
        If offset.Identical(0.0, 0.0) = False Then
            _pinType = pinType
            ' A zero offset also leaves _pinType unchanged, so for 線分, 円弧 and 次元0 shapes, where
            ' GetPinOffset is always zero, the call has no effect.
            _pin.Offset(offset.X, offset.Y)
        End If
    End Sub

    ''' <summary>ピンタイプ</summary>
    Public Overridable Property PinType() As SdoShapePinTypes
        Get
            Return _pinType
        End Get

        Set(ByVal value As SdoShapePinTypes)
            ' Changing the pin type keeps the pin where it is and moves the geometry instead:
            ' vertexes, child rings, child shapes and function points shift by the negated offset.
            ' Example: pin (0,0) as CenterMiddle on 10×4 switched to LeftBottom gives offset
            ' (-5,-2), so everything moves by (5,2) and the old left-bottom corner lands on the
            ' pin.
            If value <> _pinType Then
                Dim offset = GetPinOffset(value)
                If offset.Identical(0.0, 0.0) = False Then
                    With offset
                        ' Negating turns the pin-to-target vector into the movement that brings
                        ' the target spot onto the pin.
                        .X = -.X
                        .Y = -.Y
                        For i = 0 To Vertexes.Count - 1
                            Vertexes.Item(i).Offset(offset)
                        Next
                        For i = 0 To VertexesChildCount - 1
                            With VertexesChilds(i)
                                For j = 0 To .Count - 1
                                    .Item(j).Offset(offset)
                                Next
                            End With
                        Next
                        ' Each child is moved and refreshed right away, so its work data and
                        ' handles are current; this shape itself is not refreshed here.
                        For Each childKey In ChildShapeKeys
                            Dim child = _ownerCollection.Item(childKey)
                            child.MoveOffset(.X, .Y)
                            child.Refresh()
                        Next
                        For i = 0 To FunctionPoints.Count - 1
                            FunctionPoints.Item(i).Location.Offset(offset)
                        Next
                    End With
                End If
                ' The type is stored even when the offset was zero, for example for shapes whose
                ' GetPinOffset is always zero.
                _pinType = value
            End If
        End Set
    End Property

    ''' <summary>ピンタイプ</summary>
    ''' <remarks>関連する機能POINT等のオフセット計算を行わないVERSION 読込や頂点変更で使用</remarks>
    Public Overridable WriteOnly Property PinTypeDirect() As SdoShapePinTypes
        Set(ByVal value As SdoShapePinTypes)
            ' Changes only the stored type, so the pin keeps its position while the spot it names
            ' on the shape changes; no geometry, children or function points move.
            _pinType = value
        End Set
    End Property

    ''' <summary>線幅</summary>
    Public Overridable Property LineWidth() As Single
        Get
            Dim rtnValue = _lineWidth
            ' When the print-width scaling yields a value it replaces _lineWidth;
            ' _linePrintWidth.Refresh, called from Refresh, recomputes that value from the page's
            ' paper scale.
            If _linePrintWidth.IsValue = True Then
                rtnValue = _linePrintWidth.Value
            End If
            Return rtnValue
        End Get
        Set(ByVal value As Single)
            ' The setter writes only the base width, so reading LineWidth back may still return
            ' the print-scaled value.
            _lineWidth = value
        End Set
    End Property

    ''' <summary>線幅(印刷倍率に合わせる場合)</summary>
    Public ReadOnly Property LinePrintWidth() As SdoPrintValueScaling
        Get
            Return _linePrintWidth
        End Get
    End Property

    ''' <summary>網掛け</summary>
    Public ReadOnly Property Hatching() As SdoHatching
        Get
            Return _hatching
        End Get
    End Property

    ''' <summary>最上位の親を返す</summary>
    ''' <returns>一番上の図形</returns>
    Public Overridable Function TopParent() As SdoShape
        Dim currentShape As SdoShape = Me
        ' Climbs parent keys until it reaches a shape without a parent or one with ParentAsync
        ' set, which counts as its own top. Example: chain C → B → A with B ParentAsync returns B
        ' when called on C.
        Do While Not (currentShape.ParentAsync OrElse currentShape.ParentShapeKey = -1)
            ' Every parent key on the way must exist in the collection.
            currentShape = _ownerCollection.Item(currentShape._parentShapeKey)
        Loop
        Return currentShape
    End Function

    ''' <summary>最上位の親KEYを返す</summary>
    ''' <returns>一番上の図形KEY</returns>
    Public Overridable Function TopParentKey() As Integer
        ' Key of the shape TopParent stops at, which honours ParentAsync.
        Return TopParent().Key
    End Function

    ''' <summary>一番上の図形を返す</summary>
    ''' <returns>一番上の図形</returns>
    Public Overridable Function TopMost() As SdoShape
        Dim currentShape As SdoShape = Me
        ' Ignores ParentAsync and climbs to the end of the parent chain. Example: the same chain C
        ' → B → A returns A.
        Do While currentShape.ParentShapeKey <> -1
            currentShape = _ownerCollection.Item(currentShape._parentShapeKey)
        Loop
        Return currentShape
    End Function

    ''' <summary>一番上の図形のKEY返す</summary>
    ''' <returns>一番上の図形KEY</returns>
    Public Overridable Function TopMostKey() As Integer
        Return TopMost().Key
    End Function

    ''' <summary>自身の図形、自身の図形またはその親全体がGROUPか返す</summary>
    ''' <returns>TRUE:GROUPである</returns>
    Public Overridable Function IsGroup() As Boolean
        Dim bRtn As Boolean = False
        ' A shape without a parent returns False even if it is itself a グループ; with a parent, the
        ' result is True when the shape or any ancestor is a グループ.
        If _parentShapeKey <> -1 Then
            If ShapeType = SdoShapeTypes.グループ Then
                bRtn = True
            Else
                Dim parentShapeKey = _parentShapeKey
                ' Walks up one parent at a time until a グループ is found or a shape with no parent
                ' ends the walk.
                Do
                    If _ownerCollection.Item(parentShapeKey).ShapeType = SdoShapeTypes.グループ Then
                        bRtn = True
                        Exit Do
                    End If
                    If _ownerCollection.Item(parentShapeKey)._parentShapeKey = -1 Then
                        Exit Do
                    Else
                        parentShapeKey = _ownerCollection.Item(parentShapeKey)._parentShapeKey
                    End If
                Loop
            End If
        End If
        Return bRtn
    End Function

    ''' <summary>全体の長さを求める</summary>
    ''' <returns>長さ</returns>
    Public Overridable Function Length() As Double
        Dim total As Double = 0.0
        Select Case ShapeType
            Case SdoShapeTypes.円
                ' Circle: 2πr. Example: radius 5 gives about 31.42.
                total = 2 * Math.PI * Radius

            Case SdoShapeTypes.楕円
                ' Ellipse uses 2π·√((a² + b²)/2) with a and b the half-axes, an approximation of
                ' the perimeter. Example: 10×6 gives a 5, b 3, √17 ≈ 4.123 and a total of about
                ' 25.91.
                total = 2 * Math.PI * Sqrt((Pow(Width / 2, 2) + Pow(Height / 2, 2)) / 2)

            ' テキスト, イメージ and グループ report a length of 0.
            Case SdoShapeTypes.テキスト, SdoShapeTypes.イメージ, SdoShapeTypes.グループ

            Case Else
                ' Other types sum the segment lengths of WorkDatas, adding the closing segment
                ' when Closed; 次元0 gives 0. Example: open points (0,0), (3,4), (3,10) give 5 + 6 =
                ' 11, and closing adds √109 ≈ 10.44.
                If ShapeDimension <> SdoShapeDimensions.次元0 Then
                    With WorkDatas
                        If .Count > 0 Then
                            For j = 0 To .Count - 2
                                total += SdoTools.GetPointDistance(.Item(j).X, .Item(j).Y, .Item(j + 1).X, .Item(j + 1).Y)
                            Next
                            If Closed = True Then
                                total += SdoTools.GetPointDistance(.Item(.Count - 1).X, .Item(.Count - 1).Y, .Item(0).X, .Item(0).Y)
                            End If
                        End If
                    End With
                End If
        End Select
        Return total
    End Function

    ''' <summary>面積を求める</summary>
    ''' <returns>面積(平方メートル)</returns>
    Public Overridable Function Area() As Double
        Dim total As Double = 0.0

        Select Case ShapeType
            Case SdoShapeTypes.長方形, SdoShapeTypes.イメージ
                ' 長方形 and イメージ use Width × Height, which does not depend on the angle.
                total = Width * Height

            Case SdoShapeTypes.円
                ' Circle: πr², for example about 78.54 for radius 5 before the division below.
                total = (Radius ^ 2) * Math.PI

            Case SdoShapeTypes.楕円
                ' Ellipse: π × (W/2) × (H/2). Example: 10×6 gives 15π ≈ 47.12 before the division
                ' below.
                total = (Width / 2 * (Height / 2)) * Math.PI

            Case SdoShapeTypes.領域
                ' 領域 takes the outer polygon's area minus each child ring's; Abs removes the sign
                ' that depends on point order. Example: outer 100 with one hole of 20 gives 80.
                total = Math.Abs(SdoTools.GetPolygonArea(WorkDatas))
                For i = 0 To WorkDataChildCount - 1
                    total -= Math.Abs(SdoTools.GetPolygonArea(WorkDataChilds(i)))
                Next

            Case Else
                total = 0.0
                ' Any other closed shape of dimension 次元1 uses the polygon area of WorkDatas; open
                ' shapes and other dimensions give 0.
                If ShapeDimension = SdoShapeDimensions.次元1 Then
                    If Closed = True Then
                        total = Math.Abs(SdoTools.GetPolygonArea(WorkDatas))
                    End If
                End If
        End Select

        '平方メートルに変換(現在固定だが、単位は変わるかも)
        total /= 1000000

        ' Children are added after the division, and each child's Area applies the same division
        ' itself, so no value is scaled twice. Example: own raw area 2,000,000 becomes 2, and a
        ' child returning 0.5 makes 2.5.
        For Each childKey In ChildShapeKeys
            total += _ownerCollection.Item(childKey).Area()
        Next

        Return total

    End Function

    ''' <summary>角度 時計回りに加算される</summary>
    Public Property Angle() As Double
        Get
            Return _angle
        End Get
        Set(ByVal value As Double)
            ' Assigning the current value does nothing; otherwise the new value is normalised and
            ' the shape, with its synchronised children, is rotated about the pin by the
            ' difference.
            If value <> _angle Then
                Dim newAngle = SdoMath.RepairDegrees(value)
                ' Example: changing from 30 to 45 rotates by the radians of 15°, about 0.2618.
                RotationRelative(_pin, SdoMath.Radians(newAngle - _angle))
                '次元0と1は角度を持たないVERSION
                If ShapeDimension = SdoShapeDimensions.次元2 Then
                    ' Only 次元2 shapes keep an angle; other dimensions are rotated in place and
                    ' their stored angle stays unchanged. For 次元2 this also covers shapes that
                    ' RotationRelative left unchanged because of zero size or ParentAsync.
                    _angle = newAngle
                    _angleRadians = SdoMath.Radians(newAngle)
                End If
            End If
        End Set
    End Property

    ''' <summary>回転角</summary>
    Public ReadOnly Property AngleRadians() As Double
        Get
            Return _angleRadians
        End Get
    End Property

    ''' <summary>全体での角度 -180&lt;値&lt;=180</summary>
    Public ReadOnly Property AbsoluteAngle() As Double
        Get
            '親の角度加算
            Dim tmpParentKey As Integer = _parentShapeKey
            ' Adds each ancestor's own angle to this one and then normalises the sum. Example: 30
            ' under a parent at 170 sums to 200 before RepairDegrees brings it into range.
            Dim tmpAngle = _angle
            While tmpParentKey <> -1
                ' Each ancestor key must exist in the collection; the loop ends at the first key
                ' of -1.
                tmpAngle += _ownerCollection.Item(tmpParentKey)._angle
                tmpParentKey = _ownerCollection.Item(tmpParentKey).ParentShapeKey
            End While
            tmpAngle = SdoMath.RepairDegrees(tmpAngle)
            Return tmpAngle
        End Get
    End Property

    ''' <summary>機能POINTインデックス番号</summary>
    Public Overridable Function FunctionPointFirstIndex(ByVal type As SdoFunctionPointTypes) As Integer
        ' Returns the index of the first function point of the given type, or -1 when there is
        ' none.
        Dim rtnValue = -1
        With FunctionPoints
            For i = 0 To .Count - 1
                If .Item(i).Type = type Then
                    rtnValue = i
                    Exit For
                End If
            Next
        End With
        Return rtnValue
    End Function

    ''' <summary>最初の位置POINT取得</summary>
    ''' <param name="result">見つかった位置POINT格納用パラメータ</param>
    ''' <returns>取得できた時：true</returns>
    Public Function FirstLocationPoint(ByRef result As SdoPoint) As Boolean
        Dim found As Boolean = False
        ' This shape's own points are checked first; only when none is found are descendants
        ' searched, in the order GetAllChildShapeList returns them, stopping at the first hit.
        found = FunctionPoints.FirstLocationPoint(result)
        If found = False Then
            '子図形も見る
            Dim childShapes = GetAllChildShapeList()
            For Each child In childShapes
                If child.FunctionPoints.FirstLocationPoint(result) = True Then
                    found = True
                    Exit For
                End If
            Next
        End If
        Return found
    End Function

    ''' <summary>全ての子図形リストを返す</summary>
    ''' <returns>図形コレクション</returns>
    Public Overridable Function GetAllChildShapeList() As SdoShapeList
        ' Depth-first pre-order: each child is followed by its own descendants, so a child always
        ' precedes its subtree.
        Dim collection As New SdoShapeList
        For Each childKey In ChildShapeKeys
            ' Keys missing from the collection are skipped together with everything below them.
            If _ownerCollection.Contains(childKey) = True Then
                Dim chileShape = _ownerCollection.Item(childKey)
                collection.Add(chileShape)
                collection.AddRange(chileShape.GetAllChildShapeList())
            End If
        Next
        Return collection
    End Function

    ''' <summary>自身の図形が線画状のものか返す</summary>
    ''' <returns>True:線画状のものである</returns>
    Public Overridable Function IsLineGeometry() As Boolean
        Dim rtnValue As Boolean = False
        ' True for any dimension except 次元0, excluding テキスト and グループ; イメージ therefore counts as
        ' line geometry.
        If ShapeDimension <> SdoShapeDimensions.次元0 AndAlso ShapeType <> SdoShapeTypes.テキスト AndAlso ShapeType <> SdoShapeTypes.グループ Then
            rtnValue = True
        End If
        Return rtnValue
    End Function

    ''' <summary>自身と子全ての線リストを返す</summary>
    ''' <returns>線コレクション</returns>
    Public Overridable Function GetAllLineList() As List(Of SdoLine)
        Dim collection As New List(Of SdoLine)
        ' The list starts with this shape, followed by the flattened descendants, so non-line
        ' shapes are skipped without losing their descendants.
        Dim shapes = New SdoShapeList(Me)
        shapes.AddRange(GetAllChildShapeList())
        For Each shape In shapes
            If shape.IsLineGeometry() = True Then
                'WORK
                If shape.WorkDatas.Count <> 0 Then
                    ' The main ring becomes segments with a closing segment only when Closed;
                    ' child rings below always close.
                    collection.AddRange(shape.WorkDatas.ToLineList(shape.Closed))
                End If

                'WORK子
                For i = 0 To shape.WorkDataChildCount - 1
                    If shape.WorkDataChilds(i).Count <> 0 Then
                        collection.AddRange(shape.WorkDataChilds(i).ToLineList(True))
                    End If
                Next

            End If
        Next
        Return collection
    End Function

    ''' <summary>自身と子全ての機能POINTリストを返す</summary>
    ''' <returns>機能POINTコレクション</returns>
    Public Overridable Function GetAllFunctionPoints() As List(Of SdoFunctionPoint)
        ' Returns this shape's points followed by each child's, recursively; unlike
        ' GetAllChildShapeList, this expects every child key to exist.
        Dim fpCollection As New List(Of SdoFunctionPoint)

        '自分
        For i = 0 To FunctionPoints.Count - 1
            fpCollection.Add(FunctionPoints.Item(i))
        Next

        For Each childKey In ChildShapeKeys
            Dim chileShape = _ownerCollection.Item(childKey)
            fpCollection.AddRange(chileShape.GetAllFunctionPoints())
        Next

        Return fpCollection

    End Function

    ''' <summary>頂点子配列クリアー</summary>
    ''' <param name="index">インデックス番号:-1の時、全て</param>
    Public Overridable Sub VertexesChildsClear(Optional ByVal index As Integer = -1)
        ' A negative index clears everything: the count drops to 0 and the array is resized to
        ' empty.
        If index < 0 Then
            VertexesChildCount = 0
            Array.Resize(VertexesChilds, 0)
        Else
            ' A non-negative index empties that one ring but keeps it counted, so
            ' VertexesChildCount does not change.
            VertexesChilds(index).Clear()
        End If
    End Sub

    ''' <summary>頂点子配列に点を追加する</summary>
    ''' <param name="index">インデックス番号</param>
    ''' <param name="x">X座標</param>
    ''' <param name="y">Y座標</param>
    Public Overridable Sub VertexesChildAdd(ByVal index As Integer, ByVal x As Double, ByVal y As Double)
        ' Adding at or past the count grows the array to index + 1 and creates only that ring, so
        ' rings are normally added in index order. Example: count 1 and Add(3, …) give an array of
        ' 4 with count 4, where only slots 0 and 3 hold rings.
        If index >= VertexesChildCount Then
            Array.Resize(VertexesChilds, index + 1)
            VertexesChilds(index) = New SdoPointCollection
            VertexesChildCount = index + 1
        End If
        With VertexesChilds(index)
            .Add(x, y)
        End With
    End Sub

    ''' <summary>複製</summary>
    ''' <returns>複製した図形</returns>
    Public Overridable Function [DeepClone]() As SdoShape
        ' Creates an instance of the runtime type by reflection with constructor arguments
        ' (Nothing, Key, 0): no owner, the same key and layer 0. Derived types must therefore have
        ' a constructor accepting that argument list.
        Dim clone As Object = Me.GetType.InvokeMember(Nothing, Reflection.BindingFlags.CreateInstance, Nothing, Nothing, New Object() {Nothing, Me.Key, 0})
        Dim shape = CType(clone, SdoShape)
        ' Import then copies the source's state, including LayerKey; since the clone has no owner,
        ' its Layer stays Nothing until it joins a collection.
        shape.Import(Me)
        Return shape
    End Function

    ''' <summary>比較</summary>
    ''' <param name="other">比較対象</param>
    ''' <returns>true:同じである</returns>
    Public Overridable Function Compare(ByVal other As SdoShape) As Boolean
        ' Two shapes are equal when their non-clipboard serialized data match, so only the fields
        ' Serialize writes take part; WorkDatas, regions and edit handles are not compared.
        Return SdoSerializeData.Compare(Me.Serialize(False), other.Serialize(False))
    End Function

    ''' <summary>取り込み</summary>
    ''' <param name="sourceItem">取り込み元</param>
    Public Overridable Sub Import(ByVal sourceItem As SdoShape)

        ' Assigning through the LayerKey property re-resolves Layer against this shape's own
        ' collection, not the source's.
        LayerKey = sourceItem.LayerKey
        ' The parent key is copied directly, so no parent's ChildShapeKeys list is updated.
        _parentShapeKey = sourceItem._parentShapeKey
        ChildShapeKeys.Import(sourceItem.ChildShapeKeys)
        _pin = sourceItem._pin
        _pinType = sourceItem._pinType
        Vertexes.Import(sourceItem.Vertexes)
        ' The child-ring array is resized to the source's length and any empty slot is given a new
        ' collection before importing, so every slot up to that length is filled from the source.
        Array.Resize(Me.VertexesChilds, sourceItem.VertexesChilds.Length)
        For i = 0 To Me.VertexesChilds.Length - 1
            If VertexesChilds(i) Is Nothing Then
                VertexesChilds(i) = New SdoPointCollection
            End If
            Me.VertexesChilds(i).Import(sourceItem.VertexesChilds(i))
        Next
        ' The count is copied separately from the array length, matching how VertexesChildAdd
        ' keeps them.
        VertexesChildCount = sourceItem.VertexesChildCount
        FloorLine = sourceItem.FloorLine
        Width = sourceItem.Width
        Height = sourceItem.Height
        ' Center is assigned rather than imported, unlike the point collections above.
        Center = sourceItem.Center
        Radius = sourceItem.Radius
        _angle = sourceItem._angle
        _angleRadians = sourceItem._angleRadians
        Closed = sourceItem.Closed
        FunctionPoints.Import(sourceItem.FunctionPoints)
        ' Both tip connections are reset first, then rebuilt from the source when it has one, so
        ' the result follows the source exactly.
        LineStartTipConnectionInfo = Nothing
        LineEndTipConnectionInfo = Nothing
        If sourceItem.LineStartTipConnectionInfo Is Nothing Then
            LineStartTipConnectionInfo = Nothing
        Else
            If LineStartTipConnectionInfo Is Nothing Then
                LineStartTipConnectionInfo = New SdoLineTipConnectionInfo(sourceItem.LineStartTipConnectionInfo)
            Else
                LineStartTipConnectionInfo.Import(sourceItem.LineStartTipConnectionInfo)
            End If
        End If
        If sourceItem.LineEndTipConnectionInfo Is Nothing Then
            LineEndTipConnectionInfo = Nothing
        Else
            If LineEndTipConnectionInfo Is Nothing Then
                LineEndTipConnectionInfo = New SdoLineTipConnectionInfo(sourceItem.LineEndTipConnectionInfo)
            Else
                LineEndTipConnectionInfo.Import(sourceItem.LineEndTipConnectionInfo)
            End If
        End If
        Tag = sourceItem.Tag
        ' Cached regions and work points are copied as well, so a copy can be drawn and searched
        ' before its first Refresh.
        RectRegion = sourceItem.RectRegion
        ViewRectRegion = sourceItem.ViewRectRegion
        WorkDatas.Import(sourceItem.WorkDatas)
        ' A Nothing source array leaves an empty work-ring array here.
        If sourceItem.WorkDataChilds Is Nothing Then
            Array.Resize(WorkDataChilds, 0)
        Else
            Array.Resize(WorkDataChilds, sourceItem.WorkDataChilds.Length)
            For i = 0 To WorkDataChilds.Length - 1
                If WorkDataChilds(i) Is Nothing Then
                    WorkDataChilds(i) = New SdoPointCollection
                End If
                WorkDataChilds(i).Import(sourceItem.WorkDataChilds(i))
            Next
        End If

        WorkDataChildCount = sourceItem.WorkDataChildCount
        ' Geometry copying ends here; attribute copying lives in ImportAttr, which derived types
        ' can override to copy their own attributes.
        VertexCornerType = sourceItem.VertexCornerType
        VertexCornerRadius = sourceItem.VertexCornerRadius

        '派生先で取り込んで欲しい属性
        ImportAttr(sourceItem)

    End Sub

    ''' <summary>属性:取り込み</summary>
    ''' <param name="sourceItem">取り込み元</param>
    Public Overridable Sub ImportAttr(ByVal sourceItem As SdoShape)
        ' Copies style, lock and snap settings without any geometry, so it can also be called on
        ' its own to give one shape another's appearance.
        LineDraw = sourceItem.LineDraw
        LineColor = sourceItem.LineColor
        LineStyle = sourceItem.LineStyle
        _lineWidth = sourceItem._lineWidth
        ' The print-width scaling is imported into this shape's existing object rather than shared
        ' with the source.
        _linePrintWidth.Import(sourceItem._linePrintWidth)
        LineWidthIsPixel = sourceItem.LineWidthIsPixel
        LineStartTipPointStyleInfo.Import(sourceItem.LineStartTipPointStyleInfo)
        LineEndTipPointStyleInfo.Import(sourceItem.LineEndTipPointStyleInfo)
        FillDraw = sourceItem.FillDraw
        FillColor = sourceItem.FillColor
        _hatching.Import(sourceItem._hatching)
        SizeLocked = sourceItem.SizeLocked
        MoveLocked = sourceItem.MoveLocked
        AspectLocked = sourceItem.AspectLocked
        GroupLocked = sourceItem.GroupLocked
        ParentAsync = sourceItem.ParentAsync
        NonSnapFlags = sourceItem.NonSnapFlags
        ConstantWidth = sourceItem.ConstantWidth
        ' The delegate is copied as is and may still be bound to the source's StandardDrawShape;
        ' since that routine draws from its shape argument, Draw on this shape still uses this
        ' shape's data.
        DrawShape = sourceItem.DrawShape
    End Sub

    ''' <summary>シリアライズ化</summary>
    ''' <param name="isClipboardCopy">True:クリップボードにコピーするためのシリアライズ化</param>
    ''' <returns>シリアライズ化された情報</returns>
    Public Overridable Function Serialize(ByVal isClipboardCopy As Boolean) As SdoSerializeData
        ' Builds a container of named fields; Deserialize looks each field up by the same name, so
        ' a renamed key would not be read back.
        Dim datas As New SdoSerializeData()

        ' ShapeType, Key and LayerKey are needed by FromSerializeData to create the right instance
        ' before the other fields are read.
        datas.Add("ShapeType", SerializeTools.ToBytes(CInt(ShapeType)))
        datas.Add("Key", SerializeTools.ToBytes(Key))
        datas.Add("LayerKey", SerializeTools.ToBytes(LayerKey))
        datas.Add("ParentShapeKey", SerializeTools.ToBytes(_parentShapeKey))
        datas.Add("ChildShapeKeys", ChildShapeKeys.ToBytes())
        datas.Add("Pin", _pin.ToBytes())
        ' Enums are stored as one byte through CByte, so the enum values must fit 0 to 255.
        datas.Add("PinType", CByte(_pinType))
        datas.Add("PinLocation", _pinLocation.ToBytes())
        datas.Add("Vertexes", Vertexes.ToBytes())
        datas.Add("VertexCornerType", CByte(VertexCornerType))
        datas.Add("VertexCornerRadius", SerializeTools.ToBytes(VertexCornerRadius))

        ' Child rings are packed into one array: the ring count as an integer, then each ring's
        ' bytes back to back; Deserialize reads them with one running index.
        Dim bytes As New List(Of Byte)
        bytes.AddRange(SerializeTools.ToBytes(VertexesChildCount))
        For i = 0 To VertexesChildCount - 1
            bytes.AddRange(VertexesChilds(i).ToBytes)
        Next
        datas.Add("VertexesChilds", bytes.ToArray)

        datas.Add("FloorLine", SerializeTools.ToBytes(FloorLine))
        datas.Add("Width", SerializeTools.ToBytes(Width))
        datas.Add("Height", SerializeTools.ToBytes(Height))
        datas.Add("Center", Center.ToBytes())
        datas.Add("Radius", SerializeTools.ToBytes(Radius))
        ' Both degree and radian angles are stored, and Deserialize reads both back without
        ' recomputing one from the other.
        datas.Add("Angle", SerializeTools.ToBytes(_angle))
        datas.Add("AngleRadians", SerializeTools.ToBytes(_angleRadians))
        datas.Add("Closed", SerializeTools.ToBytes(Closed))
        datas.Add("FunctionPoints", FunctionPoints.ToBytes())
        datas.Add("LineStartTipConnectionInfo", SdoLineTipConnectionInfo.ToBytes(LineStartTipConnectionInfo))
        datas.Add("LineEndTipConnectionInfo", SdoLineTipConnectionInfo.ToBytes(LineEndTipConnectionInfo))
        datas.Add("LineDraw", SerializeTools.ToBytes(LineDraw))
        datas.Add("LineColor", SerializeTools.ToBytes(LineColor))
        datas.Add("LineStyle", SerializeTools.ToBytes(CInt(LineStyle)))
        ' _lineWidth is written, not the LineWidth property, so a print-scaled width is not saved
        ' in its place; the scaling itself is saved as LinePrintWidth.
        datas.Add("LineWidth", SerializeTools.ToBytes(_lineWidth))
        datas.Add("LinePrintWidth", _linePrintWidth.ToBytes())
        datas.Add("LineWidthIsPixel", SerializeTools.ToBytes(LineWidthIsPixel))

        datas.Add("LineStartTipPointStyleInfo", LineStartTipPointStyleInfo.ToBytes())
        datas.Add("LineEndTipPointStyleInfo", LineEndTipPointStyleInfo.ToBytes())

        datas.Add("FillDraw", SerializeTools.ToBytes(FillDraw))
        datas.Add("FillColor", SerializeTools.ToBytes(FillColor))
        datas.Add("Hatching", Hatching.ToBytes())
        datas.Add("SizeLocked", SerializeTools.ToBytes(SizeLocked))
        datas.Add("MoveLocked", SerializeTools.ToBytes(MoveLocked))
        datas.Add("AspectLocked", SerializeTools.ToBytes(AspectLocked))
        datas.Add("GroupLocked", SerializeTools.ToBytes(GroupLocked))
        datas.Add("ParentAsync", SerializeTools.ToBytes(ParentAsync))
        ' The flags are narrowed to a 16-bit value through CShort.
        datas.Add("NonSnapFlags", SerializeTools.ToBytes(CShort(NonSnapFlags)))
        ' For the clipboard the Tag is turned into bytes; otherwise the object itself is stored,
        ' and Deserialize accepts either form.
        If isClipboardCopy = True Then
            datas.Add("Tag", SerializeTools.ToBytes(Tag))
        Else
            datas.AddObject("Tag", Tag)
        End If
        datas.Add("ConstantWidth", SerializeTools.ToBytes(ConstantWidth))

        ' WorkDatas, regions and edit handles are not written; after loading, Refresh must rebuild
        ' them.
        Return datas
    End Function

    ''' <summary>シリアライズ情報から生成</summary>
    ''' <param name="datas">シリアライズされた情報</param>
    Public Shared Function FromSerializeData(ByVal datas As SdoSerializeData) As SdoShape
        Dim bytes As Byte()
        Dim shape As SdoShape = Nothing
        Dim loadedShapeType As SdoShapeTypes = SdoShapeTypes.None
        Dim loadedKey As Integer
        Dim loadedLayerKey As Integer
        Dim index As Integer

        ' TryCast yields Nothing for a missing or non-byte entry, which leaves the field at its
        ' default.
        bytes = TryCast(datas("ShapeType"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            ' Each field has its own byte array, so the read index restarts at 0 every time.
            loadedShapeType = CType(SerializeTools.ToInteger(bytes, index), SdoShapeTypes)
        End If

        loadedKey = -1
        bytes = TryCast(datas("Key"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            loadedKey = SerializeTools.ToInteger(bytes, index)
        End If

        loadedLayerKey = -1
        bytes = TryCast(datas("LayerKey"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            loadedLayerKey = SerializeTools.ToInteger(bytes, index)
        End If

        ' All three values must be present; otherwise Nothing is returned and no further field is
        ' read.
        If loadedShapeType <> SdoShapeTypes.None AndAlso loadedKey <> -1 AndAlso loadedLayerKey <> -1 Then
            ' The shape is created with no owner, so Layer is Nothing until it joins a collection
            ' and LayerKey is set again.
            shape = SdoShapeCollection.CreateShape(Nothing, loadedShapeType, loadedKey, loadedLayerKey)
            If shape IsNot Nothing Then
                ' Deserialize fills the remaining fields; WorkDatas and regions still need a
                ' Refresh.
                shape.Deserialize(datas)
            End If
        End If

        Return shape
    End Function

    ''' <summary>SERIALIZEデータから元数量を再生</summary>
    ''' <param name="datas">SERIALIZE化データ</param>
    Protected Overridable Sub Deserialize(ByVal datas As SdoSerializeData)
        Dim bytes As Byte()
        Dim index As Integer

        ' Every field is optional: a missing entry keeps the value set by the constructor, so data
        ' written without a newer field still loads.
        bytes = TryCast(datas("ParentShapeKey"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            _parentShapeKey = SerializeTools.ToInteger(bytes, index)
        End If

        bytes = TryCast(datas("ChildShapeKeys"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            ChildShapeKeys.FromBytes(bytes, index)
        End If

        bytes = TryCast(datas("Pin"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            _pin.FromBytes(bytes, index)
        End If

        bytes = TryCast(datas("PinType"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            _pinType = CType(SerializeTools.ToByte(bytes, index), SdoShapePinTypes)
        End If

        bytes = TryCast(datas("PinLocation"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            _pinLocation.FromBytes(bytes, index)
        End If

        bytes = TryCast(datas("Vertexes"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            Vertexes.FromBytes(bytes, index)
        End If

        bytes = TryCast(datas("VertexCornerType"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            VertexCornerType = CType(SerializeTools.ToByte(bytes, index), SdoVertexCornerTypes)
        End If

        bytes = TryCast(datas("VertexCornerRadius"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            VertexCornerRadius = SerializeTools.ToSingle(bytes, index)
        End If

        ' Child rings are rebuilt from the packed array written by Serialize.
        bytes = TryCast(datas("VertexesChilds"), Byte())
        If bytes IsNot Nothing Then
            Dim i As Integer
            'Deserializeは一度だけしか呼ばれない前提
            index = 0
            ' Existing rings are cleared first, and the count read next decides how many rings
            ' follow in the same array.
            VertexesChildsClear(-1)
            VertexesChildCount = SerializeTools.ToInteger(bytes, index)
            If VertexesChildCount <> 0 Then
                Array.Resize(VertexesChilds, VertexesChildCount)
                For i = 0 To VertexesChildCount - 1
                    ' Each ring's constructor advances the shared index past its own bytes, so the
                    ' next ring starts where the previous one ended.
                    VertexesChilds(i) = New SdoPointCollection(bytes, index)
                Next
            End If
        End If

        bytes = TryCast(datas("FloorLine"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            FloorLine = SerializeTools.ToDouble(bytes, index)
        End If

        bytes = TryCast(datas("Width"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            Width = SerializeTools.ToDouble(bytes, index)
        End If

        bytes = TryCast(datas("Height"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            Height = SerializeTools.ToDouble(bytes, index)
        End If

        bytes = TryCast(datas("Center"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            Center.FromBytes(bytes, index)
        End If

        bytes = TryCast(datas("Radius"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            Radius = SerializeTools.ToDouble(bytes, index)
        End If

        bytes = TryCast(datas("Angle"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            _angle = SerializeTools.ToDouble(bytes, index)
        End If

        bytes = TryCast(datas("AngleRadians"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            _angleRadians = SerializeTools.ToDouble(bytes, index)
        End If

        bytes = TryCast(datas("Closed"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            Closed = SerializeTools.ToBoolean(bytes, index)
        End If

        ' Function points are read with no presence check; FromBytes receives whatever TryCast
        ' returned, Nothing included.
        Dim fpsBytes = TryCast(datas("FunctionPoints"), Byte())
        index = 0
        FunctionPoints.FromBytes(fpsBytes, index)

        Dim lineStartTipConnectionInfoBytes = TryCast(datas("LineStartTipConnectionInfo"), Byte())
        ' Tip connections are assigned from the factory's result rather than imported into
        ' existing objects.
        LineStartTipConnectionInfo = SdoLineTipConnectionInfo.FromBytes(lineStartTipConnectionInfoBytes, 0)

        Dim lineEndTipConnectionInfoBytes = TryCast(datas("LineEndTipConnectionInfo"), Byte())
        LineEndTipConnectionInfo = SdoLineTipConnectionInfo.FromBytes(lineEndTipConnectionInfoBytes, 0)

        bytes = TryCast(datas("LineDraw"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            LineDraw = SerializeTools.ToBoolean(bytes, index)
        End If

        bytes = TryCast(datas("LineColor"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            LineColor = SerializeTools.ToColor(bytes, index)
        End If

        bytes = TryCast(datas("LineStyle"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            LineStyle = CType(SerializeTools.ToInteger(bytes, index), Drawing.Drawing2D.DashStyle)
        End If

        bytes = TryCast(datas("LineWidth"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            ' Goes through the LineWidth property, whose setter writes only _lineWidth.
            LineWidth = SerializeTools.ToSingle(bytes, index)
        End If

        bytes = TryCast(datas("LinePrintWidth"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            LinePrintWidth.FromBytes(bytes, index)
        End If

        bytes = TryCast(datas("LineWidthIsPixel"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            LineWidthIsPixel = SerializeTools.ToBoolean(bytes, index)
        End If

        bytes = TryCast(datas("LineStartTipPointStyleInfo"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            LineStartTipPointStyleInfo.FromBytes(bytes, index)
        End If

        bytes = TryCast(datas("LineEndTipPointStyleInfo"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            LineEndTipPointStyleInfo.FromBytes(bytes, index)
        End If

        bytes = TryCast(datas("FillDraw"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            FillDraw = SerializeTools.ToBoolean(bytes, index)
        End If

        bytes = TryCast(datas("FillColor"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            FillColor = SerializeTools.ToColor(bytes, index)
        End If

        bytes = TryCast(datas("Hatching"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            Hatching.FromBytes(bytes, index)
        End If

        bytes = TryCast(datas("SizeLocked"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            SizeLocked = SerializeTools.ToBoolean(bytes, index)
        End If

        bytes = TryCast(datas("MoveLocked"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            MoveLocked = SerializeTools.ToBoolean(bytes, index)
        End If

        bytes = TryCast(datas("AspectLocked"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            AspectLocked = SerializeTools.ToBoolean(bytes, index)
        End If

        bytes = TryCast(datas("GroupLocked"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            GroupLocked = SerializeTools.ToBoolean(bytes, index)
        End If

        bytes = TryCast(datas("ParentAsync"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            ParentAsync = SerializeTools.ToBoolean(bytes, index)
        End If

        bytes = TryCast(datas("NonSnapFlags"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            NonSnapFlags = CType(SerializeTools.ToShort(bytes, index), SdoShapeNonSnapFlags)
        End If

        ' Tag may be stored as bytes (clipboard form) or as the object itself: bytes are decoded
        ' with ToObject, and anything else, Nothing included, is taken as is.
        Dim tagSource As Object = datas("Tag")
        bytes = TryCast(tagSource, Byte())
        If bytes IsNot Nothing Then
            index = 0
            Tag = SerializeTools.ToObject(bytes, index)
        Else
            Tag = tagSource
        End If

        bytes = TryCast(datas("ConstantWidth"), Byte())
        If bytes IsNot Nothing Then
            index = 0
            ConstantWidth = SerializeTools.ToDouble(bytes, index)
        End If
    End Sub

    ''' <summary>作業情報をクリアー</summary>
    Protected Overridable Sub ClearWorkDatas()
        ' Resets the main ring and drops all child rings, keeping the array and WorkDataChildCount
        ' in step.
        WorkDatas.Clear()
        Array.Resize(WorkDataChilds, 0)
        WorkDataChildCount = 0
    End Sub

    ''' <summary>輪郭サイズ算出時の左下のPOINT</summary>
    ''' <returns>左下のPOINT</returns>
    Public Overridable Function GetLeftBottomPoint() As SdoPoint
        Dim pointOfLeftBottom As SdoPoint

        ' 次元2 derives the corner from pin, pin type, Width and Height in the unrotated frame.
        ' Example: a CenterMiddle pin at (10,10) on a 4×2 shape gives (8,9).
        Select Case ShapeDimension
            Case SdoShapeDimensions.次元2
                Select Case _pinType
                    Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.LeftBottom
                        pointOfLeftBottom.X = _pin.X
                    Case SdoShapePinTypes.CenterTop, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.CenterBottom
                        pointOfLeftBottom.X = _pin.X - Width / 2.0
                    Case SdoShapePinTypes.RightTop, SdoShapePinTypes.RightMiddle, SdoShapePinTypes.RightBottom
                        pointOfLeftBottom.X = _pin.X - Width
                End Select
                Select Case _pinType
                    Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.CenterTop, SdoShapePinTypes.RightTop
                        pointOfLeftBottom.Y = _pin.Y - Height
                    Case SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.RightMiddle
                        pointOfLeftBottom.Y = _pin.Y - Height / 2.0
                    Case SdoShapePinTypes.LeftBottom, SdoShapePinTypes.CenterBottom, SdoShapePinTypes.RightBottom
                        pointOfLeftBottom.Y = _pin.Y
                End Select

            Case SdoShapeDimensions.次元1
                ' 次元1 takes the lower-left corner of the vertexes' bounding box.
                pointOfLeftBottom = Vertexes.GetRectRegion.ToPoint1

            Case SdoShapeDimensions.次元0
                ' 次元0 uses the center point itself.
                pointOfLeftBottom = Center
        End Select

        Return pointOfLeftBottom
    End Function


    ''' <summary>選択</summary>
    Public Overridable Sub [Select]()
        ' A child shape selects the top of its chain instead, so any member selects the whole
        ' hierarchy.
        If _parentShapeKey = -1 Then
            SelectSub(Me)
        Else
            SelectSub(TopMost())
        End If
    End Sub

    ''' <summary>選択処理本体</summary>
    ''' <param name="shape">選択される図形</param>
    Protected Overridable Sub SelectSub(ByVal shape As SdoShape)
        ' A shape is added only when it is not in the selection already and has no parent or is
        ' ParentAsync; synchronised children are not added themselves but are still walked, so
        ' their ParentAsync descendants can be.
        If shape.Selection.Contains(shape.Key) = False Then
            '既に含まれている場合は、入り直しは行わない
            If shape._parentShapeKey = -1 OrElse shape.ParentAsync Then
                ' 親が無いか親と非同期ならば選択
                shape.Selection.Add(shape)
            End If
        End If

        '子図形も選択処理を行う
        For i = 0 To shape.ChildShapeKeys.Count - 1
            ' Recurses into each child key, resolved through this shape's collection.
            shape.SelectSub(_ownerCollection.Item(shape.ChildShapeKeys.Item(i)))
        Next i
    End Sub

    ''' <summary>相対回転</summary>
    ''' <param name="center">回転中心</param>
    ''' <param name="relativeAngleRadians">角度変化分(ラジアン)</param>
    Friend Overridable Sub RotationRelative(ByVal center As SdoPoint, ByVal relativeAngleRadians As Double)

        '子図形に対して実施
        For Each childKey In ChildShapeKeys
            ' Children rotate first, about the same center and by the same amount, and are
            ' refreshed right away; ParentAsync children are left out entirely.
            Dim child = _ownerCollection(childKey)
            If child.ParentAsync = False Then    '親子同期なら
                child.RotationRelative(center, relativeAngleRadians)
                child.Refresh()
            End If
        Next

        '親の図形座標を処理
        Select Case ShapeDimension
            Case SdoShapeDimensions.次元2
                ' A 次元2 shape with zero Width and Height keeps both its pin and its angle.
                If Width <> 0 OrElse Height <> 0 Then
                    '幅か高さが0でない時、ピンの回転処理を行い、角度を更新する
                    _pin = SdoTools.GetRotationPoint(_pin, center, relativeAngleRadians)
                    ' A ParentAsync shape moves its pin with the rotation but keeps its own angle.
                    If ParentAsync = False Then
                        ' The new angle is normalised in radians and the degrees derived from it,
                        ' so both fields agree. Example: 350° plus a 20° turn sums to 370° before
                        ' RepairRadians wraps it.
                        _angleRadians = SdoMath.RepairRadians(_angleRadians + relativeAngleRadians)
                        _angle = SdoMath.Degrees(_angleRadians)
                    End If
                End If

            Case SdoShapeDimensions.次元0
                ' 次元0 rotates both the pin and Center.
                _pin = SdoTools.GetRotationPoint(_pin, center, relativeAngleRadians)
                Me.Center = SdoTools.GetRotationPoint(Me.Center, center, relativeAngleRadians)

            Case Else
                ' Other dimensions rotate the pin, every vertex and every child-ring point; the
                ' stored angle is not changed for them.
                _pin = SdoTools.GetRotationPoint(_pin, center, relativeAngleRadians)
                '頂点
                For i = 0 To Vertexes.Count - 1
                    Vertexes.Item(i) = SdoTools.GetRotationPoint(Vertexes.Item(i), center, relativeAngleRadians)
                Next

                '頂点子配列
                For i = 0 To VertexesChildCount - 1
                    For j = 0 To VertexesChilds(i).Count - 1
                        VertexesChilds(i).Item(j) = SdoTools.GetRotationPoint(VertexesChilds(i).Item(j), center, relativeAngleRadians)
                    Next
                Next

                ' 円弧 and 円 also rotate Center, since they use it alongside their vertexes.
                If ShapeType = SdoShapeTypes.円弧 OrElse ShapeType = SdoShapeTypes.円 Then
                    Me.Center = SdoTools.GetRotationPoint(Me.Center, center, relativeAngleRadians)
                End If
        End Select

        '機能点
        For i = 0 To FunctionPoints.Count - 1
            ' Function points rotate with the shape in every dimension.
            FunctionPoints.Item(i).Location = SdoTools.GetRotationPoint(FunctionPoints.Item(i).Location, center, relativeAngleRadians)
        Next

    End Sub

    ''' <summary>反転</summary>
    ''' <param name="pinX">軸になるピンのX座標</param>
    ''' <param name="ignoreSync">親と同期している時、反転しない場合 TRUE ピンタイプ、キー線タイプ 等が対象</param>
    ''' <remarks>EDIT関連処理</remarks>
    Public Overridable Sub ReverseHorizon(ByVal pinX As Double, Optional ByVal ignoreSync As Boolean = False)

        '子図形に対して実施
        For Each childKey In ChildShapeKeys
            ' Children are mirrored and refreshed first; ParentAsync children are skipped, and
            ' ignoreSync is not passed on, so children use its default False.
            Dim child = _ownerCollection(childKey)
            If child.ParentAsync = False Then    '親子同期なら
                child.ReverseHorizon(pinX)
                child.Refresh()
            End If
        Next

        Select Case ShapeDimension
            Case SdoShapeDimensions.次元0
                ' Mirroring about x = pinX maps x to 2·pinX − x, then GetRoundPointValue rounds
                ' the result. Example: pinX 10 and x 3 give 17.
                Center.X = SdoPoint.GetRoundPointValue(pinX * 2 - Center.X)
            Case SdoShapeDimensions.次元1
                For i = 0 To Vertexes.Count - 1
                    Vertexes.Item(i).X = SdoPoint.GetRoundPointValue(pinX * 2 - Vertexes.Item(i).X)
                Next

                '頂点子配列
                For i = 0 To VertexesChildCount - 1
                    For j = 0 To VertexesChilds(i).Count - 1
                        VertexesChilds(i).Item(j).X = SdoPoint.GetRoundPointValue(pinX * 2 - VertexesChilds(i).Item(j).X)
                    Next
                Next

                Select Case ShapeType
                    ' An arc also swaps its two endpoints after mirroring them, since a mirror
                    ' image runs in the opposite turning direction.
                    Case SdoShapeTypes.円弧
                        Center.X = SdoPoint.GetRoundPointValue(pinX * 2 - Center.X)
                        Dim p = Vertexes.Item(0)
                        Vertexes.Item(0) = Vertexes.Item(1)
                        Vertexes.Item(1) = p
                    Case SdoShapeTypes.円
                        Center.X = SdoPoint.GetRoundPointValue(pinX * 2 - Center.X)
                End Select
            Case SdoShapeDimensions.次元2
                ' 次元2 mirrors only the pin; the angle and pin type below describe the rest.
                _pin.X = SdoPoint.GetRoundPointValue(pinX * 2 - _pin.X)
                ' Angle and pin type flip unless this is a child synchronised with its parent;
                ' ignoreSync True forces the flip. Negating the angle mirrors the rotation, for
                ' example 30° becomes -30°.
                If _parentShapeKey = -1 OrElse ParentAsync = False OrElse ignoreSync = True Then
                    _angle = SdoTools.RoundAngleDegrees(SdoMath.RepairDegrees(-_angle))
                    _angleRadians = SdoMath.Radians(_angle)

                    '角度変化後のピンタイプ
                    Select Case _pinType
                        Case SdoShapePinTypes.LeftTop
                            _pinType = SdoShapePinTypes.RightTop
                        Case SdoShapePinTypes.LeftMiddle
                            _pinType = SdoShapePinTypes.RightMiddle
                        Case SdoShapePinTypes.LeftBottom
                            _pinType = SdoShapePinTypes.RightBottom
                        Case SdoShapePinTypes.RightTop
                            _pinType = SdoShapePinTypes.LeftTop
                        Case SdoShapePinTypes.RightMiddle
                            _pinType = SdoShapePinTypes.LeftMiddle
                        Case SdoShapePinTypes.RightBottom
                            _pinType = SdoShapePinTypes.LeftBottom
                    End Select
                End If
        End Select

        '機能点
        For i = 0 To FunctionPoints.Count - 1
            ' Function points are mirrored with the same formula in every dimension.
            FunctionPoints.Item(i).Location.X = SdoPoint.GetRoundPointValue(pinX * 2 - FunctionPoints.Item(i).Location.X)
        Next

    End Sub

    ''' <summary>反転</summary>
    ''' <param name="pinY">軸になるPINのY座標</param>
    ''' <param name="ignoreSync">親と同期している時、反転しない場合 TRUE ピンタイプ 等が対象</param>
    ''' <remarks>EDIT関連処理</remarks>
    Public Overridable Sub ReverseVertical(ByVal pinY As Double, Optional ByVal ignoreSync As Boolean = False)

        '子図形に対して実施
        For Each childKey In ChildShapeKeys
            ' Same child handling as the horizontal case: synchronised children are mirrored and
            ' refreshed first, ParentAsync ones skipped.
            Dim child = _ownerCollection(childKey)
            If child.ParentAsync = False Then    '親子同期なら
                child.ReverseVertical(pinY)
                child.Refresh()
            End If
        Next

        Select Case ShapeDimension
            Case SdoShapeDimensions.次元0
                ' Mirroring about y = pinY maps y to 2·pinY − y. Example: pinY 5 and y 8 give 2.
                Center.Y = SdoPoint.GetRoundPointValue(pinY * 2 - Center.Y)
            Case SdoShapeDimensions.次元1
                For i = 0 To Vertexes.Count - 1
                    Vertexes.Item(i).Y = SdoPoint.GetRoundPointValue(pinY * 2 - Vertexes.Item(i).Y)
                Next

                '頂点子配列
                For i = 0 To VertexesChildCount - 1
                    For j = 0 To VertexesChilds(i).Count - 1
                        VertexesChilds(i).Item(j).Y = SdoPoint.GetRoundPointValue(pinY * 2 - VertexesChilds(i).Item(j).Y)
                    Next
                Next

                Select Case ShapeType
                    Case SdoShapeTypes.円弧
                        Center.Y = SdoPoint.GetRoundPointValue(pinY * 2 - Center.Y)
                        Dim p = Vertexes.Item(0)
                        Vertexes.Item(0) = Vertexes.Item(1)
                        Vertexes.Item(1) = p
                    Case SdoShapeTypes.円
                        Center.Y = SdoPoint.GetRoundPointValue(pinY * 2 - Center.Y)
                End Select
            Case SdoShapeDimensions.次元2
                _pin.Y = SdoPoint.GetRoundPointValue(pinY * 2 - _pin.Y)
                ' The angle is negated just as in the horizontal case, since either mirror
                ' reverses the rotation's sense.
                If _parentShapeKey = -1 OrElse ParentAsync = False OrElse ignoreSync = True Then
                    _angle = SdoTools.RoundAngleDegrees(SdoMath.RepairDegrees(-_angle))
                    _angleRadians = SdoMath.Radians(_angle)

                    '角度変化後のピンタイプ
                    Select Case _pinType
                        Case SdoShapePinTypes.LeftTop
                            _pinType = SdoShapePinTypes.LeftBottom
                        Case SdoShapePinTypes.LeftBottom
                            _pinType = SdoShapePinTypes.LeftTop
                        Case SdoShapePinTypes.CenterTop
                            _pinType = SdoShapePinTypes.CenterBottom
                        Case SdoShapePinTypes.CenterBottom
                            _pinType = SdoShapePinTypes.CenterTop
                        Case SdoShapePinTypes.RightTop
                            _pinType = SdoShapePinTypes.RightBottom
                        Case SdoShapePinTypes.RightBottom
                            _pinType = SdoShapePinTypes.RightTop
                    End Select
                End If
        End Select

        '機能点
        For i = 0 To FunctionPoints.Count - 1
            ' Function points are mirrored about the same horizontal axis.
            FunctionPoints.Item(i).Location.Y = SdoPoint.GetRoundPointValue(pinY * 2.0 - FunctionPoints.Item(i).Location.Y)
        Next

    End Sub

    ''' <summary>移動</summary>
    ''' <param name="offset">移動量</param>
    ''' <remarks>EDIT関連処理</remarks>
    Public Overloads Sub MoveOffset(ByVal offset As SdoPoint)
        ' The short overloads always move children too.
        MoveOffset(offset.X, offset.Y, True)
    End Sub

    ''' <summary>移動</summary>
    ''' <param name="offsetX">X方向への移動距離</param>
    ''' <param name="offsetY">Y方向への移動距離</param>
    ''' <remarks>EDIT関連処理</remarks>
    Public Overloads Sub MoveOffset(ByVal offsetX As Double, ByVal offsetY As Double)
        MoveOffset(offsetX, offsetY, True)
    End Sub

    ''' <summary>移動</summary>
    ''' <param name="offset">移動量</param>
    ''' <param name="isChildMove">子も移動する時:True</param>
    ''' <remarks>EDIT関連処理</remarks>
    Public Overloads Sub MoveOffset(ByVal offset As SdoPoint, ByVal isChildMove As Boolean)
        MoveOffset(offset.X, offset.Y, isChildMove)
    End Sub

    ''' <summary>移動</summary>
    ''' <param name="offsetX">X方向への移動距離</param>
    ''' <param name="offsetY">Y方向への移動距離</param>
    ''' <param name="isChildMove">子も移動する時:True</param>
    ''' <remarks>EDIT関連処理</remarks>
    Public Overridable Overloads Sub MoveOffset(ByVal offsetX As Double, ByVal offsetY As Double, ByVal isChildMove As Boolean)
        '処理前に子図形を処理する(RectRegion使用を考慮し、処理後に親図形を処理する)

        '子図形に対して実施
        If isChildMove = True Then
            ' Children are moved and refreshed before this shape's own coordinates change.
            For Each childKey In ChildShapeKeys
                Dim child = _ownerCollection.Item(childKey)
                child.MoveOffset(offsetX, offsetY)
                child.Refresh()
            Next
        End If

        '親の図形座標を処理
        Select Case ShapeDimension
            Case SdoShapeDimensions.次元2
                ' 次元2 moves only the pin; WorkDatas follow on the next Refresh.
                _pin.X += offsetX
                _pin.Y += offsetY

            Case SdoShapeDimensions.次元0
                ' 次元0 moves Center.
                Center.X += offsetX
                Center.Y += offsetY

            Case Else
                ' Among other dimensions only 領域 moves its pin; all of them move vertexes and
                ' child rings.
                If ShapeType = SdoShapeTypes.領域 Then
                    _pin.X = _pin.X + offsetX
                    _pin.Y = _pin.Y + offsetY
                End If

                For i = 0 To Vertexes.Count - 1
                    Vertexes.Item(i).X += offsetX
                    Vertexes.Item(i).Y += offsetY
                Next

                '頂点子配列
                For i = 0 To VertexesChildCount - 1
                    For j = 0 To VertexesChilds(i).Count - 1
                        VertexesChilds(i).Item(j).X += offsetX
                        VertexesChilds(i).Item(j).Y += offsetY
                    Next
                Next

                ' 円弧 and 円 also move Center.
                If ShapeType = SdoShapeTypes.円弧 OrElse ShapeType = SdoShapeTypes.円 Then
                    Center.X += offsetX
                    Center.Y += offsetY
                End If
        End Select

        '機能点
        For i = 0 To FunctionPoints.Count - 1
            ' Function points move in every dimension.
            FunctionPoints.Item(i).Location.X += offsetX
            FunctionPoints.Item(i).Location.Y += offsetY
        Next
    End Sub

    ''' <summary>EDIT用ハンドルの移動</summary>
    ''' <param name="editHandle">EDIT用ハンドル</param>
    ''' <param name="offsetX">オフセットW</param>
    ''' <param name="offsetY">オフセットH</param>
    Public Overridable Sub MoveHandleOffset(ByRef editHandle As SdoShapeEditHandle, ByVal offsetX As Double, ByVal offsetY As Double)
        ' The move handle translates the whole shape; other handles reshape it by ShapeType, and
        ' types not listed ignore non-move handles.
        If editHandle.HandleType = SdoShapeEditHandleTypes.移動 Then
            MoveOffset(offsetX, offsetY)
        Else
            Select Case ShapeType
                ' 線分: the 始点 handle moves the first vertex and any other handle moves the second.
                Case SdoShapeTypes.線分
                    Select Case editHandle.HandleType
                        Case SdoShapeEditHandleTypes.始点
                            With Vertexes.Item(0)
                                .X += offsetX
                                .Y += offsetY
                            End With
                        Case Else
                            With Vertexes.Item(1)
                                .X += offsetX
                                .Y += offsetY
                            End With
                    End Select

                Case SdoShapeTypes.円弧
                    ' Works on the points of the first three edit handles, moving the dragged one
                    ' by the offset; _editHandles must hold at least three entries.
                    Dim p0 = _editHandles(0).Point
                    Dim p1 = _editHandles(1).Point
                    Dim p2 = _editHandles(2).Point

                    Select Case editHandle.HandleType
                        Case SdoShapeEditHandleTypes.始点
                            p0.X += offsetX
                            p0.Y += offsetY
                        Case SdoShapeEditHandleTypes.終点
                            p1.X += offsetX
                            p1.Y += offsetY
                        Case SdoShapeEditHandleTypes.中心点
                            p2.X += offsetX
                            p2.Y += offsetY
                    End Select

                    ' When CCW reports 1 the start and end are swapped, so the three points always
                    ' turn the same way from p0 to p1.
                    If SdoTools.CCW(p0, p1, p2) = 1 Then
                        Dim tmp = p0
                        p0 = p1
                        p1 = tmp
                    End If

                    ' GetCircleData writes Center and Radius for the circle through start, middle
                    ' and end; when it fails the arc becomes the straight segment p0–p1 with
                    ' radius 0 and its center at the midpoint.
                    If SdoTools.GetCircleData(p0, p2, p1, Me.Center, Me.Radius) = True Then
                        ' A rotated arc's endpoints are rotated back by the negative angle about
                        ' the new center before being stored.
                        If _angleRadians <> 0 Then
                            '回転している場合
                            Dim angleRad As Double = 0.0
                            If _angleRadians <> 0 Then
                                angleRad = -_angleRadians
                            End If
                            p0 = SdoTools.GetRotationPoint(p0, Me.Center, angleRad)
                            p1 = SdoTools.GetRotationPoint(p1, Me.Center, angleRad)
                        End If
                        Vertexes.Item(0) = p0
                        Vertexes.Item(1) = p1
                    Else
                        '三点が一直線の時
                        If p0.Identical(p1) = True Then
                            '同じ点だった時、同一点を避ける(同じままだとCENTERが2重に扱われてしまい不具合となるため)
                            p1 = p2
                        End If

                        ' Radius 0 and a midpoint center describe the straight-segment case.
                        Vertexes.Item(0) = p0
                        Vertexes.Item(1) = p1
                        Me.Radius = 0
                        Me.Center = SdoTools.GetMiddlePoint(p0, p1)
                    End If

                Case SdoShapeTypes.円
                    ' 円: the dragged handle sets the radius to the distance from Center to its new
                    ' position. Example: center (0,0) and handle (5,0) dragged by (-2,4) reach
                    ' (3,4), giving radius 5.
                    For Each handle In _editHandles
                        If handle.HandleType = editHandle.HandleType Then
                            Me.Radius = Math.Sqrt((editHandle.Point.X + offsetX - Me.Center.X) ^ 2 + (editHandle.Point.Y + offsetY - Me.Center.Y) ^ 2)
                            Exit For
                        End If
                    Next

                Case SdoShapeTypes.長方形, SdoShapeTypes.楕円, SdoShapeTypes.イメージ
                    ' Rectangle-like shapes reuse the unrotated calculation; Pin is set last
                    ' through the property, so the shape moves by the pin change after the new
                    ' size is stored.
                    Dim values = GetEditHandleMovedValuesOfRectType(editHandle, offsetX, offsetY)
                    Me.Width = values.Width
                    Me.Height = values.Height
                    Me.Pin = New SdoPoint(values.Pin)

                '<移動>ハンドル以外はVertexes.Item()を変えて[回転自動処理]関数を実行し、なりゆきで取得
                Case SdoShapeTypes.スプライン
                    ' スプライン: 始点 and 終点 pick the first and last vertex, other handles use their
                    ' VertexesPointIndex.
                    Dim i As Integer = 0
                    Select Case editHandle.HandleType
                        Case SdoShapeEditHandleTypes.始点
                            i = 0
                        Case SdoShapeEditHandleTypes.終点
                            i = Vertexes.Count - 1
                        Case Else
                            i = editHandle.VertexesPointIndex
                    End Select
                    With Vertexes.Item(i)
                        '回転していないことが前提の処理になっているがスプラインは回転してしまっているかも[回転自動処理]で適切に変更されていることを期待している
                        '厳密にはEDIT用ハンドルの点を戻すために逆回転しないといけないかも
                        '回転して移動しているの場合、逆回転しないと移動量が狂う
                        .X += offsetX
                        .Y += offsetY
                    End With
                    ' Function points are cleared after the vertex is moved.
                    FunctionPoints.Clear()

            End Select

        End If

    End Sub

    ''' <summary>頂点POINT移動</summary>
    ''' <param name="vertexeIndex">頂点インデックス</param>
    ''' <param name="newPoint">新しいPOINT</param>
    Public Overridable Sub MoveVertexePoint(ByVal vertexeIndex As Integer, ByVal newPoint As SdoPoint)

    End Sub

    ''' <summary>検索</summary>
    ''' <param name="searchRectOptimize">検索範囲</param>
    ''' <returns>見つかった時 TRUE</returns>
    Public Overridable Function [Search](ByRef searchRectOptimize As SdoRectRegion) As Boolean
        ' The one-argument form searches only this shape, never its children.
        Return SearchOfVisible(searchRectOptimize)
    End Function

    ''' <summary>検索</summary>
    ''' <param name="searchRectOptimize">検索範囲</param>
    ''' <param name="isChildSearch">子も検索対象にする場合 TRUE</param>
    ''' <returns>見つかった時 TRUE</returns>
    Public Overridable Function [Search](ByRef searchRectOptimize As SdoRectRegion, ByVal isChildSearch As Boolean) As Boolean
        ' Children are searched only when this shape misses.
        Dim bRtn As Boolean = False

        '親の検索
        If SearchOfVisible(searchRectOptimize) = True Then
            bRtn = True
        Else

            '子図形に対して実施
            If isChildSearch = True Then
                For Each childKey In ChildShapeKeys
                    ' Each child searches its own subtree, and the first hit ends the loop.
                    If _ownerCollection.Item(childKey).Search(searchRectOptimize, True) = True Then
                        bRtn = True
                        Exit For
                    End If
                Next
            End If
        End If

        Return bRtn
    End Function

    ''' <summary>検索 (検索対象の図形がレイヤによって非表示になっていない時)</summary>
    ''' <param name="searchRectOptimize">検索範囲</param>
    ''' <returns>見つかった時 TRUE</returns>
    Public Overridable Function [SearchOfVisible](ByRef searchRectOptimize As SdoRectRegion) As Boolean
        Dim bRtn As Boolean = False

        Dim offsetW As Double = 0.0
        ' The pad is the full line width, but only when the page shows line widths;
        ' ContainsRectRegion then halves it for the box test.
        If LineWidth <> 0 Then
            If Page IsNot Nothing AndAlso Page.LineWidthDraw = True Then    '線幅を表示する
                offsetW = LineWidth
            End If
        End If

        '図形がレイヤによって非表示ではない時
        If Layer.Visible = True Then
            ' A cheap bounding-box rejection comes first, then a type-specific exact test. Layer
            ' must be set, since its visibility is read just above.
            If ContainsRectRegion(searchRectOptimize, offsetW) = True Then
                Select Case ShapeType
                    Case SdoShapeTypes.線分
                        ' 線分 tests only the first two work points.
                        If SdoTools.LineInRect(searchRectOptimize, WorkDatas.Item(0), WorkDatas.Item(1), offsetW) = True Then
                            bRtn = True
                        End If

                    Case SdoShapeTypes.領域
                        ' 領域 uses RectInRegion, which takes its holes into account.
                        If RectInRegion(searchRectOptimize) = True Then
                            bRtn = True
                        End If

                    Case SdoShapeTypes.図面間表示位置同期点
                        ' 図面間表示位置同期点 and イメージ below test the rect against their work polygon.
                        If SdoTools.RectInPolygon(WorkDatas, searchRectOptimize, 0) = True Then
                            bRtn = True
                        End If

                    Case SdoShapeTypes.点
                        ' 点 matches when its Center lies inside the rect.
                        If SdoTools.PointInRect(searchRectOptimize, Center) = True Then
                            bRtn = True
                        End If

                    ' グループ never matches by itself; its members are found through the child
                    ' search.
                    Case SdoShapeTypes.グループ

                    Case SdoShapeTypes.イメージ
                        If SdoTools.RectInPolygon(WorkDatas, searchRectOptimize, 0) = True Then
                            bRtn = True
                        End If

                    Case Else
                        ' Filled or hatched closed shapes match when the rect touches their area;
                        ' otherwise only their outline segments count.
                        If Closed = True AndAlso (FillDraw = True OrElse Hatching.CanHatching = True) Then
                            If RectInRegion(searchRectOptimize) = True Then
                                bRtn = True
                            End If
                        Else
                            ' The upper bound is Count − 1 for closed shapes, adding the
                            ' wrap-around segment, and Count − 2 for open ones. Example: 4 closed
                            ' points test segments 0–1, 1–2, 2–3 and 3–0.
                            For i = 0 To WorkDatas.Count - 1 - If(Closed, 0, 1)
                                Dim linePoint1 = WorkDatas.Item(i)
                                Dim linePoint2 = New SdoPoint(0.0, 0.0)
                                If i = WorkDatas.Count - 1 Then
                                    linePoint2 = WorkDatas.Item(0)
                                Else
                                    linePoint2 = WorkDatas.Item(i + 1)
                                End If
                                If SdoTools.LineInRect(searchRectOptimize, linePoint1, linePoint2, offsetW) = True Then
                                    bRtn = True
                                    Exit For
                                End If
                            Next
                        End If
                End Select
            End If
        End If

        Return bRtn
    End Function

    ''' <summary>検出(機能点)</summary>
    ''' <param name="searchPoint">検出基準点</param>
    ''' <param name="searchPointType">検出したい機能点タイプ</param>
    ''' <param name="searchPageLink">開いている図面と閉じている図面をつなぐ情報有りを検出する TRUE</param>
    ''' <param name="searchPageLinkLocationFixed">開いている図面と閉じている図面をつなぐ情報(検出する場合)の固定位置か TRUE</param>
    ''' <param name="foundPointIndex">見つかった点のインデックス</param>
    ''' <param name="foundPoint">POINT位置</param>
    ''' <returns>見つかった時 TRUE</returns>
    Public Overridable Function SearchFunctionPoint(ByRef searchPoint As SdoPoint, ByVal searchPointType As SdoFunctionPointTypes,
                                                    ByVal searchPageLink As Boolean, ByVal searchPageLinkLocationFixed As Boolean,
                                                    ByRef foundPointIndex As Integer, ByRef foundPoint As SdoPoint) As Boolean
        '判定範囲用のRECTREGION生成
        Dim offsetW = _ownerCollection.Page.ScreenDevice.GetWorldWidth(SdoConstants.HitTestFunctionPointMarginPixel)
        ' The pixel margin is converted to world units by the screen device, so the hit box has
        ' the same on-screen size at any zoom.
        Dim offsetH = _ownerCollection.Page.ScreenDevice.GetWorldHeight(SdoConstants.HitTestFunctionPointMarginPixel)
        ' The box spans the margin on both sides of the search point.
        Dim searchRectOptimize = New SdoRectRegion(searchPoint.X - offsetW, searchPoint.Y - offsetH, searchPoint.X + offsetW, searchPoint.Y + offsetH)
        Return SearchFunctionPoint(searchPoint, searchRectOptimize, searchPointType, searchPageLink, searchPageLinkLocationFixed, foundPointIndex, foundPoint)
    End Function

    ''' <summary>検出(機能点)</summary>
    ''' <param name="searchPoint">検出基準点</param>
    ''' <param name="searchRect">検索範囲</param>
    ''' <param name="searchPointType">検出したい機能点タイプ</param>
    ''' <param name="searchPageLink">開いている図面と閉じている図面をつなぐ情報有りを検出する TRUE</param>
    ''' <param name="searchPageLinkLocationFixed">開いている図面と閉じている図面をつなぐ情報(検出する場合)の固定位置か TRUE</param>
    ''' <param name="foundPointIndex">見つかった点のインデックス</param>
    ''' <param name="foundPoint">POINT位置</param>
    ''' <param name="distance">検索POINTとPOINT間の距離</param>
    ''' <returns>見つかった時 TRUE</returns>
    Public Overridable Function SearchFunctionPoint(ByRef searchPoint As SdoPoint, ByRef searchRect As SdoRectRegion, ByVal searchPointType As SdoFunctionPointTypes,
                                                    ByVal searchPageLink As Boolean, ByVal searchPageLinkLocationFixed As Boolean,
                                                    ByRef foundPointIndex As Integer, ByRef foundPoint As SdoPoint, Optional ByRef distance As Double = 0.0) As Boolean
        ' Outputs start as not found, and distance starts at Double.MaxValue so the first
        ' candidate always wins.
        foundPoint = Nothing
        foundPointIndex = -1
        distance = Double.MaxValue

        ' Layers that do not allow point search report nothing.
        If Layer.CanPointSearch = True Then
            For i = 0 To FunctionPoints.Count - 1
                Dim fp = FunctionPoints(i)
                If fp.Type = searchPointType AndAlso fp.IsVisible = True Then
                    ' With searchPageLink, only page-link points whose fixed flag equals
                    ' searchPageLinkLocationFixed qualify.
                    If searchPageLink = False OrElse (searchPageLink = True AndAlso fp.PageLink = True AndAlso searchPageLinkLocationFixed = fp.PageLinkLocationFixed) Then
                        If SdoTools.PointInRect(searchRect, fp.Location) Then
                            Dim myDistance = SdoTools.GetPointDistance(fp.Location, searchPoint)
                            ' Keeps the nearest point inside the box; because the test is strict,
                            ' a tie keeps the earlier index.
                            If myDistance < distance Then
                                foundPoint = fp.Location
                                foundPointIndex = i
                                distance = myDistance
                            End If
                        End If
                    End If
                End If
            Next
        End If

        Return If(foundPointIndex >= 0, True, False)
    End Function

    ''' <summary>基となる対象点から一番近い種別機能POINT検索</summary>
    ''' <param name="searchPoint">検出基準点</param>
    ''' <param name="searchRect">検索範囲</param>
    ''' <param name="searchPageLink">開いている図面と閉じている図面をつなぐ情報有りを検出する TRUE</param>
    ''' <param name="searchPageLinkLocationFixed">開いている図面と閉じている図面をつなぐ情報(検出する場合)の固定位置か TRUE</param>
    ''' <param name="foundXPoints">見つかった一番近いPOINT(X検索結果)</param>
    ''' <param name="foundYPoints">見つかった一番近いPOINT(Y検索結果)</param>
    ''' <returns>見つかった時 TRUE</returns>
    Public Overridable Function SearchRightAngleNearConnectPoint(ByRef searchPoint As SdoPoint, ByRef searchRect As SdoRectRegion,
                                                                 ByVal searchPageLink As Boolean, ByVal searchPageLinkLocationFixed As Boolean,
                                                                 ByRef foundXPoints As List(Of SdoPoint), ByRef foundXDistance As Double,
                                                                 ByRef foundYPoints As List(Of SdoPoint), ByRef foundYDistance As Double) As Boolean

        ' The output lists are created when Nothing and cleared otherwise, so callers may pass
        ' lists to reuse.
        If foundXPoints Is Nothing Then
            foundXPoints = New List(Of SdoPoint)
        Else
            foundXPoints.Clear()
        End If
        foundXDistance = Double.MaxValue

        If foundYPoints Is Nothing Then
            foundYPoints = New List(Of SdoPoint)
        Else
            foundYPoints.Clear()
        End If
        foundYDistance = Double.MaxValue

        If Layer.CanPointSearch = True Then
            For i = 0 To FunctionPoints.Count - 1
                Dim fp = FunctionPoints(i)
                If fp.Type = SdoFunctionPointTypes.ConnectPoint AndAlso fp.IsVisible = True Then
                    If searchPageLink = False OrElse (searchPageLink = True AndAlso fp.PageLink = True AndAlso fp.PageLinkLocationFixed = searchPageLinkLocationFixed) Then
                        ' X and Y are judged separately: a point counts for X when its X lies
                        ' within the box's X range whatever its Y, and likewise for Y.
                        If searchRect.InPointX(fp.Location.X) Then
                            ' Distances are rounded before comparing, so near-equal points tie and
                            ' all tied points are collected together.
                            Dim distanceX = SdoPoint.GetRoundPointValue(Math.Abs(searchPoint.X - fp.Location.X))
                            If distanceX < foundXDistance Then
                                foundXPoints.Clear()
                                foundXPoints.Add(fp.Location)
                                foundXDistance = distanceX
                            ElseIf distanceX = foundXDistance Then
                                foundXPoints.Add(fp.Location)
                            End If
                        End If
                        If searchRect.InPointY(fp.Location.Y) Then
                            Dim distanceY = SdoPoint.GetRoundPointValue(Math.Abs(searchPoint.Y - fp.Location.Y))
                            If distanceY < foundYDistance Then
                                foundYPoints.Clear()
                                foundYPoints.Add(fp.Location)
                                foundYDistance = distanceY
                            ElseIf distanceY = foundYDistance Then
                                foundYPoints.Add(fp.Location)
                            End If
                        End If
                    End If
                End If
            Next
        End If

        Dim bFound As Boolean = False
        ' Found when either axis produced at least one point.
        If foundXPoints.Count <> 0 Then bFound = True
        If foundYPoints.Count <> 0 Then bFound = True
        Return bFound
    End Function

    ''' <summary>検出(TIP)</summary>
    ''' <param name="searchPoint">検出基準点</param>
    ''' <param name="foundPoint">検出したPOINT/検出しなかった時 検出基準点</param>
    ''' <returns>見つかった時 TRUE</returns>
    Public Overridable Function SearchPointTip(ByRef searchPoint As SdoPoint, ByRef foundPoint As SdoPoint) As Boolean
        Dim bFound As Boolean = False

        ' foundPoint defaults to searchPoint, so callers get a usable value even on a miss.
        foundPoint = searchPoint
        If Layer.CanPointSearch = False Then
            Return bFound    'クリエイト設定または認証で禁止されているレイヤに対しては見つからず
        End If

        ' The hit box is plus or minus the tip-point pixel margin, converted to world units.
        Dim offsetW = _ownerCollection.Page.ScreenDevice.GetWorldWidth(SdoConstants.HitTestTipPointMarginPixel)
        Dim offsetH = _ownerCollection.Page.ScreenDevice.GetWorldHeight(SdoConstants.HitTestTipPointMarginPixel)
        Dim searchRectOptimize = New SdoRectRegion(searchPoint.X - offsetW, searchPoint.Y - offsetH, searchPoint.X + offsetW, searchPoint.Y + offsetH)

        Select Case ShapeType
            ' These types test every work point, then the child rings; the first point inside the
            ' box wins, not the nearest.
            Case SdoShapeTypes.線分, SdoShapeTypes.ポリライン, SdoShapeTypes.直角ポリライン, SdoShapeTypes.長方形, SdoShapeTypes.領域, SdoShapeTypes.イメージ, SdoShapeTypes.グループ
                With WorkDatas
                    For i = 0 To .Count - 1
                        If SdoTools.PointInRect(searchRectOptimize, .Item(i).X, .Item(i).Y) = True Then
                            foundPoint = .Item(i)
                            bFound = True
                            Exit For
                        End If
                    Next
                End With
                If bFound = False Then
                    '子図形に対して実施
                    For i = 0 To WorkDataChildCount - 1
                        With WorkDataChilds(i)
                            For j = 0 To .Count - 1
                                If SdoTools.PointInRect(searchRectOptimize, .Item(j).X, .Item(j).Y) = True Then
                                    foundPoint = .Item(j)
                                    bFound = True
                                    ' Setting i past the end, together with Exit For, ends both
                                    ' loops at once.
                                    i = WorkDataChildCount  '一気に終わる
                                    Exit For
                                End If
                            Next
                        End With
                    Next
                End If

            Case SdoShapeTypes.円, SdoShapeTypes.楕円
                With WorkDatas
                    Dim lastIndex As Integer = .Count - 1
                    ' Circles and ellipses test only every Count \ 4-th point. Example: 64 points
                    ' test indexes 0, 16, 32 and 48.
                    For i = 0 To lastIndex Step .Count \ 4
                        If SdoTools.PointInRect(searchRectOptimize, .Item(i).X, .Item(i).Y) = True Then
                            foundPoint = .Item(i)
                            bFound = True
                            Exit For
                        End If
                    Next
                End With

            Case SdoShapeTypes.円弧, SdoShapeTypes.スプライン
                With WorkDatas
                    Dim lastIndex As Integer = .Count - 1
                    ' Arcs and splines test only the first and last point by stepping Count − 1.
                    ' Example: 20 points test 0 and 19.
                    For i = 0 To lastIndex Step .Count - 1
                        If SdoTools.PointInRect(searchRectOptimize, .Item(i).X, .Item(i).Y) = True Then
                            foundPoint = .Item(i)
                            bFound = True
                            Exit For
                        End If
                    Next
                End With
        End Select

        Return bFound
    End Function


    ''' <summary>検出(図形が平面の時 交点)</summary>
    ''' <param name="searchPoint">検出基準点</param>
    ''' <param name="foundPoint">検出したPOINT/検出しなかった時 0,0</param>
    ''' <returns>見つかった時 TRUE</returns>
    Public Overridable Function SearchPointIntersect(ByRef searchPoint As SdoPoint, ByRef foundPoint As SdoPoint) As Boolean
        Dim bFound As Boolean = False

        ' This base version always reports not found, with foundPoint at (0,0).
        foundPoint = New SdoPoint(0.0, 0.0)

        Return bFound
    End Function


    ''' <summary>検出(図形が平面の時 中点)</summary>
    ''' <param name="searchPoint">検出基準点</param>
    ''' <param name="foundPoint">検出したPOINT/検出しなかった時 検出基準点</param>
    ''' <returns>見つかった時 TRUE</returns>
    Public Overridable Function SearchPointMiddle(ByRef searchPoint As SdoPoint, ByRef foundPoint As SdoPoint) As Boolean
        Dim bFound As Boolean = False

        ' On a miss foundPoint stays at searchPoint.
        foundPoint = searchPoint
        If Layer.CanPointSearch = False Then
            Return bFound    'クリエイト設定または認証で禁止されているレイヤに対しては見つからず
        End If

        Dim offsetW = _ownerCollection.Page.ScreenDevice.GetWorldWidth(SdoConstants.HitTestMiddlePointMarginPixel)
        Dim offsetH = _ownerCollection.Page.ScreenDevice.GetWorldHeight(SdoConstants.HitTestMiddlePointMarginPixel)
        Dim searchRectOptimize As New SdoRectRegion(searchPoint.X - offsetW, searchPoint.Y - offsetH, searchPoint.X + offsetW, searchPoint.Y + offsetH)

        Select Case ShapeType
            ' Tests midpoints of consecutive work points, then the closing segment when Closed,
            ' then child rings including each ring's closing segment.
            Case SdoShapeTypes.線分, SdoShapeTypes.長方形, SdoShapeTypes.領域, SdoShapeTypes.テキスト, SdoShapeTypes.イメージ, SdoShapeTypes.グループ
                With WorkDatas
                    For i = 0 To .Count - 2
                        Dim p = SdoTools.GetMiddlePoint(.Item(i), .Item(i + 1))
                        If SdoTools.PointInRect(searchRectOptimize, p.X, p.Y) = True Then
                            foundPoint = p
                            bFound = True
                            Exit For
                        End If
                    Next

                    If bFound = False Then
                        '自身の図形が両端を持たない場合処理を行わない
                        If Closed = True Then
                            Dim p = SdoTools.GetMiddlePoint(.Item(.Count - 1), .Item(0))
                            If SdoTools.PointInRect(searchRectOptimize, p.X, p.Y) = True Then
                                foundPoint = p
                                bFound = True
                            End If
                        End If
                    End If

                    If bFound = False Then
                        '子図形に対して実施
                        For i = 0 To WorkDataChildCount - 1
                            With WorkDataChilds(i)
                                For j = 0 To .Count - 2
                                    Dim p = SdoTools.GetMiddlePoint(.Item(j), .Item(j + 1))
                                    If SdoTools.PointInRect(searchRectOptimize, p.X, p.Y) = True Then
                                        foundPoint = p
                                        bFound = True
                                        i = WorkDataChildCount  '一気に終わる
                                        Exit For
                                    End If
                                Next
                                If bFound = False Then
                                    Dim p = SdoTools.GetMiddlePoint(.Item(.Count - 1), .Item(0))
                                    If SdoTools.PointInRect(searchRectOptimize, p.X, p.Y) = True Then
                                        foundPoint = p
                                        bFound = True
                                        i = WorkDataChildCount  '一気に終わる
                                    End If
                                End If
                            End With
                        Next
                    End If
                End With

            Case SdoShapeTypes.円弧
                ' 円弧 uses its third edit handle's point; with fewer than three handles there is
                ' nothing to test.
                If EditHandles.Count < 3 Then
                Else
                    Dim e = _editHandles(2)
                    If SdoTools.PointInRect(searchRectOptimize, e.Point.X, e.Point.Y) = True Then
                        foundPoint = e.Point
                        bFound = True
                    End If
                End If

            Case SdoShapeTypes.円, SdoShapeTypes.楕円
                With WorkDatas
                    Dim lastIndex As Integer = .Count - 1
                    ' Circles and ellipses start at Count \ 8 and step Count \ 4, testing the
                    ' points between the quarter points. Example: 64 points test 8, 24, 40 and 56.
                    For i = .Count \ 8 To lastIndex Step .Count \ 4
                        If SdoTools.PointInRect(searchRectOptimize, .Item(i).X, .Item(i).Y) = True Then
                            foundPoint = .Item(i)
                            bFound = True
                            Exit For
                        End If
                    Next
                End With

            Case SdoShapeTypes.ポリライン, SdoShapeTypes.直角ポリライン
                ' Polylines use Vertexes rather than WorkDatas, so midpoints are those of the
                ' edited segments.
                With Vertexes
                    For i = 0 To .Count - 2
                        Dim p = SdoTools.GetMiddlePoint(.Item(i), .Item(i + 1))
                        If SdoTools.PointInRect(searchRectOptimize, p.X, p.Y) = True Then
                            foundPoint = p
                            bFound = True
                            Exit For
                        End If
                    Next
                    If bFound = False Then
                        '自身の図形が両端を持たない場合処理を行わない
                        If Closed = True Then
                            Dim p = SdoTools.GetMiddlePoint(.Item(.Count - 1), .Item(0))
                            If SdoTools.PointInRect(searchRectOptimize, p.X, p.Y) = True Then
                                foundPoint = p
                                bFound = True
                            End If
                        End If

                    End If
                End With
        End Select

        Return bFound
    End Function

    ''' <summary>検出(図形が線分か円の時は中心点、四角形の時は角の中点)</summary>
    ''' <param name="searchPoint">検出基準点</param>
    ''' <param name="foundPoint">検出したPOINT/検出しなかった時 検出基準点</param>
    ''' <returns>見つかった時 TRUE</returns>
    Public Overridable Function SearchPointCenter(ByRef searchPoint As SdoPoint, ByRef foundPoint As SdoPoint) As Boolean
        Dim bFound As Boolean = False

        foundPoint = searchPoint

        If Layer.CanPointSearch = False Then
            Return bFound    'クリエイト設定または認証で禁止されているレイヤに対しては見つからず
        End If

        Dim offsetW = _ownerCollection.Page.ScreenDevice.GetWorldWidth(SdoConstants.HitTestMiddlePointMarginPixel)
        Dim offsetH = _ownerCollection.Page.ScreenDevice.GetWorldHeight(SdoConstants.HitTestMiddlePointMarginPixel)
        Dim searchRectOptimize = New SdoRectRegion(searchPoint.X - offsetW, searchPoint.Y - offsetH, searchPoint.X + offsetW, searchPoint.Y + offsetH)

        Select Case ShapeType
            Case SdoShapeTypes.長方形, SdoShapeTypes.楕円, SdoShapeTypes.テキスト, SdoShapeTypes.イメージ, SdoShapeTypes.グループ
                ' For box-like shapes the center is the pin shifted by GetPinOffset to
                ' CenterMiddle, which already accounts for rotation.
                Dim p = _pin
                p.Offset(GetPinOffset(SdoShapePinTypes.CenterMiddle))
                If SdoTools.PointInRect(searchRectOptimize, p.X, p.Y) = True Then
                    foundPoint = p
                    bFound = True
                End If

            Case SdoShapeTypes.円弧, SdoShapeTypes.円, SdoShapeTypes.点, SdoShapeTypes.図面間表示位置同期点
                ' Round shapes and point types use Center directly.
                If SdoTools.PointInRect(searchRectOptimize, Center.X, Center.Y) = True Then
                    foundPoint = Center
                    bFound = True
                End If
        End Select

        Return bFound
    End Function

    ''' <summary>検出(一直線上)</summary>
    ''' <param name="searchPoint">検出基準点</param>
    ''' <param name="foundPoint">検出したPOINT/検出しなかった時 検出基準点</param>
    ''' <returns>見つかった時 TRUE</returns>
    Public Overridable Function SearchPointOnLine(ByRef searchPoint As SdoPoint, ByRef foundPoint As SdoPoint) As Boolean
        ' The overload without segment outputs passes placeholder points that are discarded.
        Return SearchPointOnLine(searchPoint, foundPoint, New SdoPoint(0.0, 0.0), New SdoPoint(0.0, 0.0))
    End Function

    ''' <summary>検出(一直線上)</summary>
    ''' <param name="searchPoint">検出基準点</param>
    ''' <param name="foundPoint">検出したPOINT/検出しなかった時 検出基準点</param>
    ''' <param name="foundLinePoint1">見つかった線分の一方の端点</param>
    ''' <param name="foundLinePoint2">見つかった線分のもう一方の端点</param>
    ''' <returns>見つかった時 TRUE</returns>
    Public Overridable Function SearchPointOnLine(ByRef searchPoint As SdoPoint, ByRef foundPoint As SdoPoint,
                                                  ByRef foundLinePoint1 As SdoPoint, ByRef foundLinePoint2 As SdoPoint) As Boolean
        Dim bFound As Boolean = False

        foundPoint = searchPoint
        If ShapeType = SdoShapeTypes.図面間表示位置同期点 Then
            '図面間表示位置同期点がつながることは無いためやらない
            Return bFound
        End If

        ' Layers that do not allow point search report nothing.
        If Layer.CanPointSearch = False Then
            Return bFound    'クリエイト設定または認証で禁止されているレイヤに対しては見つからず
        End If

        '判定範囲用のRECTREGION生成
        Dim offsetW = _ownerCollection.Page.ScreenDevice.GetWorldWidth(SdoConstants.HitTestPointMarginPixel)
        Dim offsetH = _ownerCollection.Page.ScreenDevice.GetWorldHeight(SdoConstants.HitTestPointMarginPixel)
        Dim searchRectOptimize = New SdoRectRegion(searchPoint.X - offsetW, searchPoint.Y - offsetH, searchPoint.X + offsetW, searchPoint.Y + offsetH)

        Select Case ShapeType
            Case SdoShapeTypes.線分, SdoShapeTypes.円弧, SdoShapeTypes.スプライン, SdoShapeTypes.ポリライン, SdoShapeTypes.直角ポリライン,
                SdoShapeTypes.長方形, SdoShapeTypes.円, SdoShapeTypes.楕円, SdoShapeTypes.領域, SdoShapeTypes.イメージ
                With WorkDatas
                    Dim i1 = 0
                    Dim i2 = 0
                    ' i1 trails i as the previous point; for closed shapes it starts at the last
                    ' point, so the first segment tested is the closing one.
                    If Closed = True Then
                        i1 = .Count - 1
                        i2 = 0
                    Else
                        i1 = 0
                        i2 = 1
                    End If
                    For i = i2 To .Count - 1
                        ' The first segment that crosses the margin box wins, and foundPoint is
                        ' the point on that segment nearest to searchPoint.
                        If SdoTools.LineInRect(searchRectOptimize, .Item(i1), .Item(i)) = True Then
                            foundPoint = SdoTools.GetPointNearDistanceLine(searchPoint.X, searchPoint.Y, .Item(i1), .Item(i))
                            foundLinePoint1 = .Item(i1)
                            foundLinePoint2 = .Item(i)
                            bFound = True
                            Exit For
                        End If
                        i1 = i
                    Next
                End With
                If bFound = False Then
                    '子図形に対して実施
                    For i = 0 To WorkDataChildCount - 1
                        With WorkDataChilds(i)
                            Dim i1 = 0
                            Dim i2 = 0
                            ' Child rings are always treated as closed, so their closing segment
                            ' is tested first.
                            i1 = .Count - 1
                            i2 = 0
                            For j = i2 To .Count - 1
                                If SdoTools.LineInRect(searchRectOptimize, .Item(i1), .Item(j)) = True Then
                                    foundPoint = SdoTools.GetPointNearDistanceLine(searchPoint.X, searchPoint.Y, .Item(i1), .Item(j))
                                    foundLinePoint1 = .Item(i1)
                                    foundLinePoint2 = .Item(j)
                                    bFound = True
                                    i = WorkDataChildCount  '一気に終わる
                                    Exit For
                                End If
                                i1 = j
                            Next
                        End With
                    Next
                End If
        End Select

        Return bFound
    End Function

    ''' <summary>検出(端点POINT上)</summary>
    ''' <param name="searchStartP">検出するための開始点</param>
    ''' <param name="searchEndP">検出位置</param>
    ''' <param name="foundPoint">検出したPOINT/検出しなかった時 検出位置</param>
    ''' <returns>見つかった時 TRUE</returns>
    Public Overridable Function SearchLineTip(ByRef searchStartP As SdoPoint, ByRef searchEndP As SdoPoint, ByRef foundPoint As SdoPoint) As Boolean
        Dim bFound As Boolean = False

        ' On a miss foundPoint stays at searchEndP.
        foundPoint = searchEndP
        If Layer.CanPointSearch = False Then
            Return bFound    'クリエイト設定または認証で禁止されているレイヤに対しては見つからず
        End If

        '判定範囲用のRECTREGION生成
        Dim offsetW = _ownerCollection.Page.ScreenDevice.GetWorldWidth(SdoConstants.HitTestTipPointMarginPixel)
        Dim offsetH = _ownerCollection.Page.ScreenDevice.GetWorldHeight(SdoConstants.HitTestTipPointMarginPixel)

        Dim p1 = searchStartP
        Dim p2 = searchEndP
        ' The search line from searchStartP through searchEndP is extended by offsetW, so
        ' candidates slightly beyond the end still count as on the line.
        Dim extendedP2 = SdoTools.GetLineExtend(p1, p2, offsetW)
        '範囲内に収める点があった時、元となるラインの延長線上に有れば見つかったこととする
        Dim searchRectOptimize = New SdoRectRegion(searchEndP.X - offsetW, searchEndP.Y - offsetH, searchEndP.X + offsetW, searchEndP.Y + offsetH)

        Select Case ShapeType
            Case SdoShapeTypes.線分, SdoShapeTypes.ポリライン, SdoShapeTypes.直角ポリライン, SdoShapeTypes.長方形, SdoShapeTypes.領域, SdoShapeTypes.テキスト, SdoShapeTypes.イメージ, SdoShapeTypes.グループ
                With WorkDatas
                    For i = 0 To .Count - 1
                        ' A vertex matches only when it lies inside the box around searchEndP and
                        ' on that extended line.
                        If SdoTools.PointInRect(searchRectOptimize, .Item(i).X, .Item(i).Y) = True AndAlso SdoTools.PointOnLine(.Item(i), p1, extendedP2) Then
                            foundPoint = .Item(i)
                            bFound = True
                            Exit For
                        End If
                    Next
                End With
                If bFound = False Then
                    '子図形に対して実施
                    For i = 0 To WorkDataChildCount - 1
                        With WorkDataChilds(i)
                            For j = 0 To .Count - 1
                                If SdoTools.PointInRect(searchRectOptimize, .Item(j).X, .Item(j).Y) = True AndAlso SdoTools.PointOnLine(.Item(j), p1, extendedP2) Then
                                    foundPoint = .Item(j)
                                    bFound = True
                                    i = WorkDataChildCount  '一気に終わる
                                    Exit For
                                End If
                            Next
                        End With
                    Next
                End If
            Case SdoShapeTypes.円, SdoShapeTypes.楕円
                With WorkDatas
                    Dim lastIndex As Integer = .Count - 1
                    For i = 0 To lastIndex Step .Count \ 4
                        ' Circles and ellipses test only the quarter points, as in SearchPointTip.
                        If SdoTools.PointInRect(searchRectOptimize, .Item(i).X, .Item(i).Y) = True AndAlso SdoTools.PointOnLine(.Item(i), p1, extendedP2) Then
                            foundPoint = .Item(i)
                            bFound = True
                            Exit For
                        End If
                    Next
                End With

            Case SdoShapeTypes.円弧, SdoShapeTypes.スプライン
                With WorkDatas
                    Dim lastIndex As Integer = .Count - 1
                    ' Arcs and splines test only their two end points.
                    For i = 0 To lastIndex Step .Count - 1
                        If SdoTools.PointInRect(searchRectOptimize, .Item(i).X, .Item(i).Y) = True AndAlso SdoTools.PointOnLine(.Item(i), p1, extendedP2) Then
                            foundPoint = .Item(i)
                            bFound = True
                            Exit For
                        End If
                    Next
                End With
        End Select

        Return bFound
    End Function

    ''' <summary>検出(中点POINT上)</summary>
    ''' <param name="searchStartP">検出するための開始点</param>
    ''' <param name="searchEndP">検出位置</param>
    ''' <param name="foundPoint">検出したPOINT/検出しなかった時 検出位置</param>
    ''' <returns>見つかった時 TRUE</returns>
    Public Overridable Function SearchLineMiddle(ByRef searchStartP As SdoPoint, ByRef searchEndP As SdoPoint, ByRef foundPoint As SdoPoint) As Boolean
        Dim bFound As Boolean = False

        foundPoint = searchEndP
        If Layer.CanPointSearch = False Then
            Return bFound    'クリエイト設定または認証で禁止されているレイヤに対しては見つからず
        End If

        '判定範囲用のRECTREGION生成
        Dim offsetW = _ownerCollection.Page.ScreenDevice.GetWorldWidth(SdoConstants.HitTestMiddlePointMarginPixel)
        Dim offsetH = _ownerCollection.Page.ScreenDevice.GetWorldHeight(SdoConstants.HitTestMiddlePointMarginPixel)

        Dim p1 = searchStartP
        Dim p2 = searchEndP
        ' Same extended-line rule as SearchLineTip, applied to midpoints with the middle-point
        ' margin.
        Dim extendedP2 = SdoTools.GetLineExtend(p1, p2, offsetW)
        '範囲内に収める点があった時、元となるラインの延長線上に有れば見つかったこととする
        Dim searchRectOptimize = New SdoRectRegion(searchEndP.X - offsetW, searchEndP.Y - offsetH, searchEndP.X + offsetW, searchEndP.Y + offsetH)

        Select Case ShapeType
            ' Midpoints of work segments, the closing segment when Closed, then child rings, each
            ' also required to lie on the extended line.
            Case SdoShapeTypes.線分, SdoShapeTypes.長方形, SdoShapeTypes.領域, SdoShapeTypes.テキスト, SdoShapeTypes.イメージ, SdoShapeTypes.グループ
                With WorkDatas
                    For i = 0 To .Count - 2
                        Dim p = SdoTools.GetMiddlePoint(.Item(i), .Item(i + 1))
                        If SdoTools.PointInRect(searchRectOptimize, p.X, p.Y) = True AndAlso SdoTools.PointOnLine(p, p1, extendedP2) Then
                            foundPoint = p
                            bFound = True
                            Exit For
                        End If
                    Next

                    If bFound = False Then
                        '自身の図形が両端を持たない場合処理を行わない
                        If Closed = True Then
                            Dim p = SdoTools.GetMiddlePoint(.Item(.Count - 1), .Item(0))
                            If SdoTools.PointInRect(searchRectOptimize, p.X, p.Y) = True AndAlso SdoTools.PointOnLine(p, p1, extendedP2) Then
                                foundPoint = p
                                bFound = True
                            End If
                        End If
                    End If

                    If bFound = False Then
                        '子図形に対して実施
                        For i = 0 To WorkDataChildCount - 1
                            With WorkDataChilds(i)
                                For j = 0 To .Count - 2
                                    Dim p = SdoTools.GetMiddlePoint(.Item(j), .Item(j + 1))
                                    If SdoTools.PointInRect(searchRectOptimize, p.X, p.Y) = True AndAlso SdoTools.PointOnLine(p, p1, extendedP2) Then
                                        foundPoint = p
                                        bFound = True
                                        i = WorkDataChildCount  '一気に終わる
                                        Exit For
                                    End If
                                Next
                                If bFound = False Then
                                    Dim p = SdoTools.GetMiddlePoint(.Item(.Count - 1), .Item(0))
                                    If SdoTools.PointInRect(searchRectOptimize, p.X, p.Y) = True AndAlso SdoTools.PointOnLine(p, p1, extendedP2) Then
                                        foundPoint = p
                                        bFound = True
                                        i = WorkDataChildCount  '一気に終わる
                                    End If
                                End If
                            End With
                        Next
                    End If
                End With

            ' 円弧 uses its third edit handle's point, which must also lie on the extended line.
            Case SdoShapeTypes.円弧
                If EditHandles.Count < 3 Then
                Else
                    Dim e = _editHandles(2)
                    If SdoTools.PointInRect(searchRectOptimize, e.Point.X, e.Point.Y) = True AndAlso SdoTools.PointOnLine(e.Point, p1, extendedP2) Then
                        foundPoint = e.Point
                        bFound = True
                    End If
                End If

            ' Circles and ellipses test the points between the quarter points, as in
            ' SearchPointMiddle.
            Case SdoShapeTypes.円, SdoShapeTypes.楕円
                With WorkDatas
                    Dim lastIndex As Integer = .Count - 1
                    For i = .Count \ 8 To lastIndex Step .Count \ 4
                        If SdoTools.PointInRect(searchRectOptimize, .Item(i).X, .Item(i).Y) = True AndAlso SdoTools.PointOnLine(.Item(i), p1, extendedP2) Then
                            foundPoint = .Item(i)
                            bFound = True
                            Exit For
                        End If
                    Next
                End With

            ' Polylines test midpoints of their Vertexes segments.
            Case SdoShapeTypes.ポリライン, SdoShapeTypes.直角ポリライン
                With Vertexes
                    For i = 0 To .Count - 2
                        Dim p = SdoTools.GetMiddlePoint(.Item(i), .Item(i + 1))
                        If SdoTools.PointInRect(searchRectOptimize, p.X, p.Y) = True AndAlso SdoTools.PointOnLine(p, p1, extendedP2) Then
                            foundPoint = p
                            bFound = True
                            Exit For
                        End If
                    Next
                    If bFound = False Then
                        '自身の図形が両端を持たない場合処理を行わない
                        If Closed = True Then
                            Dim p = SdoTools.GetMiddlePoint(.Item(.Count - 1), .Item(0))
                            If SdoTools.PointInRect(searchRectOptimize, p.X, p.Y) = True AndAlso SdoTools.PointOnLine(p, p1, extendedP2) Then
                                foundPoint = p
                                bFound = True
                            End If
                        End If
                    End If
                End With
        End Select

        Return bFound
    End Function

    ''' <summary>検出(図形が線分か円の時は中心点、四角形の時は角の中点/延長線上に乗っている)</summary>
    ''' <param name="searchStartP">検出するための開始点</param>
    ''' <param name="searchEndP">検出位置</param>
    ''' <param name="foundPoint">検出したPOINT/検出しなかった時 検出位置</param>
    ''' <returns>見つかった時 TRUE</returns>
    Public Overridable Function SearchLineCenter(ByRef searchStartP As SdoPoint, ByRef searchEndP As SdoPoint, ByRef foundPoint As SdoPoint) As Boolean
        Dim bFound As Boolean = False

        foundPoint = searchEndP
        If Layer.CanPointSearch = False Then
            Return bFound    'クリエイト設定または認証で禁止されているレイヤに対しては見つからず
        End If

        '判定範囲用のRECTREGION生成
        Dim offsetW = _ownerCollection.Page.ScreenDevice.GetWorldWidth(SdoConstants.HitTestMiddlePointMarginPixel)
        Dim offsetH = _ownerCollection.Page.ScreenDevice.GetWorldHeight(SdoConstants.HitTestMiddlePointMarginPixel)

        Dim p1 = searchStartP
        Dim p2 = searchEndP
        Dim extendedP2 = SdoTools.GetLineExtend(p1, p2, offsetW)
        '範囲内に収める点があった時、元となるラインの延長線上に有れば見つかったこととする
        Dim searchRectOptimize = New SdoRectRegion(searchEndP.X - offsetW, searchEndP.Y - offsetH, searchEndP.X + offsetW, searchEndP.Y + offsetH)

        Select Case ShapeType
            Case SdoShapeTypes.長方形, SdoShapeTypes.楕円, SdoShapeTypes.テキスト, SdoShapeTypes.イメージ, SdoShapeTypes.グループ
                ' The shape center is the pin shifted to CenterMiddle; it must lie both in the box
                ' and on the extended line.
                Dim p = _pin
                p.Offset(GetPinOffset(SdoShapePinTypes.CenterMiddle))
                If SdoTools.PointInRect(searchRectOptimize, p.X, p.Y) = True AndAlso SdoTools.PointOnLine(p, p1, extendedP2) Then
                    foundPoint = p
                    bFound = True
                End If

            ' Round shapes and point types test Center against the same two conditions.
            Case SdoShapeTypes.円弧, SdoShapeTypes.円, SdoShapeTypes.点, SdoShapeTypes.図面間表示位置同期点
                If SdoTools.PointInRect(searchRectOptimize, Center.X, Center.Y) = True AndAlso SdoTools.PointOnLine(Center, p1, extendedP2) Then
                    foundPoint = Center
                    bFound = True
                End If
        End Select

        Return bFound
    End Function


    ''' <summary>検出(一直線上)</summary>
    ''' <param name="searchStartP">検出するための開始点</param>
    ''' <param name="searchEndP">検出するための終点</param>
    ''' <param name="foundPoint">検出したPOINT/検出しなかった時 検出位置</param>
    ''' <returns>見つかった時 TRUE</returns>
    Public Overridable Function SearchLineOnLine(ByRef searchStartP As SdoPoint, ByRef searchEndP As SdoPoint, ByRef foundPoint As SdoPoint) As Boolean
        ' The overload without segment outputs passes placeholder points that are discarded.
        Return SearchLineOnLine(searchStartP, searchEndP, foundPoint, New SdoPoint(0.0, 0.0), New SdoPoint(0.0, 0.0))
    End Function

    ''' <summary>検出(一直線上)</summary>
    ''' <param name="searchStartP">検出するための開始点</param>
    ''' <param name="searchEndP">検出するための終点</param>
    ''' <param name="foundPoint">検出したPOINT/検出しなかった時 検出位置</param>
    ''' <param name="foundLinePoint1">見つかった線分の一方の端点</param>
    ''' <param name="foundLinePoint2">見つかった線分のもう一方の端点</param>
    ''' <returns>見つかった時 TRUE</returns>
    Public Overridable Function SearchLineOnLine(ByRef searchStartP As SdoPoint, ByRef searchEndP As SdoPoint, ByRef foundPoint As SdoPoint,
                                                 ByRef foundLinePoint1 As SdoPoint, ByRef foundLinePoint2 As SdoPoint) As Boolean
        Dim bFound As Boolean = False

        foundPoint = searchEndP
        ' Groups never match here.
        If ShapeType = SdoShapeTypes.グループ Then
            Return bFound
        End If

        If Layer.CanPointSearch = False Then
            Return bFound    'クリエイト設定または認証で禁止されているレイヤに対しては見つからず
        End If

        Select Case ShapeType
            Case SdoShapeTypes.線分, SdoShapeTypes.円弧, SdoShapeTypes.スプライン, SdoShapeTypes.ポリライン, SdoShapeTypes.直角ポリライン, SdoShapeTypes.長方形,
                SdoShapeTypes.円, SdoShapeTypes.楕円, SdoShapeTypes.領域, SdoShapeTypes.イメージ
                '判定範囲用のRECTREGION生成
                Dim offsetW = _ownerCollection.Page.ScreenDevice.GetWorldWidth(SdoConstants.HitTestPointMarginPixel)
                Dim offsetH = _ownerCollection.Page.ScreenDevice.GetWorldHeight(SdoConstants.HitTestPointMarginPixel)

                Dim p1 = searchStartP
                Dim p2 = searchEndP
                ' The extended line and the box around searchEndP are built only for the types
                ' handled below.
                Dim extendedP2 = SdoTools.GetLineExtend(p1, p2, offsetW)
                '範囲内に収める点があった時、元となるラインの延長線上に有れば見つかったこととする
                Dim searchRectOptimize = New SdoRectRegion(p2.X - offsetW, p2.Y - offsetH, p2.X + offsetW, p2.Y + offsetH)
                With WorkDatas
                    Dim i1 = 0
                    Dim i2 = 0
                    If Closed = True Then
                        i1 = .Count - 1
                        i2 = 0
                    Else
                        i1 = 0
                        i2 = 1
                    End If

                    For i = i2 To .Count - 1
                        ' When searchEndP already lies on a segment it is returned unchanged, with
                        ' that segment's end points.
                        If SdoTools.PointOnLine(p2, .Item(i1), .Item(i)) = True Then
                            foundPoint = p2
                            foundLinePoint1 = .Item(i1)
                            foundLinePoint2 = .Item(i)
                            bFound = True
                            Exit For
                        Else
                            Dim p As New SdoPoint(0.0, 0.0)
                            ' Otherwise the segment's intersection with the extended search line
                            ' counts when it falls inside the box around searchEndP.
                            If SdoTools.GetLineIntersectPoint(.Item(i1), .Item(i), p1, extendedP2, p) = True Then
                                If searchRectOptimize.InPoint(p) Then
                                    '線分同士の交点
                                    foundPoint = p
                                    foundLinePoint1 = .Item(i1)
                                    foundLinePoint2 = .Item(i)
                                    bFound = True
                                    Exit For
                                End If
                            End If
                        End If
                        ' The current point becomes the start of the next segment.
                        i1 = i
                    Next
                End With
                If bFound = False Then
                    '子図形に対して実施
                    For i = 0 To WorkDataChildCount - 1
                        With WorkDataChilds(i)
                            Dim i1 = 0
                            Dim i2 = 0
                            i1 = .Count - 1
                            i2 = 0
                            For j = i2 To .Count - 1
                                If SdoTools.PointOnLine(p2, .Item(i1), .Item(j)) = True Then
                                    foundPoint = p2
                                    foundLinePoint1 = .Item(i1)
                                    foundLinePoint2 = .Item(j)
                                    bFound = True
                                    i = WorkDataChildCount  '一気に終わる
                                    Exit For
                                Else
                                    Dim p As New SdoPoint(0.0, 0.0)
                                    If SdoTools.GetLineIntersectPoint(.Item(i1), .Item(j), p1, extendedP2, p) = True Then
                                        If searchRectOptimize.InPoint(p) Then
                                            foundPoint = p
                                            foundLinePoint1 = .Item(i1)
                                            foundLinePoint2 = .Item(j)
                                            bFound = True
                                            i = WorkDataChildCount  '一気に終わる
                                            Exit For
                                        End If
                                    End If
                                End If
                                i1 = j
                            Next
                        End With
                    Next
                End If
        End Select

        Return bFound
    End Function

    ''' <summary>検出(一直線上の直角状)</summary>
    ''' <param name="searchStartP">検出するための開始点</param>
    ''' <param name="searchEndP">検出するための終点</param>
    ''' <param name="foundPoint">検出したPOINT/検出しなかった時 検出位置</param>
    ''' <param name="foundLinePoint1">見つかった線分の一方の端点</param>
    ''' <param name="foundLinePoint2">見つかった線分のもう一方の端点</param>
    ''' <returns>見つかった時 TRUE</returns>
    Public Overridable Function SearchLineOnRightAngleLine(ByRef searchStartP As SdoPoint, ByRef searchEndP As SdoPoint, ByRef foundPoint As SdoPoint,
                                                           ByRef foundLinePoint1 As SdoPoint, ByRef foundLinePoint2 As SdoPoint) As Boolean

        Dim bFound As Boolean = False

        foundPoint = searchEndP
        If ShapeType = SdoShapeTypes.グループ Then
            Return bFound
        End If

        If Layer.CanPointSearch = False Then
            Return bFound    'クリエイト設定または認証で禁止されているレイヤに対しては見つからず
        End If

        Select Case ShapeType
            Case SdoShapeTypes.線分, SdoShapeTypes.円弧, SdoShapeTypes.スプライン, SdoShapeTypes.ポリライン, SdoShapeTypes.直角ポリライン, SdoShapeTypes.長方形,
                SdoShapeTypes.円, SdoShapeTypes.楕円, SdoShapeTypes.領域, SdoShapeTypes.イメージ
                '判定範囲用のRECTREGION生成
                Dim offsetW = _ownerCollection.Page.ScreenDevice.GetWorldWidth(SdoConstants.HitTestIntersectPointMarginPixel)
                Dim offsetH = _ownerCollection.Page.ScreenDevice.GetWorldHeight(SdoConstants.HitTestIntersectPointMarginPixel)

                Dim p1 = searchStartP
                Dim p2 = searchEndP
                Dim extendedP2 = SdoTools.GetLineExtend(p1, p2, offsetW)
                '範囲内に収める点があった時、元となるラインの延長線上に有れば見つかったこととする
                Dim searchRectOptimize = New SdoRectRegion(p2.X - offsetW, p2.Y - offsetH, p2.X + offsetW, p2.Y + offsetH)
                With WorkDatas
                    Dim i1 = 0
                    Dim i2 = 0
                    If Closed = True Then
                        i1 = .Count - 1
                        i2 = 0
                    Else
                        i1 = 0
                        i2 = 1
                    End If

                    For i = i2 To .Count - 1
                        Dim p As New SdoPoint(0.0, 0.0)
                        ' Takes the point GetLineRightAnglePoint computes from the segment and
                        ' searchStartP, and accepts it when it falls inside the box around
                        ' searchEndP.
                        If SdoTools.GetLineRightAnglePoint(.Item(i1), .Item(i), p1, p) = True Then
                            If searchRectOptimize.InPoint(p) Then
                                foundPoint = p
                                foundLinePoint1 = .Item(i1)
                                foundLinePoint2 = .Item(i)
                                bFound = True
                                Exit For
                            End If
                        End If
                        i1 = i
                    Next
                End With
                If bFound = False Then
                    '子図形に対して実施
                    For i = 0 To WorkDataChildCount - 1
                        With WorkDataChilds(i)
                            Dim i1 = 0
                            Dim i2 = 0
                            i1 = .Count - 1
                            i2 = 0
                            For j = i2 To .Count - 1
                                Dim p As New SdoPoint(0.0, 0.0)
                                If SdoTools.GetLineRightAnglePoint(.Item(i1), .Item(j), p1, p) = True Then
                                    If searchRectOptimize.InPoint(p) Then
                                        foundPoint = p
                                        foundLinePoint1 = .Item(i1)
                                        foundLinePoint2 = .Item(j)
                                        bFound = True
                                        i = WorkDataChildCount  '一気に終わる
                                        Exit For
                                    End If
                                End If
                                i1 = j
                            Next
                        End With
                    Next
                End If
        End Select

        Return bFound
    End Function

    ''' <summary>INPOINT</summary>
    ''' <param name="point">検索POINT</param>
    ''' <returns>内側にいる時 TRUE</returns>
    Public Overridable Function PointInRegion(ByRef point As SdoPoint) As Boolean
        Dim bRtn As Boolean = False
        ' With no work points the result is always False.
        If WorkDatas.Count <> 0 Then
            If ShapeType = SdoShapeTypes.領域 Then
                Dim foundHole = False
                ' For 領域, a point inside a hole is outside the area unless it lies on the hole's
                ' edge; once a hole contains the point, the outer test is skipped.
                For i = 0 To WorkDataChildCount - 1
                    If WorkDataChilds(i).Count <> 0 Then
                        If SdoTools.PointInPolygon(WorkDataChilds(i), point.X, point.Y) = True Then
                            'HOLE内だった時
                            '線方が持っているPOINTは穴内として意味はあるが、面として意味は無い
                            For Each line In WorkDataChilds(i).ToLineList(True)
                                ' Edge points of a hole still count as inside the shape.
                                If line.PointOnLine(point) Then
                                    bRtn = True
                                    Exit For
                                End If
                            Next
                            foundHole = True
                            Exit For
                        End If
                    End If
                Next
                If bRtn = False AndAlso foundHole = False Then
                    If SdoTools.PointInPolygon(WorkDatas, point.X, point.Y) = True Then
                        bRtn = True
                    End If
                End If
            Else
                ' Other shapes can contain a point only when Closed.
                If Closed = True Then
                    If SdoTools.PointInPolygon(WorkDatas, point.X, point.Y) = True Then
                        bRtn = True
                    End If
                End If
            End If
        End If
        Return bRtn
    End Function


    ''' <summary>他のPOINTを内包しているか</summary>
    ''' <param name="rect">検索範囲</param>
    ''' <returns>True内包している</returns>
    Public Overridable Function RectInRegion(ByRef rect As SdoRectRegion) As Boolean
        Dim bRtn As Boolean = False
        If WorkDatas.Count <> 0 Then
            If ShapeType = SdoShapeTypes.領域 Then
                ' foundHole is written by RectInPolygon for the hole rings; the value 1 stops the
                ' loop and makes the area test fail, while 0 and 2 fall through to the outer
                ' polygon test.
                Dim foundHole = 0
                For i = 0 To WorkDataChildCount - 1
                    If WorkDataChilds(i).Count <> 0 Then
                        If SdoTools.RectInPolygon(WorkDataChilds(i), rect, foundHole) = True Then
                            '0:取れない
                            '1:穴内
                            '2:穴境界(穴内または、全体内)
                            If foundHole = 1 Then
                                Exit For
                            End If
                        End If
                    End If
                Next
                If foundHole <> 1 Then
                    If SdoTools.RectInPolygon(WorkDatas, rect, 0) = True Then
                        bRtn = True
                    End If
                End If
            Else
                ' Non-領域 shapes test only the outer work polygon, whether or not they are Closed.
                If SdoTools.RectInPolygon(WorkDatas, rect, 0) = True Then
                    bRtn = True
                End If
            End If
        End If
        Return bRtn
    End Function

    ''' <summary>一番近い頂点に新しい頂点追加</summary>
    ''' <param name="p">挿入する座標</param>
    ''' <returns>一番近い頂点位置(-1の時、挿入無し)</returns>
    ''' <remarks>EDIT関連処理</remarks>
    Public Overridable Function VertexPointNearInsert(ByVal p As SdoPoint) As Integer
        Dim rtnIndex As Integer = -1
        Dim minDistance As Double = 0.0
        ' Finds the segment of Vertexes nearest to p by projecting p onto each segment and
        ' measuring the distance.
        For i = 0 To Vertexes.Count - 2
            Dim p1 = SdoTools.GetPointNearDistanceLine(p.X, p.Y, Vertexes.Item(i), Vertexes.Item(i + 1))
            Dim distance = SdoTools.GetPointDistance(p1.X, p1.Y, p.X, p.Y)
            ' The first segment always sets the minimum; later ones replace it only when strictly
            ' closer, so a tie keeps the earlier segment.
            If i = 0 OrElse distance < minDistance Then
                '一番最初か、距離が最小の場合
                minDistance = distance
                rtnIndex = i
            End If
        Next
        If rtnIndex >= 0 Then
            ' Inserts p after the chosen segment's start, splitting that segment. Example:
            ' vertexes A, B, C with p nearest B–C return 1 and insert p at index 2; with fewer
            ' than two vertexes nothing is inserted and -1 is returned.
            Vertexes.Insert(rtnIndex + 1, p.X, p.Y)
            ' Refresh rebuilds work data and handles to include the new vertex.
            Refresh()
        End If
        Return rtnIndex
    End Function

    ''' <summary>拡大縮小</summary>
    ''' <param name="pin">POINT(図面座標)</param>
    ''' <param name="scaleXValue">拡大率(X)</param>
    ''' <param name="scaleYValue">拡大率(Y)</param>
    ''' <remarks>EDIT関連処理</remarks>
    Public Overridable Sub ChangeScale(ByVal pin As SdoPoint, ByVal scaleXValue As Double, ByVal scaleYValue As Double)

        '子図形に対して実施
        For Each childKey In ChildShapeKeys
            ' Children are scaled about the same point and refreshed first.
            Dim child = _ownerCollection(childKey)
            child.ChangeScale(pin, scaleXValue, scaleYValue)
            child.Refresh()
        Next

        Select Case ShapeDimension
            Case SdoShapeDimensions.次元0
                ' Scaling about a point: new = pin + (old − pin) × scale. Example: pin (0,0),
                ' scale 2 and point (3,1) give (6,2).
                Center.X = pin.X + (Center.X - pin.X) * scaleXValue
                Center.Y = pin.Y + (Center.Y - pin.Y) * scaleYValue

            Case SdoShapeDimensions.次元1
                For i = 0 To Vertexes.Count - 1
                    Vertexes.Item(i).X = pin.X + (Vertexes.Item(i).X - pin.X) * scaleXValue
                    Vertexes.Item(i).Y = pin.Y + (Vertexes.Item(i).Y - pin.Y) * scaleYValue
                Next

                '頂点子配列
                For i = 0 To VertexesChildCount - 1
                    For j = 0 To VertexesChilds(i).Count - 1
                        VertexesChilds(i).Item(j).X = pin.X + (VertexesChilds(i).Item(j).X - pin.X) * scaleXValue
                        VertexesChilds(i).Item(j).Y = pin.Y + (VertexesChilds(i).Item(j).Y - pin.Y) * scaleYValue
                    Next
                Next

                Select Case ShapeType
                    Case SdoShapeTypes.円弧, SdoShapeTypes.円
                        Center.X = pin.X + (Center.X - pin.X) * scaleXValue
                        Center.Y = pin.Y + (Center.Y - pin.Y) * scaleYValue
                        ' Radius is scaled by the X factor only, so a non-uniform scale keeps the
                        ' circle round at the X size.
                        Radius *= scaleXValue
                End Select

            ' Rectangle-like shapes scale their pin, Width and Height through
            ' ChangeScaleSubForRectType rather than vertexes.
            Case SdoShapeDimensions.次元2
                '回転がかかっている場合、縦横より大きく回ってしまっている為
                'ここまでの4頂点を回転かけた逆算する方法では、サイズ変更ができない
                ChangeScaleSubForRectType(pin, scaleXValue, scaleYValue)

        End Select

        '機能点
        For i = 0 To FunctionPoints.Count - 1
            ' Function points are scaled about the same point in every dimension.
            FunctionPoints.Item(i).Location.X = pin.X + (FunctionPoints.Item(i).Location.X - pin.X) * scaleXValue
            FunctionPoints.Item(i).Location.Y = pin.Y + (FunctionPoints.Item(i).Location.Y - pin.Y) * scaleYValue
        Next

    End Sub

    ''' <summary>矩形・楕円タイプのサイズ変更処理</summary>
    ''' <param name="pin">POINT(図面座標)</param>
    ''' <param name="scaleXValue">拡大率(X)</param>
    ''' <param name="scaleYValue">拡大率(Y)</param>
    Friend Sub ChangeScaleSubForRectType(ByVal pin As SdoPoint, ByVal scaleXValue As Double, ByVal scaleYValue As Double)
        ' The shape's pin is scaled about the given point first; the rotated branch below measures
        ' from the new pin.
        _pin.X = pin.X + (_pin.X - pin.X) * scaleXValue
        _pin.Y = pin.Y + (_pin.Y - pin.Y) * scaleYValue

        Dim workAngle = _angle
        ' At 0° or 180° the shape's axes line up with X and Y, so Width and Height scale directly.
        ' Example: 10×4 at 0° with scales 2 and 0.5 becomes 20×2.
        If workAngle = 0 OrElse workAngle = 180 Then
            Width *= scaleXValue
            Height *= scaleYValue
        Else
            ' Otherwise each current work point is scaled about the given point, and the one
            ' farthest from it is kept.
            Dim offsetPin_vertexes = New SdoPointCollection(WorkDatas)
            Dim maxDistance = 0.0
            Dim maxDistanceIndex = -1
            For i = 0 To offsetPin_vertexes.Count - 1
                offsetPin_vertexes.Item(i).X = pin.X + (offsetPin_vertexes.Item(i).X - pin.X) * scaleXValue
                offsetPin_vertexes.Item(i).Y = pin.Y + (offsetPin_vertexes.Item(i).Y - pin.Y) * scaleYValue
                Dim distance = SdoTools.GetPointDistance(pin, offsetPin_vertexes.Item(i))
                If maxDistanceIndex < 0 OrElse distance > maxDistance Then
                    maxDistance = distance
                    maxDistanceIndex = i
                End If
            Next

            '回転処理の逆算でサイズ調整
            Dim j = maxDistanceIndex + 2
            ' Index + 2, wrapping at 4, picks the diagonally opposite corner of a four-point
            ' outline. Example: farthest index 3 pairs with index 1.
            If j >= 4 Then j -= 4
            Dim p1 = offsetPin_vertexes.Item(maxDistanceIndex)
            Dim p2 = offsetPin_vertexes.Item(j)
            ' Both corners are rotated back by the negative angle about the scaled pin, and the
            ' differences of their X and Y become the new Width and Height.
            p1 = SdoTools.GetRotationPoint(p1, _pin, -_angleRadians)
            p2 = SdoTools.GetRotationPoint(p2, _pin, -_angleRadians)
            Width = Math.Abs(p1.X - p2.X)
            Height = Math.Abs(p1.Y - p2.Y)
        End If
    End Sub

    ''' <summary>子要素に存在を確認する</summary>
    ''' <param name="childShapeKey">調査する図形キー</param>
    ''' <returns>true:子要素である</returns>
    Public Overridable Function ContainsChildShape(ByVal childShapeKey As Integer) As Boolean
        Dim bRtn As Boolean = False
        ' True when childShapeKey is this shape or any descendant: the walk goes up from that
        ' shape through its parent keys until it reaches this key or a shape with no parent.
        ' Example: chain D → C → B, so B.ContainsChildShape(D) recurses via C and returns True at
        ' B.
        If Me.Key = childShapeKey Then
            bRtn = True
        Else
            Dim child = _ownerCollection(childShapeKey)
            ' Every key on the chain must exist in the collection.
            If child._parentShapeKey = -1 Then
                bRtn = False
            Else
                bRtn = Me.ContainsChildShape(child._parentShapeKey)
            End If
        End If
        Return bRtn
    End Function

    ''' <summary>図面要素重なり順を変更</summary>
    ''' <param name="position">0の時、背面へ、1の時、最前面へ</param>
    Public Overridable Sub ZOrder(Optional ByVal position As Integer = 0)
        ' Both directions keep the same relative order: the parent above its first child, that
        ' child above the next, and so on.
        If position = 0 Then
            '背面へ送る
            _ownerCollection.SetOrderBack(Me, Nothing)
            '子に対して実施
            For i = 0 To ChildShapeKeys.Count - 1
                ' Sending to the back parent first and then each child in order leaves each later
                ' child behind the earlier ones.
                _ownerCollection(ChildShapeKeys.Item(i)).ZOrder(position)
            Next i
        Else
            '子に対して実施(後ろから)
            For i = ChildShapeKeys.Count - 1 To 0 Step -1
                ' Bringing children to the front from last to first and the parent last leaves the
                ' parent on top.
                _ownerCollection(ChildShapeKeys.Item(i)).ZOrder(position)
            Next i
            '親を前面へ送る
            _ownerCollection.SetOrderFront(Me, Nothing)
        End If
    End Sub

    ''' <summary>検出用情報等、関連リソースを更新。処理前の関連情報は初期化される。</summary>
    Public Overridable Sub Refresh()
        Refresh(False)
    End Sub

    ''' <summary>検出用情報等、関連リソースを更新。処理前の関連情報は初期化される。</summary>
    ''' <param name="child">子も対象にする値 TRUE</param>
    Public Overridable Sub Refresh(ByVal child As Boolean)
        ' With child True, descendants refresh first, depth-first; Refresh() alone refreshes only
        ' this shape.
        If child Then
            For Each childKey In ChildShapeKeys
                _ownerCollection.Item(childKey).Refresh(child)
            Next
        End If

        ' Detached shapes use a paper scale of 1.0. The print width and hatching are updated
        ' before RefreshBefore runs, so the derived step sees the current LineWidth; the rotation
        ' follows it, and RefreshAfter then builds regions and handles from the rotated points.
        Dim paperScale = If(Page IsNot Nothing, Page.PaperScale, 1.0)
        '印刷倍率に応じた線幅算出
        _linePrintWidth.Refresh(paperScale)
        '印刷倍率に応じた網掛けを更新
        _hatching.Refresh(paperScale)
        '派生クラス用EVENT
        RefreshBefore()

        '回転処理
        WorkDatas.Rotation(_pin, _angleRadians)

        '回転処理2
        For i = 0 To WorkDataChildCount - 1
            ' Child rings rotate about the same pin by the same angle as the main ring.
            WorkDataChilds(i).Rotation(_pin, _angleRadians)
        Next

        '後処理
        RefreshAfter()
    End Sub

    ''' <summary>更新処理後の関連情報整理</summary>
    Protected Overridable Sub RefreshAfter()
        '所属コレクションの図形キー一覧を同期する

        If _ownerCollection IsNot Nothing Then

            ' Keeps the collection's three key indexes in step with this shape:
            ' StartingPointShapeKeys follows the shape type, FunctionPointShapeKeys follows having
            ' any function points, and LineTipConnectionInfoShapeKeys follows having any tip
            ' connection.
            If ShapeType = SdoShapeTypes.図面間表示位置同期点 Then
                If Not _ownerCollection.StartingPointShapeKeys.Contains(Key) Then
                    _ownerCollection.StartingPointShapeKeys.Add(Key)
                End If
            Else
                If _ownerCollection.StartingPointShapeKeys.Contains(Key) Then
                    _ownerCollection.StartingPointShapeKeys.Remove(Key)
                End If
            End If
            ' Each add or remove is checked first, so repeated refreshes never duplicate a key.
            If FunctionPoints.Count <> 0 Then
                If Not _ownerCollection.FunctionPointShapeKeys.Contains(Key) Then
                    _ownerCollection.FunctionPointShapeKeys.Add(Key)
                End If
            Else
                If _ownerCollection.FunctionPointShapeKeys.Contains(Key) Then
                    _ownerCollection.FunctionPointShapeKeys.Remove(Key)
                End If
            End If
            If LineStartTipConnectionInfo IsNot Nothing OrElse LineEndTipConnectionInfo IsNot Nothing Then
                If Not _ownerCollection.LineTipConnectionInfoShapeKeys.Contains(Key) Then
                    _ownerCollection.LineTipConnectionInfoShapeKeys.Add(Key)
                End If
            Else
                If _ownerCollection.LineTipConnectionInfoShapeKeys.Contains(Key) Then
                    _ownerCollection.LineTipConnectionInfoShapeKeys.Remove(Key)
                End If
            End If

        End If

        ' Both regions are rebuilt from the rotated work data before the edit handles.
        RefreshRectRegion()

        ' CreateEditHandles also rebuilds the handles of the children, recursively.
        CreateEditHandles()

    End Sub

    ''' <summary>矩形領域取得</summary>
    ''' <param name="isLineWidth">線幅を考慮する TRUE</param>
    ''' <returns>矩形領域</returns>
    Protected Overridable Function GetRectRegion(Optional ByVal isLineWidth As Boolean = False) As SdoRectRegion
        Dim rtn = New SdoRectRegion(0.0, 0.0, 0.0, 0.0)

        ' 次元0 yields a zero-size box at Center.
        If ShapeDimension = SdoShapeDimensions.次元0 Then
            rtn.X1 = Center.X
            rtn.Y1 = Center.Y
            rtn.X2 = Center.X
            rtn.Y2 = Center.Y
        ElseIf WorkDatas.Count > 0 Then
            ' Other shapes take the bounding box of WorkDatas, grown by LineWidth when requested;
            ' empty work data leaves (0,0,0,0).
            rtn = WorkDatas.GetRectRegion(If(isLineWidth, LineWidth, 0.0))
        End If

        '傾きは無しにする
        rtn.Optimize()

        Return rtn
    End Function

    ''' <summary>表示の際の矩形領域取得</summary>
    Protected Overridable Function GetViewRectRegion() As SdoRectRegion
        ' The view region is the box padded by line width, used when culling drawing against the
        ' visible world area.
        Return GetRectRegion(True)
    End Function

    ''' <summary>領域関連プロパティの更新処理</summary>
    Protected Overridable Sub RefreshRectRegion()
        RectRegion = GetRectRegion(False)
        ViewRectRegion = GetViewRectRegion()
    End Sub

    ''' <summary>EDIT用ハンドルを作成</summary>
    ''' <remarks>EDIT関連処理</remarks>
    Public Overridable Sub CreateEditHandles()
        ' The collection is created once and reused; every case clears it before adding.
        If _editHandles Is Nothing Then
            _editHandles = New SdoShapeEditHandleCollection
        End If

        Select Case ShapeType
            Case SdoShapeTypes.線分
                _editHandles.Clear()
                ' 線分: handles at both vertexes plus a move handle at the pin; Vertexes must hold
                ' at least two points.
                _editHandles.Add(SdoShapeEditHandleTypes.始点, Vertexes.Item(0), MoveLocked, SizeLocked, False, -1, False, Nothing)
                _editHandles.Add(SdoShapeEditHandleTypes.終点, Vertexes.Item(1), MoveLocked, SizeLocked, False, -1, False, Nothing)
                _editHandles.Add(SdoShapeEditHandleTypes.移動, _pin, MoveLocked, SizeLocked, False, -1, False, Nothing)

            Case SdoShapeTypes.長方形, SdoShapeTypes.楕円, SdoShapeTypes.イメージ, SdoShapeTypes.グループ
                CreateEditHandlesOfRectType(False)

            Case SdoShapeTypes.円
                _editHandles.Clear()
                ' 円: one handle at Radius to the right of Center, plus a move handle at Center.
                Dim p1 = New SdoPoint(Center.X + Radius, Center.Y)
                _editHandles.Add(SdoShapeEditHandleTypes.始点, p1, MoveLocked, SizeLocked, False, -1, False, Nothing)
                _editHandles.Add(SdoShapeEditHandleTypes.移動, Center, MoveLocked, SizeLocked, True, -1, False, Nothing)

            Case SdoShapeTypes.スプライン, SdoShapeTypes.ポリライン, SdoShapeTypes.直角ポリライン
                _editHandles.Clear()
                ' Polyline-like shapes get a 始点 handle, one 結合点 per interior vertex carrying its
                ' index, and a 終点 handle. Example: 5 vertexes give 1 start, 3 joins with indexes 1
                ' to 3, and 1 end; fewer than 2 vertexes give none.
                If Vertexes.Count >= 2 Then
                    _editHandles.Add(SdoShapeEditHandleTypes.始点, Vertexes.Item(0), MoveLocked, SizeLocked, False, -1, False, Nothing)
                    For i = 1 To Vertexes.Count - 2
                        _editHandles.Add(SdoShapeEditHandleTypes.結合点, Vertexes.Item(i), MoveLocked, SizeLocked, False, i, False, Nothing)
                    Next
                    _editHandles.Add(SdoShapeEditHandleTypes.終点, Vertexes.Item(Vertexes.Count - 1), MoveLocked, SizeLocked, False, -1, False, Nothing)
                End If

            Case SdoShapeTypes.領域
                _editHandles.Clear()
                ' 領域: only when not move-locked, each work point becomes a move handle, marked
                ' selected when it coincides with the pin.
                If MoveLocked = False Then
                    Dim hasPin = False
                    For i = 0 To WorkDatas.Count - 1
                        Dim p = WorkDatas.Item(i)
                        Dim selected = p.Identical(_pin)
                        If selected = True Then hasPin = True
                        _editHandles.Add(SdoShapeEditHandleTypes.移動, p, MoveLocked, SizeLocked, selected, -1, False, Nothing)
                    Next
                    '小領域内POINT
                    For i = 0 To WorkDataChildCount - 1
                        For j = 0 To WorkDataChilds(i).Count - 1
                            Dim p = WorkDataChilds(i).Item(j)
                            Dim selected = p.Identical(_pin)
                            If selected = True Then hasPin = True
                            _editHandles.Add(SdoShapeEditHandleTypes.移動, p, MoveLocked, SizeLocked, selected, -1, False, Nothing)
                        Next
                    Next
                    ' The pin gets its own selected move handle when no work point matched it.
                    If hasPin = False Then
                        '持っていなかった時は追加
                        _editHandles.Add(SdoShapeEditHandleTypes.移動, _pin, MoveLocked, SizeLocked, True, -1, False, Nothing)
                    End If
                End If

            Case Else
                _editHandles.Clear()
                ' Other types get a single move handle, at Center for 次元0 and at the pin
                ' otherwise.
                If ShapeDimension = SdoShapeDimensions.次元0 Then
                    '点の場合
                    _editHandles.Add(SdoShapeEditHandleTypes.移動, Center, MoveLocked, SizeLocked, True, -1, False, Nothing)
                Else
                    _editHandles.Add(SdoShapeEditHandleTypes.移動, _pin, MoveLocked, SizeLocked, True, -1, False, Nothing)
                End If
        End Select

        ' Only top-level or ParentAsync shapes add connect-point handles; they also gather their
        ' synchronised children's points, so those appear once, on the parent's list.
        If _parentShapeKey = -1 OrElse ParentAsync = True Then
            Me.AddConnectPointEditHandle(_editHandles)
        End If

        ' Then every child builds its own handles, recursively.
        For Each childKey In ChildShapeKeys
            If _ownerCollection.Contains(childKey) = True Then
                Dim childShape = _ownerCollection(childKey)
                childShape.CreateEditHandles()
            End If
        Next

    End Sub

    ''' <summary>EDIT用ハンドルのPOINTを作成</summary>
    ''' <param name="leftBottomPoint">輪郭左下の点</param>
    ''' <param name="pinType">ピンタイプ</param>
    ''' <returns>位置</returns>
    Protected Overridable Function GetEditHandlePointOfRectType(ByVal leftBottomPoint As SdoPoint, ByVal pinType As SdoShapePinTypes) As SdoPoint
        Dim editHandlePoint As SdoPoint = Nothing
        With leftBottomPoint
            ' Offsets the left-bottom corner by 0, half or all of Width and Height for the pin
            ' type's position, then rotates the result about the pin by the shape's angle.
            ' Example: left-bottom (0,0) on 10×4 gives (10,4) for RightTop before rotation.
            Select Case pinType
                Case SdoShapePinTypes.LeftTop
                    '左上
                    Dim rotationDeteminPoint = New SdoPoint(.X, .Y + Height)
                    editHandlePoint = SdoTools.GetRotationPoint(rotationDeteminPoint, _pin, _angleRadians)
                Case SdoShapePinTypes.LeftMiddle
                    '左中
                    Dim rotationDeteminPoint = New SdoPoint(.X, .Y + Height / 2.0)
                    editHandlePoint = SdoTools.GetRotationPoint(rotationDeteminPoint, _pin, _angleRadians)
                Case SdoShapePinTypes.LeftBottom
                    '左下
                    editHandlePoint = SdoTools.GetRotationPoint(leftBottomPoint, _pin, _angleRadians)
                Case SdoShapePinTypes.CenterTop
                    '中上
                    Dim rotationDeteminPoint = New SdoPoint(.X + Width / 2.0, .Y + Height)
                    editHandlePoint = SdoTools.GetRotationPoint(rotationDeteminPoint, _pin, _angleRadians)
                Case SdoShapePinTypes.CenterMiddle
                    '中中
                    Dim rotationDeteminPoint = New SdoPoint(.X + Width / 2.0, .Y + Height / 2.0)
                    editHandlePoint = SdoTools.GetRotationPoint(rotationDeteminPoint, _pin, _angleRadians)
                Case SdoShapePinTypes.CenterBottom
                    '中下
                    Dim rotationDeteminPoint = New SdoPoint(.X + Width / 2.0, .Y)
                    editHandlePoint = SdoTools.GetRotationPoint(rotationDeteminPoint, _pin, _angleRadians)
                Case SdoShapePinTypes.RightTop
                    '右上
                    Dim rotationDeteminPoint = New SdoPoint(.X + Width, .Y + Height)
                    editHandlePoint = SdoTools.GetRotationPoint(rotationDeteminPoint, _pin, _angleRadians)
                Case SdoShapePinTypes.RightMiddle
                    '右中
                    Dim rotationDeteminPoint = New SdoPoint(.X + Width, .Y + Height / 2.0)
                    editHandlePoint = SdoTools.GetRotationPoint(rotationDeteminPoint, _pin, _angleRadians)
                Case SdoShapePinTypes.RightBottom
                    '右下
                    Dim rotationDeteminPoint = New SdoPoint(.X + Width, .Y)
                    editHandlePoint = SdoTools.GetRotationPoint(rotationDeteminPoint, _pin, _angleRadians)
            End Select
        End With
        Return editHandlePoint
    End Function

    ''' <summary>EDIT用ハンドルを作成(長方形・楕円・イメージ・グループ) </summary>
    ''' <param name="allMove">全てMOVEハンドル</param>
    Protected Overridable Sub CreateEditHandlesOfRectType(ByVal allMove As Boolean)
        _editHandles.Clear()

        ' All handle positions derive from this unrotated corner.
        Dim workPoint = GetLeftBottomPoint()
        ' Zero size: a single move handle at the pin type's position.
        If Me.Width = 0 AndAlso Me.Height = 0 Then

            Dim handleType As SdoShapeEditHandleTypes = SdoShapeEditHandleTypes.移動    'この図形EDIT用ハンドル種類
            Dim editHandlePoint = GetEditHandlePointOfRectType(workPoint, _pinType)
            _editHandles.Add(handleType, editHandlePoint, MoveLocked, True, -1)

        ElseIf Me.Width = 0 Then

            'EDIT用ハンドル追加
            Dim handleType As SdoShapeEditHandleTypes = SdoShapeEditHandleTypes.移動
            '左下・左中・左上
            For i = 0 To 2
                ' Zero width: three move handles up the left edge; each is marked selected when
                ' the pin's vertical position, bottom, middle or top, matches the handle, whatever
                ' the pin's horizontal position.
                Dim pinTypeOfEditHandle As SdoShapePinTypes = Nothing
                Select Case i
                    Case 0
                        pinTypeOfEditHandle = SdoShapePinTypes.LeftBottom
                    Case 1
                        pinTypeOfEditHandle = SdoShapePinTypes.LeftMiddle
                    Case 2
                        pinTypeOfEditHandle = SdoShapePinTypes.LeftTop
                End Select

                Dim editHandlePoint = GetEditHandlePointOfRectType(workPoint, pinTypeOfEditHandle)

                Dim isSelected As Boolean = False
                Select Case pinTypeOfEditHandle
                    Case SdoShapePinTypes.LeftBottom
                        Select Case _pinType
                            Case SdoShapePinTypes.LeftBottom, SdoShapePinTypes.CenterBottom, SdoShapePinTypes.RightBottom
                                isSelected = True
                        End Select
                    Case SdoShapePinTypes.LeftMiddle
                        Select Case _pinType
                            Case SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.RightMiddle
                                isSelected = True
                        End Select
                    Case SdoShapePinTypes.LeftTop
                        Select Case _pinType
                            Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.CenterTop, SdoShapePinTypes.RightTop
                                isSelected = True
                        End Select
                End Select
                _editHandles.Add(handleType, editHandlePoint, MoveLocked, isSelected, -1)

            Next

        ElseIf Me.Height = 0 Then

            'EDIT用ハンドル追加
            Dim handleType As SdoShapeEditHandleTypes = SdoShapeEditHandleTypes.移動
            '左下・中下・右下
            For i = 0 To 2
                ' Zero height: three move handles along the bottom edge, selected by the pin's
                ' horizontal position.
                Dim pinTypeOfEditHandle As SdoShapePinTypes = Nothing
                Select Case i
                    Case 0
                        pinTypeOfEditHandle = SdoShapePinTypes.LeftBottom
                    Case 1
                        pinTypeOfEditHandle = SdoShapePinTypes.CenterBottom
                    Case 2
                        pinTypeOfEditHandle = SdoShapePinTypes.RightBottom
                End Select

                Dim editHandlePoint = GetEditHandlePointOfRectType(workPoint, pinTypeOfEditHandle)

                Dim isSelected As Boolean = False
                Select Case pinTypeOfEditHandle
                    Case SdoShapePinTypes.LeftBottom
                        Select Case _pinType
                            Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.LeftBottom
                                isSelected = True
                        End Select
                    Case SdoShapePinTypes.CenterBottom
                        Select Case _pinType
                            Case SdoShapePinTypes.CenterTop, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.CenterBottom
                                isSelected = True
                        End Select
                    Case SdoShapePinTypes.RightBottom
                        Select Case _pinType
                            Case SdoShapePinTypes.RightTop, SdoShapePinTypes.RightMiddle, SdoShapePinTypes.RightBottom
                                isSelected = True
                        End Select
                End Select
                _editHandles.Add(handleType, editHandlePoint, MoveLocked, isSelected, -1)

            Next

        Else

            'EDIT用ハンドル追加
            Dim editHandlePoint As New SdoPoint(0.0, 0.0)
            Dim handleType As SdoShapeEditHandleTypes = SdoShapeEditHandleTypes.None

            '左下,左中,左上,中上,右上,右中,右下,中下,中中
            Dim isSelected As Boolean = False
            ' Full size: nine handles around and inside the box.
            For i = 0 To 9 - 1
                Dim handlePinType As SdoShapePinTypes = SdoShapePinTypes.LeftBottom
                Select Case i
                    Case 0
                        handlePinType = SdoShapePinTypes.LeftBottom
                    Case 1
                        handlePinType = SdoShapePinTypes.LeftMiddle
                    Case 2
                        handlePinType = SdoShapePinTypes.LeftTop
                    Case 3
                        handlePinType = SdoShapePinTypes.CenterTop
                    Case 4
                        handlePinType = SdoShapePinTypes.RightTop
                    Case 5
                        handlePinType = SdoShapePinTypes.RightMiddle
                    Case 6
                        handlePinType = SdoShapePinTypes.RightBottom
                    Case 7
                        handlePinType = SdoShapePinTypes.CenterBottom
                    Case 8
                        handlePinType = SdoShapePinTypes.CenterMiddle
                End Select

                ' The handle sitting on the pin is marked selected and stays a move handle.
                isSelected = If(_pinType = handlePinType, True, False)   '既に図形のピンになっているか

                handleType = SdoShapeEditHandleTypes.移動
                ' Every other handle becomes the resize type for its position, unless allMove or
                ' SizeLocked keeps it a move handle.
                If isSelected = False AndAlso allMove = False AndAlso SizeLocked = False Then
                    handleType = SdoShapeEditHandle.GetHandleType(handlePinType)
                End If

                editHandlePoint = GetEditHandlePointOfRectType(workPoint, handlePinType)
                _editHandles.Add(handleType, editHandlePoint, MoveLocked, isSelected, -1)

            Next

        End If


    End Sub

    ''' <summary>EDIT用ハンドル(接続点)を作成</summary>
    ''' <param name="editHandles">取得先</param>
    Protected Sub AddConnectPointEditHandle(ByVal editHandles As SdoShapeEditHandleCollection)
        '子も対象とする
        For Each childKey In ChildShapeKeys
            ' Synchronised children add their points first, recursively; ParentAsync children are
            ' skipped because they add their own handles.
            Dim child = _ownerCollection(childKey)
            If Not child.ParentAsync Then     'この属性の場合、子は同期しない
                child.AddConnectPointEditHandle(editHandles)
            End If
        Next
        With FunctionPoints
            For i = 0 To .Count - 1
                ' Every function point, whatever its type, becomes a move handle flagged as a
                ' function point and tagged with its type.
                editHandles.Add(SdoShapeEditHandleTypes.移動, FunctionPoints.Item(i).Location, MoveLocked, SizeLocked, False, -1,
                    True, FunctionPoints(i).Type)
            Next
        End With
    End Sub

    ''' <summary>表示領域内に図形が含まれるように、必要なら表示領域をスクロールする</summary>
    ''' <param name="pixelMargin">移動先四隅のマージン</param>
    ''' <returns>True:スクロールした</returns>
    Public Function EnsureVisible(ByVal pixelMargin As Integer) As Boolean
        Dim bRtn As Boolean = False
        If Page IsNot Nothing Then
            ' Delegates to the page with RectRegion; a detached shape returns False.
            bRtn = Page.EnsureVisible(Me.RectRegion, pixelMargin)
        End If
        Return bRtn
    End Function

    ''' <summary>表示領域中央に図形の重心点が来るようにスクロールする</summary>
    ''' <returns>True:スクロールした</returns>
    Public Function CenterVisible() As Boolean
        Dim bRtn As Boolean = False
        If Page IsNot Nothing Then
            ' Same delegation for centring; a detached shape returns False.
            bRtn = Page.CenterVisible(Me.RectRegion)
        End If
        Return bRtn
    End Function

    ''' <summary>ラインとの交点を返す</summary>
    ''' <param name="lineP1">ラインの開始点</param>
    ''' <param name="lineP2">ラインの終点</param>
    ''' <returns>交点の一覧</returns>
    Public Function GetLineIntersectPoints(ByVal lineP1 As SdoPoint, ByVal lineP2 As SdoPoint) As SdoPointCollection
        ' Collects distinct intersections of the segment lineP1–lineP2 with the main ring's
        ' segments, the closing segment when Closed, and every child ring's segments, which always
        ' close.
        Dim myPoints As New SdoPointCollection
        '親の検索
        With WorkDatas
            For i = 0 To .Count - 2
                Dim p As New SdoPoint(0.0, 0.0)
                ' Contains(p, True) drops a repeat, such as a crossing exactly at a vertex that
                ' two segments share.
                If SdoTools.GetLineIntersectPoint(.Item(i), .Item(i + 1), lineP1, lineP2, p) = True AndAlso
                   myPoints.Contains(p, True) = False Then
                    myPoints.Add(p)
                End If
            Next

            If Closed = True Then
                Dim p As New SdoPoint(0.0, 0.0)
                If SdoTools.GetLineIntersectPoint(.Item(.Count - 1), .Item(0), lineP1, lineP2, p) = True AndAlso
                   myPoints.Contains(p, True) = False Then
                    myPoints.Add(p)
                End If
            End If
        End With

        '子図形に対して実施
        For i = 0 To WorkDataChildCount - 1
            Dim p As New SdoPoint(0.0, 0.0)
            With WorkDataChilds(i)
                For j = 0 To .Count - 2
                    If SdoTools.GetLineIntersectPoint(.Item(j), .Item(j + 1), lineP1, lineP2, p) = True AndAlso
                       myPoints.Contains(p, True) = False Then
                        myPoints.Add(p)
                    End If
                Next
                If SdoTools.GetLineIntersectPoint(.Item(.Count - 1), .Item(0), lineP1, lineP2, p) = True AndAlso
                   myPoints.Contains(p, True) = False Then
                    myPoints.Add(p)
                End If
            End With
        Next

        Return myPoints

    End Function

    ''' <summary>指定領域情報</summary>
    Public Function GetRegion() As SdoRegion
        ' Wraps the current work rings, so the region reflects the last Refresh.
        Return New SdoRegion(WorkDatas, WorkDataChilds, WorkDataChildCount)
    End Function

    ''' <summary>テスト用文字列取得</summary>
    ''' <returns>テスト用文字列</returns>
    Public Function ToStringTest() As String
        ' Builds a debug text of type, key, layer key, parent key and the comma-joined child keys.
        Dim rtnValue As String = ""
        rtnValue &= "<"

        rtnValue &= ShapeType.ToString

        rtnValue &= ", [Key=" & Key.ToString & "]"
        rtnValue &= ", [LayerKey=" & LayerKey.ToString & "]"
        rtnValue &= ", [_parentShapeKey=" & _parentShapeKey.ToString & "]"
        Dim s As String = ""
        For Each child In ChildShapeKeys
            s &= If(s.Length = 0, "", ",")
            s &= child.ToString
        Next
        rtnValue &= ", ChildShapeKeys=" & s & "]"

        Return rtnValue
    End Function

    ''' <summary>XMLから変換</summary>
    ''' <param name="parent">親要素</param>
    Public Overridable Sub LoadXml(ByVal parent As XmlElement)
        ' Calls the full overload with no extra arguments.
        LoadXml(parent, Nothing)
    End Sub

    ''' <summary>XMLから変換</summary>
    ''' <param name="parent">親要素</param>
    ''' <param name="args">パラメータ引数</param>
    Public Overridable Sub LoadXml(ByVal parent As XmlElement, ByVal args As SdoReadXmlIOArgs)
        ' LayerKey goes through the property, so Layer resolves against the current collection;
        ' Key and ShapeType are not read back here.
        LayerKey = XmlTools.GetAttributeValueInteger(parent, "LayerKey")
        _parentShapeKey = XmlTools.GetAttributeValueInteger(parent, "ParentShapeKey")

        ' Collections are cleared before loading, so a missing element leaves them empty rather
        ' than holding earlier values.
        ChildShapeKeys.Clear()
        If XmlTools.ContainsChildElement(parent, "ChildShapeKeys") Then
            ChildShapeKeys.LoadXml(parent("ChildShapeKeys"))
        End If

        ' Pin and Center elements are read without a presence check.
        _pin.LoadXml(parent.Item("Pin"))
        _pinType = CType(XmlTools.GetAttributeValueByte(parent, "PinType"), SdoShapePinTypes)

        Vertexes.Clear()
        If XmlTools.ContainsChildElement(parent, "Vertexes") Then
            Vertexes.LoadXml(parent("Vertexes"))
        End If

        VertexCornerType = CType(XmlTools.GetAttributeValueByte(parent, "VertexCornerType"), SdoVertexCornerTypes)
        VertexCornerRadius = XmlTools.GetAttributeValueSingle(parent, "VertexCornerRadius")

        ' Each child element named Vertexes appends one ring, growing the array by one with ReDim
        ' Preserve; elements with other names are ignored.
        VertexesChildCount = 0
        If XmlTools.ContainsChildElement(parent, "VertexesChilds") Then
            Dim vertexElement = parent("VertexesChilds")
            For Each vc In vertexElement.ChildNodes
                Dim child = CType(vc, XmlElement)
                If child.Name = "Vertexes" Then
                    ReDim Preserve VertexesChilds(VertexesChildCount)
                    VertexesChilds(VertexesChildCount) = New SdoPointCollection
                    VertexesChilds(VertexesChildCount).LoadXml(child)
                    VertexesChildCount += 1
                End If
            Next
        End If

        FloorLine = XmlTools.GetAttributeValueDouble(parent, "FloorLine")
        Width = XmlTools.GetAttributeValueDouble(parent, "Width")
        Height = XmlTools.GetAttributeValueDouble(parent, "Height")
        Center.LoadXml(parent.Item("Center"))
        Radius = XmlTools.GetAttributeValueDouble(parent, "Radius")
        _angle = XmlTools.GetAttributeValueDouble(parent, "Angle")
        ' Radians are computed from the loaded degrees instead of being read from the file.
        _angleRadians = SdoMath.Radians(_angle)
        Closed = XmlTools.GetAttributeValueBoolean(parent, "Closed")

        FunctionPoints.Clear()
        If XmlTools.ContainsChildElement(parent, "FunctionPoints") Then
            FunctionPoints.LoadXml(parent("FunctionPoints"))
        End If

        LineColor = XmlTools.GetAttributeValueColor(parent, "LineColor")
        ' Without a LineDraw attribute the flag is inferred from the colour: an empty LineColor
        ' means no line.
        If XmlTools.ContainsAttribute(parent, "LineDraw") = True Then
            LineDraw = XmlTools.GetAttributeValueBoolean(parent, "LineDraw")
        Else
            LineDraw = If(SdoTools.IsColorEmpty(LineColor) = True, False, True)
        End If
        LineStyle = CType(XmlTools.GetAttributeValueInteger(parent, "LineStyle"), DashStyle)
        _lineWidth = XmlTools.GetAttributeValueSingle(parent, "LineWidth")
        ' Print-width items are cleared, dropping the constructor's seed pair; without the element
        ' the list stays empty.
        _linePrintWidth.Items.Clear()
        If XmlTools.ContainsChildElement(parent, "LinePrintWidth") Then
            _linePrintWidth.LoadXml(parent("LinePrintWidth"), args)
        End If
        LineWidthIsPixel = XmlTools.GetAttributeValueBoolean(parent, "LineWidthIsPixel")

        If XmlTools.ContainsChildElement(parent, "LineStartTipPointStyleInfo") Then
            LineStartTipPointStyleInfo.LoadXml(parent("LineStartTipPointStyleInfo"))
        End If

        If XmlTools.ContainsChildElement(parent, "LineEndTipPointStyleInfo") Then
            LineEndTipPointStyleInfo.LoadXml(parent("LineEndTipPointStyleInfo"))
        End If

        ' Tip connections take FromXml's result, which is passed Nothing when the element is
        ' absent.
        LineStartTipConnectionInfo = SdoLineTipConnectionInfo.FromXml(parent("LineStartTipConnectionInfo"))
        LineEndTipConnectionInfo = SdoLineTipConnectionInfo.FromXml(parent("LineEndTipConnectionInfo"))

        FillColor = XmlTools.GetAttributeValueColor(parent, "FillColor")
        ' Without a FillDraw attribute the flag is inferred from FillColor in the same way.
        If XmlTools.ContainsAttribute(parent, "FillDraw") = True Then
            FillDraw = XmlTools.GetAttributeValueBoolean(parent, "FillDraw")
        Else
            FillDraw = If(SdoTools.IsColorEmpty(FillColor) = True, False, True)
        End If
        ' Hatching resets to no pattern first, so data without hatching loads as none.
        _hatching.Pattern = SdoHatching.Patterns.None
        If XmlTools.ContainsChildElement(parent, "Hatching") Then
            _hatching.LoadXml(parent("Hatching"), args)
        Else
            'V4.9.4未満VERSION
            If XmlTools.ContainsAttribute(parent, "FillType") = True Then
                ' Data with a FillType of Hatch is converted: the hatch style becomes the pattern,
                ' the fill colour moves to the hatching line colour, and FillColor is emptied so
                ' the area is not also filled.
                Dim fillType_ = CType(XmlTools.GetAttributeValueByte(parent, "FillType"), SdoFillTypes)
                If fillType_ = SdoFillTypes.Hatch Then
                    Dim oldHatchStyle = CType(XmlTools.GetAttributeValueInteger(parent, "FillHatchStyle"), HatchStyle)
                    _hatching.SetPattern(oldHatchStyle)
                    _hatching.LineColor = FillColor
                    FillColor = Color.Empty
                End If
            End If
        End If

        MoveLocked = XmlTools.GetAttributeValueBoolean(parent, "MoveLocked")
        ' SizeLocked and AspectLocked default to True for グループ when the attribute is absent, False
        ' for other types.
        If XmlTools.ContainsAttribute(parent, "SizeLocked") = True Then
            SizeLocked = XmlTools.GetAttributeValueBoolean(parent, "SizeLocked")
        Else
            SizeLocked = If(ShapeType = SdoShapeTypes.グループ, True, False)
        End If

        If XmlTools.ContainsAttribute(parent, "AspectLocked") = True Then
            AspectLocked = XmlTools.GetAttributeValueBoolean(parent, "AspectLocked")
        Else
            AspectLocked = If(ShapeType = SdoShapeTypes.グループ, True, False)
        End If

        GroupLocked = XmlTools.GetAttributeValueBoolean(parent, "GroupLocked")
        ParentAsync = XmlTools.GetAttributeValueBoolean(parent, "ParentAsync")
        NonSnapFlags = CType(XmlTools.GetAttributeValueShort(parent, "NonSnapFlags"), SdoShapeNonSnapFlags)
        ConstantWidth = XmlTools.GetAttributeValueDouble(parent, "ConstantWidth")

    End Sub

    ''' <summary>XMLに追加</summary>
    ''' <param name="parent">親要素</param>
    Public Sub AppendXml(ByVal parent As XmlElement)
        AppendXml(parent, Nothing)
    End Sub

    ''' <summary>XMLに追加</summary>
    ''' <param name="parent">親要素</param>
    ''' <param name="args">パラメータ引数</param>
    Public Sub AppendXml(ByVal parent As XmlElement, ByVal args As SdoWriteXmlIOArgs)
        ' Writes this shape into a scratch document under an element named like parent, parses it
        ' back, then copies the root element's attributes and inner XML onto parent.
        Dim builder As New StringBuilder
        Dim writer = System.Xml.XmlWriter.Create(builder)
        writer.WriteStartDocument()
        writer.WriteStartElement(parent.Name)
        WriteXml(writer, args)
        writer.WriteEndElement()
        writer.WriteEndDocument()
        writer.Close()

        Dim document = New XmlDocument
        document.LoadXml(builder.ToString)

        ' ChildNodes(0) is the XML declaration written by WriteStartDocument, so index 1 is the
        ' written element.
        Dim node = document.ChildNodes.Item(1)
        For Each attr As XmlAttribute In node.Attributes
            parent.SetAttribute(attr.Name, attr.Value)
        Next
        ' The inner XML replaces parent's existing children, while attributes are set one by one,
        ' leaving other existing attributes in place.
        parent.InnerXml = node.InnerXml
    End Sub

    ''' <summary>XMLに書き込み</summary>
    ''' <param name="writer">出力先</param>
    ''' <param name="args">パラメータ引数</param>
    Public Sub WriteXml([writer] As XmlWriter, ByVal args As SdoWriteXmlIOArgs)
        ' XmlWriter requires attributes before child content, so WriteXmlAttribute must run before
        ' WriteXmlElement.
        WriteXmlAttribute([writer], args)
        WriteXmlElement([writer], args)
    End Sub

    ''' <summary>XMLに書き込み(属性)</summary>
    ''' <param name="writer">出力先</param>
    ''' <param name="args">パラメータ引数</param>
    Public Overridable Sub WriteXmlAttribute([writer] As XmlWriter, ByVal args As SdoWriteXmlIOArgs)
        XmlTools.WriteAttribute(writer, "Key", Key, True)
        ' ShapeType is written for code that creates the instance; LoadXml itself does not read
        ' it.
        XmlTools.WriteAttribute(writer, "ShapeType", CInt(ShapeType))
        XmlTools.WriteAttribute(writer, "LayerKey", LayerKey, True)
        XmlTools.WriteAttribute(writer, "ParentShapeKey", _parentShapeKey, True)
        XmlTools.WriteAttribute(writer, "PinType", CByte(_pinType))
        XmlTools.WriteAttribute(writer, "VertexCornerType", CByte(VertexCornerType))
        XmlTools.WriteAttribute(writer, "VertexCornerRadius", VertexCornerRadius)
        XmlTools.WriteAttribute(writer, "FloorLine", FloorLine)
        XmlTools.WriteAttribute(writer, "Width", Width)
        XmlTools.WriteAttribute(writer, "Height", Height)
        XmlTools.WriteAttribute(writer, "Radius", Radius)
        ' Only degrees are written; LoadXml recomputes the radians from them.
        XmlTools.WriteAttribute(writer, "Angle", _angle)
        XmlTools.WriteAttribute(writer, "Closed", Closed)

        XmlTools.WriteAttribute(writer, "LineDraw", LineDraw, True)
        XmlTools.WriteAttribute(writer, "LineColor", LineColor, True)
        XmlTools.WriteAttribute(writer, "LineStyle", CInt(LineStyle), True)
        ' _lineWidth is written, not the print-scaled LineWidth; the scaling goes out as the
        ' LinePrintWidth element.
        XmlTools.WriteAttribute(writer, "LineWidth", _lineWidth)
        XmlTools.WriteAttribute(writer, "LineWidthIsPixel", LineWidthIsPixel)

        XmlTools.WriteAttribute(writer, "FillDraw", FillDraw, True)
        XmlTools.WriteAttribute(writer, "FillColor", FillColor)

        XmlTools.WriteAttribute(writer, "MoveLocked", MoveLocked)
        XmlTools.WriteAttribute(writer, "SizeLocked", SizeLocked, True)
        XmlTools.WriteAttribute(writer, "AspectLocked", AspectLocked, True)
        XmlTools.WriteAttribute(writer, "GroupLocked", GroupLocked)
        XmlTools.WriteAttribute(writer, "ParentAsync", ParentAsync)
        XmlTools.WriteAttribute(writer, "NonSnapFlags", CShort(NonSnapFlags))
        XmlTools.WriteAttribute(writer, "ConstantWidth", ConstantWidth)

    End Sub

    ''' <summary>XMLに書き込み(要素)</summary>
    ''' <param name="writer">出力先</param>
    ''' <param name="args">パラメータ引数</param>
    Public Overridable Sub WriteXmlElement([writer] As XmlWriter, ByVal args As SdoWriteXmlIOArgs)
        ' Optional collections are written only when non-empty, matching LoadXml's treatment of a
        ' missing element as empty.
        If ChildShapeKeys.Count <> 0 Then
            [writer].WriteStartElement("ChildShapeKeys")
            ChildShapeKeys.WriteXml([writer], args)
            [writer].WriteEndElement()
        End If

        ' Pin and Center are always written, since LoadXml reads them without a presence check.
        [writer].WriteStartElement("Pin")
        _pin.WriteXml([writer], args)
        [writer].WriteEndElement()

        If Vertexes.Count <> 0 Then
            [writer].WriteStartElement("Vertexes")
            Vertexes.WriteXml([writer], args)
            [writer].WriteEndElement()
        End If

        If VertexesChildCount <> 0 Then
            [writer].WriteStartElement("VertexesChilds")
            For i = 0 To VertexesChildCount - 1
                [writer].WriteStartElement("Vertexes")
                VertexesChilds(i).WriteXml([writer], args)
                [writer].WriteEndElement()
            Next
            [writer].WriteEndElement()
        End If

        [writer].WriteStartElement("Center")
        Center.WriteXml([writer], args)
        [writer].WriteEndElement()

        If FunctionPoints.Count <> 0 Then
            [writer].WriteStartElement("FunctionPoints")
            FunctionPoints.WriteXml([writer], args)
            [writer].WriteEndElement()
        End If

        ' Print-width items are written only when present; LoadXml clears the list before reading.
        If _linePrintWidth.Items.Count <> 0 Then
            [writer].WriteStartElement("LinePrintWidth")
            _linePrintWidth.WriteXml([writer], args)
            [writer].WriteEndElement()
        End If

        ' Tip styles are written only when a style is set; LoadXml leaves the existing style info
        ' when the element is missing.
        If LineStartTipPointStyleInfo.LineTipPointStyle IsNot Nothing Then
            [writer].WriteStartElement("LineStartTipPointStyleInfo")
            LineStartTipPointStyleInfo.WriteXml([writer], args)
            [writer].WriteEndElement()
        End If

        If LineEndTipPointStyleInfo.LineTipPointStyle IsNot Nothing Then
            [writer].WriteStartElement("LineEndTipPointStyleInfo")
            LineEndTipPointStyleInfo.WriteXml([writer], args)
            [writer].WriteEndElement()
        End If

        '含まないのが普通なのでタグは出さない
        If LineStartTipConnectionInfo IsNot Nothing Then
            ' Written only when the connection exists; LoadXml hands a missing element to
            ' SdoLineTipConnectionInfo.FromXml as Nothing.
            [writer].WriteStartElement("LineStartTipConnectionInfo")
            LineStartTipConnectionInfo.WriteXml([writer], args)
            [writer].WriteEndElement()
        End If
        If LineEndTipConnectionInfo IsNot Nothing Then
            [writer].WriteStartElement("LineEndTipConnectionInfo")
            LineEndTipConnectionInfo.WriteXml([writer], args)
            [writer].WriteEndElement()
        End If
        ' Hatching is written only when it can hatch; otherwise LoadXml resets the pattern to
        ' none.
        If _hatching.CanHatching = True Then
            [writer].WriteStartElement("Hatching")
            _hatching.WriteXml([writer], args)
            [writer].WriteEndElement()
        End If
    End Sub

#Region " DrawShapeデリゲート "
    ''' <summary>描画デリゲート</summary>
    Public Delegate Sub [DrawShapeDelegate](ByVal shape As SdoShape, ByVal e As SdoShapeDrawArgs)
#End Region

End Class
