/*
 * Pairs a value with a free-text note and tracks whether either has changed since the item was
 * last marked saved. The setters mark the item unsaved only on a real change. The constructors,
 * Import and LoadXml set fields directly and leave the flag as it is. XML load and save store the
 * value and note as Value and Note attributes, choosing a string, boolean or integer form by
 * TValue.
 */
using System;
using System.Xml;

using Belnedex.Utilities;

namespace Belnedex.BaseCollections
{
	//--------------------------------------------------
	/// <summary>
	/// 値+メモのクラスです。
	/// </summary>
	[Serializable]
	public class ValueAndNoteObjectItem<TValue>
	{
		//--------------------------------------------------
		/// <summary>値</summary>
		protected TValue _value;

		//--------------------------------------------------
		public ValueAndNoteObjectItem(TValue value)
			: this(value,"")
		{
		}


		//--------------------------------------------------
		/// <summary>説明</summary>
		protected string _note="";
		/// <summary>保存済みかどうか</summary>
		protected bool _saved=true;

		//--------------------------------------------------
		public ValueAndNoteObjectItem(TValue value,string note)
		{
			// A new item counts as saved even when it has a non-default value or note.
			_value=value;
			_note=note;
		}

		//--------------------------------------------------
		/// <summary>値</summary>
		public virtual TValue Value
		{
			get{return _value;}
			set
			{
				// The static Equals is used so that a null current value is compared safely.
				if(!object.Equals(_value,value))
				{
					_value=value;
					_saved=false;
				}
			}
		}

		//--------------------------------------------------
		/// <summary>説明</summary>
		public virtual string Note
		{
			get{return _note;}
			set
			{
				// Uses string equality, so assigning equal text does not mark the item unsaved.
				if(_note!=value)
				{
					_note=value;
					_saved=false;
				}
			}
		}

		//--------------------------------------------------
		/// <summary>保存されているかどうか</summary>
		public virtual bool Saved
		{
			get{return _saved;}
			// This setter is the only way here to mark the item saved again.
			set{_saved=value;}
		}

		//--------------------------------------------------
		/// <summary>オブジェクトをコピーします</summary>
		/// <param name="item">コピー元</param>
		public virtual void Import(ValueAndNoteObjectItem<TValue> item)
		{
			_value=item._value;
			_note=item._note;
		}

		//--------------------------------------------------
		public virtual void LoadXml(XmlElement parent)
		{
			// The type check picks the attribute reader. Any TValue other than string or bool is
			// read as an integer and unboxed to TValue.
			if(typeof(TValue)==typeof(string))
			{
				_value=(TValue)((object)XmlTools.GetAttributeValueString(parent,"Value"));
			}
			else if(typeof(TValue)==typeof(bool))
			{
				_value=(TValue)((object)XmlTools.GetAttributeValueBoolean(parent,"Value"));
			}
			else
			{
				_value=(TValue)((object)XmlTools.GetAttributeValueInteger(parent,"Value"));
			}
			_note=XmlTools.GetAttributeValueString(parent,"Note");
		}

		//--------------------------------------------------
		public virtual void AppendXml(XmlElement parent)
		{
			// Mirrors LoadXml's type choice so that a saved value reads back in the same form.
			if(typeof(TValue)==typeof(string))
			{
				XmlTools.AppendAttribute(parent,"Value",(string)((object)_value));
			}
			else if(typeof(TValue)==typeof(bool))
			{
				XmlTools.AppendAttribute(parent,"Value",(bool)((object)_value));
			}
			else
			{
				XmlTools.AppendAttribute(parent,"Value",(int)((object)_value));
			}
			XmlTools.AppendAttribute(parent,"Note",_note);
		}
	}
}
