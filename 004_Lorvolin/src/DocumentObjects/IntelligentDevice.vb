' Defines keyed collection and item classes for two controller kinds and for link systems; each
' item keeps a drawing shape and reads and writes its fields as XML elements. An item is copied
' from another with Import, which by default also copies the source shape onto a tubing-system
' drawing page and creates the shape there the first time. A controller holds its tubing system as
' a reference that is not binary-serialized. LoadXml restores that reference by looking the saved
' key up in the document and keeps the saved Shape element as raw XML instead of rebuilding it.
' LinkSystem instead rebuilds its polyline shape during LoadXml, on the page of its owner
' collection's tubing system.
Imports Belnedex.DrawingObjects
Imports Lorvolin.Utilitys

Namespace DocumentObjects


    ''' <summary>
    ''' Document-wide collection of IntelligentController items, created with no tubing system; each
    ''' controller carries its own through its TubingSystem property.
    ''' </summary>
    <Serializable()>
    Public Class IntelligentControllers
        Inherits SpgDocumentCountKeyCollectionBase(Of IntelligentControllers, IntelligentController)

        Sub New(document As Document)
            MyBase.New(document, Nothing)
        End Sub

        Protected Overrides Function CreateItem(key As Integer) As Object
            ' Items are built directly with this collection as owner, not through the
            ' ObjectCreator used for indoor units.
            Return New IntelligentController(Me, key)
        End Function
    End Class

    '=========================================================
    'コントローラークラス
    '=========================================================
    <Serializable()>
    Public Class IntelligentController
        Inherits SpgDocumentCountKeyObjectItemBase(Of IntelligentControllers, IntelligentController)

        '----------------
        '固有のメンバー
        '----------------
        'アドレス
        Private _addresses As ControllerAddresses = Nothing
        '所属する電源または太陽光連系装置
        Private _linkUnits As ArrayList = Nothing
        '表示番号（データ入力欄の番号（1..2..））
        Private _number As Integer = 0
        'ゾーン番号
        Private _zoneNumber As Integer = 0

        ''' <summary>
        ''' Excluded from binary serialization; after an XML load it is recovered in LoadXml from
        ''' the saved TubingSystemKey.
        ''' </summary>
        <NonSerialized()> Private _tubingSystem As TubingSystem = Nothing
        ''' <summary>
        ''' Set only by LoadXml, and only when the tubing system key resolves and a Shape element
        ''' exists; otherwise it stays Nothing.
        ''' </summary>
        Private _parentShape As Xml.XmlElement = Nothing

        '--------
        '図面表示
        '--------
        ' Import Excel 帳票に記載しないので、マスター情報を読み込まない
        Private _shape As SdoImageShape = Nothing

        Public Sub New(ByVal ownerCollection As IntelligentControllers, ByVal key As Integer)
            MyBase.New(ownerCollection, key)

            ' Created once per controller with this controller as owner, so Addresses is never
            ' Nothing and LoadXml and AppendXml use it without a check.
            _addresses = New ControllerAddresses(_ownerCollection.Document, Me)
        End Sub

        Public Overloads Sub Import(ByVal item As IntelligentController)
            ' The one-argument form always copies the shape as well.
            Import(item, True)
        End Sub

        Public Overloads Sub Import(ByVal item As IntelligentController, ByVal shapeImport As Boolean)
            ' Base fields are copied first. The shape step below needs TubingSystem to be set
            ' already, because a missing shape is created on that system's page.
            MyBase.Import(item)

            If shapeImport Then
                If _shape Is Nothing Then
                    ' A new image shape is added only when this controller has none, so a later
                    ' import reuses and overwrites the same shape.
                    _shape = CType(_tubingSystem.SdoPage.Shapes.Add(SdoShapeTypes.イメージ), SdoImageShape)
                End If
                _shape.Import(item.Shape)
                _shape.Refresh()
                ' Tag points the shape back to its controller once Import and Refresh have given
                ' it the source's state.
                _shape.Tag = Me
            End If
        End Sub

        Public Property TubingSystem As TubingSystem
            Get
                Return _tubingSystem
            End Get
            Set(value As TubingSystem)
                _tubingSystem = value
            End Set
        End Property
        Public ReadOnly Property ParentShape As Xml.XmlElement
            Get
                Return _parentShape
            End Get
        End Property

        Public ReadOnly Property Addresses() As ControllerAddresses
            Get
                Return _addresses
            End Get
        End Property

        Public Property Shape() As SdoImageShape
            Get
                Return _shape
            End Get
            Set(ByVal value As SdoImageShape)
                _shape = value
            End Set
        End Property

        Public Property Number() As Integer
            Get
                Return _number
            End Get
            Set(ByVal value As Integer)
                _number = value
            End Set
        End Property

        Public Overrides Sub LoadXml(ByVal parent As Xml.XmlElement)
            MyBase.LoadXml(parent)

            _number = ConvertValue.ToInt(XmlTools.GetValue(parent, "Number"))

            ' An unknown key leaves _tubingSystem as it was and also skips the Shape element,
            ' which is kept only when a tubing system is found.
            Dim tubingSystemKey As Integer = ConvertValue.ToInt(XmlTools.GetValue(parent, "TubingSystemKey"))
            If _ownerCollection.Document.TubingSystems.Contains(tubingSystemKey) Then
                _tubingSystem = _ownerCollection.Document.TubingSystems(tubingSystemKey)
                If parent.Item("Shape") IsNot Nothing Then
                    _parentShape = parent.Item("Shape")
                End If
            End If

            Dim element As Xml.XmlElement = parent.Item("Addresses")
            ' Addresses is optional in the XML; without it, the addresses keep what the
            ' constructor gave them.
            If element IsNot Nothing Then _addresses.LoadXml(element)

        End Sub

        Public Overrides Sub AppendXml(ByVal parent As Xml.XmlElement)
            MyBase.AppendXml(parent)

            Dim element As Xml.XmlElement = Nothing

            XmlTools.AppendValue(parent, "Number", _number.ToString)
            ' Reads the key from TubingSystem, so it is written only when that is set.
            If _tubingSystem IsNot Nothing Then XmlTools.AppendValue(parent, "TubingSystemKey", _tubingSystem.Key.ToString)
            ' The shape is written as a child element, but LoadXml does not rebuild it; it only
            ' keeps that element in ParentShape.
            If _shape IsNot Nothing Then
                element = XmlTools.AppendElement(parent, "Shape")
                _shape.AppendXml(element)
            End If

            ' Addresses is always written, so a file saved here always carries the element even
            ' though LoadXml tolerates its absence.
            element = XmlTools.AppendElement(parent, "Addresses")
            _addresses.AppendXml(element)
        End Sub

    End Class


    ''' <summary>
    ''' Follows the same pattern as IntelligentControllers: a document-wide collection with no
    ''' tubing system that builds MultiController items directly.
    ''' </summary>
    <Serializable()>
    Public Class MultiControllers
        Inherits SpgDocumentCountKeyCollectionBase(Of MultiControllers, MultiController)

        Sub New(document As Document)
            MyBase.New(document, Nothing)
        End Sub

        Protected Overrides Function CreateItem(key As Integer) As Object
            Return New MultiController(Me, key)
        End Function
    End Class


    '=========================================================
    'コントローラークラス
    '=========================================================
    <Serializable()>
    Public Class MultiController
        Inherits SpgDocumentCountKeyObjectItemBase(Of MultiControllers, MultiController)

        '----------------
        '固有のメンバー
        '----------------
        'アドレス
        Private _addresses As ControllerAddresses = Nothing
        '所属する電源または太陽光連系装置
        Private _linkUnits As ArrayList = Nothing
        '表示番号（データ入力欄の番号（1..2..））
        Private _number As Integer = 0
        'ゾーン番号
        Private _zoneNumber As Integer = 0
        ''' <summary>
        ''' Chooses the image key in LoadXml: MultiController gives multi_controller and any other
        ''' value gives onoff_controller.
        ''' </summary>
        Private _type As MultiControllerKeys = MultiControllerKeys.None

        <NonSerialized()> Private _tubingSystem As TubingSystem = Nothing
        Private _parentShape As Xml.XmlElement = Nothing

        '----------------
        '参照する機器データ
        '----------------
        Private _imageKey As String = ""

        '--------
        '図面表示
        '--------
        ' Import Excel 帳票に記載しないので、マスター情報を読み込まない
        Private _shape As SdoImageShape = Nothing

        Public Sub New(ByVal ownerCollection As MultiControllers, ByVal key As Integer)
            MyBase.New(ownerCollection, key)

            _addresses = New ControllerAddresses(_ownerCollection.Document, Me)
        End Sub

        Public Overloads Sub Import(ByVal item As MultiController)
            Import(item, True)
        End Sub

        Public Overloads Sub Import(ByVal item As MultiController, ByVal shapeImport As Boolean)
            MyBase.Import(item)

            If shapeImport Then
                If _shape Is Nothing Then
                    ' Follows the same rule as IntelligentController.Import: TubingSystem must be
                    ' set before a shape import, and a shape is created only once.
                    _shape = CType(_tubingSystem.SdoPage.Shapes.Add(SdoShapeTypes.イメージ), SdoImageShape)
                End If
                _shape.Import(item.Shape)
                _shape.Refresh()
                _shape.Tag = Me
            End If
        End Sub

        Public Property Type() As MultiControllerKeys
            Get
                Return _type
            End Get
            Set(ByVal value As MultiControllerKeys)
                _type = value
            End Set
        End Property

        Public Property TubingSystem As TubingSystem
            Get
                Return _tubingSystem
            End Get
            Set(value As TubingSystem)
                _tubingSystem = value
            End Set
        End Property
        Public ReadOnly Property ParentShape As Xml.XmlElement
            Get
                Return _parentShape
            End Get
        End Property

        Public ReadOnly Property ImageKey As String
            Get
                Return _imageKey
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

        Public Property ZoneNumber() As Integer
            Get
                Return _zoneNumber
            End Get
            Set(ByVal value As Integer)
                _zoneNumber = value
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
        ''' Walks the shape's consecutive vertex pairs, and the first segment that contains pt
        ''' decides the result: the segment is vertical when both ends share X. For vertices (0,0),
        ''' (0,10) and (5,10), the point (0,4) gives True and (3,10) gives False. No shape, fewer
        ''' than two vertices, or a point on no segment gives False.
        ''' </summary>
        Public Function IsVertical(ByVal pt As SdoPoint) As Boolean
            Dim bRet As Boolean = False

            If _shape IsNot Nothing Then
                For i As Integer = 0 To Shape.Vertexes.Count - 2
                    If SdoTools.PointOnLine(pt, Shape.Vertexes.Item(i), Shape.Vertexes.Item(i + 1)) Then
                        bRet = Shape.Vertexes.Item(i).X = Shape.Vertexes.Item(i + 1).X
                        Exit For
                    End If
                Next
            End If

            Return bRet
        End Function

        Public Overrides Sub LoadXml(ByVal parent As Xml.XmlElement)
            MyBase.LoadXml(parent)

            _number = ConvertValue.ToInt(XmlTools.GetValue(parent, "Number"))
            _zoneNumber = ConvertValue.ToInt(XmlTools.GetValue(parent, "ZoneNumber"))

            Dim t As Integer = ConvertValue.ToInt(XmlTools.GetValue(parent, "Type"))
            ' A Type value that converts to 0 is read as MultiController; any other number is cast
            ' to MultiControllerKeys unchanged.
            If t = 0 Then
                _type = MultiControllerKeys.MultiController
            Else
                _type = CType(t, MultiControllerKeys)
            End If

            Dim tubingSystemKey As Integer = ConvertValue.ToInt(XmlTools.GetValue(parent, "TubingSystemKey"))
            If _ownerCollection.Document.TubingSystems.Contains(tubingSystemKey) Then
                _tubingSystem = _ownerCollection.Document.TubingSystems(tubingSystemKey)
                If parent.Item("Shape") IsNot Nothing Then
                    _parentShape = parent.Item("Shape")
                End If
                ' The image key is derived from Type rather than stored, and is set only when the
                ' tubing system resolved; otherwise it stays empty.
                If _type = MultiControllerKeys.MultiController Then
                    _imageKey = "multi_controller"
                Else
                    _imageKey = "onoff_controller"
                End If
            End If

            Dim element As Xml.XmlElement = parent.Item("Addresses")
            If element IsNot Nothing Then _addresses.LoadXml(element)

        End Sub

        Public Overrides Sub AppendXml(ByVal parent As Xml.XmlElement)
            MyBase.AppendXml(parent)

            Dim element As Xml.XmlElement = Nothing

            XmlTools.AppendValue(parent, "Number", _number.ToString)
            XmlTools.AppendValue(parent, "ZoneNumber", _zoneNumber.ToString)
            ' Type is saved as its integer value, which LoadXml casts back.
            XmlTools.AppendValue(parent, "Type", CInt(_type).ToString)
            ' As in IntelligentController, the key comes from the live TubingSystem and is left
            ' out when none is set.
            If _tubingSystem IsNot Nothing Then XmlTools.AppendValue(parent, "TubingSystemKey", _tubingSystem.Key.ToString)
            If _shape IsNot Nothing Then
                element = XmlTools.AppendElement(parent, "Shape")
                _shape.AppendXml(element)
            End If

            element = XmlTools.AppendElement(parent, "Addresses")
            _addresses.AppendXml(element)
        End Sub

    End Class

    ''' <summary>
    ''' Link systems belong to one tubing system passed to the base collection; Import and LoadXml
    ''' draw on that system's page through _ownerCollection.TubingSystem.
    ''' </summary>
    <Serializable()>
    Public Class LinkSystems
        Inherits SpgDocumentCountKeyCollectionBase(Of LinkSystems, LinkSystem)

        Sub New(document As Document, ts As TubingSystem)
            MyBase.New(document, ts)
        End Sub

        Protected Overrides Function CreateItem(key As Integer) As Object
            Return New LinkSystem(Me, key)
        End Function
    End Class

    <Serializable()>
    Public Class LinkSystem
        Inherits SpgDocumentCountKeyObjectItemBase(Of LinkSystems, LinkSystem)

        Public Enum DirectionKeys
            Left
            Right
        End Enum

        '----------------
        '固有のメンバー
        '----------------
        Private _direction As Integer = 0
        ''' <summary>
        ''' Copy of the tubing system's key, filled by the TubingSystem setter or by LoadXml, so the
        ''' key is still known while _ts is Nothing after deserialization.
        ''' </summary>
        Private _tubingSystemKey As Integer = 0

        '--------
        '図面表示
        '--------
        Private _shape As SdoPolylineShape = Nothing
        <NonSerialized()> Private _ts As TubingSystem = Nothing

        Public Sub New(ByVal ownerCollection As LinkSystems, ByVal key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub

        Public Overloads Sub Import(ByVal item As LinkSystem)
            Import(item, True)
        End Sub

        Public Overloads Sub Import(ByVal item As LinkSystem, ByVal shapeImport As Boolean)
            MyBase.Import(item)

            If shapeImport Then
                If _shape Is Nothing Then
                    ' The right-angle polyline is created on the owner collection's page, not on
                    ' the page of this item's own TubingSystem.
                    _shape = _ownerCollection.TubingSystem.SdoPage.Shapes.AddRightAnglePolylineShape
                End If
                _shape.Import(item.Shape)
                _shape.Refresh()
                _shape.Tag = Me
            End If
        End Sub

        Public Property TubingSystem() As TubingSystem
            Get
                Return _ts
            End Get
            Set(ByVal value As TubingSystem)
                _ts = value
                ' The setter reads value.Key, so it expects a TubingSystem and not Nothing.
                _tubingSystemKey = _ts.Key
            End Set
        End Property

        Public ReadOnly Property TubingSystemKey() As Integer
            Get
                Return _tubingSystemKey
            End Get
        End Property

        Public Property Direction() As Integer
            Get
                Return _direction
            End Get
            Set(ByVal value As Integer)
                _direction = value
            End Set
        End Property

        Public Property Shape() As SdoPolylineShape
            Get
                Return _shape
            End Get
            Set(ByVal value As SdoPolylineShape)
                _shape = value
            End Set
        End Property

        Public Overrides Sub LoadXml(ByVal parent As Xml.XmlElement)
            MyBase.LoadXml(parent)

            ' Only the key is restored here; _ts stays as it was until TubingSystem is assigned.
            _tubingSystemKey = ConvertValue.ToInt(XmlTools.GetValue(parent, "TubingSystemKey"))
            _direction = ConvertValue.ToInt(XmlTools.GetValue(parent, "Direction"))

            If parent.Item("Shape") IsNot Nothing Then
                ' The polyline is rebuilt immediately from the Shape element, tagged with this
                ' link system, and set up through SdoWrapper in the 操作配線 input mode.
                _shape = CType(_ownerCollection.TubingSystem.SdoPage.Shapes.Add(parent.Item("Shape"), Nothing), SdoPolylineShape)
                _shape.Tag = Me
                _ownerCollection.Root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(_shape, PpgGlobalModule.InputModeTypes.操作配線, 0)
            End If
        End Sub

        Public Overrides Sub AppendXml(ByVal parent As Xml.XmlElement)
            MyBase.AppendXml(parent)

            If _ts IsNot Nothing Then
                ' The key is written from _ts, not from _tubingSystemKey, so it appears only when
                ' the TubingSystem property has been set on this object.
                XmlTools.AppendValue(parent, "TubingSystemKey", _ts.Key.ToString)
            End If
            XmlTools.AppendValue(parent, "Direction", _direction.ToString)

            If _shape IsNot Nothing Then
                Dim element As Xml.XmlElement = XmlTools.AppendElement(parent, "Shape")
                _shape.AppendXml(element)
            End If
        End Sub

    End Class

End Namespace
