/*
 * Gives the CRMConverter base the email entity name and says which transaction request fields it
 * recognises. Converting a created change log is not supported for this entity and throws.
 */
using System;
using System.Collections;
using System.Xml;
using Sage.Web.Services;
using Sage.Web.Services.Framework;

namespace GalleLix
{
    /// <summary>
    /// This is a converter.  It can convert
    /// data between entities (ERP/CRM) and
    /// transactions.
    /// </summary>
    public class EmailConverter : CRMConverter
    {
        public const string CRMENTITYNAME = "email";
        protected override string CrmEntityName
        {
            get { return CRMENTITYNAME; }
        }
        #region CRMConverter Interface
        protected override void ConvertChangeLogCreated(ERPData erpData, XmlDocument document, XmlElement element)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Only type, emailaddress and segmentid produce an entry, each keyed by the same name with
        /// the value passed through unchanged. Any other name returns null.
        /// </summary>
        protected override DictionaryEntry? GetTransactionRequestEntry(string name, string value)
        {
            DictionaryEntry? entry = null;

            switch (name)
            {
                case "type": entry = new DictionaryEntry("type", value); break;
                case "emailaddress": entry = new DictionaryEntry("emailaddress", value); break;
                case "segmentid": entry = new DictionaryEntry("segmentid", value); break;
            }
            return entry;
        }

        #endregion
    }
}
