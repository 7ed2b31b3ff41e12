/*
 * Adds a parent link to fixed-key items so that a flat keyed collection can describe a tree. The
 * Add overloads create an item through the base Add, point it at the given parent's key, or at
 * default(TKey) for a root, and set its text. Items store only that key, and Level and GetTextPath
 * rebuild the ancestor chain on demand by looking each key up in the owning collection. Import
 * copies the parent key, and it round-trips through XML as the ParentItemKey attribute.
 */
using System;
using System.Drawing;
using System.Xml;

using Belnedex.Utilities;

namespace Belnedex.BaseCollections
{
	//--------------------------------------------------
	/// <summary>
	/// NodeFixedKeyCollectionのベースクラスです。
	/// </summary>
	[Serializable]
	public abstract class NodeFixedKeyCollectionBase<TCollection,TKey,TItem> : DataFixedKeyCollectionBase<TCollection,TKey,TItem>
		where TCollection : NodeFixedKeyCollectionBase<TCollection,TKey,TItem>
		where TKey : struct
		where TItem : NodeFixedKeyObjectItemBase<TCollection,TKey,TItem>
	{
		//--------------------------------------------------
		public virtual TItem Add(TItem parentItem,TKey key,string text)
		{
			TItem item=base.Add(key);
			// A null parent makes a root item: default(TKey) is stored as its parent key. Level
			// and GetTextPath treat that key as the end of the chain as long as no item holds it.
			if(parentItem==null)
			{
				item.ParentItemKey=default(TKey);
			}
			else
			{
				item.ParentItemKey=parentItem.Key;
			}
			item.Text=text;
			return item;
		}

		//--------------------------------------------------
		public virtual TItem Add(TItem parentItem,TKey key,string text,Image image)
		{
			// This works like the overload above, except that the base Add also receives the
			// image.
			TItem item=base.Add(key,image);
			if(parentItem==null)
			{
				item.ParentItemKey=default(TKey);
			}
			else
			{
				item.ParentItemKey=parentItem.Key;
			}
			item.Text=text;
			return item;
		}
	}

	//--------------------------------------------------
	/// <summary>
	/// NodeFixedKeyObjectItemBaseの標準のクラスです。
	/// </summary>
	[Serializable]
	public class NodeFixedKeyObjectItem<TCollection,TKey> : NodeFixedKeyObjectItemBase<TCollection,TKey,NodeFixedKeyObjectItem<TCollection,TKey>>
		where TCollection : NodeFixedKeyCollectionBase<TCollection,TKey,NodeFixedKeyObjectItem<TCollection,TKey>>
		where TKey : struct
	{
		//--------------------------------------------------
		public NodeFixedKeyObjectItem(TCollection ownerCollection,TKey key) : base(ownerCollection,key)
		{
		}
	}

	//--------------------------------------------------
	/// <summary>
	/// NodeFixedKeyObjectItemのベースクラスです。
	/// </summary>
	[Serializable]
	public abstract class NodeFixedKeyObjectItemBase<TCollection,TKey,TItem> : DataFixedKeyObjectItemBase<TCollection,TKey,TItem>
		where TCollection : NodeFixedKeyCollectionBase<TCollection,TKey,TItem>
		where TKey : struct
		where TItem : NodeFixedKeyObjectItemBase<TCollection,TKey,TItem>
	{
		//--------------------------------------------------
		/// <summary>親項目のキー</summary>
		protected TKey _parentItemKey;

		//--------------------------------------------------
		public NodeFixedKeyObjectItemBase(TCollection ownerCollection,TKey key)
			: base(ownerCollection,key)
		{
		}

		//--------------------------------------------------
		public override string ToString()
		{
			// The item's text is its string form.
			return _text;
		}

		//--------------------------------------------------
		/// <summary>親のキー</summary>
		public TKey ParentItemKey
		{
			get{return _parentItemKey;}
			set{_parentItemKey=value;}
		}

		//--------------------------------------------------
		/// <summary>ツリーレベル</summary>
		public int Level
		{
			get
			{
				// Counts ancestors by following parent keys until a key is not in the owner
				// collection. For example, if C's parent is B, B's parent is A, and A's parent is
				// default(TKey) and not in the collection, C gives 2 and a root gives 0.
				int nLevel=0;
				TItem item=(TItem)this;
				while(_ownerCollection.Contains(item.ParentItemKey))
				{
					item=_ownerCollection[item.ParentItemKey];
					nLevel++;
				}
				return nLevel;
			}
		}

		//--------------------------------------------------
		/// <summary>先祖のテキストをつなげたもの</summary>
		public string GetTextPath(string separaerter)
		{
			// Walks up the same chain as Level and prepends each ancestor's text with the
			// separator. For example, with texts A, B, C from root to item and separator "/", C
			// yields "A/B/C".
			string strPath=Text;
			TItem item=(TItem)this;
			while(_ownerCollection.Contains(item.ParentItemKey))
			{
				item=_ownerCollection[item.ParentItemKey];
				strPath=item.Text+separaerter+strPath;
			}
			return strPath;
		}

		//--------------------------------------------------
		public override void Import(TItem item)
		{
			base.Import(item);

			// The parent key is copied after the base import so that the copy keeps its place in
			// the tree.
			_parentItemKey=item._parentItemKey;
		}

		//--------------------------------------------------
		public override void LoadXml(XmlElement parent,XmlIOArgs args)
		{
			base.LoadXml(parent,args);

			// The attribute text is turned back into a key by the inherited converter, mirroring
			// the write in AppendXml and WriteXmlAttribute.
			_parentItemKey=ConvertStringToTKey(XmlTools.GetAttributeValueString(parent,"ParentItemKey"));
		}

		//--------------------------------------------------
		public override void AppendXml(XmlElement parent,XmlIOArgs args)
		{
			base.AppendXml(parent,args);

			XmlTools.AppendAttribute(parent,"ParentItemKey",ConvertTKeyToString(_parentItemKey));
		}

		//--------------------------------------------------
		public override void WriteXmlAttribute(XmlWriter writer,XmlIOArgs args)
		{
			base.WriteXmlAttribute(writer,args);

			XmlTools.WriteAttribute(writer,"ParentItemKey",ConvertTKeyToString(_parentItemKey));
		}
	}
}
