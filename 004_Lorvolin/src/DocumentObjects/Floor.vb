' Represents one storey of the drawing document: it holds the storey name, height and GL marker,
' owns a drawing page for its plan, and round-trips both through XML. A floor built through its
' owner collection sets up its page from the document root's drawing container and main window.
' Import or LoadXml then fill that page. LoadXml buffers every non-group shape it loads and raises
' the background-CAD flag when one of them sits on the reserved CAD layer, so GroupingDXFShapes
' can later merge the buffered shapes into one locked group. GetFloorLevel sums neighbouring floor
' heights relative to the floor flagged as GL.
Imports System
Imports System.Xml
Imports System.Windows.Forms
Imports Belnedex.DrawingObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.Utilitys
Imports Lorvolin.Utilitys.ConvertValue
Imports Lorvolin.Utilitys.XmlTools

Namespace DocumentObjects

    ''' <summary>
    ''' 階層クラス
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable> _
    Public Class Floor
        Inherits SpgDocumentCountKeyObjectItemBase(Of Floors, Floor)

#Region "Fields"

        '---------------------------------------------
        'ルート(コレクションを持たない場合に使用)
        <NonSerialized> _
        Protected _root As Root = Nothing
        '---------------------------------------------

#End Region

#Region "Constructors"

        ''' <summary>
        ''' コンストラクタ(Key)
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' Builds a floor with neither an owner collection nor a root. No page, container or
            ' shape list is created here, so Page stays Nothing until Import makes one.
            MyBase.New(Nothing, 0)
        End Sub

        ''' <summary>
        ''' コンストラクタ(Root,Key)
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal root As Root, ByVal key As Integer)
            ' Used when the floor has no owner collection. The root is kept in _root so Import can
            ' still reach ObjectCreator to build a page. No shape list is created on this path, so
            ' GroupingDXFShapes has nothing to group.
            MyBase.New(Nothing, key)
            _root = root
        End Sub

        ''' <summary>
        ''' コンストラクタ(ownerCollection,Key)
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal ownerCollection As Floors, ByVal key As Integer)
            MyBase.New(ownerCollection, key)
            ' The container panel is read before the page is added, because AddSdoPage receives it
            ' as the page's container.
            _containerPanel = ownerCollection.Document.Root.DiagramDrawingContainer
            ' Runs before SdoWrapper is read on the next line, so the page is added through the
            ' wrapper in effect after selecting this drawing mode.
            OwnerCollection.Root.MainWindow.SelectSdoWrapper(DrawingModeKeys.平面図, True)
            Me._page = OwnerCollection.Root.MainWindow.SdoWrapper.AddSdoPage(Nothing, _containerPanel, False, Nothing)
            ' Buffers the shapes that LoadXml adds until GroupingDXFShapes groups them. Only this
            ' constructor creates the list.
            Me._shapeList = New SdoShapeList

            ' Default screen zoom quality for the page: nearest-neighbour sampling with a
            ' half-pixel offset for the In settings, and high-quality bicubic with the default
            ' offset for the Out settings.
            Dim zoomQuality As New ImageZoomQuality
            zoomQuality.InInterpolationMode = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor
            zoomQuality.InPixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.Half
            zoomQuality.OutInterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
            zoomQuality.OutPixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.Default
            Me._page.DefaultScreenImageZoomQuality = zoomQuality
        End Sub

#End Region

#Region "Variables"
        ''' <summary>
        ''' 階層名
        ''' </summary>
        ''' <remarks></remarks>
        Public Property FloorName As String = ""

        ''' <summary>
        ''' 階層高さ
        ''' </summary>
        ''' <remarks></remarks>
        Public Property FloorHeight As Decimal = 0

        ''' <summary>
        ''' GL表記の有無
        ''' </summary>
        ''' <remarks></remarks>
        Public Property IsGLFloor As Boolean = False

        ''' <summary>
        ''' 作図枠との相対位置配置用背景ファイルパス
        ''' </summary>
        ''' <remarks></remarks>
        Public Property BackgroundFilePath As String = ""

#End Region

#Region "Variables"

        ''' <summary>
        ''' ICTreeViewNodeInterface.TextPropertyに合わせるため
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Text() As String
            Get
                ' Text has no storage of its own; reading or writing it reads or renames FloorName
                ' directly.
                Return FloorName
            End Get
            Set(ByVal value As String)
                FloorName = value
            End Set
        End Property

#End Region

#Region "Variables"

        ''' <summary>
        ''' 背景CAD
        ''' </summary>
        ''' <remarks></remarks>
        Protected _isDxf As Boolean = False
        ''' <summary>
        ''' CADを取り込んでいるか
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsDXF() As Boolean
            Get
                Return _isDxf
            End Get
            Set(ByVal value As Boolean)
                _isDxf = value
            End Set
        End Property

#End Region

#Region "Variables"

        ''' <summary>
        ''' 用紙オブジェクト
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized> _
        Protected _page As SdoPage = Nothing
        ''' <summary>
        ''' 用紙オブジェクト
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Page() As SdoPage
            Get
                Return _page
            End Get
            Set(ByVal value As SdoPage)
                _page = value
            End Set
        End Property

        ''' <summary>
        '''カスタム印刷範囲
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized> _
        Protected _printRange As PrintRange = Nothing
        ''' <summary>
        '''カスタム印刷範囲
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property PrintRange() As PrintRange
            Get
                Return _printRange
            End Get
            Set(ByVal value As PrintRange)
                _printRange = value
            End Set
        End Property

#End Region

#Region "Variables"

        ''' <summary>
        ''' 印刷用コンテナ
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized> _
        Protected _containerPanel As System.Windows.Forms.Panel = Nothing
        ''' <summary>
        ''' 印刷用コンテナ
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Container() As Panel
            Get
                Return _containerPanel
            End Get
        End Property

        ''' <summary>
        ''' DXFシェイプリスト
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized> _
        Protected _shapeList As SdoShapeList = Nothing
#End Region


#Region "Methods"

        ''' <summary>
        ''' Copies name, GL flag and height from another floor, then its page content and print
        ''' range. The page is created here first when this floor has none, so the page import
        ''' always has a target.
        ''' </summary>
        Public Overrides Sub Import(ByVal item As Floor)
            MyBase.Import(item)
            Me.FloorName = item.FloorName
            Me.IsGLFloor = item.IsGLFloor
            Me.FloorHeight = item.FloorHeight

            'ページがない場合はページ作成
            If Me.Page Is Nothing Then
                ' Prefers the owner collection's root and falls back to _root only for floors
                ' built without a collection.
                Dim rootForNewPPGDSSdoWrapper As Root = _root
                If OwnerCollection IsNot Nothing Then
                    rootForNewPPGDSSdoWrapper = OwnerCollection.Root
                End If
                Dim wrapper As PPGDSSdoWrapper_Drawing = rootForNewPPGDSSdoWrapper.ObjectCreator.CreatePPGDSSdoWrapper_Drawing(rootForNewPPGDSSdoWrapper)
                ' Unlike the collection constructor, this page is added through a freshly created
                ' drawing wrapper and with Me as its last argument.
                _page = wrapper.AddSdoPage(Nothing, _containerPanel, False, Me)
            End If
            If item.Page IsNot Nothing Then
                Page.Import(item.Page)
            End If
            If item.PrintRange IsNot Nothing Then
                ' A new PrintRange bound to this floor is created before importing, so the two
                ' floors never hold the same PrintRange instance.
                Me.PrintRange = New PrintRange(Me)
                Me.PrintRange.Import(item.PrintRange, Me)
            End If
        End Sub

        ''' <summary>
        ''' DXFシェイプをグループ化
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub GroupingDXFShapes()
            ' Runs only when a background CAD was detected and LoadXml has buffered at least one
            ' shape; otherwise nothing changes.
            If _isDxf AndAlso _shapeList IsNot Nothing AndAlso _shapeList.Count > 0 Then
                ' All buffered shapes become one group on the reserved background-CAD layer and
                ' are locked. Clearing the list afterwards means a repeat call does nothing until
                ' more shapes are buffered.
                Dim group As SdoShape = Me.Page.Shapes.AddGroup(_shapeList, -1)
                group.LayerKey = PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundCAD
                group.GroupLocked = True
                group.Refresh()
                _shapeList.Clear()
            End If
        End Sub

#Region "Xml"

        ''' <summary>
        ''' Xmlからデータを読込む
        ''' </summary>
        ''' <param name="parent"></param>
        ''' <remarks></remarks>
        Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
            Dim tmpStr As String
            ' Base data is read first. Page must already exist, because the paper settings below
            ' are written straight to it.
            MyBase.LoadXml(parent)
            FloorName = XmlTools.GetValue(parent, "FloorName")
            ' IsGLFloor is only overwritten when the element has text; an empty value keeps the
            ' current flag.
            If XmlTools.GetValue(parent, "IsGLFloor") <> "" Then
                IsGLFloor = CBool(XmlTools.GetValue(parent, "IsGLFloor"))
            End If
            FloorHeight = CDec(XmlTools.GetValue(parent, "FloorHeight"))
            tmpStr = XmlTools.GetValue(parent, "PaperSize")
            If tmpStr = "" Then
                Page.PaperKey = SdoPaperKeys.A3
            Else
                Page.PaperKey = CType(ToInt(tmpStr), SdoPaperKeys)
            End If
            tmpStr = XmlTools.GetValue(parent, "PaperScale")
            If tmpStr = "" Then
                Page.PaperScale = 100
            Else
                Page.PaperScale = ToDouble(tmpStr)
            End If
            tmpStr = XmlTools.GetValue(parent, "PaperOrientation")
            If tmpStr = "" Then
                Page.PaperOrientation = SdoPaperOrientations.Landscape
            Else
                Page.PaperOrientation = CType(ToInt(tmpStr), SdoPaperOrientations)
            End If

            ' Shape entries are optional. When ShapeItems is absent, no shapes are added and
            ' _isDxf keeps its current value.
            Dim shapeItems As XmlElement = XmlTools.GetChildElement(parent, "ShapeItems")
            If shapeItems IsNot Nothing Then
                For Each xelItem As XmlElement In shapeItems.ChildNodes
                    ' Entries whose ShapeType attribute equals the group type are skipped and
                    ' never reach the shape list.
                    If ToInt(XmlTools.GetAttributeValue(xelItem, "ShapeType")) = SdoShapeTypes.グループ Then
                        'グループでここに来る場合ベクターファイル関連 他はSdoIOを信頼
                    Else
                        Dim shape As SdoShape = Page.Shapes.Add(xelItem, XmlTools.SdoReadXmlIOArgs)
                        shape.Refresh()
                        ' Every added shape is buffered for GroupingDXFShapes, whatever layer it
                        ' is on.
                        _shapeList.Add(shape)
                        ' Only the background-CAD layer sets _isDxf. The picture-layer case is
                        ' matched but changes nothing, and any other layer falls through.
                        Select Case CType(shape.LayerKey, PpgGlobalModule.ReservedLayerKeys)
                            Case PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundPicture
                            Case PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundCAD
                                '背景CADフラグ設定
                                _isDxf = True
                        End Select
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Xmlにデータを書込む
        ''' </summary>
        ''' <param name="parent"></param>
        ''' <remarks></remarks>
        Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
            ' Writes the same element names LoadXml reads. The GL flag goes out as Boolean text
            ' such as True, which CBool accepts on load.
            MyBase.AppendXml(parent)
            XmlTools.AppendValue(parent, "FloorName", FloorName)
            XmlTools.AppendValue(parent, "IsGLFloor", IsGLFloor.ToString())
            XmlTools.AppendValue(parent, "FloorHeight", FloorHeight.ToString())
            ' Paper size and orientation are stored as enum integers, matching the CType casts in
            ' LoadXml.
            XmlTools.AppendValue(parent, "PaperSize", CInt(Page.PaperKey).ToString())
            XmlTools.AppendValue(parent, "PaperScale", Page.PaperScale.ToString)
            XmlTools.AppendValue(parent, "PaperOrientation", CInt(Page.PaperOrientation).ToString())

            'シェイプをShapeItemsに保存
            Dim shapeItems As Xml.XmlElement = XmlTools.AppendElement(parent, "ShapeItems")

            ' Every shape currently on the page, groups included, gets its own ShapeItem child.
            For Each shape As SdoShape In Page.Shapes
                shape.AppendXml(XmlTools.AppendElement(shapeItems, "ShapeItem"), XmlTools.SdoWriteXmlIOArgs)
            Next
        End Sub

#End Region

        ''' <summary>
        ''' フロアのレベルを取得
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetFloorLevel() As Double
            ' The level is relative to the GL floor. It is 0 without an owner collection and 0 for
            ' the GL floor itself.
            Dim level As Double
            If _ownerCollection Is Nothing Then
                Return 0
            Else
                level = 0
            End If
            ' Positions come from IndexOf on the GL floor and on this floor.
            Dim glindex As Integer = _ownerCollection.GetGLFloor.IndexOf
            Dim curindex As Integer = Me.IndexOf
            If glindex <> curindex Then
                ' Floors after the GL floor subtract heights from their own index down to the one
                ' after GL; floors before it add heights from the next index up to GL itself.
                ' Example: GL at 1 and this floor at 3 gives -(h3 + h2); GL at 2 and this floor at
                ' 0 gives h1 + h2.
                Dim sign As Boolean = (curindex > glindex)
                Dim x As Integer = If(sign, -1, 1)
                Dim s As Integer = glindex
                Dim e As Integer = curindex
                If sign Then
                    s += 1
                Else
                    e += 1
                End If
                For index As Integer = e To s Step x
                    If sign Then
                        level -= _ownerCollection.ItemAt(index).FloorHeight
                    Else
                        level += _ownerCollection.ItemAt(index).FloorHeight
                    End If
                Next
            End If
            Return level
        End Function


#End Region

    End Class

End Namespace
