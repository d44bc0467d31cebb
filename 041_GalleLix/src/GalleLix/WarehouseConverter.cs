/*
 * Converts ERP warehouse change data into a CRM "warehouse" XML element. After checking its
 * arguments, ConvertChangeLogCreated sets the primary key as the id attribute and writes the
 * warehouse type as text. It derives Active from that type, then copies the name, description, id,
 * address and contact fields. Every field except the type is optional and is skipped when
 * GetNamedValue returns null. Extension entries are appended last, and errors inside the
 * conversion are logged and rethrown wrapped. GetTransactionRequestEntry returns null, so CRM
 * changes are not mapped back.
 */
using System;
using System.Collections;
using Sage.Web.Services.Framework;
using System.Xml;
using Sage.Web.Services.DataObjects;

namespace GalleLix
{
	/// <summary>
	/// Converter class for warehouses
	/// </summary>
	public class WarehouseConverter : CRMConverter
    {
		public const string CRMENTITYNAME = "warehouse";
		
		protected override string CrmEntityName
		{
			get
			{
				return CRMENTITYNAME;
			}
		}

		public WarehouseConverter()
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

                // The id attribute is set only when the primary key is present.
                object objectValue = Utilities.GetNamedValue(global::Sage.Web.Services.DataObjects.Warehouse.CHANGE_PRIMARYKEY, erpData.DataList);
				if (objectValue != null)
				{
					element.SetAttribute(FIELD_ID, objectValue.ToString());
				}
				
				// The warehouse type is required: it is unboxed straight to WarehouseTypeEnum, so
				// a missing or differently typed value throws, and the catch below wraps the
				// exception.
				global::Sage.Accounting.Stock.WarehouseTypeEnum warehouseTypeEnumValue = (global::Sage.Accounting.Stock.WarehouseTypeEnum)erpData.GetObject(global::Sage.Web.Services.DataObjects.Warehouse.CHANGE_WAREHOUSETYPE);
				// The enum is turned into text by EnumHelper.EnumToText before it is written as
				// the warehousetype element.
				string warehouseTypeStringValue = Sage.Common.Helper.EnumHelper.EnumToText(warehouseTypeEnumValue);
				CreateChildElement(element, "warehousetype", warehouseTypeStringValue);

				//
				// Enable or disable the warehouse according to its type
				//
				string warehouseActiveEnumValue = string.Empty;
				// Only Normal and Consignment warehouses are active. For example, a Normal
				// warehouse gets Active "Y", while any type not listed in the two cases gets "N".
				switch (warehouseTypeEnumValue)
				{
					case Sage.Accounting.Stock.WarehouseTypeEnum.Normal:
					case Sage.Accounting.Stock.WarehouseTypeEnum.Consignment:
						warehouseActiveEnumValue = "Y";
						break;
					default:
						warehouseActiveEnumValue = "N";
						break;
				}
				// Active is always written, because the switch assigns a value on every path.
				CreateChildElement(element, FIELD_ACTIVE, warehouseActiveEnumValue);
                
                objectValue = Utilities.GetNamedValue(global::Sage.Web.Services.DataObjects.Warehouse.CHANGE_NAME, erpData.DataList);
				if (objectValue != null)
				{
				    CreateChildElement(element, FIELD_NAME, objectValue);
				}
                
                objectValue = Utilities.GetNamedValue(global::Sage.Web.Services.DataObjects.Warehouse.CHANGE_DESCRIPTION, erpData.DataList);
				if (objectValue != null)
				{
				    CreateChildElement(element, FIELD_DESCRIPTION, objectValue);
				}
                
                // FIELD_ID appears twice: as the attribute holding the primary key, and as a child
                // element holding CHANGE_ID.
                objectValue = Utilities.GetNamedValue(global::Sage.Web.Services.DataObjects.Warehouse.CHANGE_ID, erpData.DataList);
				if (objectValue != null)
				{
				    CreateChildElement(element, FIELD_ID, objectValue);
				}
                
                objectValue = Utilities.GetNamedValue(global::Sage.Web.Services.DataObjects.Warehouse.CHANGE_ADDRESSLINE1, erpData.DataList);
				if (objectValue != null)
				{
				    CreateChildElement(element, "addressline1", objectValue);
				}
                
                objectValue = Utilities.GetNamedValue(global::Sage.Web.Services.DataObjects.Warehouse.CHANGE_ADDRESSLINE2, erpData.DataList);
				if (objectValue != null)
				{
				    CreateChildElement(element, "addressline2", objectValue);
				}
                
                objectValue = Utilities.GetNamedValue(global::Sage.Web.Services.DataObjects.Warehouse.CHANGE_ADDRESSLINE3, erpData.DataList);
				if (objectValue != null)
				{
				    CreateChildElement(element, "addressline3", objectValue);
				}
                
                objectValue = Utilities.GetNamedValue(global::Sage.Web.Services.DataObjects.Warehouse.CHANGE_ADDRESSLINE4, erpData.DataList);
				if (objectValue != null)
				{
				    CreateChildElement(element, "addressline4", objectValue);
				}
                
                objectValue = Utilities.GetNamedValue(global::Sage.Web.Services.DataObjects.Warehouse.CHANGE_CITY, erpData.DataList);
				if (objectValue != null)
				{
				    CreateChildElement(element, "city", objectValue);
				}
                
                // The ERP county value is written under the CRM FIELD_STATE element name.
                objectValue = Utilities.GetNamedValue(global::Sage.Web.Services.DataObjects.Warehouse.CHANGE_COUNTY, erpData.DataList);
				if (objectValue != null)
				{
				    CreateChildElement(element, FIELD_STATE, objectValue);
				}
                
                // The contact, email, fax, postal name, postcode and telephone fields below follow
                // the same rule and are left out when null.
                objectValue = Utilities.GetNamedValue(global::Sage.Web.Services.DataObjects.Warehouse.CHANGE_CONTACT, erpData.DataList);
				if (objectValue != null)
				{
				    CreateChildElement(element, "contact", objectValue);
				}
                
                objectValue = Utilities.GetNamedValue(global::Sage.Web.Services.DataObjects.Warehouse.CHANGE_EMAILADDRESS, erpData.DataList);
				if (objectValue != null)
				{
				    CreateChildElement(element, "emailaddress", objectValue);
				}
                
                objectValue = Utilities.GetNamedValue(global::Sage.Web.Services.DataObjects.Warehouse.CHANGE_FAXNUMBER, erpData.DataList);
				if (objectValue != null)
				{
				    CreateChildElement(element, "faxnumber", objectValue);
				}
                
                objectValue = Utilities.GetNamedValue(global::Sage.Web.Services.DataObjects.Warehouse.CHANGE_POSTALNAME, erpData.DataList);
				if (objectValue != null)
				{
				    CreateChildElement(element, "postalname", objectValue);
				}
                
                objectValue = Utilities.GetNamedValue(global::Sage.Web.Services.DataObjects.Warehouse.CHANGE_POSTCODE, erpData.DataList);
				if (objectValue != null)
				{
				    CreateChildElement(element, "postcode", objectValue);
				}
                
                objectValue = Utilities.GetNamedValue(global::Sage.Web.Services.DataObjects.Warehouse.CHANGE_TELEPHONENUMBER, erpData.DataList);
				if (objectValue != null)
				{
				    CreateChildElement(element, "telephonenumber", objectValue);
				}
                
				            // Extension entries are added after every fixed field, under
				            // "Warehouse".
				            AddEntriesForExtensions(element, erpData, "Warehouse"); 
				
				
                Logger.GetLogger().Debug("Complete");
            }
            catch (Exception x)
            {
                Logger.GetLogger().Error(x.Message, x);
                // Keeps the original exception as InnerException with the same message; the
                // argument exceptions thrown before the try pass through unwrapped.
                throw new Exception(x.Message, x);
            }
        }

        /// <summary>
        /// Always null: there is no CRM-to-ERP mapping for warehouses.
        /// </summary>
        protected override DictionaryEntry? GetTransactionRequestEntry(string name, string value)
        {
            return null;
		}
	}
}
