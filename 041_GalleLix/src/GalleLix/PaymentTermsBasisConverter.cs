using System;
using System.Collections;
using System.Xml;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;

namespace GalleLix
{
	/// <summary>
	/// Converters both CRM to ERP and ERP to CRM information for <see cref="PaymentTermsBasis"/>
	/// </summary>
	public class PaymentTermsBasisConverter : CRMConverter
	{
		#region Static Variables
		/// <summary>
		/// CRM Entity name
		/// </summary>
		public const string CRMENTITYNAME = "paymenttermsbasis";
		#endregion

		#region Base class overrides
		/// <summary>
		/// CRM Entity Name
		/// </summary>
		protected override string CrmEntityName
		{
			get { return CRMENTITYNAME; }
		}
		#endregion
			
		/// <summary>
		/// Contrustor
		/// </summary>
		public PaymentTermsBasisConverter()
		{
		}

		/// <summary>
		/// Converts the ERP data into the CRM record element
		/// </summary>
		/// <param name="erpData">ERP data</param>
		/// <param name="document">our CRM XML Document to update</param>
		/// <param name="element">our record within the document to update</param>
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
				object oValue = Utilities.GetNamedValue(PaymentTermsBasis.CHANGE_PRIMARYKEY, erpData.DataList);
				if (oValue != null)
				{
					// SO we need to increment this record to show that it is different!
					try
					{
						// The CRM id is the ERP key plus one, so an ERP key of 0 becomes CRM id
						// "1". Any lookup back to ERP has to subtract the one again.
						int intValue = Convert.ToInt32(oValue);
						intValue++;
						oValue = intValue.ToString();
					}
					catch (Exception convException)
					{
						Logger.Error("Error converting object PaymantTermsBasis", convException);
						throw new Exception("Error converting object PaymantTermsBasis", convException);
					}
					element.SetAttribute(CRMConverter.FIELD_ID, oValue.ToString());
				}


				oValue = Utilities.GetNamedValue(PaymentTermsBasis.CHANGE_NAME, erpData.DataList);
				if (oValue != null)
					CreateChildElement(element, CRMConverter.FIELD_NAME, oValue);


				// Extensions for this entity are registered under "PaymentTerms", not
				// "paymenttermsbasis".
				this.AddEntriesForExtensions(element, erpData, "PaymentTerms");
				
				Logger.GetLogger().Debug("Complete");
			}
			catch (Exception ex)
			{
				Logger.GetLogger().Error(ex.Message, ex);
				throw new Exception(ex.Message, ex);
			}
		}


		/// <summary>
		/// Handle a CRM -> ERP transaction request be returning a warning.  CRM->ERP changes are not
		/// supported for the PaymentTermsBasis entity.
		/// </summary>
		/// <param name="name"></param>
		/// <param name="value"></param>
		/// <returns></returns>
		protected override DictionaryEntry? GetTransactionRequestEntry(string name, string value)
		{
			Logger.Debug("GalleLixs.PaymentTermsBasisConverter.GetTransactionRequestEntry - This entity does not spport CRM->ERP changes.");
			return null;
		}

	}
}
