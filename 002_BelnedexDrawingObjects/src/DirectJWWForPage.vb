Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D

''' <summary>
''' 直書きJWWをPageに読込む処理を行う
''' </summary>
Public Class DirectJWWforPage
    ''' <summary>
    ''' 読込みの進捗
    ''' </summary>
    Public Event Progress(ByVal sender As Object, ByVal e As SdoProgressEventArgs)

    ''' <summary>
    ''' レイヤごとのインデックス
    ''' </summary>
    Protected _layerIndex As Integer = 0

    ''' <summary>
    ''' JWWファイル内レイヤ(Glay-Lay)と実際に使用するSdoLayerを関連づける
    ''' </summary>
    Protected _jwwLayerDic As Dictionary(Of String, SdoLayer) = Nothing

    ''' <summary>
    ''' ロードしたjwwデータの範囲
    ''' </summary>
    Protected _loadJWWDataRangeRect As New SdoRectRegion

    ''' <summary>
    ''' 描画のために必要なオブジェクト
    ''' </summary>
    Protected _drawingObject As New DrawingObject

    ''' <summary>
    ''' 制御文字を有効とするか
    ''' </summary>
    Protected _controlCharacter As Boolean = True

    ''' <summary>
    ''' レイヤグループ名
    ''' </summary>
    Private _loadLayerGroupName As String = ""
    ''' <summary>
    ''' オーナデータ
    ''' </summary>
    Private _loadLayerOwnerData As Integer = 0
    ''' <summary>
    ''' Undo処理
    ''' </summary>
    Private _loadUndoBuffer As SdoUndoBuffer = Nothing

    ''' <summary>
    ''' 描画を行う処理
    ''' 描画のためのオブジェクトとSdoPageが必要
    ''' </summary>
    ''' <param name="page">ページ</param>
    ''' <param name="undoBuffer">アンドゥバッファ</param>
    ''' <param name="layerGroupName">グループ名</param>
    ''' <param name="layerOwnerData">所有者</param>
    ''' <param name="workPageContainer">作業用に利用するページが所属するコンテナ</param>
    ''' <param name="directJWW">JWWオブジェクト</param>
    ''' <param name="isOffset">オフセットを行う刻は、Trueとする</param>
    ''' <param name="offsetX">移動量　X</param>
    ''' <param name="offsetY">移動量　Y</param>
    ''' <param name="lineWidth">線幅</param>
    ''' <returns>追加した図形の数</returns>
    Public Function Load(ByVal page As SdoPage, ByVal undoBuffer As SdoUndoBuffer, ByVal layerGroupName As String, ByVal layerOwnerData As Integer, ByVal workPageContainer As Control, ByVal directJWW As DirectJWWStream, Optional ByVal isOffset As Boolean = False, Optional ByVal offsetX As Double = 0, Optional ByVal offsetY As Double = 0, Optional ByVal lineWidth As Single = -1) As Integer
        ' Every layer and shape created during this load is collected in these two lists, so the
        ' undo entries at the end and the optional offset cover exactly what this call added.
        Dim addedLayerList As New List(Of SdoLayer)
        Dim addedShapeList As New List(Of SdoShape)

        ' Items holds the parsed JWW content; its header and DrawData.DataSet feed every loader
        ' below.
        Dim jww As DirectJWWConstants.JwwDataFile = directJWW.Items
        Dim blockLayer As SdoLayer = Nothing

        ' The layer count before loading becomes the first index handed to the JWW layers when
        ' they are renumbered after loading.
        _layerIndex = page.Layers.Count
        ' A fresh map for each call, so GetLayerObject resolves a group/layer pair to a page layer
        ' at most once per load and later elements on the same pair reuse it.
        _jwwLayerDic = New Dictionary(Of String, SdoLayer)
        ' The range is reset here and grown by AddMaxMin each time a shape is added, so after
        ' loading it bounds every loaded shape; its X1/Y1 corner drives the offset below.
        _loadJWWDataRangeRect.InitMaxMin()

        ' These three values are stored in fields because GetLayerObject needs them and is called
        ' deep inside the per-element loaders without them as parameters.
        _loadLayerGroupName = layerGroupName
        _loadLayerOwnerData = layerOwnerData
        _loadUndoBuffer = undoBuffer

        ' Progress starts at 0 before any element is read and is raised at 100 just before
        ' returning.
        RaiseEvent Progress(Me, New SdoProgressEventArgs(0))

        'Status初期化
        _drawingObject.Initialize(jww.Header, workPageContainer)

        'ソリッド情報を追加
        For loopCount As Integer = 1 To directJWW.Items.DrawData.DataSet.SolidDataCount
            ' Solids are all added before the draw-order loop, so they enter the shape collection
            ' ahead of lines, arcs and text. The JWW per-type arrays are read from index 1.
            LoadObjectSolidData(page, directJWW, directJWW.Items.Header, directJWW.Items.DrawData.DataSet.SolidData(loopCount), addedLayerList, addedShapeList)
        Next
        For loopCount As Integer = 1 To directJWW.Items.DrawData.DataSet.TextDataCount
            ' Every text record goes through the image loader first; only records starting with
            ' "^@BM" become images, and LoadObjectTextData skips exactly those, so each text
            ' record is turned into one kind of shape at most.
            LoadObjectBmpData(page, directJWW, directJWW.Items.Header, directJWW.Items.DrawData.DataSet.TextData(loopCount), addedLayerList, addedShapeList)
        Next

        Dim progressValue As Integer = 0
        Dim loadCntValue As Integer = 0
        ' Only the draw-order list is counted for progress, because solids and images were loaded
        ' above without reporting.
        For loopCount As Integer = 1 To jww.DrawData.DataSet.DrawOrderCount
            ' Percent done before this element. With 200 elements, the 51st step gives 50 / 200 *
            ' 100 = 25. Convert.ToInt32 rounds to the nearest integer, half to even.
            Dim newValue As Integer = Convert.ToInt32(loadCntValue / jww.DrawData.DataSet.DrawOrderCount * 100)
            ' The event is raised only when the whole percentage changes, so a large file raises
            ' at most about a hundred events, not one per element.
            If newValue <> progressValue Then
                progressValue = newValue
                RaiseEvent Progress(Me, New SdoProgressEventArgs(newValue))
            End If
            ' The draw-order index itself is passed; LoadObject looks up the element type and its
            ' position in the per-type array.
            LoadObject(page, directJWW, directJWW.Items.Header, directJWW.Items.DrawData.DataSet, loopCount, addedLayerList, addedShapeList)
            loadCntValue += 1
        Next

        ' The map holds both newly created and reused layers; they are sorted by their Text and
        ' numbered consecutively after the layers already on the page. With 3 earlier layers and
        ' two mapped layers, the alphabetically first gets index 3 and the other 4.
        Dim sortLayerList As List(Of KeyValuePair(Of String, SdoLayer)) = SortByValue(_jwwLayerDic)
        For loopCount As Integer = 0 To sortLayerList.Count - 1
            sortLayerList(loopCount).Value.SetIndex(loopCount + _layerIndex)
        Next

        ' Moving shapes so that the range's X1/Y1 corner lands on (offsetX, offsetY): with a
        ' corner at (100, 50) and an offset of (0, 0), each shape moves by (-100, -50).
        If isOffset Then
            For Each shapeObj As SdoShape In addedShapeList
                ' Only shapes without a parent are moved; child shapes are skipped here.
                If shapeObj.ParentShapeKey = -1 Then
                    shapeObj.MoveOffset(offsetX - _loadJWWDataRangeRect.X1, offsetY - _loadJWWDataRangeRect.Y1)
                    shapeObj.Refresh()
                End If
            Next
        End If
        ' Undo entries are written after all shapes exist and after the offset, so the recorded
        ' additions reflect the final positions. Only layers created in this load are recorded;
        ' reused layers are not in this list.
        For Each layerObj As SdoLayer In addedLayerList
            undoBuffer.AddLayer(SdoUndoActionTypes.Add, layerObj)
        Next
        For Each shapeObj As SdoShape In addedShapeList
            ' As with the offset, only top-level shapes get an Add entry.
            If shapeObj.ParentShapeKey = -1 Then
                undoBuffer.AddShape(SdoUndoActionTypes.Add, shapeObj.Key, True, False)
            End If
        Next
        RaiseEvent Progress(Me, New SdoProgressEventArgs(100))

        ' The count is the number of entries collected in addedShapeList by the loaders, not the
        ' number of records in the file; skipped records and failed images are not counted.
        Return addedShapeList.Count
    End Function

    ''' <summary>
    ''' オブジェクトを描画する
    ''' </summary>
    Protected Sub LoadObject(
        ByVal page As SdoPage,
        ByVal directJWW As DirectJWWStream,
        ByVal header As DirectJWWConstants.DirectJWWHeader,
        ByVal dataSet As DirectJWWConstants.DataSet,
        ByVal selectIndex As Integer,
        ByVal addedLayerList As List(Of SdoLayer),
        ByVal addedShapeList As List(Of SdoShape)
    )
        Dim selectDataListNumber As Integer = 0
        ' DataTypeOrder is the element's position inside the array for its type, such as LineData
        ' or CircleArcData, while selectIndex is its position in the drawing order.
        selectDataListNumber = CInt(dataSet.DrawOrder(selectIndex).DataTypeOrder)

        ' Type codes handled: 1 line, 2 circle or arc, 3 point, 4 text, 7 block; 5 is accepted and
        ' does nothing, and any other code falls through with nothing added.
        Select Case dataSet.DrawOrder(selectIndex).DataType
            Case 1
                LoadObjectLineData(page, directJWW, header, dataSet.LineData(selectDataListNumber), addedLayerList, addedShapeList)
            Case 2
                ' ZenEnFlg = 1 marks a full circle or ellipse, which becomes a closed
                ' circle/ellipse shape instead of an arc.
                If dataSet.CircleArcData(selectDataListNumber).ZenEnFlg <> 1 Then
                    LoadObjectCircleArcData(page, directJWW, header, dataSet.CircleArcData(selectDataListNumber), addedLayerList, addedShapeList)
                Else
                    LoadObjectCircleData(page, directJWW, header, dataSet.CircleArcData(selectDataListNumber), addedLayerList, addedShapeList)
                End If
            Case 3
                LoadObjectPointData(page, directJWW, header, dataSet.PointData(selectDataListNumber), addedLayerList, addedShapeList)
            Case 4
                LoadObjectTextData(page, directJWW, header, dataSet.TextData(selectDataListNumber), addedLayerList, addedShapeList)
            Case 5
                '寸法線は呼び出されない
            Case 7
                ' A block is expanded into a flattened data set that is loaded through LoadObject
                ' again, so its contents go through the same per-type loaders.
                LoadObjectBlockData(page, directJWW, header, dataSet.BlockData(selectDataListNumber), selectIndex, addedLayerList, addedShapeList)
        End Select

    End Sub

    ''' <summary>
    ''' ソリッドを追加する
    ''' </summary>
    Protected Sub LoadObjectSolidData(
        ByVal page As SdoPage,
        ByVal directJWW As DirectJWWStream,
        ByVal header As DirectJWWConstants.DirectJWWHeader,
        ByVal solidData As DirectJWWConstants.SolidData,
        ByVal addedLayerList As List(Of SdoLayer),
        ByVal addedShapeList As List(Of SdoShape)
    )
        ' Resolving the layer first means that, if a page layer with the same name already exists,
        ' its previous shapes are removed before this solid is added.
        Dim layerObj As SdoLayer = GetLayerObject(page, directJWW, solidData.GLayer, solidData.Layer, addedLayerList)
        Dim shapeObj As SdoShape = Nothing
        ' Pen styles 105 and 106 are round solids; 111 produces no shape; every other style is
        ' handed to AddOtherSolidData.
        Select Case solidData.PenStyle
            Case 105, 106
                ' For round solids X3 holds the sweep angle in radians and EndY the flatness. A
                ' sweep of 2π within 1e-5 is a full shape; anything else, such as π/2, is an arc.
                If Math.Abs(Math.Abs(solidData.X3) - (2 * Math.PI)) > 0.00001 Then
                    ' A flatness of exactly 1 together with a sweep larger than 0.1 radians is
                    ' drawn as a true circle or circular arc; other cases are sampled as ellipses.
                    If solidData.EndY = 1 AndAlso 0.1 < Math.Abs(solidData.X3) Then
                        shapeObj = AddCircleArcSolidData(page, layerObj, header, solidData)
                    Else
                        shapeObj = AddEllipseArcSolidData(page, layerObj, header, solidData)
                    End If
                Else
                    If solidData.EndY = 1 AndAlso 0.1 < Math.Abs(solidData.X3) Then
                        shapeObj = AddCircleSolidData(page, layerObj, header, solidData)
                    Else
                        shapeObj = AddEllipseSolidData(page, layerObj, header, solidData)
                    End If
                End If
            Case 111
            Case Else
                shapeObj = AddOtherSolidData(page, layerObj, header, solidData)
        End Select
        ' Every solid is filled with the color of its pen color index, then counted and added to
        ' the loaded range like the other loaders.
        If Not (shapeObj Is Nothing) Then
            shapeObj.FillDraw = True
            shapeObj.FillColor = _drawingObject.PenStyle(solidData.PenColor).Color
            shapeObj.Refresh()

            addedShapeList.Add(shapeObj)
            _loadJWWDataRangeRect.AddMaxMin(shapeObj.RectRegion)
        End If
    End Sub

    ''' <summary>
    ''' ソリッドの円弧を図形追加
    ''' </summary>
    Protected Function AddCircleArcSolidData(
        ByVal page As SdoPage,
        ByVal layerObj As SdoLayer,
        ByVal header As DirectJWWConstants.DirectJWWHeader,
        ByVal solidData As DirectJWWConstants.SolidData
    ) As SdoShape
        ' Every coordinate read from the file is multiplied by header.Scale(0); StartX/StartY is
        ' the center and EndX the outer radius.
        Dim basePointX As Double = solidData.StartX * header.Scale(0) '基準点x
        Dim basePointY As Double = solidData.StartY * header.Scale(0) '基準点y
        Dim basePoint As New SdoPoint(basePointX, basePointY)
        Dim radius As Double = solidData.EndX * header.Scale(0) '半径
        Dim startAngle As Double = 0 '始角
        Dim moveAngle As Double = 0 '始角から動くべき角度
        ' The angle is start angle (Y2) plus tilt (X2); a negative sweep is applied to the start,
        ' so the arc always runs from the smaller to the larger angle. With Y2 = 0, X2 = 0 and X3
        ' = -π/2, the arc runs from -π/2 to 0.
        If solidData.X3 < 0 Then
            startAngle = solidData.Y2 + solidData.X2 + solidData.X3
            moveAngle = solidData.Y2 + solidData.X2
        Else
            startAngle = solidData.Y2 + solidData.X2
            moveAngle = solidData.Y2 + solidData.X2 + solidData.X3
        End If

        '円弧　開始点と終点を求める
        Dim startPoint As SdoPoint =
            SdoTools.GetRotationPoint(New SdoPoint(basePointX + radius, basePointY), New SdoPoint(basePointX, basePointY), startAngle)
        ' Both end points come from rotating the point one radius to the right of the center about
        ' the center, so they lie on the outer circle.
        Dim endPoint As SdoPoint =
            SdoTools.GetRotationPoint(New SdoPoint(basePointX + radius, basePointY), New SdoPoint(basePointX, basePointY), moveAngle)

        ' The outer boundary is sampled as a polyline between the two end points, with the
        ' subdivision limits taken from the page root.
        Dim beginSegmentPointCollection As SdoPointCollection =
            SdoTools.CreateArcPoints(basePoint, radius, startPoint, endPoint, page.Root.CircleDivMinCount, page.Root.CircleDivMaxLineLength)

        ' Y3 is the inner radius; the inner arc uses the same end points and center and becomes
        ' the single hole of the region.
        Dim oppSegmentR As Double = solidData.Y3 * header.Scale(0)
        Dim endSegmentPointCollection() As SdoPointCollection = New SdoPointCollection(0) {}
        endSegmentPointCollection(0) = SdoTools.CreateArcPoints(basePoint, oppSegmentR, startPoint, endPoint, page.Root.CircleDivMinCount, page.Root.CircleDivMaxLineLength)

        ' The region is the outer arc points with one inner point collection, so the filled area
        ' is the band between the two radii.
        Return page.Shapes.AddRegion(beginSegmentPointCollection, endSegmentPointCollection, endSegmentPointCollection.Length, layerObj.Key)
    End Function

    ''' <summary>
    ''' ソリッドの楕円弧を図形追加
    ''' </summary>
    Protected Function AddEllipseArcSolidData(
        ByVal page As SdoPage,
        ByVal layerObj As SdoLayer,
        ByVal header As DirectJWWConstants.DirectJWWHeader,
        ByVal solidData As DirectJWWConstants.SolidData
    ) As SdoShape
        ' The solid is turned into an arc record so GetEllipsePoints can sample it like an
        ' ordinary elliptical arc.
        Dim circleArcData As DirectJWWConstants.CircleArcData =
        ConvertSolidDataToCircleArcData(solidData)
        ' The polyline is built in a detached collection and copied into a page polyline at the
        ' end, so only the finished closed outline is added to the page.
        Dim shapeColleciton As New SdoShapeCollection(Nothing)
        Dim shapeObj As SdoShape = shapeColleciton.AddPolyline(layerObj.Key)

        ' GetEllipsePoints already scales, rotates by the tilt and translates the points, so they
        ' are final page coordinates.
        Dim ellipsePoints As SdoPoint() = GetEllipsePoints(header, circleArcData)
        Dim innerR As Double
        Dim oppSolidObj As SdoShape

        ' The outer arc is walked forward and the inner arc backward, so the closed polyline
        ' traces the band as one continuous outline.
        For loopCount As Integer = 0 To ellipsePoints.Length - 1
            shapeObj.Vertexes.Add(ellipsePoints(loopCount).X, ellipsePoints(loopCount).Y)
        Next

        ' Y3 is left unscaled because GetEllipsePoints applies header.Scale(0) itself.
        innerR = solidData.Y3

        ' For pen style 106 the flatness is recomputed so the inner minor semi-axis is shorter
        ' than the outer by the same amount as the major: with radius 10, flatness 0.5 and inner
        ' radius 8, the new flatness is (10 * -0.5 + 8) / 8 = 0.375, giving an inner minor of 3 =
        ' 5 - 2. For style 105 the inner ellipse keeps the outer flatness.
        If circleArcData.PenStyle = 106 Then
            circleArcData.Henpeiritsu = (circleArcData.Hankei * (circleArcData.Henpeiritsu - 1) + innerR) / innerR
        End If
        circleArcData.Hankei = innerR
        ellipsePoints = GetEllipsePoints(header, circleArcData)
        For loopCount As Integer = ellipsePoints.Length - 1 To 0 Step -1
            shapeObj.Vertexes.Add(ellipsePoints(loopCount).X, ellipsePoints(loopCount).Y)
        Next

        ' The angle stays 0 because the tilt is already in the vertex coordinates.
        shapeObj.Angle = 0
        shapeObj.PinType = SdoShapePinTypes.CenterMiddle
        shapeObj.Closed = True
        shapeObj.Refresh()

        ' The page polyline is created on the same layer and takes the built outline through
        ' Import.
        oppSolidObj = page.Shapes.AddPolyline(layerObj.Key)
        oppSolidObj.Import(shapeObj)
        Return oppSolidObj
    End Function

    ''' <summary>
    ''' ソリッドの円を図形追加
    ''' </summary>
    Protected Function AddCircleSolidData(
        ByVal page As SdoPage,
        ByVal layerObj As SdoLayer,
        ByVal header As DirectJWWConstants.DirectJWWHeader,
        ByVal solidData As DirectJWWConstants.SolidData
    ) As SdoShape
        ' Center and outer radius are scaled the same way as in the arc variant.
        Dim basePointX As Double = solidData.StartX * header.Scale(0)
        Dim basePointY As Double = solidData.StartY * header.Scale(0)
        Dim basePoint As New SdoPoint(basePointX, basePointY)
        '円 図形
        Dim outerRadius As Double = solidData.EndX * header.Scale(0) '外径
        ' A full circle is sampled for the outer boundary using the page root's subdivision
        ' limits.
        Dim outerPointCollection As SdoPointCollection = SdoTools.CreateCirclePoints(basePoint, outerRadius, page.Root.CircleDivMinCount, page.Root.CircleDivMaxLineLength)
        ' Y3 is the inner radius; the inner circle becomes the only hole of the region, giving a
        ' filled ring.
        Dim innerRadius As Double = solidData.Y3 * header.Scale(0) '内径
        Dim innerPointCollection() As SdoPointCollection = New SdoPointCollection(0) {}
        innerPointCollection(0) = SdoTools.CreateCirclePoints(basePoint, innerRadius, page.Root.CircleDivMinCount, page.Root.CircleDivMaxLineLength)
        Return page.Shapes.AddRegion(outerPointCollection, innerPointCollection, innerPointCollection.Length, layerObj.Key)
    End Function

    ''' <summary>
    ''' ソリッドの楕円を図形追加
    ''' </summary>
    Protected Function AddEllipseSolidData(
        ByVal page As SdoPage,
        ByVal layerObj As SdoLayer,
        ByVal header As DirectJWWConstants.DirectJWWHeader,
        ByVal solidData As DirectJWWConstants.SolidData
    ) As SdoShape

        ' This scaled center is kept as the rotation pin for both ellipses below.
        Dim basePointX As Double = solidData.StartX * header.Scale(0)
        Dim basePointY As Double = solidData.StartY * header.Scale(0)
        Dim basePoint As New SdoPoint(basePointX, basePointY)

        '楕円生成
        Dim circleArcData As DirectJWWConstants.CircleArcData =
        ConvertSolidDataToCircleArcData(solidData)
        Dim rectPoints(1) As Point

        ' GetEllipseInf returns the unrotated bounding box as integer points; the tilt is applied
        ' afterwards through Angle.
        rectPoints = GetEllipseInf(header, circleArcData)

        basePointX = rectPoints(0).X
        basePointY = rectPoints(0).Y
        Dim rectX2 As Double = rectPoints(1).X
        Dim rectY2 As Double = rectPoints(1).Y

        Dim shapeObj As SdoShape

        ' Both ellipses are built in a detached collection; only their computed outlines reach the
        ' page, as a region at the end.
        Dim shapeObjCollection As New SdoShapeCollection(Nothing)
        Dim shapeObjOpp As SdoShape
        shapeObj =
        shapeObjCollection.AddEllipse(basePointX, basePointY, rectX2, rectY2, layerObj.Key)

        ' The inner ellipse keeps the outer flatness and only swaps the radius for Y3.
        circleArcData.Hankei = solidData.Y3
        rectPoints = GetEllipseInf(header, circleArcData)

        basePointX = rectPoints(0).X
        basePointY = rectPoints(0).Y
        rectX2 = rectPoints(1).X
        rectY2 = rectPoints(1).Y

        shapeObjOpp = shapeObjCollection.AddEllipse(basePointX, basePointY, rectX2, rectY2, layerObj.Key)

        ' X2 is the tilt in radians; Angle takes degrees. Both shapes use the scaled center as pin
        ' with CenterMiddle, so they rotate about the ellipse center.
        shapeObj.Angle = SdoMath.Degrees(solidData.X2)
        shapeObjOpp.Angle = SdoMath.Degrees(solidData.X2)

        shapeObj.Pin = basePoint
        shapeObj.PinType = SdoShapePinTypes.CenterMiddle
        shapeObjOpp.Pin = basePoint
        shapeObjOpp.PinType = SdoShapePinTypes.CenterMiddle

        ' Refresh must run before WorkDatas is read, so the imported outlines include the
        ' rotation.
        shapeObj.Refresh()
        shapeObjOpp.Refresh()

        Dim shapeCollection As New SdoPointCollection

        Dim shapeCollection2(0) As SdoPointCollection

        ' The outer outline becomes the region boundary and the inner outline its one hole.
        shapeCollection.Import(shapeObj.WorkDatas)

        shapeCollection2(0) = New SdoPointCollection
        shapeCollection2(0).Import(shapeObjOpp.WorkDatas)

        Return page.Shapes.AddRegion(shapeCollection, shapeCollection2, shapeCollection2.Length, layerObj.Key)
    End Function

    ''' <summary>
    ''' ソリッドのその他の図形を追加
    ''' </summary>
    Protected Function AddOtherSolidData(
        ByVal page As SdoPage,
        ByVal layerObj As SdoLayer,
        ByVal header As DirectJWWConstants.DirectJWWHeader,
        ByVal solidData As DirectJWWConstants.SolidData
    ) As SdoShape
        ' As in the elliptical arc case, the outline is assembled on a detached polyline and then
        ' copied into the page.
        Dim shapeObjCollection As New SdoShapeCollection(Nothing)
        Dim shapeObj As SdoShape = shapeObjCollection.AddPolyline(layerObj.Key)
        ' GetSolidPoints gives four corners for pen styles below 101 and a sampled elliptical
        ' outline for 101; for other styles it returns its one-element default array.
        Dim solidPoint As DirectJWWConstants.JWWPoint() = GetSolidPoints(header, solidData)

        ' The JWW points are copied into SdoPoint values first, then added as vertexes.
        Dim shapePointCollection((solidPoint.Length - 1)) As SdoPoint
        Dim addedShapeObj As SdoShape

        For loopCount As Integer = 0 To solidPoint.Length - 1
            shapePointCollection(loopCount).X = solidPoint(loopCount).X
            shapePointCollection(loopCount).Y = solidPoint(loopCount).Y
        Next

        For loopCount As Integer = 0 To shapePointCollection.Length - 1
            shapeObj.Vertexes.Add(shapePointCollection(loopCount).X, shapePointCollection(loopCount).Y)
        Next

        ' The polyline is closed so the fill set by LoadObjectSolidData covers the enclosed area.
        shapeObj.Closed = True
        shapeObj.Refresh()

        addedShapeObj = page.Shapes.AddPolyline(layerObj.Key)
        addedShapeObj.Import(shapeObj)
        Return addedShapeObj
    End Function

    ''' <summary>
    ''' ソリッドをCircleArcDataに変換する
    ''' </summary>
    Protected Function ConvertSolidDataToCircleArcData(ByRef solidData As DirectJWWConstants.SolidData) As DirectJWWConstants.CircleArcData
        ' Field mapping for round solids: StartX/StartY center, EndX radius, EndY flatness, X2
        ' tilt, Y2 start angle, X3 sweep. The same mapping is used in ModifySolid.
        Dim circleArcData As New DirectJWWConstants.CircleArcData

        circleArcData.GroupNo = solidData.GroupNo
        circleArcData.PenStyle = solidData.PenStyle '線種
        circleArcData.PenColor = solidData.PenColor '色
        circleArcData.PenWidth = solidData.PenWidth '線幅
        circleArcData.Layer = solidData.Layer 'レイヤ
        circleArcData.GLayer = solidData.GLayer 'グループ
        circleArcData.Flg = solidData.Flg '各種フラグ
        circleArcData.StartX = solidData.StartX '中心
        circleArcData.StartY = solidData.StartY '中心
        circleArcData.Hankei = solidData.EndX '半径
        circleArcData.KaishiKaku = solidData.Y2 '始角
        circleArcData.EnkoKaku = solidData.X3 '円弧角
        circleArcData.KatamukiKaku = solidData.X2 '傾き角
        circleArcData.Henpeiritsu = solidData.EndY '扁平率
        ' Y3 = 100 marks a full shape; any other Y3 leaves ZenEnFlg at its default.
        If solidData.Y3 = 100 Then circleArcData.ZenEnFlg = 1 '全円フラグ
        Return circleArcData
    End Function

    ''' <summary>
    ''' ソリッドが表す図形の座標を収集する
    ''' </summary>
    Protected Function GetSolidPoints(ByVal header As DirectJWWConstants.DirectJWWHeader, ByVal solidData As DirectJWWConstants.SolidData) As DirectJWWConstants.JWWPoint()
        Dim angle1 As Double
        Dim angle2 As Double
        Dim lastIndex As Integer
        Dim circleArcData As DirectJWWConstants.CircleArcData
        Dim solidPoints(0) As DirectJWWConstants.JWWPoint
        ' Below 101 a solid is a quadrilateral whose corners are (StartX, StartY), (EndX, EndY),
        ' (X2, Y2) and (X3, Y3), each scaled.
        If solidData.PenStyle < 101 Then
            ReDim solidPoints(3)
            solidPoints(0).X = solidData.StartX * header.Scale(0)
            solidPoints(0).Y = solidData.StartY * header.Scale(0)
            solidPoints(1).X = solidData.EndX * header.Scale(0)
            solidPoints(1).Y = solidData.EndY * header.Scale(0)
            solidPoints(2).X = solidData.X2 * header.Scale(0)
            solidPoints(2).Y = solidData.Y2 * header.Scale(0)
            solidPoints(3).X = solidData.X3 * header.Scale(0)
            solidPoints(3).Y = solidData.Y3 * header.Scale(0)
        ElseIf solidData.PenStyle = 101 Then '楕円
            circleArcData = ConvertSolidDataToCircleArcData(solidData)
            Dim ellipsePoints As SdoPoint() = GetEllipsePoints(header, circleArcData)
            ReDim solidPoints(ellipsePoints.Length - 1)
            For loopCount As Integer = 0 To ellipsePoints.Length - 1
                solidPoints(loopCount).X = ellipsePoints(loopCount).X
                solidPoints(loopCount).Y = ellipsePoints(loopCount).Y
            Next

            Select Case solidData.Y3
                ' Y3 = 0 appends the center, so the closed polygon is a sector.
                Case 0
                    '中心座標を加えて閉じる
                    ReDim Preserve solidPoints(UBound(solidPoints) + 1)
                    solidPoints(UBound(solidPoints)).X = solidData.StartX * header.Scale(0)
                    solidPoints(UBound(solidPoints)).Y = solidData.StartY * header.Scale(0)
                ' Y3 of 5 or 100 adds nothing, so closing the polygon joins the arc's two ends
                ' directly; any other Y3 not listed also adds nothing.
                Case 5, 100
                    '座標を追加しない
                Case -1
                    '両端の接線の交点を加えて閉じる
                    lastIndex = UBound(solidPoints)
                    ' Tangent directions: the polar angle of each end point around the center,
                    ' minus the tilt, is mapped to the ellipse parameter with ChangeAngle using
                    ' 1/flatness, turned a quarter turn, mapped back with the flatness, and the
                    ' tilt is added again.
                    angle1 = GetAngle(circleArcData.StartX * header.Scale(0), circleArcData.StartY * header.Scale(0), solidPoints(0).X, solidPoints(0).Y) - circleArcData.KatamukiKaku
                    angle2 = GetAngle(circleArcData.StartX * header.Scale(0), circleArcData.StartY * header.Scale(0), solidPoints(lastIndex).X, solidPoints(lastIndex).Y) - circleArcData.KatamukiKaku
                    ' On a circle (flatness 1) both ChangeAngle calls leave the angle unchanged,
                    ' so the tangent is simply the radius direction plus π/2.
                    angle1 = ChangeAngle(angle1, 1, 1 / circleArcData.Henpeiritsu) + Math.PI / 2
                    angle2 = ChangeAngle(angle2, 1, 1 / circleArcData.Henpeiritsu) + Math.PI / 2
                    angle1 = ChangeAngle(angle1, 1, circleArcData.Henpeiritsu) + circleArcData.KatamukiKaku
                    angle2 = ChangeAngle(angle2, 1, circleArcData.Henpeiritsu) + circleArcData.KatamukiKaku
                    ReDim Preserve solidPoints(lastIndex + 1)
                    ' The added point is where the two end tangents meet; when they are parallel
                    ' within 1e-5, GetCrossPoint returns a point with Infomation 0 and X, Y left
                    ' at their defaults, and that point is appended.
                    solidPoints(UBound(solidPoints)) =
                    GetCrossPoint(
                    solidPoints(0).X,
                    solidPoints(0).Y,
                    solidPoints(0).X + Math.Cos(angle1),
                    solidPoints(0).Y + Math.Sin(angle1),
                    solidPoints(lastIndex).X,
                    solidPoints(lastIndex).Y,
                    solidPoints(lastIndex).X + Math.Cos(angle2),
                    solidPoints(lastIndex).Y + Math.Sin(angle2)
                    )
            End Select
        End If
        Return solidPoints
    End Function

    ''' <summary>
    ''' 画像を追加する
    ''' </summary>
    Protected Sub LoadObjectBmpData(
        ByVal page As SdoPage,
        ByVal directJWW As DirectJWWStream,
        ByVal header As DirectJWWConstants.DirectJWWHeader,
        ByVal textData As DirectJWWConstants.TextData,
        ByVal addedLayerList As List(Of SdoLayer),
        ByVal addedShapeList As List(Of SdoShape)
    )
        ' Only text beginning with "^@BM" is an image reference; shorter or other text returns
        ' immediately.
        If textData.Text.Length < 4 OrElse textData.Text.Substring(0, 4) <> "^@BM" Then Return

        Dim layerObj As SdoLayer = GetLayerObject(page, directJWW, textData.GLayer, textData.Layer, addedLayerList)
        ' The text start point becomes the image's base point.
        Dim basePoint As New SdoPoint(textData.StartX * header.Scale(0), textData.StartY * header.Scale(0))
        Dim textValue As String = textData.Text
        ' After the 4-character prefix the text holds comma-separated fields: file name, width,
        ' height. At least three fields are needed for the indexing below.
        Dim textItems() As String = textValue.Split(","c)
        Dim fileName As String = textItems(0).Substring(4)
        ' Width and height are converted to numbers and scaled like coordinates.
        Dim imageWidth As Double = Utilities.ConvertValue.ToDouble(textItems(1)) * header.Scale(0)
        Dim imageHeight As Double = Utilities.ConvertValue.ToDouble(textItems(2)) * header.Scale(0)
        Dim imageSize As New SdoSize(imageWidth, imageHeight)
        Dim imageInfo As SdoImageInfo = Nothing
        ' A file that cannot be opened is ignored: the exception is caught, imageInfo stays
        ' Nothing and no shape is added.
        Try
            imageInfo = SdoImageInfo.FromFile(fileName)
        Catch ex As Exception
        End Try
        If imageInfo IsNot Nothing Then
            Try
                ' The image info is disposed in the Finally block whether or not a shape was
                ' created.
                Dim divideImage As SdoDivideImage = SdoDivideImage.FromImageInfo(imageInfo)
                If divideImage IsNot Nothing Then
                    ' A successfully loaded image is added, refreshed, counted and added to the
                    ' loaded range, like the other loaders.
                    Dim shapeObj As SdoShape = page.Shapes.AddImage(basePoint, imageSize, divideImage, layerObj.Key)
                    shapeObj.Refresh()
                    addedShapeList.Add(shapeObj)
                    _loadJWWDataRangeRect.AddMaxMin(shapeObj.RectRegion)
                End If
            Finally
                imageInfo.Dispose()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' 線を追加する
    ''' </summary>
    Protected Sub LoadObjectLineData(
        ByVal page As SdoPage,
        ByVal directJWW As DirectJWWStream,
        ByVal header As DirectJWWConstants.DirectJWWHeader,
        ByVal lineData As DirectJWWConstants.LineData,
        ByVal addedLayerList As List(Of SdoLayer),
        ByVal addedShapeList As List(Of SdoShape)
    )
        ' Both end points are scaled; the pen color index chooses both the color and, through
        ' GetLineWidth, the width.
        Dim layerObj As SdoLayer = GetLayerObject(page, directJWW, lineData.GLayer, lineData.Layer, addedLayerList)
        Dim startX As Double = lineData.StartX * header.Scale(0)
        Dim startY As Double = lineData.StartY * header.Scale(0)
        Dim endX As Double = lineData.EndX * header.Scale(0)
        Dim endY As Double = lineData.EndY * header.Scale(0)
        Dim shapeObj As SdoShape = page.Shapes.AddLine(startX, startY, endX, endY, layerObj.Key)
        shapeObj.LineColor = _drawingObject.PenStyle(lineData.PenColor).Color
        ' The line type comes from the pen style code, mapped by GetDrawStyle.
        shapeObj.LineStyle = GetDrawStyle(lineData.PenStyle)
        shapeObj.LineWidth = CSng(GetLineWidth(lineData.PenColor))
        ' All non-snap flags are set on every loaded shape.
        shapeObj.NonSnapFlags = SdoShapeNonSnapFlags.All
        shapeObj.Refresh()
        addedShapeList.Add(shapeObj)
        _loadJWWDataRangeRect.AddMaxMin(shapeObj.RectRegion)
    End Sub

    ''' <summary>
    ''' 円弧を追加する
    ''' </summary>
    Protected Sub LoadObjectCircleArcData(
        ByVal page As SdoPage,
        ByVal directJWW As DirectJWWStream,
        ByVal header As DirectJWWConstants.DirectJWWHeader,
        ByVal circleArcData As DirectJWWConstants.CircleArcData,
        ByVal addedLayerList As List(Of SdoLayer),
        ByVal addedShapeList As List(Of SdoShape)
    )
        ' Circular arcs become native arc shapes; every other case is sampled into a polyline.
        Dim layerObj As SdoLayer = GetLayerObject(page, directJWW, circleArcData.GLayer, circleArcData.Layer, addedLayerList)
        Dim shapeObj As SdoShape = Nothing
        ' Exactly flatness 1 and a sweep over 0.1 radians take the native path; an elliptical arc
        ' or a very short circular arc is drawn through GetEllipsePoints.
        If circleArcData.Henpeiritsu = 1 AndAlso 0.1 < Math.Abs(circleArcData.EnkoKaku) Then
            Dim centerX As Double = circleArcData.StartX * header.Scale(0)
            Dim centerY As Double = circleArcData.StartY * header.Scale(0)
            Dim radius As Double = circleArcData.Hankei * header.Scale(0)
            Dim startAngle As Double = 0 '始角
            Dim endAngle As Double = 0 '終角
            ' The file's start angle plus tilt gives the absolute start; a negative sweep is added
            ' to the start so startAngle is always below endAngle. With start 1, tilt 0.5 and
            ' sweep -0.5, the arc runs from 1.0 to 1.5.
            If circleArcData.EnkoKaku < 0 Then
                startAngle = circleArcData.KaishiKaku + circleArcData.KatamukiKaku + circleArcData.EnkoKaku
                endAngle = circleArcData.KaishiKaku + circleArcData.KatamukiKaku
            Else
                startAngle = circleArcData.KaishiKaku + circleArcData.KatamukiKaku
                endAngle = circleArcData.KaishiKaku + circleArcData.KatamukiKaku + circleArcData.EnkoKaku
            End If
            Dim startPoint As SdoPoint =
                SdoTools.GetRotationPoint(New SdoPoint(centerX + radius, centerY), New SdoPoint(centerX, centerY), startAngle)
            Dim endPoint As SdoPoint =
                SdoTools.GetRotationPoint(New SdoPoint(centerX + radius, centerY), New SdoPoint(centerX, centerY), endAngle)
            ' AddArc receives the center, radius and the two absolute angles.
            shapeObj = page.Shapes.AddArc(New SdoPoint(centerX, centerY), radius, startAngle, endAngle, layerObj.Key)
        Else
            ' The sampled points already include the tilt, so the polyline's Angle is 0.
            shapeObj = page.Shapes.AddPolyline(layerObj.Key)
            shapeObj.PinType = SdoShapePinTypes.CenterMiddle
            Dim ellipsePoints As SdoPoint() = GetEllipsePoints(header, circleArcData)
            For loopCount As Integer = 0 To ellipsePoints.Length - 1
                shapeObj.Vertexes.Add(ellipsePoints(loopCount).X, ellipsePoints(loopCount).Y)
            Next
            shapeObj.Angle = 0
        End If
        shapeObj.LineColor = _drawingObject.PenStyle(circleArcData.PenColor).Color
        shapeObj.LineStyle = GetDrawStyle(circleArcData.PenStyle)
        shapeObj.LineWidth = CSng(GetLineWidth(circleArcData.PenColor))
        shapeObj.NonSnapFlags = SdoShapeNonSnapFlags.All
        shapeObj.Refresh()
        addedShapeList.Add(shapeObj)
        _loadJWWDataRangeRect.AddMaxMin(shapeObj.RectRegion)
    End Sub

    ''' <summary>
    ''' 円を追加する
    ''' </summary>
    Protected Sub LoadObjectCircleData(
        ByVal page As SdoPage,
        ByVal directJWW As DirectJWWStream,
        ByVal header As DirectJWWConstants.DirectJWWHeader,
        ByVal circleData As DirectJWWConstants.CircleArcData,
        ByVal addedLayerList As List(Of SdoLayer),
        ByVal addedShapeList As List(Of SdoShape)
    )
        ' Full circles with flatness 1 and a sweep over 0.1 become a circle shape; other full
        ' shapes become ellipses.
        Dim layerObj As SdoLayer = GetLayerObject(page, directJWW, circleData.GLayer, circleData.Layer, addedLayerList)
        Dim basePointX As Double = 0
        Dim basePointY As Double = 0
        Dim shapeObj As SdoShape = Nothing
        If circleData.Henpeiritsu = 1 AndAlso 0.1 < Math.Abs(circleData.EnkoKaku) Then
            basePointX = circleData.StartX * header.Scale(0)
            basePointY = circleData.StartY * header.Scale(0)
            Dim radius As Double = circleData.Hankei * header.Scale(0)
            shapeObj = page.Shapes.AddCircle(basePointX, basePointY, radius, layerObj.Key)
        Else
            ' The ellipse is built from its unrotated bounding box, which GetEllipseInf rounds to
            ' integers, then rotated by the tilt around its scaled center.
            Dim rectPoints(1) As Point
            rectPoints = GetEllipseInf(header, circleData)
            basePointX = rectPoints(0).X
            basePointY = rectPoints(0).Y
            Dim rectX2 As Double = rectPoints(1).X
            Dim rectY2 As Double = rectPoints(1).Y
            shapeObj = page.Shapes.AddEllipse(basePointX, basePointY, rectX2, rectY2, layerObj.Key)
            ' Pinning at the center with CenterMiddle makes the tilt rotate the ellipse about its
            ' center.
            shapeObj.Pin = New SdoPoint(circleData.StartX * header.Scale(0), circleData.StartY * header.Scale(0))
            shapeObj.PinType = SdoShapePinTypes.CenterMiddle
            shapeObj.Angle = SdoMath.Degrees(circleData.KatamukiKaku)
        End If
        shapeObj.LineColor = _drawingObject.PenStyle(circleData.PenColor).Color
        shapeObj.LineStyle = GetDrawStyle(circleData.PenStyle)
        shapeObj.LineWidth = CSng(GetLineWidth(circleData.PenColor))
        shapeObj.NonSnapFlags = SdoShapeNonSnapFlags.All
        shapeObj.Refresh()
        addedShapeList.Add(shapeObj)
        _loadJWWDataRangeRect.AddMaxMin(shapeObj.RectRegion)
    End Sub

    ''' <summary>
    ''' 点を追加する
    ''' </summary>
    Protected Sub LoadObjectPointData(
        ByVal page As SdoPage,
        ByVal directJWW As DirectJWWStream,
        ByVal header As DirectJWWConstants.DirectJWWHeader,
        ByVal pointData As DirectJWWConstants.PointData,
        ByVal addedLayerList As List(Of SdoLayer),
        ByVal addedShapeList As List(Of SdoShape)
    )
        Dim layerObj As SdoLayer = GetLayerObject(page, directJWW, pointData.GLayer, pointData.Layer, addedLayerList)
        Dim pointX As Double = pointData.StartX * header.Scale(0)
        Dim pointY As Double = pointData.StartY * header.Scale(0)
        ' A point is a single point shape at the scaled position, styled like the other shapes.
        Dim shapeObj As SdoShape = page.Shapes.AddPoint(pointX, pointY, layerObj.Key)
        shapeObj.LineColor = _drawingObject.PenStyle(pointData.PenColor).Color
        shapeObj.LineStyle = GetDrawStyle(pointData.PenStyle)
        shapeObj.LineWidth = CSng(GetLineWidth(pointData.PenColor))
        shapeObj.NonSnapFlags = SdoShapeNonSnapFlags.All
        shapeObj.Refresh()
        addedShapeList.Add(shapeObj)
        _loadJWWDataRangeRect.AddMaxMin(shapeObj.RectRegion)
    End Sub

    ''' <summary>
    ''' 文字を追加する
    ''' </summary>
    Protected Sub LoadObjectTextData(
        ByVal page As SdoPage,
        ByVal directJWW As DirectJWWStream,
        ByVal header As DirectJWWConstants.DirectJWWHeader,
        ByVal textData As DirectJWWConstants.TextData,
        ByVal addedLayerList As List(Of SdoLayer),
        ByVal addedShapeList As List(Of SdoShape)
    )
        ' The inverse of the image test: image references were already handled by
        ' LoadObjectBmpData.
        If textData.Text.Length > 3 AndAlso textData.Text.Substring(0, 4) = "^@BM" Then Return

        Dim layerObj As SdoLayer = GetLayerObject(page, directJWW, textData.GLayer, textData.Layer, addedLayerList)
        ' Kakudo is in degrees. The anchor moves from the baseline start up by the text height,
        ' perpendicular to the text direction: with start (0, 0), height 5 and 0°, it is (0, 5);
        ' at 90° it is (-5, 0).
        Dim sinValue As Double = Math.Sin(SdoMath.Radians(textData.Kakudo))
        Dim cosValue As Double = Math.Cos(SdoMath.Radians(textData.Kakudo))
        Dim textX As Double = (textData.StartX - textData.SizeY * sinValue) * header.Scale(0)
        Dim textY As Double = (textData.StartY + textData.SizeY * cosValue) * header.Scale(0)
        ' The shape is created at the top-left corner with the raw text; the text is replaced
        ' after control codes are removed.
        Dim textShapeObj As SdoTextShape = page.Shapes.AddText(textX, textY, textData.Text, layerObj.Key)
        ' Bold and italic are set from the character type number.
        textShapeObj = SetTextStyle(textData, textShapeObj)
        Dim displayText As String = RemoveControlCharacter(textData)
        textShapeObj.Text = displayText
        ' The line color is cleared; the text is colored from the pen color index.
        textShapeObj.LineColor = Color.Empty
        textShapeObj.TextColor = _drawingObject.PenStyle(textData.PenColor).Color
        textShapeObj.LineStyle = GetDrawStyle(textData.PenStyle)
        textShapeObj.LineWidth = CSng(GetLineWidth(textData.PenColor))
        ' Font height is the character height SizeY scaled like coordinates.
        Dim fontHeight As Double = textData.SizeY * header.Scale(0)
        textShapeObj.TextFontHeight = CSng(fontHeight)
        ' Bit 32 of Flg selects vertical text, which is turned an extra 90° relative to the
        ' horizontal angle.
        textShapeObj.TextOrientation = If((textData.Flg And 32) = 32, SdoTextOrientationTypes.Vertical, SdoTextOrientationTypes.Horizontal)
        If textShapeObj.TextOrientation = SdoTextOrientationTypes.Horizontal Then
            textShapeObj.Angle = textData.Kakudo
        Else
            textShapeObj.Angle = textData.Kakudo + 90
        End If
        ' A LeftTop pin first matches the computed top-left corner; after Refresh the pin is moved
        ' to the anchor named by the alignment code.
        textShapeObj.PinType = SdoShapePinTypes.LeftTop
        textShapeObj.NonSnapFlags = SdoShapeNonSnapFlags.All
        textShapeObj.Refresh()

        ' The alignment code in PenStyle is read as a 3x3 grid: 1 to 3 bottom, 4 to 6 middle, 7 to
        ' 9 top, each left, center, right. Codes 1 and unlisted values keep LeftBottom.
        Dim pinType As SdoShapePinTypes = SdoShapePinTypes.LeftBottom
        Select Case textData.PenStyle
            Case 2
                pinType = SdoShapePinTypes.CenterBottom
            Case 3
                pinType = SdoShapePinTypes.RightBottom
            Case 4
                pinType = SdoShapePinTypes.LeftMiddle
            Case 5
                pinType = SdoShapePinTypes.CenterMiddle
            Case 6
                pinType = SdoShapePinTypes.RightMiddle
            Case 7
                pinType = SdoShapePinTypes.LeftTop
            Case 8
                pinType = SdoShapePinTypes.CenterTop
            Case 9
                pinType = SdoShapePinTypes.RightTop
        End Select
        textShapeObj.SetPinAndPinType(pinType)
        textShapeObj.Refresh()
        addedShapeList.Add(textShapeObj)
        _loadJWWDataRangeRect.AddMaxMin(textShapeObj.RectRegion)
    End Sub

    ''' <summary>
    ''' ブロックを展開して追加する
    ''' </summary>
    Protected Sub LoadObjectBlockData(
        ByVal page As SdoPage,
        ByVal directJWW As DirectJWWStream,
        ByVal header As DirectJWWConstants.DirectJWWHeader,
        ByVal blockData As DirectJWWConstants.BlockData,
        ByVal startIndex As Integer,
        ByVal addedLayerList As List(Of SdoLayer),
        ByVal addedShapeList As List(Of SdoShape)
    )
        ' The block and everything nested in it is turned into one data set already moved, scaled,
        ' rotated and relayered, then each element is loaded through LoadObject in its draw order.
        Dim blockDataSet As DirectJWWConstants.DataSet = ExpandBlockDataToDataSet(directJWW.Items, blockData)
        For loopCount As Integer = 1 To blockDataSet.DrawOrderCount
            LoadObject(page, directJWW, header, blockDataSet, loopCount, addedLayerList, addedShapeList)
        Next
    End Sub

    ''' <summary>
    ''' JWWのレイヤに対応するレイヤを取得する
    ''' </summary>
    Protected Function GetLayerObject(ByVal page As SdoPage, ByVal directJWW As DirectJWWStream, ByVal gLayer As Short, ByVal layer As Short, ByVal addedLayerList As List(Of SdoLayer)) As SdoLayer
        ' Key built from the group and layer numbers in hex: group 10 and layer 3 give "_A_3_". It
        ' is also the prefix of the page layer name.
        Dim layerKey As String = "_" & gLayer.ToString("X") & "_" & layer.ToString("X") & "_"
        Dim layerObj As SdoLayer = Nothing
        Dim layerName As String
        Dim deleteKeyList As SdoShapeKeyList
        Dim shapeObj As SdoShape
        Dim topShapeObj As SdoShape
        If _jwwLayerDic.ContainsKey(layerKey) Then
            layerObj = _jwwLayerDic(layerKey)
        Else
            ' The JWW layer name is appended with control characters replaced by "□", so layers
            ' from different group/layer pairs never share a name.
            layerName = layerKey & Utilities.TextTools.ReplaceControlChars(directJWW.Items.Header.StrLayName(gLayer, layer), "□")
            ' A page layer with the same name means this drawing was loaded before; it is reused
            ' and cleared instead of creating a duplicate.
            layerObj = page.Layers.ItemOfText(layerName, True)
            If layerObj Is Nothing Then
                layerObj = page.Layers.Add(layerName)
                layerObj.GroupName = _loadLayerGroupName
                ' New layers are visible only when both the group and the layer are non-zero in
                ' the header; they always start enabled and as background layers.
                layerObj.Visible = directJWW.Items.Header.Glay(gLayer) <> 0 AndAlso directJWW.Items.Header.Lay(gLayer, layer) <> 0
                layerObj.Enabled = True
                layerObj.Background = True
                layerObj.OwnerData = _loadLayerOwnerData
                addedLayerList.Add(layerObj)
            Else
                ' A reused layer is forced visible and takes the group name and owner of this
                ' load.
                layerObj.Visible = True
                layerObj.GroupName = _loadLayerGroupName
                layerObj.OwnerData = _loadLayerOwnerData
                deleteKeyList = New SdoShapeKeyList
                ' Walking the page shapes from last to first, every shape on the layer is mapped
                ' to its top-most ancestor, so a whole group is deleted when any of its members
                ' sits on the layer.
                shapeObj = page.Shapes.Last()
                Do While shapeObj IsNot Nothing
                    If shapeObj.LayerKey = layerObj.Key Then
                        topShapeObj = shapeObj.TopMost()
                        ' Several children can share one top shape; the key list makes sure each
                        ' top shape gets exactly one undo Delete entry.
                        If Not deleteKeyList.Contains(topShapeObj.Key) Then
                            _loadUndoBuffer.AddShape(SdoUndoActionTypes.Delete, topShapeObj.Key, True, False)
                            deleteKeyList.Add(topShapeObj.Key)
                        End If
                    End If
                    shapeObj = page.Shapes.Previous(shapeObj)
                Loop
                ' Shapes are removed only after the walk, so removing them does not disturb the
                ' Previous chain being traversed.
                For Each shapeKey As Integer In deleteKeyList
                    page.Shapes.Remove(shapeKey, True)
                Next
            End If
            ' Both new and reused layers are cached under the key, so the renumbering in Load
            ' covers both.
            _jwwLayerDic.Add(layerKey, layerObj)
        End If
        Return layerObj
    End Function

    ''' <summary>
    ''' レイヤ名の順に並べ替える
    ''' </summary>
    Protected Function SortByValue(ByVal layerDic As Dictionary(Of String, SdoLayer)) As List(Of KeyValuePair(Of String, SdoLayer))
        ' The dictionary is copied into a list because a dictionary cannot be sorted in place.
        Dim sortList As New List(Of KeyValuePair(Of String, SdoLayer))(layerDic)
        sortList.Sort(AddressOf SortLayerCompareTo)
        Return sortList
    End Function

    ''' <summary>
    ''' レイヤ名を比較する
    ''' </summary>
    Protected Function SortLayerCompareTo(ByVal kvp1 As KeyValuePair(Of String, SdoLayer), ByVal kvp2 As KeyValuePair(Of String, SdoLayer)) As Integer
        ' String.CompareTo is culture-sensitive, and since every name starts with its
        ' "_group_layer_" key, the order follows those keys first.
        Return kvp1.Value.Text.CompareTo(kvp2.Value.Text)
    End Function

    ''' <summary>
    ''' 線種を変換する
    ''' </summary>
    Protected Function GetDrawStyle(ByVal drawStyle As Byte) As DashStyle
        ' Codes 1 to 9 map to the five dash styles; 0 and any code above 9 stay solid.
        Dim lineStyle As DashStyle = DashStyle.Solid
        Select Case drawStyle
            Case 1
                lineStyle = DashStyle.Solid
            Case 2, 9
                lineStyle = DashStyle.Dot
            Case 3, 4
                lineStyle = DashStyle.Dash
            Case 5, 6
                lineStyle = DashStyle.DashDot
            Case 7, 8
                lineStyle = DashStyle.DashDotDot
        End Select
        Return lineStyle
    End Function

    ''' <summary>
    ''' 線幅を取得する
    ''' </summary>
    Protected Function GetLineWidth(ByVal penColor As Short) As Double
        ' Width of the pen at this color index times DrawScaleX, divided by 25.4. Initialize sets
        ' DrawScaleX to 1, so a pen width of 1 gives about 0.039.
        Return _drawingObject.PenStyle(penColor).Width * _drawingObject.DrawScaleX / 25.4
    End Function

    ''' <summary>
    ''' 全角文字かどうか
    ''' </summary>
    Protected Function CheckCharacterWidth(ByVal character As String) As Boolean
        ' A character that takes two bytes in Shift_JIS is counted as full width; an empty string
        ' has zero bytes and counts as half width.
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(character) = 2
    End Function

    ''' <summary>
    ''' 縮尺に合わせて角度を変換する
    ''' </summary>
    Protected Function ChangeAngle(ByRef angle As Double, ByRef scaleX As Double, ByRef scaleY As Double) As Double
        ' The unit vector at the angle is stretched by the two factors and its direction measured
        ' again: π/4 with scaleY 0.5 gives atan(0.5), about 0.464. The result is in the range 0 to
        ' 2π.
        Return GetAngle(0, 0, Math.Cos(angle) * scaleX, Math.Sin(angle) * scaleY)
    End Function

    ''' <summary>
    ''' 2点間の角度を求める
    ''' </summary>
    Protected Function GetAngle(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        ' Returns the direction from the first point to the second in the range 0 to 2π, or -1
        ' when the points coincide.
        Dim angle As Double = -1
        Dim dx As Double = x2 - x1
        Dim dy As Double = y2 - y1
        If dx <> 0 OrElse dy <> 0 Then
            Select Case dy
                Case Is >= 0
                    Select Case dx
                        Case Is > 0
                            ' dx and dy are both known non-zero or dy is zero here, so dividing by
                            ' dx is safe in this branch.
                            angle = Math.Atan(dy / dx)
                        Case Is < 0
                            angle = Math.Atan(dy / dx) + Math.PI
                        Case Else
                            angle = Math.PI / 2
                    End Select
                Case Else
                    Select Case dx
                        Case Is > 0
                            ' Lower right quadrant: atan is negative there, so adding 2π keeps the
                            ' result positive. For dx = 1, dy = -1 this gives 7π/4.
                            angle = Math.Atan(dy / dx) + 2 * Math.PI
                        Case Is < 0
                            ' Left half with dy negative: for dx = -1, dy = -1 the result is π/4 +
                            ' π = 5π/4.
                            angle = Math.Atan(dy / dx) + Math.PI
                        Case Else
                            angle = Math.PI * 3 / 2
                    End Select
            End Select
        End If
        Return angle
    End Function

    ''' <summary>
    ''' 楕円(弧)の座標を求める
    ''' </summary>
    Protected Function GetEllipsePoints(ByVal header As DirectJWWConstants.DirectJWWHeader, ByVal circleData As DirectJWWConstants.CircleArcData) As SdoPoint()
        ' The start and end are fixed by the sign of the sweep so startAngle is the lower end; a
        ' zero sweep goes to the Else branch and ends with start and end equal.
        Dim startAngle As Double = 0
        Dim endAngle As Double = 2 * Math.PI
        If 0 < circleData.EnkoKaku Then
            startAngle = circleData.KaishiKaku
            endAngle = startAngle + circleData.EnkoKaku
        Else
            endAngle = circleData.KaishiKaku
            startAngle = endAngle + circleData.EnkoKaku
        End If
        ' Int floors, so both angles are brought into 0 to 2π: -π/2 becomes 3π/2.
        startAngle -= Int(startAngle / (2 * Math.PI)) * (2 * Math.PI)
        endAngle -= Int(endAngle / (2 * Math.PI)) * (2 * Math.PI)
        ' If the end is not past the start, the start moves back one turn. Start 3π/2 and end π/4
        ' become -π/2 to π/4; a zero sweep or a full 2π sweep becomes a whole ellipse.
        If endAngle <= startAngle Then startAngle -= 2 * Math.PI

        Dim ellipsePoints(0) As SdoPoint
        ' Flatness 0 produces no sampling and returns the one-element array with a default point.
        If circleData.Henpeiritsu <> 0 Then
            ' The step is the flatness or its reciprocal, whichever is at most 1, divided by 10:
            ' 0.1 radian for a circle, 0.05 for flatness 0.5 or 2.
            Dim stepAngle As Double = circleData.Henpeiritsu
            If 1 < stepAngle Then stepAngle = 1 / stepAngle
            stepAngle /= 10
            Dim sinValue As Double = Math.Sin(circleData.KatamukiKaku)
            Dim cosValue As Double = Math.Cos(circleData.KatamukiKaku)
            Dim currentAngle As Double = startAngle
            Dim pointIndex As Integer = 0
            ' Sized for every full step plus the clamped end point: a full circle with step 0.1
            ' gives Int(62.83) + 1 = 63 as the upper bound, 64 points.
            ReDim ellipsePoints(CInt(Int((endAngle - startAngle) / stepAngle) + 1))
            Do
                Dim radius As Double = circleData.Hankei * header.Scale(0)
                ' The parametric point is (r cos t, r·flatness·sin t), rotated by the tilt and
                ' moved to the scaled center.
                Dim pointX As Double = radius * Math.Cos(currentAngle)
                Dim pointY As Double = radius * circleData.Henpeiritsu * Math.Sin(currentAngle)
                Dim centerX As Double = circleData.StartX * header.Scale(0)
                Dim centerY As Double = circleData.StartY * header.Scale(0)
                ellipsePoints(pointIndex).X = pointX * cosValue - pointY * sinValue + centerX
                ellipsePoints(pointIndex).Y = pointX * sinValue + pointY * cosValue + centerY
                ' The last step is clamped to endAngle, so the loop always ends with a point
                ' exactly at the end angle.
                If currentAngle = endAngle Then Exit Do
                pointIndex += 1
                currentAngle += stepAngle
                If endAngle < currentAngle Then currentAngle = endAngle
            Loop
        End If
        Return ellipsePoints
    End Function

    ''' <summary>
    ''' 楕円の外接矩形を求める
    ''' </summary>
    Protected Function GetEllipseInf(ByVal header As DirectJWWConstants.DirectJWWHeader, ByVal circleData As DirectJWWConstants.CircleArcData) As Point()
        ' The unrotated bounding box: the x half-size is the radius and the y half-size the radius
        ' times the flatness, both scaled. CInt rounds each corner to the nearest integer, half to
        ' even.
        Dim radiusX As Double = circleData.Hankei * header.Scale(0)
        Dim radiusY As Double = circleData.Hankei * circleData.Henpeiritsu * header.Scale(0)
        Dim rectX1 As Double = circleData.StartX * header.Scale(0) - radiusX
        Dim rectY1 As Double = circleData.StartY * header.Scale(0) - radiusY
        Dim rectX2 As Double = rectX1 + radiusX * 2
        Dim rectY2 As Double = rectY1 + radiusY * 2
        Dim rectPoints(1) As Point
        rectPoints(0) = New Point(CInt(rectX1), CInt(rectY1))
        rectPoints(1) = New Point(CInt(rectX2), CInt(rectY2))
        Return rectPoints
    End Function

    ''' <summary>
    ''' 文字の書体を設定する
    ''' </summary>
    Protected Function SetTextStyle(ByVal textData As DirectJWWConstants.TextData, ByVal textshapeObj As SdoTextShape) As SdoTextShape
        Dim textShape As SdoTextShape = textshapeObj
        ' MojiShu / 10000 is rounded by CInt: 1 gives bold, 2 italic, 3 both. Rounding is half to
        ' even, so 15000 yields 2 and 35000 yields 4.
        Dim fontStyleType As Integer = CInt(textData.MojiShu / 10000)
        If fontStyleType = 1 OrElse fontStyleType = 3 Then
            textShape.TextFontBold = True
        Else
            textShape.TextFontBold = False
        End If
        If fontStyleType = 2 OrElse fontStyleType = 3 Then
            textShape.TextFontItalic = True
        Else
            textShape.TextFontItalic = False
        End If
        Return textShape
    End Function

    ''' <summary>
    ''' 制御文字を取り除く
    ''' </summary>
    Protected Function RemoveControlCharacter(ByVal textData As DirectJWWConstants.TextData) As String
        Dim result As String = ""
        ' The mode is reset for each text, so a "^*" in one text does not switch off codes in the
        ' next.
        _controlCharacter = True
        For position As Integer = 0 To textData.Text.Length - 1
            ' CheckControlCharacter receives the loop variable by reference and may advance it, so
            ' the loop continues after the skipped code characters.
            result &= CheckControlCharacter(textData, position)
        Next
        Return result
    End Function

    ''' <summary>
    ''' 制御文字でなければその文字を返す
    ''' </summary>
    Protected Function CheckControlCharacter(ByVal textData As DirectJWWConstants.TextData, ByRef position As Integer) As String
        Dim isControl As Boolean = False
        Dim result As String
        ' Only a caret with at least one character after it can start a code; a caret at the end
        ' is kept as text.
        If textData.Text.Substring(position, 1) = "^" AndAlso position + 1 < textData.Text.Length Then
            ' Once "^*" has switched codes off, only "^^" is still recognized, and it switches
            ' them on again.
            If _controlCharacter OrElse textData.Text.Substring(position + 1, 1) = "^" Then
                Select Case textData.Text.Substring(position + 1, 1)
                    Case "*"
                        _controlCharacter = False
                        isControl = True
                    Case "^"
                        _controlCharacter = True
                        isControl = True
                    ' Each of these pairs is removed completely: the caret is dropped here and the
                    ' letter skipped by the increment below.
                    Case "!", "/", "_", "-", "#", "%", "\", "&", "u", "d", "c", "o", "b", "B", "n", "w"
                        isControl = True
                    Case "$"
                        ' Mid is 1-based, so position + 3 is the character after "$". "^$3" is
                        ' removed as three characters; a missing or non-digit character leaves "^"
                        ' as plain text.
                        Dim digit As Integer = CInt(Val(Mid(textData.Text, position + 3, 1)))
                        Select Case digit
                            Case 1 To 9
                                isControl = True
                            Case Else
                        End Select
                        ' Together with the increment below and the loop's own step, this skips
                        ' the "$" and the digit.
                        If isControl Then position += 1
                    Case "m"
                        If textData.Text.Length = position + 1 Then isControl = True
                End Select
            End If
        End If
        result = ""
        If isControl Then
            ' Skipping the code letter after the caret; the caret itself returns an empty string.
            position += 1
        Else
            result = textData.Text.Substring(position, 1)
        End If
        Return result
    End Function

    ''' <summary>
    ''' 点を移動・拡縮・回転する
    ''' </summary>
    Protected Function MovePoint(ByVal x As Double, ByVal y As Double, ByVal originX As Double, ByVal originY As Double, Optional ByVal offsetX As Double = 0, Optional ByVal offsetY As Double = 0, Optional ByVal scaleX As Double = 1, Optional ByVal scaleY As Double = 1, Optional ByVal angle As Double = 0, Optional ByVal infomation As Short = 0) As DirectJWWConstants.JWWPoint
        Dim movedPoint As New DirectJWWConstants.JWWPoint
        ' The point is scaled relative to the origin, rotated about it by the angle in radians,
        ' then moved by the offset, which is scaled too. (3, 4) with scale (2, 1) and angle π/2
        ' gives dx 6, dy 4, and ends at (-4, 6).
        Dim dx As Double = (x - originX) * scaleX
        Dim dy As Double = (y - originY) * scaleY
        If angle = 0 Then
            movedPoint.X = dx + originX + offsetX * scaleX
            movedPoint.Y = dy + originY + offsetY * scaleY
        Else
            movedPoint.X = dx * Math.Cos(angle) - dy * Math.Sin(angle) + originX + offsetX * scaleX
            movedPoint.Y = dx * Math.Sin(angle) + dy * Math.Cos(angle) + originY + offsetY * scaleY
        End If
        ' The Infomation value is copied as is so callers can carry it with the point.
        movedPoint.Infomation = infomation
        Return movedPoint
    End Function

    ''' <summary>
    ''' ブロックをデータセットに展開する
    ''' </summary>
    Protected Function ExpandBlockDataToDataSet(ByVal jwwDataFile As DirectJWWConstants.JwwDataFile, ByVal blockData As DirectJWWConstants.BlockData) As DirectJWWConstants.DataSet
        Dim expandedDataSet As New DirectJWWConstants.DataSet
        ' The block definition is looked up through ListIndex by the block's list number and
        ' copied, so the stored definition is left untouched.
        expandedDataSet = DirectJWWConstants.CopyToDataSet(jwwDataFile.DrawData.ListData(jwwDataFile.DrawData.ListIndex(blockData.DataListNumber)).DataSetList)
        ' The per-type arrays are used from index 1, so UBound is the number of nested blocks.
        Dim blockCount As Integer = UBound(expandedDataSet.BlockData)
        Dim childDataSet As DirectJWWConstants.DataSet
        For loopCount As Integer = 1 To blockCount
            ' Each nested block is expanded recursively first; unless bit 64 of its PenStyle is
            ' set, its contents take the nested block's group and layer, then they are merged into
            ' this set.
            childDataSet = ExpandBlockDataToDataSet(jwwDataFile, expandedDataSet.BlockData(loopCount))
            If (expandedDataSet.BlockData(loopCount).PenStyle And 64) <> 64 Then
                childDataSet = ChangeDataSetLayer(childDataSet, expandedDataSet.BlockData(loopCount).GLayer, expandedDataSet.BlockData(loopCount).Layer)
            End If
            expandedDataSet = DirectJWWConstants.CombineDataSet(expandedDataSet, childDataSet)
        Next
        expandedDataSet = DirectJWWConstants.ClearTypeData(expandedDataSet, 7)
        ' Scaling comes first, about (0, 0) in the block's own axes, so a non-uniform scale
        ' stretches along the block's axes before rotation.
        expandedDataSet = ModifyDataSet(expandedDataSet, jwwDataFile, 0, 0, 0, 0, blockData.ScaleX, blockData.ScaleY, 0)
        ' Bit 64 clear means the whole content moves onto the block's own group and layer; with it
        ' set, elements keep their own layers.
        If (blockData.PenStyle And 64) <> 64 Then
            expandedDataSet = ChangeDataSetLayer(expandedDataSet, blockData.GLayer, blockData.Layer)
        End If
        ' The rotation about the origin and the move to the base point come last. A point (1, 0)
        ' with ScaleX 2, Rotation π/2 and base (10, 0) becomes (2, 0), then (0, 2), then (10, 2).
        expandedDataSet = ModifyDataSet(expandedDataSet, jwwDataFile, 0, 0, blockData.BaseX, blockData.BaseY, 1, 1, blockData.Rotation)
        Return expandedDataSet
    End Function

    ''' <summary>
    ''' データセットのレイヤを変更する
    ''' </summary>
    Protected Function ChangeDataSetLayer(ByRef dataSet As DirectJWWConstants.DataSet, ByRef gLayer As Short, ByRef layer As Short) As DirectJWWConstants.DataSet
        Dim changedDataSet As DirectJWWConstants.DataSet = dataSet
        ' Every element type, including dimensions and solids, gets the given group and layer;
        ' each array is walked from index 1.
        For loopCount As Integer = 1 To UBound(dataSet.LineData)
            changedDataSet.LineData(loopCount).GLayer = gLayer
            changedDataSet.LineData(loopCount).Layer = layer
        Next
        For loopCount As Integer = 1 To UBound(dataSet.CircleArcData)
            changedDataSet.CircleArcData(loopCount).GLayer = gLayer
            changedDataSet.CircleArcData(loopCount).Layer = layer
        Next
        For loopCount As Integer = 1 To UBound(dataSet.PointData)
            changedDataSet.PointData(loopCount).GLayer = gLayer
            changedDataSet.PointData(loopCount).Layer = layer
        Next
        For loopCount As Integer = 1 To UBound(dataSet.TextData)
            changedDataSet.TextData(loopCount).GLayer = gLayer
            changedDataSet.TextData(loopCount).Layer = layer
        Next
        For loopCount As Integer = 1 To UBound(dataSet.SunpouData)
            changedDataSet.SunpouData(loopCount).GLayer = gLayer
            changedDataSet.SunpouData(loopCount).Layer = layer
        Next
        For loopCount As Integer = 1 To UBound(dataSet.SolidData)
            changedDataSet.SolidData(loopCount).GLayer = gLayer
            changedDataSet.SolidData(loopCount).Layer = layer
        Next
        Return changedDataSet
    End Function

    ''' <summary>
    ''' データセットを移動・拡縮・回転する
    ''' </summary>
    Protected Function ModifyDataSet(ByVal dataSet As DirectJWWConstants.DataSet, ByVal jwwDataFile As DirectJWWConstants.JwwDataFile, ByVal originX As Double, ByVal originY As Double, Optional ByVal offsetX As Double = 0, Optional ByVal offsetY As Double = 0, Optional ByVal scaleX As Double = 1, Optional ByVal scaleY As Double = 1, Optional ByVal angle As Double = 0) As DirectJWWConstants.DataSet
        ' The changes are written into a copy; the element values are read from the passed set.
        Dim modifiedDataSet As DirectJWWConstants.DataSet = DirectJWWConstants.CopyToDataSet(dataSet)
        Dim expandedDataSet As DirectJWWConstants.DataSet
        ' Blocks are visited from last to first so that deleting a block by index does not shift
        ' blocks not yet visited.
        For blockIndex As Integer = UBound(dataSet.BlockData) To 1 Step -1
            ' A block without rotation, or one under a scale of exactly (1, 1), keeps its block
            ' form; a rotated block under any other scale is expanded into its elements and its
            ' block record deleted.
            If modifiedDataSet.BlockData(blockIndex).Rotation = 0 OrElse (scaleX = 1 AndAlso scaleY = 1) Then
                modifiedDataSet.BlockData(blockIndex) = ModifyBlock(modifiedDataSet.BlockData(blockIndex), originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
            Else
                expandedDataSet = ExpandBlockDataToDataSet(jwwDataFile, modifiedDataSet.BlockData(blockIndex))
                modifiedDataSet = DirectJWWConstants.CombineDataSet(modifiedDataSet, expandedDataSet)
                DirectJWWConstants.DeleteBlockData(modifiedDataSet, blockIndex)
            End If
        Next
        modifiedDataSet = DirectJWWConstants.ClearTypeData(modifiedDataSet, 7)
        ' Each element is transformed from the input and stored at the same index in the copy.
        For loopCount As Integer = 1 To UBound(dataSet.LineData)
            modifiedDataSet.LineData(loopCount) = ModifyLine(dataSet.LineData(loopCount), originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
        Next
        For loopCount As Integer = 1 To UBound(dataSet.CircleArcData)
            modifiedDataSet.CircleArcData(loopCount) = ModifyCircleArc(dataSet.CircleArcData(loopCount), originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
        Next
        For loopCount As Integer = 1 To UBound(dataSet.PointData)
            modifiedDataSet.PointData(loopCount) = ModifyPoint(dataSet.PointData(loopCount), originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
        Next
        For loopCount As Integer = 1 To UBound(dataSet.TextData)
            modifiedDataSet.TextData(loopCount) = ModifyText(dataSet.TextData(loopCount), originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
        Next
        Dim changeValue As Boolean
        For loopCount As Integer = 1 To UBound(dataSet.SunpouData)
            changeValue = False
            ' Only dimensions with SxfMode 0 get their value text recomputed from the new line
            ' length.
            If dataSet.SunpouData(loopCount).SxfMode = 0 Then changeValue = True
            modifiedDataSet.SunpouData(loopCount) = ModifySunpou(dataSet.SunpouData(loopCount), jwwDataFile.Header, originX, originY, offsetX, offsetY, scaleX, scaleY, angle, changeValue)
        Next
        For loopCount As Integer = 1 To UBound(dataSet.SolidData)
            modifiedDataSet.SolidData(loopCount) = ModifySolid(dataSet.SolidData(loopCount), originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
        Next
        Return modifiedDataSet
    End Function

    ''' <summary>
    ''' ブロックを移動・拡縮・回転する
    ''' </summary>
    Protected Function ModifyBlock(ByVal blockData As DirectJWWConstants.BlockData, ByVal originX As Double, ByVal originY As Double, Optional ByVal offsetX As Double = 0, Optional ByVal offsetY As Double = 0, Optional ByVal scaleX As Double = 1, Optional ByVal scaleY As Double = 1, Optional ByVal angle As Double = 0) As DirectJWWConstants.BlockData
        Dim modifiedBlock As DirectJWWConstants.BlockData = blockData
        ' The block's base point is moved with the same transform as the other elements.
        Dim movedPoint As DirectJWWConstants.JWWPoint = MovePoint(blockData.BaseX, blockData.BaseY, originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
        modifiedBlock.BaseX = movedPoint.X
        modifiedBlock.BaseY = movedPoint.Y
        ' The scale factors are projected onto the block's own rotation; at rotation 0 this is
        ' simply ScaleX × scaleX and ScaleY × scaleY.
        modifiedBlock.ScaleX = modifiedBlock.ScaleX * (scaleX * Math.Cos(modifiedBlock.Rotation) + scaleY * Math.Sin(modifiedBlock.Rotation))
        modifiedBlock.ScaleY = modifiedBlock.ScaleY * (-scaleX * Math.Sin(modifiedBlock.Rotation) + scaleY * Math.Cos(modifiedBlock.Rotation))
        modifiedBlock.Rotation = modifiedBlock.Rotation + angle
        ' Fix truncates toward zero, so the rotation keeps its sign and stays within one turn: 7
        ' becomes about 0.717 and -7 about -0.717.
        modifiedBlock.Rotation = modifiedBlock.Rotation - Fix(modifiedBlock.Rotation / (2 * Math.PI)) * (2 * Math.PI)
        Return modifiedBlock
    End Function

    ''' <summary>
    ''' 線を移動・拡縮・回転する
    ''' </summary>
    Protected Function ModifyLine(ByVal lineData As DirectJWWConstants.LineData, ByVal originX As Double, ByVal originY As Double, Optional ByVal offsetX As Double = 0, Optional ByVal offsetY As Double = 0, Optional ByVal scaleX As Double = 1, Optional ByVal scaleY As Double = 1, Optional ByVal angle As Double = 0) As DirectJWWConstants.LineData
        Dim modifiedLine As DirectJWWConstants.LineData = lineData
        ' Both end points go through the same transform, so a line stays a line under move, scale
        ' and rotation.
        Dim movedPoint As DirectJWWConstants.JWWPoint = MovePoint(lineData.StartX, lineData.StartY, originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
        modifiedLine.StartX = movedPoint.X
        modifiedLine.StartY = movedPoint.Y
        movedPoint = MovePoint(lineData.EndX, lineData.EndY, originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
        modifiedLine.EndX = movedPoint.X
        modifiedLine.EndY = movedPoint.Y
        Return modifiedLine
    End Function

    ''' <summary>
    ''' 円弧を移動・拡縮・回転する
    ''' </summary>
    Protected Function ModifyCircleArc(ByVal circleArcData As DirectJWWConstants.CircleArcData, ByVal originX As Double, ByVal originY As Double, Optional ByVal offsetX As Double = 0, Optional ByVal offsetY As Double = 0, Optional ByVal scaleX As Double = 1, Optional ByVal scaleY As Double = 1, Optional ByVal angle As Double = 0) As DirectJWWConstants.CircleArcData
        Dim modifiedArc As DirectJWWConstants.CircleArcData = circleArcData
        ' Records with flatness 0 are returned unchanged.
        If circleArcData.Henpeiritsu <> 0 Then
            Dim movedPoint As DirectJWWConstants.JWWPoint = MovePoint(circleArcData.StartX, circleArcData.StartY, originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
            modifiedArc.StartX = movedPoint.X
            modifiedArc.StartY = movedPoint.Y
            Dim majorValue As Double
            Dim sinValue As Double = Math.Sin(circleArcData.KatamukiKaku)
            Dim cosValue As Double = Math.Cos(circleArcData.KatamukiKaku)
            ' The tilted ellipse is written as A·x² + B·xy + C·y² = r² with the inverse scale
            ' already applied. Its axis angle is half of atan(B / (A − C)), or π/4 when A equals
            ' C.
            Dim coefficientA As Double = (cosValue ^ 2 + sinValue ^ 2 / circleArcData.Henpeiritsu ^ 2) / scaleX ^ 2
            Dim coefficientB As Double = 2 * cosValue * sinValue * (1 - 1 / circleArcData.Henpeiritsu ^ 2) / (scaleX * scaleY)
            Dim coefficientC As Double = (sinValue ^ 2 + cosValue ^ 2 / circleArcData.Henpeiritsu ^ 2) / scaleY ^ 2
            If coefficientA = coefficientC Then
                modifiedArc.KatamukiKaku = Math.PI / 4
            Else
                modifiedArc.KatamukiKaku = Math.Atan(coefficientB / (coefficientA - coefficientC)) / 2
            End If
            ' The rotation is added to the axis angle; the form is then evaluated along the axis
            ' found before rotating.
            modifiedArc.KatamukiKaku = modifiedArc.KatamukiKaku + angle
            sinValue = Math.Sin(modifiedArc.KatamukiKaku - angle)
            cosValue = Math.Cos(modifiedArc.KatamukiKaku - angle)
            majorValue = coefficientA * cosValue ^ 2 + coefficientB * sinValue * cosValue + coefficientC * sinValue ^ 2
            ' New flatness is the square root of the ratio of the form along the two axes, and the
            ' new radius is r divided by the square root of the form along the major axis. A
            ' circle of radius r under scale (2, 1) gives A = 0.25, C = 1, B = 0, so the radius
            ' becomes 2r with flatness 0.5.
            modifiedArc.Henpeiritsu = (majorValue / (coefficientA * sinValue ^ 2 - coefficientB * sinValue * cosValue + coefficientC * cosValue ^ 2)) ^ 0.5
            modifiedArc.Hankei = (circleArcData.Hankei ^ 2 / majorValue) ^ 0.5
            Dim startAngle As Double = circleArcData.KaishiKaku
            ' The start point on the unit ellipse is tilted, scaled and turned into the new axes,
            ' then divided by the new flatness, so GetAngle returns the start as a parametric
            ' angle on the new ellipse.
            movedPoint = MovePoint(Math.Cos(startAngle), Math.Sin(startAngle) * circleArcData.Henpeiritsu, 0, 0, 0, 0, 1, 1, circleArcData.KatamukiKaku)
            movedPoint = MovePoint(movedPoint.X, movedPoint.Y, 0, 0, 0, 0, scaleX, scaleY, angle - modifiedArc.KatamukiKaku)
            modifiedArc.KaishiKaku = GetAngle(0, 0, movedPoint.X, movedPoint.Y / modifiedArc.Henpeiritsu)
            ' Opposite signs of the two scales mirror the shape, so the sweep direction is
            ' reversed.
            If scaleX * scaleY < 0 Then modifiedArc.EnkoKaku = -modifiedArc.EnkoKaku
        End If
        Return modifiedArc
    End Function

    ''' <summary>
    ''' 点を移動・拡縮・回転する
    ''' </summary>
    Protected Function ModifyPoint(ByVal pointData As DirectJWWConstants.PointData, ByVal originX As Double, ByVal originY As Double, Optional ByVal offsetX As Double = 0, Optional ByVal offsetY As Double = 0, Optional ByVal scaleX As Double = 1, Optional ByVal scaleY As Double = 1, Optional ByVal angle As Double = 0) As DirectJWWConstants.PointData
        Dim modifiedPoint As DirectJWWConstants.PointData = pointData
        Dim movedPoint As DirectJWWConstants.JWWPoint = MovePoint(pointData.StartX, pointData.StartY, originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
        modifiedPoint.StartX = movedPoint.X
        modifiedPoint.StartY = movedPoint.Y
        ' Only pen style 100 points carry a rotation; it is turned by the angle and brought within
        ' one turn like block rotation.
        If pointData.PenStyle = 100 Then
            modifiedPoint.KaitenKaku = modifiedPoint.KaitenKaku + angle
            modifiedPoint.KaitenKaku = modifiedPoint.KaitenKaku - Fix(modifiedPoint.KaitenKaku / (2 * Math.PI)) * (2 * Math.PI)
        End If
        Return modifiedPoint
    End Function

    ''' <summary>
    ''' 文字を移動・拡縮・回転する
    ''' </summary>
    Protected Function ModifyText(ByVal textData As DirectJWWConstants.TextData, ByVal originX As Double, ByVal originY As Double, Optional ByVal offsetX As Double = 0, Optional ByVal offsetY As Double = 0, Optional ByVal scaleX As Double = 1, Optional ByVal scaleY As Double = 1, Optional ByVal angle As Double = 0) As DirectJWWConstants.TextData
        Dim modifiedText As DirectJWWConstants.TextData = textData
        Dim startPoint As DirectJWWConstants.JWWPoint
        Dim endPoint As DirectJWWConstants.JWWPoint
        Dim baseStartPoint As DirectJWWConstants.JWWPoint
        Dim baseEndPoint As DirectJWWConstants.JWWPoint
        Dim topStartPoint As DirectJWWConstants.JWWPoint
        Dim topEndPoint As DirectJWWConstants.JWWPoint
        Dim perpendicularPoint As DirectJWWConstants.JWWPoint
        ' Kakudo is in degrees. The height vector is perpendicular to the baseline and uses SizeX
        ' for vertical text, bit 32, and SizeY otherwise.
        Dim sinValue As Double = Math.Sin(SdoMath.Radians(textData.Kakudo))
        Dim cosValue As Double = Math.Cos(SdoMath.Radians(textData.Kakudo))
        Dim heightX As Single = 0
        Dim heightY As Single = 0
        If (modifiedText.Flg And 32) = 32 Then
            heightX = CSng(textData.SizeX * sinValue)
            heightY = CSng(textData.SizeX * cosValue)
        Else
            heightX = CSng(textData.SizeY * sinValue)
            heightY = CSng(textData.SizeY * cosValue)
        End If
        ' The four corners of the text box, baseline start and end and the two top corners, are
        ' transformed separately.
        baseStartPoint = MovePoint(textData.StartX, textData.StartY, originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
        baseEndPoint = MovePoint(textData.EndX, textData.EndY, originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
        topStartPoint = MovePoint(textData.StartX - heightX, textData.StartY + heightY, originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
        topEndPoint = MovePoint(textData.EndX - heightX, textData.EndY + heightY, originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
        ' Under a non-uniform scale the box can become a parallelogram; the foot of the
        ' perpendicular from the top start onto the baseline measures that slant.
        perpendicularPoint = GetPointOnPerpendicular(topStartPoint.X, topStartPoint.Y, baseStartPoint.X, baseStartPoint.Y, baseEndPoint.X, baseEndPoint.Y)
        ' Half the slant is moved to the baseline and the other half taken from the top edge, so
        ' the top edge again sits straight above the baseline.
        Dim halfX As Single = CSng((perpendicularPoint.X - baseStartPoint.X) / 2)
        Dim halfY As Single = CSng((perpendicularPoint.Y - baseStartPoint.Y) / 2)
        baseStartPoint.X = baseStartPoint.X + halfX
        baseStartPoint.Y = baseStartPoint.Y + halfY
        baseEndPoint.X = baseEndPoint.X + halfX
        baseEndPoint.Y = baseEndPoint.Y + halfY
        topStartPoint.X = topStartPoint.X - halfX
        topStartPoint.Y = topStartPoint.Y - halfY
        topEndPoint.X = topEndPoint.X - halfX
        topEndPoint.Y = topEndPoint.Y - halfY
        ' A negative Y scale flips the text vertically, so the top edge becomes the baseline; a
        ' negative X scale swaps start and end.
        If 0 < scaleY Then
            If 0 < scaleX Then
                startPoint = baseStartPoint
                endPoint = baseEndPoint
            Else
                startPoint = baseEndPoint
                endPoint = baseStartPoint
            End If
        Else
            If 0 < scaleX Then
                startPoint = topStartPoint
                endPoint = topEndPoint
            Else
                startPoint = topEndPoint
                endPoint = topStartPoint
            End If
        End If
        modifiedText.StartX = startPoint.X
        modifiedText.StartY = startPoint.Y
        modifiedText.EndX = endPoint.X
        modifiedText.EndY = endPoint.Y
        ' The new angle in degrees is the direction of the chosen baseline.
        modifiedText.Kakudo = SdoMath.Degrees(GetAngle(modifiedText.StartX, modifiedText.StartY, modifiedText.EndX, modifiedText.EndY))
        ' The scale along the text direction is the length of the transformed unit vector: angle 0
        ' under scale (2, 1) gives 2. It scales the spacing and the character size along the line.
        perpendicularPoint = MovePoint(cosValue, sinValue, 0, 0, 0, 0, scaleX, scaleY, angle)
        Dim scaleRate As Double = Math.Sqrt(perpendicularPoint.X ^ 2 + perpendicularPoint.Y ^ 2)
        modifiedText.Kankaku = modifiedText.Kankaku * scaleRate
        If (modifiedText.Flg And 32) = 32 Then
            modifiedText.SizeY = modifiedText.SizeY * scaleRate
            ' The size across the line is the de-slanted distance between the top and baseline
            ' start points.
            modifiedText.SizeX = GetDistancePoint(topStartPoint.X, topStartPoint.Y, baseStartPoint.X, baseStartPoint.Y)
        Else
            modifiedText.SizeX = modifiedText.SizeX * scaleRate
            modifiedText.SizeY = GetDistancePoint(topStartPoint.X, topStartPoint.Y, baseStartPoint.X, baseStartPoint.Y)
        End If
        Return modifiedText
    End Function

    ''' <summary>
    ''' 寸法を移動・拡縮・回転する
    ''' </summary>
    Protected Function ModifySunpou(ByVal sunpouData As DirectJWWConstants.SunpouData, ByVal header As DirectJWWConstants.DirectJWWHeader, ByVal originX As Double, ByVal originY As Double, Optional ByVal offsetX As Double = 0, Optional ByVal offsetY As Double = 0, Optional ByVal scaleX As Double = 1, Optional ByVal scaleY As Double = 1, Optional ByVal angle As Double = 0, Optional ByVal changeValue As Boolean = True) As DirectJWWConstants.SunpouData
        Dim modifiedSunpou As DirectJWWConstants.SunpouData = sunpouData
        ' The dimension line is transformed first, because the new value is measured from its
        ' transformed length, scaled by header.Scale(0).
        modifiedSunpou.LineMember = ModifyLine(modifiedSunpou.LineMember, originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
        If changeValue Then
            Dim lineLength As Double = GetDistancePoint(modifiedSunpou.LineMember.StartX, modifiedSunpou.LineMember.StartY, modifiedSunpou.LineMember.EndX, modifiedSunpou.LineMember.EndY)
            lineLength *= header.Scale(0)
            modifiedSunpou.TextMember.Text = ChangeSunpouText(modifiedSunpou.TextMember.Text, lineLength, modifiedSunpou.TextMember.PenWidth)
            ' The end of the new text is found by walking from the text start toward its end by
            ' the measured text length.
            Dim textEndPoint As DirectJWWConstants.JWWPoint = GetPointFromBase(modifiedSunpou.TextMember.StartX, modifiedSunpou.TextMember.StartY, modifiedSunpou.TextMember.EndX, modifiedSunpou.TextMember.EndY, GetTextLength(modifiedSunpou.TextMember))
            ' Alignment decides which end stays fixed: 1, 4, 7 keep the start and move the end; 3,
            ' 6, 9 keep the end and move the start back; the rest spread the change over both
            ' ends.
            Select Case modifiedSunpou.TextMember.PenStyle
                Case 1, 4, 7
                    modifiedSunpou.TextMember.EndX = textEndPoint.X
                    modifiedSunpou.TextMember.EndY = textEndPoint.Y
                Case 3, 6, 9
                    modifiedSunpou.TextMember.StartX = modifiedSunpou.TextMember.StartX - (textEndPoint.X - modifiedSunpou.TextMember.EndX)
                    modifiedSunpou.TextMember.StartY = modifiedSunpou.TextMember.StartY - (textEndPoint.Y - modifiedSunpou.TextMember.EndY)
                Case Else
                    modifiedSunpou.TextMember.StartX = modifiedSunpou.TextMember.StartX - (textEndPoint.X - modifiedSunpou.TextMember.EndX) / 2
                    modifiedSunpou.TextMember.StartY = modifiedSunpou.TextMember.StartY - (textEndPoint.Y - modifiedSunpou.TextMember.EndY) / 2
                    modifiedSunpou.TextMember.EndX = (textEndPoint.X + modifiedSunpou.TextMember.EndX) / 2
                    modifiedSunpou.TextMember.EndY = (textEndPoint.Y + modifiedSunpou.TextMember.EndY) / 2
            End Select
        End If
        ' The text is transformed after its value and extent have been updated.
        modifiedSunpou.TextMember = ModifyText(modifiedSunpou.TextMember, originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
        ' With a non-zero SxfMode the auxiliary lines and points are transformed along with the
        ' line and text.
        If sunpouData.SxfMode <> 0 Then
            modifiedSunpou.SenHo1 = ModifyLine(modifiedSunpou.SenHo1, originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
            modifiedSunpou.SenHo2 = ModifyLine(modifiedSunpou.SenHo2, originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
            modifiedSunpou.Ten1 = ModifyPoint(modifiedSunpou.Ten1, originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
            modifiedSunpou.Ten2 = ModifyPoint(modifiedSunpou.Ten2, originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
            modifiedSunpou.TenHo1 = ModifyPoint(modifiedSunpou.TenHo1, originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
            modifiedSunpou.TenHo2 = ModifyPoint(modifiedSunpou.TenHo2, originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
        End If
        Return modifiedSunpou
    End Function

    ''' <summary>
    ''' ソリッドを移動・拡縮・回転する
    ''' </summary>
    Protected Function ModifySolid(ByVal solidData As DirectJWWConstants.SolidData, ByVal originX As Double, ByVal originY As Double, Optional ByVal offsetX As Double = 0, Optional ByVal offsetY As Double = 0, Optional ByVal scaleX As Double = 1, Optional ByVal scaleY As Double = 1, Optional ByVal angle As Double = 0) As DirectJWWConstants.SolidData
        Dim modifiedSolid As DirectJWWConstants.SolidData = solidData
        ' Below 101 a solid's four coordinate pairs are corners and are moved as points.
        If solidData.PenStyle < 101 Then
            Dim movedPoint As DirectJWWConstants.JWWPoint = MovePoint(solidData.StartX, solidData.StartY, originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
            modifiedSolid.StartX = movedPoint.X
            modifiedSolid.StartY = movedPoint.Y
            movedPoint = MovePoint(solidData.EndX, solidData.EndY, originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
            modifiedSolid.EndX = movedPoint.X
            modifiedSolid.EndY = movedPoint.Y
            movedPoint = MovePoint(solidData.X2, solidData.Y2, originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
            modifiedSolid.X2 = movedPoint.X
            modifiedSolid.Y2 = movedPoint.Y
            movedPoint = MovePoint(solidData.X3, solidData.Y3, originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
            modifiedSolid.X3 = movedPoint.X
            modifiedSolid.Y3 = movedPoint.Y
        Else
            ' A round solid is mapped onto an arc record, transformed as an elliptical arc and
            ' mapped back. Y3 is copied from the input unchanged.
            Dim circleArcData As New DirectJWWConstants.CircleArcData
            circleArcData.StartX = solidData.StartX
            circleArcData.StartY = solidData.StartY
            circleArcData.Hankei = solidData.EndX
            circleArcData.Henpeiritsu = solidData.EndY
            circleArcData.KatamukiKaku = solidData.X2
            circleArcData.KaishiKaku = solidData.Y2
            circleArcData.EnkoKaku = solidData.X3
            circleArcData = ModifyCircleArc(circleArcData, originX, originY, offsetX, offsetY, scaleX, scaleY, angle)
            modifiedSolid.StartX = circleArcData.StartX
            modifiedSolid.StartY = circleArcData.StartY
            modifiedSolid.EndX = circleArcData.Hankei
            modifiedSolid.EndY = circleArcData.Henpeiritsu
            modifiedSolid.X2 = circleArcData.KatamukiKaku
            modifiedSolid.Y2 = circleArcData.KaishiKaku
            modifiedSolid.X3 = circleArcData.EnkoKaku
        End If
        Return modifiedSolid
    End Function

    ''' <summary>
    ''' 点から線への垂線の足を求める
    ''' </summary>
    Protected Function GetPointOnPerpendicular(ByVal pointX As Double, ByVal pointY As Double, ByVal lineX1 As Double, ByVal lineY1 As Double, ByVal lineX2 As Double, ByVal lineY2 As Double) As DirectJWWConstants.JWWPoint
        ' The second line runs through the point in the direction of the line turned by a quarter
        ' turn, so its intersection with the line is the foot of the perpendicular.
        Return GetCrossPoint(lineX1, lineY1, lineX2, lineY2, pointX, pointY, pointX - (lineY2 - lineY1), pointY + (lineX2 - lineX1))
    End Function

    ''' <summary>
    ''' 2直線の交点を求める
    ''' </summary>
    Protected Function GetCrossPoint(ByVal lineX1 As Double, ByVal lineY1 As Double, ByVal lineX2 As Double, ByVal lineY2 As Double, ByVal lineX3 As Double, ByVal lineY3 As Double, ByVal lineX4 As Double, ByVal lineY4 As Double) As DirectJWWConstants.JWWPoint
        Dim crossPoint As New DirectJWWConstants.JWWPoint
        ' Each line is written as a·x + b·y + c = 0 and solved by Cramer's rule.
        Dim a1 As Double = lineY1 - lineY2
        Dim b1 As Double = lineX2 - lineX1
        Dim c1 As Double = lineX1 * lineY2 - lineX2 * lineY1
        Dim a2 As Double = lineY3 - lineY4
        Dim b2 As Double = lineX4 - lineX3
        Dim c2 As Double = lineX3 * lineY4 - lineX4 * lineY3
        Dim determinant As Double = a1 * b2 - a2 * b1
        ' A determinant below 1e-5 in size counts as parallel: Infomation 0 and no coordinates.
        If Math.Abs(determinant) < 0.00001 Then
            crossPoint.Infomation = 0
        Else
            crossPoint.Infomation = 1
            crossPoint.X = (b1 * c2 - b2 * c1) / determinant
            crossPoint.Y = (a2 * c1 - a1 * c2) / determinant
        End If
        ' Infomation starts at 1 for any intersection; 1 is added if it lies inside the first
        ' segment's box and 2 if inside the second's, giving 1 to 4. Lines (0, 0)–(2, 0) and (1,
        ' -1)–(1, 1) cross at (1, 0), inside both, giving 4.
        If crossPoint.Infomation = 1 Then
            If CheckPointInRect(crossPoint.X, crossPoint.Y, lineX1, lineY1, lineX2, lineY2) Then crossPoint.Infomation = CShort(crossPoint.Infomation + 1)
            If CheckPointInRect(crossPoint.X, crossPoint.Y, lineX3, lineY3, lineX4, lineY4) Then crossPoint.Infomation = CShort(crossPoint.Infomation + 2)
        End If
        Return crossPoint
    End Function

    ''' <summary>
    ''' 点が矩形内にあるか
    ''' </summary>
    Protected Function CheckPointInRect(ByVal pointX As Double, ByVal pointY As Double, ByVal rectX1 As Double, ByVal rectY1 As Double, ByVal rectX2 As Double, ByVal rectY2 As Double) As Boolean
        Dim isInRect As Boolean = True
        Select Case pointX
            ' A VB Case range only matches when its lower bound comes first, so both orders are
            ' listed to allow either corner first.
            Case rectX1 To rectX2, rectX2 To rectX1
            Case Else
                ' For a box of zero width the exact match is relaxed to a 1e-5 tolerance, since
                ' computed intersections on a vertical or horizontal segment rarely equal the
                ' coordinate exactly.
                If rectX1 <> rectX2 OrElse Not (Math.Abs(rectX1 - pointX) < 0.00001) Then isInRect = False
        End Select
        If isInRect Then
            Select Case pointY
                Case rectY1 To rectY2, rectY2 To rectY1
                Case Else
                    If rectY1 <> rectY2 OrElse Not (Math.Abs(rectY1 - pointY) < 0.00001) Then isInRect = False
            End Select
        End If
        Return isInRect
    End Function

    ''' <summary>
    ''' 2点間の距離を求める
    ''' </summary>
    Protected Function GetDistancePoint(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        Dim distance As Double = 0
        ' Axis-parallel pairs take a shortcut; all others use the Pythagorean distance.
        If x1 = x2 Then
            distance = Math.Abs(y1 - y2)
        ElseIf y1 = y2 Then
            distance = Math.Abs(x1 - x2)
        Else
            distance = Math.Sqrt((x1 - x2) ^ 2 + (y1 - y2) ^ 2)
        End If
        Return distance
    End Function

    ''' <summary>
    ''' 寸法値の文字を変更する
    ''' </summary>
    Protected Function ChangeSunpouText(ByVal text As String, ByVal value As Double, ByVal flag As Short) As String
        Dim separator As String = ","
        ' The group separator is the first of a half-width space, a full-width space or a
        ' full-width comma found after the first character; otherwise a comma.
        If text.IndexOf(" ") > 0 Then
            separator = " "
        ElseIf text.IndexOf("　") > 0 Then
            separator = "　"
        ElseIf text.IndexOf("，") > 0 Then
            separator = "，"
        End If
        Dim position As Integer = 0
        Dim prefix As String = ""
        Dim valueText As String = ""
        Dim suffix As String = ""
        Dim character As String = ""
        Dim formatText As String
        Dim roundValue As Double

        ' The prefix is every leading character that is not numeric after narrowing; Val returns 0
        ' for "0" too, so "0" is tested explicitly to end the prefix.
        For position = 1 To Len(text)
            character = Mid(text, position, 1)
            If Val(StrConv(character, VbStrConv.Narrow)) = 0 AndAlso StrConv(character, VbStrConv.Narrow) <> "0" Then
                prefix &= character
            Else
                Exit For
            End If
        Next
        ' The old number runs over digits, ".", "," and spaces; the suffix starts at the first
        ' other character and is kept as is.
        For position = Len(prefix) + 1 To Len(text)
            character = StrConv(Mid(text, position, 1), VbStrConv.Narrow)
            If Val(character) = 0 AndAlso character <> "0" AndAlso character <> "." AndAlso character <> "," AndAlso character <> " " Then
                Exit For
            End If
        Next
        suffix = Mid(text, position)

        formatText = ""
        ' Bit 64 asks for digit grouping, built with the chosen separator between groups of three
        ' placeholders.
        Select Case flag And 64
            Case 64
                formatText = "###" & separator & "###" & separator & "###" & separator & "###" & separator & "##0"
            Case Else
                formatText = "##############0"
        End Select
        roundValue = 0
        ' The mask selects one of three decimal settings, each with a half-unit rounding value for
        ' one, two or three decimals.
        Select Case flag And 28672
            Case 4096
                formatText &= ".#"
                roundValue = 0.05
            Case 8192
                formatText &= ".##"
                roundValue = 0.005
            Case 16384
                formatText &= ".###"
                roundValue = 0.0005
            Case Else
                roundValue = 0
        End Select
        ' Bit 128 replaces the last placeholder with "0", forcing that digit to show: ".##"
        ' becomes ".#0".
        If (flag And 128) = 128 Then formatText = Left(formatText, Len(formatText) - 1) & "0"
        ' Bit 16 shows the value divided by 1000.
        If (flag And 16) = 16 Then value /= 1000
        ' Bit 256 subtracts the half unit and bit 512 adds it: with one decimal, 12.34 becomes
        ' 12.29, formatted "12.3", or 12.39, formatted "12.4".
        Select Case flag And 768
            Case 256
                value -= roundValue
            Case 512
                value += roundValue
        End Select
        valueText = Format(value, formatText)
        ' When no decimal digit is printed, a trailing "." left by the format is dropped.
        If Right(valueText, 1) = "." Then valueText = Left(valueText, Len(valueText) - 1)
        ' Bit 8 turns the value into full-width characters.
        If (flag And 8) = 8 Then valueText = StrConv(valueText, VbStrConv.Wide)
        Return prefix & valueText & suffix
    End Function

    ''' <summary>
    ''' 基点から指定距離の点を求める
    ''' </summary>
    Protected Function GetPointFromBase(ByVal baseX As Double, ByVal baseY As Double, ByVal x As Double, ByVal y As Double, ByVal distance As Double) As DirectJWWConstants.JWWPoint
        Dim resultPoint As New DirectJWWConstants.JWWPoint
        Dim dx As Double = x - baseX
        Dim dy As Double = y - baseY
        Dim lineLength As Double = GetDistancePoint(baseX, baseY, x, y)
        ' A zero-length direction returns the base point; otherwise the point lies at the given
        ' distance along the base-to-end direction.
        Select Case lineLength
            Case 0
                resultPoint.X = baseX
                resultPoint.Y = baseY
            Case Else
                resultPoint.X = baseX + dx * distance / lineLength
                resultPoint.Y = baseY + dy * distance / lineLength
        End Select
        resultPoint.Infomation = 1
        Return resultPoint
    End Function

    ''' <summary>
    ''' 文字列の長さを求める
    ''' </summary>
    Protected Function GetTextLength(ByVal textData As DirectJWWConstants.TextData) As Single
        Dim lastSpace As Double
        Dim textLength As Single = 0
        Dim isControlMode As Boolean = True
        ' Each full-width character adds SizeX + Kankaku and each half-width one half of that; the
        ' spacing after the last character is removed at the end. "AB" with SizeX 4 and Kankaku 1
        ' gives 2.5 + 2.5 − 0.5 = 4.5.
        For position As Integer = 1 To textData.Text.Length
            Dim character As String = Mid(textData.Text, position, 1)
            If character <> "^" Then
                If CheckCharacterWidth(Mid(textData.Text, position, 1)) Then
                    textLength = CSng(textLength + textData.SizeX + textData.Kankaku)
                    lastSpace = textData.Kankaku
                Else
                    textLength = CSng(textLength + (textData.SizeX + textData.Kankaku) / 2)
                    lastSpace = textData.Kankaku / 2
                End If
            Else
                ' A caret followed by a single digit as the text's last character ends the
                ' measurement there.
                If Len(textData.Text) = position + 1 Then
                    Select Case Mid(textData.Text, position + 1, 1)
                        Case "1", "2", "3", "4", "5", "6", "7", "8", "9"
                            Exit For
                    End Select
                End If
                ' "^^" turns code handling back on and skips the second caret.
                If Mid(textData.Text, position + 1, 1) = "^" Then
                    isControlMode = True
                    position += 1
                ElseIf isControlMode Then
                    Select Case Mid(textData.Text, position + 1, 1)
                        Case "!", "/", "_", "-", "#", "%", "\", "&"
                            position += 1
                        Case "$"
                            Select Case Mid(textData.Text, position + 2, 1)
                                ' "^$" with a digit skips both characters; otherwise "$" adds one
                                ' full-width advance.
                                Case "1" To "9"
                                    position += 2
                                Case Else
                                    textLength = CSng(textLength + textData.SizeX + textData.Kankaku)
                                    lastSpace = textData.Kankaku
                            End Select
                        Case "*"
                            isControlMode = False
                            position += 1
                        Case "^"
                            isControlMode = True
                            position += 1
                        ' These codes skip the letter and the following character and count half a
                        ' character.
                        Case "u", "d", "c"
                            position += 2
                            textLength = CSng(textLength + (textData.SizeX + textData.Kankaku) / 2)
                            lastSpace = textData.Kankaku / 2
                        ' At the very start of the text these codes count one full character and
                        ' skip the letter; elsewhere they skip two characters.
                        Case "b", "B", "n", "o"
                            If position = 1 Then
                                textLength = CSng(textLength + (textData.SizeX + textData.Kankaku))
                                lastSpace = textData.Kankaku
                                position += 1
                            Else
                                position += 2
                            End If
                        Case "w"
                            If position = 1 Then
                                textLength = CSng(textLength + (textData.SizeX + textData.Kankaku))
                                lastSpace = textData.Kankaku
                            Else
                                ' Elsewhere "^w" skips one or two more characters when they are
                                ' half width, then the letter itself.
                                If Not CheckCharacterWidth(Mid(textData.Text, position + 2, 1)) Then
                                    position += 1
                                    If Not CheckCharacterWidth(Mid(textData.Text, position + 2, 1)) Then position += 1
                                End If
                            End If
                            position += 1
                        Case Else
                            textLength = CSng(textLength + (textData.SizeX + textData.Kankaku) / 2)
                            lastSpace = textData.Kankaku / 2
                    End Select
                End If
            End If
        Next
        ' The last character's spacing is not part of the visible length.
        textLength = CSng(textLength - lastSpace)
        Return textLength
    End Function

    ''' <summary>
    ''' 描画のために必要なオブジェクト
    ''' </summary>
    Public Structure DrawingObject
        ''' <summary>
        ''' The control whose Graphics supplies the DPI and the background color for pen setup.
        ''' </summary>
        Public DrawObject As Control
        Public DrawGraphics As Graphics
        Public DpiX As Single
        Public DpiY As Single
        Public PrintPageEventArgs As System.Drawing.Printing.PrintPageEventArgs
        Public hDC As IntPtr
        Public ReDrawDo As Boolean
        Public IncludeText As Boolean
        Public SizeX As Single
        Public SizeY As Single
        Public ViewPortScale As Single
        Public ViewPortOffsetX As Double
        Public ViewPortOffsetY As Double
        Public DrawScaleX As Single
        Public DrawScaleY As Single
        Public ViewPortScale2 As Single
        Public ViewPortOffsetX2 As Double
        Public ViewPortOffsetY2 As Double
        Public DrawScaleX2 As Single
        Public DrawScaleY2 As Single
        ''' <summary>
        ''' Pen table indexed by pen color number, 0 to 356; the loaders read colors and widths from
        ''' it.
        ''' </summary>
        Public PenStyle() As Pen

        ''' <summary>
        ''' 初期化
        ''' </summary>
        Public Sub Initialize(ByRef header As DirectJWWConstants.DirectJWWHeader, ByRef objControl As Control)
            ' The Graphics and pens from an earlier Initialize are disposed before new ones are
            ' made, so repeated loads do not keep the old ones.
            DrawObject = objControl
            If DrawGraphics IsNot Nothing Then
                DrawGraphics.Dispose()
                DrawGraphics = Nothing
            End If
            If PenStyle IsNot Nothing Then
                For Each oldPen As Pen In PenStyle
                    If oldPen IsNot Nothing Then oldPen.Dispose()
                Next
            End If
            ' Outside printing a Graphics is created from the control to read the DPI, which
            ' SetPenWidth needs.
            If TypeName(objControl) <> "PrintDocument" Then
                DrawGraphics = objControl.CreateGraphics()
                DpiX = DrawGraphics.DpiX
                DpiY = DrawGraphics.DpiY
            End If
            ' The scales are reset to 1 before the pen widths are computed, since
            ' InitializePenWidth divides by DrawScaleX.
            ViewPortScale = 1
            ViewPortOffsetX = 0
            ViewPortOffsetY = 0
            ViewPortScale2 = 1
            ViewPortOffsetX2 = 0
            ViewPortOffsetY2 = 0
            ReDrawDo = False
            IncludeText = False
            DrawScaleX = 1
            DrawScaleY = 1
            DrawScaleX2 = 1
            DrawScaleY2 = 1
            ' 357 pens, indices 0 to 356, matching the loops in InitializePen and
            ' InitializePenWidth.
            ReDim PenStyle(356)
            If TypeName(objControl) <> "PrintDocument" Then
                ' Screen pens use the header's screen colors and widths against the control's
                ' background; the print branch uses the print colors against white and leaves the
                ' widths to InitializePrinter.
                InitializePen(header.PenColor, objControl.BackColor)
                InitializePenWidth(header.PenWidth)
            Else
                InitializePen(header.PrtPenColor, Color.White)
            End If
        End Sub

        ''' <summary>
        ''' 印刷用の初期化
        ''' </summary>
        Private Sub InitializePrinter(ByRef header As DirectJWWConstants.DirectJWWHeader, ByVal PrintPageEvent As System.Drawing.Printing.PrintPageEventArgs)
            PrintPageEventArgs = PrintPageEvent
            ' The printer's Graphics comes from the page event, and widths are recomputed with the
            ' print widths for the printer DPI.
            DrawGraphics = PrintPageEventArgs.Graphics
            DpiX = DrawGraphics.DpiX
            DpiY = DrawGraphics.DpiY
            InitializePenWidth(header.PrtPenWidth)
        End Sub

        ''' <summary>
        ''' ペンの色を初期化
        ''' </summary>
        Private Sub InitializePen(ByRef intPenColor() As Integer, ByVal BackColor As Color)
            For penIndex As Integer = 0 To 356
                If BackColor.ToArgb() <> SetPenColor(intPenColor(penIndex)).ToArgb() Then
                    ' Each pen starts with width 0; InitializePenWidth sets the widths afterwards.
                    PenStyle(penIndex) = New Pen(SetPenColor(intPenColor(penIndex)), 0)
                Else
                    PenStyle(penIndex) = New Pen(SetPenColor(intPenColor(penIndex)), 0)
                End If
            Next
        End Sub

        ''' <summary>
        ''' ペンの幅を初期化
        ''' </summary>
        Private Sub InitializePenWidth(ByRef penWidth() As Integer)
            ' Indices 0 to 16 are converted from the header width with the DPI; indices 100 to 356
            ' are divided by DrawScaleX and 100; indices 17 to 99 keep width 0.
            For penIndex As Integer = 0 To 16
                PenStyle(penIndex).Width = SetPenWidth(penWidth(penIndex))
            Next
            For penIndex As Integer = 100 To 356
                PenStyle(penIndex).Width = penWidth(penIndex) / DrawScaleX / 100
            Next
        End Sub

        ''' <summary>
        ''' 色の値を変換
        ''' </summary>
        Private Function SetPenColor(ByVal penColor As Integer) As Color
            ' The low byte is red, the next green and the third blue: &H00FF00 gives green 255.
            Return Color.FromArgb(penColor And 255, CInt((penColor And 65280) / 256), CInt((penColor And 16711680) / 65536))
        End Function

        ''' <summary>
        ''' 幅の値を変換
        ''' </summary>
        Private Function SetPenWidth(ByVal penWidth As Integer) As Integer
            ' The header width times 25.4 divided by the DPI, rounded to an integer: 4 at 96 DPI
            ' gives 1.
            Return CInt(penWidth * 25.4 / DpiX)
        End Function
    End Structure

End Class
