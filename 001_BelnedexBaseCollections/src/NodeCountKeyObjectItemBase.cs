/*
 * Items form a tree stored flat in their owner collection: each item keeps only its parent's key,
 * and depth and text paths come from looking that key up repeatedly until it is missing. Copying
 * and XML input and output extend the base versions so the parent key travels with the item.
 */
using System;
using System.Xml;
namespace Belnedex.BaseCollections;

[Serializable]
public abstract class NodeCountKeyObjectItemBase<TCollection, TItem> : DataCountKeyObjectItemBase<TCollection, TItem>
    where TCollection : NodeCountKeyCollectionBase<TCollection, TItem>
    where TItem : NodeCountKeyObjectItemBase<TCollection, TItem>
{
    /// <summary>
    /// Link to the parent item; a key the owner collection does not contain marks this item as a
    /// root.
    /// </summary>
    protected int _parentItemKey;

    public NodeCountKeyObjectItemBase(TCollection ownerCollection, int key) : base(ownerCollection, key)
    {
    }

    public override string ToString()
    {
        return _text;
    }

    public int ParentItemKey
    {
        get => _parentItemKey;
        set => _parentItemKey = value;
    }

    /// <summary>
    /// Counts parent hops up to a root, so a root gives 0 and a child of a root gives 1.
    /// </summary>
    public int Level
    {
        get
        {
            var count = 0;
            var current = (TItem)this;

            while (_ownerCollection.Contains(current.ParentItemKey))
            {
                current = _ownerCollection[current.ParentItemKey];
                count += 1;
            }

            return count;
        }
    }

    /// <summary>
    /// Prepends each ancestor's Text, so root "A", child "B" and separator "/" give "A/B".
    /// </summary>
    public string GetTextPath(string separaerter)
    {
        string result = Text;
        TItem current = (TItem)this;
        while (_ownerCollection.Contains(current.ParentItemKey))
        {
            current = _ownerCollection[current.ParentItemKey];
            result = current.Text + separaerter + result;
        }

        return result;
    }

    public override void Import(TItem item)
    {
        base.Import(item);
        this._parentItemKey = item._parentItemKey;
    }

    public override void LoadXml(XmlElement parent, XmlIOArgs args)
    {
        base.LoadXml(parent, args);
        // Reads the attribute name that AppendXml and WriteXmlAttribute write, so saved parent
        // links load back.
        this._parentItemKey = ConvertStringToTKey(Utilities.XmlTools.GetAttributeValueString(parent, nameof(ParentItemKey)));
    }

    public override void AppendXml(XmlElement parent, XmlIOArgs args)
    {
        base.AppendXml(parent, args);
        Utilities.XmlTools.AppendAttribute(parent, nameof(ParentItemKey), ConvertTKeyToString(this._parentItemKey));
    }

    public override void WriteXmlAttribute(XmlWriter writer, XmlIOArgs args)
    {
        base.WriteXmlAttribute(writer, args);
        Utilities.XmlTools.WriteAttribute(writer, nameof(ParentItemKey), ConvertTKeyToString(this._parentItemKey));
    }
}
