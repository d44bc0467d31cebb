using System;
using System.Collections;
using System.Xml;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;

namespace GalleLix
{
    /// <summary>
    /// Converters both CRM to ERP and ERP to CRM information for <see cref="DiscountGroup"/>
    /// </summary>
    public class DiscountGroupConverter : CRMConverter
    {
        #region Static Variables
        /// <summary>
        /// CRM Entity name
        /// </summary>
        public const string CRMENTITYNAME = "customerdiscountgroup";

        #endregion

        #region Base class overrides
        /// <summary>
        /// CRM Entity Name
        /// </summary>
        protected override string CrmEntityName
        {
            get { return CRMENTITYNAME; }
        }

        /// <summary>
        /// See overloaded Base class descriptions
        /// </summary>
        public DiscountGroupConverter()
        {
        }
        #endregion

        protected override void ConvertChangeLogCreated(ERPData erpData, XmlDocument document, XmlElement element)
        {
            Logger.GetLogger().Debug(string.Format("({0}, {1}, {2})", erpData, document, element));

            if (erpData == null)
                throw new ArgumentNullException("erpData");

            if (document == null)
                throw new ArgumentNullException("document");

            if (element == null)
                throw new ArgumentNullException("element");

            try
            {
                // Unlike the close account ID, this primary key is used to determine the deleted state and as such
                // will always be supplied, the field check below is for good practice.
                object oValue = Utilities.GetNamedValue(DiscountGroup.CHANGE_PRIMARYKEY, erpData.DataList);
                if (oValue != null)
                    element.SetAttribute(CRMConverter.FIELD_ID, oValue.ToString());


                // The ERP code goes to the CRM "code" field and the ERP name goes to
                // "description".
                oValue = Utilities.GetNamedValue(DiscountGroup.CHANGE_CODE, erpData.DataList);
                if (oValue != null)
                    CreateChildElement(element, DiscountGroupConverter.FIELD_CODE, oValue);


                oValue = Utilities.GetNamedValue(DiscountGroup.CHANGE_NAME, erpData.DataList);
                if (oValue != null)
                    CreateChildElement(element, DiscountGroupConverter.FIELD_DESCRIPTION, oValue);


                // Extensions are looked up under "DiscountGroup", which differs from the CRM
                // entity name.
                AddEntriesForExtensions(element, erpData, "DiscountGroup");

                Logger.GetLogger().Debug("Complete");

            }
            catch (Exception ex)
            {
                Logger.GetLogger().Error(ex.Message, ex);
                throw new Exception(ex.Message, ex);
            }
        }

        /// <summary>
        /// Handle a CRM -> ERP transaction request be returning a warning.  CRM->ERP changes are not
        /// supported for the DiscountGroup entity.
        /// </summary>
        /// <param name="name"></param>
        /// <param name="value"></param>
        /// <returns></returns>
        protected override DictionaryEntry? GetTransactionRequestEntry(string name, string value)
        {
            Logger.Debug("GalleLixs.DiscountGroupConverter.GetTransactionRequestEntry - This entity does not spport CRM->ERP changes.");
            return null;
        }
    }
}
