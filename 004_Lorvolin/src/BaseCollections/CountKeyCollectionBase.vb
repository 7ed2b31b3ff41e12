' Integer-keyed collections in which each new item that is not given a key takes the next value of
' a counter, which starts at startKey (1 by default). CountKeyCollectionBase layers that counter
' over FixedKeyCollectionBase. Every add path, including the protected Add(item) that LoadXml
' uses, pushes newKey past the added key; Clear resets it and Import copies it from the source.
' CountKeyCollectionInvoke and CountKeyObjectItemInvoke reach the same members by name through
' reflection, for callers that hold only an Object.
Imports System.Drawing


Namespace BaseCollections


	''' <summary>
	''' カウンタによりキーが付加される無主コレクション基底クラス
	''' </summary>
	<Serializable()> _
	Public MustInherit Class CountKeyCollectionBase(Of TCollection As CountKeyCollectionBase(Of TCollection, TItem), TItem As CountKeyObjectItemBase(Of TCollection, TItem))
		Inherits FixedKeyCollectionBase(Of TCollection, Integer, TItem)


		''' <summary>
		''' The value newKey returns to on Clear; on Import it is replaced by the source
		''' collection's value.
		''' </summary>
		Protected startKey As Integer = 0					'開始キー
		''' <summary>
		''' Kept greater than every key added since the last Clear, so Add() hands out an unused
		''' key. Example: start 1, then add keys 1 and 5, and newKey is 6.
		''' </summary>
		Protected newKey As Integer = 0						'次に追加されるべきキー


		''' <summary>
		''' コンストラクタ
		''' </summary>
		Public Sub New()
			' Counter keys here start at 1, so they differ from the 0 that
			' NodeCountKeyCollectionBase stores for a root item's parent key.
			Me.New(1)
		End Sub


		''' <summary>
		''' コンストラクタ
		''' </summary>
		Public Sub New(ByVal startKey As Integer)
			Me.startKey = startKey
			newKey = startKey
		End Sub


		''' <summary>
		''' 全てのアイテムを破棄します。
		''' </summary>
		Public Overrides Sub Clear()
			' The base skips its work on an empty collection, but the counter is reset either way,
			' so numbering restarts at startKey.
			MyBase.Clear()
			newKey = startKey
		End Sub


		''' <summary>
		''' アイテムを追加します。
		''' </summary>
		Protected Overrides Sub Add(ByVal item As TItem)
			MyBase.Add(item)
			' This covers items built outside the public Add overloads, such as those LoadXml
			' reads with their stored keys. Loading keys 3 and 9 leaves newKey at 10.
			If item.Key >= newKey Then newKey = item.Key + 1
		End Sub


		''' <summary>
		''' アイテムを追加します。
		''' </summary>
		Public Overloads Function Add() As TItem
			' Passes the counter value to Add(key), which moves newKey past it.
			Return Add(newKey)
		End Function


		''' <summary>
		''' アイテムを追加します。
		''' </summary>
		Public Overrides Function Add(ByVal key As Integer) As TItem
			Return Add(key, Nothing)
		End Function


		''' <summary>
		''' アイテムを追加します。
		''' </summary>
		Public Overrides Function Add(ByVal key As Integer, ByVal image As Image) As TItem
			Add = MyBase.Add(key, image)
			' This runs only after the base add returned, so an add that throws (for example
			' Dictionary.Add on a key already present) leaves the counter as it was.
			If key >= newKey Then newKey = key + 1
		End Function


		''' <summary>
		''' インポートします。
		''' </summary>
		Public Overrides Sub Import(ByVal collection As TCollection)
			' The base Import clears the collection, which resets newKey to this collection's own
			' start, and then re-adds the source keys. Copying both counters afterwards makes
			' numbering continue exactly where the source's would, even past keys the source has
			' removed since.
			MyBase.Import(collection)
			startKey = collection.startKey
			newKey = collection.newKey
		End Sub


	End Class


	''' <summary>
	''' カウンタによりキーが付加されるコレクションを遅延バインディングにより操作するクラス
	''' </summary>
	Public Class CountKeyCollectionInvoke

		''' <summary>
		''' The target object. Every member below calls a member of the same name on it, looked up
		''' on collectionType at call time.
		''' </summary>
		Private collection As Object = Nothing				'コレクション
		Private collectionType As Type = Nothing			'コレクション型


		''' <summary>
		''' コンストラクタ
		''' </summary>
		Public Sub New(ByVal collection As Object)
			Me.collection = collection
			collectionType = collection.GetType
		End Sub


		''' <summary>
		''' アイテムの型を取得します。
		''' </summary>
		Public ReadOnly Property ItemType() As Type
			Get
				' InvokeMember returns Object; VB converts it implicitly to the declared return
				' type, here Type.
				Return collectionType.InvokeMember("ItemType", Reflection.BindingFlags.GetProperty, Nothing, collection, Nothing)
			End Get
		End Property


		''' <summary>
		''' キーが存在するかを返します。
		''' </summary>
		Public Function Contains(ByVal key As Integer) As Boolean
			' The key is boxed into the argument array, so the binder chooses the Contains
			' overload that takes an Integer.
			Return collectionType.InvokeMember("Contains", Reflection.BindingFlags.InvokeMethod, Nothing, collection, New Object() {key})
		End Function


		''' <summary>
		''' アイテムを取得します。
		''' </summary>
		Default Public ReadOnly Property Item(ByVal key As Integer) As Object
			Get
				Return collectionType.InvokeMember("Item", Reflection.BindingFlags.GetProperty, Nothing, collection, New Object() {key})
			End Get
		End Property


		''' <summary>
		''' アイテムを追加します。
		''' </summary>
		Public Function Add() As Object
			' With no arguments this binds to the parameterless Add, which on
			' CountKeyCollectionBase assigns the next counter key.
			Return collectionType.InvokeMember("Add", Reflection.BindingFlags.InvokeMethod, Nothing, collection, Nothing)
		End Function


		''' <summary>
		''' アイテムを削除します。
		''' </summary>
		Public Sub Remove(ByVal key As Integer)
			' An Integer argument selects Remove(key) rather than Remove(item).
			collectionType.InvokeMember("Remove", Reflection.BindingFlags.InvokeMethod, Nothing, collection, New Object() {key})
		End Sub


	End Class


	''' <summary>
	''' カウンタによりキーが付加される無主コレクション要素親基底クラス
	''' </summary>
	<Serializable()> _
	Public MustInherit Class CountKeyObjectItemBase(Of TCollection As CountKeyCollectionBase(Of TCollection, TItem), TItem As CountKeyObjectItemBase(Of TCollection, TItem))
		Inherits FixedKeyObjectItemBase(Of TCollection, Integer, TItem)


		''' <summary>
		''' コンストラクタ
		''' </summary>
		Public Sub New(ByVal ownerCollection As TCollection, ByVal key As Integer)
			MyBase.New(ownerCollection, key)
		End Sub


	End Class


	''' <summary>
	''' カウンタによりキーが付加されるコレクション要素を遅延バインディングにより操作する
	''' </summary>
	Public Class CountKeyObjectItemInvoke

		''' <summary>
		''' The wrapped item. Key, IndexOf, SetIndex and Import are all resolved by name against
		''' itemType.
		''' </summary>
		Private _item As Object = Nothing				'集約元の要素
		Private itemType As Type = Nothing				'アイテムの型


		''' <summary>
		''' コンストラクタ
		''' </summary>
		Public Sub New(ByVal item As Object)
			_item = item
			itemType = item.GetType
		End Sub


		''' <summary>
		''' コレクション要素を生成します。
		''' </summary>
		Public Shared Function CreateInstance(ByVal itemType As System.Type, ByVal key As Integer) As Object
			' Calls the item type's (owner, key) constructor with Nothing as the owner. The new
			' item is therefore detached: its IndexOf reads 0, and SetIndex and the move methods
			' do nothing.
			Return itemType.InvokeMember(Nothing, Reflection.BindingFlags.CreateInstance, Nothing, Nothing, New Object() {Nothing, key})
		End Function


		''' <summary>
		''' 集約元の要素を取得します
		''' </summary>
		Public ReadOnly Property Item() As Object
			Get
				Return _item
			End Get
		End Property


		''' <summary>
		''' キーを取得します。
		''' </summary>
		Public ReadOnly Property Key() As Integer
			Get
				' Reads the Key property by name; the Object result is converted to Integer.
				Return itemType.InvokeMember("Key", Reflection.BindingFlags.GetProperty, Nothing, _item, Nothing)
			End Get
		End Property


		''' <summary>
		''' 順序番号を取得します。
		''' </summary>
		Public ReadOnly Property IndexOf() As Integer
			Get
				' Returns 0 for a detached item, as FixedKeyObjectItemBase.IndexOf does.
				Return itemType.InvokeMember("IndexOf", Reflection.BindingFlags.GetProperty, Nothing, _item, Nothing)
			End Get
		End Property


		''' <summary>
		''' 順序番号を設定します。
		''' </summary>
		Public Sub SetIndex(ByVal index As Integer)
			' Forwards to the item's SetIndex, which in turn asks its owner collection to move it.
			itemType.InvokeMember("SetIndex", Reflection.BindingFlags.InvokeMethod, Nothing, _item, New Object() {index})
		End Sub


		''' <summary>
		''' インポートします。
		''' </summary>
		Public Sub Import(ByVal item As Object)
			' Passes the source item to the wrapped item's Import; the binder needs an overload
			' whose parameter type matches the runtime type of item.
			itemType.InvokeMember("Import", Reflection.BindingFlags.InvokeMethod, Nothing, _item, New Object() {item})
		End Sub


	End Class


End Namespace
