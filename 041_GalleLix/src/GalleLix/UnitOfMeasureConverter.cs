/*
 * Turns a unit-of-measure change held in ERPData into child elements and an ID attribute on a
 * given XML element, after rejecting null arguments. Any failure during the translation is logged
 * and rethrown with the same message. No transaction request field is recognised for this entity.
 */
using System;
using System.Collections;
using System.Text;
using System.Xml;
using Sage.Web.Services;
using Sage.Web.Services.Framework;

namespace GalleLix
{
    public class UnitOfMeasureConverter : CRMConverter
    {
        public const string CRMENTITYNAME = "uom";

        protected override string CrmEntityName
        {
            get { return CRMENTITYNAME; }
        }
        #region CRMConverter Interface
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
                // Process the unique part of this translation
                CreateChildElement(element, FIELD_ACTIVE, "Y");

                object id = erpData.GetObject(Sage.Web.Services.DataObjects.StockItemUnitDataWrapper.CHANGE_PRIMARYKEY);
                // A missing primary key gives a null id, and ToString then throws; the catch below
                // logs and wraps that exception.
                element.SetAttribute(FIELD_ID, id.ToString());

                string name = erpData.GetString(Sage.Web.Services.DataObjects.StockItemUnitDataWrapper.CHANGE_NAME);
                CreateChildElement(element, FIELD_NAME, name);
                // The name fills both the name and the description field, and the family is fixed
                // at DEFAULT.
                CreateChildElement(element, FIELD_DESCRIPTION, name);
                CreateChildElement(element, "familyid", "DEFAULT");

                decimal units = erpData.GetDecimal(Sage.Web.Services.DataObjects.StockItemUnitDataWrapper.CHANGE_MULTIPLEOFBASEUNIT);
                CreateChildElement(element, "units", units);

                bool defaultval = erpData.GetBoolean(Sage.Web.Services.DataObjects.StockItemUnitDataWrapper.CHANGE_DEFAULTVALUE);
                // The boolean is written as Y or N, in the same form as the Y used for the active
                // flag.
                CreateChildElement(element, FIELD_DEFAULTVALUE, defaultval ? "Y" : "N");

                AddEntriesForExtensions(element, erpData, "UOM");

                Logger.GetLogger().Debug("Complete");
            }
            catch (Exception ex)
            {
                Logger.GetLogger().Error(ex.Message, ex);
                throw new Exception(ex.Message, ex);
            }
        }

        protected override DictionaryEntry? GetTransactionRequestEntry(string name, string value)
        {
            DictionaryEntry? entry = null;
            // Returns null for every name.
            return entry;
        }

        #endregion

    }
}
