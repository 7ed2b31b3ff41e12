/*
 * Adds parent links to the auto-numbered text collection. Each Add creates and adds the item
 * through the base class, then records the parent's key in ParentItemKey and sets Text; the next
 * generated key is used when none is given.
 */
using System;
using System.Drawing;
using Belnedex.Utilities;

namespace Belnedex.BaseCollections
{
	/// <summary>ツリー型構造のキーが連番の自動採番型のコレクションのベースクラス</summary>
	[Serializable]
	public abstract class NodeCountKeyCollectionBase<TCollection, TItem> : DataCountKeyCollectionBase<TCollection, TItem>
		where TCollection : NodeCountKeyCollectionBase<TCollection, TItem>
		where TItem : NodeCountKeyObjectItemBase<TCollection, TItem>
	{
		public virtual TItem Add(TItem parentItem, string text)
		{
			return this.Add(parentItem, this.CreateKey(), text);
		}
		public virtual TItem Add(TItem parentItem, int key, string text)
		{
			TItem item = base.Add(key);
			if (parentItem == null)
			{
				// A null parent is stored as ParentItemKey 0.
				item.ParentItemKey = 0;
			}
			else
			{
				item.ParentItemKey = parentItem.Key;
			}
			item.Text = text;
			return item;
		}
		public virtual TItem Add(TItem parentItem, int key, string text, Image image)
		{
			TItem item = base.Add(key, image);
			if (parentItem == null)
			{
				item.ParentItemKey = 0;
			}
			else
			{
				item.ParentItemKey = parentItem.Key;
			}
			item.Text = text;
			return item;
		}
	}
}
