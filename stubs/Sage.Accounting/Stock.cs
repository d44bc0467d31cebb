// Stand-in for the ERP business-object layer: stock items, units, warehouses, product groups, price bands and
// prices, tax codes and the price, value and tax calculators the order code calls. Called members only; kept in
// the SQLite store. A price comes from the stock item's price in the customer's price band, else the standard band.
using System;
using System.Linq;
using Sage.Accounting.SystemManager;
using Sage.Accounting.TaxModule;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;

namespace Sage.Accounting.Stock
{
    public enum StockItemTypeEnum { Stock, Service, Kit_Master, Activity, Service_Agreement, Miscellaneous, BillOfMaterials, ProductFamily, Phantom }
    public enum TraceableTypeEnum { None, SerialNumber, Serialised = SerialNumber, Serial = SerialNumber, Batch }
    public enum BOMItemTypeEnum { ItemCannotbeUsedAsABillofMaterialItem, ItemCanBeUsedAsABillofMaterialItem }
    public enum UnitTypeEnum { SellQuantities, BuyQuantities }
    public enum WarehouseTypeEnum { Normal, Quarantine, Consignment }
    public enum ProfitBasedTypeEnum { Cost, Sales }

    /// <summary>The persistent base, whose key property carries the type's name.</summary>
    public abstract class PersistentUnit : BusinessObject
    {
        public long Unit { get { return PrimaryKey.GetInt64(); } }
    }

    public class Unit : PersistentUnit
    {
        public string Name { get { return Get<string>(); } set { Set(value); } }
        public decimal MultipleOfBaseUnit { get { return Get<decimal>(); } set { Set(value); } }
        public decimal EachValue { get { return Get<decimal>(); } set { Set(value); } }
    }

    public class Units : BusinessObjectCollection<Unit> { }

    public class StockItemUnit : BusinessObject
    {
        public Unit Unit { get { return GetRef<Unit>("UnitID"); } set { SetRef(value, "UnitID"); } }
        public StockItem Item { get { return GetRef<StockItem>("ItemID"); } set { SetRef(value, "ItemID"); } }
        public decimal MultipleOfBaseUnit { get { return Get<decimal>(); } set { Set(value); } }
        public int UnitPrecision { get { return Get<int>(); } set { Set(value); } }
    }

    public class StockItemUnits : BusinessObjectCollection<StockItemUnit> { }

    /// <summary>The unit an item is stocked in.</summary>
    public class StockUnitOfMeasure
    {
        private readonly StockItemUnit _unit;
        public StockUnitOfMeasure(StockItemUnit unit) { _unit = unit; }
        public StockItemUnit StockItemUnit { get { return _unit; } }
        public Unit Unit { get { return _unit.Unit; } }
        public int StockUnitPrecision { get { return _unit.UnitPrecision; } }
    }

    public class StockItemUnitUOMType : BusinessObject
    {
        public Unit Unit { get { return GetRef<Unit>("UnitID"); } set { SetRef(value, "UnitID"); } }
        public StockItem StockItem { get { return GetRef<StockItem>("ItemID"); } set { SetRef(value, "ItemID"); } }
        public UnitTypeEnum UnitOfMeasureType { get { return Get<UnitTypeEnum>(); } set { Set(value); } }
    }

    public class StockItemUnitUOMTypes : BusinessObjectCollection<StockItemUnitUOMType> { }

    /// <summary>The persistent base, whose key property carries the type's name.</summary>
    public abstract class PersistentProductGroup : BusinessObject
    {
        public long ProductGroup { get { return PrimaryKey.GetInt64(); } }
    }

    public class ProductGroup : PersistentProductGroup
    {
        public string Code { get { return Get<string>(); } set { Set(value); } }
        public string Description { get { return Get<string>(); } set { Set(value); } }
        public bool ThisIsTheSOPProductGroup { get { return Get<bool>(); } set { Set(value); } }
        public bool SellPricesUseMultUnits { get { return Get<bool>(); } set { Set(value); } }
        public bool SellQuantsUseMultUnits { get { return Get<bool>(); } set { Set(value); } }
    }

    public class ProductGroups : BusinessObjectCollection<ProductGroup> { }

    public class AlternativeItem : BusinessObject
    {
        public StockItem ItemAlternative { get { return GetRef<StockItem>("AlternativeStockItemID"); } set { SetRef(value, "AlternativeStockItemID"); } }
        public bool Preferred { get { return Get<bool>(); } set { Set(value); } }
    }

    public class AlternativeItems : BusinessObjectCollection<AlternativeItem> { }

    public class StockItem : BusinessObject
    {
        public override string KeyAlias { get { return "Item"; } }
        public long Item { get { return PrimaryKey.GetInt64(); } }
        public string Code { get { return Get<string>(); } set { Set(value); } }
        public string Name { get { return Get<string>(); } set { Set(value); } }
        public StockItemTypeEnum ItemType { get { return Get<StockItemTypeEnum>(); } set { Set(value); } }
        public TraceableTypeEnum TraceableType { get { return Get<TraceableTypeEnum>(); } set { Set(value); } }
        public BOMItemTypeEnum BOMItemType { get { return Get<BOMItemTypeEnum>(); } set { Set(value); } }
        public bool SaleFromSingleBatch { get { return Get<bool>(); } set { Set(value); } }
        public bool AllowSalesOrder { get { return Get<bool>(); } set { Set(value); } }
        public DateTime InactiveDate { get { return Get<DateTime>(); } set { Set(value); } }
        public decimal CostOfSale { get { return Get<decimal>(); } set { Set(value); } }
        public TaxCode TaxCode { get { return GetRef<TaxCode>("SYSTaxRateID"); } set { SetRef(value, "SYSTaxRateID"); } }
        public ProductGroup ProductGroup { get { return GetRef<ProductGroup>("ProductGroupID"); } set { SetRef(value, "ProductGroupID"); } }
        public StockItemUnits Units { get { return Children<StockItemUnits>("ItemID"); } }
        public Sage.Accounting.PriceBook.StockItemPrices StockItemPrices { get { return Children<Sage.Accounting.PriceBook.StockItemPrices>("ItemID"); } }
        public AlternativeItems AlternativeItems { get { return Children<AlternativeItems>("ItemID"); } }
        public StockUnitOfMeasure StockUnitOfMeasure { get { return new StockUnitOfMeasure(Units.First ?? new StockItemUnit { MultipleOfBaseUnit = 1 }); } }
        public decimal GetCostOfSale() { return CostOfSale; }
        public StockItemUnitUOMTypes UnitUoMTypes { get { return Children<StockItemUnitUOMTypes>("ItemID"); } }
        public BinItems Locations { get { return Children<BinItems>("ItemID"); } }
        public BinItem DefaultLocation { get { return Locations.First; } }
    }

    public class StockItems : BusinessObjectCollection<StockItem>
    {
        public StockItem this[string code] { get { Query query = new Query(); query.Filters.Add(new Filter("Code", code)); return Store.Find<StockItem>(query).FirstOrDefault(); } }
        public StockItem this[DbKey key] { get { return Store.Fetch<StockItem>(key); } }
    }

    /// <summary>The persistent base, whose key property carries the type's name.</summary>
    public abstract class PersistentWarehouse : BusinessObject
    {
        public long Warehouse { get { return PrimaryKey.GetInt64(); } }
    }

    public class Warehouse : PersistentWarehouse
    {
        public string Name { get { return Get<string>(); } set { Set(value); } }
        public string Description { get { return Get<string>(); } set { Set(value); } }
        public WarehouseTypeEnum WarehouseType { get { return Get<WarehouseTypeEnum>(); } set { Set(value); } }
        public string PostalName { get { return Get<string>(); } set { Set(value); } }
        public string AddressLine1 { get { return Get<string>(); } set { Set(value); } }
        public string AddressLine2 { get { return Get<string>(); } set { Set(value); } }
        public string AddressLine3 { get { return Get<string>(); } set { Set(value); } }
        public string AddressLine4 { get { return Get<string>(); } set { Set(value); } }
        public string City { get { return Get<string>(); } set { Set(value); } }
        public string County { get { return Get<string>(); } set { Set(value); } }
        public string PostCode { get { return Get<string>(); } set { Set(value); } }
        public string Contact { get { return Get<string>(); } set { Set(value); } }
        public string EmailAddress { get { return Get<string>(); } set { Set(value); } }
        public string TelephoneNo { get { return Get<string>(); } set { Set(value); } }
        public string FaxNo { get { return Get<string>(); } set { Set(value); } }
    }

    public class Warehouses : BusinessObjectCollection<Warehouse> { }

    public class WarehouseHolding
    {
        public decimal FreeStockAvailable { get; set; }
    }

    public class WarehouseItem : BusinessObject
    {
        public Warehouse Warehouse { get { return GetRef<Warehouse>("WarehouseID"); } set { SetRef(value, "WarehouseID"); } }
        public StockItem Item { get { return GetRef<StockItem>("ItemID"); } set { SetRef(value, "ItemID"); } }
        public decimal FreeStockAvailable { get { return Get<decimal>(); } set { Set(value); } }
        public WarehouseHolding Holding { get { return new WarehouseHolding { FreeStockAvailable = FreeStockAvailable }; } }
    }

    public class WarehouseItems : BusinessObjectCollection<WarehouseItem> { }

    /// <summary>A location of an item: its holding in a warehouse.</summary>
    public class BinItem : WarehouseItem
    {
        public override string TableName { get { return "WarehouseItem"; } }
    }

    public class BinItems : BusinessObjectCollection<BinItem> { }

    public class StockSetting : BusinessObject
    {
        public bool UseMultipleLocations { get { return Get<bool>(); } set { Set(value); } }
    }

    public class StockLedger : BusinessObject
    {
        public StockSetting Setting { get { return StockSettingFactory.Factory.Fetch(); } }
    }

    public class StockSettingFactory : BusinessObjectFactory<StockSetting, StockSettingFactory> { }
    public class StockLedgerFactory : BusinessObjectFactory<StockLedger, StockLedgerFactory> { }

    /// <summary>Profit of a sale: (issue value - cost) / issue value, as a percentage.</summary>
    public class StockItemProfitPercentageCoordinator
    {
        public decimal IssueValue { get; set; }
        public decimal CostValue { get; set; }
        public ProfitBasedTypeEnum ProfitBasedType { get; set; }

        public decimal ProfitPercentage
        {
            get
            {
                decimal basis = ProfitBasedType == ProfitBasedTypeEnum.Cost ? CostValue : IssueValue;
                return basis == 0 ? 0 : (IssueValue - CostValue) * 100 / basis;
            }
        }
    }

    /// <summary>Converts a quantity in one unit to another: quantity x line multiple / stock multiple.</summary>
    public class UOMConverter
    {
        public decimal StockUnitMultiple { get; set; }
        public decimal LineUnitMultiple { get; set; }
        public int StockUnitPrecision { get; set; }
        public int LineUnitPrecision { get; set; }
        public decimal DefinedLineQuantity { get; set; }

        public decimal LineQuantity
        {
            get { return StockUnitMultiple == 0 ? DefinedLineQuantity : Math.Round(DefinedLineQuantity * LineUnitMultiple / StockUnitMultiple, LineUnitPrecision); }
        }
    }
}

namespace Sage.Accounting.TaxModule
{
    public class TaxCode : BusinessObject
    {
        public override string TableName { get { return "SYSTaxRate"; } }
        public long SYSTaxRate { get { return PrimaryKey.GetInt64(); } }
        public short Code { get { return Get<short>(); } set { Set(value); } }
        public string Name { get { return Get<string>(); } set { Set(value); } }
        public decimal TaxRate { get { return Get<decimal>(); } set { Set(value); } }
        public decimal Rate { get { return TaxRate; } }
        public string CodeAndName { get { return Code + " - " + Name; } }
    }

    public class TaxCodes : BusinessObjectCollection<TaxCode> { }
    public class TaxCodesFactory : CollectionFactory<TaxCodes, TaxCodesFactory> { }

    public class TaxCodeFactory : BusinessObjectFactory<TaxCode, TaxCodeFactory>
    {
        public TaxCode FetchTaxCodeWithCode(short code) { return FetchBy("Code", code); }
    }
}

namespace Sage.Accounting.PriceBook
{
    using Sage.Accounting.Stock;

    public enum DiscountOrSurchargeTypeEnum { Discount, Surcharge, AmountValue, None, EnumDiscountOrSurchargeTypeDiscount = Discount }

    /// <summary>The persistent base, whose key property carries the type's name.</summary>
    public abstract class PersistentPriceBand : BusinessObject
    {
        public long PriceBand { get { return PrimaryKey.GetInt64(); } }
    }

    public class PriceBand : PersistentPriceBand
    {
        public string Name { get { return Get<string>(); } set { Set(value); } }
        public string Description { get { return Get<string>(); } set { Set(value); } }
        public bool ThisIsTheStandardBand { get { return Get<bool>(); } set { Set(value); } }
    }

    public class PriceBands : BusinessObjectCollection<PriceBand> { }

    public class StockItemPrice : BusinessObject
    {
        public StockItem Item { get { return GetRef<StockItem>("ItemID"); } set { SetRef(value, "ItemID"); } }
        public long ItemDbKey { get { return Get<long>("ItemID"); } }
        public PriceBand PriceBand { get { return GetRef<PriceBand>("PriceBandID"); } set { SetRef(value, "PriceBandID"); } }
        public long PriceBandDbKey { get { return Get<long>("PriceBandID"); } }
        public FinancialCurrency Currency { get { return GetRef<FinancialCurrency>("SYSCurrencyID") ?? new FinancialCurrency(); } set { SetRef(value, "SYSCurrencyID"); } }
        public decimal Price { get { return Get<decimal>(); } set { Set(value); } }
    }

    public class StockItemPrices : BusinessObjectCollection<StockItemPrice> { }

    public class PriceProfile
    {
        public decimal Price { get; set; }
        public decimal DiscountPercent { get; set; }
        public decimal DiscountValue { get; set; }
    }

    /// <summary>
    /// The price of a stock item for a customer: its price in the customer's price band, else in the standard band,
    /// converted by the exchange rate and the pricing unit; the customer's line discount percent is the discount.
    /// </summary>
    public class BestPricePicker
    {
        public Sage.Accounting.SalesLedger.Customer Customer { get; set; }
        public StockItem StockItem { get; set; }
        public decimal ExchangeRate { get; set; }
        public decimal Quantity { get; set; }
        public StockItemUnit PricingUnit { get; set; }
        public decimal PricingUnitMultiple { get; set; }
        public decimal StockUnitMultiple { get; set; }
        public decimal TradingUnitMultiple { get; set; }
        public FinancialCurrency TradingCurrency { get; set; }

        public PriceProfile Evaluate()
        {
            StockItemPrices prices = new StockItemPrices();
            prices.Query.Filters.Add(new Filter("ItemID", StockItem.PrimaryKey.GetInt64()));
            prices.Find();
            StockItemPrice price = prices.Cast<StockItemPrice>().FirstOrDefault(p => Customer != null && p.PriceBandDbKey == Customer.PriceBandID)
                ?? prices.Cast<StockItemPrice>().FirstOrDefault(p => p.PriceBand != null && p.PriceBand.ThisIsTheStandardBand);
            if (price == null)
            {
                throw new Sage.Accounting.Exceptions.Ex20320Exception("No price for stock item " + StockItem.Code + ".");
            }
            decimal value = price.Price * (ExchangeRate == 0 ? 1 : ExchangeRate);
            if (PricingUnitMultiple != 0 && StockUnitMultiple != 0)
            {
                value = value * PricingUnitMultiple / StockUnitMultiple;
            }
            decimal discount = Customer != null ? Customer.LineDiscountPercent : 0;
            return new PriceProfile { Price = Math.Round(value, 2), DiscountPercent = discount, DiscountValue = Math.Round(value * discount / 100, 2) };
        }
    }

    /// <summary>The persistent base, whose key property carries the type's name.</summary>
    public abstract class PersistentCustomerDiscountGroup : BusinessObject
    {
        public long CustomerDiscountGroup { get { return PrimaryKey.GetInt64(); } }
    }

    public class CustomerDiscountGroup : PersistentCustomerDiscountGroup
    {
        public string Name { get { return Get<string>(); } set { Set(value); } }
        public string Description { get { return Get<string>(); } set { Set(value); } }
    }

    public class CustomerDiscountGroups : BusinessObjectCollection<CustomerDiscountGroup> { }

    public class ValueDiscountBreak : BusinessObject
    {
        public decimal ValueMoreThan { get { return Get<decimal>(); } set { Set(value); } }
        public decimal DiscountPercentValue { get { return Get<decimal>(); } set { Set(value); } }
    }

    public class ValueDiscountBreaks : BusinessObjectCollection<ValueDiscountBreak> { }

    /// <summary>The persistent base, whose key property carries the type's name.</summary>
    public abstract class PersistentOrderValueDiscount : BusinessObject
    {
        public long OrderValueDiscount { get { return PrimaryKey.GetInt64(); } }
    }

    public class OrderValueDiscount : PersistentOrderValueDiscount
    {
        public string Name { get { return Get<string>(); } set { Set(value); } }
        public string Description { get { return Get<string>(); } set { Set(value); } }
        public FinancialCurrency Currency { get { return GetRef<FinancialCurrency>("SYSCurrencyID"); } set { SetRef(value, "SYSCurrencyID"); } }
        public ValueDiscountBreaks ValueDiscountBreaks { get { return Children<ValueDiscountBreaks>("OrderValueDiscountID"); } }
    }

    public class OrderValueDiscounts : BusinessObjectCollection<OrderValueDiscount> { }

    /// <summary>Converts between two currencies by their rates to the base currency.</summary>
    public class CurrencyCoordinator
    {
        public FinancialCurrency CurrencyFrom { get; set; }
        public FinancialCurrency CurrencyTo { get; set; }
        public decimal CurrencyFromValue { get; set; }
        public CurrencyTransactionTypeEnum CurrencyTransactionType { get; set; }
        public int UserExchangeRateType { get; set; }

        public Sage.Accounting.Common.CurrencyExchangeRate CalculateCurrencyRates()
        {
            decimal from = CurrencyFrom == null || CurrencyFrom.CoreCurrencyRate == 0 ? 1 : CurrencyFrom.CoreCurrencyRate;
            decimal to = CurrencyTo == null || CurrencyTo.CoreCurrencyRate == 0 ? 1 : CurrencyTo.CoreCurrencyRate;
            decimal rate = to / from;
            return new Sage.Accounting.Common.CurrencyExchangeRate { ExchangeRate = rate, CurrencyToValue = Math.Round(CurrencyFromValue * rate, 2) };
        }
    }

    public class CurrencyCoordinatorFactory
    {
        private static readonly CurrencyCoordinatorFactory _factory = new CurrencyCoordinatorFactory();
        public static CurrencyCoordinatorFactory Factory { get { return _factory; } }
        public CurrencyCoordinator CreateNew() { return new CurrencyCoordinator(); }
    }
}

namespace Sage.Accounting.Exceptions
{
    public class Ex20320Exception : Exception { public Ex20320Exception() { } public Ex20320Exception(string message) : base(message) { } }
    public class Ex20319Exception : Exception { public Ex20319Exception() { } public Ex20319Exception(string message) : base(message) { } }
    public class Ex20679Exception : Exception { public Ex20679Exception() { } public Ex20679Exception(string message) : base(message) { } }
    public class Ex20244Exception : Exception { public Ex20244Exception() { } public Ex20244Exception(string message) : base(message) { } }
    public class Ex10741Exception : Exception { public Ex10741Exception() { } public Ex10741Exception(string message) : base(message) { } }
    public class StockItemIsNull : Exception { public StockItemIsNull() : base("The stock item is null.") { } }
    public class StockItemHoldingInsufficientException : Exception { }
    public class StockItemHoldingBelowReorderLevelException : Exception { }
    public class PriceAndDiscountHaveManualValuesException : Exception { }
    public class QuantityGreaterThanZeroException : Exception { }
    public class NoMatchingOrdersFoundException : Exception { public NoMatchingOrdersFoundException() : base("No matching orders found.") { } }
    public class CannotChangeStockItemPriceException : Exception { }
    public class PriceStructureStockItemFreeOfChargeException : Exception { }
    public class CustomerNotFoundException : Exception { public CustomerNotFoundException() : base("Customer not found.") { } }
}
