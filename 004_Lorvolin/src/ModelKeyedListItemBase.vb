' Serves as the base for items held in the keyed list, pairing a Key with an IndexOf position that
' only derived types or same-assembly code can set, which the list's Action methods keep equal to
' the item's position. IsSelected is stored through the ModelBase value store under a shared
' ModelProperty, and changes to it raise IsSelectedChanged. Derived types convert keys to and from
' strings so LoadXml and WriteXml can carry the Key as an attribute.
Imports Belnedex.Utilities
Imports System.Xml

<Serializable()>
Public MustInherit Class ModelKeyedListItemBase(Of TKey)
    Inherits ModelBase

    Public Sub New(ByVal um As UndoManager, ByVal key As TKey)
        MyBase.New(um)
        _key = key
    End Sub

    Protected MustOverride Function GetStringForKey(ByVal key As TKey) As String
    Protected MustOverride Function GetKeyForString(ByVal keyStr As String) As TKey

#Region "Property"

    <NonSerialized>
    Public Shared ReadOnly IsSelectedProperty As ModelProperty = ModelProperty.Register("IsSelected", GetType(Boolean), GetType(ModelKeyedListItemBase(Of TKey)))

    <NonSerialized()>
    Public Event IsSelectedChanged(ByVal sender As Object, ByVal e As EventArgs)
    Protected Overrides Sub OnPropertyChanged(e As ModelPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        ' The match is by reference to the shared field, so only changes to this exact descriptor
        ' raise IsSelectedChanged.
        If e.Property Is IsSelectedProperty Then
            RaiseEvent IsSelectedChanged(Me, EventArgs.Empty)
        End If
    End Sub


#End Region

    Private _key As TKey = Nothing
    ''' <summary>
    ''' PK
    ''' </summary>
    Public Property Key As TKey
        Get
            Return _key
        End Get
        Set(ByVal value As TKey)
            _key = value
        End Set
    End Property
    Private _IndexOf As Integer = 0
    ''' <summary>
    ''' 返回這個item在list中的索引
    ''' </summary>
    Public Property IndexOf As Integer
        Get
            Return _IndexOf
        End Get
        Protected Friend Set(value As Integer)
            _IndexOf = value
        End Set
    End Property
    ''' <summary>
    ''' 是否选中状态
    ''' </summary>
    Public Property IsSelected As Boolean
        Get
            Return GetValue(Of Boolean)(IsSelectedProperty)
        End Get
        Set(value As Boolean)
            SetValue(IsSelectedProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' 当这条model加入list时触发
    ''' 注意：触发时Key,Index属性已经设好
    ''' </summary>
    Public Overridable Sub ListAdded()
    End Sub
    ''' <summary>
    ''' 当这条model从list中移除时触发
    ''' </summary>
    Public Overridable Sub ListRemoving()
    End Sub

    Public Overrides Sub LoadXml(ByVal parent As XmlElement, ByVal args As ModelXmlIOArgs)
        MyBase.LoadXml(parent, args)
        ' Key comes through the derived GetKeyForString; False is passed as the fallback for
        ' IsSelected.
        Me.Key = GetKeyForString(XmlTools.GetAttributeValueString(parent, "Key"))
        Me.IsSelected = XmlTools.GetAttributeValue(parent, IsSelectedProperty.Name, False)
    End Sub

    Public Overrides Sub WriteXml(writer As XmlWriter, ByVal args As ModelXmlIOArgs)
        MyBase.WriteXml(writer, args)

        ' These attribute names are the ones LoadXml reads back.
        XmlTools.WriteAttribute(writer, "Key", GetStringForKey(Key), True)
        XmlTools.WriteAttribute(writer, IsSelectedProperty.Name, IsSelected, False)
    End Sub
End Class
