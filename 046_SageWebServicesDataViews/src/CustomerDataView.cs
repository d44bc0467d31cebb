/*
 * Describes customer accounts for the web service data view framework. It overrides no fetch
 * logic. Instead it hands the base DataView a static list of exposed field names, the names of a
 * field-list resource and a customisation resource, and a collection of CustomerView rows built
 * without joins. ForeignID names SLCustomerAccountID as the key column, and the external prefix is
 * empty.
 */
using System;
using Sage.ObjectStore;
using Sage.Web.Services.Framework;
using Sage.Web.Services.DataViews.ObjectStoreViews;
using System.ComponentModel;

namespace Sage.Web.Services.DataViews
{
    public class CustomerDataView : DataView
    {
        #region Public Const
        public const string DATAVIEWNAME = "CustomerDataView";
        #endregion

        #region Private Fields

        private static string _xmlFileName = "Sage.Web.Services.DataViews.Customer.FieldList.xml";
        private static string _customisationFileName = "Sage.Web.Services.DataViews.Customer.Customisations.xml";
        /// <summary>
        /// Created once per instance in the constructor and reached by the base class only through
        /// the DataObject property.
        /// </summary>
        ERPCollection<CustomerView> _dataObject;

        /// <summary>
        /// Static, so every instance of this view shares the same array; the base class reads it
        /// through the Fields property.
        /// </summary>
        private static String[] _fields = new String[] {"SLCustomerAccountID", 
                                                        "CustomerAccountNumber", 
                                                        "CustomerAccountName", 
                                                        "CustomerAccountShortName", 
                                                        "AccountBalance", 
                                                        "CreditLimit", 
                                                        "AvailableCredit", 
                                                        "DefaultNominalAccountNumber",
                                                        "DefaultNominalCostCentre", 
                                                        "DefaultNominalDepartment", 
                                                        "AccountIsOnHold", 
                                                        "AccountOpened", 
                                                        "DateOfLastTransaction",
                                                        "ValueOfCurrentOrdersInSOP"
                                                        };
        #endregion

        #region Public Constructors

        public CustomerDataView()
        {
            // Passing null means ERPCollection has no joins to add, so queries run against the
            // CustomerView table alone.
            _dataObject = new ERPCollection<CustomerView>(null);

        }

        #endregion

        #region Overriden Properities

        public override string Name
        {
            get { return DATAVIEWNAME; }
        }
        public override string ForeignID
        {
            // Same key column name as the first entry of _fields.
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

        public override string CustomisationFileName
        {
            get { return _customisationFileName; }
        }

        public override string ExternalPrefix
        {
            // Returns an empty string rather than null, so callers get a usable value with nothing
            // to prepend.
            get { return (""); }
        }

        #endregion

    }
}
