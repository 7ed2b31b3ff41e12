namespace Belnedex.Utilities
{
	/// <summary>テキストに関する汎用処理</summary>
	public static class TextTools
	{
		static bool IsDigit(char c) { return (c >= '0' && c <= '9') || (c >= '０' && c <= '９'); }

		/// <summary>テキストの最後の数字（半角・全角）を1つ進めます。数字がなければ"2"を付けます。</summary>
		/// <remarks>The same numbering as NumberIncrement: "Layer" → "Layer2", "A9" → "A10", "B９" → "B１０".</remarks>
		public static string IncrementIndexLabel(string text)
		{
			int last = text.Length - 1;
			while (last >= 0 && !IsDigit(text[last])) last--;
			if (last < 0) return text + "2";
			int start = last;
			while (start > 0 && IsDigit(text[start - 1])) start--;
			char[] num = text.Substring(start, last - start + 1).ToCharArray();
			int j = num.Length - 1;
			for (; j >= 0; j--)
			{
				if (num[j] == '9') num[j] = '0';
				else if (num[j] == '９') num[j] = '０';
				else { num[j]++; break; }
			}
			string digits = new string(num);
			if (j < 0) digits = (num[0] == '0' ? "1" : "１") + digits;
			return text.Substring(0, start) + digits + text.Substring(last + 1);
		}
	}
}
