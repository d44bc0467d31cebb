using System;
using System.Diagnostics;
using System.IO;

using Sage.MMSAdmin.ManifestSchema;
using File = Sage.MMSAdmin.ManifestSchema.File;

namespace Sage.MMSAdmin.AddOns
{
	/// <summary>
	/// Contains a mapping of AddIn filenames to filesystem storage paths.
	/// </summary>
	internal sealed class AddOnFilenames
	{

		/// <summary>
		/// Contains the directory name for Sage 200 reports.
		/// </summary>
		public const string Dir_Reports = "Reports";

		/// <summary>
		/// Contains the directory name for Sage 200 letter layouts.
		/// </summary>
		public const string Dir_Layouts = "Layouts";

		/// <summary>
		/// Contains the directory name for Sage 200 workflow letters.
		/// </summary>
		public const string Dir_Letters = "Letters";

		/// <summary>
		/// Contains the directory name for Sage 200 SQL scripts.
		/// </summary>
		public const string Dir_SQLScripts = "AddInSQLScripts";

		/// <summary>
		/// Contains the directory name for Sage 200 web service customisations.
		/// </summary>
		public const string Dir_Customisation = "Customisations";

		/// <summary>
		/// Contains the directory name for common server-side components.
		/// </summary>
		public const string Dir_Common = "Common";

		/// <summary>
		/// Contains the directory name for catalogs.
		/// </summary>
		public const string Dir_Catalogs = "Catalogs";

		/// <summary>
		/// Contains the directory name for menus.
		/// </summary>
		public const string Dir_Menus = "Menus";

		/// <summary>
		/// Contains the directory name for images.
		/// </summary>
		public const string Dir_Images = "Images";

		/// <summary>
		/// Contains the directory name for data models.
		/// </summary>
		public const string Dir_DataModels = "Data Models";

		/// <summary>
		/// Base directory for IM content
		/// </summary>
		public const string Dir_Content = "IM CONTENT";

		/// <summary>
		/// Contains the directory name for WORKSPACES
		/// </summary>
		public const string Dir_Workspaces = "WORKSPACES";

		/// <summary>
		/// Contains the directory name for CONTENT PARTS
		/// </summary>
		public const string Dir_ContentParts = "CONTENT PARTS";

		/// <summary>
		/// Contains the directory name for QUERIES
		/// </summary>
		public const string Dir_Queries = "QUERIES";

		/// <summary>
		/// Contains the directory name for ACTIONS
		/// </summary>
		public const string Dir_Actions = "ACTIONS";

		/// <summary>
		/// Contains the directory name for DEFAULT
		/// </summary>
		public const string Dir_Default = "DEFAULT";

		/// <summary>
		/// Contains the directory name for EXTENSIONS
		/// </summary>
		public const string Dir_Extensions = "EXTENSIONS";

		public const string Dir_ReportAction = "ReportActions";

		public const string Dir_ContentPartInfo = "Content Part Info";

		/// <summary>
		/// This has the same text as Dir_Reports, but it is always placed under IM CONTENT\DEFAULT
		/// or IM CONTENT\EXTENSIONS, so the two never share a folder.
		/// </summary>
		public const string Dir_IMReport = "Reports";

		public const string Dir_Style = "Styles";

		/// <summary>
		/// Returns the storage path for a file.
		/// </summary>
		/// <param name="CyraliaSite">The root directory of a Sage 200 installation.</param>
		/// <param name="IsCyraliaCoreComponent">Whether the file belongs to a core component.</param>
		/// <param name="file">Describes the file.</param>
		/// <param name="guid">The ID portion of the filename to be given.</param>
		/// <returns>The full path, or an empty string for an unrecognised file type.</returns>
		public static string GetFilePathByType(string CyraliaSite, bool IsCyraliaCoreComponent, File file, Guid guid)
		{
			string originalFileName = Path.GetFileName(file.Path);

			// Report and resource files keep their relative deployment folder in front of the
			// name. All other files use the bare file name only.
			if (file is ReportFile)
			{
				originalFileName = Path.Combine(((ReportFile)file).RelativeDeploymentPath, Path.GetFileName(file.Path));
			}
			else if (file is ResourceFile)
			{
				originalFileName = Path.Combine(((ResourceFile)file).RelativeDeploymentPath, Path.GetFileName(file.Path));
			}

			// The combined relative name is checked for containment before any folder is chosen.
			return GetFilePathByType(CyraliaSite, IsCyraliaCoreComponent, file.Type, guid, originalFileName);
		}

		/// <summary>
		/// Builds a path of the form site\type folder\name and makes sure its folder exists. It
		/// returns an empty string when the name could leave its folder or the type is unknown.
		/// </summary>
		private static string GetFilePathByType(string CyraliaSite, bool IsCyraliaCoreComponent, FileType type, Guid guid, string originalFileName)
		{
			// This is only used for bitmaps, which are stored below Logon\Menus\Images.
			string LogonPath = CyraliaSite + @"\Logon";
			string FilePath = string.Empty;

			// A deployment path must stay below the folder it is placed in.
			if (!IsContainedRelativePath(originalFileName))
			{
				// The caller gets the same empty string here as for an unrecognised type, so an
				// empty result only means "no target path".
				return string.Empty;
			}

			// Return the path that corresponds to the correct FileType enumeration value.
			switch (type)
			{
				case FileType.SqlScript: // 6
					FilePath = Path.Combine(CyraliaSite, Dir_SQLScripts);
					// The guid prefix goes in front of the whole relative name. For example
					// "sub\a.sql" becomes "<guid>_sub\a.sql".
					FilePath = Path.Combine(FilePath, guid.ToString() + "_" + originalFileName);
					break;

				case FileType.Doc:      // 8
					FilePath = Path.Combine(CyraliaSite, Dir_Layouts);
					FilePath = Path.Combine(FilePath, originalFileName);
					break;

				case FileType.Email:    // 9
					FilePath = Path.Combine(CyraliaSite, Dir_Letters);
					FilePath = Path.Combine(FilePath, originalFileName);
					break;

				case FileType.Bitmap:   // 7
					FilePath = Path.Combine(LogonPath, Dir_Menus);
					FilePath = Path.Combine(FilePath, Dir_Images);
					// Bitmaps keep only the bare file name, so any relative deployment folder is
					// dropped and same-named images overwrite each other.
					FilePath = Path.Combine(FilePath, Path.GetFileName(originalFileName));
					break;

				case FileType.Report:   // 4
					FilePath = Path.Combine(CyraliaSite, AddOnFilenames.Dir_Reports);
					FilePath = Path.Combine(FilePath, originalFileName);
					break;

				case FileType.Catalog:   // 11
					FilePath = Path.Combine(CyraliaSite, Dir_Catalogs);
					FilePath = Path.Combine(FilePath, originalFileName);
					break;

				case FileType.Workspace:   // 12
					FilePath = Path.Combine(CyraliaSite, Dir_Content);
					// Core components go to DEFAULT and all others to EXTENSIONS. The other IM
					// content types below follow the same split.
					FilePath = Path.Combine(FilePath, IsCyraliaCoreComponent ? Dir_Default : Dir_Extensions);
					FilePath = Path.Combine(FilePath, AddOnFilenames.Dir_Workspaces);
					FilePath = Path.Combine(FilePath, originalFileName);
					break;

				case FileType.ContentParts:   // 13
					FilePath = Path.Combine(CyraliaSite, Dir_Content);
					// Content parts always go under EXTENSIONS, whatever the core-component flag
					// says.
					FilePath = Path.Combine(FilePath, Dir_Extensions);
					FilePath = Path.Combine(FilePath, AddOnFilenames.Dir_ContentParts);
					FilePath = Path.Combine(FilePath, originalFileName);
					break;

				case FileType.Bat:   // 5
					// Batch files go straight into the site root, keeping any relative folder.
					FilePath = Path.Combine(CyraliaSite, originalFileName);
					break;

				case FileType.ContentPartInfo:   // 18
					FilePath = Path.Combine(CyraliaSite, AddOnFilenames.Dir_Content);
					FilePath = Path.Combine(FilePath, IsCyraliaCoreComponent ? Dir_Default : Dir_Extensions);
					FilePath = Path.Combine(FilePath, AddOnFilenames.Dir_ContentPartInfo);
					FilePath = Path.Combine(FilePath, originalFileName);
					break;

				case FileType.IMReport:   // 19
					FilePath = Path.Combine(CyraliaSite, Dir_Content);
					FilePath = Path.Combine(FilePath, IsCyraliaCoreComponent ? Dir_Default : Dir_Extensions);
					FilePath = Path.Combine(FilePath, AddOnFilenames.Dir_IMReport);
					FilePath = Path.Combine(FilePath, originalFileName);
					break;

				case FileType.Style:   // 20
					FilePath = Path.Combine(CyraliaSite, Dir_Content);
					FilePath = Path.Combine(FilePath, IsCyraliaCoreComponent ? Dir_Default : Dir_Extensions);
					FilePath = Path.Combine(FilePath, AddOnFilenames.Dir_Style);
					FilePath = Path.Combine(FilePath, originalFileName);
					break;

				case FileType.ReportAction:   // 17
					FilePath = Path.Combine(CyraliaSite, AddOnFilenames.Dir_Content);
					FilePath = Path.Combine(FilePath, IsCyraliaCoreComponent ? AddOnFilenames.Dir_Default : AddOnFilenames.Dir_Extensions);
					FilePath = Path.Combine(FilePath, AddOnFilenames.Dir_ReportAction);
					FilePath = Path.Combine(FilePath, originalFileName);
					break;

				case FileType.QueryDefinition:   // 14
					FilePath = Path.Combine(CyraliaSite, Dir_Content);
					FilePath = Path.Combine(FilePath, IsCyraliaCoreComponent ? Dir_Default : Dir_Extensions);
					FilePath = Path.Combine(FilePath, Dir_Queries);
					FilePath = Path.Combine(FilePath, originalFileName);
					break;
					
				case FileType.Action:   // 15
					FilePath = Path.Combine(CyraliaSite, Dir_Content);
					FilePath = Path.Combine(FilePath, IsCyraliaCoreComponent ? Dir_Default : Dir_Extensions);
					FilePath = Path.Combine(FilePath, Dir_Actions);
					FilePath = Path.Combine(FilePath, originalFileName);
					break;

				case FileType.DataModel:   // 16
					FilePath = Path.Combine(CyraliaSite, Dir_Content);
					FilePath = Path.Combine(FilePath, IsCyraliaCoreComponent ? Dir_Default : Dir_Extensions);
					FilePath = Path.Combine(FilePath, Dir_DataModels);
					FilePath = Path.Combine(FilePath, originalFileName);
					break;

				default:
					// Completely unrecognised. Cannot process it. Just return an empty string.
					return string.Empty;
			}

			// If the folder cannot be created, the error is only traced and the path is still
			// returned, so the later write is where the failure surfaces.
			try
			{
				// Only the immediate parent of the file is checked, but CreateDirectory also
				// creates every missing folder above it.
				string directory = Path.GetDirectoryName(FilePath);
				if (!Directory.Exists(directory))
				{
					Directory.CreateDirectory(directory);
				}
			}
			catch (Exception e)
			{
				Trace.WriteLine(e.ToString());
			}

			return FilePath;
		}

		/// <summary>
		/// Returns false for a rooted name or for one with a segment that would climb out of the
		/// target folder.
		/// </summary>
		private static bool IsContainedRelativePath(string relativePath)
		{
			// A null or empty name counts as contained, so resolution goes on and yields just the
			// type's folder.
			if (string.IsNullOrEmpty(relativePath))
			{
				return true;
			}

			// A rooted name such as "C:\x" or "\x" is rejected, because Path.Combine would discard
			// the base folder and return the rooted path unchanged.
			if (Path.IsPathRooted(relativePath))
			{
				return false;
			}

			foreach (string segment in relativePath.Split(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar))
			{
				string name = segment.TrimEnd(' ');
				// Two or more dots with trailing spaces removed count as a parent-directory
				// segment and are rejected, because Windows drops trailing spaces when resolving a
				// name. For example "..", "..." and ".. " all fail, while "." and "a..b" pass.
				if (name.Length >= 2 && name.Trim('.').Length == 0)
				{
					return false;
				}
			}

			return true;
		}

	}
}
