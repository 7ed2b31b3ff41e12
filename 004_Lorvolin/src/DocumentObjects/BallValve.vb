' Represents a ball valve on a tube in a tubing system drawing. It holds the master data record,
' the image shape on the tubing system page and the tube it sits on. Import copies another valve,
' reusing or creating the shape. LoadXml and AppendXml round-trip it, storing the tube and the
' master as integer keys and rebuilding the shape from its own XML element. On every load the
' valve image is chosen again from the owner tube's orientation at the valve pin.
Imports Belnedex.DrawingObjects

Imports Lorvolin.FixedDataObjects
Imports Lorvolin.NameManageObjects

Imports Lorvolin.Utilitys.XmlTools
Imports Lorvolin.Utilitys.ConvertValue

Namespace DocumentObjects

    ''' <summary>
    ''' Ball Valveクラス
    ''' </summary>
    <Serializable()>
    Public Class BallValve
        Inherits SpgDocumentCountKeyObjectItemBase(Of BallValves, BallValve)

        ''' <summary>
        ''' |固定データ|Ball Valveマスタ
        ''' </summary>
        Private _master As FixedBallValve = Nothing

        ''' <summary>
        ''' |図面|配管|
        ''' </summary>
        Private _shape As SdoImageShape = Nothing

        ''' <summary>
        ''' Ball Valveを取り付ける管
        ''' </summary>
        Private _ownerTube As Tube = Nothing

        ''' <summary>
        ''' |図面|配管|Ball Valve
        ''' </summary>
        ''' <param name="ownerCollection"></param>
        ''' <param name="key"></param>
        Public Sub New(ownerCollection As BallValves, key As Integer)

            MyBase.New(ownerCollection, key)

        End Sub

        ''' <summary>
        ''' インポート
        ''' </summary>
        ''' <param name="item"></param>
        Public Overloads Overrides Sub Import(item As BallValve)

            ' item and item.Shape must be non-Nothing. The owner tube is not set by this method.
            MyBase.Import(item)

            Me._master = item.Master

            ' An existing shape is reused. Otherwise a new image shape is added to the tubing
            ' system page at the source pin, image and layer, and the source shape's properties
            ' are then imported into it.
            If Me._shape Is Nothing Then

                Me._shape = _
                    _ownerCollection.TubingSystem.SdoPage.Shapes.AddImage(
                        item.Shape.Pin, item.Shape.Image, item.Shape.LayerKey
                    )

            End If

            Me._shape.Import(item.Shape)
            Me._shape.Refresh()

            ' Tag links the shape back to this valve.
            Me._shape.Tag = Me

        End Sub

        ''' <summary>
        ''' Ball Valveを取り付ける管
        ''' </summary>
        Public Property OwnerTube() As Tube

            Get

                Return Me._ownerTube

            End Get

            Set(value As Tube)

                Me._ownerTube = value

            End Set

        End Property

        ''' <summary>
        ''' |固定データ|Ball Valveマスタ
        ''' </summary>
        Public Property Master() As FixedBallValve

            Get

                Return Me._master

            End Get

            Set(value As FixedBallValve)

                Me._master = value

            End Set

        End Property

        ''' <summary>
        ''' |図面|配管|Ball Valve図形
        ''' </summary>
        Public Property Shape() As SdoImageShape

            Get

                Return Me._shape

            End Get

            Set(value As SdoImageShape)

                Me._shape = value

            End Set

        End Property

        ''' <summary>
        ''' XmlElementからのインポート
        ''' </summary>
        ''' <param name="parent">親のXmlElement</param>
        Public Overloads Overrides Sub LoadXml(parent As System.Xml.XmlElement)

            MyBase.LoadXml(parent)

            ' Ball Valveを取り付ける管のKey取出し
            Dim bvfk As String = GetValue(parent, "OwnerTubeKey")

            ' OwnerTubeの取出し
            If bvfk.Length > 0 Then

                ' CInt throws on non-numeric text. The key is looked up in the tubing system's
                ' Tubes, so that tube has to be present there when this runs.
                Dim tbk As Integer = CInt(bvfk)
                Me._ownerTube = _ownerCollection.TubingSystem.Tubes(tbk)

            Else

                Me._ownerTube = Nothing

            End If

            Dim _img As String

            ' マスタの取出し
            Dim mks As String = GetValue(parent, "MasterKey")
            If mks.Length > 0 Then

                Dim mk As Integer = CInt(mks)
                ' A key of zero or less leaves the current master unchanged.
                If mk > 0 Then Me._master = FixedDatas.BallValves(mk)

            End If

            ' 図面の取出し
            If parent("Shape") IsNot Nothing Then

                Me._shape = CType(Me._ownerCollection.TubingSystem.SdoPage.Shapes.Add(parent("Shape"), Nothing), SdoImageShape)

            End If

            ' Without a Shape element there is nothing to draw, so neither the image nor Tag is
            ' set.
            If Me._shape Is Nothing Then Exit Sub

            _img = "ballvalve_h"

            ' ownerTubeが有り、垂直である場合、ballvalve_vを設定
            If Me._ownerTube IsNot Nothing Then

                ' ballvalve_v is used when the owner tube is vertical at the valve pin.
                ' ballvalve_h is used otherwise, and also when there is no owner tube.
                _img = If(Me._ownerTube.IsVertical(Me._shape.Pin), "ballvalve_v", "ballvalve_h")

            End If

            Me._shape.Image = Me._ownerCollection.Root.ImageManager.GetImage(_img)

            Me._shape.Tag = Me

        End Sub

        ''' <summary>
        ''' コレクション内の要素をXmlElementへXml形式で流し込み
        ''' </summary>
        ''' <param name="parent">親のXmlElement</param>
        Public Overloads Overrides Sub AppendXml(parent As System.Xml.XmlElement)

            MyBase.AppendXml(parent)

            ' Tube
            If Me._ownerTube IsNot Nothing Then

                ' Keys are written only for non-Nothing references, and LoadXml resolves a key
                ' only when its text is non-empty.
                AppendValue(parent, "OwnerTubeKey", Me._ownerTube.Key.ToString)

            End If

            ' マスタ
            If Me._master IsNot Nothing Then

                AppendValue(parent, "MasterKey", Me._master.Key.ToString)

            End If

            ' 図面

            If Me._shape IsNot Nothing Then

                Dim elmWk As System.Xml.XmlElement = AppendElement(parent, "Shape")
                Me._shape.AppendXml(elmWk)

            End If

        End Sub

    End Class

End Namespace
