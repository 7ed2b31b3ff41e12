using System;
using System.Xml;
using Belnedex.Utilities;

namespace Belnedex.BaseCollections
{
	/// <summary>固定キー固定型オブジェクトアイテム</summary>
	[Serializable]
	public abstract class DataFixedKeyObjectItemBase<TCollection, TKey, TItem> : FixedKeyObjectItemBase<TCollection, TKey, TItem>
		where TCollection : DataFixedKeyCollectionBase<TCollection, TKey, TItem>
		where TKey : struct
		where TItem : DataFixedKeyObjectItemBase<TCollection, TKey, TItem>
	{
		//値
		/// <summary>テキスト</summary>
		protected string _text = "";
		/// <summary>メモ</summary>
		protected string _note = "";
		//コンストラクタ
		/// <summary>コンストラクタ</summary>
		/// <param name="ownerCollection">オーナーコレクション</param>
		/// <param name="key">キー</param>
		public DataFixedKeyObjectItemBase(TCollection ownerCollection, TKey key) : base(ownerCollection, key) {}
		/// <summary>テキストを ToString として返す</summary>
		/// <returns>テキストを ToString として返す</returns>
		public override string ToString()
		{
			return _text;
		}
		//プロパティ
		/// <summary>テキスト</summary>
		/// <returns>テキスト</returns>
		public virtual string Text
		{
			get {return _text;}
			set
			{
				// Only a real change clears the saved flag.
				if (_text != value)
				{
					_text = value;
					_saved = false;
				}
			}
		}
		/// <summary>メモ</summary>
		/// <returns>メモ</returns>
		public virtual string Note
		{
			get {return _note;}
			set
			{
				if (_note != value)
				{
					_note = value;
					_saved = false;
				}
			}
		}
		//メソッド
		/// <summary>指定したテキストの後ろに数値が付いたユニークなオブジェクトアイテムのテキストを返す<br/>自身が Owner を持っていないとき以外は、自身が OwnerCollaction.GetUniqueText(prefixText) を実行。</summary>
		/// <param name="prefixText">テキストのプレフィックス</param>
		/// <returns>ユニークなオブジェクトアイテムのテキスト</returns>
		public virtual string GetUniqueText(string prefixText)
		{
			string retValue = prefixText;
			// Without an owner the prefix is returned unchanged.
			if (_ownerCollection != null)
			{
				retValue = _ownerCollection.GetUniqueText(prefixText);
			}
			return retValue;
		}
		/// <summary>指定したプロジェクトアイテムを読み込む</summary>
		/// <param name="item">読み込み元のプロジェクトアイテム</param>
		public override void Import(TItem item)
		{
			// Fields are written directly so the saved flag copied by the base stays as the source
			// had it.
			base.Import(item);
			_text = item._text;
			_note = item._note;
		}
		//XML
		/// <summary>XML のデータを読み込む</summary>
		/// <param name="parent">XML の親要素</param>
		/// <param name="args">XML 入出力の追加引数</param>
		public override void LoadXml(XmlElement parent, XmlIOArgs args)
		{
			base.LoadXml(parent, args);
			// Must use the same attribute names as the writers below.
			_text = XmlTools.GetAttributeValueString(parent, "Text");
			_note = XmlTools.GetAttributeValueString(parent, "Note");
		}
		/// <summary>XML にデータを追加する</summary>
		/// <param name="parent">XML の親要素</param>
		/// <param name="args">XML 入出力の追加引数</param>
		public override void AppendXml(XmlElement parent, XmlIOArgs args)
		{
			base.AppendXml(parent, args);
			XmlTools.AppendAttribute(parent, "Text", _text);
			XmlTools.AppendAttribute(parent, "Note", _note);
		}
		/// <summary>XML にデータを追加する(if not (Attribute))</summary>
		/// <param name="writer">XmlWriter writer</param>
		/// <param name="args">XML 入出力の追加引数</param>
		public override void WriteXmlAttribute(XmlWriter writer, XmlIOArgs args)
		{
			base.WriteXmlAttribute(writer, args);
			XmlTools.WriteAttribute(writer, "Text", _text);
			XmlTools.WriteAttribute(writer, "Note", _note);
		}
	}
}
