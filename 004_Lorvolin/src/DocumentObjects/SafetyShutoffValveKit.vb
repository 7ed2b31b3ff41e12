' Represents one safety shutoff valve kit in a document, a keyed item linked to a fixed master
' record and to an image shape on a drawing page. Import copies another kit and can rebuild its
' shape. LoadXml restores the master by key and recreates the shape from XML, and AppendXml writes
' the same MasterKey and Shape entries back. The shape's Tag points back to its kit.
Imports System.Xml
Imports Belnedex.DrawingObjects
Imports Lorvolin.Utilitys

Namespace DocumentObjects
    <Serializable()> _
    Public Class SafetyShutoffValveKit
        Inherits SpgDocumentCountKeyObjectItemBase(Of SafetyShutoffValveKits, SafetyShutoffValveKit)

        Private _master As Lorvolin.FixedDataObjects.FixedSafetyShutoffValveKit = Nothing
        Private _shape As SdoShape = Nothing

        Public Sub New(ByVal ownerCollection As SafetyShutoffValveKits, ByVal key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub

        Public Overloads Sub Import(ByVal item As SafetyShutoffValveKit)
            Me.Import(item, True)
        End Sub

        ''' <summary>
        ''' The master reference is copied, not looked up again. With shapeImport True and no shape
        ''' yet, an image shape is made on the tubing system page from the source's pin, image and
        ''' layer. The source shape's state is then copied in and its Tag set to this kit.
        ''' </summary>
        Public Overloads Sub Import(ByVal item As SafetyShutoffValveKit, ByVal shapeImport As Boolean)
            MyBase.Import(item)
            '安全しゃ断弁マスタか。
            _master = item.Master
            If shapeImport Then
                If _shape Is Nothing Then _shape = _ownerCollection.TubingSystem.SdoPage.Shapes.AddImage(item.Shape.Pin, CType(item.Shape, SdoImageShape).Image, item.Shape.LayerKey)
                _shape.Import(item.Shape)
                _shape.Refresh()
                _shape.Tag = Me
            End If
        End Sub

        '安全しゃ断弁キットマスタ
        Public Property Master() As Lorvolin.FixedDataObjects.FixedSafetyShutoffValveKit
            Get
                Return _master
            End Get
            Set(ByVal Value As Lorvolin.FixedDataObjects.FixedSafetyShutoffValveKit)
                _master = Value
            End Set
        End Property

        '図形
        Public Property Shape() As SdoShape
            Get
                Return _shape
            End Get
            Set(ByVal value As SdoShape)
                _shape = value
            End Set
        End Property

        Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
            MyBase.LoadXml(parent)

            ' The master is set only for a non-empty, positive key present in the fixed kit table;
            ' otherwise it is left as it was.
            Dim masterKey As String = XmlTools.GetValue(parent, "MasterKey")
            If masterKey.Length > 0 Then
                Dim _masterKey As Integer = CInt(masterKey)
                If _masterKey > 0 Then
                    If Lorvolin.FixedDataObjects.FixedDatas.SafetyShutoffValveKits.Contains(_masterKey) Then
                        _master = Lorvolin.FixedDataObjects.FixedDatas.SafetyShutoffValveKits(_masterKey)
                    End If
                End If
            End If

            If Not parent.Item("Shape") Is Nothing Then
                ' In 系統図 mode the shape goes on the tubing system page, otherwise on the floor
                ' page. With neither, no shape is created.
                If _ownerCollection.TubingSystem.DrawingMode = DrawingModeKeys.系統図 Then
                    _shape = CType(_ownerCollection.TubingSystem.SdoPage.Shapes.Add(parent.Item("Shape"), Nothing), SdoImageShape)
                ElseIf Not _floor Is Nothing Then
                    _shape = CType(_floor.Page.Shapes.Add(parent.Item("Shape"), Nothing), SdoImageShape)
                End If
            End If
            ' After loading, the image is always set from the image manager, and the Tag links the
            ' shape back to this kit.
            If Not _shape Is Nothing Then
                CType(_shape, SdoImageShape).Image = _ownerCollection.Root.ImageManager.GetImage("safety_shutoff_valve_kit")
                _shape.Tag = Me
            End If
        End Sub

        Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
            MyBase.AppendXml(parent)
            '安全しゃ断弁マスタか。
            If Not _master Is Nothing Then
                ' MasterKey and Shape are written only when set, matching the optional reads in
                ' LoadXml.
                XmlTools.AppendValue(parent, "MasterKey", _master.Key.ToString)
            End If
            If Not _shape Is Nothing Then
                Dim shapeElement As System.Xml.XmlElement = XmlTools.AppendElement(parent, "Shape")
                _shape.AppendXml(shapeElement)
            End If
        End Sub
    End Class
End Namespace
