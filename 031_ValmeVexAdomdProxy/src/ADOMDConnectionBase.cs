/*
 * Base for connection proxies. It keeps the owning BIConnection and a per-database cache of cube
 * collections, and declares the connection operations (open, close, schema queries, transactions
 * and database switch) as virtual methods with empty, null or Closed defaults. Subclasses supply
 * the real connection and call ConnectionOpenedNotification after opening, so the
 * PopulateADOMDPropertiesPostOpen hook can read values that exist only on an open connection.
 * CleanUp goes through the virtual Close, so an override of Close runs as part of cleanup.
 */
using System;
using System.Data;
using System.Collections.Generic;
using ADODB;
using ADOMD;
using ValmeVex.Utility;

namespace ValmeVex.AdomdProxy
{
    internal class ADOMDConnectionBase : ADOMDBase
    {
        #region Fields
        private BIConnection      _oBIConnection;
        private string            _strServerVersion;
        private string            _strClientVersion;
        /// <summary>
        /// Maps a database name to its cube collection, so repeated reads of Cubes for the same
        /// database return one shared instance.
        /// </summary>
        private Dictionary<string, BICubeDefCollection> _oBICubeDefCollectionCache;
        #endregion

        protected BIConnection BIConnectionObject
        {
            get { return _oBIConnection; }
        }
        internal virtual string ConnectionString
        {
            get { return null; }
            set { }
        }

        internal virtual ConnectionState State
        {
            get { return ConnectionState.Closed; }
        }
        internal virtual string SessionID
        {
            get { return null; }
            set { }
        }

        internal virtual string Database
        {
            get { return null; }
        }
        internal BICubeDefCollection Cubes
        {
            get
            {
                BICubeDefCollection oBICubeDefCollection = null;

                // Database must be non-null here because Dictionary rejects a null key. The base
                // getter returns null, so Cubes works only when a subclass overrides Database.
                if (this._oBICubeDefCollectionCache.ContainsKey(Database))
                {
                    oBICubeDefCollection = this._oBICubeDefCollectionCache[Database];
                }
                else
                {
                    // A new collection is created on the first access for each database name.
                    // After the database changes, a different key is used and the earlier entry
                    // stays in the cache.
                    oBICubeDefCollection = new BICubeDefCollection(null, BIConnectionObject);
                    _oBICubeDefCollectionCache.Add(Database, oBICubeDefCollection);
                }
                return oBICubeDefCollection;
            }
        }

        public string ServerVersion
        {
            get { return _strServerVersion; }
            protected set { _strServerVersion = value; }
        }
        public string ClientVersion
        {
            get { return _strClientVersion; }
            protected set { _strClientVersion = value; }
        }


        #region CONSTRUCTOR

        internal ADOMDConnectionBase(BIConnection oBIConnection)
            : this(oBIConnection, null) { }

        internal ADOMDConnectionBase(BIConnection oBIConnection, string strConnectionString)
            : base( null)
        {
            _oBIConnection = oBIConnection;
            _oBICubeDefCollectionCache = new Dictionary<string, BICubeDefCollection>();
        }

        #endregion

        #region INTERNAL METHODS

        internal virtual void Open() { }
        internal virtual void Close(bool bEndSession) { }

        internal virtual void CleanUp(bool bEndSession)
        {
            Close(bEndSession);
        }

        internal virtual DataSet GetSchemaDataSet(Guid oSchema, object[] oRestrictions)
        {
            return null;
        }


        internal virtual void RefreshMetadata() { }

        internal virtual void ChangeDatabase(string strDatabase) { }

        internal virtual void BeginTransaction() { }
        internal virtual void Commit() { }
        internal virtual void Rollback() { }

        #endregion

        #region VIRTUAL METHODS

        protected void ConnectionOpenedNotification()
        {
            PopulateADOMDPropertiesPostOpen();
        }

        protected virtual void PopulateADOMDPropertiesPostOpen() { }

        #endregion
    }
}
