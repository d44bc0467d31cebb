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
    /// Dataview of Customer Analysis Codes.
    /// </summary>
    public class CustomerAnalysisCodesDataView : DataView
    {
        public const string DATAVIEWNAME = "CustomerAnalysisCodesDataView";
        private ERPCollection<CustomerAnalysisCodesView> _dataObject;        

        //file Name
        private static string _xmlFileName = "Sage.Web.Services.DataViews.CustomerAnalysisCodesDataView.FieldList.xml";
        private static string _customisationFileName = "Sage.Web.Services.DataViews.CustomerAnalysisCodesDataView.Customisations.xml";
        /// <summary>
        /// The trailing comma is allowed in C# and adds no empty entry, so the array holds three
        /// names.
        /// </summary>
        static string[] _fields = new string[]{"SLCustomerAccountID",	        //Primary Key for the Customer
											   "AnalysisHeadingName",			//AnalysisHeadingName
											   "AnalysisValueName",				//AnalysisValueName
                                               };

        /// <summary>
        /// SLCustomerAccountID is used for the join to the customer and is kept without a prefix.
        /// </summary>
        static string[] _excludePrefix = new string[] { "SLCustomerAccountID" };

        /// <summary>
        /// Constructor of the object
        /// </summary>
        public CustomerAnalysisCodesDataView()
        {
            // Setup the tables we are querying from
            List<Join> joins = new List<Join>();
            
            // Both joins are inner, so a head value row with no matching heading or value is not
            // returned.
            Join sysTraderAHJoin = new Join("SLCustomerAnalysisHeadValue", "SYSTraderAnalysisHeading", "SYSTraderAnalysisHeadingID", "SYSTraderAnalysisHeadingID");
            sysTraderAHJoin.Type = JoinType.Inner;
            joins.Add(sysTraderAHJoin);          
                       
            Join sysTraderAVJoin = new Join("SLCustomerAnalysisHeadValue", "SYSTraderAnalysisValue", "SYSTraderAnalysisValueID", "SYSTraderAnalysisValueID");
            sysTraderAVJoin.Type = JoinType.Inner;
            joins.Add(sysTraderAVJoin);

            // DataObject defines the fieldsthat are in the view, the joins I use, and initiates the ViewCollection we defined above.
            _dataObject = new ERPCollection<CustomerAnalysisCodesView>(joins);
             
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
        /// exclude from from the XML file
        /// </summary>
        public override Dictionary<string, object> ExcludePrefix
        {
            get
            {
                Dictionary<string, object> dict = base.ExcludePrefix;
                foreach (string s in _excludePrefix)
                {
                    // Add throws ArgumentException if a key is already in the base dictionary.
                    dict.Add(s, null);
                }
                return dict;
            }
        }

        /// <summary>
        /// Prefix to use for external access
        /// </summary>
        public override string ExternalPrefix
        {
            get
            {
                // An empty prefix means the fields are exposed under their plain names.
                return string.Empty;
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
