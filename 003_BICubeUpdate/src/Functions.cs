/*
 * Entry points, each of which builds a BIDatabase for one server and database, connects it, and
 * pushes a list of names into fixed dimensions. The analysis code name lists come from the
 * supplied data object. The search category and analysis code lists, plus the database name, are
 * read from the XML settings file for the given company number. Every call opens its own
 * connection and reads the file again. The true/false results of the Set calls are dropped, and no
 * cube is processed here.
 */
using System.Collections;

namespace BICubeUpdate
{
    public static class Functions
    {
        public static void UpdateAnalysisCodeNames(string ServerName, string AnalysisServicesDatabase, LorriNo.CyraliaData Data)
        {
            BIDatabase oBIDatabase = new BIDatabase(ServerName, AnalysisServicesDatabase);
            oBIDatabase.Connect();
            // The SOP name list goes to three dimensions and the POP list to two. Each call
            // compares and rebuilds its own dimension, using the given table for the key columns.
            oBIDatabase.SetAnalysisCodeNames("SOP Invoice Analysis" , "dbo_DWHSOPProfitabilityFact", Data.SOPAnalysisCodeNames);
            oBIDatabase.SetAnalysisCodeNames("Sales Order Book Analysis" , "dbo_DWHSOPOrderBookFact", Data.SOPAnalysisCodeNames);
            oBIDatabase.SetAnalysisCodeNames("Sales Despatches Analysis", "dbo_DWHSOPDespatchesFact", Data.SOPAnalysisCodeNames);
            oBIDatabase.SetAnalysisCodeNames("POP Invoice Analysis", "dbo_DWHPOPInvoiceCreditFact", Data.POPAnalysisCodeNames);
            oBIDatabase.SetAnalysisCodeNames("Purchases Supply Analysis", "dbo_DWHPOPSupplyFact", Data.POPAnalysisCodeNames);
        }

        //**********************************
        public static void UpdateSearchCategories(string ServerName, string companyNumber, string settingsFileName)
        {
            ArrayList oSearchCategories;
            Settings oSettings = new Settings();
            // The company number selects the Company element in the file. The list comes back
            // padded to MAX_SEARCH_CATEGORIES entries, which SetSearchCategories' check needs.
            oSearchCategories = oSettings.ReadSearchCategories(companyNumber, settingsFileName);
            string DatabaseName = oSettings.GetDatabaseName(companyNumber, settingsFileName);

            BIDatabase oBIDatabase = new BIDatabase(ServerName,DatabaseName);
            oBIDatabase.Connect();
            oBIDatabase.SetSearchCategories("Product", "dbo_DWHProduct", oSearchCategories);
        }

        //***********************
        public static void UpdateAnalysisCodes(string ServerName, string companyNumber, string settingsFileName)
        {
            // Sales codes are applied before purchase codes. Each step loads the settings file and
            // connects on its own, so an exception in the first step stops the second.
            UpdateSalesAnalysisCodes(ServerName, companyNumber, settingsFileName);
            UpdatePurchaseAnalysisCodes(ServerName, companyNumber, settingsFileName);
        }

        //*****************************
        public static void UpdateSalesAnalysisCodes(string ServerName, string companyNumber, string settingsFileName)
        {
            ArrayList oSOPAnalysisCodes;
            Settings oSettings = new Settings();
            oSOPAnalysisCodes = oSettings.ReadSalesAnalysisCodes(companyNumber,settingsFileName);
            string DatabaseName = oSettings.GetDatabaseName(companyNumber,settingsFileName);

            BIDatabase oBIDatabase = new BIDatabase(ServerName, DatabaseName);
            oBIDatabase.Connect();
            // Customer dimension attributes take their key columns from table DWHCustomer.
            // Supplier attributes below use DWHSupplier.
            oBIDatabase.SetAnalysisCodes("Customer", "DWHCustomer", oSOPAnalysisCodes);
        }

        //***********************
        public static void UpdatePurchaseAnalysisCodes(string ServerName, string companyNumber, string settingsFileName)
        {
            ArrayList oPOPAnalysisCodes;
            Settings oSettings = new Settings();

            oPOPAnalysisCodes = oSettings.ReadPurchaseAnalysisCodes(companyNumber, settingsFileName);
            string DatabaseName = oSettings.GetDatabaseName(companyNumber, settingsFileName);

            BIDatabase oBIDatabase = new BIDatabase(ServerName, DatabaseName);
            oBIDatabase.Connect();
            oBIDatabase.SetAnalysisCodes("Supplier", "DWHSupplier", oPOPAnalysisCodes);
        }

    }
}
