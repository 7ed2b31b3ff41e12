/*
 * Creates a uniquely named temporary file or folder on disk when an item is constructed, and
 * deletes it when the item is disposed. The constructor picks a parent folder, falling back to the
 * system temp path, and keeps the full path that the create helpers return. Both helpers try
 * candidate names up to CreateTryCount times and return an empty path if none could be created.
 * Dispose treats an empty path as nothing to delete.
 */
using System;
using System.IO;

namespace Belnedex.BaseCollections
{
	//--------------------------------------------------
	public enum TemporaryType
	{
		File,Folder
	}

	//--------------------------------------------------
	public class TemporaryFile : CountKeyObjectItemBase<TemporaryFiles,TemporaryFile>
	{
		//--------------------------------------------------
		protected const int CreateTryCount=1024;

		//--------------------------------------------------
		protected TemporaryType _type;
		/// <summary>
		/// Empty when creation failed or after the file or folder has been deleted.
		/// </summary>
		protected string _fullPath="";

		//--------------------------------------------------
		/// <param name="parentFolder">親フォルダを指定します。nullの時は一時フォルダになります。</param>
		public TemporaryFile(TemporaryFiles ownerCollection,int key,TemporaryType type,TemporaryFile parentFolder,string namePrefix,string extension)
			: base(ownerCollection,key)
		{
			_type=type;

			if(parentFolder!=null)
			{
				// A parent that is a file rather than a folder is ignored, and the temp path is
				// used instead.
				if(parentFolder.Type!=TemporaryType.Folder)
				{
					parentFolder=null;
				}
			}

			if(type==TemporaryType.File)
			{
				_fullPath=CreateTempFile(parentFolder,namePrefix,extension);
			}
			else
			{
				_fullPath=CreateTempFolder(parentFolder,namePrefix);
			}
		}

		//--------------------------------------------------
		protected override void Dispose(bool disposing)
		{
			if(!_disposed)
			{
				if(disposing)
				{
					if(_fullPath.Length!=0)
					{
						// Folders are removed with all their contents. Delete errors are swallowed
						// and the path is cleared either way, so disposal never retries.
						try
						{
							if(_type==TemporaryType.File)
							{
								File.Delete(_fullPath);
							}
							else
							{
								Directory.Delete(_fullPath,true);
							}
						}
						catch
						{
						}

						_fullPath="";
					}
				}

				base.Dispose(disposing);
			}
		}

		//--------------------------------------------------
		protected virtual string CreateTempFile(TemporaryFile parentFolder,string namePrefix,string extension)
		{
			string path="";

			// With no parent, prefix or extension, the system's GetTempFileName is used; otherwise
			// names are built here.
			if(parentFolder==null&&(namePrefix==null||namePrefix.Length==0)&&(extension==null||extension.Length==0))
			{
				try
				{
					path=Path.GetTempFileName();
				}
				catch
				{
					path="";
				}
			}
			else
			{
				string parentFullPath=null;

				if(parentFolder==null)
				{
					parentFullPath=Path.GetTempPath();
				}
				else
				{
					parentFullPath=parentFolder.FullPath;
				}

				if(extension==null||extension.Length==0)
				{
					extension=".tmp";
				}

				string fileName=null;
				int n=1;
				FileStream fileStream=null;
				string baseFileName=Path.GetFileNameWithoutExtension(Path.GetRandomFileName());
				if(namePrefix!=null&&namePrefix.Length!=0)
				{
					baseFileName=namePrefix+baseFileName;
				}

				do
				{
					// The counter is appended from the second try on. For example, prefix "log",
					// random part R and extension ".tmp" give logR.tmp, then logR2.tmp, then
					// logR3.tmp.
					fileName=string.Format("{0}{1}{2}",baseFileName,n==1?"":n.ToString(),extension);
					path=Path.Combine(parentFullPath,fileName);

					try
					{
						// CreateNew throws if the name already exists, so an existing file is
						// never reused.
						fileStream=new FileStream(path,FileMode.CreateNew);
					}
					catch
					{
						fileStream=null;
						path="";
					}

					n++;
				}
				while(fileStream==null&&n<=CreateTryCount);

				if(fileStream!=null)
				{
					// Only the stream is closed; the empty file stays on disk until Dispose.
					fileStream.Close();
				}
			}

			return path;
		}

		//--------------------------------------------------
		protected virtual string CreateTempFolder(TemporaryFile parentFolder,string namePrefix)
		{
			string path="";
			string parentFullPath=null;

			if(parentFolder==null)
			{
				parentFullPath=Path.GetTempPath();
			}
			else
			{
				parentFullPath=parentFolder.FullPath;
			}

			string name=null;
			int n=1;
			DirectoryInfo directoryInfo=null;
			do
			{
				// Without a prefix, each try uses a fresh random name. With prefix "work", the
				// tries are work, work2, work3.
				if(namePrefix.Length==0)
				{
					name=Path.GetFileNameWithoutExtension(Path.GetRandomFileName());
				}
				else
				{
					name=string.Format("{0}{1}",namePrefix,n==1?"":n.ToString());
				}

				path=Path.Combine(parentFullPath,name);

				try
				{
					// An existing folder leaves directoryInfo null, so the loop moves on to the
					// next name.
					if(!Directory.Exists(path))
					{
						directoryInfo=Directory.CreateDirectory(path);
					}
				}
				catch
				{
					directoryInfo=null;
					path="";
				}

				n++;
			}
			while(directoryInfo==null&&n<=CreateTryCount);

			// After CreateTryCount failed attempts the path is empty.
			if(directoryInfo==null)
			{
				path="";
			}
			return path;
		}

		//--------------------------------------------------
		public TemporaryType Type
		{
			get{return _type;}
		}

		//--------------------------------------------------
		public string FullPath
		{
			get{return _fullPath;}
		}
	}
}
