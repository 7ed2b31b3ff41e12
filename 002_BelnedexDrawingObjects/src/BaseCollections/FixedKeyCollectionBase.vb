' Keeps an ordered set of items keyed by a value type, storing every item both in a list that
' fixes enumeration order and in a dictionary for lookup by key. Each add, insert, remove or
' reorder updates both containers together. Each item holds a reference back to its owner
' collection, so the item's position methods just forward to the owner. Changes mark the
' collection unsaved and raise Changed unless ChangedEnabled is off. Import, Clone and the XML
' methods rebuild items through the subclass's CreateItem, and each item writes its key as an
' attribute before any child content.
Imports System.Drawing

Namespace BaseCollections

    <System.Serializable()> _
    Public MustInherit Class FixedKeyCollectionBase(Of TCollection As FixedKeyCollectionBase(Of TCollection, TKey, TItem), _
                                                        TKey As Structure, _
                                                        TItem As FixedKeyObjectItemBase(Of TCollection, TKey, TItem))
        Implements IEnumerable, Generic.IEnumerable(Of TItem), IDisposable

#Region "Events"

        Public Event Changed As CollectionBaseEventHandler
        ''' <summary>
        ''' Public switch checked by OnChanged. Import turns it off while it rebuilds and always
        ''' sets it back to True at the end, whatever it was before.
        ''' </summary>
        Public ChangedEnabled As Boolean = True

#End Region

#Region "Fields"

        Protected _disposed As Boolean = False
        ''' <summary>
        ''' _items and _keyItems must always hold the same items: _items gives order and index
        ''' access, and _keyItems gives lookup by key.
        ''' </summary>
        Protected _items As ObjectModel.Collection(Of TItem) = Nothing
        Protected _keyItems As Generic.Dictionary(Of TKey, TItem) = Nothing
        ''' <summary>
        ''' Collection-level dirty flag. The Saved property combines it with every item's own flag.
        ''' </summary>
        Protected _saved As Boolean = True

#End Region

#Region "Constructors"

        Public Sub New()
            CreateObjects()
        End Sub

#End Region

#Region "Destructor"

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Only drops the two containers, without disposing the items, so any later member call
        ''' that touches them fails on the null fields.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _disposed Then
                If disposing Then
                    'Unmanaged Resources DO NOT Use disposing
                End If
                _items = Nothing
                _keyItems = Nothing
                _disposed = True
            End If
        End Sub

#End Region

#Region "Protected Methods"

        ''' <summary>
        ''' Must return a new item carrying the given key. Add, Import and LoadXml assign the result
        ''' to a TItem variable, so it has to be a TItem instance.
        ''' </summary>
        Protected MustOverride Function CreateItem(ByVal key As TKey) As Object

#End Region

#Region "Public Properties"

        Public Overridable ReadOnly Property ItemType As Type
            Get
                Return GetType(TItem)
            End Get
        End Property

        ''' <summary>
        ''' Overridable so a subclass can build extra containers. Clone calls it on the shallow copy
        ''' so the copy stops sharing the original's list and dictionary.
        ''' </summary>
        Protected Overridable Sub CreateObjects()
            _items = New ObjectModel.Collection(Of TItem)
            _keyItems = New Generic.Dictionary(Of TKey, TItem)
        End Sub

        Public Overridable ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public Overridable Function Contains(ByVal key As TKey) As Boolean
            Return _keyItems.ContainsKey(key)
        End Function

        Public Overridable Function Contains(ByVal item As TItem) As Boolean
            Return _items.Contains(item)
        End Function

        Private Function GetEumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
            'CtlProperty does not SEE this code.  I think because it is marked "Private".
            Return _items.GetEnumerator()
        End Function

        Public Overridable Function GetEnumerator() As Generic.IEnumerator(Of TItem) Implements Generic.IEnumerable(Of TItem).GetEnumerator
            'VS.Net Property Page does not see this code if declared as "Private"
            'If you make it thru the CtlProperties
            'IE: CtlPropertyComboBox, CtlPropertyPopup, CtlPropertyListSelection then
            'it sees the property as being IEnumerable rather than the specific
            'collection.  The downside is that by doing that you don't get Intellisense
            'of the items contained in the collection.
            Return _items.GetEnumerator()
        End Function

        Protected Overridable Sub OnChanged(ByVal e As EventArgs)
            If ChangedEnabled Then
                RaiseEvent Changed(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Does nothing and raises no event when already empty. Unlike Remove, it does not dispose
        ''' the items it drops.
        ''' </summary>
        Public Overridable Sub Clear()
            If _items.Count <> 0 Then
                _items.Clear()
                _keyItems.Clear()
                _saved = False
                OnChanged(New EventArgs)
            End If
        End Sub

        ''' <summary>
        ''' The dictionary is filled first, so a duplicate key throws before the list is touched and
        ''' the two containers stay in step.
        ''' </summary>
        Protected Overridable Sub Add(ByVal item As TItem)
            _keyItems.Add(item.Key, item)
            _items.Add(item)
            _saved = False
            OnChanged(New EventArgs)
        End Sub

        Public Overridable Function Add(ByVal key As TKey) As TItem
            Dim item As TItem = CreateItem(key)
            Add(item)
            Return item
        End Function

        Public Overridable Function Add(ByVal key As TKey, ByVal image As Image) As TItem
            Dim item As TItem = CreateItem(key)
            item.Image = image
            Add(item)
            Return item
        End Function

        ''' <summary>
        ''' An index at or past Count appends; for example, with 3 items, Insert(5, x) puts x at
        ''' index 3.
        ''' </summary>
        Protected Overridable Sub Insert(ByVal index As Integer, ByVal item As TItem)
            _keyItems.Add(item.Key, item)
            If index < _items.Count Then
                _items.Insert(index, item)
            Else
                _items.Add(item)
            End If
            _saved = False
            OnChanged(New EventArgs)
        End Sub

        ''' <summary>
        ''' The item is disposed before it is taken out. Its Key survives disposal, so the
        ''' dictionary removal still finds it.
        ''' </summary>
        Public Overridable Sub Remove(ByVal item As TItem)
            item.Dispose()
            _keyItems.Remove(item.Key)
            _items.Remove(item)
            _saved = False
            OnChanged(New EventArgs)
        End Sub

        ''' <summary>
        ''' Throws KeyNotFoundException when the key is absent.
        ''' </summary>
        Public Overridable Sub Remove(ByVal key As TKey)
            Remove(_keyItems(key))
        End Sub

        Public Overridable Sub RemoveAt(ByVal index As Integer)
            Remove(_items(index))
        End Sub

        Default Public Overridable ReadOnly Property Item(ByVal key As TKey) As TItem
            Get
                Return _keyItems(key)
            End Get
        End Property

        Public Overridable Function IndexOf(ByVal item As TItem) As Integer
            Return _items.IndexOf(item)
        End Function

        Public Overridable Function IndexOf(ByVal key As TKey) As Integer
            Return IndexOf(Item(key))
        End Function

        Public Overridable Function ItemAt(ByVal index As Integer) As TItem
            Return _items(index)
        End Function

        ''' <summary>
        ''' Moves item so it sits just before the item that held position index before the move, or
        ''' at the end when index is Count or more. A negative index, or the item's current index,
        ''' changes nothing. For A,B,C,D, SetIndex(A, 2) takes C as the anchor, removes A to give
        ''' B,C,D, then inserts at C's new index 1, giving B,A,C,D. SetIndex(D, 1) anchors on B and
        ''' yields A,D,B,C.
        ''' </summary>
        Public Overridable Sub SetIndex(ByVal item As TItem, ByVal index As Integer)
            If IndexOf(item) <> index AndAlso index >= 0 Then
                Dim afterItem As TItem = Nothing
                If index < _items.Count Then
                    afterItem = ItemAt(index)
                End If
                ' Taking the item out first lets Insert or Add re-add its key without a
                ' duplicate-key error. Only that final call marks the collection unsaved and
                ' raises Changed.
                _keyItems.Remove(item.Key)
                _items.Remove(item)
                If afterItem IsNot Nothing Then
                    Insert(IndexOf(afterItem), item)
                Else
                    Add(item)
                End If
            End If
        End Sub

        Public Overridable Sub SetIndex(ByVal key As TKey, ByVal index As Integer)
            SetIndex(Item(key), index)
        End Sub

        ''' <summary>
        ''' An afterKey not in the collection moves item to the end.
        ''' </summary>
        Public Overridable Sub MovePositionBefore(ByVal item As TItem, ByVal afterKey As TKey)
            If Contains(afterKey) Then
                MovePositionBefore(item, Me.Item(afterKey))
            Else
                MovePositionBefore(item, CType(Nothing, TItem))
            End If
        End Sub

        ''' <summary>
        ''' Passes the anchor's own index to SetIndex, which places item directly in front of it.
        ''' With no anchor the index is Count, so item goes last.
        ''' </summary>
        Public Overridable Sub MovePositionBefore(ByVal item As TItem, ByVal afterItem As TItem)
            Dim index As Integer = Count
            If afterItem IsNot Nothing Then
                index = IndexOf(afterItem)
            End If
            SetIndex(item, index)
        End Sub

        ''' <summary>
        ''' A beforeKey not in the collection moves item to the front.
        ''' </summary>
        Public Overridable Sub MovePositionAfter(ByVal item As TItem, ByVal beforeKey As TKey)
            If Contains(beforeKey) Then
                MovePositionAfter(item, Me.Item(beforeKey))
            Else
                MovePositionAfter(item, CType(Nothing, TItem))
            End If
        End Sub

        ''' <summary>
        ''' Asks for the slot after the anchor, so SetIndex places item in front of whatever follows
        ''' the anchor. For A,B,C,D, MovePositionAfter(A, C) uses index 3, anchors on D and gives
        ''' B,C,A,D. With no anchor the index is 0 and item goes first.
        ''' </summary>
        Public Overridable Sub MovePositionAfter(ByVal item As TItem, ByVal beforeItem As TItem)
            Dim index As Integer = 0
            If beforeItem IsNot Nothing Then
                index = IndexOf(beforeItem) + 1
            End If
            SetIndex(item, index)
        End Sub

        ''' <summary>
        ''' Reads true only when the collection flag and every item's flag are all true; an empty
        ''' collection reports just its own flag. Setting it writes the same value to the collection
        ''' and to each item.
        ''' </summary>
        Public Overridable Property Saved As Boolean
            Get
                Dim _saved_temp As Boolean = _saved
                Dim item As TItem

                For Each item In Me
                    _saved_temp = _saved_temp AndAlso item.Saved
                Next

                Return _saved_temp
            End Get
            Set
                _saved = Value
                Dim item As TItem

                For Each item In Me
                    item.Saved = Value
                Next
            End Set
        End Property

        ''' <summary>
        ''' MemberwiseClone copies every field of this instance. CreateObjects then gives the copy
        ''' fresh containers, and Import fills them with newly created items, so the clone shares no
        ''' item objects with the source.
        ''' </summary>
        Public Overridable Function Clone() As TCollection
            Dim collection As TCollection = Me.MemberwiseClone()
            collection.CreateObjects()
            collection.Import(Me)
            Return collection
        End Function

        Public Overridable Sub Import(ByVal sourceCollection As TCollection)
            'NOTE: You must create a CreateObjects() function for this to work.
            ChangedEnabled = False
            ' Events are off while clearing and re-adding, so listeners get a single Changed at
            ' the end instead of one per item.
            Me.Clear()
            Dim item As TItem
            Dim newItem As TItem
            For Each item In sourceCollection
                ' Each item is recreated by key through CreateItem, and then Import copies the
                ' source item's image reference and saved flag onto it.
                newItem = Me.Add(item.Key)
                newItem.Import(item)
            Next
            ' Copied after the Adds, because each Add sets _saved to False.
            _saved = sourceCollection._saved
            ChangedEnabled = True
            OnChanged(EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Only child elements named Item become items. Each Add raises Changed unless
        ''' ChangedEnabled is off.
        ''' </summary>
        Public Overridable Sub LoadXml(ByVal parent As System.Xml.XmlElement, ByVal args As SdoReadXmlIOArgs)
            Me.Clear()
            Dim element As System.Xml.XmlElement
            For Each element In parent.ChildNodes
                If element.Name = "Item" Then
                    ' The key starts as the TKey default. item.LoadXml must set the real key
                    ' before Add, because the dictionary entry is made from item.Key at that
                    ' moment.
                    Dim item As TItem = CreateItem(Nothing)
                    item.LoadXml(element, args)
                    Me.Add(item)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Items are written in list order, each wrapped in an Item element that LoadXml reads
        ''' back.
        ''' </summary>
        Public Overridable Sub WriteXml(ByVal writer As System.Xml.XmlWriter, ByVal args As SdoWriteXmlIOArgs)
            Dim item As TItem
            For Each item In Me
                writer.WriteStartElement("Item")
                item.WriteXml(writer, args)
                writer.WriteEndElement()
            Next
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Base for the items of a FixedKeyCollectionBase. The key is set at construction or by
    ''' LoadXml, and the owner reference drives all positioning calls.
    ''' </summary>
    <System.Serializable()> _
    Public MustInherit Class FixedKeyObjectItemBase(Of TCollection As FixedKeyCollectionBase(Of TCollection, TKey, TItem), _
                                                    TKey As Structure, _
                                                    TItem As FixedKeyObjectItemBase(Of TCollection, TKey, TItem))
        Implements Idisposable

#Region "Fields"

        ''' <summary>
        ''' Not serialized, so an item returned by Deserialize has no owner: IndexOf then reports 0
        ''' and the move methods do nothing.
        ''' </summary>
        <NonSerialized()> Protected _ownerCollection As TCollection = Nothing
        Protected _disposed As Boolean = False
        Protected _key As TKey = Nothing
        Protected _image As Image = Nothing
        Protected _saved As Boolean = True

#End Region

#Region "Constructors"

        Public Sub New(ByVal ownerCollection As TCollection, ByVal key As TKey)
            _ownerCollection = ownerCollection
            _key = key
        End Sub

#End Region

#Region "Destructor"

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Drops the image and owner references without disposing the image. _key is kept, so the
        ''' collection can still remove the item by key after disposing it.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _disposed Then
                If disposing Then
                    'Unmanaged Resources DO NOT Use disposing
                End If
                _image = Nothing
                _ownerCollection = Nothing
                _disposed = True
            End If
        End Sub

#End Region

#Region "Public Properties"

        Public Overridable ReadOnly Property OwnerCollection As TCollection
            Get
                Return _ownerCollection
            End Get
        End Property

        Public Overridable ReadOnly Property Key As TKey
            Get
                Return _key
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return _key.ToString
        End Function

        ''' <summary>
        ''' Returns 0 when there is no owner, the same value as for the first item, and -1 when the
        ''' owner does not contain this item.
        ''' </summary>
        Public Overridable ReadOnly Property IndexOf As Integer
            Get
                Dim index As Integer = 0
                If _ownerCollection IsNot Nothing Then
                    index = _ownerCollection.IndexOf(Me)
                End If
                Return index
            End Get
        End Property

        Public Overridable Sub SetIndex(ByVal index As Integer)
            If _ownerCollection IsNot Nothing Then
                _ownerCollection.SetIndex(Me, index)
            End If
        End Sub

        Public Overridable Sub MovePositionBefore(ByVal afterKey As TKey)
            If _ownerCollection IsNot Nothing Then
                _ownerCollection.MovePositionBefore(Me, afterKey)
            End If
        End Sub

        Public Overridable Sub MovePositionBefore(ByVal afterItem As TItem)
            If _ownerCollection IsNot Nothing Then
                _ownerCollection.MovePositionBefore(Me, afterItem)
            End If
        End Sub

        Public Overridable Sub MovePositionAfter(ByVal beforeKey As TKey)
            If _ownerCollection IsNot Nothing Then
                _ownerCollection.MovePositionAfter(Me, beforeKey)
            End If
        End Sub

        Public Overridable Sub MovePositionAfter(ByVal beforeItem As TItem)
            If _ownerCollection IsNot Nothing Then
                _ownerCollection.MovePositionAfter(Me, beforeItem)
            End If
        End Sub

        Public Overridable Property Saved As Boolean
            Get
                Return _saved
            End Get
            Set
                _saved = Value
            End Set
        End Property

        Public Overridable Property Image As Image
            Get
                Return _image
            End Get
            Set
                _image = Value
            End Set
        End Property

        ''' <summary>
        ''' The key is not copied, because the caller has already created this item with the source
        ''' item's key. The image object is shared, not duplicated.
        ''' </summary>
        Public Overridable Sub Import(ByVal item As TItem)
            _image = item._image
            _saved = item._saved
        End Sub

        ''' <summary>
        ''' Overwrites the key from the Key attribute. If this is done on an item already in a
        ''' collection, the dictionary would still hold the old key.
        ''' </summary>
        Public Overridable Sub LoadXml(ByVal parent As System.Xml.XmlElement, ByVal args As SdoReadXmlIOArgs)
            _key = ConvertStringToTKey(Utilities.XmlTools.GetAttributeValueString(parent, "Key"))
        End Sub

        ''' <summary>
        ''' An XmlWriter needs attributes before child content, so the key attribute comes first and
        ''' subclasses add children in WriteXmlElement.
        ''' </summary>
        Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter, ByVal args As SdoWriteXmlIOArgs)
            WriteXmlAttribute(writer, args)
            WriteXmlElement(writer, args)
        End Sub

        Public Overridable Sub WriteXmlAttribute(ByVal writer As System.Xml.XmlWriter, ByVal args As SdoWriteXmlIOArgs)
            Utilities.XmlTools.WriteAttribute(writer, "Key", ConvertTKeyToString(_key))
        End Sub

        Public Overridable Sub WriteXmlElement(ByVal writer As System.Xml.XmlWriter, ByVal args As SdoWriteXmlIOArgs)
        End Sub

        ''' <summary>
        ''' Parses the text as Int32 and unboxes it to TKey. This works for Integer keys and for
        ''' enums based on Integer; other key types must override it. Non-numeric text throws
        ''' FormatException.
        ''' </summary>
        Protected Overridable Function ConvertStringToTKey(ByVal keyString As String) As TKey
            Return CType(CObj(System.Convert.ToInt32(keyString)), TKey)
        End Function

        ''' <summary>
        ''' Writes the key as its Int32 value, so an enum key is stored as a number; for example, a
        ''' member with value 5 is written as "5".
        ''' </summary>
        Protected Overridable Function ConvertTKeyToString(ByVal key As TKey) As String
            Return System.Convert.ToInt32(key).ToString
        End Function

        Public Overridable Function Serialize() As Byte()
            Return Utilities.SerializeTools.Serialize(Me)
        End Function

        ''' <summary>
        ''' Shared, so it can be called without an existing item. The returned item has no owner
        ''' collection.
        ''' </summary>
        Public Shared Function Deserialize(ByVal objBytes() As Byte) As TItem
            Return Utilities.SerializeTools.Deserialize(objBytes)
        End Function

#End Region

    End Class

End Namespace
