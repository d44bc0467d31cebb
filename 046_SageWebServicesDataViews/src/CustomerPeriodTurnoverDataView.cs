/*
 * Exposes per-period customer turnover values, limited to the current financial year. The
 * constructor links the period value table to the customer account and analysis period tables with
 * left outer joins, then passes those joins to an ERPCollection. FetchData first reads the
 * financial year rows to find when the current year and the next year start. It appends date
 * filters to the caller's filter list, puts a StartDate sort ahead of the caller's sorts, and
 * passes both lists to the base fetch.
 */
using System;
using System.Collections.Generic;
using Sage.ObjectStore;
using Sage.Web.Services.Framework;
using Sage.Web.Services.DataViews.ObjectStoreViews;
using System.ComponentModel;

namespace Sage.Web.Services.DataViews
{
    public class CustomerPeriodTurnoverDataView : DataView
    {
        #region Public Const
        public const string DATAVIEWNAME = "CustomerPeriodTurnoverDataView";
        #endregion

        #region Private Fields

        private static string _xmlFileName = "Sage.Web.Services.DataViews.CustomerPeriodTurnoverDataView.FieldList.xml";
        private static string _customisationFileName = "Sage.Web.Services.DataViews.CustomerPeriodTurnoverDataView.Customisations.xml";
        /// <summary>
        /// Holds the joins built in the constructor; the base class reaches it through DataObject.
        /// </summary>
        private ERPCollection<CustomerPeriodTurnoverView> _dataObject;

        private static String[] _fields = new String[] { 
            "CustomerAccountNumber",
            "PeriodReference",
            "StartDate",
            "EndDate",
            "InvoiceValueToDate",
            "CreditNoteValueToDate",
            "CashValueToDate",
            "ProfitValueToDate",
            "InvoiceValueToDateInBase",
            "CredNoteValueToDateInBase",
            "CashValueToDateInBase",
            "ProfitValueToDateInBase",
            "ExchangeRateGainOrLoss",
            "FinanceChargesApplied"            
            };
        #endregion

        #region Public Constructors

        public CustomerPeriodTurnoverDataView()
        {
            List<Join> joins = new List<Join>();

            // Left outer joins keep every period value row even when its account or analysis
            // period row has no match.
            Join customerAccountJoin = new Join("SLCustomerPeriodValue", "SLCustomerAccount", "SLCustomerAccountID",
            "SLCustomerAccountID");
            customerAccountJoin.Type = Sage.Common.Data.JoinType.LeftOuter;
            joins.Add(customerAccountJoin);

            Join analysisPeriodJoin = new Join("SLCustomerPeriodValue", "SLAnalysisPeriod", "SLAnalysisPeriodID",
            "SLAnalysisPeriodID");
            analysisPeriodJoin.Type = Sage.Common.Data.JoinType.LeftOuter;
            joins.Add(analysisPeriodJoin);

            _dataObject = new ERPCollection<CustomerPeriodTurnoverView>(joins);
        }

        public override ERPDataList FetchData(List<OrderBy> orderBy, List<FilterBy> filterBy)
        {
            // The StartDate sort is placed ahead of the caller's entries in the list. A null
            // orderBy makes AddRange throw ArgumentNullException.
            OrderBy order = new OrderBy("StartDate", true);
            List<OrderBy> orderbylist = new List<OrderBy>();
            orderbylist.Add(order);
            orderbylist.AddRange(orderBy);
            ERPCollection<SYSFinancialYearView> years = new ERPCollection<SYSFinancialYearView>(null);
            // Only years with YearRelativeToCurrentYear of 0 or above are read, so the current
            // year (0) and the next year (1) are the ones that matter here.
            years.Query.Filters.Add(new Filter("YearRelativeToCurrentYear", Sage.Common.Data.FilterOperator.GreaterThanOrEqual, 0));
            years.Query.Sorts.Add(new Sort("YearRelativeToCurrentYear", true));
            years.Find();
            DateTime? startdate = null;
            DateTime? enddate = null;
            // If no row has relative year 1, enddate stays null and no upper bound is added; if
            // several rows share a relative year, the last one read wins.
            foreach (SYSFinancialYearView year in years)
            {
                if (year.YearRelativeToCurrentYear == 0)
                    startdate = year.FinancialYearStartDate;
                if (year.YearRelativeToCurrentYear == 1)
                    enddate = year.FinancialYearStartDate;
            }

            // The filters are added to the caller's own list, so reusing that list adds them
            // again. Example: a current year starting 1 April and a next year starting the
            // following 1 April give StartDate >= first date and StartDate < second date.
            if (startdate.HasValue)
            {
                FilterBy filter1 = new FilterBy();
                filter1.Name = "StartDate";
                filter1.Operator = Framework.FilterOperator.GreaterThanOrEqual;
                // ToShortDateString uses the current culture, so the filter text follows the
                // server's date format.
                filter1.Value = startdate.Value.ToShortDateString();
                filterBy.Add(filter1);
            }

            if (enddate.HasValue)
            {
                FilterBy filter2 = new FilterBy();
                // The upper bound is also on StartDate: a period counts when it starts before the
                // next year begins, whatever its EndDate.
                filter2.Name = "StartDate";
                filter2.Operator = Framework.FilterOperator.LessThan;
                filter2.Value = enddate.Value.ToShortDateString();
                filterBy.Add(filter2);
            }

            return base.FetchData(orderbylist, filterBy);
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

        public override string CustomisationFileName
        {
            get { return _customisationFileName; }
        }

        public override string ExternalPrefix
        {
            // Unlike CustomerDataView, this view supplies a non-empty external prefix.
            get { return ("S200slpto_"); }
        }
        #endregion

    }
}
