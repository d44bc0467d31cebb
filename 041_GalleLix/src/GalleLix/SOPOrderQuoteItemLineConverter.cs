using System;
using System.Collections;
using System.Xml;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.Stock;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;
using System.Collections.Generic;

namespace GalleLix
{
	/// <summary>
	/// The converter for <see cref="SOPOrderQuoteLine"/>
	/// </summary>
	public abstract class SOPOrderQuoteItemLineConverter : CRMConverter
	{
		/// <summary>
		/// CRM field name
		/// </summary>
		protected const string FIELD_PRODUCTID = "productid";
		/// <summary>
		/// CRM field name
		/// </summary>
		protected const string FIELD_UOMID = "uomid";
		/// <summary>
		/// CRM field name
		/// </summary>
		protected const string FIELD_QUANTITY = "quantity";
		/// <summary>
		/// CRM field name
		/// </summary>
		protected const string FIELD_LISTPRICE = "listprice";
		/// <summary>
		/// CRM field name
		/// </summary>
		protected const string FIELD_UNITSELLINGPRICE = "unitsellingprice";
		/// <summary>
		/// CRM field name
		/// </summary>
		protected const string FIELD_DISCOUNTSUM = "discountsum";
		/// <summary>
		/// CRM field name
		/// </summary>
		protected const string FIELD_TAXRATE = "taxrate";
		/// <summary>
		/// CRM field name
		/// </summary>
		protected const string FIELD_TAXCODE = "taxcode";
		/// <summary>
		/// CRM field name
		/// </summary>
		protected const string FIELD_TAX = "tax";
		/// <summary>
		/// CRM field name
		/// </summary>
		protected const string FIELD_QUOTEDPRICETOTAL = "quotedpricetotal";
		/// <summary>
		/// CRM field name
		/// </summary>
		protected const string FIELD_QUOTEDPRICE = "quotedprice";
		/// <summary>
		/// CRM field name
		/// </summary>
		protected const string FIELD_LINETYPE = "linetype";
		/// <summary>
		/// CRM field name
		/// </summary>
		protected const string FIELD_DISCOUNT = "discount";
		/// <summary>
		/// CRM field name
		/// </summary>
		protected const string FIELD_DISCOUNTRATE = "discountrate";
		/// <summary>
		/// CRM field name
		/// </summary>
		protected const string FIELD_ERPLOCATION = "erplocation";
		/// <summary>
		/// CRM field name
		/// </summary>
		protected const string FIELD_PRODUCTFAMILY = "productfamily";
		/// <summary>
		/// CRM field name
		/// </summary>
		protected const string FIELD_LINENUMBER = "linenumber";
		/// <summary>
		/// This won't cause a reprice when the posting engine is run.
		/// If set to false, the posting engine will reprice the item as part of the posting process
		/// </summary>
		protected const string FIELD_DONOTREPRICE = "donotreprice";

		/// <summary>
		/// Constructor
		/// </summary>
		public SOPOrderQuoteItemLineConverter()
		{

		}

		/// <summary>
		/// See base class overrides
		/// </summary>
		/// <exception cref="Exception">Exception</exception>
		protected override string CrmEntityName
		{
			// Throwing here forces each concrete line converter to name its CRM entity; any
			// conversion that asks the base class for a name fails.
			get { throw new Exception("This method should be overridden."); }
		}

		/// <summary>
		/// Converter a specified CRM to ERP data entry
		/// </summary>
		/// <param name="name">name of CRM field</param>
		/// <param name="value">CRM field value</param>
		/// <returns>a converted entry</returns>
		/// <exception cref="ArgumentNullException">The <c>name</c> or <c>value</c> parameters are null or emptry</exception>
		/// <exception cref="Exception">Error in converting</exception>
		protected override DictionaryEntry? GetTransactionRequestEntry(string name, string value)
		{
			// Maps one incoming CRM line field onto the matching ERP order or quote line key.
			Logger.Debug(string.Format("GalleLix.SalesOrderLineItemConverter.GetTransactionRequestEntry({0}, {1})", name, value));
			// Both name and value must be non-empty, so an empty CRM field raises an exception
			// instead of clearing the ERP value.
			if (string.IsNullOrEmpty(name))
				throw new ArgumentNullException(FIELD_NAME, "Cannot process a Null or Blank string");
			if (string.IsNullOrEmpty(value))
				throw new ArgumentNullException("value", "Cannot process a Null or Blank string");

			try
			{
				DictionaryEntry? entry = null;
				// Matching on the field name is exact and case-sensitive; an unknown name falls
				// through to the default and returns null.
				switch (name)
				{
				case SOPOrderQuoteItemLineConverter.FIELD_LINETYPE:
					// Only line type is parsed into an enum here; every other value is passed on
					// as the raw CRM string.
					entry = new DictionaryEntry(SOPOrderQuoteLine.CHANGE_LINETYPE, ParseCrmLineType(value));
					break;
				case SOPOrderQuoteItemLineConverter.FIELD_DESCRIPTION:
					entry = new DictionaryEntry(SOPOrderQuoteLine.VALUE_DESCRIPTION, value);
					break;
				case SOPOrderQuoteItemLineConverter.FIELD_PRODUCTID:
					entry = new DictionaryEntry(SOPOrderQuoteLine.VALUE_STOCKITEMPRIMARYKEY, value);
					break;
				case SOPOrderQuoteItemLineConverter.FIELD_UOMID:
					entry = new DictionaryEntry(SOPOrderQuoteLine.CHANGE_SELLINGPRICEUNIT, value);
					break;
				case SOPOrderQuoteItemLineConverter.FIELD_QUANTITY:
					entry = new DictionaryEntry(SOPOrderQuoteLine.CHANGE_LINEQUANTITY, value);
					break;
				case SOPOrderQuoteItemLineConverter.FIELD_LISTPRICE:
					entry = new DictionaryEntry(SOPOrderQuoteLine.CHANGE_LISTPRICE, value);
					break;
				case SOPOrderQuoteItemLineConverter.FIELD_DISCOUNT:
					// CRM "discount" maps to the unit discount value, while "discountsum" maps to
					// the unit discount total, which is the reverse of the ERP-to-CRM mapping in
					// ConvertEntity.
					entry = new DictionaryEntry(SOPOrderQuoteLine.CHANGE_UNITDISCOUNTVALUE, value);
					break;
				case SOPOrderQuoteItemLineConverter.FIELD_DISCOUNTRATE:
					entry = new DictionaryEntry(SOPOrderQuoteLine.CHANGE_UNITDISCOUNTPERCENT, value);
					break;
				case SOPOrderQuoteItemLineConverter.FIELD_DISCOUNTSUM:
					entry = new DictionaryEntry(SOPOrderQuoteLine.CHANGE_UNITDISCOUNTVALUETOTAL, value);
					break;
				case SOPOrderQuoteItemLineConverter.FIELD_QUOTEDPRICE:
					entry = new DictionaryEntry(SOPOrderQuoteLine.CHANGE_DISCOUNTEDUNITPRICE, value);
					break;
				case SOPOrderQuoteItemLineConverter.FIELD_ERPLOCATION:
					entry = new DictionaryEntry(SOPOrderQuoteLine.VALUE_ERPLOCATION, value);
					break;
				case SOPOrderQuoteItemLineConverter.FIELD_TAXCODE:
					entry = new DictionaryEntry(SOPOrderQuoteLine.CHANGE_TAXCODE, value);
					break;
				case SOPOrderQuoteItemLineConverter.FIELD_TAXRATE:
					entry = new DictionaryEntry(SOPOrderQuoteLine.CHANGE_TAXRATE, value);
					break;
				case SOPOrderQuoteItemLineConverter.FIELD_TAX:
					entry = new DictionaryEntry(SOPOrderQuoteLine.CHANGE_LINETAXVALUE, value);
					break;
				case SOPOrderQuoteItemLineConverter.FIELD_QUOTEDPRICETOTAL:
					entry = new DictionaryEntry(SOPOrderQuoteLine.CHANGE_LINETOTALVALUE, value);
					break;
				case SOPOrderQuoteItemLineConverter.FIELD_PRODUCTFAMILY:
					entry = new DictionaryEntry(SOPOrderQuoteLine.VALUE_PRODUCTFAMILY, value);
					break;
				case SOPOrderQuoteItemLineConverter.FIELD_LINENUMBER:
					entry = new DictionaryEntry(SOPOrderQuoteLine.CHANGE_PRINTSEQUENCENUMBER, value);
					break;
				case SOPOrderQuoteItemLineConverter.FIELD_DONOTREPRICE:
					// This carries the do-not-reprice flag through to the ERP line, which decides
					// whether posting reprices the item.
					entry = new DictionaryEntry(SOPOrderQuoteLine.VALUE_DONOTREPRICE, value);
					break;
				default:
					break;
				}
				Logger.Debug(string.Format("GalleLix.SalesOrderLineItemConverter.GetTransactionRequestEntry complete."));
				// A null return means the field is not mapped for order or quote lines.
				return entry;
			}
			catch (Exception ex)
			{
				Logger.Error(string.Format("Error in GalleLix.SalesOrderLineItemConverter.GetTransactionRequestEntry: {0}", ex.Message), ex);
				// Rethrowing with "throw ex" resets the stack trace to this method, so the logged
				// exception above is the one to use when tracing where the error started.
				throw ex;
			}
		}

		/// <summary>
		/// Parse a CRM line type to an ERP type value
		/// </summary>
		/// <param name="crmLineType"><b>CRM value</b></param>
		/// <returns>used as a value in an ERP dictionary item. </returns>
		/// <exception cref="ArgumentNullException">Line type value not specified</exception>
		/// <exception cref="Exception">Bad CRM line item type"</exception>
		private LineTypeEnum ParseCrmLineType(string crmLineType)
		{
			if (string.IsNullOrEmpty(crmLineType))
				throw new ArgumentNullException("crmLineType");

			// Matching ignores case, so "I" and "i" both give an inventory item.
			switch (crmLineType.ToLowerInvariant())
			{
				case "i": // Inventory Item 
					return LineTypeEnum.Item;
				case "c": // Comment
					return LineTypeEnum.Comment;
				case "f": // Free Text
					return LineTypeEnum.Freetext;
			}

			// If we made it here then the right conversion was not found, throw error - 
			throw new Exception(string.Format("Unexpected CRM Line Item type \"{0}\"", crmLineType));
		}

		/// <summary>
		/// Convert a <see cref="DataObjects.SOPOrderQuoteLine.LineType"/> to a line type in CRM, based on the
		/// ERPData supplied in the datalist.
		/// </summary>
		/// <param name="element">a child element of the conversion tree</param>
		/// <param name="datalist">the dictionary of ERP data</param>
		/// <exception cref="ArgumentNullException">Either the element or the datalist if not specified</exception>
		/// <exception cref="Exception">error converting item</exception>
		protected void ConvertLineType(XmlElement element, Dictionary<string,object> datalist)
		{
			// Writes the CRM line type code (i, c or f) for an ERP line, using both the ERP line
			// type and the stock item type.
			Logger.Debug(string.Format("GalleLix.SalesOrderLineItemConverter.ConvertLineType({0}, {1})", element, datalist));

			if (element == null)
				throw new ArgumentNullException("element", "Cannot process a Null XmlElement.");

			if (datalist == null)
				throw new ArgumentNullException("datalist", "Cannot process a Null Dictionary<string, object>.");

			try
			{
				string lineType = string.Empty;
				object oErpLineType = Utilities.GetNamedValue(SOPOrderQuoteLine.CHANGE_LINETYPE, datalist);
				object oErpStockItemType = Utilities.GetNamedValue(SOPOrderQuoteLine.CHANGE_STOCKITEMTYPE, datalist);

				// Each of these checks logs a warning and returns without adding a linetype
				// element, so a line with missing or wrongly typed data is still sent, just
				// without a type.
				if (oErpLineType == null)
				{
					Logger.Warn(string.Format("GalleLix.SalesOrderLineItemConverter.ConvertLineType: No line type was supplied for the Order Line Item."));
					return;
				}

				if (oErpStockItemType == null)
				{
					Logger.Warn(string.Format("GalleLix.SalesOrderLineItemConverter.ConvertLineType: No stock item type was supplied for the Order Line Item."));
					return;
				}

				if (!(oErpLineType is LineTypeEnum))
				{
					Logger.Warn(string.Format("GalleLix.SalesOrderLineItemConverter.ConvertLineType: The supplied value for line type was not of type LineTypeEnum for the Order Line Item."));
					return;
				}

				if (!(oErpStockItemType is StockItemTypeEnum))
				{
					Logger.Warn(string.Format("GalleLix.SalesOrderLineItemConverter.ConvertLineType: The supplied value for stock item type was not of type StockItemTypeEnum for the Order Line Item."));
					return;
				}

				LineTypeEnum erpLineType = (LineTypeEnum)oErpLineType;
				StockItemTypeEnum erpStockItemType = (StockItemTypeEnum)oErpStockItemType;

				switch (erpLineType)
				{
				case LineTypeEnum.Comment:
					lineType = "c"; // Comment
					break;
				case LineTypeEnum.Freetext:
				// Footer lines have no CRM code of their own, so they are sent as free text.
				case LineTypeEnum.Footer:
					lineType = "f"; // Free Text
					break;
				case LineTypeEnum.Item:
					// Depending on the stock item type we may have a Bill of Materials or a product family.
					// In CRM terms, a product family line type is still type Inventory Item, but it has
					// a product family associated with it. The same is true for a Bill of Materials, except
					// it has a number of phantom child products.
					switch (erpStockItemType)
					{
					case StockItemTypeEnum.BillOfMaterials:
					case StockItemTypeEnum.ProductFamily:
					case StockItemTypeEnum.Phantom:
						lineType = "i"; // Inventory Item
						break;
					default:
						lineType = "i"; // Inventory Item
						break;
					}
					break;
				default:
					// An unexpected line type still gets an empty linetype element rather than
					// none at all.
					lineType = string.Empty;
					Logger.Warn(string.Format("GalleLix.SalesOrderLineItemConverter.ConvertEntity: Unexpected LineTypeEnum value \"{0}\"", erpLineType));
					break;
				}

				CreateChildElement(element, SOPOrderQuoteItemLineConverter.FIELD_LINETYPE, lineType);

				Logger.Debug(string.Format("GalleLix.SalesOrderLineItemConverter.ConvertLineType complete."));
			}
			catch (Exception ex)
			{
				Logger.Error(string.Format("Error in GalleLix.SalesOrderLineItemConverter.ConvertLineType: {0}", ex.Message), ex);
				throw ex;
			}
		}

		/// <summary>
		/// Converts the supplied <see cref="ERPData"/> into a CRM entity load request.
		/// </summary>
		/// <param name="erpData">Expected to be of type <see cref="SOPOrderQuoteLine"/></param>
		/// <param name="xmlElement"><see cref="XmlElement"/> which will be updated with a CRM entity message delete or create request.</param>
		public void ConvertEntity(ERPData erpData, XmlElement xmlElement)
		{
			// This handles ERP to CRM order and quote lines. Created lines carry the full field
			// set; deleted lines carry only their id.
			string methodName = "GalleLix.SOPOrderQuoteItemLineConverter.ConvertEntity";
			Logger.Debug(string.Format("{0}({1}, {2})", methodName, erpData, xmlElement));
			object fieldValue = string.Empty;

			switch (erpData.ChangeType)
			{
				case ERPChangeTypeEnum.ChangeCreateUpdate:
					// Throws if erpData is null because ChangeType is read without a check.
					xmlElement.SetAttribute(SOPOrderQuoteItemLineConverter.FIELD_STATE, SOPOrderQuoteItemLineConverter.FIELD_CREATED);

					// Created lines are keyed by the ERP primary key; if it is missing, the
					// ToString call below throws.
					fieldValue = erpData.GetObject(SOPOrderQuoteLine.CHANGE_PRIMARYKEY);
					xmlElement.SetAttribute(SOPOrderQuoteItemLineConverter.FIELD_ID, fieldValue.ToString());

					// From here it is a simple matter of adding the fields.
					CheckAndCreateChildElement(xmlElement, SOPOrderQuoteLine.VALUE_STOCKITEMPRIMARYKEY, SOPOrderQuoteItemLineConverter.FIELD_PRODUCTID, erpData.DataList);
					CheckAndCreateChildElement(xmlElement, SOPOrderQuoteLine.CHANGE_SELLINGPRICEUNIT, SOPOrderQuoteItemLineConverter.FIELD_UOMID, erpData.DataList);
					CheckAndCreateChildElement(xmlElement, SOPOrderQuoteLine.CHANGE_LINEQUANTITY, SOPOrderQuoteItemLineConverter.FIELD_QUANTITY, erpData.DataList);
					CheckAndCreateChildElement(xmlElement, SOPOrderQuoteLine.CHANGE_LISTPRICE, SOPOrderQuoteItemLineConverter.FIELD_LISTPRICE, erpData.DataList);
					// The ERP unit discount value goes to CRM "discountsum", which
					// GetTransactionRequestEntry reads back as the discount total rather than the
					// unit value.
					CheckAndCreateChildElement(xmlElement, SOPOrderQuoteLine.CHANGE_UNITDISCOUNTVALUE, SOPOrderQuoteItemLineConverter.FIELD_DISCOUNTSUM, erpData.DataList);
					CheckAndCreateChildElement(xmlElement, SOPOrderQuoteLine.CHANGE_DISCOUNTEDUNITPRICE, SOPOrderQuoteItemLineConverter.FIELD_QUOTEDPRICE, erpData.DataList);
					CheckAndCreateChildElement(xmlElement, SOPOrderQuoteLine.CHANGE_TAXRATE, SOPOrderQuoteItemLineConverter.FIELD_TAXRATE, erpData.DataList);
					CheckAndCreateChildElement(xmlElement, SOPOrderQuoteLine.CHANGE_TAXCODE, SOPOrderQuoteItemLineConverter.FIELD_TAXCODE, erpData.DataList);
					CheckAndCreateChildElement(xmlElement, SOPOrderQuoteLine.CHANGE_LINETAXVALUE, SOPOrderQuoteItemLineConverter.FIELD_TAX, erpData.DataList);
					CheckAndCreateChildElement(xmlElement, SOPOrderQuoteLine.CHANGE_LINETOTALVALUE, SOPOrderQuoteItemLineConverter.FIELD_QUOTEDPRICETOTAL, erpData.DataList);
					CheckAndCreateChildElement(xmlElement, SOPOrderQuoteLine.CHANGE_LINEDESCRIPTION, SOPOrderQuoteItemLineConverter.FIELD_DESCRIPTION, erpData.DataList);
					CheckAndCreateChildElement(xmlElement, SOPOrderQuoteLine.CHANGE_PRINTSEQUENCENUMBER, SOPOrderQuoteItemLineConverter.FIELD_LINENUMBER, erpData.DataList);

                    // Create the Line Type Child Element. Do it differently from the above.
                    ConvertLineType(xmlElement, erpData.DataList);
                    break;

				case ERPChangeTypeEnum.ChangeDelete:
					xmlElement.SetAttribute(SOPOrderQuoteItemLineConverter.FIELD_STATE, SOPOrderQuoteItemLineConverter.FIELD_DELETED);
					// Deletions are keyed by the foreign (CRM) id, not the ERP primary key,
					// because the ERP record no longer exists.
					fieldValue = erpData.GetObject(ERPData.FOREIGN_ID);
					xmlElement.SetAttribute(SOPOrderQuoteItemLineConverter.FIELD_ID, fieldValue.ToString());
					break;
				default:
					// Other change types add nothing to the element.
					return;
			}
		}
	}
}
