using Sage.ObjectStore;
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Web.Services.DataViews.ObjectStoreViews;
using Sage.ObjectStore.Builder;
using Sage.Web.Services.Framework;
using Sage.Common.DataAccess;

namespace Sage.Web.Services.DataViews
{
    /// <summary>
    /// This class is used to provide access to the Supplier Period Turnover DataView layer for ERP.NET clients
    /// </summary>
    public class SupplierPeriodTurnoverDataView : DataView
    {
        /// <summary>
        /// Constant containing the unique name of the SupplierPeriodTurnoverDataView
        /// </summary>
        public const string DATAVIEWNAME = "SupplierPeriodTurnoverDataView";

        /// <summary>
        /// The embedded resource names must match the assembly's default namespace plus folder and
        /// file name; renaming the class or files requires changing these together.
        /// </summary>
        private static string _xmlFileName = "Sage.Web.Services.DataViews.SupplierPeriodTurnoverDataView.FieldList.xml";
        private static string _customisationFileName = "Sage.Web.Services.DataViews.SupplierPeriodTurnoverDataView.Customisations.xml";
        // List of the public fields in the SupplierPeriodTurnoverView object - this is used for cross referencing.
        private static string[] _fields = new string[] { "SupplierAccountNumber", 
			"PeriodReference", "StartDate", "EndDate", "InvoiceValueToDate", "CreditNoteValueToDate", 
            "CashValueToDate", "ProfitValueToDate", "InvoiceValueToDateInBase", "CredNoteValueToDateInBase", "CashValueToDateInBase", 
            "ProfitValueToDateInBase", "ExchangeRateGainOrLoss", "FinanceChargesApplied" };

        // Create a single object collections (and embedded view) to use for the class
        private ERPCollection<SupplierPeriodTurnoverView> _dataObject;

        /// <summary>
        /// Create a new instance of the SupplierPeriodTurnoverDataView
        /// </summary>
        public SupplierPeriodTurnoverDataView()
            :
            base()
        {
            // Set up the joins for the object and make a new collection
            List<Join> joins = new List<Join>();
            // Left outer joins keep a period value row even if its supplier account or analysis
            // period row is missing, leaving the joined columns such as SupplierAccountNumber and
            // the dates empty.
            Join Account = new Join("PLSupplierPeriodValue", "PLSupplierAccount", "PLSupplierAccountID", "PLSupplierAccountID");
            Account.Type = Sage.Common.Data.JoinType.LeftOuterJoin;
            joins.Add(Account);
            Join Period = new Join("PLSupplierPeriodValue", "PLAnalysisPeriod", "PLAnalysisPeriodID", "PLAnalysisPeriodID");
            Period.Type = Sage.Common.Data.JoinType.LeftOuterJoin;
            joins.Add(Period);
            _dataObject = new ERPCollection<SupplierPeriodTurnoverView>(joins);
        }

        /// <summary>
        /// Hard-code the ordering so that StartDate always comes first, and restrict the results to the
        /// current financial year.
        /// </summary>
        /// <param name="orderBy">Further orders, applied after StartDate</param>
        /// <param name="filterBy">A list of filters to apply to the search - 'StartDate' filters for the
        /// current financial year are added to it.</param>
        /// <returns>Returns the result of the business rule processing by wrapping an ERPDataList object.</returns>
        public override ERPDataList FetchData(List<OrderBy> orderBy, List<FilterBy> filterBy)
        {
            // StartDate is always the first sort key, so any caller sorts only order rows that
            // share the same period start date.
            OrderBy date = new OrderBy("StartDate", true);
            List<OrderBy> newOrder = new List<OrderBy>();
            newOrder.Add(date);
            // orderBy must not be null, because AddRange throws on a null list.
            newOrder.AddRange(orderBy); // Maintain any other orders after the date
            // Restrict to the current financial year
            // Query for relative pointers
            ERPCollection<SYSFinancialYearView> years = new ERPCollection<SYSFinancialYearView>(null);
            // Only the current year (0) and later years are needed, since the upper bound is taken
            // from the start of the next year (1).
            years.Query.Filters.Add(new Filter("YearRelativeToCurrentYear", Sage.Common.Data.FilterOperator.GreaterThanOrEqualTo, 0));
            // Sort
            years.Query.Sorts.Add(new Sort("YearRelativeToCurrentYear", true));
            years.Find();
            DateTime? lowerDate = null;
            DateTime? upperDate = null;
            // If the current year is missing, no lower bound is applied, and if no following year
            // is set up, no upper bound is applied, so the view can then return periods from other
            // years.
            foreach (SYSFinancialYearView year in years)
            {
                if (year.YearRelativeToCurrentYear == 0)
                {
                    lowerDate = year.FinancialYearStartDate;
                }

                if (year.YearRelativeToCurrentYear == 1)
                {
                    upperDate = year.FinancialYearStartDate;
                }
            }
            if (lowerDate.HasValue)
            {
                FilterBy lower = new FilterBy();
                lower.Name = "StartDate";
                lower.Operator = FilterOperator.GreaterThanOrEqual;
                // The date is passed as a short date string in the server's current culture, so
                // the filter parsing further down must read it in the same culture.
                lower.Value = lowerDate.Value.ToShortDateString();
                // These filters are appended to the caller's own list, so the passed-in list is
                // changed and a list reused across calls gains duplicate StartDate filters; a null
                // filterBy throws here.
                filterBy.Add(lower);
            }
            if (upperDate.HasValue)
            {
                FilterBy upper = new FilterBy();
                upper.Name = "StartDate";
                upper.Operator = FilterOperator.LessThan;
                // The upper bound is exclusive: with a current year starting 1 April 2023 and the
                // next on 1 April 2024, periods starting from 1 April 2023 up to 31 March 2024 are
                // kept.
                upper.Value = upperDate.Value.ToShortDateString();
                filterBy.Add(upper);
            }
            return base.FetchData(newOrder, filterBy);
        }

        #region DataView member overrides
        /// <summary>
        /// The name of the DataView
        /// </summary>
        public override string Name
        {
            get { return DATAVIEWNAME; }
        }

        /// <summary>
        /// The name of the 'foreign' field whose value must be passed to {link SetLinkFields} before fetching
        /// the data.
        /// </summary>
        public override string ForeignID
        {
            get
            {
                return "PLSupplierAccountID";
            }
        }

        /// <summary>
        /// Return the ObjectStore collection that the data view will fetch data from.
        /// </summary>
        protected override Sage.Common.DataAccess.ViewCollection DataObject
        {
            get { return _dataObject; }
        }

        /// <summary>
        /// The fields (in the order in which they are to be displayed) to be included in the data view.
        /// </summary>
        protected override string[] Fields
        {
            get { return _fields; }
        }

        /// <summary>
        /// The name of an XML data file that defines the available fields. The file must follow the format of the
        /// data view design files.
        /// If it is not provided, all public ObjectStore fields will be available.
        /// </summary>
        protected override string XMLFileName
        {
            get { return _xmlFileName; }
        }

        /// <summary>
        /// Filename to parse to retrieve customisations
        /// </summary>
        public override string CustomisationFileName
        {
            get
            {
                return _customisationFileName;
            }
        }

        /// <summary>
        /// Gets the prefix that external (i.e. web) software should use when retrieving or updating values in the 
        /// data view.
        /// </summary>
        public override string ExternalPrefix
        {
            get { return "S200plpto_"; }
        }

        #endregion
    }
}
