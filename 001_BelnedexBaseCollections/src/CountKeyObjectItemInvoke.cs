/*
 * Wraps an item object and forwards its key, position and import members to it by name through
 * reflection, for code that does not know the item's generic type. The static CreateInstance
 * builds an item straight from its type by calling the two-argument constructor with a null owner
 * collection and the given key.
 */
using System;
using System.Reflection;

namespace Belnedex.BaseCollections
{
	/// <summary>自身がコレクションを所有しないキー固定型オブジェクトアイテムのインボークベースクラス</summary>
	/// <remarks><para>クラスのメソッドをインボークで呼び出せるクラスのベースクラス。</para></remarks>
	public class CountKeyObjectItemInvoke
	{
		/// <summary>ProjectBase 型のオブジェクトを渡せるオブジェクト</summary>
		protected object _item;
		/// <summary>_item のタイプ情報</summary>
		protected Type _itemType;
		/// <summary>コンストラクタ</summary>
		/// <param name="item">ProjectBase型のアイテム</param>
		public CountKeyObjectItemInvoke(object item)
		{
			_item = item;
			_itemType = item.GetType();
		}
		//静的メソッド
		/// <summary>ProjectBase型のオブジェクトを生成する</summary>
		/// <param name="itemType">itemType</param>
		/// <param name="key">キー</param>
		/// <returns>生成されたオブジェクト</returns>
		public static object CreateInstance(Type itemType, int key)
		{
			// The owner argument is null, so with the base item behaviour the new item belongs to
			// no collection: its IndexOf reports 0 and SetIndex does nothing.
			return itemType.InvokeMember(null, BindingFlags.CreateInstance, null, null, new object[]{null, key});
		}
		//プロパティ-オブジェクトアイテム
		/// <summary>自分自身</summary>
		/// <returns>自分自身</returns>
		public object Item
		{
			get {return _item;}
		}
		/// <summary>キー</summary>
		/// <returns>キー</returns>
		public int Key
		{
			get {return (int)_itemType.InvokeMember("Key", BindingFlags.GetProperty, null, _item, null);}
		}
		//プロパティ-オブジェクトコレクション
		/// <summary>オーナーコレクションでのインデックス</summary>
		/// <returns>インデックス</returns>
		public int IndexOf
		{
			// IndexOf is a property on the item, so it is read with GetProperty rather than
			// invoked as a method.
			get {return (int)_itemType.InvokeMember("IndexOf", BindingFlags.GetProperty, null, _item, null);}
		}
		//メソッド-オブジェクトコレクション
		/// <summary>オーナーコレクションでのインデックスをセットする</summary>
		/// <param name="index">インデックス</param>
		public void SetIndex(int index)
		{
			_itemType.InvokeMember("SetIndex", BindingFlags.InvokeMethod, null, _item, new object[]{index});
		}
		//メソッド
		/// <summary>指定したアイテムを読み込む</summary>
		/// <param name="item">読み込み元のアイテム</param>
		public void Import(object item)
		{
			_itemType.InvokeMember("Import", BindingFlags.InvokeMethod, null, _item, new object[]{item});
		}
	}
}
