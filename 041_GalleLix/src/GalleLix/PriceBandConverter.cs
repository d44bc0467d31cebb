/*
 * Converts ERP price bands into CRM "pricinglist" XML for the ERP-to-CRM direction only. Missing
 * values are written as empty strings instead of being omitted, and extension fields for
 * "PriceBand" are added at the end.
 */
using GalleLix;
using System;
using System.Xml;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;

namespace GalleLix
{
	public class PriceBandConverter : CRMConverter
	{
		public const string CRMENTITYNAME = "pricinglist";

		protected override string CrmEntityName
		{
			get { return CRMENTITYNAME; }
		}
		
		public PriceBandConverter()
		{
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
				object val = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.PriceBands.CHANGE_PRIMARYKEY, erpData.DataList);
				// A missing primary key gives an empty id, and the CRM id is always written empty.
				element.SetAttribute(FIELD_ID, (val != null) ? val.ToString() : string.Empty);
				element.SetAttribute(FIELD_CRMID, string.Empty);

				// Active is always written as "Y", whatever the ERP holds.
				this.CreateChildElement(element, FIELD_ACTIVE, "Y");

				val = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.PriceBands.CHANGE_ISSTANDARDBAND, erpData.DataList);
				// Convert.ToBoolean turns null into false, so a missing flag gives empty default
				// values. The standard band is marked "Y" in both the default and ERP default
				// fields.
				bool standardBand = System.Convert.ToBoolean(val);
				this.CreateChildElement(element, FIELD_DEFAULTVALUE, (standardBand ? "Y" : string.Empty));
				this.CreateChildElement(element, FIELD_ERPDEFAULTVALUE, (standardBand ? "Y" : string.Empty));

				val = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.PriceBands.CHANGE_DESCRIPTION, erpData.DataList);
				this.CreateChildElement(element, FIELD_DESCRIPTION, ((val != null) ? val.ToString() : string.Empty));
				
				val = Utilities.GetNamedValue(Sage.Web.Services.DataObjects.PriceBands.CHANGE_NAME, erpData.DataList);
				this.CreateChildElement(element, FIELD_NAME, ((val != null) ? val.ToString() : string.Empty));


				AddEntriesForExtensions(element, erpData, "PriceBand");

				Logger.GetLogger().Debug("Complete");
			}
			catch (Exception exc)
			{
				Logger.GetLogger().Error(exc.Message, exc);
				throw new Exception(exc.Message, exc);
			}
		}

		/// <summary>
		/// Returns null for every name, so CRM changes to price bands are not mapped back.
		/// </summary>
		protected override  System.Collections.DictionaryEntry? GetTransactionRequestEntry(string name, string value)
		{
			return null;
		}
	}
}
