using System;
using Belnedex.Utilities;

namespace Belnedex.BaseCollections
{
	/// <summary>自身がコレクションを所有しないキー固定型オブジェクトアイテム</summary>
	[Serializable]
	public class FixedKeyObjectItem<TCollection, TKey> : FixedKeyObjectItemBase<TCollection, TKey, FixedKeyObjectItem<TCollection, TKey>>
		where TCollection : FixedKeyCollectionBase<TCollection, TKey, FixedKeyObjectItem<TCollection, TKey>>
		where TKey : struct
	{
		//コンストラクタ
		/// <summary>コンストラクタ</summary>
		/// <param name="ownerCollection">オーナーコレクション</param>
		/// <param name="key">キー</param>
		public FixedKeyObjectItem(TCollection ownerCollection, TKey key) : base(ownerCollection, key) {}
	}
}
