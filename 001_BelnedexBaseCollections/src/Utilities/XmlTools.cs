/*
 * Builds and reads attributes and child elements on XmlDocument nodes, and writes attributes
 * through an XmlWriter. Writers leave a value out when it is null or empty, False or 0. The plain
 * readers return "", false or 0 when an attribute is missing, which matches that omission so
 * values round-trip. Readers turn attribute text into values through ConvertValue, so unreadable
 * text also reads as 0 or false. The WriteAttribute overloads take alwaysAppend to force the value
 * out even when it would be omitted.
 */
using System.Xml;

namespace Belnedex.Utilities
{
	/// <summary>XMLに関する汎用処理クラス</summary>
	/// <remarks>The same omission rules as the drawing library's XmlTools: an empty text, False and 0 are left out.</remarks>
	public static class XmlTools
	{
		/// <summary>XML要素を作成します。</summary>
		public static XmlElement AppendElement(XmlElement parent, string name)
		{
			// New nodes must come from the owning document before they can be appended. Every
			// append overload is built on these two helpers.
			XmlElement element = parent.OwnerDocument.CreateElement(name);
			parent.AppendChild(element);
			return element;
		}

		/// <summary>XML属性を作成します。</summary>
		public static XmlAttribute AppendAttribute(XmlElement element, string name)
		{
			XmlAttribute attribute = element.OwnerDocument.CreateAttribute(name);
			element.Attributes.Append(attribute);
			return attribute;
		}

		/// <summary>XML属性を作成します。</summary>
		public static XmlAttribute AppendAttribute(XmlElement element, string name, string value)
		{
			// Nothing is added for null or empty text, and the caller gets null instead of an
			// attribute.
			if (string.IsNullOrEmpty(value)) return null;
			XmlAttribute attribute = AppendAttribute(element, name);
			attribute.Value = value;
			return attribute;
		}

		/// <summary>XML属性を作成します。</summary>
		public static XmlAttribute AppendAttribute(XmlElement element, string name, bool value)
		{
			// True is stored as "True", which ConvertValue.ToBool reads back. False writes
			// nothing.
			return value ? AppendAttribute(element, name, value.ToString()) : null;
		}

		/// <summary>XML属性を作成します。</summary>
		public static XmlAttribute AppendAttribute(XmlElement element, string name, int value)
		{
			return value != 0 ? AppendAttribute(element, name, value.ToString()) : null;
		}

		/// <summary>XML属性の値を取得します。</summary>
		public static string GetAttributeValueString(XmlElement parent, string name)
		{
			XmlAttribute attribute = parent.GetAttributeNode(name);
			// A missing attribute and an empty one both read as "".
			return attribute == null ? "" : attribute.Value;
		}

		/// <summary>XML属性の値を取得します。</summary>
		public static bool GetAttributeValueBoolean(XmlElement parent, string name)
		{
			XmlAttribute attribute = parent.GetAttributeNode(name);
			return attribute != null && ConvertValue.ToBool(attribute.Value);
		}

		/// <summary>XML属性の値を取得します。</summary>
		public static int GetAttributeValueInteger(XmlElement parent, string name)
		{
			XmlAttribute attribute = parent.GetAttributeNode(name);
			return attribute == null ? 0 : ConvertValue.ToInt(attribute.Value);
		}

		/// <summary>XML属性の値を取得します。</summary>
		public static float GetAttributeValueSingle(XmlElement parent, string name)
		{
			XmlAttribute attribute = parent.GetAttributeNode(name);
			return attribute == null ? 0F : ConvertValue.ToSingle(attribute.Value);
		}

		/// <summary>XML属性の値を取得します。</summary>
		public static double GetAttributeValueDouble(XmlElement parent, string name)
		{
			XmlAttribute attribute = parent.GetAttributeNode(name);
			return attribute == null ? 0D : ConvertValue.ToDouble(attribute.Value);
		}

		/// <summary>XML属性の値を取得します。属性がなければ既定値を返します。</summary>
		public static int GetAttributeValue(XmlElement element, string name, int defaultValue)
		{
			XmlAttribute attribute = element.GetAttributeNode(name);
			// The default applies only when the attribute is absent. An attribute that is present
			// but unreadable still gives 0, not defaultValue.
			return attribute == null ? defaultValue : ConvertValue.ToInt(attribute.Value);
		}

		/// <summary>XML属性の値を取得します。属性がなければ既定値を返します。</summary>
		public static bool GetAttributeValue(XmlElement element, string name, bool defaultValue)
		{
			XmlAttribute attribute = element.GetAttributeNode(name);
			return attribute == null ? defaultValue : ConvertValue.ToBool(attribute.Value);
		}

		/// <summary>XML子要素を含んでいるかを調べます。</summary>
		public static bool ContainsChildElement(XmlElement parent, string name)
		{
			// Only direct children are checked, by their qualified name.
			foreach (XmlElement element in parent.ChildNodes)
				if (element.Name == name) return true;
			return false;
		}

		/// <summary>XML属性を含んでいるかを調べます。</summary>
		public static bool ContainsAttribute(XmlElement element, string name)
		{
			return element.GetAttributeNode(name) != null;
		}

		/// <summary>XML属性の値を書き込みます。</summary>
		public static void WriteAttribute(XmlWriter writer, string name, string value)
		{
			WriteAttribute(writer, name, value, false);
		}

		/// <summary>XML属性の値を書き込みます。alwaysAppend なら空欄も書きます。</summary>
		public static void WriteAttribute(XmlWriter writer, string name, string value, bool alwaysAppend)
		{
			if (!string.IsNullOrEmpty(value) || alwaysAppend) writer.WriteAttributeString(name, value);
		}

		/// <summary>XML属性の値を書き込みます。alwaysAppend なら0も書きます。</summary>
		public static void WriteAttribute(XmlWriter writer, string name, int value, bool alwaysAppend)
		{
			// value.ToString uses the current culture, the same as the readers' parsing.
			if (value != 0 || alwaysAppend) writer.WriteAttributeString(name, value.ToString());
		}

		/// <summary>XML属性の値を書き込みます。alwaysAppend ならFalseも書きます。</summary>
		public static void WriteAttribute(XmlWriter writer, string name, bool value, bool alwaysAppend)
		{
			if (value || alwaysAppend) writer.WriteAttributeString(name, value.ToString());
		}
	}
}
