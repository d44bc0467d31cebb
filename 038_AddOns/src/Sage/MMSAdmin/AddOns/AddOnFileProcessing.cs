/*
 * Installs and removes add-on files on the server. Each add-on row carries a packaged archive in
 * its AddOnSDBX column; the code opens it, walks its manifest entries, and writes, deletes or
 * backs up each file at the path that AddOnFilenames.GetFilePathByType resolves. AddOnProcessFiles
 * is the entry point: it handles removed add-ons first and installed ones second, and both passes
 * fill shared lists of excluded IDs, touched file types, files to restore and SQL script
 * extensions. After both passes, each touched category can trigger a rebuild from all remaining
 * add-ons: the menu template, a merged object store script or the Extensions.xml catalogue. Last,
 * files that removed add-ons took away are rewritten from add-ons that still ship them, or from
 * ".core" backups.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Xml;
using Sage.ObjectStore.Builder;
using Sage.MMSAdmin.AddOnPackager;
using Sage.MMSAdmin.AddOnPackager.Addon;
using Sage.MMSAdmin.DBSchema.AddOns;
using Sage.MMSAdmin.Menus;
using Sage.MMSAdmin.Schema.Menu.V5_1;
using Sage.MMSAdmin.Util;
using Sage.MMSAdmin.ManifestSchema;
using Sage.MMSAdmin.AdminAPI;
using Sage.MMSAdmin.DBEngine.SQL;
using Sage.MMSAdmin.DBEngine.SQL.Extensions;
using File = System.IO.File;
using ManifestFile = Sage.MMSAdmin.ManifestSchema.File;

namespace Sage.MMSAdmin.AddOns
{
	/// <summary>
	/// All members are static and hold no state between calls; each call works only on the lists
	/// built inside AddOnProcessFiles.
	/// </summary>
	internal sealed class AddOnFileProcessing
	{
		/// <summary>
		/// Base script that PrepareAddInFile loads as the starting point of the merge, when it
		/// exists.
		/// </summary>
		private const String ADD_IN_SCRIPT_NAME				= "SageObjectStore.AddIn";
		/// <summary>
		/// Output of PrepareAddInFile. It is deleted at the start of every rebuild, so it exists
		/// only when something was merged.
		/// </summary>
		private const String ADD_IN_SCRIPT_NAME_MARGED      = "SageObjectStoreMerged.AddIn";
		
		/// <summary>
		/// Runs only the install pass. The categories it touches are still rebuilt, and the rebuild
		/// reads every add-on in the database.
		/// </summary>
		public static void AddOnInstallFiles(DBSchema.AddOns.AddOn a)
		{
			AddOnProcessFiles(null, a);
		}

		/// <summary>
		/// Runs only the removal pass. The removed rows' IDs are excluded from every later rebuild
		/// and restore.
		/// </summary>
		public static void AddOnRemoveFiles(DBSchema.AddOns.AddOn a)
		{
			AddOnProcessFiles(a, null);
		}

		/// <summary>
		/// Skips the add when an entry with the same Path and Type is already queued. For example,
		/// two removed add-ons that both ship the same Web path produce one restore entry.
		/// </summary>
		private static void AddToRestoreList(List<ManifestFile> filesToRestore, String fileName, FileType type)
		{
			foreach(ManifestFile f in filesToRestore)
			{
				if(f.Path == fileName && type == f.Type)
					return;
			}

			ManifestFile file = new ManifestFile();
			file.Path = fileName;
			file.Type = type;
			filesToRestore.Add(file);
		}

		/// <summary>
		/// Walks the add-ons still in the database and rewrites each queued file from the first
		/// package whose manifest entry matches it through Equal. Entries that no package satisfies
		/// fall back to the ".core" backup that MoveToCoreFileName made.
		/// </summary>
		private static void RestoreFilesAfterDeinstalation(List<int> removedAddons, List<ManifestFile> filesToRestore)
		{
			DBSchema.AddOns.AddOn content = DBLayer.AddOns.AddOnGetList(true, false, true);

			DataRow[] results = content.tblAddOn.Select(null, "AddOnID");

			// Select sorts ascending by AddOnID, and this loop runs backwards, so the add-on with
			// the highest ID wins. A matched entry is then dropped, so lower IDs never overwrite
			// it.
			for(int i = results.Length - 1 ; i >= 0; i--)
			{
				DBSchema.AddOns.AddOn.tblAddOnRow ar = (DBSchema.AddOns.AddOn.tblAddOnRow)results[i];
				Guid addonGuid = new Guid(ar.AddOnGuid);
				int id = ar.AddOnID;

				if(removedAddons.Contains(id))
					continue;

				using (AddOnFile file = GetAddOnsSDBXFile(ar))
				{
					if(file != null && file.Manifest.Files != null)
					{
						foreach(ManifestFile f in file.Manifest.Files)
						{
							// Runs backwards because a match calls RemoveAt, which would otherwise
							// shift the entries not yet checked.
							for(int restIter = filesToRestore.Count - 1 ; restIter >= 0 ; restIter--)
							{
								if(filesToRestore[restIter].Equal(f))
								{
									String fullFileName = AddOnFilenames.GetFilePathByType(ServerConfigHelper.CyraliaSite, file.Manifest.IsCyraliaCoreComponent, f, addonGuid);
											
									if(!String.IsNullOrEmpty(fullFileName))
									{
										String directoryName = Path.GetDirectoryName(fullFileName);
										if (!Directory.Exists(directoryName))
										{
											Directory.CreateDirectory(directoryName);
										}

										// When the package has no bytes for the path, the entry
										// stays queued. A lower-ID add-on or the core fallback
										// below can still satisfy it.
										Byte[] fileData = file.GetFile(f.Path);

										if(fileData == null)
											continue;

										using(FileStream fs = new FileStream(fullFileName, FileMode.Create, FileAccess.Write))
										{
											fs.Write(fileData, 0, fileData.Length);
											fs.Close();
										}
									}
									// The entry is dropped even when no path was resolved, so
									// nothing is written for it and the core fallback doesn't run.
									filesToRestore.RemoveAt(restIter);
									break;
								}
							}
						}
					}
				}
			}

			if(filesToRestore.Count > 0)
			{
				//Bad installation  :( ... let's try to restore the core states
				foreach (ManifestFile f in filesToRestore)
				{
					// The path is resolved with the core flag false and a default Guid, not with
					// any add-on's own values.
					String fullFileName = AddOnFilenames.GetFilePathByType(ServerConfigHelper.CyraliaSite, false, f, new Guid());
					String coreFileName = fullFileName + ".core";
					// Deletes whatever the add-on left before moving the backup into place,
					// because File.Move fails when the target exists.
					if(File.Exists(fullFileName))
					{
						File.Delete(fullFileName);
					}
					if(File.Exists(coreFileName))
					{
						File.Move(coreFileName, fullFileName);
					}
				}
			}
		}

		/// <summary>
		/// Returns null when the row holds no package. Callers own the returned AddOnFile and wrap
		/// it in using.
		/// </summary>
		private static AddOnFile GetAddOnsSDBXFile(DBSchema.AddOns.AddOn.tblAddOnRow ar)
		{
			if(ar.IsAddOnSDBXNull())
				return null;

			MemoryStream io = new MemoryStream(ar.AddOnSDBX);
			return new AddOnFile(io);
		}

		/// <summary>
		/// Rebuilds the menu template from the base document by replaying each remaining add-on's
		/// MenuSetup files in ascending AddOnID order. A file whose changes don't deserialize is
		/// rolled back and skipped, and later files still apply. The template is saved either way.
		/// Only then, if any file failed, is MENU_TEMPLATE_FILE_INVALID raised.
		/// </summary>
		private static void PrepareMenuTemplate(List<int> removedAddons)
		{
			bool exception = false;
			// GetTempFileName creates an empty file. Each menu file in turn overwrites it through
			// FileMode.Create.
			String toDeserialize = System.IO.Path.GetTempFileName();

			DBSchema.AddOns.AddOn content = DBLayer.AddOns.AddOnGetList(true, false, true);

			DataRow[] results = content.tblAddOn.Select(null, "AddOnID");
			
			// Get the basic template
			XmlDocument origTempXmlDoc = MenuThings.GetMenuBaseDocument();
		
			// A working document the changes are applied to
			XmlDocument workTempXmlDoc = MenuThings.GetMenuBaseDocument();

			// Also a backup document...for dodgy menu checking
			XmlDocument safeTempXmlDoc = MenuThings.GetMenuBaseDocument();

			foreach(DataRow s in results)
			{
				DBSchema.AddOns.AddOn.tblAddOnRow ar = (DBSchema.AddOns.AddOn.tblAddOnRow)s;
				int id = ar.AddOnID;

				if(removedAddons.Contains(id))
					continue;

				String[] fileNames = GetAllMenuSetupFileNames(ar);

				if(fileNames != null && fileNames.Length > 0)
				{
					// The package can't be null here, because GetAllFileNamesByType returns an
					// empty array when there is no package.
					using(AddOnFile file = GetAddOnsSDBXFile(ar))
					{
						foreach(String name in fileNames)
						{
							Byte[] data = file.GetFile(name);
							if (data != null)
							{
								// Write the file to a particular location
								using (FileStream fs = new FileStream(toDeserialize, FileMode.Create, FileAccess.Write))
								{
									fs.Write(data, 0, data.Length);
									fs.Close();
								}

								// Create a XmlDocument from the specified changes
								try
								{
									MenuDesignModeRecorder recorder = new MenuDesignModeRecorder();
									recorder.Load(toDeserialize);
									recorder.ApplyChanges(workTempXmlDoc, origTempXmlDoc, MenuDesignModeRecorder.RecorderMode.LocationDependent);
	
									// Serves as the validity check: if the changed document
									// doesn't fit UserMenuDefinition, the throw sends control to
									// the rollback below.
									DeserializeMenu(workTempXmlDoc);
									// Snapshots the document after each good file, so a later
									// failure loses only that file's changes.
									safeTempXmlDoc = (XmlDocument)workTempXmlDoc.Clone();
								}
								catch(Exception ex)
								{
									Trace.WriteLine(ex.ToString());
									// Restores the last good state, so the template never keeps
									// half-applied or invalid changes.
									workTempXmlDoc = (XmlDocument)safeTempXmlDoc.Clone();
									exception = true;
								}
							}
						}
					}
				}
			}

			// Save the result to the menu template file
			workTempXmlDoc.Save(MenuThings.GetTemplateMenuFilePath(ServerConfigHelper.LogonPath));
			
			// The temp file is deleted before the error is raised, so a failing rebuild doesn't
			// leave it behind.
			if(File.Exists(toDeserialize))
			{
				File.Delete(toDeserialize);
			}
			
			// Raised only after the save, so the template on disk holds every change that passed
			// the check.
			if(exception)
			{
				ResultException.Throw(ResultCode.MENU_TEMPLATE_FILE_INVALID);
			}
		}

		/// <summary>
		/// Writes the document into memory as indented XML and reads it back through XmlSerializer.
		/// Any mismatch with UserMenuDefinition surfaces as an exception, which is what
		/// PrepareMenuTemplate relies on.
		/// </summary>
		private static UserMenuDefinition DeserializeMenu(XmlDocument xdoc)
		{
			UserMenuDefinition ret = null;
			using (MemoryStream w = new MemoryStream())
			{
				XmlWriterSettings XWS = new XmlWriterSettings();
				XWS.Indent = true;
				XWS.NewLineOnAttributes = true;
				using (XmlWriter XW = XmlWriter.Create(w, XWS))
				{
					xdoc.WriteTo(XW);
					XW.Flush();
					w.Flush();
					// Reset the stream position
					if(w.Position != 0)
						w.Position = 0;
				}
				// now read it back
				System.Xml.Serialization.XmlSerializer xs = new System.Xml.Serialization.XmlSerializer(typeof(UserMenuDefinition));
		
				// Deserialize reads from the current stream position, which is why the stream is
				// rewound to zero after writing.
				ret = (UserMenuDefinition)xs.Deserialize(w);
			}
			return ret;
		}

		/// <summary>
		/// Thin filter over GetAllFileNamesByType for menu change files.
		/// </summary>
		private static String[] GetAllMenuSetupFileNames(DBSchema.AddOns.AddOn.tblAddOnRow ar)
		{
			return GetAllFileNamesByType(ar, FileType.MenuSetup);
		}

		/// <summary>
		/// Opens the package only to read its manifest. It returns the Path of each entry of the
		/// requested type in manifest order, or an empty array when the row has no package or no
		/// file list. The package is disposed before returning, so callers open it again to read
		/// the bytes.
		/// </summary>
		private static String[] GetAllFileNamesByType(DBSchema.AddOns.AddOn.tblAddOnRow ar, FileType fileType)
		{
			List<String> ret = new List<string>();
			Guid addonGuid = new Guid(ar.AddOnGuid);

			using(AddOnFile file = GetAddOnsSDBXFile(ar))
			{
				if(file != null && file.Manifest.Files != null)
				foreach(ManifestFile f in file.Manifest.Files)
				{
					if(f.Type == fileType)
					{
						ret.Add(f.Path);
					}
				}
			}

			return ret.ToArray();
		}

		/// <summary>
		/// Rebuilds the merged object store script. It starts from the base script if one exists,
		/// otherwise from the first ObjectStore file found, and folds in every remaining add-on's
		/// ObjectStore files in ascending AddOnID order. With a base script and add-ons 3 and 7
		/// shipping one file each, the result is Merge(Merge(base, a3), a7).
		/// </summary>
		private static void PrepareAddInFile(List<int> removedAddons)
		{

			//Setup file name
			String toMergeFileName = Path.GetTempFileName();

			DBSchema.AddOns.AddOn content = DBLayer.AddOns.AddOnGetList(true, false, true);

			DataRow[] results = content.tblAddOn.Select(null, "AddOnID");

			//Source file contains updates results
			String objectFileDir = Path.Combine(ServerConfigHelper.CyraliaSite, "Customisations");
			objectFileDir = Path.Combine(objectFileDir, "Common");
			String objectSourceFileFullName = Path.Combine(objectFileDir, ADD_IN_SCRIPT_NAME);
            String objectSourceFileFullNameMerged = Path.Combine(objectFileDir, ADD_IN_SCRIPT_NAME_MARGED);

            // Cleared up front, so a rebuild with nothing to merge leaves no stale merged script.
            if(File.Exists(objectSourceFileFullNameMerged))
            {
                File.Delete(objectSourceFileFullNameMerged);
            }

			Sage.ObjectStore.Builder.ObjectStore merge = null;
			try
			{
				//Load the existing script into the memory...
				if (File.Exists(objectSourceFileFullName))
				{
					merge = ObjectStoreSerialize.Load(objectSourceFileFullName);
				}

				foreach (DataRow s in results)
				{
					DBSchema.AddOns.AddOn.tblAddOnRow ar = (DBSchema.AddOns.AddOn.tblAddOnRow)s;
					int id = ar.AddOnID;

					if (removedAddons.Contains(id))
						continue;

					String[] fileNames = GetAllFileNamesByType(ar, FileType.ObjectStore);

					if (fileNames != null && fileNames.Length > 0)
					{
						using (AddOnFile file = GetAddOnsSDBXFile(ar))
						{
							foreach (String name in fileNames)
							{
								Byte[] data = file.GetFile(name);
								if (data != null)
								{
									// Write the file to a particular location
									using (FileStream fs = new FileStream(toMergeFileName, FileMode.Create, FileAccess.Write))
									{
										fs.Write(data, 0, data.Length);
										fs.Close();
									}

									// The first script loaded becomes the accumulator when no base
									// script exists.
									if (merge == null)
									{
										merge = ObjectStoreSerialize.Load(toMergeFileName);
									}
									else
									{
										Sage.ObjectStore.Builder.ObjectStore x = ObjectStoreSerialize.Load(toMergeFileName);
										// A fresh merger is created per file, and its result
										// replaces the accumulator.
										ObjectStoreMerge m = ObjectStoreMerge.CreateNew();
										merge = m.Merge(merge, x);
									}
								}
							}
						}
					}
				}
			}
			catch(Exception ex)
			{
				Trace.WriteLine(ex.ToString());
				// A script that fails to load or merge leaves no merged file, and the caller gets
				// the error.
				File.Delete(toMergeFileName);
				throw;
			}

			// merge stays null only when there is no base script and no remaining add-on ships an
			// ObjectStore file.
			if(merge != null)
			{
				ObjectStoreSerialize.Save(objectSourceFileFullNameMerged, merge);
			}
           
			if(File.Exists(toMergeFileName))
			{
				File.Delete(toMergeFileName);
			}
		}

		/// <summary>
		/// Renames an existing file to "&lt;name&gt;.core" before an add-on's copy takes its place.
		/// An existing backup is never replaced, so the ".core" file keeps the first original,
		/// which RestoreFilesAfterDeinstalation moves back.
		/// </summary>
		private static void MoveToCoreFileName(String fullFileName)
		{
			String coreFileName = fullFileName + ".core";
			if(!File.Exists(coreFileName))
			{
				if(File.Exists(fullFileName))
				{
					File.Move(fullFileName, coreFileName);
				}
			}
		}
		
		/// <summary>
		/// Either argument may be null. Removals run first, so an add-on that appears in both sets
		/// is deleted, then written again, and is no longer excluded from the rebuilds.
		/// </summary>
		public static void AddOnProcessFiles(DBSchema.AddOns.AddOn addonsRemoved, DBSchema.AddOns.AddOn addonsInstalled)
		{
			// Types are kept in order of first appearance, and this order decides the order of the
			// rebuilds at the end.
			List<FileType> processedCategories = new List<FileType>();
			// IDs the rebuild and restore steps must skip, because their rows may still be in the
			// database when this runs.
			List<int> removedIds = new List<int>();
			List<ManifestFile> filesRemoved = new List<ManifestFile>();
			// Keyed by add-on GUID string, then by script version; each value collects the script
			// file names of that version.
			Dictionary<String, Dictionary<int, Extension>> extensionsAdded = new Dictionary<String, Dictionary<int, Extension>>();
			Dictionary<String, Dictionary<int, Extension>> extensionsRemoved = new Dictionary<String, Dictionary<int, Extension>>();
			if(addonsRemoved != null)
			{
				foreach(DBSchema.AddOns.AddOn.tblAddOnRow i in addonsRemoved.tblAddOn)
				{
					Guid addonGuid = new Guid(i.AddOnGuid);
					int id = i.AddOnID;
					if(!removedIds.Contains(id))
						removedIds.Add(id);

					using(AddOnFile file = GetAddOnsSDBXFile(i))
					{
						if(file != null && file.Manifest.Files != null)
						{
							foreach(ManifestFile f in file.Manifest.Files)
							{
								// The path is resolved before the switch because the SchemaScript
								// case records its file name, and some cases clear it to prevent
								// the delete below.
								String fullFileName = AddOnFilenames.GetFilePathByType(ServerConfigHelper.CyraliaSite, file.Manifest.IsCyraliaCoreComponent, f, addonGuid);
								switch (f.Type)
								{	
									// Entries that aren't DBScript are filed under version 0. For
									// example, two version-2 scripts of add-on G yield one
									// Extension with Name G, ExtensionVersion 2 and two
									// SQLScripts. The array is rebuilt through a list each time
									// because arrays can't grow.
									case FileType.SchemaScript:
										Int32 scriptVersion = 0;
										if (f is DBScript)
										{
											scriptVersion = ((DBScript)f).Version;
										}
										if (!extensionsRemoved.ContainsKey(addonGuid.ToString()))
										{
											extensionsRemoved.Add(addonGuid.ToString(), new Dictionary<int, Extension>());
										}
										if (!extensionsRemoved[addonGuid.ToString()].ContainsKey(scriptVersion))
										{
											extensionsRemoved[addonGuid.ToString()].Add(scriptVersion, new Extension());
											extensionsRemoved[addonGuid.ToString()][scriptVersion].ExtensionVersion = scriptVersion;
											extensionsRemoved[addonGuid.ToString()][scriptVersion].Name = addonGuid.ToString();
										}
										List<SQLScript> sqlScriptRemovedList = new List<SQLScript>();
										if ((extensionsRemoved[addonGuid.ToString()][scriptVersion].SQLScripts != null) && (extensionsRemoved[addonGuid.ToString()][scriptVersion].SQLScripts.Length > 0))
										{
											sqlScriptRemovedList.AddRange(extensionsRemoved[addonGuid.ToString()][scriptVersion].SQLScripts);
										}
										SQLScript scriptRemoved = new SQLScript();
										scriptRemoved.FileName = Path.GetFileName(fullFileName);
										sqlScriptRemovedList.Add(scriptRemoved);
										extensionsRemoved[addonGuid.ToString()][scriptVersion].SQLScripts = sqlScriptRemovedList.ToArray();
										break;
									// Web falls through: these types are deleted like the others
									// and also queued, so that another add-on or a backup can put
									// the file back.
									case FileType.Web:
                                        //files to restore....
                                    case FileType.SystemEvent:
                                    case FileType.MenuLayoutSchema:
                                    case FileType.MenuGraphics:
                                    case FileType.Diary:
                                    case FileType.FolderDefinition:
                                    case FileType.Workspace:
                                    case FileType.WorkspaceLayout:
                                        AddToRestoreList(filesRemoved, f.Path, f.Type);
										break;
                                    case FileType.AddinScript:
                                        // Clearing the path keeps the shared add-in script from
                                        // being deleted; PrepareAddInFile rebuilds the merged
                                        // output instead.
                                        fullFileName = String.Empty;
										break;
								}

								if(!processedCategories.Contains(f.Type))
								{
									processedCategories.Add(f.Type);
								}

								if(!String.IsNullOrEmpty(fullFileName))
								{
									// A failed delete is traced and ignored, so one locked file
									// doesn't stop the rest of the removal.
									try{if(File.Exists(fullFileName)) File.Delete(fullFileName);}catch(Exception exc){Trace.WriteLine(exc.ToString());}
								}
							}
						}
					}
				}
			}

            if (addonsInstalled != null)
			{
				foreach(DBSchema.AddOns.AddOn.tblAddOnRow i in addonsInstalled.tblAddOn)
				{
					Guid addonGuid = new Guid(i.AddOnGuid);
					int id = i.AddOnID;
					// A reinstalled add-on counts as present again for the rebuilds and for the
					// restore.
					if(removedIds.Contains(id))
						removedIds.Remove(id);

					using(AddOnFile file = GetAddOnsSDBXFile(i))
					{
						if(file.Manifest.Files != null)
						{
							foreach(ManifestFile f in file.Manifest.Files)
							{
								string fullFileName = AddOnFilenames.GetFilePathByType(ServerConfigHelper.CyraliaSite, file.Manifest.IsCyraliaCoreComponent, f, addonGuid);
								switch (f.Type)
								{	
									case FileType.SchemaScript:
										Int32 scriptVersion = 0;
										if (f is DBScript)
										{
											scriptVersion = ((DBScript)f).Version;
										}
										if (!extensionsAdded.ContainsKey(addonGuid.ToString()))
										{
											extensionsAdded.Add(addonGuid.ToString(), new Dictionary<int, Extension>());
										}
										if (!extensionsAdded[addonGuid.ToString()].ContainsKey(scriptVersion))
										{
											extensionsAdded[addonGuid.ToString()].Add(scriptVersion, new Extension());
											extensionsAdded[addonGuid.ToString()][scriptVersion].ExtensionVersion = scriptVersion;
											extensionsAdded[addonGuid.ToString()][scriptVersion].Name = addonGuid.ToString();
										}
										List<SQLScript> sqlScriptAddedList = new List<SQLScript>();
										if ((extensionsAdded[addonGuid.ToString()][scriptVersion].SQLScripts != null) && (extensionsAdded[addonGuid.ToString()][scriptVersion].SQLScripts.Length > 0))
										{
											sqlScriptAddedList.AddRange(extensionsAdded[addonGuid.ToString()][scriptVersion].SQLScripts);
										}
										SQLScript scriptAdded = new SQLScript();
										scriptAdded.FileName = Path.GetFileName(fullFileName);
										sqlScriptAddedList.Add(scriptAdded);
										extensionsAdded[addonGuid.ToString()][scriptVersion].SQLScripts = sqlScriptAddedList.ToArray();
										break;
									case FileType.Web:
                                    //files to restore....
									case FileType.SystemEvent:
                                    case FileType.MenuLayoutSchema:
                                    case FileType.MenuGraphics:
                                    case FileType.Diary:
                                        case FileType.FolderDefinition:
                                    case FileType.Workspace:
                                    case FileType.WorkspaceLayout:
										// Backs up the file already on disk. This also frees the
										// path, so the check below falls to the write branch.
										MoveToCoreFileName(fullFileName);
										break;
								}

								if(!processedCategories.Contains(f.Type))
								{
									processedCategories.Add(f.Type);
								}
								
								// A file that still exists isn't overwritten here. It is queued
								// instead, and the restore step later writes the copy from the
								// highest-ID add-on that ships it, which may be this one.
								if(!String.IsNullOrEmpty(fullFileName))
								{
									if(File.Exists(fullFileName))
									{
										AddToRestoreList(filesRemoved, f.Path, f.Type);
									}
									else
									{
										try
										{
											String directoryName = Path.GetDirectoryName(fullFileName);
											if (!Directory.Exists(directoryName))
											{
												Directory.CreateDirectory(directoryName);
											}

											Byte[] fileData = file.GetFile(f.Path);

											// Skips to the next manifest entry when the package
											// holds no bytes for this path.
											if(fileData == null)
												continue;

											using(FileStream fs = new FileStream(fullFileName, FileMode.Create, FileAccess.Write))
											{
												fs.Write(fileData, 0, fileData.Length);
												fs.Close();
											}
										}
										catch(Exception exc)
										{
											Trace.WriteLine(exc.ToString());
										}
									}
								}
							}
						}
					}
				}
			}

			// Each category is rebuilt once, after both passes, so the rebuild sees the final set
			// of excluded IDs.
			foreach(FileType t in processedCategories)
			{
				switch (t)
				{
					case FileType.MenuSetup:
						PrepareMenuTemplate(removedIds);
						break;
					case FileType.ObjectStore:
						PrepareAddInFile(removedIds);
						break;
					case FileType.SchemaScript:
						// Both maps are passed; for a pure install or a pure removal, one of them
						// is empty.
						ProcessExtensionFile(extensionsAdded, extensionsRemoved);
						break;
				}
			}

			// The restore runs last, after the rebuilds, and only when a file was queued.
			if(filesRemoved.Count > 0)
			{
				RestoreFilesAfterDeinstalation(removedIds, filesRemoved);
			}
		}
		/// <summary>
		/// Loads Extensions.xml from the AddInSQLScripts folder, then drops every entry whose Name
		/// and ExtensionVersion match a removed extension. Added extensions are appended unless
		/// that pair is already present. Removal runs first, so reinstalling the same version
		/// replaces the entry's script list rather than keeping the old one.
		/// </summary>
		private static void ProcessExtensionFile(Dictionary<String, Dictionary<int, Extension>> extensionsAdded, Dictionary<String, Dictionary<int, Extension>> extensionsRemoved)
		{
			// The caller always passes two dictionaries, so this block runs on every call.
			if (extensionsAdded != null || extensionsRemoved != null) 
            {
				Extensions extensions = new Extensions();
				//Extensions file location
				String extensionFileName = Path.Combine(ServerConfigHelper.CyraliaSite, "AddInSQLScripts");
				extensionFileName = Path.Combine(extensionFileName, "Extensions.xml");
				List<Extension> aggregatedExtensions = new List<Extension>();
				if (File.Exists(extensionFileName))
				{
					extensions = SerializationHelper.Deserialize<Extensions>(SerializationHelper.ReadFromFile(extensionFileName));
					if ((extensions != null) && (extensions.ExtensionsList != null) && (extensions.ExtensionsList.Length > 0))
					{
						aggregatedExtensions.AddRange(extensions.ExtensionsList);
					}
				}
				if (extensionsRemoved != null && extensionsRemoved.Count > 0)
				{
					foreach (Dictionary<int, Extension> extensionsList in extensionsRemoved.Values) 
                    {
						if ((extensionsList != null) && (extensionsList.Count > 0))
						{
							foreach (Extension extension in extensionsList.Values) 
                            {
								// Runs backwards so RemoveAt doesn't skip entries; every duplicate
								// of the pair is removed.
								for (int i = aggregatedExtensions.Count - 1; i >= 0; i--) 
                                {
									if (aggregatedExtensions[i].Name == extension.Name && aggregatedExtensions[i].ExtensionVersion == extension.ExtensionVersion) 
                                    {
										aggregatedExtensions.RemoveAt(i);
									}
								}
							}
						}
					}
				}
				if (extensionsAdded != null && extensionsAdded.Count > 0)
				{
					foreach (Dictionary<int, Extension> extensionsList in extensionsAdded.Values) 
                    {
						if ((extensionsList != null) && (extensionsList.Count > 0))
						{
							foreach (Extension extension in extensionsList.Values) 
                            {
								// When the pair already exists, the stored entry keeps its old
								// SQLScripts and the new list is dropped.
								bool extensionFound = false;
								foreach (Extension aggregatedExtension in aggregatedExtensions) 
                                {
									if ((aggregatedExtension.ExtensionVersion == extension.ExtensionVersion) 
                                        && (aggregatedExtension.Name == extension.Name))
									{
										extensionFound = true;
										break;
									}
								}
								if (!extensionFound)
								{
									aggregatedExtensions.Add(extension);
								}
							}
						}
					}
				}
				// When the file is absent, extensions is the fresh object created above, so this
				// assignment has a target.
				extensions.ExtensionsList = aggregatedExtensions.ToArray();
				if ((extensions != null) && (extensions.ExtensionsList != null) && (extensions.ExtensionsList.Length > 0)) 
                {
					SerializationHelper.SaveToFile(extensionFileName, SerializationHelper.Serialize(extensions));
				} 
                else 
                {
					// An empty catalogue removes the file; File.Delete doesn't throw when the file
					// is already gone.
					File.Delete(extensionFileName);
				}
			}
		}
	}
}
