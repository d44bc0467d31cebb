/*
 * Lists invoice and credit lines against purchase order lines. The constructor joins the
 * invoice/credit line table to the credit type table with a left outer join and passes that join
 * to an ERPCollection. There is no FetchData override, so queries go through the base class using
 * the field list, resource names and prefix given here. ExcludePrefix adds the two line id names
 * to the names supplied by the base.
 */
using System;
using System.Collections.Generic;
using Sage.ObjectStore;
using Sage.Web.Services.Framework;
using System.ComponentModel;
using Sage.Web.Services.DataViews.ObjectStoreViews;

namespace Sage.Web.Services.DataViews
{
    public class InvsForPOPOrderLinesDataView : DataView
    {
        #region Public Const
        public const string DATAVIEWNAME = "InvsForPOPOrderLinesDataView";
        #endregion

        #region Private Fields

        /// <summary>
        /// These resource names use "InvoicesforPOPOrderLines", not the class name's
        /// "InvsForPOPOrderLines".
        /// </summary>
        private static string _xmlFileName = "Sage.Web.Services.DataViews.InvoicesforPOPOrderLinesDataView.FieldList.xml";
        private static string _customisationFileName = "Sage.Web.Services.DataViews.InvoicesforPOPOrderLinesDataView.Customisations.xml";
        ERPCollection<InvsForPOPOrderLinesView> _dataObject;

        /// <summary>
        /// POPInvoiceCreditType is listed here as a field and is filled through the credit type
        /// join built in the constructor.
        /// </summary>
        private static String[] _fields = new String[] {"POPOrderReturnLineID",
                                                        "POPInvoiceCreditLineID",
                                                        "POPInvoiceCreditType",
                                                        "InvoiceCreditQuantity", 
                                                        "InvoiceCreditDate", 
                                                        "LineTotalValue", 
                                                        "LineTaxValue", 
                                                        "DiscountedUnitPrice",
                                                        "ReceiptReturnQuantity"
                                                        };

		/// <summary>
		/// Names added to the dictionary returned by ExcludePrefix; both also appear in _fields.
		/// </summary>
		private static string[] _excludePrefix = new string[] {
																"POPOrderReturnLineID",
															   "POPInvoiceCreditLineID"
															   };
        #endregion

        #region Public Constructors

        public InvsForPOPOrderLinesDataView()
        {
			List<Join> joins = new List<Join>();
			Join creditTypeJoin = new Join(
				"POPInvoiceCreditLine",
				"POPInvoiceCreditType",
				"POPInvoiceCreditTypeID",
				"POPInvoiceCreditTypeID");
			// Left outer keeps invoice/credit lines even when no credit type row matches.
			creditTypeJoin.Type = Sage.Common.Data.JoinType.LeftOuter;
			joins.Add(creditTypeJoin);
            _dataObject = new ERPCollection<InvsForPOPOrderLinesView>(joins);
        }

        #endregion

        #region Overriden Properities

        public override string Name
        {
            get { return DATAVIEWNAME; }
        }

		// Use the order line id as the foreign id so we can fetch line information for the purchase order.
        public override string ForeignID
        {
			get { return ("POPOrderReturnLineID"); }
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
            // A non-empty prefix, unlike the empty one in CustomerDataView.
            get { return ("S200pinord_"); }
        }

		public override Dictionary<string, object> ExcludePrefix
		{
			
			get
			{
				// Dictionary.Add throws ArgumentException on a duplicate key, so neither line id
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
