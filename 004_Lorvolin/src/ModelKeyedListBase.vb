' Provides a keyed collection base in which each clear, insert, remove, replace and move goes
' through two steps. A recording wrapper checks the index, adds an undo memory when the
' UndoManager is recording, then invokes a delegate to a separate Action method. That Action
' method makes the base change, keeps each item's IndexOf equal to its position, and for most
' changes calls ListAdded or ListRemoving before raising CollectionChanged. LoadXml and WriteXml
' read and write one Item element per entry, and a query event lets handlers skip items on write.
Imports System.Collections.ObjectModel
Imports System.Xml
Imports Belnedex.Utilities

''' <summary>
''' KeyedCollection model for key has one-by-one relationship with item.
''' </summary>
<Serializable()>
Public MustInherit Class ModelKeyedListBase(Of TKey, TItem As ModelKeyedListItemBase(Of TKey))
    Inherits KeyedCollection(Of TKey, TItem)
    Implements System.Collections.Specialized.INotifyCollectionChanged

    ''' <summary>
    ''' Each Action method is bound to a delegate once, so the wrappers and the undo memories share
    ''' the same instances; um may be Nothing, which skips every recording check.
    ''' </summary>
    Public Sub New(ByVal um As UndoManager)
        _undoManager = um
        _crearItemAction = AddressOf ClearItemsAction
        _insertItemAction = AddressOf InsertItemAction
        _removeItemAction = AddressOf RemoveItemAction
        _setItemAction = AddressOf SetItemAction
        _changeItemIndexAction = AddressOf ChangeItemIndexAction
    End Sub

#Region "Undo Manager"

    <NonSerialized()>
    Private _undoManager As UndoManager = Nothing
    ''' <summary>
    ''' Undo Manager
    ''' </summary>
    Public ReadOnly Property UndoManager As UndoManager
        Get
            Return _undoManager
        End Get
    End Property
    ''' <summary>
    ''' Both undo-record helpers do nothing when no UndoManager was given; otherwise they pass
    ''' straight to BeginRecord and EndRecord.
    ''' </summary>
    Public Sub BeginUndoRecord()
        If _undoManager IsNot Nothing Then
            _undoManager.BeginRecord()
        End If
    End Sub
    Public Sub EndUndoRecord()
        If _undoManager IsNot Nothing Then
            _undoManager.EndRecord()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' 安全獲取Item
    ''' </summary>
    Public Function TryItem(ByVal key As TKey) As TItem
        ' An absent key yields Nothing, the default for TItem, instead of the KeyNotFoundException
        ' the indexer would throw.
        If Not MyBase.Contains(key) Then
            Return Nothing
        End If
        Return MyBase.Item(key)
    End Function

#Region "ClearItems"

    <NonSerialized()>
    Private ReadOnly _crearItemAction As System.Action = Nothing
    Protected NotOverridable Overrides Sub ClearItems()
        ' An empty list returns here, so clearing it records no undo memory and raises no Reset
        ' event.
        If Count = 0 Then
            Return
        End If
        If (_undoManager IsNot Nothing) AndAlso (_undoManager.IsRecording()) Then
            ' Invoking the stored delegates later runs the changes directly, without passing back
            ' through this recording check.
            _undoManager.AddMemory(New ClearItemsUndoMemory(Of TItem)(Me._crearItemAction, Me._insertItemAction, Me))
        End If
        _crearItemAction.Invoke()
    End Sub
    Protected Overridable Sub ClearItemsAction()
        ' Each item gets ListRemoving while still in the list, before the base clear drops them
        ' all.
        For Each item As TItem In Me
            item.ListRemoving()
        Next
        MyBase.ClearItems()

        OnCollectionChanged(New System.Collections.Specialized.NotifyCollectionChangedEventArgs(Specialized.NotifyCollectionChangedAction.Reset))
    End Sub
#End Region

#Region "InsertItem"

    <NonSerialized()>
    Private ReadOnly _insertItemAction As System.Action(Of Integer, TItem) = Nothing
    Protected NotOverridable Overrides Sub InsertItem(ByVal index As Integer, ByVal item As TItem)
        ' A negative index is dropped silently; an index above Count or a duplicate key still
        ' reaches the base insert, which throws.
        If index < 0 Then
            Return
        End If
        If (_undoManager IsNot Nothing) AndAlso (_undoManager.IsRecording()) Then
            _undoManager.AddMemory(New InsertItemUndoMemory(Of TItem)(Me._insertItemAction, Me._removeItemAction, index, item))
        End If
        _insertItemAction.Invoke(index, item)
    End Sub
    Protected Overridable Sub InsertItemAction(ByVal index As Integer, ByVal item As TItem)
        MyBase.InsertItem(index, item)

        ' Every item from index onward shifts up by one: with A(0) and B(1), inserting X at 1
        ' gives X 1 and B 2.
        For i As Integer = index To Count - 1
            Me(i).IndexOf = i
        Next
        ' ListAdded runs only after IndexOf is set, so overrides can rely on the item's position.
        item.ListAdded()

        OnCollectionChanged(New System.Collections.Specialized.NotifyCollectionChangedEventArgs(Specialized.NotifyCollectionChangedAction.Add, item, index))
    End Sub
#End Region

#Region "RemoveItem"

    <NonSerialized()>
    Private ReadOnly _removeItemAction As System.Action(Of Integer) = Nothing
    Protected NotOverridable Overrides Sub RemoveItem(ByVal index As Integer)
        ' Out-of-range indexes, including any index on an empty list, are ignored without
        ' recording or raising anything.
        If index < 0 OrElse index >= Count Then
            Return
        End If
        If (_undoManager IsNot Nothing) AndAlso (_undoManager.IsRecording()) Then
            Dim item As TItem = Me(index)
            _undoManager.AddMemory(New RemoveItemUndoMemory(Of TItem)(Me._removeItemAction, Me._insertItemAction, index, item))
        End If
        _removeItemAction.Invoke(index)
    End Sub
    Protected Overridable Sub RemoveItemAction(ByVal index As Integer)
        Dim item As TItem = Me(index)
        ' ListRemoving fires while the item is still in place; afterwards it keeps its stale
        ' IndexOf, and each later item is renumbered down by one.
        item.ListRemoving()
        MyBase.RemoveItem(index)

        For i As Integer = index To Count - 1
            Me(i).IndexOf = i
        Next

        OnCollectionChanged(New System.Collections.Specialized.NotifyCollectionChangedEventArgs(Specialized.NotifyCollectionChangedAction.Remove, item, index))
    End Sub
#End Region

#Region "SetItem"

    <NonSerialized()>
    Private ReadOnly _setItemAction As System.Action(Of Integer, TItem) = Nothing
    Protected NotOverridable Overrides Sub SetItem(ByVal index As Integer, ByVal item As TItem)
        If index < 0 OrElse index >= Count Then
            Return
        End If
        If (_undoManager IsNot Nothing) AndAlso (_undoManager.IsRecording()) Then
            ' Me(index) is read before the change so the memory holds both the outgoing and
            ' incoming items.
            _undoManager.AddMemory(New SetItemUndoMemory(Of TItem)(Me._setItemAction, index, Me(index), item))
        End If
        _setItemAction.Invoke(index, item)
    End Sub
    Protected Overridable Sub SetItemAction(ByVal index As Integer, ByVal item As TItem)
        Dim itemOld As TItem = Me(index)
        itemOld.ListRemoving()

        ' IndexOf is set before the base replacement so it is correct when ListAdded runs; the
        ' base also swaps the key and throws if the new key belongs to another item.
        item.IndexOf = index
        MyBase.SetItem(index, item)

        item.ListAdded()

        ' Replace is raised with the new and old items but no index.
        OnCollectionChanged(New System.Collections.Specialized.NotifyCollectionChangedEventArgs(Specialized.NotifyCollectionChangedAction.Replace, item, itemOld))
    End Sub

#End Region

#Region "ChangeItemIndex"
    <NonSerialized()>
    Private ReadOnly _changeItemIndexAction As System.Action(Of TItem, Integer) = Nothing
    Public Sub ChangeItemIndex(ByVal item As TItem, ByVal index As Integer)
        ' Relies on item.IndexOf being current; asking for the item's present position or a
        ' negative index does nothing.
        If index = item.IndexOf OrElse index < 0 Then
            Return
        End If
        If (_undoManager IsNot Nothing) AndAlso (_undoManager.IsRecording()) Then
            _undoManager.AddMemory(New ChangeItemIndexUndoMemory(Of TItem)(Me._changeItemIndexAction, item, item.IndexOf, index))
        End If
        _changeItemIndexAction.Invoke(item, index)
    End Sub
    Protected Overridable Sub ChangeItemIndexAction(ByVal item As TItem, ByVal index As Integer)
        ' MyBase calls bypass the overridden RemoveItem and InsertItem, so a move records no
        ' separate memories and fires neither ListRemoving nor ListAdded; because removal comes
        ' first, index must be at most Count minus one.
        MyBase.RemoveItem(item.IndexOf)
        MyBase.InsertItem(index, item)

        ' The bounds are taken once, while item.IndexOf still holds the old position, so moving
        ' from 1 to 3 renumbers 1, 2 and 3.
        For i As Integer = System.Math.Min(item.IndexOf, index) To System.Math.Max(item.IndexOf, index)
            Me(i).IndexOf = i
        Next
        OnCollectionChanged(New System.Collections.Specialized.NotifyCollectionChangedEventArgs(Specialized.NotifyCollectionChangedAction.Reset))
    End Sub

#End Region

    <NonSerialized()>
    Public Event CollectionChanged As System.Collections.Specialized.NotifyCollectionChangedEventHandler Implements System.Collections.Specialized.INotifyCollectionChanged.CollectionChanged

    ''' <summary>
    ''' Only OnCollectionChanged checks this flag; undo recording and item hooks run either way.
    ''' </summary>
    <NonSerialized()>
    Private _isEventCollectionChangedEnabled As Boolean = True
    ''' <summary>
    ''' 是否允許觸發CollectionChanged Event
    ''' </summary>
    Public Property IsEventCollectionChangedEnabled As Boolean
        Get
            Return _isEventCollectionChangedEnabled
        End Get
        Set(value As Boolean)
            _isEventCollectionChangedEnabled = value
        End Set
    End Property
    Protected Overridable Sub OnCollectionChanged(ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        If Not IsEventCollectionChangedEnabled Then
            Return
        End If
        RaiseEvent CollectionChanged(Me, e)
    End Sub

    <NonSerialized()>
    Public Event QueryWriteXmlItem(ByVal sender As Object, ByVal e As QueryModelItemEventArgs(Of TItem))
    Protected Overridable Sub OnQueryWriteXmlItem(ByVal e As QueryModelItemEventArgs(Of TItem))
        RaiseEvent QueryWriteXmlItem(Me, e)
    End Sub

    ''' <summary>
    ''' 返回List(Of T)
    ''' </summary>
    Public Function ToList(Of T As {ModelKeyedListItemBase(Of TKey)})() As List(Of T)
        Dim docs As List(Of T) = New List(Of T)()
        For Each doc As TItem In Me
            ' CObj lets the cast cross between two generic parameters; items whose runtime type is
            ' not T are skipped and order is kept.
            Dim typedDoc As T = TryCast(CObj(doc), T)
            If typedDoc IsNot Nothing Then
                docs.Add(typedDoc)
            End If
        Next
        Return docs
    End Function

    Public Delegate Function CreateFromXml(ByVal parent As XmlElement, ByVal args As ModelXmlIOArgs) As Object

    Public Overridable Sub LoadXml(ByVal parent As XmlElement, ByVal args As ModelXmlIOArgs, ByVal create As CreateFromXml)
        ' The clear and the adds below still go through the recording wrappers but raise no
        ' CollectionChanged; at the end the flag becomes True whatever it was before, with no
        ' summary event.
        Me.IsEventCollectionChangedEnabled = False
        Me.Clear()

        If parent IsNot Nothing Then
            For i As Integer = 0 To parent.ChildNodes.Count - 1
                Dim el As XmlElement = TryCast(parent.ChildNodes(i), XmlElement)
                ' Only direct child elements named Item are read; a create result that is Nothing
                ' or not a TItem is skipped, and each Add appends, so IndexOf follows document
                ' order.
                If el IsNot Nothing AndAlso el.Name = "Item" Then
                    Dim i2 As TItem = TryCast(create.Invoke(el, args), TItem)
                    If i2 IsNot Nothing Then
                        Me.Add(i2)
                    End If
                End If
            Next
        End If
        Me.IsEventCollectionChangedEnabled = True
    End Sub

    Public Overridable Sub WriteXml(ByVal writer As XmlWriter, ByVal args As ModelXmlIOArgs)
        For i As Integer = 0 To Me.Count - 1
            Dim item As TItem = Me(i)
            Dim qmiea As QueryModelItemEventArgs(Of TItem) = New QueryModelItemEventArgs(Of TItem)(item)
            ' Handlers may set Cancel to leave this item out.
            Me.OnQueryWriteXmlItem(qmiea)
            If Not qmiea.Cancel Then
                writer.WriteStartElement("Item")
                item.WriteXml(writer, args)
                writer.WriteEndElement()
            End If
        Next
    End Sub
End Class

''' <summary>
''' Carries one item to QueryWriteXmlItem handlers; Cancel starts False, and setting it True makes
''' WriteXml skip that item.
''' </summary>
Public Class QueryModelItemEventArgs(Of TItem)
    Inherits EventArgs

    Public Sub New(ByVal item As TItem)
        _item = item
    End Sub

    Private _item As TItem = Nothing
    Public Property Cancel As Boolean = False
    Public ReadOnly Property Item As TItem
        Get
            Return _item
        End Get
    End Property
End Class
