/*
 * Gives the auto-numbered collection a text label per item. Overloads without a key take the next
 * number from CreateKey, while the keyed overloads create and add the item through the base Add
 * and then set its Text. ItemOfText finds an item by label, and GetUniqueText builds on it to
 * propose a label that no current item uses.
 */
using System;
using System.Drawing;
using Belnedex.Utilities;

namespace Belnedex.BaseCollections
{
	/// <summary>キーが連番の自動採番型のコレクションのベースクラス</summary>
	[Serializable]
	public abstract class DataCountKeyCollectionBase<TCollection, TItem> : CountKeyCollectionBase<TCollection, TItem>
		where TCollection : DataCountKeyCollectionBase<TCollection, TItem>
		where TItem : DataCountKeyObjectItemBase<TCollection, TItem>
	{
		/// <summary>コンストラクタ</summary>
		public DataCountKeyCollectionBase() : this(1) {}
		/// <summary>コンストラクタ</summary>
		/// <param name="startKey">開始インデックス</param>
		public DataCountKeyCollectionBase(int startKey) : base(startKey) {}
		/// <summary>指定したテキストでコレクションに追加生成する</summary>
		/// <param name="text">指定したテキスト</param>
		/// <returns>自分自身</returns>
		public virtual TItem Add(string text)
		{
			return this.Add(this.CreateKey(), text);
		}
		/// <summary>指定したキーと指定したテキストでコレクションに追加生成する</summary>
		/// <param name="key">追加するキー</param>
		/// <param name="text">追加するオブジェクトアイテムのテキスト</param>
		/// <returns>自分自身</returns>
		public virtual TItem Add(int key, string text)
		{
			TItem item = base.Add(key);
			// Text is set after the item is already in the collection, so Changed handlers raised
			// by the add see the item before its label is assigned. The Text setter marks the item
			// unsaved only when the value differs.
			item.Text = text;
			return item;
		}
		/// <summary>指定した画像と指定したテキストでコレクションに追加生成する</summary>
		/// <param name="image">指定した画像</param>
		/// <param name="text">指定したテキスト</param>
		/// <returns>自分自身</returns>
		public virtual TItem Add(string text, Image image)
		{
			return this.Add(this.CreateKey(), text, image);
		}
		/// <summary>指定したキーと指定した画像と指定したテキストでコレクションに追加生成する</summary>
		/// <param name="key">追加するキー</param>
		/// <param name="text">追加するオブジェクトアイテムのテキスト</param>
		/// <param name="image">指定した画像</param>
		/// <returns>自分自身</returns>
		public virtual TItem Add(int key, string text, Image image)
		{
			TItem item = base.Add(key, image);
			item.Text = text;
			return item;
		}
		/// <summary>指定したテキストのオブジェクトアイテムを返す</summary>
		/// <param name="text">探すテキスト</param>
		/// <returns>見つからない時は Nothing を返す</returns>
		public virtual TItem ItemOfText(string text)
		{
			TItem retValue = default(TItem);
			// Linear scan in collection order: the first matching item wins, and null is returned
			// when none matches.
			foreach (TItem item in this)
			{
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
			// The prefix itself is returned when unused. Otherwise TextTools.IncrementIndexLabel
			// is applied again and again until ItemOfText finds no item carrying the candidate.
			while (ItemOfText(retValue) != null)
			{
				retValue = TextTools.IncrementIndexLabel(retValue);
			}
			return retValue;
		}
	}
}
