' Models an on/off controller drawn as an image shape on a tubing system's page, with a number, a
' zone number and a set of controller addresses created along with it. The tubing system is held
' per controller and is not serialized. LoadXml restores it from a stored key and only then
' rebuilds the shape. Both Import and LoadXml tag the shape back to the controller. IsVertical
' tells whether the shape edge under a point runs vertically.
Imports System
Imports Belnedex.DrawingObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.Utilitys.XmlTools
Imports Lorvolin.Utilitys.ConvertValue

Namespace DocumentObjects

    ''' <summary>
    ''' オンオフコントローラー
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Friend Class OnOffController
        Inherits SpgDocumentCountKeyObjectItemBase(Of OnOffControllers, OnOffController)

#Region "Methods"

        ''' <summary>
        ''' Shorthand that always copies the shape too.
        ''' </summary>
        Public Overloads Sub Import(ByVal item As OnOffController)
            Import(item, True)
        End Sub

        Public Overloads Sub Import(ByVal item As OnOffController, ByVal shapeImport As Boolean)
            ' The shape is added to this controller's own tubing-system page, so TubingSystem must
            ' be set before a shape import. The new image shape is then filled from the source.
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

#End Region


#Region "Variables"

        ''' <summary>
        ''' 配管システム
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()> _
        Private _tubingSystem As TubingSystem = Nothing
        ''' <summary>
        ''' 配管システム
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property TubingSystem() As TubingSystem
            Get
                Return _tubingSystem
            End Get
            Set(ByVal value As TubingSystem)
                _tubingSystem = value
            End Set
        End Property

        ''' <summary>
        ''' アドレス
        ''' </summary>
        ''' <remarks></remarks>
        Private _addresses As ControllerAddresses = Nothing
        ''' <summary>
        ''' アドレス
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Addresses() As ControllerAddresses
            Get
                ' Created in the constructor and never replaced, so callers always get the same
                ' instance.
                Return _addresses
            End Get
        End Property

        ''' <summary>
        ''' リンクユニット
        ''' </summary>
        ''' <remarks></remarks>
        Private _linkUnits As ArrayList = Nothing

        ''' <summary>
        ''' No
        ''' </summary>
        ''' <remarks></remarks>
        Private _number As Integer = 0
        ''' <summary>
        ''' No
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Number() As Integer
            Get
                Return _number
            End Get
            Set(ByVal value As Integer)
                _number = value
            End Set
        End Property

        ''' <summary>
        ''' ゾーンNo
        ''' </summary>
        ''' <remarks></remarks>
        Private _zoneNumber As Integer = 0
        ''' <summary>
        ''' ゾーンNo
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ZoneNumber() As Integer
            Get
                Return _zoneNumber
            End Get
            Set(ByVal value As Integer)
                _zoneNumber = value
            End Set
        End Property

        ''' <summary>
        ''' シェイプ
        ''' </summary>
        ''' <remarks></remarks>
        Private _shape As Belnedex.DrawingObjects.SdoImageShape = Nothing
        ''' <summary>
        ''' シェイプ
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Shape() As Belnedex.DrawingObjects.SdoImageShape
            Get
                Return _shape
            End Get
            Set(ByVal value As Belnedex.DrawingObjects.SdoImageShape)
                _shape = value
            End Set
        End Property

        ''' <summary>
        ''' 指定点が乗っているシェイプの辺が垂直かどうか
        ''' </summary>
        ''' <param name="pt"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsVertical(ByVal pt As Belnedex.DrawingObjects.SdoPoint) As Boolean
            ' Returns False when there is no shape or when the point lies on none of the edges
            ' between consecutive vertices. The edge from the last vertex back to the first is not
            ' among them.
            Dim ret As Boolean = False
            If _shape IsNot Nothing Then
                For i As Integer = 0 To Shape.Vertexes.Count - 2
                    ' The first edge containing the point decides. It is vertical when both ends
                    ' share the same X; for example, (10,0)-(10,50) gives True.
                    If SdoTools.PointOnLine(pt, Shape.Vertexes.Item(i), Shape.Vertexes.Item(i + 1)) Then
                        ret = (Shape.Vertexes.Item(i).X = Shape.Vertexes.Item(i + 1).X)
                        Exit For
                    End If
                Next
            End If
            Return ret
        End Function

#End Region

#Region "Constructors"

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="ownerCollection"></param>
        ''' <param name="key"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal ownerCollection As OnOffControllers, ByVal key As Integer)
            MyBase.New(ownerCollection, key)
            ' Addresses are bound to the owning document and to this controller at construction,
            ' before any LoadXml fills them.
            _addresses = New ControllerAddresses(_ownerCollection.Document, Me)
        End Sub

#End Region

#Region "Xml"

        ''' <summary>
        ''' Xmlからデータを読込む
        ''' </summary>
        ''' <param name="parent"></param>
        ''' <remarks></remarks>
        Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
            MyBase.LoadXml(parent)

            _number = ToInt(GetValue(parent, "Number"))
            _zoneNumber = ToInt(GetValue(parent, "ZoneNumber"))

            Dim tsKey As Integer = ToInt(GetValue(parent, "TubingSystemKey"))
            ' The tubing system and shape are restored only when the document holds the stored
            ' key. Otherwise the controller loads without either, and the Shape element is
            ' ignored.
            If _ownerCollection.Document.TubingSystems.Contains(tsKey) Then
                _tubingSystem = _ownerCollection.Document.TubingSystems(tsKey)

                If parent.Item("Shape") IsNot Nothing Then
                    _shape = CType(_tubingSystem.SdoPage.Shapes.Add(parent.Item("Shape"), Nothing), SdoImageShape)
                End If

                If _shape IsNot Nothing Then
                    ' The stored image is replaced by the fixed controller image from the image
                    ' manager.
                    _shape.Image = _ownerCollection.Root.ImageManager.GetImage("onoff_controller")
                    _shape.Tag = Me
                    _shape.Refresh()
                End If
            End If

            Dim xel As Xml.XmlElement = parent.Item("Addresses")
            ' Addresses load only if their element exists; without it, the constructor's instance
            ' stays as it is.
            If xel IsNot Nothing Then
                _addresses.LoadXml(xel)
            End If

        End Sub

        ''' <summary>
        ''' Xmlにデータを書込む
        ''' </summary>
        ''' <param name="parent"></param>
        ''' <remarks></remarks>
        Public Overrides Sub AppendXml(ByVal parent As Xml.XmlElement)
            MyBase.AppendXml(parent)
            Dim xel As Xml.XmlElement = Nothing
            AppendValue(parent, "Number", _number.ToString)
            AppendValue(parent, "ZoneNumber", _zoneNumber.ToString)
            ' TubingSystemKey is written only when a tubing system is set; LoadXml needs it to
            ' restore the shape.
            If _tubingSystem IsNot Nothing Then
                AppendValue(parent, "TubingSystemKey", _tubingSystem.Key.ToString)
            End If
            If _shape IsNot Nothing Then
                xel = AppendElement(parent, "Shape")
                _shape.AppendXml(xel)
            End If

            ' Addresses are written unconditionally, matching the optional read in LoadXml.
            xel = AppendElement(parent, "Addresses")
            _addresses.AppendXml(xel)

        End Sub

#End Region

    End Class

End Namespace
