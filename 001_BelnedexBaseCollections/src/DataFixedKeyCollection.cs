namespace Belnedex.BaseCollections
{
	/// <summary>固定キー固定型コレクション</summary>
	/// <remarks><para>オブジェクトコレクションを実装するためのクラス。</para></remarks>
	/// <typeparam name="TCollection">自身のコレクションの方</typeparam>
	/// <typeparam name="TKey">キーの方</typeparam>
	[System.Serializable]
	public class DataFixedKeyCollection<TCollection, TKey> : DataFixedKeyCollectionBase<TCollection, TKey, DataFixedKeyObjectItem<TCollection, TKey>>
		where TCollection : DataFixedKeyCollection<TCollection, TKey>
		where TKey : struct
	{
	}
}
