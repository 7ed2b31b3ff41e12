/*
 * Converts text to numbers and truth values without ever throwing. Null, blank or unreadable input
 * gives 0 or false. Round settles ties away from zero rather than to the even neighbour. XmlTools
 * relies on these defaults when it reads attribute values.
 */
namespace Belnedex.Utilities
{
	/// <summary>文字列を値に変換します。空欄や読めない文字列は既定値になります。</summary>
	public static class ConvertValue
	{
		/// <summary>整数値に変換します。</summary>
		public static int ToInt(string s)
		{
			int value = 0;
			// The blank check skips parsing whitespace-only text. A failed TryParse also sets
			// value to 0, so "abc" gives 0 as well. The overload without a format provider reads
			// by the current culture.
			if (s != null && s.Trim().Length != 0) int.TryParse(s, out value);
			return value;
		}

		/// <summary>10進数値に変換します。</summary>
		public static decimal ToDecimal(string s)
		{
			decimal value = 0;
			if (s != null && s.Trim().Length != 0) decimal.TryParse(s, out value);
			return value;
		}

		/// <summary>単精度浮動小数点値に変換します。</summary>
		public static float ToSingle(string s)
		{
			float value = 0;
			if (s != null && s.Trim().Length != 0) float.TryParse(s, out value);
			return value;
		}

		/// <summary>倍精度浮動小数点値に変換します。</summary>
		public static double ToDouble(string s)
		{
			double value = 0;
			if (s != null && s.Trim().Length != 0) double.TryParse(s, out value);
			return value;
		}

		/// <summary>指定桁数に四捨五入します（0.5は0から遠い方へ）。</summary>
		public static double Round(double value, int digits)
		{
			// With digits 0, 2.5 gives 3 and -2.5 gives -3, where the default rounding would give
			// 2 and -2.
			return System.Math.Round(value, digits, System.MidpointRounding.AwayFromZero);
		}

		/// <summary>論理値に変換します。</summary>
		public static bool ToBool(string s)
		{
			bool value = false;
			// bool.TryParse accepts only "True" or "False" in any letter case, with surrounding
			// spaces allowed, so "1" or "yes" gives false.
			if (s != null && s.Trim().Length != 0) bool.TryParse(s, out value);
			return value;
		}
	}
}
