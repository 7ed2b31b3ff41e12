' A keyed, ordered collection whose items know their owner and keep their key for life.
' FixedKeyCollectionBase holds each item twice: in items for position and in keyItems for lookup
' by key. Every add, insert, remove and reorder updates both, marks the collection unsaved and
' raises Changed. Subclasses supply CreateItem, which the Add and LoadXml paths use to build
' items. FixedKeyObjectItemBase sends its IndexOf, SetIndex and move calls back to its owner, so
' an item holds no position of its own. Saved combines the collection flag with every item's flag.
Imports System.Xml
Imports Lorvolin.Utilitys
Imports System.Drawing
Imports System.Collections.ObjectModel
Imports System.Collections.Generic


Namespace BaseCollections


	''' <summary>
	''' キー固定される無主コレクション要素コレクション基底クラス
	''' </summary>
	<Serializable()> _
	Public MustInherit Class FixedKeyCollectionBase(Of TCollection As FixedKeyCollectionBase(Of TCollection, TKey, TItem), TKey As Structure, TItem As FixedKeyObjectItemBase(Of TCollection, TKey, TItem))
		Implements IEnumerable, IDisposable


		''' <summary>
		''' SetIndex raises this once, through Insert, because it removes the item without going
		''' through Remove.
		''' </summary>
		Public Event Changed As CollectionBaseEventHandler			'全てのアイテムの属性値が編集されたので再描画する場合に実行される。

		Protected disposed As Boolean = False						'Disposeが呼ばれたかどうかを示す値。
		''' <summary>
		''' items and keyItems hold the same set of items. Only items decides order; keyItems gives
		''' lookup by key. Dispose sets both to Nothing.
		''' </summary>
		Protected items As Collection(Of TItem) = Nothing			'要素コレクション
		Protected keyItems As Dictionary(Of TKey, TItem) = Nothing	'キー要素コレクション
		''' <summary>
		''' Tracks only structural changes; edits inside an item are tracked by that item's own
		''' Saved flag.
		''' </summary>
		Protected _saved As Boolean = True							'保存されているかを示す値です。


		''' <summary>
		''' コンストラクタ
		''' </summary>
		Public Sub New()
			' CreateObjects is overridable and is called again by Clone to give the copy its own
			' containers.
			CreateObjects()
		End Sub


		''' <summary>
		''' コレクション要素のオブジェクトを生成します。
		''' </summary>
		Protected Overridable Sub CreateObjects()
			items = New Collection(Of TItem)
			keyItems = New Dictionary(Of TKey, TItem)
		End Sub


		''' <summary>
		''' ファイナライザーから呼ばれ、オブジェクト破棄前の処理を行います。
		''' </summary>
		Protected Overrides Sub Finalize()
			' Disposes any collection that was never disposed explicitly.
			If disposed = False Then Dispose()
			MyBase.Finalize()
		End Sub


		''' <summary>
		''' アイテムの型を取得します。
		''' </summary>
		Public Overridable ReadOnly Property ItemType() As Type
			Get
				Return GetType(TItem)
			End Get
		End Property


		''' <summary>
		''' リソースを解放し、ガベージコレクションの対象とします。
		''' </summary>
		Public Overridable Sub Dispose() Implements IDisposable.Dispose
			' Each item is disposed, which clears its owner and image. Afterwards items is
			' Nothing, so Count, Contains and the indexers cannot be used; ItemsIsNothing reports
			' this state.
			If disposed = False Then
				If items IsNot Nothing Then
					For Each item As TItem In items
						item.Dispose()
					Next
					items = Nothing
					keyItems = Nothing
				End If
				disposed = True
			End If
		End Sub


		''' <summary>
		''' 現在含まれている要素の数を返します。
		''' </summary>
		Public Overridable ReadOnly Property Count() As Integer
			Get
				Return items.Count
			End Get
		End Property


		''' <summary>
		''' 指定されたキーが含まれるかを返します。
		''' </summary>
		Public Overridable Function Contains(ByVal key As TKey) As Boolean
			Return keyItems.ContainsKey(key)
		End Function


		''' <summary>
		''' コレクション要素を操作する列挙子を返します。
		''' </summary>
		Public Overridable Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
			' Enumerates items, so For Each over the collection visits items in positional order,
			' not key order.
			Return items.GetEnumerator
		End Function


		''' <summary>
		''' コレクションが変更されたことをイベントとして発生させます。
		''' </summary>
		Protected Overridable Sub OnChanged(ByVal e As EventArgs)
			RaiseEvent Changed(Me, e)
		End Sub


		''' <summary>
		''' 全てのアイテムを破棄します。
		''' </summary>
		Public Overridable Sub Clear()
			' An empty collection returns at once, without marking itself unsaved or raising
			' Changed.
			If items.Count <> 0 Then
				For Each item As TItem In items
					' Items are disposed before they are dropped, so any reference held elsewhere
					' sees an item with no owner.
					item.Dispose()
				Next

				items.Clear()
				keyItems.Clear()
				_saved = False
				OnChanged(New EventArgs)
			End If
		End Sub


		''' <summary>
		''' アイテムを追加します。
		''' </summary>
		Protected Overridable Overloads Sub Add(ByVal item As TItem)
			' Dictionary.Add throws on a key already present and runs before items.Add, so a
			' duplicate leaves both structures as they were.
			keyItems.Add(item.Key, item)
			items.Add(item)
			_saved = False
			OnChanged(New EventArgs)
		End Sub


		''' <summary>
		''' アイテムを追加します。
		''' </summary>
		Public Overridable Overloads Function Add(ByVal key As TKey) As TItem
			Return Add(key, Nothing)
		End Function


		''' <summary>
		''' アイテムを追加します。
		''' </summary>
		Public Overridable Overloads Function Add(ByVal key As TKey, ByVal image As Image) As TItem
			' CreateItem returns Object; the DirectCast throws if a subclass returns something
			' that is not a TItem.
			Dim newItem As TItem = DirectCast(CreateItem(key), TItem)
			newItem.Image = image
			' This is overridable, and CountKeyCollectionBase overrides it to advance its key
			' counter, so that also happens here.
			Add(newItem)
			Return newItem
		End Function


		''' <summary>
		''' コレクション要素を生成します
		''' </summary>
		Protected MustOverride Function CreateItem(ByVal key As TKey) As Object


		''' <summary>
		''' アイテムを指定された位置に挿入します。
		''' </summary>
		Protected Overridable Sub Insert(ByVal index As Integer, ByVal item As TItem)
			' SetIndex uses this to put back an item it has just removed from both structures.
			items.Insert(index, item)
			keyItems.Add(item.Key, item)
			_saved = False
			OnChanged(New EventArgs)
		End Sub


		''' <summary>
		''' 指定されたアイテムを削除します。
		''' </summary>
		Public Overridable Sub Remove(ByVal item As TItem)
			' Disposing first clears the item's owner. Key is still readable, because Dispose does
			' not touch _key.
			item.Dispose()
			keyItems.Remove(item.Key)
			items.Remove(item)
			_saved = False
			OnChanged(New EventArgs)
		End Sub


		''' <summary>
		''' 指定されたキーのアイテムを削除します。
		''' </summary>
		Public Overridable Sub Remove(ByVal key As TKey)
			' The Dictionary indexer throws KeyNotFoundException for an absent key.
			Remove(keyItems(key))
		End Sub


		''' <summary>
		''' 指定された順序番号のアイテムを削除します。
		''' </summary>
		Public Overridable Sub RemoveAt(ByVal Index As Integer)
			Remove(items(Index))
		End Sub


		''' <summary>
		''' 指定されたキーのアイテムを取得します。
		''' </summary>
		Default Public Overridable Overloads ReadOnly Property Item(ByVal key As TKey) As TItem
			Get
				Return keyItems(key)
			End Get
		End Property


		''' <summary>
		''' 指定されたアイテムの順序番号を取得します。
		''' </summary>
		Public Overridable Overloads Function IndexOf(ByVal item As TItem) As Integer
			Return items.IndexOf(item)
		End Function


		''' <summary>
		''' 指定されたキーの順序番号を取得します。
		''' </summary>
		Public Overridable Overloads Function IndexOf(ByVal key As TKey) As Integer
			' The item is looked up by key first, so an absent key throws instead of returning -1.
			Return IndexOf(Me(key))
		End Function


		''' <summary>
		''' 指定された順序番号のアイテムを取得します。
		''' </summary>
		Public Overridable Function ItemAt(ByVal index As Integer) As TItem
			Return items(index)
		End Function


		''' <summary>
		''' 指定されたアイテムの順序番号を設定します。
		''' </summary>
		Public Overridable Overloads Sub SetIndex(ByVal item As TItem, ByVal index As Integer)
			' Moves the item only when its position changes and index is at most Count; a larger
			' index is ignored. With [A,B,C,D], SetIndex(A, 2) removes A to leave [B,C,D] and
			' inserts at 2, giving [B,C,A,D]. SetIndex(A, 4) is clamped to 3 after the removal and
			' puts A last.
			If IndexOf(item) <> index AndAlso index <= Count Then
				' Removes the item from both structures directly rather than through Remove, so
				' the item is not disposed and stays owned.
				keyItems.Remove(item.Key)
				items.Remove(item)
				If index > items.Count Then index = items.Count
				Insert(index, item)
			End If
		End Sub


		''' <summary>
		''' 指定されたキーのアイテムの順序番号を設定します。
		''' </summary>
		Public Overridable Overloads Sub SetIndex(ByVal key As TKey, ByVal index As Integer)
			SetIndex(Me(key), index)
		End Sub


		''' <summary>
		''' 指定されたキーの位置へ移動します
		''' </summary>
		Public Overridable Overloads Sub MovePositionBefore(ByVal item As TItem, ByVal afterKey As TKey)
			' An unknown key counts as no target, which sends the item to the end.
			If Contains(afterKey) Then
				MovePositionBefore(item, Me(afterKey))
			Else
				MovePositionBefore(item, CType(Nothing, TItem))
			End If
		End Sub


		''' <summary>
		''' 指定されたアイテムの位置へ移動します
		''' </summary>
		Public Overridable Overloads Sub MovePositionBefore(ByVal item As TItem, ByVal afterItem As TItem)
			' With no target the index is Count, which moves the item to the end. With [A,B,C,D],
			' moving A before C gives index 2 − 1 = 1 and the result [B,A,C,D].
			Dim index As Integer = Count
			' Removing the item first shifts later items down by one, as in MovePositionAfter.
			If afterItem IsNot Nothing Then index = IndexOf(afterItem) + If(IndexOf(item) < IndexOf(afterItem), -1, 0)
			SetIndex(item, index)
		End Sub


		''' <summary>
		''' 指定されたキーの位置へ移動します
		''' </summary>
		Public Overridable Overloads Sub MovePositionAfter(ByVal item As TItem, ByVal beforeKey As TKey)
			' An unknown key counts as no target, which sends the item to the front.
			If Contains(beforeKey) Then
				MovePositionAfter(item, Me(beforeKey))
			Else
				MovePositionAfter(item, CType(Nothing, TItem))
			End If
		End Sub


		''' <summary>
		''' 指定されたアイテムの位置へ移動します
		''' </summary>
		Public Overridable Overloads Sub MovePositionAfter(ByVal item As TItem, ByVal beforeItem As TItem)
			' With no target the index stays 0, which moves the item to the front.
			Dim index As Integer = 0
			If beforeItem IsNot Nothing Then
				' With [A,B,C,D], moving D after A gives index 1 and [A,D,B,C]. Moving A after C
				' gives index 2; once A is removed, [B,C,D] becomes [B,C,A,D].
				If IndexOf(item) > IndexOf(beforeItem) Then
					index = IndexOf(beforeItem) + 1
				Else
					index = IndexOf(beforeItem)
				End If
			End If
			SetIndex(item, index)
		End Sub


		''' <summary>
		''' コレクションが保存済みであるか取得または設定する値を取得します。
		''' </summary>
		Public Overridable Property Saved() As Boolean
			Get
				' True only when the collection flag and every item's flag are True. An empty
				' collection returns just its own flag.
				Saved = _saved
				For Each item As TItem In Me
					Saved = Saved And item.Saved
				Next
			End Get
			Set(ByVal value As Boolean)
				' Pushes the value down to every item, so setting True also clears the items' edit
				' flags.
				_saved = value
				For Each item As TItem In Me
					item.Saved = value
				Next
			End Set
		End Property


		''' <summary>
		''' 複製した値を返します。
		''' </summary>
		Public Overridable Function Clone() As TCollection
			' MemberwiseClone leaves the clone sharing this collection's items and keyItems.
			' CreateObjects gives it fresh containers before Import; without that, Import's Clear
			' would dispose this collection's items.
			Clone = DirectCast(MemberwiseClone(), TCollection)
			Clone.CreateObjects()
			Clone.Import(DirectCast(Me, TCollection))
		End Function


		''' <summary>
		''' 値を複製します。
		''' </summary>
		Public Overridable Sub Import(ByVal collection As TCollection)
			' Clear disposes the current items. Each source item is then rebuilt through Add(key),
			' so the new item is owned by this collection, and its Import copies the rest of the
			' state.
			Clear()
			For Each item As TItem In collection
				Add(item.Key).Import(item)
			Next
			' Set last, because the adds above marked the collection unsaved. The source's
			' combined Saved value is the one used.
			_saved = collection.Saved
		End Sub


		''' <summary>
		''' XMLを読み込みます。
		''' </summary>
		Public Overridable Sub LoadXml(ByVal parent As XmlElement)
			Clear()
			' Each child node is expected to be an element holding one item; its name is not
			' checked.
			For Each childElement As XmlElement In parent.ChildNodes
				' The default TKey passed here is a placeholder. The item's LoadXml replaces it
				' with the stored key before Add files the item under that key.
				Dim item As TItem = DirectCast(CreateItem(Nothing), TItem)
				item.LoadXml(childElement)
				Add(item)
			Next
		End Sub


		''' <summary>
		''' XMLに書き出します。
		''' </summary>
		Public Overridable Sub AppendXml(ByVal parent As XmlElement)
			For Each item As TItem In Me
				' Each item is written into its own "Item" child element, which LoadXml reads back
				' one item per child.
				item.AppendXml(XmlTools.AppendElement(parent, "Item"))
			Next
		End Sub


		''' <summary>
		''' 要素コレクションが破棄されている場合Trueを返します。
		''' </summary>
		Public ReadOnly Property ItemsIsNothing() As Boolean
			Get
				' True after Dispose.
				Return items Is Nothing
			End Get
		End Property


	End Class


	''' <summary>
	''' キー固定となる無主コレクション要素
	''' </summary>
	<Serializable()> _
	Public Class FixedKeyObjectItem(Of TCollection As FixedKeyCollectionBase(Of TCollection, TKey, FixedKeyObjectItem(Of TCollection, TKey)), TKey As Structure)
		Inherits FixedKeyObjectItemBase(Of TCollection, TKey, FixedKeyObjectItem(Of TCollection, TKey))


		''' <summary>
		''' コンストラクタ
		''' </summary>
		Public Sub New(ByVal ownerCollection As TCollection, ByVal key As TKey)
			MyBase.New(ownerCollection, key)
		End Sub


	End Class


	''' <summary>
	''' キー固定となる無主コレクション要素基底クラス
	''' </summary>
	<Serializable()> _
	Public MustInherit Class FixedKeyObjectItemBase(Of TCollection As FixedKeyCollectionBase(Of TCollection, TKey, TItem), TKey As Structure, TItem As FixedKeyObjectItemBase(Of TCollection, TKey, TItem))
		Implements IDisposable


		''' <summary>
		''' Not serialized, so an item that comes back from serialization has no owner: IndexOf
		''' reads 0 and the move methods do nothing.
		''' </summary>
		<NonSerialized()> _
		Protected _ownerCollection As TCollection			'所有元コレクション
		Protected _disposed As Boolean = False				'破棄されているかを取得します
		''' <summary>
		''' Set by the constructor and by LoadXml. The owner files the item in keyItems under this
		''' value, so the value must not change while the item is in a collection.
		''' </summary>
		Protected _key As TKey								'キー
		Protected _image As Image = Nothing					'アイコンまたは画像
		Protected _saved As Boolean = True					'保存済みであるかを示す値です


		''' <summary>
		''' コンストラクタ
		''' </summary>
		Public Sub New(ByVal ownerCollection As TCollection, ByVal key As TKey)
			_ownerCollection = ownerCollection
			_key = key
		End Sub


		''' <summary>
		''' ファイナライザーから呼ばれ、オブジェクト破棄前の処理を行います。
		''' </summary>
		Protected Overrides Sub Finalize()
			' Disposes any item that was never disposed explicitly.
			If _disposed = False Then Dispose()
			MyBase.Finalize()
		End Sub


		''' <summary>
		''' リソースを解放し、ガベージコレクションの対象とします。
		''' </summary>
		Public Overridable Sub Dispose() Implements IDisposable.Dispose
			If _disposed = False Then
				' Clearing the owner detaches the item: IndexOf then returns 0, and SetIndex and
				' the move methods do nothing.
				_disposed = True
				_ownerCollection = Nothing
				_image = Nothing
			End If
		End Sub


		''' <summary>
		''' 所有元のコレクションを取得します。
		''' </summary>
		Public Overridable ReadOnly Property OwnerCollection() As TCollection
			Get
				Return _ownerCollection
			End Get
		End Property


		''' <summary>
		''' キーを取得します。
		''' </summary>
		Public Overridable ReadOnly Property Key() As TKey
			Get
				Return _key
			End Get
		End Property


		''' <summary>
		''' 文字列化します。
		''' </summary>
		Public Overrides Function ToString() As String
			Return _key.ToString
		End Function


		''' <summary>
		''' 順序番号を取得します。
		''' </summary>
		Public Overridable ReadOnly Property IndexOf() As Integer
			Get
				' Returns 0 both for a detached item and for the first item, and -1 if the owner
				' no longer holds this item.
				IndexOf = 0
				If _ownerCollection IsNot Nothing Then
					IndexOf = _ownerCollection.IndexOf(DirectCast(Me, TItem))
				End If
			End Get
		End Property


		''' <summary>
		''' 順序番号を設定します。
		''' </summary>
		Public Overridable Sub SetIndex(ByVal index As Integer)
			If _ownerCollection IsNot Nothing Then
				_ownerCollection.SetIndex(DirectCast(Me, TItem), index)
			End If
		End Sub


		''' <summary>
		''' 指定されたキーの位置へ移動します
		''' </summary>
		Public Overridable Overloads Sub MovePositionBefore(ByVal afterKey As TKey)
			If _ownerCollection IsNot Nothing Then
				' Every positional operation is forwarded to the owner, which holds the actual
				' order.
				_ownerCollection.MovePositionBefore(DirectCast(Me, TItem), afterKey)
			End If
		End Sub


		''' <summary>
		''' 指定されたアイテムの位置へ移動します
		''' </summary>
		Public Overridable Overloads Sub MovePositionBefore(ByVal afterItem As TItem)
			If _ownerCollection IsNot Nothing Then
				_ownerCollection.MovePositionBefore(DirectCast(Me, TItem), afterItem)
			End If
		End Sub


		''' <summary>
		''' 指定されたキーの位置へ移動します
		''' </summary>
		Public Overridable Overloads Sub MovePositionAfter(ByVal beforeKey As TKey)
			If _ownerCollection IsNot Nothing Then
				_ownerCollection.MovePositionAfter(DirectCast(Me, TItem), beforeKey)
			End If
		End Sub


		''' <summary>
		''' 指定されたアイテムの位置へ移動します
		''' </summary>
		Public Overridable Overloads Sub MovePositionAfter(ByVal beforeItem As TItem)
			If _ownerCollection IsNot Nothing Then
				_ownerCollection.MovePositionAfter(DirectCast(Me, TItem), beforeItem)
			End If
		End Sub


		''' <summary>
		''' 保存済みであるかを取得または設定します。
		''' </summary>
		Public Overridable Property Saved() As Boolean
			Get
				Return _saved
			End Get
			Set(ByVal value As Boolean)
				_saved = value
			End Set
		End Property


		''' <summary>
		''' アイコンまたは画像を取得または設定します
		''' </summary>
		Public Overridable Property Image() As Image
			Get
				Return _image
			End Get
			Set(ByVal value As Image)
				_image = value
			End Set
		End Property


		''' <summary>
		''' インポートします。
		''' </summary>
		Public Overridable Sub Import(ByVal item As TItem)
			' Key is not copied. The target keeps the key it was created with, which the
			' collection's Import makes equal to the source key.
			_image = item.Image
			_saved = item.Saved
		End Sub


		''' <summary>
		''' XMLを読み込みます。
		''' </summary>
		Public Overridable Sub LoadXml(ByVal parent As XmlElement)
			' The key is read from the "Key" child value and converted by the overridable
			' ConvertStringToTKey.
			_key = ConvertStringToTKey(XmlTools.GetValue(parent, "Key"))
		End Sub


		''' <summary>
		''' XMLに書き出します。
		''' </summary>
		Public Overridable Sub AppendXml(ByVal parent As XmlElement)
			XmlTools.AppendValue(parent, "Key", ConvertTKeyToString(_key))
		End Sub


		''' <summary>
		''' Key文字列をKeyに変換します。
		''' </summary>
		Protected Overridable Function ConvertStringToTKey(ByVal keyString As String) As TKey
			' The default conversion parses the text as an Int32 and unboxes it as TKey.
			Return DirectCast(CObj(Convert.ToInt32(keyString)), TKey)
		End Function


		''' <summary>
		''' KeyをKey文字列に変換します。
		''' </summary>
		Protected Overridable Function ConvertTKeyToString(ByVal key As TKey) As String
			' Writes the key as Int32 decimal text; for example, key 7 becomes "7".
			Return Convert.ToInt32(key).ToString
		End Function


	End Class


End Namespace
