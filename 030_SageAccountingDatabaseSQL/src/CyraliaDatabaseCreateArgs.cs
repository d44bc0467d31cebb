using Sage.MMSAdmin.DBEngine.SQL;

namespace Sage.Accounting.Database.SQL
{
    /// <summary>
    /// Adds the current year and month to the base creation arguments so the setup scripts can set
    /// the company date.
    /// </summary>
    public class CyraliaDatabaseCreateArgs : DatabaseCreateArgs
    {
        /// <summary>
        /// Both fields default to 0 when the empty constructor is used, and nothing here checks the
        /// range.
        /// </summary>
        private int _oCurrentYear;
        private int _oCurrentMonth;

        /// <summary>
        /// Empty Constructor
        /// </summary>
        public CyraliaDatabaseCreateArgs() : base()
        { 
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="currentYear"></param>
        /// <param name="currentMonth"></param>
        public CyraliaDatabaseCreateArgs(int currentYear, int currentMonth) : base()
        {
            this._oCurrentYear = currentYear;
            // Month is stored as given; values outside 1 to 12 reach the script unchanged.
            this._oCurrentMonth = currentMonth;
        }

        /// <summary>
        /// Used to inform the TSQL script what the current year is so that it can
        /// initialise the Company Date correctly.
        /// </summary>
        public int CurrentYear
        {
            get
            {
                return _oCurrentYear;
            }
            set
            {
                _oCurrentYear = value;
            }
        }

        /// <summary>
        /// Used to inform the TSQL script what the current month is so that it can
        /// initialise the Company Date correctly. Should be between 1 and 12.
        /// </summary>
        public int CurrentMonth
        {
            get
            {
                return _oCurrentMonth;
            }
            set
            {
                _oCurrentMonth = value;
            }
        }
    }
}
