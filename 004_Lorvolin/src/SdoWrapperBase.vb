' Wraps one drawing root and its active page for tubing-system drawings. It builds each page's
' reserved layers and square grid background, shows or hides layer groups by input mode, and
' offers helpers to search, remove and restack shapes, place labels on polylines and step between
' similar shapes. A page is attached with AddSdoPage, which tags it with its TubingSystem and then
' runs InitializeSdoPage: paper settings, then layers, then the grid. InputMode, CollectShapeOrder
' and SearchNextPositionShape work on _sdoActivePage. The ice-storage label case and
' SearchNextPositionShape also read _activeSystem, so ActivePage and ActiveSystem must be set
' before those calls.
Imports Belnedex.DrawingObjects
Imports Lorvolin.PpgGlobalModule
Imports Lorvolin.FixedDataObjects

''' <summary>
''' Holds the root, the active page, the active TubingSystem and the application root, which the
''' members below share; Dispose only drops these references.
''' </summary>
Public Class SdoWrapperBase
    Implements IDisposable

    '作図モード変更イベントの定義
    Public Event InputModeChanged(ByVal newMode As InputModeTypes)
    Public Event ActivePageChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    '描画オブジェクト
    Protected _sdo As SdoRoot
    ''' <summary>
    ''' The page whose layers InputMode toggles and whose shapes the ordering and navigation helpers
    ''' read; the ActivePage setter keeps _sdo.ActivePage pointing at the same page.
    ''' </summary>
    Protected WithEvents _sdoActivePage As SdoPage

    '自身のオブジェクト
    Protected _activeSystem As DocumentObjects.TubingSystem
    ''' <summary>
    ''' Used for ActiveDocument display properties in InputMode and for ImageManager in
    ''' RefreshImageShapeImage.
    ''' </summary>
    Protected _root As Root

#Region " 初期化関数群 "

    ''' <summary>
    ''' The root options are set before anything else, because RefreshEnvironmentColors reads
    ''' _sdo.EnvironmentColors and needs _sdo to exist.
    ''' </summary>
    Public Sub New(ByVal root As Root)
        _sdo = New SdoRoot
        _sdo.IsAutoImageAction = True
        _sdo.IsAutoLineTipConnection = False
        _sdo.IsKeybordActionShapeMove = True
        _sdo.AutoScroll = True
        _sdo.MouseWheelZoomRate = 1.6

        _root = root

        'SDO関連の初期化
        RefreshEnvironmentColors()
    End Sub

    ''' <summary>
    ''' Public so it can be called again when the configured margin or paper colours change. The
    ''' colour set is read, edited and assigned back as a whole, so the change reaches _sdo even if
    ''' the getter returns a copy. PaperBorder is set to Color.Empty.
    ''' </summary>
    Public Sub RefreshEnvironmentColors()
        Dim colors As SdoEnvironmentColors = _sdo.EnvironmentColors
        colors.Background = SpgDrawingConfig.MarginColor
        colors.PaperBorder = Color.Empty
        colors.Paper = SpgDrawingConfig.PaperColor
        _sdo.EnvironmentColors = colors
    End Sub
#End Region

#Region " 作図制御部 "
    '作図モード
    Protected _inputMode As InputModeTypes = InputModeTypes.None
    ''' <summary>
    ''' The setter always stores the value. Layer visibility, the redraw and the event happen only
    ''' while a page is active, so a mode set before any page exists takes effect on layers only
    ''' when the mode is assigned again. Layers not listed here, such as Grid or Unit, keep their
    ''' visibility. Every listed key must already exist on the page, which InitializeLayers ensures.
    ''' _root.ActiveDocument is read for three of the layers.
    ''' </summary>
    Public Overridable Property InputMode() As InputModeTypes
        Get
            Return _inputMode
        End Get
        Set(ByVal value As InputModeTypes)
            _inputMode = value

            If Not _sdoActivePage Is Nothing Then
                ' A local copy lets 冷媒配管_フリー show the same layers as 冷媒配管, while the event still
                ' reports the exact mode that was set.
                Dim inputM As InputModeTypes = _inputMode
                If inputM = InputModeTypes.冷媒配管_フリー Then
                    inputM = InputModeTypes.冷媒配管
                End If
                With _sdoActivePage
                    ' Each group is visible only in its own mode. Any other mode, including None,
                    ' hides every layer in this list.
                    .Layers(ReservedLayerKeys.RefrigerantTubing).Visible = (inputM = InputModeTypes.冷媒配管)
                    .Layers(ReservedLayerKeys.TubingLength).Visible = (inputM = InputModeTypes.冷媒配管)
                    .Layers(ReservedLayerKeys.FreeText_RefrigerantTubing).Visible = (inputM = InputModeTypes.冷媒配管)
                    .Layers(ReservedLayerKeys.Elevation).Visible = (inputM = InputModeTypes.冷媒配管)
                    .Layers(ReservedLayerKeys.TubingSize).Visible = (inputM = InputModeTypes.冷媒配管)
                    .Layers(ReservedLayerKeys.RefrigerantInformation).Visible = (inputM = InputModeTypes.冷媒配管)
                    .Layers(ReservedLayerKeys.TubeAccessories).Visible = (inputM = InputModeTypes.冷媒配管)
                    ' This layer needs both conditions. In 冷媒配管 mode with BalancePipeDisplayMode
                    ' set to Hide it stays hidden; with any other display mode it is shown.
                    .Layers(ReservedLayerKeys.BranchInfomation).Visible = (inputM = InputModeTypes.冷媒配管) AndAlso _root.ActiveDocument.Properties.BalancePipeDisplayMode <> TextDisplayModes.Hide
                    .Layers(ReservedLayerKeys.UnitComment).Visible = (inputM = InputModeTypes.冷媒配管)

                    .Layers(ReservedLayerKeys.ControlWiring).Visible = (inputM = InputModeTypes.操作配線)
                    .Layers(ReservedLayerKeys.ControlWiringDecoration).Visible = (inputM = InputModeTypes.操作配線)
                    .Layers(ReservedLayerKeys.FreeText_ControlWiring).Visible = (inputM = InputModeTypes.操作配線)
                    .Layers(ReservedLayerKeys.GroupControlWire).Visible = (inputM = InputModeTypes.操作配線)

                    .Layers(ReservedLayerKeys.PowerSupplyWiring).Visible = (inputM = InputModeTypes.電源配線)
                    .Layers(ReservedLayerKeys.PowerSupplyWiringDecoration).Visible = (inputM = InputModeTypes.電源配線)
                    .Layers(ReservedLayerKeys.FreeText_PowerSupplyWiring).Visible = (inputM = InputModeTypes.電源配線)

                    .Layers(ReservedLayerKeys.DrawingSchematicBalanceTube).Visible = (inputM = InputModeTypes.冷媒配管) AndAlso _root.ActiveDocument.Properties.BalancePipeDisplayMode <> TextDisplayModes.Hide
                    ' The terminal-connection and power-information layers follow the 操作配線 mode
                    ' and are also switched off by their own document property.
                    .Layers(ReservedLayerKeys.TerminalConnection).Visible = (inputM = InputModeTypes.操作配線) AndAlso _root.ActiveDocument.Properties.TerminalConnection <> TextDisplayModes.Hide
                    .Layers(ReservedLayerKeys.PowerInformation).Visible = (inputM = InputModeTypes.操作配線) AndAlso _root.ActiveDocument.Properties.PowerInformation <> TextDisplayModes.Hide

                    ' Draw runs before the event is raised, so handlers see the page with its new
                    ' layer visibility.
                    .Draw()
                    RaiseEvent InputModeChanged(_inputMode)
                End With
            End If
        End Set
    End Property
#End Region

#Region " プロパティ群 "
    ''' <summary>
    ''' Must be set before GetSdoPolylineHalfPoint handles an ice thermal storage tube and before
    ''' SearchNextPositionShape runs, since both read CanvasBlockCount or divisions from it.
    ''' </summary>
    Public Property ActiveSystem() As DocumentObjects.TubingSystem
        Get
            Return _activeSystem
        End Get
        Set(ByVal value As DocumentObjects.TubingSystem)
            _activeSystem = value
        End Set
    End Property

    Public ReadOnly Property Sdo() As SdoRoot
        Get
            Return _sdo
        End Get
    End Property

    ''' <summary>
    ''' Assigning the page that is already active returns at once. A new page gets no reapplied
    ''' InputMode layer visibility and raises no event here.
    ''' </summary>
    Public Property ActivePage() As SdoPage
        Get
            Return _sdoActivePage
        End Get
        Set(ByVal value As SdoPage)
            If value Is _sdoActivePage Then Return

            _sdoActivePage = value

            _sdo.ActivePage = _sdoActivePage
        End Set
    End Property

#End Region

#Region " Pageの追加 "

    ''' <summary>
    ''' Uses the page the TubingSystem already owns rather than creating one. Tag is set before
    ''' initialization because InitializeSdoPageBackGround sizes the paper from the tagged system's
    ''' CanvasBlockCount. Pass initializeCancel = True to skip layer and grid setup.
    ''' </summary>
    Public Overridable Function AddSdoPage(ByVal ts As DocumentObjects.TubingSystem, ByVal container As Control, Optional ByVal initializeCancel As Boolean = False) As SdoPage

        Dim page As SdoPage = ts.SdoPage
        page.Tag = ts
        page.OwnerContainer = container
        If Not initializeCancel Then Call InitializeSdoPage(page)
        Return page
    End Function

    ''' <summary>
    ''' Layers are created before the background, because the grid lines are placed on the Grid
    ''' layer.
    ''' </summary>
    Public Overridable Sub InitializeSdoPage(ByVal sdoPage As SdoPage)
        sdoPage.PaperKey = SdoPaperKeys.Original
        sdoPage.PaperScale = 1.0        'ページスケール
        sdoPage.PaperAnchor = AnchorStyles.Top Or AnchorStyles.Bottom Or _
            AnchorStyles.Left Or AnchorStyles.Right

        '定型レイヤー追加
        Call InitializeLayers(sdoPage)

        '背景作成
        InitializeSdoPageBackGround(sdoPage)
    End Sub

    'レイヤーの初期化
    Protected Sub InitializeLayers(ByVal page As SdoPage)

        ' Maps each reserved key to its layer name. Dictionary.Add throws on a repeated key, so
        ' each key may appear only once in this list.
        Dim layers As New Dictionary(Of ReservedLayerKeys, String)    '定型レイヤー群
        layers.Add(ReservedLayerKeys.Grid, "Grid")
        layers.Add(ReservedLayerKeys.RefrigerantTubing, "RefrigerantTubing")
        layers.Add(ReservedLayerKeys.ControlWiring, "ControlWiring")
        layers.Add(ReservedLayerKeys.ControlWiringDecoration, "ControlWiringOption")
        layers.Add(ReservedLayerKeys.PowerSupplyWiring, "PowerSupplyWiring")
        layers.Add(ReservedLayerKeys.PowerSupplyWiringDecoration, "PowerSupplyWiringDecoration")
        layers.Add(ReservedLayerKeys.Unit, "Unit")
        layers.Add(ReservedLayerKeys.Information, "Information")
        layers.Add(ReservedLayerKeys.Accessories, "Accesories")
        layers.Add(ReservedLayerKeys.Branch, "Branch")
        layers.Add(ReservedLayerKeys.RefrigerantInformation, "RefrigerantInformation")
        layers.Add(ReservedLayerKeys.TubingSize, "TubingSize")
        layers.Add(ReservedLayerKeys.TubingLength, "TubingLength")
        layers.Add(ReservedLayerKeys.Elevation, "Elevation")
        layers.Add(ReservedLayerKeys.Controllers, "Controllers")
        layers.Add(ReservedLayerKeys.GroupControlWire, "GroupControlWire")
        layers.Add(ReservedLayerKeys.Debug, "Debug")
        layers.Add(ReservedLayerKeys.SystemBorder, "System Border")
        layers.Add(ReservedLayerKeys.FreeText, "Free Text")
        layers.Add(ReservedLayerKeys.FreeText_RefrigerantTubing, "Free Text Refrigerant Tubing")
        layers.Add(ReservedLayerKeys.FreeText_ControlWiring, "Free Text Control Wiring")
        layers.Add(ReservedLayerKeys.FreeText_PowerSupplyWiring, "Free Text Power Supply Wiring")
        layers.Add(ReservedLayerKeys.FreeLine, "Free Line")                               '2.3.10.0 add
        layers.Add(ReservedLayerKeys.TubeAccessories, "TubeAccessories")                  '2.4.5.0 add
        layers.Add(ReservedLayerKeys.DrawingSchematicBalanceTube, "DrawingSchematicBalanceTube")    '2.7.0.0 add
        layers.Add(ReservedLayerKeys.UnitComment, "UnitComment")                    '2.9.0.1 add
        layers.Add(ReservedLayerKeys.TubingSystemName, "TubingSystemName")
        layers.Add(ReservedLayerKeys.UserInterface, "UserInterface")
        layers.Add(ReservedLayerKeys.DrawingCaptureBackgroundPicture, "DrawingCaptureBackgroundPicture")   '2.7.3.0 add
        layers.Add(ReservedLayerKeys.DrawingCaptureBackgroundCAD, "DrawingCaptureBackgroundCAD")    '2.7.3.0 add
        layers.Add(ReservedLayerKeys.DrawingCaptureBalanceTube, "DrawingCaptureBalanceTube")    '2.7.3.0 add
        layers.Add(ReservedLayerKeys.PrintRange, "PrintRange")                          '2.7.4.0 add
        layers.Add(ReservedLayerKeys.TerminalConnection, "TerminalConnection")
        layers.Add(ReservedLayerKeys.BranchInfomation, "BranchInfomation")
        layers.Add(ReservedLayerKeys.PowerInformation, "PowerInformation")              '2.6.0.1 ADD
        ' The editions' own annotation layers (keys from 300 on), e.g. the elevation input's HeightLayer.
        For Each key As ReservedLayerKeys In [Enum].GetValues(GetType(ReservedLayerKeys))
            ' ContainsKey keeps these automatic entries from colliding with the named ones above.
            ' It also skips an enum value that GetValues returns twice.
            If key >= ReservedLayerKeys.CommentRevised AndAlso Not layers.ContainsKey(key) Then layers.Add(key, key.ToString())
        Next

        For Each layerPair As KeyValuePair(Of ReservedLayerKeys, String) In layers
            ' Only missing layers are created, so running this again on a page keeps the flags and
            ' visibility of its existing layers. OwnerData is set to -1 before SetlayerStatus so
            ' that the 0 and 1 it gives the two capture-background layers are not overwritten.
            If Not page.Layers.Contains(layerPair.Key) Then
                Dim sdoLayer As SdoLayer = page.Layers.Add(layerPair.Key, layerPair.Value)
                sdoLayer.OwnerData = -1
                SetlayerStatus(layerPair.Key, sdoLayer)
                ' The wiring layers start hidden, overriding whatever SetlayerStatus set. The
                ' refrigerant layers keep their initial visibility until the InputMode setter runs
                ' on an active page.
                Select Case layerPair.Key
                    Case ReservedLayerKeys.ControlWiring, _
                        ReservedLayerKeys.ControlWiringDecoration, _
                        ReservedLayerKeys.PowerSupplyWiring, _
                        ReservedLayerKeys.PowerSupplyWiringDecoration, _
                        ReservedLayerKeys.GroupControlWire, _
                        ReservedLayerKeys.FreeText_ControlWiring, _
                        ReservedLayerKeys.FreeText_PowerSupplyWiring, _
                        ReservedLayerKeys.TerminalConnection, _
                        ReservedLayerKeys.PowerInformation
                        sdoLayer.Visible = False
                End Select
            End If
        Next layerPair

    End Sub

    ''' <summary>
    ''' Sets only the flags named in each branch. Anything not assigned, such as Visible in most
    ''' branches, keeps its current value.
    ''' </summary>
    Public Sub SetlayerStatus(ByVal layerKey As ReservedLayerKeys, ByVal layer As SdoLayer)
        'レイヤーの編集可否の設定
        Select Case layerKey
            ' Select Case takes the first matching Case, so Grid is handled here and its later
            ' listing below is never reached.
            Case ReservedLayerKeys.Grid
                ' The grid is drawn behind every shape, whatever the order the edits leave.
                layer.Enabled = False
                layer.PointSearch = False
                layer.Background = True
            Case ReservedLayerKeys.ControlWiringDecoration, _
                ReservedLayerKeys.PowerSupplyWiringDecoration, _
                ReservedLayerKeys.RefrigerantInformation, _
                ReservedLayerKeys.Information, _
                ReservedLayerKeys.GroupControlWire, _
                ReservedLayerKeys.SystemBorder, _
                ReservedLayerKeys.Grid, _
                ReservedLayerKeys.DrawingCaptureBalanceTube, _
                ReservedLayerKeys.PrintRange, _
                ReservedLayerKeys.TerminalConnection, _
                ReservedLayerKeys.PowerInformation, _
                ReservedLayerKeys.TubingSystemCheckEmpty, ReservedLayerKeys.GeneralIndoorTextExtention, ReservedLayerKeys.GeneralIndoorTextScale, ReservedLayerKeys.GeneralIndoorComments, ReservedLayerKeys.TubingAccessoriesFreeLift
                layer.Enabled = False
                layer.PointSearch = False
            ' The OwnerData values 0 and 1 in these two branches replace the -1 given in
            ' InitializeLayers, which tells the two capture-background layers apart from each
            ' other and from the rest.
            Case ReservedLayerKeys.DrawingCaptureBackgroundPicture
                layer.Enabled = False
                layer.PointSearch = False
                layer.Background = True
                layer.OwnerData = 0
            Case ReservedLayerKeys.DrawingCaptureBackgroundCAD
                layer.Enabled = False
                layer.PointSearch = False
                layer.Background = True
                layer.OwnerData = 1
            Case ReservedLayerKeys.Branch, _
                ReservedLayerKeys.TubeAccessories, _
                ReservedLayerKeys.DrawingSchematicBalanceTube
                layer.Enabled = False
                layer.PointSearch = True
            ' These start hidden. TubingSize and Elevation are shown again by InputMode in 冷媒配管
            ' mode, while Debug is not in InputMode's list and stays hidden.
            Case ReservedLayerKeys.TubingSize, _
                ReservedLayerKeys.Elevation, _
                ReservedLayerKeys.Debug
                layer.Enabled = False
                layer.PointSearch = False
                layer.Visible = False
            ' Editable and searchable; for TubingLength and UnitComment this is the same result as
            ' Case Else.
            Case ReservedLayerKeys.TubingLength, _
                ReservedLayerKeys.UnitComment
                layer.Enabled = True
                layer.PointSearch = True
            Case ReservedLayerKeys.BranchInfomation
                layer.Enabled = True
                layer.PointSearch = False
            Case Else
                layer.Enabled = True
                layer.PointSearch = True
        End Select
    End Sub

    ''' <summary>
    ''' Does nothing when no page is given. Otherwise it rebuilds the paper size and grid, for
    ''' example after the tagged system's CanvasBlockCount changes.
    ''' </summary>
    Public Overridable Sub RefreshDrawArea(Optional ByVal page As SdoPage = Nothing)
        If page Is Nothing Then Return
        Dim ts As DocumentObjects.TubingSystem = page.Tag
        InitializeSdoPageBackGround(page)
    End Sub

    ''' <summary>
    ''' The paper is always square, at 200 units per block. With CanvasBlockCount = 5 it becomes
    ''' 1000 x 1000. With no tag it uses 10 blocks, giving 2000 x 2000. A non-null Tag must be a
    ''' TubingSystem for the CType to succeed.
    ''' </summary>
    Protected Overridable Sub InitializeSdoPageBackGround(ByVal page As SdoPage)
        Dim widthBlockCount As Integer = 10
        Dim heightBlockCount As Integer = 10

        Dim gridShape As SdoLineShape = Nothing
        Dim ts As DocumentObjects.TubingSystem = Nothing

        If Not page.Tag Is Nothing Then
            ts = CType(page.Tag, DocumentObjects.TubingSystem)
        End If

        If Not ts Is Nothing Then
            widthBlockCount = ts.CanvasBlockCount
            heightBlockCount = widthBlockCount
        End If

        Dim paperWidth As Double = 200 * widthBlockCount
        Dim paperHeight As Double = 200 * heightBlockCount

        page.PaperMarginPixel = New System.Drawing.Point(38, 38)        '用紙マージンをピクセルで指定
        page.PaperOriginalSize = New System.Drawing.Size(CInt(paperWidth), CInt(paperHeight))   '用紙サイズを設定

        '改めてグリッドを作成
        Call RemoveShapesByLayerKey(page, ReservedLayerKeys.Grid)
        ' Grid shapes get consecutive keys counting up from Int32.MinValue. With 10 blocks and a
        ' centre colour set, that is 2 centre lines, 22 main lines and 380 fine lines, so 404 keys
        ' in all.
        Dim gridKey As Integer = System.Int32.MinValue

        'マスタグリッドの表示
        If SpgDrawingConfig.PageCenterColor <> Color.Empty Then
            For dir As Integer = 0 To 1
                gridShape = CType(page.Shapes.Add(SdoShapeTypes.線分, gridKey, -1), SdoLineShape)
                If dir = 0 And Not (ts Is Nothing) Then ts.LastGridShape = gridShape

                With gridShape
                    .LayerKey = ReservedLayerKeys.Grid
                    .Closed = False
                    .LineColor = SpgDrawingConfig.PageCenterColor
                    .Vertexes.Clear()
                    If dir = 0 Then '縦
                        .Vertexes.Add(New SdoPoint(paperWidth / 2, 0))
                        .Vertexes.Add(New SdoPoint(paperWidth / 2, paperHeight))
                    Else '横
                        .Vertexes.Add(New SdoPoint(0, paperHeight / 2))
                        .Vertexes.Add(New SdoPoint(paperWidth, paperHeight / 2))
                    End If
                    .MoveLocked = True
                    .ZOrder(1) '通常を最背面に
                    .Refresh()
                End With

                gridKey += 1
            Next dir
        End If


        'サブグリッドをそれぞれ表示
        For dd As Integer = 0 To 1
            ' The first pass draws main lines every 200 units. The second pass draws fine lines
            ' every 10 units, skipping multiples of 200 so no line is drawn twice.
            Dim gridInterval As Integer = If(dd = 0, 200, 10)

            For dir As Integer = 0 To 1
                Dim dirLength As Double = If(dir = 0, paperWidth, paperHeight)

                'グリッド作成
                For gridPos As Double = 0 To dirLength Step gridInterval
                    ' The For loop includes dirLength, so both paper edges get main lines. For
                    ' 2000 units that is 11 main lines and 190 fine lines per direction. The fine
                    ' line at 0 is skipped because 0 Mod 200 is 0.
                    If dd = 0 Or (dd = 1 And gridPos Mod 200 > 0) Then
                        gridShape = CType(page.Shapes.Add(SdoShapeTypes.線分, gridKey, -1), SdoLineShape)

                        With gridShape
                            .LayerKey = ReservedLayerKeys.Grid
                            .Closed = False
                            .LineColor = If(dd = 0, SpgDrawingConfig.GridColor, SpgDrawingConfig.GridLightColor)
                            .Vertexes.Clear()
                            If dir = 0 Then '縦
                                .Vertexes.Add(New SdoPoint(gridPos, 0))
                                .Vertexes.Add(New SdoPoint(gridPos, paperHeight))
                            Else '横
                                .Vertexes.Add(New SdoPoint(0, gridPos))
                                .Vertexes.Add(New SdoPoint(paperWidth, gridPos))
                            End If
                            .MoveLocked = True
                            .ZOrder(1) '通常を最背面に
                            .Refresh()
                        End With

                        gridKey += 1
                    End If
                Next gridPos
            Next dir
        Next dd

    End Sub

#End Region

#Region " Page内に存在するShapeの制御 "
    ''' <summary>
    ''' The next shape is fetched before the current one is removed, so the walk can continue past
    ''' the removal. An empty or missing page returns at once.
    ''' </summary>
    Public Sub RemoveShapesByLayerKey(ByVal page As SdoPage, ByVal layerKey As ReservedLayerKeys)
        If page Is Nothing OrElse page.Shapes.Count <= 0 Then Exit Sub

        Dim sdoShape As SdoShape = page.Shapes.First
        Dim nextShape As SdoShape
        Do While Not sdoShape Is Nothing
            nextShape = page.Shapes.Next(sdoShape)
            If sdoShape.LayerKey = layerKey Then
                page.Shapes.Remove(sdoShape, True)
            End If
            sdoShape = nextShape
        Loop
    End Sub

    ''' <summary>
    ''' If removing a shape also takes the saved next shape out of the collection, Contains fails
    ''' and the walk restarts from First. Shapes already kept are scanned again, but they do not
    ''' match and so are left alone.
    ''' </summary>
    Public Sub RemoveShapesByLayerKeys(ByVal page As SdoPage, ByVal layerKeyList As List(Of ReservedLayerKeys))
        If page Is Nothing Then Exit Sub

        Dim sdoShape As SdoShape = page.Shapes.First
        Do While Not sdoShape Is Nothing
            If page.Shapes.Contains(sdoShape) Then
                Dim nextShape As SdoShape = page.Shapes.Next(sdoShape)
                If layerKeyList.Contains(CType(sdoShape.LayerKey, ReservedLayerKeys)) Then
                    page.Shapes.Remove(sdoShape, True)
                End If
                sdoShape = nextShape
            Else
                sdoShape = page.Shapes.First
            End If
        Loop
    End Sub

#End Region

    ''' <summary>
    ''' Fits the image to the shape while keeping its aspect ratio. A wider image gets width 80, so
    ''' 200x100 becomes 80x40. Otherwise the height is 60, so 100x200 becomes 30x60 and a square
    ''' image becomes 60x60.
    ''' </summary>
    Public Sub RefreshImageShapeImage(ByVal shape As SdoImageShape, ByVal imageKey As String)
        Dim img As System.Drawing.Image = _root.ImageManager.GetImage(imageKey)
        If img.Width > img.Height Then
            shape.Width = 80
            shape.Height = 80 * (CDbl(img.Height) / CDbl(img.Width))
        Else
            shape.Height = 60
            shape.Width = 60 * (CDbl(img.Width) / CDbl(img.Height))
        End If
        shape.Image = img
        shape.Refresh()
    End Sub

    '引数で指定されたポイントがtargetのポリライン上にあるかを調査する
    Protected Overridable Function PointOnSdoPolyline(ByRef p As SdoPoint, ByRef polyline As SdoShape, Optional ByRef pointOnVertex As Boolean = False) As Integer
        ' Returns the index of the vertex the point sits on, or the index of the segment start
        ' when the point lies on a segment, or -1. pointOnVertex is set only on a vertex hit;
        ' otherwise the caller's value is left unchanged. For vertices (0,0),(100,0),(100,100):
        ' (50,0) gives 0 with no flag, (100,0) gives 1 with the flag, and (100,100) gives 2 from
        ' the early last-vertex check.
        Dim index As Integer = -1
        If p.Identical(polyline.Vertexes.Item(polyline.Vertexes.Count - 1)) Then
            pointOnVertex = True
            Return polyline.Vertexes.Count - 1
        End If

        For i As Integer = 0 To polyline.Vertexes.Count - 1
            If p.Identical(polyline.Vertexes.Item(i)) Then
                pointOnVertex = True
                index = i
                Exit For
            End If

            ' On the last vertex there is no following point, so no segment test is made.
            If i > polyline.Vertexes.Count - 2 Then Exit For    '終端一歩手前で終わり

            If SdoTools.PointOnLine(p, polyline.Vertexes.Item(i), polyline.Vertexes.Item(i + 1)) Then
                index = i
                Exit For
            End If
        Next
        Return index
    End Function

    '指定されたポイントを頂点として持つポリラインShapeを取得する
    Public Overridable Function SearchSdoPolylineShapeByVertex(ByVal page As SdoPage, _
                                     ByVal searchPt As SdoPoint, _
                                     Optional ByVal layerKey As ReservedLayerKeys = ReservedLayerKeys.None, _
                                     Optional ByVal startShape As SdoShape = Nothing, _
                                     Optional ByVal cancelKeys As ArrayList = Nothing) As SdoShape

        ' Walks the Search results one after another, each search starting after the previous hit.
        ' It accepts only a 直角ポリライン on the given layer (None means any layer) whose first or last
        ' vertex equals the point; interior vertices do not count. Its Tag must also not be in
        ' cancelKeys. Returns Nothing when no shape qualifies.
        Dim foundShape As SdoShape = page.Shapes.Search(searchPt, startShape)
        Do While Not foundShape Is Nothing
            If (layerKey = ReservedLayerKeys.None Or foundShape.LayerKey = layerKey) AndAlso foundShape.ShapeType = SdoShapeTypes.直角ポリライン AndAlso _
                (foundShape.Vertexes.Item(0).Identical(searchPt) Or foundShape.Vertexes.Item(foundShape.Vertexes.Count - 1).Identical(searchPt)) Then
                If cancelKeys Is Nothing OrElse cancelKeys.Contains(foundShape.Tag) = False Then
                    '検索対象オブジェクトのキーを頂点に持っており、かつ指定キーを含まないポリラインのみ検索対象
                    Exit Do
                End If
            End If
            foundShape = page.Shapes.Search(searchPt, foundShape)
        Loop
        Return foundShape
    End Function

    Public Function SearchSdoShapeEx(ByVal page As SdoPage, _
                             ByVal searchPt As SdoPoint, _
                             Optional ByVal layerKey As ReservedLayerKeys = ReservedLayerKeys.None, _
                             Optional ByVal shapeType As SdoShapeTypes = SdoShapeTypes.None, _
                             Optional ByVal startShape As SdoShape = Nothing) As SdoShape

        ' Uses the same search walk as above. None for the layer or the shape type matches
        ' anything, and グループ also matches any shape whose IsGroup is true.
        Dim foundShape As SdoShape = page.Shapes.Search(searchPt, startShape)
        Do While Not foundShape Is Nothing
            If (layerKey = ReservedLayerKeys.None Or foundShape.LayerKey = layerKey) AndAlso _
                (shapeType = SdoShapeTypes.None Or foundShape.ShapeType = shapeType Or (shapeType = SdoShapeTypes.グループ AndAlso foundShape.IsGroup())) Then
                Exit Do
            End If
            foundShape = page.Shapes.Search(searchPt, foundShape)
        Loop
        Return foundShape
    End Function

    '最背面に持ってくるShape群をまとめる
    '動的に管理し、無駄を無くしたい。
    Public Sub CollectShapeOrder(ByVal shapes As SdoShapeCollection)

        '復帰用
        Dim backPtr As SdoShape = Nothing

        '同心円要素を後ろに持っていく
        Dim grp As New SdoShapeCollection(_sdoActivePage)     'grpControlLike
        '縦型未接続となっているシェイプを後方へ
        Dim sleepLampGroup As New SdoShapeCollection(_sdoActivePage)

        ' The shapes are first sorted into collections by type: circles into grp, right-angle
        ' polylines into sleepLampGroup, and images and texts into remoteCtrWires. The numbered
        ' steps then move them backward in turn. Since each step runs after the previous one, the
        ' shapes moved later end up relative to the ones already moved. All Tag-based checks in
        ' steps 1 and 3 to 6 apply only to circle shapes.
        Dim isReplacedReducer As Boolean = False            '減径用レデューサの後方配置済みを判定

        Dim isReplaceCleanlessKit As Boolean = False        ' 無塵仕様キは後方配置.

        Dim remoteCtrWires As New SdoShapeCollection(_sdoActivePage)        'remoteCtrWire
        Dim remoteCtrLinks As New SdoShapeCollection(_sdoActivePage)        'remoteCtrLink

        '各種レイヤーを優先度順に後方に並べる
        For Each drawShape As SdoShape In shapes
            If drawShape.ShapeType = SdoShapeTypes.円 Then
                grp.Add(drawShape)
            End If

            If drawShape.ShapeType = SdoShapeTypes.直角ポリライン Then
                sleepLampGroup.Add(drawShape)
            End If

            If drawShape.ShapeType = SdoShapeTypes.イメージ OrElse drawShape.ShapeType = SdoShapeTypes.テキスト Then
                remoteCtrWires.Add(drawShape)
            End If

            If drawShape.ShapeType = SdoShapeTypes.ポリライン OrElse drawShape.ShapeType = SdoShapeTypes.直角ポリライン Then
                remoteCtrLinks.Add(drawShape)
            End If

        Next drawShape

        '1.それ以外のシェイプを最背面に配置
        Dim isSensorLink As Boolean = False         '家型フロートスイッチリンク
        Dim isSensorLabel As Boolean = False        '家型フロートスイッチラベル
        ' Sets the flags that steps 3, 4 and 6 rely on. Every other circle with a Tag is stacked
        ' behind the first such circle, which is sent back with ZOrder(0) and then serves as the
        ' anchor. Circles with no Tag are left where they are.
        For Each shape As SdoShape In grp
            If Not shape.Tag Is Nothing AndAlso shape.Tag.ToString = "econavi_sensor" Then
                isSensorLink = True
            ElseIf Not shape.Tag Is Nothing AndAlso shape.Tag.ToString = "s_link_adapter" Then
                isSensorLabel = True
            ElseIf TypeOf shape.Tag Is DocumentObjects.CleanlessPipingKit Then
                '無塵仕様キットが配置されている場合.
                isReplaceCleanlessKit = True
            ElseIf TypeOf shape.Tag Is DocumentObjects.Reducer Then
                isReplacedReducer = True
            Else
                If Not shape.Tag Is Nothing Then     'objectKeyは何かしらの要素を含んでいる
                    If backPtr Is Nothing Then       '1回目
                        shape.ZOrder(0)
                        backPtr = shape
                    Else
                        shapes.SetOrderBack(shape, backPtr)
                    End If
                End If
            End If
        Next

        '2.ライザー・アップダウンに属するシェイプを後方へ
        For Each shape As SdoShape In sleepLampGroup
            ' Only polylines whose top-level owner is tagged as a Riser or UpDown are moved.
            If Not shape.TopMost Is Nothing Then
                If TypeOf shape.TopMost.Tag Is DocumentObjects.Riser OrElse
                   TypeOf shape.TopMost.Tag Is DocumentObjects.UpDown Then
                    shape.ZOrder(0)
                End If
            End If
        Next shape

        '3.減径レデューサを後方配置
        If isReplacedReducer Then
            ' Runs only if step 1 saw a Reducer-tagged circle.
            For Each shape As SdoShape In grp
                If TypeOf shape.Tag Is DocumentObjects.Reducer Then
                    shape.ZOrder(0)
                End If
            Next
        End If

        '4.家型フロートスイッチ関連を後方配置
        If isSensorLink Or isSensorLabel Then
            ' Matches the same two Tag strings that set the flags in step 1.
            For Each shape As SdoShape In grp
                If Not shape.Tag Is Nothing Then
                    Dim str As String = shape.Tag.ToString
                    If str = "econavi_sensor" OrElse str = "s_link_adapter" Then
                        shape.ZOrder(0)
                    End If
                End If
            Next shape
        End If

        '5.背景画像レイヤーのシェイプを後方配置
        For Each shape As SdoShape In grp
            ' Only circles are checked here, since grp holds nothing else.
            If shape.LayerKey = ReservedLayerKeys.DrawingCaptureBackgroundPicture Then
                shape.ZOrder(0)
            End If
        Next

        '6.無塵仕様キットを後方配置.
        If isReplaceCleanlessKit Then
            For Each shape As SdoShape In grp
                If TypeOf shape.Tag Is DocumentObjects.CleanlessPipingKit Then
                    ' Unlike step 1, these are ordered with no anchor shape.
                    shapes.SetOrderBack(shape, Nothing)
                End If
            Next
        End If

        '7. SLグループを後方配置
        For Each shape As SdoShape In remoteCtrWires
            ' Every image and text shape in the input is moved back in this final step.
            shape.ZOrder(0)
        Next

    End Sub


    ''' <summary>
    ''' Returns the label position for a polyline and, through the ByRef arguments, the direction
    ''' and angle of the segment it chose. For Tube tags it first tries the segment at the outdoor
    ''' unit, ice thermal storage unit or indoor unit end, then the end away from a single header
    ''' joint. Otherwise it falls back to the midpoint of the longest segment. frontPoint is always
    ''' the chosen end and backPoint its neighbour.
    ''' </summary>
    Public Function GetSdoPolylineHalfPoint(ByVal shape As SdoShape, Optional ByRef lineDir As LineDirectionKeys = LineDirectionKeys.Slant, Optional ByRef lineAngle As Double = 0) As SdoPoint
        Dim maxLength As Double = 0                                                                         ' 座標番号までの長さ
        Dim letterPos As SdoPoint
        Dim frontPoint, backPoint As SdoPoint                                                               ' 号車傾キ計算用

        ' フラグとオペレーション判定.
        Dim bFindOperationPoint As Boolean = False                                                          ' 操作枝管検索成否

        If TypeOf shape.Tag Is DocumentObjects.Tube Then

            Dim tube As DocumentObjects.Tube = CType(shape.Tag, DocumentObjects.Tube)                           ' チューブオブジェクト
            ' Used only when the tube starts at an outdoor unit and its first output is not an
            ' indoor unit. If the tube starts at an outdoor unit but fails that output test, none
            ' of the ElseIf cases are tried and the header or longest-segment fallback decides.
            Dim outerUnit As DocumentObjects.OutdoorUnit                                                        ' 室外機オブジェクト

            '' チューブ配管集合に要素がある場合.
            If Not tube.InItems.Count <= 0 AndAlso TypeOf tube.InItems.Item(0) Is DocumentObjects.OutdoorUnit Then
                '' チューブ配管要素が配管開始対象が室外機であるかを確認してサーチ

                If Not tube.OutItems.Count = 0 AndAlso Not TypeOf tube.OutItems.Item(0) Is DocumentObjects.IndoorUnit Then

                    '' 室外機オブジェクトを取得する.
                    outerUnit = CType(tube.InItems.Item(0), DocumentObjects.OutdoorUnit)

                    ' チューブ要素頂点位置と室外機位置が同じ場合.
                    If shape.Vertexes.Item(0).Identical(outerUnit.Shape.Pin) Then

                        ' チューブ要素0番と0番+1番を取得する.
                        frontPoint = shape.Vertexes.Item(0)
                        backPoint = shape.Vertexes.Item(1)

                    Else

                        ' チューブ要素0番-1番と0番を取得する.
                        frontPoint = shape.Vertexes.Item(shape.Vertexes.Count - 1)
                        backPoint = shape.Vertexes.Item(shape.Vertexes.Count - 2)

                    End If


                    ' The outdoor-unit end is accepted only when its X is 100 past a multiple of
                    ' 200. X = 300 qualifies; X = 400 leaves the flag unset and lets the fallbacks
                    ' decide.
                    If frontPoint.X Mod 200 = 100 Then

                        If frontPoint.X.Equals(backPoint.X) Then

                            ' The label moves 50 units from the end toward the neighbouring
                            ' vertex. Front (300,400) and back (300,1000) give (300,450).
                            Dim offsetY As Double = If(frontPoint.Y > backPoint.Y, -50, 50)
                            letterPos = New SdoPoint((frontPoint.X + backPoint.X) / 2, frontPoint.Y + offsetY)

                        Else

                            letterPos = New SdoPoint((frontPoint.X + backPoint.X) / 2, (frontPoint.Y + backPoint.Y) / 2)

                        End If

                        bFindOperationPoint = True

                    End If

                End If

            ElseIf Not tube.InItems.Count <= 0 AndAlso TypeOf tube.InItems.Item(0) Is DocumentObjects.IceThermalStorageUnit Then

                Dim iceThermalUnit As DocumentObjects.IceThermalStorageUnit = CType(tube.InItems.Item(0), DocumentObjects.IceThermalStorageUnit)
                Dim targetDivision As FixedOutdoorUnitDivision = Nothing

                ' The division comes from the set outdoor unit when one exists, otherwise from the
                ' system's own division, so _activeSystem must be set.
                If Me._activeSystem.SetOutdoorUnit IsNot Nothing Then
                    targetDivision = Me._activeSystem.SetOutdoorUnit.Division
                Else
                    targetDivision = Me._activeSystem.OutdoorUnitDivision
                End If

                ' 次改良配管対応
                If Not targetDivision Is Nothing AndAlso Not targetDivision.IceThemalStorageUnitModeKey = 0 Then
                    ' With a nonzero mode key, only function point 0 marks the unit end; otherwise
                    ' a match on point 0 or point 1 does.
                    If shape.Vertexes.Item(0).Identical(iceThermalUnit.Shape.FunctionPoints(0).Location) Then
                        frontPoint = shape.Vertexes.Item(0)
                        backPoint = shape.Vertexes.Item(1)
                    Else
                        frontPoint = shape.Vertexes.Item(shape.Vertexes.Count - 1)
                        backPoint = shape.Vertexes.Item(shape.Vertexes.Count - 2)
                    End If
                Else
                    If shape.Vertexes.Item(0).Identical(iceThermalUnit.Shape.FunctionPoints(0).Location) Or shape.Vertexes.Item(0).Identical(iceThermalUnit.Shape.FunctionPoints(1).Location) Then
                        frontPoint = shape.Vertexes.Item(0)
                        backPoint = shape.Vertexes.Item(1)
                    Else
                        frontPoint = shape.Vertexes.Item(shape.Vertexes.Count - 1)
                        backPoint = shape.Vertexes.Item(shape.Vertexes.Count - 2)
                    End If
                End If

                If frontPoint.X.Equals(backPoint.X) Then
                    ' This branch has no grid check and always succeeds. A vertical end segment
                    ' puts the label 50 units in from the end, toward the neighbour.
                    Dim offsetY As Double = If(frontPoint.Y > backPoint.Y, -10, 10) * 5.0
                    letterPos = New SdoPoint(frontPoint.X, frontPoint.Y + offsetY)
                Else
                    letterPos = New SdoPoint((frontPoint.X + backPoint.X) / 2, (frontPoint.Y + backPoint.Y) / 2)
                End If

                bFindOperationPoint = True

                ' チューブ要素出力オブジェクトが室内機か確認する.
            ElseIf Not tube.OutItems.Count = 0 AndAlso TypeOf tube.OutItems.Item(0) Is DocumentObjects.IndoorUnit Then

                ' Chooses the end at the indoor unit's pin and applies the same X Mod 200 = 100
                ' test as the outdoor case.
                Dim indoorUnit As DocumentObjects.IndoorUnit = CType(tube.OutItems.Item(0), DocumentObjects.IndoorUnit)

                ' チューブ要素配管開始地点と室内機の座標が一致するか調査する.
                If shape.Vertexes.Item(0).Identical(indoorUnit.Shape.Pin) Then

                    frontPoint = shape.Vertexes.Item(0)
                    backPoint = shape.Vertexes.Item(1)

                Else

                    frontPoint = shape.Vertexes.Item(shape.Vertexes.Count - 1)
                    backPoint = shape.Vertexes.Item(shape.Vertexes.Count - 2)

                End If


                If frontPoint.X Mod 200 = 100 Then

                    ' 表示位置調整.
                    letterPos = New SdoPoint((frontPoint.X + backPoint.X) / 2, (frontPoint.Y + backPoint.Y) / 2)

                    If frontPoint.X = backPoint.X Then
                        ' A vertical segment shifts the midpoint 5 units toward the end. Front
                        ' (500,200) and back (500,600) give (500,395).
                        letterPos.Y += If(frontPoint.Y < backPoint.Y, -10, 10) * 0.5
                    End If

                    bFindOperationPoint = True

                End If

            End If

            '' 操作枝管が検出できず、入力側が１つ.
            If bFindOperationPoint = False AndAlso
                tube.InItems.Count = 1 AndAlso
                TypeOf tube.InItems.Item(0) Is DocumentObjects.HeaderJoint Then

                ' Only a tube with exactly one input, a HeaderJoint, reaches here. If its first
                ' vertex is on one of the header's function points, the last segment, away from
                ' the header, is used; otherwise the first segment is used.
                Dim header As SdoShape = CType(tube.InItems.Item(0), DocumentObjects.HeaderJoint).Shape
                Dim vertPoint As SdoPoint = shape.Vertexes.Item(0)
                Dim functionType As SdoFunctionPointTypes = 0
                Dim fixFunction As Boolean = False
                Dim ignoreDirection As Boolean = False
                Dim index As Integer = 0
                Dim location As SdoPoint = New SdoPoint

                '' ヘッダー合流管の要素が0番であればフラグを立てる.
                If header.SearchFunctionPoint(vertPoint, functionType, fixFunction, ignoreDirection, index, location) Then
                    frontPoint = shape.Vertexes.Item(shape.Vertexes.Count - 1)
                    backPoint = shape.Vertexes.Item(shape.Vertexes.Count - 2)
                Else
                    '' ヘッダー合流管要素が未接続地点であればフラグを立てる.
                    frontPoint = shape.Vertexes.Item(0)
                    backPoint = shape.Vertexes.Item(1)
                End If

                letterPos = New SdoPoint((frontPoint.X + backPoint.X) / 2, (frontPoint.Y + backPoint.Y) / 2)

                bFindOperationPoint = True

            End If

        End If

        '' まだ操作枝管が検出できていない場合.
        If bFindOperationPoint = False Then

            ''' ポリラインシェイプの頂点要素数だけ回す.
            For pointIndex As Integer = 0 To shape.Vertexes.Count - 2

                ' ポイント(X_i, X_i+1)間の長さと, これまでの最大長を比較する.
                Dim distance As Double = SdoTools.GetPointDistance(shape.Vertexes.Item(pointIndex), shape.Vertexes.Item(pointIndex + 1))
                ' The strict > keeps the first of several equally long segments. Vertices
                ' (0,0),(0,100),(300,100) pick the second segment and give (150,100), Horizontal.
                If distance > maxLength Then

                    maxLength = distance
                    frontPoint = shape.Vertexes.Item(pointIndex)
                    backPoint = shape.Vertexes.Item(pointIndex + 1)

                End If

            Next pointIndex

            letterPos = New SdoPoint((frontPoint.X + backPoint.X) / 2, (frontPoint.Y + backPoint.Y) / 2)

        End If

        '' ラインの配置方向判定
        If frontPoint.Y = backPoint.Y Then
            lineDir = LineDirectionKeys.Horizontal
        ElseIf frontPoint.X = backPoint.X Then
            lineDir = LineDirectionKeys.Vertical
        Else
            lineDir = LineDirectionKeys.Slant
        End If

        ' The direction tests equal Y first, so a zero-length segment counts as Horizontal. The
        ' angle is taken from the same front and back points.
        lineAngle = SdoTools.GetLineAngle(frontPoint, backPoint)

        Return letterPos

    End Function

    ''' <summary>
    ''' Returns Nothing when the system lacks a division or a set outdoor unit, or when no tube
    ''' connects to the outdoor unit. Otherwise it adds the Length of each such tube plus the
    ''' absolute height of an UpDown or Riser at its first output. Tubes of 3.2 and 1.5 with a riser
    ''' height of -2 give "6.7". The row is "BT" with three empty sub-items, then the balance pipe
    ''' size, then the length.
    ''' </summary>
    Public Function GetBalanceTubeLength(ByVal ts As DocumentObjects.TubingSystem) As ListViewItem
        If ts.OutdoorUnitDivision Is Nothing OrElse ts.SetOutdoorUnit Is Nothing Then Return Nothing

        Dim length As Double = 0
        Dim existBtElement As Boolean = False
        For Each tube As DocumentObjects.Tube In ts.Tubes
            If tube.IsConnectOutdoorUnit Then
                existBtElement = True
                length += tube.Length
                If tube.OutItems.Count > 0 Then
                    If TypeOf tube.OutItems(0) Is DocumentObjects.UpDown Then
                        length += Math.Abs(CType(tube.OutItems(0), DocumentObjects.UpDown).UpDownHeight)
                    ElseIf TypeOf tube.OutItems(0) Is DocumentObjects.Riser Then
                        length += Math.Abs(CType(tube.OutItems(0), DocumentObjects.Riser).GetBetweenRiserHeight)
                    End If
                End If
            End If
        Next

        If existBtElement = False Then Return Nothing
        Dim lvi As New ListViewItem("BT")
        With lvi.SubItems
            .Add("")
            .Add("")
            .Add("")
            .Add(ts.OutdoorUnitDivision.BalancePipeSize)
            .Add(length.ToString("0.0"))
        End With
        Return lvi
    End Function

    ''' <summary>
    ''' Collects the active page's shapes that match the start shape's type, layer and
    ''' GetObjectType. Each gets a sort key X + (W − Y)·H, where W = H = CanvasBlockCount·200, so
    ''' shapes with greater Y come first and X orders shapes with equal Y. With 10 blocks, (300,400)
    ''' gives 3,200,300. A colliding key is increased by 1 until it is free. The step then wraps
    ''' around at either end.
    ''' </summary>
    Protected Overridable Function SearchNextPositionShape(ByVal startShape As SdoShape, Optional ByVal reverse As Boolean = False) As SdoShape
        Dim nextPositionShape As SdoShape = Nothing
        Dim shapeList As New SortedList(Of Double, SdoShape)
        Dim sortPageWidth As Double = Me._activeSystem.CanvasBlockCount * 200
        Dim sortPageHeight As Double = Me._activeSystem.CanvasBlockCount * 200

        For Each shape As SdoShape In _sdoActivePage.Shapes
            If shape.ShapeType = startShape.ShapeType AndAlso _
                shape.LayerKey = startShape.LayerKey AndAlso _
                GetObjectType(startShape.Tag) = GetObjectType(shape.Tag) Then
                Dim shapePosition As SdoPoint
                If shape.ShapeType = SdoShapeTypes.直角ポリライン Then
                    ' Polylines are placed at their label point, using the default direction
                    ' arguments; other shapes use their Pin.
                    shapePosition = GetSdoPolylineHalfPoint(shape)
                Else
                    shapePosition = shape.Pin
                End If

                Dim shapePositionKey As Double = shapePosition.X + (sortPageWidth - shapePosition.Y) * sortPageHeight
                Do While shapeList.ContainsKey(shapePositionKey)
                    shapePositionKey += 1
                Loop
                shapeList.Add(shapePositionKey, shape)
            End If
        Next

        ' Returns Nothing when the start shape is not among the collected shapes.
        If shapeList.ContainsValue(startShape) Then
            Dim index As Integer = shapeList.IndexOfValue(startShape)
            If reverse Then
                index -= 1
                If index < 0 Then
                    index = shapeList.Count - 1
                End If
            Else
                index += 1
                If index > shapeList.Count - 1 Then
                    index = 0
                End If
            End If

            nextPositionShape = shapeList.Values(index)
        End If

        Return nextPositionShape
    End Function

    ''' <summary>
    ''' Only clears the four references. Nothing here disposes the drawing root or the page, and any
    ''' member called afterwards finds Nothing in those fields.
    ''' </summary>
    Public Overridable Sub Dispose() Implements System.IDisposable.Dispose
        If Not _sdoActivePage Is Nothing Then
            _sdoActivePage = Nothing
        End If

        If Not _sdo Is Nothing Then
            _sdo = Nothing
        End If

        _activeSystem = Nothing
        _root = Nothing
    End Sub

End Class
