using System;
using Belnedex.Utilities;

namespace Belnedex.BaseCollections
{
	/// <summary>固定アイテムキーが連番の自動採番型のオブジェクトアイテムのベースクラス</summary>
	[Serializable]
	public abstract class CountKeyObjectItemBase<TCollection, TItem> : FixedKeyObjectItemBase<TCollection, int, TItem>
		where TCollection : CountKeyCollectionBase<TCollection, TItem>
		where TItem : CountKeyObjectItemBase<TCollection, TItem>
	{
		//コンストラクタ
		/// <summary>コンストラクタ</summary>
		/// <param name="ownerCollection">オーナーコレクション</param>
		/// <param name="key">キー</param>
		public CountKeyObjectItemBase(TCollection ownerCollection, int key) : base(ownerCollection, key) {}
	}
}
