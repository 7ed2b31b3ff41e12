/*
 * Formats whole numbers as half-width or full-width digit labels. It also advances the trailing
 * number inside a label, so a copied name such as a layer name can get the next free index.
 */
namespace Belnedex.Utilities
{
	/// <summary>テキストに関する汎用処理</summary>
	public static class TextTools
	{
		/// <summary>通番の種類</summary>
		public enum IndexLabelTypes
		{
			/// <summary>半角数字（1, 2, 3 ...）</summary>
			HalfAlphanumeric = 0,
			/// <summary>全角数字（１, ２, ３ ...）</summary>
			FullAlphanumeric = 1,
		}

		/// <summary>通し値 index を指定の種類の通番テキストにします。</summary>
		public static string GetIndexLabel(int index, IndexLabelTypes type)
		{
			string label = index.ToString();
			if (type != IndexLabelTypes.FullAlphanumeric) return label;
			char[] chars = label.ToCharArray();
			for (int i = 0; i < chars.Length; i++)
				chars[i] = chars[i] == '-' ? '－' : (char)(chars[i] - '0' + '０');
			return new string(chars);
		}

		static bool IsDigit(char c) { return (c >= '0' && c <= '9') || (c >= '０' && c <= '９'); }

		/// <summary>テキストの最後の数字（半角・全角）を1つ進めます。数字がなければ"2"を付けます。</summary>
		/// <remarks>The same numbering as NumberIncrement: "Layer" → "Layer2", "A9" → "A10", "B９" → "B１０".</remarks>
		public static string IncrementIndexLabel(string text)
		{
			// Scans back from the end for the last digit, so only the final run of digits changes
			// and any text after it is kept: "A1B" becomes "A2B".
			int last = text.Length - 1;
			while (last >= 0 && !IsDigit(text[last])) last--;
			if (last < 0) return text + "2";
			int start = last;
			while (start > 0 && IsDigit(text[start - 1])) start--;
			char[] num = text.Substring(start, last - start + 1).ToCharArray();
			int j = num.Length - 1;
			// Adds one from the rightmost digit, turning 9 or ９ into a zero of the same width and
			// carrying left. The loop stops at the first digit that does not overflow.
			for (; j >= 0; j--)
			{
				if (num[j] == '9') num[j] = '0';
				else if (num[j] == '９') num[j] = '０';
				else { num[j]++; break; }
			}
			string digits = new string(num);
			// j below zero means every digit carried. A new leading 1 is added in the width of the
			// first digit: "x99y" becomes "x100y".
			if (j < 0) digits = (num[0] == '0' ? "1" : "１") + digits;
			return text.Substring(0, start) + digits + text.Substring(last + 1);
		}
	}
}
