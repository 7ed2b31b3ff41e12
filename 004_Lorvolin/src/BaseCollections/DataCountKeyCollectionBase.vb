' Adds a name (Text) and a remark (Note) to counter-keyed items, with lookup by name and
' generation of unused names. The collection's Add overloads go through
' CountKeyCollectionBase.Add(key, image), which creates the item and advances the key counter, and
' then set Text on the result. Items store Text and Note after the base Key in XML and copy them
' on Import. Setting Text or Note to a different value clears the item's Saved flag, which the
' collection's Saved getter takes into account.
Imports Lorvolin.BaseCollections
Imports Lorvolin.Utilitys
Imports System.Drawing


Namespace BaseCollections


	''' <summary>
	''' カウンタによりキーが付加される名称を含む無主コレクション基底クラス
	''' </summary>
	<Serializable()> _
	Public MustInherit Class DataCountKeyCollectionBase(Of TCollection As DataCountKeyCollectionBase(Of TCollection, TItem), TItem As DataCountKeyObjectItemBase(Of TCollection, TItem))
		Inherits CountKeyCollectionBase(Of TCollection, TItem)

		''' <summary>
		''' コンストラクタ
		''' </summary>
		Protected Sub New()
			MyBase.New()
		End Sub


		''' <summary>
		''' アイテムを追加します。
		''' </summary>
		Public Overridable Overloads Function Add(ByVal text As String) As TItem
			' The key comes from the counter; the counter is advanced inside MyBase.Add.
			Return Add(newKey, text)
		End Function


		''' <summary>
		''' アイテムを追加します。
		''' </summary>
		Public Overridable Overloads Function Add(ByVal key As Integer, ByVal text As String) As TItem
			Return Add(key, text, Nothing)
		End Function


		''' <summary>
		''' アイテムを追加します。
		''' </summary>
		Public Overridable Overloads Function Add(ByVal key As Integer, ByVal text As String, ByVal image As Image) As TItem
			Add = MyBase.Add(key, image)
			' Text is assigned after the item is in the collection, so the Changed event raised by
			' the add sees an empty name. A non-empty text then marks the item unsaved.
			Add.Text = text
		End Function


		''' <summary>
		''' 名称で検索します
		''' </summary>
		Public Overridable Function ItemOfText(ByVal text As String) As TItem
			Dim item As TItem = Nothing

			' A linear scan in collection order: the first item whose Text equals the argument
			' wins, and Nothing is returned when none matches.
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

			' Keeps passing the candidate through TextTools.NumberIncrement until no item carries
			' it. A prefix not yet in use comes back unchanged.
			While ItemOfText(newText) IsNot Nothing
				newText = TextTools.NumberIncrement(newText)
			End While

			Return newText
		End Function


	End Class


	''' <summary>
	''' カウンタによりキーが付加される名称を含む無主コレクション要素親基底クラス
	''' </summary>
	<Serializable()> _
	Public MustInherit Class DataCountKeyObjectItemBase(Of TCollection As DataCountKeyCollectionBase(Of TCollection, TItem), TItem As DataCountKeyObjectItemBase(Of TCollection, TItem))
		Inherits CountKeyObjectItemBase(Of TCollection, TItem)

		Protected _text As String = ""						'名称
		Protected _note As String = ""						'備考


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
				' Only a real change clears Saved, so assigning the same text again leaves the
				' item saved.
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

			' Without an owner there is nothing to clash with, so the prefix is returned as is.
			' With an owner, the search also counts this item's own current text.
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
			' Writes to the fields rather than the properties, so the Saved value just copied by
			' the base Import is not cleared again.
			_text = item.Text
			_note = item.Note
		End Sub


		''' <summary>
		''' XMLを読み込みます。
		''' </summary>
		Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
			' The base reads Key first; Text and Note are then read from child values of the same
			' names that AppendXml writes.
			MyBase.LoadXml(parent)
			_text = XmlTools.GetValue(parent, "Text")
			_note = XmlTools.GetValue(parent, "Note")
		End Sub


		''' <summary>
		''' XMLに書き出します。
		''' </summary>
		Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
			MyBase.AppendXml(parent)
			' Written after the base Key, in the order LoadXml reads them back.
			XmlTools.AppendValue(parent, "Text", _text)
			XmlTools.AppendValue(parent, "Note", _note)
		End Sub


	End Class


End Namespace
