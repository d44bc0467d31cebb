using System;
using System.Collections;
using System.Xml;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;

namespace GalleLix
{
    /// <summary>
    /// Converters both CRM to ERP and ERP to CRM information for <see cref="AccountType"/>
    /// </summary>
    public class AccountTypeConverter : CRMConverter
    {
        #region Static Variables
        /// <summary>
        /// CRM Entity name
        /// </summary>
        public const string CRMENTITYNAME = "accounttype";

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
        /// Account types only flow from ERP to CRM, so every CRM field is ignored.
        /// </summary>
        protected override DictionaryEntry? GetTransactionRequestEntry(string name, string value)
        {
            // Return a Warning that this entity does not support the Transaction Request Entry message.
            Logger.GetLogger().Warn("This entity does not spport CRM->ERP changes.");
            return null;
        }


        /// <summary>
        /// See overloaded Base class descriptions
        /// </summary>
        public AccountTypeConverter()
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
                // Will will always have PrimaryKey
                string CodeStr = erpData.GetString(AccountType.CHANGE_PRIMARYKEY); //change account usd as unique id
                element.SetAttribute(CRMConverter.FIELD_ID, CodeStr);

                string NameStr = erpData.GetString(AccountType.CHANGE_NAME); 
                // The name is written even when empty, unlike the null-guarded fields in the other
                // converters.
                CreateChildElement(element, CRMConverter.FIELD_NAME, NameStr);

                #region Extended Fields
                // The extension entity name here is "AccountType", not the CRM entity name
                // "accounttype".
                AddEntriesForExtensions(element, erpData, "AccountType");
                #endregion 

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
