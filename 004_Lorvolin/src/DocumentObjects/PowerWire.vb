' Represents one power wire: its line type, its length and a polyline shape on the tubing system's
' drawing page. Import copies another wire's values and can rebuild the shape on this system's
' page. LoadXml and AppendXml read and write the same Length, Type and optional Shape elements.
' Both load and import tag the shape with the owning wire, so the shape can be traced back to it.
' IsVertical checks the shape's segments to tell whether a point lies on an upright segment.
Option Explicit On
Option Strict On

Imports System.Xml
Imports Belnedex.DrawingObjects
Imports Lorvolin.Utilitys.ConvertValue
Imports Lorvolin.Utilitys.XmlTools
Imports Lorvolin.PpgGlobalModule

Namespace DocumentObjects
    ''' <summary>
    ''' 電源配線クラス
    ''' </summary>
    <Serializable()>
    Public Class PowerWire
        Inherits SpgDocumentCountKeyObjectItemBase(Of PowerWires, PowerWire)

        Private _type As PowerWireTypeKeys = PowerWireTypeKeys.単相
        Private _length As Double = 0.0
        Private _shape As SdoPolylineShape = Nothing

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        Public Sub New(ownerCollection As PowerWires, key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub

        ''' <summary>
        ''' 指定業務型のインポート（図形インポート有り）
        ''' </summary>
        ''' <remarks>図郭設定で必要</remarks>
        Public Overloads Sub Import(item As PowerWire)
            Import(item, True)
        End Sub
        ''' <summary>
        ''' 指定業務型のインポート（図形インポート有り/無し）
        ''' </summary>
        ''' <param name="shapeImport">インポート図形</param>
        ''' <remarks>図郭設定で必要</remarks>
        Public Overloads Sub Import(item As PowerWire, shapeImport As Boolean)
            MyBase.Import(item)
            _type = item.Type
            _length = item.Length
            ' With shapeImport False only the type and length are copied, and any existing shape
            ' is left as is.
            If shapeImport = True Then
                ' The right-angle polyline is created on the tubing system's page only when none
                ' exists; later imports reuse it and overwrite its geometry through _shape.Import.
                If _shape Is Nothing Then
                    _shape = _ownerCollection.TubingSystem.SdoPage.Shapes.AddRightAnglePolylineShape(-1)
                End If
                _shape.Import(item.Shape)
                _shape.Refresh()
                _shape.Tag = Me
            End If
        End Sub

        ''' <summary>
        ''' 図形
        ''' </summary>
        Public Property Shape() As SdoPolylineShape
            Get
                Return _shape
            End Get
            Set(ByVal value As SdoPolylineShape)
                _shape = value
            End Set
        End Property

        ''' <summary>
        ''' 線種
        ''' </summary>
        Public Property Type() As PowerWireTypeKeys
            Get
                Return _type
            End Get
            Set(ByVal value As PowerWireTypeKeys)
                _type = value
            End Set
        End Property
        ''' <summary>
        ''' 長さ
        ''' </summary>
        Public Property Length() As Double
            Get
                Return _length
            End Get
            Set(ByVal value As Double)
                _length = value
            End Set
        End Property

        ''' <summary>
        ''' 指定点上に点があるっか？
        ''' </summary>
        Public Function IsVertical(pt As SdoPoint) As Boolean
            Dim res As Boolean = False
            If _shape IsNot Nothing Then
                ' Walks consecutive vertex pairs, and the first segment that contains pt decides
                ' the result: True when both its ends share the same X. Example: with vertices
                ' (0,0), (0,100) and (50,100), pt (0,40) hits the first segment and gives True,
                ' while pt (20,100) hits the second and gives False. No shape, fewer than two
                ' vertices or no hit all give False.
                For i As Integer = 0 To Shape.Vertexes.Count - 2
                    If SdoTools.PointOnLine(pt, Shape.Vertexes.Item(i), Shape.Vertexes.Item(i + 1)) = True Then
                        res = Shape.Vertexes.Item(i).X = Shape.Vertexes.Item(i + 1).X
                        Exit For
                    End If
                Next
            End If
            Return res
        End Function

        ''' <summary>
        ''' xmlから読込
        ''' </summary>
        Public Overrides Sub LoadXml(parent As System.Xml.XmlElement)
            MyBase.LoadXml(parent)
            _length = ToDouble(GetValue(parent, "Length"))
            _type = DirectCast(ToInt(GetValue(parent, "Type")), PowerWireTypeKeys)
            ' Without a Shape element, _shape keeps whatever it held before this call.
            If parent.Item("Shape") IsNot Nothing Then
                _shape = DirectCast(_ownerCollection.TubingSystem.SdoPage.Shapes.Add(parent.Item("Shape"), Nothing), SdoPolylineShape)
            End If
            ' This runs whenever a shape exists, whether it came from this XML or was already
            ' present, and hands it to the drawing wrapper with the power-wire input mode and the
            ' wire type as an integer.
            If _shape IsNot Nothing Then
                _shape.Tag = Me
                _ownerCollection.Root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(_shape, InputModeTypes.電源配線, CType(_type, Integer))
            End If
        End Sub
        ''' <summary>
        ''' ｘｍｌへ格納
        ''' </summary>
        Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
            MyBase.AppendXml(parent)
            AppendValue(parent, "Length", _length.ToString())
            AppendValue(parent, "Type", (CType(_type, Integer)).ToString())
            ' The Shape element is written only when a shape exists; LoadXml skips shape creation
            ' when the element is absent.
            If _shape IsNot Nothing Then
                Dim elm As XmlElement = AppendElement(parent, "Shape")
                _shape.AppendXml(elm)
            End If
        End Sub
    End Class
End Namespace
