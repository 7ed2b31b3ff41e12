/*
 * Holds a keyed string value, with int, bool and decimal views layered on the same string. Every
 * typed setter goes through Value, which changes the string only when it differs, clears the saved
 * flag and raises ValueChanged. Import and LoadXml write the field directly, so they raise no
 * event and leave the saved flag alone. The value is stored as the XML attribute Value.
 */
using System;
using System.Xml;

using Belnedex.Utilities;

namespace Belnedex.BaseCollections
{
	//--------------------------------------------------
	/// <summary>
	/// プロパティーのクラスです。
	/// </summary>
	[Serializable]
	public class Property<TCollection,TKey> : FixedKeyObjectItemBase<TCollection,TKey,Property<TCollection,TKey>>
		where TCollection : FixedKeyCollectionBase<TCollection,TKey,Property<TCollection,TKey>>
		where TKey : struct
	{
		//--------------------------------------------------
		/// <summary>Valueが変更された</summary>
		public event EventHandler ValueChanged;

		//--------------------------------------------------
		/// <summary>値</summary>
		protected string _value="";

		//--------------------------------------------------
		public Property(TCollection ownerCollection,TKey key) : base(ownerCollection,key)
		{
		}

		//--------------------------------------------------
		protected override void Dispose(bool disposing)
		{
			if(!_disposed)
			{
				// Subscribers are dropped before base disposal so that a disposed item holds no
				// handler references. The _disposed check makes a second call do nothing.
				ValueChanged=null;

				base.Dispose(disposing);
			}
		}

		//--------------------------------------------------
		/// <summary>ValueChangedイベントを発生させます。</summary>
		protected void OnValueChanged(EventArgs e)
		{
			if(ValueChanged!=null)
			{
				ValueChanged(this,e);
			}
		}

		//--------------------------------------------------
		/// <summary>値</summary>
		public virtual string Value
		{
			get{return _value;}
			set
			{
				// Assigning the same text is a no-op: no event is raised and the saved state is
				// kept.
				if(_value!=value)
				{
					_value=value;
					_saved=false;
					OnValueChanged(new EventArgs());
				}
			}
		}

		//--------------------------------------------------
		/// <summary>値int型</summary>
		public int ValueInt
		{
			get{return ConvertValue.ToInt(_value);}
			set{Value=value.ToString();}
		}

		//--------------------------------------------------
		/// <summary>フラグ値</summary>
		public void SetFlagsValue(int flags,bool status)
		{
			// Reads the value, sets or clears the bits, then writes back through ValueInt. For
			// example, value 5 with flags 4 and status false gives 1, and with flags 2 and status
			// true gives 7.
			int value=ValueInt;

			if(status)
			{
				value|=flags;
			}
			else
			{
				value&=~flags;
			}

			ValueInt=value;
		}

		//--------------------------------------------------
		/// <summary>値bool型</summary>
		public bool ValueBool
		{
			get{return ConvertValue.ToBool(_value);}
			// The value is stored as the result of bool.ToString, so true becomes "True".
			set{Value=value.ToString();}
		}

		//--------------------------------------------------
		/// <summary>値decimal型</summary>
		public decimal ValueDecimal
		{
			get{return ConvertValue.ToDecimal(_value);}
			set{Value=value.ToString();}
		}

		//--------------------------------------------------
		public override void Import(Property<TCollection,TKey> item)
		{
			base.Import(item);

			_value=item._value;
		}

		//--------------------------------------------------
		public override void LoadXml(XmlElement parent,XmlIOArgs args)
		{
			base.LoadXml(parent,args);

			_value=XmlTools.GetAttributeValueString(parent,"Value");
		}

		//--------------------------------------------------
		public override void AppendXml(XmlElement parent,XmlIOArgs args)
		{
			base.AppendXml(parent,args);

			XmlTools.AppendAttribute(parent,"Value",_value);
		}
	}
}
