using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

namespace Belnedex.Utilities
{
	/// <summary>画像ファイルに関する汎用処理</summary>
	public static class ImageTools
	{
		/// <summary>画像ファイルを読み込みます。ファイルがなければ Nothing を返します。</summary>
		/// <remarks>The file is read into memory and copied, so it is not kept open and can be deleted or overwritten.</remarks>
		public static Image LoadFile(string filePath)
		{
			if (!File.Exists(filePath)) return null;
			using (MemoryStream ms = new MemoryStream(File.ReadAllBytes(filePath)))
			using (Image image = Image.FromStream(ms))
				return new Bitmap(image);
		}

		/// <summary>画像をファイルに保存します。</summary>
		public static void SaveFile(Image image, string filePath, ImageFormat format)
		{
			image.Save(filePath, format);
		}
	}
}
