/*
 * Reads and writes the service's registry settings and finds its store folders (root, Config,
 * Temp, Log) from them. It also edits Office and Explorer registry entries, and installs,
 * uninstalls, starts and stops service assemblies. The registry hive and key it reads come from
 * WeAreServer: the machine hive and service key when running as a service, otherwise the current
 * user's hive and user key. The store root is cached in a static field by GetIARoot, and the Find
 * methods call it lazily before building paths under that root. Registry readers catch their own
 * exceptions and return a default, so a missing key or value never reaches the caller. The
 * security members forward straight to IASecurity, and IALoadList holds IALoadEntry items for
 * Clean and InstallAndRun.
 */
using System;
using System.IO;
using System.Collections;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.ServiceProcess;
using System.Configuration.Install;
using IASecurityBridge;
using Microsoft.Win32;

namespace IAServiceCore
{
	/// <summary>
	/// The root of the IA Service Runtime Infrastructure.
	/// </summary>
	public class IAService
	{
		////////////////
		// inner flags
		////////////////
		private const string	_keyIASrv = @"Software\BridaTix\Services\4.0";
		/// <summary>
		/// User-side key; it is also the first fallback for machine-wide solve orders and the place
		/// FindConfig reads the installed product folder from.
		/// </summary>
		private const string	_keyIAUser = @"Software\BridaTix\Excel Edition\4.0";
		private const string	_keyIA_root = "FileRoot";
		private const string	_keyIA_installedproduct = "InstalledProduct";
		private const string	_keyIA_debugging = "Debug";
		private const string	_keyIA_aggregatesolveorder = "AggregateSolveOrder";
		private const string	_keyIA_sumsolveorder = "SumSolveOrder";
		private const string	_keyIA_drillthroughtimeout = "DrillThroughTimeOut";
		private const string	_keyIA_optimize	= "Optimize";
		private const string	_keyIA_logging = "Logging";
		private const string	_keyIA_logfile = "LocalLogFile";
		private const string	_keyIA_xlserver = "XLPool";
		private const string	_keyIA_paging = "Paging";
        private const string    _keyIA_xjoin = "FilterXJoin";
		//
		private const string _config = "Config";
		private const string _temp = "Temp";
		private const string _log = "Log";

		/// <summary>
		/// Works as a "not found" marker in the solve-order lookups, so a stored value equal to it
		/// makes the search go on to the next key.
		/// </summary>
		private const int DEFAULT_SOLVEORDER = -7000;

		////////////////
		// inner fields
		////////////////
		private static string	 _config_path;
		/// <summary>
		/// Filled by GetIARoot and MakeIARoot; the Find methods only call GetIARoot while this is
		/// still null, so a root read once is reused by later calls.
		/// </summary>
		private static string	 _root_path;
		private static string	 _temp_path;

		/// <summary>
		/// The SYSTEM account always counts as server; any other account counts as server only when
		/// the process is not interactive, as with a service.
		/// </summary>
		public static bool WeAreServer()
		{
			if (Environment.UserName == "SYSTEM")
				return true;
			if (Environment.UserInteractive)
				return false;
			return true;
		}
		/// <summary>
		/// Paired with OurRootKey: server gives the machine hive and service key, otherwise the
		/// current user's hive and user key.
		/// </summary>
		public static string OurKey
		{
			get
			{
				if (!WeAreServer())
					return _keyIAUser;
				else
					return _keyIASrv;
			}
		}
		public static RegistryKey OurRootKey
		{
			get
			{
				if (!WeAreServer())
					return Registry.CurrentUser;
				else
					return Registry.LocalMachine;
			}
		}
		public static RegistryKey MachineKey
		{
			get { return Registry.LocalMachine; }
		}


		////////////////
		// inner methods
		////////////////

		///////////////
		/// Find the Config Directory and present the content
		///////////////
		
		public static string FindConfig()
		{
			// Returns the first *.cfg that the directory listing yields in the root's Config
			// folder. If the root, the folder or a .cfg file is missing, it falls back to the
			// InstalledProduct folder.
			if (_root_path == null) GetIARoot();
			if (_root_path != null)
			{
				_config_path = Path.Combine(_root_path, _config);
				if (Directory.Exists(_config_path))
				{
					string[] fi = Directory.GetFiles(_config_path, "*.cfg");
					if (fi != null && fi.Length > 0)
						return fi[0];
				}
			}

			// possible option since we can't assume a standard load config file under IAStore\\Config
			// instead we can still do our default one, unless it's not there, then we use the installation directory
			RegistryKey mk = MachineKey;
			// Directory.Exists returns false for a null path, so a missing InstalledProduct value
			// ends in null rather than an exception.
			RegistryKey pkey = (mk != null) ? mk.OpenSubKey(_keyIAUser) : null;
			if (pkey != null)
			{
				string dir = (string) pkey.GetValue(_keyIA_installedproduct);
				if (Directory.Exists(dir))
				{
					string[] fi = Directory.GetFiles(dir, "*.cfg");
					if (fi != null && fi.Length > 0)
						return fi[0];
				}
			}

			return null;
		}
		/// <summary>
		/// Builds the path only; unlike FindTemp, it neither checks nor creates the folder.
		/// </summary>
		public static string FindConfigPath()
		{
			if (_root_path == null) GetIARoot();
			if (_root_path != null)
				return Path.Combine(_root_path, _config);
			return null;
		}

		///////////////
		/// Find the load file and present the content
		///////////////
		
		public static string FindLoadDef()
		{
			if (_root_path == null) GetIARoot();
			if (_root_path != null)
			{
				_config_path = Path.Combine(_root_path, _config);
				if (Directory.Exists(_config_path))
				{
					// The name match is exact and case-sensitive, so a file named Load.xml is not
					// returned.
					string[] fi = Directory.GetFiles(_config_path);
					foreach (string fi1 in fi)
						if (Path.GetFileName(fi1) == "load.xml")
							return fi1;
				}
			}
			return null;
		}

		// Find any file there in the IAStore or elsewhere if not passed currentuser or returns null
		public static string FindFile(string sFile, bool currentUser)
		{
			// When currentUser is false, the install folder is checked first and wins over the
			// store root; both lookups fall through to null if the file is absent.
			string iaDir, fileName;
			if (!currentUser)
			{
				iaDir = GetIAInstallDir();
				if (!String.IsNullOrEmpty(iaDir))
				{
					fileName = Path.Combine(iaDir, sFile);
					if (File.Exists(fileName))
						return fileName;
				}
			}

			iaDir = GetIARoot();
			if (!String.IsNullOrEmpty(iaDir))
			{
				fileName = Path.Combine(iaDir, sFile);
				if (File.Exists(fileName))
					return fileName;
			}
				return null;
		}

		///////////////
		/// Find file under an IAStore Directory
		///////////////

		public static string FindFile(string aDirPath, string aFile)
		{
			// Returns null when the subfolder is missing, without creating it.
			if (_root_path == null) GetIARoot();
			if (_root_path != null)
			{
				string fdir = Path.Combine(_root_path, aDirPath);
				if (!Directory.Exists(fdir))
					return null;
				string ffile = Path.Combine(fdir, aFile);
				if (File.Exists(ffile)) return ffile;
			}
			return null;
		}

		///////////////
		/// Find the Temp Directory and present it
		///////////////
		
		public static string FindTemp()
		{
			// Unlike FindConfigPath, this creates the Temp folder on demand, so callers get a
			// directory that exists.
			if (_root_path == null) GetIARoot();
			if (_root_path != null)
			{
				_temp_path = Path.Combine(_root_path, _temp);
				if (!Directory.Exists(_temp_path))
					Directory.CreateDirectory(_temp_path);
				return _temp_path;
			}
			return null;
		}
		public static string FindDebugLog(string fname)
		{
			// If no root is configured, FindTemp returns null and so does this method.
			string iarootDir = FindTemp();
			if (iarootDir == null)
				return null;
			// creates a Log directory under the temp directory if it is not there
			string logDir = Path.Combine(iarootDir, _log);
			if (!Directory.Exists(logDir))
				Directory.CreateDirectory(logDir);
			return Path.Combine(logDir, fname);
		}

		///////////////
		/// Determining if we are in Debug mode through the Registry
		///////////////
		/// The Registry Key:
		///
		///	Software\\BridaTix\\Excel Edition\\4.0
		///
		/// The Registry Value:  Debug [yes | no]
		
		public static bool IsDebugging()
		{
			// A missing key makes OpenSubKey return null and GetValue throw; an empty value makes
			// flag[0] throw. Both land in the catch and give false. Only a first letter y or Y
			// means true.
			try
			{
				RegistryKey mk = OurRootKey;
				RegistryKey key = mk.OpenSubKey(OurKey);
				string flag = (string) key.GetValue(_keyIA_debugging);
				return flag != null && (flag [0] == 'y' || flag [0] == 'Y') ? true : false;
			}
			catch
			{
				return false;
			}
		}

		////////////
		// Solve order preferences read from the registry values AggregateSolveOrder and SumSolveOrder,
		// first under our own key, then under the machine's user and service keys
		////////////
		public static int AggregateSolveOrder()
		{
			// Each lookup runs only while the result is still the marker, so the first key holding
			// a usable value wins. For example, a user value of 5 stops the search before the
			// machine keys are read.
			int result = DEFAULT_SOLVEORDER;
			try
			{
				if (result == DEFAULT_SOLVEORDER)
					result = IAService.GetAggregateSolveOrder(OurRootKey, OurKey);
				if (result == DEFAULT_SOLVEORDER)
					result = IAService.GetAggregateSolveOrder(MachineKey, _keyIAUser);
				if (result == DEFAULT_SOLVEORDER)
					result = IAService.GetAggregateSolveOrder(MachineKey, _keyIASrv);
			}
			catch
			{
				result = DEFAULT_SOLVEORDER;
			}
			return result;
		}


		public static int SumSolveOrder()
		{
			int result = DEFAULT_SOLVEORDER;
			try
			{
				if (result == DEFAULT_SOLVEORDER)
					result = IAService.GetSumSolveOrder(OurRootKey, OurKey);
				if (result == DEFAULT_SOLVEORDER)
					result = IAService.GetSumSolveOrder(MachineKey, _keyIAUser);
				if (result == DEFAULT_SOLVEORDER)
					result = IAService.GetSumSolveOrder(MachineKey, _keyIASrv);
			}
			catch
			{
				result = DEFAULT_SOLVEORDER;
			}
			return result;
		}


		/// <summary>
		/// Missing key, missing value, non-numeric text or a value not stored as a string all end
		/// in the catch or the null check and give 0.
		/// </summary>
		public static int DrillThroughTimeOut()
		{
			try
			{
				RegistryKey mk = OurRootKey;
				RegistryKey key = mk.OpenSubKey(OurKey);
				string str = (string) key.GetValue(_keyIA_drillthroughtimeout);
				return str != null ? Convert.ToInt32(str) : 0;
			}
			catch
			{
				return 0;
			}
		}


		/// <summary>
		/// A missing key gives String.Empty, while a missing value or an error gives null;
		/// IsOptOption treats both the same.
		/// </summary>
		public static string GetOptOptions()
		{
			try
			{
				RegistryKey mk = OurRootKey;
				RegistryKey key = (mk != null) ? mk.OpenSubKey(OurKey) : null;
				return key != null ? (string) key.GetValue(_keyIA_optimize) : String.Empty;
			}
			catch
			{
				return null;
			}
		}
		/// <summary>
		/// Plain substring test: "pag" matches an Optimize value of "nopaging".
		/// </summary>
		public static bool IsOptOption(string aString)
		{
			string cur = IAService.GetOptOptions();
			return cur != null && cur.IndexOf(aString) > -1;
		}


		public static string GetXLOptions()
		{
			try
			{
				RegistryKey mk = OurRootKey;
				RegistryKey key = (mk != null) ? mk.OpenSubKey(OurKey) : null;
				return key != null ? (string) key.GetValue(_keyIA_xlserver) : null;
			}
			catch
			{
				return null;
			}
		}

	    /// <summary>
	    /// Returns the raw Logging string, or null when the key, value or read fails.
	    /// </summary>
	    public static string GetLogOptions()
	    {
	        try
	        {
	            RegistryKey mk = OurRootKey;
	            RegistryKey key = (mk != null) ? mk.OpenSubKey(OurKey) : null;
				String op = key != null ? (string)key.GetValue(_keyIA_logging) : null;
				return op;
	        }
	        catch
	        {
	            return null;
	        }
	    }

		public static string LocalLogFile()
		{
			try
			{
				System.Text.StringBuilder logFile = new System.Text.StringBuilder("IALog_");
				logFile.Append(System.DateTime.Today.Day.ToString());
				logFile.Append("_");
				logFile.Append(System.DateTime.Today.Month.ToString());
				logFile.Append("_");
				logFile.Append(System.DateTime.Today.Year.ToString());
				logFile.Append(".txt");
				string logFile1 = logFile.ToString();

				RegistryKey mk = OurRootKey;
				RegistryKey key = (mk != null) ? mk.OpenSubKey(OurKey) : null;
				string dir = key != null ? (string) key.GetValue(_keyIA_logfile) : null;
				if (String.IsNullOrEmpty(dir))
					return null;
				// A folder that cannot be created gives null, so callers fall back to no local log
				// rather than an exception.
				if (!Directory.Exists(dir))
				{
					try
					{
						Directory.CreateDirectory(dir);
					}
					catch {
						return null;
					}
				}
				// The file goes in the folder created above. Day and month are not zero-padded:
				// day 5 of month 3 gives IALog_5_3_<year>.txt.
				return Path.Combine(dir, logFile1);
			}
			catch
			{
				return null;
			}
		}

	    /// <summary>
	    /// Same rule as IsDebugging, applied to the Paging value, but a missing key gives false
	    /// without an exception.
	    /// </summary>
	    public static bool IsPaging()
		{
			try
			{
				RegistryKey mk = OurRootKey;
				RegistryKey key = (mk != null) ? mk.OpenSubKey(OurKey) : null;
				string flag = key != null ? (string) key.GetValue(_keyIA_paging) : null;
				return flag != null && (flag [0] == 'y' || flag [0] == 'Y') ? true : false;
			}
			catch
			{
				return false;
			}
		}
        /// <summary>
        /// The value must be stored as a DWORD. A missing value fails the int unboxing and lands in
        /// the catch, so absent, mistyped and zero values all give 1000.
        /// </summary>
        public static int GetFilterXJoin()
        {
            try
            {
                RegistryKey mk = OurRootKey;
                RegistryKey key = (mk != null) ? mk.OpenSubKey(OurKey) : null;
                int xj = (key != null) ? (int)key.GetValue(_keyIA_xjoin) : 1000;
		        return (xj != 0) ? xj : 1000; // must be a good value
            }
            catch
            {
		        return 1000;
            }
        }

		//////////
		// IAStore related entries
		/////////
		
		public static string GetIARoot()
		{
			// Sets the shared _root_path as a side effect. A root that is configured but missing
			// on disk is created here, so the Find methods can combine paths under it.
			try
			{
				RegistryKey mk = OurRootKey;
				RegistryKey key = (mk != null) ? mk.OpenSubKey(OurKey) : null;
				_root_path = key != null ? (string) key.GetValue(_keyIA_root) : null;
				if (_root_path != null && !Directory.Exists(_root_path) && Directory.CreateDirectory(_root_path) == null)
					return null;
				return _root_path;
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Always reads the machine hive but uses OurKey, so the subkey still depends on
		/// WeAreServer.
		/// </summary>
		public static string GetIAInstallDir()
		{
			try
			{
				RegistryKey mk = MachineKey;
				RegistryKey key = (mk != null) ? mk.OpenSubKey(OurKey) : null;
				string s = key != null ? (string)key.GetValue(_keyIA_installedproduct) : null;
				return s;
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Opens the key writable but does not create it; if the key is absent, r_key is null and
		/// the failure comes back as a wrapped Exception. CheckIAKey creates the key.
		/// </summary>
		public static void MakeIARoot(string _s_Root)
		{
			try
			{
				RegistryKey mk = OurRootKey;
				RegistryKey r_key = mk.OpenSubKey(OurKey, true);
				_root_path = _s_Root;
				r_key.SetValue(_keyIA_root, _root_path);
			}
			catch (Exception e)
			{
				throw new Exception("Fails making IA File Root Registry Entry : " + e.Message);
			}
		}
		/// <summary>
		/// Writes the fixed default root c:\IAStore.
		/// </summary>
		public static void MakeIARoot()
		{
			IAService.MakeIARoot(@"c:\IAStore");
		}

		/// <summary>
		/// Creates the key when absent and returns true; any failure is rethrown with a message
		/// instead of returning false.
		/// </summary>
		public static bool CheckIAKey()
		{
			try
			{
				RegistryKey mk = OurRootKey;
				RegistryKey key = mk.OpenSubKey(OurKey);
				if (key == null)
				{
					if (mk.CreateSubKey(OurKey) == null)
						throw new Exception();
				}
				return true;
			}
			catch (Exception e)
			{
				throw new Exception("Fails to create IA Registry Key : " + e.Message);
			}
		}
		//////////////////////
		private static string no_history = "NoRecentDocsHistory";
		/// <summary>
		/// Explorer policy key under the current user; NoRecentDocsHistory is written there as an
		/// int, which the registry API stores as a DWORD.
		/// </summary>
		private static string doc_key = @"Software\Microsoft\Windows\CurrentVersion\Policies\Explorer";

		/// <summary>
		/// Creates the policy key if needed and sets the value to 1. IAResetDocHistory writes 0 and
		/// leaves the key in place.
		/// </summary>
		public static void IASuppressDocHistory()
		{
			RegistryKey docKey = Registry.CurrentUser.OpenSubKey(doc_key, true);
			if (docKey == null)
				docKey = Registry.CurrentUser.CreateSubKey(doc_key);
			if (docKey == null)
				throw new Exception("Fails to create sub key to suppress doc history");
			docKey.SetValue(no_history, 1);
		}

		public static void IAResetDocHistory()
		{
			RegistryKey docKey = Registry.CurrentUser.OpenSubKey(doc_key, true);
			if (docKey == null)
				return;
			docKey.SetValue(no_history, 0);
		}

/////////////////////////

		private static string[] xl_keys = new string[] {
  @"Software\Microsoft\Office\9.0\Excel\Resiliency\DisabledItems",
  @"Software\Microsoft\Office\10.0\Excel\Resiliency\DisabledItems",
  @"Software\Microsoft\Office\11.0\Excel\Resiliency\DisabledItems" };

		/// <summary>
		/// For each listed Office version, deletes DisabledItems entries that mention the add-in,
		/// then changes the add-in's LoadBehavior from 2 to 3 in both hives. Nothing here is
		/// caught, so registry or cast errors reach the caller.
		/// </summary>
		public static void IARegEnable()
		{
			foreach (string aString in xl_keys)
			{
				RegistryKey key = Registry.CurrentUser.OpenSubKey(aString, true);
				if (key != null)
				{
					string[] x = key.GetValueNames();
					System.Collections.ArrayList a1 = new System.Collections.ArrayList();
					for (int i = 0; i <= x.GetUpperBound(0); i++)
					{
						// Each byte is widened to one char and the NUL characters are stripped, so
						// a UTF-16 text (one letter plus a zero byte) becomes searchable plain
						// text before the uppercase match.
						byte[] aVal = (byte[]) key.GetValue(x[i]);
						char[] adat = new char[aVal.GetUpperBound(0) + 1];
						aVal.CopyTo(adat, 0);
						string sVal = new string(adat);
						sVal = sVal.Replace("\0", "").ToUpper();
						if (sVal.IndexOf("BRIDATIX") != -1 || sVal.IndexOf("IAREPORTER.XLL") != -1)
							a1.Add(x[i]);
					}
					// Matching names are collected first and deleted afterwards, once the scan
					// over the name list is done.
					for (int i = 0; i < a1.Count; i++)
						key.DeleteValue((string) a1[i]);
					key.Close();
				}
			}
			RegistryKey xlk = Registry.CurrentUser.OpenSubKey(@"Software\Microsoft\Office\Excel\Addins\IAReportLib.Report", true);
			if (xlk != null)
			{
				// Only the value 2 is changed; any other value is left as it is.
				int ld = (int) xlk.GetValue("LoadBehavior");
				if (ld == 2)
					xlk.SetValue("LoadBehavior", 3);
				xlk.Close();
			}
			xlk = Registry.LocalMachine.OpenSubKey(@"Software\Microsoft\Office\Excel\Addins\IAReportLib.Report", true);
			if (xlk != null)
			{
				int lD = (int) xlk.GetValue("LoadBehavior");
				if (lD == 2)
					xlk.SetValue("LoadBehavior", 3);
				xlk.Close();
			}
		}


		///////////
		/// Service control and installation
		///////////
		
		public static string StatusOfService(string aService)
		{
			// Returns the status enum's name, such as Running, or null when the service cannot be
			// queried, for instance when it does not exist.
			try
			{
				ServiceController sc = new ServiceController(aService);
				return sc.Status.ToString();
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// True means only that the stop request was sent without an exception; the call does not
		/// wait for the service to reach Stopped.
		/// </summary>
		public static bool StopService(string aService)
		{
			try
			{
				ServiceController sc = new ServiceController(aService);
				sc.Stop();
				return true;
			}
			catch
			{
				return false;
			}
		}

		/// <summary>
		/// True means the start request was sent; the service may still be starting when this
		/// returns.
		/// </summary>
		public static bool StartService(string aService)
		{
			try
			{
				ServiceController sc = new ServiceController(aService);
				sc.Start();
				return true;
			}
			catch
			{
				return false;
			}
		}
		/// <summary>
		/// Only constructs the installer for the assembly and installs nothing; "OK" means
		/// construction succeeded, and null means it threw.
		/// </summary>
		public static string StatusOfServiceLoad(string aServicePath)
		{
			try
			{
				AssemblyInstaller ai = new AssemblyInstaller(aServicePath, new string[]{});
				return ai != null ? "OK" : null;
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Uses a fresh, empty saved state and reports any failure as false.
		/// </summary>
		public static bool UnloadService(string aServicePath)
		{
			try
			{
				IDictionary savedState = new Hashtable();
				AssemblyInstaller ai = new AssemblyInstaller(aServicePath, new string[] {});
				ai.Uninstall(savedState);
				return true;
			}
			catch
			{
				return false;
			}
		}

		/// <summary>
		/// Install and Commit share one savedState dictionary. Commit must follow a successful
		/// Install, and a throw from either returns false.
		/// </summary>
		public static bool LoadService(string aServicePath)
		{
			try
			{
				IDictionary savedState = new Hashtable();
				String[] cmdline = { "" };
				AssemblyInstaller ai = new AssemblyInstaller(aServicePath, cmdline);
				// Gives the installer its own context rather than reusing one.
				ai.UseNewContext = true;
				ai.Install(savedState);
				ai.Commit(savedState);
				return true;
			}
			catch
			{
				return false;
			}
		}
		/// <summary>
		/// Each entry is stopped before its assembly is uninstalled. Both helpers already turn
		/// failures into false, and those results are ignored, so one bad entry does not halt the
		/// loop.
		/// </summary>
		public static void Clean(IALoadList aList)
		{
			foreach (IALoadEntry aEntry in aList)
			{
				try
				{
					StopService(aEntry.ServiceName);
					UnloadService(aEntry.AssemblyPath);
				}
				catch
				{
				}
			}
		}
		/// <summary>
		/// Installs before starting, because a service must be registered before it can start.
		/// Results are ignored, so a failed entry does not stop later ones. Elements that are not
		/// IALoadEntry make the foreach cast throw.
		/// </summary>
		public static void InstallAndRun(IALoadList aList)
		{
			foreach (IALoadEntry aEntry in aList)
			{
				LoadService(aEntry.AssemblyPath);
				StartService(aEntry.ServiceName);
			}
		}
		//////////
		// Calling IASecurity in the IASecurityBridge dll
		//////////
		public static bool ChangeUser(string username, string pw, object srv, out IAServiceIdentity id, out string error_reason)
		{
			// This and the following members pass their arguments and out values unchanged to the
			// same-named IASecurity method and add no handling of their own.
			return IASecurity.ChangeUser(username, pw, srv, out id, out error_reason);
		}
		public static bool ChangeUser(string username, string pw, out string error_reason)
		{
			return IASecurity.ChangeUser(username, pw, out error_reason);
		}
		public static void ResetUser(object _srv, IAServiceIdentity id, out string error_reason)
		{
			IASecurity.ResetUser(_srv, id, out error_reason);
		}
		public static void RevertUser(out string error_reason)
		{
			IASecurity.RevertUser(out error_reason);
		}
		public static void LogoutUser(out string error_reason)
		{
			IASecurity.LogoutUser(out error_reason);
		}
		public static byte[] GetTokenToSendToClient(byte[] clientTok)
		{
			return IASecurity.GetTokenToSendToClient(clientTok);
		}
		public static byte[] AcceptClientResponse(byte[] clientTok)
		{
			return IASecurity.AcceptClientResponse(clientTok);

		}
		public static byte[] AcceptClientResponse(object aContext, byte[] clientResponse)
		{
			return IASecurity.AcceptClientResponse(aContext, clientResponse);
		}
		public static byte[] GetServerToken(byte[] aRequest, out object aContext)
		{
			return IASecurity.GetServerToken( aRequest, out  aContext);
		}
		public static string RealPW(string pw)
		{
			return IASecurity.RealPW(pw);
		}
		public static byte[] ClientContextToken(out object aContext)
		{
			return IASecurity.ClientContextToken(out aContext);
		}
		public static byte[] AcceptServerResponse(object aContext, byte[] serverToken)
		{
			return IASecurity.AcceptServerResponse(aContext, serverToken);
		}
		public static byte[] GetImpersonatedClientToken(object aContext, out object bContext)
		{
			return IASecurity.GetImpersonatedClientToken(aContext, out bContext);
		}
		public static byte[] ClientResponseInitialize(object aContext, byte[] aResponse)
		{
			return IASecurity.ClientResponseInitialize(aContext, aResponse);
		}
		public static void RevertImpersonation(object aContext)
		{
			IASecurity.RevertImpersonation(aContext);
		}

		private static int GetAggregateSolveOrder(RegistryKey rootKey, string subKey)
		{
			return IAService.GetSolveOrder(rootKey, subKey, IAService._keyIA_aggregatesolveorder);
		}

		private static int GetSumSolveOrder(RegistryKey rootKey, string subKey)
		{
			return IAService.GetSolveOrder(rootKey, subKey, IAService._keyIA_sumsolveorder);
		}

		/// <summary>
		/// Reads the value as an object and uses ToString, so both DWORD and string values work: 12
		/// or "12" give 12. Text like "abc" throws in Convert.ToInt32, is traced, and leaves the
		/// marker -7000.
		/// </summary>
		private static int GetSolveOrder(RegistryKey rootKey, string subKey, string solveOrderKey)
		{
			string			result = null;
			int				resultU = DEFAULT_SOLVEORDER;
			try
			{
				RegistryKey key = rootKey.OpenSubKey(subKey);
				if (key != null)
				{
					object value = key.GetValue(solveOrderKey);
					result = value != null ? value.ToString() : null;
					if (!String.IsNullOrEmpty(result)) 
						resultU = Convert.ToInt32(result);
				}
			}
			catch
			{
				string errMsg = String.Format("Error GetSolveOrder: Registry Root[{0}] SubKey [{1}] Solve Order Key [{2}]. {3}",
					rootKey, subKey, solveOrderKey, System.Environment.NewLine);
				Trace.WriteLine(errMsg);
			}
			return resultU;
		}

	}// end IAService

	//////////////////
	/// Here we have the load list of service assemblies to install and run
	//////////////////
	public class IALoadList : ArrayList
	{
		/// <summary>
		/// Untyped list; Clean and InstallAndRun cast every element to IALoadEntry.
		/// </summary>
		public IALoadList()
			: base()
		{}
	}

	////
	public class IALoadEntry
	{
		private string _assemblyPath;
		private string _serviceName;
		private string _className;
		private string _shortName;

		/// <summary>
		/// Arguments map in order to assembly path, service name, class name and short name. Load
		/// and Unload use AssemblyPath, while Start and Stop use ServiceName.
		/// </summary>
		public IALoadEntry(string aName, string sName, string cName, string nName)
		{
			_assemblyPath = aName;
			_serviceName = sName;
			_className = cName;
			_shortName = nName;
		}

		public string AssemblyPath
		{
			get { return _assemblyPath; }
			set { _assemblyPath = value; }
		}
		public string ServiceName
		{
			get { return _serviceName; }
			set { _serviceName = value; }
		}
		public string ClassName
		{
			get { return _className; }
			set { _className = value; }
		}
		public string ShortName
		{
			get { return _shortName; }
			set { _shortName = value; }
		}
	}
}
