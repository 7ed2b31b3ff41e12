#Region "整数キー"
''' <summary>
''' 整数キークラス
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Structure ModelIntKey
    ''' <summary>
    ''' 0 marks "no key assigned". ModelIntKeyServer starts at 1 by default, so generated keys do
    ''' not collide with it.
    ''' </summary>
    Public Const EmptyValue As Integer = 0

    Private Value As Integer

    ''' <summary>
    ''' The constructor is private; keys are made only through the Integer conversion or FromString.
    ''' </summary>
    Private Sub New(value As Integer)
        Me.Value = value
    End Sub

    ''' <summary>
    ''' A cleared key counts as empty again, so the owning list assigns a fresh key the next time it
    ''' asks for it.
    ''' </summary>
    Public Sub Clear()
        Me.Value = EmptyValue
    End Sub

    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return Me.Value = EmptyValue
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Me.Value.ToString
    End Function

    Public Shared Widening Operator CType(key As ModelIntKey) As Integer
        Return key.Value
    End Operator

    ''' <summary>
    ''' The conversion is widening, so an Integer can be assigned to a key directly, as CreateKey
    ''' does.
    ''' </summary>
    Public Shared Widening Operator CType(value As Integer) As ModelIntKey
        Return New ModelIntKey(value)
    End Operator

    Public Shared Operator =(key1 As ModelIntKey, key2 As ModelIntKey) As Boolean
        Return key1.Value = key2.Value
    End Operator

    Public Shared Operator <>(key1 As ModelIntKey, key2 As ModelIntKey) As Boolean
        Return key1.Value <> key2.Value
    End Operator

    ''' <summary>
    ''' Unparsable text leaves ret at 0 and yields an empty key. For example, "12" gives key 12,
    ''' while "abc" or "" gives an empty key.
    ''' </summary>
    Public Shared Function FromString(ByVal str As String) As ModelIntKey
        Dim ret As Integer = EmptyValue
        Integer.TryParse(str, ret)
        Return New ModelIntKey(ret)
    End Function
End Structure

''' <summary>
''' 整数キーリスト
''' </summary>
''' <typeparam name="TItem"></typeparam>
''' <remarks></remarks>
<Serializable()>
Public Class ModelIntKeyList(Of TItem As ModelIntKeyListItem)
    Inherits ModelKeyedListBase(Of ModelIntKey, TItem)

    ''' <summary>
    ''' The key server is not serialized along with the list.
    ''' </summary>
    <NonSerialized()>
    Private _keyServer As ModelIntKeyServer = Nothing

    Public Sub New(ByVal um As UndoManager)
        MyBase.New(um)
        _keyServer = New ModelIntKeyServer
    End Sub
    ''' <summary>
    ''' An item without a key receives the next generated key. An item that already has a key pushes
    ''' the server past it. For example, loading items keyed 3 and 7 and then adding an unkeyed item
    ''' gives that item 8.
    ''' </summary>
    Protected Overrides Function GetKeyForItem(item As TItem) As ModelIntKey
        If item.Key.IsEmpty Then
            item.Key = _keyServer.CreateKey
        Else
            _keyServer.UpdateMaxKey(item.Key)
        End If
        Return item.Key
    End Function
    ''' <summary>
    ''' The numbering is reset before the base clears the items, so keys start over from the
    ''' server's start key.
    ''' </summary>
    Protected Overrides Sub ClearItemsAction()
        _keyServer.Clear()
        MyBase.ClearItemsAction()
    End Sub
End Class

''' <summary>
''' 整数キーリストアイテム基底クラス
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class ModelIntKeyListItem
    Inherits ModelKeyedListItemBase(Of ModelIntKey)

    ''' <summary>
    ''' Items start with the empty key. The list assigns the real key when the item is added.
    ''' </summary>
    Public Sub New(ByVal um As UndoManager)
        MyBase.New(um, ModelIntKey.EmptyValue)
    End Sub

    ''' <summary>
    ''' This is the string round trip used for the key. Text that cannot be parsed comes back as an
    ''' empty key.
    ''' </summary>
    Protected Overrides Function GetKeyForString(ByVal keyStr As String) As ModelIntKey
        Return ModelIntKey.FromString(keyStr)
    End Function
    Protected Overrides Function GetStringForKey(ByVal key As ModelIntKey) As String
        Return key.ToString
    End Function
End Class

''' <summary>
''' 整数キーセレクタ基底クラス
''' </summary>
''' <typeparam name="TItem"></typeparam>
''' <remarks></remarks>
<Serializable()>
Public MustInherit Class ModelIntKeySelecter(Of TItem As ModelIntKeyListItem)
    Inherits ModelBase

    ''' <summary>
    ''' Passed to Items.LoadXml as the factory that builds each item from its XML element.
    ''' </summary>
    Public MustOverride Function CreateFromXml(ByVal parent As Xml.XmlElement, ByVal args As ModelXmlIOArgs) As Object

    <NonSerialized()>
    Public Event SelectedItemsChanged(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Declared WithEvents so that _items_CollectionChanged is wired through its Handles clause.
    ''' </summary>
    <NonSerialized()>
    Private WithEvents _items As ModelIntKeyList(Of TItem) = Nothing
    ''' <summary>
    ''' Records every item whose IsSelectedChanged is hooked, so the catch-all case can unhook them
    ''' even after they have left _items.
    ''' </summary>
    <NonSerialized()>
    Private _hookedItems As New List(Of ModelIntKeyListItem)
    Public ReadOnly Property Items As ModelIntKeyList(Of TItem)
        Get
            Return _items
        End Get
    End Property

    ''' <summary>
    ''' A cached selection. Nothing means stale, and SelectedItems rebuilds it on the next read.
    ''' </summary>
    <NonSerialized()>
    Private _selectedItems As List(Of TItem) = Nothing
    Public ReadOnly Property SelectedItems As IList(Of TItem)
        Get
            ' The cache is rebuilt in list order from each item's IsSelected flag.
            If _selectedItems Is Nothing Then
                _selectedItems = New List(Of TItem)
                For i As Integer = 0 To _items.Count - 1
                    Dim item As TItem = _items(i)
                    If item.IsSelected Then _selectedItems.Add(item)
                Next
            End If
            Return _selectedItems
        End Get
    End Property


    ''' <summary>
    ''' The list shares this model's undo manager.
    ''' </summary>
    Public Sub New(ByVal um As UndoManager)
        MyBase.New(um)
        _items = New ModelIntKeyList(Of TItem)(Me.UndoManager)
    End Sub

    ''' <summary>
    ''' The cache is dropped before the event is raised, so handlers that read SelectedItems see the
    ''' new state.
    ''' </summary>
    Protected Overridable Sub OnSelectedItemsChanged(e As EventArgs)
        _selectedItems = Nothing
        RaiseEvent SelectedItemsChanged(Me, e)
    End Sub

    Private Sub _item_IsSelectedChanged(sender As Object, e As EventArgs)
        OnSelectedItemsChanged(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The event is raised only when a selected item enters or leaves the list, or when the whole
    ''' list is resynchronized.
    ''' </summary>
    Private Sub _items_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs) Handles _items.CollectionChanged

        Dim needUpdate As Boolean = False
        Select Case e.Action
            Case Specialized.NotifyCollectionChangedAction.Add
                For i As Integer = 0 To e.NewItems.Count - 1
                    Dim item As ModelIntKeyListItem = TryCast(e.NewItems(i), ModelIntKeyListItem)
                    ' Removing before adding keeps one subscription, and one _hookedItems entry,
                    ' even if the same item arrives twice.
                    RemoveHandler item.IsSelectedChanged, AddressOf _item_IsSelectedChanged
                    AddHandler item.IsSelectedChanged, AddressOf _item_IsSelectedChanged
                    _hookedItems.Remove(item)
                    _hookedItems.Add(item)
                    If item.IsSelected Then needUpdate = True
                Next
            Case Specialized.NotifyCollectionChangedAction.Remove
                For i As Integer = 0 To e.OldItems.Count - 1
                    Dim item As ModelIntKeyListItem = TryCast(e.OldItems(i), ModelIntKeyListItem)
                    RemoveHandler item.IsSelectedChanged, AddressOf _item_IsSelectedChanged
                    _hookedItems.Remove(item)
                    If item.IsSelected Then needUpdate = True
                Next
            Case Specialized.NotifyCollectionChangedAction.Replace
                For i As Integer = 0 To e.OldItems.Count - 1
                    Dim item As ModelIntKeyListItem = TryCast(e.OldItems(i), ModelIntKeyListItem)
                    RemoveHandler item.IsSelectedChanged, AddressOf _item_IsSelectedChanged
                    _hookedItems.Remove(item)
                    If item.IsSelected Then needUpdate = True
                Next
                For i As Integer = 0 To e.NewItems.Count - 1
                    Dim item As ModelIntKeyListItem = TryCast(e.NewItems(i), ModelIntKeyListItem)
                    RemoveHandler item.IsSelectedChanged, AddressOf _item_IsSelectedChanged
                    AddHandler item.IsSelectedChanged, AddressOf _item_IsSelectedChanged
                    _hookedItems.Remove(item)
                    _hookedItems.Add(item)
                    If item.IsSelected Then needUpdate = True
                Next
            ' Every other action, such as Reset or Move, unhooks everything, rehooks the current
            ' items and always raises the change.
            Case Else
                For Each item As ModelIntKeyListItem In _hookedItems
                    RemoveHandler item.IsSelectedChanged, AddressOf _item_IsSelectedChanged
                Next
                _hookedItems.Clear()
                For i As Integer = 0 To _items.Count - 1
                    Dim item As ModelIntKeyListItem = _items(i)
                    AddHandler item.IsSelectedChanged, AddressOf _item_IsSelectedChanged
                    _hookedItems.Add(item)
                Next
                needUpdate = True

        End Select
        If needUpdate Then
            OnSelectedItemsChanged(EventArgs.Empty)
        End If
    End Sub
    ''' <summary>
    ''' A missing "Items" element leaves the current items untouched.
    ''' </summary>
    Public Overrides Sub LoadXml(parent As Xml.XmlElement, args As ModelXmlIOArgs)
        MyBase.LoadXml(parent, args)

        Dim element As Xml.XmlElement = parent.Item("Items")
        If element IsNot Nothing Then
            _items.LoadXml(element, args, AddressOf CreateFromXml)
        End If
    End Sub
    Public Overrides Sub WriteXml(writer As Xml.XmlWriter, args As ModelXmlIOArgs)
        MyBase.WriteXml(writer, args)
        ' An empty list writes no element. On load, that means the list is left as it is.
        If _items.Count <> 0 Then
            writer.WriteStartElement("Items")
            _items.WriteXml(writer, args)
            writer.WriteEndElement()
        End If
    End Sub
End Class

''' <summary>
''' 整数キーサーバークラス
''' </summary>
''' <remarks></remarks>
<Serializable>
Public Class ModelIntKeyServer
    ''' <summary>
    ''' With the default start of 1, a generated key never equals ModelIntKey.EmptyValue.
    ''' </summary>
    Private Const _defaultStartKey As Integer = 1
    Private _newKey As Integer = _defaultStartKey
    Private _startKey As Integer = _defaultStartKey


    Public Sub New()

    End Sub
    Public Sub New(startKey As Integer)
        _newKey = startKey
        _startKey = startKey

    End Sub

    ''' <summary>
    ''' Clear returns to the configured start key, which is not necessarily 1.
    ''' </summary>
    Public Sub Clear()
        _newKey = _startKey
    End Sub

    ''' <summary>
    ''' Returns the current counter, then advances it. A fresh default server yields 1, 2, 3 in
    ''' turn.
    ''' </summary>
    Public Function CreateKey() As ModelIntKey
        CreateKey = CType(_newKey, ModelIntKey)
        _newKey += 1
    End Function

    ''' <summary>
    ''' The counter only moves forward. With a next key of 4, key 9 raises it to 10, while key 2
    ''' leaves it at 4.
    ''' </summary>
    Public Sub UpdateMaxKey(key As ModelIntKey)
        Dim k As Integer = key
        If k >= _newKey Then _newKey = k + 1
    End Sub

End Class

#End Region
