/*
 * Lists files and directories on disk into Hashtables. IAFileEntry is a plain record of a full
 * path, a short name and a directory flag. IAFileSystem keeps a base directory string together
 * with a DirectoryInfo for it. Files searches that base and its immediate subdirectories for a
 * pattern. FileStruct lists the subdirectories and files of a single directory as IAFileEntry
 * values. Setting BaseDirectory rebuilds the DirectoryInfo, so later calls to Files, and
 * FileStruct calls with a null directory, use the new base.
 */
using System.Collections;
using System.IO;

namespace IAEngine
{
	public class IAFileEntry
	{
		private string					_FullName;
		private string					_ShortName;
		private bool					_isDirectory;

		public string	FullName
		{
			get
			{
				return _FullName;
			}
			set
			{
				_FullName = value;
			}
		}
		public string	ShortName
		{
			get
			{
				return _ShortName;
			}
			set
			{
				_ShortName = value;
			}
		}
		public bool	IsDirectory
		{
			get
			{
				return _isDirectory;
			}
			set
			{
				_isDirectory = value;
			}
		}

				public IAFileEntry()
		{
		}

		public IAFileEntry(string fname, string sname, bool aDir)
		{
			_FullName	= fname;
			_ShortName	= sname;
			_isDirectory = aDir;
		}
	}

	/// <summary>
	/// Access file system
	/// </summary>
	public class  IAFileSystem
	{
		/// <summary>
		/// Used when no directory is given. BaseDirectory's setter changes this string and
		/// _base_info, so later listings use the new directory.
		/// </summary>
		private string					_base_dir		= Path.GetPathRoot(Path.GetTempPath());
		private DirectoryInfo			_base_info;

		public IAFileSystem()
			: this(null)
		{
		}

		/// <summary>
		/// A null atDir keeps the default root of the temp path's drive. The DirectoryInfo is built
		/// here, so Files can be called straight after construction.
		/// </summary>
		public IAFileSystem(string atDir)
		{
			if(atDir!=null)
			{
				_base_dir	= atDir;
			}
			_base_info	= new DirectoryInfo(_base_dir);
		}

		public string	BaseDirectory
		{
			get
			{
				return _base_dir;
			}
			set
			{
				_base_dir	= value;
				_base_info	= new DirectoryInfo(_base_dir);
			}
		}
		/// <summary>
		/// Each key and value is the file's full path, so a file found twice is stored once. The
		/// search goes only one level below the base directory, never deeper. The base GetFiles
		/// call is outside any try, while each subdirectory listing is guarded.
		/// </summary>
		public Hashtable	Files(string aPattern)
		{
			Hashtable			table = new Hashtable();
			FileInfo[]			fileInfo = _base_info.GetFiles(aPattern);

			foreach (FileInfo info in fileInfo)
			{
				try
				{
					table[info.FullName] = info.FullName;
				}
				catch
				{
				}
			}

			// Go one level down!
			{
				// An unreadable subdirectory is skipped here; the table insert is also
				// guarded.
				DirectoryInfo[]	dirs = _base_info.GetDirectories();
				foreach	(DirectoryInfo theDir in dirs)
				{
					try
					{
						fileInfo = theDir.GetFiles(aPattern);
					}
					catch
					{
						continue;
					}
					foreach (FileInfo info in fileInfo)
					{
						try
						{
							table[info.FullName] = info.FullName;
						}
						catch
						{
						}
					}
				}
				return table;
			}
		}

		/// <summary>
		/// A null atDir falls back to the base directory, a null selDir lists all subdirectories
		/// and a null aPattern lists all files. Keys carry a "D" or "F" prefix, so a directory
		/// C:\x\sub is stored under "DC:\x\sub" and cannot share a key with a file entry.
		/// </summary>
		public Hashtable	FileStruct(string aPattern, string atDir, string selDir)
		{
			Hashtable			table = new Hashtable();
			FileInfo[]			fileInfo;

			if(atDir==null)
			{
				atDir = _base_dir;
			}

			DirectoryInfo		theDir = new DirectoryInfo(atDir);
			if(theDir!=null)
			{
				DirectoryInfo[]	dirInfo = (selDir==null)
					?theDir.GetDirectories()
					:theDir.GetDirectories(selDir);
				foreach (DirectoryInfo info in dirInfo)
				{
					IAFileEntry	theEntry;

					try
					{
						// These two results are never used; the calls only test that the
						// subdirectory can be listed. If either throws, the catch below skips the
						// directory, so only listable directories get an entry.
						DirectoryInfo[]	dirs = info.GetDirectories();
						FileInfo[]		fileInfo2 = info.GetFiles();
						theEntry = new IAFileEntry(
							info.FullName,
							Path.GetFileNameWithoutExtension(info.FullName),
							true);
						try
						{
							table["D" + info.FullName] = theEntry;
						}
						catch
						{

						}
					}
					catch
					{
						continue;
					}
				}

				// Files
				fileInfo = (aPattern==null)?theDir.GetFiles():theDir.GetFiles(aPattern);

				foreach (FileInfo info in fileInfo)
				{
					IAFileEntry	theEntry;

					theEntry = new IAFileEntry(
						info.FullName,
						Path.GetFileNameWithoutExtension(info.FullName),
						false);
					try
					{
						table["F" + info.FullName] = theEntry;
					}
					catch
					{

					}
				}
			}
			return table;
		}
		/// <summary>
		/// Passes a null selDir, so every subdirectory of atDir is listed.
		/// </summary>
		public Hashtable	FileStruct(string aPattern, string atDir)
		{
			return FileStruct(aPattern, atDir, null);
		}
	}
}
