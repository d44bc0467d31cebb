// Stand-in for the ERP business-object layer: system manager objects (countries, currencies, settings),
// the CRM delete log, and shared helpers. Called members only; kept in the SQLite store.
using System;
using Sage.Common.Data;
using Sage.Common.DataAccess;

namespace Sage.Accounting.SystemManager
{
    public class CountryCode : BusinessObject
    {
        public override string TableName { get { return "SYSCountryCode"; } }
        public long SYSCountryCode { get { return PrimaryKey.GetInt64(); } }
        public string Code { get { return Get<string>(); } set { Set(value); } }
        public string Name { get { return Get<string>(); } set { Set(value); } }
        public override string ToString() { return Code; }
    }

    public class CountryCodes : BusinessObjectCollection<CountryCode> { }
    public class CountryCodesFactory : CollectionFactory<CountryCodes, CountryCodesFactory> { }

    public class CountryCodeFactory : BusinessObjectFactory<CountryCode, CountryCodeFactory>
    {
        public CountryCode Fetch(string code) { return FetchBy("Code", code); }
    }

    public class CurrencyISOCode : BusinessObject
    {
        public override string TableName { get { return "SYSCurrencyISOCode"; } }
        public string Code { get { return Get<string>(); } set { Set(value); } }
        public string Name { get { return Get<string>(); } set { Set(value); } }
        public override string ToString() { return Code; }
    }

    public class CurrencyISOCodeFactory : BusinessObjectFactory<CurrencyISOCode, CurrencyISOCodeFactory>
    {
        public CurrencyISOCode Fetch(string code) { return FetchBy("Code", code); }
    }

    /// <summary>A currency of the company, with its rate to the base currency.</summary>
    public class FinancialCurrency : BusinessObject
    {
        public override string TableName { get { return "SYSCurrency"; } }
        public CurrencyISOCode CurrencyISOCode { get { return GetRef<CurrencyISOCode>("SYSCurrencyISOCodeID") ?? new CurrencyISOCode(); } set { SetRef(value, "SYSCurrencyISOCodeID"); } }
        public CurrencyISOCode SYSCurrencyISOCode { get { return CurrencyISOCode; } }
        public string Name { get { return Get<string>(); } set { Set(value); } }
        public decimal CoreCurrencyRate { get { return Get<decimal>(); } set { Set(value); } }
        public bool EuroZoneMember { get { return Get<bool>(); } set { Set(value); } }
    }

    public class FinancialCurrencies : BusinessObjectCollection<FinancialCurrency> { }
    public class FinancialCurrenciesFactory : CollectionFactory<FinancialCurrencies, FinancialCurrenciesFactory> { }

    public class FinancialCurrencyFactory : BusinessObjectFactory<FinancialCurrency, FinancialCurrencyFactory>
    {
        public FinancialCurrency FetchByISOCode(CurrencyISOCode code)
        {
            return code == null ? null : FetchBy("SYSCurrencyISOCodeID", code.PrimaryKey.GetInt64());
        }
    }

    public class SystemSetting : BusinessObject
    {
        public bool UseSegmentedAddress { get { return Get<bool>(); } set { Set(value); } }
    }

    public class SystemSettingFactory : BusinessObjectFactory<SystemSetting, SystemSettingFactory> { }
}

namespace Sage.Accounting.Integration.CRM
{
    /// <summary>An entry of the delete log: what was deleted, for the CRM's change feed.</summary>
    public class DeleteLog : BusinessObject
    {
        public const string DELMSG_CUSTOMERACCOUNT = "SLCustomerAccount";
        public const string DELMSG_SUPPLIERACCOUNT = "PLSupplierAccount";
        public const string DELMSG_CUSTOMERCONTACT = "SLCustomerContact";
        public const string DELMSG_SUPPLIERCONTACT = "PLSupplierContact";
        public const string DELMSG_CUSTOMERDELIVERYADDRESS = "SLCustomerLocation";
        public const string DELMSG_UNITOFMEASURE = "StockItemUnit";
        public const string DELMSG_TRADINGACCOUNTTYPE = "TradingAccountType";
        public const string DELMSG_COUNTRYCODE = "SYSCountryCode";
        public const string DELMSG_FINANCIALCURRENCY = "SYSCurrency";
        public const string DELMSG_CUSTOMERDISCOUNTGROUP = "CustomerDiscountGroup";
        public const string DELMSG_PRICEBAND = "PriceBand";
        public const string DELMSG_PRODUCTGROUP = "ProductGroup";
        public const string DELMSG_STOCKITEM = "StockItem";
        public const string DELMSG_STOCKITEMPRICE = "StockItemPrice";
        public const string DELMSG_TAXCODE = "SYSTaxRate";
        public const string DELMSG_TRADERPAYMENTDUEFROM = "TraderPaymentDueFrom";
        public const string DELMSG_ORDERVALUEDISCOUNT = "OrderValueDiscount";

        public string EntityName { get { return Get<string>(); } set { Set(value); } }
        public string ForeignID { get { return Get<string>(); } set { Set(value); } }
        public string ParentKey { get { return Get<string>(); } set { Set(value); } }
    }

    public class DeleteLogs : BusinessObjectCollection<DeleteLog> { }
    public class DeleteLogsFactory : CollectionFactory<DeleteLogs, DeleteLogsFactory> { }

    public class CRMIntegrationSetting : BusinessObject
    {
        public bool DisplayProfitabilityInCRM { get { return Get<bool>(); } set { Set(value); } }
    }

    public class CRMIntegrationSettingFactory : BusinessObjectFactory<CRMIntegrationSetting, CRMIntegrationSettingFactory> { }
}

namespace Sage.Accounting.Common
{
    public class ActiveLock : IDisposable
    {
        public void Dispose() { }
    }

    public static class EnumUtilities
    {
        public static string EnumToText(Enum value) { return value.ToString(); }
    }

    public class CurrencyExchangeRate
    {
        public decimal ExchangeRate { get; set; }
        public decimal CurrencyToValue { get; set; }
    }

    public enum CardProcessorTranTypeEnum { Payment, Refund, Validation, RepeatPayment, PaymentCancel, RefundCancel, VoidTransaction, VoidTransactionCancel }

    /// <summary>A card transaction recorded in the ERP before it is sent to the gateway.</summary>
    public class CardEntry : BusinessObject
    {
        public string CPCardProcessor { get { return Get<string>(); } set { Set(value); } }
        public CardProcessorTranTypeEnum CPCardProcessorTranType { get { return Get<CardProcessorTranTypeEnum>(); } set { Set(value); } }
        public string CardProcessorTranCode { get { return Get<string>(); } set { Set(value); } }
        public string TranCode { get { return Get<string>(); } set { Set(value); } }
        public string SecurityKey { get { return Get<string>(); } set { Set(value); } }
        public string AuthNumber { get { return Get<string>(); } set { Set(value); } }
        public string Description { get { return Get<string>(); } set { Set(value); } }
        public string User { get { return Get<string>(); } set { Set(value); } }
        public decimal Value { get { return Get<decimal>(); } set { Set(value); } }
        public string CurrencyISOCode { get { return Get<string>(); } set { Set(value); } }
    }

    public class CardEntryFactory : BusinessObjectFactory<CardEntry, CardEntryFactory> { }

    /// <summary>An address given to a trader or contact.</summary>
    public class AddressData
    {
        public string LocalId { get; set; }
        public string AddressLine1 { get; set; }
        public string AddressLine2 { get; set; }
        public string AddressLine3 { get; set; }
        public string AddressLine4 { get; set; }
        public string City { get; set; }
        public string County { get; set; }
        public string PostCode { get; set; }
        public bool UseSegmentedAddress { get; set; }
        public Sage.Accounting.SystemManager.CountryCode AddressCountryCode { get; set; }
    }

    public class Salutation : BusinessObject
    {
        public string Code { get { return Get<string>(); } set { Set(value); } }
    }

    public class SalutationFactory : BusinessObjectFactory<Salutation, SalutationFactory>
    {
        public Salutation FetchWithBlank() { return new Salutation(); }
        public Salutation FetchWithSalutationCode(string code) { return FetchBy("Code", code) ?? new Salutation { Code = code }; }
    }
}

namespace Sage.Common.Helper
{
    public static class NumberHelper
    {
        public static decimal Round(decimal value, int places) { return Math.Round(value, places, MidpointRounding.AwayFromZero); }
    }

    public static class EnumHelper
    {
        public static string EnumToText(Enum value) { return value.ToString(); }
    }
}
