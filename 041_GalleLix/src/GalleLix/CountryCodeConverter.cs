/*
 * Turns ERP country code change records into CRM change-log XML by overriding CRMConverter
 * members. Edits coming from the CRM side are refused because no request entry is ever produced.
 * The entity name comes from CRMENTITYNAME.
 */
using System;
using System.Collections;
using System.Xml;

using Sage.Web.Services.Framework;
using Sage.Web.Services.Framework.Data;
using Sage.Web.Services.DataObjects;

namespace GalleLix
{
	/// <summary>
	/// This type converts the CountryCode record
	/// </summary>
	public class CountryCodeConverter : CRMConverter
	{
		public const string CRMENTITYNAME = "countrycode";
			
		public CountryCodeConverter()
		{

		}

		protected override string CrmEntityName
		{
			get {return CRMENTITYNAME;}
		}

		#region CRM->ERP
		/// <summary>
		/// Returning null for every name and value means no CRM field is mapped to an ERP request
		/// entry.
		/// </summary>
		protected override DictionaryEntry? GetTransactionRequestEntry(string name, string value)
		{
			//CountryCode doesn't support any eiditing - so we'll just return null for transaction request entry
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

			// Each field is written only when present: the key becomes the id attribute, and code
			// and name become child elements. A missing value leaves that part out rather than
			// writing an empty one.
			try
			{
				object value = Utilities.GetNamedValue(CountryCode.CHANGE_PRIMARYKEY, erpData.DataList);
				if(value != null)
				{
					element.SetAttribute(FIELD_ID, value.ToString());
				}

				value = Utilities.GetNamedValue(CountryCode.CHANGE_CODE, erpData.DataList);
				if(value != null)
				{
					CreateChildElement(element, FIELD_CODE, value);
				}

				value = Utilities.GetNamedValue(CountryCode.CHANGE_NAME, erpData.DataList);
				if(value != null)
				{
					CreateChildElement(element, FIELD_NAME, value);
				}

				// Extension fields are appended after the standard ones, with "CountryCode" passed
				// as the entity name.
				AddEntriesForExtensions(element, erpData, "CountryCode");

				Logger.GetLogger().Debug("Complete");
			}
			catch(Exception e)
			{
				Logger.GetLogger().Error(e.Message, e);
				// A failure is logged and rethrown as a plain Exception with the same message and
				// the original as its inner exception.
				throw new Exception(e.Message, e);
            }
		}


		#endregion

	}

}
