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
			if (string.IsNullOrEmpty(value)) return null;
			XmlAttribute attribute = AppendAttribute(element, name);
			attribute.Value = value;
			return attribute;
		}

		/// <summary>XML属性を作成します。</summary>
		public static XmlAttribute AppendAttribute(XmlElement element, string name, bool value)
		{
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

		/// <summary>XML属性の値を書き込みます。</summary>
		public static void WriteAttribute(XmlWriter writer, string name, string value)
		{
			if (!string.IsNullOrEmpty(value)) writer.WriteAttributeString(name, value);
		}
	}
}
