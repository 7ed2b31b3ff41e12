' Models a rise or fall point (立上り立下がり) on a tubing run, together with the keyed collection that
' creates these points. An UpDown keeps a signed height whose sign decides UpDownType, a
' starting-point key, a reducer flag with upstream and downstream lengths, and an optional group
' shape whose Tag points back to the item. LoadXml and AppendXml persist these values and the
' shape, and Import copies from another item and can build a new symbol shape. UpDowns supplies
' new instances through CreateItem.
Imports Belnedex.DrawingObjects

Imports Belnedex.CadDrawing

Imports Lorvolin.Utilitys

Imports PpgGlobalModule

Imports System.Xml

Namespace DocumentObjects

    <Serializable()> _
    Public Class UpDown
        Inherits SpgDocumentCountKeyObjectItemBase(Of UpDowns, UpDown)

        '//CAD出力用オブジェクト-------------------------------------------------------------------
        Private _shape As SdoGroupShape = Nothing
        ''' <summary>
        ''' Only this object's Key is written to XML. LoadXml restores that key into
        ''' _connectedTubeKey and does not set this field.
        ''' </summary>
        Private _connectedTube As Tube = Nothing
        Private _connectedTubeKey As Integer = 0
        Private _upDownStreamStartingPoint As UpDownStreamStartingPointKeys = UpDownStreamStartingPointKeys.None
        ''' <summary>
        ''' Nothing for a Decimal is 0, so a new item reports 立上り until a negative height is set.
        ''' </summary>
        Private _upDownHeight As Decimal = Nothing
        '//------------------------------------------------------------------------------------------

        '20100223 GHP追加ーーーーーー開始ーーーーー
        Private _hasReducer As Boolean = False
        ''' <summary>
        ''' Meaningful only together with _hasReducer; the two lengths are saved and loaded only
        ''' when that flag is True.
        ''' </summary>
        Private _upStreamLength As Decimal = 0
        Private _downStreamLength As Decimal = 0
        '20100223 GHP追加ーーーーーー終了ーーーーー

#Region " Constructors "

        ''' <summary>
        ''' Tags the item with ObjectTypeKeys.立上り立下がり so that code working by object type recognises
        ''' it.
        ''' </summary>
        Public Sub New(ByVal ownerCollection As UpDowns, ByVal key As Integer)
            MyBase.New(ownerCollection, key)
            _objectType = ObjectTypeKeys.立上り立下がり
        End Sub

#End Region

#Region " Import "

        ''' <summary>
        ''' Copies the base fields plus the starting point and height. The reducer flag, the lengths
        ''' and the shape are not copied.
        ''' </summary>
        Public Overrides Sub Import(ByVal item As UpDown)
            MyBase.Import(item)
            Me.UpDownStreamStartingPoint = item.UpDownStreamStartingPoint
            Me.UpDownHeight = item.UpDownHeight
        End Sub

        ''' <summary>
        ''' When shapeImport is True and no shape exists yet, a symbol shape is created on this
        ''' item's floor page, in the Accessories layer, at item.Shape.Pin. This requires item.Shape
        ''' to be set. An existing shape is kept and only has its Tag pointed back here.
        ''' </summary>
        Public Overloads Sub Import(ByVal item As UpDown, ByVal shapeImport As Boolean)
            MyBase.Import(item)
            Me.UpDownStreamStartingPoint = item.UpDownStreamStartingPoint
            _upDownHeight = item.UpDownHeight

            If shapeImport Then
                If Me._shape Is Nothing Then
                    _shape = DirectCast(DirectCast(Me._ownerCollection.Root.MainWindow.SdoWrapper, PPGDSSdoWrapper_Drawing).CreateSimbolShapes(Me.Floor.Page, PpgGlobalModule.ObjectTypeKeys.立上り立下がり, item.Shape.Pin, 0, PpgGlobalModule.ReservedLayerKeys.Accessories), SdoGroupShape)
                End If
                _shape.Tag = Me
            End If
        End Sub

#End Region

#Region " Properties "

        Public Property UpDownStreamStartingPoint() As UpDownStreamStartingPointKeys
            Get
                Return _upDownStreamStartingPoint
            End Get
            Set(ByVal Value As UpDownStreamStartingPointKeys)
                _upDownStreamStartingPoint = Value
            End Set
        End Property

        Public Property UpDownHeight() As Decimal
            Get
                Return _upDownHeight
            End Get
            Set(ByVal Value As Decimal)
                _upDownHeight = Value
            End Set
        End Property

        ''' <summary>
        ''' The sign of the height decides the type. For example, -1.5 gives 立下がり, while 0 or 2.0
        ''' give 立上り.
        ''' </summary>
        Public ReadOnly Property UpDownType() As UpDownTypeKeys
            Get
                If _upDownHeight < 0D Then
                    Return UpDownTypeKeys.立下がり
                Else
                    Return UpDownTypeKeys.立上り
                End If
            End Get
        End Property

        Public Property Shape() As Belnedex.DrawingObjects.SdoGroupShape
            Get
                Return _shape
            End Get
            Set(ByVal value As Belnedex.DrawingObjects.SdoGroupShape)
                _shape = value
            End Set
        End Property

        ''' <summary>
        ''' Filled only by LoadXml, so it can be used after loading to look up the tube again.
        ''' </summary>
        Public ReadOnly Property ConnectedTubeKey() As Integer
            Get
                Return _connectedTubeKey
            End Get
        End Property

        '20100223 GHP追加ーーーーーー開始ーーーーー

        ''' <summary>
        ''' レデューサーの有無
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property HasReducer() As Boolean
            Get
                Return _hasReducer
            End Get
            Set(ByVal value As Boolean)
                _hasReducer = value
            End Set
        End Property
        ''' <summary>
        ''' 前段配管長さ
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property UpStreamLength() As Decimal
            Get
                Return _upStreamLength
            End Get
            Set(ByVal value As Decimal)
                _upStreamLength = value
            End Set
        End Property
        ''' <summary>
        ''' 後段配管長さ
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DownStreamLength() As Decimal
            Get
                Return _downStreamLength
            End Get
            Set(ByVal value As Decimal)
                _downStreamLength = value
            End Set
        End Property
        '20100223 GHP追加ーーーーーー終了ーーーーー

#End Region

#Region " Xml読み込み書き込み "

        Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
            MyBase.LoadXml(parent)

            '接続配管キー復元
            _connectedTubeKey = ConvertValue.ToInt(XmlTools.GetValue(parent, "ConnectedTubeKey"))

            ' The starting point is stored as its integer value and cast back to
            ' UpDownStreamStartingPointKeys.
            _upDownStreamStartingPoint = CType(ConvertValue.ToInt(XmlTools.GetValue(parent, "UpDownStreamStartingPoint")), UpDownStreamStartingPointKeys)
            _upDownHeight = ConvertValue.ToDecimal(XmlTools.GetValue(parent, "UpDownHeight"))
            _hasReducer = ConvertValue.ToBool(XmlTools.GetValue(parent, "HasReducer"))
            ' This mirrors AppendXml: the lengths are read only when HasReducer was saved as True,
            ' and otherwise they keep their initial 0.
            If _hasReducer Then
                _upStreamLength = ConvertValue.ToDecimal(XmlTools.GetValue(parent, "UpStreamLength"))
                _downStreamLength = ConvertValue.ToDecimal(XmlTools.GetValue(parent, "DownStreamLength"))
            End If

            '図面オブジェクト
            If parent.Item("Shape") IsNot Nothing AndAlso _floor IsNot Nothing Then
                ' Rebuilds the drawing shape only when a Shape element was saved and the item
                ' already has a floor; the Tag links the shape back to this item.
                _shape = DirectCast(_floor.Page.Shapes.Add(parent.Item("Shape"), CType(Nothing, SdoReadXmlIOArgs)), Belnedex.DrawingObjects.SdoGroupShape)
                _shape.Tag = Me
            End If

        End Sub

        Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
            MyBase.AppendXml(parent)

            ' The key is written only when a tube object is attached.
            If _connectedTube IsNot Nothing Then
                XmlTools.AppendValue(parent, "ConnectedTubeKey", _connectedTube.Key.ToString())
            End If

            XmlTools.AppendValue(parent, "UpDownStreamStartingPoint", CInt(_upDownStreamStartingPoint).ToString())
            XmlTools.AppendValue(parent, "UpDownHeight", _upDownHeight.ToString())
            XmlTools.AppendValue(parent, "HasReducer", _hasReducer.ToString())
            ' The reducer lengths are written under the same condition that LoadXml uses to read
            ' them back.
            If _hasReducer Then
                XmlTools.AppendValue(parent, "UpStreamLength", _upStreamLength.ToString())
                XmlTools.AppendValue(parent, "DownStreamLength", _downStreamLength.ToString())
            End If

            '図面オブジェクト
            If _shape IsNot Nothing Then

                ' The shape is serialized into its own child element, which LoadXml hands to
                ' Page.Shapes.Add.
                Dim ele As XmlElement = XmlTools.AppendElement(parent, "Shape")
                _shape.AppendXml(ele)

            End If

        End Sub

#End Region

    End Class

    <Serializable()> _
    Public Class UpDowns
        Inherits SpgDocumentCountKeyCollectionBase(Of UpDowns, UpDown)

        ''' <summary>
        ''' The collection is bound to both the document and its tubing system through the base
        ''' constructor.
        ''' </summary>
        Public Sub New(ByVal document As Document, ByVal ts As TubingSystem)
            MyBase.New(document, ts)
        End Sub

#Region " CreateItem "

        ''' <summary>
        ''' Factory used by the base collection, so every UpDown it creates is owned by this
        ''' collection and carries the requested key.
        ''' </summary>
        Protected Overrides Function CreateItem(ByVal key As Integer) As Object
            Return New UpDown(Me, key)
        End Function

#End Region

    End Class

End Namespace
