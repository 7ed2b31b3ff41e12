/*
 * Keyed collection base that stores every item twice: in _items, whose order defines position and
 * enumeration, and in _keyItems for lookup by key. Adds, removes and moves update both, mark the
 * collection unsaved and raise Changed unless ChangedEnabled is false. Items are built by
 * reflection from a (collection, key) constructor, and Import brings the contents in line with
 * another collection while reusing matching instances.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Reflection;
using System.Xml;
using Belnedex.Utilities;

namespace Belnedex.BaseCollections
{
	/// <summary>ObjectCreatItem() のための引数のデータクラス</summary>
	[Serializable]
	public class ObjectCreateItemArgs
	{
		/// <summary>ItemType</summary>
		public Type ItemType;
		/// <summary>
		/// ItemType is the concrete type that CreateItem instantiates; it needs a constructor
		/// taking the owner collection and the key.
		/// </summary>
		public ObjectCreateItemArgs(Type itemType)
		{
			ItemType = itemType;
		}
	}
	/// <summary>固定キー型コレクションのベースクラス</summary>
	[Serializable]
	public abstract class FixedKeyCollectionBase<TCollection, TKey, TItem> : IEnumerable<TItem>, IDisposable
		where TCollection : FixedKeyCollectionBase<TCollection, TKey, TItem>
		where TKey : struct
		where TItem : FixedKeyObjectItemBase<TCollection, TKey, TItem>
	{
		/// <summary>破棄済みフラグ</summary>
		protected bool _disposed = false;
		/// <summary>オブジェクトコレクション</summary>
		protected Collection<TItem> _items;
		/// <summary>キー参照辞書</summary>
		protected Dictionary<TKey, TItem> _keyItems;
		/// <summary>ObjectCreatItem() のための引数のデータ</summary>
		protected ObjectCreateItemArgs _objectCreateItemArgs;
		/// <summary>CustamObjectCreateItemArgs のための変数</summary>
		protected ObjectCreateItemArgs _custamObjectCreateItemArgs;
		/// <summary>Changed イベント</summary>
		public event CollectionBaseEventHandler Changed;
		/// <summary>Changed イベント実行を抑止するフラグ</summary>
		public bool ChangedEnabled = true;
		/// <summary>保存状態</summary>
		protected bool _saved = true;
		//コンストラクタ・デストラクタ
		/// <summary>コンストラクタ</summary>
		public FixedKeyCollectionBase()
		{
			CreateObjects();
		}
		/// <summary>デストラクタ</summary>
		~FixedKeyCollectionBase()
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
			// Runs once. Afterwards _items and _keyItems are null, so members that read them throw
			// NullReferenceException.
			if (!this._disposed)
			{
				//イベント
				Changed = null;
				//オブジェクト
				_items = null;
				_keyItems = null;
				this._disposed = true;
			}
		}
		//プロパティ-コレクションテンプレート
		/// <summary>指定したキーでItem生成</summary>
		/// <param name="key">キー</param>
		protected virtual object CreateItem(TKey key)
		{
			return CreateItem(key, GetObjectCreateItemArgs());
		}
		/// <summary>指定したキーと引数でItem生成</summary>
		/// <param name="key">キー</param>
		/// <param name="args">引数</param>
		protected virtual object CreateItem(TKey key, ObjectCreateItemArgs args)
		{
			// Passes this collection and the key to the item type's constructor; callers cast the
			// object result to TItem.
			return args.ItemType.InvokeMember(null, BindingFlags.CreateInstance, null, null, new object[]{this, key});
		}
		/// <summary>ObjectCreateItemArgs</summary>
		public virtual ObjectCreateItemArgs CustamObjectCreateItemArgs
		{
			get {return _custamObjectCreateItemArgs;}
			set {_custamObjectCreateItemArgs = value;}
		}
		/// <summary>objectCreateItemArgs</summary>
		public virtual ObjectCreateItemArgs GetObjectCreateItemArgs()
		{
			// A custom argument set, when assigned, takes precedence over the default built from
			// ItemType, which lets the collection create a subtype of TItem.
			if (_custamObjectCreateItemArgs == null)
			{
				return _objectCreateItemArgs;
			}
			else
			{
				return _custamObjectCreateItemArgs;
			}
		}
		// *必要
		/// <summary>アイテムのタイプ情報</summary>
		/// <returns>_items.ItemType;</returns>
		public virtual Type ItemType
		{
			// CreateObjects reads this to build the default creation arguments. If TItem is
			// abstract, item creation needs CustamObjectCreateItemArgs naming a concrete type.
			get {return typeof(TItem);}
		}
		//メソッド-コレクションオブジェクト
		/// <summary>オブジェクトを生成・初期化する</summary>
		protected virtual void CreateObjects()
		{
			_items = new Collection<TItem>();
			_keyItems = new Dictionary<TKey, TItem>();
			//ObjectCreateItemArgs
			_objectCreateItemArgs = new ObjectCreateItemArgs(ItemType);
		}
		/// <summary>コレクションの項目数</summary>
		/// <returns>コレクションの項目数 byRef使うなら、Referenceは不要</returns>
		public virtual int Count
		{
			get {return _items.Count;}
		}
		/// <summary>指定したキーがコレクションにあるか調べる</summary>
		/// <param name="key">調べるキー</param>
		/// <returns>_KeyItems.ContainsKeyIndex(key)</returns>
		public virtual bool Contains(TKey key)
		{
			return _keyItems.ContainsKey(key);
		}
		/// <summary>指定したアイテムがコレクションにあるか調べる</summary>
		/// <param name="item">調べるオブジェクトアイテム</param>
		/// <returns>Item が見つかる場合は、true</returns>
		public virtual bool Contains(TItem item)
		{
			return _items.Contains(item);
		}
		//メソッド-コレクションテンプレート
		/// <summary>コレクション用の Enumerator</summary>
		/// <returns>IEnumerator</returns>
		IEnumerator<TItem> IEnumerable<TItem>.GetEnumerator()
		{
			return _items.GetEnumerator();
		}
		IEnumerator IEnumerable.GetEnumerator()
		{
			return _items.GetEnumerator();
		}
		/// <summary>Changed イベント処理</summary>
		/// <param name="e">イベント引数</param>
		protected virtual void OnChanged(EventArgs e)
		{
			// Import sets ChangedEnabled false while it rebuilds, so its many adds and removes end
			// in a single event.
			if (this.ChangedEnabled && Changed != null)
			{
				Changed(this, e);
			}
		}
		/// <summary>コレクションを空にする</summary>
		public virtual void Clear()
		{
			// Clearing an empty collection neither marks it unsaved nor raises Changed.
			if (_items.Count != 0)
			{
				_items.Clear();
				_keyItems.Clear();
				_saved = false;
				OnChanged(new EventArgs());
			}
		}
		/// <summary>プロジェクトオブジェクトをセットする</summary>
		/// <param name="item">セットするプロジェクトオブジェクト</param>
		protected virtual void Add(TItem item)
		{
			_items.Add(item);
			// A key that is already present makes Dictionary.Add throw ArgumentException.
			_keyItems.Add(item.Key, item);
			_saved = false;
			OnChanged(new EventArgs());
		}
		/// <summary>コレクションにキーを追加生成する</summary>
		/// <param name="key">追加生成するキー</param>
		/// <returns>自分自身</returns>
		public virtual TItem Add(TKey key)
		{
			// Add(item) is virtual, so derived collections also see items created here;
			// CountKeyCollectionBase uses this to advance its next key.
			TItem item = (TItem)CreateItem(key);
			Add(item);
			return item;
		}
		/// <summary>指定したキーと指定した画像でコレクションに追加生成する</summary>
		/// <param name="key">追加生成するキー</param>
		/// <param name="image">画像</param>
		/// <returns>自分自身</returns>
		public virtual TItem Add(TKey key, Image image)
		{
			TItem item = (TItem)CreateItem(key);
			// The image is set before the add so that Changed handlers already see it.
			item.Image = image;
			Add(item);
			return item;
		}
		/// <summary>有効範囲チェック後に指定のIndexだけ後にずらしてプロジェクトオブジェクトをセットする<br/>指定位置がコレクション数より大きければ追加セットする</summary>
		/// <param name="Index">セットするIndex</param>
		/// <param name="item">セットするプロジェクトオブジェクト</param>
		protected virtual void Insert(int index, TItem item)
		{
			// An index at or past the end appends, so Insert(5, item) on three items places the
			// item at index 3. A negative index makes Collection.Insert throw
			// ArgumentOutOfRangeException.
			if (index < _items.Count)
			{
				_items.Insert(index, item);
			}
			else
			{
				_items.Add(item);
			}
			_keyItems.Add(item.Key, item);
			_saved = false;
			OnChanged(new EventArgs());
		}
		/// <summary>指定したプロジェクトオブジェクトを削除する</summary>
		/// <param name="item">削除するプロジェクトオブジェクト</param>
		/// <returns>削除に成功すれば true を失敗すれば false を返す</returns>
		public virtual bool Remove(TItem item) // *必要
		{
			// Both removals tolerate an item that is not present. The method returns true in every
			// case, and still marks the collection unsaved and raises Changed.
			_keyItems.Remove(item.Key);
			_items.Remove(item);
			_saved = false;
			OnChanged(new EventArgs());
			return true;
		}
		/// <summary>指定したキーを削除する</summary>
		/// <param name="key">削除するキー</param>
		public virtual void Remove(TKey key)
		{
			// An unknown key makes the dictionary indexer throw KeyNotFoundException; TryItem is
			// the lookup that does not throw.
			Remove(_keyItems[key]);
		}
		/// <summary>指定した項目Indexを削除する(有効範囲チェック後に)</summary>
		/// <param name="index">_items.Item(index);を削除する</param>
		public virtual void RemoveAt(int Index) // *必要
		{
			Remove(_items[Index]);
		}
		//コレクションオブジェクト必要メソッド
		/// <summary>指定したキーのプロジェクトオブジェクト<br/>set は未実装 -必要</summary>
		public virtual TItem this[TKey key] // *必要
		{
			get {return _keyItems[key];}
		}
		/// <summary>指定したキーのプロジェクトオブジェクト<br/>見つからない時は Nothing を返す -必要</summary>
		public virtual TItem TryItem(TKey key) // *必要
		{
			TItem retValue = default(TItem);
			if (_keyItems.ContainsKey(key))
			{
				retValue = _keyItems[key];
			}
			return retValue;
		}
		/// <summary>指定したプロジェクトオブジェクトを返す<br/>見つからない時は Nothing を返す -必要</summary>
		/// <param name="item">搜すプロジェクトオブジェクト</param>
		/// <returns>見つからない時は Nothing を返す</returns>
		public virtual TItem ItemOfEquals(TItem item)
		{
			TItem retValue = default(TItem);
			foreach (TItem retValueitem in this)
			{
				if (retValueitem.Equals(item))
				{
					// Returns the argument itself, not the stored instance, once any stored item
					// Equals it.
					retValue = item;
					break;
				}
			}
			return retValue;
		}
		/// <summary>指定したプロジェクトオブジェクトのコレクションでのIndexを返す -必要</summary>
		/// <param name="item">搜すプロジェクトオブジェクト</param>
		/// <returns>見つからなければ -1 を返す</returns>
		public virtual int IndexOf(TItem item)
		{
			return _items.IndexOf(item);
		}
		/// <summary>指定したプロジェクトオブジェクトのコレクションでのIndexを返す -必要</summary>
		/// <param name="key">搜すプロジェクトオブジェクトの key</param>
		/// <returns>見つからなければ -1 を返す</returns>
		public virtual int IndexOf(TKey key)
		{
			return IndexOf(this[key]);
		}
		/// <summary>指定したIndexにあるプロジェクトオブジェクトを返す</summary>
		/// <param name="index">探すIndex</param>
		/// <returns>プロジェクトオブジェクト</returns>
		public virtual TItem ItemAt(int index)
		{
			return _items[index];
		}
		/// <summary>指定したプロジェクトオブジェクトを指定のIndexにセットする</summary>
		/// <param name="item">右辺を持つClassオブジェクト</param>
		/// <param name="index">セットするIndex</param>
		public virtual void SetIndex(TItem item, int index)
		{
			// Nothing happens when the item is already at the index or the index is negative.
			// Otherwise the item is removed and reinserted, which raises Changed.
			if (IndexOf(item) != index && index >= 0)
			{
				TItem moveItem = default(TItem);
				// The occupant is read before the removal. If the target position was occupied,
				// the item goes back in through Insert; otherwise it is appended. With A, B, C,
				// SetIndex(A, 2) leaves B, C after the removal, and Insert(2, A) then appends,
				// giving B, C, A.
				if (index < _items.Count)
				{
					moveItem = ItemAt(index);
				}
				_keyItems.Remove(item.Key);
				_items.Remove(item);
				if (moveItem != null)
				{
					Insert(index, item);
				}
				else
				{
					Add(item);
				}
			}
		}
		/// <summary>指定したキーのプロジェクトアイテムを指定のIndexにセットする</summary>
		/// <param name="key">セットするキー</param>
		/// <param name="index">セットするIndex</param>
		public virtual void SetIndex(TKey key, int index)
		{
			SetIndex(this[key], index);
		}
		/// <summary>指定したプロジェクトアイテムの位置を、指定したプロジェクトアイテムの位置の手前に移動する</summary>
		/// <param name="item">移動するプロジェクトアイテム</param>
		/// <param name="afterKey">移動する位置の後ろのプロジェクトアイテムのキー</param>
		public virtual void MovePositionBefore(TItem item, TKey afterKey)
		{
			// An unknown afterKey counts as no target, which moves the item to the end.
			if (Contains(afterKey))
			{
				MovePositionBefore(item, this[afterKey]);
			}
			else
			{
				MovePositionBefore(item, null);
			}
		}
		/// <summary>指定したプロジェクトアイテムの位置を、指定したプロジェクトアイテムの位置の手前に移動する</summary>
		/// <param name="item">移動するプロジェクトアイテム</param>
		/// <param name="afterKey">移動する位置の後ろのプロジェクトアイテム</param>
		public virtual void MovePositionBefore(TItem item, TItem afterItem)
		{
			// Without a target the index is Count, so the item goes to the end. With a target, the
			// index drops by one when the item sits before it, because removing the item shifts
			// the target left. Moving A before C in A, B, C, D gives index 1 and the order B, A,
			// C, D.
			int afterIndex = this.Count;
			if (afterItem != null)
			{
				afterIndex = this.IndexOf(afterItem);
				int itemIndex = this.IndexOf(item);
				if (itemIndex >= 0 && itemIndex < afterIndex)
				{
					afterIndex--;
				}
			}
			this.SetIndex(item, afterIndex);
		}
		/// <summary>指定したプロジェクトアイテムの位置を、指定したプロジェクトアイテムの位置の後ろに移動する</summary>
		/// <param name="item">移動するプロジェクトアイテム</param>
		/// <param name="beforeKey">移動する位置の手前のプロジェクトアイテムのキー</param>
		public virtual void MovePositionAfter(TItem item, TKey beforeKey)
		{
			// An unknown beforeKey counts as no target, which moves the item to the front.
			if (Contains(beforeKey))
			{
				MovePositionAfter(item, this[beforeKey]);
			}
			else
			{
				MovePositionAfter(item, null);
			}
		}
		/// <summary>指定したプロジェクトアイテムの位置を、指定したプロジェクトアイテムの位置の後ろに移動する</summary>
		/// <param name="item">移動するプロジェクトアイテム</param>
		/// <param name="beforeKey">移動する位置の手前のプロジェクトアイテム</param>
		public virtual void MovePositionAfter(TItem item, TItem beforeItem)
		{
			// With no preceding item the target index stays 0, so the item moves to the front.
			int beforeIndex = 0;
			if (beforeItem != null)
			{
				// Index of the preceding item plus one, less one when the moved item sat earlier
				// since its own removal shifts the preceding item.
				beforeIndex = this.IndexOf(beforeItem) + 1;
				int itemIndex = this.IndexOf(item);
				if (itemIndex >= 0 && itemIndex < beforeIndex)
				{
					beforeIndex--;
				}
			}
			// Moving A after C in A, B, C, D: the index 3 drops to 2, and SetIndex removes A and
			// inserts it at 2, giving B, C, A, D.
			this.SetIndex(item, beforeIndex);
		}
		/// <summary>保存状態プロパティ</summary>
		public virtual bool Saved
		{
			get
			{
				// True only when the collection flag and every item's flag are true; an empty
				// collection reports its own flag alone.
				bool retVal = _saved;
				foreach (TItem item in this)
				{
					retVal &= item.Saved;
				}
				return retVal;
			}
			set
			{
				// Assigning pushes the same value into every item, so setting true clears all
				// unsaved marks at once.
				_saved = value;
				foreach (TItem item in this)
				{
					item.Saved = value;
				}
			}
		}
		//メソッド-コレクションオブジェクト
		/// <summary>オブジェクトのコピーを作成する</summary>
		/// <returns>オブジェクトをコピーしたもの</returns>
		public virtual TCollection Clone()
		{
			// MemberwiseClone copies the original's container references and its Changed
			// subscribers. CreateObjects then gives the clone its own empty containers, so Import
			// fills it with new items owned by the clone, each of its source item's runtime type.
			TCollection retValue = (TCollection)MemberwiseClone();
			retValue.CreateObjects();
			retValue.Import((TCollection)this);
			return retValue;
		}
		/// <summary>指定したコレクションを読み込む</summary>
		/// <param name="collection">読み込み元のコレクション</param>
		public virtual void Import(TCollection sourceCollection) // *必要
		{
			ChangedEnabled = false;
			//存在しないアイテムの削除
			for (int i = Count - 1; i >= 0; i--)
			{
				// Walks backwards so that removing an item does not shift the indexes still to be
				// visited; items whose keys the source lacks are dropped.
				TItem item = ItemAt(i);
				if (! sourceCollection.Contains(item.Key))
				{
					Remove(item.Key);
				}
			}
			//IDキー
			Dictionary<TKey, TItem> ownerIDKeyItems = new Dictionary<TKey, TItem>();
			// Keeps the surviving instances by key, so they can be reused once both containers are
			// emptied and refilled in the source's order.
			foreach (KeyValuePair<TKey, TItem> keyItem in _keyItems)
			{
				ownerIDKeyItems.Add(keyItem.Key, keyItem.Value);
			}
			// Emptied directly rather than through the virtual Clear, which in
			// CountKeyCollectionBase also resets the next key.
			_items.Clear();
			_keyItems.Clear();
			//生成・並び替え
			foreach (TItem sourceItem in sourceCollection)
			{
				TItem item = default(TItem);
				if (ownerIDKeyItems.ContainsKey(sourceItem.Key))
				{
					item = ownerIDKeyItems[sourceItem.Key];
					// An existing instance is reused only when its runtime type matches the source
					// item's; otherwise a new one of the source's type is created.
					if (item.GetType() != sourceItem.GetType())
					{
						ownerIDKeyItems.Remove(sourceItem.Key);
						item = default(TItem);
					}
				}
				if (item == null)
				{
					item = (TItem)CreateItem(sourceItem.Key, new ObjectCreateItemArgs(sourceItem.GetType()));
				}
				// The item is added before Import copies the source's data into it, so the virtual
				// Add sees the key but not yet the copied fields.
				Add(item);
				item.Import(sourceItem);
			}
			//保存状態
			_saved = sourceCollection._saved;
			// Re-enabled only after the saved state has been copied over, since the adds above set
			// _saved false; one Changed then reports the whole import.
			ChangedEnabled = true;
			OnChanged(new EventArgs());
		}
		//メソッド-XML
		/// <summary>XML のデータを読み込む</summary>
		/// <param name="parent">XML の親要素</param>
		public virtual void LoadXml(XmlElement parent)
		{
			// Existing items are removed first. In CountKeyCollectionBase this Clear also resets
			// the next key, which the loaded keys then push forward through Add.
			Clear();
			foreach (XmlElement child in parent.ChildNodes)
			{
				if (child.Name == "Item")
				{
					// The item is created with the default key and takes its real key from the Key
					// attribute in LoadXml. That must happen before Add registers the item under
					// its key; only child elements named Item are read.
					TItem item = (TItem)CreateItem(default(TKey));
					item.LoadXml(child);
					Add(item);
				}
			}
		}
		/// <summary>XML のデータを読み込む</summary>
		/// <param name="parent">XML の親要素</param>
		/// <param name="args">XML 入出力の追加引数</param>
		public virtual void LoadXml(XmlElement parent, XmlIOArgs args)
		{
			Clear();
			foreach (XmlElement child in parent.ChildNodes)
			{
				if (child.Name == "Item")
				{
					TItem item = (TItem)CreateItem(default(TKey));
					item.LoadXml(child, args);
					Add(item);
				}
			}
		}
		/// <summary>XML にデータを追加する</summary>
		/// <param name="parent">XML の親要素</param>
		public virtual void AppendXml(XmlElement parent)
		{
			foreach (TItem item in this)
			{
				// Each item writes into its own Item child element, the shape that LoadXml reads
				// back.
				item.AppendXml(XmlTools.AppendElement(parent, "Item"));
			}
		}
		/// <summary>XML にデータを追加する</summary>
		/// <param name="parent">XML の親要素</param>
		/// <param name="args">XML 入出力の追加引数</param>
		public virtual void AppendXml(XmlElement parent, XmlIOArgs args)
		{
			foreach (TItem item in this)
			{
				item.AppendXml(XmlTools.AppendElement(parent, "Item"), args);
			}
		}
		/// <summary>XML にデータを追加する(if not (Attribute))</summary>
		/// <param name="writer">XmlWriter writer</param>
		/// <param name="args">XML 入出力の追加引数</param>
		public virtual void WriteXml(XmlWriter writer, XmlIOArgs args)
		{
			foreach (TItem item in this)
			{
				// The item writes its attributes before any child elements, since XmlWriter needs
				// attributes directly after the start tag.
				writer.WriteStartElement("Item");
				item.WriteXml(writer, args);
				writer.WriteEndElement();
			}
		}
	}
}
