' Represents one solenoid valve: a reference to its fixed master data and an image shape. Import
' copies the master and can rebuild the shape on this system's page. LoadXml looks up the saved
' master key in the fixed data, places the shape on the page that suits the drawing mode, and then
' resets its image. AppendXml writes the master key and the shape. Both import and load tag the
' shape with the valve.
Option Explicit On
Option Strict On

Imports System.Xml
Imports Belnedex.DrawingObjects
Imports Lorvolin.Utilitys.XmlTools
Imports Lorvolin.PpgGlobalModule

Namespace DocumentObjects
    ''' <summary>
    ''' 電磁弁オブジェクトクラス
    ''' </summary>
    <Serializable()>
    Public Class SolenoidValve
        Inherits SpgDocumentCountKeyObjectItemBase(Of SolenoidValves, SolenoidValve)
        Private _master As FixedDataObjects.FixedSolenoidValve = Nothing
        Private _shape As SdoShape = Nothing

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        Public Sub New(ownerCollection As SolenoidValves, key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub

        ''' <summary>
        ''' 指定業務型のインポート（図形インポート有り）
        ''' </summary>
        ''' <remarks>図郭設定で必要</remarks>
        Public Overloads Sub Import(item As SolenoidValve)
            Import(item, True)
        End Sub
        ''' <summary>
        ''' 指定業務型のインポート（図形インポート有り/無し）
        ''' </summary>
        ''' <param name="shapeImport">インポート図形</param>
        ''' <remarks>図郭設定で必要</remarks>
        Public Overloads Sub Import(item As SolenoidValve, shapeImport As Boolean)
            MyBase.Import(item)
            ' The master is copied even when shapeImport is False.
            _master = item.Master
            If shapeImport = True Then
                If _shape Is Nothing Then
                    ' The source shape is cast to SdoImageShape to get its image, so it must be an
                    ' image shape; the new shape is created only when none exists, and later
                    ' imports overwrite it.
                    _shape = _ownerCollection.TubingSystem.SdoPage.Shapes.AddImage(item.Shape.Pin, DirectCast(item.Shape, SdoImageShape).Image, item.Shape.LayerKey)
                End If
                _shape.Import(item.Shape)
                _shape.Refresh()
                _shape.Tag = Me
            End If
        End Sub

        ''' <summary>
        ''' マスタ参照
        ''' </summary>
        Public Property Master() As FixedDataObjects.FixedSolenoidValve
            Get
                Return _master
            End Get
            Set(value As FixedDataObjects.FixedSolenoidValve)
                _master = value
            End Set
        End Property
        ''' <summary>
        ''' 図形
        ''' </summary>
        Public Property Shape() As SdoShape
            Get
                Return _shape
            End Get
            Set(value As SdoShape)
                _shape = value
            End Set
        End Property

        ''' <summary>
        ''' xmlから読込
        ''' </summary>
        Public Overrides Sub LoadXml(parent As System.Xml.XmlElement)
            MyBase.LoadXml(parent)
            Dim tmp As String = GetValue(parent, "MasterKey")
            If tmp.Length > 0 Then
                Dim masterKey As Integer = CInt(tmp)
                ' A key of 0 or below, or a key absent from the fixed solenoid valve data, leaves
                ' _master unchanged.
                If masterKey > 0 AndAlso FixedDataObjects.FixedDatas.SolenoidValves.Contains(masterKey) = True Then _master = FixedDataObjects.FixedDatas.SolenoidValves(masterKey)
            End If
            If parent.Item("Shape") IsNot Nothing Then
                ' 系統図 mode uses the tubing system's page. Other modes use the floor's page, and
                ' only when a floor is set.
                If _ownerCollection.TubingSystem.DrawingMode = DrawingModeKeys.系統図 Then
                    _shape = DirectCast(_ownerCollection.TubingSystem.SdoPage.Shapes.Add(parent.Item("Shape"), Nothing), SdoImageShape)
                Else
                    ' Without a floor, or without a Shape element, no shape is created and _shape
                    ' keeps its previous value.
                    If _floor IsNot Nothing Then
                        _shape = DirectCast(_floor.Page.Shapes.Add(parent.Item("Shape"), Nothing), SdoImageShape)
                    End If
                End If
            End If
            ' After load the image of any shape is always reset to "solenoid_valve", so every valve draws with
            ' the same image.
            If _shape IsNot Nothing Then
                DirectCast(_shape, SdoImageShape).Image = _ownerCollection.Root.ImageManager.GetImage("solenoid_valve")
                _shape.Tag = Me
            End If

        End Sub
        ''' <summary>
        ''' xmlへ格納
        ''' </summary>
        Public Overrides Sub AppendXml(parent As System.Xml.XmlElement)
            MyBase.AppendXml(parent)
            ' MasterKey is written only when a master is set, and the Shape element only when a
            ' shape exists; LoadXml treats both as optional.
            If _master IsNot Nothing Then AppendValue(parent, "MasterKey", _master.Key.ToString())
            If _shape IsNot Nothing Then
                Dim elm As XmlElement = AppendElement(parent, "Shape")
                _shape.AppendXml(elm)
            End If
        End Sub
    End Class
End Namespace
