' Describes one drawing layer as an item of SdoLayerCollection, with flags that decide whether its
' shapes are shown, edited, searched for points and printed. Root, Page and Shapes are all read
' through the owning collection. A shape belongs to this layer when its LayerKey matches the
' item's Key. LoadXml and WriteXmlAttribute round-trip the same attribute names, but Tag is only
' copied by Import and never saved.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports Belnedex.DrawingObjects.Utilities

<Serializable()> _
Public Class SdoLayer
    Inherits Belnedex.BaseCollections.DataCountKeyObjectItemBase(Of Belnedex.DrawingObjects.SdoLayerCollection, Belnedex.DrawingObjects.SdoLayer)

    Public GroupName As String = "グループ1"

    Public Visible As Boolean = True

    Public FunctionPointsVisible As Boolean = True

    Public Enabled As Boolean = True

    Public PointSearch As Boolean = True

    Public DrawColor As Color = Color.Empty

    Public Printed As Boolean = True

    Public Background As Boolean = False

    Public OwnerData As Integer = 0

    Public Tag As Object = Nothing

    Public Sub New(ByVal ownerCollection As Belnedex.DrawingObjects.SdoLayerCollection, ByVal key As Integer)
        MyBase.New(ownerCollection, key)
    End Sub

    Public ReadOnly Property Root() As Belnedex.DrawingObjects.SdoRoot
        Get
            Return Me._ownerCollection.Root
        End Get
    End Property

    Public ReadOnly Property Page() As Belnedex.DrawingObjects.SdoPage
        Get
            Return Me._ownerCollection.Page
        End Get
    End Property

    Public ReadOnly Property Shapes() As SdoShapeCollection
        Get
            Return Me._ownerCollection.Shapes
        End Get
    End Property

    ''' <summary>
    ''' Copies the base item's data first, then each setting. Tag is copied as the same object
    ''' reference.
    ''' </summary>
    Public Overrides Sub Import(ByVal item As SdoLayer)
        MyBase.Import(item)

        With item
            Me.GroupName = .GroupName
            Me.Visible = .Visible
            Me.FunctionPointsVisible = .FunctionPointsVisible
            Me.Enabled = .Enabled
            Me.PointSearch = .PointSearch
            Me.DrawColor = .DrawColor
            Me.Printed = .Printed
            Me.Background = .Background
            Me.OwnerData = .OwnerData
            Me.Tag = .Tag
        End With
    End Sub

    ''' <summary>
    ''' A hidden layer is never editable, whatever Enabled holds.
    ''' </summary>
    Public Function CanEdit() As Boolean
        Return (Me.Visible AndAlso Me.Enabled)
    End Function

    ''' <summary>
    ''' A hidden layer is never point-searched, whatever PointSearch holds.
    ''' </summary>
    Public Function CanPointSearch() As Boolean
        Return (Me.Visible AndAlso Me.PointSearch)
    End Function

    ''' <summary>
    ''' Scans the shared shape collection for a shape whose LayerKey equals this layer's Key and
    ''' stops at the first match. An empty collection gives False.
    ''' </summary>
    Public ReadOnly Property IsShapeUse() As Boolean
        Get
            Dim rt As Boolean = False
            Dim shape As SdoShape
            For Each shape In Me.Shapes
                If shape.LayerKey = Me.Key Then
                    rt = True
                    Exit For
                End If
            Next
            Return rt
        End Get
    End Property

    ''' <summary>
    ''' These attribute names must match those written by WriteXmlAttribute. Tag has no attribute
    ''' and keeps its current value.
    ''' </summary>
    Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement, ByVal args As Belnedex.BaseCollections.XmlIOArgs)
        MyBase.LoadXml(parent, args)
        Me.GroupName = XmlTools.GetAttributeValueString(parent, "GroupName")
        Me.Visible = XmlTools.GetAttributeValueBoolean(parent, "Visible")
        Me.FunctionPointsVisible = XmlTools.GetAttributeValueBoolean(parent, "FunctionPointsVisible")
        Me.Enabled = XmlTools.GetAttributeValueBoolean(parent, "Enabled")
        Me.PointSearch = XmlTools.GetAttributeValueBoolean(parent, "PointSearch")
        Me.DrawColor = XmlTools.GetAttributeValueColor(parent, "DrawColor")
        Me.Printed = XmlTools.GetAttributeValueBoolean(parent, "Printed")
        Me.Background = XmlTools.GetAttributeValueBoolean(parent, "Background")
        Me.OwnerData = XmlTools.GetAttributeValueInteger(parent, "OwnerData")
    End Sub

    Public Overrides Sub WriteXmlAttribute(ByVal writer As System.Xml.XmlWriter, ByVal args As Belnedex.BaseCollections.XmlIOArgs)
        MyBase.WriteXmlAttribute(writer, args)
        XmlTools.WriteAttribute(writer, "GroupName", Me.GroupName)
        XmlTools.WriteAttribute(writer, "Visible", Me.Visible, True)
        XmlTools.WriteAttribute(writer, "FunctionPointsVisible", Me.FunctionPointsVisible, True)
        XmlTools.WriteAttribute(writer, "Enabled", Me.Enabled, True)
        XmlTools.WriteAttribute(writer, "PointSearch", Me.PointSearch, True)
        XmlTools.WriteAttribute(writer, "DrawColor", Me.DrawColor)
        XmlTools.WriteAttribute(writer, "Printed", Me.Printed, True)
        XmlTools.WriteAttribute(writer, "Background", Me.Background)
        XmlTools.WriteAttribute(writer, "OwnerData", Me.OwnerData)
    End Sub

End Class
