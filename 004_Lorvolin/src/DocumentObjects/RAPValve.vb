' Represents one RAP valve placed on a tube: a reference to its fixed master data, the tube it
' belongs to, and an image shape. Import copies another valve's master and shape onto this
' system's page. LoadXml turns the saved tube and master keys back into objects and rebuilds the
' shape, and AppendXml writes those keys and the shape. Both paths tag the shape with the valve.
Option Explicit On
Option Strict On

Imports System.Xml
Imports Belnedex.DrawingObjects
Imports Lorvolin.Utilitys.XmlTools

Namespace DocumentObjects
    ''' <summary>
    ''' RAP弁クラス
    ''' </summary>
    <Serializable()>
    Public Class RAPValve
        Inherits SpgDocumentCountKeyObjectItemBase(Of RAPValves, RAPValve)
        Private _master As FixedDataObjects.FixedRAPValve = Nothing
        Private _shape As SdoImageShape = Nothing
        Private _ownerTube As Tube = Nothing

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        Public Sub New(ownerCollection As RAPValves, key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub
        ''' <summary>
        ''' 指定業務型のインポート（図形インポート有り）
        ''' </summary>
        ''' <remarks>図郭設定で必要</remarks>
        Public Overrides Sub Import(item As RAPValve)
            MyBase.Import(item)
            _master = item.Master
            ' item.Shape is read for its pin, image and layer, so the source valve must carry a
            ' shape; the new shape is created only when none exists and is then overwritten by
            ' _shape.Import.
            If _shape Is Nothing Then
                _shape = _ownerCollection.TubingSystem.SdoPage.Shapes.AddImage(item.Shape.Pin, item.Shape.Image, item.Shape.LayerKey)
            End If
            _shape.Import(item.Shape)
            _shape.Refresh()
            _shape.Tag = Me
        End Sub

        ''' <summary>
        ''' 親管
        ''' </summary>
        Public Property OwnerTube() As Tube
            Get
                Return _ownerTube
            End Get
            Set(value As Tube)
                _ownerTube = value
            End Set
        End Property
        ''' <summary>
        ''' マスタ参照
        ''' </summary>
        Public Property Master() As FixedDataObjects.FixedRAPValve
            Get
                Return _master
            End Get
            Set(value As FixedDataObjects.FixedRAPValve)
                _master = value
            End Set
        End Property
        ''' <summary>図形</summary>
        Public Property Shape() As SdoImageShape
            Get
                Return _shape
            End Get
            Set(value As SdoImageShape)
                _shape = value
            End Set
        End Property
        ''' <summary>
        ''' ファイルから読込
        ''' </summary>
        Public Overrides Sub LoadXml(parent As System.Xml.XmlElement)
            MyBase.LoadXml(parent)
            Dim tmp As String = GetValue(parent, "OwnerTubeKey")
            If tmp.Length > 0 Then
                Dim tubeKey As Integer = CInt(tmp)
                ' The tube is looked up by key in the owning tubing system when this line runs, so
                ' that system's tubes need to be loaded before its RAP valves.
                _ownerTube = _ownerCollection.TubingSystem.Tubes(tubeKey)
            Else
                ' A missing OwnerTubeKey clears any previous tube.
                _ownerTube = Nothing
            End If
            tmp = GetValue(parent, "MasterKey")
            If tmp.Length > 0 Then
                Dim masterKey As Integer = CInt(tmp)
                ' A key of 0 or below leaves _master unchanged, and an absent MasterKey does the
                ' same.
                If masterKey > 0 Then _master = (FixedDataObjects.FixedDatas.RAPValves(masterKey))
            End If
            If parent.Item("Shape") IsNot Nothing Then
                ' Without a Shape element, _shape keeps its previous value.
                _shape = DirectCast(_ownerCollection.TubingSystem.SdoPage.Shapes.Add(parent.Item("Shape"), Nothing), SdoImageShape)
            End If
            ' After load the image of any shape is replaced with "ballvalve_h", whatever the XML held.
            If _shape IsNot Nothing Then
                _shape.Image = _ownerCollection.Root.ImageManager.GetImage("ballvalve_h")
                _shape.Tag = Me
            End If
        End Sub
        ''' <summary>
        ''' ファイルへ書込
        ''' </summary>
        Public Overrides Sub AppendXml(parent As System.Xml.XmlElement)
            MyBase.AppendXml(parent)
            ' The tube and master keys are written only when set; on load, a missing tube key
            ' clears the tube and a missing master key leaves the master unchanged.
            If _ownerTube IsNot Nothing Then AppendValue(parent, "OwnerTubeKey", _ownerTube.Key.ToString())
            If _master IsNot Nothing Then AppendValue(parent, "MasterKey", _master.Key.ToString())
            If _shape IsNot Nothing Then
                Dim elm As XmlElement = AppendElement(parent, "Shape")
                _shape.AppendXml(elm)
            End If
        End Sub
    End Class
End Namespace
