using System;
using System.Xml;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;
using System.Collections;

namespace GalleLix
{
	/// <summary>
	/// Conversion Class for all Marketing Product Articles.
	/// </summary>
	public class ProductConverter : CRMConverter
	{

        #region constants

        /// <summary>
        /// Name of the CRM entity handled by this converter
        /// </summary>
        public const string CRMENTITYNAME = "products";

        #endregion

        #region Properties

        protected override string CrmEntityName
        {
            get
            {
                // This returns "newproduct" rather than CRMENTITYNAME, so the two values differ
                // for this converter.
                return "newproduct"; 
            }
        }

        #endregion

        /// <summary>
        /// Create a new instance of this converter object.
        /// </summary>
        public ProductConverter()
            : base()
		{
		}

      
        protected override void ConvertChangeLogCreated(ERPData erpData, XmlDocument document, XmlElement element)
        {
            Logger.GetLogger().Debug(string.Format("({0}, {1}, {2})", erpData, document, element));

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

            try
            {
                object value = null;

                #region The required fields

                /// Product ID
                string value1 = erpData.GetString(StockItem.CHANGE_PRIMARYKEY);
                // Unlike the price converter, the id is read with GetString and set without a null
                // check.
                element.SetAttribute(FIELD_ID, value1);
                
                bool is_active = erpData.GetBoolean(StockItem.CHANGE_ACTIVE);
                // The product's active flag is sent as "Y" or "N", not as the "true" used for
                // prices.
                CreateChildElement(element, FIELD_ACTIVE, is_active ? "Y" : "N");

                /// Product Code
                string code = erpData.GetString(StockItem.CHANGE_CODE);
                CreateChildElement(element, FIELD_CODE, code);

                /// Product Name
                string name = erpData.GetString(StockItem.CHANGE_NAME);
                // The code is appended to the name, so product "Valve" with code "V10" is sent as
                // "Valve (V10)".
                name = string.Format("{0} ({1})", name, code);
                CreateChildElement(element, FIELD_NAME, name);

                // Product Group Id
                string productGroupID = erpData.GetString(StockItem.CHANGE_PRODUCTGROUPID);
                CreateChildElement(element, "productfamilyid", productGroupID);

                // Unit of Measure categories, a required parm

                CreateChildElement(element, "uomcategory", "DEFAULT");

                #endregion

                // Optional flags are written only when present. A true value becomes "Y", and
                // false becomes an empty element rather than "N".
                value = Utilities.GetNamedValue(StockItem.CHANGE_ISSERIALNUMBER, erpData.DataList);
                if (null != value)
                {
                    CreateChildElement(element, "isserialnumbered", (Convert.ToBoolean(value)) ? "Y" : String.Empty);
                }

                value = Utilities.GetNamedValue(StockItem.CHANGE_SINGLEBATCH, erpData.DataList);
                if (null != value)
                {
                    CreateChildElement(element, "sellfromsinglebatch", (Convert.ToBoolean(value)) ? "Y" : String.Empty);
                }

                value = Utilities.GetNamedValue(StockItem.CHANGE_SELLQTYUSEMULTI, erpData.DataList);
                if (null != value)
                {
                    CreateChildElement(element, "sellqtyusemultiunits", (Convert.ToBoolean(value)) ? "Y" : String.Empty);
                }

                value = Utilities.GetNamedValue(StockItem.CHANGE_SELLPRICEUSEMULTI, erpData.DataList);
                if (null != value)
                {
                    CreateChildElement(element, "sellpriceusemultiunits", (Convert.ToBoolean(value)) ? "Y" : String.Empty);
                }

                // Extension fields are looked up under the "StockItem" name.
                AddEntriesForExtensions(element, erpData, "StockItem");

                Logger.GetLogger().Debug("Complete");

            }
            catch (Exception ex)
            {
                Logger.GetLogger().Error(ex.Message, ex);
                throw new Exception(ex.Message, ex);
            }
		}

        /// <summary>
        /// Determine the empty tag stings.
        /// </summary>
        /// <param name="name">The name of the child node</param>
        /// <param name="value">The value of interest</param>
        /// <returns>
        /// DictionaryEntry:
        ///     Key = Name of the child element
        ///     Value = String name of an element to send with the name regardless of the value
        /// </returns>
        /// <remarks>
        /// Verify that a value is not a type we are looking for that we should send as a tag only
        /// </remarks>
        protected override DictionaryEntry? GetTransactionRequestEntry(string name, string value)
        {
            return null;
        }
	}
}
