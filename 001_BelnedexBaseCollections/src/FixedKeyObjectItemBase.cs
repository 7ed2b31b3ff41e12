using System;
using System.Drawing;
using System.Xml;
using Belnedex.Utilities;

namespace Belnedex.BaseCollections
{
	/// <summary>固定キー型オブジェクトアイテムのベースクラス</summary>
	/// <remarks><para>自身がコレクションを所有しないタイプ</para></remarks>
	[Serializable]
	public abstract class FixedKeyObjectItemBase<TCollection, TKey, TItem> : IDisposable
		where TCollection : FixedKeyCollectionBase<TCollection, TKey, TItem>
		where TKey : struct
		where TItem : FixedKeyObjectItemBase<TCollection, TKey, TItem>
	{
		/// <summary>オーナーコレクション</summary>
		[NonSerialized]protected TCollection _ownerCollection;
		/// <summary>破棄済みフラグ</summary>
		protected bool _disposed;
		/// <summary>キー</summary>
		protected TKey _key;
		/// <summary>画像</summary>
		protected Image _image;
		/// <summary>保存状態</summary>
		protected bool _saved = true;
		//コンストラクタ・デストラクタ
		/// <summary>コンストラクタ</summary>
		/// <param name="ownerCollection">オーナーコレクション</param>
		/// <param name="key">キー</param>
		public FixedKeyObjectItemBase(TCollection ownerCollection, TKey key)
		{
			// A null owner is allowed; the position members then do nothing or return 0.
			_ownerCollection = ownerCollection;
			_key = key;
		}
		/// <summary>デストラクタ</summary>
		~FixedKeyObjectItemBase()
		{
			Dispose(false);
		}
		/// <summary>破棄メソッド</summary>
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
		/// <summary>破棄メソッド(本体)</summary>
		/// <param name="disposing">Dispose の情報</param>
		protected virtual void Dispose(bool disposing)
		{
			if (!this._disposed)
			{
				//オブジェクト
				_ownerCollection = default(TCollection);
				_image = null;
				this._disposed = true;
			}
		}
		//プロパティ
		/// <summary>オーナーコレクション</summary>
		/// <returns>_OwnerCollection</returns>
		public virtual TCollection OwnerCollection
		{
			get {return _ownerCollection;}
		}
		/// <summary>キー<br/>【Important】 Get のみの提供</summary>
		/// <returns>キー</returns>
		public virtual TKey Key
		{
			// The key has no public setter; only LoadXml changes it after construction.
			get {return _key;}
		}
		/// <summary>キーを ToString として返す</summary>
		/// <returns>キーを ToString として返す</returns>
		public override string ToString()
		{
			return _key.ToString();
		}
		/// <summary>オーナーコレクションでのインデックス</summary>
		/// <returns>オーナーコレクションでのインデックス 自身がコレクションの所有物でない場合は 0 を返す</returns>
		public virtual int IndexOf
		{
			get
			{
				int retValue = 0;
				if (_ownerCollection != null)
				{
					// Returns -1 when the owner does not actually contain this item.
					retValue = this._ownerCollection.IndexOf((TItem)this);
				}
				return retValue;
			}
		}
		/// <summary>オーナーコレクションでのインデックスをセットする<br/>自身がコレクションの所有物でない場合は何も行わない</summary>
		/// <param name="index">インデックス</param>
		public virtual void SetIndex(int index)
		{
			if (_ownerCollection != null)
			{
				// Movement goes through the owner so its list and dictionary stay consistent.
				_ownerCollection.SetIndex((TItem)this, index);
			}
		}
		/// <summary>指定したプロジェクトアイテムの位置を、指定したアイテムの位置手前に移動する</summary>
		/// <param name="afterKey">移動する位置の後ろのアイテムのキー</param>
		/// <returns>移動する場合は「移動する位置の後ろのアイテムのキー」を指定する</returns>
		public virtual void MovePositionBefore(TKey afterKey)
		{
			if (_ownerCollection != null)
			{
				_ownerCollection.MovePositionBefore((TItem)this, afterKey);
			}
		}
		/// <summary>指定したプロジェクトアイテムの位置を、指定したアイテムの位置手前に移動する</summary>
		/// <param name="afterItem">移動する位置の後ろのアイテム</param>
		/// <returns>移動する場合は「移動する位置の後ろのアイテム」を指定する</returns>
		public virtual void MovePositionBefore(TItem afterItem)
		{
			if (_ownerCollection != null)
			{
				_ownerCollection.MovePositionBefore((TItem)this, afterItem);
			}
		}
		/// <summary>指定したプロジェクトアイテムの位置を、指定したアイテムの位置後ろに移動する</summary>
		/// <param name="beforeKey">移動する位置の手前のアイテムのキー</param>
		/// <returns>移動する場合は「移動する位置の手前のアイテムのキー」を指定する</returns>
		public virtual void MovePositionAfter(TKey beforeKey)
		{
			if (_ownerCollection != null)
			{
				_ownerCollection.MovePositionAfter((TItem)this, beforeKey);
			}
		}
		/// <summary>指定したプロジェクトアイテムの位置を、指定したアイテムの位置後ろに移動する</summary>
		/// <param name="beforeItem">移動する位置の手前のアイテム</param>
		/// <returns>移動する場合は「移動する位置の手前のアイテム」を指定する</returns>
		public virtual void MovePositionAfter(TItem beforeItem)
		{
			if (_ownerCollection != null)
			{
				_ownerCollection.MovePositionAfter((TItem)this, beforeItem);
			}
		}
		/// <summary>保存状態プロパティ</summary>
		public virtual bool Saved
		{
			get {return this._saved;}
			set
			{
				// Setting an item does not change the owner's own flag; the owner's getter
				// combines both.
				_saved = value;
			}
		}
		/// <summary>画像プロパティ</summary>
		public virtual Image Image
		{
			get {return _image;}
			set {_image = value;}
		}
		//メソッド
		/// <summary>指定したプロジェクトアイテムを読み込む</summary>
		/// <param name="item">読み込み元のプロジェクトアイテム</param>
		public virtual void Import(TItem item)
		{
			// The image reference is shared with the source, not copied.
			_image = item._image;
			_saved = item._saved;
		}
		//メソッド-XML
		/// <summary>XML のデータを読み込む</summary>
		/// <param name="parent">XML の親要素</param>
		public virtual void LoadXml(XmlElement parent)
		{
			// Both overloads lead to the args version, so subclasses override only that one.
			LoadXml(parent, new XmlIOArgs(null));
		}
		/// <summary>XML のデータを読み込む</summary>
		/// <param name="parent">XML の親要素</param>
		/// <param name="args">XML 入出力の追加引数</param>
		public virtual void LoadXml(XmlElement parent, XmlIOArgs args)
		{
			// Called before the item is added, so the collection files it under this key.
			_key = ConvertStringToTKey(XmlTools.GetAttributeValueString(parent, "Key"));
		}
		/// <summary>XML にデータを追加する</summary>
		/// <param name="parent">XML の親要素</param>
		public virtual void AppendXml(XmlElement parent)
		{
			AppendXml(parent, new XmlIOArgs(null));
		}
		/// <summary>XML にデータを追加する</summary>
		/// <param name="parent">XML の親要素</param>
		/// <param name="args">XML 入出力の追加引数</param>
		public virtual void AppendXml(XmlElement parent, XmlIOArgs args)
		{
			XmlTools.AppendAttribute(parent, "Key", ConvertTKeyToString(_key));
		}
		/// <summary>XML にデータを追加する</summary>
		/// <param name="writer">XmlWriter</param>
		/// <param name="args">XML 入出力の追加引数</param>
		public void WriteXml(XmlWriter writer, XmlIOArgs args)
		{
			// Attributes come first because XmlWriter cannot add attributes after child content.
			WriteXmlAttribute(writer, args);
			WriteXmlElement(writer, args);
		}
		/// <summary>XML にデータを追加する</summary>
		/// <param name="writer">XmlWriter</param>
		/// <param name="args">XML 入出力の追加引数</param>
		public virtual void WriteXmlAttribute(XmlWriter writer, XmlIOArgs args)
		{
			XmlTools.WriteAttribute(writer, "Key", ConvertTKeyToString(_key));
		}
		/// <summary>XML にデータを追加する</summary>
		/// <param name="writer">XmlWriter</param>
		/// <param name="args">XML 入出力の追加引数</param>
		public virtual void WriteXmlElement(XmlWriter writer, XmlIOArgs args)
		{
		}
		/// <summary>文字列をTKey型に変換</summary>
		/// <param name="keyString">キーの文字列表現</param>
		/// <returns>TKey型のキー</returns>
		protected virtual TKey ConvertStringToTKey(string keyString)
		{
			// The default conversion works only when TKey is int; any other key type fails the
			// unboxing cast, and other types must override both conversions.
			return (TKey)(object)Convert.ToInt32(keyString);
		}
		/// <summary>TKey型を文字列に変換</summary>
		/// <param name="key">TKey型のキー</param>
		/// <returns>キーの文字列表現</returns>
		protected virtual string ConvertTKeyToString(TKey key)
		{
			// The key is boxed and converted to Int32; keys outside the Int32 range throw
			// OverflowException.
			return Convert.ToInt32(key).ToString();
		}
		/// <summary>バイナリのデータにする</summary>
		/// <returns>オブジェクトのバイナリデータ</returns>
		public virtual byte[] Serialize()
		{
			// The owner field is NonSerialized, so a deserialized item has no owner.
			return SerializeTools.Serialize(this);
		}
		/// <summary>バイナリのデータを TItem 型のオブジェクトにする</summary>
		/// <param name="objBytes">書き出してバイナリデータ</param>
		/// <returns>復元した TItem 型のオブジェクト</returns>
		public static TItem Deserialize(byte[] objBytes)
		{
			return (TItem)SerializeTools.Deserialize(objBytes);
		}
	}
}
