using System;
using System.Xml;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;
using System.Collections;

namespace GalleLix
{
    /// <summary>
    /// Conversion class for all Currency.
    /// </summary>
    public class CurrencyConverter : CRMConverter
    {

        #region constants

        /// <summary>
        /// Name of the field Rate
        /// </summary>
        protected const string FIELD_RATE = "rate";

        /// <summary>
        /// Name of the field EU Currency flag
        /// </summary>
        protected const string FIELD_ISEUCURRENCY = "iseucurrency";

        /// <summary>
        /// Name of the CRM entity handled by this converter
        /// </summary>
        public const string CRMENTITYNAME = "currency";

        #endregion

        #region Properties

        protected override string CrmEntityName
        {
            get
            {
                return CRMENTITYNAME;
            }
        }

        #endregion

        /// <summary>
        /// Create a new instance of this converter object.
        /// </summary>
        public CurrencyConverter()
            : base()
        {
        }

        /// <summary>
        /// Determine the empty tag stings.
        /// </summary>
        /// <param name="name">The name of the child node</param>
        /// <param name="value">The value of interest</param>
        /// <returns>
        /// DictionaryEntry:
        ///     Key = Name of the child element
        ///     Value = String name of an element to send with the name regardless of the value
        /// </returns>
        /// <remarks>
        /// Verify that a value is not a type we are looking for that we should send as a tag only
        /// </remarks>
        protected override DictionaryEntry? GetTransactionRequestEntry(string name, string value)
        {
            return null;
        }

        protected override void ConvertChangeLogCreated(ERPData erpData, XmlDocument document, XmlElement element)
        {
            Logger.GetLogger().Debug(String.Format("({0}, {1}, {2})", erpData, document, element));

            #region Validate the incoming parameters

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

            #endregion


            try
            {
                #region The required fields

                /// Currency ID
                object value = Utilities.GetNamedValue(Currency.CHANGE_PRIMARYKEY, erpData.DataList);
                // Unlike the price converter, a missing currency id leaves the id attribute off
                // entirely instead of setting it to empty.
                if (null != value)
                {
                    element.SetAttribute(FIELD_ID, value.ToString());
                }


                // Rate and the EU flag are passed as raw objects and are left out when they are
                // absent.
                value = Utilities.GetNamedValue(Currency.CHANGE_RATE, erpData.DataList);
                if (null != value)
                {
                    this.CreateChildElement(element, FIELD_RATE, value);
                }

                value = Utilities.GetNamedValue(Currency.CHANGE_EU, erpData.DataList);
                if (null != value)
                {
                    this.CreateChildElement(element, FIELD_ISEUCURRENCY, value);
                }

                #endregion


                // Extension fields are looked up under the "Currency" name.
                AddEntriesForExtensions(element, erpData, "Currency");

                Logger.GetLogger().Debug("Complete");

            }
            catch (Exception ex)
            {
                Logger.GetLogger().Error(ex.Message, ex);
                throw new Exception(ex.Message, ex);
            }
        }
    }
}
