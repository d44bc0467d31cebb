/*
 * Reads lookup lists for a finance database over OLE DB and keeps them in eleven public
 * ArrayLists. GetData recreates every list, opens one connection through Connect, then runs the
 * eleven private loaders one after another on that connection and the single shared command
 * object, and closes it at the end. Each loader catches its own errors and clears only its own
 * list, so one failed query leaves the other lists filled. The two public by-ID lookups open their
 * own connection through Connect and close it after reading one row.
 */
using System;
using System.Collections;
using System.Linq;
using System.Data.OleDb;


namespace LorriNo
{
    /// <summary>
    /// Data class to populate data from Sage 200
    /// </summary>
    public class CyraliaData
    {
        /// <summary>
        /// The lists stay null until GetData runs; after it they are always non-null, even when the
        /// connection fails.
        /// </summary>
        public ArrayList Periods;
        public ArrayList FinYears;
        public ArrayList SearchCategories;
        public ArrayList SalesAnalysisCodes;
        public ArrayList PurchaseAnalysisCodes;
        public ArrayList PLLayouts;
        public ArrayList BSLayouts;
        public ArrayList SalesTradingPeriods;
        public ArrayList PurchaseTradingPeriods;
        public ArrayList SOPAnalysisCodeNames;
        public ArrayList POPAnalysisCodeNames;


        /// <summary>
        /// Kept from the constructor and only used when Connect opens a connection, so a bad string
        /// shows up as a failed connection rather than as an exception from the constructor.
        /// </summary>
        private string sConnectionString = "";
        // Made in Connect: where OLE DB is missing (Mono) making them throws, and that counts as a
        // failed connection.
        private System.Data.OleDb.OleDbConnection oConnection;
        /// <summary>
        /// One command is shared by every query; each loader sets its Connection and CommandText
        /// again before use, so the loaders depend on running one at a time.
        /// </summary>
        private System.Data.OleDb.OleDbCommand oCommand;

        public CyraliaData(string ConnectionString)
        {
            // No connection is opened here; nothing is read until GetData or a by-ID lookup is
            // called.
            sConnectionString = ConnectionString;
        }

        public void GetData()
        {
            // Lists are made anew on each call, so calling GetData twice replaces the old results
            // instead of appending duplicates.
            Periods = new ArrayList();
            FinYears = new ArrayList();
            SearchCategories = new ArrayList();
            SalesAnalysisCodes = new ArrayList();
            PurchaseAnalysisCodes = new ArrayList();
            PLLayouts = new ArrayList();
            BSLayouts = new ArrayList();
            SalesTradingPeriods = new ArrayList();
            PurchaseTradingPeriods = new ArrayList();
            SOPAnalysisCodeNames = new ArrayList();
            POPAnalysisCodeNames = new ArrayList();

            // On a failed connection the method returns with every list empty, and the close below
            // is skipped.
            if (!Connect())
                return;
 
            // Order among the loaders does not matter for their results, since each fills only its
            // own list. They must all finish before the connection is closed.
            GetFinPeriods();
            GetFinYears();
            GetSearchCategories();
            GetSalesAnalysisCodes();
            GetPurchaseAnalysisCodes();
            GetBSLayouts();
            GetPLLayouts();
            GetSLTradingPeriods();
            GetPLTradingPeriods();
            GetSOPAnalysisCodeNames();
            GetPOPAnalysisCodeNames();
            

            oConnection.Close();
        }

        /// <summary>
        /// Connect to Database
        /// </summary>
        /// <returns>true if successful</returns>
        private bool Connect()
        {
            // Any exception while creating or opening the connection is turned into false. That
            // includes an OLE DB provider that is not available.
            bool result = true;
            try
            {
                oConnection = new OleDbConnection();
                oCommand = new OleDbCommand();
                oConnection.ConnectionString = sConnectionString;
                oConnection.Open();
            }
            catch
            {
                result = false;
            }
            return result;
        }

        /// <summary>
        /// Query all Financial Periods
        /// </summary>
        private void GetFinPeriods()
        {
            try
            {
                // DISTINCT removes repeated period numbers. There is no ORDER BY, so the list
                // keeps whatever order the database returns.
                string sQuery = "select DISTINCT PeriodNumber FROM dbo.SYSAccountingPeriod";
                oCommand.Connection = oConnection;
                oCommand.CommandText = sQuery;
                OleDbDataReader reader = oCommand.ExecuteReader();
                while (reader.Read())
                {
                    // Values are added as the raw objects from the reader, not as strings.
                    Periods.Add(reader[0]);
                }
                reader.Close();
            }
            catch
            {
                Periods.Clear();
            }

        }

        /// <summary>
        /// Query all Financial Years
        /// </summary>
        private void GetFinYears()
        {
            try
            {
                // Periods are grouped by their year's start date. The latest period end date in
                // each group is taken as the year's end, and years are sorted oldest first.
                string sQuery = "select FinancialYearStartDate, MAX(EndDate) FROM SYSAccountingPeriod inner join SYSFinancialYear on SYSAccountingPeriod.SYSFinancialYearID = SYSFinancialYear.SYSFinancialYearID GROUP BY FinancialYearStartDate order by FinancialYearStartDate";
                oCommand.Connection = oConnection;
                oCommand.CommandText = sQuery;
                OleDbDataReader reader = oCommand.ExecuteReader();
                DateTime startdate;
                DateTime enddate;
                while (reader.Read())
                {
                    startdate = reader.GetDateTime(0);
                    enddate = reader.GetDateTime(1);
                    // A year that starts and ends in the same calendar year shows one number, for
                    // example 1 Jan 2024 to 31 Dec 2024 gives "2024". A split year shows both, for
                    // example 1 Apr 2023 to 31 Mar 2024 gives "2023-2024".
                    if (startdate.Year == enddate.Year)
                        FinYears.Add(startdate.Year.ToString());
                    else
                        FinYears.Add(startdate.Year.ToString() + "-" + enddate.Year.ToString());
                }
                reader.Close();
            }
            catch
            {
                // A failure partway through, such as a null date making GetDateTime throw, drops
                // any years already added rather than leaving a partial list.
                FinYears.Clear();
            }

        }

        /// <summary>
        /// Query SOP analysis code short names
        /// using code translate if exists
        /// </summary>
        private void GetSOPAnalysisCodeNames()
        {
            // The left join keeps codes with no linked heading. COALESCE takes the heading's name
            // when there is one and otherwise the code's own label. Rows are ordered by code ID,
            // so list position follows ID order.
            string sQuery = "select COALESCE(B.[Name], A.AnalysisCodeLabel) AS AnalysisCodeLabel from SOPAnalysisCode AS A LEFT OUTER JOIN SYSTraderAnalysisHeading AS B ON A.SYSTraderAnalysisHeadingID = B.SYSTraderAnalysisHeadingID ORDER BY A.SOPAnalysisCodeID";
            try
            {
                oCommand.Connection = oConnection;
                oCommand.CommandText = sQuery;
                OleDbDataReader reader = oCommand.ExecuteReader();
                while (reader.Read())
                {
                    SOPAnalysisCodeNames.Add(reader[0]);
                }
                reader.Close();
            }
            catch
            {
                SOPAnalysisCodeNames.Clear();
            }

        }

        private void GetPOPAnalysisCodeNames()
        {
            // Same as the SOP query, but for purchase order analysis codes and their headings.
            string sQuery = "select COALESCE(B.[Name], A.AnalysisCodeLabel) AS AnalysisCodeLabel from POPAnalysisCode AS A LEFT OUTER JOIN SYSTraderAnalysisHeading AS B ON A.SYSTraderAnalysisHeadingID = B.SYSTraderAnalysisHeadingID ORDER BY A.POPAnalysisCodeID";
            try
            {
                oCommand.Connection = oConnection;
                oCommand.CommandText = sQuery;
                OleDbDataReader reader = oCommand.ExecuteReader();
                while (reader.Read())
                {
                    POPAnalysisCodeNames.Add(reader[0]);
                }
                reader.Close();
            }
            catch
            {
                POPAnalysisCodeNames.Clear();
            }

        }

        /// <summary>
        /// Query all Cyralia Search Categories
        /// </summary>
        private void GetSearchCategories()
        {
            string sQuery = "select Name from SearchCategory";
            try
            {
                oCommand.Connection = oConnection;
                oCommand.CommandText = sQuery;
                OleDbDataReader reader = oCommand.ExecuteReader();
                while (reader.Read())
                {
                    SearchCategories.Add(reader[0]);
                }
                reader.Close();
            }
            catch
            {
                SearchCategories.Clear();
            }

        }

        /// <summary>
        /// Query all Cyralia Sales Analyis Code Names
        /// </summary>
        private void GetSalesAnalysisCodes()
        {
            // Headings are filtered by comparing the flag with the string 'True'. The purchase
            // version below uses the supplier flag instead.
            string sQuery = "select Name from SYSTraderAnalysisHeading where UseForCustomerAccount='True'";
            try
            {
                oCommand.Connection = oConnection;
                oCommand.CommandText = sQuery;
                OleDbDataReader reader = oCommand.ExecuteReader();
                while (reader.Read())
                {
                    SalesAnalysisCodes.Add(reader[0]);
                }
                reader.Close();
            }
            catch
            {
                SalesAnalysisCodes.Clear();
            }

        }

        private void GetPurchaseAnalysisCodes()
        {
            string sQuery = "select Name from SYSTraderAnalysisHeading where UseForSupplierAccount='True'";
            try
            {
                oCommand.Connection = oConnection;
                oCommand.CommandText = sQuery;
                OleDbDataReader reader = oCommand.ExecuteReader();
                while (reader.Read())
                {
                    PurchaseAnalysisCodes.Add(reader[0]);
                }
                reader.Close();
            }
            catch
            {
                PurchaseAnalysisCodes.Clear();
            }
        }

        /// <summary>
        /// Query all Cyralia Balance Sheet Layouts
        /// </summary>
        private void GetBSLayouts()
        {
            // Only layouts with report type ID 1 go into BSLayouts. GetPLLayouts uses 0 for the
            // other list.
            string sQuery = "SELECT Name FROM NLFinancialReportLayout where NLAccountReportTypeID=1";
            try
            {
                oCommand.Connection = oConnection;
                oCommand.CommandText = sQuery;
                OleDbDataReader reader = oCommand.ExecuteReader();
                while (reader.Read())
                {
                    BSLayouts.Add(reader[0]);
                }
                reader.Close();
            }
            catch
            {
                BSLayouts.Clear();
            }

        }

        /// <summary>
        /// Query all Cyralia P and L Layouts
        /// </summary>
        private void GetPLLayouts()
        {
            string sQuery = "SELECT Name FROM NLFinancialReportLayout where NLAccountReportTypeID=0";
            try
            {
                oCommand.Connection = oConnection;
                oCommand.CommandText = sQuery;
                OleDbDataReader reader = oCommand.ExecuteReader();
                while (reader.Read())
                {
                    PLLayouts.Add(reader[0]);
                }
                reader.Close();
            }
            catch
            {
                PLLayouts.Clear();
            }

        }

        /// <summary>
        /// Query Sales Trading Periods
        /// unless Account Periods are used as trading periods in Cyralia settings
        /// </summary>
        private void GetSLTradingPeriods()
        {
            // The setting is read first. When it is true the period query is skipped and the list
            // stays empty, the same result a caller sees after an error.
            string sCheck = "SELECT  UseAccountPeriodsAsTradPeriods from SLSetting";
            string sQuery = "SELECT SLAnalysisPeriodID, PeriodReference, EndDate FROM SLAnalysisPeriod order by StartDate";
            bool UseFinPeriods = false;

            try
            {
                oCommand.Connection = oConnection;
                oCommand.CommandText = sCheck;
                // If the setting query returns no row, ExecuteScalar gives null and
                // Convert.ToBoolean turns that into false, so analysis periods are loaded. A
                // database null throws instead, and the catch clears the list.
                UseFinPeriods = Convert.ToBoolean(oCommand.ExecuteScalar());
                if (!UseFinPeriods)
                {
                    oCommand.CommandText = sQuery;
                    OleDbDataReader reader = oCommand.ExecuteReader();
                    while (reader.Read())
                    {
                        // The display text is the period reference, " - ", and the end date in the
                        // current culture's short date format. For example, reference "P1" ending
                        // 31/01/2024 gives "P1 - 31/01/2024" under a day-first culture. The period
                        // ID is passed as text for the second argument.
                        SalesTradingPeriods.Add(new AnalysisTradingPeriod(reader[1].ToString() + " - " + Convert.ToDateTime(reader[2]).ToShortDateString(), reader[0].ToString()));
                    }
                    reader.Close();
                }
            }
            catch
            {
                SalesTradingPeriods.Clear();
            }

        }

        /// <summary>
        /// retrieve Sales trading period details
        /// </summary>
        public AnalysisTradingPeriod GetSLTradingPeriodbyID(string id)
        {
            AnalysisTradingPeriod result = null;

            try
            {
                // A null id converts to 0 and a non-numeric id throws into the empty catch. Either
                // way, like zero or a negative number, it yields null without querying the
                // database.
                Int64 analysisid = Convert.ToInt64(id);
                if (analysisid > 0)
                {
                    // The id is built into the SQL as the converted Int64's text, not as the
                    // caller's string.
                    string sQuery = "SELECT SLAnalysisPeriodID, PeriodReference, EndDate FROM SLAnalysisPeriod where slanalysisperiodid = "+analysisid.ToString();

                    // Connect replaces the shared connection and command fields. Its result is not
                    // checked, so a failed open surfaces as an exception from ExecuteReader, which
                    // is swallowed and gives null.
                    Connect();
                    oCommand.Connection = oConnection;
                    oCommand.CommandText = sQuery;
                    OleDbDataReader reader = oCommand.ExecuteReader();
                    // Only the first row is read. No matching row leaves the result null.
                    if (reader.Read())
                    {
                        result = new AnalysisTradingPeriod(reader[1].ToString() + " - " + Convert.ToDateTime(reader[2]).ToShortDateString(), reader[0].ToString());
                    }
                    reader.Close();
                    // The connection is closed here only on the success path. After an exception,
                    // the catch does not close it.
                    oConnection.Close();
                }


            }
            catch
            {
            }

            return result;
        }

        /// <summary>
        /// retrieve Purchase trading period details
        /// </summary>
        public AnalysisTradingPeriod GetPLTradingPeriodbyID(string id)
        {
            AnalysisTradingPeriod result = null;

            try
            {
                Int64 analysisid = Convert.ToInt64(id);
                if (analysisid > 0)
                {
                    // Same lookup as GetSLTradingPeriodbyID, against the purchase analysis period
                    // table and its ID column.
                    string sQuery = "SELECT PLAnalysisPeriodID, PeriodReference, EndDate FROM PLAnalysisPeriod where planalysisperiodid = " + analysisid.ToString();

                    Connect();
                    oCommand.Connection = oConnection;
                    oCommand.CommandText = sQuery;
                    OleDbDataReader reader = oCommand.ExecuteReader();
                    if (reader.Read())
                    {
                        result = new AnalysisTradingPeriod(reader[1].ToString() + " - " + Convert.ToDateTime(reader[2]).ToShortDateString(), reader[0].ToString());
                    }
                    reader.Close();
                    oConnection.Close();
                }


            }
            catch
            {
            }

            return result;
        }

        /// <summary>
        /// Query Purchase Trading Periods
        /// unless Account Periods are used as trading periods in Cyralia settings
        /// </summary>
        private void GetPLTradingPeriods()
        {
            // Purchase counterpart of GetSLTradingPeriods: the purchase setting decides whether
            // purchase analysis periods are loaded.
            string sCheck = "SELECT  UseAccountPeriodsAsTradPeriods from PLSetting";
            string sQuery = "SELECT PLAnalysisPeriodID, PeriodReference, EndDate FROM PLAnalysisPeriod order by StartDate";
            bool UseFinPeriods = false;
            
            try
            {
                oCommand.Connection = oConnection;
                oCommand.CommandText = sCheck;
                UseFinPeriods = Convert.ToBoolean(oCommand.ExecuteScalar());
                if (!UseFinPeriods)
                {
                    oCommand.CommandText = sQuery;
                    OleDbDataReader reader = oCommand.ExecuteReader();
                    while (reader.Read())
                    {
                        // The label is built the same way as for sales periods: reference, " - ",
                        // then the short end date, with the ID as the second argument.
                        PurchaseTradingPeriods.Add(new AnalysisTradingPeriod(reader[1].ToString() + " - " + Convert.ToDateTime(reader[2]).ToShortDateString(), reader[0].ToString()));
                    }
                    reader.Close();
                }
            }
            catch
            {
                PurchaseTradingPeriods.Clear();
            }

        }


    }
}
