namespace Sage.Web.Services.DataObjects
{
    using Sage.Accounting.TradeLedger;
    using Sage.Web.Services.Framework;
    using System;

    /// <summary>
    /// ERP wrapper class for the TraderAddress class
    /// </summary>
    public class Address
    {
        /// <summary>
        /// Key used to hold the primary key value
        /// </summary>
        public static string CHANGE_PRIMARYKEY = "PrimaryKey";

        /// <summary>
        /// Key used to hold the address line 1
        /// </summary>
        public static string CHANGE_ADDRESS1 = "AddressLine1";

        /// <summary>
        /// Key used to hold the address line 2
        /// </summary>
        public static string CHANGE_ADDRESS2 = "AddressLine2";

        /// <summary>
        /// Key used to hold the address line 3
        /// </summary>
        public static string CHANGE_ADDRESS3 = "AddressLine3";

        /// <summary>
        /// Key used to hold the address line 4
        /// </summary>
        public static string CHANGE_ADDRESS4 = "AddressLine4";

        /// <summary>
        /// Key used to hold the address country
        /// </summary>
        public static string CHANGE_ADDRESSCOUNTRY = "AddressCountry";
        
        /// <summary>
        /// Key used to hold the address post code
        /// </summary>
        public static string CHANGE_ADDRESSPOSTCODE = "AddressPostCode";
        
        /// <summary>
        /// Key used to hold the address city
        /// </summary>
        public static string CHANGE_ADDRESSCITY = "AddressCity";

        /// <summary>
        /// Key used to hold the address state
        /// </summary>
        public static string CHANGE_ADDRESSSTATE = "AddressState";

        /// <summary>
        /// Key used to hold the primary address flag
        /// </summary>
        public const string CHANGE_PRIMARYADDRESS = "PrimaryAddress";

        /// <summary>
        /// Key used to hold the address type for an address
        /// </summary>
        public const string CHANGE_ADDRESSTYPE = "Type";

        /// <summary>
        /// Key used to hold the postal name for an address
        /// </summary>
        public const string CHANGE_ADDRESSPOSTALNAME = "AddressPostalName";

        /// <summary>
        /// Key used to hold the primary contact name for an address
        /// </summary>
        public const string CHANGE_ADDRESSPOSTALCONTACT = "AddressPostalContact";

        /// <summary>
        /// Key used to hold the primary telephone number for an address
        /// </summary>
        public const string CHANGE_ADDRESSPOSTALTELEPHONE = "AddressPostalTelephone";

        /// <summary>
        /// Key used to hold the primary fax number for an address
        /// </summary>
        public const string CHANGE_ADDRESSPOSTALFAX = "AddressPostalFax";

        /// <summary>
        /// Key used to hold the primary e-mail address for an address
        /// </summary>
        public const string CHANGE_ADDRESSPOSTALEMAIL = "AddressPostalEmail";

        /// <summary>
        /// Method used to process a trader address into a combined datalist.
        /// </summary>
        /// <param name="address">trader address object</param>
        /// <param name="token">Update token</param>
        /// <returns>ERPData object containing the combined data elements</returns>
        public ERPData ProcessEntity(TraderAddress address, string token)
        {
            // The token becomes the change's identity, and every address is sent as an update,
            // never as a create. Each text field has its double quotes stripped, so "12 "A"
            // Street" goes out as 12 A Street. Any address line, city, county, post code or
            // country code that is null throws here, because Replace is called on it directly. The
            // primary address flag is always true, whatever the address. The county is sent under
            // the state key, and only these ten keys are filled even though contact, telephone,
            // fax, e-mail, postal name and type keys are declared.
            return new ERPData(
                token,
                ERPChangeTypeEnum.ChangeCreateUpdate)
            {
                DataList =
                {
                    { CHANGE_PRIMARYKEY, address.PrimaryKey.GetDbKey().ToString() },
                    { CHANGE_PRIMARYADDRESS, true },
                    { CHANGE_ADDRESS1, address.AddressLine1.Replace("\"", string.Empty) },
                    { CHANGE_ADDRESS2, address.AddressLine2.Replace("\"", string.Empty) },
                    { CHANGE_ADDRESS3, address.AddressLine3.Replace("\"", string.Empty) },
                    { CHANGE_ADDRESS4, address.AddressLine4.Replace("\"", string.Empty) },
                    { CHANGE_ADDRESSCITY, address.City.Replace("\"", string.Empty) },
                    { CHANGE_ADDRESSSTATE, address.County.Replace("\"", string.Empty) },
                    { CHANGE_ADDRESSCOUNTRY, address.AddressCountryCode.Code.Replace("\"", string.Empty) },
                    { CHANGE_ADDRESSPOSTCODE, address.PostCode.Replace("\"", string.Empty) }
                }
            };
        }
    }
}
