/*
 * Converts an object graph to a byte array and back through BinaryFormatter, using a memory stream
 * each way.
 */
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;

namespace Belnedex.Utilities
{
	/// <summary>オブジェクトのシリアライズ</summary>
	public static class SerializeTools
	{
		/// <summary>オブジェクトをシリアライズする</summary>
		public static byte[] Serialize(object obj)
		{
			using (MemoryStream ms = new MemoryStream())
			{
				new BinaryFormatter().Serialize(ms, obj);
				return ms.ToArray();
			}
		}

		/// <summary>シリアライズされたオブジェクトを逆シリアライズする</summary>
		public static object Deserialize(byte[] bytes)
		{
			using (MemoryStream ms = new MemoryStream(bytes))
			{
				// Any failure gives null, so a caller cannot tell bad bytes from a serialized
				// null.
				try { return new BinaryFormatter().Deserialize(ms); }
				catch (System.Exception) { return null; }
			}
		}
	}
}
