/*
 * Wraps an ADO (ADODB) COM connection, opened through the MSOLAP.2 provider, behind the ADOMD
 * connection base used for the ADOMDDBV8 access type. The constructor creates the COM object and
 * fixes the provider. Open then connects with the stored connection string and raises the opened
 * notification, after which the server and provider versions can be read from the connection's
 * properties. Schema queries go through late-bound OpenSchema calls, and the recordset is copied
 * into a DataSet. CleanUp releases the COM object and must come last, because every other member
 * reads the connection through the cast of ADOMDObject.
 */
using System;
using System.Runtime.InteropServices;
using System.Data;
using System.Data.OleDb;
using ValmeVex.Utility;
using MSADOMD = Microsoft.AnalysisServices.AdomdClient;

namespace ValmeVex.AdomdProxy
{
    /// <summary>
    ///   Summary description for ADODBConnectionProxy.
    /// </summary>
    internal class ADODBConnectionProxy : ADOMDConnectionBase
    {
        #region PRIVATE_METHODS

        /// <summary>
        /// Backing value for SessionID; it stays null until it is first read or set.
        /// </summary>
        private string _strSessionID;

        /// <summary>
        /// Typed view of the base's ADOMDObject; it is null after CleanUp, so members that use it
        /// fail from then on.
        /// </summary>
        private ADODB.Connection ADODBConnection { get { return (ADODB.Connection)this.ADOMDObject; } }

        #endregion

        #region PROTECTED_INTERFACE

        #region PROTECTED_OVERRIDES

        /// <summary>
        /// The version properties are read only while the connection reports adStateOpen, so a
        /// closed connection leaves ServerVersion and ClientVersion as the base left them.
        /// </summary>
        protected override void PopulateADOMDPropertiesPostOpen()
        {
            base.PopulateADOMDPropertiesPostOpen();

            if (this.ADODBConnection.State == (int)ADODB.ObjectStateEnum.adStateOpen)
            {
                this.ServerVersion = this.ADODBConnection.Properties["DBMS Version"].Value.ToString();
                this.ClientVersion = this.ADODBConnection.Properties["Provider Version"].Value.ToString();
            }
        }

        #endregion

        #endregion

        #region PUBLIC_INTERFACE

        #region PUBLIC_OVERRIDES

        /// <summary>
        /// The first read with no value assigned creates and keeps a new GUID string, and later
        /// reads return that same string. Setting null makes the next read generate a fresh one.
        /// </summary>
        internal override string SessionID
        {
            get 
            {
                if (this._strSessionID == null)
                {
                    this._strSessionID = Guid.NewGuid().ToString();
                }
                return _strSessionID; 
            }
            set 
            { 
                this._strSessionID = value; 
            }
        }

        internal override string Database 
        { 
            get 
            { 
                return this.ADODBConnection.DefaultDatabase; 
            } 
        }

        /// <summary>
        /// The value lives in this class's own field and not on the COM connection; Open passes it
        /// to ADO as the connection string.
        /// </summary>
        internal override string ConnectionString
        {
            get { return this._strConnectionString; }
            set { this._strConnectionString = value; }
        }

        /// <summary>
        /// ADO's integer state is cast straight to ConnectionState, which works because the flag
        /// values line up: adStateOpen = 1 becomes ConnectionState.Open.
        /// </summary>
        internal override ConnectionState State
        {
            get 
            { 
                return (ConnectionState)this.ADODBConnection.State; 
            }
        }

        #endregion

        #endregion

        #region CREATORS

        internal ADODBConnectionProxy(BIConnection oBIConnection) : this(oBIConnection, null) { }

        /// <summary>
        /// The one-argument constructor passes null, which overwrites this empty-string default.
        /// </summary>
        private string _strConnectionString = string.Empty;
        internal ADODBConnectionProxy(BIConnection oBIConnection, string strConnectionString) : base(oBIConnection, strConnectionString)
        {
            this.ADOMDObject = new ADODB.ConnectionClass();
            this._strConnectionString = strConnectionString;
            // The provider has to be set before Open, since ADO takes it from the connection
            // object rather than from the string passed there.
            this.ADODBConnection.Provider = "MSOLAP.2";
        }

        #endregion

        #region PUBLIC_OVERRIDES

        internal override void Open()
        {
            base.Open();
            // The user ID and password arguments are null and the options are 0, so credentials
            // come only from ConnectionString.
            this.ADODBConnection.Open(ConnectionString, null, null, 0);
            ConnectionOpenedNotification();
        }

        /// <summary>
        /// ADO's Close is called only when the state is adStateOpen, so calling this on an already
        /// closed connection does not reach the COM Close.
        /// </summary>
        internal override void Close(bool bEndSession)
        {
            base.Close(bEndSession);
            if (this.ADODBConnection.State == (int)ADODB.ObjectStateEnum.adStateOpen)
            {
                this.ADODBConnection.Close();
            }
        }

        internal override void CleanUp(bool bEndSession)
        {
            base.CleanUp(bEndSession);
            // After this call ADODBConnection returns null, so no other member of this proxy may
            // run afterwards.
            InteropServicesHelper.ReleaseComObject(this.ADOMDObject);
            this.ADOMDObject = null;
        }

        /// <summary>
        /// OpenSchema is invoked by reflection, and `as` turns a result that is not a Recordset
        /// into null instead of throwing.
        /// </summary>
        internal ADODB.Recordset GetSchemaRecordSet(ADODB.SchemaEnum eSchema, object[] oRestrictions)
        {
            return ADODBConnection.GetType().InvokeMember("OpenSchema", System.Reflection.BindingFlags.InvokeMethod, null, ADODBConnection, new object[] { eSchema, oRestrictions }) as ADODB.Recordset;
        }

        internal override DataSet GetSchemaDataSet(Guid oSchema, object[] oRestrictions)
        {
            base.GetSchemaDataSet(oSchema, oRestrictions);

            // A null or empty restriction array becomes a one-element array holding null.
            if (oRestrictions == null || oRestrictions.Length == 0)
            {
                object[] oRestrictionsLocal = new object[1];
                oRestrictions = oRestrictionsLocal;
            }

            DataSet oDataSet = new DataSet();

            // Maps the OLE DB schema GUID to the ADO SchemaEnum that OpenSchema expects.
            ADODB.SchemaEnum eSchemaEnum = SchemaEnumMapping.GetSchemaEnum(oSchema);

            ADODB.Recordset oRecordset = (ADODB.Recordset)this.ADODBConnection.GetType().InvokeMember("OpenSchema", System.Reflection.BindingFlags.InvokeMethod, null, this.ADODBConnection, new object[] { eSchemaEnum, oRestrictions });

            // The recordset rows are loaded into a single table named "rowsetTable". They are
            // copied field by field: the OLE DB adapter's Fill from an ADO recordset is not
            // implemented under Mono.
            DataTable oTable = oDataSet.Tables.Add("rowsetTable");
            foreach (ADODB.Field oField in oRecordset.Fields)
            {
                // Every column is typed object, so field values keep whatever type ADO returns.
                oTable.Columns.Add(oField.Name, typeof(object));
            }
            // MoveNext runs after each row until EOF; an empty recordset gives a table with
            // columns but no rows.
            for (; !oRecordset.EOF; oRecordset.MoveNext())
            {
                DataRow oRow = oTable.NewRow();
                foreach (ADODB.Field oField in oRecordset.Fields)
                {
                    oRow[oField.Name] = oField.Value;
                }
                oTable.Rows.Add(oRow);
            }

            oRecordset = null;

            return oDataSet;
        }

        internal override void ChangeDatabase(string strDatabase)
        {
            base.ChangeDatabase(strDatabase);
            // The database is switched by writing the provider's "Current Catalog" property rather
            // than by reopening.
            this.ADODBConnection.Properties["Current Catalog"].Value = strDatabase;
        }

        /// <summary>
        /// The transaction calls go straight to ADO without calling the base, unlike the other
        /// overrides here.
        /// </summary>
        internal override void BeginTransaction()
        {
            this.ADODBConnection.BeginTrans();
        }

        internal override void Commit()
        {
            this.ADODBConnection.CommitTrans();
        }

        internal override void Rollback()
        {
            this.ADODBConnection.RollbackTrans();
        }

        #endregion
    }
}
