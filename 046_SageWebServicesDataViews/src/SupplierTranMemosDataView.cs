/*
 * Lists memos on posted supplier transactions. The constructor joins the memo table to the posted
 * transaction table with a left outer join and passes that join to an ERPCollection. There is no
 * FetchData override, so queries go through the base class using the six-field list and resource
 * names given here. ForeignID is the supplier account id, the external prefix is empty, and
 * ExcludePrefix adds both id names to the set from the base.
 */
using System;
using System.Collections.Generic;
using Sage.ObjectStore;
using Sage.Web.Services.Framework;
using System.ComponentModel;
using Sage.Web.Services.DataViews.ObjectStoreViews;

namespace Sage.Web.Services.DataViews
{
    public class SupplierTranMemosDataView : DataView
    {
        #region Public Const
        public const string DATAVIEWNAME = "SupplierTranMemosDataView";
        #endregion

        #region Private Fields

        private static string _xmlFileName = "Sage.Web.Services.DataViews.SupplierTranMemosDataView.FieldList.xml";
        private static string _customisationFileName = "Sage.Web.Services.DataViews.SupplierTranMemosDataView.Customisations.xml";
        ERPCollection<SupplierTranMemosView> _dataObject;

        /// <summary>
        /// PLSupplierAccountID is listed here and is also the ForeignID name returned below.
        /// </summary>
        private static String[] _fields = new String[] {"PLPostedSupplierTranID",
                                                          "PLSupplierAccountID",
                                                          "MemoText", 
														  "MemoCreatedBy",
														  "MemoCreatedDateTime",
														  "MemoIsActive"
                                                        };

		/// <summary>
		/// Names added to the dictionary returned by ExcludePrefix; both also appear in _fields.
		/// </summary>
		private static String[] _excludePrefix = new String[] {
																"PLSupplierAccountID", 
															   "PLPostedSupplierTranID"
															   };
        #endregion

        #region Public Constructors

        public SupplierTranMemosDataView()
        {
			// Set up the tables required since they are not straightforward joins
			List<Join> joins = new List<Join>();
			// PLTranMemo is the first table; matching on PLPostedSupplierTranID in both tables, a
			// left outer join keeps memos without a matching posted transaction.
			Join memoTranJoin = new Join("PLTranMemo", "PLPostedSupplierTran", 
													"PLPostedSupplierTranID",
													"PLPostedSupplierTranID");
			memoTranJoin.Type = Sage.Common.Data.JoinType.LeftOuter;
			joins.Add(memoTranJoin);
		
            _dataObject = new ERPCollection<SupplierTranMemosView>(joins);

        }

        #endregion

        #region Overriden Properities

        public override string Name
        {
            get { return DATAVIEWNAME; }
        }
        public override string ForeignID
        {
            // The key is the supplier account rather than the transaction, even though memos join
            // on the transaction id.
            get { return ("PLSupplierAccountID"); }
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
            // Empty, so there is nothing to prepend.
            get { return (""); }
        }

		public override Dictionary<string, object> ExcludePrefix
		{
			
			get
			{
				// Dictionary.Add throws ArgumentException on a duplicate key, so neither id name
				// may already be in the base dictionary.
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
