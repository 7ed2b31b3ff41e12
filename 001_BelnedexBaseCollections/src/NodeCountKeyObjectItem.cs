namespace Belnedex.BaseCollections
{
	/// <summary>ツリー型構造のキーが連番の自動採番型オブジェクトアイテム</summary>
	[System.Serializable]
	public class NodeCountKeyObjectItem<TCollection> : NodeCountKeyObjectItemBase<TCollection, NodeCountKeyObjectItem<TCollection>>
		where TCollection : NodeCountKeyCollectionBase<TCollection, NodeCountKeyObjectItem<TCollection>>
	{
		//コンストラクタ
		/// <summary>コンストラクタ</summary>
		/// <param name="ownerCollection">オーナーコレクション</param>
		/// <param name="key">キー</param>
		public NodeCountKeyObjectItem(TCollection ownerCollection, int key) : base(ownerCollection, key) {}
	}
}
