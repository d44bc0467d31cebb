/*
 * Writes ERP settings change data into CRM XML in the ERP-to-CRM direction only;
 * GetTransactionRequestEntry just logs a warning and returns null. ConvertChangeLogCreated checks
 * its three arguments and sets the id attribute. It then writes the prospect-quote and
 * auto-reference flags as child elements, followed by the extension entries. Any failure inside
 * the conversion is logged and rethrown wrapped.
 */
using System;
using System.Collections;
using System.Text;
using Sage.Web.Services.Framework;
using System.Xml;
using Sage.Web.Services.DataObjects;
using Sage.Common.Helper;

namespace GalleLix
{
	/// <summary>
	/// Converter class for ERP settings
	/// </summary>
    public class ERPSettingsConverter : CRMConverter
    {
        /// <summary>
        /// Key used by CRMConverterFactory to select this converter, and the value returned by
        /// CrmEntityName.
        /// </summary>
        public const string CRMENTITYNAME = "erpsettings";

        #region " CRM Fields mapping "
        /// <summary>
        /// Child element names written by ConvertChangeLogCreated.
        /// </summary>
        public const string FIELD_ALLOWPROSPECTQUOTES = "AllowProspectQuotes";
        public const string FIELD_PROSPECTQUOTEACCOUNTID = "ProspectQuoteAccountID";
        public static string FIELD_AUTOGENERATECUSTOMERREF = "AutoGenerateCustomerRef";
        public static string FIELD_AUTOGENERATESUPPLIERREF = "AutoGenerateSupplierRef";
        public static string FIELD_DISPLAYMULTIPLELOCATIONS = "DisplayMultipleLocations";

        #endregion

        protected override string CrmEntityName
        {
            get
            {
                return CRMENTITYNAME;
            }
        }

        public ERPSettingsConverter()
            : base()
        {
        }

        /// <summary>
        /// A null result tells the caller there is no ERP field for this CRM name/value pair. The
        /// warning is logged for every name passed in.
        /// </summary>
        protected override DictionaryEntry? GetTransactionRequestEntry(string name, string value)
        {
            Logger.GetLogger().Warn("This entity does not spport CRM->ERP changes.");
            return null;
        }

        protected override void ConvertChangeLogCreated(ERPData erpData, XmlDocument document, XmlElement element)
        {
            // Logs the arguments' ToString output before validation, so null arguments are logged
            // too.
            Logger.GetLogger().Debug(String.Format("({0}, {1}, {2})", erpData, document, element));
            if (erpData == null)
            {
                throw new ArgumentNullException("erpData");
            }
            if (document == null)
            {
                throw new ArgumentNullException("document");
            }
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            try
            {

                // The settings id is read with GetString and set as the element's id attribute
                // without a null check.
                string objectValue = erpData.GetString(ERPSettingsDataWrapper.CHANGE_SOPSETTINGID);
                element.SetAttribute(FIELD_ID, objectValue);

                bool boolresultValue = erpData.GetBoolean(ERPSettingsDataWrapper.CHANGE_ALLOWPROSPECTQUOTES);
                // bool.ToString gives "True" or "False", and ToLower turns these into "true" or
                // "false", not the "Y"/"N" that the other converters write.
                CreateChildElement(element, FIELD_ALLOWPROSPECTQUOTES, (boolresultValue.ToString().ToLower()));

                string AccountCodeValue = erpData.GetString(ERPSettingsDataWrapper.CHANGE_PROSPECTQUOTEACCOUNTID);
                CreateChildElement(element, FIELD_PROSPECTQUOTEACCOUNTID, AccountCodeValue);

                boolresultValue = erpData.GetBoolean(ERPSettingsDataWrapper.CHANGE_AUTOGENERATECUSTOMERREF);
                CreateChildElement(element, FIELD_AUTOGENERATECUSTOMERREF, (boolresultValue.ToString().ToLower()));

                boolresultValue = erpData.GetBoolean(ERPSettingsDataWrapper.CHANGE_AUTOGENERATESUPPLIERREF);
                CreateChildElement(element, FIELD_AUTOGENERATESUPPLIERREF, (boolresultValue.ToString().ToLower()));


                boolresultValue = erpData.GetBoolean(ERPSettingsDataWrapper.CHANGE_DISPLAYMULTIPLELOCATIONS);
                CreateChildElement(element, FIELD_DISPLAYMULTIPLELOCATIONS, (boolresultValue.ToString().ToLower()));


                // Extension entries are appended after all the fixed fields, under the
                // "ERPSettings" name.
                AddEntriesForExtensions(element, erpData, "ERPSettings");

                Logger.GetLogger().Debug("Complete");
            }
            catch (Exception x)
            {
                Logger.GetLogger().Error(x.Message, x);
                // The original exception is kept as InnerException with the same message. Argument
                // exceptions thrown above the try are not wrapped.
                throw new Exception(x.Message, x);
            }
        }

    }
}
