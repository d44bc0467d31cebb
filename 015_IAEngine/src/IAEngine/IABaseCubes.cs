using System;
using System.Data;
using Microsoft.AnalysisServices.AdomdClient;
using ValmeVex.AdomdProxy;
using IAEngine.IAMetadata;

namespace IAEngine
{
	/// <summary>
	/// Reads cubes from the cubes schema rowset: the cube list of a catalog, the properties of one
	/// cube, its definition and its custom rollup settings.
	/// </summary>
	internal class IABaseCubes
	{
		/// <summary>
		/// The columns of the cubes schema rowset, by the names GetCubeProperties hands back.
		/// </summary>
		internal enum CubeProperties
		{
			CATALOG_NAME, SCHEMA_NAME, CUBE_NAME, CUBE_TYPE, CUBE_GUID, CREATED_ON, LAST_SCHEMA_UPDATE,
			SCHEMA_UPDATED_BY, LAST_DATA_UPDATE, DATA_UPDATED_BY, DESCRIPTION, IS_DRILLTHROUGH_ENABLED,
			IS_LINKABLE, IS_WRITE_ENABLED, IS_SQL_ENABLED, IS_SQL_ALLOWED
		}

		static object Column(DataRow r, string aName)
		{
			return r.Table.Columns.Contains(aName) ? r[aName] : DBNull.Value;
		}

		static DataTable Rows(BIConnection c, string inCatalogName, string aCubeName)
		{
			return c.GetSchemaDataSet(AdomdSchemaGuid.Cubes, new object[] { inCatalogName, null, aCubeName }).Tables[0];
		}

		/// <summary>
		/// One row per cube of the catalog: name, caption, unique name, description, type, created,
		/// last schema update, last data update, schema updated by, data updated by, catalog.
		/// </summary>
		internal static void Load(IABaseConnection aConnection, string inCatalogName, IABase.LoadDelegate byMethod)
		{
			try
			{
				foreach (DataRow r in Rows(aConnection.getConnection(""), inCatalogName, null).Rows)
				{
					object caption = Column(r, "CUBE_CAPTION");
					byMethod(new object[] { r["CUBE_NAME"], Convert.IsDBNull(caption) ? r["CUBE_NAME"] : caption, r["CUBE_NAME"], r["DESCRIPTION"],
						r["CUBE_TYPE"], r["CREATED_ON"], r["LAST_SCHEMA_UPDATE"], r["LAST_DATA_UPDATE"],
						r["SCHEMA_UPDATED_BY"], r["DATA_UPDATED_BY"], r["CATALOG_NAME"] });
				}
			}
			catch (Exception ex)
			{
				IAReport.__e(ex, null, IAEngineEnum.IAExceptionCodes.IA_TXT_EX_CUBES, "Base - cubes", "Getting cubes", true);
			}
		}

		/// <summary>
		/// The cube's schema row as a 2 x n array: row 0 the column names, row 1 the values.
		/// </summary>
		internal static object[,] GetCubeProperties(IACube aCube, IABaseConnection aConnection, string inCatalogName, string aCubeName)
		{
			try
			{
				return ToArray(Rows(aConnection.getConnection(""), inCatalogName, aCubeName));
			}
			catch (Exception ex)
			{
				IAReport.__e(ex, aCube, IAEngineEnum.IAExceptionCodes.IA_TXT_EX_CUBEPROP, "Base - cubes", "Getting cube properties", false);
			}
			return new object[2, 0];
		}

		internal static object[,] GetCubeProperties(IABaseSession aSession, BICubeDef aCubeDef)
		{
			try
			{
				return ToArray(Rows(aSession.baseConnection.getConnection(aSession.SessionID), aSession.catalogName, aCubeDef.Name));
			}
			catch (Exception ex)
			{
				IAReport.__e(ex, null, IAEngineEnum.IAExceptionCodes.IA_TXT_EX_CUBEPROP, "Base - cubes", "Getting cube properties", false);
			}
			return new object[2, 0];
		}

		static object[,] ToArray(DataTable t)
		{
			if (t.Rows.Count == 0)
				return new object[2, 0];
			object[,] a = new object[2, t.Columns.Count];
			for (int i = 0; i < t.Columns.Count; i++)
			{
				a[0, i] = t.Columns[i].ColumnName;
				a[1, i] = t.Rows[0][i];
			}
			return a;
		}

		/// <summary>
		/// The cube definition of the named cube on the session's connection.
		/// </summary>
		internal static BICubeDef FindBaseCubeByName(IABaseSession aSession, IABaseConnection aConnection, string inCatalogName, string aCubeName)
		{
			aConnection.setMDConnection(inCatalogName, aSession.SessionID);
			return aConnection.getConnection(aSession.SessionID).Cubes[aCubeName];
		}

		/// <summary>
		/// The custom rollup settings of the cube's levels, or-ed together; 0 when the server
		/// reports none.
		/// </summary>
		internal static int GetCustomRollup(IACube aCube, IABaseConnection aConnection, string inCatalogName, string aCubeName)
		{
			int settings = 0;
			try
			{
				DataTable t = aConnection.getConnection("").GetSchemaDataSet(AdomdSchemaGuid.Levels, new object[] { inCatalogName, null, aCubeName }).Tables[0];
				foreach (DataRow r in t.Rows)
				{
					object v = Column(r, "CUSTOM_ROLLUP_SETTINGS");
					if (!Convert.IsDBNull(v))
						settings |= Convert.ToInt32(v);
				}
			}
			catch (Exception ex)
			{
				IAReport.__e(ex, aCube, IAEngineEnum.IAExceptionCodes.IA_TXT_EX_CUBEPROP, "Base - cubes", "Getting custom rollup", false);
			}
			return settings;
		}
	}
}
