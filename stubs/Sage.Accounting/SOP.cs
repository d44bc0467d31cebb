// Stand-in for the ERP business-object layer: sales orders and quotes with their lines, delivery addresses,
// the SOP ledger and settings, the quote-to-order conversion, picking lists and the order tax and value
// calculators. Called members only; kept in the SQLite store (SOPOrderReturn, SOPOrderReturnLine). Posting
// a document writes it with its lines and its totals from the lines.
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.PriceBook;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.Stock;
using Sage.Accounting.SystemManager;
using Sage.Accounting.TaxModule;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;

namespace Sage.Accounting.OrderProcessing
{
    public enum DocumentStatusEnum { Active, Cancelled, Complete, InProgress, Invoiced, OnHold, OK = Active, Completed = Complete }
    public enum DocumentPrintStatusEnum { NotPrinted, Printed }

    /// <summary>The document values the tax calculation reads.</summary>
    public interface IOrderReturn
    {
        DiscountOrSurchargeTypeEnum DiscountOrSurchargeType { get; set; }
        decimal DocumentDiscountPercentValue { get; set; }
        decimal SettlementDiscPercent { get; set; }
        bool TaxOnlyDocument { get; set; }
    }

    /// <summary>
    /// Totals of one tax code of a document: goods and charges less the document discount, tax at the code's rate,
    /// gross, and gross less the settlement discount.
    /// </summary>
    public class OrderReturnTaxItem
    {
        public IOrderReturn OrderReturn { get; set; }
        public TaxCode TaxCode { get; set; }
        public bool ArePricesTaxInclusive { get; set; }
        public decimal GoodsValueToDiscount { get; set; }
        public decimal GoodsValueNotToDiscount { get; set; }
        public decimal ChargesValueToDiscount { get; set; }
        public decimal ChargesValueNotToDiscount { get; set; }
        public decimal LineTotalBeforeDiscount { get; set; }
        public decimal TotalTaxValue { get; set; }
        public decimal SubtotalGoodsValue { get; private set; }
        public decimal SubtotalDiscountValue { get; private set; }
        public decimal SubtotalChargesNetValue { get; private set; }
        public decimal SubtotalChargesTaxValue { get; private set; }
        public decimal TotalNetValue { get; private set; }
        public decimal TotalGrossValue { get; private set; }
        public decimal TotalGrossValueIncSett { get; private set; }

        public void CalculateValues()
        {
            decimal rate = TaxCode == null ? 0 : TaxCode.TaxRate;
            decimal percent = OrderReturn == null ? 0 : OrderReturn.DocumentDiscountPercentValue;
            if (OrderReturn != null && OrderReturn.DiscountOrSurchargeType == DiscountOrSurchargeTypeEnum.Surcharge)
            {
                percent = -percent;
            }
            SubtotalChargesNetValue = ChargesValueToDiscount + ChargesValueNotToDiscount;
            SubtotalGoodsValue = GoodsValueToDiscount + GoodsValueNotToDiscount - SubtotalChargesNetValue;
            SubtotalDiscountValue = Math.Round(GoodsValueToDiscount * percent / 100, 2);
            TotalNetValue = GoodsValueToDiscount + GoodsValueNotToDiscount - SubtotalDiscountValue;
            SubtotalChargesTaxValue = Math.Round(SubtotalChargesNetValue * rate / 100, 2);
            if (OrderReturn == null || !OrderReturn.TaxOnlyDocument)
            {
                TotalTaxValue = Math.Round(TotalNetValue * rate / 100, 2);
            }
            TotalGrossValue = TotalNetValue + TotalTaxValue;
            decimal settlement = OrderReturn == null ? 0 : OrderReturn.SettlementDiscPercent;
            TotalGrossValueIncSett = TotalGrossValue - Math.Round(TotalGrossValue * settlement / 100, 2);
        }
    }

    public class OrderReturnTaxItems : List<OrderReturnTaxItem>
    {
        public OrderReturnTaxItem AddNew()
        {
            OrderReturnTaxItem item = new OrderReturnTaxItem();
            Add(item);
            return item;
        }
    }

    /// <summary>The values of one line: discounted unit price, line total and tax.</summary>
    public class TradeLineValueCoordinator : IDisposable
    {
        public decimal UnitPrice { get; set; }
        public decimal LineQuantity { get; set; }
        public decimal DefinedUnitDiscountPercent { get; set; }
        public decimal DefinedUnitDiscountValue { get; set; }
        public bool DiscountPercentSpecified { get; set; }
        public TaxCode TaxCode { get; set; }
        public bool ArePricesTaxInclusive { get; set; }
        public decimal TradingUnitMultiple { get; set; }
        public decimal PricingUnitMultiple { get; set; }
        public decimal UnitDiscountValue { get; private set; }
        public decimal UnitDiscountPercent { get; private set; }
        public decimal DiscountedUnitPrice { get; private set; }
        public decimal LineTotal { get; private set; }
        public decimal LineTaxValue { get; private set; }

        public void CalculateValues()
        {
            UnitDiscountValue = DiscountPercentSpecified ? Math.Round(UnitPrice * DefinedUnitDiscountPercent / 100, 2) : DefinedUnitDiscountValue;
            UnitDiscountPercent = UnitPrice == 0 ? 0 : Math.Round(UnitDiscountValue * 100 / UnitPrice, 2);
            DiscountedUnitPrice = UnitPrice - UnitDiscountValue;
            decimal units = PricingUnitMultiple != 0 && TradingUnitMultiple != 0 ? LineQuantity * TradingUnitMultiple / PricingUnitMultiple : LineQuantity;
            LineTotal = Math.Round(DiscountedUnitPrice * units, 2);
            decimal rate = TaxCode == null ? 0 : TaxCode.TaxRate;
            LineTaxValue = ArePricesTaxInclusive ? Math.Round(LineTotal * rate / (100 + rate), 2) : Math.Round(LineTotal * rate / 100, 2);
        }

        public void ClearValues()
        {
            UnitPrice = LineQuantity = DefinedUnitDiscountPercent = DefinedUnitDiscountValue = 0;
            UnitDiscountValue = UnitDiscountPercent = DiscountedUnitPrice = LineTotal = LineTaxValue = 0;
        }

        public void Dispose() { }
    }
}

namespace Sage.Accounting.SOP
{
    public enum CustomerAccountTypeEnum { Customer, CashAccount, Prospect }
    public enum SOPConfirmationIntentEnum { ConfirmLater, ConfirmNow }
    public enum SOPOrderConversionStateEnum { None, Partial, Full }
    public enum UpdateFlags { None, NoValidation }

    public class SOPSetting : BusinessObject
    {
        public bool ArePricesTaxInclusive { get { return Get<bool>(); } set { Set(value); } }
        public bool AllowProspectQuotes { get { return Get<bool>(); } set { Set(value); } }
        public long ProspectQuoteAccountDbKey { get { return Get<long>(); } set { Set(value); } }
        public bool PrintPickingLists { get { return Get<bool>(); } set { Set(value); } }
        public bool AutoPrintPickingLists { get { return Get<bool>(); } set { Set(value); } }
        public bool ShowUnallocatedOnPickingList { get { return Get<bool>(); } set { Set(value); } }
        public SOPConfirmationIntentEnum DefaultFreeTextConfirmIntent { get { return Get<SOPConfirmationIntentEnum>(); } set { Set(value); } }
        public bool RevenueNominalAcctSameAs { get { return Get<bool>(); } set { Set(value); } }
        public bool UseSameCCDeptAsCustomer { get { return Get<bool>(); } set { Set(value); } }
    }

    public class SOPSettingFactory : BusinessObjectFactory<SOPSetting, SOPSettingFactory> { }

    /// <summary>The SOP ledger: its settings and the quote numbering.</summary>
    public class SOPLedger : BusinessObject
    {
        public SOPSetting Setting { get { return SOPSettingFactory.Factory.Fetch(); } }
        public long NextQuoteNumber { get { return Get<long>(); } set { Set(value); } }

        public string GetNextQuoteNumber()
        {
            NextQuoteNumber = NextQuoteNumber + 1;
            Update();
            return NextQuoteNumber.ToString().PadLeft(7, '0');
        }
    }

    public class SOPLedgerFactory : BusinessObjectFactory<SOPLedger, SOPLedgerFactory> { }

    public class SOPUserPermission
    {
        public bool OverrideFulfilmentMethod { get; set; }
    }

    public class SOPDocDelAddress : BusinessObject
    {
        public string PostalName { get { return Get<string>(); } set { Set(value); } }
        public string AddressLine1 { get { return Get<string>(); } set { Set(value); } }
        public string AddressLine2 { get { return Get<string>(); } set { Set(value); } }
        public string AddressLine3 { get { return Get<string>(); } set { Set(value); } }
        public string AddressLine4 { get { return Get<string>(); } set { Set(value); } }
        public string City { get { return Get<string>(); } set { Set(value); } }
        public string County { get { return Get<string>(); } set { Set(value); } }
        public string Country { get { return Get<string>(); } set { Set(value); } }
        public string PostCode { get { return Get<string>(); } set { Set(value); } }
        public string Contact { get { return Get<string>(); } set { Set(value); } }
        public string TelephoneNo { get { return Get<string>(); } set { Set(value); } }
        public string FaxNo { get { return Get<string>(); } set { Set(value); } }
        public string EmailAddress { get { return Get<string>(); } set { Set(value); } }
        public bool UseInvoiceAddress { get { return Get<bool>(); } set { Set(value); } }
        public CountryCode AddressCountryCode { get { return GetRef<CountryCode>("SYSCountryCodeID"); } set { SetRef(value, "SYSCountryCodeID"); } }
    }

    public class SOPDocDelAddresses : BusinessObjectCollection<SOPDocDelAddress> { }

    /// <summary>A sales order or quote: a row of SOPOrderReturn with its lines.</summary>
    public class SOPOrderReturn : BusinessObject, IOrderReturn
    {
        public override string TableName { get { return "SOPOrderReturn"; } }
        public long SOPOrderReturnID { get { return PrimaryKey.GetInt64(); } }
        public string DocumentNo { get { return Get<string>(); } set { Set(value); } }
        public string TempDocumentNo { get { return "T" + DateTime.Now.Ticks.ToString().Substring(10); } }
        public string DocumentType { get { return Get<string>(); } set { Set(value); } }
        public long DocumentTypeDbKey { get { return Get<long>(); } set { Set(value); } }
        public DocumentStatusEnum DocumentStatus { get { return Get<DocumentStatusEnum>(); } set { Set(value); } }
        public DocumentPrintStatusEnum DocumentPrintStatus { get { return Get<DocumentPrintStatusEnum>(); } set { Set(value); } }
        public long DocumentPrintStatusDbKey { get { return Get<long>(); } set { Set(value); } }
        public DateTime DocumentDate { get { return Get<DateTime?>() ?? DateTime.Today; } set { Set(value); } }
        public DateTime DocumentDueDate { get { return Get<DateTime>(); } set { Set(value); } }
        public DateTime RequestedDeliveryDate { get { return Get<DateTime?>() ?? DateTime.Today; } set { Set(value); } }
        public DateTime PromisedDeliveryDate { get { return Get<DateTime?>() ?? DateTime.Today; } set { Set(value); } }
        public string DocumentCreatedBy { get { return Get<string>(); } set { Set(value); } }
        public string CustomerDocumentNo { get { return Get<string>(); } set { Set(value); } }
        public string CRMReference { get { return Get<string>(); } set { Set(value); } }
        public string CRMAccount { get { return Get<string>(); } set { Set(value); } }
        public string ExternalReference { get { return Get<string>(); } set { Set(value); } }
        public string SourceDocumentNo { get { return Get<string>(); } set { Set(value); } }
        public string SourceType { get { return Get<string>(); } set { Set(value); } }
        public long SourceTypeDbKey { get { return Get<long>(); } set { Set(value); } }
        public string AnalysisCode1 { get { return Get<string>(); } set { Set(value); } }
        public string AnalysisCode2 { get { return Get<string>(); } set { Set(value); } }
        public string AnalysisCode3 { get { return Get<string>(); } set { Set(value); } }
        public string AnalysisCode4 { get { return Get<string>(); } set { Set(value); } }
        public string AnalysisCode5 { get { return Get<string>(); } set { Set(value); } }
        public string AnalysisCode6 { get { return Get<string>(); } set { Set(value); } }
        public string Priority { get { return Get<string>(); } set { Set(value); } }
        public string EntryType { get { return Get<string>(); } set { Set(value); } }
        public int SequenceNumber { get { return Get<int>(); } set { Set(value); } }
        public bool ArePricesTaxInclusive { get { return Get<bool>(); } set { Set(value); } }
        public DiscountOrSurchargeTypeEnum DiscountOrSurchargeType { get { return Get<DiscountOrSurchargeTypeEnum>(); } set { Set(value); } }
        public decimal DocumentDiscountPercent { get { return Get<decimal>(); } set { Set(value); } }
        public decimal DocumentDiscountPercentValue { get { return DocumentDiscountPercent; } set { DocumentDiscountPercent = value; } }
        public decimal DocumentDiscountValue { get { return Get<decimal>(); } set { Set(value); } }
        public decimal SettlementDiscPercent { get { return Get<decimal>(); } set { Set(value); } }
        public short SettlementDiscountDays { get { return Get<short>(); } set { Set(value); } }
        public bool TaxOnlyDocument { get { return Get<bool>(); } set { Set(value); } }
        public decimal ExchangeRate { get { return Get<decimal?>() ?? 1; } set { Set(value); } }
        public decimal SubtotalGoodsValue { get { return Get<decimal>(); } set { Set(value); } }
        public decimal SubtotalChargesNetValue { get { return Get<decimal>(); } set { Set(value); } }
        public decimal SubtotalChargesTaxValue { get { return Get<decimal>(); } set { Set(value); } }
        public decimal SubtotalDiscountValue { get { return Get<decimal>(); } set { Set(value); } }
        public decimal AbsSubtotalDiscountValue { get { return Math.Abs(SubtotalDiscountValue); } }
        public decimal TotalNetValue { get { return Get<decimal>(); } set { Set(value); } }
        public decimal TotalTaxValue { get { return Get<decimal>(); } set { Set(value); } }
        public decimal TotalGrossValue { get { return Get<decimal>(); } set { Set(value); } }
        public decimal TotalGrossValueIncSett { get { return Get<decimal>(); } set { Set(value); } }
        public decimal CoreSubtotalGoodsValue { get { return SubtotalGoodsValue; } }
        public decimal CoreTotalGrossValue { get { return TotalGrossValue; } }
        public decimal OriginalGrossValue { get { return TotalGrossValue; } }
        public bool IsComplete { get { return DocumentStatus == DocumentStatusEnum.Complete; } }
        public bool IsAmendable { get { return DocumentStatus == DocumentStatusEnum.Active; } }
        public bool ContainsNegativeLines { get { return Lines.Cast<SOPOrderReturnLine>().Any(l => l.LineQuantity < 0); } }
        public bool UseInvoiceAddress { get { return Get<bool>(); } set { Set(value); } }
        public bool CashAcctInvoiceAddress { get { return Get<bool>(); } set { Set(value); } }
        public bool TradeCounterOrder { get { return Get<bool>(); } set { Set(value); } }
        public bool POPToReorderSOPLines { get { return Get<bool>(); } set { Set(value); } }
        public string TaxSummary { get { return Get<string>(); } set { Set(value); } }
        public SOPUserPermission SOPUserPermission { get { return new SOPUserPermission(); } }

        public Customer Customer { get { return GetRef<Customer>("CustomerID"); } set { SetRef(value, "CustomerID"); } }
        public long CustomerDbKey { get { return Get<long>("CustomerID"); } set { Set(value, "CustomerID"); } }
        public Customer PricingCustomer { get { return Customer; } }
        public FinancialCurrency Currency { get { return GetRef<FinancialCurrency>("SYSCurrencyID") ?? (Customer != null ? Customer.Currency : null) ?? new FinancialCurrency(); } set { SetRef(value, "SYSCurrencyID"); } }
        public long CurrencyDbKey { get { return Get<long>("SYSCurrencyID"); } }
        public Warehouse Warehouse { get { return GetRef<Warehouse>("WarehouseID"); } set { SetRef(value, "WarehouseID"); } }
        public long WarehouseDbKey { get { return Get<long>("WarehouseID"); } }

        public SOPDocDelAddress SOPDocDelAddress
        {
            get
            {
                SOPDocDelAddress address = GetRef<SOPDocDelAddress>("SOPDocDelAddressID");
                if (address == null)
                {
                    address = new SOPDocDelAddress();
                    SetRef(address, "SOPDocDelAddressID");
                }
                return address;
            }
        }

        public SOPDocDelAddresses SOPDocDelAddresss { get { SOPDocDelAddresses all = new SOPDocDelAddresses(); all.Add(SOPDocDelAddress); return all; } }

        public SOPOrderReturnLines Lines { get { return Children<SOPOrderReturnLines>("SOPOrderReturnID"); } }

        public void Update(UpdateFlags flags) { Update(); }

        /// <summary>Totals the lines and writes the document with them.</summary>
        public void Post(bool validate)
        {
            OrderReturnTaxItems taxItems = new OrderReturnTaxItems();
            foreach (SOPOrderReturnLine line in Lines)
            {
                OrderReturnTaxItem item = taxItems.FirstOrDefault(t => (t.TaxCode == null ? 0 : t.TaxCode.Code) == (line.TaxCode == null ? 0 : line.TaxCode.Code));
                if (item == null)
                {
                    item = taxItems.AddNew();
                    item.OrderReturn = this;
                    item.TaxCode = line.TaxCode;
                }
                if (line.LineType == LineTypeEnum.Charge)
                {
                    item.ChargesValueToDiscount += line.LineTotalValue;
                }
                item.GoodsValueToDiscount += line.LineTotalValue;
            }
            foreach (OrderReturnTaxItem item in taxItems)
            {
                item.CalculateValues();
            }
            SubtotalGoodsValue = taxItems.Sum(t => t.SubtotalGoodsValue);
            SubtotalChargesNetValue = taxItems.Sum(t => t.SubtotalChargesNetValue);
            SubtotalChargesTaxValue = taxItems.Sum(t => t.SubtotalChargesTaxValue);
            SubtotalDiscountValue = taxItems.Sum(t => t.SubtotalDiscountValue);
            TotalNetValue = taxItems.Sum(t => t.TotalNetValue);
            TotalTaxValue = taxItems.Sum(t => t.TotalTaxValue);
            TotalGrossValue = taxItems.Sum(t => t.TotalGrossValue);
            TotalGrossValueIncSett = taxItems.Sum(t => t.TotalGrossValueIncSett);
            Update();
        }

        public void Cancel()
        {
            DocumentStatus = DocumentStatusEnum.Cancelled;
            Update();
        }
    }

    public class SOPQuote : SOPOrderReturn
    {
        public SOPQuote() { DocumentType = "Quote"; }
    }

    public class SOPOrder : SOPOrderReturn
    {
        public SOPOrder() { DocumentType = "Order"; }
        public SOPLedger SOPLedger { get { return SOPLedgerFactory.Factory.Fetch(); } }
        public bool CanFullPaymentBeMade { get { return true; } }
        public bool CanPartPaymentBeMade { get { return true; } }
        public bool IsCreditLimitExceeded { get { return Customer != null && Customer.CreditLimit > 0 && Customer.Balance + TotalGrossValue > Customer.CreditLimit; } }
        public int PaymentMethodStatus { get { return Get<int>(); } set { Set(value); } }
    }

    public class SOPOrderReturns : BusinessObjectCollection<SOPOrderReturn> { }

    public class SOPQuotes : BusinessObjectCollection<SOPQuote>
    {
        public SOPQuotes() { Query.Filters.Add(new Filter("DocumentType", "Quote")); }
    }

    public class SOPOrders : BusinessObjectCollection<SOPOrder>
    {
        public SOPOrders() { Query.Filters.Add(new Filter("DocumentType", "Order")); }
    }

    /// <summary>A line of an order or quote: a row of SOPOrderReturnLine.</summary>
    public class SOPOrderReturnLine : Sage.Accounting.PersistentSOPOrderReturnLine
    {
        public override string TableName { get { return "SOPOrderReturnLine"; } }
        public SOPOrderReturn SOPOrderReturn { get { return GetRef<SOPOrderReturn>("SOPOrderReturnID"); } set { SetRef(value, "SOPOrderReturnID"); } }
        public LineTypeEnum LineType { get { return Get<LineTypeEnum>("LineTypeID"); } set { Set(value, "LineTypeID"); } }
        public StockItemTypeEnum StockItemType { get { return Get<StockItemTypeEnum>("StockItemTypeID"); } set { Set(value, "StockItemTypeID"); } }
        public int PrintSequenceNumber { get { return Get<int>(); } set { Set(value); } }
        public string ItemCode { get { return Get<string>(); } set { Set(value); } }
        public string ItemDescription { get { return Get<string>(); } set { Set(value); } }
        public string LineDescription { get { return ItemDescription; } }
        public bool ShowOnCustomerDocs { get { return Get<bool>(); } set { Set(value); } }
        public decimal LineQuantity { get { return Get<decimal>(); } set { Set(value); } }
        public decimal UnitSellingPrice { get { return Get<decimal>(); } set { Set(value); } }
        public decimal UnitDiscountPercent { get { return Get<decimal>(); } set { Set(value); } }
        public decimal UnitDiscountValue { get { return Get<decimal>(); } set { Set(value); } }
        public decimal LineTotalValue { get { return Get<decimal>(); } set { Set(value); } }
        public decimal LineTaxValue { get { return Get<decimal>(); } set { Set(value); } }
        public bool UnitSellPriceOverridden { get { return Get<bool>(); } set { Set(value); } }
        public bool UnitSellingPriceOverriden { get { return UnitSellPriceOverridden; } set { UnitSellPriceOverridden = value; } }
        public bool UnitDiscountOverridden { get { return Get<bool>(); } set { Set(value); } }
        public bool DiscountPercentSpecified { get { return Get<bool>(); } set { Set(value); } }
        public string NominalAccountRef { get { return Get<string>(); } set { Set(value); } }
        public string NominalDepartment { get { return Get<string>(); } set { Set(value); } }
        public string NominalCostCentre { get { return Get<string>(); } set { Set(value); } }
        public TaxCode TaxCode { get { return GetRef<TaxCode>("TaxCodeID"); } set { SetRef(value, "TaxCodeID"); } }
        public SOPOrderReturnLine StandardItemLink { get { return this; } }
        public SOPOrderReturnLine SOPStandardItemLink { get { return this; } }
        /// <summary>The stock item of the line; it brings its code, name and tax code.</summary>
        public StockItem Item
        {
            get { return GetRef<StockItem>("ItemID"); }
            set
            {
                SetRef(value, "ItemID");
                if (value != null)
                {
                    ItemCode = value.Code;
                    ItemDescription = value.Name;
                    TaxCode = value.TaxCode;
                }
            }
        }
        public StockItem PricingStockItem { get { return Item; } set { Item = value; } }
        public StockItemUnit SellingUnit { get { return GetRef<StockItemUnit>("SellingUnitID"); } set { SetRef(value, "SellingUnitID"); } }
        public StockItemUnit PricingUnit { get { return GetRef<StockItemUnit>("PricingUnitID"); } set { SetRef(value, "PricingUnitID"); } }
        public decimal SellingUnitMultiple { get { return Get<decimal>(); } set { Set(value); } }
        public decimal PricingUnitMultiple { get { return Get<decimal>(); } set { Set(value); } }
        public decimal StockUnitMultiple { get { return Get<decimal>(); } set { Set(value); } }
        public WarehouseItem WarehouseItem { get { return GetRef<WarehouseItem>("WarehouseItemID"); } set { SetRef(value, "WarehouseItemID"); } }
        public SOPConfirmationIntentEnum ConfirmationIntentType { get { return Get<SOPConfirmationIntentEnum>(); } set { Set(value); } }
        public decimal AllocatedQuantity { get { return Get<decimal>(); } set { Set(value); } }

        /// <summary>Works out the line's total and tax from its quantity, price and discount.</summary>
        public void Post()
        {
            if (LineType == LineTypeEnum.Standard || LineType == LineTypeEnum.Charge)
            {
                decimal unit = UnitSellingPrice - (UnitDiscountPercent != 0 ? Math.Round(UnitSellingPrice * UnitDiscountPercent / 100, 2) : UnitDiscountValue);
                LineTotalValue = Math.Round(unit * (LineType == LineTypeEnum.Charge ? 1 : LineQuantity), 2);
                LineTaxValue = Math.Round(LineTotalValue * (TaxCode == null ? 0 : TaxCode.TaxRate) / 100, 2);
            }
        }
    }

    public class SOPStandardItemLine : SOPOrderReturnLine
    {
        public SOPStandardItemLine() { LineType = LineTypeEnum.Standard; }
    }

    public class SOPFreeTextLine : SOPOrderReturnLine
    {
        public SOPFreeTextLine() { LineType = LineTypeEnum.FreeText; }
    }

    public class SOPCommentLine : SOPOrderReturnLine
    {
        public SOPCommentLine() { LineType = LineTypeEnum.Comment; }
    }

    public class SOPAdditionalChargeLine : SOPOrderReturnLine
    {
        public SOPAdditionalChargeLine() { LineType = LineTypeEnum.Charge; }
    }

    public class SOPOrderReturnLines : BusinessObjectCollection<SOPOrderReturnLine> { }

    /// <summary>The persistent base, whose key property carries the type's name.</summary>
    public abstract class PersistentCustDeliveryAddress : BusinessObject
    {
        public long CustDeliveryAddress { get { return PrimaryKey.GetInt64(); } }
    }

    public class CustDeliveryAddress : PersistentCustDeliveryAddress
    {
        public override string TableName { get { return "SLCustomerLocation"; } }
        public Customer Customer { get { return GetRef<Customer>("CustomerID"); } set { SetRef(value, "CustomerID"); } }
        public string Description { get { return Get<string>(); } set { Set(value); } }
        public string PostalName { get { return Get<string>(); } set { Set(value); } }
        public string AddressLine1 { get { return Get<string>(); } set { Set(value); } }
        public string AddressLine2 { get { return Get<string>(); } set { Set(value); } }
        public string AddressLine3 { get { return Get<string>(); } set { Set(value); } }
        public string AddressLine4 { get { return Get<string>(); } set { Set(value); } }
        public string City { get { return Get<string>(); } set { Set(value); } }
        public string County { get { return Get<string>(); } set { Set(value); } }
        public string PostCode { get { return Get<string>(); } set { Set(value); } }
        public string Contact { get { return Get<string>(); } set { Set(value); } }
        public string TelephoneNo { get { return Get<string>(); } set { Set(value); } }
        public string FaxNo { get { return Get<string>(); } set { Set(value); } }
        public string EmailAddress { get { return Get<string>(); } set { Set(value); } }
        public CountryCode AddressCountryCode { get { return GetRef<CountryCode>("SYSCountryCodeID") ?? new CountryCode(); } set { SetRef(value, "SYSCountryCodeID"); } }
    }

    public class CustDeliveryAddresses : BusinessObjectCollection<CustDeliveryAddress> { }

    public class SOPOrderConversionSummaryItem
    {
        public string ConversionDescription { get; set; }
    }

    public class SOPOrderConversionResult
    {
        public SOPOrderConversionStateEnum ConversionState { get; set; }
        public SOPOrder ConvertedOrder { get; set; }
        public List<SOPOrderConversionSummaryItem> SummaryItems { get; } = new List<SOPOrderConversionSummaryItem>();
    }

    /// <summary>Turns a quote into a sales order: the header and every line are copied and the order posted.</summary>
    public static class SOPOrderProcessor
    {
        public static SOPOrderConversionResult CreateSalesOrderFromQuote(SOPQuote quote, DateTime orderDate)
        {
            SOPOrder order = new SOPOrder();
            foreach (Sage.ObjectStore.Field field in quote.Fields.ToList())
            {
                if (field.Name != quote.KeyColumn && field.Name != "OpLock" && field.Name != "DocumentType")
                {
                    order.F(field.Name).ValueRaw = field.ValueRaw;
                }
            }
            order.DocumentDate = orderDate;
            order.Customer = quote.Customer;
            order.Update();
            order.DocumentNo = order.PrimaryKey.GetInt64().ToString().PadLeft(7, '0');
            foreach (SOPOrderReturnLine line in quote.Lines)
            {
                SOPOrderReturnLine copy = order.Lines.AddNew();
                foreach (Sage.ObjectStore.Field field in line.Fields.ToList())
                {
                    if (field.Name != line.KeyColumn && field.Name != "OpLock" && field.Name != "SOPOrderReturnID")
                    {
                        copy.F(field.Name).ValueRaw = field.ValueRaw;
                    }
                }
            }
            order.Post(true);
            SOPOrderConversionResult result = new SOPOrderConversionResult { ConversionState = SOPOrderConversionStateEnum.Full, ConvertedOrder = order };
            result.SummaryItems.Add(new SOPOrderConversionSummaryItem { ConversionDescription = "Quote " + quote.DocumentNo + " converted to order " + order.DocumentNo + "." });
            return result;
        }
    }

    public class SOPAllocationLine
    {
        public decimal StockUnitAllocatedQuantity { get; set; }
        public DocumentPrintStatusEnum PickingListPrintStatus { get; set; }
    }

    public class SOPPrintPickingListItem
    {
        public SOPAllocationLine AllocationLine { get; set; }
        public LineTypeEnum LineType { get; set; }
        public SOPOrder SOPOrder { get; set; }
        public StockItemTypeEnum StockItemType { get; set; }
    }

    public class SOPPrintPickingListItems : List<SOPPrintPickingListItem>
    {
        public bool IsEmpty { get { return Count == 0; } }
    }

    /// <summary>The standard lines of the orders in the number range, as picking-list items.</summary>
    public class SOPPrintPickingListCoordinator
    {
        private readonly SOPPrintPickingListItems _items = new SOPPrintPickingListItems();

        public string OrderNumberFrom { get; set; }
        public string OrderNumberTo { get; set; }
        public SOPPrintPickingListItems PickingListItems { get { return _items; } }

        public void ClearCriteria() { OrderNumberFrom = OrderNumberTo = null; _items.Clear(); }

        public void PrintPickingLists()
        {
            _items.Clear();
            SOPOrders orders = new SOPOrders();
            orders.Query.Filters.Add(new Filter("DocumentNo", FilterOperator.GreaterThanEquals, OrderNumberFrom));
            orders.Query.Filters.Add(new Filter("DocumentNo", FilterOperator.LessThanEquals, OrderNumberTo));
            orders.Find();
            foreach (SOPOrder order in orders)
            {
                foreach (SOPOrderReturnLine line in order.Lines)
                {
                    _items.Add(new SOPPrintPickingListItem { SOPOrder = order, LineType = line.LineType, StockItemType = line.StockItemType, AllocationLine = new SOPAllocationLine { StockUnitAllocatedQuantity = line.AllocatedQuantity } });
                }
            }
        }

        public void UpdatePrintStatus()
        {
            foreach (SOPPrintPickingListItem item in _items)
            {
                item.AllocationLine.PickingListPrintStatus = DocumentPrintStatusEnum.Printed;
            }
        }
    }
}

namespace Sage.Accounting
{
    /// <summary>The persistent base, whose key property carries the line type's name.</summary>
    public abstract class PersistentSOPOrderReturnLine : BusinessObject
    {
        public long SOPOrderReturnLine { get { return PrimaryKey.GetInt64(); } }
    }

    public class PersistentSOPQuoteNumbers : IDisposable
    {
        public void Dispose() { }
    }
}

namespace Sage.Accounting.POP
{
    /// <summary>A purchase order or return: a row of POPOrderReturn.</summary>
    public class POPOrderReturn : BusinessObject
    {
        public string DocumentNo { get { return Get<string>(); } set { Set(value); } }
    }
}
