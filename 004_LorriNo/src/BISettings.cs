/*
 * Keeps per-company settings in one XML file, under a CyraliaBI root element with one Company
 * element per company number, and maps them onto flat string properties. The constructor prepares
 * the file in one of three ways: it converts a legacy file keyed by company name, creates an empty
 * file, or refreshes the stored company names from the client API. LoadSettings reloads the file
 * and copies one company's child elements into fields. Callers then edit the properties, may run
 * ValidateSettings, and call UpdateSettings to write every field back and save. All methods share
 * the single XmlDocument in xmlDoc, and each saving method writes the whole document.
 */
using System;
using System.IO;
using System.Collections;
using System.Xml;
using System.Xml.XPath;
using System.Diagnostics;
using System.Collections.Generic;
using System.Text;
using CalbeLor.SAA.Client;

namespace LorriNo
{
    /// <summary>
    /// Each instance is bound to one company number. Every lookup, update and delete selects the
    /// Company element whose CompanyNumber attribute equals that number. The numbered properties,
    /// such as SalesAnalysisCode1 to 5, are what UpdateSettings writes. The ArrayList properties
    /// are only filled by LoadSettings and rebuilt by UpdateSettings.
    /// </summary>
    public class BISettings
    {
        #region Constructors & Destructors

        public BISettings(string companyName, string companyNumber)
        {
            // A blank document so that xmlDoc is never null. ConvertSettingsFile, SaveSettingsFile
            // or UpdateCompanyNames then loads or replaces it, so after construction it holds what
            // the new settings file contains.
            xmlDoc = new XmlDocument();

            _companyNumber = companyNumber;
            _companyName = companyName;

            // The name refresh runs only when ConvertSettingsFile returns false, meaning no legacy
            // file existed and the new file was already on disk. After a conversion or a freshly
            // created file, the names stay as written that time.
            if (!ConvertSettingsFile())
                UpdateCompanyNames();
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Reloads the whole file from disk, which discards any unsaved edits in xmlDoc, then
        /// copies this company's values into the fields. Returns false when no Company element
        /// matches the number. In that case the fields reset by InitialiseSettings stay empty, but
        /// the numbered properties keep what they held before, since InitialiseSettings does not
        /// clear them. Each child element is optional: a missing element or attribute reads as an
        /// empty string, because GetAttribute returns one.
        /// </summary>
        public bool LoadSettings()
        {
            XPathNodeIterator xmlNodeItr;
            bool result = true;

            // Resets the fields and replaces the five ArrayLists with new instances. Lists
            // obtained earlier through the list properties no longer reflect this object's state.
            InitialiseSettings();

            // Load throws if the file is missing or is not well-formed XML; the constructor
            // creates the file when it is absent.
            xmlDoc.Load(BISettings.NewSettingsFile);

            XPathNavigator xPathNavigator = xmlDoc.CreateNavigator();

            xmlNodeItr = xPathNavigator.Select("/CyraliaBI/Company[@CompanyNumber='" + _companyNumber + "']");

            Trace.Assert(_companyNumber != "", "Company number has not been set !");

            if (xmlNodeItr.MoveNext())
            {
                // load values from file
                XPathNodeIterator xmlAttributes;
                // Each later Select is relative to this Company node, so only its direct children
                // are read. If a child name appears more than once, only the first occurrence
                // counts.
                XPathNavigator companyNav = xmlNodeItr.Current;

                xmlAttributes = companyNav.Select("CyraliaDB");
                if (xmlAttributes.MoveNext())
                    sCyraliaDBName = xmlAttributes.Current.GetAttribute("Name", "");
                xmlAttributes = companyNav.Select("DWHDB");
                if (xmlAttributes.MoveNext())
                    sDataWarehouseName = xmlAttributes.Current.GetAttribute("Name", "");
                xmlAttributes = companyNav.Select("CubeDatabase");
                if (xmlAttributes.MoveNext())
                    sCubeDatabaseName = xmlAttributes.Current.GetAttribute("Name", "");
                xmlAttributes = companyNav.Select("CurrentPeriod");
                if (xmlAttributes.MoveNext())
                {
                    sCurrentFinancialPeriod = xmlAttributes.Current.GetAttribute("Period", "");
                    sCurrentFinancialYear = xmlAttributes.Current.GetAttribute("Year", "");
                }
                xmlAttributes = companyNav.Select("CurrentMonth");
                if (xmlAttributes.MoveNext())
                {
                    sCurrentMonth = xmlAttributes.Current.GetAttribute("Month", "");
                    sCurrentYear = xmlAttributes.Current.GetAttribute("Year", "");
                }
                xmlAttributes = companyNav.Select("CurrentSLTradingPeriod");
                // The stored Reference goes into the ID string through its private setter. Neither
                // the CurrentSalesTradingPeriod object nor the Reference property is set here, and
                // UpdateSettings writes the object's ID, not this string.
                if (xmlAttributes.MoveNext())
                    CurrentSalesTradingPeriodID = xmlAttributes.Current.GetAttribute("Reference", "");
                xmlAttributes = companyNav.Select("CurrentPLTradingPeriod");
                if (xmlAttributes.MoveNext())
                    CurrentPurchaseTradingPeriodID = xmlAttributes.Current.GetAttribute("Reference", "");
                xmlAttributes = companyNav.Select("DefaultBSLayout");
                if (xmlAttributes.MoveNext())
                    sDefaultBSLayout = xmlAttributes.Current.GetAttribute("Name", "");
                xmlAttributes = companyNav.Select("DefaultPLLayout");
                if (xmlAttributes.MoveNext())
                    sDefaultPLLayout = xmlAttributes.Current.GetAttribute("Name", "");
                xmlAttributes = companyNav.Select("Dates");
                if (xmlAttributes.MoveNext())
                {
                    sStartDate = xmlAttributes.Current.GetAttribute("StartDate", "");
                    sEndDate = xmlAttributes.Current.GetAttribute("EndDate", "");
                }
                xmlAttributes = companyNav.Select("RunType");
                if (xmlAttributes.MoveNext())
                    sRunType = xmlAttributes.Current.GetAttribute("Type", "");

                // Every Name element under SalesAnalysisCodes is collected in document order. More
                // than five stay in the list, but only the first five reach the numbered
                // properties.
                xmlAttributes = companyNav.Select("SalesAnalysisCodes/AnalysisCode/Name");
                while (xmlAttributes.MoveNext())
                    salesAnalysisCodes.Add(xmlAttributes.Current.Value);

                // Pads the list with empty strings up to five entries, so the five index reads
                // below cannot go out of range. For example, two stored codes give Count 2;
                // counters 3, 4 and 5 each add one blank, making Count 5 and leaving
                // SalesAnalysisCode3 to 5 empty. A list that already has five or more entries gets
                // nothing added.
                for (int counter = 1; counter <= 5; counter++)
                {
                    if (counter > salesAnalysisCodes.Count)
                        salesAnalysisCodes.Add("");
                }

                this.SalesAnalysisCode1 = salesAnalysisCodes[0].ToString();
                this.SalesAnalysisCode2 = salesAnalysisCodes[1].ToString();
                this.SalesAnalysisCode3 = salesAnalysisCodes[2].ToString();
                this.SalesAnalysisCode4 = salesAnalysisCodes[3].ToString();
                this.SalesAnalysisCode5 = salesAnalysisCodes[4].ToString();

                xmlAttributes = companyNav.Select("SearchCategoryNames/SearchCategoryName/Name");
                while (xmlAttributes.MoveNext())
                    searchCategories.Add(xmlAttributes.Current.Value);

                // The same padding, up to ten entries for the ten search category properties.
                for (int counter = 1; counter <= 10; counter++)
                {
                    if (counter > searchCategories.Count)
                        searchCategories.Add("");
                }

                this.SearchCategory1 = searchCategories[0].ToString();
                this.SearchCategory2 = searchCategories[1].ToString();
                this.SearchCategory3 = searchCategories[2].ToString();
                this.SearchCategory4 = searchCategories[3].ToString();
                this.SearchCategory5 = searchCategories[4].ToString();
                this.SearchCategory6 = searchCategories[5].ToString();
                this.SearchCategory7 = searchCategories[6].ToString();
                this.SearchCategory8 = searchCategories[7].ToString();
                this.SearchCategory9 = searchCategories[8].ToString();
                this.SearchCategory10 = searchCategories[9].ToString();

                xmlAttributes = companyNav.Select("PurchaseAnalysisCodes/AnalysisCode/Name");
                while (xmlAttributes.MoveNext())
                    purchaseAnalysisCodes.Add(xmlAttributes.Current.Value);

                // Padded to five entries, matching the five numbered purchase analysis code
                // properties.
                for (int counter = 1; counter <= 5; counter++)
                {
                    if (counter > purchaseAnalysisCodes.Count)
                        purchaseAnalysisCodes.Add("");
                }

                this.PurchaseAnalysisCode1 = purchaseAnalysisCodes[0].ToString();
                this.PurchaseAnalysisCode2 = purchaseAnalysisCodes[1].ToString();
                this.PurchaseAnalysisCode3 = purchaseAnalysisCodes[2].ToString();
                this.PurchaseAnalysisCode4 = purchaseAnalysisCodes[3].ToString();
                this.PurchaseAnalysisCode5 = purchaseAnalysisCodes[4].ToString();

                // Discount bands are read as text from the UpperValue elements. They are not
                // parsed here, so non-numeric text loads without error and is only rejected by
                // ValidateSettings.
                xmlAttributes = companyNav.Select("SalesDiscountBands/DiscountBand/UpperValue");
                while (xmlAttributes.MoveNext())
                    salesDiscountBands.Add(xmlAttributes.Current.Value);

                // Padded to six entries, one per numbered sales discount band property.
                for (int counter = 1; counter <= 6; counter++)
                {
                    if (counter > salesDiscountBands.Count)
                        salesDiscountBands.Add("");
                }

                this.SalesDiscountBand1 = salesDiscountBands[0].ToString();
                this.SalesDiscountBand2 = salesDiscountBands[1].ToString();
                this.SalesDiscountBand3 = salesDiscountBands[2].ToString();
                this.SalesDiscountBand4 = salesDiscountBands[3].ToString();
                this.SalesDiscountBand5 = salesDiscountBands[4].ToString();
                this.SalesDiscountBand6 = salesDiscountBands[5].ToString();

                xmlAttributes = companyNav.Select("PurchaseDiscountBands/DiscountBand/UpperValue");
                while (xmlAttributes.MoveNext())
                    purchaseDiscountBands.Add(xmlAttributes.Current.Value);

                // Padded to six entries for the purchase bands in the same way.
                for (int counter = 1; counter <= 6; counter++)
                {
                    if (counter > purchaseDiscountBands.Count)
                        purchaseDiscountBands.Add("");
                }

                this.PurchaseDiscountBand1 = purchaseDiscountBands[0].ToString();
                this.PurchaseDiscountBand2 = purchaseDiscountBands[1].ToString();
                this.PurchaseDiscountBand3 = purchaseDiscountBands[2].ToString();
                this.PurchaseDiscountBand4 = purchaseDiscountBands[3].ToString();
                this.PurchaseDiscountBand5 = purchaseDiscountBands[4].ToString();
                this.PurchaseDiscountBand6 = purchaseDiscountBands[5].ToString();
            }
            else
                // not found
                result = false;

            return (result);
        }

        /// <summary>
        /// Checks the numbered properties, not the file, in a fixed order: sales bands, purchase
        /// bands, sales codes, purchase codes, search categories, financial period, then calendar
        /// month. Each check runs only if all earlier ones passed, so ErrorMessage holds the first
        /// failure's text. On success the last check leaves it empty. UpdateSettings does not call
        /// this method.
        /// </summary>
        public bool ValidateSettings(out string ErrorMessage)
        {
            bool bRet = true;
            ArrayList discBandsList = new ArrayList();

            // Blank bands are dropped before the ordering check, so gaps between bands are
            // ignored. For example, Band1 "10", Band2 "" and Band3 "5" become the list [10, 5],
            // which fails the ordering rule. Whitespace-only text is not equal to "" and so passes
            // this filter; ValidateDiscountBands then treats it as zero.
            if (this.SalesDiscountBand1 != "")
                discBandsList.Add(this.SalesDiscountBand1);

            if (this.SalesDiscountBand2 != "")
                discBandsList.Add(this.SalesDiscountBand2);

            if (this.SalesDiscountBand3 != "")
                discBandsList.Add(this.SalesDiscountBand3);

            if (this.SalesDiscountBand4 != "")
                discBandsList.Add(this.SalesDiscountBand4);

            if (this.SalesDiscountBand5 != "")
                discBandsList.Add(this.SalesDiscountBand5);

            if (this.SalesDiscountBand6 != "")
                discBandsList.Add(this.SalesDiscountBand6);

            bRet = ValidateDiscountBands(discBandsList, out ErrorMessage);

            if (bRet)
            {
                // The same list object is reused, so it must be cleared before the purchase bands
                // are added.
                discBandsList.Clear();
            
                if (this.PurchaseDiscountBand1 != "")
                    discBandsList.Add(this.PurchaseDiscountBand1);

                if (this.PurchaseDiscountBand2 != "")
                    discBandsList.Add(this.PurchaseDiscountBand2);

                if (this.PurchaseDiscountBand3 != "")
                    discBandsList.Add(this.PurchaseDiscountBand3);

                if (this.PurchaseDiscountBand4 != "")
                    discBandsList.Add(this.PurchaseDiscountBand4);

                if (this.PurchaseDiscountBand5 != "")
                    discBandsList.Add(this.PurchaseDiscountBand5);

                if (this.PurchaseDiscountBand6 != "")
                    discBandsList.Add(this.PurchaseDiscountBand6);

                bRet = ValidateDiscountBands(discBandsList, out ErrorMessage);
            }

            ArrayList anaCodeList = new ArrayList();

            if (bRet)
            {
                // Analysis codes go in with their blanks, because ValidateAnalysisCodes skips
                // empty entries itself; only duplicates among the non-blank codes fail.
                anaCodeList.Add(this.SalesAnalysisCode1);
                anaCodeList.Add(this.SalesAnalysisCode2);
                anaCodeList.Add(this.SalesAnalysisCode3);
                anaCodeList.Add(this.SalesAnalysisCode4);
                anaCodeList.Add(this.SalesAnalysisCode5);

                bRet = ValidateAnalysisCodes(anaCodeList, out ErrorMessage);
            }

            if (bRet)
            {
                anaCodeList.Clear();
                anaCodeList.Add(this.PurchaseAnalysisCode1);
                anaCodeList.Add(this.PurchaseAnalysisCode2);
                anaCodeList.Add(this.PurchaseAnalysisCode3);
                anaCodeList.Add(this.PurchaseAnalysisCode4);
                anaCodeList.Add(this.PurchaseAnalysisCode5);

                bRet = ValidateAnalysisCodes(anaCodeList, out ErrorMessage);
            }

            ArrayList catNamesList = new ArrayList();

            if (bRet)
            {
                // All ten search categories go in with their blanks; only a repeated non-blank
                // name fails.
                catNamesList.Add(this.SearchCategory1);
                catNamesList.Add(this.SearchCategory2);
                catNamesList.Add(this.SearchCategory3);
                catNamesList.Add(this.SearchCategory4);
                catNamesList.Add(this.SearchCategory5);
                catNamesList.Add(this.SearchCategory6);
                catNamesList.Add(this.SearchCategory7);
                catNamesList.Add(this.SearchCategory8);
                catNamesList.Add(this.SearchCategory9);
                catNamesList.Add(this.SearchCategory10);

                bRet = ValidateSearchCategories(catNamesList, out ErrorMessage);
            }

            if (bRet)
                bRet = ValidateCurrentPeriod(out ErrorMessage);

            if (bRet)
                bRet = ValidateCalendarMonth(out ErrorMessage);

            return (bRet);
        }

        /// <summary>
        /// Writes every field for this company into xmlDoc and saves the whole document to the new
        /// settings file. It edits the in-memory document as left by the constructor or the last
        /// load, without rereading the file. It returns false and writes nothing only when the
        /// document has no CyraliaBI root. The numbered properties are the source for the list
        /// sections: the ArrayList fields are cleared and rebuilt from them, so edits made directly
        /// through the list properties are overwritten.
        /// </summary>
        public bool UpdateSettings()
        {
            Trace.Assert(_companyNumber != "", "Company number has not been set !");

            bool result = true;

            XPathNodeIterator xmlAttributes;

            string sAttributes, sElts,
                sCurrentSalesTradingPeriodRef, sCurrentPurchaseTradingPeriodRef;

            StringBuilder sb;

            int index;

            // get a navigator for the settings file
            XPathNavigator xPathNavigator = xmlDoc.CreateNavigator();
            // If this company has no node yet, the else branch appends a new Company element under
            // the CyraliaBI root, carrying the number and the name.
            XPathNodeIterator xmlNodeItr = xPathNavigator.Select("/CyraliaBI/Company[@CompanyNumber='" + _companyNumber + "']");

            // A placeholder so the variable is assigned on every path. Both branches below repoint
            // it at the Company node, and on the false path it is never used.
            XPathNavigator xPathNavigator2 = xPathNavigator.Clone();

            if (xmlNodeItr.MoveNext())
            {
                // point our navigator at the company node
                xPathNavigator2 = xmlNodeItr.Current;
            }
            else
            {
                // add a company node
                xmlNodeItr = xPathNavigator.Select("/CyraliaBI");
                if (xmlNodeItr.MoveNext())
                {
                    // Values are passed through CheckXml because AppendChild parses the string as
                    // XML. An ampersand or double quote in a name would otherwise make the
                    // fragment invalid.
                    sElts = "<Company CompanyNumber=\"" + CheckXml(_companyNumber) + "\" Name=\"" + CheckXml(_companyName) + "\"></Company>";
                    xmlNodeItr.Current.AppendChild(sElts);

                    // select the new company node
                    xmlNodeItr = xPathNavigator.Select("/CyraliaBI/Company[@CompanyNumber='" + _companyNumber + "']");
                    // The Company element appended just above carries this number, so this query
                    // finds it.
                    xmlNodeItr.MoveNext();

                    // point our navigator at the company node
                    xPathNavigator2 = xmlNodeItr.Current;
                }
                else
                    result = false;
            }

            if (result)
            {
                // update company node
                sAttributes = "<CyraliaDB Name=\"" + CheckXml(this.CyraliaDatabaseName) + "\"/>";
                // Every setting follows the same pattern: replace the existing child element
                // whole, or append one when it is absent. A replaced element keeps its position;
                // appended elements go at the end of the Company node, in the order of these
                // steps.
                xmlAttributes = xPathNavigator2.Select("CyraliaDB");
                if (xmlAttributes.MoveNext())
                    xmlAttributes.Current.ReplaceSelf(sAttributes);
                else
                    xPathNavigator2.AppendChild(sAttributes);

                sAttributes = "<DWHDB Name=\"" + CheckXml(this.DataWarehouseName) + "\"/>";
                xmlAttributes = xPathNavigator2.Select("DWHDB");
                if (xmlAttributes.MoveNext())
                    xmlAttributes.Current.ReplaceSelf(sAttributes);
                else
                    xPathNavigator2.AppendChild(sAttributes);

                sAttributes = "<CubeDatabase Name=\"" + CheckXml(this.CubeDatabaseName) + "\"/>";
                xmlAttributes = xPathNavigator2.Select("CubeDatabase");
                if (xmlAttributes.MoveNext())
                    xmlAttributes.Current.ReplaceSelf(sAttributes);
                else
                    xPathNavigator2.AppendChild(sAttributes);

                sAttributes = "<CurrentPeriod Period=\"" + CheckXml(this.CurrentFinancialPeriod) + "\" Year=\"" + CheckXml(this.CurrentFinancialYear) + "\"/>";
                xmlAttributes = xPathNavigator2.Select("CurrentPeriod");
                if (xmlAttributes.MoveNext())
                    xmlAttributes.Current.ReplaceSelf(sAttributes);
                else
                    xPathNavigator2.AppendChild(sAttributes);

                sAttributes = "<CurrentMonth Month=\"" + CheckXml(this.CurrentMonth) + "\" Year=\"" + CheckXml(this.CurrentYear) + "\"/>";
                xmlAttributes = xPathNavigator2.Select("CurrentMonth");
                if (xmlAttributes.MoveNext())
                    xmlAttributes.Current.ReplaceSelf(sAttributes);
                else
                    xPathNavigator2.AppendChild(sAttributes);

                // The Reference attribute comes from the CurrentSalesTradingPeriod object's ID,
                // not from CurrentSalesTradingPeriodID. When no object is set, an empty Reference
                // is written over any stored one.
                sCurrentSalesTradingPeriodRef = "";
                if (oCurrentSalesTradingPeriod != null)
                    sCurrentSalesTradingPeriodRef = oCurrentSalesTradingPeriod.ID;
                sAttributes = "<CurrentSLTradingPeriod Reference=\"" + CheckXml(sCurrentSalesTradingPeriodRef) + "\"/>";
                xmlAttributes = xPathNavigator2.Select("CurrentSLTradingPeriod");
                if (xmlAttributes.MoveNext())
                    xmlAttributes.Current.ReplaceSelf(sAttributes);
                else
                    xPathNavigator2.AppendChild(sAttributes);

                // Same rule for the purchase period: the object's ID is used, or an empty string
                // when the object is null.
                sCurrentPurchaseTradingPeriodRef = "";
                if (oCurrentPurchaseTradingPeriod != null)
                    sCurrentPurchaseTradingPeriodRef = oCurrentPurchaseTradingPeriod.ID;
                sAttributes = "<CurrentPLTradingPeriod Reference=\"" + CheckXml(sCurrentPurchaseTradingPeriodRef) + "\"/>";
                xmlAttributes = xPathNavigator2.Select("CurrentPLTradingPeriod");
                if (xmlAttributes.MoveNext())
                    xmlAttributes.Current.ReplaceSelf(sAttributes);
                else
                    xPathNavigator2.AppendChild(sAttributes);

                sAttributes = "<DefaultBSLayout Name=\"" + CheckXml(this.DefaultBalanceSheetLayout) + "\"/>";
                xmlAttributes = xPathNavigator2.Select("DefaultBSLayout");
                if (xmlAttributes.MoveNext())
                    xmlAttributes.Current.ReplaceSelf(sAttributes);
                else
                    xPathNavigator2.AppendChild(sAttributes);

                sAttributes = "<DefaultPLLayout Name=\"" + CheckXml(this.DefaultProfitandLossLayout) + "\"/>";
                xmlAttributes = xPathNavigator2.Select("DefaultPLLayout");
                if (xmlAttributes.MoveNext())
                    xmlAttributes.Current.ReplaceSelf(sAttributes);
                else
                    xPathNavigator2.AppendChild(sAttributes);

                // Rebuilds the list from the ten numbered properties and skips blanks, so gaps
                // close up. For example, SearchCategory1 "A", SearchCategory2 "" and
                // SearchCategory3 "B" are written as two names, and the next LoadSettings puts "B"
                // into SearchCategory2.
                searchCategories.Clear();
                
                
                if (this.SearchCategory1 != "")
                    searchCategories.Add(this.SearchCategory1);

                if (this.SearchCategory2 != "")
                    searchCategories.Add(this.SearchCategory2);

                if (this.SearchCategory3 != "")
                    searchCategories.Add(this.SearchCategory3);

                if (this.SearchCategory4 != "")
                    searchCategories.Add(this.SearchCategory4);

                if (this.SearchCategory5 != "")
                    searchCategories.Add(this.SearchCategory5);

                if (this.SearchCategory6 != "")
                    searchCategories.Add(this.SearchCategory6);

                if (this.SearchCategory7 != "")
                    searchCategories.Add(this.SearchCategory7);

                if (this.SearchCategory8 != "")
                    searchCategories.Add(this.SearchCategory8);

                if (this.SearchCategory9 != "")
                    searchCategories.Add(this.SearchCategory9);

                if (this.SearchCategory10 != "")
                    searchCategories.Add(this.SearchCategory10);

                // The whole SearchCategoryNames element is rebuilt and replaced, so names cleared
                // from the properties disappear from the file. An empty list still writes an empty
                // SearchCategoryNames element.
                sb = new StringBuilder();
                sb.Append("<SearchCategoryNames>");
                for (index = 0; index < searchCategories.Count; index++)
                    if (searchCategories[index].ToString() != "")
                        sb.Append("<SearchCategoryName>" + "<Name>" + CheckXml(searchCategories[index].ToString()) + "</Name>" + "</SearchCategoryName>");
                sb.Append("</SearchCategoryNames>");
                xmlAttributes = xPathNavigator2.Select("SearchCategoryNames");
                if (xmlAttributes.MoveNext())
                    xmlAttributes.Current.ReplaceSelf(sb.ToString());
                else
                    xPathNavigator2.AppendChild(sb.ToString());

                // Sales analysis codes are compacted the same way; for example, codes "A", "", "B"
                // are saved as two entries and reload as SalesAnalysisCode1 "A" and
                // SalesAnalysisCode2 "B".
                salesAnalysisCodes.Clear();

                if (this.SalesAnalysisCode1 != "")
                    salesAnalysisCodes.Add(this.SalesAnalysisCode1);

                if (this.SalesAnalysisCode2 != "")
                    salesAnalysisCodes.Add(this.SalesAnalysisCode2);

                if (this.SalesAnalysisCode3 != "")
                    salesAnalysisCodes.Add(this.SalesAnalysisCode3);

                if (this.SalesAnalysisCode4 != "")
                    salesAnalysisCodes.Add(this.SalesAnalysisCode4);

                if (this.SalesAnalysisCode5 != "")
                    salesAnalysisCodes.Add(this.SalesAnalysisCode5);

                // Empties the builder for reuse; without this, the next section would be appended
                // after the previous section's XML.
                sb.Remove(0, sb.Length);
                sb.Append("<SalesAnalysisCodes>");
                for (index = 0; index < salesAnalysisCodes.Count; index++)
                    if (salesAnalysisCodes[index].ToString() != "")
                        sb.Append("<AnalysisCode>" + "<Name>" + CheckXml(salesAnalysisCodes[index].ToString()) + "</Name>" + "</AnalysisCode>");
                sb.Append("</SalesAnalysisCodes>");
                xmlAttributes = xPathNavigator2.Select("SalesAnalysisCodes");
                if (xmlAttributes.MoveNext())
                    xmlAttributes.Current.ReplaceSelf(sb.ToString());
                else
                    xPathNavigator2.AppendChild(sb.ToString());

                purchaseAnalysisCodes.Clear();

                if (this.PurchaseAnalysisCode1 != "")
                    purchaseAnalysisCodes.Add(this.PurchaseAnalysisCode1);

                if (this.PurchaseAnalysisCode2 != "")
                    purchaseAnalysisCodes.Add(this.PurchaseAnalysisCode2);

                if (this.PurchaseAnalysisCode3 != "")
                    purchaseAnalysisCodes.Add(this.PurchaseAnalysisCode3);

                if (this.PurchaseAnalysisCode4 != "")
                    purchaseAnalysisCodes.Add(this.PurchaseAnalysisCode4);

                if (this.PurchaseAnalysisCode5 != "")
                    purchaseAnalysisCodes.Add(this.PurchaseAnalysisCode5);

                sb.Remove(0, sb.Length);
                sb.Append("<PurchaseAnalysisCodes>");
                for (index = 0; index < purchaseAnalysisCodes.Count; index++)
                    if (purchaseAnalysisCodes[index].ToString() != "")
                        sb.Append("<AnalysisCode>" + "<Name>" + CheckXml(purchaseAnalysisCodes[index].ToString()) + "</Name>" + "</AnalysisCode>");
                sb.Append("</PurchaseAnalysisCodes>");
                xmlAttributes = xPathNavigator2.Select("PurchaseAnalysisCodes");
                if (xmlAttributes.MoveNext())
                    xmlAttributes.Current.ReplaceSelf(sb.ToString());
                else
                    xPathNavigator2.AppendChild(sb.ToString());

                // Discount bands are compacted the same way and written as text, with no numeric
                // check at this point.
                salesDiscountBands.Clear();

                if (this.SalesDiscountBand1 != "")
                    salesDiscountBands.Add(this.SalesDiscountBand1);

                if (this.SalesDiscountBand2 != "")
                    salesDiscountBands.Add(this.SalesDiscountBand2);

                if (this.SalesDiscountBand3 != "")
                    salesDiscountBands.Add(this.SalesDiscountBand3);

                if (this.SalesDiscountBand4 != "")
                    salesDiscountBands.Add(this.SalesDiscountBand4);

                if (this.SalesDiscountBand5 != "")
                    salesDiscountBands.Add(this.SalesDiscountBand5);

                if (this.SalesDiscountBand6 != "")
                    salesDiscountBands.Add(this.SalesDiscountBand6);

                sb.Remove(0, sb.Length);
                sb.Append("<SalesDiscountBands>");
                for (index = 0; index < salesDiscountBands.Count; index++)
                    if (salesDiscountBands[index].ToString() != "")
                        sb.Append("<DiscountBand>" + "<UpperValue>" + CheckXml(salesDiscountBands[index].ToString()) + "</UpperValue>" + "</DiscountBand>");
                sb.Append("</SalesDiscountBands>");
                xmlAttributes = xPathNavigator2.Select("SalesDiscountBands");
                if (xmlAttributes.MoveNext())
                    xmlAttributes.Current.ReplaceSelf(sb.ToString());
                else
                    xPathNavigator2.AppendChild(sb.ToString());

                purchaseDiscountBands.Clear();

                if (this.PurchaseDiscountBand1 != "")
                    purchaseDiscountBands.Add(this.PurchaseDiscountBand1);

                if (this.PurchaseDiscountBand2 != "")
                    purchaseDiscountBands.Add(this.PurchaseDiscountBand2);

                if (this.PurchaseDiscountBand3 != "")
                    purchaseDiscountBands.Add(this.PurchaseDiscountBand3);

                if (this.PurchaseDiscountBand4 != "")
                    purchaseDiscountBands.Add(this.PurchaseDiscountBand4);

                if (this.PurchaseDiscountBand5 != "")
                    purchaseDiscountBands.Add(this.PurchaseDiscountBand5);

                if (this.PurchaseDiscountBand6 != "")
                    purchaseDiscountBands.Add(this.PurchaseDiscountBand6);

                sb.Remove(0, sb.Length);
                sb.Append("<PurchaseDiscountBands>");
                for (index = 0; index < purchaseDiscountBands.Count; index++)
                    if (purchaseDiscountBands[index].ToString() != "")
                        sb.Append("<DiscountBand>" + "<UpperValue>" + CheckXml(purchaseDiscountBands[index].ToString()) + "</UpperValue>" + "</DiscountBand>");
                sb.Append("</PurchaseDiscountBands>");
                xmlAttributes = xPathNavigator2.Select("PurchaseDiscountBands");
                if (xmlAttributes.MoveNext())
                    xmlAttributes.Current.ReplaceSelf(sb.ToString());
                else
                    xPathNavigator2.AppendChild(sb.ToString());

                // Run type and dates are stored as the given text; no format check happens on
                // load, validation or save.
                sAttributes = "<RunType Type=\"" + CheckXml(this.RunType) + "\"/>";
                xmlAttributes = xPathNavigator2.Select("RunType");
                if (xmlAttributes.MoveNext())
                    xmlAttributes.Current.ReplaceSelf(sAttributes);
                else
                    xPathNavigator2.AppendChild(sAttributes);

                sAttributes = "<Dates StartDate=\"" + CheckXml(this.StartDate) + "\" EndDate=\"" + CheckXml(this.EndDate) + "\"/>";
                xmlAttributes = xPathNavigator2.Select("Dates");
                if (xmlAttributes.MoveNext())
                    xmlAttributes.Current.ReplaceSelf(sAttributes);
                else
                    xPathNavigator2.AppendChild(sAttributes);

                // Overwrites the new settings file with the full document, including the Company
                // elements of every other company.
                this.xmlDoc.Save(BISettings.NewSettingsFile);
            }

            return (result);
        }

        /// <summary>
        /// Removes this company's element and saves at once. Returns false without saving when no
        /// element matches. The property values held by this object are left unchanged, so a later
        /// UpdateSettings would add the company back.
        /// </summary>
        public bool DeleteSettings()
        {
            Trace.Assert(_companyNumber != "", "Company number has not been set !");

            bool result = true;

            XPathNodeIterator xmlNodeItr;
            XPathNavigator xPathNavigator;

            xPathNavigator = xmlDoc.CreateNavigator();
            xmlNodeItr = xPathNavigator.Select("/CyraliaBI/Company[@CompanyNumber='" + _companyNumber + "']");
            if (xmlNodeItr.MoveNext())
            {
                xmlNodeItr.Current.DeleteSelf();
                this.xmlDoc.Save(BISettings.NewSettingsFile);
            }
            else
                result = false;

            return (result);
        }

        /// <summary>
        /// Sets the Name attribute of this company's CubeDatabase element and saves. Returns false
        /// without saving when the element or its Name attribute is absent. The CubeDatabaseName
        /// property is not changed in either case, so a later UpdateSettings writes the property's
        /// value back over the new name.
        /// </summary>
        public bool ChangeCubeName(string newCubeName)
        {
            Trace.Assert(_companyNumber != "", "Company number has not been set !");

            bool result = false;

            XPathNodeIterator xmlNodeItr;
            XPathNavigator xPathNavigator;

            xPathNavigator = xmlDoc.CreateNavigator();
            xmlNodeItr = xPathNavigator.Select("/CyraliaBI/Company[@CompanyNumber='" + _companyNumber + "']/CubeDatabase");
            if (xmlNodeItr.MoveNext())
            {
                if (xmlNodeItr.Current.MoveToAttribute("Name", ""))
                {
                    // SetValue stores plain text, so no CheckXml escaping is needed; the document
                    // escapes special characters when it is saved.
                    xmlNodeItr.Current.SetValue(newCubeName);
                    this.xmlDoc.Save(BISettings.NewSettingsFile);

                    result = true;
                }
            }

            return (result);
        }

        /// <summary>
        /// Works like ChangeCubeName, but on the DWHDB element's Name. DataWarehouseName is not
        /// updated, so a later UpdateSettings writes the property's value back.
        /// </summary>
        public bool ChangeDataWarehouseName(string newDataWarehouseName)
        {
            Trace.Assert(_companyNumber != "", "Company number has not been set !");

            bool result = false;

            XPathNodeIterator xmlNodeItr;
            XPathNavigator xPathNavigator;

            xPathNavigator = xmlDoc.CreateNavigator();
            xmlNodeItr = xPathNavigator.Select("/CyraliaBI/Company[@CompanyNumber='" + _companyNumber + "']/DWHDB");
            if (xmlNodeItr.MoveNext())
            {
                if (xmlNodeItr.Current.MoveToAttribute("Name", ""))
                {
                    xmlNodeItr.Current.SetValue(newDataWarehouseName);
                    this.xmlDoc.Save(BISettings.NewSettingsFile);

                    result = true;
                }
            }

            return (result);
        }

        /// <summary>
        /// Renames this company's node only; the CompanyName property keeps its value. Returns
        /// false when the node or its Name attribute is missing. A Company node added by
        /// UpdateSettings always has a Name attribute.
        /// </summary>
        public bool ChangeCompanyName(string NewCompanyName)
        {
            Trace.Assert(_companyNumber != "", "Company number has not been set !");

            bool result = false;

            XPathNodeIterator xmlNodeItr;
            XPathNavigator xPathNavigator;

            xPathNavigator = xmlDoc.CreateNavigator();
            xmlNodeItr = xPathNavigator.Select("/CyraliaBI/Company[@CompanyNumber='" + _companyNumber + "']");
            if (xmlNodeItr.MoveNext())
            {
                // MoveToAttribute moves the iterator's current navigator onto the attribute, so
                // the SetValue below changes the attribute's value and not the element's.
                if (xmlNodeItr.Current.MoveToAttribute("Name", ""))
                {
                    xmlNodeItr.Current.SetValue(NewCompanyName);
                    this.xmlDoc.Save(BISettings.NewSettingsFile);

                    result = true;
                }
            }

            return (result);
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Makes the Name attribute of each stored Company match the name the client API returns
        /// for the same company number. Companies in the file with no match in the API list are
        /// left alone, as are API companies absent from the file. The file is written only when at
        /// least one name changed.
        /// </summary>
        private void UpdateCompanyNames()
        {
            bool bSaveFile = false;

            XPathNodeIterator xmlNodeItr;
            XPathNavigator xPathNavigator;
            String sFoundCompanyName = "";

            // Loads from the new file into xmlDoc, so this document is what the instance works on
            // afterwards.
            xmlDoc.Load(BISettings.NewSettingsFile);

            // find the specified company in the file
            xPathNavigator = xmlDoc.CreateNavigator();
            List<CalbeLor.SAA.Client.Company> companyList = CalbeLor.SAA.Client.SAAClientAPI.CompaniesGet("Manager");
            foreach (CalbeLor.SAA.Client.Company c in companyList)
            {
                xmlNodeItr = xPathNavigator.Select("/CyraliaBI/Company[@CompanyNumber='" + c.CompanyNo.ToString() + "']");
                if (xmlNodeItr.MoveNext())
                {
                    // GetAttribute returns an empty string when the attribute is missing.
                    // MoveToAttribute then fails, so a node without a Name attribute is not given
                    // one.
                    sFoundCompanyName = xmlNodeItr.Current.GetAttribute("Name", "");

                    if ((c.CompanyName != sFoundCompanyName) && xmlNodeItr.Current.MoveToAttribute("Name", ""))
                    {
                        // update the name on the node
                        xmlNodeItr.Current.SetValue(c.CompanyName);
                        bSaveFile = true;
                    }
                }
            }

            if (bSaveFile)
                // update the settings file with any company name changes
                xmlDoc.Save(BISettings.NewSettingsFile);
        }

        /// <summary>
        /// Returns true when it loaded or created the document itself, which tells the constructor
        /// to skip the name refresh. A legacy file is converted by adding a CompanyNumber attribute
        /// to Company elements matched by name, saving the result as the new file and deleting the
        /// legacy file, so conversion runs once. Saving overwrites any new-format file already
        /// present.
        /// </summary>
        private bool ConvertSettingsFile()
        {
            bool result = false;

            // if old settings file exists, convert it
            if (File.Exists(BISettings.OldSettingsFile))
            {
                // add an attribute to each Company element containing the company number
                XPathNodeIterator xmlNodeItr;
                XPathNavigator xPathNavigator;

                // The company list is fetched first; the number attached to each Company element
                // comes from the API company whose name matches.
                List<CalbeLor.SAA.Client.Company> companyList = CalbeLor.SAA.Client.SAAClientAPI.CompaniesGet("Manager");

                xmlDoc.Load(BISettings.OldSettingsFile);

                xPathNavigator = xmlDoc.CreateNavigator();

                foreach (CalbeLor.SAA.Client.Company c in companyList)
                {
                    // XPathLiteral quotes the name, so names containing apostrophes or double
                    // quotes still form a valid query. Only the first Company element with that
                    // name is tagged, since MoveNext is called once.
                    xmlNodeItr = xPathNavigator.Select("/CyraliaBI/Company[@Name=" + XPathLiteral(c.CompanyName) + "]");
                    if (xmlNodeItr != null)
                    {
                        xmlNodeItr.MoveNext();
                        // When nothing matches, MoveNext returns false and Current still reports
                        // the context node, the document root. This test keeps the attribute from
                        // being created there, so unmatched companies are skipped.
                        if (xmlNodeItr.Current.NodeType != XPathNodeType.Root)
                        {
                            xmlNodeItr.Current.CreateAttribute("", "CompanyNumber", "", c.CompanyNo.ToString());

                        }
                    }
                }

                // The converted document goes to the new path, not back to the legacy one. The
                // delete below then ensures the next construction skips this block.
                this.xmlDoc.Save(BISettings.NewSettingsFile);

                // delete the old settings file
                File.Delete(BISettings.OldSettingsFile);

                result = true;
            }

            // if the new settings file doesn't exist create it
            if (!File.Exists(BISettings.NewSettingsFile))
            {
                SaveSettingsFile(BISettings.NewSettingsFile);
                result = true;
            }

            return (result);
        }

        /// <summary>
        /// Builds an XPath string literal that matches value exactly. A value without apostrophes
        /// is wrapped in single quotes, and one with apostrophes but no double quotes is wrapped in
        /// double quotes. Otherwise each apostrophe is split out through concat: It's "x" becomes
        /// concat('It',"'",'s "x"'). Null is treated as empty and yields ''.
        /// </summary>
        private static string XPathLiteral(string value)
        {
            value = value ?? "";
            if (value.IndexOf('\'') < 0)
                return "'" + value + "'";
            if (value.IndexOf('"') < 0)
                return "\"" + value + "\"";
            return "concat('" + value.Replace("'", "',\"'\",'") + "')";
        }

        /// <summary>
        /// Resets the values that LoadSettings reads, including both trading period objects. The
        /// numbered properties, the connection string and the two trading period lists are not
        /// reset.
        /// </summary>
        private void InitialiseSettings()
        {
            this.sCyraliaDBName = "";
            this.sCubeDatabaseName = "";
            this.sDataWarehouseName = "";
            this.sCurrentFinancialPeriod = "";
            this.sCurrentFinancialYear = "";
            this.sCurrentMonth = "";
            this.sCurrentYear = "";
            this.sCurrentSalesTradingPeriodID = "";
            this.sCurrentSalesTradingPeriodReference = "";
            this.oCurrentSalesTradingPeriod = null;
            this.sCurrentPurchaseTradingPeriodID = "";
            this.sCurrentPurchaseTradingPeriodReference = "";
            this.oCurrentPurchaseTradingPeriod = null;
            this.sDefaultBSLayout = "";
            this.sDefaultPLLayout = "";

            this.searchCategories = new ArrayList();
            this.salesAnalysisCodes = new ArrayList();
            this.purchaseAnalysisCodes = new ArrayList();
            this.salesDiscountBands = new ArrayList();
            this.purchaseDiscountBands = new ArrayList();
           
            this.sStartDate = "";
            this.sEndDate = "";
            this.sRunType = "";
        }

        /// <summary>
        /// Walks the list from last to first. Trailing blanks and zeros are skipped until a
        /// positive band is found; from then on, each earlier entry must be strictly smaller than
        /// the one after it, so bands must rise strictly in list order. For example, [10, 20]
        /// passes and [20, 10] fails at 20, since 20 &gt;= 10. [0, 10] passes because 0 is below
        /// 10, while [5, 0, 10] fails, since after the 0 nothing earlier can be smaller.
        /// </summary>
        private bool ValidateDiscountBands(ArrayList DiscountBands, out string ErrorMessage)
        {
            bool bRet = true;

            int prevDiscBand = -1;
            int currDiscBand = 0;

            bool bStop = false;
            bool bBandFound = false;

            ErrorMessage = "";

            for (int index = DiscountBands.Count; index > 0 ; index--)
            {
                // Entries are compared through ToString, so any object type is accepted; blank
                // text counts as zero.
                if (DiscountBands[index - 1].ToString() == "")
                    currDiscBand = 0;
                else
                {
                    try
                    {
                        // Convert.ToInt32 parses the text and accepts surrounding spaces. Text
                        // such as "12.5" or "abc", or a number outside the Int32 range, throws and
                        // lands in the catch.
                        currDiscBand = Convert.ToInt32(DiscountBands[index - 1]);
                    }
                    catch
                    {
                        // Whitespace-only text also fails to parse; it is treated as zero, like a
                        // blank.
                        if (DiscountBands[index - 1].ToString().Trim() == "")
                           currDiscBand = 0;
                        else
                        {
                            bStop = true;
                            ErrorMessage = "Discount Bands must be numeric integer values or blank";
                            break;
                        }
                    }
                }
                // Negative values fail even among trailing entries, before any positive band has
                // been seen.
                if (currDiscBand < 0)
                {
                    bStop = true;
                    ErrorMessage = "Negative Discount Bands are not allowed";
                    break;
                }
                else
                {
                    // The first positive value met from the end becomes the reference point; zeros
                    // seen before that point impose no limit.
                    if(!bBandFound && (currDiscBand != 0))
                    {
                        bBandFound = true;
                        prevDiscBand = currDiscBand;
                    }
                    else
                    {
                        if (bBandFound)
                        {
                            // Equal values fail as well, so two bands with the same value are
                            // rejected.
                            if (currDiscBand >= prevDiscBand)
                            {
                                bStop = true;
                                ErrorMessage = "Error in ordering of Discount Bands";
                                break;
                            }

                            prevDiscBand = currDiscBand; 
                        }
                    }
                }
            }

            bRet = !bStop;

            return (bRet);
        }

        /// <summary>
        /// Rejects a non-blank name that appears more than once; any number of blanks is allowed.
        /// The comparison is exact and case-sensitive, so "Area" and "area" both pass. The inner
        /// loop keeps going after a match, but the outer loop stops right after it, so only the
        /// first repeat is reported.
        /// </summary>
        private bool ValidateSearchCategories(ArrayList searchCategories, out string ErrorMessage)
        {
            bool bRet = true;
            bool bStop = false;

            ErrorMessage = "";

            ArrayList currentCatNames = new ArrayList();

            for (int index = 0; index < searchCategories.Count; index++)
            {
                if (searchCategories[index].ToString() != "")
                {
                    for (int counter = 0; counter < currentCatNames.Count; counter++)
                    {
                        if (searchCategories[index].ToString() == currentCatNames[counter].ToString())
                        {
                            bStop = true;
                            ErrorMessage = "Search Categories can only be selected once";
                        }
                    }

                    if (bStop)
                        break;

                    currentCatNames.Add(searchCategories[index].ToString());
                }
            }

            bRet = !bStop;

            return (bRet);
        }

        /// <summary>
        /// Applies the same duplicate rule as ValidateSearchCategories to analysis codes: ["A", "",
        /// "A"] fails, while ["A", "", ""] passes.
        /// </summary>
        private bool ValidateAnalysisCodes(ArrayList analysisCodes, out string ErrorMessage)
        {
            bool bRet = true;
            bool bStop = false;

            ErrorMessage = "";

            ArrayList currentAnaCodes = new ArrayList();

            for (int index = 0; index < analysisCodes.Count; index++)
            {
                if (analysisCodes[index].ToString() != "")
                {
                    for (int counter = 0; counter < currentAnaCodes.Count; counter++)
                    {
                        if (analysisCodes[index].ToString() == currentAnaCodes[counter].ToString())
                        {
                            bStop = true;
                            ErrorMessage = "Analysis codes can only be selected once";
                        }
                    }

                    if (bStop)
                        break;

                    currentAnaCodes.Add(analysisCodes[index].ToString());
                }
            }

            bRet = !bStop;

            return (bRet);
        }

        /// <summary>
        /// Passes when period and year are both set or both empty; exactly one of them set fails.
        /// Null counts as empty.
        /// </summary>
        private bool ValidateCurrentPeriod(out string ErrorMessage)
        {
            bool result = false;

            ErrorMessage = string.Empty;

            if ((!string.IsNullOrEmpty(this.CurrentFinancialPeriod) && !string.IsNullOrEmpty(this.CurrentFinancialYear))
                || (string.IsNullOrEmpty(this.CurrentFinancialPeriod) && string.IsNullOrEmpty(this.CurrentFinancialYear)))
            {
                result = true;
            }
            else
                ErrorMessage = "Current Financial Period needs both Period and Year to be set.";

            return (result);
        }

        /// <summary>
        /// The same both-or-neither rule, applied to the calendar month and year.
        /// </summary>
        private bool ValidateCalendarMonth(out string ErrorMessage)
        {
            bool result = false;

            ErrorMessage = string.Empty;

            if ((!string.IsNullOrEmpty(this.CurrentMonth) && !string.IsNullOrEmpty(this.CurrentYear))
                || (string.IsNullOrEmpty(this.CurrentMonth) && string.IsNullOrEmpty(this.CurrentYear))
                )
            {
                result = true;
            }
            else
                ErrorMessage = "Current Calendar Month needs both Month and Year to be set.";

            return (result);
        }

        /// <summary>
        /// Escapes the five XML special characters so a value can sit inside a double-quoted
        /// attribute or inside element text in the strings given to AppendChild and ReplaceSelf.
        /// The ampersand is replaced first; doing it later would turn an already produced &amp;lt;
        /// into &amp;amp;lt;. A null argument throws, since Replace is called on it.
        /// </summary>
        private string CheckXml(string inxml)
        {
            string outxml = inxml;
            outxml = outxml.Replace("&", "&amp;");
            outxml = outxml.Replace("<", "&lt;");
            outxml = outxml.Replace(">", "&gt;");
            outxml = outxml.Replace("\"", "&quot;");
            outxml = outxml.Replace("'", "&apos;");
            return outxml;
        }

        /// <summary>
        /// Replaces xmlDoc with a new document whose only node is an empty CyraliaBI root, and
        /// writes it to the file. Any document held in memory is discarded.
        /// </summary>
        private void SaveSettingsFile(string fileName)
        {
            xmlDoc = new XmlDocument();
            XmlElement topElement = xmlDoc.CreateElement("CyraliaBI");
            // On the empty document FirstChild is null, and InsertAfter with a null reference node
            // inserts at the start, so CyraliaBI becomes the document element.
            xmlDoc.InsertAfter(topElement, xmlDoc.FirstChild);
            xmlDoc.Save(fileName);
        }
        #endregion

        #region Private Attributes
        /// <summary>
        /// Both paths are built once, when the class is first used, from the host application's
        /// root folder. The legacy file is only read by ConvertSettingsFile, which then deletes it.
        /// </summary>
        public static readonly string OldSettingsFile = Path.Combine(Sage.Accounting.Application.RootPath, "Databases", "settings.xml");
        public static readonly string NewSettingsFile = Path.Combine(Sage.Accounting.Application.RootPath, "Databases", "BISettings.xml");

        /// <summary>
        /// Held only in memory; no method here reads it from the settings file or writes it there.
        /// </summary>
        private string sCyraliaConnectionString = "";
        private string sCyraliaDBName = "";
        private string sDataWarehouseName = "";
        private string sCubeDatabaseName = "";
        private string sCurrentFinancialPeriod = "";
        private string sCurrentFinancialYear = "";
        private string sCurrentMonth = "";
        private string sCurrentYear = "";
        private string sCurrentSalesTradingPeriodID = "";
        private string sCurrentSalesTradingPeriodReference = "";
        /// <summary>
        /// Set through CurrentSalesTradingPeriod or the Reference setter, and written by
        /// UpdateSettings as the stored reference through its ID. LoadSettings only resets it to
        /// null.
        /// </summary>
        private AnalysisTradingPeriod oCurrentSalesTradingPeriod;
        private string sCurrentPurchaseTradingPeriodID = "";
        private string sCurrentPurchaseTradingPeriodReference = "";
        private AnalysisTradingPeriod oCurrentPurchaseTradingPeriod;
        /// <summary>
        /// Null until a caller assigns them through the properties; the Reference setters search
        /// them for a matching period.
        /// </summary>
        private ArrayList salesTradingPeriods;
        private ArrayList purchaseTradingPeriods;

        /// <summary>
        /// These lists mirror the file's list sections. LoadSettings fills and pads them, and
        /// UpdateSettings clears and refills them from the numbered fields.
        /// </summary>
        private ArrayList salesDiscountBands = new ArrayList();
        private ArrayList purchaseDiscountBands = new ArrayList();
        private ArrayList salesAnalysisCodes = new ArrayList();
        private ArrayList purchaseAnalysisCodes = new ArrayList();
        private ArrayList searchCategories = new ArrayList();
        private string sDefaultPLLayout = "";
        private string sDefaultBSLayout = "";
        /// <summary>
        /// The numbered fields are the values ValidateSettings checks and UpdateSettings writes;
        /// LoadSettings sets them from the padded lists.
        /// </summary>
        private string sSalesAnalysisCode1 = "";
        private string sSalesAnalysisCode2 = "";
        private string sSalesAnalysisCode3 = "";
        private string sSalesAnalysisCode4 = "";
        private string sSalesAnalysisCode5 = "";

        private string sPurchaseAnalysisCode1 = "";
        private string sPurchaseAnalysisCode2 = "";
        private string sPurchaseAnalysisCode3 = "";
        private string sPurchaseAnalysisCode4 = "";
        private string sPurchaseAnalysisCode5 = "";

        private string sSearchCategory1 = "";
        private string sSearchCategory2 = "";
        private string sSearchCategory3 = "";
        private string sSearchCategory4 = "";
        private string sSearchCategory5 = "";
        private string sSearchCategory6 = "";
        private string sSearchCategory7 = "";
        private string sSearchCategory8 = "";
        private string sSearchCategory9 = "";
        private string sSearchCategory10 = "";

        private string sSalesDiscountBand1 = "";
        private string sSalesDiscountBand2 = "";
        private string sSalesDiscountBand3 = "";
        private string sSalesDiscountBand4 = "";
        private string sSalesDiscountBand5 = "";
        private string sSalesDiscountBand6 = "";

        private string sPurchaseDiscountBand1 = "";
        private string sPurchaseDiscountBand2 = "";
        private string sPurchaseDiscountBand3 = "";
        private string sPurchaseDiscountBand4 = "";
        private string sPurchaseDiscountBand5 = "";
        private string sPurchaseDiscountBand6 = "";
        
        private string sStartDate = "";
        private string sEndDate = "";
        private string sRunType = "";
        /// <summary>
        /// The single document that every method reads, edits and saves; SaveSettingsFile replaces
        /// it with a new instance.
        /// </summary>
        private XmlDocument xmlDoc;

        private string _companyName = "";
        /// <summary>
        /// Set by the constructor. Changing it through CompanyNumber makes later loads, updates and
        /// deletes act on a different Company element.
        /// </summary>
        private string _companyNumber = "";
        #endregion

        #region Public Properties

        public ArrayList SalesTradingPeriods { get { return salesTradingPeriods; } set { salesTradingPeriods = value; } }
        public ArrayList PurchaseTradingPeriods { get { return purchaseTradingPeriods; } set { purchaseTradingPeriods = value; } }

        public String CyraliaConnectionString { get { return sCyraliaConnectionString; } set { sCyraliaConnectionString = value; } }

        public string CompanyName { get { return _companyName; } set { _companyName = value; } }
        public string CompanyNumber { get { return _companyNumber; } set { _companyNumber = value; } }
        
        public String CyraliaDatabaseName { get { return sCyraliaDBName; } set { sCyraliaDBName = value; } }
        public String DataWarehouseName { get { return sDataWarehouseName; } set { sDataWarehouseName = value; } }
        public String CubeDatabaseName { get { return sCubeDatabaseName; } set { sCubeDatabaseName = value; } }
        public String CurrentFinancialPeriod { get { return sCurrentFinancialPeriod; } set { sCurrentFinancialPeriod = value; } }
        public String CurrentFinancialYear { get { return sCurrentFinancialYear; } set { sCurrentFinancialYear = value; } }
        public String CurrentMonth { get { return sCurrentMonth; } set { sCurrentMonth = value; } }
        public String CurrentYear { get { return sCurrentYear; } set { sCurrentYear = value; } }
        /// <summary>
        /// Read-only outside the class; only LoadSettings fills it, from the stored
        /// CurrentSLTradingPeriod Reference.
        /// </summary>
        public String CurrentSalesTradingPeriodID
        {
            get { return sCurrentSalesTradingPeriodID; }
            private set { sCurrentSalesTradingPeriodID = value; }
        }
        public String CurrentSalesTradingPeriodReference
        {
            get { return sCurrentSalesTradingPeriodReference; }
            // Stores the text, then scans SalesTradingPeriods for a period whose ToString equals
            // it and makes that period current. If several match, the last one wins. If none match
            // or the list is null, the previous CurrentSalesTradingPeriod is kept, so the text and
            // the object can disagree.
            set
            {
                sCurrentSalesTradingPeriodReference = value;

                if (salesTradingPeriods != null)
                {
                    foreach (AnalysisTradingPeriod atp in salesTradingPeriods)
                    {
                        if (atp.ToString() == value)
                            this.CurrentSalesTradingPeriod = atp;
                    }
                }
            }
        }
        public AnalysisTradingPeriod CurrentSalesTradingPeriod
        {
            get { return oCurrentSalesTradingPeriod; }
            set { oCurrentSalesTradingPeriod = value; }
        }
        public String CurrentPurchaseTradingPeriodID
        {
            get { return sCurrentPurchaseTradingPeriodID; }
            private set { sCurrentPurchaseTradingPeriodID = value; }
        }
        public String CurrentPurchaseTradingPeriodReference
        {
            get { return sCurrentPurchaseTradingPeriodReference; }
            // The same lookup against PurchaseTradingPeriods, setting CurrentPurchaseTradingPeriod
            // on a match.
            set
            {
                sCurrentPurchaseTradingPeriodReference = value;

                if (purchaseTradingPeriods != null)
                {
                    foreach (AnalysisTradingPeriod atp in purchaseTradingPeriods)
                    {
                        if (atp.ToString() == value)
                            this.CurrentPurchaseTradingPeriod = atp;
                    }
                }
            }
        }
        public AnalysisTradingPeriod CurrentPurchaseTradingPeriod
        {
            get { return oCurrentPurchaseTradingPeriod; }
            set { oCurrentPurchaseTradingPeriod = value; }
        }
        public String DefaultBalanceSheetLayout { get { return sDefaultBSLayout; } set { sDefaultBSLayout = value; } }
        public String DefaultProfitandLossLayout { get { return sDefaultPLLayout; } set { sDefaultPLLayout = value; } }
        
        /// <summary>
        /// Replacing these lists has no lasting effect on what is saved: UpdateSettings rebuilds
        /// them from the numbered properties, and LoadSettings replaces them.
        /// </summary>
        public ArrayList SalesDiscountBands { get { return this.salesDiscountBands; } set { this.salesDiscountBands = value; } }
        public ArrayList PurchaseDiscountBands { get { return this.purchaseDiscountBands; } set { this.purchaseDiscountBands = value; } }

        public String SearchCategory1 { get { return sSearchCategory1; } set { sSearchCategory1 = value; } }
        public String SearchCategory2 { get { return sSearchCategory2; } set { sSearchCategory2 = value; } }
        public String SearchCategory3 { get { return sSearchCategory3; } set { sSearchCategory3 = value; } }
        public String SearchCategory4 { get { return sSearchCategory4; } set { sSearchCategory4 = value; } }
        public String SearchCategory5 { get { return sSearchCategory5; } set { sSearchCategory5 = value; } }
        public String SearchCategory6 { get { return sSearchCategory6; } set { sSearchCategory6 = value; } }
        public String SearchCategory7 { get { return sSearchCategory7; } set { sSearchCategory7 = value; } }
        public String SearchCategory8 { get { return sSearchCategory8; } set { sSearchCategory8 = value; } }
        public String SearchCategory9 { get { return sSearchCategory9; } set { sSearchCategory9 = value; } }
        public String SearchCategory10 { get { return sSearchCategory10; } set { sSearchCategory10 = value; } }

        public string SalesAnalysisCode1 { get { return sSalesAnalysisCode1; } set { sSalesAnalysisCode1 = value; } }
        public string SalesAnalysisCode2 { get { return sSalesAnalysisCode2; } set { sSalesAnalysisCode2 = value; } }
        public string SalesAnalysisCode3 { get { return sSalesAnalysisCode3; } set { sSalesAnalysisCode3 = value; } }
        public string SalesAnalysisCode4 { get { return sSalesAnalysisCode4; } set { sSalesAnalysisCode4 = value; } }
        public string SalesAnalysisCode5 { get { return sSalesAnalysisCode5; } set { sSalesAnalysisCode5 = value; } }

        public string PurchaseAnalysisCode1 { get { return sPurchaseAnalysisCode1; } set { sPurchaseAnalysisCode1 = value; } }
        public string PurchaseAnalysisCode2 { get { return sPurchaseAnalysisCode2; } set { sPurchaseAnalysisCode2 = value; } }
        public string PurchaseAnalysisCode3 { get { return sPurchaseAnalysisCode3; } set { sPurchaseAnalysisCode3 = value; } }
        public string PurchaseAnalysisCode4 { get { return sPurchaseAnalysisCode4; } set { sPurchaseAnalysisCode4 = value; } }
        public string PurchaseAnalysisCode5 { get { return sPurchaseAnalysisCode5; } set { sPurchaseAnalysisCode5 = value; } }

        public String SalesDiscountBand1 { get { return sSalesDiscountBand1; } set { sSalesDiscountBand1 = value; } }
        public String SalesDiscountBand2 { get { return sSalesDiscountBand2; } set { sSalesDiscountBand2 = value; } }
        public String SalesDiscountBand3 { get { return sSalesDiscountBand3; } set { sSalesDiscountBand3 = value; } }
        public String SalesDiscountBand4 { get { return sSalesDiscountBand4; } set { sSalesDiscountBand4 = value; } }
        public String SalesDiscountBand5 { get { return sSalesDiscountBand5; } set { sSalesDiscountBand5 = value; } }
        public String SalesDiscountBand6 { get { return sSalesDiscountBand6; } set { sSalesDiscountBand6 = value; } }

        public String PurchaseDiscountBand1 { get { return sPurchaseDiscountBand1; } set { sPurchaseDiscountBand1 = value; } }
        public String PurchaseDiscountBand2 { get { return sPurchaseDiscountBand2; } set { sPurchaseDiscountBand2 = value; } }
        public String PurchaseDiscountBand3 { get { return sPurchaseDiscountBand3; } set { sPurchaseDiscountBand3 = value; } }
        public String PurchaseDiscountBand4 { get { return sPurchaseDiscountBand4; } set { sPurchaseDiscountBand4 = value; } }
        public String PurchaseDiscountBand5 { get { return sPurchaseDiscountBand5; } set { sPurchaseDiscountBand5 = value; } }
        public String PurchaseDiscountBand6 { get { return sPurchaseDiscountBand6; } set { sPurchaseDiscountBand6 = value; } }

        public String StartDate { get { return sStartDate; } set { sStartDate = value; } }
        public String EndDate { get { return sEndDate; } set { sEndDate = value; } }
        public String RunType { get { return sRunType; } set { sRunType = value; } }
        /// <summary>
        /// This list is likewise rebuilt from SearchCategory1 to 10 on update, so edits made
        /// through it are not saved.
        /// </summary>
        public ArrayList SearchCategories
        {
            get { return this.searchCategories; }
            set { this.searchCategories = value; }
        }
        public ArrayList SalesAnalysisCodes
        {
            get { return this.salesAnalysisCodes; }
            set { this.salesAnalysisCodes = value; }
        }
        public ArrayList PurchaseAnalysisCodes
        {
            get { return this.purchaseAnalysisCodes; }
            set { this.purchaseAnalysisCodes = value; }
        }
        #endregion
    }
}
