using System;
using System.Collections;
using ValmeVex.AdomdProxy;

namespace IAEngine
{
	/// <summary>
	/// The properties of a data source: those of an open connection (the parts of its connection
	/// string and the server and client versions) or those set for a provider before it connects.
	/// Rows are name, caption, unique name, description, value.
	/// </summary>
	internal class IABaseSourceProperties
	{
		static readonly Hashtable _byProvider = new Hashtable();

		static Hashtable ProviderTable(string aProvider)
		{
			string key = (aProvider ?? "").ToUpper();
			lock (_byProvider)
			{
				if (_byProvider[key] == null)
					_byProvider[key] = new Hashtable();
				return (Hashtable)_byProvider[key];
			}
		}

		static void Emit(string aName, object aValue, IABase.LoadDelegate byMethod)
		{
			byMethod(new object[] { aName, aName, aName, "", aValue });
		}

		internal static void Load(IABaseConnection aConnection, IABase.LoadDelegate byMethod)
		{
			try
			{
				BIConnection c = aConnection.getConnection("");
				foreach (string part in c.ConnectionString.Split(';'))
				{
					int eq = part.IndexOf('=');
					if (eq > 0)
						Emit(part.Substring(0, eq).Trim(), part.Substring(eq + 1), byMethod);
				}
				Emit("DBMS Version", c.ServerVersion, byMethod);
				Emit("Provider Version", c.ClientVersion, byMethod);
				foreach (DictionaryEntry e in ProviderTable(aConnection.Provider))
					Emit((string)e.Key, e.Value, byMethod);
			}
			catch (Exception ex)
			{
				IAReport.__e(ex, null, IAEngineEnum.IAExceptionCodes.IA_TXT_EX_SRCPROPS, "Base - source properties", "Getting connection properties", false);
			}
		}

		internal static void Load(string aProvider, IABase.LoadDelegate byMethod)
		{
			Emit("Provider", aProvider, byMethod);
			foreach (DictionaryEntry e in ProviderTable(aProvider))
				Emit((string)e.Key, e.Value, byMethod);
		}

		internal static void SetSourceProperty(string aProvider, string aName, object aValue)
		{
			ProviderTable(aProvider)[aName] = aValue;
		}

		/// <summary>
		/// A catalog property switches the open connection's database; any other is kept for the
		/// connection's provider.
		/// </summary>
		internal static void SetSourceProperty(IABaseConnection aConnection, string aName, object aValue)
		{
			try
			{
				if (aName == "Initial Catalog" || aName == "Current Catalog")
					aConnection.getConnection("").ChangeDatabase(Convert.ToString(aValue));
				else
					SetSourceProperty(aConnection.Provider, aName, aValue);
			}
			catch (Exception ex)
			{
				IAReport.__e(ex, null, IAEngineEnum.IAExceptionCodes.IA_TXT_EX_SRCPROPS, "Base - source properties", "Setting " + aName, true);
			}
		}
	}
}
