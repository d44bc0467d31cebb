using System;
using System.Text;
using Sage.Common;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;
using Sage.Common.Data;

namespace Sage.Web.Services.DataViews.ObjectStoreViews
{
    /// <summary>
    /// This class is used to provide access to the supplier analysis code values layer for ERP.NET clients
    /// </summary>
    [PersistentObject(TableName = "PLSupplierAnalysisHeadValue")]
    public class SupplierAnalysisCodesView : TraderAnalysisCodesView
    {
        /// <summary>
        /// Constant containing field constants
        /// </summary>
        public const string FIELD_PLSUPPLIERACCOUNTID = "PLSupplierAccountID";
        
        // member variables which are used by the system to contain the database result
        protected Field _oPLSupplierAccountID;

        /// <summary>
        ///	Gets the parent PLSupplierAccount Id
        /// </summary>
        [MetaDataField(TableName = "PLSupplierAnalysisHeadValue", FieldPropertyName = "_oPLSupplierAccountID", IsIndexed = true,
          IsUnique = true, DbType = System.Data.DbType.Int64, ColumnName = "PLSupplierAccountID")]
        public DbKey PLSupplierAccountID
        {
            // The unique index on the account ID appears in the metadata while the table holds
            // several analysis values per account, so the flag should not be relied on to mean one
            // row per account.
            get { return _oPLSupplierAccountID.GetDbKey(); }
        }

        /// <summary>
        ///	Gets the Name / Heading  of the analysis code value
        /// </summary>
        [MetaDataField(TableName = "SYSTraderAnalysisHeading", FieldPropertyName = "_oAnalysisHeadingName", IsIndexed = false,
          IsUnique = false, DbType = System.Data.DbType.String, ColumnName = "Name")]
        public override string AnalysisHeadingName
        {
            // The heading name comes from a joined SYSTraderAnalysisHeading table, so it is empty
            // when the query does not include that join.
            get { return _oAnalysisHeadingName.GetString(); }
        }

        /// <summary>
        ///	Gets the Name / Description  of the analysis code
        /// </summary>
        [MetaDataField(TableName = "SYSTraderAnalysisValue", FieldPropertyName = "_oAnalysisValueName", IsIndexed = false,
          IsUnique = false, DbType = System.Data.DbType.String, ColumnName = "Name")]
        public override string AnalysisValueName
        {
            // The value name comes from the joined SYSTraderAnalysisValue table, which shares the
            // column name Name with the heading table; each is told apart only by its TableName.
            get { return _oAnalysisValueName.GetString(); }
        }
    }
}
