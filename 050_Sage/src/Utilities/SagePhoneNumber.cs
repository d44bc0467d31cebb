using System;
using System.Text;
using Sage.ExceptionHandling;
using System.Text.RegularExpressions;

namespace Sage.Utilities
{
    /// <summary>
    /// Encapsulates phone number properties.
    /// The phone number format for CRM is at this time represented as 
    /// Country Code Space Area Code Space local phone number
    /// Outlook has more information - it has also precise Country Code. This allows
    /// us easy extension if we ever need it.
    /// CountryCode must be a number (use Country Code property to set the value). The leading "+" is optional 
    /// (i.e. both +421 and 421 are valid entries).
    /// If we are storing the full Country Code information (i.e. we know it's +421 including "+" sign 
    /// then we can automatically localize numbers) (not yet implemented)
    /// This scenario would also allow some more phone coding e.g. if the number comes from different country code area
    /// than is the current phone the system would be able to apply appropriate local dialling rules.
    /// At this time we do not process this information, and are storing only the number itself (though we can store 
    /// the information for further applications)
    /// </summary>
    public class SagePhoneNumber
    {
        /// <summary>
        /// Country code, null is assigned string empty, can only contain numerals
        /// </summary>
        private string fCountryCode;

        /// <summary>
        /// A non-empty value must be optional '+' signs followed by digits, otherwise it throws.
        /// Groups[0] is the whole match, so a "+44" input is stored with its '+' still in place.
        /// Null is stored as null.
        /// </summary>
        public string CountryCode
        {
            get { return fCountryCode; }
            set
            {
                string lCountryCode = value;
                if (value != null)
                {
                    lCountryCode = lCountryCode.Trim();
                    if (lCountryCode != "")
                    {
                        Regex lRegEx = new Regex(@"^\+*?(?<countryCode>\d+)$");
                        Match lMatch = lRegEx.Match(lCountryCode);
                        if (!lMatch.Success)
                        {
                            throw new SageAdvException("Invalid phone country code:'" + value + "'",
                                "MJ1228", SageExceptionImportanceLevel.ilMajorError, true);
                        }
                        lCountryCode = lMatch.Groups["countryCode"].Value;
                    }
                }
                fCountryCode = lCountryCode;
            }
        }
        /// <summary>
        /// Area code, null == empty string
        /// </summary>
        public string AreaCode;
        /// <summary>
        /// Local number (without area code) null == empty string
        /// </summary>
        public string LocalNumber;

        /// <summary>
        /// Extenstion, currently not supported - reserved
        /// </summary>
        public string Extension;

        /// <summary>
        /// Format: [+Country Code Space] [Area Code Space] LocalNumber [; Extenstion]
        /// </summary>
        public string OTLNumber
        {
            // Output example: CountryCode "44", AreaCode "20", LocalNumber "7946" gives "+44 (20)
            // 7946". Extension is never written.
            get
            {
                StringBuilder lBuilder = new StringBuilder("");

                if (this.CountryCode != null && !this.CountryCode.Equals(""))
                {
                    if (this.CountryCode[0] != '+') lBuilder.Append("+");
                    lBuilder.Append(this.CountryCode);
                }
                if (this.AreaCode != null && !this.AreaCode.Equals("")) lBuilder.Append(" (").Append(this.AreaCode).Append(")");
                if (this.LocalNumber != null && !this.LocalNumber.Equals("")) lBuilder.Append(" ").Append(this.LocalNumber);

                return lBuilder.ToString();
            }
            // Parses the text in three steps: the country code is taken before the first '(' (or
            // the first space if there is none), the area code up to ')' (or the next space), and
            // the local number is the rest. For example, "+44 (20) 7946" gives 44, 20 and 7946.
            set
            {
                string lStr = value;
                if (lStr == null) lStr = "";

                int lStrPos = lStr.IndexOf("(");
                if (lStrPos == -1) lStrPos = lStr.IndexOf(" ");

                if (lStrPos >= 0)
                {
                    // Text before the separator must be digits, or the CountryCode setter throws.
                    // For example, "020 7946" gives the country code "020".
                    this.CountryCode = lStr.Substring(0, lStrPos).Trim(new char[] { '+', ' ' });
                }
                else
                    this.CountryCode = "";

                // With no separator the whole text is kept for the area and number steps, and the
                // country code is empty.
                if (lStrPos < 0) lStrPos = 0;
                lStr = lStr.Substring(lStrPos).Trim(new char[] {'(',' '});

                lStrPos = lStr.IndexOf(")");
                if (lStrPos == -1) lStrPos = lStr.IndexOf(" ");

                if (lStrPos >= 0)
                    this.AreaCode = lStr.Substring(0, lStrPos);
                else
                    this.AreaCode = "";

                if (lStrPos < 0) lStrPos = 0;
                this.LocalNumber = lStr.Substring(lStrPos).Trim(new char[] { ')',' ' });
                
            }
        }


        public override string ToString()
        {
 	        return "TYPE:SagePhoneNumber;Phone number:" + this.CountryCode + this.AreaCode + this.LocalNumber + this.Extension +";ENDTYPE:SagePhoneNumber;";

        }
    }
}
