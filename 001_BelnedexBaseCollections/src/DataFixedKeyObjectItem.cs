namespace Belnedex.BaseCollections
{
	/// <summary>固定キー固定型オブジェクトアイテム</summary>
	[System.Serializable]
	public class DataFixedKeyObjectItem<TCollection, TKey> : DataFixedKeyObjectItemBase<TCollection, TKey, DataFixedKeyObjectItem<TCollection, TKey>>
		where TCollection : DataFixedKeyCollectionBase<TCollection, TKey, DataFixedKeyObjectItem<TCollection, TKey>>
		where TKey : struct
	{
		//コンストラクタ
		/// <summary>コンストラクタ</summary>
		/// <param name="ownerCollection">オーナーコレクション</param>
		/// <param name="key">キー</param>
		public DataFixedKeyObjectItem(TCollection ownerCollection, TKey key) : base(ownerCollection, key) {}
	}
}
