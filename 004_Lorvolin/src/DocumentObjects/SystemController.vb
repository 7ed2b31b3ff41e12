' Defines the document objects for system controllers, printable system-diagram sheets and triple
' branches, each persisted as XML through paired LoadXml and AppendXml methods. A generic base
' keeps connection lists, a floor reference, height data and an object type taken from the owning
' collection, and it resolves floors by key through the owner collection's tubing system.
' Controllers and triple branches copy another item with Import, optionally cloning its drawing
' shape onto a tubing system page and tagging that shape with the item. A print item holds one
' detail per tubing system and input mode, and InitShapes copies the matching layers of each
' system's page into a shape collection, shifts them into the print block and groups them.
Imports System.Xml
Imports Belnedex.DrawingObjects
Imports Belnedex.DrawingObjects.SdoTools
Imports Belnedex.DrawingObjects.BaseCollections
Imports Belnedex.CadBase.Utilities
Imports Lorvolin.PpgGlobalModule
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.FixedDataObjects.FixedDatas
Imports Lorvolin.Utilitys

Namespace DocumentObjects
  ''' <summary>
  ''' Generic base for keyed items that sit in a tubing-system drawing; TCollection and TItem are
  ''' the concrete collection and item types, so members such as Import receive the exact item type.
  ''' Its four connection lists are created in the constructor and are not reassigned in this class,
  ''' so the count properties read them without null checks.
  ''' </summary>
  <Serializable()> _
  Public MustInherit Class SpgDocumentCountKeyObjectItemBase(Of TCollection As SpgDocumentCountKeyCollectionBase(Of TCollection, TItem), TItem As SpgDocumentCountKeyObjectItemBase(Of TCollection, TItem))
    Inherits DocumentCountKeyObjectItemBase(Of TCollection, TItem)
#Region "Member"
    ''' <summary>
    ''' Fixed at construction from the owner collection's ObjectType, and None when no owner
    ''' collection is given.
    ''' </summary>
    Protected _objectType As ObjectTypeKeys
    Protected _inItems As ArrayList
    Protected _outItems As ArrayList
    Protected _pwInItems As ArrayList
    Protected _pwOutItems As ArrayList
    Protected _floor As Floor
    Protected _heightAboveFloor As Double
    Protected _heightState As HeightStateKeys
    ''' <summary>
    ''' Saved and restored as an integer by AppendXml and LoadXml, but not copied by Import.
    ''' </summary>
    Protected _generateGroupKey As Integer
#End Region
#Region "Constructor"
    Public Sub New(ByVal ownerCollection As TCollection, ByVal key As Integer)
      MyBase.New(ownerCollection, key)
      _objectType = ObjectTypeKeys.None
      _inItems = Nothing
      _outItems = Nothing
      _pwInItems = Nothing
      _pwOutItems = Nothing
      _floor = Nothing
      _heightAboveFloor = 0.0
      _heightState = HeightStateKeys.None
      _generateGroupKey = 0
      ' The type comes from the collection, so every item a TripleBranches collection creates
      ' starts with the type that collection's constructor set.
      If ownerCollection IsNot Nothing Then
        _objectType = ownerCollection.ObjectType
      End If
      ' The lists start empty and are filled by Import or by callers through the read-only list
      ' properties.
      _inItems = New ArrayList
      _outItems = New ArrayList
      _pwInItems = New ArrayList
      _pwOutItems = New ArrayList
    End Sub
#End Region
#Region "Property"
    Public ReadOnly Property ObjectType() As ObjectTypeKeys
      Get
        Return _objectType
      End Get
    End Property
    ''' <summary>
    ''' 繋がっている配管のリスト
    ''' 配管をリストに持っているBoxのそれぞれのアイテムの内容
    ''' InItemは、このBoxへ入ってくる配管
    ''' OutItemは、このBoxから出て行く配管
    ''' </summary>
    Public ReadOnly Property InItems() As ArrayList
      Get
        Return _inItems
      End Get
    End Property
    Public Property Floor() As Floor
      Get
        Return _floor
      End Get
      Set(ByVal value As Floor)
        _floor = value
      End Set
    End Property
    Public Property HeightAboveFloor() As Double
      Get
        Return _heightAboveFloor
      End Get
      Set(ByVal value As Double)
        _heightAboveFloor = value
      End Set
    End Property
    Public Property HeightState() As HeightStateKeys
      Get
        Return _heightState
      End Get
      Set(ByVal value As HeightStateKeys)
        _heightState = value
      End Set
    End Property
    Public Property GenerateGroupKey() As Integer
      Get
        Return _generateGroupKey
      End Get
      Set(ByVal value As Integer)
        _generateGroupKey = value
      End Set
    End Property
    Public ReadOnly Property OutItems() As ArrayList
      Get
        Return _outItems
      End Get
    End Property
    ''' <summary>
    ''' Counts entries across both lists, so an item with 2 incoming and 1 outgoing entries reports
    ''' 3. The PW lists are counted separately by PWConnectedItemCount.
    ''' </summary>
    Public Overridable ReadOnly Property ConnectedItemCount() As Integer
      Get
        Return _inItems.Count() + _outItems.Count()
      End Get
    End Property
    Public ReadOnly Property PWInItems() As ArrayList
      Get
        Return _pwInItems
      End Get
    End Property
    Public ReadOnly Property PWOutItems() As ArrayList
      Get
        Return _pwOutItems
      End Get
    End Property
    Public Overridable ReadOnly Property PWConnectedItemCount() As Integer
      Get
        Return _pwInItems.Count() + _pwOutItems.Count()
      End Get
    End Property
#End Region
    ''' <summary>
    ''' Copies the connection lists entry by entry into this item's own lists, so later changes to
    ''' the source lists do not reach this item, though the entries are not cloned. Floor is looked
    ''' up by the source floor's key in this owner's tubing system, and the current Floor is kept if
    ''' that system is absent or lacks the key. The PW lists, HeightState and GenerateGroupKey are
    ''' not copied here.
    ''' </summary>
    Public Overrides Sub Import(ByVal item As TItem)
      MyBase.Import(item)
      _inItems.Clear()
      Dim inItem As Object
      For Each inItem In item.InItems
        _inItems.Add(inItem)
      Next
      _outItems.Clear()
      Dim outItem As Object
      For Each outItem In item.OutItems
        _outItems.Add(outItem)
      Next
      If item.Floor IsNot Nothing AndAlso _ownerCollection IsNot Nothing AndAlso _ownerCollection.TubingSystem IsNot Nothing Then
        If _ownerCollection.TubingSystem.FloorList.ContainsKey(item.Floor.Key) Then
          Me.Floor = _ownerCollection.TubingSystem.FloorList(item.Floor.Key)
        End If
      End If
      HeightAboveFloor = item.HeightAboveFloor
    End Sub
    ''' <summary>
    ''' Fits the shape to the image's aspect ratio: the longer side gets a fixed size and the other
    ''' side is scaled. In 系統図 mode a 400x200 image becomes 80 wide and 40 high, and a 100x300 image
    ''' becomes 60 high and 20 wide. In any other mode the longer side becomes 1000, so 400x200
    ''' becomes 1000x500. A square image takes the Else branch and is sized by height.
    ''' </summary>
    Public Sub ResetImageShapeSize(ByVal shape As SdoImageShape)
      With shape
        If _ownerCollection.TubingSystem.DrawingMode = DrawingModeKeys.系統図 Then
          If .Image.Width > .Image.Height Then
            .Width = 80
            .Height = 80 * (.Image.Height / .Image.Width)
          Else
            .Height = 60
            .Width = 60 * (.Image.Width / .Image.Height)
          End If
        Else
          If .Image.Width > .Image.Height Then
            .Width = 1000
            .Height = 1000 * (.Image.Height / .Image.Width)
          Else
            .Height = 1000
            .Width = 1000 * (.Image.Width / .Image.Height)
          End If

        End If
        ' Refresh runs after both dimensions are set, so the shape redraws once with its final
        ' size.
        .Refresh()
      End With
    End Sub
    ''' <summary>
    ''' Places the named unit shapes on a temporary page at the origin with centre-middle anchoring,
    ''' then takes the image from the resulting shape and disposes the page. The same layer is
    ''' passed for both layer arguments. The cast requires the manager to return an SdoImageShape.
    ''' </summary>
    Public Overridable Function GetImageFromDxfFile(ByVal imageName As String, ByVal layer As SdoLayer) As Image
      Dim unitPage As New SdoPage(_ownerCollection.Root.MainWindow.SdoWrapper.Sdo)
      Image = CType(_ownerCollection.Document.ScreenUnitShapeManager.AddUnitShapesForFloorDrawingScreen(unitPage, layer, layer, imageName, 1, New SdoPoint(0, 0), ScreenUnitShapeManager.RectSides.CenterMiddle), SdoImageShape).Image
      unitPage.Dispose()
      Return Image
    End Function
    ''' <summary>
    ''' Floor is saved by its key and omitted when unset. The element name HeightAvoveFloor must
    ''' keep the spelling that LoadXml reads.
    ''' </summary>
    Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
      MyBase.AppendXml(parent)
      If Floor IsNot Nothing Then
        XmlTools.AppendValue(parent, "FloorKey", Floor.Key.ToString())
      End If
      XmlTools.AppendValue(parent, "HeightAvoveFloor", HeightAboveFloor.ToString())
      XmlTools.AppendValue(parent, "GenerateGroupKey", GenerateGroupKey.ToString())
    End Sub
    ''' <summary>
    ''' Floor is restored only when the owner collection has a tubing system whose floor list
    ''' contains the saved key; otherwise the field keeps its current value. Height and group key
    ''' are read in every case through ConvertValue.
    ''' </summary>
    Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
      MyBase.LoadXml(parent)
      If _ownerCollection.TubingSystem IsNot Nothing Then
        Dim floorKey As Integer = ConvertValue.ToInt(XmlTools.GetValue(parent, "FloorKey"))
        If _ownerCollection.TubingSystem.FloorList.ContainsKey(floorKey) Then
          _floor = _ownerCollection.TubingSystem.FloorList(floorKey)
        End If
      End If
      _heightAboveFloor = ConvertValue.ToDouble(XmlTools.GetValue(parent, "HeightAvoveFloor"))
      _generateGroupKey = ConvertValue.ToInt(XmlTools.GetValue(parent, "GenerateGroupKey"))
    End Sub
  End Class

#Region "System Controller"
  ''' <summary>
  ''' A system controller item owns a controller address set, a number, and its own tubing system
  ''' and image shape. Its collection is built without a tubing system, so each controller stores
  ''' its tubing system itself and saves it as TubingSystemKey.
  ''' </summary>
  <Serializable()> _
  Public Class SystemController
    Inherits SpgDocumentCountKeyObjectItemBase(Of SystemControllers, SystemController)
#Region "Member"
    Private _addresses As ControllerAddresses = Nothing
    Private _linkUnits As ArrayList = Nothing
    Private _number As Integer = 0
    Private _zoneNumber As Integer = 0 '暫定
    ''' <summary>
    ''' Excluded from binary serialization. In XML it is restored from TubingSystemKey by LoadXml.
    ''' </summary>
    <NonSerialized()> _
    Private _tubingSystem As TubingSystem = Nothing
    ''' <summary>
    ''' Holds the saved Shape element as it was read. LoadXml does not build a shape from it, so
    ''' building the shape is left to code that reads ParentShape.
    ''' </summary>
    Private _parentShape As XmlElement = Nothing
    Private _shape As SdoImageShape = Nothing
#End Region
#Region "Constructor"
    Public Sub New(ByVal ownerCollection As SystemControllers, ByVal key As Integer)
      MyBase.New(ownerCollection, key)
      ' Addresses need the document and this controller, so they are built after the base
      ' constructor has set _ownerCollection.
      _addresses = New ControllerAddresses(_ownerCollection.Document, Me)
    End Sub
#End Region
    ''' <summary>
    ''' Defaults to copying the shape as well.
    ''' </summary>
    Public Overloads Sub Import(ByVal item As SystemController)
      Import(item, True)
    End Sub
    ''' <summary>
    ''' When shapeImport is True and no shape exists yet, an image shape is added to this
    ''' controller's tubing system page, so TubingSystem must be set first. An existing shape is
    ''' reused and overwritten. Tagging the shape with this controller lets code that holds the
    ''' shape reach the item.
    ''' </summary>
    Public Overloads Sub Import(ByVal item As SystemController, ByVal shapeImport As Boolean)
      MyBase.Import(item)
      If shapeImport Then
        If _shape Is Nothing Then
          _shape = CType(_tubingSystem.SdoPage.Shapes.Add(SdoShapeTypes.イメージ, -1, -1), SdoImageShape)
        End If
        _shape.Import(item.Shape)
        _shape.Refresh()
        _shape.Tag = Me
      End If
    End Sub
#Region "Property"
    Public Property TubingSystem() As TubingSystem
      Get
        Return _tubingSystem
      End Get
      Set(ByVal value As TubingSystem)
        _tubingSystem = value
      End Set
    End Property
    Public ReadOnly Property ParentShape() As XmlElement
      Get
        Return _parentShape
      End Get
    End Property
    Public ReadOnly Property Addresses() As ControllerAddresses
      Get
        Return _addresses
      End Get
    End Property
    Public Property Number() As Integer
      Get
        Return _number
      End Get
      Set(ByVal value As Integer)
        _number = value
      End Set
    End Property
    Public Property Shape() As SdoImageShape
      Get
        Return _shape
      End Get
      Set(ByVal value As SdoImageShape)
        _shape = value
      End Set
    End Property
    ''' <summary>
    ''' Walks consecutive vertex pairs and stops at the first segment for which SdoTools.PointOnLine
    ''' reports pt on it. The result is True when that segment's two endpoints share an X value. It
    ''' returns False when there is no shape, when there are fewer than two vertices, or when no
    ''' segment matches.
    ''' </summary>
    Public Function IsVertical(ByVal pt As SdoPoint) As Boolean
      Dim isVert As Boolean = False
      If (_shape IsNot Nothing) Then
        For i As Integer = 0 To _shape.Vertexes.Count - 2
          If SdoTools.PointOnLine(pt, _shape.Vertexes.Item(i), _shape.Vertexes.Item(i + 1)) Then
            isVert = (_shape.Vertexes.Item(i).X = _shape.Vertexes.Item(i + 1).X)
            Exit For
          End If
        Next
      End If
      Return isVert
    End Function

#End Region
    ''' <summary>
    ''' The Shape element is kept only when the saved tubing system key exists in the document, so a
    ''' controller whose system is missing keeps neither. Addresses are loaded only when their
    ''' element is present.
    ''' </summary>
    Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
      MyBase.LoadXml(parent)
      _number = ConvertValue.ToInt(XmlTools.GetValue(parent, "Number"))
      Dim tbKey As Integer = ConvertValue.ToInt(XmlTools.GetValue(parent, "TubingSystemKey"))
      If _ownerCollection.Document.TubingSystems.Contains(tbKey) Then
        _tubingSystem = _ownerCollection.Document.TubingSystems.Item(tbKey)
        If parent("Shape") IsNot Nothing Then
          _parentShape = parent("Shape")
        End If
      End If
      Dim addresses As XmlElement = parent("Addresses")
      If addresses IsNot Nothing Then
        _addresses.LoadXml(addresses)
      End If
    End Sub
    ''' <summary>
    ''' The Addresses element is written even when the set is empty, so LoadXml finds it in files
    ''' written here.
    ''' </summary>
    Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
      MyBase.AppendXml(parent)
      Dim element As XmlElement = Nothing
      XmlTools.AppendValue(parent, "Number", _number.ToString)
      ' The key is written only when TubingSystem is set.
      If _tubingSystem IsNot Nothing Then XmlTools.AppendValue(parent, "TubingSystemKey", _tubingSystem.Key.ToString())
      ' The Shape element is written only for an existing shape, which matches the presence check
      ' in LoadXml.
      If _shape IsNot Nothing Then
        element = XmlTools.AppendElement(parent, "Shape")
        _shape.AppendXml(element)
      End If
      element = XmlTools.AppendElement(parent, "Addresses")
      _addresses.AppendXml(element)
    End Sub
  End Class

  ''' <summary>
  ''' Passes no tubing system to the base, so each controller's tubing system is held by the
  ''' controller itself rather than by the collection.
  ''' </summary>
  <Serializable()> _
  Public Class SystemControllers
    Inherits SpgDocumentCountKeyCollectionBase(Of SystemControllers, SystemController)
    Public Sub New(ByVal document As Document)
      MyBase.New(document, CType(Nothing, TubingSystem))
    End Sub

    ''' <summary>
    ''' Supplies the concrete SystemController for a new key.
    ''' </summary>
    Protected Overrides Function CreateItem(ByVal key As Integer) As Object
      Return New SystemController(Me, key)
    End Function

  End Class
#End Region

#Region "Print item"
''' <summary>
''' One entry on a print sheet: a tubing system, the input mode whose layers are drawn, and the
''' point on the sheet where it is placed. The key is kept beside the reference so LoadXml can store
''' it before the tubing system is resolved.
''' </summary>
<Serializable()> _
  Public Class PrintItemDetail
    Private _type As InputModeTypes
    Private _ts As TubingSystem = Nothing
    Private _tsKey As Integer = 0
    Private _point As SdoPoint = CType(Nothing, SdoPoint)
#Region "Constructor"
    Public Sub New()
    End Sub
    Public Sub New(ByVal ts As TubingSystem, ByVal type As InputModeTypes, ByVal pt As SdoPoint)
      _type = type
      _ts = ts
      _point = pt
    End Sub
#End Region
#Region "Property"
    Public Property Type() As InputModeTypes
      Get
        Return _type
      End Get
      Set(ByVal value As InputModeTypes)
        _type = value
      End Set
    End Property
    Public ReadOnly Property TubingSystemKey() As Integer
      Get
        Return _tsKey
      End Get
    End Property
    ''' <summary>
    ''' The setter reads value.Key, so Nothing cannot be assigned. It keeps the stored key in step
    ''' with the reference.
    ''' </summary>
    Public Property TubingSystem() As TubingSystem
      Get
        Return _ts
      End Get
      Set(ByVal value As TubingSystem)
        _ts = value
        _tsKey = _ts.Key
      End Set
    End Property
    Public Property Point() As SdoPoint
      Get
        Return _point
      End Get
      Set(ByVal value As SdoPoint)
        _point = value
      End Set
    End Property
    ''' <summary>
    ''' Returns the tubing system text plus a label chosen by application mode. In 国内 mode a 冷媒配管
    ''' detail gets "-[冷媒配管]", and in 海外版 mode it gets the English label. Any other mode or type
    ''' returns the bare text.
    ''' </summary>
    Public ReadOnly Property Text() As String
      Get
        Dim ret As String = _ts.Text
        Select Case _ts.Root.ApplicationMode
          Case Root.ApplicationModeKeys.国内
            Select Case _type
              Case InputModeTypes.冷媒配管
                ret = ret & "-[冷媒配管]"
              Case InputModeTypes.操作配線
                ret = ret & "-[操作配線]"
              Case InputModeTypes.電源配線
                ret = ret & "-[電源配線]"
            End Select
          Case Root.ApplicationModeKeys.海外版
            Select Case _type
              Case InputModeTypes.冷媒配管
                ret = ret & "-[Refrigerant Tubing]"
              Case InputModeTypes.操作配線
                ret = ret & "-[Control Wiring]"
              Case InputModeTypes.電源配線
                ret = ret & "-[Power Supply Wiring]"
            End Select
        End Select
        Return ret
      End Get
    End Property
#End Region
#Region "Method"
    ''' <summary>
    ''' Reads only the key. The caller must then resolve TubingSystem from TubingSystemKey, as
    ''' SystemDiaglamPrintItem.LoadXml does. Point coordinates are read as integers.
    ''' </summary>
    Public Sub LoadXml(ByVal parent As XmlElement)
      _type = CType(ConvertValue.ToInt(XmlTools.GetValue(parent, "Type")), InputModeTypes)
      _tsKey = ConvertValue.ToInt(XmlTools.GetValue(parent, "SystemKey"))
      Dim ptx As Integer = ConvertValue.ToInt(XmlTools.GetValue(parent, "PointX"))
      Dim pty As Integer = ConvertValue.ToInt(XmlTools.GetValue(parent, "PointY"))
      _point = New SdoPoint(ptx, pty)
    End Sub
    ''' <summary>
    ''' Writes the key from the live reference, so TubingSystem must be set. The SystemKey name must
    ''' match what LoadXml reads.
    ''' </summary>
    Public Sub AppendXml(ByVal parent As XmlElement)
      XmlTools.AppendValue(parent, "Type", CInt(_type).ToString())
      XmlTools.AppendValue(parent, "SystemKey", _ts.Key.ToString())
      XmlTools.AppendValue(parent, "PointX", _point.X.ToString())
      XmlTools.AppendValue(parent, "PointY", _point.Y.ToString())
    End Sub
#End Region
  End Class
  ''' <summary>
  ''' A print sheet made of details and laid out in a square area of BlockCount * 200 units per
  ''' side.
  ''' </summary>
  Public Class SystemDiaglamPrintItem
    Inherits DocumentDataCountKeyObjectItemBase(Of SystemDiaglamPrintItems, SystemDiaglamPrintItem)
#Region "Member"
    Private _details As List(Of PrintItemDetail) = Nothing
    ''' <summary>
    ''' This default is replaced in the constructor by the configured block count.
    ''' </summary>
    Private _blockCount As Integer = 10
    ''' <summary>
    ''' Set only by the BlockCount setter.
    ''' </summary>
    Private _size As System.Drawing.Size = CType(Nothing, System.Drawing.Size)
#End Region
#Region "Constructor"
    Public Sub New(ByVal ownerCollection As SystemDiaglamPrintItems, ByVal key As Integer)
      MyBase.New(ownerCollection, key)
      _details = New List(Of PrintItemDetail)
      _blockCount = PpgGlobalModule.SpgDrawingConfig.PrintItemBlockCount
    End Sub
#End Region
#Region "Property"
    Public ReadOnly Property Details() As List(Of PrintItemDetail)
      Get
        Return _details
      End Get
    End Property
    Public ReadOnly Property Size() As System.Drawing.Size
      Get
        Return _size
      End Get
    End Property
    Public Property BlockCount() As Integer
      Get
        Return _blockCount
      End Get
      Set(ByVal value As Integer)
        _blockCount = value
        ' Example: a BlockCount of 10 gives a 2000 x 2000 size.
        _size.Width = _blockCount * 200
        _size.Height = _blockCount * 200
      End Set
    End Property
#End Region
#Region "Methods"
    ''' <summary>
    ''' A BlockCount read as 0 falls back to the configured default. The PrintItemDetails element
    ''' must be present. Each of its children becomes a detail whose TubingSystem is looked up in
    ''' the document by the saved key.
    ''' </summary>
    Public Overrides Sub LoadXml(ByVal parent As XmlElement)
      MyBase.LoadXml(parent)
      _blockCount = ConvertValue.ToInt(XmlTools.GetValue(parent, "BlockCount"))
      If _blockCount = 0 Then
        _blockCount = PpgGlobalModule.SpgDrawingConfig.PrintItemBlockCount
      End If
      For Each detailsNode As XmlElement In parent("PrintItemDetails").ChildNodes
        Dim detail As New PrintItemDetail
        detail.LoadXml(detailsNode)
        detail.TubingSystem = _ownerCollection.Document.TubingSystems(detail.TubingSystemKey)
        _details.Add(detail)
      Next
    End Sub
    ''' <summary>
    ''' Details are written as Item children under PrintItemDetails in list order, which is the
    ''' order LoadXml rebuilds them in.
    ''' </summary>
    Public Overrides Sub AppendXml(ByVal parent As XmlElement)
      MyBase.AppendXml(parent)
      XmlTools.AppendValue(parent, "BlockCount", _blockCount.ToString)
      Dim elDetail As XmlElement = XmlTools.AppendElement(parent, "PrintItemDetails")
      For Each detail As PrintItemDetail In _details
        detail.AppendXml(XmlTools.AppendElement(elDetail, "Item"))
      Next
    End Sub
    ''' <summary>
    ''' For each detail, copies the shapes on that tubing system's page whose layer belongs to the
    ''' detail's input mode into shapes. It moves the copies into this sheet's block and groups them
    ''' with the detail as the group's tag. When page is given, those layers are also made visible
    ''' on it. offsetX shifts every copy horizontally.
    ''' </summary>
    Public Sub InitShapes(ByVal shapes As SdoShapeCollection, Optional ByVal page As SdoPage = Nothing, Optional ByVal offsetX As Single = 0)
      For Each detail As PrintItemDetail In _details

        ' Unit, comment, information and free-text layers are printed for every mode. The Select
        ' adds the layers of the detail's own mode, and any other mode keeps only these four.
        Dim layerKeys As New List(Of ReservedLayerKeys)
        layerKeys.Add(ReservedLayerKeys.Unit)
        layerKeys.Add(ReservedLayerKeys.UnitComment)
        layerKeys.Add(ReservedLayerKeys.Information)
        layerKeys.Add(ReservedLayerKeys.FreeText)
        Select Case detail.Type
          Case InputModeTypes.冷媒配管
            layerKeys.Add(ReservedLayerKeys.RefrigerantTubing)
            layerKeys.Add(ReservedLayerKeys.TubingLength)
            layerKeys.Add(ReservedLayerKeys.Accessories)
            layerKeys.Add(ReservedLayerKeys.Branch)
            layerKeys.Add(ReservedLayerKeys.RefrigerantInformation)
            layerKeys.Add(ReservedLayerKeys.TubeAccessories)
            layerKeys.Add(ReservedLayerKeys.DrawingSchematicBalanceTube)
            layerKeys.Add(ReservedLayerKeys.FreeText_RefrigerantTubing)
            layerKeys.Add(ReservedLayerKeys.DrawingCaptureBalanceTube)
            layerKeys.Add(ReservedLayerKeys.BranchInfomation)

          Case InputModeTypes.操作配線
            layerKeys.Add(ReservedLayerKeys.ControlWiring)
            layerKeys.Add(ReservedLayerKeys.Controllers)
            layerKeys.Add(ReservedLayerKeys.GroupControlWire)
            layerKeys.Add(ReservedLayerKeys.ControlWiringDecoration)
            layerKeys.Add(ReservedLayerKeys.FreeText_ControlWiring)
            layerKeys.Add(ReservedLayerKeys.TerminalConnection)
            layerKeys.Add(ReservedLayerKeys.PowerInformation)
          Case InputModeTypes.電源配線
            layerKeys.Add(ReservedLayerKeys.PowerSupplyWiring)
            layerKeys.Add(ReservedLayerKeys.PowerSupplyWiringDecoration)
            layerKeys.Add(ReservedLayerKeys.FreeText_PowerSupplyWiring)
        End Select
        If page IsNot Nothing Then
          For Each layerKey In layerKeys
            page.Layers(CInt(layerKey)).Visible = True
          Next
        End If

        ' The offset maps the system's border onto the detail's point: the border's X1 edge lands
        ' at Point.X + offsetX, and its Y2 edge lands at BlockCount * 200 - Point.Y. Example: X1
        ' 100, Y2 500, Point (300, 200), offsetX 0 and BlockCount 10 give an offset of (200,
        ' 1300), which moves Y2 to 1800.
        Dim rect As SdoRectRegion = detail.TubingSystem.BorderRect
        Dim offset As New SdoPoint(0, 0)
        offset.X = -rect.X1 + detail.Point.X + offsetX
        offset.Y = _blockCount * 200 - rect.Y2 - detail.Point.Y

        Dim slist As New SdoShapeList
        ' Shapes on the source page are read and never changed. Only copies added to the target
        ' collection are moved.
        For Each shape As SdoShape In detail.TubingSystem.SdoPage.Shapes
          If layerKeys.Contains(CType(shape.LayerKey, ReservedLayerKeys)) Then
            Dim newShape As SdoShape = shapes.Add(shape.ShapeType, -1, -1)
            newShape.Import(shape)
            newShape.Pin = New SdoPoint(newShape.Pin.X + offset.X, newShape.Pin.Y + offset.Y)
            ' For monochrome printing, lines on the refrigerant tubing and balance tube layers
            ' turn black, and shapes on the control wiring, power supply wiring and ReefType
            ' layers keep their colours. Text on every other layer turns black.
            If (_ownerCollection.Root.AppConfig.Print_ColorMode = False) Then
              Select Case CType(newShape.LayerKey, ReservedLayerKeys)
                Case ReservedLayerKeys.RefrigerantTubing,
                     ReservedLayerKeys.DrawingSchematicBalanceTube,
                     ReservedLayerKeys.DrawingCaptureBalanceTube
                  Select Case newShape.ShapeType
                    Case SdoShapeTypes.ポリライン
                      CType(newShape, SdoPolylineShape).LineColor = Color.Black
                    Case SdoShapeTypes.線分
                      CType(newShape, SdoLineShape).LineColor = Color.Black
                    Case SdoShapeTypes.直角ポリライン
                      CType(newShape, SdoRightAnglePolylineShape).LineColor = Color.Black
                  End Select
                Case ReservedLayerKeys.ControlWiring
                Case ReservedLayerKeys.PowerSupplyWiring
                Case ReservedLayerKeys.ReefType
                  'ここが表題のテーブル
                Case Else
                  Select Case newShape.ShapeType
                    Case SdoShapeTypes.テキスト
                      CType(newShape, SdoTextShape).TextColor = Color.Black
                  End Select
              End Select
            End If
            newShape.Refresh()
            slist.Add(newShape)
          End If
        Next

        ' Text shapes are reordered with ZOrder(0) after all copies exist and before they are
        ' grouped.
        For Each shape As SdoShape In slist
          If shape.ShapeType = SdoShapeTypes.テキスト Then
            shape.ZOrder(0)
          End If
        Next

        ' Tagging the group with its detail lets code that finds the group get back to the detail
        ' it came from.
        Dim group As SdoGroupShape = shapes.AddGroup(slist, -1)
        group.Tag = detail
      Next
    End Sub
#End Region
  End Class
  Public Class SystemDiaglamPrintItems
    Inherits DocumentDataCountKeyCollectionBase(Of SystemDiaglamPrintItems, SystemDiaglamPrintItem)
#Region "Constructor"
    Public Sub New(ByVal document As Document)
      MyBase.new(document)
    End Sub
#End Region
#Region "Method"
    ''' <summary>
    ''' Forwards the text to the base Add and returns the new print item.
    ''' </summary>
    Public Overloads Function Add(ByVal text As String) As SystemDiaglamPrintItem
      Return MyBase.Add(text)
    End Function
#End Region

    ''' <summary>
    ''' Supplies the concrete SystemDiaglamPrintItem for a new key.
    ''' </summary>
    Protected Overrides Function CreateItem(ByVal key As Integer) As Object
      Return New SystemDiaglamPrintItem(Me, key)
    End Function
  End Class
#End Region

#Region "TripleBranch"
  ''' <summary>
  ''' A triple branch placed in a tubing system drawing. It links to a fixed branch master, holds
  ''' its image shape, and keeps a direction that selects the image.
  ''' </summary>
  <Serializable()> _
  Public Class TripleBranch
    Inherits SpgDocumentCountKeyObjectItemBase(Of TripleBranches, TripleBranch)
#Region "Member"
    Private _master As FixedBranch = Nothing
    Private _shape As SdoShape = Nothing
    Private _direction As BranchDirectionKeys = BranchDirectionKeys.None
#End Region
#Region "Constructor"
    Public Sub New(ByVal ownerCollection As TripleBranches, ByVal key As Integer)
      MyBase.New(ownerCollection, key)
    End Sub
#End Region
    Public Overloads Sub Import(ByVal item As TripleBranch)
      Import(item, True)
    End Sub
    ''' <summary>
    ''' Master is shared with the source rather than copied. When no shape exists, an image shape is
    ''' created on the owner collection's tubing system page at the source pin, with the source
    ''' image and layer, and Import then overwrites it with the source shape. The source shape must
    ''' be an SdoImageShape.
    ''' </summary>
    Public Overloads Sub Import(ByVal item As TripleBranch, ByVal shapeImport As Boolean)
      MyBase.Import(item)
      _master = item.Master
      If shapeImport Then
        If _shape Is Nothing Then
          _shape = _ownerCollection.TubingSystem.SdoPage.Shapes.AddImage(item.Shape.Pin, CType(item.Shape, SdoImageShape).Image, item.Shape.LayerKey)
        End If
        _shape.Import(item.Shape)
        _shape.Refresh()
        _shape.Tag = Me
      End If
    End Sub
#Region "Propeety"
    Public Property Direction() As BranchDirectionKeys
      Get
        Return _direction
      End Get
      Set(ByVal value As BranchDirectionKeys)
        _direction = value
      End Set
    End Property
    ''' <summary>
    ''' 現在の方向から画像キーを取得します。
    ''' </summary>
    ''' <returns>画像キー</returns>
    Public Function GetImageKey() As String
      ' Maps each of the four directions to its image key. None or any other value gives an empty
      ' key.
      Select Case _direction
        Case BranchDirectionKeys.Left
          Return "triple_left"
        Case BranchDirectionKeys.Top
          Return "triple_top"
        Case BranchDirectionKeys.Right
          Return "triple_right"
        Case BranchDirectionKeys.Bottom
          Return "triple_bottom"
        Case Else
          Return ""
      End Select
    End Function
    Public Property Master() As FixedBranch
      Get
        Return _master
      End Get
      Set(ByVal value As FixedBranch)
        _master = value
      End Set
    End Property
    Public Property Shape() As SdoShape
      Get
        Return _shape
      End Get
      Set(ByVal value As SdoShape)
        _shape = value
      End Set
    End Property
#End Region
    ''' <summary>
    ''' Direction and MasterKey are applied only when present, and a MasterKey of 0 or less leaves
    ''' Master unchanged. The shape goes on the tubing system page in 系統図 mode and on the active
    ''' floor's page otherwise, and its image is then reassigned from the direction.
    ''' </summary>
    Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
      MyBase.LoadXml(parent)
      Dim strValue As String
      strValue = XmlTools.GetValue(parent, "Direction")
      If strValue.Length > 0 Then
        ' A non-numeric Direction value throws here, because CType converts the string to Integer.
        _direction = CType(CType(strValue, Integer), BranchDirectionKeys)
      End If
      strValue = XmlTools.GetValue(parent, "MasterKey")
      If strValue.Length > 0 Then
        Dim masterKey As Integer = CType(strValue, Integer)
        If masterKey > 0 Then
          _master = FixedDatas.Branches(masterKey)
        End If
      End If
      If parent("Shape") IsNot Nothing Then
        If _ownerCollection.TubingSystem.DrawingMode = DrawingModeKeys.系統図 Then
          _shape = _ownerCollection.TubingSystem.SdoPage.Shapes.Add(parent("Shape"), Nothing)
        Else
          _shape = _ownerCollection.TubingSystem.ActiveFloor.Page.Shapes.Add(parent("Shape"), Nothing)
        End If
      End If
      Dim keyName As String = ""
      Select Case _direction
        Case BranchDirectionKeys.Top
          keyName = "triple_top"
        Case BranchDirectionKeys.Right
          keyName = "triple_right"
        Case BranchDirectionKeys.Bottom
          keyName = "triple_bottom"
        Case Else
          keyName = "triple_left"
      End Select
      ' The image is assigned only when a saved Shape element produced a shape. Unlike
      ' GetImageKey, a direction of None or any unknown direction falls back to
      ' "triple_left".
      If _shape IsNot Nothing Then
        CType(_shape, SdoImageShape).Image = _ownerCollection.Root.ImageManager.GetImage(keyName)
        _shape.Tag = Me
      End If
    End Sub
    ''' <summary>
    ''' Direction is always written as its integer value. MasterKey and Shape are written only when
    ''' set, and LoadXml treats them as absent otherwise.
    ''' </summary>
    Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
      MyBase.AppendXml(parent)
      XmlTools.AppendValue(parent, "Direction", CType(_direction, Integer).ToString)
      If _master IsNot Nothing Then
        XmlTools.AppendValue(parent, "MasterKey", _master.Key.ToString)
      End If
      If _shape IsNot Nothing Then
        Dim eShape As XmlElement = XmlTools.AppendElement(parent, "Shape")
        _shape.AppendXml(eShape)
      End If
    End Sub
  End Class

  ''' <summary>
  ''' Sets the object type to トリプル, and each TripleBranch copies that type from this collection in
  ''' the base constructor.
  ''' </summary>
  <Serializable()> _
  Public Class TripleBranches
    Inherits SpgDocumentCountKeyCollectionBase(Of TripleBranches, TripleBranch)
#Region "Constructor"
    Public Sub New(ByVal document As Document, ByVal ts As TubingSystem)
      MyBase.New(document, ts)
      _objectType = ObjectTypeKeys.トリプル
    End Sub

#End Region

    ''' <summary>
    ''' Supplies the concrete TripleBranch for a new key.
    ''' </summary>
    Protected Overrides Function CreateItem(ByVal key As Integer) As Object
      Return New TripleBranch(Me, key)
    End Function

  End Class
#End Region
End Namespace
