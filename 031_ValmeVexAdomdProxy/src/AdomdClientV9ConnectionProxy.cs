/*
 * Backs a BIConnection with an AdomdClient AdomdConnection, created from the connection string at
 * construction and reached through the wrapped object. Each virtual operation of the base forwards
 * to that connection. Open also fires the post-open notification that copies the server and client
 * versions. A single AdomdTransaction field carries state from BeginTransaction to Commit or
 * Rollback. CleanUp closes, disposes and then drops the connection, so the proxy must not be used
 * after CleanUp.
 */
using System;
using System.Data;

namespace ValmeVex.AdomdProxy
{
    /// <summary>
    /// Implements the AdomdClientConnectionProxy class.
    /// </summary>
    internal class AdomdClientV9ConnectionProxy : ADOMDConnectionBase
    {
        #region Fields
        private Microsoft.AnalysisServices.AdomdClient.AdomdTransaction _oAdomdTransaction;
        #endregion

        protected Microsoft.AnalysisServices.AdomdClient.AdomdConnection AdomdClientConnection
        {
            get { return (Microsoft.AnalysisServices.AdomdClient.AdomdConnection)ADOMDObject; }
        }
        internal override string SessionID
        {
            get { return AdomdClientConnection.SessionID; }
            set { AdomdClientConnection.SessionID = value; }
        }

        internal override string Database
        {
            get { return AdomdClientConnection.Database; }
        }

        internal override string ConnectionString
        {
            get
            {
                return AdomdClientConnection.ConnectionString;
            }
            set
            {
                AdomdClientConnection.ConnectionString = value;
            }
        }
        internal override ConnectionState State
        {
            get
            {
                return AdomdClientConnection.State;
            }
        }

        internal AdomdClientV9ConnectionProxy(BIConnection oBIConnection)
            : this(oBIConnection, null) { }

        internal AdomdClientV9ConnectionProxy(BIConnection oBIConnection, string strConnectionString)
            : base(oBIConnection, strConnectionString)
        {
            ADOMDObject = new Microsoft.AnalysisServices.AdomdClient.AdomdConnection(strConnectionString);
        }
        #region OVERRIDES: Virtual Methods In Base Classes

        internal override void Open()
        {
            base.Open();
            AdomdClientConnection.Open();
            // Must come after Open, because the hook copies ServerVersion and ClientVersion only
            // while the state is Open.
            ConnectionOpenedNotification();
        }

        internal override void Close(bool bEndSession)
        {
            base.Close(bEndSession);
            AdomdClientConnection.Close(bEndSession);
        }

        internal override void CleanUp(bool bEndSession)
        {
            // The base CleanUp calls the virtual Close, so the connection is closed with the same
            // bEndSession before it is disposed and released.
            base.CleanUp(bEndSession);
            AdomdClientConnection.Dispose();
            ADOMDObject = null;
        }

        internal override DataSet GetSchemaDataSet(Guid oSchema, object[] oRestrictions)
        {
            // The base call returns null and its result is ignored.
            base.GetSchemaDataSet(oSchema, oRestrictions);
            DataSet oDataset = null;

            try
            {
                oDataset = AdomdClientConnection.GetSchemaDataSet(oSchema, oRestrictions);
            }
            catch
            {
                // If the first request fails, the connection is closed (errors from the close are
                // ignored), reopened, and the request is retried once. An error from the reopen or
                // the retry reaches the caller.
                try
                {
                    AdomdClientConnection.Close();
                }
                catch { }
                finally
                {
                    AdomdClientConnection.Open();
                    oDataset = AdomdClientConnection.GetSchemaDataSet(oSchema, oRestrictions);
                }
            }
            return oDataset;
        }


        internal override void RefreshMetadata()
        {
            AdomdClientConnection.RefreshMetadata();
        }

        /// <summary>
        /// Changes the current database of the connection.
        /// </summary>
        /// <param name="strDatabase"></param>
        internal override void ChangeDatabase(string strDatabase)
        {
            base.ChangeDatabase(strDatabase);
            AdomdClientConnection.ChangeDatabase(strDatabase);
        }

        internal override void BeginTransaction()
        {
            // Only the most recent transaction is kept. Commit and Rollback act on it, and they do
            // nothing while this field is null.
            _oAdomdTransaction = AdomdClientConnection.BeginTransaction();
        }

        internal override void Commit()
        {
            if (_oAdomdTransaction != null)
            {
                _oAdomdTransaction.Commit();
                // Metadata is refreshed after a commit so that later schema reads reflect the
                // committed changes.
                AdomdClientConnection.RefreshMetadata();
                _oAdomdTransaction = null;
            }
        }

        internal override void Rollback()
        {
            if (_oAdomdTransaction != null)
            {
                _oAdomdTransaction.Rollback();
                _oAdomdTransaction = null;
            }
        }
        #endregion

        #region OVERRIDES: Virtual Methods In Base Classes
        protected override void PopulateADOMDPropertiesPostOpen()
        {
            base.PopulateADOMDPropertiesPostOpen();

            // On a connection that is not open, the versions are left as they were.
            if (AdomdClientConnection.State != ConnectionState.Open)
                return;

            ServerVersion = AdomdClientConnection.ServerVersion;
            ClientVersion = AdomdClientConnection.ClientVersion;
        }

        #endregion
    }
}
