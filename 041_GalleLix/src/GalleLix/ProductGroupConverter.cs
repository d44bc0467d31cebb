/*
 * Converts ERP product group change data into a CRM "productfamily" XML element. Each field is
 * read by name from erpData.DataList. Fields that come back null are skipped, except Active, which
 * is always "Y". Extension entries are added last, and a failure after argument validation is
 * logged and rethrown wrapped.
 */
using System;
using System.Collections;
using Sage.Web.Services.Framework;
using System.Xml;
using Sage.Web.Services.DataObjects;
using Sage.Common.Helper;

namespace GalleLix
{
	/// <summary>
	/// Converter class for product groups
	/// </summary>
	public class ProductGroupConverter : CRMConverter
	{
		/// <summary>
		/// The CRM entity name differs from the ERP type: ERP product groups are sent as CRM
		/// product families.
		/// </summary>
		public const string CRMENTITYNAME = "productfamily";

		protected override string CrmEntityName
		{
			get
			{
				return CRMENTITYNAME;
			}
		}

		public ProductGroupConverter()
			: base()
		{
		}

        protected override DictionaryEntry? GetTransactionRequestEntry(string name, string value)
        {
            return null;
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

                // GetNamedValue returns null when the named value is absent, and each field is
                // then left out of the XML.
                object objectValue = Utilities.GetNamedValue(ProductGroup.CHANGE_PRIMARYKEY, erpData.DataList);
				if (objectValue != null)
				{
					element.SetAttribute(FIELD_ID, objectValue.ToString());
				}
                // Written as "Y" whatever the change type, unlike the UOM family converter, which
                // depends on ChangeType.
                CreateChildElement(element, FIELD_ACTIVE, "Y");
                
                objectValue = Utilities.GetNamedValue(ProductGroup.CHANGE_CODE, erpData.DataList);
				if (objectValue != null)
				{
                    CreateChildElement(element, FIELD_NAME, objectValue);
                }

                objectValue = Utilities.GetNamedValue(ProductGroup.CHANGE_DESCRIPTION, erpData.DataList);
                if (objectValue != null)
                {
                    CreateChildElement(element, FIELD_DESCRIPTION, objectValue);
                }

                // FIELD_ID is written twice: once as the attribute holding the primary key, and
                // again as a child element holding the group's CHANGE_ID value.
                objectValue = Utilities.GetNamedValue(ProductGroup.CHANGE_ID, erpData.DataList);
                if (objectValue != null)
                {
                    CreateChildElement(element, FIELD_ID, objectValue);
                }


				// Extension entries go last, under the "ProductGroup" name.
				AddEntriesForExtensions(element, erpData, "ProductGroup"); 

				Logger.GetLogger().Debug("Complete");
			}
			catch (Exception x)
			{
				Logger.GetLogger().Error(x.Message, x);
				throw new Exception(x.Message, x);
			}
		}
	}
}
