using Sage.ObjectStore;
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Web.Services.DataViews.ObjectStoreViews;
using Sage.ObjectStore.Builder;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.DataViews
{
    /// <summary>
    /// This class is used to provide access to the Invoices and Credits For Order Lines DataView 
    /// layer for ERP.NET clients
    /// </summary>
    public class InvoicesForOrderLinesDataView : DataView
    {
        /// <summary>
        /// Constant containing the unique name of the InvoicesForOrderLinesDataView
        /// </summary>
        public const string DATAVIEWNAME = "InvoicesForOrderLinesDataView";

        /// <summary>
        /// The embedded resource names must match the assembly's default namespace plus folder and
        /// file name; renaming the class or files requires changing these together.
        /// </summary>
        private static string _xmlFileName = "Sage.Web.Services.DataViews.InvoicesForOrderLinesDataView.FieldList.xml";
        private static string _customisationFileName = "Sage.Web.Services.DataViews.InvoicesForOrderLinesDataView.Customisations.xml";
        // List of the public fields in the InvoicesForOrderLinesView object - this is used for cross referencing.
        private static string[] _fields = new string[] { 
            "SOPOrderReturnLineID","SOPInvoiceCreditLineID", "SOPInvoiceCreditType", "InvoiceCreditQuantity", "OutstandingQuantity", 
            "InvoiceCreditDate","ItemPrice", "LineDiscountPercent", "LineTotalValue", "LineTaxValue" };
        /// <summary>
        /// Both ID fields are added to the base exclusion dictionary on every read of
        /// ExcludePrefix, so neither may already be present or Dictionary.Add throws.
        /// </summary>
        private static string[] _excludePrefix = new string[] { "SOPOrderReturnLineID", "SOPInvoiceCreditLineID" };
            
        // Create a single object collections (and embedded view) to use for the class
        private ERPCollection<InvoicesForOrderLinesView> _dataObject;

        /// <summary>
        /// Create a new instance of the InvoicesForOrderLinesDataView
        /// </summary>
        public InvoicesForOrderLinesDataView()
            : 
            base()
        {
            // Set up the joins for the object and make a new collection
            List<Join> joins = new List<Join>();
            // The line is first joined to its invoice or credit header, and the type join then
            // starts from that header table, so this join must come before the type join.
            Join InvoiceCreditJoin = new Join("SOPInvoiceCreditLine", "SOPInvoiceCredit", "SOPInvoiceCreditID", "SOPInvoiceCreditID");
            InvoiceCreditJoin.Type = Sage.Common.Data.JoinType.LeftOuterJoin;
            joins.Add(InvoiceCreditJoin);
            // With left outer joins, a line whose header or type row is missing still appears,
            // with the joined type and date columns empty.
            Join InvoiceCreditTypeJoin = new Join("SOPInvoiceCredit", "SOPInvoiceCreditType", "SOPInvoiceCreditTypeID", "SOPInvoiceCreditTypeID");
            InvoiceCreditTypeJoin.Type = Sage.Common.Data.JoinType.LeftOuterJoin;
            joins.Add(InvoiceCreditTypeJoin);
            _dataObject = new ERPCollection<InvoicesForOrderLinesView>(joins);
        }

        #region DataView member overrides
        /// <summary>
        /// The name of the DataView
        /// </summary>
        public override string Name
        {
            get { return DATAVIEWNAME; }
        }

        /// <summary>
        /// The name of the 'foreign' field whose value must be passed to {link SetLinkFields} before fetching
        /// the data.
        /// </summary>
        public override string ForeignID
        {
            get
            {
                // Rows are linked to their parent through the sales order or return line ID, so
                // the caller supplies an order line key, not an invoice key.
                return "SOPOrderReturnLineID";
            }
        }

        /// <summary>
        /// Return the ObjectStore collection that the data view will fetch data from.
        /// </summary>
        protected override Sage.Common.DataAccess.ViewCollection DataObject
        {
            get { return _dataObject; }
        }

        /// <summary>
        /// The fields (in the order in which they are to be displayed) to be included in the data view.
        /// </summary>
        protected override string[] Fields
        {
            get { return _fields; }
        }

        /// <summary>
        /// The name of an XML data file that defines the available fields. The file must follow the format of the
        /// data view design files.
        /// If it is not provided, all public ObjectStore fields will be available.
        /// </summary>
        protected override string XMLFileName
        {
            get { return _xmlFileName; }
        }

        /// <summary>
        /// Gets the prefix that external (i.e. web) software should use when retrieving or updating values in the 
        /// data view.
        /// </summary>
        public override string ExternalPrefix
        {
            get { return "S200sinord_"; }
        }

 		/// <summary>
        /// Any field names (case sensitive) beginning with these prefix should not be used in the SFA or BLF databases.
        /// </summary>
        public override Dictionary<string, object> ExcludePrefix
        {
            get
            {
                // The returned dictionary is modified in place, so this relies on the base
                // property building a fresh dictionary on each call.
                Dictionary<string, object> baseExcl = base.ExcludePrefix;
                foreach (string s in _excludePrefix)
                {
                    baseExcl.Add(s, null);
                }
                return baseExcl;
            }
        }

        /// <summary>
        /// Filename to parse to retrieve customisations
        /// </summary>
        public override string CustomisationFileName
        {
            get
            {
                return _customisationFileName;
            }
        }

        #endregion
    }
}
