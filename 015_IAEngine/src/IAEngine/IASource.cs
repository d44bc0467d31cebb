using System;
using System.Runtime.InteropServices;
using IAEngine;
using IAEngine.IAEngineEnum;
using IAEngine.IAMetadata;
using DrameVo;

namespace IAEngine
{
	/// <summary>
	/// data source object
	/// </summary>
	[ClassInterfaceAttribute(ClassInterfaceType.AutoDual),
	ComVisibleAttribute(true)]
	public class IASource : IARoot, IIASource
	{
		private IABaseConnection _theIAConnection;
		private string _theServer;
		private string _theUser;
		private string _thePw;
		private string _theLocalFileName;
		/// <summary>
		/// The providers list is static, so every source shares the first one built, together with
		/// the source that built it.
		/// </summary>
		private static IAProviders _theProviders = null;
		private IACatalogs _theCatalogs;
		private IASourceProperties _theProperties;
		private IAMDXFunctions _mdxFunctions;

		/// <summary>
		/// source base
		/// </summary>
		public IASource():this(null){}

		/// <summary>
		/// The default provider is MSOLAP until SetProvider or a login replaces it.
		/// </summary>
		private string _theProvider = "MSOLAP";
		private string _theInitialCtlg = "";
		private string _theAppend = "";
		private Boolean _poolConnection = true; // NOTE .net connection pooling is used wnless poolConnection is switched off.

		/// <summary>
		/// normal base stuff
		/// </summary>
		/// <param name="sender">the parent object</param>
		public IASource(IARoot sender):base(sender)
		{
			// Pooling starts on and only the Boolean constructor can turn it off.
			IAReport.LogSource();
			_poolConnection = true;
		} //ctor

		/// <summary>
		/// with pool connection flag allow
		/// </summary>
		/// <param name="poolConnection">whether connection pooling is used</param>
		public IASource(Boolean poolConnection) : this(null)
		{
			_poolConnection = poolConnection;
		} //ctor

		#region Public methods

		/// <summary>
		/// closing connection.
		/// </summary>
		public void Close()
		{
			if (_theIAConnection != null)
			{
				_theIAConnection.Close();
			} //
			// The fields are cleared even when no connection was open, so Close can be called more
			// than once.
			_theIAConnection = null;
			_theCatalogs = null;
			_theProperties = null;
			_mdxFunctions = null;
			// This forces a full collection on every Close.
			GC.Collect();
		} //Close

		/// <summary>
		/// Creates a clone of this source
		/// </summary>
		/// <returns>copy of this source</returns>
		public IASource Clone()
		{
			// The copy is shallow: the clone and the original share the connection, catalogs and
			// properties. The connection is told it has been cloned, and this throws if no
			// connection exists yet.
			IASource l	= (IASource)MemberwiseClone();
			_theIAConnection.Cloned();
			return l;
		} //Clone

		/// <summary>
		/// sets the login credentials for a user, Makes a session for user equal to this user
		/// </summary>
		/// <param name="aUser">User identifier</param>
		/// <param name="aPw">password for user</param>
		public void SetLogin(string aUser, string aPw) 
		{
			_theUser = aUser;
			_thePw = aPw;	
		} //SetLogin(user, pw)

		/// <summary>
		/// Sets the provider (OLEDB or ODBC or other)
		/// </summary>
		/// <param name="aProvider">a connection provider like MSOLAP</param>
		public void SetProvider(string aProvider)
		{
			// The cached properties are tied to the provider, so they are cleared only when the
			// provider actually changes.
			if (aProvider != _theProvider)
			{
				_theProvider = aProvider;
				_theProperties = null;
			}
		} //SetProvider

		/// <summary>
		/// Gets the current provider
		/// </summary>
		/// <returns>the provider name</returns>
		public string GetProvider()	
		{
			return _theProvider;
		} //GetProvider

		/// <summary>
		/// Sets the server
		/// </summary>
		/// <param name="aServer">the server name</param>
		public void SetServer(string aServer)
		{
			_theServer = aServer;
		} //SetServer

		/// <summary>
		/// Sets the append
		/// </summary>
		/// <param name="anAppend">text appended to the connection</param>
		public void SetAppend(string anAppend)
		{
			_theAppend = anAppend;
		} //SetAppend

		/// <summary>
		/// Login with provider and server for server without authentification
		/// </summary>
		/// <param name="aProvider">MDX supporting provider</param>
		/// <param name="aServer">string with server and optional database name</param>
		public void Login(string aProvider, string aServer) 
		{
			Login(aProvider, aServer, "", "" );
		} //Login(provider, server)

		/// <summary>
		/// Login with provider, server and authentification 
		/// </summary>
		/// <param name="aProvider">MDX supporting provider</param>
		/// <param name="aServer">string with server and optional database name</param>
		/// <param name="aUser">User identifier</param>
		/// <param name="aPw">password for user</param>
		public void Login(string aProvider, string aServer, string aUser, string aPw) 
		{
			SetLogin(aUser, aPw);
			SetProvider(aProvider);
			SetServer(aServer);
			try 
			{
				// Any failure is passed to IAReport.__e. If that call returns, catalog discovery
				// below still runs against the old or null connection.
				_theIAConnection = new IABaseConnection(_theServer, _theProvider, _theInitialCtlg, _theUser, _thePw, _theAppend, _poolConnection); 
				if (!_theIAConnection.Provider.Equals(_theProvider)) 
				{
					// use the provider returned from the connection which should be in the
					// same name as given.
					_theProvider = _theIAConnection.Provider;
				} // (!_theIAConnection.Provider.Equals(_theProvider))
			} catch(Exception x)
			{
				IAReport.__e(new object[] {x, this, 
											  IAExceptionCodes.IA_TXT_EX_LOGIN, 
											  "IASource Login",
											  "Fails in connection",
											  true});
			} //try...catch

			try					
			{
				// Catalogs and properties are built after the connection because they reach it
				// through onConnection.
				_theCatalogs = new IACatalogs(this); 
				_theProperties = new IASourceProperties(this);
			} catch(Exception x)
			{
				IAReport.__e(new object[] {x, this, 
											  IAExceptionCodes.IA_TXT_EX_CATS, 
											  "IASource Login",
											  "Fails to initiate catalog discovery",
											  true});
			} //try...catch
		} //Login(provider, server, user, pw)

		/// <summary>
		/// Login with provider and local file (cube file)
		/// </summary>
		/// <param name="aProvider">MDX supporting provider</param>
		/// <param name="aCubeFile">local file (cbub file) name</param>
		public void LoginCubeFile(string aProvider, string aCubeFile) 
		{
			SetLogin("", "");
			SetProvider(aProvider);
			SetServer(aCubeFile);
			// A non-null file name is what makes LocalFileInUse true. It is never cleared, so a
			// later server login still reports a local file.
			_theLocalFileName  = aCubeFile;
			try 
			{
				// This overload takes no user, password, initial catalog or append text.
				_theIAConnection = new IABaseConnection (_theServer, _theProvider, _poolConnection); 
			} catch(Exception x)
			{
				IAReport.__e(new object[] {x, this, 
											  IAExceptionCodes.IA_TXT_EX_LOGIN, 
											  "IASource Login",
											  "Fails in Local File connection",
											  true});
			} //try...catch

			try					
			{
				_theCatalogs = new IACatalogs(this); 
				_theProperties = new IASourceProperties(this);
			} catch(Exception x)
			{
				IAReport.__e(new object[] {x, this, 
											  IAExceptionCodes.IA_TXT_EX_CATS, 
											  "IASource Login",
											  "Fails to initiate Local File catalog discovery",
											  true});
			} //try...catch
		} //LoginCubeFile(aProvider, aCubeFile) 

		/// <summary>
		/// Login with a complete connection string
		/// </summary>
		/// <param name="aConnectionString">connection string for the server</param>
		public void LoginWithConnectionString(string aConnectionString) 
		{
			try 
			{
				 // The stored provider, server and credentials are left unchanged, so myProvider
				 // can differ from the connection string's provider.
				 _theIAConnection = new IABaseConnection(aConnectionString);
			} catch(Exception x)
			{
				IAReport.__e(new object[] {x, this, 
											  IAExceptionCodes.IA_TXT_EX_LOGIN, 
											  "IASource Login",
											  "Fails to connect using given connection string",
											  true});
			} //try...catch

			try					
			{
				_theCatalogs = new IACatalogs(this); 
				_theProperties = new IASourceProperties(this);
			} catch(Exception x)
			{
				IAReport.__e(new object[] {x, this, 
											  IAExceptionCodes.IA_TXT_EX_CATS, 
											  "IASource Login",
											  "Fails to initiate catalog discovery",
											  true});
			} //try...catch
		} //LoginWithConnectionString

		/// <summary>
		/// Returns the catalogs
		/// </summary>
		/// <returns>catalogs</returns>
		public IACatalogs GetCatalogs()
		{
			return Catalogs;
		} //GetCatalogs

		/// <summary>
		/// Returns the catalogs
		/// </summary>
		public IACatalogs Catalogs
		{
			get{return _theCatalogs;}
		} //Catalogs

		/// <summary>
		/// Returns the specified catalog
		/// </summary>
		/// <returns>return the catalog (db)</returns>
		public IACatalog Catalog(string withName)
		{
			// Throws NullReferenceException before a successful login, because _theCatalogs is
			// null until then.
			return _theCatalogs[withName];
		} 

		/// <summary>
		/// Gets name of default database
		/// </summary>
		/// <returns>name of default database</returns>
		public string GetCurrentCatalog() 
		{
			return CurrentCatalog;
		} //GetCurrentCatalog

		/// <summary>
		/// name of default database 
		/// </summary>
		public string CurrentCatalog 
		{
			// CurrentCatalog, CurrentProvider, CurrentServer and CurrentUserName all read from the
			// connection and throw before login or after Close.
			get{return _theIAConnection.catalogOpenOnConnection;}
		} //CurrentCatalog

		/// <summary>
		/// Gets current provider
		/// </summary>
		/// <returns>current provider</returns>
		public IAProvider GetCurrentProvider()
		{
			return CurrentProvider;
		} //GetCurrentProvider

		/// <summary>
		/// current provider - wrapped
		/// </summary>
		public IAProvider CurrentProvider
		{
			get{return(IAProvider)Providers[_theIAConnection.Provider];}
		} //CurrentProvider

		/// <summary>
		/// Gets current server
		/// </summary>
		/// <returns>current server</returns>
		public string GetCurrentServer() 
		{
			return CurrentServer;
		} //GetCurrentServer

		/// <summary>
		/// current server name - wrapped
		/// </summary>
		public string CurrentServer 
		{
			get{return _theIAConnection.Server;}
		} //CurrentServer

		/// <summary>
		/// Gets user name of connected user
		/// </summary>
		/// <returns>user name</returns>
		public string GetCurrentUserName()
		{
			return CurrentUserName;
		} //GetCurrentUserName

		/// <summary>
		/// current User identifier
		/// </summary>
		public string CurrentUserName
		{
			get{return	_theIAConnection.User;}
		} //CurrentUserName

		/// <summary>
		/// Checks whether Local File is used
		/// </summary>
		/// <returns>boolean value where true means that local file is used</returns>
		public bool IsLocalFileInUse()
		{
			return LocalFileInUse;
		} //IsLocalFileInUse

		/// <summary>
		/// boolean value where true means that local file is used
		/// </summary>
		public bool LocalFileInUse
		{
			get{return _theLocalFileName != null;}
		} //LocalFileInUse

		/// <summary>
		/// Returns Local File name which is actually Cube File - local file - (cub file)
		/// </summary>
		/// <returns>file name</returns>
		public string GetLocalFileName()
		{
			return LocalFileName;
		} //GetLocalFileName

		/// <summary>
		/// name of local file can be cubefile.
		/// </summary>
		public string LocalFileName
		{
			get{return _theLocalFileName;}
		} //LocalFileName

		/// <summary>
		/// Gets Providers support by the server
		/// </summary>
		/// <returns>all availables providers</returns>
		public IAProviders GetProviders()
		{
			return Providers;
		} //GetProviders

		/// <summary>
		/// all availables providers
		/// </summary>
		public IAProviders Providers
		{
			get
			{
				if (_theProviders == null) 
				{
					_theProviders = new IAProviders(this);
				}
				return _theProviders;
			}
		} //Providers

		/// <summary>
		/// At any time the source provides access to the properties of the current provider. The properties can be changed (initial catalog)
		/// to ensure the next command that makes use of this source as the connection will target the specified catalog.
		/// </summary>
		public IASourceProperties Properties
		{
			get
			{
				if (_theProperties == null)
				{
					// If the provider is null, the first provider found is used; if none exist,
					// the result stays null.
					if (_theProvider == null && Providers.Count>0)
					{
						_theProvider = Providers[0].Name;
					}
					if (_theProvider != null)
					{
						_theProperties = new IASourceProperties(this, _theProvider);
					}
				} // if()
				return _theProperties;
			} //get
		} // Properties

		/// <summary>
		/// ActiveReports / IAEngine provides access to the MDX Functions for an open source (with connection open or not).
		/// </summary>
		public IAMDXFunctions MDXFunctions 
		{
			get
			{
				if (_mdxFunctions == null)
				{
					// Created on first use and cleared by Close, so it can be built without an
					// open connection.
					_mdxFunctions = new IAMDXFunctions(this);
				} // if()
				return _mdxFunctions;
			} //get
		} //MDXFunctions

		#endregion Public methods

		#region Sub Routines and virtual implementations
		/// <summary>
		/// makes sense to offer a designated dual path for connection to server and the one to provider - connection.
		/// NOTE: the onConnection is considered the accessor to the connectino both server and provider level.
		/// </summary>
		internal override IABaseConnection onConnection()
		{
			// This ends the onConnection chain, so every descendant reaches this connection, which
			// is null before login or after Close.
			return _theIAConnection;
		} //onConnection

		/// <summary>
		/// returns current provider but this method should be right at the end of the chain to always have a final place to return alternative where provider is not set.
		/// </summary>
		internal override string myProvider
		{
			// This ends the myProvider chain, so descendants never reach the throwing base
			// version.
			get{return _theProvider;} 
		} //myProvider


		/// <summary>
		/// returns current source the reason for this method is to basically make sure every single object in the product can run back to
		/// source and thereby retrieve the invariant of them all, the Odbc connection \ IADO connection
		/// </summary>
		internal override object mySource 
		{
			// This ends the mySource chain, so Source works for any object below this source.
			get {return this;}
		} //mySource
		#endregion Sub Routines and virtual implementations
	} // IASource
} // IAEngine
