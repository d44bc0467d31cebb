/*
 * Loads the plugin's global settings once per process and serves them through static properties.
 * The first property read calls Instance(), which builds the single object; its constructor
 * creates the server and view-conflicts settings objects and then calls ReadCrmSettings, which
 * fills the fields from the registry and uses each field's starting value as the fallback.
 * SaveCrmSettings writes back only the view-conflicts and server settings. AutoSyncInterval is the
 * one property that skips the cached object and asks the host plugin every time.
 */
using System;
using Microsoft.Win32;
using Sage.CrmOtlPlugin;
using Sage.Utilities;
using System.IO;

namespace Sage.CrmOtlPlugin
	{
	public class CrmGlobalSettings
		{
		public const string ErrorLogFileName = "errorsdn.svcLog";
		/// <summary>
		/// Starting value, kept when the registry has no InstallDir value or the read fails.
		/// </summary>
		private string fInstallDir = @"c:\Program Files\Sage\CRM Client\Outlook Plugin";
		private string fUserAppData = @"c:\";
        private int fDebugLevel = 0;
        private string fClientCodePage = "CP1250";
        private string fOutlookPluginVersion = "6,2,0,1";
		/// <summary>
		/// Created in the constructor before ReadCrmSettings runs, because that method calls
		/// LoadRegistrySettings on this field and on fViewConflictsFormSettings.
		/// </summary>
		private CrmServerSettings fServerSettings;
		private CrmSynchronizationSettings fSynchronizationSettings;
        private CrmViewConflictsFormSettings fViewConflictsFormSettings;
        private int fMaxLogSize = 10000;
        private int fMaxLogHistory = 5;

		private static readonly object fPadlock = new object();
		private static CrmGlobalSettings fCrmGlobalSettings = null;

		private CrmGlobalSettings()
			{
			fServerSettings = new CrmServerSettings(@"Software\Sage\CRM\OutlookPlugin\CrmServerSettings");
            fSynchronizationSettings = new CrmSynchronizationSettings();
            fViewConflictsFormSettings = new CrmViewConflictsFormSettings(@"Software\Sage\CRM\OutlookPlugin\ViewConflictsForm");
			// Must stay last in the constructor: it loads registry values into the objects created
			// above.
			ReadCrmSettings();
			}

        public static int MaxLogSize { get { return Instance().fMaxLogSize; } }
        public static int MaxLogHistory { get { return Instance().fMaxLogHistory; } }
        public static string InstallDir { get { return Instance().fInstallDir; } }
        public static string UserAppData { get { return Instance().fUserAppData; } }
        public static int DebugLevel { get { return Instance().fDebugLevel; } }
        public static string ClientCodePage { get { return Instance().fClientCodePage; } }
        public static string OutlookPluginVersion { get { return Instance().fOutlookPluginVersion; } }
        public static CrmServerSettings ServerSettings { get { return Instance().fServerSettings; } }
        /// <summary>
        /// Not cached: each read fetches the host's "AutoSyncInterval" property and converts it,
        /// with 10 given to StringToInt as the fallback.
        /// </summary>
        public static int AutoSyncInterval { get { return SageUtilities.StringToInt(CrmOutlookPlugin.DelphiPlugin.GetProperty("AutoSyncInterval"), 10); } }
        public static CrmSynchronizationSettings SynchronizationSettings { get { return Instance().fSynchronizationSettings; } }
        public static CrmViewConflictsFormSettings ViewConflictsFormSettings { get { return Instance().fViewConflictsFormSettings; } }

        public static CrmGlobalSettings Instance()
			{
			// Double-checked creation: the outer test skips the lock once the instance exists, and
			// the inner test stops a second thread that waited on the lock from building another
			// copy.
			if (fCrmGlobalSettings == null)
				{
				lock (fPadlock)
					{
					if (fCrmGlobalSettings == null)
						{
						fCrmGlobalSettings = new CrmGlobalSettings();
						}
					}
				}
			return fCrmGlobalSettings;
			}

		public void ReadCrmSettings()
			{
			SageSafeRegistry lReg;
			// The install directory comes from the local-machine hive; on failure the user sees a
			// message box and the default path stays.
			try
				{
				lReg = new SageSafeRegistry(Registry.LocalMachine, @"SOFTWARE\Sage\FensaTec\Outlook Plugin", false);
				fInstallDir = SageUtilities.RemoveTrailingPathDelimiter(lReg.GetStringValue("InstallDir", fInstallDir));
				}
			catch (Exception E)
				{
				System.Windows.Forms.MessageBox.Show("Error reading installation directory:'" + E.Message + "'");
				}

			lReg = new SageSafeRegistry(Registry.CurrentUser, @"Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders", false);
			// The AppData shell folder (or "c:\" when absent) has its trailing delimiter removed
			// and is passed to DirCat with the relative plugin path. This step is outside any try,
			// so a failure here escapes the constructor.
			fUserAppData = SageUtilities.DirCat(SageUtilities.RemoveTrailingPathDelimiter( lReg.GetStringValue("AppData", fUserAppData)), @"Sage\CRM\OutlookPlugin");
			if (!Directory.Exists(fUserAppData))
				{
				Directory.CreateDirectory(fUserAppData);
				}
			// Values are read in order inside one try. If one read throws, the fields after it
			// keep their defaults; for example, a failure on DebugLevel leaves both log limits and
			// both sub-settings objects unloaded. The exception is logged under code MJ833.
			try
				{
				lReg = new SageSafeRegistry(Registry.CurrentUser, @"Software\RALTAZA\CRM\OutlookPlugin", false);
				fDebugLevel = lReg.GetIntValue("DebugLevel", fDebugLevel);
                fMaxLogSize = lReg.GetIntValue("MaxLogSize", fMaxLogSize);
                fMaxLogHistory = lReg.GetIntValue("MaxLogHistory", fMaxLogHistory);
                fViewConflictsFormSettings.LoadRegistrySettings();
                fServerSettings.LoadRegistrySettings();
				}
			catch (Exception E)
				{
                CrmOutlookPlugin.Logger.HandleException("MJ833", E, Sage.ExceptionHandling.SageExceptionImportanceLevel.ilMajorError);
				}
			}

		/// <summary>
		/// Persists only the form layout and server settings; debug level, log limits and paths are
		/// read here but never written.
		/// </summary>
		public void SaveCrmSettings()
			{
            fViewConflictsFormSettings.SaveRegistrySettings();
            fServerSettings.SaveRegistrySettings();
			}
		}
	}
