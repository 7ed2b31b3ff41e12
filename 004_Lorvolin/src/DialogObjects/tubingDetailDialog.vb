' Draws the active tubing system's outdoor units and ice thermal storage units on two stacked
' drawing pages, one for the gas pipe and one for the liquid pipe. The constructor computes one
' zoom region around those units. For each page, InitializeSdoCanvas copies selected shapes from
' the system's own page, and CreateTubeDetail then adds pipe lines, branch and tee images, and
' size or model labels. Both pages share _activeRect: RefreshGraphics re-zooms to it at
' construction, on the first activation and on each main panel resize, and mouse zoom is cancelled
' so the view stays fixed. Form size and position come from, and are saved back to, the
' application configuration.
Imports Lorvolin.DocumentObjects
Imports Belnedex.DrawingObjects

Namespace DialogObjects
Partial Friend Class tubingDetailDialog
    ''' <summary>
    ''' One queued label for CreateTubeDetail. It holds the text, the anchor point and the pin type,
    ''' which sets which part of the text box sits on the point. Labels are collected first and only
    ''' turned into text shapes at the end of drawing.
    ''' </summary>
    Private Class TextOutputInfo
        Public Text As String = ""                                          '文字
        Public Point As New SdoPoint                                        '座標
        Public PinType As SdoShapePinTypes = SdoShapePinTypes.LeftTop       '

        Public Sub New(ByVal newText As String,
                       ByVal newPoint As SdoPoint,
                       ByVal newPinType As SdoShapePinTypes)
            Me.Text = newText
            Me.Point = newPoint
            Me.PinType = newPinType
        End Sub
    End Class

    Protected _root As Root = Nothing
    Protected _document As Lorvolin.DocumentObjects.Document = Nothing

    ''' <summary>
    ''' The form size right after InitializeComponent, before the configured size is applied;
    ''' this_Load later uses it as the minimum size.
    ''' </summary>
    Private _saveSize As Size

    ''' <summary>
    ''' Each page gets its own wrapper. CreateTubeDetail hands the wrapper the finished shape list
    ''' through CollectShapeOrder.
    ''' </summary>
    Private WithEvents _gasSdoWrapper As TubingDetailDialogSdoWrapper = Nothing              'SDOを表示するcontrolに関連付けられているSdoCanvas
    Private WithEvents _liquidSdoWrapper As TubingDetailDialogSdoWrapper = Nothing
    Private WithEvents _gasPage As SdoPage = Nothing                                         'SDOを表示するcontrolに関連付けられているSdoPage
    Private WithEvents _liquidPage As SdoPage = Nothing
    ''' <summary>
    ''' The document's active system when the dialog was built; every unit list and size read in
    ''' this class comes from it.
    ''' </summary>
    Private _ts As TubingSystem = Nothing
    ''' <summary>
    ''' The region both pages are zoomed to. X1/X2 are left/right, and Y1 is the top, which holds
    ''' the larger Y value than the bottom Y2.
    ''' </summary>
    Private _activeRect As SdoRectRegion
    ''' <summary>
    ''' Set true at the end of the constructor so the first Activated event can re-zoom once.
    ''' </summary>
    Private _firstActivate As Boolean

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New(ByVal root As Root)

        'カーソルを砂時計にする
        root.MainWindow.Cursor = Cursors.WaitCursor

        ' _document is also replaced by InitializeOfDialog, while the drawing below reads the
        ' active document through _root directly.
        _root = root
        _document = root.ActiveDocument

        ' These handlers run in addition to the Handles-wired Load and FormClosed methods further
        ' down; both pairs are raised.
        AddHandler Me.Load, AddressOf this_Load
        AddHandler Me.FormClosed, AddressOf this_FormClosed

        ' 設計上必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        InitializeForm()
        root.TextManager.InitializeWindow(Me)
        Me.DialogResult = DialogResult.Cancel

        ' All drawing below depends on this system; CreateTubeDetail indexes its first ice unit,
        ' so it expects at least one.
        _ts = _root.ActiveDocument.ActiveSystem

        ' The union of all outdoor unit block rectangles. X1 shrinks to the smallest Left, Y1
        ' grows to the largest Top, X2 grows to the largest Right and Y2 shrinks to the smallest
        ' Bottom; the starting extremes give way to the first unit's values.
        _activeRect = New SdoRectRegion(Double.MaxValue, Double.MinValue, Double.MinValue, Double.MaxValue)
        For Each ou As OutdoorUnit In _ts.OutdoorUnits
            Dim ouRect As SdoRectangle = PpgGlobalModule.GetBlockRect(ou.Shape.Pin)
            If _activeRect.X1 = Double.MinValue Or ouRect.Left < _activeRect.X1 Then
                _activeRect.X1 = ouRect.Left
            End If
            If _activeRect.Y1 = Double.MinValue Or ouRect.Top > _activeRect.Y1 Then
                _activeRect.Y1 = ouRect.Top
            End If
            If _activeRect.X2 = Double.MaxValue Or ouRect.Right > _activeRect.X2 Then
                _activeRect.X2 = ouRect.Right
            End If
            If _activeRect.Y2 = Double.MaxValue Or ouRect.Bottom < _activeRect.Y2 Then
                _activeRect.Y2 = ouRect.Bottom
            End If
        Next

        ' Ice unit rectangles widen the same region, so the zoom covers both kinds of units.
        For Each utsu As IceThermalStorageUnit In _ts.IceThermalStorageUnits
            Dim itsuRect As SdoRectangle = PpgGlobalModule.GetBlockRect(utsu.Shape.Pin)
            If itsuRect.Left < _activeRect.X1 Then _activeRect.X1 = itsuRect.Left
            If itsuRect.Top > _activeRect.Y1 Then _activeRect.Y1 = itsuRect.Top
            If itsuRect.Right > _activeRect.X2 Then _activeRect.X2 = itsuRect.Right
            If itsuRect.Bottom < _activeRect.Y2 Then _activeRect.Y2 = itsuRect.Bottom
        Next

        ' With no more than one ice unit, the bottom edge is pushed 10 units lower, leaving room
        ' below the units in the zoomed view.
        If _ts.IceThermalStorageUnits.Count <= 1 Then
            _activeRect.Y2 -= 10
        End If


        ''SdoWrapper/Pageを作成
        InitializeSdoCanvas(_gasSdoWrapper, _gasPage, gasPanel)
        ' The pages must exist before CreateTubeDetail runs, because that method tells the gas
        ' page apart from the liquid page by comparing against _gasPage.
        InitializeSdoCanvas(_liquidSdoWrapper, _liquidPage, liquidPanel)

        CreateTubeDetail(_gasSdoWrapper, _gasPage)
        CreateTubeDetail(_liquidSdoWrapper, _liquidPage)

        _firstActivate = True

        ' Zooms both pages to _activeRect; the explicit Draw calls after it repaint the pages once
        ' more.
        RefreshGraphics()
        _gasPage.Draw()
        _liquidPage.Draw()

    End Sub


    ''' <summary>
    ''' 描画
    ''' </summary>
    ''' <param name="wrapper">描画対象のwrapperクラス</param>
    ''' <param name="page">描画対象のページ</param>
    ''' <remarks></remarks>
    Private Sub CreateTubeDetail(ByVal wrapper As TubingDetailDialogSdoWrapper, ByVal page As SdoPage)
        Dim pageMargin As Double = 20
        ' The page identity decides the layout. The gas page gets one riser per ice unit joined on
        ' a common line, and the liquid page gets a pair of routed pipes running along the units.
        Dim dc As Boolean = (page Is _gasPage)
        ''内外接続タイプであれば分岐管にしないので間隔は広げない
        Dim iosInternalType As Boolean = False
        ' An ice unit sharing a block column with an outdoor unit counts as the internal
        ' connection type. In that case nothing at all is drawn and no labels are added. Exit For
        ' leaves only the inner loop, but the flag stays set.
        For Each outu As OutdoorUnit In _ts.OutdoorUnits
            For Each insu As IceThermalStorageUnit In _ts.IceThermalStorageUnits
                'pinX位置が一緒の場合は内外接続
                If outu.BlockIndex.X = insu.BlockIndex.X Then
                    iosInternalType = True
                    Exit For
                End If
            Next
        Next

        ' Builds bounding regions for the outdoor units and for the ice units, using the same
        ' min/max rule as _activeRect in the constructor.
        If Not iosInternalType Then
            Dim ouRect As New SdoRectRegion(Double.MaxValue, Double.MinValue, Double.MinValue, Double.MaxValue)
            For Each ou As OutdoorUnit In _ts.OutdoorUnits
                Dim oneOuRect As SdoRectangle = PpgGlobalModule.GetBlockRect(ou.Shape.Pin)
                If ouRect.X1 = Double.MinValue Or oneOuRect.Left < ouRect.X1 Then
                    ouRect.X1 = oneOuRect.Left
                End If
                If ouRect.Y1 = Double.MinValue Or oneOuRect.Top > ouRect.Y1 Then
                    ouRect.Y1 = oneOuRect.Top
                End If
                If ouRect.X2 = Double.MaxValue Or oneOuRect.Right > ouRect.X2 Then
                    ouRect.X2 = oneOuRect.Right
                End If
                If ouRect.Y2 = Double.MaxValue Or oneOuRect.Bottom < ouRect.Y2 Then
                    ouRect.Y2 = oneOuRect.Bottom
                End If
            Next

            Dim isRect As New SdoRectRegion(Double.MaxValue, Double.MinValue, Double.MinValue, Double.MaxValue)
            For Each isu As IceThermalStorageUnit In _ts.IceThermalStorageUnits
                Dim oneIsRect As SdoRectangle = PpgGlobalModule.GetBlockRect(isu.Shape.Pin)
                If isRect.X1 = Double.MinValue Or oneIsRect.Left < isRect.X1 Then
                    isRect.X1 = oneIsRect.Left
                End If
                If isRect.Y1 = Double.MinValue Or oneIsRect.Top > isRect.Y1 Then
                    isRect.Y1 = oneIsRect.Top
                End If
                If isRect.X2 = Double.MaxValue Or oneIsRect.Right > isRect.X2 Then
                    isRect.X2 = oneIsRect.Right
                End If
                If isRect.Y2 = Double.MaxValue Or oneIsRect.Bottom < isRect.Y2 Then
                    isRect.Y2 = oneIsRect.Bottom
                End If
            Next

            ' locType 0 means the outdoor units' left edge lies left of the ice units' left edge,
            ' so the ice units are to the right. Every later mirrored choice of edge, direction
            ' and image follows from it.
            Dim locType As Integer = 0       'outdoorUnitsに対する位置  0:左　1:右　　'rightがメインなら　0:右　1:左　
            If ouRect.X1 < isRect.X1 Then
                locType = 0
            Else
                locType = 1
            End If

            Dim ouMostLeft As Double = Double.MaxValue
            Dim ouMostRight As Double = Double.MinValue
            Dim ouBottom As Double = 0
            Dim mainLine As SdoLineShape = Nothing
            Dim mainImage As SdoImageShape = Nothing

            '外機縦線
            For Each ou As OutdoorUnit In _ts.OutdoorUnits
                If ou.Shape.Pin.X < ouMostLeft Then ouMostLeft = ou.Shape.Pin.X
                If ou.Shape.Pin.X > ouMostRight Then ouMostRight = ou.Shape.Pin.X

                '接続高さ位置
                ouBottom = ou.Shape.Pin.Y - 100 + pageMargin
                ' A short riser from each outdoor unit pin down by 80 (100 minus the 20 margin).
                ' ouBottom keeps the value of the last unit visited, which is the height of every
                ' later horizontal main line.
                mainLine = page.Shapes.AddLine(ou.Shape.Pin.X, ou.Shape.Pin.Y, ou.Shape.Pin.X, ou.Shape.Pin.Y - 100 + pageMargin, ReservedLayerKeys.RefrigerantTubing)
                InitLineShape(mainLine)
            Next

            Dim nowBasePoint As SdoPoint

            If _ts.IceThermalStorageUnits.Count > 1 Then
                'メイン位置
                If locType = 0 Then
                    nowBasePoint = New SdoPoint(isRect.X1, ouBottom)
                Else
                    nowBasePoint = New SdoPoint(isRect.X2, ouBottom)
                End If
            Else
                Dim tempIts As IceThermalStorageUnit = _ts.IceThermalStorageUnits.ItemAt(0)
                nowBasePoint = New SdoPoint(tempIts.Shape.Pin.X, ouBottom)
            End If

            '各氷蓄熱ユニットに向かって水平線描画
            Dim locByPinX As New SortedList(Of Double, IceThermalStorageUnit)
            ' The list is sorted by pin X, so index 0 is the leftmost ice unit. Two ice units with
            ' the same pin X make Add throw, because SortedList keys must be unique.
            For Each insu As IceThermalStorageUnit In _ts.IceThermalStorageUnits
                locByPinX.Add(insu.Shape.Pin.X, insu)
            Next

            ' Labels are keyed 1, 2, 3 and so on in the order they are added.
            Dim tempString As String = ""
            Dim textArray As New Dictionary(Of Integer, TextOutputInfo)
            Dim totalHorsePower As Double = _ts.TotalHorsePower
            Dim gasSize As Decimal = 0
            Dim liquidSize As Decimal = 0
            Dim typicalInsu As IceThermalStorageUnit = _ts.IceThermalStorageUnits.Typical
            Dim branchData As Lorvolin.FixedDataObjects.FixedBranch = Nothing

            ' When the system's total horsepower reaches the typical ice unit's border, the
            ' maximum pipe sizes and the second branch key are used; otherwise the minimum sizes
            ' and the first key. For example, with a border of 20, totals of 20 and 24 both take
            ' the Max sizes, and 18 takes the Min sizes. branchData stays Nothing when the key is
            ' not in the fixed branch table, and then no model labels are written.
            If totalHorsePower >= typicalInsu.Master.HPBorder Then
                gasSize = typicalInsu.Master.GasPipeSizeMax
                liquidSize = typicalInsu.Master.LiquidPipeSizeMax
                If Lorvolin.FixedDataObjects.FixedDatas.Branches.Contains(typicalInsu.Master.BranchKey2) Then
                    branchData = Lorvolin.FixedDataObjects.FixedDatas.Branches(typicalInsu.Master.BranchKey2)
                End If
            Else
                '機能的に掛け合わせ号数は選択できないようにする予定だが、内外機のminで再計算
                gasSize = typicalInsu.Master.GasPipeSizeMin
                liquidSize = typicalInsu.Master.LiquidPipeSizeMin
                If Lorvolin.FixedDataObjects.FixedDatas.Branches.Contains(typicalInsu.Master.BranchKey1) Then
                    branchData = Lorvolin.FixedDataObjects.FixedDatas.Branches(typicalInsu.Master.BranchKey1)
                End If
            End If

            '機器毎の分岐メインの台数表記
            If dc Then
                ' Gas main line from the outdoor unit farthest from the ice units to the system's
                ' border edge on the ice unit side, at ouBottom.
                If locType = 0 Then
                    mainLine = page.Shapes.AddLine(ouMostLeft, ouBottom, _ts.BorderRect.X2, ouBottom, ReservedLayerKeys.RefrigerantTubing)
                Else
                    mainLine = page.Shapes.AddLine(ouMostRight, ouBottom, _ts.BorderRect.X1, ouBottom, ReservedLayerKeys.RefrigerantTubing)
                End If
                InitLineShape(mainLine)

                ' With several outdoor units, a branch image marks the outdoor unit nearest the
                ' ice units on the main line.
                If _ts.OutdoorUnits.Count > 1 Then
                    '分岐マーク
                    If locType = 0 Then
                        mainImage = page.Shapes.AddImage(New SdoPoint(ouMostRight, ouBottom), _root.ImageManager.GetImage("branch_right"), ReservedLayerKeys.Branch)
                    Else
                        mainImage = page.Shapes.AddImage(New SdoPoint(ouMostLeft, ouBottom), _root.ImageManager.GetImage("branch_left"), ReservedLayerKeys.Branch)
                    End If
                    InitImageShape(mainImage)
                End If

                '分岐管とその枝管描画
                Dim isMostLeft As Double = Double.MaxValue
                Dim isMostRight As Double = Double.MinValue
                Dim isBottom As Double = 0
                Dim isMainWidth As Double = 50
                ' Each ice unit gets a 50-unit riser downward from its pin and a gas size label to
                ' its right. isBottom keeps the last unit's riser end and serves as the join
                ' height below.
                For Each insu As IceThermalStorageUnit In _ts.IceThermalStorageUnits
                    If insu.Shape.Pin.X < isMostLeft Then isMostLeft = insu.Shape.Pin.X
                    If insu.Shape.Pin.X > isMostRight Then isMostRight = insu.Shape.Pin.X

                    '接続高さ位置
                    isBottom = insu.Shape.Pin.Y - isMainWidth
                    mainLine = page.Shapes.AddLine(insu.Shape.Pin.X, insu.Shape.Pin.Y, insu.Shape.Pin.X, isBottom, ReservedLayerKeys.RefrigerantTubing)
                    InitLineShape(mainLine)

                    tempString = "φ" & gasSize.ToString("0.00")
                    '文字や型式の追加
                    textArray.Add(textArray.Count + 1, New TextOutputInfo(tempString,
                                                                          New SdoPoint(insu.Shape.Pin.X + 10, insu.Shape.Pin.Y - 35),
                                                                          SdoShapePinTypes.CenterBottom))
                Next

                '分岐部位途中の結合線
                If locType = 0 Then
                    ' Joins the risers at isBottom out to the ice region's outer edge, then drops
                    ' vertically from there to the main line at ouBottom.
                    mainLine = page.Shapes.AddLine(isMostRight, isBottom, isRect.X1, isBottom, ReservedLayerKeys.RefrigerantTubing)
                    InitLineShape(mainLine)
                    mainLine = page.Shapes.AddLine(isRect.X1, isBottom, isRect.X1, ouBottom, ReservedLayerKeys.RefrigerantTubing)
                    InitLineShape(mainLine)
                Else
                    mainLine = page.Shapes.AddLine(isMostLeft, isBottom, isRect.X2, isBottom, ReservedLayerKeys.RefrigerantTubing)
                    InitLineShape(mainLine)
                    mainLine = page.Shapes.AddLine(isRect.X2, isBottom, isRect.X2, ouBottom, ReservedLayerKeys.RefrigerantTubing)
                    InitLineShape(mainLine)
                End If

                ' The branch image goes at the ice unit nearest the outdoor units on the join
                ' line, labelled with the branch model when one was found.
                If _ts.IceThermalStorageUnits.Count > 1 Then
                    If locType = 0 Then
                        mainImage = page.Shapes.AddImage(New SdoPoint(isMostLeft, isBottom), _root.ImageManager.GetImage("branch_left"), ReservedLayerKeys.Branch)
                    Else
                        mainImage = page.Shapes.AddImage(New SdoPoint(isMostRight, isBottom), _root.ImageManager.GetImage("branch_right"), ReservedLayerKeys.Branch)
                    End If
                    InitImageShape(mainImage)

                    'ブランチ型式----------
                    If branchData IsNot Nothing Then
                        textArray.Add(textArray.Count + 1, New TextOutputInfo(branchData.ModelName,
                                                                              New SdoPoint(mainImage.Pin.X, mainImage.Pin.Y - 10),
                                                                              SdoShapePinTypes.LeftBottom))
                    End If
                    '--------------------
                End If

                '上の集合部分の図面引出高さ位置のT字
                If locType = 0 Then
                    ' A single ice unit meets the main line with a tee. Several units meet it with
                    ' a branch image facing the same way as the join line.
                    Dim _tsMarginImage As String = ""
                    If _ts.IceThermalStorageUnits.Count = 1 Then
                        _tsMarginImage = "tees_top"
                    Else
                        _tsMarginImage = "branch_left"
                    End If
                    mainImage = page.Shapes.AddImage(New SdoPoint(isRect.X1, ouBottom), _root.ImageManager.GetImage(_tsMarginImage), ReservedLayerKeys.Branch)
                Else
                    Dim _tsMarginImage As String = ""
                    If _ts.IceThermalStorageUnits.Count = 1 Then
                        _tsMarginImage = "tees_top"
                    Else
                        _tsMarginImage = "branch_right"
                    End If
                    mainImage = page.Shapes.AddImage(New SdoPoint(isRect.X2, ouBottom), _root.ImageManager.GetImage(_tsMarginImage), ReservedLayerKeys.Branch)
                End If
                InitImageShape(mainImage)

                ' With one ice unit the tee is labelled with the localized on-site procurement
                ' text; otherwise it shows the branch model name, if any.
                If _ts.IceThermalStorageUnits.Count = 1 Then
                    textArray.Add(textArray.Count + 1, New TextOutputInfo(_root.TextManager.GetText(TextResourceKeys.現地手配),
                                                                          New SdoPoint(mainImage.Pin.X, mainImage.Pin.Y - 10),
                                                                          SdoShapePinTypes.LeftBottom))
                ElseIf branchData IsNot Nothing Then
                    textArray.Add(textArray.Count + 1, New TextOutputInfo(branchData.ModelName,
                                                                          New SdoPoint(mainImage.Pin.X, mainImage.Pin.Y - 10),
                                                                          SdoShapePinTypes.LeftBottom))
                End If
            Else
                '機器毎の分岐メインの台数表記
                If locType = 0 Then
                    ' On the liquid page the main line stops at the ice region's near edge instead
                    ' of at the system border.
                    mainLine = page.Shapes.AddLine(ouMostLeft, ouBottom, isRect.X1, ouBottom, ReservedLayerKeys.RefrigerantTubing)
                Else
                    mainLine = page.Shapes.AddLine(ouMostRight, ouBottom, isRect.X2, ouBottom, ReservedLayerKeys.RefrigerantTubing)
                End If
                InitLineShape(mainLine)

                If _ts.OutdoorUnits.Count > 1 Then
                    '分岐マーク
                    If locType = 0 Then
                        mainImage = page.Shapes.AddImage(New SdoPoint(ouMostRight, ouBottom), _root.ImageManager.GetImage("branch_right"), ReservedLayerKeys.Branch)
                    Else
                        mainImage = page.Shapes.AddImage(New SdoPoint(ouMostLeft, ouBottom), _root.ImageManager.GetImage("branch_left"), ReservedLayerKeys.Branch)
                    End If

                    InitImageShape(mainImage)
                End If

                '分岐管とその枝管描画
                Dim marginFromMain As Double = 0
                ' basePoint walks along ouBottom. It starts at the outdoor region's edge that
                ' faces the ice units and moves to each unit's riser in turn.
                Dim basePoint As New SdoPoint()
                Dim targetPoint As New SdoPoint()
                If locType = 0 Then
                    basePoint = New SdoPoint(ouRect.X2, ouBottom)
                Else
                    basePoint = New SdoPoint(ouRect.X1, ouBottom)
                End If
                '位置定義
                Dim loc1 As Integer = 0
                ' loc1 to loc2 visits the ice units from nearest to farthest from the outdoor
                ' units: ascending X when they are to the right, descending when to the left.
                Dim loc2 As Integer = 0
                Dim loopWay As Integer = 1
                If locType = 0 Then
                    loc1 = 0
                    loc2 = locByPinX.Count - 1
                    loopWay = 1
                Else
                    loc1 = locByPinX.Count - 1
                    loc2 = 0
                    loopWay = -1
                End If
                tempString = "φ" & liquidSize.ToString("0.00")
                ' Each riser sits 10 units on the outdoor side of its unit's pin. For example,
                ' with locType 0, ouRect.X2 = 200 and pins at 300 and 400, the segments are 200 to
                ' 290 and 290 to 390, with risers at 290 and 390.
                For i As Integer = loc1 To loc2 Step loopWay
                    '枝管分の座標
                    targetPoint = New SdoPoint(locByPinX.Keys(i) + (If(locType = 0, -1, 1) * 10), ouBottom)
                    '枝線描画
                    mainLine = page.Shapes.AddLine(basePoint.X, basePoint.Y, targetPoint.X, targetPoint.Y, ReservedLayerKeys.RefrigerantTubing)
                    InitLineShape(mainLine)
                    textArray.Add(textArray.Count + 1, New TextOutputInfo(tempString,
                                                                            New SdoPoint(locByPinX.Values(i).Shape.Pin.X - 20, locByPinX.Values(i).Shape.Pin.Y - 40),
                                                                            SdoShapePinTypes.CenterBottom))

                    'targetPoint位置から上昇している枝管を描画
                    mainLine = page.Shapes.AddLine(targetPoint.X, targetPoint.Y, targetPoint.X, locByPinX.Values(i).Shape.Pin.Y, ReservedLayerKeys.RefrigerantTubing)
                    InitLineShape(mainLine)

                    ' Only the first riser visited gets a branch image and model label, and only
                    ' when several ice units exist.
                    If i = loc1 And _ts.IceThermalStorageUnits.Count > 1 Then
                        mainImage = page.Shapes.AddImage(targetPoint, _root.ImageManager.GetImage(If(locType = 0, "branch_left", "branch_right")), ReservedLayerKeys.Branch)
                        InitImageShape(mainImage)
                        'ブランチ型式----------
                        If branchData IsNot Nothing Then
                            textArray.Add(textArray.Count + 1, New TextOutputInfo(branchData.ModelName,
                                                                                  New SdoPoint(mainImage.Pin.X, mainImage.Pin.Y - 10),
                                                                                  SdoShapePinTypes.LeftBottom))
                        End If
                        '--------------------
                    End If

                    ' The next segment starts where this riser stands, so the segments chain
                    ' without overlap.
                    basePoint = targetPoint
                Next

                ' The second pipe runs 10 units below ouBottom when there are several ice units,
                ' and on ouBottom itself for a single unit.
                If _ts.IceThermalStorageUnits.Count = 1 Then
                    marginFromMain = ouBottom
                Else
                    marginFromMain = ouBottom - 10
                End If
                '液管図面引き出し
                basePoint = New SdoPoint(If(locType = 0, page.PaperSize.Width, 0), marginFromMain)
                ' The second pipe starts at the page edge on the side away from the outdoor units
                ' (paper width for locType 0, else 0). It visits the ice units from farthest to
                ' nearest, with risers 10 units on the far side of each pin.
                loc1 = If(locType = 1, 0, locByPinX.Count - 1)
                loc2 = If(locType = 1, locByPinX.Count - 1, 0)
                loopWay = If(locType = 1, 1, -1)
                ' With the example pins 300 and 400 and locType 0, the second pipe draws paper
                ' width to 410, then 410 to 310, with risers at 410 and 310.
                For i As Integer = loc1 To loc2 Step loopWay
                    '枝管分の座標
                    targetPoint = New SdoPoint(locByPinX.Keys(i) + (If(locType = 1, -1, 1) * 10), marginFromMain)
                    '枝線描画
                    mainLine = page.Shapes.AddLine(basePoint.X, basePoint.Y, targetPoint.X, targetPoint.Y, ReservedLayerKeys.RefrigerantTubing)
                    InitLineShape(mainLine)

                    ' Every riser except the farthest crosses the first pipe at ouBottom. It is
                    ' split from ouBottom-5 to ouBottom+5 so the crossing shows as a gap. The
                    ' farthest riser lies beyond the first pipe's end and is drawn whole.
                    If i <> loc1 Then
                        'targetPoint位置から上昇している枝管を描画
                        mainLine = page.Shapes.AddLine(targetPoint.X, targetPoint.Y, targetPoint.X, ouBottom - 5, ReservedLayerKeys.RefrigerantTubing)
                        InitLineShape(mainLine)

                        mainLine = page.Shapes.AddLine(targetPoint.X, ouBottom + 5, targetPoint.X, locByPinX.Values(i).Shape.Pin.Y, ReservedLayerKeys.RefrigerantTubing)
                        InitLineShape(mainLine)
                    Else
                        'targetPoint位置から上昇している枝管を描画
                        mainLine = page.Shapes.AddLine(targetPoint.X, targetPoint.Y, targetPoint.X, locByPinX.Values(i).Shape.Pin.Y, ReservedLayerKeys.RefrigerantTubing)
                        InitLineShape(mainLine)
                    End If
                    textArray.Add(textArray.Count + 1, New TextOutputInfo(tempString,
                                                                            New SdoPoint(locByPinX.Values(i).Shape.Pin.X + 20, locByPinX.Values(i).Shape.Pin.Y - 40),
                                                                            SdoShapePinTypes.CenterBottom))
                    ' As in the first loop, the branch image marks only the first riser visited
                    ' and only for several ice units.
                    If i = loc1 And _ts.IceThermalStorageUnits.Count > 1 Then
                        mainImage = page.Shapes.AddImage(targetPoint, _root.ImageManager.GetImage(If(locType = 1, "branch_left", "branch_right")), ReservedLayerKeys.Branch)
                        InitImageShape(mainImage)
                        'ブランチ型式----------
                        If branchData IsNot Nothing Then
                            textArray.Add(textArray.Count + 1, New TextOutputInfo(branchData.ModelName,
                                                                                  New SdoPoint(mainImage.Pin.X, mainImage.Pin.Y - 10),
                                                                                  SdoShapePinTypes.LeftBottom))
                        End If
                        '--------------------
                    End If
                    basePoint = targetPoint
                Next
            End If

            ' Labels become text shapes on the information layer in key order. Empty strings, such
            ' as a branch model with no name, are skipped.
            For Each ta As TextOutputInfo In textArray.Values
                If ta.Text.Length > 0 Then
                    Dim outputText As SdoTextShape = page.Shapes.AddText(ta.Point.X, ta.Point.Y, ta.Text, ReservedLayerKeys.Information)
                    outputText.PinType = ta.PinType
                    outputText.TextFontName = _root.RootRunArgs.InformationFontName
                    outputText.TextFontHeight = CType(_root.RootRunArgs.NormalTextBaseHeight, Short)
                    outputText.Refresh()
                End If
            Next

            ' Runs only when something was drawn; for the internal connection type,
            ' CreateTubeDetail leaves the page untouched.
            wrapper.CollectShapeOrder(page.Shapes)
        End If
    End Sub

#Region "Sdo描画 初期化"
    ''' <summary>
    ''' Every pipe segment drawn by CreateTubeDetail shares this width and refrigerant tube color.
    ''' </summary>
    Private Sub InitLineShape(ByVal line As SdoShape)
        line.LineWidth = 3
        line.LineColor = SpgDrawingConfig.RefrigerantTube_2way
    End Sub
    ''' <summary>
    ''' The images are fixed at 15 by 15 and pinned at the top-left, so the point given to AddImage
    ''' becomes the image's top-left corner.
    ''' </summary>
    Private Sub InitImageShape(ByVal img As SdoImageShape)
        img.Width = 15
        img.Height = 15
        img.PinType = SdoShapePinTypes.LeftTop
        img.Refresh()
    End Sub
#End Region


#Region "SdoCanvas"
    ''' <summary>
    ''' ダイアログに配置された対象のControlへSdoWrapper/Pageを組み込みます
    ''' </summary>
    Private Sub InitializeSdoCanvas(ByRef sdoWrapper As TubingDetailDialogSdoWrapper, ByRef page As SdoPage, ByVal container As Panel)
        ' The parameters are ByRef, so the new wrapper and page are stored straight into the
        ' caller's fields; the constructor relies on this before it calls CreateTubeDetail.
        sdoWrapper = New TubingDetailDialogSdoWrapper(_root)
        sdoWrapper.BlockCount = _ts.CanvasBlockCount
        page = sdoWrapper.AddSdoPage(container)
        page.Activate()
        sdoWrapper.RefreshDrawArea(page)
        page.ZoomAll()
        page.Draw()

        '全てのレイヤーを非表示にする
        For Each lay As SdoLayer In page.Layers
            ' The layers present on the new page are hidden and excluded from point search, so
            ' they neither show nor respond to clicks.
            lay.Enabled = False
            lay.PointSearch = False
        Next
        'スクロールバーの非表示
        page.WindowScrollbarVisible = False
        'AutoScrollをFalse
        page.AutoScroll = False
        '図形のコピー
        With page.Shapes
            ' Only some shapes of the system's main page are copied. Text is copied just on the
            ' listed layer keys. Other shapes are copied by the object type read from their tag:
            ' connected equipment always, branch pipes never, and anything else only on the group
            ' control wire or balance tube layers.
            For Each sp As SdoShape In _ts.SdoPage.Shapes
                Dim jointFlg As Boolean = False
                If sp.ShapeType = SdoShapeTypes.テキスト Then
                    '分岐関連の文字には関しては、コピーする
                    Select Case sp.LayerKey
                        Case 15, 100, 258, 263
                            jointFlg = True
                        Case Else
                            'do nothing
                    End Select
                Else
                    Select Case PpgGlobalModule.GetObjectType(sp.Tag)
                        '接続機器はコピーする
                        Case PpgGlobalModule.ObjectTypeKeys.室外機, _
                             PpgGlobalModule.ObjectTypeKeys.室内機, _
                             PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット, _
                             PpgGlobalModule.ObjectTypeKeys.トリプル, PpgGlobalModule.ObjectTypeKeys.ヘッダー, _
                             PpgGlobalModule.ObjectTypeKeys.電磁弁, PpgGlobalModule.ObjectTypeKeys.集合電磁弁, _
                             PpgGlobalModule.ObjectTypeKeys.ボールバルブ, PpgGlobalModule.ObjectTypeKeys.ガス管弁キット, _
                             PpgGlobalModule.ObjectTypeKeys.電動弁, PpgGlobalModule.ObjectTypeKeys.レデューサー
                            jointFlg = True
                        Case PpgGlobalModule.ObjectTypeKeys.分岐菅
                            '分岐管使用しないためコピーしない
                        Case Else
                            '分岐関連の線にも、電気配線関連の線が含まれているため、ここでコピー対象に追加する.
                            If sp.LayerKey = ReservedLayerKeys.GroupControlWire OrElse
                               sp.LayerKey = ReservedLayerKeys.DrawingCaptureBalanceTube OrElse
                               sp.LayerKey = ReservedLayerKeys.DrawingSchematicBalanceTube Then
                                jointFlg = True
                            End If
                    End Select
                End If

                If jointFlg Then
                    'shapeコピー
                    Dim copiedSp As SdoShape = .Add(sp.ShapeType, -1, -1)
                    ' The copy is created empty with the source shape's type, then takes its data
                    ' through Import; its color is left as imported.
                    copiedSp.Import(sp)
                    '色変更は行わない
                    copiedSp.Refresh()
                End If
            Next
        End With

    End Sub


    ''' <summary>
    ''' メインパネルのサイズが変わったとき
    ''' </summary>
    Private Sub mainPanel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles mainPanel.Resize

        ' Splits the main panel height between the two panes, leaving a 3-pixel gap. For example,
        ' a height of 403 gives (403 - 3) \ 2 = 200 per pane, and the liquid pane starts 3 pixels
        ' below the gas pane's bottom.
        Dim subPanelHeight As Integer = (mainPanel.Size.Height - 3) \ 2

        gasPanePanel.Height = subPanelHeight
        liquidPanePanel.Height = subPanelHeight
        liquidPanePanel.Top = gasPanePanel.Bottom + 3

        RefreshGraphics()

    End Sub

    ''' <summary>
    ''' The null checks skip any page that InitializeSdoCanvas has not created yet. Re-zooming to
    ''' _activeRect keeps the same units filling the new pane size.
    ''' </summary>
    Private Sub RefreshGraphics()
        If _gasPage IsNot Nothing Then
            _gasPage.ZoomArea(_activeRect)
            _gasPage.Draw()
        End If
        If _liquidPage IsNot Nothing Then
            _liquidPage.ZoomArea(_activeRect)
            _liquidPage.Draw()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Load may change the form size after the constructor's zoom, so the first activation zooms
    ''' once more. Later activations leave the view alone.
    ''' </summary>
    Private Sub tubingDetailDialog_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        If _firstActivate Then
            _firstActivate = False
            RefreshGraphics()
        End If
    End Sub

    Private Sub tubingDetailDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        _root.AppConfig.SetFormBounds(Me)
    End Sub

    ''' <summary>
    ''' Restores the saved size and location, then lets the configuration keep the form within the
    ''' screen.
    ''' </summary>
    Private Sub tubingDetailDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Size = _root.AppConfig.GetFormSize(Me)
        Me.Location = _root.AppConfig.GetFormLocation(Me)
        _root.AppConfig.SetFormPosInScreen(Me)
    End Sub


#Region "ControlEvents"
    Private Sub closeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles closeButton.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Cancelling mouse zoom keeps both pages at the _activeRect view that RefreshGraphics sets.
    ''' </summary>
    Private Sub OnSdoPage_MouseZoom(sender As Object, e As SdoCancelMouseEventArgs) Handles _gasPage.MouseZoom, _liquidPage.MouseZoom
        e.Cancel = True
    End Sub
#End Region

#Region "フォームサイズ"
    ''' <summary>
    ''' Does nothing in the designer. Otherwise it records the designed size before a resizable form
    ''' takes its configured size and is kept on screen.
    ''' </summary>
    Public Sub InitializeForm()

        'ダイアログの初期化

        If Me.DesignMode Then
            Exit Sub
        End If

        _saveSize = New Size(Me.Size.Width, Me.Size.Height)

        If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
            Me.Size = _root.AppConfig.GetFormSize(Me)
            _root.AppConfig.SetFormPosInScreen(Me)
        End If
    End Sub

    ''' <summary>
    ''' Applies the designed size as the minimum and resets the main window cursor that the
    ''' constructor set to wait.
    ''' </summary>
    Private Sub this_Load(sender As Object, e As System.EventArgs)
        'Loadイベントの発生
        If Me.DesignMode Then Exit Sub

        Me.MinimumSize = _saveSize
        _root.MainWindow.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Saves the bounds only for resizable border styles; the Handles-wired FormClosed handler
    ''' saves them regardless.
    ''' </summary>
    Private Sub this_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        'FormClosedイベントの発生

        If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
            _root.AppConfig.SetFormBounds(Me)
        End If
    End Sub

#End Region


#Region "初期化処理をここに記述する場合"
    ''' <summary>
    ''' 初期化処理をここに記述する場合
    ''' </summary>
    Public Function InitializeOfDialog() As Boolean
        If Me.DesignMode Then
            Return False
        End If

        ' Passing Nothing makes the overload fall back to the active document.
        Return InitializeOfDialog(Nothing)
    End Function

    ''' <summary>
    ''' 初期化処理をここに記述する場合
    ''' </summary>
    ''' <param name="document"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function InitializeOfDialog(ByVal document As Document) As Boolean

        'Dialogに必要な部分はここに記述する
        If Me.DesignMode Then
            Return False
        End If

        'Dialogに必要な部分はここに記述する
        Dim retValue As Boolean = False

        ' Returns False without changes in the designer or when the root has no main window.
        ' Otherwise it starts a wait cursor, stores the given or active document and fixes the
        ' current size as the minimum.
        If _root.MainWindow IsNot Nothing Then
            _root.BeginWaitCursor()
            _document = document
            If _document Is Nothing Then
                _document = _root.ActiveDocument
            End If
            Me.MinimumSize = Me.Size
            retValue = True
        End If

        Return retValue
    End Function
#End Region

End Class
End Namespace
