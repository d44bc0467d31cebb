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
    /// Dataview of Customer Memos.
    /// </summary>
    public class CustomerMemosDataView : DataView
    {
        public const string DATAVIEWNAME = "CustomerMemosDataView";
        private ERPCollection<CustomerMemosView> _dataObject;        

        //file Name
        private static string _xmlFileName = "Sage.Web.Services.DataViews.CustomerMemosDataView.FieldList.xml";
        private static string _customisationFileName = "Sage.Web.Services.DataViews.CustomerMemosDataView.Customisations.xml";
        /// <summary>
        /// The order and spelling of these names must match the field list XML and the
        /// CustomerMemosView properties.
        /// </summary>
        static string[] _fields = new string[]{"SLCustomerAccountID",	//FKey to SLCustomerAccount (Join Field)
											   "MemoText",				//Memo Text (Mandatory Template Field: Original Behaviour)
											   "MemoCreatedBy",			//Memo Created By (Added Template Field: Enhanced Behaviour)
											   "MemoCreatedDateTime",	//Memo Created Date (Added Template Field: Enhanced Behaviour)
                                               "MemoIsActive"			//Flag for Whether it is Active or Not (Optional Template Field: Original Behaviour)
											    };

        /// <summary>
        /// SLCustomerAccountID is used to join to the parent customer and is left without the
        /// external prefix.
        /// </summary>
        static string[] _excludePrefix = new string[] { "SLCustomerAccountID" };

        /// <summary>
        /// Constructor of the object
        /// </summary>
        public CustomerMemosDataView()
        {
            // Setup the tables we are querying from
            List<Join> joins = new List<Join>();
            // The inner join drops memos with no matching customer account; it links both tables
            // on SLCustomerAccountID.
            Join SLAccountMemo = new Join("SLAccountMemo", "SLCustomerAccount", "SLCustomerAccountID", "SLCustomerAccountID");
            SLAccountMemo.Type = JoinType.Inner;
            joins.Add(SLAccountMemo);
               
            // DataObject defines the fieldsthat are in the view, the joins I use, and initiates the ViewCollection we defined above.
            _dataObject = new ERPCollection<CustomerMemosView>(joins);
             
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
                // Every exposed field except the excluded ones is given this prefix, so changing
                // it renames the fields callers see.
                return "S200slmem_";
            }
        }

        /// <summary>
        /// exclude from from the XML file
        /// </summary>
        public override Dictionary<string, object> ExcludePrefix
        {
            get
            {
                // Adding to the base dictionary throws ArgumentException if a key is already
                // present, so entries here must not repeat the base ones or each other.
                Dictionary<string, object> dict = base.ExcludePrefix;
                foreach (string s in _excludePrefix)
                {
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
