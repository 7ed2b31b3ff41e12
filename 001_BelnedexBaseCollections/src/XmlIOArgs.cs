/*
 * Carries a folder path, fixed at construction, through the XML load and save calls.
 */
namespace Belnedex.BaseCollections
{
	//--------------------------------------------------
	public class XmlIOArgs
	{

		private string _folderPath;
		public XmlIOArgs(string folderPath)
		{
			_folderPath=folderPath;
		}
		public string FolderPath
		{
			get {return _folderPath;}
		}
	}
}
