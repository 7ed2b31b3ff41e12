' Makes named fixed-key items into tree nodes by storing each item's parent key.
' NodeFixedKeyCollectionBase adds Add overloads that take a parent item, record its key in
' ParentItemKey and then set Text. A missing parent is stored as the default value of TKey. The
' tree exists only as these keys. Items copy ParentItemKey on Import, and it goes through the same
' key conversion as Key when saved to and loaded from XML.
Imports Lorvolin.BaseCollections
Imports Lorvolin.Utilitys
Imports System.Drawing


Namespace BaseCollections


	''' <summary>
	''' ノードになるキー固定無主コレクション基本クラス
	''' </summary>
	<Serializable()> _
	Public MustInherit Class NodeFixedKeyCollectionBase(Of TCollection As NodeFixedKeyCollectionBase(Of TCollection, TKey, TItem), TKey As Structure, TItem As NodeFixedKeyObjectItemBase(Of TCollection, TKey, TItem))
		Inherits DataFixedKeyCollectionBase(Of TCollection, TKey, TItem)


		''' <summary>
		''' コンストラクタ
		''' </summary>
		Protected Sub New()
			MyBase.New()
		End Sub


		''' <summary>
		''' アイテムを追加します。
		''' </summary>
		Public Overridable Overloads Function Add(ByVal parentItem As TItem, ByVal key As TKey, ByVal text As String) As TItem
			' The caller must supply the key, since fixed-key collections have no counter.
			Return Add(parentItem, key, text, Nothing)
		End Function


		''' <summary>
		''' アイテムを追加します。
		''' </summary>
		Public Overridable Overloads Function Add(ByVal parentItem As TItem, ByVal key As TKey, ByVal text As String, ByVal image As Image) As TItem
			' The base creates and adds the item and raises Changed before the parent key and the
			' text are set.
			Add = MyBase.Add(key, image)
			If parentItem Is Nothing Then
				' Nothing gives the default value of TKey (0 for Integer), which marks a root.
				Add.ParentItemKey = Nothing
			Else
				Add.ParentItemKey = parentItem.Key
			End If
			Add.Text = text
		End Function


	End Class


	''' <summary>
	''' ノードになるキー固定無主コレクション要素
	''' NodeFixedKeyObjectItemBaseはMustInheritsなので、ノードになるキー固定無主コレクション要素クラスのインスタンスを生成するためにNodeFixedKeyObjectItemを設ける。
	''' </summary>
	<Serializable()> _
	Public Class NodeFixedKeyObjectItem(Of TCollection As NodeFixedKeyCollectionBase(Of TCollection, TKey, NodeFixedKeyObjectItem(Of TCollection, TKey)), TKey As Structure)
		Inherits NodeFixedKeyObjectItemBase(Of TCollection, TKey, NodeFixedKeyObjectItem(Of TCollection, TKey))


		''' <summary>
		''' コンストラクタ
		''' </summary>
		Public Sub New(ByVal ownerCollection As TCollection, ByVal key As TKey)
			MyBase.New(ownerCollection, key)
		End Sub


	End Class


	''' <summary>
	''' ノードになるキー固定無主コレクション要素基本クラス
	''' </summary>
	<Serializable()> _
	Public MustInherit Class NodeFixedKeyObjectItemBase(Of TCollection As NodeFixedKeyCollectionBase(Of TCollection, TKey, TItem), TKey As Structure, TItem As NodeFixedKeyObjectItemBase(Of TCollection, TKey, TItem))
		Inherits DataFixedKeyObjectItemBase(Of TCollection, TKey, TItem)


		''' <summary>
		''' Holds the default TKey until Add or LoadXml sets it.
		''' </summary>
		Protected _parentItemKey As TKey					'親アイテムキー


		''' <summary>
		''' コンストラクタ
		''' </summary>
		Public Sub New(ByVal ownerCollection As TCollection, ByVal key As TKey)
			MyBase.New(ownerCollection, key)
		End Sub


		''' <summary>
		''' 文字列化します。
		''' </summary>
		Public Overrides Function ToString() As String
			' Goes through the overridable Text property.
			Return Text
		End Function


		''' <summary>
		''' 親アイテムキーを取得または設定します
		''' </summary>
		Public Property ParentItemKey() As TKey
			Get
				Return _parentItemKey
			End Get
			Set(ByVal value As TKey)
				' Changing the parent does not clear Saved.
				_parentItemKey = value
			End Set
		End Property


		''' <summary>
		''' インポートします。
		''' </summary>
		Public Overrides Sub Import(ByVal item As TItem)
			MyBase.Import(item)
			' Copied after the base has taken Text, Note, the image and Saved from the source.
			_parentItemKey = item.ParentItemKey
		End Sub


		''' <summary>
		''' XMLを読み込みます。
		''' </summary>
		Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
			MyBase.LoadXml(parent)
			' Uses the same overridable conversion as Key, so a subclass that changes the key's
			' text form changes this too.
			_parentItemKey = ConvertStringToTKey(XmlTools.GetValue(parent, "ParentItemKey"))
		End Sub


		''' <summary>
		''' XMLに書き出します。
		''' </summary>
		Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
			MyBase.AppendXml(parent)
			' Written after Key, Text and Note; LoadXml reads it back under the same name.
			XmlTools.AppendValue(parent, "ParentItemKey", ConvertTKeyToString(_parentItemKey))
		End Sub


	End Class


End Namespace
