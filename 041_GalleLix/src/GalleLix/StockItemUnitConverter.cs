/*
 * Converts ERP stock-item-unit change records into CRM change-log XML elements that carry the
 * change identity, the stock item key and the unit key. Edits from the CRM side are refused by
 * logging a warning and returning no request entry. It overrides CRMConverter members and takes
 * the entity name from CRMENTITYNAME.
 */
using System;
using System.Collections;
using System.Xml;

using Sage.Web.Services.Framework;
using Sage.Web.Services.Framework.Data;
using Sage.Web.Services.DataObjects;

namespace GalleLix
{
	public class StockItemUnitConverter : CRMConverter
	{

		public StockItemUnitConverter()
		{
		}

		protected override string CrmEntityName
		{
			get
			{
				return StockItemUnitConverter.CRMENTITYNAME;
			}
		
		}

		
		#region CRM->ERP

		/// <summary>
		/// Every call logs a warning and returns null, so no CRM field is mapped to an ERP request.
		/// </summary>
		protected override DictionaryEntry? GetTransactionRequestEntry(string name, string value)
		{
			Logger.GetLogger().Warn("This entity does not spport CRM->ERP changes.");
			return null;
		}
		#endregion

		#region ERP->CRM

		protected override void ConvertChangeLogCreated(ERPData erpData, XmlDocument document, XmlElement element)
		{
			Logger.GetLogger().Debug(string.Format("({0}, {1}, {2})", erpData, document, element));

			//Validate arguments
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
				//Get ChangeLogIdentity value - this is the cache token
				string strChangeLogIdentity = erpData.GetString(StockItemUnitDataWrapper.CHANGE_PRIMARYKEY);
				// The change identity string becomes the id attribute of the element.
				element.SetAttribute(FIELD_ID, strChangeLogIdentity);

				//Get StockItemRecordIdentity
				object value = erpData.GetObject(StockItemUnitDataWrapper.CHANGE_STOCKITEMPRIMARYKEY);
				// Both keys are required: a null from GetObject makes ToString throw, and the
				// catch logs and rethrows that exception.
				CreateChildElement(element,FIELD_ITEMID,value.ToString());

				//Get UnitID
				object unitid = erpData.GetObject(StockItemUnitDataWrapper.CHANGE_UNITPRIMARYKEY);
				CreateChildElement(element,FIELD_UNITID,unitid.ToString());

				AddEntriesForExtensions(element, erpData, "StockItemUnit");

				Logger.GetLogger().Debug("Complete");
			}
			catch(Exception e)
			{
				Logger.GetLogger().Error(e.Message, e);
				throw new Exception(e.Message, e);
			}
		}
		#endregion

		/// <summary>
		/// These are the child element names written into the XML, and their casing differs
		/// ("itemid" against "unitID"), so readers must match each one exactly.
		/// </summary>
		protected const string FIELD_ITEMID = "itemid";	
		protected const string FIELD_UNITID = "unitID";
		public const string CRMENTITYNAME = "stockitemunit";

	}
}
