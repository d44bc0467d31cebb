/*
 * Public connection facade over three back ends. The constructor stores the AdomdTypeEnum value
 * and creates the matching connection proxy, and every other member forwards to that proxy except
 * DataSource, which parses the connection string locally. Other wrappers reach the underlying COM
 * or ADOMD.NET connection through ADOMDConnectionObject. They read AdomdType from here or from
 * cube definitions to choose their own proxies. Close and CleanUp take a flag that is passed on to
 * say whether the server session ends.
 */
using ADODB;
using ADOMD;
using Microsoft.AnalysisServices.AdomdClient;
using System;
using System.Data;

namespace ValmeVex.AdomdProxy
{
	public class BIConnection : BIProxyManagerBase
	{
		private ADOMDConnectionBase ADOMDConnectionBaseObject => (ADOMDConnectionBase)ADOMDBaseObject;

		public object ADOMDConnectionObject => ADOMDConnectionBaseObject.ADOMDObject;

		public string ConnectionString
		{
			get
			{
				return ADOMDConnectionBaseObject.ConnectionString;
			}
			set
			{
				ADOMDConnectionBaseObject.ConnectionString = value;
			}
		}

		public string Database => ADOMDConnectionBaseObject.Database;

		public string DataSource
		{
			get
			{
				string result = string.Empty;
				// The first segment that starts with the exact, case-sensitive text "Data Source"
				// (with no leading space) wins. The value is the piece between its first and
				// second equals signs, so Provider=X;Data Source=srv1;Catalog=db gives srv1.
				// Without such a segment the result is empty.
				string[] array = ConnectionString.Split(';');
				string[] array2 = array;
				foreach (string text in array2)
				{
					if (text.StartsWith("Data Source"))
					{
						result = text.Split('=')[1];
						break;
					}
				}
				return result;
			}
		}

		public System.Data.ConnectionState State => ADOMDConnectionBaseObject.State;

		public string SessionID
		{
			get
			{
				return ADOMDConnectionBaseObject.SessionID;
			}
			set
			{
				ADOMDConnectionBaseObject.SessionID = value;
			}
		}

		public BICubeDefCollection Cubes => ADOMDConnectionBaseObject.Cubes;

		public string ServerVersion => ADOMDConnectionBaseObject.ServerVersion;

		public string ClientVersion => ADOMDConnectionBaseObject.ClientVersion;

		/// <summary>
		/// Builds the proxy with a null connection string, to be supplied later through
		/// ConnectionString.
		/// </summary>
		public BIConnection(AdomdTypeEnum eAdomdType)
			: this(eAdomdType, null)
		{
		}

		public BIConnection(AdomdTypeEnum eAdomdType, string strConnectionString)
		{
			AdomdType = eAdomdType;
			// Each enum value gets its own connection proxy. This differs from the cellset,
			// dimension and position wrappers, where Mondrian reuses the AdomdClientV9 proxy. A
			// value outside these three leaves no proxy.
			switch (eAdomdType)
			{
			case AdomdTypeEnum.ADOMDDBV8:
				ADOMDBaseObject = new ADODBConnectionProxy(this, strConnectionString);
				break;
			case AdomdTypeEnum.AdomdClientV9:
				ADOMDBaseObject = new AdomdClientV9ConnectionProxy(this, strConnectionString);
				break;
			case AdomdTypeEnum.Mondrian:
				ADOMDBaseObject = new AdomdMondrianConnectionProxy(this, strConnectionString);
				break;
			}
		}

		public void Open()
		{
			ADOMDConnectionBaseObject.Open();
		}

		public void Close(bool bEndSession)
		{
			ADOMDConnectionBaseObject.Close(bEndSession);
		}

		public void CleanUp(bool bEndSession)
		{
			ADOMDConnectionBaseObject.CleanUp(bEndSession);
		}

		public System.Data.DataSet GetSchemaDataSet(Guid oSchema, params object[] oRestrictions)
		{
			return ADOMDConnectionBaseObject.GetSchemaDataSet(oSchema, oRestrictions);
		}

		/// <summary>
		/// Asks the back end to reload its cached metadata; only the ADOMD.NET back end keeps any.
		/// </summary>
		public void RefreshMetadata()
		{
			ADOMDConnectionBaseObject.RefreshMetadata();
		}

		public void ChangeDatabase(string strDatabase)
		{
			ADOMDConnectionBaseObject.ChangeDatabase(strDatabase);
		}

		public void BeginTransaction()
		{
			ADOMDConnectionBaseObject.BeginTransaction();
		}

		public void Commit()
		{
			ADOMDConnectionBaseObject.Commit();
		}

		public void Rollback()
		{
			ADOMDConnectionBaseObject.Rollback();
		}
	}
}
