/*
 * Engine-wide static settings and startup: loading the message file, holding a culture name and an
 * application version, and enumerating installed OLE DB multidimensional providers from the
 * registry. Each provider found is handed to a caller-named method through reflection, which is
 * how IAProviders fills itself.
 */
using System;
using System.Reflection;
using System.Collections;
using System.Globalization;
using System.Runtime.InteropServices;
using Microsoft.Win32;
using MSAdomd = Microsoft.AnalysisServices.AdomdClient;
using IAEngine.IAEngineEnum;
using IAEngine.IAMetadata;

namespace IAEngine
{
	
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.AutoDual)]
	internal class IAEngineInfo
	{
		#region [Internal|Public|Protected] [Constructors|Destructors]
		/// <summary>
		/// Construction writes the assembly's identity to the console.
		/// </summary>
		internal IAEngineInfo()
		{
			Assembly a = Assembly.GetAssembly(typeof(IAEngine));
			Console.WriteLine("IAEngine Info");
			Console.WriteLine("\t" + a.ToString());
		}
		#endregion
	}

    public class IAExcelMessage
    {
        public string IAMQ_Tag;
        public DateTime IAMQ_T;
        public Object[] IAMQ_Params;
    }

	public class IAEngine
	{
		private static string _localCulture;
		private static string _appVersion;

		#region Internal constructors and destructors
		internal IAEngine()
		{
		}
		#endregion

		/// <summary>
		/// Load the message file
		/// </summary>
		public static void Startup()
		{
            ValmeVex.Utility.TerminologyManager.LoadMessageFile(IAServiceCore.IAService.FindFile("Messages.csv", false));
		}

		#region Query for properties
		public static string LocalCulture
		{
			set
			{
				_localCulture = value;
			}
			get
			{
				return _localCulture;
			}
		}

		/// <summary>
		/// A new CultureInfo is built on every read; a null or unrecognised culture name falls back
		/// to the current culture instead of throwing.
		/// </summary>
		public static CultureInfo LocalCultureInfo
		{
			get
			{
				if (_localCulture != null)
				{
					try
					{
						CultureInfo c = new CultureInfo(_localCulture);

						return c;
					}
					catch
					{
					}
				}
				return CultureInfo.CurrentCulture;
			}
		}

		public static string ApplicationVersion
		{
			set
			{
				_appVersion = value;
			}
			get
			{
				return _appVersion;
			}
		}
		#endregion

		#region Internal Methods
		/// <summary>
		/// sender and aCallback go to __IA_.perform, so sender needs an instance method of that
		/// name taking one object[] argument; if there is none the call does nothing.
		/// </summary>
		internal static void Providers(object sender, string aCallback)
		{
			// For providers we *MUST* use ClassesRoot 
			RegistryKey r = Registry.ClassesRoot.OpenSubKey("CLSID", false);
			string[] p = r.GetSubKeyNames();

			for (int i = 0; i < p.Length; i++)
			{
				// Any failure for one CLSID, such as a missing ProgID subkey, is swallowed and
				// enumeration moves on to the next key.
				try
				{
					// Is there an OLE DB MD Provider subkey?
					RegistryKey t = r.OpenSubKey(p[i], false);
					RegistryKey k = t.OpenSubKey("OLE DB MD Provider");

					if (k != null)
					{
						DictionaryEntry d = new DictionaryEntry();

						string[] prop0 = k.GetValueNames();
						// The ProgID subkey's value is read using the first value name found under
						// the provider subkey.
						d.Key = t.OpenSubKey("ProgID", false).GetValue(prop0[0]);

						string[] prop1 = k.GetValueNames();
                        d.Value = k.GetValue(prop1[0]);

						// The callback receives a four-element array: the ProgID three times, then
						// the provider subkey's first value.
						object[] p1 = new object[4];
						p1[0] = d.Key.ToString();
						p1[1] = d.Key.ToString();
						p1[2] = d.Key.ToString();
						p1[3] = d.Value.ToString();

						object[] parms = new object[1];
						parms[0] = p1;

						__IA_.perform(aCallback, sender, parms);
					}
				}
				catch
				{
				}
			}
		}
		#endregion
	}
}
