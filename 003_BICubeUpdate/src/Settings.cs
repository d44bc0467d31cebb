/*
 * Reads per-company values from an XML settings file using XPath. The Company element is picked by
 * its CompanyNumber attribute. The list readers clear their instance list and load the file. They
 * collect the cleaned text of each matching element's Name child, then pad with empty strings up
 * to the slot count that BIDatabase compares. The single-value readers return the Name attribute
 * of the Server or CubeDatabase element. Cleaning keeps letters, digits, spaces and hyphens;
 * BIDatabase later turns hyphens and spaces-free punctuation into underscores.
 */
using System;
using System.Collections;
using System.Xml;

namespace BICubeUpdate
{
    public class Settings
    {
        //******************************
        public ArrayList SearchCategories = new ArrayList();
        public ArrayList SalesAnalysisCodes = new ArrayList();
        public ArrayList PurchaseAnalysisCodes = new ArrayList();

        /// <summary>
        /// These are public, static and writable. BIDatabase loops over them and the readers pad to
        /// them, so changing one changes how many slots are compared and rebuilt.
        /// </summary>
        public static int MAX_ANALYSIS_CODES = 5;
        public static int MAX_SEARCH_CATEGORIES = 10;
        public static int MAX_ANALYSIS_CODE_NAMES = 6;

        /// <summary>
        /// With no resolver, loading does not fetch external resources such as DTDs that the file
        /// refers to.
        /// </summary>
        private XmlDocument xml = new XmlDocument { XmlResolver = null };

        public Settings()
        {
        }

        //*************************************

        public System.Collections.ArrayList ReadSearchCategories(string companyNumber, string sFilename)
        {
            // The same ArrayList object is cleared and returned on every call. A later call on the
            // same Settings instance replaces the contents of a list returned earlier.
            SearchCategories.Clear();
            try
            {
                string xpath = "/CyraliaBI/Company[@CompanyNumber='" + companyNumber + "']" + "/SearchCategoryNames/SearchCategoryName";
                xml.Load(sFilename);
                XmlNodeList oNodeList = xml.SelectNodes(xpath);
                foreach (XmlNode oNode in oNodeList)
                {
                    // Each matched element must have a Name child. Otherwise the indexer returns
                    // null, the InnerText access throws, and the exception reaches the caller.
                    SearchCategories.Add(CheckValid(oNode["Name"].InnerText));
                }
            }
            catch (Exception e)
            {
                throw e;
            }

            // Padding guarantees the minimum length the change checks index into. Longer lists are
            // not cut, and BIDatabase ignores entries past its slot count.
            while (SearchCategories.Count < MAX_SEARCH_CATEGORIES)
            {
                SearchCategories.Add("");
            }

            return SearchCategories;
        }

        //***************************************
        public ArrayList ReadSalesAnalysisCodes(string companyNumber, string sFilename)
        {
            SalesAnalysisCodes.Clear();
            try
            {
                string xpath = "/CyraliaBI/Company[@CompanyNumber='" + companyNumber + "']" + "/SalesAnalysisCodes/AnalysisCode";
                xml.Load(sFilename);
                XmlNodeList oNodeList = xml.SelectNodes(xpath);
                foreach (XmlNode oNode in oNodeList)
                {
                    SalesAnalysisCodes.Add(CheckValid(oNode["Name"].InnerText));
                }
            }
            catch (Exception e)
            {
                throw e;
            }

            while (SalesAnalysisCodes.Count < MAX_ANALYSIS_CODES)
            {
                SalesAnalysisCodes.Add("");
            }

            return SalesAnalysisCodes;
        }

        //***************************************
        public ArrayList ReadPurchaseAnalysisCodes(string companyNumber, string sFilename)
        {
            PurchaseAnalysisCodes.Clear();
            try
            {
                string xpath = "/CyraliaBI/Company[@CompanyNumber='" + companyNumber + "']" + "/PurchaseAnalysisCodes/AnalysisCode";
                xml.Load(sFilename);
                XmlNodeList oNodeList = xml.SelectNodes(xpath);
                foreach (XmlNode oNode in oNodeList)
                {
                    PurchaseAnalysisCodes.Add(CheckValid(oNode["Name"].InnerText));
                }
            }
            catch (Exception e)
            {
                throw e;
            }
            while (PurchaseAnalysisCodes.Count < MAX_ANALYSIS_CODES)
            {
                PurchaseAnalysisCodes.Add("");
            }

            return PurchaseAnalysisCodes;
        }

        //***************************************
        public string GetServerName(string companyNumber, string sFilename)
        {
            string sServerName;
            try
            {
                string xpath = "/CyraliaBI/Company[@CompanyNumber='" + companyNumber + "']" + "/Server";
                xml.Load(sFilename);

                // SelectSingleNode returns null when no Company/Server element matches, and the
                // Attributes access then throws to the caller. A missing Name attribute throws the
                // same way.
                XmlNode oNode = xml.SelectSingleNode(xpath);
                sServerName = oNode.Attributes["Name"].Value;
            }
            catch (Exception e)
            {
                throw e;
            }

            return sServerName;
        }


        /// <summary>
        /// The first argument is matched against the CompanyNumber attribute. Functions passes the
        /// company number here.
        /// </summary>
        public string GetDatabaseName(string sCompanyName, string sFilename)
        {
            string sDatabaseName;
            try
            {
                string xpath = "/CyraliaBI/Company[@CompanyNumber='" + sCompanyName + "']" + "/CubeDatabase";
                xml.Load(sFilename);

                XmlNode oNode = xml.SelectSingleNode(xpath);
                sDatabaseName = oNode.Attributes["Name"].Value;
            }
            catch (Exception e)
            {
                throw e;
            }

            return sDatabaseName;
        }

        //******************************
        private string CheckValid(string sAnalysisCode)
        {
            int i = 0;
            int j = 0;
            // The buffer starts as all spaces, and kept characters are packed to its front.
            // Dropped characters therefore leave trailing spaces, which Trim removes along with
            // any outer spaces in the input. " North-East/UK " becomes "North-EastUK".
            char[] sOutputString = new char[sAnalysisCode.Length];

            for (i = 0; i < sAnalysisCode.Length; i++)
            {
                sOutputString[i] = ' ';
            }

            for (i = 0; i < sAnalysisCode.Length; i++)
            {
                if ((((sAnalysisCode[i] >= 'A') && (sAnalysisCode[i] <= 'Z')) || ((sAnalysisCode[i] >= 'a') && (sAnalysisCode[i] <= 'z'))
                    || ((sAnalysisCode[i] >= '0') && (sAnalysisCode[i] <= '9'))
                    || (sAnalysisCode[i] == ' ') || (sAnalysisCode[i] == '-')))
                {
                    sOutputString[j] = sAnalysisCode[i];
                    j++;
                }
            }

            return new string(sOutputString).Trim();
        }
    }
}
