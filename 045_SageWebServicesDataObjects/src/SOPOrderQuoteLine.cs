/*
 * Converts a Sage 200 sales order return line into an ERPData record of named values for the web
 * service client, and reports deleted lines. Create, Update and Delete are rejected with an
 * exception. The object overload of ProcessEntity checks the type and passes a null token on to
 * the typed overload. That overload adds the keys, quantity, prices, discount, tax and totals,
 * then hands the record to the base ProcessAdditionalFields under the entity name "OrderLine". The
 * list price depends on the line type: standard lines are priced through
 * CalculateListPriceOfOrderQuoteLine, comment lines get zero, and all other lines reuse the unit
 * selling price.
 */
using System;
using Sage.ObjectStore;
using Sage.Accounting.Common;
using Sage.Accounting.SystemManager;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.TradeLedger;
using Sage.Accounting.PriceBook;
using Sage.Accounting;
using Sage.Accounting.SOP;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.Stock;
using Sage.Web.Services.Framework;
using Sage.Web.Services.DataObjects.DataWrappers.HelperClasses;

namespace Sage.Web.Services.DataObjects
{
	/// <summary>
	/// This DataWrapper is designed to convert a Sage 200 SOPOrderReturnLine object into an ERPData object.
	/// </summary>
	public class SOPOrderQuoteLine : CyraliaDataWrapper
	{
		#region Fields
		// Property fields
		public static string CHANGE_SOPORDERRETURNLINE = "SOPOrderReturnLine";
		/// <summary>
		/// Same string as CHANGE_SOPORDERRETURNLINE, so both constants address the same key in
		/// ERPData.DataList. ProcessEntity writes the line's key under it.
		/// </summary>
		public static string CHANGE_PRIMARYKEY = "SOPOrderReturnLine";
		/// <summary>
		/// The CHANGE_ constants name keys in the ERPData DataList. ProcessEntity in this class
		/// writes only a subset of them.
		/// </summary>
		public static string CHANGE_ADDITIONALCHARGEINVOICED = "AdditionalChargeInvoiced";
		public static string CHANGE_ALLOCATEDQUANTITY = "AllocatedQuantity";
		public static string CHANGE_ALLOCATEINDIVIDUALITEMS = "AllocateIndividualItems";
		public static string CHANGE_ALLOCATESTOCKONORDERENTRY = "AllocateStockOnOrderEntry";
		public static string CHANGE_ALLOCATIONLINES = "AllocationLines";
		public static string CHANGE_ALLOCATIONSTATUS = "AllocationStatus";
		public static string CHANGE_ALLOCATIONVARIANCE = "AllocationVariance";
		public static string CHANGE_ANALYSISCODE1 = "AnalysisCode1";
		public static string CHANGE_ANALYSISCODE2 = "AnalysisCode2";
		public static string CHANGE_ANALYSISCODE3 = "AnalysisCode3";
		public static string CHANGE_ANALYSISCODE4 = "AnalysisCode4";
		public static string CHANGE_ANALYSISCODE5 = "AnalysisCode5";
		public static string CHANGE_ANALYSISCODE6 = "AnalysisCode6";
		public static string CHANGE_APPLYORDERVALUEDISCOUNT = "ApplyOrderValueDiscount";
		public static string CHANGE_AVAILABLEFORDESPATCH = "AvailableForDespatch";
		public static string CHANGE_COREDISCOUNTEDUNITPRICE = "CoreDiscountedUnitPrice";
		public static string CHANGE_COSTPRICE = "CostPrice";
		public static string CHANGE_DESPATCHRECEIPTLINES = "DespatchReceiptLines";
		public static string CHANGE_DESPATCHRECEIPTQUANTITY = "DespatchReceiptQuantity";
		public static string CHANGE_DESPATCHRECEIPTSTATUS = "DespatchReceiptStatus";
		public static string CHANGE_DISCOUNTEDUNITPRICE = "DiscountedUnitPrice";
		public static string CHANGE_DISCOUNTPERCENTSPECIFIED = "DiscountPercentSpecified";
		public static string CHANGE_DOCUMENTNO = "DocumentNo";
		public static string CHANGE_FULFILMENTMETHOD = "FulfilmentMethod";
		public static string CHANGE_HASLINEBEENDESPATCHED = "HasLineBeenDespatched";
		public static string CHANGE_HASPOPORDER = "HasPOPOrder";
		public static string CHANGE_INCLUDEINMRP = "IncludeInMRP";
		public static string CHANGE_INVOICECREDITLINES = "InvoiceCreditLines";
		public static string CHANGE_INVOICECREDITQUANTITY = "InvoiceCreditQuantity";
		public static string CHANGE_INVOICECREDITSTATUS = "InvoiceCreditStatus";
		public static string CHANGE_ISARCHIVED = "IsArchived";
		public static string CHANGE_ISCOMPLETE = "IsComplete";
		public static string CHANGE_ISLINEAMENDABLE = "IsLineAmendable";
		public static string CHANGE_ISLINEDELETABLE = "IsLineDeletable";
		public static string CHANGE_ISNEW = "IsNew";
		public static string CHANGE_ISNEWORDERLINE = "IsNewOrderLine";
		public static string CHANGE_ITEM = "Item";
		public static string CHANGE_ITEMCODE = "ItemCode";
		public static string CHANGE_ITEMDESCRIPTION = "ItemDescription";
		public static string CHANGE_LINEANALYSISCODE1 = "LineAnalysisCode1";
		public static string CHANGE_LINEANALYSISCODE2 = "LineAnalysisCode2";
		public static string CHANGE_LINEANALYSISCODE3 = "LineAnalysisCode3";
		public static string CHANGE_LINEANALYSISCODE4 = "LineAnalysisCode4";
		public static string CHANGE_LINEANALYSISCODE5 = "LineAnalysisCode5";
		public static string CHANGE_LINEANALYSISCODE6 = "LineAnalysisCode6";
		public static string CHANGE_LINEDESCRIPTION = "LineDescription";
		public static string CHANGE_LINEQUANTITY = "LineQuantity";
		public static string CHANGE_LISTPRICE = "ListPrice";
		public static string CHANGE_LINETAXVALUE = "LineTaxValue";
		public static string CHANGE_LINETOTALVALUE = "LineTotalValue";
		public static string CHANGE_LINETYPE = "LineType";
		public static string CHANGE_LINETYPEDBKEY = "LineTypeDbKey";
		public static string CHANGE_MFGSOPORDERRETURNLINES = "MFGSOPOrderReturnLines";
		public static string CHANGE_MUSTALLOCATEINDIVIDUALITEMS = "MustAllocateIndividualItems";
		public static string CHANGE_NOMINALACCOUNTREF = "NominalAccountRef";
		public static string CHANGE_NOMINALCOSTCENTRE = "NominalCostCentre";
		public static string CHANGE_NOMINALDEPARTMENT = "NominalDepartment";
		public static string CHANGE_NOMINALSPECIFICATION = "NominalSpecification";
		public static string CHANGE_OUTSTANDINGQUANTITY = "OutstandingQuantity";
		public static string CHANGE_PICKINGLISTCOMMENT = "PickingListComment";
		public static string CHANGE_POPORDERRETURNLINE = "POPOrderReturnLine";
		public static string CHANGE_POPORDERRETURNLINEDBKEY = "POPOrderReturnLineDbKey";
		public static string CHANGE_POPTOREORDERSOPLINES = "POPToReorderSOPLines";
		public static string CHANGE_POSTEDINVOICECREDITQTY = "PostedInvoiceCreditQty";
		public static string CHANGE_PRICINGITEMS = "PricingItems";
		public static string CHANGE_PRICINGMULTOFSTOCKUNIT = "PricingMultOfStockUnit";
		public static string CHANGE_PRICINGSTOCKITEM = "PricingStockItem";
		public static string CHANGE_PRICINGUNIT = "PricingUnit";
		public static string CHANGE_PRICINGUNITDESCRIPTION = "PricingUnitDescription";
		public static string CHANGE_PRINTSEQUENCENUMBER = "PrintSequenceNumber";
		public static string CHANGE_PROMISEDDELIVERYDATE = "PromisedDeliveryDate";
		public static string CHANGE_QUANTITYRESERVED = "QuantityReserved";
		public static string CHANGE_READYFORINVOICEPRINT = "ReadyForInvoicePrint";
		public static string CHANGE_REPEATORDERPRICESFIXED = "RepeatOrderPricesFixed";
		public static string CHANGE_REQUESTEDDELIVERYDATE = "RequestedDeliveryDate";
		public static string CHANGE_RETAINMANUALPRICES = "RetainManualPrices";
		public static string CHANGE_SALEFROMSINGLEBATCH = "SaleFromSingleBatch";
		public static string CHANGE_SELLINGMULTOFSTOCKUNIT = "SellingMultOfStockUnit";
		public static string CHANGE_SELLINGUNIT = "SellingUnit";
		public static string CHANGE_SELLINGUNITDESCRIPTION = "SellingUnitDescription";
		public static string CHANGE_SELLINGUNITWEIGHT = "SellingUnitWeight";
		public static string CHANGE_SHOWONCUSTOMERDOCS = "ShowOnCustomerDocs";
		public static string CHANGE_SHOWONDESPATCHNOTE = "ShowOnDespatchNote";
		public static string CHANGE_SHOWONPICKINGLISTTYPE = "ShowOnPickingListType";
		public static string CHANGE_SHOWONPICKINGLISTTYPEDBKEY = "ShowOnPickingListTypeDbKey";
		public static string CHANGE_SHOWTRACEABILITYFORMINORDERENTRY = "ShowTraceabilityFormInOrderEntry";
		public static string CHANGE_SOPALLOCATIONLINES = "SOPAllocationLines";
		public static string CHANGE_SOPDESPATCHRECEIPTLINES = "SOPDespatchReceiptLines";
		public static string CHANGE_SOPLEDGER = "SOPLedger";
		public static string CHANGE_SOPORDCOMMENTFORDSPNTES = "SOPOrdCommentForDspNtes";
		public static string CHANGE_SOPORDERFULFILMENTMETHOD = "SOPOrderFulfilmentMethod";
		public static string CHANGE_SOPORDERFULFILMENTMETHODDBKEY = "SOPOrderFulfilmentMethodDbKey";
		public static string CHANGE_SOPORDERLINEPROFITANALYSISS = "SOPOrderLineProfitAnalysiss";
		public static string CHANGE_SOPORDERRETURN = "SOPOrderReturn";
		public static string CHANGE_SOPORDERRETURNDBKEY = "SOPOrderReturnDbKey";
		public static string CHANGE_SOPSTANDARDITEMLINK = "SOPStandardItemLink";
		public static string CHANGE_SOPWAREHOUSEALLOCATIONCOORDINATOR = "SOPWarehouseAllocationCoordinator";
		public static string CHANGE_STANDARDITEMLINK = "StandardItemLink";
		public static string CHANGE_STOCKITEMTYPE = "StockItemType";
		public static string CHANGE_STOCKITEMTYPEDBKEY = "StockItemTypeDbKey";
		public static string CHANGE_STOCKUNITALLOCATEDQUANTITY = "StockUnitAllocatedQuantity";
		public static string CHANGE_STOCKUNITAVAILABLEFORDESPATCH = "StockUnitAvailableForDespatch";
		public static string CHANGE_STOCKUNITDESPATCHRECEIPTQUANTITY = "StockUnitDespatchReceiptQuantity";
		public static string CHANGE_STOCKUNITLINEQUANTITY = "StockUnitLineQuantity";
		public static string CHANGE_STOCKUNITOUTSTANDINGQUANTITY = "StockUnitOutstandingQuantity";
		public static string CHANGE_STOCKUNITSELLINGPRICE = "StockUnitSellingPrice";
		public static string CHANGE_TAXCODE = "TaxCode";
		public static string CHANGE_TAXRATE = "TaxRate";
		public static string CHANGE_TAXCODEDBKEY = "TaxCodeDbKey";
		public static string CHANGE_TAXEXCLUSIVESTOCKUNITDISCOUNTEDPRICE = "TaxExclusiveStockUnitDiscountedPrice";
		public static string CHANGE_TAXEXCLUSIVESTOCKUNITDISCOUNTVALUE = "TaxExclusiveStockUnitDiscountValue";
		public static string CHANGE_TAXEXCLUSIVESTOCKUNITSELLINGPRICE = "TaxExclusiveStockUnitSellingPrice";
		public static string CHANGE_TAXEXCLUSIVEUNITPRICE = "TaxExclusiveUnitPrice";
		public static string CHANGE_TOALLOCATEQUANTITY = "ToAllocateQuantity";
		public static string CHANGE_TOALLOCATEQUANTITYMODE = "ToAllocateQuantityMode";
		public static string CHANGE_TRACEABLEALLOCATIONADJUSTMENT = "TraceableAllocationAdjustment";
		public static string CHANGE_TRACEABLETYPE = "TraceableType";
		public static string CHANGE_TRACEAVAILFORDESPATCH = "TraceAvailForDespatch";
		public static string CHANGE_UNITDISCOUNTOVERRIDDEN = "UnitDiscountOverridden";
		public static string CHANGE_UNITDISCOUNTPERCENT = "UnitDiscountPercent";
		public static string CHANGE_UNITDISCOUNTVALUE = "UnitDiscountValue";
		public static string CHANGE_UNITDISCOUNTVALUETOTAL = "UnitDiscountValueTotal";
		public static string CHANGE_UNITSELLINGPRICE = "UnitSellingPrice";
		public static string CHANGE_UNITSELLINGPRICEOVERRIDEN = "UnitSellingPriceOverriden";
		public static string CHANGE_UNITSELLPRICEOVERRIDEN = "UnitSellPriceOverriden";
		public static string CHANGE_USEDESCRIPTION = "UseDescription";
		public static string CHANGE_WAREHOUSEITEM = "WarehouseItem";
		/// <summary>
		/// Same string as VALUE_SELLINGPRICEUNIT. ProcessEntity writes the selling unit key through
		/// this constant, so either name reads the same entry.
		/// </summary>
		public static string CHANGE_SELLINGPRICEUNIT = "SellingPriceUnit";
				
		/// <summary>
		/// Further DataList key names. Of these, ProcessEntity here writes only
		/// VALUE_STOCKITEMPRIMARYKEY.
		/// </summary>
		public static string VALUE_DESCRIPTION = "Description";
		public static string VALUE_ERPLOCATION = "ERPLocation";
		public static string VALUE_DISCOUNT = "Discount";
		public static string VALUE_DISCOUNTSUM = "DiscountSum";
		public static string VALUE_DISCOUNTRATE = "DiscountRate";
		public static string VALUE_STOCKITEMPRIMARYKEY = "StockItemPrimaryKey";
		public static string VALUE_PRODUCTFAMILY = "ProductFamily";
		public static string VALUE_SELLINGPRICEUNIT = "SellingPriceUnit";
		public static string VALUE_DONOTREPRICE = "DoNotReprice";
		#endregion
		
		#region Properties
		/// <summary>
		/// Returns the delete log entity name for the object. i.e. "Cyralia.SOPOrderReturnLine."
		/// </summary>
		public override string DeleteLogEntityName
		{
			get{return "Cyralia.SOPOrderReturnLine";}
		}
		/// <summary>
		/// Returns a new instance of the appropriate Cyralia Collection.
		/// </summary>
		public override PersistentObjectCollection EntityCollection
		{
			// A new collection is built on every access, so separate reads never share one
			// collection instance.
			get{return new SOPOrderReturnLines();}
		}
		/// <summary>
		/// Gets the Field name to use for OpLock validation
		/// </summary>
		public override string FIELD_OPLOCK
		{
			get { return "OpLock"; }
		}
		protected override string EntityName
		{
			// This name, not the class name, is what ProcessEntity passes to
			// ProcessAdditionalFields.
			get { return "OrderLine"; }
		}
		#endregion

		#region Methods
		/// <summary>
		/// Converts the Sage 200 object into a Sage 200 Extra ERPData object for return to the client.
		/// </summary>
		/// <param name="entity"></param>
		/// <param name="lastIdentity">Leave as blank for out</param>
		/// <returns></returns>
		public override ERPData ProcessEntity(object entity, string lastIdentity)
		{
			// The type test uses "is", so subclasses of SOPOrderReturnLine pass too. A null entity
			// fails the test and raises ArgumentOutOfRangeException here, not the
			// ArgumentNullException of the typed overload.
			if (!(entity is SOPOrderReturnLine)) {throw new ArgumentOutOfRangeException("entity","The specified entity was not of the expected type: SOPOrderReturnLine");}
			// lastIdentity is not forwarded. The typed overload receives a null token, which
			// becomes the token of the resulting ERPData.
			return ProcessEntity(entity as SOPOrderReturnLine,null);
		}
		/// <summary>
		/// Converts the specified SOPOrderReturnLine object into a Cyralia Extra ERPData object.
		/// </summary>
		/// <param name="line"></param>
		/// <param name="token"></param>
		/// <returns></returns>
		public ERPData ProcessEntity(SOPOrderReturnLine line, string token)
		{
			Logger.Debug(string.Format("Sage.Web.Services.DataObjects.SOPOrderQuoteLine.ProcessEntity({0}, {1})", line, token));
			// Checked before the try block, so a null line is thrown straight to the caller and is
			// not logged by the catch below.
			if (line == null)
			{
				throw new ArgumentNullException("line", "Cannot process a Null SOPOrderReturnLine.");
			}
			try
			{
				// Every line is reported as a create-or-update change, whatever its state in Sage
				// 200.
				ERPData data = new ERPData(token, ERPChangeTypeEnum.ChangeCreateUpdate);
				// The cast to the persistent base class exposes the SOPOrderReturnLine key
				// property, whose value is stored under CHANGE_PRIMARYKEY.
				data.DataList.Add(CHANGE_PRIMARYKEY, ((Sage.Accounting.PersistentSOPOrderReturnLine)line).SOPOrderReturnLine);

				if (line.LineType == LineTypeEnum.EnumLineTypeStandard) 
				{
					// Job / Misc items won't have StandardItemLink
					try
					{
						// Both keys are sent as the string form of the primary key value: first
						// the item, then the selling unit's underlying unit. If either lookup
						// fails, the error is logged here and passed on to the outer catch, which
						// logs it again with the document number and rethrows.
						data.DataList.Add(VALUE_STOCKITEMPRIMARYKEY, ((PersistentObject)line.StandardItemLink.Item).PrimaryKey.Value.ToString());
						data.DataList.Add(CHANGE_SELLINGPRICEUNIT, ((PersistentObject)line.StandardItemLink.SellingUnit.Unit).PrimaryKey.Value.ToString());
					}
					catch(Exception ex)
					{
						Logger.Error("Error in Sage.Web.Services.DataObjects.SOPOrderQuoteLine.ProcessEntity: Can not access StandardItemLink.Item. Please validate your Sage 200 data for order or quote no shown below.", ex);
						throw ex;
					}
				}
				else
				{
					// Non-standard lines still get both entries, as empty strings, so a successful
					// result carries these keys for every line type.
					data.DataList.Add(VALUE_STOCKITEMPRIMARYKEY,string.Empty);
					data.DataList.Add(CHANGE_SELLINGPRICEUNIT, string.Empty);
				}
				decimal listPrice = 0;
				if (line.LineType == LineTypeEnum.EnumLineTypeStandard)
				{
					//BEGIN Rule: 1160
					//ListPrice should be converted to sellingPriceUnit to calculate LineTotalValue otherwise it will throw exception
					listPrice = CalculateListPriceOfOrderQuoteLine(line);
					//END Rule: 1160
				}
				else if (line.LineType == LineTypeEnum.EnumLineTypeComment)
				{
					// Comment lines carry no price.
					listPrice = 0;
			    }
			    else
				{
				    //Rule ID: SW-3412: Gets the ListPrice for Misc and Job stock items. 
					listPrice = line.UnitSellingPrice;
				    //END: SW-3412
				}
				// LineQuantity is the quantity as held on the line. The UOM conversion in
				// CalculateListPriceOfOrderQuoteLine is used only for pricing and does not change
				// this value.
				data.DataList.Add(CHANGE_LINEQUANTITY, line.LineQuantity);
				data.DataList.Add(CHANGE_LISTPRICE, listPrice);
				data.DataList.Add(CHANGE_UNITSELLINGPRICE, line.UnitSellingPrice);
				// The discount is sent as a line total, not per unit: for example,
				// UnitDiscountValue 2.50 times LineQuantity 4 gives 10.00.
				data.DataList.Add(CHANGE_UNITDISCOUNTVALUE, line.UnitDiscountValue * line.LineQuantity);
				// Net unit price, not multiplied by quantity: for example, UnitSellingPrice 20.00
				// less UnitDiscountValue 2.50 gives 17.50.
				data.DataList.Add(CHANGE_DISCOUNTEDUNITPRICE, line.UnitSellingPrice - line.UnitDiscountValue);
				// The rate and code are taken from the line's TaxCode object and sent as two
				// separate entries.
				data.DataList.Add(CHANGE_TAXRATE, line.TaxCode.TaxRate);
				data.DataList.Add(CHANGE_TAXCODE, line.TaxCode.Code);
				// LineTaxValue and LineTotalValue are copied as Sage 200 holds them, not
				// recalculated from the values above.
				data.DataList.Add(CHANGE_LINETAXVALUE, line.LineTaxValue); 
				data.DataList.Add(CHANGE_LINETOTALVALUE, line.LineTotalValue);
				data.DataList.Add(CHANGE_LINETYPE, line.LineType); 
				data.DataList.Add(CHANGE_LINEDESCRIPTION, line.ItemDescription);
				data.DataList.Add(CHANGE_PRINTSEQUENCENUMBER, line.PrintSequenceNumber);
				data.DataList.Add(CHANGE_STOCKITEMTYPE, line.StockItemType);

				// Runs last, once all fixed keys are in the DataList, and passes EntityName
				// "OrderLine" along with the line and the record.
				ProcessAdditionalFields(line, data, this.EntityName);

				Logger.Debug("Sage.Web.Services.DataObjects.SOPOrderQuoteLine.ProcessEntity complete.");
				return data;
			}
			catch (Exception ex)
			{
				// The error log includes the parent order's document number so the failing line
				// can be traced. The exception is then rethrown to the caller.
				Logger.Error(string.Format("Error in Sage.Web.Services.DataObjects.SOPOrderQuoteLine.ProcessEntity: {0} - Document Number: {1}", ex.Message, line.SOPOrderReturn.DocumentNo), ex);
				throw ex;
			}
		}
		/// <summary>
		/// Not supported. Takes data from Sage Extra for the Create method call. This is called by the Web Service via reflection. 
		/// </summary>
		/// <param name="detailsToCreate"></param>
		/// <param name="foreignID"></param>
		/// <returns></returns>
		public override ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
		{
			// Create, Update and Delete always throw, so clients cannot change order lines through
			// this wrapper.
			throw new Exception("The method or operation is not implemented.");
		}
		/// <summary>
		/// Not supported. Takes data from Sage Extra for the Update method call. This is called by the Web Service via reflection.
		/// </summary>
		/// <param name="detailsToUpdate"></param>
		/// <returns></returns>
		public override ERPTransactionResult Update(DataChange detailsToUpdate)
		{
			throw new Exception("The method or operation is not implemented.");
		}
		/// <summary>
		/// Not supported. Takes data from Sage Extra for the Delete method call. This is called by the Web Service via reflection.
		/// </summary>
		/// <param name="detailsToDelete"></param>
		/// <returns></returns>
		public override ERPTransactionResult Delete(DataChange detailsToDelete)
		{
			throw new Exception("The method or operation is not implemented.");
		}
		/// <summary>
		/// Returns a list of any objects of this type that have been archived since the last synchronization. The method is provided with the token
		/// used in the last synchronization and the PrimaryKey for the parent record. This is called by the Web Service via reflection.
		/// </summary>
		/// <param name="lastToken">The last external token (if any) sent by Sage Extra when it called into the service.</param>
		/// <param name="parentKey">The parent PersistentKey</param>
		/// <returns>An ERPDataList containing the deleted info.</returns>
		public ERPDataList GetDeleted(string lastToken, object parentKey)
		{
			Logger.GetLogger().Debug(string.Format("({0})", lastToken));
			try
			{
				// The first argument to the base overload is null. The caller's token and parent
				// key are passed through unchanged, and the base builds the list.
				ERPDataList returnList = base.GetDeleted(null, lastToken, parentKey);
				Logger.GetLogger().Debug("Complete");
				return returnList;
			}
			catch (Exception ex)
			{
				// Failures are logged with their message and rethrown, so the caller still
				// receives the exception.
				Logger.GetLogger().Error(ex.Message, ex);
				throw ex;
			}
		}
		/// <summary>
		/// Calculate list price of sales order quote line
		/// </summary>
		/// <param name="line"></param>
		/// <returns></returns>
		public decimal CalculateListPriceOfOrderQuoteLine(SOPOrderReturnLine line)
		{
			// Reads SOPStandardItemLink, so this method suits standard lines. ProcessEntity calls
			// it only for LineTypeEnum.EnumLineTypeStandard.
			Sage.Accounting.Stock.StockItem stockItem = line.SOPStandardItemLink.Item as Sage.Accounting.Stock.StockItem;
			StockItemUnit sellingUnit = line.SOPStandardItemLink.SellingUnit as StockItemUnit;
			Customer customer = line.SOPOrderReturn.Customer;
			decimal lineQuantity = line.LineQuantity;
			// The trading currency is fetched by the customer's SYSCurrencyID.
			FinancialCurrency transactionCurrency = FinancialCurrencyFactory.Factory.Fetch(customer.SYSCurrencyID);
			// The coordinator is set up for sales with the account's exchange rate type and
			// converts from the trading currency. The rate it calculates is later fed to the price
			// picker.
			CurrencyCoordinator coordinator = CurrencyCoordinatorFactory.Factory.CreateNew();
			coordinator.CurrencyTransactionType = CurrencyTransactionTypeEnum.Sales;
			coordinator.UserExchangeRateType = customer.CustomerAccount.ExchangeRateType;
			coordinator.CurrencyFrom = transactionCurrency;
			CurrencyExchangeRate exchangeRate = coordinator.CalculateCurrencyRates();
			UOMConverterUtility updateMethod = new UOMConverterUtility();
			// The line quantity is restated for the selling unit through UOMConverterUtility. This
			// converted value, not the raw LineQuantity, is the quantity the price picker
			// receives.
			decimal quantity = updateMethod.GetUOMLineQuantity(stockItem, sellingUnit, lineQuantity);
			BestPricePicker pricePicker = new BestPricePicker();
			pricePicker.Customer = customer;
			pricePicker.StockItem = stockItem;
			pricePicker.TradingCurrency = transactionCurrency;
			// Prices are evaluated in the item's stock unit: the stock and pricing multiples are
			// both the stock unit's MultipleOfBaseUnit, while the trading multiple comes from the
			// selling unit. This gives the selling-unit price described by the Rule 1160 comment
			// in ProcessEntity.
			pricePicker.PricingUnit = stockItem.StockUnitOfMeasure.StockItemUnit;
			pricePicker.StockUnitMultiple = stockItem.StockUnitOfMeasure.StockItemUnit.MultipleOfBaseUnit;
			pricePicker.PricingUnitMultiple = stockItem.StockUnitOfMeasure.StockItemUnit.MultipleOfBaseUnit;
			pricePicker.TradingUnitMultiple = sellingUnit.MultipleOfBaseUnit;
			pricePicker.ExchangeRate = exchangeRate.ExchangeRate;
			pricePicker.Quantity = quantity;
			// Evaluate builds a PriceProfile from the customer, item, currency, unit multiples,
			// exchange rate and quantity set above. Only its Price is returned.
			PriceProfile profile = pricePicker.Evaluate();
			decimal price = profile.Price;
			return price;
		}
		#endregion
	}
}
