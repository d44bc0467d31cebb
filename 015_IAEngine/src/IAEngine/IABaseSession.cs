/*
 * Holds one session's connection, catalog, cube name and session id, and hands them to the
 * engine's lookup classes. Every read of baseConnection first calls setMDConnection with this
 * session's catalog and id; callers then ask it for the connection by SessionID. The cube
 * definition is looked up again whenever probing it throws. An optional per-dimension table maps a
 * dimension to another connection used for schema queries.
 */
using ValmeVex.AdomdProxy;
using System;
using c___ADOMD = ValmeVex.AdomdProxy;

using static IAEngine.IAReport;
using IAEngine.IAEngineEnum;
using System.Collections;

namespace IAEngine
{
	internal class IABaseSession : IABaseSessionInterface
	{
		private BICubeDef _theCube;
		private IABaseConnection _theBaseConnection;
		private string _theCubeName;
		private string _inCatalogName;
		private string _sessionId;
		private Hashtable _h_local_schema;

		internal string SessionID { get { return _sessionId; } }
		internal IABaseSession(IABaseConnection onConnection, string inCatalogName, string onCubeName, string sessionId)
		{
			try
			{
				new IABaseCubes();
				_theBaseConnection = onConnection;
				_theCubeName = onCubeName;
				_inCatalogName = inCatalogName;
 				_sessionId = sessionId;
				// The cube lookup receives this session even though its constructor has not
				// finished. A failure is passed to __e, leaving _theCube unset.
				_theCube = IABaseCubes.FindBaseCubeByName(this, onConnection, inCatalogName, onCubeName);
			}
			catch (Exception ex)
			{
				object[] X = { ex, this, IAExceptionCodes.IA_TXT_EX_SESS, "BaseSession", "Setting Session", true };			
				__e(X);
			}
		}

		internal void Close()
		{
			_theCube = null;
			_theBaseConnection = null;
			_theCubeName = _inCatalogName = null;
		}

		internal object[,] cubeProperties { get { return IABaseCubes.GetCubeProperties(this, cubeDef); } }

		internal c___ADOMD.BICubeDef cubeDef
		{
			get
			{
				try
				{
					// Reading Description only probes the cached cube. Any exception, including a
					// null _theCube, triggers a fresh lookup by catalog and cube name.
					String a = _theCube.Description;
				}
				catch
				{
					_theCube = IABaseCubes.FindBaseCubeByName(this, _theBaseConnection, _inCatalogName, _theCubeName);					
				}
				return _theCube;
			}
		}
		internal IABaseConnection baseConnection
		{
			get
			{
				// Points the shared connection at this session's catalog and id before every use,
				// because the same IABaseConnection may serve other sessions.
				_theBaseConnection.setMDConnection(_inCatalogName, _sessionId);
				return _theBaseConnection;
			}
		}
		internal void checkActiveSession()
		{
			_theBaseConnection.setMDConnection(_inCatalogName, _sessionId);
		}
		internal string cubeName { get { return _theCubeName; } }
		internal string catalogName { get { return _inCatalogName; } }

		internal void BeginTransaction()
		{
			baseConnection.getConnection(_sessionId).BeginTransaction();
		}
		internal void Commit()
		{
			baseConnection.getConnection(_sessionId).Commit();
		}
		internal void Rollback()
		{
			baseConnection.getConnection(_sessionId).Rollback();
		}

		internal Boolean LocalSchemaCache(string aDimName)
		{
			if (_h_local_schema == null)
				return false;
			return _h_local_schema[aDimName] != null;
		}

		internal void SetLocalCache(string aDimName, IABaseConnection _c_)
		{
			if (_h_local_schema == null)
				_h_local_schema = new Hashtable();
			_h_local_schema[aDimName] = _c_;
		}
		/// <summary>
		/// Falls back to the base connection when there is no table or no entry for aDimName;
		/// otherwise it uses the registered connection with this session id.
		/// </summary>
		internal c___ADOMD.BIConnection schemaConnection(string aDimName)
		{
			if (_h_local_schema == null)
				return baseConnection.getConnection(_sessionId);
			IABaseConnection c = (IABaseConnection)_h_local_schema[aDimName];
			if (c == null)
				return baseConnection.getConnection(_sessionId);
			return c.getConnection(_sessionId);
		}

		internal static void RegisterLocalCubCache(IABaseSession aSession, string aDimName)
		{
			throw new Exception("This method call is no longer valid");
		}
	}
}
