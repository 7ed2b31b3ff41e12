/*
 * Int-keyed collection base that numbers its items itself. _newKey holds the next key that
 * CreateKey hands out. Every added item pushes _newKey past its own key, whether that key was
 * generated or given explicitly, so later generated keys do not collide with it. Clear restores
 * _newKey to _startKey, and Import copies both counters from the source once the items are copied.
 */
using System;
using System.Drawing;
using Belnedex.Utilities;

namespace Belnedex.BaseCollections
{
	/// <summary>固定キーが連番の自動採番型のコレクションのベースクラス</summary>
	[Serializable]
	public abstract class CountKeyCollectionBase<TCollection, TItem> : FixedKeyCollectionBase<TCollection, int, TItem>
		where TCollection : CountKeyCollectionBase<TCollection, TItem>
		where TItem : CountKeyObjectItemBase<TCollection, TItem>
	{
		/// <summary>コンストラクタ</summary>
		public CountKeyCollectionBase() : this(1) {}
		/// <summary>開始インデックス</summary>
		protected int _startKey = 1;
		/// <summary>新しいキー</summary>
		protected int _newKey = 1;
		/// <summary>コンストラクタ</summary>
		/// <param name="startKey">開始キー</param>
		public CountKeyCollectionBase(int startKey)
		{
			// Both counters start at startKey, so with the parameterless constructor the first
			// generated key is 1.
			_startKey = startKey;
			_newKey = startKey;
		}
		/// <summary>コレクションを空にする</summary>
		public override void Clear()
		{
			base.Clear();
			_newKey = _startKey;
		}
		/// <summary>次のキー</summary>
		public virtual int NewKey
		{
			get {return _newKey;}
		}
		/// <summary>新しいIndexを生成する</summary>
		/// <returns>生成された新しいIndex</returns>
		public virtual int CreateKey()
		{
			int retValue = NewKey;
			// Post-increment: with _newKey at 3 this returns 3 and leaves 4 for the next call.
			_newKey++;
			return retValue;
		}
		/// <summary>プロジェクトオブジェクトをセットする</summary>
		/// <param name="item">セットするプロジェクトオブジェクト</param>
		protected override void Add(TItem item)
		{
			base.Add(item);
			// Every add path reaches this override, because base.Add(key) calls the virtual
			// Add(item). With _newKey 3, adding key 10 moves it to 11, while adding key 2 leaves
			// it at 3.
			if (item.Key >= _newKey)
			{
				_newKey = item.Key + 1;
			}
		}
		/// <summary>コレクションにキーを追加生成する</summary>
		/// <returns>自分自身</returns>
		public virtual TItem Add()
		{
			return base.Add(CreateKey());
		}
		/// <summary>指定したキーでコレクションに追加生成する</summary>
		/// <param name="key">追加生成するキー</param>
		/// <returns>自分自身</returns>
		public override TItem Add(int key)
		{
			return base.Add(key);
		}
		/// <summary>指定したキーと指定した画像でコレクションに追加生成する</summary>
		/// <param name="key">追加生成するキー</param>
		/// <param name="image">指定した画像</param>
		/// <returns>自分自身</returns>
		public override TItem Add(int key, Image image)
		{
			return base.Add(key, image);
		}
		//メソッド
		/// <summary>指定したコレクションを読み込む</summary>
		/// <param name="collection">読み込み元のコレクション</param>
		public override void Import(TCollection collection)
		{
			base.Import(collection);
			//キー情報コピー
			_startKey = collection._startKey;
			_newKey = collection._newKey;
		}
	}
}
