/*
 * Defines a data view of posted-transaction memos. It left-joins SLTranMemo to
 * SLPostedCustomerTran on SLPostedCustomerTranID and wraps that join in an ERPCollection of
 * CustomerTranMemosView. The overrides then give the DataView base its name, SLCustomerAccountID
 * as the foreign column, the six memo fields, the resource names and two ID names for the
 * exclusion list.
 */
using System;
using System.Collections.Generic;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;

namespace Sage.Web.Services.DataViews
{
	public class CustomerTranMemosDataView : DataView
	{
		#region Fields
		public const string DATAVIEWNAME = "CustomerTranMemosDataView";
        private static string _xmlFileName = "Sage.Web.Services.DataViews.CustomerTranMemosDataView.FieldList.xml";
        private static string _customisationFileName = "Sage.Web.Services.DataViews.CustomerTranMemosDataView.Customisations.xml";

        /// <summary>
        /// The view type is written with its ObjectStoreViews namespace because this file has no
        /// using directive for that namespace.
        /// </summary>
        private ERPCollection<ObjectStoreViews.CustomerTranMemosView> _dataObject;
		#endregion

        private static string[] _fields = {
                                          "SLPostedCustomerTranID",
                                          "SLCustomerAccountID",
                                          "MemoText",
                                          "MemoCreatedBy",
                                          "MemoCreatedDateTime",
                                          "MemoIsActive"
                                          };

        /// <summary>
        /// Both ID columns, which also appear in _fields, are added to the base exclusion list.
        /// </summary>
        private static string[] _excludePrefix = new[]
        {
             "SLCustomerAccountID",
             "SLPostedCustomerTranID"
        };

        public CustomerTranMemosDataView()
        {
            // A single left join, so a memo whose posted transaction row is missing is still
            // returned.
            List<Join> joins = new List<Join>() 
            {
                new Join("SLTranMemo", "SLPostedCustomerTran", "SLPostedCustomerTranID", "SLPostedCustomerTranID") { Type=JoinType.Left }
            };

			_dataObject = new ERPCollection<ObjectStoreViews.CustomerTranMemosView>(joins);
		}

		#region View Overrides
		public override string Name
		{
			get { return DATAVIEWNAME; }
		}


		/// <summary>
		/// The foreign column is the customer account, not the transaction ID that the join uses.
		/// </summary>
		public override string ForeignID
		{
			get { return "SLCustomerAccountID"; }
		}

		protected override ViewCollection DataObject
		{
			get { return _dataObject; }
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
            get { return ""; } 
        }

        public override Dictionary<string, object> ExcludePrefix
        {
            get
            {
                // Dictionary.Add throws on a key that is already present, so neither name may
                // already be in the base list.
                var excludeList = base.ExcludePrefix;

                foreach (string name in _excludePrefix)
                {
                    excludeList.Add(name, null);
                }

                return excludeList;
            }
        }

        public override string CustomisationFileName
        {
            get { return _customisationFileName; }
        }
		#endregion
		
	}
}
