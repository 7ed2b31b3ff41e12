/*
 * Gives a collection with caller-supplied keys a text label per item. The Add overloads create and
 * add an item through the base class and then assign its Text. ItemOfText searches by label, and
 * GetUniqueText derives a label that no current item carries.
 */
using System;
using System.Drawing;
using Belnedex.Utilities;

namespace Belnedex.BaseCollections
{
	/// <summary>固定キー固定型コレクション</summary>
	/// <remarks><para>オブジェクトコレクションを実装するためのクラス。</para></remarks>
	/// <typeparam name="TCollection">自身のコレクションの方</typeparam>
	/// <typeparam name="TKey">キーの方</typeparam>
	/// <typeparam name="TItem">アイテムの方</typeparam>
	[Serializable]
	public abstract class DataFixedKeyCollectionBase<TCollection, TKey, TItem> : FixedKeyCollectionBase<TCollection, TKey, TItem>
		where TCollection : DataFixedKeyCollectionBase<TCollection, TKey, TItem>
		where TKey : struct
		where TItem : DataFixedKeyObjectItemBase<TCollection, TKey, TItem>
	{
		//メソッド-コレクションテンプレート
		/// <summary>指定したキーと指定したテキストでコレクションに追加生成する</summary>
		/// <param name="key">追加するキー</param>
		/// <param name="text">追加するテキスト</param>
		/// <returns>自分自身</returns>
		public virtual TItem Add(TKey key, string text)
		{
			TItem item = base.Add(key);
			// Text is assigned after the base Add has already raised Changed, so handlers see the
			// item before its label is set.
			item.Text = text;
			return item;
		}
		/// <summary>指定したキーと指定した画像と指定したテキストでコレクションに追加生成する</summary>
		/// <param name="key">追加するキー</param>
		/// <param name="text">追加するテキスト</param>
		/// <param name="imageValue">指定した画像</param>
		/// <returns>自分自身</returns>
		public virtual TItem Add(TKey key, string text, Image imageValue)
		{
			TItem item = base.Add(key, imageValue);
			item.Text = text;
			return item;
		}
		/// <summary>指定したテキストのオブジェクトアイテムを返す</summary>
		/// <param name="text">探すテキスト</param>
		/// <returns>見つからない時は Nothing を返す</returns>
		public virtual TItem ItemOfText(string text)
		{
			TItem retValue = default(TItem);
			foreach (TItem item in this)
			{
				// String == compares ordinally and case-sensitively; the first item in collection
				// order is returned, or null when none matches.
				if (item.Text == text)
				{
					retValue = item;
					break;
				}
			}
			return retValue;
		}
		/// <summary>指定したテキストの後ろに数値が付いたユニークなオブジェクトアイテムのテキストを返す</summary>
		/// <param name="prefixText">テキストのプレフィックス</param>
		/// <returns>ユニークなオブジェクトアイテムのテキスト</returns>
		public virtual string GetUniqueText(string prefixText)
		{
			string retValue = prefixText;
			// Each pass rescans every item, so the cost grows with both the item count and the
			// number of candidate labels tried.
			while (ItemOfText(retValue) != null)
			{
				retValue = TextTools.IncrementIndexLabel(retValue);
			}
			return retValue;
		}
	}
}
