/*
 * Converts ERP value discount groups into CRM XML for the ERP-to-CRM direction only; CRM-to-ERP
 * mapping always returns null.
 */
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;
using System;
using System.Xml;

namespace GalleLix
{
	public class ValueDiscountGroupConverter : CRMConverter
	{
		public const string CRMENTITYNAME = "valuediscountgroup";

		public ValueDiscountGroupConverter()
		{
		}

		protected override string CrmEntityName
		{
			get { return CRMENTITYNAME; }
		}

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
				object val = Utilities.GetNamedValue(ValueDiscountGroup.CHANGE_PRIMARYKEY, erpData.DataList);
				// Each value is written only when it is non-null, so missing fields are left out
				// instead of being written empty as in PriceBandConverter.
				if (val != null) element.SetAttribute(FIELD_ID, val.ToString());

				val = Utilities.GetNamedValue(ValueDiscountGroup.CHANGE_CODE, erpData.DataList);
				if (val != null) CreateChildElement(element, FIELD_CODE, val);

				val = Utilities.GetNamedValue(ValueDiscountGroup.CHANGE_NAME, erpData.DataList);
				// The group's name is written under the description element, not under a name
				// element.
				if (val != null) CreateChildElement(element, FIELD_DESCRIPTION, val);

				AddEntriesForExtensions(element, erpData, "ValueDiscountGroup");

				Logger.GetLogger().Debug("Complete");
			}
			catch (Exception exc)
			{
				Logger.GetLogger().Error(exc.Message, exc);
				throw new Exception(exc.Message, exc);
			}
		}

		/// <summary>
		/// Logs and returns null for every field name.
		/// </summary>
		protected override  System.Collections.DictionaryEntry? GetTransactionRequestEntry(string name, string value)
		{
			Logger.Debug("GalleLixs.ValueDiscountGroupConverter.GetTransactionRequestEntry - This entity does not spport CRM->ERP changes.");

			return null;
		}
	}
}
