' The same name and remark layer as the counter-keyed data collections, but for any structure key
' the caller supplies. There is no counter, so there is no Add without a key.
' DataFixedKeyCollectionBase and DataFixedKeyObjectItemBase carry Text, Note, lookup by name and
' unique-name generation on top of FixedKeyCollectionBase. DataFixedKeyCollection and
' DataFixedKeyObjectItem form a concrete pair that can be used directly: CreateItem builds a
' DataFixedKeyObjectItem owned by the collection. Items write Text and Note after Key in XML and
' copy them on Import without touching Saved.
Imports System.Drawing


Namespace BaseCollections


	''' <summary>
	''' キー固定となる名称付き無主コレクション
	''' </summary>
	<Serializable()> _
	Public Class DataFixedKeyCollection(Of TCollection As DataFixedKeyCollection(Of TCollection, TKey), TKey As Structure)
		Inherits DataFixedKeyCollectionBase(Of TCollection, TKey, DataFixedKeyObjectItem(Of TCollection, TKey))

		''' <summary>
		''' コンストラクタ
		''' </summary>
		Public Sub New()
			MyBase.New()
		End Sub


		Protected Overrides Function CreateItem(ByVal key As TKey) As Object
			' FixedKeyCollectionBase calls this from Add(key, image) and from LoadXml. The cast of
			' Me succeeds when the concrete class passes itself as TCollection.
			Return New DataFixedKeyObjectItem(Of TCollection, TKey)(DirectCast(Me, TCollection), key)
		End Function


	End Class


	''' <summary>
	''' キー固定となる名称付き無主コレクション基底クラス
	''' </summary>
	<Serializable()> _
	Public MustInherit Class DataFixedKeyCollectionBase(Of TCollection As DataFixedKeyCollectionBase(Of TCollection, TKey, TItem), TKey As Structure, TItem As DataFixedKeyObjectItemBase(Of TCollection, TKey, TItem))
		Inherits FixedKeyCollectionBase(Of TCollection, TKey, TItem)

		''' <summary>
		''' コンストラクタ
		''' </summary>
		Protected Sub New()
			MyBase.New()
		End Sub


		''' <summary>
		''' アイテムを追加します。
		''' </summary>
		Public Overridable Overloads Function Add(ByVal key As TKey, ByVal text As String) As TItem
			' The image defaults to Nothing.
			Return Add(key, text, Nothing)
		End Function


		''' <summary>
		''' アイテムを追加します。
		''' </summary>
		Public Overridable Overloads Function Add(ByVal key As TKey, ByVal text As String, ByVal image As Image) As TItem
			Add = MyBase.Add(key, image)
			' Text is set after the base add has placed the item and raised Changed. A different
			' value marks the item unsaved.
			Add.Text = text
		End Function


		''' <summary>
		''' 名称で検索します
		''' </summary>
		Public Overridable Function ItemOfText(ByVal text As String) As TItem
			Dim item As TItem = Nothing

			' A linear scan in positional order that returns the first exact Text match, or
			' Nothing.
			For Each item In Me
				If item.Text = text Then Return item
			Next

			Return Nothing
		End Function


		''' <summary>
		''' 重複しない名称を取得します。
		''' </summary>
		Public Overridable Function GetUniqueText(ByVal prefixText As String) As String
			Dim newText As String = prefixText

			' Keeps incrementing through TextTools.NumberIncrement until no item has the candidate
			' name. A name not yet in use is returned unchanged.
			While ItemOfText(newText) IsNot Nothing
				newText = Utilitys.TextTools.NumberIncrement(newText)
			End While

			Return newText
		End Function


	End Class


	''' <summary>
	''' キー固定となる名称付き無主コレクションの要素
	''' </summary>
	<Serializable()> _
	Public Class DataFixedKeyObjectItem(Of TCollection As DataFixedKeyCollectionBase(Of TCollection, TKey, DataFixedKeyObjectItem(Of TCollection, TKey)), TKey As Structure)
		Inherits DataFixedKeyObjectItemBase(Of TCollection, TKey, DataFixedKeyObjectItem(Of TCollection, TKey))


		''' <summary>
		''' コンストラクタ
		''' </summary>
		Public Sub New(ByVal ownerCollection As TCollection, ByVal key As TKey)
			MyBase.New(ownerCollection, key)
		End Sub


	End Class


	''' <summary>
	''' キー固定となる名称付き無主コレクション要素基底クラス
	''' </summary>
	<Serializable()> _
	Public MustInherit Class DataFixedKeyObjectItemBase(Of TCollection As DataFixedKeyCollectionBase(Of TCollection, TKey, TItem), TKey As Structure, TItem As DataFixedKeyObjectItemBase(Of TCollection, TKey, TItem))
		Inherits FixedKeyObjectItemBase(Of TCollection, TKey, TItem)

		Protected _text As String = ""						'名称
		Protected _note As String = ""						'備考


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
			Return _text
		End Function


		''' <summary>
		''' 名称を取得または設定します
		''' </summary>
		Public Overridable Property Text() As String
			Get
				Return _text
			End Get
			Set(ByVal value As String)
				' Saved is cleared only when the text actually changes.
				If _text <> value Then
					_text = value
					Saved = False
				End If
			End Set
		End Property


		''' <summary>
		''' 備考を取得または設定します
		''' </summary>
		Public Overridable Property Note() As String
			Get
				Return _note
			End Get
			Set(ByVal value As String)
				' As with Text, only a real change clears Saved.
				If _note <> value Then
					_note = value
					Saved = False
				End If
			End Set
		End Property


		''' <summary>
		''' 重複しない名称を取得します。
		''' </summary>
		Public Overridable Function GetUniqueText(ByVal prefixText As String) As String
			Dim newText As String = prefixText

			' With no owner the prefix is returned unchanged; otherwise the owner checks it
			' against all its items, this one included.
			If OwnerCollection IsNot Nothing Then
				newText = OwnerCollection.GetUniqueText(prefixText)
			End If

			Return newText
		End Function


		''' <summary>
		''' インポートします。
		''' </summary>
		Public Overrides Sub Import(ByVal item As TItem)
			MyBase.Import(item)
			' Assigns the fields directly, so the Saved flag copied by the base is kept.
			_text = item.Text
			_note = item.Note
		End Sub


		''' <summary>
		''' XMLを読み込みます。
		''' </summary>
		Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
			MyBase.LoadXml(parent)
			' Key has already been parsed by the base through ConvertStringToTKey; Text and Note
			' follow.
			_text = Utilitys.XmlTools.GetValue(parent, "Text")
			_note = Utilitys.XmlTools.GetValue(parent, "Note")
		End Sub


		''' <summary>
		''' XMLに書き出します。
		''' </summary>
		Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
			MyBase.AppendXml(parent)
			' Appended after Key, matching the order LoadXml reads.
			Utilitys.XmlTools.AppendValue(parent, "Text", _text)
			Utilitys.XmlTools.AppendValue(parent, "Note", _note)
		End Sub


	End Class


End Namespace
