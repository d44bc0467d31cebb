/*
 * Converts ERP tax rate change data into a CRM "taxrate" XML element for ERP-to-CRM sync. After
 * argument checks, the primary key becomes the id attribute. The code, name and rate become child
 * elements only when present in erpData.DataList, and extension entries follow.
 * GetTransactionRequestEntry returns null, so no CRM field maps back to an ERP request.
 */
using System;
using System.Collections;
using Sage.Web.Services.Framework;
using System.Xml;
using Sage.Web.Services.DataObjects;

namespace GalleLix
{
	/// <summary>
	/// Converter class for tax rates
	/// </summary>
	public class TaxRateConverter : CRMConverter
	{
		public const string CRMENTITYNAME = "taxrate";
		
		protected override string CrmEntityName
		{
			get
			{
				return CRMENTITYNAME;
			}
		}

		public TaxRateConverter()
			: base()
		{
		}

        protected override void ConvertChangeLogCreated(ERPData erpData, XmlDocument document, XmlElement element)
        {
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

                // The global:: prefix resolves TaxRate from the root namespace, so the DataObjects
                // type is used whatever else is in scope under GalleLix.
                object objectValue = Utilities.GetNamedValue(global::Sage.Web.Services.DataObjects.TaxRate.CHANGE_PRIMARYKEY, erpData.DataList);
                if (objectValue != null)
                {
                    element.SetAttribute(FIELD_ID, objectValue.ToString());
                }
                
                objectValue = Utilities.GetNamedValue(global::Sage.Web.Services.DataObjects.TaxRate.CHANGE_CODE, erpData.DataList);
                if (objectValue != null)
                {
                    // Each optional field is written only when GetNamedValue returns a non-null
                    // value, so a missing code gives no code element at all.
                    CreateChildElement(element, FIELD_CODE, objectValue);
                }
                
                objectValue = Utilities.GetNamedValue(global::Sage.Web.Services.DataObjects.TaxRate.CHANGE_NAME, erpData.DataList);
                if (objectValue != null)
                {
                    CreateChildElement(element, FIELD_NAME, objectValue);
                }
                
                objectValue = Utilities.GetNamedValue(global::Sage.Web.Services.DataObjects.TaxRate.CHANGE_RATE, erpData.DataList);
                if (objectValue != null)
                {
                    // The rate element name is a literal here, not one of the base class FIELD_
                    // constants.
                    CreateChildElement(element, "rate", objectValue);
                }
                
				            // Extension entries are added after the fixed fields, under "TaxRate".
				            AddEntriesForExtensions(element, erpData, "TaxRate"); 
				
				
                Logger.GetLogger().Debug("Complete");
            }
            catch (Exception x)
            {
                Logger.GetLogger().Error(x.Message, x);
                // Rethrows as a plain Exception with the same message and the original as
                // InnerException.
                throw new Exception(x.Message, x);
            }
        }

        /// <summary>
        /// Always null: tax rates are not converted from CRM back to ERP.
        /// </summary>
        protected override DictionaryEntry? GetTransactionRequestEntry(string name, string value)
        {
            return null;
		}
	}
}
