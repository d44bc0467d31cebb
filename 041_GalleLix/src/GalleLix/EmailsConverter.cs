/*
 * Registers an "emails" entity with the shared CRMConverter base. No incoming CRM field maps to an
 * ERP entry for it.
 */
using System;
using System.Xml;

using Sage.Web.Services.Framework;

namespace GalleLix
{

    public class EmailsConverter : CRMConverter
    {
        #region Constants
        /// <summary>
        /// Returned through CrmEntityName as this converter's entity name.
        /// </summary>
        public const string CRMENTITYNAME = "emails";

        #endregion

        protected override string CrmEntityName
        {
            get
            {
                return CRMENTITYNAME;
            }
        }

        public EmailsConverter()
        { }

        protected override void ConvertChangeLogCreated(ERPData erpData, XmlDocument document, XmlElement element)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Returns null for every name, so no email field becomes a transaction request entry.
        /// </summary>
        protected override System.Collections.DictionaryEntry? GetTransactionRequestEntry(string name, string value)
        {
            return null;
        }
    }
}
