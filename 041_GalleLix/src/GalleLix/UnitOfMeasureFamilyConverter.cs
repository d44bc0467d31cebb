/*
 * Builds a CRM "uomfamily" XML element from ERP change data, creating a family name from the
 * record key. The key read with StockItem.CHANGE_PRIMARYKEY becomes the id attribute. It is
 * zero-padded into both the name and description. Active follows the change type, and the default
 * flag is always "N". GetTransactionRequestEntry returns null, so nothing maps back to the ERP.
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
    /// Summary description for UnitOfMeasureFamilyConverter
    /// </summary>
    public class UnitOfMeasureFamilyConverter : CRMConverter
    {

        public const string CRMENTITYNAME = "uomfamily";

        public const string CHANGE_FAMILYID = "9999";

        protected override string CrmEntityName
        {
            get
            {
                return CRMENTITYNAME;
            }
        }

        public UnitOfMeasureFamilyConverter()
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
                //here we need some unique code 
                object objectValue = erpData.GetObject(StockItem.CHANGE_PRIMARYKEY);
                // There is no null check here: the key must be present, or ToString throws and the
                // catch below wraps the exception.
                element.SetAttribute(FIELD_ID, objectValue.ToString());

                // Active is "Y" only for ChangeCreateUpdate; every other change type gives "N".
                string defaultValue = (erpData.ChangeType == ERPChangeTypeEnum.ChangeCreateUpdate) ? "Y" : "N";
                CreateChildElement(element, FIELD_ACTIVE, defaultValue);
                // Pads the key to at least ten characters. For example, key 42 gives "Sage 200 UOM
                // Family 0000000042", while a key longer than ten characters is used unchanged.
                string namevalue = "Sage 200 UOM Family " + objectValue.ToString().PadLeft(10, '0');
                string descriptionvalue = namevalue;
                CreateChildElement(element, FIELD_NAME, namevalue);
                CreateChildElement(element, FIELD_DESCRIPTION, descriptionvalue);


                // Fixed at false, so FIELD_DEFAULTVALUE is always written as "N".
                bool defaultuomvalue = false;

                CreateChildElement(element, FIELD_DEFAULTVALUE, (defaultuomvalue ? "Y" : "N"));
                // Extension entries go last, under "UOMFamily".
                AddEntriesForExtensions(element, erpData, "UOMFamily");
                Logger.GetLogger().Debug("Complete");
            }
            catch (Exception x)
            {
                Logger.GetLogger().Error(x.Message, x);
                throw new Exception(x.Message, x);
            }
        }



        protected override DictionaryEntry? GetTransactionRequestEntry(string name, string value)
        {
            return null;
        }

    }
}
