' Models an ON/OFF switch as an image shape on the owner collection's tubing-system page, with ELB
' and switch text properties. Import copies base data and, by default, the shape. The XML methods
' round-trip the base data and the shape, and loading swaps in the fixed power-switch image.
Imports System
Imports Belnedex.DrawingObjects
Imports Lorvolin.Utilitys.XmlTools

Namespace DocumentObjects

    ''' <summary>
    ''' ON/OFFスイッチ
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class PowerSwitch
        Inherits SpgDocumentCountKeyObjectItemBase(Of PowerSwitches, PowerSwitch)

#Region "Constructors"

        ''' <summary>
        ''' コンストラクタ(Document,Key)
        ''' </summary>
        ''' <param name="ownerCollection"></param>
        ''' <param name="key"></param>
        ''' <remarks></remarks>
        Public Sub New(ownerCollection As PowerSwitches, key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub

#End Region


#Region "Variables"

        ''' <summary>
        ''' シェイプ
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private _shape As Belnedex.DrawingObjects.SdoImageShape = Nothing
        Public Property Shape() As Belnedex.DrawingObjects.SdoImageShape
            Get
                Return Me._shape
            End Get
            Set(value As Belnedex.DrawingObjects.SdoImageShape)
                Me._shape = value
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' データコピー
        ''' </summary>
        ''' <param name="item"></param>
        ''' <remarks></remarks>
        Public Overloads Sub Import(ByVal item As PowerSwitch)
            ' Defaults to copying the shape as well.
            Import(item, True)
        End Sub

#End Region


        Public Overloads Sub Import(ByVal item As PowerSwitch, ByVal shapeImport As Boolean)
            ' Base data is copied first. The shape step needs the owner collection's tubing system
            ' to have a page.
            MyBase.Import(item)
            If shapeImport Then
                If Me._shape Is Nothing Then
                    ' A missing shape is created at the source's pin with the source's image and
                    ' layer, then filled from the source. The Tag links it back to this switch.
                    Me._shape = Me._ownerCollection.TubingSystem.SdoPage.Shapes.AddImage(item.Shape.Pin, _
                                                                                     item.Shape.Image, item.Shape.LayerKey)
                End If
                Me._shape.Import(item.Shape)
                Me._shape.Refresh()
                Me._shape.Tag = Me
            End If
        End Sub

        Private _elbText As String = ""
        ''' <summary>
        ''' ELBテキスト
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ELBText() As String
            Get
                Return Me._elbText
            End Get
            Set(value As String)
                Me._elbText = value
            End Set
        End Property
        Private _switchText As String = ""
        ''' <summary>
        ''' 電源スイッチテキスト
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property SwitchText() As String
            Get
                Return Me._switchText
            End Get
            Set(value As String)
                Me._switchText = value
            End Set
        End Property


#Region "Xml"

        ''' <summary>
        ''' Xmlからデータを読込む
        ''' </summary>
        ''' <param name="parent"></param>
        ''' <remarks></remarks>
        Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
            MyBase.LoadXml(parent)
            ' Without a Shape element, the switch keeps its current shape reference.
            If parent.Item("Shape") IsNot Nothing Then
                Me._shape = CType(Me._ownerCollection.TubingSystem.SdoPage.Shapes.Add(parent.Item("Shape"), Nothing), Belnedex.DrawingObjects.SdoImageShape)
                ' The loaded image is replaced with the power_switch image from the image manager,
                ' and the shape is tagged to this switch.
                Me._shape.Image = Me._ownerCollection.Root.ImageManager.GetImage("power_switch")
                Me._shape.Tag = Me
            End If
        End Sub

        ''' <summary>
        ''' Xmlにデータを書込む
        ''' </summary>
        ''' <param name="parent"></param>
        ''' <remarks></remarks>
        Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
            MyBase.AppendXml(parent)
            ' The Shape element is written only when a shape exists, matching the optional read in
            ' LoadXml.
            If Me._shape IsNot Nothing Then
                Dim xel As Xml.XmlElement = AppendElement(parent, "Shape")
                Me._shape.AppendXml(xel)
            End If
        End Sub

#End Region


    End Class

End Namespace
