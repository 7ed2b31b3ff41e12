' Builds plan-view unit shapes for the converted-drawing screen by rasterising a unit's DXF file
' into a bitmap and placing it on an SdoPage as an image shape with connect points.
' GetFloorDrawingScreenUnitDxfData finds the file through the UnitDxfManager, reads the DETAIL,
' "0" and OUTLINE layers, and caches the bitmap and bounding regions per file key in a dictionary
' that lives as long as the manager instance. AddUnitShapesForFloorDrawingScreen takes the cached
' data, adds the image and lays out connect points through AddConnectPoint.
' CreateUnitShapePageForFloorDrawingScreen repeats this for several units and lines them up left
' to right. The UnitDxfManager passed to the constructor is needed by every method, and Dispose
' drops both it and the cache.
Imports Belnedex.DrawingObjects
Imports Belnedex.CadDrawing
Imports Sanyo.CalculationObjects
Imports Lorvolin.PpgGlobalModule

''' <summary>
''' 変換図面表示用のユニット形状を作成するクラス
''' </summary>
''' <remarks></remarks>
Public Class ScreenUnitShapeManager : Implements IDisposable
	'''<summary>
	'''ユニット図面レクト境界線状態色
	'''</summary>
	''' <remarks></remarks>
	Private Shared ReadOnly _unitImageLineColor As Color = Color.Black
	'''<summary>
	'''ユニット図面レクト塗りつぶし色
	'''</summary>
	''' <remarks></remarks>
	Private Shared ReadOnly _unitImageFillColor As Color = Color.FromArgb(255, Color.AntiqueWhite)
	''' <summary>
	''' ユニット完成図面のAlpha値(透過度)
	''' </summary>
	''' <remarks></remarks>
	Private Shared ReadOnly _unitImageAlpha As Integer = 210

	''' <summary>
	''' ユニット図面をくくるレクトのまわりの空間 (mm)
	''' </summary>
	''' <remarks></remarks>
	Private Const _unitAroundSpace As Double = 10.0#



	''' <summary>
	''' １ミリを何ピクセルとして図面画像を作成するか
	''' </summary>
	''' <remarks></remarks>
	Private Const _imageMillimeterParPixcel As Double = 0.5

	''' <summary>
	''' Dxf変換管理クラス
	''' </summary>
	''' <remarks></remarks>
	Private _unitDxfMgr As UnitDxfManager = Nothing

	''' <summary>
	''' ComparisionDrawingPageファイル読み込み時にDictionaryに入れたData
	''' </summary>
	''' <remarks></remarks>
	Private _floorDrawingScreenUnitDxfDataDic As Dictionary(Of String, FloorDrawingScreenUnitDxfData) = Nothing


	''' <summary>
	''' Chooses where default connect points go when the caller gives no explicit location; None and
	''' BottomSide both fall to the Case Else branch, which uses the middle of the outline's Y1
	''' edge.
	''' </summary>
	Public Enum RectSides
		''' <summary>なし</summary>
		None
		''' <summary>左端に</summary>
		LeftSide
		''' <summary>右端に</summary>
		RightSide
		''' <summary>上部（未使用）</summary>
		TopSide
		''' <summary>下部（未使用）</summary>
		BottomSide
		''' <summary>中央部分</summary>
		CenterMiddle
	End Enum

	''' <summary>
	''' Guards Dispose so that references are cleared once; later calls only set the flag again.
	''' </summary>
	Private isDisposed As Boolean = False

	''' <summary>
	''' Every lookup and page creation goes through this manager (file paths and SdoRoot), so it
	''' must be non-Nothing before any other method is called.
	''' </summary>
	Public Sub New(ByVal unitDxfMgr As UnitDxfManager)
		_unitDxfMgr = unitDxfMgr
	End Sub

	''' <summary>
	''' Only references are dropped here; any method called after this finds _unitDxfMgr set to
	''' Nothing.
	''' </summary>
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		If isDisposed = False Then
			_unitDxfMgr = Nothing
			_floorDrawingScreenUnitDxfDataDic = Nothing
		End If
		isDisposed = True
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		Me.Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

	''' <summary>
	''' ComparisionDrawingPageファイル読み込み時にDictionaryに入れたData
	''' </summary>
	''' <remarks></remarks>
	Public ReadOnly Property FloorDrawingScreenUnitDxfDataDic() As Dictionary(Of String, FloorDrawingScreenUnitDxfData)
		Get
			' Stays Nothing until the first GetFloorDrawingScreenUnitDxfData or
			' GetFloorDrawingShapesFromDxfData call creates the dictionary.
			Return _floorDrawingScreenUnitDxfDataDic
		End Get
	End Property

	''' <summary>
	''' 変換図面画面用ユニット図面シェイプのページを作成する
	''' </summary>
	''' <param name="dxfFileNamePrefix">DXFファイル名の共通接頭部分</param>
	''' <param name="connectPointCount">有効な接続点の数</param>
	''' <param name="defaultRectSide">初期接続点位置(上下関係らは中央、左右関係は端)</param>
	''' <param name="tagObj">タグオブジェクト</param>
	''' <remarks></remarks>
	Public Function CreateUnitShapePageForFloorDrawingScreen(ByVal dxfFileNamePrefix As String, ByVal mainLayerName As String, ByVal auxLayerName As String, _
															 ByVal connectPointCount As Integer, ByVal connectPointLocation As SdoPoint, _
															 ByVal defaultRectSide As RectSides, _
															 ByVal tagObj As ShapeTagItem) As SdoPage
		' Wraps the single prefix, location and tag into one-element collections so the multi-unit
		' overload does all the work.
		Dim tagObjList As New List(Of ShapeTagItem)
		tagObjList.Add(tagObj)
		Return CreateUnitShapePageForFloorDrawingScreen(New String() {dxfFileNamePrefix}, mainLayerName, _
													auxLayerName, connectPointCount, New SdoPoint() {connectPointLocation}, _
													defaultRectSide, tagObjList)
	End Function
	''' <summary>
	''' 変換図面画面用ユニット図面シェイプのページを作成する
	''' </summary>
	''' <param name="dxfFileNamePrefix">DXFファイル名の共通接頭部分</param>
	''' <param name="connectPointCount">有効な接続点の数</param>
	''' <param name="defaultRectSide">初期接続点位置(上下関係らは中央、左右関係は端)</param>
	''' <remarks></remarks>
	Public Function CreateUnitShapePageForFloorDrawingScreen(ByVal dxfFileNamePrefixs As IEnumerable(Of String), ByVal mainLayerName As String, ByVal auxLayerName As String, _
															 ByVal connectPointCount As Integer, ByVal connectPointLocations() As SdoPoint, _
															 ByVal defaultRectSide As RectSides, ByVal tagObjList As List(Of ShapeTagItem)) As SdoPage

		' The page is bound to the manager's SdoRoot, and both layers are marked as system-owned
		' and share one group name.
		Dim page As New SdoPage(_unitDxfMgr.SdoRoot)
		Dim mainLayer As SdoLayer = page.Layers.Add(mainLayerName)
		Dim auxLayer As SdoLayer = page.Layers.Add(auxLayerName)
		mainLayer.GroupName = mainLayer.Text
		mainLayer.OwnerData = LayerOwnerDatas.System
		auxLayer.GroupName = mainLayer.Text
		auxLayer.OwnerData = LayerOwnerDatas.System

		Dim offsetX As Double = 0
		Dim cnt = 0
		' tagObjList must have at least as many entries as there are prefixes, because it is
		' indexed by the same counter; so must connectPointLocations whenever it is non-empty.
		For Each dxfFileNamePrefix In dxfFileNamePrefixs
			Dim connectPointLocation As New SdoPoint(0, 0)
			' A nonzero Length counts as True; with a Nothing or empty array the location stays
			' (0,0), and AddUnitShapesForFloorDrawingScreen treats a zero point as "use
			' defaultRectSide".
			If connectPointLocations IsNot Nothing AndAlso connectPointLocations.Length Then
				connectPointLocation = connectPointLocations(cnt)
			End If
			Dim shape = Me.AddUnitShapesForFloorDrawingScreen(page, mainLayer, auxLayer, dxfFileNamePrefix, connectPointCount, connectPointLocation, defaultRectSide)
			shape.Tag = tagObjList(cnt)
			shape.SizeLocked = True
			' The first shape keeps its own position; each later one is moved so its left edge X1
			' lands on offsetX, e.g. first shape spanning X 0..800 gives offsetX 900, and a second
			' shape with X1 = -200 is shifted by 1100.
			If cnt <> 0 Then
				shape.MoveOffset(offsetX - shape.RectRegion.X1, 0)
				shape.Refresh()
			End If
			' Leaves a 100-unit gap between consecutive unit shapes.
			offsetX = shape.RectRegion.X2 + 100
			cnt += 1

		Next

		Return page
	End Function

	''' <summary>
	''' 変換図面画面用ユニット図面シェイプをページに追加する
	''' </summary>
	''' <param name="page"></param>
	''' <param name="layerMain"></param>
	''' <param name="layerAux"></param>
	''' <param name="connectPointCount">有効な接続点の数</param>
	''' <param name="defaultRectSide">初期接続点位置(上下関係らは中央、左右関係は端)</param>
	''' <remarks></remarks>
	Public Function AddUnitShapesForFloorDrawingScreen(ByVal page As SdoPage, ByVal layerMain As SdoLayer, ByVal layerAux As SdoLayer, _
													   ByVal dxfFileNamePrefix As String, _
													   ByVal connectPointCount As Integer, ByVal connectPointLocation As SdoPoint, _
													   ByVal defaultRectSide As RectSides) As SdoShape

		' Always uses the plan-view orientation, and the result may be the cached placeholder when
		' the DXF file is missing or unreadable.
		Dim unitDxfData = GetFloorDrawingScreenUnitDxfData(dxfFileNamePrefix, UnitDxfManager.DataOrientationTypes.平面図)

		Dim detailRectRegion As SdoRectRegion = unitDxfData.DetailRectRegion

		' The image is centred on the detail region and sized to it, so drawing coordinates match
		' the DXF coordinates the regions were measured in.
		Dim imgShape As SdoImageShape = page.Shapes.AddImage(detailRectRegion.Center, detailRectRegion.ToSize, unitDxfData.Bmp, layerMain.Key)
		imgShape.PinType = SdoShapePinTypes.LeftBottom

		' Any nonzero count, negative included, enters here; AddConnectPoint then raises values
		' below 1 to 1.
		If connectPointCount Then
			Dim outlineRectRegion As SdoRectRegion = unitDxfData.OutlineRectRegion

			Dim conectPointInterval_X As New SdoSize(100, 0)
			Dim conectPointInterval_Y As New SdoSize(0, 100)
			' A zero location means no explicit position was given, so the point comes from
			' defaultRectSide on the outline region.
			If connectPointLocation.IsZero Then

				Dim connectPoint As New SdoPoint
				Dim interval As New SdoSize
				' Left and right sides stack points vertically along that edge; centre, top and
				' the default bottom edge spread them horizontally.
				Select Case defaultRectSide
					Case RectSides.CenterMiddle
						connectPoint = New SdoPoint((outlineRectRegion.X1 + outlineRectRegion.X2) / 2, (outlineRectRegion.Y1 + outlineRectRegion.Y2) / 2)
						interval = conectPointInterval_X
					Case RectSides.LeftSide
						connectPoint = New SdoPoint(outlineRectRegion.X1, (outlineRectRegion.Y1 + outlineRectRegion.Y2) / 2)
						interval = conectPointInterval_Y
					Case RectSides.TopSide
						connectPoint = New SdoPoint((outlineRectRegion.X1 + outlineRectRegion.X2) / 2, outlineRectRegion.Y2)
						interval = conectPointInterval_X
					Case RectSides.RightSide
						connectPoint = New SdoPoint(outlineRectRegion.X2, (outlineRectRegion.Y1 + outlineRectRegion.Y2) / 2)
						interval = conectPointInterval_Y
					Case Else
						connectPoint = New SdoPoint((outlineRectRegion.X1 + outlineRectRegion.X2) / 2, outlineRectRegion.Y1)
						interval = conectPointInterval_X
				End Select

				AddConnectPoint(imgShape, connectPoint, connectPointCount, interval)
			Else

				' An explicit location is an offset from the outline's ToPoint1, not an absolute
				' page coordinate.
				Dim connectPoint = outlineRectRegion.ToPoint1
				connectPoint.Offset(connectPointLocation)

				' diffx and diffy are the distances to the nearest vertical and horizontal outline
				' edges; e.g. a point at (20, 300) in an outline spanning X 0..1000 and Y 0..600
				' gives diffx 20 and diffy 300.
				Dim diffx As Double = Math.Min(Math.Abs(connectPoint.X - outlineRectRegion.X1), Math.Abs(connectPoint.X - outlineRectRegion.X2))
				Dim diffy As Double = Math.Min(Math.Abs(connectPoint.Y - outlineRectRegion.Y1), Math.Abs(connectPoint.Y - outlineRectRegion.Y2))

				' A point nearer a left or right edge (ties included) gets a vertical column of
				' points, otherwise a horizontal row, so points run along the closest edge.
				Dim interval = If(diffx <= diffy, conectPointInterval_Y, conectPointInterval_X)

				AddConnectPoint(imgShape, connectPoint, connectPointCount, interval)
			End If
		End If

		' Not gives the bitwise complement of the connect-point flag, so every other non-snap flag
		' bit is set on the image shape.
		imgShape.NonSnapFlags = Not SdoShapeNonSnapFlags.接続点
		imgShape.LinePrintWidth.Items.Clear()
		imgShape.Refresh()

		Return imgShape


	End Function

	''' <summary>
	''' Builds the unit as a locked group of the image and a dashed silver rectangle enlarged by
	''' _unitAroundSpace on each side, with connect points placed on the rectangle instead of the
	''' image.
	''' </summary>
	Private Function AddUnitShapesForFloorDrawingScreen_Old(ByVal page As SdoPage, ByVal layerMain As SdoLayer, ByVal layerAux As SdoLayer, _
													   ByVal dxfFileNamePrefix As String, _
													   ByVal connectPointCount As Integer, ByVal connectPointLocation As SdoPoint, _
													   ByVal defaultRectSide As RectSides) As SdoShape

		Dim unitDxfData = GetFloorDrawingScreenUnitDxfData(dxfFileNamePrefix, UnitDxfManager.DataOrientationTypes.平面図)

		Dim detailRectRegion As SdoRectRegion = unitDxfData.DetailRectRegion

		Dim unitShapeGrp As SdoShape

		Dim rectShape As SdoRectangleShape = page.Shapes.AddRectangle(detailRectRegion.X1 - _unitAroundSpace, detailRectRegion.Y1 - _unitAroundSpace, detailRectRegion.X2 + _unitAroundSpace, detailRectRegion.Y2 + _unitAroundSpace, layerAux.Key)
		rectShape.LineColor = Color.Silver
		rectShape.LineStyle = Drawing2D.DashStyle.Dash
		rectShape.FillDraw = True
		' An alpha of 1 makes the fill almost invisible while still drawing it.
		rectShape.FillColor = Color.FromArgb(1, Color.White)

		Dim imgShape As SdoImageShape
		Dim shapes As SdoShapeList

		Dim outlineRectRegion As SdoRectRegion = unitDxfData.OutlineRectRegion

		Dim conectPointInterval_X As New SdoSize(100, 0)
		Dim conectPointInterval_Y As New SdoSize(0, 100)
		If connectPointCount Then
			If connectPointLocation.IsZero Then

				Dim connectPoint As New SdoPoint
				Dim interval As New SdoSize
				Select Case defaultRectSide
					Case RectSides.CenterMiddle
						connectPoint = New SdoPoint((outlineRectRegion.X1 + outlineRectRegion.X2) / 2, (outlineRectRegion.Y1 + outlineRectRegion.Y2) / 2)
						interval = conectPointInterval_X
					Case RectSides.LeftSide
						connectPoint = New SdoPoint(outlineRectRegion.X1, (outlineRectRegion.Y1 + outlineRectRegion.Y2) / 2)
						interval = conectPointInterval_Y
					Case RectSides.TopSide
						connectPoint = New SdoPoint((outlineRectRegion.X1 + outlineRectRegion.X2) / 2, outlineRectRegion.Y2)
						interval = conectPointInterval_X
					Case RectSides.RightSide
						connectPoint = New SdoPoint(outlineRectRegion.X2, (outlineRectRegion.Y1 + outlineRectRegion.Y2) / 2)
						interval = conectPointInterval_Y
					Case Else
						connectPoint = New SdoPoint((outlineRectRegion.X1 + outlineRectRegion.X2) / 2, outlineRectRegion.Y1)
						interval = conectPointInterval_X
				End Select

				AddConnectPoint(rectShape, connectPoint, connectPointCount, interval)
				rectShape.Refresh()
			Else

				Dim connectPoint = outlineRectRegion.ToPoint1
				connectPoint.Offset(connectPointLocation)

				Dim diffx As Double = Math.Min(Math.Abs(connectPoint.X - outlineRectRegion.X1), Math.Abs(connectPoint.X - outlineRectRegion.X2))
				Dim diffy As Double = Math.Min(Math.Abs(connectPoint.Y - outlineRectRegion.Y1), Math.Abs(connectPoint.Y - outlineRectRegion.Y2))

				Dim interval = If(diffx <= diffy, conectPointInterval_Y, conectPointInterval_X)

				AddConnectPoint(rectShape, connectPoint, connectPointCount, interval)
				rectShape.Refresh()
			End If

		End If

		imgShape = page.Shapes.AddImage(detailRectRegion.Center, detailRectRegion.ToSize, unitDxfData.Bmp, layerMain.Key)
		imgShape.PinType = SdoShapePinTypes.LeftBottom

		imgShape.Refresh()

		shapes = New SdoShapeList
		shapes.Add(imgShape)
		shapes.Add(rectShape)
		For Each shape In shapes
			shape.NonSnapFlags = Not SdoShapeNonSnapFlags.接続点
			shape.LinePrintWidth.Items.Clear()
			shape.Refresh()
		Next

		' The group is created on the main layer even though the rectangle was added on the
		' auxiliary layer.
		unitShapeGrp = page.Shapes.AddGroup(shapes, layerMain.Key)
		unitShapeGrp.GroupLocked = True
		unitShapeGrp.NonSnapFlags = Not SdoShapeNonSnapFlags.接続点
		unitShapeGrp.Refresh()

		Return unitShapeGrp


	End Function

	''' <summary>
	''' 接続点を追加する
	''' </summary>
	''' <param name="shape"></param>
	''' <param name="location">接続点の中心座標</param>
	''' <param name="connectPointCount">接続点の数</param>
	''' <param name="interval">接続点の間隔</param>
	''' <remarks></remarks>
	Private Shared Sub AddConnectPoint(ByVal shape As SdoShape, ByVal location As SdoPoint, ByVal connectPointCount As Integer, ByVal interval As SdoSize)

		' Raises zero or negative counts to one point.
		If connectPointCount <= 0 Then connectPointCount = 1
		' listSize spans the whole row or column of points, from the first point to the last; its
		' centre is the offset that centres the set on location.
		Dim listSize = New SdoRectRegion(0, 0, interval.Width * (connectPointCount - 1), interval.Height * (connectPointCount - 1))
		Dim connectPointBuf = location
		' Example: location (500, 300), three points, interval (0, 100): listSize is 0..0 by
		' 0..200 with centre (0, 100), so the start is (500, 200) and points fall at (500, 200),
		' (500, 300), (500, 400).
		connectPointBuf.Subtract(listSize.Center)

		For idx = 0 To connectPointCount - 1
			' SdoPoint is copied from connectPointBuf each pass, so the offset is always measured
			' from the start point, not accumulated.
			Dim connectPoint = connectPointBuf
			connectPoint.Offset(interval.Width * idx, interval.Height * idx)
			shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, connectPoint.X, connectPoint.Y, 0, False, False, "")
		Next

	End Sub

	''' <summary>
	''' 変換図面画面用ユニット図面シェイプ作成用のDxfファイルの情報を返す
	''' </summary>
	''' <param name="dxfFileNamePrefix">DXFファイル名の共通接頭部分</param>
	''' <param name="dataOrientationType"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetFloorDrawingScreenUnitDxfData(ByVal dxfFileNamePrefix As String, ByVal dataOrientationType As UnitDxfManager.DataOrientationTypes) As FloorDrawingScreenUnitDxfData
		Dim unitDxfData As FloorDrawingScreenUnitDxfData = Nothing

		' The path may be Nothing when the manager finds no file for this prefix and orientation.
		Dim dxfFilePath = _unitDxfMgr.GetDxfFilePath(dxfFileNamePrefix, dataOrientationType)

		Dim dicKey As String
		If dxfFilePath IsNot Nothing Then
			dicKey = IO.Path.GetFileNameWithoutExtension(dxfFilePath)
		Else
			' With no file the key is "@" plus the prefix, so every prefix without a file gets its
			' own placeholder entry.
			dicKey = "@" & dxfFileNamePrefix
		End If

		If _floorDrawingScreenUnitDxfDataDic Is Nothing Then _floorDrawingScreenUnitDxfDataDic = New Dictionary(Of String, FloorDrawingScreenUnitDxfData)

		' Each key is loaded once; later calls, including ones whose load failed, reuse the stored
		' entry without reading the file again.
		If _floorDrawingScreenUnitDxfDataDic.ContainsKey(dicKey) = False Then
			Dim detailRectRegion As New SdoRectRegion
			Dim outlineRectRegion As New SdoRectRegion
			Dim bmp As Bitmap = Nothing
			If dxfFilePath IsNot Nothing Then
				Try
					Dim dxfPage As SdoPage = UnitDxfConverter.CreateDxfShapePage(dxfFilePath, _unitDxfMgr.SdoRoot)
					Dim detailLayer As SdoLayer = Nothing

					Dim layer0 As SdoLayer = Nothing
					Dim shapes As SdoShapeList = Nothing


					Dim outlineLayer As SdoLayer = Nothing
					Dim outlineShapes As SdoShapeList = Nothing

					If dxfPage IsNot Nothing Then

						' The image is made from the DETAIL layer's shapes plus those on layer
						' "0"; OUTLINE shapes are only measured, not drawn.
						detailLayer = UnitDxfConverter.GetLayer(dxfPage, "DETAIL")
						If detailLayer IsNot Nothing Then
							shapes = dxfPage.Shapes.GetLayerShapeList(detailLayer.Key)
						End If

						layer0 = UnitDxfConverter.GetLayer(dxfPage, "0")
						If layer0 IsNot Nothing Then
							Dim layer0Shapes = dxfPage.Shapes.GetLayerShapeList(layer0.Key)

							If shapes Is Nothing Then shapes = New SdoShapeList
							shapes.AddRange(layer0Shapes)
						End If

						' A nonzero Count counts as True; with no drawable shapes the page is
						' released and the placeholder path below is taken.
						If shapes IsNot Nothing AndAlso shapes.Count Then

							outlineLayer = UnitDxfConverter.GetLayer(dxfPage, "OUTLINE")
							If outlineLayer IsNot Nothing Then
								outlineShapes = dxfPage.Shapes.GetLayerShapeList(outlineLayer.Key)
							End If
						Else
							'シェイプがないときは終了
							dxfPage.Dispose()
							dxfPage = Nothing
						End If

					End If

					If dxfPage IsNot Nothing Then

						If detailLayer IsNot Nothing Then
							' Layer colours are set before rasterising so the bitmap is drawn in
							' the fixed line colour whatever colours the DXF file has.
							detailLayer.DrawColor = _unitImageLineColor
						End If
						If layer0 IsNot Nothing Then
							layer0.DrawColor = _unitImageLineColor
						End If
						' The background is the configured capture colour with alpha 210, and
						' _imageMillimeterParPixcel is passed to CreateBitmap as the scale.
						bmp = UnitDxfConverter.CreateBitmap(shapes, _imageMillimeterParPixcel, Color.FromArgb(_unitImageAlpha, SpgDrawingConfig.CaptureModeUnitBackground))
						If bmp IsNot Nothing Then

							' Regions are measured only when a bitmap was made, so a failed bitmap
							' leaves both regions empty and leads to the placeholder.
							detailRectRegion = shapes.GetRangeRect

							outlineRectRegion = detailRectRegion
							' Without an OUTLINE layer the outline region equals the detail
							' region, so connect points are laid out on the drawing's own bounds.
							If outlineShapes IsNot Nothing Then
								outlineRectRegion = outlineShapes.GetRangeRect
							End If

						End If
						dxfPage.Dispose()
						dxfPage = Nothing
					End If

				Catch ex As Exception
				End Try
			End If
			' Placeholder: a transparent 32x32 bitmap with a red border and both diagonals, shown
			' over a 1000 by 1000 region.
			If bmp Is Nothing Then
				'ファイルがない場合
				bmp = New Bitmap(32, 32)
				Dim grf = Graphics.FromImage(bmp)
				grf.Clear(Color.Transparent)
				grf.DrawRectangle(Pens.Red, 0, 0, bmp.Width - 1, bmp.Height - 1)
				grf.DrawLine(Pens.Red, 0, 0, bmp.Width - 1, bmp.Height - 1)
				grf.DrawLine(Pens.Red, bmp.Width - 1, 0, 0, bmp.Height - 1)
				grf.Dispose()

				detailRectRegion = New SdoRectRegion(0, 0, 1000, 1000)
				outlineRectRegion = detailRectRegion

			End If
			' The entry is stored even when it is the placeholder, so a file that fails to load is
			' not tried again for the life of this instance.
			unitDxfData = New FloorDrawingScreenUnitDxfData(dicKey, detailRectRegion, outlineRectRegion, bmp)
			_floorDrawingScreenUnitDxfDataDic.Add(dicKey, unitDxfData)
		Else
			unitDxfData = _floorDrawingScreenUnitDxfDataDic(dicKey)
		End If

		Return unitDxfData
	End Function

	''' <summary>
	''' Dxfデータから読み込んだシェイプをページに追加する(直接編集して使用)
	''' </summary>
	''' <param name="page"></param>
	''' <param name="dxfFileNamePrefix"></param>
	''' <param name="dataOrientationType"></param>
	''' <remarks></remarks>
	Public Sub GetFloorDrawingShapesFromDxfData(ByVal page As SdoPage, ByVal dxfFileNamePrefix As String, ByVal dataOrientationType As UnitDxfManager.DataOrientationTypes)


		' Unlike the cached lookup, this reads the DXF file on every call and copies its shapes
		' into the caller's page.
		Dim dxfFilePath = _unitDxfMgr.GetDxfFilePath(dxfFileNamePrefix, dataOrientationType)

		Dim dicKey As String
		If dxfFilePath IsNot Nothing Then
			dicKey = IO.Path.GetFileNameWithoutExtension(dxfFilePath)
		Else
			dicKey = "@" & dxfFileNamePrefix
		End If

		If _floorDrawingScreenUnitDxfDataDic Is Nothing Then _floorDrawingScreenUnitDxfDataDic = New Dictionary(Of String, FloorDrawingScreenUnitDxfData)

		Dim dxfPage As SdoPage = Nothing

		Dim detailLayer As SdoLayer = Nothing

		Dim layer0 As SdoLayer = Nothing
		Dim shapes As SdoShapeList = Nothing


		Dim outlineLayer As SdoLayer = Nothing

		If dxfFilePath IsNot Nothing Then
			Try
				dxfPage = UnitDxfConverter.CreateDxfShapePage(dxfFilePath, _unitDxfMgr.SdoRoot)


				Dim layer0Shapes As SdoShapeList


				If dxfPage IsNot Nothing Then

					detailLayer = UnitDxfConverter.GetLayer(dxfPage, "DETAIL")
					If detailLayer IsNot Nothing Then
						shapes = dxfPage.Shapes.GetLayerShapeList(detailLayer.Key)
					End If

					layer0 = UnitDxfConverter.GetLayer(dxfPage, "0")
					If layer0 IsNot Nothing Then
						layer0Shapes = dxfPage.Shapes.GetLayerShapeList(layer0.Key)

						If shapes Is Nothing Then shapes = New SdoShapeList
						shapes.AddRange(layer0Shapes)
					End If

					' Pages with no DETAIL or layer-"0" shapes are released here, and nothing is
					' imported.
					If shapes IsNot Nothing AndAlso shapes.Count Then

						outlineLayer = UnitDxfConverter.GetLayer(dxfPage, "OUTLINE")
						If outlineLayer IsNot Nothing Then
							dxfPage.Shapes.GetLayerShapeList(outlineLayer.Key)
						End If
					Else
						'シェイプがないときは終了
						dxfPage.Dispose()
						dxfPage = Nothing
					End If

				End If

				If dxfPage IsNot Nothing Then

					' Selects every shape that is on neither the DETAIL layer nor layer "0".
					For Each shape In dxfPage.Shapes
						If Not ((detailLayer IsNot Nothing AndAlso shape.LayerKey = detailLayer.Key) OrElse _
						 (layer0 IsNot Nothing AndAlso shape.LayerKey = layer0.Key)) Then
							dxfPage.Shapes.Selection.Add(shape)
						End If
					Next
					' Delete is called only when something was selected, then the remaining page
					' content is imported into the caller's page.
					If dxfPage.Shapes.Selection.Count > 0 Then
						dxfPage.Delete()
					End If
					page.Import(dxfPage)

				End If

			Catch ex As Exception
			Finally
				' The loaded page is released here on both the normal and the exception path.
				If dxfPage IsNot Nothing Then dxfPage.Dispose()
			End Try
		End If

	End Sub

	''' <summary>
	''' Immutable cache entry holding the bitmap and both bounding regions for one DXF key; the
	''' fields are set once in the constructor.
	''' </summary>
	Public Class FloorDrawingScreenUnitDxfData

		''' <summary>
		''' Matches the dictionary key: the file name without extension, or "@" plus the prefix when
		''' no file was found.
		''' </summary>
		Public ReadOnly DxfDataKey As String
		''' <summary>ユニット図面のバウンディングレクト</summary>
		''' <remarks></remarks>
		Public ReadOnly DetailRectRegion As SdoRectRegion
		''' <summary>ユニットのアウトライン図面のバウンディングレクト</summary>
		''' <remarks></remarks>
		Public ReadOnly OutlineRectRegion As SdoRectRegion
		''' <summary>ユニット図面のレクトをのぞいてビットマップにしたもの</summary>
		''' <remarks></remarks>
		Public ReadOnly Bmp As Bitmap

		Public Sub New(ByVal dxfDataKey As String, ByVal detailRectRegion As SdoRectRegion, ByVal outlineRectRegion As SdoRectRegion, ByVal bmp As Bitmap)
			Me.DxfDataKey = dxfDataKey
			Me.DetailRectRegion = detailRectRegion
			Me.OutlineRectRegion = outlineRectRegion
			Me.Bmp = bmp

		End Sub

	End Class
End Class
