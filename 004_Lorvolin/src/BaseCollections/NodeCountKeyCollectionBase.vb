' Turns counter-keyed named items into tree nodes by giving each item the key of its parent.
' NodeCountKeyCollectionBase adds Add overloads that take the parent item, store its key in
' ParentItemKey (0 when there is none) and then set Text. The tree exists only as these stored
' keys; there are no object links between items. Items copy ParentItemKey on Import and write it
' after Key, Text and Note in XML.
Imports Lorvolin.BaseCollections
Imports Lorvolin.Utilitys
Imports System.Drawing


Namespace BaseCollections


	''' <summary>
	''' ノードになるカウンタキー無主コレクション基本クラス
	''' </summary>
	<Serializable()> _
	Public MustInherit Class NodeCountKeyCollectionBase(Of TCollection As NodeCountKeyCollectionBase(Of TCollection, TItem), TItem As NodeCountKeyObjectItemBase(Of TCollection, TItem))
		Inherits DataCountKeyCollectionBase(Of TCollection, TItem)


		''' <summary>
		''' コンストラクタ
		''' </summary>
		Protected Sub New()
			MyBase.New()
		End Sub


		''' <summary>
		''' アイテムを追加します。
		''' </summary>
		Public Overridable Overloads Function Add(ByVal parentItem As TItem, ByVal text As String) As TItem
			' The new node's own key comes from the collection's counter.
			Return Add(parentItem, newKey, text)
		End Function


		''' <summary>
		''' アイテムを追加します。
		''' </summary>
		Public Overridable Overloads Function Add(ByVal parentItem As TItem, ByVal key As Integer, ByVal text As String) As TItem
			Return Add(parentItem, key, text, Nothing)
		End Function


		''' <summary>
		''' アイテムを追加します。
		''' </summary>
		Public Overridable Overloads Function Add(ByVal parentItem As TItem, ByVal key As Integer, ByVal text As String, ByVal image As Image) As TItem
			' The base Add creates the item and advances the counter before the parent key and the
			' text are set.
			Add = MyBase.Add(key, image)
			If parentItem Is Nothing Then
				' 0 marks a root. Counter keys start at 1 through this constructor chain, so they
				' never produce 0, though a caller can still pass key 0 explicitly.
				Add.ParentItemKey = 0
			Else
				Add.ParentItemKey = parentItem.Key
			End If
			Add.Text = text
		End Function


	End Class


	''' <summary>
	''' ノードになるカウンタキー無主コレクション要素
	''' NodeCountKeyObjectItemBaseはMustInheritsなので、ノードになるカウンタキー無主コレクション要素クラスのインスタンスを生成するためにNodeCountKeyObjectItemを設ける。
	''' </summary>
	<Serializable()> _
	Public Class NodeCountKeyObjectItem(Of TCollection As NodeCountKeyCollectionBase(Of TCollection, NodeCountKeyObjectItem(Of TCollection)))
		Inherits NodeCountKeyObjectItemBase(Of TCollection, NodeCountKeyObjectItem(Of TCollection))

		''' <summary>
		''' コンストラクタ
		''' </summary>
		Public Sub New(ByVal ownerCollection As TCollection, ByVal key As Integer)
			MyBase.New(ownerCollection, key)
		End Sub


	End Class


	''' <summary>
	''' ノードになるカウンタキー無主コレクション要素基本クラス
	''' </summary>
	<Serializable()> _
	Public MustInherit Class NodeCountKeyObjectItemBase(Of TCollection As NodeCountKeyCollectionBase(Of TCollection, TItem), TItem As NodeCountKeyObjectItemBase(Of TCollection, TItem))
		Inherits DataCountKeyObjectItemBase(Of TCollection, TItem)


		''' <summary>
		''' 0 means no parent, as the Add overloads write it. Nothing checks that the value is a key
		''' present in the collection.
		''' </summary>
		Protected _parentItemKey As Integer = 0				'親アイテムキー


		''' <summary>
		''' コンストラクタ
		''' </summary>
		Public Sub New(ByVal ownerCollection As TCollection, ByVal key As Integer)
			MyBase.New(ownerCollection, key)
		End Sub


		''' <summary>
		''' 文字列化します。
		''' </summary>
		Public Overrides Function ToString() As String
			' Goes through the overridable Text property rather than the field.
			Return Text
		End Function


		''' <summary>
		''' 親アイテムキーを取得または設定します
		''' </summary>
		Public Property ParentItemKey() As Integer
			Get
				Return _parentItemKey
			End Get
			Set(ByVal Value As Integer)
				' Unlike Text and Note, changing the parent key does not clear Saved.
				_parentItemKey = Value
			End Set
		End Property


		''' <summary>
		''' インポートします。
		''' </summary>
		Public Overrides Sub Import(ByVal item As TItem)
			MyBase.Import(item)
			' Runs after the base has copied Text, Note, the image and Saved.
			_parentItemKey = item.ParentItemKey
		End Sub


		''' <summary>
		''' XMLを読み込みます。
		''' </summary>
		Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
			MyBase.LoadXml(parent)
			' TKey is Integer for these items, so ConvertStringToTKey yields the parent key
			' directly.
			_parentItemKey = ConvertStringToTKey(XmlTools.GetValue(parent, "ParentItemKey"))
		End Sub


		''' <summary>
		''' XMLに書き出します。
		''' </summary>
		Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
			MyBase.AppendXml(parent)
			' Written after Key, Text and Note, in the order LoadXml reads them back.
			XmlTools.AppendValue(parent, "ParentItemKey", ConvertTKeyToString(_parentItemKey))
		End Sub


	End Class


End Namespace
