' Defines the document items for gateways, header joints and ice thermal storage units, each
' paired with a collection that builds items by integer key through CreateItem. An item can own a
' drawing shape on a tubing system's page. Import copies the base data and, by default, reuses or
' creates a shape and copies the source shape into it. LoadXml reads keys and a "Shape" child
' node, and AppendXml writes the same names back. A GateWay holds its own tubing system and only
' keeps its Shape node on load, while the other two build their shape at once on their
' collection's tubing system page and look up their master in FixedDatas by key.
Option Strict On

Imports System.Drawing
Imports System.Xml
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.Utilitys
Imports Belnedex.DrawingObjects

Namespace DocumentObjects
#Region "ゲートウェイ"
    ''' <summary>
    ''' ゲートウェイ
    ''' </summary>
    <Serializable()> _
    Public Class GateWay
        Inherits SpgDocumentCountKeyObjectItemBase(Of GateWays, GateWay)

        ''' <summary>
        ''' 構成品のプレートかコレクター
        ''' </summary>
        Private _linkUnits As ArrayList = Nothing
        ''' <summary>
        ''' ゾーン番号(1～11/0はゾーン未設定)
        ''' </summary>
        Private _zoneNumber As Integer = 0

        ''' <summary>
        ''' 属している配管系統
        ''' </summary>
        <NonSerialized()> Private _tubingSystem As TubingSystem = Nothing
        ''' <summary>
        ''' 親Shapeノード
        ''' </summary>
        Private _parentShape As XmlElement = Nothing
        ''' <summary>
        ''' Shape
        ''' </summary>
        Private _shape As SdoImageShape = Nothing

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="ownerCollection">コレクション</param>
        ''' <param name="key">キー</param>
        Public Sub New(ByVal ownerCollection As GateWays, ByVal key As Integer)
            ' The owner and key go to the base class, and no tubing system or shape is set here.
            ' TubingSystem must be assigned before the shape-importing Import runs, because that
            ' path reads _tubingSystem.SdoPage.
            MyBase.New(ownerCollection, key)
        End Sub

        ''' <summary>
        ''' インポート
        ''' </summary>
        ''' <param name="item">ゲートウェイ</param>
        Public Overloads Sub Import(ByVal item As GateWay)
            ' Shapes are imported by default. Call the two-argument overload with False to copy
            ' only the base data and leave this gateway's shape untouched.
            Me.Import(item, True)
        End Sub
        ''' <summary>
        ''' インポート
        ''' </summary>
        ''' <param name="item">ゲートウェイ</param>
        ''' <param name="shapeImport">Shapeインポート</param>
        Public Overloads Sub Import(ByVal item As GateWay, _
                                    ByVal shapeImport As Boolean)
            'インポート
            MyBase.Import(item)

            ' An existing shape is reused. Otherwise a new image shape is added on this gateway's
            ' own tubing system page, so a gateway with no TubingSystem fails here. item.Shape is
            ' read in either case, so the source gateway must have a shape.
            If shapeImport = True Then
                '配管－Shape作成
                If _shape Is Nothing = True Then
                    '最後に追加
                    _shape = CType(_tubingSystem.SdoPage.Shapes.Add(SdoShapeTypes.イメージ, _
                                                                    -1, -1), SdoImageShape)
                End If
                '上段配管をインポート
                _shape.Import(item.Shape)
                ' Refresh runs after Import so it works on the copied data. Tag points the shape
                ' back to this gateway so code that starts from a shape can reach its item.
                _shape.Refresh()
                _shape.Tag = Me
            End If
        End Sub

        ''' <summary>
        ''' 属している配管系統
        ''' </summary>
        Public Property TubingSystem() As TubingSystem
            Get
                Return Me._tubingSystem
            End Get
            Set(ByVal value As TubingSystem)
                Me._tubingSystem = value
            End Set
        End Property
        ''' <summary>
        ''' 親Shapeノード
        ''' </summary>
        Public ReadOnly Property ParentShape() As XmlElement
            Get
                ' This is filled only by LoadXml, and only when the tubing system key resolved. It
                ' stays raw XML, and no shape is built from it in this class.
                Return Me._parentShape
            End Get
        End Property
        ''' <summary>
        ''' Shape
        ''' </summary>
        Public Property Shape() As SdoImageShape
            Get
                Return Me._shape
            End Get
            Set(ByVal value As SdoImageShape)
                Me._shape = value
            End Set
        End Property
        ''' <summary>
        ''' 垂直配管に接しているか
        ''' </summary>
        ''' <param name="pt">ピン座標</param>
        Public Function IsVertical(ByVal pt As SdoPoint) As Boolean
            ' The result starts as False and changes only when the pin lies on a segment of the
            ' shape's vertex path.
            Dim vertical As Boolean = False

            If Me._shape Is Nothing = False Then
                ' An upper bound of Count - 2 makes v + 1 the last vertex. With fewer than two
                ' vertices the loop does not run and the result is False.
                For v As Integer = 0 To Me.Shape.Vertexes.Count - 2
                    If SdoTools.PointOnLine(pt, _
                                            Me.Shape.Vertexes.Item(v), _
                                            Me.Shape.Vertexes.Item(v + 1)) = True Then
                        ' Only the first segment that contains the point decides the result, and
                        ' it is vertical when both ends share an X. For vertices
                        ' (10,0),(10,50),(40,50), point (10,20) hits the first segment and gives
                        ' True, while point (25,50) hits the second and gives False.
                        vertical = (Me.Shape.Vertexes.Item(v).X = Me.Shape.Vertexes.Item(v + 1).X)
                        Exit For
                    End If
                Next
            End If

            Return vertical
        End Function

        ''' <summary>
        ''' XMLロード
        ''' </summary>
        ''' <param name="parent">親ノード</param>
        Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
            MyBase.LoadXml(parent)

            '配管系統
            Dim tubingSystemKey As Integer = ConvertValue.ToInt(XmlTools.GetValue(parent, "TubingSystemKey"))
            ' The key is resolved against the document's TubingSystems, so those must already be
            ' loaded. When the key is missing or unknown, the tubing system and the Shape node are
            ' both left as they were.
            If Me._ownerCollection.Document.TubingSystems.Contains(tubingSystemKey) = True Then
                Me._tubingSystem = Me._ownerCollection.Document.TubingSystems.Item(tubingSystemKey)
                'Shape
                If parent.Item("Shape") Is Nothing = False Then
                    ' Only the XML element is kept and no shape object is created, so Shape stays
                    ' Nothing after a load until it is set or built by Import.
                    Me._parentShape = parent.Item("Shape")
                End If
            End If
        End Sub

        ''' <summary>
        ''' XML追加
        ''' </summary>
        ''' <param name="parent">親ノード</param>
        Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
            MyBase.AppendXml(parent)

            '配管系統
            If Me._tubingSystem Is Nothing = False Then
                ' TubingSystemKey is written only when a tubing system is set, and it uses the
                ' same key that LoadXml resolves.
                Call XmlTools.AppendValue(parent, _
                                          "TubingSystemKey", _
                                          Me._tubingSystem.Key.ToString)
            End If
            'Shape
            If Me._shape Is Nothing = False Then
                '上段配管
                Dim shapeParent As XmlElement = XmlTools.AppendElement(parent, "Shape")
                ' Only a live shape is written. A gateway that was loaded but never given a shape
                ' writes no Shape node, so its stored ParentShape is not carried into the output.
                Me._shape.AppendXml(shapeParent)
            End If

        End Sub
    End Class

    <Serializable()> _
    Public Class GateWays
        Inherits SpgDocumentCountKeyCollectionBase(Of GateWays, GateWay)

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="document">ドキュメント</param>
        Public Sub New(ByVal document As Document)
            ' No tubing system is passed to the base here and no object type is set. Each gateway
            ' carries its own system through TubingSystem instead.
            MyBase.New(document, DirectCast(Nothing, TubingSystem))
        End Sub

        Protected Overrides Function CreateItem(ByVal key As Integer) As Object
            ' The base calls this with a new key to make an item bound to this collection.
            Return New GateWay(Me, key)
        End Function
    End Class
#End Region
#Region "ヘッダージョイント"
    ''' <summary>
    ''' ヘッダージョイント
    ''' </summary>
    <Serializable()> _
    Public Class HeaderJoint
        Inherits SpgDocumentCountKeyObjectItemBase(Of HeaderJoints, HeaderJoint)

        ''' <summary>
        ''' マスタ
        ''' </summary>
        Private _master As FixedHeaderJoint = Nothing
        ''' <summary>
        ''' Shape
        ''' </summary>
        Private _shape As SdoShape = Nothing

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="ownerCollection">親コレクション</param>
        ''' <param name="key">キー</param>
        Public Sub New(ByVal ownerCollection As HeaderJoints, ByVal key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub

        ''' <summary>
        ''' インポート
        ''' </summary>
        Public Overloads Sub Import(ByVal item As HeaderJoint)
            Me.Import(item, True)
        End Sub
        ''' <summary>
        ''' インポート
        ''' </summary>
        Public Overloads Sub Import(ByVal item As HeaderJoint, _
                                    ByVal shapeImport As Boolean)
            'インポート
            MyBase.Import(item)
            ' The master is copied before the shape step and whatever the value of shapeImport.
            Me._master = item.Master

            ' A missing shape is added as an image on the collection's tubing system page, using
            ' the source's pin, image and layer. The source shape must be an SdoImageShape or the
            ' CType throws, and item.Shape is read even when this joint already has a shape.
            If shapeImport = True Then
                '配管－Shape作成
                If _shape Is Nothing = True Then
                    '最後に追加
                    _shape = Me._ownerCollection.TubingSystem.SdoPage.Shapes.AddImage(item.Shape.Pin, _
                                                                                           CType(item.Shape, SdoImageShape).Image, _
                                                                                           item.Shape.LayerKey)
                End If
                '上段配管をインポート
                _shape.Import(item.Shape)
                _shape.Refresh()
                ' Tag links the shape back to this joint, as LoadXml does for loaded shapes.
                _shape.Tag = Me
            End If
        End Sub

        ''' <summary>
        ''' マスタ
        ''' </summary>
        Public Property Master() As FixedHeaderJoint
            Get
                Return Me._master
            End Get
            Set(ByVal value As FixedHeaderJoint)
                Me._master = value
            End Set
        End Property
        ''' <summary>
        ''' Shape
        ''' </summary>
        Public Property Shape() As SdoShape
            Get
                Return Me._shape
            End Get
            Set(ByVal value As SdoShape)
                Me._shape = value
            End Set
        End Property
        ''' <summary>
        ''' XMLロード
        ''' </summary>
        ''' <param name="parent">親ノード</param>
        Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
            MyBase.LoadXml(parent)

            ' An empty MasterKey skips the lookup, and a non-numeric value makes CInt throw. A key
            ' of zero or below, or one missing from FixedDatas, leaves the master as it was.
            Dim key As String = XmlTools.GetValue(parent, "MasterKey")
            If key.Length > 0 Then
                Dim masterKey As Integer = CInt(key)
                If masterKey > 0 AndAlso FixedDatas.HeaderJoints.Contains(masterKey) = True Then
                    Me._master = FixedDatas.HeaderJoints.Item(masterKey)
                End If
            End If

            '_shape以降のノードで作成
            If parent.Item("Shape") Is Nothing = False Then
                ' The shape is built on the page of the collection's tubing system, so that
                ' collection needs a TubingSystem before loading. The width test and Tag below are
                ' skipped when there is no Shape node.
                Me._shape = CType(Me._ownerCollection.TubingSystem.SdoPage.Shapes.Add(parent.Item("Shape"), Nothing), SdoImageShape)
            End If

            ' When a shape exists, the image is chosen from the loaded width: a shape wider than 80 gets
            ' "header_double", one of 80 or less gets "header_single". For example, a width of 120
            ' gives the double image and a width of exactly 80 gives the single one.
            If Me._shape Is Nothing = False Then
                If _shape.Width > 80 Then
                    CType(_shape, SdoImageShape).Image = _ownerCollection.Root.ImageManager.GetImage("header_double")
                Else
                    CType(_shape, SdoImageShape).Image = _ownerCollection.Root.ImageManager.GetImage("header_single")
                End If

                _shape.Tag = Me
            End If
        End Sub

        ''' <summary>
        ''' XML追加
        ''' </summary>
        ''' <param name="parent">親ノード</param>
        Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
            MyBase.AppendXml(parent)

            'マスタ
            If Me._master Is Nothing = False Then
                ' MasterKey and Shape are written under the names LoadXml reads, so saving and
                ' then loading restores the master and rebuilds the shape. The image is chosen
                ' again from the width at that point.
                Call XmlTools.AppendValue(parent, _
                                          "MasterKey", _
                                          Me._master.Key.ToString)
            End If

            'Shape
            If Me._shape Is Nothing = False Then
                Dim shapeParent As XmlElement = XmlTools.AppendElement(parent, "Shape")
                Me._shape.AppendXml(shapeParent)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' ヘッダージョイントコレクション
    ''' </summary>
    <Serializable()> _
    Public Class HeaderJoints
        Inherits SpgDocumentCountKeyCollectionBase(Of HeaderJoints, HeaderJoint)

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="document">ドキュメント</param>
        Public Sub New(ByVal document As Document, ByVal ts As TubingSystem)
            ' The tubing system passed here is the one whose page LoadXml and Import use for each
            ' joint's shape. It must not be Nothing if any joint will have a shape.
            MyBase.New(document, ts)

            ' Marks the items in this collection with the header object type.
            Me._objectType = PpgGlobalModule.ObjectTypeKeys.ヘッダー
        End Sub

        Protected Overrides Function CreateItem(ByVal key As Integer) As Object
            Return New HeaderJoint(Me, key)
        End Function
    End Class
#End Region
#Region "氷蓄熱ユニット"
    ''' <summary>
    ''' 氷蓄熱ユニット
    ''' </summary>
    <Serializable()> _
    Public Class IceThermalStorageUnit
        Inherits SpgDocumentCountKeyObjectItemBase(Of IceThermalStorageUnits, IceThermalStorageUnit)

        ''' <summary>
        ''' 室名
        ''' </summary>
        Private _roomName As String = ""
        ''' <summary>
        ''' 図面番号
        ''' </summary>
        Private _drawingNumber As String = ""
        ''' <summary>
        ''' マスタ
        ''' </summary>
        Private _master As FixedIceThermalStorageUnit = Nothing
        ''' <summary>
        ''' Shape
        ''' </summary>
        Private _shape As SdoShape = Nothing

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="ownerCollection">親コレクション</param>
        ''' <param name="key">キー</param>
        Public Sub New(ByVal ownerCollection As IceThermalStorageUnits, ByVal key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub

        ''' <summary>
        ''' インポート
        ''' </summary>
        ''' <param name="item">蓄熱槽</param>
        Public Overloads Sub Import(ByVal item As IceThermalStorageUnit)
            Me.Import(item, True)
        End Sub
        ''' <summary>
        ''' インポート
        ''' </summary>
        ''' <param name="item">蓄熱槽</param>
        ''' <param name="shapeImport">Shapeインポート</param>
        Public Overloads Sub Import(ByVal item As IceThermalStorageUnit, _
                                    ByVal shapeImport As Boolean)
            'インポート
            MyBase.Import(item)

            ' Shape handling matches HeaderJoint. A missing shape is built on the collection's
            ' tubing system page from the source's pin, image and layer, and the source shape must
            ' be an SdoImageShape.
            If shapeImport = True Then
                '配管－Shape作成
                If _shape Is Nothing = True Then
                    '最後に追加
                    _shape = Me._ownerCollection.TubingSystem.SdoPage.Shapes.AddImage(item.Shape.Pin, _
                                                                                           CType(item.Shape, SdoImageShape).Image, _
                                                                                           item.Shape.LayerKey)
                End If
                '上段配管をインポート
                _shape.Import(item.Shape)
                _shape.Refresh()
                _shape.Tag = Me
            End If

            ' Unlike HeaderJoint, the master is copied after the shape step. It is still copied
            ' whether or not shapes are imported.
            Me._master = item.Master
        End Sub

        ''' <summary>
        ''' マスタ
        ''' </summary>
        Public Property Master() As FixedIceThermalStorageUnit
            Get
                Return Me._master
            End Get
            Set(ByVal value As FixedIceThermalStorageUnit)
                Me._master = value
            End Set
        End Property
        ''' <summary>
        ''' Shape
        ''' </summary>
        Public Property Shape() As SdoShape
            Get
                Return Me._shape
            End Get
            Set(ByVal value As SdoShape)
                Me._shape = value
            End Set
        End Property
        ''' <summary>
        ''' ブロック座標
        ''' </summary>
        Public ReadOnly Property BlockIndex() As Point
            Get
                ' The block is (0, 0) when there is no shape.
                Dim blockX As Integer = 0
                Dim blockY As Integer = 0

                If Me._shape Is Nothing = False Then
                    ' CInt rounds the pin to the nearest integer, and \ then divides by 200,
                    ' truncating toward zero. Pin (450.7, 199.2) becomes 451 and 199 and gives
                    ' block (2, 0). A pin X of -150 also gives 0, so both sides of the origin
                    ' share block 0.
                    blockX = CInt(Me._shape.Pin.X) \ 200
                    blockY = CInt(Me._shape.Pin.Y) \ 200
                End If

                Return New Point(blockX, blockY)
            End Get
        End Property
        ''' <summary>
        ''' 室名
        ''' </summary>
        Public Property RoomName() As String
            Get
                Return Me._roomName
            End Get
            Set(ByVal value As String)
                Me._roomName = value
            End Set
        End Property
        ''' <summary>
        ''' 図面番号
        ''' </summary>
        Public Property DrawingNumber() As String
            Get
                Return Me._drawingNumber
            End Get
            Set(ByVal value As String)
                Me._drawingNumber = value
            End Set
        End Property
        ''' <summary>
        ''' XMLロード
        ''' </summary>
        ''' <param name="parent">親ノード</param>
        Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
            Call MyBase.LoadXml(parent)

            Me._roomName = XmlTools.GetValue(parent, "RoomName")
            Me._drawingNumber = XmlTools.GetValue(parent, "DrawingNumber")
            ' When DrawingNumber is absent or empty, DrawingNo is read in its place. AppendXml
            ' writes only DrawingNumber, so a value read through DrawingNo is saved under
            ' DrawingNumber from then on.
            If String.IsNullOrEmpty(Me._drawingNumber) Then
                Me._drawingNumber = XmlTools.GetValue(parent, "DrawingNo")
            End If

            ' An empty MasterKey leaves the master unset. CInt throws on a non-numeric value.
            Dim masterKeyText As String = XmlTools.GetValue(parent, "MasterKey")
            Dim masterKey As Integer = 0
            If masterKeyText.Length > 0 Then masterKey = CInt(masterKeyText)
            ' A key of zero or below, or one not in FixedDatas, leaves the master as it was.
            If masterKey > 0 AndAlso FixedDatas.IceThermalStorageUnits.Contains(masterKey) = True Then
                Me._master = FixedDatas.IceThermalStorageUnits.Item(masterKey)
            End If
            '_shape以降のノードで作成
            If parent.Item("Shape") Is Nothing = False Then
                ' As with header joints, the collection must have a TubingSystem with a page
                ' before a Shape node is loaded.
                Me._shape = CType(Me._ownerCollection.TubingSystem.SdoPage.Shapes.Add(parent.Item("Shape"), Nothing), SdoImageShape)
            End If
            ' The image comes from the master's ImageKey, and is set only when both the shape and
            ' the master are present.
            If Me._shape Is Nothing = False Then
                If Me._master Is Nothing = False Then
                    CType(_shape, SdoImageShape).Image = _ownerCollection.Root.ImageManager.GetImage(_master.ImageKey)
                End If

                ' Tag is set even when no master supplied an image.
                _shape.Tag = Me
            End If
        End Sub
        ''' <summary>
        ''' XML追加
        ''' </summary>
        ''' <param name="parent">親ノード</param>
        Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
            Call MyBase.AppendXml(parent)

            ' RoomName and DrawingNumber are written even when they are empty, unlike MasterKey
            ' and Shape, which are written only when present.
            Call XmlTools.AppendValue(parent, _
                                      "RoomName", _
                                      Me._roomName)
            Call XmlTools.AppendValue(parent, _
                                      "DrawingNumber", _
                                      Me._drawingNumber)

            'マスタ
            If Me._master Is Nothing = False Then
                Call XmlTools.AppendValue(parent, _
                                          "MasterKey", _
                                          Me._master.Key.ToString)
            End If

            'Shape
            If Me._shape Is Nothing = False Then
                '上段配管
                Dim shapeParent As XmlElement = XmlTools.AppendElement(parent, "Shape")
                Me._shape.AppendXml(shapeParent)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' 氷蓄熱ユニットコレクション
    ''' </summary>
    <Serializable()> _
    Public Class IceThermalStorageUnits
        Inherits SpgDocumentCountKeyCollectionBase(Of IceThermalStorageUnits, IceThermalStorageUnit)

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="document">ドキュメント</param>
        Public Sub New(ByVal document As Document, ByVal ts As TubingSystem)
            MyBase.New(document, ts)

            ' Marks the items in this collection with the ice thermal storage unit object type.
            Me._objectType = PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット
        End Sub

        Protected Overrides Function CreateItem(ByVal key As Integer) As Object
            Return New IceThermalStorageUnit(Me, key)
        End Function

        ''' <summary>
        ''' 配置出来る代表(マスター参照用)
        ''' </summary>
        Public ReadOnly Property Typical() As IceThermalStorageUnit
            Get
                Dim itsu As IceThermalStorageUnit

                ' The representative is the item at position 0, or Nothing when the collection is
                ' empty, so callers must check for Nothing before reading its master.
                If Me.Count > 0 Then
                    itsu = Me.ItemAt(0)
                Else
                    itsu = Nothing
                End If

                Return itsu
            End Get
        End Property
    End Class
#End Region
End Namespace
