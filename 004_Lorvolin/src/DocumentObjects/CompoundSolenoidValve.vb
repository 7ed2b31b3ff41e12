' Holds one compound solenoid valve in a tubing system document: a reference to its fixed master
' data, its drawing shape, and an output three-way tube. CompoundSolenoidValves creates each
' instance with its key. Import copies another valve's master and, by default, its shape. LoadXml
' and AppendXml round-trip the master as a MasterKey value and the shape as a nested Shape
' element. Both shape paths place the shape on the owner collection's TubingSystem.SdoPage and set
' the shape's Tag back to this valve.
Option Explicit On

Namespace DocumentObjects

    ''' <summary>
    ''' 集合電磁弁クラス
    ''' </summary>
    <Serializable()> _
    Public Class CompoundSolenoidValve
        Inherits SpgDocumentCountKeyObjectItemBase(Of CompoundSolenoidValves, _
                                                       CompoundSolenoidValve)

#Region "デフォルトパラメータ"

        ''' <summary>
        ''' Fixed master entry for this valve; Import shares it with the source by reference, and
        ''' XML stores it only by its Key.
        ''' </summary>
        Private _master As FixedDataObjects.FixedCompoundSolenoidValve = Nothing

#End Region

#Region "図形データ"

        ''' <summary>
        ''' Drawing shape on the owning tubing system's page; it stays Nothing until Import or
        ''' LoadXml creates it.
        ''' </summary>
        Private _shape As Belnedex.DrawingObjects.SdoShape = Nothing

#End Region

#Region "オブジェクト作成、初期化"

        Sub New(ByVal ownerCollection As CompoundSolenoidValves, _
                ByVal key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub

#End Region

#Region "プロパティ"

        ''' <summary>マスタ</summary>
        Public Property Master() As FixedDataObjects.FixedCompoundSolenoidValve
            Get
                Return _master
            End Get
            Set(ByVal value As FixedDataObjects.FixedCompoundSolenoidValve)
                _master = value
            End Set
        End Property

        ''' <summary>図形データ</summary>
        Public Property Shape() As Belnedex.DrawingObjects.SdoShape
            Get
                Return _shape
            End Get
            Set(ByVal value As Belnedex.DrawingObjects.SdoShape)
                _shape = value
            End Set
        End Property

#End Region

#Region "メソッド"

        ''' <summary>
        ''' 集合電磁弁のコピー
        ''' </summary>
        ''' <param name="item">コピー元集合電磁弁</param>
        Public Overloads Sub Import(ByVal item As CompoundSolenoidValve)

            ' Copying the shape is the default for the one-argument overload.
            Me.Import(item, True)

        End Sub


        ''' <summary>
        ''' 集合電磁弁のコピー
        ''' </summary>
        ''' <param name="item">コピー元集合電磁弁</param>
        ''' <param name="shapeImport">図形コピーするかどうか</param>
        Public Overloads Sub Import(ByVal item As CompoundSolenoidValve, _
                                        ByVal shapeImport As Boolean)

            MyBase.Import(item)

            _master = item.Master

            ' When False, only the base data and the master are copied, and any existing shape is
            ' left as it is.
            If shapeImport Then

                ' A new image shape is added only when none exists yet, using the source's pin,
                ' image and layer; the source shape must be an SdoImageShape or the cast fails. An
                ' existing shape is reused and then overwritten by the Import below.
                If _shape Is Nothing Then
                    _shape = _ownerCollection.TubingSystem.SdoPage.Shapes.AddImage( _
                                                        item.Shape.Pin, _
                                                        CType(item.Shape, Belnedex.DrawingObjects.SdoImageShape).Image, _
                                                        item.Shape.LayerKey)
                End If
                _shape.Import(item.Shape)
                _shape.Refresh()

                ' Tag points back to this valve so the shape can be traced to its owning item.
                _shape.Tag = Me
            End If
        End Sub

        Private _out3WayTube As Tube = Nothing

        ''' <summary>出力3方管</summary>
        Public Property Out3WayTube() As Tube
            Get
                Return _out3WayTube
            End Get
            Set(ByVal value As Tube)
                _out3WayTube = value
            End Set
        End Property

        ''' <summary>
        ''' XML読み込み
        ''' </summary>
        ''' <param name="parent">親XMLエレメント</param>
        Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)

            MyBase.LoadXml(parent)

            ' An empty value means no master was saved, and a non-numeric value makes the CType
            ' conversion throw. A key of zero or below leaves the master unset: "0" keeps Nothing,
            ' while "3" looks up FixedDatas.CompoundSolenoidValves.Item(3).
            Dim s As String = Utilitys.XmlTools.GetValue(parent, "MasterKey")
            If s.Length > 0 Then
                Dim i As Integer
                i = CType(s, Integer)
                If i > 0 Then
                    _master = FixedDataObjects.FixedDatas.CompoundSolenoidValves.Item(i)
                End If
            End If

            If parent.Item("Shape") IsNot Nothing Then
                ' The shape is rebuilt from the saved element on this tubing system's page and
                ' treated as an image shape. Its image is then set from the ImageManager under
                ' "compound_solenoid_valve".
                _shape = CType(_ownerCollection.TubingSystem.SdoPage.Shapes.Add(parent.Item("Shape"), Nothing), Belnedex.DrawingObjects.SdoImageShape)

                CType(_shape, Belnedex.DrawingObjects.SdoImageShape).Image = _ownerCollection.Root.ImageManager.GetImage("compound_solenoid_valve")

                _shape.Tag = Me
            End If

        End Sub

        ''' <summary>
        ''' XML出力
        ''' </summary>
        ''' <param name="parent">親XMLエレメント</param>
        Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)

            MyBase.AppendXml(parent)

            ' A valve with no master saves no MasterKey, so LoadXml leaves its master unset.
            If _master IsNot Nothing Then
                Utilitys.XmlTools.AppendValue(parent, "MasterKey", _master.Key.ToString())
            End If

            If _shape IsNot Nothing Then
                Dim elm As System.Xml.XmlElement = Utilitys.XmlTools.AppendElement(parent, "Shape")
                _shape.AppendXml(elm)
            End If

        End Sub

#End Region

    End Class
End Namespace
