/*
 * Reaches a collection only through reflection: each member looks up a member of the wrapped
 * object's runtime type by name and invokes it. Callers can then check, read, add and remove by
 * int key without knowing the collection's generic type arguments. Results come back as object and
 * are cast only where the invoked member's return type is fixed.
 */
using System;
using System.Reflection;

namespace Belnedex.BaseCollections
{
	/// <summary>キーが連番の自動採番型のコレクションのインボークベースクラス</summary>
	/// <remarks><para>クラスのメソッドをインボークで呼び出せるクラスのベースクラス。</para></remarks>
	public class CountKeyCollectionInvoke
	{
		/// <summary>CountKeyCollectionBase型のコレクションを渡せるオブジェクト</summary>
		protected object _collection;
		/// <summary>_collection のタイプ情報</summary>
		protected Type _collectionType;
		/// <summary>コンストラクタ</summary>
		/// <param name="collection">CountKeyCollectionBase型のコレクション</param>
		public CountKeyCollectionInvoke(object collection)
		{
			_collection = collection;
			// GetType on a null collection throws NullReferenceException, so a constructed wrapper
			// always has a target.
			_collectionType = collection.GetType();
		}
		/// <summary>設定されているコレクションのアイテムの方</summary>
		/// <returns>アイテムの方</returns>
		public Type ItemType
		{
			get {return (Type)_collectionType.InvokeMember("ItemType", BindingFlags.GetProperty, null, _collection, null);}
		}
		/// <summary>指定したキーがコレクションにあるか調べる</summary>
		/// <param name="key">調べるキー</param>
		/// <returns>指定したキーが見つかる場合は、true</returns>
		public bool Contains(int key)
		{
			return (bool)_collectionType.InvokeMember("Contains", BindingFlags.InvokeMethod, null, _collection, new object[]{key});
		}
		/// <summary>指定したキーのアイテム</summary>
		/// <returns>アイテム</returns>
		public object this[int key]
		{
			// "Item" is the name C# gives an indexer, so this reads the collection's this[int
			// key].
			get {return _collectionType.InvokeMember("Item", BindingFlags.GetProperty, null, _collection, new object[]{key});}
		}
		/// <summary>コレクションにアイテムを追加生成する</summary>
		/// <returns>追加生成したアイテム</returns>
		public object Add()
		{
			return _collectionType.InvokeMember("Add", BindingFlags.InvokeMethod, null, _collection, null);
		}
		/// <summary>指定したキーを削除する</summary>
		/// <param name="key">削除するキー</param>
		public void Remove(int key)
		{
			_collectionType.InvokeMember("Remove", BindingFlags.InvokeMethod, null, _collection, new object[]{key});
		}
	}
}
