/*
 * Keeps a set of temporary files and folders, each created on disk as it is added. Names use a
 * per-collection default prefix unless a prefix is passed. Every AddFile and AddFolder overload
 * funnels into Add, which builds the item under a new key through the virtual CreateItem and then
 * adds it to the collection.
 */
using System;

namespace Belnedex.BaseCollections
{
	//--------------------------------------------------
	public class TemporaryFiles : CountKeyCollectionBase<TemporaryFiles,TemporaryFile>
	{
		//--------------------------------------------------
		protected string _defaultFileNamePrefix="";
		/// <summary>
		/// Both default prefixes start empty, so the parameterless constructor gives system-chosen
		/// or random names.
		/// </summary>
		protected string _defaultFolderNamePrefix="";

		//--------------------------------------------------
		public TemporaryFiles()
		{
		}

		//--------------------------------------------------
		public TemporaryFiles(string defaultFileNamePrefix,string defaultFolderNamePrefix)
		{
			_defaultFileNamePrefix=defaultFileNamePrefix;
			_defaultFolderNamePrefix=defaultFolderNamePrefix;
		}

		//--------------------------------------------------
		public TemporaryFile AddFile()
		{
			// With an empty default prefix, passing null for the parent and extension leads to
			// Path.GetTempFileName.
			return Add(TemporaryType.File,null,_defaultFileNamePrefix,null);
		}

		//--------------------------------------------------
		public TemporaryFile AddFile(string namePrefix)
		{
			return Add(TemporaryType.File,null,namePrefix,null);
		}

		//--------------------------------------------------
		public TemporaryFile AddFile(TemporaryFile parentFolder,string namePrefix)
		{
			return Add(TemporaryType.File,parentFolder,namePrefix,null);
		}

		//--------------------------------------------------
		public TemporaryFile AddFile(TemporaryFile parentFolder,string namePrefix,string extension)
		{
			return Add(TemporaryType.File,parentFolder,namePrefix,extension);
		}

		//--------------------------------------------------
		public TemporaryFile AddFolder()
		{
			return Add(TemporaryType.Folder,null,_defaultFolderNamePrefix,null);
		}

		//--------------------------------------------------
		public TemporaryFile AddFolder(string namePrefix)
		{
			return Add(TemporaryType.Folder,null,namePrefix,null);
		}

		//--------------------------------------------------
		public TemporaryFile Add(TemporaryType Type,TemporaryFile parentFolder,string namePrefix,string extension)
		{
			// The item, and so the file or folder on disk, exists before Add stores it in the
			// collection.
			TemporaryFile item=CreateItem(CreateKey(),Type,parentFolder,namePrefix,extension);

			Add(item);

			return item;
		}

		//--------------------------------------------------
		/// <summary>
		/// 項目作成のバーチャル関数です。
		/// </summary>
		/// <param name="key">キー</param>
		protected override object CreateItem(int key,ObjectCreateItemArgs args)
		{
			// Generic item creation by key always makes a file in the temp path with the default
			// file prefix.
			return CreateItem(key,TemporaryType.File,null,_defaultFileNamePrefix,null);
		}

		//--------------------------------------------------
		/// <summary>
		/// 項目作成のバーチャル関数です。
		/// </summary>
		/// <param name="key">キー</param>
		protected virtual TemporaryFile CreateItem(int key,TemporaryType Type,TemporaryFile parentFolder,string namePrefix,string extension)
		{
			// Both Add and the keyed override build items here, so overriding this changes the
			// item type for both.
			return new TemporaryFile(this,key,Type,parentFolder,namePrefix,extension);
		}
	}
}
