' Represents a communication adapter in the document: a sequence number, the tubing system it is
' drawn on, its image shape, and its own list of controller addresses. The constructor creates the
' ControllerAddresses list with the adapter itself as controller, so each adapter owns its
' addresses. LoadXml resolves the tubing system by key and keeps the saved Shape element in
' ParentShape without building a shape, while AppendXml writes the live shape. Import needs
' TubingSystem to be set before it can add a new shape. IsVertical inspects the shape's vertexes
' to tell whether a point lies on a vertical segment.
Namespace DocumentObjects
    <Serializable()> _
    Public Class ComunicationAdapter
      Inherits SpgDocumentCountKeyObjectItemBase(Of ComunicationAdapters, ComunicationAdapter)

#Region "デフォルトパラメータ"

        Private _addresses As ControllerAddresses = Nothing
        Private _linkUnits As ArrayList = Nothing

#End Region

#Region "機器表"

        Private _number As Integer = 0

#End Region

#Region "図面情報"

        Private _zoneNumber As Integer = 0
        ''' <summary>
        ''' Marked NonSerialized, so binary serialization of the adapter leaves this Nothing; it has
        ''' to be set again afterwards, as LoadXml does from TubingSystemKey.
        ''' </summary>
        <NonSerialized()> Private _tubingSystem As TubingSystem = Nothing
        ''' <summary>
        ''' Saved Shape element kept by LoadXml; it is set only when the tubing system key resolved.
        ''' </summary>
        Private _parentShape As Xml.XmlElement = Nothing
        Private _shape As Belnedex.DrawingObjects.SdoImageShape = Nothing

#End Region

#Region "オブジェクトの作成、初期化"

        Sub New(ByVal ownerCollection As ComunicationAdapters, ByVal key As Integer)
            MyBase.New(ownerCollection, key)
            ' The adapter passes itself as the controller, so its addresses can reach it through
            ' their collection's Controller property.
            _addresses = New ControllerAddresses(_ownerCollection.Document, Me)
        End Sub

#End Region

#Region "プロパティ、メソッド"

        Public Overloads Sub Import(ByVal item As ComunicationAdapter)
            Me.Import(item, True)
        End Sub

        Public Overloads Sub Import(ByVal item As ComunicationAdapter, ByVal shapeImport As Boolean)
            MyBase.Import(item)
            If shapeImport Then
                ' Requires TubingSystem to be set. A fresh image shape is added with -1 arguments
                ' and then overwritten from the source shape.
                If _shape Is Nothing Then
                    _shape = CType(_tubingSystem.SdoPage.Shapes.Add(Belnedex.DrawingObjects.SdoShapeTypes.イメージ, -1, -1), Belnedex.DrawingObjects.SdoImageShape)
                End If
                _shape.Import(item.Shape)
                _shape.Refresh()
                _shape.Tag = Me
            End If
        End Sub

        Public Property TubingSystem() As TubingSystem
            Get
                Return _tubingSystem
            End Get
            Set(ByVal value As TubingSystem)
                _tubingSystem = value
            End Set
        End Property

        Public ReadOnly Property ParentShape() As Xml.XmlElement
            Get
                Return _parentShape
            End Get
        End Property

        Public ReadOnly Property Addresses() As ControllerAddresses
            Get
                Return _addresses
            End Get
        End Property


#Region "機器表"

        ''' <summary>シーケンス番号</summary>
        Public Property Number() As Integer
            Get
                Return _number
            End Get
            Set(ByVal value As Integer)
                _number = value
            End Set
        End Property

#End Region

#Region "図形データ"

        ''' <summary>図形データ</summary>
        Public Property Shape() As Belnedex.DrawingObjects.SdoImageShape
            Get
                Return _shape
            End Get
            Set(ByVal value As Belnedex.DrawingObjects.SdoImageShape)
                _shape = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' 垂直方向に接続しているかを返す
        ''' </summary>
        ''' <param name="pt"></param>
        ''' <returns>true:垂直方向に接続している</returns>
        Public Function IsVertical(ByVal pt As Belnedex.DrawingObjects.SdoPoint) As Boolean
            Dim result As Boolean = False
            If Shape IsNot Nothing Then
                ' Walks consecutive vertex pairs, and the first segment that contains pt decides;
                ' it is vertical when both ends share X. For vertexes (10,0),(10,50),(40,50), pt
                ' (10,20) hits the first segment and gives True, while pt (25,50) hits the second
                ' and gives False. Fewer than two vertexes, or a point on no segment, gives False.
                For i As Integer = 0 To Shape.Vertexes.Count - 2
                    If Belnedex.DrawingObjects.SdoTools.PointOnLine(pt, Shape.Vertexes.Item(i), Shape.Vertexes.Item(i + 1)) = True Then
                        result = (Shape.Vertexes.Item(i).X = Shape.Vertexes.Item(i + 1).X)
                        Exit For
                    End If
                Next
            End If
            Return result
        End Function

        Public Overrides Sub LoadXml(ByVal parent As Xml.XmlElement)
            MyBase.LoadXml(parent)
            _number = Utilitys.ConvertValue.ToInt(Utilitys.XmlTools.GetValue(parent, "Number"))

            'TubingSystem
            Dim key As Integer
            key = Utilitys.ConvertValue.ToInt(Utilitys.XmlTools.GetValue(parent, "TubingSystemKey"))
            ' An unknown key leaves TubingSystem as it was, and the Shape element is then not kept
            ' either.
            If _ownerCollection.Document.TubingSystems.Contains(key) Then
                _tubingSystem = _ownerCollection.Document.TubingSystems.Item(key)
                If parent.Item("Shape") IsNot Nothing Then
                    ' Only the XML element is kept here; no shape is created, so Shape keeps its
                    ' current value.
                    _parentShape = parent.Item("Shape")
                End If
            End If

            '制御機器宛先
            Dim elm As Xml.XmlElement
            elm = parent.Item("Addresses")
            ' Addresses are read into the list made by the constructor; a missing element leaves
            ' that list as it is.
            If elm IsNot Nothing Then
                _addresses.LoadXml(elm)
            End If
        End Sub

        Public Overrides Sub AppendXml(ByVal parent As Xml.XmlElement)
            MyBase.AppendXml(parent)
            ' The TubingSystem key is written only when TubingSystem is set.
            Dim elm As Xml.XmlElement = Nothing

            '機器表
            Utilitys.XmlTools.AppendValue(parent, "Number", _number.ToString)

            'TubingSystem
            If _tubingSystem IsNot Nothing Then Utilitys.XmlTools.AppendValue(parent, "TubingSystemKey", _tubingSystem.Key.ToString)

            '図面情報
            If _shape IsNot Nothing Then
                elm = Utilitys.XmlTools.AppendElement(parent, "Shape")
                _shape.AppendXml(elm)
            End If

            ' The Addresses element is always written, even for an empty list.
            elm = Utilitys.XmlTools.AppendElement(parent, "Addresses")
            _addresses.AppendXml(elm)
        End Sub

#End Region

    End Class
End Namespace
