Imports Belnedex.DrawingObjects.DirectDXFConstants
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms
Imports Belnedex.DrawingObjects.Utilities

''' <summary>
''' DXFファイル出力クラス
''' </summary>
''' <remarks></remarks>
Public Class DirectDXFforPage
#Region "Load Public Methods"
    ''' <summary>
    ''' Raised only by Load, with a percentage: 0 before any work, each time the whole-number share
    ''' of the ENTITIES scan changes, and 100 once layers, offsets and undo records are done.
    ''' </summary>
    Public Event Progress(ByVal sender As Object, ByVal e As SdoProgressEventArgs)
#End Region
#Region "Load Public Methods"
    ''' <summary>描画オブジェクトの読込み処理を実行</summary>
    ''' <param name="page">読込み先ページオブジェクト</param>
    ''' <param name="undoBuffer">UndoBuffer</param>
    ''' <param name="layerGroupName">読込みレイヤーのグループ名</param>
    ''' <param name="layerOwnerData">OwnerData</param>
    ''' <param name="directDXF">DirectDXFオブジェクト</param>
    ''' <returns>読込みオブジェクト累計値</returns>
    ''' <remarks></remarks>
    Public Function Load(ByVal page As SdoPage, ByVal undoBuffer As SdoUndoBuffer, ByVal layerGroupName As String, ByVal layerOwnerData As Integer, ByVal directDXF As DirectDXFStream, Optional ByVal isOffset As Boolean = False, Optional ByVal offsetX As Double = 0, Optional ByVal offsetY As Double = 0) As Integer
        '<summary>読込み処理に使用するワークデータを初期化</summary>
        _loadDataLineTypes = New Dictionary(Of String, Drawing2D.DashStyle)
        ' Every Load replaces these lookup tables, so names from a previously loaded DXF never
        ' resolve against this one; the block and entity passes below read them through
        ' GetLineStyle, GetColor, GetLayerObj and LoadObjectText.
        _loadDataTextStyles = New Dictionary(Of String, DirectDXFTextStyle)
        _layersDic = New Dictionary(Of String, SdoLayer)
        _layerExDatasDic = New Dictionary(Of Integer, DirectDXFLayerDatas)
        ' Holds only the layers this call creates, not existing layers that were reused; it drives
        ' the later removal of new layers that received no shape and the undo records for added
        ' layers.
        Dim layersList As New List(Of SdoLayer)
        ' Collects every top-level shape produced from the ENTITIES section; an INSERT contributes
        ' one group, and block-definition shapes are never added. It feeds the bounding box, the
        ' optional offset, the undo records and the return value.
        Dim shapesList As New List(Of SdoShape)
        RaiseEvent Progress(Me, New SdoProgressEventArgs(0))

        '<summary>LINETYLE、TEXTSTYLE、LAYER、のデータを取得</summary>
        Dim ltypeItems As List(Of DirectDXFItem) = directDXF.Items.GetItemListOfName("LTYPE")
        ' Each list comes from a search by item name over the whole stream; the three loops below
        ' must run in this order because layers look up line types and entities need both layers
        ' and styles.
        Dim styleItemList As List(Of DirectDXFItem) = directDXF.Items.GetItemListOfName("STYLE")
        Dim layerItemList As List(Of DirectDXFItem) = directDXF.Items.GetItemListOfName("LAYER")
        '<summary>線種名の読込み準備</summary>
        For Each dxfItem As DirectDXFItem In ltypeItems
            ' Code 2 is the table entry name; when the same name appears twice only the first
            ' LTYPE entry is classified, because later duplicates fail the ContainsKey test.
            Dim nameValue As String = dxfItem.Values.GetData(2)
            If _loadDataLineTypes.ContainsKey(nameValue) = False Then
                ' Code 73 is the number of dash elements; the pattern is classified by that count
                ' alone, plus one length comparison for two-element patterns. Val yields 0 for a
                ' missing code, which lands on Solid.
                Dim valuePattern As Double = Val(dxfItem.Values.GetData(73))
                Select Case valuePattern
                    Case 2
                        ' With two elements the magnitudes of the first and second code 49 lengths
                        ' decide: DASHED written by AddLtypeDashed has 0.5 and -0.25, so 0.5 >
                        ' 0.25 gives Dash; DOT has 0.0 and -0.25, so 0 is not greater and it
                        ' becomes Dot.
                        If Math.Abs(Val(dxfItem.Values.GetData(49, 0))) > Math.Abs(Val(dxfItem.Values.GetData(49, 1))) Then
                            _loadDataLineTypes.Add(nameValue, Drawing2D.DashStyle.Dash)
                        Else
                            _loadDataLineTypes.Add(nameValue, Drawing2D.DashStyle.Dot)
                        End If
                    ' Four elements give DashDot and six or more give DashDotDot, which are the
                    ' counts AddLtypeDashDot and AddLtypeDivide write, so line types appended by
                    ' Append read back as the same DashStyle.
                    Case 4
                        _loadDataLineTypes.Add(nameValue, Drawing2D.DashStyle.DashDot)
                    Case Is >= 6
                        _loadDataLineTypes.Add(nameValue, Drawing2D.DashStyle.DashDotDot)
                    ' Counts of 0, 1, 3 and 5 have no matching style here and are treated as
                    ' Solid.
                    Case Else
                        _loadDataLineTypes.Add(nameValue, Drawing2D.DashStyle.Solid)
                End Select
            End If
        Next
        '<summary>LAYERの読込み準備</summary>
        For Each dxfItem As DirectDXFItem In layerItemList
            ' The colour number is taken as an integer; a missing code 62 is passed to
            ' ConvertValue.ToInt as an empty string.
            Dim nameValue As String = dxfItem.Values.GetData(2)
            Dim colorNoValue As Integer = ConvertValue.ToInt(dxfItem.Values.GetData(62))
            ' Bit 1 of code 70 is tested on the layer flags; only entries with that bit clear and
            ' a colour number of zero or more are imported.
            Dim flagValue As Integer = ConvertValue.ToInt(dxfItem.Values.GetData(70))
            ' Layers failing this test never enter _layersDic, so GetLayerObj returns Nothing for
            ' their entities and those entities are skipped in both the block and entity passes.
            If colorNoValue >= 0 AndAlso (flagValue And 1) = 0 Then
                ' The layer's line type name from code 6 is looked up exactly as written; a name
                ' not defined in the LTYPE table, or an empty one, falls back to Solid.
                Dim lineTypeValue As String = dxfItem.Values.GetData(6)
                Dim layerExDatas As New DirectDXFLayerDatas
                If _loadDataLineTypes.ContainsKey(lineTypeValue) = True Then
                    layerExDatas.LineStyle = _loadDataLineTypes(lineTypeValue)
                Else
                    layerExDatas.LineStyle = Drawing2D.DashStyle.Solid
                End If
                ' The raw integer is assigned straight to the enum and converted to a drawing
                ' colour by CadColor.GetColor; this resolved colour is what BYLAYER entities on
                ' the layer receive.
                Dim colorIndex As CadColor.ColorIndexes = colorNoValue
                layerExDatas.Color = CadColor.GetColor(colorIndex)

                ' An existing page layer with the same text is reused instead of creating a
                ' duplicate; the second argument is passed through to ItemOfText unchanged.
                Dim layerObj As SdoLayer = page.Layers.ItemOfText(nameValue, True)
                If (layerObj Is Nothing) Then
                    'レイヤーが存在しない場合、新規作成
                    layerObj = page.Layers.Add(nameValue)
                    ' A new layer is tagged with the caller's group name and owner data, made
                    ' visible, enabled and set as background, and is remembered in layersList so
                    ' it can be removed again if nothing lands on it.
                    layerObj.GroupName = layerGroupName
                    layerObj.Visible = True
                    layerObj.Enabled = True
                    layerObj.Background = True
                    layerObj.OwnerData = layerOwnerData
                    layersList.Add(layerObj)
                Else
                    '同名レイヤーがいた場合、上書き
                    layerObj.Visible = True
                    ' A reused layer keeps its own Enabled and Background settings; only
                    ' visibility, group name and owner data are overwritten before its current
                    ' shapes are cleared.
                    layerObj.GroupName = layerGroupName
                    layerObj.OwnerData = layerOwnerData

                    'テキストが一致するレイヤー上の図形を削除する
                    '２つの図形に属する１つの図形は必ず１つの一番上の親図形が存在する
                    Dim topmostShapes As New SdoShapeKeyList
                    '重複を取り除く為、一旦、リストに入れる
                    Dim shape As SdoShape = page.Shapes.Last
                    ' Walks the page shapes from last to first via Previous; for each shape on
                    ' this layer its topmost ancestor is taken, so a group containing any shape on
                    ' the layer is deleted as a whole.
                    Do While shape IsNot Nothing
                        If shape.LayerKey = layerObj.Key Then
                            ' Several children of one group can share the layer, so the topmost
                            ' key is checked against topmostShapes; without it the same group
                            ' would be registered in undo and removed more than once.
                            Dim tmpShape As SdoShape = shape.TopMost
                            If topmostShapes.Contains(tmpShape.Key) = False Then
                                ' The delete is registered in the undo buffer, when one is given,
                                ' before the shape is actually removed, so the buffer still sees
                                ' the shape as it was.
                                undoBuffer?.AddShape(SdoUndoActionTypes.Delete, _
                                                     tmpShape.Key, True, False)
                                topmostShapes.Add(tmpShape.Key)
                            End If
                        End If
                        shape = page.Shapes.Previous(shape)
                    Loop
                    ' Removal happens only after the backward walk has finished, so the Previous
                    ' chain is never followed through a shape that was already taken out of the
                    ' collection.
                    For Each tmpShapeKey As Integer In topmostShapes
                        page.Shapes.Remove(tmpShapeKey, True)
                    Next
                End If
                ' Two DXF layers with the same name map to the first page layer stored here; the
                ' extra data is keyed by layer key, so the first entry for a key also wins.
                If _layersDic.ContainsKey(nameValue) = False Then
                    _layersDic.Add(nameValue, layerObj)
                End If
                If _layerExDatasDic.ContainsKey(layerObj.Key) = False Then
                    _layerExDatasDic.Add(layerObj.Key, layerExDatas)
                End If
            End If
        Next

        '<summary>文字スタイルの読込み準備</summary>
        For Each dxfItem As DirectDXFItem In styleItemList
            ' A new style record is built per item but only kept for the first occurrence of each
            ' name.
            Dim styleExDatas As New DirectDXFTextStyle
            Dim nameValue As String = dxfItem.Values.GetData(2)
            If _loadDataTextStyles.ContainsKey(nameValue) = False Then
                styleExDatas.StyleName = nameValue
                ' Code 50 is kept as an integer; LoadObjectMText assigns it directly as the shape
                ' angle when the MTEXT takes its direction from the style.
                styleExDatas.Angle = ConvertValue.ToInt(dxfItem.Values.GetData(50))
                ' The flag byte from code 70 is kept so LoadObjectText can test its 4 bit to
                ' choose vertical orientation.
                styleExDatas.StandardFlagBitCode = ConvertValue.ToByte(dxfItem.Values.GetData(70))
                _loadDataTextStyles.Add(nameValue, styleExDatas)
            End If
        Next

        ' Blocks are built before the entity pass because INSERT entities copy shapes out of this
        ' dictionary, and after the layer loop because block entities need _layersDic and
        ' _layerExDatasDic.
        Dim blockShapesDic As Dictionary(Of String, SdoShapeCollection) = GetBlockShapes(page, directDXF)
        ' Despite its name this set records layers that received at least one loaded entity; only
        ' its keys are used, the values stay Nothing.
        Dim emptyLayersDic As New Dictionary(Of SdoLayer, String)
        '===ENTITIESセクションのオブジェクトをロード
        Dim workProgress As Integer = 0
        ' Finds the SECTION item whose code 2 is ENTITIES; when the file has none the entity pass
        ' is skipped and all newly created layers are removed below as empty.
        Dim itemsEntitiesIndex As Integer = GetSectionItemStartIndex(directDXF.Items, "SECTION", "ENTITIES")

        If itemsEntitiesIndex >= 0 Then
            ' Items are visited in file order from just after the section header; the ENDSEC case
            ' ends the loop.
            For i As Integer = itemsEntitiesIndex + 1 To directDXF.Items.Count
                Dim dxfItem As DirectDXFItem = directDXF.Items(i)
                ' Progress is the position over the item count, not over entities only: item 250
                ' of 1000 reports 25, and the event fires only when that whole number changes.
                Dim tmpProgress As Integer = Convert.ToInt32(CDbl(i) / CDbl(directDXF.Items.Count) * 100)
                If tmpProgress <> workProgress Then
                    workProgress = tmpProgress
                    RaiseEvent Progress(Me, New SdoProgressEventArgs(tmpProgress))
                End If
                ' Every item in the section goes to LoadObject, including VERTEX and SEQEND items
                ' that follow a POLYLINE; those hit the unsupported branch there and are not
                ' loaded on their own.
                Select Case dxfItem.Name
                    Case "ENDSEC"
                        Exit For
                    Case Else
                        ' Only items whose code 67 converts to 0 are loaded, so paper-space
                        ' entities flagged with 67 = 1 are left out.
                        If ConvertValue.ToInt(dxfItem.Values.GetData(67)) = 0 Then
                            'レイヤーを取得
                            Dim layerObj As SdoLayer = GetLayerObj(dxfItem.Values.GetData(8))
                            If layerObj IsNot Nothing Then
                                ' Every layer stored in _layersDic has an entry here, because both
                                ' dictionaries are filled for the same layer in the layer loop.
                                Dim layerExDatas As DirectDXFLayerDatas = _layerExDatasDic(layerObj.Key)
                                'LINETYPE
                                Dim lineTypeName As String = UCase(dxfItem.Values.GetData(6))
                                If Len(lineTypeName) = 0 Then
                                    lineTypeName = "BYLAYER"
                                End If
                                '<summary>色(No)の読込み</summary>
                                Dim colorNoValue As String = dxfItem.Values.GetData(62)
                                ' A missing code 62 means the colour comes from the layer; any
                                ' given number, including BYBLOCK's, is passed on for GetColor to
                                ' resolve.
                                Dim colorIndexValue As CadColor.ColorIndexes = CadColor.ColorIndexes.BlackOrWhite
                                If colorNoValue.Length = 0 Then
                                    colorIndexValue = CadColor.ColorIndexes.BYLAYER
                                Else
                                    colorIndexValue = ConvertValue.ToInt(colorNoValue)
                                End If
                                ' A True result marks the layer as used even when the worker
                                ' created nothing, for example a TEXT with an empty string or an
                                ' INSERT of an unknown block, so such a layer survives the cleanup
                                ' below.
                                If LoadObject(page, layerObj, layerExDatas, page.Shapes, shapesList, directDXF, dxfItem, lineTypeName, colorIndexValue, blockShapesDic, Nothing) = True Then
                                    '<summary>読込み空レイヤー情報を更新</summary>
                                    If emptyLayersDic.ContainsKey(layerObj) = False Then
                                        emptyLayersDic.Add(layerObj, Nothing)
                                    End If
                                End If
                            End If
                        End If
                End Select
            Next
        End If
        ' Runs backwards so RemoveAt does not shift entries still to be visited; only layers
        ' created by this call and not marked as used are removed, while reused layers stay even
        ' when empty.
        For i As Integer = layersList.Count - 1 To 0 Step -1
            Dim layerObj As SdoLayer = layersList(i)
            If emptyLayersDic.ContainsKey(layerObj) = False Then
                ' The layer is removed from both the page and layersList, so the undo records
                ' below cover only layers that still exist.
                page.Layers.Remove(layerObj)
                layersList.RemoveAt(i)
            End If
        Next
        ' The line-type table is released here; GetLineStyle reads it, so LoadObject and
        ' GetBlockShapes must not run after this point without a new Load.
        _loadDataLineTypes = Nothing

        '図形の最大最小座標取得
        Dim shapesRaengeRect As New SdoRectRegion
        ' InitMaxMin prepares the region so AddMaxMin can grow it; only shapes without a parent
        ' contribute, which covers the INSERT groups but not their members twice.
        shapesRaengeRect.InitMaxMin()
        For Each shape As SdoShape In shapesList
            ' A ParentShapeKey of -1 marks a top-level shape; children already lie inside their
            ' group's region.
            If shape.ParentShapeKey = -1 Then
                shapesRaengeRect.AddMaxMin(shape.RectRegion)
            End If
        Next
        ' With isOffset the whole import is shifted so the region's X1, Y1 corner lands on
        ' offsetX, offsetY: a region starting at (120, 40) with an offset of (0, 0) moves every
        ' top-level shape by (-120, -40).
        If isOffset = True Then
            '図形を左上座標に移動
            For Each shape As SdoShape In shapesList
                If shape.ParentShapeKey = -1 Then
                    ' Each top-level shape is moved and refreshed; children are expected to follow
                    ' their group.
                    shape.MoveOffset(offsetX - shapesRaengeRect.X1, offsetY - shapesRaengeRect.Y1)
                    shape.Refresh()
                End If
            Next
        End If

        ' Undo records are written only after empty-layer removal and the offset, so they describe
        ' the layers and shapes as they finally stand on the page.
        If undoBuffer IsNot Nothing Then
            'レイヤーの追加をアンドゥバッファに記憶
            For Each layerObj As SdoLayer In layersList
                undoBuffer.AddLayer(SdoUndoActionTypes.Add, layerObj)
            Next
            '図形の追加をアンドゥバッファに記憶
            For Each shape As SdoShape In shapesList
                ' Only top-level shapes are registered, matching the way deleted groups were
                ' registered through their topmost ancestor.
                If shape.ParentShapeKey = -1 Then
                    undoBuffer.AddShape(SdoUndoActionTypes.Add, _
                                        shape.Key, True, False)
                End If
            Next
        End If

        RaiseEvent Progress(Me, New SdoProgressEventArgs(100))

        ' The count includes every top-level shape from ENTITIES, so an INSERT counts once
        ' whatever its block contains, and block-definition shapes are never counted.
        Return shapesList.Count
    End Function

    ''' <summary>ブロック内オブジェクトの読込み処理を実行</summary>
    ''' <param name="page"></param>
    ''' <param name="directDXF"></param>
    ''' <returns>ブロック名のキーにSdoShapeCollection Objectのペアディクショナリを返す</returns>
    Protected Function GetBlockShapes(ByVal page As SdoPage, ByVal directDXF As DirectDXFStream) As Dictionary(Of String, SdoShapeCollection)
        ' Maps each BLOCK name to shapes held in a separate SdoShapeCollection of the page rather
        ' than in page.Shapes; LoadObjectInsert copies from these into the target collection.
        Dim blockShapesDic As New Dictionary(Of String, SdoShapeCollection)
        ' Blocks are processed in file order, so an INSERT inside a block finds a nested block
        ' only if that block was defined earlier; otherwise LoadObjectInsert finds no entry and
        ' skips it.
        For Each blockIndex As Integer In directDXF.Items.GetIndexListOfName("BLOCK")
            Dim blockItem As DirectDXFItem = directDXF.Items(blockIndex)
            Dim blockName As String = blockItem.Values.GetData(2)
            ' A fresh collection per block keeps each block's shapes apart from the page and from
            ' other blocks.
            Dim shapes As New SdoShapeCollection(page)
            ' Items after the BLOCK header are read until ENDBLK; a missing ENDBLK lets the scan
            ' run to the end of the stream.
            For i As Integer = blockIndex + 1 To directDXF.Items.Count - 1
                Dim dxfItem As DirectDXFItem = directDXF.Items(i)
                If dxfItem.Name = "ENDBLK" Then
                    Exit For
                Else
                    'レイヤーを取得
                    Dim layerObj As SdoLayer = GetLayerObj(dxfItem.Values.GetData(8))
                    ' Entities on layers that are off, frozen or undefined find no layer and are
                    ' left out of the block.
                    If layerObj IsNot Nothing Then
                        Dim layerExDatas As DirectDXFLayerDatas = _layerExDatasDic(layerObj.Key)
                        'LINETYPE
                        Dim lineTypeName As String = UCase(dxfItem.Values.GetData(6))
                        ' The same normalisation as the entity pass: upper-case name, empty
                        ' meaning BYLAYER.
                        If Len(lineTypeName) = 0 Then
                            lineTypeName = "BYLAYER"
                        End If
                        '<summary>色(No)の読込み</summary>
                        Dim colorNoValue As String = dxfItem.Values.GetData(62)
                        ' A missing code 62 becomes BYLAYER; otherwise the number, including
                        ' BYBLOCK's, is passed through.
                        Dim colorIndexValue As CadColor.ColorIndexes = CadColor.ColorIndexes.BlackOrWhite
                        If Len(colorNoValue) = 0 Then
                            colorIndexValue = CadColor.ColorIndexes.BYLAYER
                        Else
                            colorIndexValue = ConvertValue.ToInt(colorNoValue)
                        End If
                        ' The block name is passed so GetLineStyle and GetColor use their block
                        ' rules, and addedShapeList is Nothing so block members are not counted as
                        ' loaded shapes.
                        LoadObject(page, layerObj, layerExDatas, shapes, Nothing, directDXF, dxfItem, lineTypeName, colorIndexValue, blockShapesDic, blockName)
                    End If
                End If
            Next
            ' The count is used as a Boolean, so only non-empty blocks are registered; an INSERT
            ' of an empty block then finds nothing and creates nothing.
            If shapes.Count Then
                '基準点の取得
                Dim basePoint As New SdoPoint(Val(blockItem.Values.GetData(10)), Val(blockItem.Values.GetData(20)))
                ' Codes 10 and 20 are the block base point; top-level members are shifted by its
                ' negative so the base sits at the origin, which is where LoadObjectInsert
                ' mirrors, scales and rotates.
                For Each s As SdoShape In shapes
                    If s.ParentShape Is Nothing Then
                        ' With a base point of (10, 5), a line from (12, 5) to (20, 5) becomes (2,
                        ' 0) to (10, 0), and an INSERT at (100, 50) later moves it to (102, 50) to
                        ' (110, 50).
                        s.MoveOffset(-basePoint.X, -basePoint.Y)
                        s.Refresh()
                    End If
                Next
                ' The block is keyed by its name exactly as written in code 2, which is how
                ' LoadObjectInsert looks it up.
                blockShapesDic.Add(blockName, shapes)
            End If
        Next
        Return blockShapesDic
    End Function


    ''' <summary>DXFアイテムを図形として読込む</summary>
    ''' <param name="page">読込む図面オブジェクト</param>
    ''' <param name="layerObj">設定するレイヤーオブジェクト</param>
    ''' <param name="layerExDatas">設定するレイヤーの拡張情報</param>
    ''' <param name="shapes">追加先図形コレクション</param>
    ''' <param name="addedShapeList">追加を記憶するリスト</param>
    ''' <param name="dxfStream">読込むDXFストリーム</param>
    ''' <param name="dxfItem">読込むアイテム</param>
    ''' <param name="lineTypeName">読込むアイテムのライン種別名</param>
    ''' <param name="parentBlockName">親ブロック名</param>
    ''' <returns>読込む事が出来た場合にTrueを返す</returns>
    ''' <remarks></remarks>
    Protected Function LoadObject(ByVal page As SdoPage, _
                                  ByVal layerObj As SdoLayer, _
                                  ByVal layerExDatas As DirectDXFLayerDatas, _
                                  ByVal shapes As SdoShapeCollection, _
                                  ByVal addedShapeList As List(Of SdoShape), _
                                  ByVal dxfStream As DirectDXFStream, _
                                  ByVal dxfItem As DirectDXFItem, _
                                  ByVal lineTypeName As String, _
                                  ByVal colorIndex As CadColor.ColorIndexes,
                                  ByVal blockShapesDic As Dictionary(Of String, SdoShapeCollection), _
                                  ByVal parentBlockName As String _
                                 ) As Boolean
        ' Stays True for every entity type that has a worker below, whether or not that worker
        ' actually adds a shape.
        Dim loadSuccess As Boolean = True
        '<summary>非表示オブジェクトは読込まない</summary>
        If ConvertValue.ToInt(dxfItem.Values.GetData(60)) = 1 Then
            ' Entities whose code 60 converts to 1 are skipped and return False, so they neither
            ' create shapes nor mark their layer as used.
            Return False
        End If
        '線種・色等を取得
        Dim lineStyle As Drawing2D.DashStyle = GetLineStyle(page, _
                                                            layerObj, _
                                                            layerExDatas, _
                                                            dxfStream, _
                                                            dxfItem, _
                                                            lineTypeName, _
                                                            parentBlockName)

        ' Line style and colour are resolved once here for all workers; INSERT ignores these two
        ' values and resolves its own from the INSERT item.
        Dim color As Color = GetColor(page, _
                                      layerObj, _
                                      layerExDatas, _
                                      dxfStream, _
                                      dxfItem, _
                                      colorIndex, _
                                      parentBlockName)

        ' Dispatch is by the exact item name, so only upper-case entity names are recognised.
        Select Case dxfItem.Name
            Case "LINE"
                LoadObjectLine(layerObj, shapes, addedShapeList, dxfItem, lineStyle, color)

            Case "POLYLINE"
                LoadObjectPolyline(layerObj, shapes, addedShapeList, dxfStream.Items, dxfItem, lineStyle, color)

            Case "LWPOLYLINE"
                LoadObjectLWPolyline(layerObj, shapes, addedShapeList, dxfItem, lineStyle, color)

            Case "SPLINE"
                LoadObjectSpline(layerObj, shapes, addedShapeList, dxfItem, lineStyle, color)
            ' INSERT receives the raw line type name and colour index rather than the resolved
            ' values, because it resolves them again for the group it creates.
            Case "INSERT"
                LoadObjectInsert(page, layerObj, layerExDatas, shapes, addedShapeList, dxfStream, dxfItem, lineTypeName, colorIndex, blockShapesDic, parentBlockName)

            Case "ARC"
                LoadObjectArc(layerObj, shapes, addedShapeList, dxfItem, lineStyle, color)

            Case "CIRCLE"
                LoadObjectCircle(layerObj, shapes, addedShapeList, dxfItem, lineStyle, color)

            Case "TEXT"
                LoadObjectText(layerObj, shapes, addedShapeList, dxfItem, lineStyle, color)

            Case "MTEXT"
                LoadObjectMText(layerObj, shapes, addedShapeList, dxfItem, lineStyle, color)

            Case "IMAGE"
                LoadObjectImage(layerObj, shapes, addedShapeList, dxfStream, dxfItem, lineStyle, color)

            Case "ELLIPSE"
                LoadObjectEllipse(layerObj, shapes, addedShapeList, dxfItem, lineStyle, color)

            ' Any other name, such as VERTEX, SEQEND or types without a loader, is reported as not
            ' loaded so the caller does not count the layer as used.
            Case Else
                '未対応図形
                loadSuccess = False
        End Select
        ' The result only says whether the type is supported and visible, not whether a shape was
        ' actually added.
        Return loadSuccess
    End Function

    ''' <summary>
    ''' 線のスタイルを返す
    ''' </summary>
    ''' <param name="page"></param>
    ''' <param name="layerObj"></param>
    ''' <param name="layerExDatas"></param>
    ''' <param name="directDXF"></param>
    ''' <param name="directDXFItem"></param>
    ''' <param name="lineTypeName"></param>
    ''' <param name="parentBlockName"></param>
    ''' <returns></returns>
    Protected Function GetLineStyle(ByVal page As SdoPage, _
                          ByVal layerObj As SdoLayer, _
                          ByVal layerExDatas As DirectDXFLayerDatas, _
                          ByVal directDXF As DirectDXFStream, _
                          ByVal directDXFItem As DirectDXFItem, _
                          ByVal lineTypeName As String, _
                          ByVal parentBlockName As String _
                          ) As Drawing2D.DashStyle

        ' Solid is the fallback whenever no rule below yields a style.
        Dim lineStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid
        ' A parent block name means the item is a block member being loaded by GetBlockShapes;
        ' otherwise it is a top-level entity or an INSERT being styled.
        If parentBlockName IsNot Nothing Then
            ' The item's own code 6 is read again with the same rules as the caller, upper-case
            ' with empty meaning BYLAYER.
            Dim blockLineTypeName As String = GetBlockLineTypeName(directDXFItem)
            Select Case blockLineTypeName
                Case "BYBLOCK"
                    ' A BYBLOCK member takes the layer style only when the caller passed BYLAYER;
                    ' otherwise the name is looked up in the LTYPE table.
                    If lineTypeName = "BYLAYER" Then
                        lineStyle = layerExDatas.LineStyle
                    Else
                        If _loadDataLineTypes.ContainsKey(blockLineTypeName) = True Then
                            lineStyle = _loadDataLineTypes(blockLineTypeName)
                        Else
                            lineStyle = Drawing2D.DashStyle.Solid
                        End If
                    End If
                ' A BYLAYER member uses the line style of the layer named in its own code 8,
                ' except that layer "0" or an unknown layer falls back to the layer data passed
                ' in.
                Case "BYLAYER"
                    Dim parentLayerObj As SdoLayer = GetLayerObj(directDXFItem.Values.GetData(8))
                    ' OrElse stops before reading Text when no layer was found.
                    If parentLayerObj Is Nothing OrElse parentLayerObj.Text = "0" Then
                        lineStyle = layerExDatas.LineStyle
                    Else
                        lineStyle = _layerExDatasDic(parentLayerObj.Key).LineStyle
                    End If
                ' Any other name is looked up in the LTYPE table, with Solid for names the file
                ' does not define.
                Case Else
                    If _loadDataLineTypes.ContainsKey(blockLineTypeName) = True Then
                        lineStyle = _loadDataLineTypes(blockLineTypeName)
                    Else
                        lineStyle = Drawing2D.DashStyle.Solid
                    End If
            End Select
        Else
            ' Outside a block there is no enclosing block style, so BYBLOCK gives Solid, BYLAYER
            ' gives the layer's style and any other name is looked up in the LTYPE table.
            Select Case lineTypeName
                Case "BYBLOCK"
                    lineStyle = Drawing2D.DashStyle.Solid

                Case "BYLAYER"
                    lineStyle = layerExDatas.LineStyle

                Case Else
                    If _loadDataLineTypes.ContainsKey(lineTypeName) = True Then
                        lineStyle = _loadDataLineTypes(lineTypeName)
                    Else
                        lineStyle = Drawing2D.DashStyle.Solid
                    End If
            End Select
        End If
        Return lineStyle
    End Function

    ''' <summary>
    ''' 色を返す
    ''' </summary>
    ''' <param name="page"></param>
    ''' <param name="layerObj"></param>
    ''' <param name="layerExDatas"></param>
    ''' <param name="directDXF"></param>
    ''' <param name="directDXFItem"></param>
    ''' <param name="colorIndex"></param>
    ''' <param name="parentBlockName"></param>
    ''' <returns></returns>
    Protected Function GetColor(ByVal page As SdoPage, _
                                ByVal layerObj As SdoLayer, _
                                ByVal layerExDatas As DirectDXFLayerDatas, _
                                ByVal directDXF As DirectDXFStream, _
                                ByVal directDXFItem As DirectDXFItem, _
                                ByVal colorIndex As CadColor.ColorIndexes, _
                                ByVal parentBlockName As String _
                               ) As Color

        ' Color.Empty is only a starting value; every branch below assigns a colour.
        Dim color As Color = Color.Empty
        ' The same split as GetLineStyle: block members use the block rules, top-level entities
        ' and INSERT groups use the plain rules.
        If parentBlockName IsNot Nothing Then
            ' The member's own code 62 is re-read, with a missing code meaning BYLAYER.
            Dim colorIndexValue As CadColor.ColorIndexes = GetBlockColorIndex(directDXFItem)
            Select Case colorIndexValue
                Case CadColor.ColorIndexes.BYBLOCK
                    ' A BYBLOCK member takes the layer colour when the caller's index is BYLAYER;
                    ' otherwise CadColor.GetColor is asked for the BYBLOCK index itself.
                    If colorIndex = CadColor.ColorIndexes.BYLAYER Then
                        color = layerExDatas.Color
                    Else
                        color = CadColor.GetColor(colorIndexValue)
                    End If
                Case CadColor.ColorIndexes.BYLAYER
                    Dim parentLayerObj As SdoLayer = GetLayerObj(directDXFItem.Values.GetData(8))
                    ' As with line styles, layer "0" or an unknown layer falls back to the passed
                    ' layer data; any other named layer supplies its own resolved colour.
                    If parentLayerObj Is Nothing OrElse parentLayerObj.Text = "0" Then
                        color = layerExDatas.Color
                    Else
                        color = _layerExDatasDic(parentLayerObj.Key).Color
                    End If
                Case Else
                    color = CadColor.GetColor(colorIndexValue)
            End Select
        Else
            ' Top-level rules: BYBLOCK has no enclosing block and becomes black, BYLAYER takes the
            ' layer colour, and any other index is converted by CadColor.GetColor.
            Select Case colorIndex
                Case CadColor.ColorIndexes.BYBLOCK
                    color = Color.Black
                Case CadColor.ColorIndexes.BYLAYER
                    color = layerExDatas.Color
                Case Else
                    color = CadColor.GetColor(colorIndex)
            End Select
        End If
        Return color
    End Function
#Region "LoadObject Worker Meyhods"
    ''' <summary>レイヤーオブジェクトを取得</summary>
    ''' <param name="layerName">取得するレイヤー名</param>
    ''' <returns>取得されたレイヤーオブジェクト</returns>
    ''' <remarks></remarks>
    Protected Function GetLayerObj(ByVal layerName As String) As SdoLayer
        ' Returns Nothing for names not stored by Load, that is undefined, off or frozen layers;
        ' every caller treats Nothing as a reason to skip the entity.
        Dim layerObj As SdoLayer = Nothing
        ' Control characters in the name are replaced with "□" before the dictionary lookup.
        layerName = TextTools.ReplaceControlChars(layerName, "□")
        If _layersDic.ContainsKey(layerName) Then
            layerObj = _layersDic(layerName)
        End If
        Return layerObj
    End Function

    ''' <summary>
    ''' 図形のライン種別名を返す
    ''' </summary>
    ''' <param name="item"></param>
    ''' <returns></returns>
    Protected Function GetBlockLineTypeName(ByVal item As DirectDXFItem) As String
        ' Normalises code 6 the same way Load and GetBlockShapes do, so the Select Case in
        ' GetLineStyle compares like with like.
        Dim lineTypeName As String = ""
        lineTypeName = UCase(item.Values.GetData(6))
        If Len(lineTypeName) = 0 Then
            lineTypeName = "BYLAYER"
        End If
        Return lineTypeName
    End Function

    ''' <summary>ブロック内の色No字を返す</summary>
    ''' <param name="item"></param>
    ''' <returns>ブロック内の場合のColorIndexsを返す</returns>
    Protected Function GetBlockColorIndex(ByVal item As DirectDXFItem) As CadColor.ColorIndexes
        ' The BYBLOCK starting value is always overwritten by one of the two branches below.
        Dim colorIndexValue As CadColor.ColorIndexes = CadColor.ColorIndexes.BYBLOCK
        Dim colorNoValue As String = item.Values.GetData(62)
        ' A missing code 62 means the colour comes from the layer.
        If Len(colorNoValue) = 0 Then
            colorIndexValue = CadColor.ColorIndexes.BYLAYER
        Else
            ' Any given number is cast straight to the enum, so values without a named member
            ' still reach CadColor.GetColor unchanged.
            colorIndexValue = ConvertValue.ToInt(colorNoValue)
        End If
        Return colorIndexValue
    End Function
#End Region

#Region "LoadObject... Mehods"
    ''' <summary>LINE図形の読込み</summary>
    ''' <param name="layerObj">設定するレイヤーオブジェクト</param>
    ''' <param name="shapes">追加先の図形コレクション</param>
    ''' <param name="addedShapeList">追加を記憶するリスト</param>
    ''' <param name="dxfItem">読込むアイテムオブジェクト</param>
    ''' <param name="lineStyle">線のスタイル</param>
    ''' <param name="color">線の色</param>
    ''' <remarks></remarks>
    Protected Sub LoadObjectLine(ByVal layerObj As SdoLayer, _
                                 ByVal shapes As SdoShapeCollection, _
                                 ByVal addedShapeList As List(Of SdoShape), _
                                 ByVal dxfItem As DirectDXFItem, _
                                 ByVal lineStyle As Drawing2D.DashStyle, _
                                 ByVal color As Color _
                                )

        ' Val turns a missing or non-numeric code into 0, so a LINE without an end point is drawn
        ' to the origin; Z values are not read.
        Dim sX As Double = Val(dxfItem.Values.GetData(10))
        Dim sY As Double = Val(dxfItem.Values.GetData(20))
        Dim eX As Double = Val(dxfItem.Values.GetData(11))
        Dim eY As Double = Val(dxfItem.Values.GetData(21))

        ' The line is created directly on the layer key; style and colour are set afterwards and
        ' made effective by Refresh.
        Dim shape As SdoShape = shapes.AddLine(sX, sY, eX, eY, layerObj.Key)
        shape.LineStyle = lineStyle
        shape.LineColor = color
        ' Every loader in this class sets the same non-snap flags before Refresh.
        shape.NonSnapFlags = SdoShapeNonSnapFlags.All
        shape.Refresh()

        ' Block definitions pass Nothing here, so only entity-section shapes are counted and
        ' registered in undo.
        If addedShapeList IsNot Nothing Then
            addedShapeList.Add(shape)
        End If
    End Sub

    ''' <summary>POLYLINE図形の読込み</summary>
    ''' <param name="layerObj">設定するレイヤーオブジェクト</param>
    ''' <param name="shapes">追加先の図形コレクション</param>
    ''' <param name="addedShapeList">追加を記憶するリスト</param>
    ''' <param name="dxfItems">読込むDXFアイテムオブジェクト</param>
    ''' <param name="dxfItem">読込むアイテムオブジェクト</param>
    ''' <param name="lineStyle">線のスタイル</param>
    ''' <param name="color">線の色</param>
    ''' <remarks></remarks>
    Protected Sub LoadObjectPolyline(ByVal layerObj As SdoLayer, _
                                     ByVal shapes As SdoShapeCollection, _
                                     ByVal addedShapeList As List(Of SdoShape), _
                                     ByVal dxfItems As DirectDXFStreamItems, _
                                     ByVal dxfItem As DirectDXFItem, _
                                     ByVal lineStyle As Drawing2D.DashStyle, _
                                     ByVal color As Color _
                                    )
        ' Bit 1 of code 70 marks a closed POLYLINE.
        Dim flag As Boolean = ((ConvertValue.ToInt(dxfItem.Values.GetData(70)) And 1) <> 0)

        ' The polyline header carries no vertex data; the vertices are the separate items that
        ' follow it in the stream.
        Dim shape As SdoShape = shapes.AddPolyline(layerObj.Key)
        shape.LineStyle = lineStyle
        shape.LineColor = color
        shape.Closed = flag

        ' The header's position is found by reference in the stream, and every following item up
        ' to SEQEND is read as a vertex.
        Dim startIndex As Integer = dxfItems.IndexOf(dxfItem)
        For i As Integer = startIndex + 1 To dxfItems.Count - 1
            Dim item As DirectDXFItem = dxfItems.Item(i)
            ' A missing SEQEND lets the scan run to the end of the stream and read every later
            ' item as a vertex.
            If item.Name = "SEQEND" Then
                Exit For
            Else
                ' Only codes 10 and 20 of each vertex are used; per-vertex bulge and widths of
                ' old-style polylines are not read.
                Dim pX As Double = Val(item.Values.GetData(10))
                Dim pY As Double = Val(item.Values.GetData(20))
                shape.Vertexes.Add(pX, pY)
            End If
        Next

        shape.NonSnapFlags = SdoShapeNonSnapFlags.All
        shape.Refresh()
        If addedShapeList IsNot Nothing Then
            addedShapeList.Add(shape)
        End If
    End Sub

    ''' <summary>LWPOLYLINE図形の読込み</summary>
    ''' <param name="layerObj">設定するレイヤーオブジェクト</param>
    ''' <param name="shapes">追加先の図形コレクション</param>
    ''' <param name="addedShapeList">追加を記憶するリスト</param>
    ''' <param name="dxfItem">読込むアイテムオブジェクト</param>
    ''' <param name="lineStyle">線のスタイル</param>
    ''' <param name="color">線の色</param>
    ''' <remarks></remarks>
    Protected Sub LoadObjectLWPolyline(ByVal layerObj As SdoLayer, _
                                       ByVal shapes As SdoShapeCollection, _
                                       ByVal addedShapeList As List(Of SdoShape), _
                                       ByVal dxfItem As DirectDXFItem, _
                                       ByVal lineStyle As Drawing2D.DashStyle, _
                                       ByVal color As Color _
                                      )

        Dim valueNum As Integer = ConvertValue.ToInt(dxfItem.Values.GetData(90))
        ' Bit 1 of code 70 marks a closed LWPOLYLINE; it is applied only when the polyline is kept
        ' as a single shape.
        Dim flagValue As Boolean = (ConvertValue.ToInt(dxfItem.Values.GetData(70)) And 1) <> 0
        ' Code 43 is the constant width; it seeds both widths of every vertex so that only
        ' explicit per-vertex codes 40 and 41 can differ from it.
        Dim totalWidthValue As Single = ConvertValue.ToSingle(dxfItem.Values.GetData(43))

        ' LWPOLYLINE keeps all vertices inside one item as repeated group codes, so they are
        ' rebuilt here in the order the codes appear.
        Dim lwPolylineVertexes As New List(Of lwPolylineVertex)
        Dim lwPolylineVertex As lwPolylineVertex = Nothing

        ' Each code 10 starts a new vertex and the codes after it, up to the next 10, belong to
        ' it; codes before the first 10 such as 43, 70 and 90 are ignored because no vertex exists
        ' yet.
        For Each itemValue As DirectDXFItemValue In dxfItem.Values
            If itemValue.GroupCode = 10 Then
                '頂点の開始
                lwPolylineVertex = New lwPolylineVertex
                lwPolylineVertex.X = ConvertValue.ToDouble(itemValue.Data)
                lwPolylineVertex.StartWidth = totalWidthValue
                lwPolylineVertex.EndWidth = totalWidthValue
                lwPolylineVertexes.Add(lwPolylineVertex)
            ElseIf lwPolylineVertex IsNot Nothing Then
                '頂点データの読込み
                Select Case itemValue.GroupCode
                    ' The sequence 10=0, 20=0, 42=1, 10=10, 20=0 yields two vertices, (0,0) with
                    ' bulge 1 and (10,0) with bulge 0.
                    Case 20
                        lwPolylineVertex.Y = ConvertValue.ToDouble(itemValue.Data)
                    Case 40
                        lwPolylineVertex.StartWidth = ConvertValue.ToSingle(itemValue.Data)
                    Case 41
                        lwPolylineVertex.EndWidth = ConvertValue.ToSingle(itemValue.Data)
                    ' Bulge defaults to 0 for vertices without a code 42, meaning a straight
                    ' segment to the next vertex.
                    Case 42
                        lwPolylineVertex.Bulge = ConvertValue.ToDouble(itemValue.Data)
                End Select
            End If
        Next

        ' Fewer than two vertices creates nothing, although LoadObject still reports the entity as
        ' loaded.
        If lwPolylineVertexes.Count >= 2 Then
            Dim isSolidLine As Boolean = True
            '一つでも線幅・飛びつまみが有る場合、全て線・円弧に分割する
            For Each tmpLwPolylineVertex As lwPolylineVertex In lwPolylineVertexes
                ' A single bulge, or any vertex width that differs from the constant width, forces
                ' the whole polyline to be split into separate lines and arcs.
                If tmpLwPolylineVertex.Bulge <> 0.0# OrElse tmpLwPolylineVertex.StartWidth <> totalWidthValue OrElse tmpLwPolylineVertex.EndWidth <> totalWidthValue Then
                    isSolidLine = False
                    Exit For
                End If
            Next
            ' Straight, uniformly wide polylines stay one polyline shape with all vertices.
            If isSolidLine = True Then
                Dim shape As SdoShape = shapes.AddPolyline(layerObj.Key)
                '線の幅を設定
                If totalWidthValue <> 0.0# Then
                    ' The print width is replaced with a new SdoPrintValueScaling before LineWidth
                    ' is assigned; a zero constant width leaves the shape's default width alone.
                    shape.LinePrintWidth.Import(New SdoPrintValueScaling)
                    shape.LineWidth = totalWidthValue
                End If

                shape.LineStyle = lineStyle
                shape.LineColor = color
                ' Closed is honoured only in this branch; the split branch below produces segments
                ' between consecutive vertices only.
                shape.Closed = flagValue
                For Each tmpLwPolylineVertex As lwPolylineVertex In lwPolylineVertexes
                    shape.Vertexes.Add(tmpLwPolylineVertex.X, _
                                       tmpLwPolylineVertex.Y)
                Next
                shape.NonSnapFlags = SdoShapeNonSnapFlags.All
                shape.Refresh()
                If addedShapeList IsNot Nothing Then
                    addedShapeList.Add(shape)
                End If
            Else
                '”点線・飛びつまみ有り”の場合、線と円弧に分割する
                Dim pVTX0 As lwPolylineVertex = lwPolylineVertexes(0)
                ' Each segment runs from the previous vertex to the current one and takes its
                ' bulge and widths from the previous vertex.
                For i As Integer = 1 To lwPolylineVertexes.Count - 1
                    Dim pVTX1 As lwPolylineVertex = lwPolylineVertexes(i)
                    ' A zero bulge on the start vertex means a straight segment.
                    If pVTX0.Bulge = 0.0# Then
                        '直線を描画
                        Dim shape As SdoShape = shapes.AddLine(pVTX0.X, pVTX0.Y, pVTX1.X, pVTX1.Y, layerObj.Key)
                        ' Start and end widths are averaged because one line shape has a single
                        ' width: 0.2 and 0.6 give 0.4, and 0 leaves the default width.
                        Dim averageWidthValue As Single = (pVTX0.StartWidth + pVTX0.EndWidth) / 2.0!
                        '線の幅を設定
                        If averageWidthValue <> 0.0# Then
                            shape.LinePrintWidth.Import(New SdoPrintValueScaling)
                            shape.LineWidth = averageWidthValue
                        End If
                        shape.LineStyle = lineStyle
                        shape.LineColor = color
                        shape.NonSnapFlags = SdoShapeNonSnapFlags.All
                        shape.Refresh()
                        If addedShapeList IsNot Nothing Then
                            addedShapeList.Add(shape)
                        End If
                    Else
                        '3点座標を求める為、始点・終点を設定
                        Dim stPoint As New SdoPoint
                        Dim edPoint As New SdoPoint
                        ' For a negative bulge the endpoints are swapped, so the arc construction
                        ' below always works with the same turning direction from stPoint to
                        ' edPoint.
                        If pVTX0.Bulge >= 0.0# Then
                            stPoint = New SdoPoint(pVTX0.X, pVTX0.Y)
                            edPoint = New SdoPoint(pVTX1.X, pVTX1.Y)
                        Else
                            stPoint = New SdoPoint(pVTX1.X, pVTX1.Y)
                            edPoint = New SdoPoint(pVTX0.X, pVTX0.Y)
                        End If
                        '2点間の角度を求める
                        Dim lineAngle As Double = SdoTools.GetLineAngle(edPoint, stPoint)
                        '2点の中点座標を求める
                        Dim middlePoint As New SdoPoint(SdoTools.GetMiddlePoint(stPoint, edPoint))
                        '中点から垂線上の円座標までの距離を求める
                        Dim radiusHeigth As Double = Math.Abs(SdoTools.GetPointDistance(stPoint, edPoint) / 2.0# * pVTX0.Bulge)
                        '円の座標を求める
                        Dim pO As SdoPoint = SdoTools.GetRotationPoint(New SdoPoint(middlePoint.X + radiusHeigth, middlePoint.Y), middlePoint, lineAngle + SdoMath.Radians(90))
                        '円の半径を求める
                        Dim radius As Double = 0.0#
                        ' The arc's middle point lies off the chord midpoint, perpendicular to the
                        ' chord, by half the chord length times the absolute bulge: a chord of 10
                        ' with bulge 1 gives 5, a half circle.
                        Dim centerPoint As New SdoPoint
                        ' The circle through start point, middle point and end point yields the
                        ' centre and radius; for the chord of 10 and bulge 1 that is the chord
                        ' midpoint and a radius of 5.
                        SdoTools.GetCircleData(stPoint, pO, edPoint, centerPoint, radius)
                        ' The arc shape is created from centre, radius and the two endpoints;
                        ' width, style and colour follow as for straight segments.
                        Dim shape As SdoShape = shapes.AddArc(centerPoint, radius, stPoint, edPoint, layerObj.Key)
                        Dim averageWidthValue As Single = (pVTX0.StartWidth + pVTX0.EndWidth) / 2.0!
                        '線の幅を設定
                        If averageWidthValue <> 0.0# Then
                            shape.LinePrintWidth.Import(New SdoPrintValueScaling)
                            shape.LineWidth = averageWidthValue
                        End If
                        shape.LineStyle = lineStyle
                        shape.LineColor = color
                        shape.NonSnapFlags = SdoShapeNonSnapFlags.All
                        shape.Refresh()
                        If addedShapeList IsNot Nothing Then
                            addedShapeList.Add(shape)
                        End If
                    End If
                    ' The current vertex becomes the start of the next segment.
                    pVTX0 = pVTX1
                Next
            End If
        End If
    End Sub

    ''' <summary>SPLINE図形の読込み</summary>
    ''' <param name="layerObj">設定するレイヤーオブジェクト</param>
    ''' <param name="shapes">追加先の図形コレクション</param>
    ''' <param name="addedShapeList">追加を記憶するリスト</param>
    ''' <param name="dxfItem">読込むアイテムオブジェクト</param>
    ''' <param name="lineStyle">線のスタイル</param>
    ''' <param name="color">線の色</param>
    ''' <remarks></remarks>
    Protected Sub LoadObjectSpline(ByVal layerObj As SdoLayer, _
                                   ByVal shapes As SdoShapeCollection, _
                                   ByVal addedShapeList As List(Of SdoShape), _
                                   ByVal dxfItem As DirectDXFItem, _
                                   ByVal lineStyle As Drawing2D.DashStyle, _
                                   ByVal color As Color _
                                  )

        ' Bit 1 of code 70 marks a closed spline.
        Dim flag As Boolean = ((ConvertValue.ToInt(dxfItem.Values.GetData(70)) And 1) <> 0)
        ' Code 73 gives the number of control points; each is read from its own repeat of codes 10
        ' and 20.
        Dim pointCount As Integer = ConvertValue.ToInt(dxfItem.Values.GetData(73))

        ' Knots, weights and fit points are not read; the control points become the spline's
        ' vertices.
        Dim shape As SdoShape = shapes.AddSpline(layerObj.Key)
        shape.LineStyle = lineStyle
        shape.LineColor = color
        shape.Closed = flag

        ' A count of 0 or a missing code 73 leaves the spline without vertices.
        For i As Integer = 0 To pointCount - 1
            ' The second GetData argument picks the i-th repeat of the code, so point i pairs the
            ' i-th 10 with the i-th 20.
            Dim pX As Double = Val(dxfItem.Values.GetData(10, i))
            Dim pY As Double = Val(dxfItem.Values.GetData(20, i))
            shape.Vertexes.Add(pX, pY)
        Next

        shape.NonSnapFlags = SdoShapeNonSnapFlags.All
        shape.Refresh()

        If addedShapeList IsNot Nothing Then
            addedShapeList.Add(shape)
        End If
    End Sub

    ''' <summary>BLOCK図形の読込み</summary>
    ''' <param name="layerObj">設定するレイヤーオブジェクト</param>
    ''' <param name="shapes">追加先の図形コレクション</param>
    ''' <param name="addedShapeList">追加を記憶するリスト</param>
    ''' <param name="dxfItem">読込むアイテムオブジェクト</param>
    ''' <remarks></remarks>
    Protected Sub LoadObjectInsert(ByVal page As SdoPage, _
                                   ByVal layerObj As SdoLayer, _
                                   ByVal layerExDatas As DirectDXFLayerDatas, _
                                   ByVal shapes As SdoShapeCollection, _
                                   ByVal addedShapeList As List(Of SdoShape), _
                                   ByVal dxfStream As DirectDXFStream, _
                                   ByVal dxfItem As DirectDXFItem, _
                                   ByVal lineTypeName As String, _
                                   ByVal colorIndex As CadColor.ColorIndexes,
                                   ByVal blockShapesDic As Dictionary(Of String, SdoShapeCollection), _
                                   ByVal parentBlockName As String _
                                  )

        ' Code 2 names the block; an INSERT of a block not in the dictionary, because it was
        ' undefined, empty or defined later than a nesting block, adds nothing.
        Dim blockName As String = dxfItem.Values.GetData(2)
        ' The lookup is by the exact name written in the BLOCK item.
        If blockShapesDic.ContainsKey(blockName) = True Then
            Dim xScaleValue As String = dxfItem.Values.GetData(41)
            Dim yScaleValue As String = dxfItem.Values.GetData(42)
            Dim zScaleValue As String = dxfItem.Values.GetData(43)

            ' A missing scale code means a scale of 1; a present but non-numeric value becomes 0
            ' through Val.
            Dim xScale As Double = 1
            Dim yScale As Double = 1
            Dim zScale As Double = 1
            If xScaleValue.Length <> 0 Then
                xScale = Val(xScaleValue)
            End If
            If yScaleValue.Length <> 0 Then
                yScale = Val(yScaleValue)
            End If
            If zScaleValue.Length <> 0 Then
                zScale = Val(zScaleValue)
            End If

            ' Codes 10 and 20 are the insertion point; the copied block is moved there last.
            Dim pX As Double = Val(dxfItem.Values.GetData(10))
            Dim pY As Double = Val(dxfItem.Values.GetData(20))
            ' The rotation angle in degrees is normalised by RepairDegrees and converted to
            ' radians.
            Dim angle As Double = SdoMath.Radians(SdoMath.RepairDegrees(Val(dxfItem.Values.GetData(50))))

            'ブロックを展開
            Dim blockTopShapes As New SdoShapeList(blockShapesDic(blockName))

            ' The block's shapes are copied into the target collection on the INSERT's layer; the
            ' block definition itself stays untouched, so every INSERT works on its own copy.
            Dim newBlockTopShapes As SdoShapeList = shapes.AddShapesCopy(blockTopShapes, layerObj, Nothing)
            'グループ化解除して再度グループ化
            Dim newTopShapes As New SdoShapeList
            ' Only copies without a parent are top-level; children stay inside their copied
            ' groups.
            For Each newShape As SdoShape In newBlockTopShapes
                If newShape.ParentShape Is Nothing Then
                    newTopShapes.Add(newShape)
                End If
            Next
            Dim groupShape As SdoShape = Nothing
            ' A single top-level copy is transformed directly; several are gathered into one new
            ' group so the mirror, scale, rotation and move below apply to all of them at once.
            If newTopShapes.Count = 1 Then
                groupShape = newTopShapes.Item(0)
            Else
                ' The new group is created on the INSERT's layer.
                groupShape = shapes.AddGroup(newTopShapes, layerObj.Key)
            End If

            ' Negative scales are applied as mirrors about the origin, where the block base point
            ' was placed, before the absolute scale is applied.
            If xScale < 0 Then
                groupShape.ReverseHorizon(0, False)
            End If
            If yScale < 0 Then
                groupShape.ReverseVertical(0, False)
            End If
            ' A negative Z scale mirrors the block horizontally, negates the insertion X and
            ' reverses the rotation sign, so an insertion X of 30 becomes -30.
            If zScale < 0 Then
                pX = pX * (-1)
                groupShape.ReverseHorizon(0, False)
            End If

            ' Scaling about the origin uses absolute factors because signs were already turned
            ' into mirrors: xScale -2 and yScale 1 mean a mirror, then doubling in X.
            If Math.Abs(xScale) <> 1 OrElse Math.Abs(yScale) <> 1 Then
                groupShape.ChangeScale(New SdoPoint(0, 0), Math.Abs(xScale), Math.Abs(yScale))
            End If

            If angle <> 0 Then
                ' Rotation about the origin comes after scaling, so the block turns around its
                ' base point; its sign is reversed when Z was negative.
                groupShape.RotationRelative(New SdoPoint(0, 0), angle * If(zScale < 0, -1, 1))
            End If

            ' The move to the insertion point is the last transform, so all earlier steps act
            ' around the block base point.
            If pX <> 0 OrElse pY <> 0 Then
                groupShape.MoveOffset(pX, pY)
            End If

            'レイヤー・線種を設定
            Dim lineStyle As Drawing2D.DashStyle = GetLineStyle(page, _
                                                                layerObj, _
                                                                layerExDatas, _
                                                                dxfStream, _
                                                                dxfItem, _
                                                                lineTypeName, _
                                                                Nothing)

            ' Style and colour are resolved with no parent block name, using the INSERT item's own
            ' code 6 and 62, even when the INSERT itself lies inside a block definition.
            Dim color As Color = GetColor(page, _
                                          layerObj, _
                                          layerExDatas, _
                                          dxfStream, _
                                          dxfItem, _
                                          colorIndex, _
                                          Nothing)

            ' The group receives the INSERT's layer, style and colour, overriding whatever was
            ' resolved while its block was loaded.
            groupShape.LayerKey = layerObj.Key
            groupShape.LineStyle = lineStyle
            groupShape.LineColor = color
            ' Every shape in the returned copy list gets the same layer, style and colour, so the
            ' INSERT's settings replace those of the block members.
            For Each s As SdoShape In newBlockTopShapes
                s.LayerKey = layerObj.Key
                s.LineStyle = lineStyle
                s.LineColor = color
            Next

            ' Refresh is called with True on the group after all properties and transforms are
            ' set.
            groupShape.Refresh(True)
            ' Only the group or the single top-level copy is recorded, so an INSERT counts as one
            ' loaded shape.
            If addedShapeList IsNot Nothing Then
                addedShapeList.Add(groupShape)
            End If
        End If
    End Sub

    ''' <summary>ARC図形の読込み</summary>
    ''' <param name="layerObj">設定するレイヤーオブジェクト</param>
    ''' <param name="shapes">追加先の図形コレクション</param>
    ''' <param name="addedShapeList">追加を記憶するリスト</param>
    ''' <param name="dxfItem">読込むアイテムオブジェクト</param>
    ''' <param name="lineStyle">線のスタイル</param>
    ''' <param name="color">線の色</param>
    ''' <remarks></remarks>
    Protected Sub LoadObjectArc(ByVal layerObj As SdoLayer, _
                                ByVal shapes As SdoShapeCollection, _
                                ByVal addedShapeList As List(Of SdoShape), _
                                ByVal dxfItem As DirectDXFItem, _
                                ByVal lineStyle As Drawing2D.DashStyle, _
                                ByVal color As Color _
                                )

        ' Codes 10 and 20 give the centre and code 40 the radius; missing codes read as 0.
        Dim pX As Double = Val(dxfItem.Values.GetData(10))
        Dim pY As Double = Val(dxfItem.Values.GetData(20))
        Dim radius As Double = Val(dxfItem.Values.GetData(40))
        ' Start and end angles from codes 50 and 51 are normalised in degrees and converted to
        ' radians before the arc is built.
        Dim startAngle As Double = SdoMath.Radians(SdoMath.RepairDegrees(Val(dxfItem.Values.GetData(50))))
        Dim endAngle As Double = SdoMath.Radians(SdoMath.RepairDegrees(Val(dxfItem.Values.GetData(51))))

        ' This AddArc overload takes centre, radius and the two angles, unlike the LWPOLYLINE path
        ' that builds arcs from endpoints.
        Dim shape As SdoShape = shapes.AddArc(New SdoPoint(pX, pY), radius, startAngle, endAngle, layerObj.Key)
        shape.LineStyle = lineStyle
        shape.LineColor = color
        shape.NonSnapFlags = SdoShapeNonSnapFlags.All
        shape.Refresh()
        If addedShapeList IsNot Nothing Then
            addedShapeList.Add(shape)
        End If
    End Sub

    ''' <summary>CIRCLE図形の読込み</summary>
    ''' <param name="layerObj">設定するレイヤーオブジェクト</param>
    ''' <param name="shapes">追加先の図形コレクション</param>
    ''' <param name="addedShapeList">追加を記憶するリスト</param>
    ''' <param name="dxfItem">読込むアイテムオブジェクト</param>
    ''' <param name="lineStyle">線のスタイル</param>
    ''' <param name="color">線の色</param>
    ''' <remarks></remarks>
    Protected Sub LoadObjectCircle(ByVal layerObj As SdoLayer, _
                                   ByVal shapes As SdoShapeCollection, _
                                   ByVal addedShapeList As List(Of SdoShape), _
                                   ByVal dxfItem As DirectDXFItem, _
                                   ByVal lineStyle As Drawing2D.DashStyle, _
                                   ByVal color As Color _
                                  )

        ' Codes 10 and 20 give the centre and code 40 the radius.
        Dim pX As Double = Val(dxfItem.Values.GetData(10))
        Dim pY As Double = Val(dxfItem.Values.GetData(20))
        Dim radius As Double = Val(dxfItem.Values.GetData(40))

        ' The circle is created from centre coordinates and radius on the layer key.
        Dim shape As SdoShape = shapes.AddCircle(pX, pY, radius, layerObj.Key)
        shape.LineStyle = lineStyle
        shape.LineColor = color
        shape.NonSnapFlags = SdoShapeNonSnapFlags.All
        shape.Refresh()
        If addedShapeList IsNot Nothing Then
            addedShapeList.Add(shape)
        End If
    End Sub

    ''' <summary>TEXT図形の読込み</summary>
    ''' <param name="layerObj">設定するレイヤーオブジェクト</param>
    ''' <param name="shapes">追加先の図形コレクション</param>
    ''' <param name="addedShapeList">追加を記憶するリスト</param>
    ''' <param name="dxfItem">読込むアイテムオブジェクト</param>
    ''' <param name="lineStyle">線のスタイル</param>
    ''' <param name="color">線の色</param>
    ''' <remarks></remarks>
    Protected Sub LoadObjectText(ByVal layerObj As SdoLayer, _
                                 ByVal shapes As SdoShapeCollection, _
                                 ByVal addedShapeList As List(Of SdoShape), _
                                 ByVal dxfItem As DirectDXFItem, _
                                 ByVal lineStyle As Drawing2D.DashStyle, _
                                 ByVal color As Color _
                                )
        ' Code 1 holds the text; an empty string creates no shape, although LoadObject still
        ' reports the entity as loaded.
        Dim text As String = dxfItem.Values.GetData(1)
        ' Everything below runs only for non-empty text.
        If text.Length <> 0 Then

            ' 特殊文字の変換
            text = text.Replace("%%c", "φ")
            ' The %%c, %%d and %%p control codes become the diameter, degree and plus-minus
            ' characters in both letter cases.
            text = text.Replace("%%C", "φ")
            text = text.Replace("%%d", "°")
            text = text.Replace("%%D", "°")
            text = text.Replace("%%p", "±")
            text = text.Replace("%%P", "±")

            ' Overline markers are removed from the text and noted in overlineAdd; lower case is
            ' checked first, and only the matching case is replaced.
            Dim overlineAdd As Boolean = False
            ' When both %%o and %%O occur, only %%o is replaced here and the remaining %%O is
            ' handled by the general %% loop below.
            If text.IndexOf("%%o") >= 0 Then
                text = text.Replace("%%o", "")
                overlineAdd = True
            ElseIf text.IndexOf("%%O") >= 0 Then
                text = text.Replace("%%O", "")
                overlineAdd = True
            End If
            ' Underline markers are removed without setting any shape property, and %%% becomes a
            ' single percent sign.
            text = text.Replace("%%u", "")
            text = text.Replace("%%U", "")
            ' This runs before the general loop so a literal percent sign is not read as the start
            ' of a %% code.
            text = text.Replace("%%%", "%")

            ' Each remaining %% is either a three-digit character code or dropped; every pass
            ' shortens the text, so the loop ends once no %% is left.
            Do
                ' Only the first occurrence is handled per pass; the loop repeats until none
                ' remains.
                Dim pos As Integer = text.IndexOf("%%")
                If pos < 0 Then
                    Exit Do
                End If
                Dim chk1 As Boolean = False
                ' A character code needs the two percent signs and three more characters within
                ' the string; with fewer left the marker is simply dropped.
                If (pos + (2 + 3)) <= text.Length Then
                    chk1 = True
                    For k As Integer = (pos + 2) To ((pos + 2) + 3 - 1)
                        ' All three characters must be decimal digits, otherwise the marker is
                        ' dropped and the digits stay as ordinary text.
                        If ("0123456789".IndexOf(text.Substring(k, 1)) < 0) Then
                            chk1 = False
                            Exit For
                        End If
                    Next
                End If
                If (chk1 = True) Then
                    Try
                        ' The five characters are replaced by the character of that number:
                        ' "A%%065" becomes "AA".
                        text = text.Substring(0, pos) & Chr(ConvertValue.ToInt(text.Substring(pos + 2, 3))) & text.Substring(pos + 2 + 3)
                    Catch ex As Exception
                        chk1 = False
                    End Try
                End If
                ' Failing either the digit check or the conversion, only the two percent signs are
                ' removed and the following text is kept.
                If (chk1 = False) Then
                    text = text.Substring(0, pos) & text.Substring(pos + 2)
                End If
            Loop

            ' The three \U+ sequences for the same symbols are replaced first, then any other \U+
            ' sequence goes through the general loop below.
            text = text.Replace("\U+2205", "φ")
            text = text.Replace("\U+00B0", "°")
            text = text.Replace("\U+00B1", "±")

            Dim pos1 As Integer
            Do
                ' InStr is 1-based and returns 0 when absent, which ends the loop.
                pos1 = InStr(text, "\U+")
                If (pos1 = 0) Then
                    Exit Do
                Else
                    Try
                        ' The four characters after \U+ are read as a hexadecimal code point:
                        ' "\U+0041" becomes ChrW(&H41), and the seven characters of the sequence
                        ' are replaced.
                        text = Left(text, pos1 - 1) & ChrW(CInt("&H" & Mid(text, pos1 + 3, 4))) & Mid(text, pos1 + 7)
                    Catch ex As Exception
                        ' When the four characters are not valid hex, only "\U+" is removed and
                        ' the rest is kept as plain text, so each pass still shortens the string
                        ' and the loop ends.
                        text = Left(text, pos1 - 1) & Mid(text, pos1 + 3)
                    End Try
                End If
            Loop


            ' The rotation from code 50 is normalised in degrees, converted to radians, and
            ' converted back when assigned to the shape.
            Dim angle As Double = SdoMath.Radians(SdoMath.RepairDegrees(Val(dxfItem.Values.GetData(50))))
            Dim pX As Double = 0
            Dim pY As Double = 0

            ' The shape is created at the origin because its real position depends on alignment
            ' and orientation, set later through Pin and PinType.
            Dim shape As SdoTextShape = shapes.AddText(pX, pY, text, layerObj.Key)
            Dim textSize As Double = Val(dxfItem.Values.GetData(40))
            ' Code 40 is the text height and becomes the font height as it stands; LineColor is
            ' emptied so only the text colour shows.
            shape.TextFontHeight = CSng(textSize)
            shape.LineColor = System.Drawing.Color.Empty
            ' Any non-zero code 51 angle is reduced to italic; the angle value itself is not kept.
            If (Val(dxfItem.Values.GetData(51)) <> 0) Then
                shape.TextFontItalic = True
            End If

            shape.Angle = SdoMath.Degrees(angle)
            shape.TextColor = color

            ' The style from code 7 decides orientation: bit value 4 in the stored style flags
            ' means vertical; a style not in the table leaves the shape's default orientation.
            Dim textStyleName As String = dxfItem.Values.GetData(7)
            If _loadDataTextStyles.ContainsKey(textStyleName) Then
                Dim textStyle As DirectDXFTextStyle = _loadDataTextStyles(textStyleName)
                ' The flags were stored as a byte by Load's style loop.
                If (textStyle.StandardFlagBitCode And 4) = 4 Then
                    shape.TextOrientation = SdoTextOrientationTypes.Vertical
                Else
                    shape.TextOrientation = SdoTextOrientationTypes.Horizontal
                End If
            End If

            ' Horizontal text is placed from codes 72 and 73, the horizontal and vertical
            ' justification, using the second point in codes 11 and 21 whenever justification is
            ' not plain left.
            If shape.TextOrientation = SdoTextOrientationTypes.Horizontal Then
                ' Missing justification codes convert through ConvertValue.ToInt and select the
                ' default branches below.
                Dim pinTypeHValue As Integer = ConvertValue.ToInt(dxfItem.Values.GetData(72))
                Dim pinTypeVValue As Integer = ConvertValue.ToInt(dxfItem.Values.GetData(73))

                ' The first point in codes 10 and 20 is the default anchor; most branches replace
                ' it with the second point.
                pX = Val(dxfItem.Values.GetData(10))
                pY = Val(dxfItem.Values.GetData(20))
                Dim pinXValue As Double = Val(dxfItem.Values.GetData(11))
                Dim pinYValue As Double = Val(dxfItem.Values.GetData(21))

                Dim pinType As SdoShapePinTypes = SdoShapePinTypes.LeftBottom
                ' Code 72 of 1 is centre and 2 is right; within each, code 73 of 2 means middle, 3
                ' means top and anything else bottom.
                Select Case pinTypeHValue
                    Case 1
                        Select Case pinTypeVValue
                            Case 2
                                pinType = SdoShapePinTypes.CenterMiddle
                            Case 3
                                pinType = SdoShapePinTypes.CenterTop
                            Case Else
                                pinType = SdoShapePinTypes.CenterBottom
                        End Select
                        pX = pinXValue
                        pY = pinYValue
                    Case 2
                        Select Case pinTypeVValue
                            Case 2
                                pinType = SdoShapePinTypes.RightMiddle
                            Case 3
                                pinType = SdoShapePinTypes.RightTop
                            Case Else
                                pinType = SdoShapePinTypes.RightBottom
                        End Select
                        pX = pinXValue
                        pY = pinYValue
                    ' For codes 3 and 5 the text spans both points, so the anchor is the X
                    ' midpoint at the second point's Y: points (0,0) and (40,0) give (20,0) with
                    ' CenterBottom.
                    Case 3, 5
                        pinType = SdoShapePinTypes.CenterBottom
                        ' Only the X midpoint is taken; Y comes from the second point alone.
                        pX = (pX + pinXValue) / 2.0#
                        pY = pinYValue
                    Case 4
                        pinType = SdoShapePinTypes.CenterMiddle
                        pX = pinXValue
                        pY = pinYValue
                    ' Left justification uses the second point for middle or top placement; for
                    ' the default bottom case the first point from codes 10 and 20 is kept.
                    Case Else
                        Select Case pinTypeVValue
                            Case 2
                                pinType = SdoShapePinTypes.LeftMiddle
                                pX = pinXValue
                                pY = pinYValue
                            Case 3
                                pinType = SdoShapePinTypes.LeftTop
                                pX = pinXValue
                                pY = pinYValue
                            Case Else
                                pinType = SdoShapePinTypes.LeftBottom
                        End Select
                End Select


                ' Pin and PinType are set together, so the shape is anchored by the corner or edge
                ' the DXF justification named.
                shape.Pin = New SdoPoint(pX, pY)
                shape.PinType = pinType
            Else
                ' Vertical text is always pinned at its first point with the top-centre anchor,
                ' and code 72 chooses only its vertical alignment.
                pX = Val(dxfItem.Values.GetData(10))
                pY = Val(dxfItem.Values.GetData(20))
                shape.Pin = New SdoPoint(pX, pY)
                ' Code 72 of 1 gives middle alignment, 2 bottom, and anything else top.
                Select Case Val(dxfItem.Values.GetData(72))
                    Case 1
                        shape.TextVAligin = SdoTextVAlignTypes.中央揃え
                    Case 2
                        shape.TextVAligin = SdoTextVAlignTypes.下詰め
                    Case Else
                        shape.TextVAligin = SdoTextVAlignTypes.上詰め
                End Select
                shape.PinType = SdoShapePinTypes.CenterTop
            End If
            ' Flags and Refresh come after all placement properties, as in the other loaders.
            shape.NonSnapFlags = SdoShapeNonSnapFlags.All
            shape.Refresh()
            If addedShapeList IsNot Nothing Then
                addedShapeList.Add(shape)
            End If
        End If
    End Sub

    ''' <summary>MTEXT図形の読込み</summary>
    ''' <param name="layerObj">設定するレイヤーオブジェクト</param>
    ''' <param name="shapes">追加先の図形コレクション</param>
    ''' <param name="addedShapeList">追加を記憶するリスト</param>
    ''' <param name="dxfItem">読込むアイテムオブジェクト</param>
    ''' <param name="lineStyle">線のスタイル</param>
    ''' <param name="color">線の色</param>
    ''' <remarks></remarks>
    Protected Sub LoadObjectMText(ByVal layerObj As SdoLayer, _
                                   ByVal shapes As SdoShapeCollection, _
                                   ByVal addedShapeList As List(Of SdoShape), _
                                   ByVal dxfItem As DirectDXFItem, _
                                   ByVal lineStyle As Drawing2D.DashStyle, _
                                   ByVal color As Color _
                                  )


        '文字列を結合してから改行コード変換
        Dim textValue As String = ""

        ' Long MTEXT content is split across repeated code 3 chunks followed by a final code 1; up
        ' to 257 chunks are joined in order, stopping at the first empty one.
        For i As Integer = 0 To 256
            Dim value As String = dxfItem.Values.GetData(3, i)
            If value.Length = 0 Then
                Exit For
            End If
            ' Chunks are joined without separators because each continues the previous one.
            textValue += value
        Next
        ' The code 1 part is always last, which matches the 250-character chunks
        ' AddEntitiesTextOfMText writes.
        textValue += dxfItem.Values.GetData(1)
        '文字スタイル
        If textValue.StartsWith("\") Then
            ' A leading format code such as "\fArial;" is cut off through its first semicolon;
            ' without a semicolon the text is kept.
            Dim pos As Integer = textValue.IndexOf(";")
            If pos > 0 Then
                textValue = textValue.Substring(pos + 1)
            End If
        End If
        ' Text wrapped entirely in "{\...;...}" keeps only what lies between the first semicolon
        ' and the final brace: "{\H2;ABC}" becomes "ABC".
        If (textValue.IndexOf("{" + "\") = 0) AndAlso textValue.Last = "}" Then
            Dim pos As Integer = textValue.IndexOf(";")
            If (pos > 0) Then
                ' The length subtracts one more character so the closing brace is dropped.
                textValue = textValue.Substring((pos + 1), textValue.Length - pos - 1 - 1)
            End If
        End If
        ' Length is used as a Boolean, so text that became empty after stripping creates no shape.
        If textValue.Length Then
            '下線処理
            Dim underLineFlag As Boolean = RestoreMultiText(textValue)

            ' Codes 10 and 20 are the insertion point and become the text shape's position.
            Dim pX As Double = Val(dxfItem.Values.GetData(10))
            Dim pY As Double = Val(dxfItem.Values.GetData(20))

            ' Code 50 supplies the rotation unless a direction vector below overrides it.
            Dim angle As Double = SdoMath.Radians(SdoMath.RepairDegrees(Val(dxfItem.Values.GetData(50))))

            ' Codes 11 and 21 are read as a direction vector.
            Dim directionPointX As Double = Val(dxfItem.Values.GetData(11))
            Dim directionPointY As Double = Val(dxfItem.Values.GetData(21))

            Dim shape As SdoTextShape = shapes.AddText(pX, pY, textValue, layerObj.Key)
            ' Code 40 is the character height, scaled below before use as a font height.
            Dim textSize As Double = CDbl(dxfItem.Values.GetData(40))

            ' The height is multiplied by 1.5 and rounded to a whole number, halves away from
            ' zero: 2.5 gives 3.75 and then 4, 1 gives 1.5 and then 2.
            textSize = Math.Round(textSize * 3.0# / 2.0#, 0, MidpointRounding.AwayFromZero)
            shape.TextFontHeight = CSng(textSize)

            '方向ベクトル
            If (directionPointX <> 0 OrElse directionPointY <> 0) AndAlso
               (directionPointX <> pX AndAlso directionPointY <> pY) Then
                ' The direction replaces the angle only when it is not zero and differs from the
                ' insertion point in both components; (0, 1) gives 90 degrees.
                angle = Math.Atan2(directionPointY, directionPointX)
            End If
            ' The angle is stored in degrees while computed in radians.
            shape.Angle = SdoMath.Degrees(angle)
            shape.TextColor = color
            shape.TextFontUnderLine = underLineFlag

            ' Code 72 is the drawing direction: 1 and 2 mean horizontal, 5 means taken from the
            ' style, and other values mean vertical.
            Dim pinTypeValue As Integer = ConvertValue.ToInt(dxfItem.Values.GetData(72))

            ' Direction by style is resolved to horizontal, and when the style is known its code
            ' 50 angle replaces the text angle.
            If pinTypeValue = 5 Then
                Dim textStyleName As String = dxfItem.Values.GetData(7)
                ' An MTEXT without a style name uses the STANDARD style.
                If textStyleName = "" Then
                    textStyleName = _standardTextStyleName
                End If
                If _loadDataTextStyles.ContainsKey(textStyleName) Then
                    Dim textStyle As DirectDXFTextStyle = _loadDataTextStyles(textStyleName)
                    pinTypeValue = 1
                    ' The style angle is an integer from Load's style loop and is assigned
                    ' directly as degrees, replacing the angle computed above.
                    shape.Angle = textStyle.Angle

                Else
                    pinTypeValue = 1
                End If
            End If

            ' Codes 1 and 2, and 5 after the style step, give horizontal text; everything else is
            ' read as vertical.
            If pinTypeValue = 1 OrElse pinTypeValue = 2 Then
                shape.TextOrientation = SdoTextOrientationTypes.Horizontal
            Else
                shape.TextOrientation = SdoTextOrientationTypes.Vertical
                ' Vertical text has its line order reversed by ExchangeMultiText, the same
                ' reversal AddEntitiesTextOfMText applies when writing.
                shape.Text = ExchangeMultiText(shape.Text)
            End If

            ' Code 71 is the attachment point from 1 top-left to 9 bottom-right; it sets the pin
            ' and, for horizontal text, horizontal alignment in centre or right columns, or for
            ' vertical text vertical alignment in middle or bottom rows.
            Select Case ConvertValue.ToInt(dxfItem.Values.GetData(71))
                Case 1
                    '左上
                    If shape.TextOrientation = SdoTextOrientationTypes.Horizontal Then
                        shape.PinType = SdoShapePinTypes.LeftTop
                    Else
                        shape.PinType = SdoShapePinTypes.LeftTop
                    End If

                Case 2
                    '中上
                    If shape.TextOrientation = SdoTextOrientationTypes.Horizontal Then
                        ' Centre column in horizontal text also centres the lines inside the box.
                        shape.PinType = SdoShapePinTypes.CenterTop
                        shape.TextHAligin = SdoTextHAlignTypes.中央揃え
                    Else
                        shape.PinType = SdoShapePinTypes.CenterTop
                    End If

                Case 3
                    '右上
                    If shape.TextOrientation = SdoTextOrientationTypes.Horizontal Then
                        shape.PinType = SdoShapePinTypes.RightTop
                        shape.TextHAligin = SdoTextHAlignTypes.右揃え
                    Else
                        shape.PinType = SdoShapePinTypes.RightTop
                    End If

                Case 4
                    '左中
                    If shape.TextOrientation = SdoTextOrientationTypes.Horizontal Then
                        shape.PinType = SdoShapePinTypes.LeftMiddle
                    Else
                        ' Vertical text in the middle row is centred vertically; horizontal text
                        ' of the same row keeps its default alignment.
                        shape.PinType = SdoShapePinTypes.LeftMiddle
                        shape.TextVAligin = SdoTextVAlignTypes.中央揃え
                    End If

                Case 5
                    '中中
                    If shape.TextOrientation = SdoTextOrientationTypes.Horizontal Then
                        shape.PinType = SdoShapePinTypes.CenterMiddle
                        shape.TextHAligin = SdoTextHAlignTypes.中央揃え
                    Else
                        shape.PinType = SdoShapePinTypes.CenterMiddle
                        shape.TextVAligin = SdoTextVAlignTypes.中央揃え
                    End If

                Case 6
                    '右中
                    If shape.TextOrientation = SdoTextOrientationTypes.Horizontal Then
                        shape.PinType = SdoShapePinTypes.RightMiddle
                        shape.TextHAligin = SdoTextHAlignTypes.右揃え
                    Else
                        shape.PinType = SdoShapePinTypes.RightMiddle
                        shape.TextVAligin = SdoTextVAlignTypes.中央揃え
                    End If

                Case 7
                    '左下
                    If shape.TextOrientation = SdoTextOrientationTypes.Horizontal Then
                        shape.PinType = SdoShapePinTypes.LeftBottom
                    Else
                        shape.PinType = SdoShapePinTypes.LeftBottom
                        shape.TextVAligin = SdoTextVAlignTypes.下詰め
                    End If

                Case 8
                    '中下
                    If shape.TextOrientation = SdoTextOrientationTypes.Horizontal Then
                        shape.PinType = SdoShapePinTypes.CenterBottom
                        shape.TextHAligin = SdoTextHAlignTypes.中央揃え
                    Else
                        shape.PinType = SdoShapePinTypes.CenterBottom
                        shape.TextVAligin = SdoTextVAlignTypes.下詰め
                    End If

                Case 9
                    '右下
                    If shape.TextOrientation = SdoTextOrientationTypes.Horizontal Then
                        shape.PinType = SdoShapePinTypes.RightBottom
                        shape.TextHAligin = SdoTextHAlignTypes.右揃え
                    Else
                        shape.PinType = SdoShapePinTypes.RightBottom
                        shape.TextVAligin = SdoTextVAlignTypes.下詰め
                    End If
            End Select
            ' Values of code 71 outside 1 to 9 leave the shape's default pin type.
            shape.NonSnapFlags = SdoShapeNonSnapFlags.All
            shape.Refresh()
            If addedShapeList IsNot Nothing Then
                addedShapeList.Add(shape)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cleans MTEXT formatting in place through the ByRef parameter and returns whether an
    ''' underline marker was present.
    ''' </summary>
    Protected Function RestoreMultiText(ByRef multiTexts As String) As Boolean
        '特殊文字削除処理
        multiTexts = RemoveSpecialCharacter(multiTexts)
        '下線処理
        Dim underLineFlag As Boolean = (multiTexts.IndexOf("\L") >= 0)
        ' RemoveSpecialCharacter leaves "\L" alone because L has no case there, so the marker is
        ' still found and removed here; "\l" is removed only when "\L" was present.
        If (underLineFlag = True) Then
            multiTexts = multiTexts.Replace("\L", "")
            ' The lower-case end marker is stripped in the same pass so no backslash sequence
            ' remains.
            multiTexts = multiTexts.Replace("\l", "")
        End If

        Return underLineFlag
    End Function

    ''' <summary>
    ''' Rebuilds the text one piece at a time; CheckSpecialCharacter returns what each position
    ''' contributes.
    ''' </summary>
    Protected Function RemoveSpecialCharacter(multiTexts As String) As String
        Dim retVlaue As String = ""
        ' The loop variable is passed ByRef, so CheckSpecialCharacter advances it past every
        ' character it consumes and the loop resumes after them.
        For i As Integer = 0 To multiTexts.Length - 1 Step 1
            ' Appending an empty result removes the consumed sequence from the output.
            retVlaue += CheckSpecialCharacter(multiTexts, i)
        Next
        Return retVlaue
    End Function

    ''' <summary>
    ''' Returns the replacement for the sequence at position and moves position to its last
    ''' character; an empty string means the sequence is dropped.
    ''' </summary>
    Protected Function CheckSpecialCharacter(ByVal multiTexts As String, ByRef position As Integer) As String

        ' specialFlag marks the sequence as handled; when it stays False the single character at
        ' position is copied as it is.
        Dim specialFlag As Boolean = False
        Dim plusValue As String = ""
        ' A backslash needs a following character to start a sequence; a trailing backslash falls
        ' through and is kept literally.
        If multiTexts.Substring(position, 1) = "\" AndAlso position + 1 < multiTexts.Length Then
            specialFlag = True
            Select Case multiTexts.Substring(position + 1, 1)
                ' These markers are removed with their backslash, but any text they act on stays:
                ' "\S1/2;" becomes "1/2;".
                Case "O", "o", "~", "S", "s"
                    position = position + 1
                ' Escaped backslash and braces produce the literal character, so "\{" becomes "{".
                Case "\"
                    plusValue = "\"
                    position = position + 1
                Case "{"
                    plusValue = "{"
                    position = position + 1
                Case "}"
                    plusValue = "}"
                    position = position + 1
                ' Codes with an argument up to a semicolon are removed through that semicolon:
                ' "\H2.5x;AB" becomes "AB".
                Case "C", "c", "F", "f", "H", "h", "T", "t" _
                   , "Q", "q", "W", "w", "A", "a"

                    ' The search for the next backslash starts after the current one so it finds
                    ' the start of a following code, not this one.
                    Dim pos1 As Integer = multiTexts.IndexOf(";", position)
                    Dim pos2 As Integer = multiTexts.IndexOf("\", position + 1)
                    ' Without a semicolon, or with another backslash before it, the backslash is
                    ' kept literally.
                    If (pos1 < 0) OrElse ((pos2 >= 0) AndAlso (pos1 > pos2)) Then
                        specialFlag = False
                    Else
                        ' Position jumps to the semicolon, so the loop continues with the
                        ' character after it.
                        position = pos1

                    End If

                ' A paragraph marker becomes a CRLF line break, which the text shape uses for
                ' lines.
                Case "P", "p"
                    plusValue = ControlChars.CrLf
                    position = position + 1

                ' Unknown codes, including \L and \l, leave the backslash in place for
                ' RestoreMultiText to find.
                Case Else

                    specialFlag = False
            End Select

        Else
            ' Unescaped grouping braces are dropped, since formatting inside the groups has
            ' already been removed.
            If multiTexts.Substring(position, 1) = "{" OrElse
               multiTexts.Substring(position, 1) = "}" Then
                specialFlag = True
            ElseIf multiTexts.Substring(position, 1) = "^" Then
                ' A caret is also dropped; the character after it stays.
                specialFlag = True
            End If
        End If
        ' Characters not handled above are copied as they are.
        If specialFlag = False Then
            plusValue = multiTexts.Substring(position, 1)
        End If

        Return plusValue
    End Function


    ''' <summary>
    ''' Removes upper- and lower-case forms of one formatting code, with or without an opening brace
    ''' and closing semicolon, from MTEXT; formatString is placed into the regular expressions
    ''' unescaped.
    ''' </summary>
    Protected Function ReplaceBrankMultiTextValue(ByVal multiTexts As String, _
                                                  ByVal formatString As String, _
                                                  Optional ByVal formatStringHeightMagnification As String = "") As String


        Dim returnValue As String = multiTexts


        ' With Singleline and a greedy ".*", this pattern spans from the code to the last matching
        ' suffix in the whole text: formatString "H" and suffix "x" turn "{\H2x;AB}" into "AB}".
        returnValue = Regex.Replace(returnValue, "{\\" & formatString.ToUpper & "\d*.*" & formatStringHeightMagnification & ";", "", RegexOptions.Singleline)
        returnValue = Regex.Replace(returnValue, "{\\" & formatString.ToUpper & "\d*" & formatStringHeightMagnification & ";", "", RegexOptions.Singleline)
        ' The same pattern without the opening brace covers codes that are not at the start of a
        ' group.
        returnValue = Regex.Replace(returnValue, "\\" & formatString.ToUpper & "\d*.*" & formatStringHeightMagnification & ";", "", RegexOptions.Singleline)
        returnValue = Regex.Replace(returnValue, "\\" & formatString.ToUpper & "\d*" & formatStringHeightMagnification & ";", "", RegexOptions.Singleline)
        ' Without a semicolon the match ends at the last occurrence of the suffix, or at the end
        ' of the string when the suffix is empty.
        returnValue = Regex.Replace(returnValue, "\\" & formatString.ToUpper & "\d*.*" & formatStringHeightMagnification, "", RegexOptions.Singleline)
        returnValue = Regex.Replace(returnValue, "\\" & formatString.ToUpper & "\d*" & formatStringHeightMagnification, "", RegexOptions.Singleline)
        ' The lower-case forms repeat the six upper-case patterns.
        returnValue = Regex.Replace(returnValue, "{\\" & formatString.ToLower & "\d*.*" & formatStringHeightMagnification & ";", "", RegexOptions.Singleline)
        returnValue = Regex.Replace(returnValue, "{\\" & formatString.ToLower & "\d*" & formatStringHeightMagnification & ";", "", RegexOptions.Singleline)
        returnValue = Regex.Replace(returnValue, "\\" & formatString.ToLower & "\d*.*" & formatStringHeightMagnification & ";", "", RegexOptions.Singleline)
        returnValue = Regex.Replace(returnValue, "\\" & formatString.ToLower & "\d*" & formatStringHeightMagnification & ";", "", RegexOptions.Singleline)
        returnValue = Regex.Replace(returnValue, "\\" & formatString.ToLower & "\d*.*" & formatStringHeightMagnification, "", RegexOptions.Singleline)
        returnValue = Regex.Replace(returnValue, "\\" & formatString.ToLower & "\d*" & formatStringHeightMagnification, "", RegexOptions.Singleline)


        Return returnValue
    End Function

    ''' <summary>
    ''' Removes a formatting code whose argument contains no digits, such as a font name, in upper
    ''' and lower case.
    ''' </summary>
    Protected Function ReplaceBrankMultiTextString(multiTexts As String, _
                                                   formatString As String) As String


        Dim returnValue As String = multiTexts


        ' \D* also matches semicolons and braces, so it backtracks to the last semicolon reachable
        ' through non-digits: "{\Farial;X}" becomes "X}".
        returnValue = Regex.Replace(returnValue, "{\\" & formatString.ToUpper & "\D*;", "", RegexOptions.Singleline)
        returnValue = Regex.Replace(returnValue, "\\" & formatString.ToUpper & "\D*;", "", RegexOptions.Singleline)
        ' Without a semicolon everything up to the first digit or the end of the text is removed.
        returnValue = Regex.Replace(returnValue, "\\" & formatString.ToUpper & "\D*", "", RegexOptions.Singleline)
        returnValue = Regex.Replace(returnValue, "{\\" & formatString.ToLower & "\D*;", "", RegexOptions.Singleline)
        returnValue = Regex.Replace(returnValue, "\\" & formatString.ToLower & "\D*;", "", RegexOptions.Singleline)
        returnValue = Regex.Replace(returnValue, "\\" & formatString.ToLower & "\D*", "", RegexOptions.Singleline)

        Return returnValue
    End Function


    ''' <summary>
    ''' Reverses the order of CRLF-separated lines: "A", "B", "C" becomes "C", "B", "A"; text
    ''' without a break is returned unchanged, and applying it twice restores the original.
    ''' </summary>
    Protected Function ExchangeMultiText(ByVal multiTexts As String) As String


        Dim returnValue As String = multiTexts
        ' Split is called with no count limit and binary comparison.
        Dim tmpArray() As String = Split(returnValue, vbCrLf, , 0)
        ' The last line becomes the first and the rest are appended backwards.
        returnValue = tmpArray(tmpArray.Length - 1)
        For index As Integer = (tmpArray.Length - 2) To 0 Step -1
            returnValue += vbCrLf + tmpArray(index)
        Next
        Return returnValue
    End Function

    ''' <summary>IMAGE図形の読込み</summary>
    ''' <param name="layerObj">設定するレイヤーオブジェクト</param>
    ''' <param name="shapes">追加先の図形コレクション</param>
    ''' <param name="addedShapeList">追加を記憶するリスト</param>
    ''' <param name="dxfStream">読込むDXFストリームオブジェクト</param>
    ''' <param name="dxfItem">読込むアイテムオブジェクト</param>
    ''' <param name="lineStyle">線のスタイル</param>
    ''' <param name="color">線の色</param>
    ''' <remarks></remarks>
    Protected Sub LoadObjectImage(ByVal layerObj As SdoLayer, _
                                  ByVal shapes As SdoShapeCollection, _
                                  ByVal addedShapeList As List(Of SdoShape), _
                                  ByVal dxfStream As DirectDXFStream, _
                                  ByVal dxfItem As DirectDXFItem, _
                                  ByVal lineStyle As Drawing2D.DashStyle, _
                                  ByVal color As Color _
                                 )
        ' The whole stream is needed because the file name lives in a separate IMAGEDEF item.
        Dim directDXFStreamItems As DirectDXFStreamItems = dxfStream.Items
        '図形作成
        Dim p1X As Double = Val(dxfItem.Values.GetData(10))
        Dim p1Y As Double = Val(dxfItem.Values.GetData(20))
        Dim p1 As New SdoPoint(p1X, p1Y)
        ' Codes 13 and 23 are the image size in pixels; the drawing size multiplies them by the
        ' pixel vectors.
        Dim sizeXValue As Double = Val(dxfItem.Values.GetData(13))   '幅
        Dim sizeYValue As Double = Val(dxfItem.Values.GetData(23))   '高さ
        'AutoCADとは座標系が異なる為、Y座標は下側座標入力
        Dim p2X As Double = Val(dxfItem.Values.GetData(11))
        ' Codes 11 and 21 are the vector of one pixel along the image width, and codes 12 and 22
        ' the vector of one pixel along its height.
        Dim p2Y As Double = Val(dxfItem.Values.GetData(21))
        ' The vector length is the drawing width of one pixel: (0.1, 0) and 200 pixels give a
        ' width of 20.
        Dim sizeW As Double = Math.Sqrt(p2X * p2X + p2Y * p2Y)
        ' Height is computed the same way from the second vector.
        Dim sizeH As Double = Math.Sqrt(Val(dxfItem.Values.GetData(12)) * _
                                        Val(dxfItem.Values.GetData(12)) + _
                                        Val(dxfItem.Values.GetData(22)) * _
                                        Val(dxfItem.Values.GetData(22)))
        ' The size matches what AddEntitiesImage writes, where the pixel vectors are the shape
        ' size divided by the pixel count.
        Dim imageSize As New SdoSize(sizeW * sizeXValue, _
                                     sizeH * sizeYValue)
        ' The rotation is the direction of the width vector, in degrees normalised by
        ' RepairDegrees.
        Dim angle As Double = SdoMath.RepairDegrees(SdoMath.Degrees(Math.Atan2(p2Y, p2X)))
        ' Code 340 holds the hexadecimal handle of the image's IMAGEDEF, converted to an integer
        ' for comparison.
        Dim imageDefHandleNumber As Integer = CInt("&H" & dxfItem.Values.GetData(340))
        ' Searching starts at the first IMAGEDEF item in the stream.
        Dim imageDefStartIndex As Integer = directDXFStreamItems.FindName("IMAGEDEF")
        Dim loadFile As String = ""
        ' Only an unbroken run of IMAGEDEF items is searched; the first other item ends the
        ' search.
        For i As Integer = imageDefStartIndex To directDXFStreamItems.Count - 1
            Dim imageDefItem As DirectDXFItem = directDXFStreamItems.Item(i)
            If imageDefItem.Name = "IMAGEDEF" Then
                ' An IMAGEDEF matches when its own handle in code 5 equals the image's code 340;
                ' its code 1 is the file name.
                If CInt("&H" & imageDefItem.Values.GetData(5)) = imageDefHandleNumber Then
                    loadFile = imageDefItem.Values.GetData(1)
                    Exit For
                End If
            Else
                ' If no definition matches, loadFile stays empty and GetImagePath returns an empty
                ' path.
                Exit For
            End If
        Next
        ' A relative file name is resolved against the folder of the DXF being read.
        Dim loadFilePath As String = GetImagePath(dxfStream.LoadFileName, loadFile)
        Dim imageInfo As SdoImageInfo = Nothing
        ' Any failure to read the file is swallowed; imageInfo stays Nothing and no shape is
        ' created.
        Try
            imageInfo = SdoImageInfo.FromFile(loadFilePath)
        Catch ex As Exception
        End Try
        If imageInfo IsNot Nothing Then
            ' The image data is converted to an SdoDivideImage before the shape is created.
            Dim divImage As SdoDivideImage = SdoDivideImage.FromImageInfo(imageInfo)
            If divImage IsNot Nothing Then
                ' The image is placed at the insertion point from codes 10 and 20 with the size
                ' computed above.
                Dim shape As SdoShape = shapes.AddImage(p1, imageSize, divImage, layerObj.Key)
                ' imageInfo is disposed only after the shape holds the divided image.
                imageInfo.Dispose()
                ' Angle is set after creation, rotating the image by the width vector's direction.
                shape.Angle = angle
                shape.NonSnapFlags = SdoShapeNonSnapFlags.All
                shape.Refresh()
                If addedShapeList IsNot Nothing Then
                    addedShapeList.Add(shape)
                End If
            End If
        End If
    End Sub

    ''' <summary>保存画像のフルパスを返す</summary>
    ''' <param name="dxfFilePath">読込んでいるDXFファイルパス名</param>
    ''' <param name="filePath"></param>
    ''' <returns>見つかった場合にフルパス</returns>
    Protected Function GetImagePath(ByVal dxfFilePath As String, ByVal filePath As String) As String
        ' An empty name is returned unchanged without checking the disk.
        Dim loadFilePath As String = filePath
        ' A name that already points to an existing file is used as it is.
        If (filePath.Length > 0) AndAlso (File.Exists(loadFilePath) = False) Then
            ' Otherwise the name is taken relative to the DXF file's folder, which is how
            ' SaveImageFile writes it.
            loadFilePath = Path.Combine(Path.GetDirectoryName(dxfFilePath), filePath)
            If (File.Exists(loadFilePath) = False) Then
                ' A path found in neither place becomes empty, which makes SdoImageInfo.FromFile
                ' fail inside LoadObjectImage's Try block.
                loadFilePath = ""
            End If
        End If
        Return loadFilePath
    End Function

    ''' <summary>ELLIPSE図形の読込み</summary>
    ''' <param name="layerObj">設定するレイヤーオブジェクト</param>
    ''' <param name="shapes">追加先の図形コレクション</param>
    ''' <param name="addedShapeList">追加を記憶するリスト</param>
    ''' <param name="dxfItem">読込むアイテムオブジェクト</param>
    ''' <param name="lineStyle">線のスタイル</param>
    ''' <param name="color">線の色</param>
    ''' <remarks></remarks>
    Protected Sub LoadObjectEllipse(ByVal layerObj As SdoLayer, _
                                   ByVal shapes As SdoShapeCollection, _
                                   ByVal addedShapeList As List(Of SdoShape), _
                                   ByVal dxfItem As DirectDXFItem, _
                                   ByVal lineStyle As Drawing2D.DashStyle, _
                                   ByVal color As Color _
                                  )
        ' Codes 10 and 20 give the centre.
        Dim pX As Double = Val(dxfItem.Values.GetData(10))
        Dim pY As Double = Val(dxfItem.Values.GetData(20))
        ' Codes 11 and 21 are the end of the major axis relative to the centre, not an absolute
        ' point.
        Dim pDX As Double = Val(dxfItem.Values.GetData(11))
        Dim pDY As Double = Val(dxfItem.Values.GetData(21))
        ' Code 40 is the ratio of minor to major axis.
        Dim pDW As Double = Val(dxfItem.Values.GetData(40))
        ' Codes 41 and 42 are start and end parameters in radians, rounded by RoundAngle and
        ' normalised by RepairRadians.
        Dim startRadian As Double = SdoMath.RepairRadians(SdoTools.RoundAngle(Val(dxfItem.Values.GetData(41))))
        Dim endRadian As Double = SdoMath.RepairRadians(SdoTools.RoundAngle(Val(dxfItem.Values.GetData(42))))

        Dim point As New SdoPoint(pX, pY)
        ' Adding the relative vector to the centre gives the absolute end of the major axis.
        Dim majorAxis As SdoPoint = point.ToOffset(pDX, pDY)
        Dim majorAxisLength As Double = SdoTools.GetPointDistance(point, majorAxis)
        ' A major axis of 10 and a ratio of 0.5 give a minor axis of 5.
        Dim minorAxisLength As Double = majorAxisLength * pDW
        ' The ellipse rotation is the direction of the major axis; the box below is built
        ' unrotated and rotated afterwards.
        Dim rotation As Double = SdoTools.GetLineAngle(point, majorAxis)

        ' The corners span the unrotated ellipse around the centre: with axes 10 and 5 they lie at
        ' centre minus (10, 5) and centre plus (10, 5).
        Dim stPoint As SdoPoint = point.ToOffset(majorAxisLength * (-1), minorAxisLength * (-1))
        Dim edPoint As SdoPoint = point.ToOffset(majorAxisLength, minorAxisLength)

        Dim shape As SdoShape = Nothing
        ' The sweep is rounded with RoundAngle so small numeric differences from a full turn still
        ' count as a whole ellipse.
        Dim sweptAngle As Double = SdoTools.RoundAngle(endRadian - startRadian)
        ' A full sweep becomes an ellipse shape; anything shorter is approximated by a polyline
        ' below.
        If sweptAngle >= SdoTools.RoundAngle(Math.PI * 2.0#) Then
            shape = shapes.AddEllipse(stPoint, edPoint, layerObj.Key)
            shape.LineStyle = lineStyle
            shape.LineColor = color
            shape.NonSnapFlags = SdoShapeNonSnapFlags.All
            ' Rotation is applied through Angle only when non-zero.
            If rotation <> 0 Then
                shape.Angle = SdoMath.Degrees(rotation)
            End If
            shape.Refresh()
            If addedShapeList IsNot Nothing Then
                addedShapeList.Add(shape)
            End If
        Else
            ' Half the box width and height are the major and minor axis lengths again.
            Dim rayX As Double = (edPoint.X - stPoint.X) / 2
            Dim rayY As Double = (edPoint.Y - stPoint.Y) / 2
            ' Arc points are generated around the unrotated centre using the root's circle
            ' division settings, then rotated.
            Dim ellipseArcPoints As SdoPointCollection = SdoTools.CreateEllipseArcPoints(point, rayX, rayY, startRadian, endRadian, shapes.Root.CircleDivMinCount, shapes.Root.CircleDivMaxLineLength)
            ' Each point is rotated about the centre by the major-axis direction and written back
            ' into the collection.
            If rotation <> 0 Then
                For i As Integer = 0 To ellipseArcPoints.Count - 1
                    Dim p As SdoPoint = ellipseArcPoints.Item(i)
                    p.Rotation(point, rotation)
                    ellipseArcPoints.Item(i) = p
                Next
            End If
            ' The partial ellipse is stored as an open polyline through those points.
            shape = shapes.AddPolyline(layerObj.Key)
            shape.Vertexes.AddRange(ellipseArcPoints)
            shape.LineStyle = lineStyle
            shape.LineColor = color
            shape.NonSnapFlags = SdoShapeNonSnapFlags.All
            shape.Refresh()
            If addedShapeList IsNot Nothing Then
                addedShapeList.Add(shape)
            End If

        End If

    End Sub

#End Region


#End Region
#Region "Load Worker Variables"
    ''' <summary>
    ''' Fallback style for an MTEXT that takes its direction from its style but names none.
    ''' </summary>
    Protected Const _standardTextStyleName As String = "STANDARD"
    ''' <summary>描画オブジェクトの読込み処理を実行中に使用</summary>
    Protected _loadDataLineTypes As Dictionary(Of String, Drawing2D.DashStyle) = Nothing
    ''' <summary>
    ''' Style records by name, filled in Load and read by LoadObjectText and LoadObjectMText.
    ''' </summary>
    Protected _loadDataTextStyles As Dictionary(Of String, DirectDXFTextStyle) = Nothing
    Protected _loadDataTextAngles As Dictionary(Of String, Byte) = Nothing
    ''' <summary>
    ''' DXF layer name to page layer, holding only layers imported by Load; GetLayerObj reads it.
    ''' </summary>
    Protected _layersDic As Dictionary(Of String, SdoLayer) = Nothing
    ''' <summary>
    ''' Resolved line style and colour per page layer key, used for BYLAYER and BYBLOCK resolution.
    ''' </summary>
    Protected _layerExDatasDic As Dictionary(Of Integer, DirectDXFLayerDatas) = Nothing

    ''' <summary>
    ''' One vertex of an LWPOLYLINE as rebuilt from repeated group codes; widths start from the
    ''' constant width and bulge stays 0 unless code 42 follows.
    ''' </summary>
    Protected Class lwPolylineVertex
        Public X As Double = 0.0#
        Public Y As Double = 0.0#
        ''' <summary>
        ''' Start and end widths are averaged per segment when the polyline is split.
        ''' </summary>
        Public StartWidth As Single = 0.0!
        Public EndWidth As Single = 0.0!
        ''' <summary>
        ''' Zero means a straight segment to the next vertex; a non-zero value makes that segment an
        ''' arc.
        ''' </summary>
        Public Bulge As Double = 0.0#
    End Class
#End Region
#Region "Append Public Methods"
    ''' <summary>DXFデータをロードしたオブジェクトに追加書き込みする</summary>
    ''' <param name="page">書込み元オブジェクト</param>
    ''' <param name="directDXF">書込み先オブジェクト</param>
    ''' <remarks></remarks>
    Public Sub Append(ByVal page As SdoPage, ByVal directDXF As DirectDXFStream, ByVal filePath As String)
        ' Both indices start at -1 and are set only when HEADER and $HANDSEED are found.
        Dim handleValueIndex As Integer = -1
        Dim handleValueDataIndex As Integer = -1
        ' One DirectDXFAddDatas carries the stream, the handle settings, the next handle number
        ' and the insertion indices through all Add methods of this call.
        Dim directDXFAddDatas As New DirectDXFAddDatas(directDXF)
        ' The HEADER section decides whether handles and subclass markers are written.
        Dim sectionIndex As Integer = GetSectionItemStartIndex(directDXF.Items, "SECTION", "HEADER")
        If sectionIndex >= 0 Then
            Dim directDXFItem As DirectDXFItem = directDXF.Items(sectionIndex)
            handleValueIndex = sectionIndex
            ' Header variables are read as a flat list of values in which a variable name is
            ' followed by its setting.
            For j As Integer = 0 To directDXFItem.Values.Count - 1
                ' Each value is compared with the variable names; the setting is taken from the
                ' next value.
                Select Case directDXFItem.Values(0 + j).Data
                    Case "$ACADVER"
                        ' A string comparison: version names from "AC1012" upwards turn on the
                        ' subclass markers and handles.
                        If UCase(directDXFItem.Values(1 + j).Data) >= "AC1012" Then
                            directDXFAddDatas.AutoCADR13J = True
                            directDXFAddDatas.HandleEnable = True
                        End If
                    Case "$HANDLING"
                        ' A non-zero $HANDLING also turns on handles.
                        If Val(directDXFItem.Values(1 + j).Data) <> 0 Then
                            directDXFAddDatas.HandleEnable = True
                        End If
                    Case "$HANDSEED"
                        Try
                            ' $HANDSEED is the next free handle in hexadecimal; an unreadable
                            ' value falls back to 0.
                            directDXFAddDatas.HandleNumber = CInt("&H" + directDXFItem.Values(1 + j).Data)
                        Catch ex As Exception
                            directDXFAddDatas.HandleNumber = 0
                        End Try

                        ' The position of the seed's value is kept so the advanced seed can be
                        ' written back after all additions.
                        handleValueDataIndex = j + 1
                End Select
            Next
        End If
        '&&TABLESセクション Tag 0/2/SECTION Tag 2/TABLES
        '&&LTYPEテーブル Tag 0/2/TABLE Tag 2/LTYPE
        AddLtype(directDXFAddDatas)

        '&&LAYERテーブル Tag 0/2/TABLE Tag 2/LAYER
        AddLayer(page, directDXFAddDatas)
        '&&STYLEテーブル Tag 0/2/TABLE Tag 2/STYLE

        Dim textStyleNames As DirextDXFTextStyleName = AddStyle(directDXFAddDatas)
        '&&ENTITIESセクション Tag 0/2/SECTION Tag 2/ENTITIES
        AddEntities(page, directDXFAddDatas, textStyleNames, filePath)
        ' Every record added with handles advanced HandleNumber, so writing it back keeps the next
        ' free handle beyond all handles now used.
        If directDXFAddDatas.HandleEnable = True Then
            ' Hex gives upper-case digits without a prefix, the same form used for every handle
            ' written here.
            directDXF.Items(handleValueIndex).Values(handleValueDataIndex).Data = Hex(directDXFAddDatas.HandleNumber)
        End If
        ' Tags were used only to carry DXF layer names and shape flags during this call and are
        ' cleared for every page layer.
        For Each layerObj As SdoLayer In page.Layers
            layerObj.Tag = Nothing
        Next

    End Sub

#End Region
#Region "Append Worker Methods"
    ''' <summary>LTYPEのセクション・テーブル項目を追加</summary>
    ''' <param name="directDXFAddDatas"></param>
    ''' <remarks></remarks>
    Protected Sub AddLtype(ByVal directDXFAddDatas As DirectDXFAddDatas)
        ' LTYPE records are added first because AddLayer writes CONTINUOUS as layer line type, and
        ' every entity names one of these line types through ConvLineType.
        With directDXFAddDatas
            ' Finds the TABLE item whose code 2 is LTYPE; without such a table no line type is
            ' added.
            .LtypeIndex = GetSectionItemStartIndex(.DirectDXF.Items, "TABLE", "LTYPE")

            ' Everything below runs only when the table exists.
            If .LtypeIndex >= 0 Then
                Dim nameData As String = ""
                ' The table header position is kept so its count can be updated after additions.
                Dim offsetCount As Integer = .LtypeIndex
                ' Maps each upper-cased existing name to its item index, so only missing line
                ' types are added.
                Dim tmpDic As New Dictionary(Of String, Integer)
                For k As Integer = .LtypeIndex + 1 To .DirectDXF.Items.Count - 1
                    Dim directDXFItem As DirectDXFItem = .DirectDXF.Items(k)
                    Select Case directDXFItem.Name
                        ' LtypeIndex ends on ENDTAB, so new records are placed just before it.
                        Case "ENDTAB"
                            .LtypeIndex = k
                            Exit For
                        ' Duplicate names keep the index of the first occurrence.
                        Case "LTYPE"
                            nameData = UCase(directDXFItem.Values.GetData(2))
                            If tmpDic.ContainsKey(nameData) = False Then
                                tmpDic.Add(nameData, k)
                            End If
                    End Select
                Next
                ' CONTINUOUS is handled first because the four patterned types copy its extra
                ' values through tmpDic("CONTINUOUS").
                AddLtypeContinuous(directDXFAddDatas, tmpDic)
                AddLtypeDot(directDXFAddDatas, tmpDic)
                AddLtypeDashed(directDXFAddDatas, tmpDic)
                AddLtypeDashDot(directDXFAddDatas, tmpDic)
                AddLtypeDivide(directDXFAddDatas, tmpDic)
                ' Code 70 of the table header becomes the number of distinct names, right-aligned
                ' in six characters: 7 becomes "     7".
                .DirectDXF.Items(offsetCount).Values.SetData(70, 0, Right(Space(5) & tmpDic.Count, 6))
            End If
        End With
    End Sub

    ''' <summary>CONTINUOUS種類のLTYPEのセクション・テーブル項目を追加</summary>
    ''' <param name="directDXFAddDatas"></param>
    ''' <param name="tmpDic"></param>
    ''' <remarks></remarks>
    Protected Sub AddLtypeContinuous(ByVal directDXFAddDatas As DirectDXFAddDatas, ByVal tmpDic As Dictionary(Of String, Integer))
        With directDXFAddDatas
            ' Skipped when the file already has CONTINUOUS in any letter case, since names were
            ' upper-cased.
            If tmpDic.ContainsKey("CONTINUOUS") = False Then
                ' The new record's position is stored, so later calls can copy from it; existing
                ' records lie before ENDTAB and are not shifted by insertions there.
                tmpDic.Add("CONTINUOUS", .LtypeIndex)
                ' Each record is added at LtypeIndex, which is advanced at the end so the next
                ' record follows this one.
                Dim item As DirectDXFItem = .DirectDXF.Items.Add("LTYPE", .LtypeIndex)
                ' A handle is written only when handles are enabled, and HandleNumber advances for
                ' each one used.
                If .HandleEnable Then
                    item.Values.Add(5, Hex(.HandleNumber))
                    .HandleNumber += 1
                End If
                ' Subclass markers are written only for files of the newer version detected in
                ' Append.
                If .AutoCADR13J Then
                    item.Values.Add(100, "AcDbSymbolTableRecord")
                    item.Values.Add(100, "AcDbLinetypeTableRecord")
                End If
                ' Name, flags, description, alignment, element count and total length follow, with
                ' no dash elements for a solid line.
                item.Values.Add(2, "CONTINUOUS")
                item.Values.Add(70, "     0")
                item.Values.Add(3, "Solid line")
                item.Values.Add(72, "    65")
                item.Values.Add(73, "     0")
                ' Total length 0 with 0 elements is a solid line.
                item.Values.Add(40, "0.0")
                If .AutoCADR13J Then
                    item.Values.Add(74, "     0")
                End If
                ' The index is advanced so the next record and ENDTAB stay after this one.
                .LtypeIndex += 1
            End If
        End With
    End Sub

    ''' <summary>DOT種類のLTYPEのセクション・テーブル項目を追加</summary>
    ''' <param name="directDXFAddDatas"></param>
    ''' <param name="tmpDic"></param>
    ''' <remarks></remarks>
    Protected Sub AddLtypeDot(ByVal directDXFAddDatas As DirectDXFAddDatas, ByVal tmpDic As Dictionary(Of String, Integer))
        With directDXFAddDatas
            ' Same pattern as CONTINUOUS: added only when no DOT exists.
            If tmpDic.ContainsKey("DOT") = False Then
                tmpDic.Add("DOT", .LtypeIndex)
                Dim item As DirectDXFItem = .DirectDXF.Items.Add("LTYPE", .LtypeIndex)
                If .HandleEnable Then
                    item.Values.Add(5, Hex(.HandleNumber))
                    .HandleNumber += 1
                End If
                If .AutoCADR13J Then
                    item.Values.Add(100, "AcDbSymbolTableRecord")
                    item.Values.Add(100, "AcDbLinetypeTableRecord")
                End If
                item.Values.Add(2, "DOT")
                item.Values.Add(70, "     0")
                item.Values.Add(3, "Dot . . . . . . . . . . . . . . . . . . . . . .")
                item.Values.Add(72, "    65")
                ' Two elements: Load treats a two-element pattern whose first length is not larger
                ' than its second as Dot.
                item.Values.Add(73, "     2")
                ' The total is the sum of absolute element lengths, 0 + 0.25.
                item.Values.Add(40, "0.25")
                ' A zero-length element is a dot, a negative one a gap.
                item.Values.Add(49, "0.0")
                If .AutoCADR13J Then
                    item.Values.Add(74, "     0")
                End If
                ' The gap follows the dot; in the newer format each element is followed by a code
                ' 74 of 0.
                item.Values.Add(49, "-0.25")
                If .AutoCADR13J Then
                    item.Values.Add(74, "     0")
                End If
                ' Values without a group code are copied from the CONTINUOUS record, whose index
                ' is always present in tmpDic because AddLtypeContinuous ran first.
                item.Values.AddOfNonGroupCode(.DirectDXF.Items(tmpDic("CONTINUOUS")).Values)
                .LtypeIndex += 1
            End If
        End With
    End Sub

    ''' <summary>DASHED種類のLTYPEのセクション・テーブル項目を追加</summary>
    ''' <param name="directDXFAddDatas"></param>
    ''' <param name="tmpDic"></param>
    ''' <remarks></remarks>
    Protected Sub AddLtypeDashed(ByVal directDXFAddDatas As DirectDXFAddDatas, ByVal tmpDic As Dictionary(Of String, Integer))
        With directDXFAddDatas
            ' Added only when no DASHED exists.
            If tmpDic.ContainsKey("DASHED") = False Then
                tmpDic.Add("DASHED", .LtypeIndex)
                Dim item As DirectDXFItem = .DirectDXF.Items.Add("LTYPE", .LtypeIndex)
                If .HandleEnable Then
                    item.Values.Add(5, Hex(.HandleNumber))
                    .HandleNumber += 1
                End If
                If .AutoCADR13J Then
                    item.Values.Add(100, "AcDbSymbolTableRecord")
                    item.Values.Add(100, "AcDbLinetypeTableRecord")
                End If
                item.Values.Add(2, "DASHED")
                item.Values.Add(70, "     0")
                item.Values.Add(3, "Dashed __ __ __ __ __ __ __ __ __ __ __ __ __ _")
                item.Values.Add(72, "    65")
                item.Values.Add(73, "     2")
                ' Total 0.75 is the sum of the dash 0.5 and the gap 0.25.
                item.Values.Add(40, "0.75")
                ' A first length larger than the second makes Load read this two-element pattern
                ' back as Dash.
                item.Values.Add(49, "0.5")
                If .AutoCADR13J Then
                    item.Values.Add(74, "     0")
                End If
                item.Values.Add(49, "-0.25")
                If .AutoCADR13J Then
                    item.Values.Add(74, "     0")
                End If
                item.Values.AddOfNonGroupCode(.DirectDXF.Items(tmpDic("CONTINUOUS")).Values)
                .LtypeIndex += 1
            End If
        End With
    End Sub

    ''' <summary>DASHDOT種類のLTYPEのセクション・テーブル項目を追加</summary>
    ''' <param name="directDXFAddDatas"></param>
    ''' <param name="tmpDic"></param>
    ''' <remarks></remarks>
    Protected Sub AddLtypeDashDot(ByVal directDXFAddDatas As DirectDXFAddDatas, ByVal tmpDic As Dictionary(Of String, Integer))
        With directDXFAddDatas
            ' Added only when no DASHDOT exists.
            If tmpDic.ContainsKey("DASHDOT") = False Then
                tmpDic.Add("DASHDOT", .LtypeIndex)
                Dim item As DirectDXFItem = .DirectDXF.Items.Add("LTYPE", .LtypeIndex)
                If .HandleEnable Then
                    item.Values.Add(5, Hex(.HandleNumber))
                    .HandleNumber += 1
                End If
                If .AutoCADR13J Then
                    item.Values.Add(100, "AcDbSymbolTableRecord")
                    item.Values.Add(100, "AcDbLinetypeTableRecord")
                End If
                item.Values.Add(2, "DASHDOT")
                item.Values.Add(70, "     0")
                item.Values.Add(3, "Dash dot __ . __ . __ . __ . __ . __ . __ . __")
                item.Values.Add(72, "    65")
                ' Four elements, which Load reads back as DashDot.
                item.Values.Add(73, "     4")
                ' Total 1.0 is dash 0.5, gap 0.25, dot 0 and gap 0.25.
                item.Values.Add(40, "1.0")
                item.Values.Add(49, "0.5")
                If .AutoCADR13J Then
                    item.Values.Add(74, "     0")
                End If
                item.Values.Add(49, "-0.25")
                If .AutoCADR13J Then
                    item.Values.Add(74, "     0")
                End If
                item.Values.Add(49, "0.0")
                If .AutoCADR13J Then
                    item.Values.Add(74, "     0")
                End If
                item.Values.Add(49, "-0.25")
                If .AutoCADR13J Then
                    item.Values.Add(74, "     0")
                End If
                item.Values.AddOfNonGroupCode(.DirectDXF.Items(tmpDic("CONTINUOUS")).Values)
                .LtypeIndex += 1
            End If
        End With
    End Sub

    ''' <summary>DIVIDE種類のLTYPEのセクション・テーブル項目を追加</summary>
    ''' <param name="directDXFAddDatas"></param>
    ''' <param name="tmpDic"></param>
    ''' <remarks></remarks>
    Protected Sub AddLtypeDivide(ByVal directDXFAddDatas As DirectDXFAddDatas, ByVal tmpDic As Dictionary(Of String, Integer))
        With directDXFAddDatas
            ' Added only when no DIVIDE exists.
            If tmpDic.ContainsKey("DIVIDE") = False Then
                tmpDic.Add("DIVIDE", .LtypeIndex)
                Dim item As DirectDXFItem = .DirectDXF.Items.Add("LTYPE", .LtypeIndex)
                If .HandleEnable Then
                    item.Values.Add(5, Hex(.HandleNumber))
                    .HandleNumber += 1
                End If
                If .AutoCADR13J Then
                    item.Values.Add(100, "AcDbSymbolTableRecord")
                    item.Values.Add(100, "AcDbLinetypeTableRecord")
                End If
                item.Values.Add(2, "DIVIDE")
                item.Values.Add(70, "     0")
                item.Values.Add(3, "Divide ____ . . ____ . . ____ . . ____ . . ____")
                item.Values.Add(72, "    65")
                ' Six elements, which Load reads back as DashDotDot.
                item.Values.Add(73, "     6")
                ' Total 1.25 is dash 0.5 followed by two pairs of dot and 0.25 gap plus the first
                ' gap.
                item.Values.Add(40, "1.25")
                item.Values.Add(49, "0.5")
                If .AutoCADR13J Then
                    item.Values.Add(74, "     0")
                End If
                item.Values.Add(49, "-0.25")
                If .AutoCADR13J Then
                    item.Values.Add(74, "     0")
                End If
                item.Values.Add(49, "0.0")
                If .AutoCADR13J Then
                    item.Values.Add(74, "     0")
                End If
                item.Values.Add(49, "-0.25")
                If .AutoCADR13J Then
                    item.Values.Add(74, "     0")
                End If
                item.Values.Add(49, "0.0")
                If .AutoCADR13J Then
                    item.Values.Add(74, "     0")
                End If
                item.Values.Add(49, "-0.25")
                If .AutoCADR13J Then
                    item.Values.Add(74, "     0")
                End If
                item.Values.AddOfNonGroupCode(.DirectDXF.Items(tmpDic("CONTINUOUS")).Values)
                .LtypeIndex += 1
            End If
        End With
    End Sub

    ''' <summary>LAYER項目を追加</summary>
    ''' <param name="directDXFAddDatas"></param>
    ''' <remarks></remarks>
    Protected Sub AddLayer(ByVal page As SdoPage, ByVal directDXFAddDatas As DirectDXFAddDatas)
        With directDXFAddDatas
            ' Finds the TABLE item whose code 2 is LAYER; without it no layer is written and
            ' entity DXF names stay unset.
            Dim sectionIndex As Integer = GetSectionItemStartIndex(.DirectDXF.Items, "TABLE", "LAYER")
            ' Holds the numeric suffix used to make layer names unique.
            Dim offsetCount As Integer = 0
            If sectionIndex >= 0 Then
                Dim nameData As String = ""
                ' The header position is kept so its count can be updated after additions.
                Dim offsetCount2 As Integer = sectionIndex
                ' Existing names map to their index; added names map to 0 and only reserve the
                ' name.
                Dim tmpDic As New Dictionary(Of String, Integer)
                ' Scans to ENDTAB so new layers are placed just before it.
                For offsetCount1 As Integer = sectionIndex + 1 To .DirectDXF.Items.Count - 1
                    Dim directDXFItem As DirectDXFItem = .DirectDXF.Items(offsetCount1)
                    Select Case directDXFItem.Name
                        ' sectionIndex becomes the ENDTAB position and from here on is where new
                        ' layers go.
                        Case "ENDTAB"
                            sectionIndex = offsetCount1
                            Exit For
                        Case "LAYER"
                            nameData = UCase(directDXFItem.Values.GetData(2))
                            If tmpDic.ContainsKey(nameData) = False Then
                                tmpDic.Add(nameData, offsetCount1)
                            End If
                    End Select
                Next

                ' First pass: every page layer that holds at least one shape is marked through a
                ' DirectDXFLayerDatas in its Tag.
                For Each shape As SdoShape In page.Shapes
                    If page.Layers.Contains(shape.LayerKey) = True Then
                        ' A Tag is created only when none exists, so one object per layer collects
                        ' the flag and later the DXF name.
                        If shape.Layer.Tag Is Nothing Then
                            shape.Layer.Tag = New DirectDXFLayerDatas
                        End If
                        ' Setting ShapeStatus only when False keeps the flag set once any shape is
                        ' found.
                        If CType(shape.Layer.Tag, DirectDXFLayerDatas).ShapeStatus = False Then
                            CType(shape.Layer.Tag, DirectDXFLayerDatas).ShapeStatus = True
                        End If
                    End If
                Next

                ' Second pass over page layers: only marked layers get a DXF layer record, so
                ' empty page layers are not exported.
                For Each layerObj As SdoLayer In page.Layers
                    Dim dxfLayerName As String = ""
                    ' Unmarked layers still receive a Tag so the ShapeStatus test never reads
                    ' Nothing.
                    If layerObj.Tag Is Nothing Then
                        layerObj.Tag = New DirectDXFLayerDatas
                    End If
                    ' Only layers with shapes are written.
                    If CType(layerObj.Tag, DirectDXFLayerDatas).ShapeStatus = True Then
                        ' The page layer name is converted to upper-case letters, digits and a few
                        ' symbols.
                        nameData = ConvLayerName(layerObj.Text)
                        dxfLayerName = nameData
                        ' Suffixes start at 2, so a clash with "WALL" tries "WALL2", then "WALL3",
                        ' and so on.
                        offsetCount = 2
                        ' A converted name that already exists in the file or was already added is
                        ' never reused, so appended entities never land on an existing DXF layer.
                        Do While tmpDic.ContainsKey(dxfLayerName)
                            dxfLayerName = nameData & offsetCount
                            offsetCount += 1
                        Loop
                        ' Added names are reserved with index 0 so later page layers that convert
                        ' to the same name get a suffix too.
                        tmpDic.Add(dxfLayerName, 0)
                        ' Entities find their layer through this name in the layer Tag; it is set
                        ' only for layers that hold shapes.
                        CType(layerObj.Tag, DirectDXFLayerDatas).DXFName = dxfLayerName
                        ' The record is placed at the ENDTAB position, which is advanced after
                        ' each layer so order is kept.
                        Dim item As DirectDXFItem = .DirectDXF.Items.Add("LAYER", sectionIndex)
                        If .HandleEnable Then
                            item.Values.Add(5, Hex(.HandleNumber))
                            .HandleNumber += 1
                        End If
                        If .AutoCADR13J Then
                            item.Values.Add(100, "AcDbSymbolTableRecord")
                            item.Values.Add(100, "AcDbLayerTableRecord")
                        End If
                        item.Values.Add(2, dxfLayerName)
                        ' New layers get flag 0, colour number 7 and the CONTINUOUS line type.
                        item.Values.Add(70, "     0")
                        item.Values.Add(62, "     7")
                        item.Values.Add(6, "CONTINUOUS")
                        ' The extra values without a group code are copied from the file's layer
                        ' "0" record.
                        item.Values.AddOfNonGroupCode(.DirectDXF.Items(tmpDic("0")).Values)
                        ' The index moves past the new record so ENDTAB stays after all added
                        ' layers.
                        sectionIndex += 1
                    End If
                Next

                ' The table count in code 70 becomes the number of names in tmpDic, right-aligned
                ' in six characters.
                .DirectDXF.Items(offsetCount2).Values.SetData(70, 0, Right(Space(5) & tmpDic.Count, 6))
            End If
        End With
    End Sub

    ''' <summary>STYLE項目を追加</summary>
    ''' <param name="directDXFAddDatas"></param>
    ''' <remarks></remarks>
    Protected Function AddStyle(ByVal directDXFAddDatas As DirectDXFAddDatas) As DirextDXFTextStyleName
        ' Two styles are added, one for horizontal and one for vertical text; entity writers pick
        ' the name by orientation.
        Dim textStyleNames As New DirextDXFTextStyleName
        textStyleNames.HorizontalName = "APPEND_STYLE_HORIZONTAL"
        ' The returned name may carry a numeric suffix when the base name is already taken.
        textStyleNames.HorizontalName = AddStyleOfText(directDXFAddDatas, textStyleNames.HorizontalName, DirextDXFTextStyleType.None)

        textStyleNames.VerticalName = "APPEND_STYLE_VERTICAL"
        ' The second call rescans the table, so it sees the horizontal style just added and counts
        ' it.
        textStyleNames.VerticalName = AddStyleOfText(directDXFAddDatas, textStyleNames.VerticalName, DirextDXFTextStyleType.VerticalText)

        Return textStyleNames
    End Function


    ''' <summary>
    ''' Adds one STYLE record with a unique name and returns that name, or an empty string when the
    ''' file has no STYLE table.
    ''' </summary>
    Protected Function AddStyleOfText(ByVal directDXFAddDatas As DirectDXFAddDatas, ByVal appendStyleName As String, ByVal standardFlagValue As DirextDXFTextStyleType) As String
        Dim textStyleName As String = ""
        With directDXFAddDatas
            ' Finds the TABLE item whose code 2 is STYLE.
            Dim sectionIndex As Integer = GetSectionItemStartIndex(.DirectDXF.Items, "TABLE", "STYLE")
            Dim offsetCount As Integer = 0
            If sectionIndex >= 0 Then
                Dim nameData As String = ""
                Dim offsetCount2 As Integer = sectionIndex
                Dim tmpDic As New Dictionary(Of String, Integer)
                ' Scans to ENDTAB so the new style is placed just before it.
                For offsetCount1 As Integer = sectionIndex + 1 To .DirectDXF.Items.Count - 1
                    Dim directDXFItem As DirectDXFItem = .DirectDXF.Items(offsetCount1)
                    Select Case directDXFItem.Name
                        Case "ENDTAB"
                            sectionIndex = offsetCount1
                            Exit For
                        Case "STYLE"
                            nameData = UCase(directDXFItem.Values.GetData(2))
                            If tmpDic.ContainsKey(nameData) = False Then
                                tmpDic.Add(nameData, offsetCount1)
                            End If
                    End Select
                Next
                ' Suffixes start at 2: when the base name exists it becomes name2, then name3.
                nameData = appendStyleName
                textStyleName = nameData
                Dim cou As Integer = 2
                ' Names in tmpDic are upper case, and the base names passed in are upper case too,
                ' so clashes are found.
                Do While tmpDic.ContainsKey(textStyleName)
                    textStyleName = nameData & cou
                    cou += 1
                Loop
                ' The name is reserved so the table count below includes it.
                tmpDic.Add(textStyleName, 0)
                Dim useDefaultFlag As Boolean = True
                ' The record is placed at the ENDTAB position found by the scan.
                Dim item As DirectDXFItem = .DirectDXF.Items.Add("STYLE", sectionIndex)
                If .HandleEnable Then
                    item.Values.Add(5, Hex(.HandleNumber))
                    .HandleNumber += 1
                End If
                If .AutoCADR13J Then
                    item.Values.Add(100, "AcDbSymbolTableRecord")
                    item.Values.Add(100, "AcDbTextStyleTableRecord")
                End If
                item.Values.Add(2, textStyleName)
                ' The flag value comes from the style type; for the vertical style this is the
                ' flag LoadObjectText tests to restore vertical orientation.
                item.Values.Add(70, standardFlagValue)
                item.Values.Add(40, "0.0")
                item.Values.Add(41, "1.0")
                item.Values.Add(50, "0.0")
                item.Values.Add(71, "     0")
                item.Values.Add(42, "0.0")
                item.Values.Add(3, "TXT")
                item.Values.Add(4, "BIGFONT")
                ' The table count in code 70 is refreshed to include the new style.
                .DirectDXF.Items(offsetCount2).Values.SetData(70, 0, Right(Space(5) & tmpDic.Count, 6))
            End If
        End With
        ' The name written in code 2 is returned for use in code 7 of text entities.
        Return textStyleName
    End Function

    ''' <summary>ENTITIES項目を追加</summary>
    ''' <param name="page">書込み元SdoPageオブジェクト</param>
    ''' <param name="directDXFAddDatas"></param>
    ''' <remarks></remarks>
    Protected Sub AddEntities(ByVal page As SdoPage, ByVal directDXFAddDatas As DirectDXFAddDatas, ByVal dirextDXFStyleType As DirextDXFTextStyleName, ByVal filePath As String)
        With directDXFAddDatas
            ' Entities are inserted before the ENDSEC of the ENTITIES section; without that
            ' section nothing is written.
            .EntitiesIndex = GetSectionItemStartIndex(.DirectDXF.Items, "SECTION", "ENTITIES")

            If .EntitiesIndex >= 0 Then
                '##SECTIONの終了位置取得Start
                For i As Integer = .EntitiesIndex + 1 To .DirectDXF.Items.Count - 1
                    ' The scan stops at the first ENDSEC after the section header.
                    Dim item As DirectDXFItem = .DirectDXF.Items.Item(i)
                    If item.Name = "ENDSEC" Then
                        ' EntitiesIndex is now the ENDSEC position; every writer places its item
                        ' there and advances it, so ENDSEC stays last.
                        .EntitiesIndex = i

                        Exit For
                    End If
                Next
                '##SECTIONの終了位置取得End

                'ENTITIES項目の情報を追加
                Dim classesRasterVariablesDic As New Dictionary(Of String, Boolean)
                ' These two sets make sure the raster class and raster object are added only once
                ' per Append, however many images are written.
                Dim objectRasterVariablesDic As New Dictionary(Of String, Boolean)
                ' Shapes are written in collection order, each in the form its type maps to below.
                For Each shape As SdoShape In page.Shapes
                    Dim lineStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid
                    Dim color As Color = Color.Empty
                    Dim fill As Boolean = False

                    ' The switch is on the shape's own type, so each writer receives the specific
                    ' shape class it expects.
                    Select Case shape.ShapeType
                        Case SdoShapeTypes.線分
                            '線分図形
                            AddEntitiesLine(directDXFAddDatas, shape)
                        Case SdoShapeTypes.円弧
                            '円弧図形 (格納時：ARC)
                            AddEntitiesArc(directDXFAddDatas, shape)

                        ' Rectangles and ellipses are both written as closed POLYLINE through
                        ' their work points.
                        Case SdoShapeTypes.長方形, SdoShapeTypes.楕円
                            '四角図形 (格納時：POLYLINE)
                            AddEntitiesRectangle(directDXFAddDatas, shape)
                        Case SdoShapeTypes.円
                            '円オブジェクトの場合
                            AddEntitiesCircle(directDXFAddDatas, shape)

                        ' Both polyline types keep their own Closed flag.
                        Case SdoShapeTypes.ポリライン, SdoShapeTypes.直角ポリライン
                            'ポリライン図形
                            AddEntitiesPolyline(directDXFAddDatas, shape)

                        ' Splines are written as POLYLINE through their work points, not as
                        ' SPLINE.
                        Case SdoShapeTypes.スプライン
                            'スプライン図形 (格納時：POLYLINE)
                            AddEntitiesPolyline(directDXFAddDatas, shape)

                        ' Regions are written as closed POLYLINE.
                        Case SdoShapeTypes.領域
                            '領域図形
                            AddEntitiesRegion(directDXFAddDatas, shape)

                        ' Text shapes may produce several entities: the text itself, a frame and a
                        ' leader.
                        Case SdoShapeTypes.テキスト
                            'テキストオブジェクトの場合
                            AddEntitiesText(directDXFAddDatas, shape, dirextDXFStyleType)

                        ' Images also add a file on disk and items in the CLASSES and OBJECTS
                        ' sections.
                        Case SdoShapeTypes.イメージ
                            'イメージオブジェクトの場合
                            AddEntitiesImage(directDXFAddDatas, shape, classesRasterVariablesDic, objectRasterVariablesDic, filePath)

                        ' Any other shape type is not written.
                        Case Else
                            '対象外の図形の場合、次へ
                            Continue For
                    End Select
                Next
            End If
        End With
    End Sub

    ''' <summary>LINE項目を追加</summary>
    ''' <param name="directDXFAddDatas"></param>
    ''' <remarks></remarks>
    Protected Sub AddEntitiesLine(ByVal directDXFAddDatas As DirectDXFAddDatas, ByVal shape As SdoLineShape)
        With directDXFAddDatas
            ' Each entity is placed at EntitiesIndex, which is advanced at the end so ENDSEC stays
            ' after it.
            Dim item As DirectDXFItem = .DirectDXF.Items.Add("LINE", .EntitiesIndex)
            If .HandleEnable Then
                item.Values.Add(5, Hex(.HandleNumber))
                .HandleNumber += 1
            End If
            If .AutoCADR13J Then
                item.Values.Add(100, "AcDbEntity")
            End If
            ' The layer name comes from the Tag set by AddLayer, so AddLayer must run before any
            ' entity writer.
            item.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)
            ' ConvLineType names only line types that AddLtype guarantees exist.
            item.Values.Add(6, ConvLineType(shape.LineStyle))
            ' The nearest colour number is right-aligned in six characters.
            item.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(shape.LineColor), 6))
            If .AutoCADR13J Then
                item.Values.Add(100, "AcDbLine")
            End If
            ' Start and end are the first two work points; Z is written as 0.
            item.Values.Add(10, shape.WorkDatas.Item(0).X)
            item.Values.Add(20, shape.WorkDatas.Item(0).Y)
            item.Values.Add(30, "0.0")
            item.Values.Add(11, shape.WorkDatas.Item(1).X)
            item.Values.Add(21, shape.WorkDatas.Item(1).Y)
            item.Values.Add(31, "0.0")
            ' Advancing after the last value keeps ENDSEC after the new item.
            .EntitiesIndex += 1
        End With
    End Sub

    ''' <summary>ARC項目を追加</summary>
    ''' <param name="directDXFAddDatas"></param>
    ''' <remarks></remarks>
    Protected Sub AddEntitiesArc(ByVal directDXFAddDatas As DirectDXFAddDatas, ByVal shape As SdoArcShape)
        With directDXFAddDatas
            ' ARC is written from centre, radius and angles, not from work points.
            Dim item As DirectDXFItem = .DirectDXF.Items.Add("ARC", .EntitiesIndex)
            If .HandleEnable Then
                item.Values.Add(5, Hex(.HandleNumber))
                .HandleNumber += 1
            End If
            If .AutoCADR13J Then
                item.Values.Add(100, "AcDbEntity")
            End If
            item.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)
            item.Values.Add(6, ConvLineType(shape.LineStyle))
            item.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(shape.LineColor), 6))
            If .AutoCADR13J Then
                item.Values.Add(100, "AcDbCircle")
            End If
            item.Values.Add(10, shape.Center.X)
            item.Values.Add(20, shape.Center.Y)
            item.Values.Add(30, "0.0")
            ' The radius is written as a number; the Values.Add overload takes care of formatting.
            item.Values.Add(40, shape.Radius)
            If .AutoCADR13J Then
                item.Values.Add(100, "AcDbArc")
            End If
            ' Shape angles are in radians and DXF arcs in degrees.
            item.Values.Add(50, SdoMath.Degrees(shape.StartAngle))
            item.Values.Add(51, SdoMath.Degrees(shape.EndAngle))
            .EntitiesIndex += 1
        End With
    End Sub

    ''' <summary>長方形項目を追加</summary>
    ''' <param name="directDXFAddDatas"></param>
    ''' <remarks></remarks>
    Protected Sub AddEntitiesRectangle(ByVal directDXFAddDatas As DirectDXFAddDatas, ByVal shape As SdoShape)
        Dim lineStyle As Drawing2D.DashStyle = shape.LineStyle
        Dim color As Color = shape.LineColor
        Dim flag1 As Boolean = True
        Dim fill As Boolean = True
        With directDXFAddDatas
            ' The POLYLINE header is followed by one VERTEX per work point and a SEQEND, the
            ' layout LoadObjectPolyline reads.
            Dim item As DirectDXFItem = .DirectDXF.Items.Add("POLYLINE", .EntitiesIndex)
            If .HandleEnable Then
                item.Values.Add(5, Hex(.HandleNumber))
                .HandleNumber += 1
            End If
            If .AutoCADR13J Then
                item.Values.Add(100, "AcDbEntity")
            End If
            item.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)
            item.Values.Add(6, ConvLineType(lineStyle))
            item.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(color), 6))
            If .AutoCADR13J Then
                item.Values.Add(100, "AcDb2dPolyline")
            End If
            ' Code 66 set to 1 says vertex items follow; the header's own point is written as 0.
            item.Values.Add(66, "1")
            item.Values.Add(10, "0.0")
            item.Values.Add(20, "0.0")
            item.Values.Add(30, "0.0")
            ' Always closed for rectangles and ellipses.
            item.Values.Add(70, If(flag1, 1, 0))
            .EntitiesIndex += 1
            ' One VERTEX per work point, each placed after the previous one.
            For index As Integer = 0 To shape.WorkDatas.Count - 1
                Dim vtxItem As DirectDXFItem = .DirectDXF.Items.Add("VERTEX", .EntitiesIndex)
                If .HandleEnable Then
                    vtxItem.Values.Add(5, Hex(.HandleNumber))
                    .HandleNumber += 1
                End If
                If .AutoCADR13J Then
                    vtxItem.Values.Add(100, "AcDbEntity")
                End If
                vtxItem.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)
                vtxItem.Values.Add(6, ConvLineType(lineStyle))
                vtxItem.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(color), 6))
                If .AutoCADR13J Then
                    vtxItem.Values.Add(100, "AcDbVertex")
                    vtxItem.Values.Add(100, "AcDb2dVertex")
                End If
                vtxItem.Values.Add(10, shape.WorkDatas.Item(index).X)
                vtxItem.Values.Add(20, shape.WorkDatas.Item(index).Y)
                vtxItem.Values.Add(30, "0.0")
                .EntitiesIndex += 1
            Next
            Dim flag2 As Boolean = True
            ' SEQEND ends the vertex list, which is where LoadObjectPolyline stops reading.
            Dim seqItem As DirectDXFItem = .DirectDXF.Items.Add("SEQEND", .EntitiesIndex)
            If .HandleEnable Then
                seqItem.Values.Add(5, Hex(.HandleNumber))
                .HandleNumber += 1
            End If
            If .AutoCADR13J Then
                seqItem.Values.Add(100, "AcDbEntity")
            End If
            seqItem.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)
            seqItem.Values.Add(6, ConvLineType(lineStyle))
            seqItem.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(color), 6))
            .EntitiesIndex += 1
        End With
    End Sub

    ''' <summary>CIRCLE項目を追加</summary>
    ''' <param name="directDXFAddDatas"></param>
    ''' <remarks></remarks>
    Protected Sub AddEntitiesCircle(ByVal directDXFAddDatas As DirectDXFAddDatas, ByVal shape As SdoCircleShape)
        With directDXFAddDatas
            ' CIRCLE is written from centre and radius.
            Dim item As DirectDXFItem = .DirectDXF.Items.Add("CIRCLE", .EntitiesIndex)
            If .HandleEnable Then
                item.Values.Add(5, Hex(.HandleNumber))
                .HandleNumber += 1
            End If
            If .AutoCADR13J Then
                item.Values.Add(100, "AcDbEntity")
            End If
            item.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)
            item.Values.Add(6, ConvLineType(shape.LineStyle))
            item.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(shape.LineColor), 6))
            If .AutoCADR13J Then
                item.Values.Add(100, "AcDbCircle")
            End If
            item.Values.Add(10, shape.Center.X)
            item.Values.Add(20, shape.Center.Y)
            item.Values.Add(30, "0.0")
            ' The radius is added as a number.
            item.Values.Add(40, shape.Radius)
            .EntitiesIndex += 1
        End With
    End Sub

    ''' <summary>POLYLINE項目を追加</summary>
    ''' <param name="directDXFAddDatas"></param>
    ''' <remarks></remarks>
    Protected Sub AddEntitiesPolyline(ByVal directDXFAddDatas As DirectDXFAddDatas, ByVal shape As SdoShape)
        Dim lineStyle As Drawing2D.DashStyle = shape.LineStyle
        Dim color As Color = shape.LineColor
        ' Closed comes from the shape, unlike rectangles and regions.
        Dim flag1 As Boolean = shape.Closed
        Dim fill As Boolean = True
        With directDXFAddDatas
            Dim item As DirectDXFItem = .DirectDXF.Items.Add("POLYLINE", .EntitiesIndex)
            If .HandleEnable Then
                item.Values.Add(5, Hex(.HandleNumber))
                .HandleNumber += 1
            End If
            If .AutoCADR13J Then
                item.Values.Add(100, "AcDbEntity")
            End If
            item.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)
            item.Values.Add(6, ConvLineType(lineStyle))
            item.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(color), 6))
            If .AutoCADR13J Then
                item.Values.Add(100, "AcDb2dPolyline")
            End If
            item.Values.Add(66, "1")
            item.Values.Add(10, "0.0")
            item.Values.Add(20, "0.0")
            item.Values.Add(30, "0.0")
            ' Bit 1 of code 70 carries the closed state that LoadObjectPolyline reads back.
            item.Values.Add(70, If(flag1, 1, 0))
            .EntitiesIndex += 1
            ' Every work point becomes a VERTEX between header and SEQEND.
            For index As Integer = 0 To shape.WorkDatas.Count - 1
                Dim vtxItem As DirectDXFItem = .DirectDXF.Items.Add("VERTEX", .EntitiesIndex)
                If .HandleEnable Then
                    vtxItem.Values.Add(5, Hex(.HandleNumber))
                    .HandleNumber += 1
                End If
                If .AutoCADR13J Then
                    vtxItem.Values.Add(100, "AcDbEntity")
                End If
                vtxItem.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)
                vtxItem.Values.Add(6, ConvLineType(lineStyle))
                vtxItem.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(color), 6))
                If .AutoCADR13J Then
                    vtxItem.Values.Add(100, "AcDbVertex")
                    vtxItem.Values.Add(100, "AcDb2dVertex")
                End If
                vtxItem.Values.Add(10, shape.WorkDatas.Item(index).X)
                vtxItem.Values.Add(20, shape.WorkDatas.Item(index).Y)
                vtxItem.Values.Add(30, "0.0")
                .EntitiesIndex += 1
            Next
            Dim flag2 As Boolean = True
            Dim seqItem As DirectDXFItem = .DirectDXF.Items.Add("SEQEND", .EntitiesIndex)
            If .HandleEnable Then
                seqItem.Values.Add(5, Hex(.HandleNumber))
                .HandleNumber += 1
            End If
            If .AutoCADR13J Then
                seqItem.Values.Add(100, "AcDbEntity")
            End If
            seqItem.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)
            seqItem.Values.Add(6, ConvLineType(lineStyle))
            seqItem.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(color), 6))
            .EntitiesIndex += 1
        End With
    End Sub

    ''' <summary>REGION項目を追加</summary>
    ''' <param name="directDXFAddDatas"></param>
    ''' <remarks></remarks>
    Protected Sub AddEntitiesRegion(ByVal directDXFAddDatas As DirectDXFAddDatas, ByVal shape As SdoRegionShape)
        Dim lineStyle As Drawing2D.DashStyle = shape.LineStyle
        Dim color As Color = shape.LineColor
        ' Regions are always written closed.
        Dim flag1 As Boolean = True
        Dim fill As Boolean = True
        With directDXFAddDatas
            Dim item As DirectDXFItem = .DirectDXF.Items.Add("POLYLINE", .EntitiesIndex)
            If .HandleEnable Then
                item.Values.Add(5, Hex(.HandleNumber))
                .HandleNumber += 1
            End If
            If .AutoCADR13J Then
                item.Values.Add(100, "AcDbEntity")
            End If
            item.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)
            item.Values.Add(6, ConvLineType(lineStyle))
            item.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(color), 6))
            If .AutoCADR13J Then
                item.Values.Add(100, "AcDb2dPolyline")
            End If
            item.Values.Add(66, "1")
            item.Values.Add(10, "0.0")
            item.Values.Add(20, "0.0")
            item.Values.Add(30, "0.0")
            ' The flag is always 1 here.
            item.Values.Add(70, If(flag1, 1, 0))
            .EntitiesIndex += 1
            For index As Integer = 0 To shape.WorkDatas.Count - 1
                Dim vtxItem As DirectDXFItem = .DirectDXF.Items.Add("VERTEX", .EntitiesIndex)
                If .HandleEnable Then
                    vtxItem.Values.Add(5, Hex(.HandleNumber))
                    .HandleNumber += 1
                End If
                If .AutoCADR13J Then
                    vtxItem.Values.Add(100, "AcDbEntity")
                End If
                vtxItem.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)
                vtxItem.Values.Add(6, ConvLineType(lineStyle))
                vtxItem.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(color), 6))
                If .AutoCADR13J Then
                    vtxItem.Values.Add(100, "AcDbVertex")
                    vtxItem.Values.Add(100, "AcDb2dVertex")
                End If
                vtxItem.Values.Add(10, shape.WorkDatas.Item(index).X)
                vtxItem.Values.Add(20, shape.WorkDatas.Item(index).Y)
                vtxItem.Values.Add(30, "0.0")
                .EntitiesIndex += 1
            Next
            Dim flag2 As Boolean = True
            Dim seqItem As DirectDXFItem = .DirectDXF.Items.Add("SEQEND", .EntitiesIndex)
            If .HandleEnable Then
                seqItem.Values.Add(5, Hex(.HandleNumber))
                .HandleNumber += 1
            End If
            If .AutoCADR13J Then
                seqItem.Values.Add(100, "AcDbEntity")
            End If
            seqItem.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)
            seqItem.Values.Add(6, ConvLineType(lineStyle))
            seqItem.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(color), 6))
            .EntitiesIndex += 1
        End With
    End Sub

    ''' <summary>MTEXT項目を追加</summary>
    ''' <param name="directDXFAddDatas"></param>
    ''' <remarks></remarks>
    Protected Sub AddEntitiesText(ByVal directDXFAddDatas As DirectDXFAddDatas, ByVal shape As SdoTextShape, ByVal dirextDXFStyleType As DirextDXFTextStyleName)
        ' Text containing a line break is written as MTEXT; single-line text as TEXT.
        If shape.Text.IndexOf(vbCrLf) >= 0 Then
            AddEntitiesTextOfMText(directDXFAddDatas, shape, dirextDXFStyleType)
        Else
            AddEntitiesTextOfText(directDXFAddDatas, shape, dirextDXFStyleType)
        End If
        ' The frame and leader are written after the text whatever form it took; each checks its
        ' own enabled flag.
        AddEntitiesTextOfOutFrame(directDXFAddDatas, shape)
        AddEntitiesTextOfTextDrawerLine(directDXFAddDatas, shape)

    End Sub

    Protected Sub AddEntitiesTextOfMText(ByVal directDXFAddDatas As DirectDXFAddDatas, ByVal shape As SdoShape, ByVal dirextDXFStyleType As DirextDXFTextStyleName)
        Dim textshapeObj As SdoTextShape = CType(shape, SdoTextShape)
        With directDXFAddDatas
            ' One MTEXT item carries the whole text, split into chunks further down.
            Dim item As DirectDXFItem = .DirectDXF.Items.Add("MTEXT", .EntitiesIndex)
            If .HandleEnable Then
                item.Values.Add(5, Hex(.HandleNumber))
                .HandleNumber += 1
            End If
            If .AutoCADR13J Then
                item.Values.Add(100, "AcDbEntity")
            End If
            item.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)
            ' Code 62 uses the text colour rather than the line colour.
            item.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(textshapeObj.TextColor), 6))
            If .AutoCADR13J Then
                item.Values.Add(100, "AcDbMText")
            End If
            ' pinType receives the attachment point, 1 top-left to 9 bottom-right.
            Dim pinType As Integer = 0
            Dim pinPoint As New SdoPoint
            ' Horizontal text: the horizontal alignment picks the column and the pin row picks the
            ' row of the attachment point, starting from the unrotated left-bottom corner.
            If textshapeObj.TextOrientation = SdoTextOrientationTypes.Horizontal Then
                pinPoint = shape.GetLeftBottomPoint
                ' 水平文字（ドキュメント種別としての挿入点の定義）
                'データ名    タイプ  コード  説明
                ' 71         Int16   値1〜9 1=左上,2=中上,3=右上
                '4=左中,5=中中,6=右中
                '7=左下,8=中下,9=右下
                ' 72         Int16   値1〜5 水平文字と縦書き文字と境界ボックス
                'が左から右へ流れる場合, 値は次
                'の通り1=左,2=中央,3=右
                '4=整列, 5=中範囲にフィット
                'ドキュメント種別として挿入点を計算する
                pinType = 1
                ' For a box 40 wide and 10 high with left-bottom at (0, 0), centre alignment and a
                ' middle pin give point (20, 5) and attachment 5.
                Select Case textshapeObj.TextHAligin
                    Case SdoTextHAlignTypes.左揃え
                        Select Case textshapeObj.PinType
                            ' Any top pin moves the point to the top edge, any middle pin to half
                            ' the height; a bottom pin keeps it.
                            Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.CenterTop, SdoShapePinTypes.RightTop
                                pinPoint.Y += textshapeObj.Height
                                pinType = 1

                            Case SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.RightMiddle
                                pinPoint.Y += textshapeObj.Height / 2
                                pinType = 4

                            Case SdoShapePinTypes.LeftBottom, SdoShapePinTypes.CenterBottom, SdoShapePinTypes.RightBottom
                                pinType = 7

                        End Select

                    ' Centre alignment moves the point half the width to the right.
                    Case SdoTextHAlignTypes.中央揃え
                        ' The X offset is applied before the row is chosen, so it holds for all
                        ' three rows.
                        pinPoint.X += textshapeObj.Width / 2
                        Select Case textshapeObj.PinType
                            Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.CenterTop, SdoShapePinTypes.RightTop
                                pinPoint.Y += textshapeObj.Height
                                pinType = 2

                            Case SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.RightMiddle
                                pinPoint.Y += textshapeObj.Height / 2
                                pinType = 5

                            Case SdoShapePinTypes.LeftBottom, SdoShapePinTypes.CenterBottom, SdoShapePinTypes.RightBottom
                                pinType = 8

                        End Select

                    ' Right alignment moves the point a full width to the right.
                    Case SdoTextHAlignTypes.右揃え
                        pinPoint.X += textshapeObj.Width
                        Select Case textshapeObj.PinType
                            Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.CenterTop, SdoShapePinTypes.RightTop
                                pinPoint.Y += textshapeObj.Height
                                pinType = 3

                            Case SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.RightMiddle
                                pinPoint.Y += textshapeObj.Height / 2
                                pinType = 6

                            Case SdoShapePinTypes.LeftBottom, SdoShapePinTypes.CenterBottom, SdoShapePinTypes.RightBottom
                                pinType = 9

                        End Select

                End Select
                'DXF形式での回転
                pinPoint = SdoTools.GetRotationPoint(pinPoint, shape.Pin, SdoMath.Radians(shape.Angle))
                ' The point was rotated about the shape's pin by the shape's angle, so it matches
                ' where the corner is drawn.
                item.Values.Add(10, pinPoint.X)
                item.Values.Add(20, pinPoint.Y)
                item.Values.Add(30, "0.0")
                ' Code 71 stores the attachment point as text.
                item.Values.Add(71, pinType.ToString)
                Dim directoinFlag As Integer = 1
                ' Drawing direction 1 is one of the values LoadObjectMText reads back as
                ' horizontal.
                item.Values.Add(72, directoinFlag.ToString)
            Else
                ' Vertical text: the vertical alignment picks the row and the pin column picks the
                ' column.
                pinPoint = shape.GetLeftBottomPoint
                Dim pinTypeHValue As Integer = 1
                Select Case textshapeObj.TextVAligin

                    ' Top alignment moves the point to the top edge; the pin column then adds
                    ' nothing, half the width or the full width.
                    Case SdoTextVAlignTypes.上詰め
                        pinPoint.Y += textshapeObj.Height

                        Select Case textshapeObj.PinType
                            Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.LeftBottom
                                pinTypeHValue = 1

                            Case SdoShapePinTypes.CenterTop, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.CenterBottom
                                pinPoint.X += textshapeObj.Width / 2
                                pinTypeHValue = 2

                            Case SdoShapePinTypes.RightTop, SdoShapePinTypes.RightMiddle, SdoShapePinTypes.RightBottom
                                pinPoint.X += textshapeObj.Width
                                pinTypeHValue = 3
                        End Select

                    ' Middle alignment moves the point to half the height, giving attachments 4 to
                    ' 6.
                    Case SdoTextVAlignTypes.中央揃え
                        pinPoint.Y += textshapeObj.Height / 2
                        Select Case textshapeObj.PinType
                            Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.LeftBottom
                                pinTypeHValue = 4

                            Case SdoShapePinTypes.CenterTop, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.CenterBottom
                                pinPoint.X += textshapeObj.Width / 2
                                pinTypeHValue = 5

                            Case SdoShapePinTypes.RightTop, SdoShapePinTypes.RightMiddle, SdoShapePinTypes.RightBottom
                                pinPoint.X += textshapeObj.Width
                                pinTypeHValue = 6
                        End Select

                    ' Bottom alignment keeps the bottom edge and gives attachments 7 to 9.
                    Case SdoTextVAlignTypes.下詰め
                        Select Case textshapeObj.PinType
                            Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.LeftBottom
                                pinTypeHValue = 7

                            Case SdoShapePinTypes.CenterTop, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.CenterBottom
                                pinPoint.X += textshapeObj.Width / 2
                                pinTypeHValue = 8

                            Case SdoShapePinTypes.RightTop, SdoShapePinTypes.RightMiddle, SdoShapePinTypes.RightBottom
                                pinPoint.X += textshapeObj.Width
                                pinTypeHValue = 9
                        End Select

                End Select
                'DXF形式での回転
                pinPoint = SdoTools.GetRotationPoint(pinPoint, shape.Pin, SdoMath.Radians(shape.Angle))
                item.Values.Add(10, pinPoint.X)
                item.Values.Add(20, pinPoint.Y)
                item.Values.Add(30, "0.0")
                ' Code 71 receives the attachment computed from alignment and pin column.
                item.Values.Add(71, pinTypeHValue.ToString)
                Dim directoinFlag As Integer = 3
                ' Drawing direction 3 is outside 1, 2 and 5, so LoadObjectMText reads it back as
                ' vertical.
                item.Values.Add(72, directoinFlag.ToString)
            End If
            ' The font height is written as it stands.
            Dim textSize As Double = textshapeObj.TextFontHeight

            item.Values.Add(40, textSize.ToString)

            item.Values.Add(41, "0")

            ' Escaping, line order, paragraph markers and underline are applied by
            ' ProcessesMultiText before splitting.
            Dim multiTexts As String = ProcessesMultiText(textshapeObj)

            ' Long text goes out in 250-character code 3 chunks with the rest in code 1: 600
            ' characters give 250, 250 and a final 100, which LoadObjectMText joins back in order.
            Do Until multiTexts.Length <= 250
                item.Values.Add(3, multiTexts.Substring(0, 250))
                multiTexts = multiTexts.Substring(250)
            Loop
            ' The remainder, which may be empty, is always written as code 1.
            item.Values.Add(1, multiTexts)

            ' The style name matches the orientation, using the names AddStyle returned.
            item.Values.Add(7, If(textshapeObj.TextOrientation = SdoTextOrientationTypes.Horizontal, dirextDXFStyleType.HorizontalName, dirextDXFStyleType.VerticalName))
            ' The angle is written in degrees, as the shape stores it.
            item.Values.Add(50, shape.Angle)

            item.Values.Add(44, "0.9")

        End With
    End Sub

    Protected Function ProcessesMultiText(ByVal textshapeObj As SdoTextShape) As String
        ' Backslashes are doubled first; doing it after the brace step would double the
        ' backslashes just added there.
        Dim multiTexts As String = textshapeObj.Text.Replace("\", "\\")
        ' Escaped braces become literal braces again in CheckSpecialCharacter on reading.
        multiTexts = multiTexts.Replace("{", "\{")
        multiTexts = multiTexts.Replace("}", "\}")
        ' Vertical text has its line order reversed, which LoadObjectMText undoes with the same
        ' reversal.
        If (textshapeObj.TextOrientation = SdoTextOrientationTypes.Vertical) Then
            multiTexts = ExchangeMultiText(multiTexts)

        End If
        ' Line breaks become paragraph markers, which CheckSpecialCharacter turns back into CRLF.
        multiTexts = multiTexts.Replace(vbCrLf, "\P")
        ' The underline marker is put in front, where RestoreMultiText finds and removes it.
        If (textshapeObj.TextFontUnderLine = True) Then
            multiTexts = "\L" & multiTexts
        End If

        Return multiTexts
    End Function

    ''' <summary>テキスト図形のMTEXT項目で、改行コードが含まれない場合のTEXT項目を追加</summary>
    ''' <param name="directDXFAddDatas"></param>
    ''' <param name="shape"></param>
    ''' <param name="dirextDXFStyleType"></param>
    ''' <remarks></remarks>
    Protected Sub AddEntitiesTextOfText(ByVal directDXFAddDatas As DirectDXFAddDatas, ByVal shape As SdoShape, ByVal dirextDXFStyleType As DirextDXFTextStyleName)
        ' Writes one TEXT item per line; it is only called for text without CRLF, so normally
        ' there is a single line.
        Dim lineSpace As Double = 0.0#
        Dim packages() As String = Nothing
        Dim pinPoint As New SdoPoint
        Dim textshapeObj As SdoTextShape = CType(shape, SdoTextShape)
        ' Length is used as a Boolean; empty text is written as a single space so a TEXT item
        ' still appears.
        If Len(textshapeObj.Text) Then
            packages = Split(textshapeObj.Text, vbCrLf)
        Else
            ' Splitting a single space yields one element, the space itself.
            packages = Split(" ", vbCrLf)
        End If
        With directDXFAddDatas
            ' Horizontal text uses the horizontal style and alignment; vertical text is written
            ' column by column below.
            If textshapeObj.TextOrientation = SdoTextOrientationTypes.Horizontal Then
                ' The pin is the base for the alignment point's Y; the row offset below applies
                ' only when there are several lines.
                Dim startPinPoint As SdoPoint = shape.Pin
                Select Case shape.PinType
                    Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.CenterTop, SdoShapePinTypes.RightTop
                        ' With one line UBound is 0 and no shift is applied; with n extra lines
                        ' the start moves down n font heights for a top pin.
                        startPinPoint.Y -= UBound(packages) * textshapeObj.TextFontHeight
                        lineSpace = 0.0#
                    Case SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.RightMiddle
                        startPinPoint.Y -= (UBound(packages) * textshapeObj.TextFontHeight / 2)
                    Case SdoShapePinTypes.LeftBottom, SdoShapePinTypes.CenterBottom, SdoShapePinTypes.RightBottom
                End Select
                ' Each line becomes its own TEXT item, placed in order before ENDSEC.
                For index As Integer = LBound(packages) To UBound(packages)
                    Dim item As DirectDXFItem = .DirectDXF.Items.Add("TEXT", .EntitiesIndex)
                    If .HandleEnable Then
                        item.Values.Add(5, Hex(.HandleNumber))
                        .HandleNumber += 1
                    End If
                    If .AutoCADR13J Then
                        item.Values.Add(100, "AcDbEntity")
                    End If
                    item.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)

                    item.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(textshapeObj.TextColor), 6))
                    If .AutoCADR13J Then
                        item.Values.Add(100, "AcDbText")
                    End If
                    Dim lineSpace2 As Double = (textshapeObj.TextFontHeight * (UBound(packages) - index))
                    ' The first point starts from the unrotated left-bottom corner raised by the
                    ' line offset.
                    pinPoint = shape.GetLeftBottomPoint
                    pinPoint.Y += lineSpace2
                    'DXF形式での回転
                    pinPoint = SdoTools.GetRotationPoint(pinPoint, shape.Pin, SdoMath.Radians(shape.Angle))
                    ' The first point goes in codes 10 and 20 after rotation about the pin.
                    item.Values.Add(10, pinPoint.X)
                    item.Values.Add(20, pinPoint.Y)
                    item.Values.Add(30, "0.0")
                    item.Values.Add(40, CStr(textshapeObj.TextFontHeight))
                    item.Values.Add(1, packages(index))
                    item.Values.Add(50, CStr(shape.Angle))
                    ' Horizontal lines always use the horizontal style.
                    item.Values.Add(7, dirextDXFStyleType.HorizontalName)
                    'DXF形式で描画
                    pinPoint = shape.GetLeftBottomPoint
                    ' Code 72 of 0, 1 or 2 gives left, centre or right, and the alignment point
                    ' moves by none, half or all of the width.
                    Select Case textshapeObj.TextHAligin
                        Case SdoTextHAlignTypes.左揃え
                            item.Values.Add(72, "0")

                        Case SdoTextHAlignTypes.中央揃え
                            item.Values.Add(72, "1")
                            pinPoint.X += textshapeObj.Width / 2

                        Case SdoTextHAlignTypes.右揃え
                            item.Values.Add(72, "2")
                            pinPoint.X += textshapeObj.Width
                    End Select
                    ' The alignment point's Y comes from the pin-based start plus the line offset
                    ' rather than from the corner.
                    pinPoint.Y = startPinPoint.Y + lineSpace2
                    'DXF形式での回転
                    pinPoint = SdoTools.GetRotationPoint(pinPoint, shape.Pin, SdoMath.Radians(shape.Angle))
                    ' The alignment point is rotated about the pin like the first point.
                    item.Values.Add(11, pinPoint.X)
                    item.Values.Add(21, pinPoint.Y)
                    item.Values.Add(31, "0.0")

                    'AutoCADマニュアル DXF 解説 version 2.6 (June 2017)
                    'DXF,TEXT,GroupCode,項目名,説明,内容 ***
                    'DXF,TEXT,73,First Alignment Point,The second alignment point in OCS. 
                    '以下のグループに対する値がゼロでない場合に使用される。(groups 71, 72, or 73)

                    'TEXT,76 Vertical text justification type (optional; default = 0): integer 
                    '（オプション,デフォルト = 0)
                    'Some values might apply only to certain MTEXT or TEXT objects.
                    '（いくつかの値はMTEXTかTEXTオブジェクトに適用されるだけだろう）
                    '0 = 上詰め（Top）
                    '1 = 中央揃え（Middle）
                    '2 =下詰め（Bottom）
                    '3 = ベースライン

                    If directDXFAddDatas.AutoCADR13J Then
                        item.Values.Add(100, "AcDbText")
                    End If
                    ' Code 73 of 0 keeps baseline vertical justification.
                    item.Values.Add(73, "0")
                    .EntitiesIndex += 1
                Next
            Else
                ' Vertical text: each line becomes a column, written with the vertical style.
                Dim list As Integer = LBound(packages)
                While (list <= UBound(packages))
                    Dim item As DirectDXFItem = .DirectDXF.Items.Add("TEXT", .EntitiesIndex)
                    If .HandleEnable Then
                        item.Values.Add(5, Hex(.HandleNumber))
                        .HandleNumber += 1
                    End If
                    If .AutoCADR13J Then
                        item.Values.Add(100, "AcDbEntity")
                    End If
                    item.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)

                    item.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(textshapeObj.TextColor), 6))

                    If .AutoCADR13J Then
                        item.Values.Add(100, "AcDbText")
                    End If
                    '縦書きの場合は左上始点のままでよいのではないか
                    Dim lineSpace2 As Double = (textshapeObj.TextFontHeight * (UBound(packages) - list)) + textshapeObj.TextFontHeight / 2.0!
                    ' Columns are placed right to left: with one line of height 4, the column
                    ' centre is 2 from the left edge, and earlier lines sit further right.
                    pinPoint = shape.GetLeftBottomPoint
                    pinPoint.X += lineSpace2
                    ' The first point is at the top of the box in the column's centre.
                    pinPoint.Y += textshapeObj.Height
                    'DXF形式での回転
                    pinPoint = SdoTools.GetRotationPoint(pinPoint, shape.Pin, SdoMath.Radians(shape.Angle))
                    item.Values.Add(10, pinPoint.X)
                    item.Values.Add(20, pinPoint.Y)
                    item.Values.Add(30, "0.0")
                    item.Values.Add(40, CStr(textshapeObj.TextFontHeight))
                    item.Values.Add(1, packages(list))
                    item.Values.Add(50, CStr(shape.Angle))
                    ' The vertical style carries the flag that LoadObjectText reads back as
                    ' vertical.
                    item.Values.Add(7, dirextDXFStyleType.VerticalName)

                    pinPoint = shape.GetLeftBottomPoint
                    pinPoint.X += lineSpace2

                    ' Code 72 of 0, 1 or 2 gives top, middle or bottom, and the alignment point
                    ' moves to the top, the middle or stays at the bottom.
                    Select Case textshapeObj.TextVAligin
                        Case SdoTextVAlignTypes.上詰め
                            item.Values.Add(72, "0")
                            pinPoint.Y += textshapeObj.Height

                        Case SdoTextVAlignTypes.中央揃え
                            item.Values.Add(72, "1")
                            pinPoint.Y += textshapeObj.Height / 2

                        Case SdoTextVAlignTypes.下詰め
                            item.Values.Add(72, "2")

                    End Select

                    'DXF形式での回転
                    pinPoint = SdoTools.GetRotationPoint(pinPoint, shape.Pin, SdoMath.Radians(shape.Angle))

                    ' The alignment point is rotated about the pin and written in codes 11 and 21.
                    item.Values.Add(11, pinPoint.X)
                    item.Values.Add(21, pinPoint.Y)
                    item.Values.Add(31, "0.0")

                    If directDXFAddDatas.AutoCADR13J Then
                        item.Values.Add(100, "AcDbText")
                    End If
                    list += 1
                    .EntitiesIndex += 1
                End While
            End If
        End With
    End Sub

    ''' <summary>テキスト図形の枠の図形項目を追加</summary>
    ''' <param name="directDXFAddDatas"></param>
    ''' <param name="shape"></param>
    ''' <remarks></remarks>
    Protected Sub AddEntitiesTextOfOutFrame(ByVal directDXFAddDatas As DirectDXFAddDatas, ByVal shape As SdoShape)
        ' The frame is written only when the text shape draws its outline.
        If shape.LineDraw = True Then
            Dim lineStyle As Drawing2D.DashStyle = shape.LineStyle
            Dim color As Color = shape.LineColor
            Dim flag1 As Boolean = True
            Dim fill As Boolean = True
            With directDXFAddDatas
                Dim item As DirectDXFItem = .DirectDXF.Items.Add("POLYLINE", .EntitiesIndex)
                If .HandleEnable Then
                    item.Values.Add(5, Hex(.HandleNumber))
                    .HandleNumber += 1
                End If
                If .AutoCADR13J Then
                    item.Values.Add(100, "AcDbEntity")
                End If
                item.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)
                item.Values.Add(6, ConvLineType(lineStyle))
                item.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(color), 6))

                If .AutoCADR13J Then
                    item.Values.Add(100, "AcDb2dPolyline")
                End If
                item.Values.Add(66, "1")
                item.Values.Add(10, "0.0")
                item.Values.Add(20, "0.0")
                item.Values.Add(30, "0.0")
                ' The frame is a closed POLYLINE through the shape's work points.
                item.Values.Add(70, If(flag1, 1, 0))
                .EntitiesIndex += 1

                ' One VERTEX per work point, followed by SEQEND.
                For index As Integer = 0 To shape.WorkDatas.Count - 1
                    Dim vtxItem As DirectDXFItem = .DirectDXF.Items.Add("VERTEX", .EntitiesIndex)
                    If .HandleEnable Then
                        vtxItem.Values.Add(5, Hex(.HandleNumber))
                        .HandleNumber += 1
                    End If
                    If .AutoCADR13J Then
                        vtxItem.Values.Add(100, "AcDbEntity")
                    End If
                    vtxItem.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)
                    vtxItem.Values.Add(6, ConvLineType(lineStyle))
                    vtxItem.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(color), 6))

                    If .AutoCADR13J Then
                        vtxItem.Values.Add(100, "AcDbVertex")
                        vtxItem.Values.Add(100, "AcDb2dVertex")
                    End If
                    vtxItem.Values.Add(10, shape.WorkDatas.Item(index).X)
                    vtxItem.Values.Add(20, shape.WorkDatas.Item(index).Y)
                    vtxItem.Values.Add(30, "0.0")
                    .EntitiesIndex += 1
                Next
                Dim flag2 As Boolean = True
                Dim seqItem As DirectDXFItem = .DirectDXF.Items.Add("SEQEND", .EntitiesIndex)
                If .HandleEnable Then
                    seqItem.Values.Add(5, Hex(.HandleNumber))
                    .HandleNumber += 1
                End If
                If .AutoCADR13J Then
                    seqItem.Values.Add(100, "AcDbEntity")
                End If
                seqItem.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)
                seqItem.Values.Add(6, ConvLineType(lineStyle))
                seqItem.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(color), 6))
                .EntitiesIndex += 1
            End With
        End If
    End Sub


    ''' <summary>TEXT図形の出力項目で引き出し線がある場合の図形項目を追加</summary>
    ''' <param name="directDXFAddDatas"></param>
    ''' <param name="shape"></param>
    ''' <remarks></remarks>
    Protected Sub AddEntitiesTextOfTextDrawerLine(ByVal directDXFAddDatas As DirectDXFAddDatas, ByVal shape As SdoShape)
        ' The leader is written as an open polyline, followed by an arrow tip when one is set.
        Dim textshapeObj As SdoTextShape = CType(shape, SdoTextShape)

        ' Nothing is written when the leader is switched off.
        If textshapeObj.TextDrawerLineDraw Then

            Dim lineStyle As Drawing2D.DashStyle = textshapeObj.TextDrawerLineStyle
            Dim color As Color = textshapeObj.TextDrawerLineColor
            ' The leader line itself is never closed.
            Dim flag1 As Boolean = False
            Dim fill As Boolean = True
            With directDXFAddDatas
                Dim item As DirectDXFItem = .DirectDXF.Items.Add("POLYLINE", .EntitiesIndex)
                If .HandleEnable Then
                    item.Values.Add(5, Hex(.HandleNumber))
                    .HandleNumber += 1
                End If
                If .AutoCADR13J Then
                    item.Values.Add(100, "AcDbEntity")
                End If
                item.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)
                item.Values.Add(6, ConvLineType(lineStyle))
                item.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(color), 6))

                If .AutoCADR13J Then
                    item.Values.Add(100, "AcDb2dPolyline")
                End If
                item.Values.Add(66, "1")
                item.Values.Add(10, "0.0")
                item.Values.Add(20, "0.0")
                item.Values.Add(30, "0.0")
                ' Code 70 is 0 for the open leader.
                item.Values.Add(70, If(flag1, 1, 0))
                .EntitiesIndex += 1

                ' The leader vertices are the stored leader points, not the shape's work points.
                For index As Integer = 0 To textshapeObj.TextDrawerLinePoints.Count - 1
                    Dim vtxItem As DirectDXFItem = .DirectDXF.Items.Add("VERTEX", .EntitiesIndex)
                    If .HandleEnable Then
                        vtxItem.Values.Add(5, Hex(.HandleNumber))
                        .HandleNumber += 1
                    End If
                    If .AutoCADR13J Then
                        vtxItem.Values.Add(100, "AcDbEntity")
                    End If
                    vtxItem.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)
                    vtxItem.Values.Add(6, ConvLineType(lineStyle))
                    vtxItem.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(color), 6))

                    If .AutoCADR13J Then
                        vtxItem.Values.Add(100, "AcDbVertex")
                        vtxItem.Values.Add(100, "AcDb2dVertex")
                    End If
                    vtxItem.Values.Add(10, textshapeObj.TextDrawerLinePoints.Item(index).X)
                    vtxItem.Values.Add(20, textshapeObj.TextDrawerLinePoints.Item(index).Y)
                    vtxItem.Values.Add(30, "0.0")
                    .EntitiesIndex += 1
                Next
                Dim flag2 As Boolean = True
                Dim seqItem As DirectDXFItem = .DirectDXF.Items.Add("SEQEND", .EntitiesIndex)
                If .HandleEnable Then
                    seqItem.Values.Add(5, Hex(.HandleNumber))
                    .HandleNumber += 1
                End If
                If .AutoCADR13J Then
                    seqItem.Values.Add(100, "AcDbEntity")
                End If
                seqItem.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)
                seqItem.Values.Add(6, ConvLineType(lineStyle))
                seqItem.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(color), 6))

                .EntitiesIndex += 1

                '引出し線部・矢印部の追加
                Select Case textshapeObj.TextDrawerLineTipType
                    ' The tip is added after the leader and only for the two arrow types; any
                    ' other tip type adds nothing.
                    Case SdoTextDrawerLineTipTypes.OpenArrow
                        'オープン矢印の場合
                        Dim arrowPoints As SdoPointCollection = textshapeObj.GetTextDrawerLineArrowPoints(textshapeObj.TextDrawerLinePoints, textshapeObj.TextDrawerLineSize, textshapeObj.TextDrawerLineAngle)
                        ' An open arrow is drawn as lines from the first arrow point to each of
                        ' the others.
                        For index As Integer = 1 To arrowPoints.Count - 1
                            Dim lineItem As DirectDXFItem = .DirectDXF.Items.Add("LINE", .EntitiesIndex)
                            If .HandleEnable Then
                                lineItem.Values.Add(5, Hex(.HandleNumber))
                                .HandleNumber += 1
                            End If
                            If .AutoCADR13J Then
                                lineItem.Values.Add(100, "AcDbEntity")
                            End If
                            lineItem.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)
                            lineItem.Values.Add(6, ConvLineType(lineStyle))
                            lineItem.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(color), 6))
                            If .AutoCADR13J Then
                                lineItem.Values.Add(100, "AcDbLine")
                            End If
                            ' Every line starts at the first arrow point, so the arrow fans out
                            ' from one point.
                            lineItem.Values.Add(10, arrowPoints.Item(0).X)
                            lineItem.Values.Add(20, arrowPoints.Item(0).Y)
                            lineItem.Values.Add(30, "0.0")
                            lineItem.Values.Add(11, arrowPoints.Item(index).X)
                            lineItem.Values.Add(21, arrowPoints.Item(index).Y)
                            lineItem.Values.Add(31, "0.0")
                            .EntitiesIndex += 1
                        Next
                    ' A filled arrow is written as a closed POLYLINE through all arrow points.
                    Case SdoTextDrawerLineTipTypes.FillArrow
                        '塗り潰し矢印の場合
                        Dim flag1_2 As Boolean = True
                        Dim arrowpolylineItem As DirectDXFItem = .DirectDXF.Items.Add("POLYLINE", .EntitiesIndex)
                        If .HandleEnable Then
                            arrowpolylineItem.Values.Add(5, Hex(.HandleNumber))
                            .HandleNumber += 1
                        End If
                        If .AutoCADR13J Then
                            arrowpolylineItem.Values.Add(100, "AcDbEntity")
                        End If
                        arrowpolylineItem.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)
                        arrowpolylineItem.Values.Add(6, ConvLineType(lineStyle))
                        arrowpolylineItem.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(color), 6))

                        If .AutoCADR13J Then
                            arrowpolylineItem.Values.Add(100, "AcDb2dPolyline")
                        End If
                        arrowpolylineItem.Values.Add(66, "1")
                        arrowpolylineItem.Values.Add(10, "0.0")
                        arrowpolylineItem.Values.Add(20, "0.0")
                        arrowpolylineItem.Values.Add(30, "0.0")
                        ' flag1 becomes True here because this branch handles only the filled
                        ' arrow, so the arrow polyline is closed.
                        flag1 = textshapeObj.TextDrawerLineTipType = SdoTextDrawerLineTipTypes.FillArrow
                        arrowpolylineItem.Values.Add(70, If(flag1, 1, 0))
                        .EntitiesIndex += 1

                        ' The arrow points are computed from the leader points, size and angle the
                        ' same way as for the open arrow.
                        Dim arrowPoints As SdoPointCollection = textshapeObj.GetTextDrawerLineArrowPoints(textshapeObj.TextDrawerLinePoints, textshapeObj.TextDrawerLineSize, textshapeObj.TextDrawerLineAngle)
                        For index As Integer = 0 To arrowPoints.Count - 1
                            Dim arrowvtxItem As DirectDXFItem = .DirectDXF.Items.Add("VERTEX", .EntitiesIndex)
                            If .HandleEnable Then
                                arrowvtxItem.Values.Add(5, Hex(.HandleNumber))
                                .HandleNumber += 1
                            End If
                            If .AutoCADR13J Then
                                arrowvtxItem.Values.Add(100, "AcDbEntity")
                            End If
                            arrowvtxItem.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)
                            arrowvtxItem.Values.Add(6, ConvLineType(lineStyle))
                            arrowvtxItem.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(color), 6))

                            If .AutoCADR13J Then
                                arrowvtxItem.Values.Add(100, "AcDbVertex")
                                arrowvtxItem.Values.Add(100, "AcDb2dVertex")
                            End If
                            arrowvtxItem.Values.Add(10, arrowPoints.Item(index).X)
                            arrowvtxItem.Values.Add(20, arrowPoints.Item(index).Y)
                            arrowvtxItem.Values.Add(30, "0.0")
                            .EntitiesIndex += 1
                        Next

                        Dim flag2_2 As Boolean = True
                        Dim arrowseqItem As DirectDXFItem = .DirectDXF.Items.Add("SEQEND", .EntitiesIndex)
                        If .HandleEnable Then
                            arrowseqItem.Values.Add(5, Hex(.HandleNumber))
                            .HandleNumber += 1
                        End If
                        If .AutoCADR13J Then
                            arrowseqItem.Values.Add(100, "AcDbEntity")
                        End If
                        arrowseqItem.Values.Add(8, CType(shape.Layer.Tag, DirectDXFLayerDatas).DXFName)
                        arrowseqItem.Values.Add(6, ConvLineType(lineStyle))
                        arrowseqItem.Values.Add(62, Right(Space(6) & CadColor.GetNearColorIndex(color), 6))

                        .EntitiesIndex += 1
                End Select

            End With
        End If
    End Sub
    ''' <summary>IMAGE項目を追加</summary>
    ''' <param name="directDXFAddDatas"></param>
    ''' <param name="imageShape"></param>
    ''' <param name="filePath"></param>
    ''' <remarks></remarks>
    Protected Sub AddEntitiesImage(ByVal directDXFAddDatas As DirectDXFAddDatas, _
                                   ByVal imageShape As SdoImageShape, _
                                   ByVal classesRasterVariablesDic As Dictionary(Of String, Boolean), _
                                   ByVal objectRasterVariablesDic As Dictionary(Of String, Boolean), _
                                   ByVal filePath As String _
                                   )
        ' An IMAGE needs a saved file, an IMAGE entity, a raster class once per Append and, in
        ' OBJECTS, one IMAGEDEF linked through a shared handle.
        With directDXFAddDatas
            ' The image is saved first so its relative file name can go into the IMAGEDEF item.
            Dim saveImageName As String = SaveImageFile(imageShape, filePath)
            ' Width per pixel: a shape 20 wide with a 200-pixel image gives 0.1.
            Dim dirTopW As Double = imageShape.Width / imageShape.ImageWidth
            ' The width vector points along the shape angle: at 0 degrees it is (0.1, 0).
            Dim dirTopX As Double = Math.Cos(SdoMath.Radians(imageShape.Angle)) * dirTopW
            Dim dirTopY As Double = Math.Sin(SdoMath.Radians(imageShape.Angle)) * dirTopW
            ' Height per pixel, computed like the width.
            Dim dirLeftH As Double = imageShape.Height / imageShape.ImageHeight
            ' The height vector is turned 90 degrees from the width vector.
            Dim dirLeftX As Double = Math.Cos(SdoMath.Radians(imageShape.Angle + 90.0#)) * dirLeftH
            Dim dirLeftY As Double = Math.Sin(SdoMath.Radians(imageShape.Angle + 90.0#)) * dirLeftH

            Dim item As DirectDXFItem = .DirectDXF.Items.Add("IMAGE", .EntitiesIndex)
            If .HandleEnable Then
                item.Values.Add(5, Hex(.HandleNumber))
                .HandleNumber += 1
            End If
            If .AutoCADR13J Then
                item.Values.Add(100, "AcDbEntity")
                item.Values.Add(8, CType(imageShape.Layer.Tag, DirectDXFLayerDatas).DXFName)
                item.Values.Add(92, "0")
            End If
            If .AutoCADR13J Then
                item.Values.Add(100, "AcDbRasterImage")
                item.Values.Add(90, "0")
            End If

            ' The insertion point is the first work point.
            item.Values.Add(10, imageShape.WorkDatas.Item(0).X)
            item.Values.Add(20, imageShape.WorkDatas.Item(0).Y)
            item.Values.Add(30, "0.0")
            ' These vectors are what LoadObjectImage measures to rebuild the size and angle.
            item.Values.Add(11, dirTopX.ToString)
            item.Values.Add(21, dirTopY.ToString)
            item.Values.Add(31, "0.0")
            item.Values.Add(12, dirLeftX.ToString)
            item.Values.Add(22, dirLeftY.ToString)
            item.Values.Add(32, "0.0")
            ' Codes 13 and 23 are the pixel size, which LoadObjectImage multiplies by the vector
            ' lengths.
            item.Values.Add(13, imageShape.ImageWidth)
            item.Values.Add(23, imageShape.ImageHeight)
            ' The handle written to code 340 is only added when handles are enabled.
            Dim handleValue1 As String = "&HFF"
            If .HandleEnable Then
                ' This handle is reserved for the IMAGEDEF and passed to AddObjects, where it
                ' becomes that item's code 5, so LoadObjectImage can match the two.
                handleValue1 = Hex(.HandleNumber)
                item.Values.Add(340, handleValue1)
                .HandleNumber += 1
            End If
            item.Values.Add(70, "15")
            item.Values.Add(280, "0")
            item.Values.Add(281, "50")
            item.Values.Add(282, "50")
            item.Values.Add(283, "0")
            Dim handleValue2 As String = "&HFF"
            If .HandleEnable Then
                ' A second handle is reserved and passed along as well.
                handleValue2 = Hex(.HandleNumber)
                item.Values.Add(360, handleValue2)
                .HandleNumber += 1
            End If
            item.Values.Add(71, "1")
            item.Values.Add(91, "2")
            ' The clip boundary has two corners, from -0.5 to the pixel size minus 0.5 in each
            ' direction.
            item.Values.Add(14, "-0.5")
            item.Values.Add(24, "-0.5")
            item.Values.Add(14, (imageShape.ImageWidth - 0.5))
            item.Values.Add(24, (imageShape.ImageHeight - 0.5))
            ' EntitiesIndex is advanced before the CLASSES and OBJECTS sections are changed.
            .EntitiesIndex += 1
            ' The raster class is added only for the first image of this Append.
            If classesRasterVariablesDic.ContainsKey("RASTERVARIABLES") = False Then
                AddClasses(directDXFAddDatas.DirectDXF)
                classesRasterVariablesDic.Add("RASTERVARIABLES", True)
            End If
            ' The IMAGEDEF is added for every image, and the raster object only once.
            AddObjects(directDXFAddDatas, imageShape, saveImageName, handleValue1, handleValue2, objectRasterVariablesDic)
        End With
    End Sub

    ''' <summary>CLASSES項目に項目を追加</summary>
    ''' <param name="directDXFStream"></param>
    ''' <remarks></remarks>
    Protected Sub AddClasses(ByVal directDXFStream As DirectDXFStream)
        ' Adds the raster class before the CLASSES section's ENDSEC when that section exists.
        With directDXFStream
            Dim sectionIndex As Integer = GetSectionItemStartIndex(.Items, "SECTION", "CLASSES")
            ' The section must be found at an index greater than 0.
            If sectionIndex > 0 Then
                For i As Integer = sectionIndex + 1 To .Items.Count - 1
                    Dim directDXFItem As DirectDXFItem = .Items(i)
                    Select Case directDXFItem.Name
                        ' sectionIndex becomes the ENDSEC position, where the class is placed.
                        Case "ENDSEC"
                            sectionIndex = i
                            Exit For
                    End Select
                Next
                ' The index is passed ByRef and advanced by the callee.
                AddClassesRasterVariables(directDXFStream, sectionIndex)
            End If
        End With
    End Sub

    ''' <summary>CLASSES項目にRASTERVARIABLES項目を追加</summary>
    ''' <param name="directDXFStream"></param>
    ''' <param name="classesIndex"></param>
    ''' <remarks></remarks>
    Protected Sub AddClassesRasterVariables(ByVal directDXFStream As DirectDXFStream, ByRef classesIndex As Integer)
        ' The class record is placed at the given index.
        Dim item As DirectDXFItem = directDXFStream.Items.Add("CLASS", classesIndex)
        item.Values.Add(1, "RASTERVARIABLES")
        item.Values.Add(2, "AcDbRasterVariables")
        item.Values.Add(3, "ISM")
        item.Values.Add(90, "255")
        item.Values.Add(91, "2")
        item.Values.Add(280, "0")
        item.Values.Add(281, "0")
        ' The ByRef index moves past the new item so another addition would follow it.
        classesIndex += 1
    End Sub

    ''' <summary>OBJECTS項目に項目を追加</summary>
    ''' <param name="directDXFAddDatas"></param>
    ''' <param name="shape"></param>
    ''' <param name="saveImageName"></param>
    ''' <param name="imageDefNo"></param>
    ''' <remarks></remarks>
    Protected Sub AddObjects(ByVal directDXFAddDatas As DirectDXFAddDatas, ByVal shape As SdoShape, ByVal saveImageName As String, ByVal imageDefNo As String, ByVal imageDefReactorNo As String, ByVal objectRasterVariablesDic As Dictionary(Of String, Boolean))
        ' OBJECTS is rescanned on each call, so the ENDSEC position reflects items added for
        ' earlier images.
        With directDXFAddDatas
            ' Without an OBJECTS section neither the raster object nor the IMAGEDEF is written.
            Dim sectionIndex As Integer = GetSectionItemStartIndex(.DirectDXF.Items, "SECTION", "OBJECTS")
            If sectionIndex >= 0 Then
                ' The scan stops at the section's ENDSEC, where new items are placed.
                For i As Integer = sectionIndex + 1 To .DirectDXF.Items.Count - 1
                    Dim directDXFItem As DirectDXFItem = .DirectDXF.Items(i)
                    Select Case directDXFItem.Name
                        Case "ENDSEC"
                            sectionIndex = i
                            Exit For
                    End Select
                Next
                ' The raster object is written once per Append; the set is shared across all
                ' images.
                If objectRasterVariablesDic.ContainsKey("RASTERVARIABLES") = False Then
                    AddObjectsRasterVariables(directDXFAddDatas, sectionIndex)
                    objectRasterVariablesDic.Add("RASTERVARIABLES", True)
                End If
                ' The IMAGEDEF follows, using the index the raster step may have advanced.
                AddObjectsImageDef(directDXFAddDatas, sectionIndex, shape, saveImageName, imageDefNo)
            End If
        End With
    End Sub

    ''' <summary>OBJECTS項目にRASTERVARIABLES項目を追加</summary>
    ''' <param name="directDXFAddDatas"></param>
    ''' <param name="objectsIndex"></param>
    ''' <remarks></remarks>
    Protected Sub AddObjectsRasterVariables(ByVal directDXFAddDatas As DirectDXFAddDatas, ByRef objectsIndex As Integer)
        ' Writes the single raster object before ENDSEC and advances the index past it.
        With directDXFAddDatas
            ' A handle is added only when handles are enabled.
            Dim rvItem As DirectDXFItem = .DirectDXF.Items.Add("RASTERVARIABLES", objectsIndex)
            If .HandleEnable Then
                rvItem.Values.Add(5, Hex(.HandleNumber))
                .HandleNumber += 1
            End If
            rvItem.Values.Add(102, "{ACAD_REACTORS")
            rvItem.Values.Add(102, "}")
            If .AutoCADR13J Then
                rvItem.Values.Add(100, "AcDbRasterVariables")
            End If
            rvItem.Values.Add(90, "0")
            rvItem.Values.Add(70, "1")
            rvItem.Values.Add(71, "1")
            rvItem.Values.Add(72, "1")
            ' The ByRef index is advanced so the IMAGEDEF added next follows this object.
            objectsIndex += 1
        End With
    End Sub

    ''' <summary>OBJECTS項目にIMAGEDEF項目を追加</summary>
    ''' <param name="directDXFAddDatas"></param>
    ''' <param name="objectsIndex"></param>
    ''' <param name="shape"></param>
    ''' <param name="saveImageName"></param>
    ''' <param name="imageDefNo"></param>
    ''' <remarks></remarks>
    Protected Sub AddObjectsImageDef(ByVal directDXFAddDatas As DirectDXFAddDatas, ByRef objectsIndex As Integer, ByVal shape As SdoShape, ByVal saveImageName As String, ByVal imageDefNo As String)
        ' Writes the definition that LoadObjectImage finds by matching its code 5 against an
        ' image's code 340.
        With directDXFAddDatas
            Dim imageObj As SdoImageShape = CType(shape, SdoImageShape)
            Dim idItem As DirectDXFItem = .DirectDXF.Items.Add("IMAGEDEF", objectsIndex)
            ' The handle is the one reserved in AddEntitiesImage, not a newly allocated number.
            If .HandleEnable Then
                idItem.Values.Add(5, imageDefNo)
            End If
            idItem.Values.Add(102, "{ACAD_REACTORS")
            idItem.Values.Add(102, "}")

            If .AutoCADR13J Then
                idItem.Values.Add(100, "AcDbRasterImageDef")
            End If
            idItem.Values.Add(90, "0")
            ' The file name is relative to the DXF folder, as SaveImageFile returns it.
            idItem.Values.Add(1, saveImageName)
            ' Codes 10 and 20 carry the pixel size.
            idItem.Values.Add(10, imageObj.ImageWidth)
            idItem.Values.Add(20, imageObj.ImageHeight)
            idItem.Values.Add(280, "1")
            idItem.Values.Add(281, "5")

            ' The ByRef index moves past the new definition.
            objectsIndex += 1
        End With
    End Sub

    ''' <summary>DXF出力用のイメージファイルを保存しフルパス名を返す</summary>
    ''' <param name="imageShape">保存するイメージ</param>
    ''' <param name="filePath">出力完了するDXFフルパス名</param>
    ''' <returns>保存されたフルパス名を返す</returns>
    Protected Function SaveImageFile(ByVal imageShape As SdoImageShape, ByVal filePath As String) As String
        ' An empty result is returned when saving fails.
        Dim returnValue As String = ""
        Try
            ' The image folder is named after the DXF file without its extension.
            Dim name As String = System.IO.Path.GetFileName(filePath)
            Dim ext As String = System.IO.Path.GetExtension(name)
            Dim fileTitle As String = name.Substring(0, name.Length - ext.Length)
            ' For "plan.dxf" the folder is "plan.files", next to the DXF file.
            Dim directoryName As String = fileTitle + ".files"
            ' The folder is created on first use and reused for later images.
            Dim imgDirectoryPath As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(filePath), directoryName)
            If Directory.Exists(imgDirectoryPath) = False Then
                Directory.CreateDirectory(imgDirectoryPath)
            End If
            ' Files are named after the shape key, so each image shape gets its own file.
            Dim fileName As String = "Image" + imageShape.Key.ToString
            ' A plain image is saved as PNG; a divided image is written as its combined bytes, EMF
            ' for metafiles and PNG otherwise.
            If imageShape.Image IsNot Nothing Then
                fileName += ".png"
                Dim fullPath As String = System.IO.Path.Combine(imgDirectoryPath, fileName)
                Try
                    imageShape.Image.Save(fullPath, System.Drawing.Imaging.ImageFormat.Png)
                Catch ex As Exception
                    Throw
                End Try

            ElseIf imageShape.DivideImage IsNot Nothing Then
                ' The extension follows the divided image's metafile flag.
                If imageShape.DivideImage.IsMetaFile = True Then
                    fileName += ".emf"
                Else
                    fileName += ".png"
                End If
                Dim fullPath As String = System.IO.Path.Combine(imgDirectoryPath, fileName)
                Try
                    System.IO.File.WriteAllBytes(fullPath, imageShape.DivideImage.ToOneImageBytes)
                Catch ex As Exception
                    Throw
                End Try

            End If
            ' The returned path is relative, such as "plan.files\Image12.png", which GetImagePath
            ' resolves against the DXF folder when reading.
            returnValue = System.IO.Path.Combine(directoryName, fileName)

        Catch ex As Exception
            ' Any failure while creating the folder or writing is shown in a message box and the
            ' empty result is returned.
            Dim msg As String = "イメージファイルの保存に失敗しました。" + ControlChars.CrLf + ControlChars.CrLf + ex.Message
            MessageBox.Show(msg)
        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' Returns the index of the first item with the given name whose code 2 equals typeName, or -1
    ''' when none exists.
    ''' </summary>
    Protected Function GetSectionItemStartIndex(ByVal items As DirectDXFStreamItems, ByVal sectionName As String, ByVal typeName As String) As Integer
        ' Starting at -1 makes the first search begin at index 0.
        Dim returnValue As Integer = -1
        Do While True
            ' Each search starts one past the previous hit, so items with the right name but
            ' another code 2 are stepped over.
            returnValue = items.FindName(sectionName, returnValue + 1)
            If returnValue < 0 Then
                Exit Do
            Else
                ' The comparison is exact and case-sensitive.
                If items(returnValue).Values.GetData(2) = typeName Then
                    Exit Do
                End If
            End If
        Loop
        Return returnValue
    End Function

    ''' <summary>
    ''' Maps a drawing line style to one of the five names AddLtype makes sure exist; this is the
    ''' inverse of Load's classification, so styles round-trip.
    ''' </summary>
    Protected Function ConvLineType(ByVal lineStyle As Drawing2D.DashStyle) As String
        Dim returnValue As String = ""
        ' Dash becomes DASHED, Dot becomes DOT, DashDot becomes DASHDOT and DashDotDot becomes
        ' DIVIDE.
        Select Case lineStyle
            Case Drawing2D.DashStyle.Solid
                returnValue = "CONTINUOUS"
            Case Drawing2D.DashStyle.Dash
                returnValue = "DASHED"
            Case Drawing2D.DashStyle.Dot
                returnValue = "DOT"
            Case Drawing2D.DashStyle.DashDot
                returnValue = "DASHDOT"
            Case Drawing2D.DashStyle.DashDotDot
                returnValue = "DIVIDE"
            ' Other styles, such as Custom, are written as CONTINUOUS.
            Case Else
                returnValue = "CONTINUOUS"
        End Select
        Return returnValue
    End Function

    ''' <summary>DXF変換対象のレイヤー名を返す</summary>
    ''' <param name="name">変換するレイヤー名</param>
    ''' <returns>DXF向けのレイヤー名</returns>
    ''' <remarks></remarks>
    Protected Function ConvLayerName(ByVal name As String) As String
        'フィルター文字の変換（英文字はすべて大文字になる）
        name = UCase(name)
        ' The converted name is built one character at a time.
        Dim newName As String = ""

        Dim charTxt As String = ""
        ' Mid and Len are 1-based, so positions run from 1 to the length.
        For i As Integer = 1 To Len(name)
            charTxt = Mid(name, i, 1)
            ' Characters whose Asc code exceeds 255 in magnitude are treated as wide characters;
            ' the Abs covers negative Asc results.
            If Math.Abs(Asc(charTxt)) > 255 Then
                ' Wide characters ordering before the full-width digit zero become an underscore
                ' and the others are kept; the order comes from String.Compare.
                If String.Compare(charTxt, "０") < 0 Then
                    newName += "_"
                Else
                    newName += charTxt
                End If
            Else
                ' Among single-byte characters only $, -, _, digits and upper-case letters are
                ' kept; everything else becomes an underscore.
                Select Case charTxt
                    Case "$", "-", "_"
                        newName += charTxt
                    Case "0" To "9"
                        newName += charTxt
                    Case "A" To "Z"
                        newName += charTxt
                    ' "Wall 1.a" becomes "WALL_1_A".
                    Case Else
                        newName += "_"
                End Select
            End If
        Next
        Return newName
    End Function
#End Region

End Class
