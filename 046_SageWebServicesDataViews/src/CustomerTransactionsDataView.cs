using System;
using System.Collections.Generic;
using System.ComponentModel;
using Sage.Web.Services.DataViews.ObjectStoreViews;
using Sage.Web.Services.Framework;
using Sage.ObjectStore;
using Sage.Common.DataAccess;
using Sage.Common.Data;
using Sage.Common.Expressions;

namespace Sage.Web.Services.DataViews
{
    /// <summary>
    /// Dataview of Customer Transactions.
    /// </summary>
    public class CustomerTransactionsDataView : DataView
    {
        public const string DATAVIEWNAME = "CustomerTransactionsDataView";
        private ERPCollection<CustomerTransactionsView> _dataObject;        

        //file Name
        private static string _xmlFileName = "Sage.Web.Services.DataViews.CustomerTransactionsDataView.FieldList.xml";
        private static string _customisationFileName = "Sage.Web.Services.DataViews.CustomerTransactionsDataView.Customisations.xml";
        /// <summary>
        /// HasOutstandingValue is not a plain filter column; ApplyFilters turns a Y or N value into
        /// a comparison with zero.
        /// </summary>
        static string[] _fields = new string[]{"SLPostedCustomerTranID",			//Primary Key for the Transaction Record
											   "SLCustomerAccountID",				//FKey for the Account
											   "SYSTraderTranType",					//Trader Transaction Type Description
											   "TransactionDate",					//Transaction Date
											   "TransactionReference",				//Transaction Reference
											   "GoodsValueInAccountCurrency",		//Transaction Value
											   "TaxValue",							//Tax Value
											   "DiscountValue",						//Discount Value
											   "DiscountPercent",					//Discount Percent	
											   "DaysDiscountValid",					//Days Number Discount is Valid for
											   "AllocatedValue",					//Allocated Value
											   "DueDate",							//The transaction Due Date 
											   "PostedDate",						//The posted to ledger date
											   "Source",							//Transaction Source	
											   "UniqueReference",					//Transaction Reference
                                               "HasOutstandingValue"				//A Y/N Property stating whether Value is 0 or not
											    };

        /// <summary>
        /// These keys and the Y/N flag stay without the external prefix so they are matched as
        /// written.
        /// </summary>
        static string[] _excludePrefix = new string[] { "SLPostedCustomerTranID", "SLCustomerAccountID", "HasOutstandingValue" };

        /// <summary>
        /// Constructor of the object
        /// </summary>
        public CustomerTransactionsDataView()
        {
            // Setup the tables we are querying from
            List<Join> joins = new List<Join>();
            
            // Both joins are inner, so a transaction with no matching trader type or source module
            // is left out.
            Join tranTypeReference = new Join("SLPostedCustomerTran", "SYSTraderTranType", "SYSTraderTranTypeID", "SYSTraderTranTypeID");
            tranTypeReference.Type = JoinType.Inner;
            joins.Add(tranTypeReference);           
                       
            // Source on the transaction is joined to SYSModuleID, not to a column of the same
            // name.
            Join sysModuleReference = new Join("SLPostedCustomerTran", "SYSModule", "Source", "SYSModuleID");
            sysModuleReference.Type = JoinType.Inner;
            joins.Add(sysModuleReference);

            // DataObject defines the fieldsthat are in the view, the joins I use, and initiates the ViewCollection we defined above.
            _dataObject = new ERPCollection<CustomerTransactionsView>(joins);
             
        }

        /// <summary>
        /// Each sort is added in the caller's order and in the direction its OrderBy asks for.
        /// </summary>
        public override void ApplySorts(ViewCollection collection, List<OrderBy> orderBy)
        {
            if (collection == null) throw new ArgumentNullException("collection");
            if (orderBy == null) throw new ArgumentNullException("orderBy");

            foreach (OrderBy order in orderBy)
            {
                ((PersistentObjectCollection)collection).Query.Sorts.Add(new Sort(order.Name, order.Ascending));
            }
        }

        public override void ApplyFilters(ViewCollection collection, List<FilterBy> filterBy)
        {
            if (collection == null) throw new ArgumentNullException("collection");
            if (filterBy == null) throw new ArgumentNullException("filterBy");

            string name;
            string value;
            Sage.Common.Data.FilterOperator? oper;
            InOperator sqloper;

            foreach (FilterBy filter in filterBy)
            {
                name = filter.Name;
                value = filter.Value;

                // For this field only "Y" and "N" add a filter; any other value adds nothing, and
                // the match on the value is case-sensitive. For example, "Y" becomes
                // HasOutstandingValue != 0.
                if (name.ToLower() == "hasoutstandingvalue")
                {
                    //Array of 2 values being selected 
                    if (value == "Y")
                    {
                        ((PersistentObjectCollection)collection).Query.Filters.Add(new Filter(name, Sage.Common.Data.FilterOperator.NotEqualTo, Convert.ToDecimal(0)));
                    }
                    else if (value == "N")
                    {
                        ((PersistentObjectCollection)collection).Query.Filters.Add(new Filter(name, Sage.Common.Data.FilterOperator.EqualTo, Convert.ToDecimal(0)));
                    }                                 
                }
                else
                {
                    // This comparison is case-sensitive, unlike the hasoutstandingvalue check
                    // above, so only the exact lower-case "intforeignid" is mapped to
                    // SLCustomerAccountID.
                    if (name == "intforeignid")
                    {
                        name = ForeignID;
                    }

                    // Plain comparisons take the single Value; In and NotIn have no plain form, so
                    // they fall through and use the Values list instead. Any other operator adds
                    // no filter.
                    oper = Helper.ConvertFilterType(filter.Operator);
                    if (oper != null)
                    {
                        ((PersistentObjectCollection)collection).Query.Filters.Add(new Filter(name, oper.Value, value));
                    }
                    else if (filter.Operator == Sage.Web.Services.Framework.FilterOperator.In || filter.Operator == Sage.Web.Services.Framework.FilterOperator.NotIn)
                    {
                        sqloper = InOperator.In;
                        if (filter.Operator == Sage.Web.Services.Framework.FilterOperator.NotIn) sqloper = InOperator.NotIn;

                        ((PersistentObjectCollection)collection).Query.Filters.Add(InFilter.CreateNew(name, sqloper, filter.Values));
                    }
                }
            }
        }

        /// <summary>
        /// Dataview Name
        /// </summary>
        public override string Name
        {
            get
            {
                return DATAVIEWNAME;
            }
        }

        /// <summary>
        /// DataView ForeignID
        /// </summary>
        public override string ForeignID
        {
            get
            {
                return "SLCustomerAccountID";
            }
        }

        /// <summary>
        /// Data Object of the DataView
        /// </summary>
        protected override Sage.Common.DataAccess.ViewCollection DataObject
        {
            get
            {
                return _dataObject;
            }
        }

        /// <summary>
        /// Array of Fields
        /// </summary>
        protected override string[] Fields
        {
            get
            {
                return _fields;
            }
        }

        /// <summary>
        /// Xml File for Field List
        /// </summary>
        protected override string XMLFileName
        {
            get
            {
                return _xmlFileName;
            }
        }


        /// <summary>
        /// Prefix to use for external access
        /// </summary>
        public override string ExternalPrefix
        {
            get
            {
                return "S200slpt_";
            }
        }

        /// <summary>
        /// exclude from from the XML file
        /// </summary>
        public override Dictionary<string, object> ExcludePrefix
        {
            get
            {
                Dictionary<string, object> dict = base.ExcludePrefix;
                foreach (string s in _excludePrefix)
                {
                    // Add throws ArgumentException if the base dictionary already contains one of
                    // these keys.
                    dict.Add(s, null);
                }
                return dict;
            }
        }

        /// <summary>
        ///  To access the fields & field properties from the XML file
        /// </summary>
        public override string CustomisationFileName
        {
            get
            {
                return _customisationFileName;
            }
        }
    }
}
