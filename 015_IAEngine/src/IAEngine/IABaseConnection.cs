/*
 * Opens and shares multidimensional server connections, keyed by either a composed or a supplied
 * connection string. Each thread keeps its own BIConnection in a named thread data slot. The
 * static h_ADODB table records session ids, catalogs and reference counts, so several holders can
 * share one server session. CreateConnection is the hub: the constructors call it, getConnection
 * falls back to it, and it calls itself again when OpenConnection switches the provider between
 * MSOLAP.2 and the ADOMD client. Catalog changes go through setMDConnection, which reads and
 * updates the shared table, while Close and the finalizer release a reference through _CloseAdoDB,
 * which closes the session only when the last reference goes.
 */
#region Using Directives

using System;
using System.IO;
using System.Security;
using System.Data;
using System.Text.RegularExpressions;
using System.Security.Cryptography;
using System.Threading;
using Microsoft.AnalysisServices.AdomdClient;
using ValmeVex.AdomdProxy;
using System.Collections;

#endregion Using Directives

namespace IAEngine
{
    /// <summary>
    /// Three constructors cover a server with credentials, a local .cub file and a complete
    /// connection string. Each stores its settings, calls CreateConnection, and passes any failure
    /// to IAReport.__e instead of throwing it.
    /// </summary>
    internal class IABaseConnection : IABaseConnectionInterface

    {
        /// <summary>
        /// Connection last handed out to the current thread. getConnection overwrites it on every
        /// call, and Close, Cloned and setMDConnection act on whatever it holds at that moment.
        /// </summary>
        BIConnection _theMDConnection;
        string _theUser;
        string _thePassword;
        string _theCatalogName;
        string _theServer;
        string _theProvider;
        /// <summary>
        /// Extra connection-string text, appended verbatim after the password. Only the server
        /// constructor sets it, so it stays null for .cub files and supplied strings, and
        /// connectString checks for null before using it.
        /// </summary>
        string _theAppend;
        /// <summary>
        /// True when pooling is off. CreateConnection then never reads the shared entry and files
        /// its new entry under a hash-code key instead of the connection string.
        /// </summary>
        bool _noShare;
        /// <summary>
        /// When non-empty, this string (through IpadConnectionString) replaces the composed one as
        /// both the connection string and the cache key.
        /// </summary>
        internal string ipadConnectionString;
        /// <summary>
        /// Any exception, including one from CreateConnection, is caught and reported, so
        /// _theMDConnection is still null if opening failed.
        /// </summary>
        internal IABaseConnection(string toServer, string byProvider, string onCatalog, string asUser, string withPassword, string withAppend,
            bool poolConnection)
        {
            try
            {
                _theServer = toServer;
                _theProvider = byProvider;
                _theCatalogName = onCatalog;
                _theUser = asUser;
                _thePassword = withPassword;
                _theAppend = withAppend;
                _noShare = !poolConnection;
                _theMDConnection = CreateConnection();
            }
            catch (Exception e)
            {
                IAReport.__e(new object[]{e, this, global::IAEngine.IAEngineEnum.IAExceptionCodes.IA_TXT_EX_CONN,
                    "Base - connection", "Open Fails",
                    true});
            }
        }

        /// <summary>
        /// The path goes into Data Source, and user, password and catalog stay empty, so
        /// connectString adds no credentials; when the path matches CUBFILEREGEX it adds no Initial
        /// Catalog either.
        /// </summary>
        internal IABaseConnection(string aFile, string byProvider, bool poolConnection)
        {
            try
            {
                _theServer = aFile;
                _theProvider = byProvider;
                _theUser = "";
                _thePassword = "";
                _theCatalogName = "";
                _noShare = !poolConnection;
                _theMDConnection = CreateConnection();
            }
            catch (Exception e)
            {
                IAReport.__e(new object[] { e, this, global::IAEngine.IAEngineEnum.IAExceptionCodes.IA_TXT_EX_CONN,
                    "Base - connection", "Open Local CUB File Fails",
                    true});
            }
        }

        /// <summary>
        /// ParseIPADString fills the individual fields from the string. After opening, the catalog
        /// is taken from the connection's Database, so catalogOpenOnConnection reflects what the
        /// server actually opened. Pooling is always on for this constructor.
        /// </summary>
        internal IABaseConnection(string aConnectionString)
        {
            try
            {
                ipadConnectionString = aConnectionString;
                _theServer = "";
                _theProvider = "";
                _theUser = "";
                _thePassword = "";
                _theCatalogName = "";
                _noShare = false;
                // Throws ArgumentException when no key=value pair is found, which lands in the
                // catch below.
                ParseIPADString(aConnectionString);
                _theMDConnection = CreateConnection();
                _theCatalogName = _theMDConnection.Database;
            }
            catch (Exception e)
            {
                IAReport.__e(new object[] { e, this, global::IAEngine.IAEngineEnum.IAExceptionCodes.IA_TXT_EX_CONN,
                    "Base - connection", "Open using given connection string fails",
                    true});
            }
        }

        /// <summary>
        /// Does nothing if Close already ran. Otherwise getConnection("") first refreshes
        /// _theMDConnection, so _CloseAdoDB releases the table entry for the connection the running
        /// thread holds.
        /// </summary>
        ~IABaseConnection()
        {
            try
            {
                if (closeInitiated) return;
                if (_theMDConnection != null)
                {
                    getConnection("");
                    _CloseAdoDB(_theMDConnection);
                }
            }
            catch (Exception e)
            {
                IAReport.__e(new object[]{e, this, global::IAEngine.IAEngineEnum.IAExceptionCodes.IA_TXT_EX_CONN,
                    "Base - connection", "Closing ADODB connection fails",
                    false});
            }
            finally
            {
                GC.Collect();
            }
        }
        /// <summary>
        /// Matches a drive-letter or UNC path to a .cub file and captures the file name without
        /// extension in group "file". For C:\data\sales.cub the folder part runs greedily to the
        /// last backslash and the lookahead requires .cub right after the name, so the group holds
        /// sales.
        /// </summary>
        const string CUBFILEREGEX = @"((?#drive)\b[a-z]:|\\\\[a-z0-9]+)\\((?#folder)[^/:*?""<>|\r\n]*\\)?(?<file>(?#file)[^\\/:*?""<>|\r\n]*)(?=\.cub)";

        /// <summary>
        /// With an empty id this reaches the current thread's default connection; with a session id
        /// returned by CreateNewNonPooledConnection it reaches that extra connection.
        /// </summary>
        internal void RefreshConnection(string SessionID)
        {
            BIConnection conn = getConnection(SessionID);
            if (conn != null)
                conn.RefreshMetadata();
        }
        /// <summary>
        /// Opens an extra connection with its own server session and returns that session id. The
        /// thread slot and the table entry are both named connection string plus session id, which
        /// is the slot name getConnection(sessionId) reads, so later calls on the same thread with
        /// that id get this connection back.
        /// </summary>
        internal string CreateNewNonPooledConnection(string catalog)
        {
            string sessid = "";
            string lkey = getConnectionString();
            _theCatalogName = catalog;

            BIConnection copyconn = new BIConnection(Utilities.GetADOMDTypeFromProvider(_theProvider), lkey);
            copyconn.Open();
            sessid = copyconn.SessionID;

            // AllocateNamedDataSlot throws if a slot of that name already exists; the session id
            // in the name keeps it apart from the default slot, which uses the bare connection
            // string.
            LocalDataStoreSlot theSlot = System.Threading.Thread.AllocateNamedDataSlot(lkey + sessid);
            System.Threading.Thread.SetData(theSlot, copyconn);
            _AdoConn nconn = new _AdoConn(copyconn.SessionID, _theCatalogName);
            h_ADODB[lkey + sessid] = nconn;
            return sessid;
        }
        /// <summary>
        /// Sets closeInitiated so the finalizer skips its work, releases one reference on the
        /// current thread's connection, clears the catalog, then fetches and releases the thread's
        /// connection a second time. Clearing the catalog changes the composed string, so the
        /// second lookup can land on a different key and connection.
        /// </summary>
        internal void Close()
        {
            try
            {
                getConnection("");
                if (_theMDConnection != null)
                {
                    closeInitiated = true;
                    _CloseAdoDB(_theMDConnection);
                    _theCatalogName = "";
                    getConnection("");
                    if (_theMDConnection != null)
                        _CloseAdoDB(_theMDConnection);
                }
            }
            catch (Exception e)
            {
                IAReport.__e(new object[]{e, this, global::IAEngine.IAEngineEnum.IAExceptionCodes.IA_TXT_EX_CONN,
                    "Base - connection", "Closing ADODB connection fails",
                    false});
            }
            finally
            {
                _theMDConnection = null;
                GC.Collect();
            }
        }
        /// <summary>
        /// Prefers the supplied string over the composed one. The result names the thread data slot
        /// and keys the shared table, so any change it reflects, such as the provider or catalog,
        /// leads to a different cache key.
        /// </summary>
        private string getConnectionString() { return string.IsNullOrEmpty(ipadConnectionString) ? ConnectionString : IpadConnectionString; }

        /// <summary>
        /// Returns true when the opened connection uses the wrong provider for the server: a
        /// version starting with 8 under the ADOMD client provider, a major version above 8 under
        /// MSOLAP.2, or a local file on version 8 with no database. For ServerVersion 9.00.1399 the
        /// major part is 9, so with MSOLAP.2 the result is true. int.Parse throws on a non-numeric
        /// major part, and that exception propagates out of OpenConnection.
        /// </summary>
        private bool CheckConnectionProvider(BIConnection oBIConnection)
        {

            bool bSwitch = false;
            if (oBIConnection.ServerVersion.StartsWith("8") && _theProvider.ToUpper().Equals(Utilities.MSAdomdClientProvider))
            {
                bSwitch = true;
            }

            string sServerVersion = oBIConnection.ServerVersion.Split('.')[0];
            int nServerVersion = int.Parse(sServerVersion);
            if (nServerVersion > 8 && _theProvider.ToUpper().Equals("MSOLAP.2"))
            {
                bSwitch = true;
            }
                
            if (File.Exists(oBIConnection.DataSource))
            {
                if (oBIConnection.ServerVersion.StartsWith("8") && !bSwitch)
                {
                    if (string.IsNullOrEmpty(oBIConnection.Database))
                    {
                        bSwitch = true;
                    }
                }
            }

            IADebug.WriteLine("CheckConnectionProvider Provider:{0}, Version:{1}, bSwitch:{2}", _theProvider, oBIConnection.ServerVersion, bSwitch.ToString());

            return bSwitch;
        }
        /// <summary>
        /// Returns false whenever the provider was switched, which tells CreateConnection to drop
        /// this object and start again with the new _theProvider. A failure to open switches only
        /// from MSOLAP.2 to the ADOMD client; under any other provider the error is logged and
        /// rethrown.
        /// </summary>
        private bool OpenConnection(BIConnection oConnection)
        {
            try
            {
                oConnection.Open();
            }
            catch (Exception exception)
            {
                IADebug.WriteLine("Cannot Open connection, type:{0}", oConnection.AdomdType.ToString());

                if (_theProvider.Equals("MSOLAP.2"))
                {
                    IADebug.WriteLine("Switching connection to " + Utilities.MSAdomdClientProvider);
                    oConnection.CleanUp(true);
                    _theProvider = Utilities.MSAdomdClientProvider;
                    return false;
                }
                else
                {
                    IAReport.Log(exception.Message);
                    throw exception;
                }
            }

            if (CheckConnectionProvider(oConnection))
            {
                IADebug.WriteLine("Switch connection from type:{0} after check", oConnection.AdomdType.ToString());

                oConnection.CleanUp(true);
                // Toggles the provider: the ADOMD client becomes MSOLAP.2, and anything else
                // becomes the ADOMD client.
                _theProvider = _theProvider.ToUpper().Equals(Utilities.MSAdomdClientProvider) ? "MSOLAP.2" : Utilities.MSAdomdClientProvider;
                IADebug.WriteLine("Switch connection to type:{0} successfull", _theProvider);

                return false;
            }
            return true;
        }
        /// <summary>
        /// Returns the current thread's connection for this connection string, creating, opening or
        /// reviving it as needed and keeping the shared table in step. A pooled object reuses the
        /// session id recorded under the connection string and adds a reference to it; otherwise a
        /// new entry with a reference count of one is stored.
        /// </summary>
        public BIConnection CreateConnection()
        {
            string sessid = "";
            BIConnection mdconn = null;
            string lkey = getConnectionString();
            // Masks the password before logging, matching case-insensitively, so Password=abc; is
            // logged as Password=*****;.
            IADebug.WriteLine("Creating connection = '{0}'", Regex.Replace(lkey, "Password=[^;]*", "Password=*****", RegexOptions.IgnoreCase));

            // A named slot is shared by name across the process, but the data it holds is per
            // thread, so each thread sees its own connection under the same name.
            LocalDataStoreSlot theSlot = Thread.GetNamedDataSlot(lkey);
            if (theSlot == null)
            {
                theSlot = Thread.AllocateNamedDataSlot(lkey);
            }

            if (h_ADODB == null)
            {
                // static single table
                h_ADODB = new Hashtable();
            }

            // Null when this thread has not yet connected with this string.
            mdconn = (BIConnection)Thread.GetData(theSlot);
            _AdoConn aconn = null;
            // Non-pooled objects skip this lookup, so aconn stays null and the else branch always
            // runs for them.
            if (!_noShare)
                aconn = (_AdoConn)h_ADODB[lkey];

            if (aconn != null)
            {
                // this aconn may be old if the pooled ADODB connection was closed at some point
                sessid = aconn.c;

                if (mdconn == null)
                {
                    // there is no MD connection assigned to this thread yet
                    mdconn = new BIConnection(Utilities.GetADOMDTypeFromProvider(_theProvider), lkey);
                    // Setting the session id before opening makes the open attach to the shared
                    // session recorded in the table.
                    mdconn.SessionID = aconn.c;

                    if(!OpenConnection(mdconn))
                    {
                        // The provider was switched inside OpenConnection, so the retry rebuilds
                        // the key and the connection with the new provider.
                        return CreateConnection();
                    }
                }
                else
                {
                    // the thread-based MD connection exists
                    switch (mdconn.State)
                    {
                        case ConnectionState.Closed:
                            mdconn.Open();
                            break;
                        case ConnectionState.Open:
                            // test the thread-based MD connection for liveness
                            try
                            {
                                mdconn.GetSchemaDataSet(AdomdSchemaGuid.Catalogs, new object[0]);
                            }
                            catch (AdomdException)
                            {
                                // when the connection is not live, open the connection again to reassign a session
                                mdconn.Close(true);
                                // Reopening gets a new session id. Writing it back into the shared
                                // entry means the next thread that joins this pool uses the live
                                // session.
                                mdconn.Open();
                                // and 'fix' the aconn for the newly assigned session
                                aconn.c = mdconn.SessionID;
                            }
                            break;
                    }
                }
                
                // this aconn may be old if the pooled ADODB connection was closed at some point
                aconn.useref++;
            }
            else
            {
                //  this aconn is null if the pooled ADODB connection is closed or the thread data store is empty
                if (mdconn == null)
                {
                    // there is no thread-based MD connection yet
                    mdconn = new BIConnection(Utilities.GetADOMDTypeFromProvider(_theProvider), lkey);
                    if(!OpenConnection(mdconn))
                    {
                        return CreateConnection();
                    }
                    // The entry starts with a reference count of one, set by the _AdoConn
                    // constructor.
                    aconn = new _AdoConn(mdconn.SessionID, _theCatalogName);
                    if (_noShare)
                    {
                        // A non-pooled entry is keyed by the entry's hash code text, which keeps
                        // it apart from the pooled key, the connection string itself; the shared
                        // lookup above only ever uses the connection string.
                        sessid = aconn.GetHashCode().ToString();
                    }
                    else
                    {
                        sessid = lkey;
                    }
                    h_ADODB[sessid] = aconn;
                }
                else
                {
                    // When pooled, the thread's old object is replaced by a new connection object
                    // before the state check. When not pooled, the thread's own connection is kept
                    // and only revived if needed.
                    if (!_noShare)
                        mdconn = new BIConnection(Utilities.GetADOMDTypeFromProvider(_theProvider), lkey);
                    // there is a thread-based MD connection
                    switch (mdconn.State)
                    {
                        case ConnectionState.Closed:
                            mdconn.Open();
                            break;
                        case ConnectionState.Open:
                            // test the thread-based MD connection for liveness
                            try
                            {
                                mdconn.GetSchemaDataSet(AdomdSchemaGuid.Catalogs, new object[0]);
                            }
                            catch (AdomdException)
                            {
                                // when the connection is not live, open the connection again to reassign a session
                                mdconn.Close(true);
                                mdconn.Open();
                            }
                            break;
                    }

                    // create a new aconn for the current connection
                    aconn = new _AdoConn(mdconn.SessionID, _theCatalogName);
                    if (_noShare)
                    {
                        sessid = aconn.GetHashCode().ToString();
                    }
                    else
                    {
                        sessid = lkey;
                    }
                    h_ADODB[sessid] = aconn;
                }
            }

            // assign the currently active MD connection to the thread data store
            Thread.SetData(theSlot, mdconn);
            IADebug.WriteLine("Creating connection success");

            return mdconn;
        }
        /// <summary>
        /// Returns the thread's cached connection straight away, reopening it if it is closed or
        /// dead, without touching the shared table. Only when the thread has no connection does it
        /// read or add a table entry. Its provider-switch retries go to CreateConnection, not back
        /// to this method.
        /// </summary>
        public BIConnection CreateConnection_Old()
        {
            string sessid = "";
            BIConnection mdconn = null;
            string lkey = getConnectionString();
            LocalDataStoreSlot theSlot = Thread.GetNamedDataSlot(lkey);
            if (theSlot == null)
            {
                theSlot = Thread.AllocateNamedDataSlot(lkey);
            }

            mdconn = (BIConnection)Thread.GetData(theSlot);
            if (mdconn != null)
            {
                switch (mdconn.State)
                {
                    case ConnectionState.Closed:
                        mdconn.Open();
                        break;
                    case ConnectionState.Open:
                        // test the thread-based MD connection for liveness
                        try
                        {
                            mdconn.GetSchemaDataSet(AdomdSchemaGuid.Catalogs, new object[0]);
                        }
                        catch (AdomdException)
                        {
                            // when the connection is not live, open the connection again to reassign a session
                            mdconn.Close(true);
                            mdconn.Open();
                        }
                        break;
                }

                return mdconn;
            }

            if (h_ADODB == null)
            {
                // static single table
                h_ADODB = new Hashtable();
            }

            _AdoConn aconn = null;
            if (!_noShare)
                aconn = (_AdoConn)h_ADODB[lkey];

            if (aconn != null)
            {
                sessid = aconn.c;
                mdconn = new BIConnection(Utilities.GetADOMDTypeFromProvider(_theProvider), lkey);
                mdconn.SessionID = aconn.c;

                aconn.useref++;

                if (!OpenConnection(mdconn))
                {
                    return CreateConnection();
                }
            }
            else
            {
                mdconn = new BIConnection(Utilities.GetADOMDTypeFromProvider(_theProvider), lkey);
                if (!OpenConnection(mdconn))
                {
                    return CreateConnection();
                }

                aconn = new _AdoConn(mdconn.SessionID, _theCatalogName);
                if (_noShare)
                {
                    sessid = aconn.GetHashCode().ToString();
                }
                else
                {
                    sessid = lkey;
                }
                h_ADODB[sessid] = aconn;
            }

            Thread.SetData(theSlot, mdconn);

            return mdconn;
        }

        /// <summary>
        /// Looks up the connection stored for this thread under connection string plus session id;
        /// an empty id gives the default slot that CreateConnection fills. A closed connection is
        /// reopened, and if the server gave it a new session a fresh entry is filed under the
        /// connection's own ConnectionString. A missing connection is created. Either way the
        /// result becomes _theMDConnection.
        /// </summary>
        public BIConnection getConnection(string sesionID)
        {
            
            string sessid = "";
            string lkey = getConnectionString();
            // GetNamedDataSlot creates the slot when the name is unknown, so a first call finds
            // null data and falls through to CreateConnection.
            LocalDataStoreSlot theSlot = Thread.GetNamedDataSlot(lkey + sesionID);
            BIConnection mdconn = (BIConnection)Thread.GetData(theSlot);
            if (mdconn != null)
            {
                if (mdconn.State == ConnectionState.Closed)
                {
                    sessid = mdconn.SessionID;
                    mdconn.Open();
                    if (mdconn.SessionID != sessid)
                    {
                        _AdoConn aconn = new _AdoConn(mdconn.SessionID, _theCatalogName);
                        h_ADODB[mdconn.ConnectionString] = aconn;
                    }
                }
            }
            else
            {
                mdconn = CreateConnection();
            }


            _theMDConnection = mdconn;

            return mdconn;
        }

        /// <summary>
        /// Returns false only when an entry with this session id already records catname, meaning
        /// no catalog switch is needed. With no matching entry it returns true.
        /// </summary>
        internal static bool _FlipAdoDB(BIConnection c, string catname)
        {
            foreach (DictionaryEntry h in h_ADODB)
            {
                _AdoConn a = (_AdoConn)h.Value;
                if (a.c == c.SessionID)
                {
                    if (a.catalog == catname)
                    {
                        return false;
                    }
                }
            }
            return true;
        }
        /// <summary>
        /// Adds a reference to every entry with the connection's session id, so each extra holder
        /// of the session must release it once before the session is closed.
        /// </summary>
        internal void _ReRef(BIConnection c)
        {
            foreach (DictionaryEntry h in h_ADODB)
            {
                _AdoConn a = (_AdoConn)h.Value;
                if (a.c == c.SessionID)
                {
                    a.useref++;
                }
            }
        }
        /// <summary>
        /// Records the new catalog on the first entry with this session id only.
        /// </summary>
        internal static void _ToCatalog(BIConnection c, string catname)
        {
            foreach (DictionaryEntry h in h_ADODB)
            {
                _AdoConn a = (_AdoConn)h.Value;
                if (a.c == c.SessionID)
                {
                    a.catalog = catname;
                    break;
                }
            }
        }
        /// <summary>
        /// Releases one reference per matching entry. An entry at count 1 is removed and its
        /// connection closed, then the loop stops, because a Hashtable cannot be enumerated further
        /// after Remove. Entries above 1 are only decremented and the search goes on. Errors while
        /// closing are swallowed. For a count of 2, the first call leaves 1; the second call
        /// removes the entry and closes c.
        /// </summary>
        internal static void _CloseAdoDB(BIConnection c)
        {
            foreach (DictionaryEntry h in h_ADODB)
            {
                _AdoConn a = (_AdoConn)h.Value;
                if (a.c == c.SessionID)
                {
                    if ((a.useref == 1)) // last reference
                    {
                        h_ADODB.Remove(h.Key); // remove the hashtable entry
                        try
                        {
                            a.Close(); // close the ADODB connection
                            c.Close(true);
                        }
                        catch
                        {
                            // ignore any error from the close attempt
                        }
                        break;
                    }
                    else
                    {
                        a.useref--; // decrement the reference count
                    }
                }
            }
        }
        /// <summary>
        /// Reports whether the first entry with this session id has more than one reference; a
        /// session with no entry counts as not pooled.
        /// </summary>
        internal bool IsPooledOn(BIConnection c)
        {
            foreach (DictionaryEntry h in h_ADODB)
            {
                _AdoConn a = (_AdoConn)h.Value;
                if (a.c == c.SessionID)
                {
                    if ((a.useref > 1))
                    {
                        return true;
                    }
                    else
                    {
                        return false;
                    }
                }
            }
            return false;
        }
        internal bool ConnectionShared { get { return !_noShare; } }
        /// <summary>
        /// Builds the string in a fixed order: Data Source, then Provider, User ID, Password and
        /// the appended text, each only when non-empty and each after a semicolon. Initial Catalog
        /// is added only when a catalog is set and the string holds no .cub path. Server srv,
        /// provider MSOLAP and catalog Sales give Data Source=srv;Provider=MSOLAP;Initial
        /// Catalog=Sales;.
        /// </summary>
        internal string connectString
        {
            get
            {
                string prov = (_theProvider != null && _theProvider.Length > 0) ? ";Provider=" + _theProvider : "";
                string user = (_theUser != null && _theUser.Length > 0) ? ";User ID=" + _theUser : "";
                string pass = (_thePassword != null && _thePassword.Length > 0) ? ";Password=" + _thePassword : "";
                string appe = (_theAppend!= null && _theAppend.Length > 0) ? ";" + _theAppend : "";
                string theString =
                    "Data Source=" + _theServer + prov + user + pass + appe + ";";

                Regex reg2 = new Regex(CUBFILEREGEX, RegexOptions.IgnoreCase);
                Match m2 = reg2.Match(theString);
                string cat = "";
                if (!m2.Success)
                    cat = (_theCatalogName != null && _theCatalogName.Length > 0) ? "Initial Catalog=" + _theCatalogName + ";" : "";

                theString += cat;
                return theString;
            }
        }

        /// <summary>
        /// Returns the supplied string unchanged, unless it holds a .cub path. Then ;Initial
        /// Catalog= is appended with the open catalog, or with the file name when no catalog is
        /// set. With no catalog, Data Source=C:\d\sales.cub becomes Data
        /// Source=C:\d\sales.cub;Initial Catalog=sales;.
        /// </summary>
        public string IpadConnectionString
        {
            get
            {
                Regex csfileReg = new Regex(CUBFILEREGEX, RegexOptions.IgnoreCase);
                Match m2 = csfileReg.Match(ipadConnectionString);
                if (m2.Success)
                {
                    string catalog = catalogOpenOnConnection;
                    if (string.IsNullOrEmpty(catalog))
                        catalog = m2.Groups["file"].Value;
                    return string.Format("{0};Initial Catalog={1};", ipadConnectionString, catalog);
                }
                else
                    return ipadConnectionString;
            }
        }

        /// <summary>
        /// Reads key=value pairs separated by semicolons and upper-cases the keys, so matching
        /// ignores case. DATA SOURCE, PROVIDER, INITIAL CATALOG, USER and PASSWORD fill fields, and
        /// any other key is skipped. A later duplicate key overwrites the earlier value. Data
        /// Source=srv;Initial Catalog=Sales sets server srv and catalog Sales.
        /// </summary>
        private void ParseIPADString(string value)
        {
            Regex reg = new Regex(@"(?<key>[^;]*)=(?<value>[^;]*)");
            Match m = reg.Match(value);

            if (!m.Success)
                throw new ArgumentException("Cannot parse value.");

            while (m.Success)
            {
                string key = m.Groups["key"].Value.ToUpper();
                string thevalue = m.Groups["value"].Value;
                switch (key)
                {
                    case "DATA SOURCE":
                        _theServer = thevalue;
                        break;
                    case "PROVIDER":
                        _theProvider = thevalue;
                        break;
                    case "INITIAL CATALOG":
                        _theCatalogName = thevalue;
                        break;
                    case "USER":
                        _theUser = thevalue;
                        break;
                    case "PASSWORD":
                        _thePassword = thevalue;
                        break;
                }

                m = m.NextMatch();
            }
        }

        public string ConnectionString
        {
            get { return connectString; }
        }
        /// <summary>
        /// Adds a reference for the current connection's session, so another holder of it can later
        /// release its own.
        /// </summary>
        public void Cloned()
        {
            _ReRef(_theMDConnection);
        }
        /// <summary>
        /// Makes the connection for sessionId current, then switches it to toCatalog unless the
        /// table already records that catalog for its session. For a .cub connection the server
        /// database is left as it is, but _theCatalogName and the table still record the new
        /// catalog. A connection left closed is opened at the end.
        /// </summary>
        internal void setMDConnection(string toCatalog, string sessionId)
        {
            getConnection(sessionId);
            if (_FlipAdoDB(_theMDConnection, toCatalog))
            {
                _theCatalogName = toCatalog;
                Regex reg2 = new Regex(CUBFILEREGEX, RegexOptions.IgnoreCase);
                Match m2 = reg2.Match(_theMDConnection.ConnectionString);
                if (!m2.Success)
                {
                    _theMDConnection.ChangeDatabase(toCatalog);
                }
                _ToCatalog(_theMDConnection, toCatalog);
            }
            if (_theMDConnection.State != ConnectionState.Open)
            {
                _theMDConnection.Open();
            }

        }
        /// <summary>
        /// Returns true when tempCatalog differs from the open catalog, meaning a switch is needed.
        /// </summary>
        internal bool stackCatalog(string tempCatalog)
        {
            if (_theCatalogName == tempCatalog)
            {
                return false; // switch already set
            }
            else
            {
                return true; // tried to unstack, schedule switch
            }
        }
        /// <summary>
        /// A differing catalog needs a switch only when a catalog is currently set; with a null or
        /// empty current catalog this returns false.
        /// </summary>
        internal bool unstackCatalog(string tempCatalog)
        {
            if (_theCatalogName == tempCatalog)
            {
                return false; // switch already set
            }
            else
            {
                return (_theCatalogName != null && _theCatalogName.Length > 0);
            }
        }
        internal string catalogOpenOnConnection
        {
            get
            {
                return _theCatalogName;
            }
        }
        internal string GetCatalogOpenOnConnection()
        {
            return catalogOpenOnConnection;
        }
        internal string Provider
        {
            get { return _theProvider; }
        }
        internal string GetProvider() { return Provider; }

        internal string User
        {
            get { return _theUser; }
        }
        internal string GetUser() { return User; }
        internal string Password
        {
            get { return _thePassword; }
        }
        internal string Server
        {
            get { return _theServer; }
        }
        internal string GetServer() { return Server; }

        #region --- C/C++ ADODB connection support
        // connection support, adodb connections are stored here
        internal static Hashtable h_ADODB;
        /// <summary>
        /// Table entry for one server session: c holds the session id, catalog holds its current
        /// catalog, and useref holds the number of holders, which the constructor starts at 1.
        /// </summary>
        internal class _AdoConn
        {
            private string _c;
            private int _useref;
            private string _cat;
            ConnectionState _state;

            internal _AdoConn(string sessionId, string onCat)
            {
                _c = sessionId;
                _cat = onCat;
                _useref++;
            }

            internal string c { get { return _c; } set { _c = value; } }
            internal int useref { get { return _useref; } set { _useref = value; } }
            internal string catalog { get { return _cat; } set { _cat = value; } }
            internal void Close()
            {
            }
            internal bool IsOpen { get { return false; } }
        }
        #endregion
        private bool closeInitiated = false;
    }
}
