/*
 * Lists project items and their billing for customer accounts. The constructor chains left outer
 * joins from customer accounts to contracts, project items and item status, and from bill lines to
 * contracts and bills. FetchData checks both lists and adds a filter on project item type 0. It
 * then applies the caller's filters and sorts to the shared collection, runs Find, and converts
 * the rows with ProcessResults using this view's field list. ExcludePrefix adds the account id to
 * the set of names the base class supplies.
 */
using System;
using System.Collections.Generic;
using Sage.ObjectStore;
using Sage.Web.Services.Framework;
using System.ComponentModel;
using Sage.Web.Services.DataViews.ObjectStoreViews;

namespace Sage.Web.Services.DataViews
{
    public class CustomerProjectsDataView : DataView
    {
        #region Public Const
        public const string DATAVIEWNAME = "CustomerProjectsDataView";
        #endregion

        #region Private Fields

        private static string _xmlFileName = "Sage.Web.Services.DataViews.CustomerProjectsDataView.FieldList.xml";
        private static string _customisationFileName = "Sage.Web.Services.DataViews.CustomerProjectsDataView.Customisations.xml";
        ERPCollection<CustomerProjectsView> _dataObject;

        private static String[] _fields = new String[] {
                "SLCustomerAccountID",
                "CustomerAccountNumber",   
                "ProjectTitle",  
                "ProjectCode",    
                "ProjectStatus", 
                "Description",    
                "PriceQuoted",   
                "Quantity", 
                "TotalNetValue", 
                "TotalTaxValue", 
                "TotalValue",
                "QuantityBilled",
                "BillNumber"
                                                        };

		/// <summary>
		/// Names added to the dictionary returned by ExcludePrefix; this one also appears in
		/// _fields.
		/// </summary>
		private static String[] _excludePrefix = new String[] {
															   "SLCustomerAccountID"
															   };
        #endregion

        #region Public Constructors

        public CustomerProjectsDataView()
        {
            List<Join> joins = new List<Join>();

            // Customer account to contract, matching SLCustomerAccountID against the contract's
            // SLCustomerID column.
            Join customerTurnOverJoin = new Join("SLCustomerAccount", "BLContract", "SLCustomerAccountID",
            "SLCustomerID");
            customerTurnOverJoin.Type = Sage.Common.Data.JoinType.LeftOuter;
            joins.Add(customerTurnOverJoin);

            // Contract to project item, then project item to its status row through
            // ProjectStatusID.
            Join projectsItemJoin = new Join("BLContract", "PCProjectItem", "PCProjectItemID",
            "PCProjectItemID");
            projectsItemJoin.Type = Sage.Common.Data.JoinType.LeftOuter;
            joins.Add(projectsItemJoin);

            Join projectsItemStatusJoin = new Join("PCProjectItem", "PCProjectItemStatus", "ProjectStatusID",
            "PCProjectItemStatusID");
            projectsItemStatusJoin.Type = Sage.Common.Data.JoinType.LeftOuter;
            joins.Add(projectsItemStatusJoin);

            // Both bill joins take BLBillLine as the first table: bill lines join to contracts on
            // BLContractID and to bills on BLBillID.
            Join billLineJoin = new Join("BLBillLine", "BLContract", "BLContractID",
            "BLContractID");
            billLineJoin.Type = Sage.Common.Data.JoinType.LeftOuter;
            joins.Add(billLineJoin);

            Join billJoin = new Join("BLBillLine", "BLBill", "BLBillID",
            "BLBillID");
            billJoin.Type = Sage.Common.Data.JoinType.LeftOuter;
            joins.Add(billJoin);
            _dataObject = new ERPCollection<CustomerProjectsView>(joins);

        }

        public override ERPDataList FetchData(List<OrderBy> orderBy, List<FilterBy> filterBy)
        {
            // Checked up front because filterBy is changed below and both lists go to the helpers.
            if (orderBy == null) throw new ArgumentNullException("orderBy");
            if (filterBy == null) throw new ArgumentNullException("filterBy");

            // Only rows whose PCProjectItemTypeID equals 0 are kept; the value is passed as the
            // string "0". The filter goes into the caller's list, so reusing that list adds it
            // again.
            FilterBy filter = new FilterBy ();
            filter.Name = "PCProjectItemTypeID";
            filter.Operator = FilterOperator.Equal;
            filter.Value = "0";
            filterBy.Add(filter);

            // This does not call base.FetchData. Filters, then sorts, are applied to the
            // instance's _dataObject before Find runs the query, and ProcessResults receives the
            // view name and field list.
            ApplyFilters(_dataObject, filterBy);
            ApplySorts(_dataObject, orderBy);
            _dataObject.Find();
            return (ProcessResults(Name, _dataObject, _fields));
          }

        #endregion

        #region Overriden Properities

        public override string Name
        {
            get { return DATAVIEWNAME; }
        }
        public override string ForeignID
        {
            get { return ("SLCustomerAccountID"); }
        }
        protected override Sage.Common.DataAccess.ViewCollection DataObject
        {
            get { return (_dataObject); }
        }

        protected override string[] Fields
        {
            get { return _fields; }
        }      

        protected override string XMLFileName
        {
            get { return _xmlFileName; }
        }

        public override string ExternalPrefix
        {
            get { return ("S200slpv_"); }
        }

		public override Dictionary<string, object> ExcludePrefix
		{
			
			get
			{
				// Dictionary.Add throws ArgumentException if a name is already a key, so the
				// dictionary from the base must not already contain these names.
				Dictionary<string, object> excludePrefix = base.ExcludePrefix;

				foreach (string exclude in _excludePrefix)
				{
					excludePrefix.Add(exclude, null);
				}

				return excludePrefix;
			}
		}

        public override string CustomisationFileName
        {
            get { return _customisationFileName; }
        }

        #endregion

    }
}
