/*
 * Holds a postal address and converts its street and country between this form and the Outlook
 * form. OTLStreet joins or splits the four street lines on line breaks, OTLCountry maps between
 * the two spellings of the United States, and ToString prints a tagged, semicolon-separated form.
 */
using System;

namespace Sage.Utilities
    {
    public class SageAddress
        {
        public string Street1;
        public string Street2;
        public string Street3;
        public string Street4;
        public string City;
        public string Province;
        public string PostCode;
        public string Country;

        public string OTLStreet { 
            // Null lines join as empty text: Street1 "1 Main St" with the rest null gives "1 Main
            // St" followed by three empty lines.
            get { return Street1 + Environment.NewLine + Street2 + Environment.NewLine + Street3 + Environment.NewLine + Street4; }
            set 
                {
                // The split is on each newline character separately and drops empty pieces, so
                // "A\r\n\r\nB" gives ["A","B"]. A whitespace-only line keeps its slot and trims to
                // "", lines after the fourth are dropped, and a null value clears all four.
                string[] lOtlAddress = (value == null ? "" : value).Split(Environment.NewLine.ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                if (lOtlAddress.Length >= 1 && ! lOtlAddress[0].Trim().Equals("")) Street1 = lOtlAddress[0].Trim(); else Street1 = "";
                if (lOtlAddress.Length >= 2 && ! lOtlAddress[1].Trim().Equals("")) Street2 = lOtlAddress[1].Trim(); else Street2 = "";
                if (lOtlAddress.Length >= 3 && ! lOtlAddress[2].Trim().Equals("")) Street3 = lOtlAddress[2].Trim(); else Street3 = "";
                if (lOtlAddress.Length >= 4 && ! lOtlAddress[3].Trim().Equals("")) Street4 = lOtlAddress[3].Trim(); else Street4 = "";
                }
            }

        public string OTLCountry 
            { 
            get {
                // Compared in lower case, so any casing of "united states" is shown as "United
                // States of America". Any other value is returned unchanged.
                if (Country != null && Country.ToLower().Equals("united states"))
                    return "United States of America";
                else
                    return Country;
                }
            set
                {
                // The reverse mapping: the long name is stored as "United States". Any other
                // value, including null, is stored as given.
                if (value != null && value.ToLower().Equals("united states of america"))
                    Country = "United States";
                else
                    Country = value;
                }
            }
        public override string ToString()
            {
            // Uses the Outlook-form street and country. The street part can contain line breaks.
            return  "TYPE:SageAddress;;" +
                    "Country:" + OTLCountry + ";" +
                    "Post code:" + PostCode + ";" +
                    "Province:" + Province + ";" +
                    "City:" + City + ";" +
                    "Street:" + OTLStreet + ";" +
                    "ENDTYPE:SageAddress;";
            }
        }
    }
