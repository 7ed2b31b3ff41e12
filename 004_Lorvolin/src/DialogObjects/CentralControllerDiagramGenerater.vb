' Lays out a centralized-control system diagram on an SdoPage from a tree of
' CentralizedControllerNode objects. Generate stores the target page, picks one layout routine by
' the top node's type, and then grows the canvas if shapes ended up outside it. Each layout
' routine places the top controller image and uses AddTerminals to draw labelled terminal boxes
' and record their connection points in the image's Tag. It then joins adapters and links to those
' points with ConnectLine polylines. SetLinkObject stacks the systems and devices under each link
' downward and passes the row position, the last line end and a pulse-meter tally back by
' reference, so AddPulseMeter can label the parent afterwards. Y grows upward: a unit's top edge
' is Pin.Y + Height / 2, and drawing starts in the top 200-unit block of the canvas.
Imports System.Drawing.Drawing2D
Imports Belnedex.DrawingObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects

Namespace DialogObjects
    ''' <summary>
    ''' _page, _imageManager and _root are read by every drawing helper, and BlockCount sizes both
    ''' the starting block and the canvas check; no other state is carried between the layout steps.
    ''' </summary>
    Public Class CentralControllerDiagramGenerater : Implements IDisposable

#Region "定数宣言"

        ' リンク図形の基本間隔
        Private Const Link_Interval As Integer = 5

        ' 端子の高さ
        Private Const Terminal_Height As Integer = 10

        ' 端子の幅
        Private Const Terminal_Width As Integer = 15

        ' 機器（メイン制御）の幅
        Private Const ControllerWidth As Integer = 100

        ' 機器（メイン制御）の高さ
        Private Const ControllerHeight As Integer = 100

        ' テキストの枠の下マージン
        Private Const TextRectRegionOffset As Integer = 2

        ' 制御機器の画像
        Private Enum ImageTypes
            ''' <summary>
            ''' Read only by InitUnitImage to pick the target box: PAims, Adaptor and RemoteStation
            ''' fit into 150 units, and every other value fits into 100.
            ''' </summary>
            PAims = 0
            Intelligent
            System
            SmartCloud
            ThirdParty
            RemoteStation
            Adaptor
            Controler
        End Enum

        Private Enum TerminalTypes
            ''' <summary>
            ''' Link1 has to stay directly before Link2, TopTerminal and BottomTerminal, because the
            ''' key for the n-th link is computed as Link1 + n; a third or fourth link therefore
            ''' lands on the TopTerminal or BottomTerminal key.
            ''' </summary>
            None = -1
            USB
            RS485
            Link1
            Link2
            TopTerminal
            BottomTerminal
        End Enum

        Private Enum LinkPosition
            Left
            Right
        End Enum

#End Region

#Region " メンバ変数 "

        ' 制御機器データ管理クラス
        Private _controllers As CentralizedControllerNodes = Nothing

        ' アプリケーションルートオブジェクト
        Private _root As Root = Nothing

        ' システムから参照するページオブジェクト
        Private _page As SdoPage = Nothing

        ''' <summary>
        ''' Source of every bitmap; each node's ImageFileName is looked up through GetImage.
        ''' </summary>
        Private _imageManager As ImageManager = Nothing

        ''' <summary>
        ''' Number of 200-unit blocks along each side of the canvas. The layout methods put the top
        ''' controller in the block whose bottom is at (BlockCount - 1) * 200, and SetCanvasSize
        ''' treats 200 * BlockCount as the right edge.
        ''' </summary>
        Private _BlockCount As Integer = 20

        ''' <summary>
        ''' 図面枚数(200mm)
        ''' </summary>
        Public Property BlockCount() As Integer
            Get
                Return _BlockCount
            End Get
            Set(value As Integer)
                _BlockCount = value
            End Set
        End Property

        ''' <summary>
        ''' Connection points of one unit's terminals, keyed by terminal kind. AddTerminals stores
        ''' an instance in the unit shape's Tag, and the layout methods read points back by casting
        ''' that Tag. Looking up a key that AddTerminals did not add raises KeyNotFoundException at
        ''' that point.
        ''' </summary>
        Private Class TerminalInformation
            Public Terminals As Dictionary(Of TerminalTypes, SdoPoint) = Nothing
            Public Sub New()
                Me.Terminals = New Dictionary(Of TerminalTypes, SdoPoint)
            End Sub
        End Class

#End Region

#Region "コンストラクタ"

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        Public Sub New(ByVal controllers As CentralizedControllerNodes, imageManager As ImageManager, root As Root)
            ' The controller list and the image manager are only held by reference; the page is
            ' not known until Generate is called.
            _controllers = controllers
            _imageManager = imageManager
            _root = root
        End Sub

#End Region

#Region "関数「Generate」"
        ''' <summary>
        ''' Returns True on every shown path, because each layout routine returns True, so failures
        ''' only surface as exceptions. Top nodes of type CA, PA_OP, Link or EmergencyShutdown, or
        ''' any unlisted type, draw nothing, but the canvas check still runs.
        ''' </summary>
        Public Function Generate(page As SdoPage, topController As CentralizedControllerNode) As Boolean
            Dim ret = True
            ' _page is assigned only here, and every helper draws on it, so the public
            ' Generate…_Diagram methods depend on Generate having run first on this instance.
            _page = page
            Select Case topController.Type
                Case CentralControllerNodeTypes.PA '010 P_AIMS
                    ret = GenerateP_AIMS_Diagram(topController)
                Case CentralControllerNodeTypes.IC '020 Intelligent Controller
                    ret = GenerateIntelligentController_Diagram(topController)
                Case CentralControllerNodeTypes.SC '030 System Controller
                    ret = GenerateSystemController_Diagram(topController)
                Case CentralControllerNodeTypes.CloudController '040 Cloud Controller
                    ret = GenerateCloudController_Diagram(topController)
                Case CentralControllerNodeTypes.ThirdParty '060 ThridParty(BACnet)
                    ret = GenerateThirdPartyExternalController_Diagram(topController)
                Case CentralControllerNodeTypes.RemoteStation '50 リモートステーション
                    ret = GenerateRemoteStation_Diagram(topController)
                Case CentralControllerNodeTypes.CA
                    ' 無し
                Case CentralControllerNodeTypes.PA_OP
                    ' 無し
                Case CentralControllerNodeTypes.Link
                    '無し
                Case CentralControllerNodeTypes.EmergencyShutdown
                    ' 無し
            End Select
            ' Runs after layout because it scans the finished shape collection for pins that fell
            ' below y = 0 or to the right of the canvas.
            SetCanvasSize()
            Return ret
        End Function

        ''' <summary>
        ''' Fits an image shape into the target box for its type while keeping the bitmap's aspect
        ''' ratio: the longer side takes the target length. For example, a 300 x 150 bitmap with
        ''' ImageTypes.PAims becomes 150 wide and 150 * (150 / 300) = 75 high. A square bitmap
        ''' simply takes the target width and height. The pin is not set here, so callers that need
        ''' a fixed position assign Pin again afterwards.
        ''' </summary>
        Private Sub InitUnitImage(imageShape As SdoImageShape, imagetype As ImageTypes)
            Dim imageWidth As Double = 0
            Dim imageHeight As Double = 0
            Select Case imagetype
                Case ImageTypes.PAims
                    imageWidth = 150
                    imageHeight = 150
                Case ImageTypes.Intelligent
                    imageWidth = 100
                    imageHeight = 100
                Case ImageTypes.Controler : imageWidth = 100 : imageHeight = 100
                Case ImageTypes.System : imageWidth = 100 : imageHeight = 100
                Case ImageTypes.SmartCloud : imageWidth = 100 : imageHeight = 100
                Case ImageTypes.ThirdParty : imageWidth = 100 : imageHeight = 100
                Case ImageTypes.Adaptor
                    imageWidth = 150
                    imageHeight = 150
                Case ImageTypes.RemoteStation
                    imageWidth = 150
                    imageHeight = 150
            End Select

            ' In the non-square case, the larger of ImageWidth and ImageHeight decides which side
            ' is set to the target, and the other side follows the ratio.
            If imageShape.ImageWidth <> imageShape.ImageHeight Then
                If imageShape.ImageWidth > imageShape.ImageHeight Then
                    imageShape.Width = imageWidth
                    imageShape.Height = imageShape.Width * (imageShape.ImageHeight / imageShape.ImageWidth)
                Else
                    imageShape.Height = imageHeight
                    imageShape.Width = imageShape.Height * (imageShape.ImageWidth / imageShape.ImageHeight)
                End If
            Else
                imageShape.Width = imageWidth
                imageShape.Height = imageHeight
            End If
        End Sub

        ''' <summary>
        ''' Adds a text shape on the Information layer and, when rectRegion is True, a green-framed
        ''' white rectangle behind it. The rectangle is kept in the text's Tag. AddTerminals and the
        ''' P-AIMS converter cast that Tag to SdoRectangleShape, so they have to pass rectRegion
        ''' True.
        ''' </summary>
        Private Function AddTextShape(pin As SdoPoint, textHeight As Integer, text As String, Optional ByVal hAlign As SdoTextHAlignTypes = SdoTextHAlignTypes.中央揃え, Optional ByVal vAlign As SdoTextVAlignTypes = SdoTextVAlignTypes.中央揃え, Optional ByVal pinType As SdoShapePinTypes = SdoShapePinTypes.CenterMiddle, Optional ByVal margin As Integer = 0, Optional ByVal rectRegion As Boolean = True) As SdoTextShape
            Dim textShape As SdoTextShape = Nothing
            textShape = _page.Shapes.AddText(pin, text, PpgGlobalModule.ReservedLayerKeys.Information)
            textShape.TextHAligin = hAlign
            textShape.TextVAligin = vAlign
            textShape.PinType = pinType
            textShape.TextFontHeight = textHeight
            textShape.TextMarginTop = margin
            textShape.TextMarginLeft = margin
            textShape.TextMarginBottom = margin
            textShape.TextMarginRight = margin
            ' Refresh has to run before the rectangle is built, because the rectangle is sized
            ' from the text's RectRegion.
            textShape.Refresh()
            If rectRegion Then
                ' The box spans the text, with Y1 as the bottom and the top raised
                ' TextRectRegionOffset (2 units) above the text's top edge Y2.
                Dim rectStartPt As New SdoPoint(textShape.RectRegion.X1, textShape.RectRegion.Y2 + TextRectRegionOffset)
                Dim rectEndPt As New SdoPoint(textShape.RectRegion.X2, textShape.RectRegion.Y1)
                Dim rect As SdoRectangleShape = _page.Shapes.AddRectangle(rectStartPt, rectEndPt, PpgGlobalModule.ReservedLayerKeys.Information)
                rect.LineDraw = True
                rect.LineColor = Color.Green
                rect.FillDraw = True
                rect.FillColor = Color.White
                rect.Refresh()
                textShape.Tag = rect
            End If
            textShape.ZOrder(0)
            Return textShape
        End Function

        ''' <summary>
        ''' 機器の周りに端子を追加
        ''' </summary>
        ''' <param name="unitShape">機器のシェイプオブジェクト</param>
        ''' <param name="LinkList">「リンク」のアドレス延長IDリスト</param>
        Private Sub AddTerminals(unitShape As SdoImageShape, Optional LinkList As List(Of Integer) = Nothing, Optional ByVal needRS485 As Boolean = False, Optional ByVal needUSB As Boolean = False, Optional terminalChar As List(Of String) = Nothing, Optional ByVal needIOController As Boolean = False)
            ' Draws terminal labels around a unit image and records one connection point per
            ' terminal kind in unitShape.Tag, replacing whatever the Tag held. RS485 goes on the
            ' top centre, USB on the right centre, link labels near the bottom, and the
            ' IO-controller pairs on the top and bottom edges. The Tag is assigned even when no
            ' terminal is requested, which leaves an empty dictionary there. Callers look up only
            ' the kinds they asked for, so the flags and the later lookups have to match.
            Dim textShape As SdoTextShape = Nothing
            Dim textHeight As Integer = Terminal_Height
            Dim terminals As New TerminalInformation

            ' 機器の周りに端子を設定

            If needRS485 Then
                ' 機器のTop Center位置
                Dim pinTop As SdoPoint
                pinTop = unitShape.Pin
                ' Offsetting by half the height gives the unit's top-centre point, where the RS485
                ' label is centred.
                pinTop.Offset(0, unitShape.Height / 2)

                ' 端子RS485 の作成
                textShape = AddTextShape(pinTop, textHeight, "RS485", SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.CenterMiddle, margin:=2, rectRegion:=True)
                textShape.Refresh()

                ' The RS485 connection point is the top edge of the label's box, straight above
                ' the unit centre, so lines arriving from above stop at the box and not at the
                ' unit.
                terminals.Terminals.Add(TerminalTypes.RS485, New SdoPoint(pinTop.X, CType(textShape.Tag, SdoRectangleShape).RectRegion.Y2))
            End If

            If needUSB Then
                ' 機器のRight Center位置
                Dim pinRight As SdoPoint
                pinRight = unitShape.Pin
                pinRight.Offset(unitShape.Width / 2, 0)

                ' 端子USB の作成
                textShape = AddTextShape(pinRight, textHeight, "USB", SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.RightMiddle, margin:=2, rectRegion:=True)
                ' The label is first right-anchored on the unit's right edge; its pin is then
                ' switched to CenterMiddle and set half a label width left of its previous X.
                textShape.PinType = SdoShapePinTypes.CenterMiddle
                textShape.Pin = New SdoPoint(textShape.Pin.X - textShape.Width / 2, textShape.Pin.Y)
                textShape.Refresh()

                ' Unlike RS485, the USB connection point is the unit's right-centre point itself,
                ' not a point on the label box.
                terminals.Terminals.Add(TerminalTypes.USB, pinRight)
            End If

            ' With exactly one link and no prefix list, a bare U1/U2 pair is drawn; otherwise each
            ' link gets a "Link<n>" box with a two-label pair under it. An empty list takes the
            ' second branch with no iterations, so no Link keys are added.
            If LinkList IsNot Nothing Then
                'linkDeviceの追加（新しい仕組)
                Dim termX As Double
                Dim termY As Double
                Dim linkText As New List(Of SdoTextShape)

                If LinkList.Count = 1 AndAlso terminalChar Is Nothing Then

                    ' The pair starts 120 units left of the unit centre (-200 + 80) and 10 units
                    ' above the unit's bottom edge.
                    termX = unitShape.Pin.X - 200 + 80
                    termY = unitShape.RectRegion.Y1 + 10
                    Dim pinLeft As New SdoPoint(termX, termY)

                    For num As Integer = 1 To 2
                        pinLeft = New SdoPoint(termX, termY)
                        textShape = AddTextShape(pinLeft, textHeight, "U" + num.ToString, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.CenterMiddle, margin:=2, rectRegion:=True)
                        textShape.Refresh()
                        Dim tmpRect As SdoRectangleShape = CType(textShape.Tag, SdoRectangleShape)

                        tmpRect.Pin = New SdoPoint(textShape.Pin.X, textShape.Pin.Y)
                        tmpRect.Refresh()
                        textShape.Refresh()

                        ' Each next label starts one box width further right, so U1 and U2 abut.
                        ' Example: a 20-wide U1 box centred at X - 120 puts U2 centred at X - 100.
                        termX = termX + tmpRect.Width
                    Next
                    ' Recorded after the loop, so the point is the bottom-left corner of the U2
                    ' box, the last one drawn; this becomes the Link1 point.
                    terminals.Terminals.Add(TerminalTypes.Link1, New SdoPoint(CType(textShape.Tag, SdoRectangleShape).RectRegion.X1, CType(textShape.Tag, SdoRectangleShape).RectRegion.Y1))
                    termX = unitShape.Pin.X + 80
                    termY = unitShape.RectRegion.Y1 + 20
                Else
                    ' The first link label is centred on X - 120, 60 units below the unit centre
                    ' (-100 + 40).
                    termX = unitShape.Pin.X - 200 + 80
                    termY = unitShape.Pin.Y - 100 + 40
                    Dim pinLeft As SdoPoint
                    'linkDeviceの追加（旧処理を使用）
                    For listCount As Integer = 0 To LinkList.Count - 1
                        pinLeft = New SdoPoint(termX, termY)
                        Dim linkShape As SdoTextShape = AddTextShape(pinLeft, textHeight, "Link" & LinkList(listCount).ToString, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.CenterMiddle, margin:=2, rectRegion:=True)
                        ' Shifting right by half the width turns termX into the label's left edge
                        ' instead of its centre. The backing box is moved along with it because it
                        ' was built around the old position.
                        linkShape.Pin = New SdoPoint(linkShape.Pin.X + linkShape.Width / 2, linkShape.Pin.Y)
                        Dim tmpRect As SdoRectangleShape = CType(linkShape.Tag, SdoRectangleShape)
                        tmpRect.Pin = New SdoPoint(linkShape.Pin.X, tmpRect.Pin.Y)
                        tmpRect.Refresh()
                        linkShape.Refresh()
                        Dim textWidth As Double = 0
                        linkText = New List(Of SdoTextShape)

                        'text1,2
                        Dim textPin As SdoPoint = linkShape.Pin
                        ' The two sub-labels start 7.5 units on either side of the link box's left
                        ' edge, 15 apart. Their final places are set again in the loop below, so
                        ' these positions only serve to create and size them.
                        termX = linkShape.Pin.X - linkShape.Width / 2 - 7.5
                        termY = tmpRect.RectRegion.Y1
                        For num As Integer = 1 To 2
                            pinLeft = New SdoPoint(termX, termY)
                            If terminalChar Is Nothing Then
                                textShape = AddTextShape(pinLeft, textHeight, "U" + num.ToString, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.CenterMiddle, margin:=2, rectRegion:=True)
                            Else
                                ' Prefixes are indexed by link position, so terminalChar needs at
                                ' least one entry per link; the ThirdParty layout supplies "A" and
                                ' at most one more.
                                textShape = AddTextShape(pinLeft, textHeight, terminalChar(listCount) + num.ToString, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.CenterMiddle, margin:=2, rectRegion:=True)
                            End If

                            Dim tmpRect1 As SdoRectangleShape = CType(textShape.Tag, SdoRectangleShape)
                            textShape.Pin = tmpRect1.Pin
                            textShape.Refresh()
                            termX = termX + 15
                            ' textWidth sums both sub-label box widths and later becomes the link
                            ' box's width, so the link box is exactly as wide as the pair under
                            ' it.
                            textWidth = textWidth + tmpRect1.Width
                            linkText.Add(textShape)
                        Next

                        ' Every link after the first starts at X + 80, 60 below the centre; with
                        ' three or more links, the later ones all start at that same spot.
                        termX = unitShape.Pin.X + 80
                        termY = unitShape.Pin.Y - 100 + 40

                        CType(linkShape.Tag, SdoRectangleShape).Width = textWidth
                        CType(linkShape.Tag, SdoRectangleShape).Refresh()

                        'Setting to reset the Pin
                        For l As Integer = 0 To 1
                            ' U1 is aligned to the link box's left edge and U2 to its right edge,
                            ' both hanging half their own height below the box bottom Y1. Example:
                            ' a link box from 100 to 140 with 20-wide sub-boxes puts U1 centred at
                            ' 110 and U2 at 130.
                            If l = 0 Then
                                'left hand side of the text (U1)
                                CType(linkText(l).Tag, SdoRectangleShape).Pin = New SdoPoint(tmpRect.RectRegion.X1 + CType(linkText(l).Tag, SdoRectangleShape).Width / 2, _
                                                                                             tmpRect.RectRegion.Y1 - CType(linkText(l).Tag, SdoRectangleShape).Height / 2)
                            Else
                                'right hand side of the text(U2)
                                CType(linkText(l).Tag, SdoRectangleShape).Pin = New SdoPoint(tmpRect.RectRegion.X2 - CType(linkText(l).Tag, SdoRectangleShape).Width / 2, _
                                                                                             tmpRect.RectRegion.Y1 - CType(linkText(l).Tag, SdoRectangleShape).Height / 2)

                            End If
                            CType(linkText(l).Tag, SdoRectangleShape).Refresh()
                            linkText(l).Pin = CType(linkText(l).Tag, SdoRectangleShape).Pin
                            linkText(l).Refresh()
                        Next

                        ' Key Link1 + listCount; the point sits centred under the link label, at
                        ' the bottom of the last sub-label's box (Pin.Y - Height / 2).
                        terminals.Terminals.Add(CType(TerminalTypes.Link1 + listCount, TerminalTypes), New SdoPoint(linkShape.Pin.X, CType(textShape.Tag, SdoRectangleShape).Pin.Y - CType(textShape.Tag, SdoRectangleShape).Height / 2))
                    Next
                    termX = unitShape.RectRegion.X2
                End If

            End If

            ' IO-controller terminals: a "1"/"2" pair 10 units inside the top edge and a "U1"/"U2"
            ' pair 10 units inside the bottom edge, each pair split around the unit's vertical
            ' centre line.
            If needIOController Then
                For num As Integer = 0 To 1
                    Dim pinTop As SdoPoint
                    pinTop = unitShape.Pin
                    pinTop.Offset(0, unitShape.Height / 2 - 10)

                    textShape = AddTextShape(pinTop, textHeight, (num + 1).ToString, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.CenterMiddle, margin:=2, rectRegion:=True)
                    Dim textRect As SdoRectangleShape = CType(textShape.Tag, SdoRectangleShape)

                    If num = 0 Then
                        ' Each box is created centred on the unit. Moving the first left and the
                        ' second right by half their own width makes them meet at the centre line;
                        ' for example, 12-wide boxes at X = 500 end up centred at 494 and 506. The
                        ' text is then re-pinned onto its box.
                        textRect.Pin = New SdoPoint(textRect.Pin.X - textRect.Width / 2, textRect.Pin.Y)
                    Else
                        textRect.Pin = New SdoPoint(textRect.Pin.X + textRect.Width / 2, textRect.Pin.Y)
                    End If
                    textRect.Refresh()
                    textShape.Pin = textRect.Pin
                    textShape.Refresh()
                Next
                ' TopTerminal uses the unit's centre X and the top edge of the last "2" box.
                terminals.Terminals.Add(TerminalTypes.TopTerminal, New SdoPoint(unitShape.Pin.X, CType(textShape.Tag, SdoRectangleShape).RectRegion.Y2))

                For num As Integer = 0 To 1
                    Dim pinTop As SdoPoint
                    pinTop = unitShape.Pin
                    ' Half the height below the centre plus 10 puts the lower pair 10 units inside
                    ' the bottom edge.
                    pinTop.Offset(0, unitShape.Height / 2 * -1 + 10)

                    textShape = AddTextShape(pinTop, textHeight, "U" + (num + 1).ToString, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.CenterMiddle, margin:=2, rectRegion:=True)
                    Dim textRect As SdoRectangleShape = CType(textShape.Tag, SdoRectangleShape)

                    If num = 0 Then
                        textRect.Pin = New SdoPoint(textRect.Pin.X - textRect.Width / 2, textRect.Pin.Y)
                    Else
                        textRect.Pin = New SdoPoint(textRect.Pin.X + textRect.Width / 2, textRect.Pin.Y)
                    End If
                    textRect.Refresh()
                    textShape.Pin = textRect.Pin
                    textShape.Refresh()
                Next
                ' BottomTerminal uses the bottom edge of the "U2" box; the remote-station layout
                ' starts its link lines from this point.
                terminals.Terminals.Add(TerminalTypes.BottomTerminal, New SdoPoint(unitShape.Pin.X, CType(textShape.Tag, SdoRectangleShape).RectRegion.Y1))
            End If
            ' Overwrites the unit's Tag; the layout methods read terminals back from it right
            ' after this call.
            unitShape.Tag = terminals
        End Sub

        ''' <summary>
        ''' Draws one blue, solid, 3-wide polyline through the points in list order, so callers
        ''' build right-angled routes by listing every bend.
        ''' </summary>
        Private Sub ConnectLine(layerkey As PpgGlobalModule.ReservedLayerKeys, vertexes As List(Of SdoPoint))
            Dim linkLine As SdoPolylineShape = _page.Shapes.AddPolyline(layerkey)
            linkLine.LineStyle = DashStyle.Solid
            linkLine.LineColor = Color.Blue
            linkLine.LineWidth = 3
            For pointCount As Integer = 0 To vertexes.Count - 1
                linkLine.Vertexes.Add(vertexes(pointCount))
            Next
            linkLine.Refresh()
        End Sub

        ''' <summary>
        ''' 余白を調整する
        ''' </summary>        
        Private Sub SetCanvasSize()
            ' Canvas extent in drawing units, 200 per block; with the default BlockCount of 20
            ' that is 4000.
            Dim baseWidth As Integer = 200 * BlockCount 'Sdo.pnPaperWidth ->固定のため使用しない
            Dim topOut As Integer = 0
            Dim rightOut As Integer = 0
            Dim topBlockOutCnt As Integer = 0
            Dim rightBlockOutCnt As Integer = 0
            Dim topModifyBlockCnt As Integer = 0
            Dim rightModifyBlockCnt As Integer = 0
            Dim topCnt As Integer = 0
            Dim rightCnt As Integer = 0

            ' Only each shape's pin is tested, not its full extent. topOut and topCnt keep the
            ' largest overflow found so far, and the horizontal check writes into the same pair,
            ' so the larger of the two overflows is the one kept.
            For Each shape As SdoShape In _page.Shapes
                If shape.Pin.Y < 0 Then
                    ' Blocks needed below y = 0, rounded up. Example: pin Y = -350 gives
                    ' Ceiling(350 / 200) = 2, so the page would need BlockCount + 2 = 22 blocks.
                    topBlockOutCnt = Convert.ToInt32(Math.Ceiling((Math.Abs(shape.Pin.Y)) / 200))
                    topModifyBlockCnt = BlockCount + topBlockOutCnt
                    If topOut < topBlockOutCnt AndAlso topBlockOutCnt > 0 AndAlso (BlockCount < topModifyBlockCnt) Then
                        topOut = topBlockOutCnt
                        topCnt = topModifyBlockCnt
                    End If
                End If
                If shape.Pin.X > baseWidth Then
                    ' Example: pin X = 4150 with baseWidth 4000 gives 1 block over and
                    ' Ceiling(4150 / 200) = 21 blocks in total.
                    rightBlockOutCnt = Convert.ToInt32(Math.Ceiling((shape.Pin.X - (baseWidth)) / 200))
                    rightModifyBlockCnt = Convert.ToInt32(Math.Ceiling((shape.Pin.X) / 200))
                    If topOut < rightBlockOutCnt AndAlso rightBlockOutCnt > 0 AndAlso (BlockCount < rightModifyBlockCnt) Then
                        topOut = rightBlockOutCnt
                        topCnt = rightModifyBlockCnt
                    End If
                End If
            Next
            ' When any overflow was found, the paper becomes a square of 200 * topCnt per side,
            ' every shape is moved up by topOut blocks, and the draw area is rebuilt for the new
            ' block count.
            If topOut > 0 Then
                ' キャンパスサイズ変更
                Dim width As Double = 200 * topCnt
                Dim height As Double = 200 * topCnt

                _page.PaperOriginalSize = New Size(width, height)

                '   where B: シェイプを上にずらす移動量
                '         M: 上下の超え幅から求めた図面枚数
                _page.Shapes.MoveOffset(0, topOut * 200)

                ' The wrapper receives the enlarged block count; BlockCount on this generator
                ' stays unchanged.
                Dim centre As New CentralControllerDiagramSdoWrapper(_root)
                centre.BlockCount = topCnt
                centre.RefreshDrawArea(_page)

            End If
        End Sub


        ''' <summary>
        ''' P_AIMS単体・前後の接続なし
        ''' </summary>
        Public Function GenerateP_AIMS_Diagram(topController As CentralizedControllerNode) As Boolean
            'キャンバス上左座標取得
            Dim pageBox As New SdoRectangle(0, BlockCount * 200, 200, (BlockCount - 1) * 200)
            '機器の左上座標取得
            Dim pin As New SdoPoint(pageBox.Left + ControllerWidth, pageBox.Bottom + ControllerHeight)
            '機器を配置
            Dim unitShape As SdoImageShape = _page.Shapes.AddImage(pin, _imageManager.GetImage(DirectCast(topController.RelatedObject, FixedCentralControllerBase).ImageFileName), PpgGlobalModule.ReservedLayerKeys.Controllers)

            ' 機器オブジェクトのPterType プロパティを "中央-中央位置" に設定する
            unitShape.PinType = SdoShapePinTypes.CenterMiddle
            ' The controller sits in the top-left block: pageBox spans x 0 to 200 and y
            ' (BlockCount - 1) * 200 to BlockCount * 200, so with BlockCount 20 the pin is (100,
            ' 3900).
            unitShape.Refresh()

            ' キャプション文字列の作成
            Dim captionText As String = DirectCast(topController.RelatedObject, FixedCentralControllerBase).ModelNumber
            ' A Number of 0 leaves the caption as the bare model number; any other value is
            ' appended in parentheses.
            If topController.Number <> 0 Then
                captionText &= "(" & topController.Number.ToString & ")"
            End If
            ' キャプション(テキスト)オブジェクトの作成
            Dim textShape As SdoTextShape = AddTextShape(New SdoPoint(unitShape.Pin.X, unitShape.RectRegion.Y1), Terminal_Width, captionText, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.CenterBottom, margin:=0, rectRegion:=False)

            textShape.PinType = SdoShapePinTypes.CenterMiddle
            textShape.Pin = New SdoPoint(textShape.Pin.X, textShape.Pin.Y - textShape.Height / 2)
            ' The caption is anchored at its bottom on the unit's bottom edge, then re-pinned to
            ' its centre and lowered by half its height. This runs before InitUnitImage resizes
            ' the image, so the caption follows the bitmap's initial size.
            textShape.Refresh()

            ' 機器を調整
            InitUnitImage(unitShape, ImageTypes.PAims)

            ' 機器の周りに端子を設定
            AddTerminals(unitShape, Nothing, False, True)

            '機器（USB）の座標（上下）（左右）
            Dim pinUSB As SdoPoint = DirectCast(unitShape.Tag, TerminalInformation).Terminals(TerminalTypes.USB)
            Dim pointList As List(Of SdoPoint)
            pointList = New List(Of SdoPoint)

            'PointListにオブジェクトの座標を追加（からLINE線を始める）
            pointList.Add(pinUSB)
            ' A short lead from the USB terminal to a point 160 right of the controller pin and 20
            ' below the terminal; its end point is where the converter trunk starts.
            pointList.Add(New SdoPoint(pin.X + ControllerHeight + 60, pinUSB.Y - 20))
            ConnectLine(PpgGlobalModule.ReservedLayerKeys.Controllers, pointList)

            ' laserX is the running top of the vertical trunk; each converter branch moves it down
            ' to its own bend point.
            Dim laserX As SdoPoint
            laserX = pointList(pointList.Count - 1)

            '「ソフトウエア」保留にしておきます
            Dim softList As New List(Of FixedPAIMSSoftware)

            ' ソフトウエアの配置（制御機器（P_AIMS）のChilds）
            Dim nextPin As SdoPoint = pin
            ' The first converter sits 230 right of and 200 below the controller pin, for example
            ' at (330, 3700) with the default BlockCount.
            nextPin.Offset(230, ControllerHeight * -2)

            ' Only PA_OP and PA_Line children are handled; children of any other type are skipped.
            For Each child As CentralizedControllerNode In topController.Childs
                Select Case child.Type
                    Case CentralControllerNodeTypes.PA_OP
                        '今後の保留
                        softList.Add(DirectCast(child.RelatedObject, FixedPAIMSSoftware))
                    ' Each PA_Line child becomes a USB-RS485 converter box with its line name and
                    ' a red title next to it. The box is fed from the trunk, and its adapters are
                    ' chained to the right.
                    Case CentralControllerNodeTypes.PA_Line
                        ' USB-RS485変換器
                        Dim converterShape As SdoTextShape = AddTextShape(nextPin, Terminal_Height, "USB-RS485" & vbCrLf & "Converter", SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.CenterMiddle, margin:=2)
                        Dim textRect As SdoRectangleShape = DirectCast(converterShape.Tag, SdoRectangleShape)

                        'Modify Connection Line Name of ConverterUSB to RS485_Y2
                        Dim textLine As SdoTextShape = AddTextShape(New SdoPoint(converterShape.RectRegion.X1, converterShape.RectRegion.Y2), Terminal_Width, child.NodeText, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.CenterTop, margin:=0, rectRegion:=False)
                        ' child.NodeText is anchored at the converter box's bottom-left corner and
                        ' moved down half its height so it hangs below the box.
                        textLine.PinType = SdoShapePinTypes.CenterMiddle
                        textLine.Pin = New SdoPoint(textLine.Pin.X, textLine.Pin.Y + textLine.Height / 2)
                        textLine.Refresh()

                        'Add the "集中制御系統図" text which is red color
                        Dim TextLineKey As String = _root.TextManager.GetText(TextResourceKeys.画面_集中制御系統図, 0)
                        ' The title text comes from resource 画面_集中制御系統図 index 0 and is drawn in
                        ' red beside the converter.
                        Dim textLine1 As SdoTextShape = AddTextShape(New SdoPoint(converterShape.Pin.X, converterShape.RectRegion.Y1), Terminal_Width, TextLineKey, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.CenterBottom, margin:=0, rectRegion:=False)
                        textLine1.PinType = SdoShapePinTypes.CenterTop
                        textLine1.Pin = New SdoPoint(textLine1.Pin.X, textLine1.Pin.Y - textLine1.Height)
                        textLine1.TextColor = Color.Red
                        textLine1.Refresh()

                        '図面接続線
                        pointList = New List(Of SdoPoint)
                        ' Trunk route: straight down from laserX to the converter's centre height,
                        ' then right to the left edge of its box.
                        pointList.Add(laserX)
                        pointList.Add(New SdoPoint(laserX.X, converterShape.Pin.Y))
                        pointList.Add(New SdoPoint(CType(converterShape.Tag, SdoRectangleShape).RectRegion.X1, converterShape.Pin.Y))
                        ConnectLine(PpgGlobalModule.ReservedLayerKeys.Controllers, pointList)

                        ' Stores the bend point, not the end point, so the next converter's route
                        ' continues the same vertical trunk from this branch's corner.
                        laserX = pointList(1)

                        'RS 485 端子の情報を渡す
                        Dim textshapeX As SdoPoint
                        ' Top centre of the converter box; the first adapter's RS485 line leaves
                        ' from here, and each later adapter is fed from the previous adapter's
                        ' RS485 point.
                        textshapeX = New SdoPoint(converterShape.Pin.X, CType(converterShape.Tag, SdoRectangleShape).RectRegion.Y2)   '直線を伸ばす時に使う
                        ' Bus height for this converter's adapters: 100 above the trunk bend,
                        ' which is 100 above the converter's centre line.
                        Dim nextPinY As Double = laserX.Y + 100
                        ' Starts 120 left of nextPin; the +400 at the top of each pass puts the
                        ' first adapter 280 right of the converter and spaces later adapters 400
                        ' apart.
                        Dim nextPinX As New SdoPoint(nextPin.X - 20 - 100, nextPin.Y)

                        'Cordinate Branch Condition to Controller start
                        For Each branch As CentralizedControllerNode In child.Childs
                            nextPinX.Offset(400, 0)

                            ' 機器オブジェクトのPterType プロパティを "中央-中央位置" に設定する
                            Dim unitShapeEx As SdoImageShape = _page.Shapes.AddImage(nextPinX, _imageManager.GetImage(DirectCast(branch.RelatedObject, FixedCentralControllerBase).ImageFileName), PpgGlobalModule.ReservedLayerKeys.Controllers)
                            unitShapeEx.PinType = SdoShapePinTypes.CenterMiddle

                            ' 機器を調整
                            InitUnitImage(unitShapeEx, ImageTypes.Adaptor)
                            unitShapeEx.Refresh()

                            ' ChildsオブジェクトのChild（リンク）を取り出す。
                            Dim LinkList As New List(Of Integer)
                            ' Every child of an adapter is treated as a link: its Number labels
                            ' the link box, and its own children go to SetLinkObject.
                            For Each link As CentralizedControllerNode In branch.Childs
                                LinkList.Add(link.Number)
                            Next

                            ' 機器の周りに端子を設定
                            AddTerminals(unitShapeEx, LinkList, True, False)

                            ' キャプション(テキスト)オブジェクトの作成
                            Dim captionTextEx As String = DirectCast(branch.RelatedObject, FixedCommunicationAdaptor).ModelNumber
                            ' Unlike the top caption, only numbers above zero are appended here.
                            ' The DirectCast above requires branch.RelatedObject to be a
                            ' FixedCommunicationAdaptor.
                            If branch.Number > 0 Then
                                captionTextEx &= "(" & branch.Number.ToString & ")"
                            End If

                            'RS 485 端子
                            AddTextShape(New SdoPoint(unitShapeEx.RectRegion.X1, unitShapeEx.RectRegion.Y2), Terminal_Width, captionTextEx, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.CenterTop, margin:=0, rectRegion:=False)
                            Dim pinRS485 As SdoPoint = DirectCast(unitShapeEx.Tag, TerminalInformation).Terminals(TerminalTypes.RS485)

                            '機器（RS485）の座標（上下）（左右）
                            pointList = New List(Of SdoPoint)
                            ' Route: up and 20 to the right to the bus height, across to the
                            ' adapter's RS485 X, then down onto its terminal.
                            pointList.Add(textshapeX)
                            pointList.Add(New SdoPoint(textshapeX.X + 20, nextPinY))
                            pointList.Add(New SdoPoint(pinRS485.X, nextPinY))
                            pointList.Add(pinRS485)

                            'PointListにオブジェクトの座標を追加（からLINE線を始める）
                            ConnectLine(PpgGlobalModule.ReservedLayerKeys.Controllers, pointList)
                            '下記は、途中で切断したので、もう一度引く
                            'Get point
                            textshapeX = pointList(pointList.Count - 1)

                            ' Link columns begin 180 left of the adapter centre and step 200 right
                            ' per link; Y is reset to each link terminal's height.
                            Dim nextPinLink As New SdoPoint(nextPinX.X - 200 + 20, 0)
                            Dim linkCount As Integer = 0

                            For linkX As Integer = 1 To branch.Childs.Count
                                Dim pinLink As SdoPoint = DirectCast(unitShapeEx.Tag, TerminalInformation).Terminals(CType(TerminalTypes.Link1 + (linkX - 1), TerminalTypes))
                                ' SetLinkObject takes nextPinLink ByRef and lowers its Y for each
                                ' item it places, so after the call it holds the next free row
                                ' under that link.
                                nextPinLink.Y = pinLink.Y
                                SetLinkObject(branch.Childs(linkX - 1).Childs, nextPinLink, pinLink, linkCount)
                                ' nextPin.Y tracks the lowest row reached by any link of any
                                ' adapter on this converter, so the next converter starts below
                                ' all of them.
                                If nextPin.Y > nextPinLink.Y Then nextPin.Y = nextPinLink.Y
                                nextPinLink.X += 200

                            Next
                            AddPulseMeter(unitShapeEx, linkCount)
                        Next
                        ' Snaps down to a block boundary and then moves one controller height
                        ' further down. Example: a lowest row of 3530 gives Floor(3530 / 200) *
                        ' 200 = 3400, then 3300. CInt rounds first, and "/" then divides as
                        ' floating point.
                        nextPin.Y = 200 * Math.Floor(CInt(nextPin.Y) / 200)
                        nextPin.Y -= ControllerHeight
                End Select

            Next

            'Add the "Software Added to P-AIMS" which is red color
            Dim TextSoft As String = "Software Added to P-AIMS"
            ' Each software item adds a bullet line with its name and an indented line with its
            ' model number; with no PA_OP children only the header is drawn.
            For txt As Integer = 0 To softList.Count - 1
                TextSoft = TextSoft & vbCrLf & "・" & softList(txt).Name & vbCrLf & "　(" & softList(txt).ModelNumber & ")"
            Next
            ' The bottom-left pin is at x = 10, 20 units below the caption's bottom edge.
            Dim textSws As SdoTextShape = AddTextShape(New SdoPoint(10, textShape.RectRegion.Y1 - 20), Terminal_Width, TextSoft, SdoTextHAlignTypes.左揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.LeftBottom, margin:=0, rectRegion:=False)

            Return True
        End Function

        ''' <summary>
        ''' Intelligent-controller layout: the controller on the left, adapters (CA children) strung
        ''' along an RS485 bus to its right, and a column of systems and devices under each direct
        ''' Link child. Pulse meters under the controller's own links are summed into one label on
        ''' the controller, while each adapter gets its own label.
        ''' </summary>
        Public Function GenerateIntelligentController_Diagram(topcontroller As CentralizedControllerNode) As Boolean
            ' Same top-left block as the P-AIMS layout, with the pin 180 from the left edge, for
            ' example (180, 3900) with BlockCount 20.
            Dim pageBox As New SdoRectangle(0, BlockCount * 200, 200, (BlockCount - 1) * 200)
            '機器の左上座標取得
            Dim pin As New SdoPoint(pageBox.Left + ControllerWidth * 2 - 20, pageBox.Bottom + ControllerHeight)

            '機器を配置
            Dim unitShape As SdoImageShape = _page.Shapes.AddImage(pin, _imageManager.GetImage(DirectCast(topcontroller.RelatedObject, FixedCentralControllerBase).ImageFileName), PpgGlobalModule.ReservedLayerKeys.Controllers)

            ' 機器を調整
            InitUnitImage(unitShape, ImageTypes.Intelligent)

            ' Pin is reassigned after InitUnitImage so the resized image is centred on the
            ' intended point.
            unitShape.Pin = pin
            unitShape.PinType = SdoShapePinTypes.CenterMiddle
            unitShape.Refresh()

            ' キャプション(テキスト)オブジェクトの作成
            Dim captionText As String = DirectCast(topcontroller.RelatedObject, FixedIntelligentController).ModelNumber
            If topcontroller.Number <> 0 Then
                captionText &= "(" & topcontroller.Number.ToString & ")"
            End If

            'Modify Get Master infomation
            Dim maasterLine As SdoTextShape = AddTextShape(New SdoPoint(pageBox.Left + 10, unitShape.RectRegion.Y2), Terminal_Width, captionText, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.LeftTop, margin:=0, rectRegion:=False)
            ' The model caption and the category name are left-anchored at x = 10, starting at the
            ' unit's top edge, with the category line directly under the caption.
            AddTextShape(New SdoPoint(pageBox.Left + 10, maasterLine.RectRegion.Y2), Terminal_Width, DirectCast(topcontroller.RelatedObject, FixedIntelligentController).CategoryName, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.LeftTop, margin:=0, rectRegion:=False)

            ' 機器の周りに端子を設定
            Dim LinkList As New List(Of Integer)
            ' Only Link children get terminals. The per-child loop below indexes terminals with
            ' its own Link counter, so both loops have to visit Link children in the same order.
            For Each Child As CentralizedControllerNode In topcontroller.Childs
                If Child.Type = CentralControllerNodeTypes.Link Then
                    LinkList.Add(Child.Number)
                End If
            Next
            ' RS485 is requested because the adapters are chained from the controller's RS485
            ' terminal.
            AddTerminals(unitShape, LinkList, True, False)

            'アダプタ系の処理始まる
            Dim linkX As Integer = 0 '「additional address」
            Dim adapterPin As SdoPoint = unitShape.Pin
            ' Running feed point: it starts at the controller's RS485 terminal and moves to each
            ' adapter's RS485 terminal in turn.
            Dim adapterDeviceRefre As SdoPoint = DirectCast(unitShape.Tag, TerminalInformation).Terminals(TerminalTypes.RS485)
            ' Bus height for every adapter feed, 100 above the controller centre.
            Dim masterY As Double = unitShape.Pin.Y + 100
            Dim pulseMeterCount As Integer = 0

            ' ソフトウエアの配置（制御機器（インテリジェント ポイント コントローラー）のChilds）
            For Each Child As CentralizedControllerNode In topcontroller.Childs
                Select Case Child.Type
                    ' Each adapter is placed 400 right of the previous one, the first 400 right of
                    ' the controller.
                    Case CentralControllerNodeTypes.CA
                        'アダプターデバイスの位置
                        adapterPin.Offset(ControllerWidth * 4, 0)
                        ' 機器オブジェクトの作成
                        Dim disUnitShape As SdoImageShape = _page.Shapes.AddImage(adapterPin, _imageManager.GetImage(DirectCast(Child.RelatedObject, FixedCentralControllerBase).ImageFileName), PpgGlobalModule.ReservedLayerKeys.Controllers)
                        disUnitShape.PinType = SdoShapePinTypes.CenterMiddle

                        ' 機器を調整
                        InitUnitImage(disUnitShape, ImageTypes.Adaptor)

                        disUnitShape.Refresh()

                        ' RS485ひらきんの追加
                        Dim LinkListEx As New List(Of Integer)
                        ' Every child of the adapter counts as a link for terminal purposes; the
                        ' link numbers label the boxes.
                        For Each Chilud As CentralizedControllerNode In Child.Childs
                            LinkListEx.Add(Chilud.Number)
                        Next

                        ' 機器の周りに端子を設定
                        AddTerminals(disUnitShape, LinkListEx, True, False)

                        ' キャプション(テキスト)オブジェクトの作成
                        Dim disCaptionText As String = DirectCast(Child.RelatedObject, FixedCommunicationAdaptor).ModelNumber
                        If Child.Number > 0 Then
                            disCaptionText &= "(" & Child.Number.ToString & ")"
                        End If
                        AddTextShape(New SdoPoint(disUnitShape.RectRegion.X1, disUnitShape.RectRegion.Y2), Terminal_Width, disCaptionText, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.CenterTop, margin:=0, rectRegion:=False)

                        '機器（RS485）の座標（上下）（左右）
                        Dim pinRSY As SdoPoint = DirectCast(disUnitShape.Tag, TerminalInformation).Terminals(TerminalTypes.RS485)

                        'PointListにオブジェクトの座標を追加（からLINE線を始める）
                        Dim pointList As New List(Of SdoPoint)
                        ' Route: from the current feed point up and 20 to the right to the bus,
                        ' across, then down onto the adapter's RS485 terminal.
                        pointList.Add(adapterDeviceRefre)
                        pointList.Add(New SdoPoint(adapterDeviceRefre.X + 20, masterY))
                        pointList.Add(New SdoPoint(pinRSY.X, masterY))
                        pointList.Add(pinRSY)
                        ConnectLine(PpgGlobalModule.ReservedLayerKeys.Controllers, pointList)

                        adapterDeviceRefre = pointList(pointList.Count - 1)

                        'アドレスプリント
                        Dim additionalAddress As New SdoPoint(adapterPin.X - 200 + 20, 0)
                        Dim linkCount As Integer = 0
                        ' This adapter's link columns start 180 left of its centre and step 200
                        ' right. Its pulse meters are counted apart from the controller's.
                        For num As Integer = 1 To Child.Childs.Count
                            Dim pinDisTerminal As SdoPoint = DirectCast(disUnitShape.Tag, TerminalInformation).Terminals(CType(TerminalTypes.Link1 + (num - 1), TerminalTypes))
                            additionalAddress.Y = pinDisTerminal.Y

                            SetLinkObject(Child.Childs(num - 1).Childs, additionalAddress, pinDisTerminal, linkCount)
                            additionalAddress.X += 200
                        Next

                        'パルスカウンター(add the pulsc meter in the adaptor branch)
                        AddPulseMeter(disUnitShape, linkCount)
                    ' linkX counts the Link children seen so far and selects both terminal Link1 +
                    ' linkX and the column 200 * linkX to the right of X - 180.
                    Case CentralControllerNodeTypes.Link
                        'アドレスプリント
                        Dim terminalAddress As SdoPoint = DirectCast(unitShape.Tag, TerminalInformation).Terminals(CType(TerminalTypes.Link1 + linkX, TerminalTypes))

                        'Link2の原点
                        Dim additionalAddress As New SdoPoint(unitShape.Pin.X - 200 + 20, 0)
                        additionalAddress.X += 200 * linkX
                        additionalAddress.Y = terminalAddress.Y
                        SetLinkObject(Child.Childs, additionalAddress, terminalAddress, pulseMeterCount)
                        linkX = linkX + 1
                End Select
            Next
            ' One label covers all pulse meters found under the controller's direct links; nothing
            ' is drawn when the total is zero.
            AddPulseMeter(unitShape, pulseMeterCount)

            Return True
        End Function

        ''' <summary>
        ''' System-controller layout: one U1/U2 terminal pair, with every child node stacked in a
        ''' single column under it whatever its type, and a pulse-meter total on the controller.
        ''' </summary>
        Public Function GenerateSystemController_Diagram(topcontroller As CentralizedControllerNode) As Boolean
            Dim pageBox As New SdoRectangle(0, BlockCount * 200, 200, (BlockCount - 1) * 200)
            '機器の左上座標取得
            Dim pin As New SdoPoint(pageBox.Left + ControllerWidth * 2 - 20, pageBox.Bottom + ControllerHeight)

            '機器を配置
            Dim unitShape As SdoImageShape = _page.Shapes.AddImage(pin, _imageManager.GetImage(DirectCast(topcontroller.RelatedObject, FixedSystemController).ImageFileName), PpgGlobalModule.ReservedLayerKeys.Controllers)

            ' 機器を調整
            InitUnitImage(unitShape, ImageTypes.System)
            unitShape.Pin = pin
            unitShape.PinType = SdoShapePinTypes.CenterMiddle
            unitShape.Refresh()

            ' キャプション(テキスト)オブジェクトの作成
            Dim captionText As String = DirectCast(topcontroller.RelatedObject, FixedSystemController).ModelNumber
            If topcontroller.Number <> 0 Then
                captionText &= "(" & topcontroller.Number.ToString & ")"
            End If
            'Modify to New Map rule
            Dim maasterLine As SdoTextShape = AddTextShape(New SdoPoint(pageBox.Left + 10, unitShape.RectRegion.Y2), Terminal_Width, captionText, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.LeftTop, margin:=0, rectRegion:=False)
            AddTextShape(New SdoPoint(pageBox.Left + 10, maasterLine.RectRegion.Y2), Terminal_Width, DirectCast(topcontroller.RelatedObject, FixedSystemController).CategoryName, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.LeftTop, margin:=0, rectRegion:=False)

            ' 機器の周りに端子を設定
            Dim LinkList As New List(Of Integer)
            ' A single entry forces the one-link branch of AddTerminals, which draws U1/U2 and
            ' records only Link1; the value 0 itself is never drawn.
            LinkList.Add(0)
            AddTerminals(unitShape, LinkList, False, False)
            ' ソフトウエアの配置（制御機器（インテリジェント ポイント コントローラー）のChilds）
            Dim linkX As Integer = 0
            Dim unitTerminal As SdoPoint = DirectCast(unitShape.Tag, TerminalInformation).Terminals(TerminalTypes.Link1)
            ' The column starts 180 left of the controller centre, at the Link1 terminal's height.
            Dim nextPin As New SdoPoint(unitShape.Pin.X - 200 + 20, 0)
            nextPin.Y = unitTerminal.Y
            SetLinkObject(topcontroller.Childs, nextPin, unitTerminal, linkX)

            ' linkX serves here as the pulse-meter count filled in by SetLinkObject.
            AddPulseMeter(unitShape, linkX)

            Return True
        End Function

        ''' <summary>
        ''' Cloud-controller layout: one terminal set per child, with the children of each Link
        ''' child stacked in their own column. A single child gives the U1/U2 form; two or more give
        ''' Link boxes.
        ''' </summary>
        Public Function GenerateCloudController_Diagram(topcontroller As CentralizedControllerNode) As Boolean
            Dim pageBox As New SdoRectangle(0, BlockCount * 200, 200, (BlockCount - 1) * 200)
            Dim pin As New SdoPoint(pageBox.Left + ControllerWidth * 2 - 20, pageBox.Bottom + ControllerHeight)

            '機器を配置
            Dim unitShape As SdoImageShape = _page.Shapes.AddImage(pin, _imageManager.GetImage(DirectCast(topcontroller.RelatedObject, FixedCloudController).ImageFileName), PpgGlobalModule.ReservedLayerKeys.Controllers)

            ' 機器を調整
            InitUnitImage(unitShape, ImageTypes.SmartCloud)

            unitShape.Pin = pin
            unitShape.PinType = SdoShapePinTypes.CenterMiddle
            unitShape.Refresh()

            ' キャプション(テキスト)オブジェクトの作成
            Dim captionText As String = DirectCast(topcontroller.RelatedObject, FixedCloudController).ModelNumber
            If topcontroller.Number <> 0 Then
                captionText &= "(" & topcontroller.Number.ToString & ")"
            End If
            'Modify to New Map rule
            Dim maasterLine As SdoTextShape = AddTextShape(New SdoPoint(pageBox.Left + 10, unitShape.RectRegion.Y2), Terminal_Width, captionText, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.LeftTop, margin:=0, rectRegion:=False)
            AddTextShape(New SdoPoint(pageBox.Left + 10, maasterLine.RectRegion.Y2), Terminal_Width, DirectCast(topcontroller.RelatedObject, FixedCloudController).CategoryName, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.LeftTop, margin:=0, rectRegion:=False)

            ' 機器の周りに端子を設定
            Dim LinkList As New List(Of Integer)
            ' Terminals are created for every child, but only Link children use one below, taken
            ' in order.
            For Each Child As CentralizedControllerNode In topcontroller.Childs
                LinkList.Add(Child.Number)
            Next
            AddTerminals(unitShape, LinkList, False, False)

            Dim linkX As Integer = 0
            Dim Counting As Integer = 0
            For Each Child As CentralizedControllerNode In topcontroller.Childs
                Select Case Child.Type
                    Case CentralControllerNodeTypes.Link
                        ' The column for the k-th Link child is 180 left of the controller centre
                        ' plus 200 * k.
                        Dim unitTerminal As SdoPoint = DirectCast(unitShape.Tag, TerminalInformation).Terminals(CType(TerminalTypes.Link1 + linkX, TerminalTypes))
                        Dim nextPin As New SdoPoint(unitShape.Pin.X - 200 + 20, 0)
                        nextPin.X += 200 * linkX
                        nextPin.Y = unitTerminal.Y
                        ' Counting accumulates pulse meters across all links for the single label
                        ' drawn at the end.
                        SetLinkObject(Child.Childs, nextPin, unitTerminal, Counting)
                        linkX = linkX + 1
                End Select
            Next

            AddPulseMeter(unitShape, Counting)

            Return True
        End Function

        ''' <summary>
        ''' Third-party-controller layout: like the cloud layout, but with a red annotation beside
        ''' the category name and link terminals labelled with letter prefixes.
        ''' </summary>
        Public Function GenerateThirdPartyExternalController_Diagram(topcontroller As CentralizedControllerNode) As Boolean
            Dim pageBox As New SdoRectangle(0, BlockCount * 200, 200, (BlockCount - 1) * 200)
            Dim pin As New SdoPoint(pageBox.Left + ControllerWidth * 2 - 20, pageBox.Bottom + ControllerHeight)

            '機器を配置
            Dim unitShape As SdoImageShape = _page.Shapes.AddImage(pin, _imageManager.GetImage(DirectCast(topcontroller.RelatedObject, Fixed3rdPartyController).ImageFileName), PpgGlobalModule.ReservedLayerKeys.Controllers)

            ' 機器を調整
            InitUnitImage(unitShape, ImageTypes.ThirdParty)

            unitShape.Pin = pin
            unitShape.PinType = SdoShapePinTypes.CenterMiddle
            unitShape.Refresh()

            ' キャプション(テキスト)オブジェクトの作成
            Dim captionText As String = DirectCast(topcontroller.RelatedObject, Fixed3rdPartyController).ModelNumber
            If topcontroller.Number <> 0 Then
                captionText &= "(" & topcontroller.Number.ToString & ")"
            End If
            'Modify to New Map rule
            Dim maasterLine As SdoTextShape = AddTextShape(New SdoPoint(pageBox.Left + 10, unitShape.RectRegion.Y2), Terminal_Width, captionText, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.LeftTop, margin:=0, rectRegion:=False)
            Dim thirdLine As SdoTextShape = AddTextShape(New SdoPoint(pageBox.Left + 10, maasterLine.RectRegion.Y2), Terminal_Width, DirectCast(topcontroller.RelatedObject, Fixed3rdPartyController).CategoryName, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.LeftTop, margin:=0, rectRegion:=False)
            ' The annotation starts 20 beyond the category line's pin X plus its width, level with
            ' that pin.
            Dim sdoText As SdoTextShape = AddTextShape(New SdoPoint(thirdLine.Pin.X + thirdLine.Width + 20, thirdLine.Pin.Y), Terminal_Width, DirectCast(topcontroller.RelatedObject, Fixed3rdPartyController).AnnotationText, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.LeftTop, margin:=0, rectRegion:=False)
            sdoText.TextColor = Color.Red
            sdoText.Refresh()

            ' 機器の周りに端子を設定
            Dim terminalStrings As New List(Of String)
            ' Prefix list for AddTerminals: "A" for the first link, and a second prefix only for
            ' Key 13 ("B") or 18 ("C"). Passing any list sends AddTerminals to the Link-box form
            ' even for a single link, which gives A1/A2 instead of U1/U2.
            terminalStrings.Add("A")

            Select Case DirectCast(topcontroller.RelatedObject, Fixed3rdPartyController).Key
                Case 13
                    terminalStrings.Add("B")
                Case 18
                    terminalStrings.Add("C")
            End Select

            Dim LinkList As New List(Of Integer)
            For Each Child As CentralizedControllerNode In topcontroller.Childs
                LinkList.Add(Child.Number)
            Next

            ' The prefix list needs an entry for every child; otherwise indexing it inside
            ' AddTerminals throws ArgumentOutOfRangeException.
            AddTerminals(unitShape, LinkList, False, False, terminalStrings)

            Dim linkX As Integer = 0
            Dim Counting As Integer = 0
            For Each Child As CentralizedControllerNode In topcontroller.Childs
                Select Case Child.Type
                    Case CentralControllerNodeTypes.Link
                        ' Same column rule as the cloud layout: the k-th Link child uses Link1 + k
                        ' and X - 180 + 200 * k.
                        Dim unitTerminal As SdoPoint = DirectCast(unitShape.Tag, TerminalInformation).Terminals(CType(TerminalTypes.Link1 + linkX, TerminalTypes))
                        Dim nextPin As New SdoPoint(unitShape.Pin.X - 200 + 20, 0)
                        nextPin.X += 200 * linkX
                        nextPin.Y = unitTerminal.Y
                        SetLinkObject(Child.Childs, nextPin, unitTerminal, Counting)
                        linkX = linkX + 1
                End Select
            Next

            AddPulseMeter(unitShape, Counting)

            Return True
        End Function

        ''' <summary>
        ''' Remote-station layout: the station on the left, a lead to its right, and each child
        ''' adapter placed 200 further right with IO terminals, fed from above in a chain; each
        ''' adapter's children hang from its bottom terminal.
        ''' </summary>
        Public Function GenerateRemoteStation_Diagram(topcontroller As CentralizedControllerNode) As Boolean
            'キャンバス上左座標取得
            Dim pageBox As New SdoRectangle(0, BlockCount * 200, 200, (BlockCount - 1) * 200)
            '機器の左上座標取得
            Dim pin As New SdoPoint(pageBox.Left + ControllerWidth * 2, pageBox.Bottom + ControllerHeight)
            '機器を配置
            Dim unitShape As SdoImageShape = _page.Shapes.AddImage(pin, _imageManager.GetImage(DirectCast(topcontroller.RelatedObject, FixedCentralControllerBase).ImageFileName), PpgGlobalModule.ReservedLayerKeys.Controllers)

            ' 機器オブジェクトのPterType プロパティを "中央-中央位置" に設定する
            unitShape.PinType = SdoShapePinTypes.CenterMiddle

            ' 機器を調整
            InitUnitImage(unitShape, ImageTypes.RemoteStation)
            ' With BlockCount 20 the station is centred at (200, 3900); the image is resized
            ' before its first Refresh.
            unitShape.Refresh()

            ' キャプション文字列の作成
            Dim captionText As String = DirectCast(topcontroller.RelatedObject, FixedCentralControllerBase).CategoryName
            ' キャプション(テキスト)オブジェクトの作成
            Dim textShape1 As SdoTextShape = AddTextShape(New SdoPoint(unitShape.Pin.X, unitShape.RectRegion.Y1), Terminal_Width, captionText, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.CenterBottom, margin:=0, rectRegion:=False)


            ' The category-name caption is re-pinned to hang below the unit's bottom edge, as in
            ' the P-AIMS layout.
            textShape1.PinType = SdoShapePinTypes.CenterMiddle
            textShape1.Pin = New SdoPoint(textShape1.Pin.X, textShape1.Pin.Y - textShape1.Height / 2)
            textShape1.Refresh()

            'Add the "集中制御系統図" text which is red color
            Dim TextLineKey As String = _root.TextManager.GetText(TextResourceKeys.画面_集中制御系統図, 0)
            ' Red title text from resource index 0, placed relative to the caption.
            Dim textShape As SdoTextShape = AddTextShape(New SdoPoint(textShape1.Pin.X, textShape1.RectRegion.Y1), Terminal_Width, TextLineKey, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.CenterBottom, margin:=0, rectRegion:=False)
            textShape.PinType = SdoShapePinTypes.CenterTop
            textShape.Pin = New SdoPoint(textShape.Pin.X, textShape.Pin.Y - textShape.Height)
            textShape.TextColor = Color.Red
            textShape.Refresh()

            Dim pointList As New List(Of SdoPoint)
            ' A lead from the station's right edge to 70 right of its centre; its end is the first
            ' feed point.
            pointList.Add(New SdoPoint(unitShape.Pin.X + (unitShape.Width / 2), unitShape.Pin.Y))
            pointList.Add(New SdoPoint(unitShape.Pin.X + 100 - 30, unitShape.Pin.Y))
            ConnectLine(PpgGlobalModule.ReservedLayerKeys.Controllers, pointList)

            Dim linepoint As SdoPoint = pointList(pointList.Count - 1)

            Dim softList As New List(Of FixedPAIMSSoftware)

            'ソフトウェア配置
            Dim nextPin As New SdoPoint(unitShape.Pin.X + 100, unitShape.Pin.Y - 200)

            ' 機器の配置（制御機器（PA_Line）のChilds）
            Dim tmpPin As SdoPoint
            For Each child As CentralizedControllerNode In topcontroller.Childs
                ' The first adapter sits at station X + 300, 200 below the station centre; each
                ' next one is 200 further right.
                nextPin.Offset(200, 0)
                ' 機器オブジェクトのPterType プロパティを "中央-中央位置" に設定する
                Dim unitShapeEx As SdoImageShape = _page.Shapes.AddImage(nextPin, _imageManager.GetImage(DirectCast(child.RelatedObject, FixedCentralControllerBase).ImageFileName), PpgGlobalModule.ReservedLayerKeys.Controllers)
                unitShapeEx.PinType = SdoShapePinTypes.CenterMiddle
                ' 機器を調整
                InitUnitImage(unitShapeEx, ImageTypes.Adaptor)
                unitShapeEx.Refresh()

                ' RS485ひらきんの追加
                AddTerminals(unitShapeEx, Nothing, False, False, Nothing, True)

                Dim tmpTextTitle As String = DirectCast(child.RelatedObject, FixedCentralControllerBase).ModelNumber
                If child.Number > 0 Then
                    tmpTextTitle = tmpTextTitle & "(" & child.Number.ToString & ")"
                End If
                Dim textSws As SdoTextShape = AddTextShape(New SdoPoint(unitShapeEx.RectRegion.X1, unitShapeEx.RectRegion.Y2), Terminal_Width, tmpTextTitle, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.CenterTop, margin:=0, rectRegion:=False)

                ' needIOController yields only TopTerminal and BottomTerminal; the feed route ends
                ' on the top one.
                tmpPin = DirectCast(unitShapeEx.Tag, TerminalInformation).Terminals(TerminalTypes.TopTerminal)

                pointList = New List(Of SdoPoint)
                pointList.Add(linepoint)
                ' Route: from the previous feed point to 190 left of and 100 above the adapter
                ' centre, across to the top terminal's X, then down onto it.
                pointList.Add(New SdoPoint(unitShapeEx.Pin.X - 200 + 10, unitShapeEx.Pin.Y + 100))
                pointList.Add(New SdoPoint(tmpPin.X, unitShapeEx.Pin.Y + 100))
                pointList.Add(tmpPin)
                ConnectLine(PpgGlobalModule.ReservedLayerKeys.Controllers, pointList)
                ' The next adapter is fed from this adapter's top terminal, which chains them.
                linepoint = pointList(pointList.Count - 1)

                Dim linkCount As Integer = 0
                Dim branchPin As SdoPoint = DirectCast(unitShapeEx.Tag, TerminalInformation).Terminals(TerminalTypes.BottomTerminal)
                ' This adapter's column starts 100 left of its centre at the bottom terminal's
                ' height, and its lines start from the bottom terminal.
                Dim linkPin As New SdoPoint(unitShapeEx.Pin.X - 100, branchPin.Y)

                SetLinkObject(child.Childs, linkPin, branchPin, linkCount)
                AddPulseMeter(unitShapeEx, linkCount)

            Next

            Return True
        End Function

        ''' <summary>
        ''' リンク配下の系統・機器を配置
        ''' </summary>
        Private Sub SetLinkObject(CentralizedControllerNodeChild As List(Of CentralizedControllerNode), ByRef linkPin As SdoPoint, ByRef linkLastPin As SdoPoint, ByRef pulseMeterCount As Integer)
            ' slushDistance is extra spacing added per item, 10 for a system and 20 for a device,
            ' on top of the fixed 40-unit gap.
            Dim slushDistance As Double
            ' Items are stacked downward in list order. linkPin (row position), linkLastPin (where
            ' the next connector starts) and pulseMeterCount are ByRef, so the caller sees the
            ' final row, the last connector end and the meter tally.
            For Each linkItem As CentralizedControllerNode In CentralizedControllerNodeChild
                slushDistance = 0
                ' A 系統 item becomes its RelatedObject text in a framed box plus a unit-count line,
                ' joined by a line carrying a slash mark. The DirectCast below requires
                ' RelatedObject to be a TubingSystem.
                If linkItem.Type = CentralControllerNodeTypes.系統 Then
                    Dim linkText As String = linkItem.RelatedObject.ToString
                    Dim textShape As SdoTextShape = AddTextShape(linkPin, 20, linkText, SdoTextHAlignTypes.左揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.LeftBottom, 0, False)

                    ' Width 160 is passed, matching the 160-wide frame drawn around the text.
                    PpgGlobalModule.ConvertMultiLineTextShape(_page, textShape, 160)
                    textShape.Refresh()

                    ' The label's bottom-left pin goes 30 right of the column and 40 below the
                    ' current row.
                    Dim tmpPin As SdoPoint = New SdoPoint(linkPin.X + 30, linkPin.Y - 40)
                    textShape.Pin = tmpPin
                    textShape.Refresh()

                    ' The frame starts at the text's left edge, is 160 wide, and runs from 2 above
                    ' the text's top to the text's bottom, with a black line and white fill.
                    Dim transparentStartPt As New SdoPoint(textShape.RectRegion.X1, textShape.RectRegion.Y2 + 2)
                    Dim transparentEndPt As New SdoPoint(textShape.RectRegion.X1 + 160, textShape.RectRegion.Y1)
                    Dim transparent As SdoRectangleShape = _page.Shapes.AddRectangle(transparentStartPt, transparentEndPt, PpgGlobalModule.ReservedLayerKeys.Information)
                    transparent.LineDraw = True
                    transparent.LineColor = Color.Black
                    transparent.FillDraw = True
                    transparent.FillColor = Color.White
                    transparent.Refresh()

                    textShape.ZOrder(0)

                    Dim unitNum As Integer = DirectCast(linkItem.RelatedObject, TubingSystem).OutdoorUnits.Count
                    ' The indoor total counts the tubing system's indoor units plus its controller
                    ' adaptors.
                    Dim indoorNum As Integer = DirectCast(linkItem.RelatedObject, TubingSystem).IndoorUnits.Count + DirectCast(linkItem.RelatedObject, TubingSystem).ControllerAdaptors.Count
                    ' Format is "n <resource 3>：m <resource 4>" with outdoor count n and indoor
                    ' total m; it is drawn anchored at the frame's bottom-left corner.
                    Dim tmpTextShape As String = unitNum.ToString & " " & _root.TextManager.GetText(TextResourceKeys.画面_集中制御系統図, 3) & "：" & indoorNum.ToString & " " & _root.TextManager.GetText(TextResourceKeys.画面_集中制御系統図, 4)

                    AddTextShape(New SdoPoint(transparent.RectRegion.X1, transparent.RectRegion.Y1), Terminal_Width, tmpTextShape, SdoTextHAlignTypes.左揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.LeftBottom, margin:=0, rectRegion:=False).Refresh()

                    slushDistance = slushDistance + 10

                    Dim pointList As New List(Of SdoPoint)
                    pointList = New List(Of SdoPoint)
                    ' Connector: from the previous end point to 10 right of the column and 20
                    ' lower, straight down to half a label height below the label pin, then across
                    ' to the pin's X.
                    pointList.Add(linkLastPin)
                    pointList.Add(New SdoPoint(linkPin.X + 10, linkLastPin.Y - 20))
                    pointList.Add(New SdoPoint(linkPin.X + 10, textShape.Pin.Y - textShape.Height / 2))
                    pointList.Add(New SdoPoint(textShape.Pin.X, textShape.Pin.Y - textShape.Height / 2))
                    ConnectLine(PpgGlobalModule.ReservedLayerKeys.Controllers, pointList)

                    'ADD the slush angle line

                    AddSlushAngleLine(pointList(1), pointList(2), PpgGlobalModule.ReservedLayerKeys.Controllers, System.Drawing.Color.Blue)

                    ' The next item's connector starts from this connector's end.
                    linkLastPin = pointList(pointList.Count - 1)

                    ' The row drops by label height + 40 + 10; for example, a 20-high label moves
                    ' the row down 70.
                    linkPin.Y = linkPin.Y - textShape.Height - 40 - slushDistance
                ElseIf linkItem.Type = CentralControllerNodeTypes.PulseMeter Then
                    ' Pulse meters are only counted and take no row space; the caller draws the
                    ' total with AddPulseMeter.
                    pulseMeterCount = pulseMeterCount + 1
                Else
                    ' Any other type is drawn as a device image; RelatedObject has to be a
                    ' FixedCentralControllerBase.
                    Dim unitShapeEx As SdoImageShape = _page.Shapes.AddImage(linkPin, _imageManager.GetImage(DirectCast(linkItem.RelatedObject, FixedCentralControllerBase).ImageFileName), PpgGlobalModule.ReservedLayerKeys.Controllers)
                    InitUnitImage(unitShapeEx, ImageTypes.Controler)

                    unitShapeEx.Refresh()

                    ' The device goes 30 right of the column, with its centre half a height plus
                    ' 40 below the current row.
                    Dim textPin As New SdoPoint(linkPin.X + 30, linkPin.Y - unitShapeEx.Height / 2 - 40)
                    unitShapeEx.Pin = textPin
                    ' PinType is switched to LeftMiddle after the pin is set, and the connector
                    ' below ends at this pin.
                    unitShapeEx.PinType = SdoShapePinTypes.LeftMiddle
                    ' Tag holds an Integer here, not a TerminalInformation, so device images must
                    ' not reach code that casts the Tag to TerminalInformation.
                    unitShapeEx.Tag = Terminal_Height
                    unitShapeEx.Refresh()

                    Dim tmpTextTitle As String = DirectCast(linkItem.RelatedObject, FixedCentralControllerBase).ModelNumber
                    If linkItem.Number > 0 Then
                        tmpTextTitle = tmpTextTitle & "(" & linkItem.Number.ToString & ")"
                    End If

                    ' The model caption, with the number appended when above zero, is anchored at
                    ' the image's bottom-left, then re-pinned to its centre and moved right half
                    ' its width and down half its height.
                    Dim tmpTextShape As SdoTextShape = AddTextShape(New SdoPoint(unitShapeEx.RectRegion.X1, unitShapeEx.RectRegion.Y1), Terminal_Width, tmpTextTitle, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.LeftBottom, 0, False)
                    tmpTextShape.PinType = SdoShapePinTypes.CenterMiddle
                    tmpTextShape.Pin = New SdoPoint(tmpTextShape.Pin.X + tmpTextShape.Width / 2, tmpTextShape.Pin.Y - tmpTextShape.Height / 2)
                    tmpTextShape.Refresh()

                    slushDistance = slushDistance + 10

                    ' ExpansionText is placed the same way directly under the caption, at
                    ' Terminal_Height text size.
                    Dim expansionText As String = DirectCast(linkItem.RelatedObject, FixedCentralControllerBase).ExpansionText
                    Dim tmpExpShape As SdoTextShape = AddTextShape(New SdoPoint(tmpTextShape.RectRegion.X1, tmpTextShape.RectRegion.Y1), Terminal_Height, expansionText, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.LeftBottom, 0, False)
                    tmpExpShape.PinType = SdoShapePinTypes.CenterMiddle
                    tmpExpShape.Pin = New SdoPoint(tmpExpShape.Pin.X + tmpExpShape.Width / 2, tmpExpShape.Pin.Y - tmpExpShape.Height / 2)
                    tmpExpShape.Refresh()

                    slushDistance = slushDistance + 10

                    Dim pointList As New List(Of SdoPoint)
                    pointList = New List(Of SdoPoint)
                    ' Same connector shape as for systems, ending on the device pin.
                    pointList.Add(linkLastPin)
                    pointList.Add(New SdoPoint(linkPin.X + 10, linkLastPin.Y - 20))
                    pointList.Add(New SdoPoint(linkPin.X + 10, unitShapeEx.Pin.Y))
                    pointList.Add(New SdoPoint(unitShapeEx.Pin.X, unitShapeEx.Pin.Y))
                    ConnectLine(PpgGlobalModule.ReservedLayerKeys.Controllers, pointList)

                    AddSlushAngleLine(pointList(1), pointList(2), PpgGlobalModule.ReservedLayerKeys.Controllers, System.Drawing.Color.Blue)
                    linkLastPin = pointList(pointList.Count - 1)

                    ' The row drops by image height + 40 + 20; for example, a 100-high image moves
                    ' the row down 160.
                    linkPin.Y = linkPin.Y - unitShapeEx.Height - 40 - slushDistance
                End If
            Next
        End Sub

        ''' <summary>
        ''' パルスメータ追加
        ''' </summary>
        ''' <param name="shape"></param>
        ''' <param name="pulseMeterCount"></param>
        ''' <remarks></remarks>
        Private Sub AddPulseMeter(shape As SdoShape, pulseMeterCount As Integer)
            ' Zero or negative counts draw nothing.
            If pulseMeterCount <= 0 Then Exit Sub

            ' The label is the category text for CentralControllerTypes.PulseMeter followed by " x
            ' n", for example "<category> x 3". It is anchored at its top-left, 30 right of the
            ' shape pin at the shape's top edge.
            Dim strText As String = FixedDatas.CentralControllerCategories(CentralControllerTypes.PulseMeter) & " x " & pulseMeterCount.ToString

            AddTextShape(New SdoPoint(shape.Pin.X + 30, shape.RectRegion.Y2), Terminal_Width, strText, SdoTextHAlignTypes.中央揃え, SdoTextVAlignTypes.中央揃え, SdoShapePinTypes.LeftTop, margin:=0, rectRegion:=False).Refresh()

        End Sub

        ''' <summary>
        ''' Draws a double slash across the middle of segment Pt1-Pt2: two parallel 1-wide strokes,
        ''' rotated to match the segment.
        ''' </summary>
        Private Sub AddSlushAngleLine(Pt1 As SdoPoint, Pt2 As SdoPoint, layerKey As PpgGlobalModule.ReservedLayerKeys, lineColor As Color)

            Dim angleDegree As Double = SdoTools.GetLineAngle(Pt1, Pt2)

            Dim Pt As SdoPoint = SdoTools.GetMiddlePoint(Pt1, Pt2)

            'Line width
            Dim lineWidth As Double = 10
            Dim lineY As Double = 5
            ' Before rotation, stroke AB runs from (mx - 5, my - 5) to (mx, my + 5) and CD from
            ' (mx, my - 5) to (mx + 5, my + 5): two slanted strokes 5 apart, each 10 tall.
            Dim pointA As New SdoPoint(Pt.X - lineY, Pt.Y - lineWidth / 2)
            Dim pointB As New SdoPoint(Pt.X, Pt.Y + lineWidth / 2)

            Dim pointC As New SdoPoint(Pt.X, Pt.Y - lineWidth / 2)
            Dim pointD As New SdoPoint(Pt.X + lineY, Pt.Y + lineWidth / 2)

            ' All four end points are rotated about the midpoint by the angle
            ' SdoTools.GetLineAngle returns for Pt1 to Pt2, so the mark follows the segment's
            ' direction.
            pointA = SdoTools.GetRotationPoint(pointA, Pt, angleDegree)
            pointB = SdoTools.GetRotationPoint(pointB, Pt, angleDegree)

            pointC = SdoTools.GetRotationPoint(pointC, Pt, angleDegree)
            pointD = SdoTools.GetRotationPoint(pointD, Pt, angleDegree)

            'Line 1
            Dim LineAB As SdoLineShape = _page.Shapes.AddLine(pointA, pointB, CType(layerKey, Integer))
            ' AddLine takes the layer key as an Integer, hence the conversion.
            Dim LineCD As SdoShape = _page.Shapes.AddLine(pointC, pointD, CType(layerKey, Integer))

            LineAB.LineColor = lineColor
            LineAB.LineWidth = 1
            LineAB.Refresh()

            LineCD.LineColor = lineColor
            LineCD.LineWidth = 1
            LineCD.Refresh()

        End Sub

#End Region

#Region "'IDisposable'実装"

        ''' <summary>
        ''' Set once the references are cleared, so repeated Dispose calls do nothing.
        ''' </summary>
        Private disposedValue As Boolean    ' 重複する呼び出しを検出するため

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Only drops the references to the page, the image manager and the controller list;
            ' nothing is disposed, and the disposing flag is not read.
            If Not Me.disposedValue Then
                _page = Nothing
                _imageManager = Nothing
                _controllers = Nothing
                Me.disposedValue = True
            End If
        End Sub

        ' このコードは、破棄可能なパターンを正しく実装できるように Visual Basic によって追加されました。
        Public Sub Dispose() Implements IDisposable.Dispose
            ' このコードを変更しないでください。クリーンアップ コードを上の Dispose(ByVal disposing As Boolean) に記述します。
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

End Namespace
