using Sage.ObjectStore;
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Web.Services.DataViews.ObjectStoreViews;
using Sage.ObjectStore.Builder;
using Sage.Web.Services.Framework;
using Sage.Common.Expressions;
using Sage.Common.DataAccess;

namespace Sage.Web.Services.DataViews
{
    /// <summary>
    /// This class is used to provide access to the Supplier Transations DataView layer for ERP.NET clients
    /// </summary>
    public class SupplierTransactionsDataView : DataView
    {
        /// <summary>
        /// Constant containing the unique name of the SupplierTransactionsDataView
        /// </summary>
        public const string DATAVIEWNAME = "SupplierTransactionsDataView";

        /// <summary>
        /// The embedded resource names must match the assembly's default namespace plus the folder
        /// and file name, so renaming or moving the class or the XML files breaks the lookup unless
        /// both are changed together.
        /// </summary>
        private static string _xmlFileName = "Sage.Web.Services.DataViews.SupplierTransactionsDataView.FieldList.xml";
        private static string _customisationFileName = "Sage.Web.Services.DataViews.SupplierTransactionsDataView.Customisations.xml";
        // List of the public fields in the SupplierTransactionsView object - this is used for cross referencing.
        private static string[] _fields = new string[] { "PLPostedSupplierTranID", 
            "PLSupplierAccountID", "SYSTraderTranType", "TransactionDate", "TransactionReference", "GoodsValueInAccountCurrency", 
            "TaxValue", "DiscountValue", "DiscountPercent", "DaysDiscountValid", "AllocatedValue", "DueDate", "PostedDate", "Source", "UniqueReference", "HasOutstandingValue" };
        /// <summary>
        /// These names are added to the base exclusion dictionary on every read of ExcludePrefix,
        /// so each one must be absent from the base set or Dictionary.Add throws on the duplicate
        /// key.
        /// </summary>
        private static string[] _excludePrefix = new string[] { "PLPostedSupplierTranID", 
            "PLSupplierAccountID", "HasOutstandingValue" };

        // Create a single object collections (and embedded view) to use for the class
        private ERPCollection<SupplierTransactionsView> _dataObject;

        /// <summary>
        /// Create a new instance of the SupplierTransactionsDataView
        /// </summary>
        public SupplierTransactionsDataView()
            :
            base()
        {
            // Set up the joins for the object and make a new collection
            List<Join> joins = new List<Join>();
            // Left outer joins keep a posted transaction in the results even when its type or
            // source row has no match, in which case the joined Name columns come back empty.
            Join TransType = new Join("PLPostedSupplierTran", "SYSTraderTranType", "SYSTraderTranTypeID", "SYSTraderTranTypeID");
            TransType.Type = Sage.Common.Data.JoinType.LeftOuterJoin;
            joins.Add(TransType);
            // The transaction's Source column is joined to SYSModuleID, so the view's Source field
            // shows the module name rather than the stored key.
            Join Module = new Join("PLPostedSupplierTran", "SYSModule", "Source", "SYSModuleID");
            Module.Type = Sage.Common.Data.JoinType.LeftOuterJoin;
            joins.Add(Module);
            _dataObject = new ERPCollection<SupplierTransactionsView>(joins);
        }

        /// <summary>
        /// Specify filters to apply when fetching data. 
        /// </summary>
        /// <param name="collection">The target collection</param>
        /// <param name="filterBy">a FilterBy object specifying how to filter the query</param>
        public override void ApplyFilters(ViewCollection collection, List<FilterBy> filterBy)
        {
            if (collection == null)
                throw new ArgumentNullException("collection");
            if (filterBy == null)
                throw new ArgumentNullException("filterBy");

            foreach (FilterBy filter in filterBy)
            {
                string name = filter.Name;
                string value = filter.Value;
                // The outstanding filter takes a Y/N flag rather than a number: Y keeps rows whose
                // goods value minus allocated value is not zero, N keeps rows where it is zero,
                // and any other value adds no filter.
                if ((name.ToLower() == "hasoutstandingvalue"))
                {
                    // Ignore the Operator, as FilterBy overrides it
                    if (value == "Y")
                    {
                        // The comparison is against a decimal zero so that it matches the Decimal
                        // type of the calculated HasOutstandingValue expression.
                        collection.Query.Filters.Add(new Filter(name, Sage.Common.Data.FilterOperator.NotEqualTo, Convert.ToDecimal(0)));
                    }
                    else if (value == "N")
                    {
                        collection.Query.Filters.Add(new Filter(name, Sage.Common.Data.FilterOperator.EqualTo, Convert.ToDecimal(0)));
                    }
                }
                else
                {
                    // Catch and replace the 'intforeignid' field with corresponding ForeignID property
                    if (name == "intforeignid")
                    {
                        name = this.ForeignID;
                    }
                    // Operators the helper cannot map to a simple comparison come back null; only
                    // In and NotIn are handled after that, and any other unmapped operator is
                    // silently dropped.
                    Sage.Common.Data.FilterOperator? convOperator = Helper.ConvertFilterType(filter.Operator);
                    if (convOperator.HasValue == true)
                    {
                        collection.Query.Filters.Add(new Filter(name, convOperator.Value, value));
                    }
                    else if ((filter.Operator == Sage.Web.Services.Framework.FilterOperator.In) || (filter.Operator == Sage.Web.Services.Framework.FilterOperator.NotIn))
                    {
                        Sage.Common.Expressions.InOperator inOperator = Sage.Common.Expressions.InOperator.In;
                        if (filter.Operator == Sage.Web.Services.Framework.FilterOperator.NotIn)
                            inOperator = Sage.Common.Expressions.InOperator.NotIn;
                        // In and NotIn read the list from filter.Values, not filter.Value.
                        collection.Query.Filters.Add(Sage.ObjectStore.InFilter.CreateNew(name, inOperator, filter.Values));
                    }
                }
            }
        }

        /// <summary>
        /// Specify sorts to apply when fetching data. 
        /// </summary>
        /// <param name="collection">The target collection</param>
        /// <param name="orderBy">A list of OrderBy objects specifying how to sort the data, in order</param>
        public override void ApplySorts(ViewCollection collection, List<OrderBy> orderBy)
        {
            if (collection == null)
                throw new ArgumentNullException("collection");
            if (orderBy == null)
                throw new ArgumentNullException("orderBy");

            // Each sort is added in the caller's field order and in the direction its OrderBy
            // asks for.
            foreach (OrderBy order in orderBy)
            {
                collection.Query.Sorts.Add(new Sort(order.Name, order.Ascending));
            }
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
                return "PLSupplierAccountID";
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
            get { return "S200plpt_"; }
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
