using System;
using System.Xml;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;

namespace GalleLix
{
	/// <summary>
	/// Conversion Class for all Marketing Quote Articles.
	/// </summary>
	public class SOPQuoteConverter : SOPOrderQuoteConverter
	{
        #region constants

        /// <summary>
        /// Name of the field Account ID
        /// </summary>
        private const string FIELD_CRMACCOUNTID = "crmaccountid";

        /// <summary>
        /// Name of the CRM entity handled by this converter
        /// </summary>
        public const string CRMENTITYNAME = "quotes";

        #endregion

        #region Properties

        protected override string CrmEntityName
        {
            get
            {
                return CRMENTITYNAME;
            }
        }

        /// <summary>
        /// Quote lines go under a "quoteitems" element in place of the base converter's items
        /// element name.
        /// </summary>
        protected override string ItemsElementName
        {
            get
            {
                return "quoteitems";
            }
        } 

        #endregion

        /// <summary>
        /// Create a new instance of this converter object.
        /// </summary>
        public SOPQuoteConverter()
            : base()
		{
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

            // The base converter writes the common and required quote elements first; the account
            // id and the extensions are added after them.
            try
            {
                // ERP Server base will convert the common and required elements
                base.ConvertChangeLogCreated(erpData, document, element);

                #region Custom Fields
                
                // Account Record ID property
                CheckAndCreateChildElement(element, SOPQuote.CHANGE_CRMACCOUNT, FIELD_CRMACCOUNTID, erpData.DataList);

                #endregion


                AddEntriesForExtensions(element, erpData, "Quote");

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
