' Document item for a cleanless piping kit, linking a fixed master record and an image shape on
' the tubing system's drawing page to a count key within its CleanlessPipingKits collection.
' Import copies another item and can duplicate its shape. LoadXml and AppendXml round-trip the
' master key and the shape element. Both Import and LoadXml set the shape's Tag back to this item,
' so the drawing leads to the document object.
Imports System.Xml
Imports Lorvolin.Utilitys

Namespace DocumentObjects

    <Serializable()>
    Public Class CleanlessPipingKit
        Inherits SpgDocumentCountKeyObjectItemBase(Of CleanlessPipingKits, CleanlessPipingKit)

        Private _master As FixedDataObjects.FixedCleanlessPipingKit = Nothing
        Private _shape As Belnedex.DrawingObjects.SdoImageShape = Nothing
        Private _outdoorUnitKey As Integer = 0

        ''' <summary>
        ''' Copies item including its shape.
        ''' </summary>
        Public Sub Import(ByVal item As CleanlessPipingKit)

            Import(item, True)

        End Sub

        Public Property ObjectType As ObjectTypeKeys
            Get
                Return _objectType
            End Get
            Set(ByVal value As ObjectTypeKeys)
                _objectType = value
            End Set
        End Property

        ''' <summary>
        ''' With shapeImport set, a new image shape is created at the source pin, image and layer
        ''' only if none exists yet. Otherwise the existing shape is reused and overwritten from
        ''' item.Shape.
        ''' </summary>
        Public Sub Import(ByVal item As CleanlessPipingKit, ByVal shapeImport As Boolean)

            MyBase.Import(item)
            _master = item.Master
            If shapeImport Then
                If _shape Is Nothing Then
                    _shape = _ownerCollection.TubingSystem.SdoPage.Shapes.AddImage(item.Shape.Pin, item.Shape.Image, item.Shape.LayerKey)
                End If
                _shape.Import(item.Shape)
                _shape.Refresh()
                _shape.Tag = Me
            End If

        End Sub

        Public Property Master As FixedDataObjects.FixedCleanlessPipingKit
            Get
                Return _master
            End Get
            Set(ByVal value As FixedDataObjects.FixedCleanlessPipingKit)
                _master = value
            End Set
        End Property

        Public Property Shape As Belnedex.DrawingObjects.SdoImageShape
            Get
                Return _shape
            End Get
            Set(ByVal value As Belnedex.DrawingObjects.SdoImageShape)
                _shape = value
            End Set
        End Property

        Public Property OutdoorUnitKey As Integer
            Get
                Return _outdoorUnitKey
            End Get
            Set(value As Integer)
                _outdoorUnitKey = value
            End Set
        End Property

        Public Overrides Sub LoadXml(ByVal parent As XmlElement)

            MyBase.LoadXml(parent)

            ' An empty MasterKey, or a key of 0 or less, leaves _master unchanged; a non-numeric
            ' value makes CInt throw.
            Dim val As String = XmlTools.GetValue(parent, "MasterKey")
            If val.Length > 0 Then
                Dim key As Integer = CInt(val)
                If 0 < key Then
                    _master = FixedDataObjects.FixedDatas.CleanlessPipingKits(key)
                End If
            End If

            If (Not IsNothing(parent("Shape"))) Then
                _shape = _ownerCollection.TubingSystem.SdoPage.Shapes.Add(parent("Shape"), Nothing)
            End If
            ' The image is not kept from the XML but replaced with the one the image manager
            ' returns for "cleanless_pipingkit".
            If _shape IsNot Nothing Then
                _shape.Image = _ownerCollection.Root.ImageManager.GetImage("cleanless_pipingkit")
                _shape.Tag = Me
            End If

        End Sub

        Public Overrides Sub AppendXml(ByVal parent As XmlElement)

            MyBase.AppendXml(parent)

            ' MasterKey and Shape are written only when set, matching LoadXml, which skips absent
            ' elements.
            If (Not _master Is Nothing) Then
                XmlTools.AppendValue(parent, "MasterKey", _master.Key.ToString)
            End If

            If Not _shape Is Nothing Then
                Dim el As XmlElement = XmlTools.AppendElement(parent, "Shape")
                _shape.AppendXml(el)
            End If

        End Sub

        Public Sub New(ByVal ownerCollection As CleanlessPipingKits, ByVal key As Integer)
            MyBase.New(ownerCollection, key)

        End Sub

    End Class
End Namespace
