' Holds user-defined drawing shapes, each built from a drawing mode, drawn into a 32x32 icon,
' stored as a PNG file and written to XML, together with the keyed collections that own them and
' the folders they are filed under. Setting the mode on a CustomShape rebuilds its template shape
' through CreateShape, and RefreshShape does the same while optionally dropping the icon. The
' Image property loads the icon from the icon folder when needed or renders it with CreateImage,
' and the _imageSaved flag records whether the file on disk matches it.
' CustomShapeCollection.SaveImage writes every changed icon and then deletes icon files whose keys
' no longer exist.
Imports Lorvolin.FixedDataObjects

<Serializable()> _
Public Class CustomShape
	Inherits Belnedex.BaseCollections.DataCountKeyObjectItemBase(Of CustomShapeCollection, CustomShape)

	' フォルダキー
	Public FolderKey As Integer = 0

	' アクションモード
	Protected _actionMode As Belnedex.DrawingObjects.SdoActionModes = 0
	' 描画縮尺
	Private _paperScale As Double = DefaultPaperScale
	' 図形
	Protected _shapes As New Belnedex.DrawingObjects.SdoShapeCollection(Nothing)
	' 図形イメージ
	Protected _imageSaved As Boolean = True

	''' <summary>
	''' Scale used for icon rendering when none is set; LoadXml also falls back to it for items
	''' written without a PaperScale attribute.
	''' </summary>
	Public Shared ReadOnly DefaultPaperScale As Double = 50.0

	''' <summary>
	''' Names the new shape through the owner's GetUniqueText, then sets the mode through the
	''' property rather than the field, so that CreateShape builds the default line whenever 単線
	''' differs from the field's initial value of 0.
	''' </summary>
	Public Sub New(ownerCollection As CustomShapeCollection, ByVal key As Integer)
		MyBase.New(ownerCollection, key)

		Me.Text = ownerCollection.GetUniqueText("図形(1)")
		Me.ActionMode = Belnedex.DrawingObjects.SdoActionModes.単線
	End Sub

	''' <summary>
	''' Looks the folder up by FolderKey in the fixed-data folder collection; the key is not checked
	''' here.
	''' </summary>
	Public ReadOnly Property Folder() As CustomShapeFolder
		Get
			Return FixedDatas.CustomShapeFolders(Me.FolderKey)
		End Get
	End Property

	''' <summary>
	''' Changing the mode rebuilds the template shape before the field is updated, because
	''' CreateShape needs the old mode and the new one; assigning the current value does nothing.
	''' </summary>
	Public Property ActionMode() As Belnedex.DrawingObjects.SdoActionModes
		Get
			Return Me._actionMode
		End Get
		Set(ByVal value As Belnedex.DrawingObjects.SdoActionModes)
			If value = Me._actionMode Then Exit Property

			Me.CreateShape(Me._actionMode, value)
			Me._actionMode = value
		End Set
	End Property
	''' <summary>
	''' Returns the page-level description for the current mode, or Nothing when the mode has no
	''' entry in SdoPage.ActionModeItems.
	''' </summary>
	Public ReadOnly Property ActionModeItem() As Belnedex.DrawingObjects.SdoActionModeItem
		Get
			Dim item As Belnedex.DrawingObjects.SdoActionModeItem = Nothing
			If Belnedex.DrawingObjects.SdoPage.ActionModeItems.Contains(Me._actionMode) Then
				item = Belnedex.DrawingObjects.SdoPage.ActionModeItems(Me._actionMode)
			End If
			Return item
		End Get
	End Property

	''' <summary>
	''' Maps a shape's type to the mode that creates it, so CreateShape can tell whether the
	''' existing shape fits a requested mode. A Nothing shape or an unlisted type yields 単線, and a
	''' group yields None.
	''' </summary>
	Public Shared Function GetActionMode(shape As Belnedex.DrawingObjects.SdoShape) As Belnedex.DrawingObjects.SdoActionModes
		' 現在操作モードを返す

		Dim resultMode As Belnedex.DrawingObjects.SdoActionModes = Belnedex.DrawingObjects.SdoActionModes.単線

		If shape Is Nothing = False Then
			Select Case shape.ShapeType
				Case Belnedex.DrawingObjects.SdoShapeTypes.線分
					resultMode = Belnedex.DrawingObjects.SdoActionModes.単線
				Case Belnedex.DrawingObjects.SdoShapeTypes.円弧

					resultMode = Belnedex.DrawingObjects.SdoActionModes.円弧
				Case Belnedex.DrawingObjects.SdoShapeTypes.スプライン
					resultMode = Belnedex.DrawingObjects.SdoActionModes.スプライン
				Case Belnedex.DrawingObjects.SdoShapeTypes.直角ポリライン
					resultMode = Belnedex.DrawingObjects.SdoActionModes.直角ポリライン
				Case Belnedex.DrawingObjects.SdoShapeTypes.ポリライン
					resultMode = Belnedex.DrawingObjects.SdoActionModes.ポリライン

				Case Belnedex.DrawingObjects.SdoShapeTypes.長方形
					resultMode = Belnedex.DrawingObjects.SdoActionModes.長方形
				Case Belnedex.DrawingObjects.SdoShapeTypes.円
					resultMode = Belnedex.DrawingObjects.SdoActionModes.円
				Case Belnedex.DrawingObjects.SdoShapeTypes.楕円
					resultMode = Belnedex.DrawingObjects.SdoActionModes.楕円

				Case Belnedex.DrawingObjects.SdoShapeTypes.点
					resultMode = Belnedex.DrawingObjects.SdoActionModes.点
				Case Belnedex.DrawingObjects.SdoShapeTypes.図面間表示位置同期点
					resultMode = Belnedex.DrawingObjects.SdoActionModes.図面間表示位置同期点
				Case Belnedex.DrawingObjects.SdoShapeTypes.領域
					resultMode = Belnedex.DrawingObjects.SdoActionModes.領域
				Case Belnedex.DrawingObjects.SdoShapeTypes.テキスト
					resultMode = Belnedex.DrawingObjects.SdoActionModes.テキスト

				Case Belnedex.DrawingObjects.SdoShapeTypes.長方形
					resultMode = Belnedex.DrawingObjects.SdoActionModes.長方形

				Case Belnedex.DrawingObjects.SdoShapeTypes.グループ
					resultMode = Belnedex.DrawingObjects.SdoActionModes.None
			End Select
		End If

		Return resultMode
	End Function

	''' <summary>
	''' Drawing scale stored per shape and written to XML; CreateImage renders the icon at two
	''' thirds of it.
	''' </summary>
	Public Property PaperScale() As Double
		Get
			Return Me._paperScale
		End Get
		Set(ByVal value As Double)
			Me._paperScale = value
		End Set
	End Property

	Public ReadOnly Property Shapes() As Belnedex.DrawingObjects.SdoShapeCollection
		Get
			Return Me._shapes
		End Get
	End Property
	''' <summary>
	''' Builds a separate collection attached to the given page, imports this template into it and
	''' refreshes it, so callers get shapes bound to that page instead of the page-less Shapes
	''' collection created with Nothing.
	''' </summary>
	Public Function GetScalingShapes(page As Belnedex.DrawingObjects.SdoPage) As Belnedex.DrawingObjects.SdoShapeCollection
		Dim scalingShapes As New Belnedex.DrawingObjects.SdoShapeCollection(page)
		scalingShapes.Import(Me._shapes)
		scalingShapes.RefreshAll()
		Return scalingShapes
	End Function
	''' <summary>
	''' Rebuilds the template in the current mode by passing it as both old and new mode. With
	''' imageRecreate set, the icon is dropped and marked unsaved, so the next Image read renders it
	''' afresh instead of loading the old file, and a later SaveImage overwrites that file.
	''' </summary>
	Public Sub RefreshShape(imageRecreate As Boolean)
		' 図形を再作成する
		Me.CreateShape(Me._actionMode, Me._actionMode)

		If imageRecreate Then
			Me.Image = Nothing
			Me._imageSaved = False
		End If
	End Sub
	''' <summary>
	''' Keeps Shapes holding one template shape for newActionMode: it decides whether the existing
	''' shapes can be reused, creates a fresh shape when the collection is empty, then resets the
	''' first shape's geometry to fixed default sizes. A None mode leaves the shapes untouched.
	''' </summary>
	Protected Sub CreateShape(oldActionMode As Belnedex.DrawingObjects.SdoActionModes, newActionMode As Belnedex.DrawingObjects.SdoActionModes)
		' 図形を作成する
		' 全部追加していく

		If newActionMode = Belnedex.DrawingObjects.SdoActionModes.None Then Exit Sub

		' Line-based modes all use a 線分 shape, which GetActionMode reports as 単線, so 折線 and 長方形の線分
		' are remapped to let a line still count as matching them. Example: 単線 to 折線 keeps the
		' existing line, while 単線 to 円 compares 単線 with 円, finds them different and clears the
		' line.
		Dim shapeActionMode As Belnedex.DrawingObjects.SdoActionModes = CustomShape.GetActionMode(Me.Shapes.First)
		If shapeActionMode = Belnedex.DrawingObjects.SdoActionModes.単線 Then
			If newActionMode = Belnedex.DrawingObjects.SdoActionModes.折線 Then
				shapeActionMode = Belnedex.DrawingObjects.SdoActionModes.折線
			ElseIf newActionMode = Belnedex.DrawingObjects.SdoActionModes.長方形の線分 Then
				shapeActionMode = Belnedex.DrawingObjects.SdoActionModes.長方形の線分
			End If
		End If

		' When none of these holds, the existing single shape is kept, so its properties other
		' than the geometry reset below carry over to the new mode.
		If oldActionMode = Belnedex.DrawingObjects.SdoActionModes.None OrElse Me.Shapes.Count >= 2 OrElse newActionMode <> shapeActionMode Then
			' 削除条件
			' 無効 → 有効
			' 新しい図形の個数が２個上
			' 元のアクションと異なるアクションが変更された場合
			Me.Shapes.Clear()
		End If

		' Modes not listed here, such as 点, add nothing and leave the collection empty.
		If Me.Shapes.Count = 0 Then
			' 無効 → 有効
			' 初期図形の作成

			Select Case newActionMode
				Case Belnedex.DrawingObjects.SdoActionModes.単線
					Me.Shapes.AddLine(0, 1000, 1000, 0)
				Case Belnedex.DrawingObjects.SdoActionModes.折線
					Me.Shapes.AddLine(0, 1000, 1000, 0)
				Case Belnedex.DrawingObjects.SdoActionModes.長方形の線分
					Me.Shapes.AddLine(0, 1000, 1000, 0)

				Case Belnedex.DrawingObjects.SdoActionModes.円弧
					Me.Shapes.AddArc(New Belnedex.DrawingObjects.SdoPoint(0, 0), 1000, 0, Belnedex.DrawingObjects.SdoMath.Radians(90))

				Case Belnedex.DrawingObjects.SdoActionModes.長方形
					Me.Shapes.AddRectangle(0, 0, 1000, 1000)
				Case Belnedex.DrawingObjects.SdoActionModes.円
					Me.Shapes.AddCircle(0, 0, 1000)
				Case Belnedex.DrawingObjects.SdoActionModes.楕円
					Me.Shapes.AddEllipse(0, 0, 1000, 1000)

				Case Belnedex.DrawingObjects.SdoActionModes.ポリライン
					Me.Shapes.AddPolyline()
				Case Belnedex.DrawingObjects.SdoActionModes.スプライン
					Me.Shapes.AddSpline()
				Case Belnedex.DrawingObjects.SdoActionModes.直角ポリライン
					Me.Shapes.AddRightAnglePolylineShape()

				Case Belnedex.DrawingObjects.SdoActionModes.図面間表示位置同期点
					Me.Shapes.AddStartingPoint(0, 0)
				Case Belnedex.DrawingObjects.SdoActionModes.領域
					Me.Shapes.Add(Belnedex.DrawingObjects.SdoShapeTypes.領域)

				Case Belnedex.DrawingObjects.SdoActionModes.テキスト
					Me.Shapes.AddText(0, 0, "")
			End Select
		End If
		' Resets the first shape to the default geometry for each listed mode, whether it was just
		' created or reused. Worked sizes: lines run from (0,1000) to (1000,0), the arc is a
		' quarter circle of radius 1000, the ellipse is 1000 wide and 2000 high, and the polyline
		' or spline zigzags through y = 0, 666.7, 1333.3 and 2000.
		Select Case newActionMode
			Case Belnedex.DrawingObjects.SdoActionModes.単線, Belnedex.DrawingObjects.SdoActionModes.折線
				Dim line As Belnedex.DrawingObjects.SdoShape = Me.Shapes.First
				line.Vertexes.Clear()
				line.Vertexes.Add(0, 1000)
				line.Vertexes.Add(1000, 0)
				line.Refresh()
			Case Belnedex.DrawingObjects.SdoActionModes.長方形の線分
				Dim rectLine As Belnedex.DrawingObjects.SdoShape = Me.Shapes.First
				rectLine.Vertexes.Clear()
				rectLine.Vertexes.Add(0, 1000)
				rectLine.Vertexes.Add(1000, 0)
				rectLine.Refresh()
			Case Belnedex.DrawingObjects.SdoActionModes.円弧
				Dim arc As Belnedex.DrawingObjects.SdoShape = Me.Shapes.First
				arc.Center = New Belnedex.DrawingObjects.SdoPoint(0, 0)
				arc.Radius = 1000.0
				arc.Vertexes.Clear()

				arc.Vertexes.Add(1000, 0)
				arc.Vertexes.Add(0, 1000)
				arc.Refresh()
			Case Belnedex.DrawingObjects.SdoActionModes.長方形
				Dim rect As Belnedex.DrawingObjects.SdoShape = Me.Shapes.First
				rect.Pin = New Belnedex.DrawingObjects.SdoPoint(0, 0)
				rect.Width = 1000
				rect.Height = 1000
				rect.Refresh()
			Case Belnedex.DrawingObjects.SdoActionModes.円
				Dim circle As Belnedex.DrawingObjects.SdoShape = Me.Shapes.First
				circle.Center = New Belnedex.DrawingObjects.SdoPoint(0, 0)
				circle.Radius = 1000
				circle.Refresh()
			Case Belnedex.DrawingObjects.SdoActionModes.楕円
				Dim ellipse As Belnedex.DrawingObjects.SdoShape = Me.Shapes.First
				ellipse.Pin = New Belnedex.DrawingObjects.SdoPoint(0, 0)
				ellipse.Width = 1000
				ellipse.Height = 2000
				ellipse.Refresh()

			Case Belnedex.DrawingObjects.SdoActionModes.ポリライン, Belnedex.DrawingObjects.SdoActionModes.スプライン
				Dim polyline As Belnedex.DrawingObjects.SdoShape = Me.Shapes.First
				polyline.Vertexes.Clear()

				polyline.Vertexes.Add(0, 0)
				polyline.Vertexes.Add(2000, 2000 / 3)
				polyline.Vertexes.Add(0, 2000 * 2 / 3)
				polyline.Vertexes.Add(2000, 2000)
				polyline.Refresh()
			Case Belnedex.DrawingObjects.SdoActionModes.直角ポリライン
				Dim polyline As Belnedex.DrawingObjects.SdoShape = Me.Shapes.First
				polyline.Vertexes.Clear()

				polyline.Vertexes.Add(0, 0)
				polyline.Vertexes.Add(0, 1000)
				polyline.Vertexes.Add(2000, 1000)
				polyline.Vertexes.Add(2000, 2000)
				polyline.Refresh()
			Case Belnedex.DrawingObjects.SdoActionModes.図面間表示位置同期点
				Dim startingPoint As Belnedex.DrawingObjects.SdoShape = Me.Shapes.First
				startingPoint.Center = New Belnedex.DrawingObjects.SdoPoint(0, 0)
				startingPoint.Refresh()
			' The region outline is a closed square 1000 on each side, and its vertex children are
			' cleared before the refresh.
			Case Belnedex.DrawingObjects.SdoActionModes.領域
				Dim breakerline As Belnedex.DrawingObjects.SdoShape = Me.Shapes.First
				breakerline.Vertexes.Clear()
				breakerline.Vertexes.Add(0, 0)
				breakerline.Vertexes.Add(1000, 0)
				breakerline.Vertexes.Add(1000, 1000)
				breakerline.Vertexes.Add(0, 1000)
				breakerline.Closed = True
				breakerline.VertexesChildsClear()
				breakerline.Refresh()
			Case Belnedex.DrawingObjects.SdoActionModes.テキスト
				Dim textShape As Belnedex.DrawingObjects.SdoTextShape = Me.Shapes.First
				textShape.Text = "A"
				textShape.Refresh()
		End Select
	End Sub
	''' <summary>
	''' Renders the template into a 32x32 icon: a temporary root and page are set up with a white
	''' background and no paper, grid or scrollbars, the shapes are imported and adjusted for
	''' display, the view is zoomed to fit a square with a pixel margin, and the screen bitmap is
	''' scaled into the icon. The page and root are disposed before returning.
	''' </summary>
	Protected Function CreateImage(ByVal actionMode As Belnedex.DrawingObjects.SdoActionModes) As System.Drawing.Image
		' イメージを作成する

		Dim iconBitmap As New Bitmap(32, 32)
		Dim saveGraphics As Graphics = Graphics.FromImage(iconBitmap)

		Dim rootShape As New Belnedex.DrawingObjects.SdoRoot

		Dim environmentColors As Belnedex.DrawingObjects.SdoEnvironmentColors = rootShape.EnvironmentColors
		environmentColors.Background = Color.White
		rootShape.EnvironmentColors = environmentColors

		rootShape.CircleDivMaxLineLength = 1
		Dim page As New Belnedex.DrawingObjects.SdoPage(rootShape, New Size(32, 32))
		page.WindowScrollbarVisible = False
		page.PaperVisible = False
		' A None mode gets a 2-pixel margin and every other mode 5 pixels.
		If actionMode = Belnedex.DrawingObjects.SdoActionModes.None Then
			page.PaperMarginPixel = New Point(2, 2)
		Else
			page.PaperMarginPixel = New Point(5, 5)
		End If
		page.PaperKey = Belnedex.DrawingObjects.SdoPaperKeys.Original
		page.PaperOriginalSize = New Size(32, 32)
		' With the default scale of 50 the page scale is 50 * 2 / 3, about 33.3.
		page.PaperScale = Me._paperScale * 2 / 3
		page.GridVisible = False
		page.LineWidthDraw = True
		page.Layers.ItemAt(0).FunctionPointsVisible = False

		page.Activate()

		page.ScreenDevice.Graph.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor

		page.Shapes.Import(Me.Shapes)
		page.Shapes.RefreshAll()
		Select Case actionMode
			' The imported line is replaced by a rectangle spanning its bounding region and
			' carrying its line color, style and width, and the line itself is removed from the
			' page.
			Case Belnedex.DrawingObjects.SdoActionModes.長方形の線分
				If page.Shapes.First.ShapeType = Belnedex.DrawingObjects.SdoShapeTypes.線分 Then
					' 矩形で線の場合
					' 隅角部の断線の修正
					Dim shape As Belnedex.DrawingObjects.SdoShape = page.Shapes.First
					Dim rect As Belnedex.DrawingObjects.SdoRectRegion = shape.RectRegion
					Dim newShape As Belnedex.DrawingObjects.SdoShape = page.Shapes.AddRectangle(rect.X1, rect.Y1, rect.X2, rect.Y2)
					newShape.LineColor = shape.LineColor
					newShape.LineStyle = shape.LineStyle
					newShape.LineWidth = shape.LineWidth
					newShape.Refresh()
					page.Shapes.Remove(shape, True)
				End If
			Case Belnedex.DrawingObjects.SdoActionModes.領域
				' A region drawn without an outline gets a dotted dim-gray outline here, so its
				' extent is visible in the icon.
				If page.Shapes.First.ShapeType = Belnedex.DrawingObjects.SdoShapeTypes.領域 Then
					' 外形線のグレー化
					Dim shape As Belnedex.DrawingObjects.SdoShape = page.Shapes.First
					If shape.LineDraw = False Then
						shape.LineDraw = True
						shape.LineColor = System.Drawing.Color.DimGray
						shape.LineStyle = Drawing2D.DashStyle.Dot
					End If
				End If
		End Select

		For Each shape As Belnedex.DrawingObjects.SdoShape In page.Shapes
			' ハッチング
			If shape.Hatching.CanHatching Then
				shape.Hatching.LinePrintInterval = shape.Hatching.LinePrintInterval * 100.0
			End If
		Next

		' 描画
		Dim drawArea As New Belnedex.DrawingObjects.SdoRectRegion(page.Shapes.GetAllRangeRect)
		' The view is made square from the larger side of the shapes' extent, e.g. the 1000 by
		' 2000 ellipse gives 2000 by 2000; the pixel margin is converted to world units at this
		' view size, so these sizes must be set before the margins are added and ZoomArea is
		' called.
		page.ScreenDevice.ViewWorldWidth = If(drawArea.Width >= drawArea.Height, drawArea.Width, drawArea.Height)
		page.ScreenDevice.ViewWorldHeight = page.ScreenDevice.ViewWorldWidth
		drawArea.X1 -= page.ScreenDevice.GetWorldWidth(page.PaperMarginPixel.X)
		drawArea.X2 += page.ScreenDevice.GetWorldWidth(page.PaperMarginPixel.X)
		drawArea.Y1 -= page.ScreenDevice.GetWorldHeight(page.PaperMarginPixel.Y)
		drawArea.Y2 += page.ScreenDevice.GetWorldHeight(page.PaperMarginPixel.Y)
		page.ZoomArea(drawArea)

		saveGraphics.InterpolationMode = Drawing2D.InterpolationMode.Low
		saveGraphics.DrawImage(page.ScreenDevice.Bitmap, 0, 0, 32, 32)

		page.Dispose()
		rootShape.Dispose()
		saveGraphics.Dispose()
		' White, the page background, becomes transparent, so every white pixel in the shapes
		' turns transparent as well.
		iconBitmap.MakeTransparent(Color.White)
		Return iconBitmap
	End Function
	''' <summary>
	''' A saved icon is loaded from its file on first read; if that yields Nothing, the icon is
	''' rendered from the template and flagged unsaved so that SaveImage writes it. Assigning a
	''' different image also flags it unsaved, while assigning the same instance does nothing.
	''' </summary>
	Public Overrides Property Image() As System.Drawing.Image
		Get
			' 必要に応じてロード
			If Me._image Is Nothing AndAlso Me._imageSaved Then
				Me._image = Me.LoadImage
			End If
			' イメージを作る
			If Me._image Is Nothing Then
				Me._image = Me.CreateImage(Me._actionMode)
				Me._imageSaved = False
			End If

			Return Me._image
		End Get
		Set(value As System.Drawing.Image)
			If value Is Me._image Then Exit Property

			Me._image = value
			Me._imageSaved = False
		End Set
	End Property
	Public Function GetResizeImage(imageSize As Size) As System.Drawing.Image
		Return GetResizeImage(imageSize.Width, imageSize.Height)
	End Function
	''' <summary>
	''' Returns Nothing when Image is Nothing; otherwise draws the icon onto a white bitmap of the
	''' requested size with bilinear filtering and makes white transparent, which also clears any
	''' white pixels inside the icon.
	''' </summary>
	Public Function GetResizeImage(width As Integer, height As Integer) As System.Drawing.Image
		Dim resizedImage As Bitmap = Nothing
		If Me.Image Is Nothing = False Then
			resizedImage = New Bitmap(width, height)
			Dim saveGraphics As Graphics = Graphics.FromImage(resizedImage)
			saveGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBilinear
			saveGraphics.Clear(Color.White)
			saveGraphics.DrawImage(Me.Image, 0, 0, width, height)
			saveGraphics.Dispose()

			resizedImage.MakeTransparent(Color.White)
		End If
		Return resizedImage
	End Function
	''' <summary>
	''' Reverses GetImageFilePath: the name must be the header, at least one further character, then
	''' the extension, compared without case. Example: "ShapeIcon12.png" has 15 characters against a
	''' minimum of 9 + 1 + 4 = 14, splits into "shapeicon", "12" and ".png", and returns 12; a name
	''' failing any test returns -1.
	''' </summary>
	Public Shared Function GetKeyForImageFileName(fileName As String) As Integer
		' ファイル名からキーを求める
		Dim imageKey As Integer = -1
		fileName = System.IO.Path.GetFileName(fileName)

		If fileName.Length >= Constants.ImageFileNameHeader.Length + 1 + Constants.ImageFileExtension.Length Then
			fileName = fileName.ToLower

			Dim file As String = fileName.Substring(0, Constants.ImageFileNameHeader.Length)
			Dim extension As String = fileName.Substring(fileName.Length - Constants.ImageFileExtension.Length, Constants.ImageFileExtension.Length)
			Dim number As String = fileName.Substring(Constants.ImageFileNameHeader.Length, fileName.Length - (Constants.ImageFileNameHeader.Length + Constants.ImageFileExtension.Length))

			If file = Constants.ImageFileNameHeader.ToLower AndAlso extension = Constants.ImageFileExtension.ToLower AndAlso IsNumeric(number) Then
				imageKey = Belnedex.Utilities.ConvertValue.ToInt(number)
			End If
		End If

		Return imageKey
	End Function
	''' <summary>
	''' Icon path for this item: the owner's icon folder under parentFolderPath, with the file named
	''' from the item key.
	''' </summary>
	Protected Function GetImageFilePath(parentFolderPath As String) As String
		Return CustomShape.GetImageFilePath(Me._ownerCollection.GetImageFileFolderPath(parentFolderPath), Me._key)
	End Function
	''' <summary>
	''' Example: key 7 gives ShapeIcon7.png inside folderPath.
	''' </summary>
	Public Shared Function GetImageFilePath(folderPath As String, key As Integer) As String
		Return System.IO.Path.Combine(folderPath, Constants.ImageFileNameHeader & key.ToString & Constants.ImageFileExtension)
	End Function
	Protected Overridable Function LoadImage() As System.Drawing.Image
		Return Belnedex.Utilities.ImageTools.LoadFile(Me.GetImageFilePath(FixedDatas.FolderPath))
	End Function
	''' <summary>
	''' Works only when the icon differs from disk. Any existing file is deleted first, ignoring a
	''' failed delete; a Nothing image or the "exclamation" resource image is not written, which
	''' leaves no file. Past the first check, the item is marked saved in every case.
	''' </summary>
	Public Overridable Sub SaveImage()
		' イメージの保存
		' 変更されていない場合動作しない
		If Me._imageSaved Then Exit Sub

		Dim filePath As String = Me.GetImageFilePath(FixedDatas.FolderPath)
		If System.IO.File.Exists(filePath) Then
			Try
				System.IO.File.Delete(filePath)
			Catch
			End Try
		End If

		If Me._image Is Nothing = False AndAlso Me._image Is Lorvolin.Properties.Resources.ResourceManager.GetObject("exclamation") = False Then
			Belnedex.Utilities.ImageTools.SaveFile(Me._image, filePath, System.Drawing.Imaging.ImageFormat.Png)
		End If

		Me._imageSaved = True
	End Sub

	''' <summary>
	''' After the base copy, copies the fields that define the template, including the saved flag;
	''' the mode field is set directly, so CreateShape does not run and the imported shapes are used
	''' as they are.
	''' </summary>
	Public Overrides Sub Import(ByVal item As CustomShape)
		MyBase.Import(item)

		With item
			Me.FolderKey = .FolderKey
			Me._actionMode = ._actionMode
			Me._paperScale = ._paperScale
			Me.Shapes.Import(.Shapes)
			Me._imageSaved = ._imageSaved
		End With
	End Sub

#Region "XML 読込・書込"

	''' <summary>
	''' Fields are set directly, so loading does not run CreateShape; the shapes are cleared first,
	''' so an item without a Shapes element ends up with none.
	''' </summary>
	Public Overrides Sub LoadXml(parent As Xml.XmlElement, args As Belnedex.BaseCollections.XmlIOArgs)
		' パス：CustomShapeCollection/CustomShape
		MyBase.LoadXml(parent, args)

		Me.FolderKey = Belnedex.Utilities.XmlTools.GetAttributeValueInteger(parent, "FolderKey")
		Me._actionMode = Belnedex.Utilities.XmlTools.GetAttributeValueInteger(parent, "ActionMode")
		' 20240605updateStart
		If Belnedex.Utilities.XmlTools.ContainsAttribute(parent, "PaperScale") Then
			Me._paperScale = Belnedex.Utilities.XmlTools.GetAttributeValueDouble(parent, "PaperScale")
		Else
			Me._paperScale = DefaultPaperScale
		End If
		' 20240605updateEnd

		Me.Shapes.Clear()
		If Belnedex.Utilities.XmlTools.ContainsChildElement(parent, "Shapes") Then
			' パス：CustomShapeCollection/CustomShape/Shapes
			Me.Shapes.LoadXml(parent("Shapes"), New Belnedex.DrawingObjects.SdoReadXmlIOArgs(args.FolderPath))
		End If
	End Sub
	''' <summary>
	''' Writes the attributes LoadXml reads back, with the mode as its integer value.
	''' </summary>
	Public Overrides Sub WriteXmlAttribute(writer As Xml.XmlWriter, args As Belnedex.BaseCollections.XmlIOArgs)
		MyBase.WriteXmlAttribute(writer, args)

		' パス：CustomShapeCollection/CustomShape
		Belnedex.Utilities.XmlTools.WriteAttribute(writer, "FolderKey", Me.FolderKey)
		Belnedex.Utilities.XmlTools.WriteAttribute(writer, "ActionMode", CInt(Me._actionMode))
		Belnedex.Utilities.XmlTools.WriteAttribute(writer, "PaperScale", Me._paperScale)
	End Sub
	''' <summary>
	''' Count is used as a condition, so the Shapes element is written only when there is at least
	''' one shape; LoadXml accepts its absence.
	''' </summary>
	Public Overrides Sub WriteXmlElement(writer As Xml.XmlWriter, args As Belnedex.BaseCollections.XmlIOArgs)
		MyBase.WriteXmlElement(writer, args)

		If Me.Shapes.Count Then
			' パス：CustomShapeCollection/CustomShape/Shapes
			writer.WriteStartElement("Shapes")
			Me.Shapes.WriteXml(writer, New Belnedex.DrawingObjects.SdoWriteXmlIOArgs(args.FolderPath))
			writer.WriteEndElement()
		End If
	End Sub
#End Region

	Protected Class Constants
		Public Shared ReadOnly ImageFileNameHeader As String = "ShapeIcon"
		Public Shared ReadOnly ImageFileExtension As String = ".png"
	End Class
End Class

<Serializable()>
Public Class CustomShapeCollection
	Inherits Belnedex.BaseCollections.DataCountKeyCollectionBase(Of CustomShapeCollection, CustomShape)

	Public Sub New()
	End Sub
	''' <summary>
	''' Returns at once when already disposed; otherwise the base class does the work.
	''' </summary>
	Protected Overrides Sub Dispose(disposing As Boolean)
		If Me._disposed Then Exit Sub

		MyBase.Dispose(disposing)
	End Sub
	''' <summary>
	''' Overrides the base factory so each new item is a CustomShape owned by this collection.
	''' </summary>
	Protected Overrides Function CreateItem(key As Integer, args As Belnedex.BaseCollections.ObjectCreateItemArgs) As Object
		Return New CustomShape(Me, key)
	End Function

	''' <summary>
	''' The icon folder is CustomShapeIcons inside the system data subfolder of the given parent
	''' path; each item's GetImageFilePath builds on it.
	''' </summary>
	Public Function GetImageFileFolderPath(parentFolderPath As String) As String
		Return System.IO.Path.Combine(System.IO.Path.Combine(parentFolderPath, FixedDatas.SystemDataSubFilesFolderName), "CustomShapeIcons")
	End Function
	''' <summary>
	''' Saves each item's icon, then removes icon files whose names parse to a key no longer in the
	''' collection. Files whose names do not parse (key -1) are kept, the cleanup is skipped when
	''' the folder cannot be listed, and a failed delete is ignored.
	''' </summary>
	Public Sub SaveImage()
		' ロードを必要とせずに保存するため
		' オーナーコレクションで制御

		' イメージ保存
		For Each item As CustomShape In Me._items
			' 保存
			item.SaveImage()
		Next

		'' 以下は不要ファイル削除
		Dim folderPath As String = Me.GetImageFileFolderPath(FixedDatas.FolderPath)

		' ファイル一覧から
		Dim filePaths() As String = {}
		Try
			filePaths = System.IO.Directory.GetFiles(folderPath)
		Catch
		End Try
		For Each filePath As String In filePaths
			Dim key As Integer = CustomShape.GetKeyForImageFileName(filePath)

			' 有効なファイル名で存在しないキーならば削除
			If key >= 0 AndAlso Me.Contains(key) = False Then
				'削除
				Try
					System.IO.File.Delete(filePath)
				Catch
				End Try
			End If
		Next
	End Sub
End Class

''' <summary>
''' Folder entry referenced by CustomShape.FolderKey; it adds nothing to its base item.
''' </summary>
<Serializable()>
Public Class CustomShapeFolder
	Inherits Belnedex.BaseCollections.DataCountKeyObjectItemBase(Of CustomShapeFolderCollection, CustomShapeFolder)
	Public Sub New(ownerCollection As CustomShapeFolderCollection, ByVal key As Integer)
		MyBase.New(ownerCollection, key)
	End Sub
End Class
<Serializable()>
Public Class CustomShapeFolderCollection
	Inherits Belnedex.BaseCollections.DataCountKeyCollectionBase(Of CustomShapeFolderCollection, CustomShapeFolder)
	Public Sub New()
	End Sub
	''' <summary>
	''' Overrides the base factory so each new item is a CustomShapeFolder owned by this collection.
	''' </summary>
	Protected Overrides Function CreateItem(key As Integer, args As Belnedex.BaseCollections.ObjectCreateItemArgs) As Object
		Return New CustomShapeFolder(Me, key)
	End Function
End Class
