' Defines fixed-key item and collection pairs on the Belnedex.BaseCollections base classes. They
' cover per-key detail values, a catalog of detail types, and a catalog of link object types,
' where each link object type lists the detail type keys that apply to it. Each collection's
' CreateItem override builds its item bound to the owning collection and the requested key. Items
' copy state through Import and persist through LoadXml and the WriteXml overrides, always calling
' the base first and then handling their own data. The link object type collection fills its
' entries, each a key with a label, in its constructor.
Imports System.Xml
Imports Belnedex.BaseCollections
Imports Belnedex.Utilities

<Serializable()>
Public Class ShapeLinkObjectDetail
    Inherits Belnedex.BaseCollections.FixedKeyObjectItemBase(Of ShapeLinkObjectDetailCollection, ShapeLinkObjectDetailTypeKeys, ShapeLinkObjectDetail)

    Public Sub New(ByVal ownerCollection As ShapeLinkObjectDetailCollection, key As ShapeLinkObjectDetailTypeKeys)
        MyBase.New(ownerCollection, key)
    End Sub

    ''' <summary>
    ''' The value is held as raw text. The typed accessors parse it on each read through
    ''' ConvertValue.
    ''' </summary>
    Public Value As String = ""

    Public ReadOnly Property ValueToInteger() As Integer
        Get
            Return ConvertValue.ToInt(Value)
        End Get
    End Property

    Public ReadOnly Property ValueToDecimal() As Decimal
        Get
            Return ConvertValue.ToDecimal(Value)
        End Get
    End Property

    Public Sub FromIntegerValue(ByVal value As Integer)
        Me.Value = value.ToString()
    End Sub
    ''' <summary>
    ''' Stored as the decimal's text form and read back through ValueToDecimal.
    ''' </summary>
    Public Sub FromDecimalValue(ByVal value As Decimal)
        Me.Value = value.ToString()
    End Sub

    ''' <summary>
    ''' Base state is copied first, then Value, so the item mirrors the source.
    ''' </summary>
    Public Overrides Sub [Import](ByVal item As ShapeLinkObjectDetail)
        MyBase.Import(item)
        Me.Value = item.Value
    End Sub

    Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement, ByVal args As Belnedex.BaseCollections.XmlIOArgs)
        MyBase.LoadXml(parent, args)
        ' Value comes from the "Value" attribute written by WriteXmlAttribute.
        Value = XmlTools.GetAttributeValueString(parent, "Value")

    End Sub
    Public Overrides Sub WriteXmlAttribute(ByVal writer As System.Xml.XmlWriter, ByVal args As XmlIOArgs)
        MyBase.WriteXmlAttribute(writer, args)
        XmlTools.WriteAttribute(writer, "Value", Value)

    End Sub

End Class

<Serializable()>
Public Class ShapeLinkObjectDetailCollection
    Inherits Belnedex.BaseCollections.FixedKeyCollectionBase(Of ShapeLinkObjectDetailCollection, ShapeLinkObjectDetailTypeKeys, ShapeLinkObjectDetail)

#Region "コンストラクタ"
    Public Sub New()
    End Sub
#End Region

    ''' <summary>
    ''' Each key gets an item tied to this collection.
    ''' </summary>
    Protected Overrides Function CreateItem(key As ShapeLinkObjectDetailTypeKeys, args As ObjectCreateItemArgs) As Object
        Return New ShapeLinkObjectDetail(Me, key)

    End Function

End Class

#Region " CAD図面 リンクオブジェクト詳細種別 "

''' <summary>
''' 部材詳細種別
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class ShapeLinkObjectDetailType
    Inherits Belnedex.BaseCollections.DataFixedKeyObjectItemBase(Of ShapeLinkObjectDetailTypeCollection, ShapeLinkObjectDetailTypeKeys, ShapeLinkObjectDetailType)

    Public Sub New(ByVal ownerCollection As ShapeLinkObjectDetailTypeCollection, ByVal key As ShapeLinkObjectDetailTypeKeys)
        MyBase.New(ownerCollection, key)
    End Sub

End Class

<Serializable()>
Public Class ShapeLinkObjectDetailTypeCollection
    Inherits Belnedex.BaseCollections.DataFixedKeyCollectionBase(Of ShapeLinkObjectDetailTypeCollection, ShapeLinkObjectDetailTypeKeys, ShapeLinkObjectDetailType)

#Region "コンストラクタ"
    Public Sub New()
    End Sub
#End Region

    Protected Overrides Function CreateItem(key As ShapeLinkObjectDetailTypeKeys, args As ObjectCreateItemArgs) As Object
        Return New ShapeLinkObjectDetailType(Me, key)

    End Function

End Class
#End Region

#Region " CAD図面 リンクオブジェクト種別 "

''' <summary>
''' CAD図面シェイプのリンクオブジェクト種別
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class ShapeLinkObjectType
    Inherits Belnedex.BaseCollections.DataFixedKeyObjectItemBase(Of ShapeLinkObjectTypeCollection, ShapeLinkObjectTypeKeys, ShapeLinkObjectType)

#Region "コンストラクタ"
    Public Sub New(ByVal ownerCollection As ShapeLinkObjectTypeCollection, ByVal key As ShapeLinkObjectTypeKeys)
        MyBase.New(ownerCollection, key)
        ' The list is created here and never replaced. Import and LoadXml clear and refill it in
        ' place, so the instance returned by DetailTypeKeys stays valid.
        _detailTypeKeys = New List(Of ShapeLinkObjectDetailTypeKeys)

    End Sub
#End Region

#Region "プロパティ"
    Protected _detailTypeKeys As List(Of ShapeLinkObjectDetailTypeKeys) = Nothing
    ''' <summary>
    ''' Returns the live list, so callers can edit the detail keys directly.
    ''' </summary>
    Public ReadOnly Property DetailTypeKeys() As List(Of ShapeLinkObjectDetailTypeKeys)
        Get
            Return _detailTypeKeys
        End Get
    End Property
#End Region

#Region "メソッド"
    Public Overrides Sub [Import](ByVal item As ShapeLinkObjectType)
        MyBase.[Import](item)

        Dim src As ShapeLinkObjectType = item
        ' Clearing first and then copying key by key makes the result match the source's order and
        ' count without sharing its list.
        _detailTypeKeys.Clear()
        For Each key As ShapeLinkObjectDetailTypeKeys In src.DetailTypeKeys
            _detailTypeKeys.Add(key)
        Next
    End Sub

    Public Overrides Sub LoadXml(ByVal parent As XmlElement, ByVal args As XmlIOArgs)
        MyBase.LoadXml(parent, args)

        ' The list is cleared before reading, so a missing "DetailTypeKeys" element yields an
        ' empty list.
        _detailTypeKeys.Clear()
        If XmlTools.ContainsChildElement(parent, "DetailTypeKeys") Then
            For Each xeItem As XmlElement In parent.Item("DetailTypeKeys").ChildNodes
                ' Each child's integer "Key" attribute is cast to ShapeLinkObjectDetailTypeKeys.
                _detailTypeKeys.Add(CType(XmlTools.GetAttributeValueInteger(xeItem, "Key"), ShapeLinkObjectDetailTypeKeys))
            Next
        End If
    End Sub

    Public Overrides Sub WriteXmlElement(ByVal writer As System.Xml.XmlWriter, ByVal args As XmlIOArgs)
        MyBase.WriteXmlElement(writer, args)

        ' An empty list writes nothing. LoadXml then clears the list, so an empty list round-trips
        ' as empty.
        If _detailTypeKeys.Count > 0 Then
            writer.WriteStartElement("DetailTypeKeys")
            For Each key As ShapeLinkObjectDetailTypeKeys In _detailTypeKeys
                ' Each key becomes one "Item" element with a "Key" attribute, which is the shape
                ' LoadXml reads back.
                writer.WriteStartElement("Item")
                XmlTools.WriteAttribute(writer, "Key", key)
                writer.WriteEndElement()
            Next
            writer.WriteEndElement()
        End If
    End Sub
#End Region

End Class

<Serializable()>
Public Class ShapeLinkObjectTypeCollection
    Inherits Belnedex.BaseCollections.DataFixedKeyCollectionBase(Of ShapeLinkObjectTypeCollection, ShapeLinkObjectTypeKeys, ShapeLinkObjectType)

#Region "コンストラクタ"
    ''' <summary>
    ''' The constructor registers every entry, each with its key and label, starting with None.
    ''' </summary>
    Public Sub New()
        Me.Add(ShapeLinkObjectTypeKeys.None, "(なし)")
        Me.Add(ShapeLinkObjectTypeKeys.X計測バー, "【X計測バー】全般")
        Me.Add(ShapeLinkObjectTypeKeys.Y計測バー, "【Y計測バー】全般")
        Me.Add(ShapeLinkObjectTypeKeys.室, "室")
        '冷暖房関連
        Me.Add(ShapeLinkObjectTypeKeys.室外機, "室外機")
        Me.Add(ShapeLinkObjectTypeKeys.室内機, "室内機")
        Me.Add(ShapeLinkObjectTypeKeys.全熱交換ユニット, "全熱交換ユニット")
        Me.Add(ShapeLinkObjectTypeKeys.分岐管_T型_横分岐, "分岐管_T型_横分岐")
        Me.Add(ShapeLinkObjectTypeKeys.分岐管_T型_下分岐, "分岐管_T型_下分岐")
        Me.Add(ShapeLinkObjectTypeKeys.分岐管_T型_上分岐, "分岐管_T型_上分岐")
        Me.Add(ShapeLinkObjectTypeKeys.分岐管_Y型_横分岐, "分岐管_Y型_横分岐")
        Me.Add(ShapeLinkObjectTypeKeys.分岐管_Y型_下分岐, "分岐管_Y型_下分岐")
        Me.Add(ShapeLinkObjectTypeKeys.分岐管_Y型_上分岐, "分岐管_Y型_上分岐")
        Me.Add(ShapeLinkObjectTypeKeys.分岐管_4分岐ヘッダー_横分岐, "分岐管_4分岐ヘッダー_横分岐")
        Me.Add(ShapeLinkObjectTypeKeys.分岐管_4分岐ヘッダー_下分岐, "分岐管_4分岐ヘッダー_下分岐")
        Me.Add(ShapeLinkObjectTypeKeys.分岐管_4分岐ヘッダー_上分岐, "分岐管_4分岐ヘッダー_上分岐")
        Me.Add(ShapeLinkObjectTypeKeys.分岐管_8分岐ヘッダー_横分岐, "分岐管_8分岐ヘッダー_横分岐")
        Me.Add(ShapeLinkObjectTypeKeys.分岐管_8分岐ヘッダー_下分岐, "分岐管_8分岐ヘッダー_下分岐")
        Me.Add(ShapeLinkObjectTypeKeys.分岐管_8分岐ヘッダー_上分岐, "分岐管_8分岐ヘッダー_上分岐")
        Me.Add(ShapeLinkObjectTypeKeys.カスタム分岐管_ツイン_横分岐, "カスタム分岐管_ツイン_横分岐")
        Me.Add(ShapeLinkObjectTypeKeys.カスタム分岐管_ツイン_下分岐, "カスタム分岐管_ツイン_下分岐")
        Me.Add(ShapeLinkObjectTypeKeys.カスタム分岐管_ツイン_上分岐, "カスタム分岐管_ツイン_上分岐")
        Me.Add(ShapeLinkObjectTypeKeys.カスタム分岐管_トリプル_横分岐, "カスタム分岐管_トリプル_横分岐")
        Me.Add(ShapeLinkObjectTypeKeys.カスタム分岐管_トリプル_下分岐, "カスタム分岐管_トリプル_下分岐")
        Me.Add(ShapeLinkObjectTypeKeys.カスタム分岐管_トリプル_上分岐, "カスタム分岐管_トリプル_上分岐")
        Me.Add(ShapeLinkObjectTypeKeys.レデューサー, "レデューサー")
        Me.Add(ShapeLinkObjectTypeKeys.冷暖切替ユニット, "冷暖切替ユニット")
        '配管
        Me.Add(ShapeLinkObjectTypeKeys.配管, "配管")
        Me.Add(ShapeLinkObjectTypeKeys.階間の立ち上がり, "階間の立ち上がり")
        Me.Add(ShapeLinkObjectTypeKeys.階間の立ち下り, "階間の立ち下り")
        Me.Add(ShapeLinkObjectTypeKeys.階内の立ち上がり, "階内の立ち上がり")
        Me.Add(ShapeLinkObjectTypeKeys.階内の立ち下り, "階内の立ち下り")
    End Sub
#End Region

    ''' <summary>
    ''' Any requested key gets a new ShapeLinkObjectType bound to this collection.
    ''' </summary>
    Protected Overrides Function CreateItem(ByVal key As ShapeLinkObjectTypeKeys, args As ObjectCreateItemArgs) As Object
        Return New ShapeLinkObjectType(Me, key)
    End Function

End Class
#End Region
