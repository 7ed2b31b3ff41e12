' Represents one control wire in a tubing system: its wire type, its length, and a right-angle
' polyline shape on the owner collection's tubing system page. Import copies type and length and,
' by default, the shape, creating a right-angle polyline when none exists. LoadXml and AppendXml
' round-trip Length and the Shape element. On load, the shape is tagged with this wire and
' initialised through the main window's SdoWrapper in 操作配線 input mode. IsVertical tests which
' shape segment a point lies on.
Namespace DocumentObjects
    <Serializable()> _
    Public Class ControlWire
      Inherits SpgDocumentCountKeyObjectItemBase(Of ControlWires, ControlWire)

#Region "オブジェクトの作成、初期化"

      Sub New(ByVal ownerCollection As ControlWires, ByVal key As Integer)
        MyBase.New(ownerCollection, key)
      End Sub

#End Region

#Region "プロパティ、メソッド"

      Public Overloads Sub Import(ByVal item As ControlWire)
        Me.Import(item, True)
      End Sub

      Public Overloads Sub Import(ByVal item As ControlWire, ByVal shapeImport As Boolean)
        MyBase.Import(item)
        _type = item.Type
        _length = item.Length

        If shapeImport Then

          If _shape Is Nothing Then
            ' Created only when missing and then overwritten from the source shape below; this
            ' requires the owner collection to have a tubing system.
            _shape = _ownerCollection.TubingSystem.SdoPage.Shapes.AddRightAnglePolylineShape(-1)
          End If
          _shape.Import(item.Shape)
          _shape.Refresh()

          _shape.Tag = Me
        End If


      End Sub

#Region "図形データ"

      Private _shape As Belnedex.DrawingObjects.SdoPolylineShape = Nothing

      ''' <summary>図形データ</summary>
      Public Property Shape() As Belnedex.DrawingObjects.SdoPolylineShape
        Get
          Return _shape
        End Get
        Set(ByVal value As Belnedex.DrawingObjects.SdoPolylineShape)
          _shape = value
        End Set
      End Property

#End Region

#Region "機器表"

      ''' <summary>
      ''' Defaults to 二四線 until it is set or imported.
      ''' </summary>
      Private _type As PpgGlobalModule.ControlWireTypeKeys = PpgGlobalModule.ControlWireTypeKeys.二四線

      ''' <summary>タイプ</summary>
      Public Property Type() As PpgGlobalModule.ControlWireTypeKeys
        Get
          Return _type
        End Get
        Set(ByVal value As PpgGlobalModule.ControlWireTypeKeys)
          _type = value
        End Set
      End Property

      Private _length As Double = 0.0

      ''' <summary>長さ</summary>
      Public Property Length() As Double
        Get
          Return _length
        End Get
        Set(ByVal value As Double)
          _length = value
        End Set
      End Property

#End Region

      ''' <summary>
      ''' 垂直方向に接続しているかを返す
      ''' </summary>
      ''' <param name="pt"></param>
      ''' <returns>true:垂直方向に接続している</returns>
      Function IsVertical(ByVal pt As Belnedex.DrawingObjects.SdoPoint) As Boolean
        Dim result As Boolean = False
        If Shape IsNot Nothing Then
          ' The first segment from vertex i to i+1 that contains pt decides, and vertical means
          ' both ends share X: for the segment (5,0)-(5,30), pt (5,10) gives True. No match, or
          ' fewer than two vertexes, gives False.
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

        _length = Utilitys.ConvertValue.ToDouble(Utilitys.XmlTools.GetValue(parent, "Length"))

        If parent.Item("Shape") IsNot Nothing Then
          _shape = CType(_ownerCollection.TubingSystem.SdoPage.Shapes.Add(parent.Item("Shape"), Nothing), Belnedex.DrawingObjects.SdoPolylineShape)

          _shape.Tag = Me

          ' Runs after Tag is set and prepares the loaded polyline through SdoWrapper for the 操作配線
          ' input mode.
          _ownerCollection.Root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(_shape, PpgGlobalModule.InputModeTypes.操作配線, 0)
        End If

      End Sub

      Public Overrides Sub AppendXml(ByVal parent As Xml.XmlElement)

        MyBase.AppendXml(parent)

        Utilitys.XmlTools.AppendValue(parent, "Length", _length.ToString)

        If _shape IsNot Nothing Then
          Dim elm As Xml.XmlElement = Utilitys.XmlTools.AppendElement(parent, "Shape")
          _shape.AppendXml(elm)
        End If

      End Sub

#End Region

    End Class
End Namespace
