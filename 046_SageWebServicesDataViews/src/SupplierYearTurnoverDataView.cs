/*
 * Defines a per-financial-year turnover view for supplier accounts. PLSupplierYearValue rows are
 * left-joined to SYSFinancialYear on SYSFinancialYearID and wrapped in an ERPCollection of
 * SupplierYearTurnoverView. The overrides give the DataView base the view name,
 * PLSupplierAccountID as the foreign column, fourteen turnover fields, the resource names, an
 * external prefix and one exclusion name. It mirrors CustomerYearTurnoverDataView, with PL tables
 * in place of SL ones.
 */
using System;
using System.Collections.Generic;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.Web.Services.DataViews.ObjectStoreViews;

namespace Sage.Web.Services.DataViews
{
	public class SupplierYearTurnoverDataView : DataView
	{
		#region Fields
		public const string DATAVIEWNAME = "SupplierYearTurnoverDataView";
        private static string _xmlFileName = "Sage.Web.Services.DataViews.SupplierYearTurnoverDataView.FieldList.xml";
        private static string _customisationFileName = "Sage.Web.Services.DataViews.SupplierYearTurnoverDataView.Customisations.xml";

        private ERPCollection<SupplierYearTurnoverView> _dataObject;
		#endregion

        /// <summary>
        /// Each of the four to-date values appears once as stored and once with the InBase suffix;
        /// the trailing comma adds no element.
        /// </summary>
        private static string[] _fields = {
                                          "PLSupplierAccountID",
                                          "StartDate",
                                          "PeriodReference",
                                          "YearDescription",
                                          "InvoiceValueToDate",
                                          "CreditNoteValueToDate",
                                          "CashValueToDate",
                                          "ProfitValueToDate",
                                          "InvoiceValueToDateInBase",
                                          "CredNoteValueToDateInBase",
                                          "CashValueToDateInBase",
                                          "ProfitValueToDateInBase",
                                          "ExchangeRateGainOrLoss",
                                          "FinanceChargesApplied",
                                          };

        /// <summary>
        /// Written in mixed case, unlike the PLSupplierAccountID in _fields and ForeignID; it is
        /// added exactly as written, so whether it matches depends on the comparer of the
        /// dictionary the base supplies.
        /// </summary>
        private static string[] _excludePrefix = new[] 
        {
             "plSupplieraccountid"
        };

        public SupplierYearTurnoverDataView()
        {
            // With a left join, a supplier year value without a matching SYSFinancialYear row is
            // still returned.
            List<Join> joins = new List<Join>()
                                   {
                                       new Join("PLSupplierYearValue", "SYSFinancialYear", "SYSFinancialYearID",
                                                "SYSFinancialYearID") { Type=JoinType.Left }
                                   };

			_dataObject = new ERPCollection<SupplierYearTurnoverView>(joins);
		}

		#region View Overrides
		public override string Name
		{
			get { return DATAVIEWNAME;}
		}

        public override string ForeignID
        {
            // The rows are tied to the supplier account through this column.
            get { return "PLSupplierAccountID"; }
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
            get { return "S200plato_"; }
        }

        public override Dictionary<string, object> ExcludePrefix
        {
            get
            {
                // Dictionary.Add throws if the name is already a key, so the base list must not
                // already contain it.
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
