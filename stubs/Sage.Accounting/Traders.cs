// Stand-in for the ERP business-object layer: traders (customers and suppliers), their ledgers, contacts and
// delivery addresses. Called members only; kept in the SQLite store (customers in SLCustomerAccount, as the
// data views read them).
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.Common;
using Sage.Accounting.PriceBook;
using Sage.Accounting.SystemManager;
using Sage.Accounting.TaxModule;
using Sage.Common.Data;
using Sage.Common.DataAccess;

namespace Sage.Accounting.TradeLedger
{
    /// <summary>A customer or supplier account; its trading account and credit details are the same object.</summary>
    public abstract class Trader : BusinessObject
    {
        public Trader TradingAccount { get { return this; } }
        public Trader CreditInfo { get { return this; } }
        public long TradingAccountID { get { return PrimaryKey.GetInt64(); } }

        public virtual string Reference { get { return Get<string>(); } set { Set(value); } }
        public virtual string Name { get { return Get<string>(); } set { Set(value); } }
        public virtual string ShortName { get { return Get<string>(); } set { Set(value); } }
        public virtual bool OnHold { get { return Get<bool>(); } set { Set(value); } }
        public virtual decimal Balance { get { return Get<decimal>(); } set { Set(value); } }
        public virtual decimal CreditLimit { get { return Get<decimal>(); } set { Set(value); } }
        public decimal AvailableCredit { get { return CreditLimit - Balance; } }
        public bool TermsAgreed { get { return Get<bool>(); } set { Set(value); } }
        public string OrderPriority { get { return Get<string>(); } set { Set(value); } }
        public string TaxRegistrationCode { get { return Get<string>(); } set { Set(value); } }
        public string MainWebSite { get { return Get<string>(); } set { Set(value); } }
        public decimal EarlySettlementDiscountPercent { get { return Get<decimal>(); } set { Set(value); } }
        public short EarlySettlementDiscountDays { get { return Get<short>(); } set { Set(value); } }
        public short PaymentTermsDays { get { return Get<short>(); } set { Set(value); } }
        public TraderPaymentDueFromEnum PaymentTermsBasis { get { return Get<TraderPaymentDueFromEnum>(); } set { Set(value); } }
        public string MainTelephoneCountryCode { get { return Get<string>(); } set { Set(value); } }
        public string MainTelephoneAreaCode { get { return Get<string>(); } set { Set(value); } }
        public string MainTelephoneSubscriberNumber { get { return Get<string>(); } set { Set(value); } }
        public string MainFaxCountryCode { get { return Get<string>(); } set { Set(value); } }
        public string MainFaxAreaCode { get { return Get<string>(); } set { Set(value); } }
        public string MainFaxSubscriberNumber { get { return Get<string>(); } set { Set(value); } }
        public TaxCode DefaultTaxCode { get { return GetRef<TaxCode>("SYSTaxRateID") ?? new TaxCode(); } set { SetRef(value, "SYSTaxRateID"); } }
        public CountryCode CountryCode { get { return GetRef<CountryCode>("SYSCountryCodeID") ?? new CountryCode(); } set { SetRef(value, "SYSCountryCodeID"); } }
        public FinancialCurrency Currency { get { return GetRef<FinancialCurrency>("SYSCurrencyID") ?? new FinancialCurrency(); } set { SetRef(value, "SYSCurrencyID"); } }
        public long SYSCurrencyID { get { return Get<long>(); } }

        public TraderAddress MainAddress
        {
            get
            {
                TraderAddress address = GetRef<TraderAddress>("MainAddressID");
                if (address == null)
                {
                    address = new TraderAddress();
                    SetRef(address, "MainAddressID");
                }
                return address;
            }
        }

        public abstract TraderContacts TraderContacts { get; }

        /// <summary>The contacts of the trader; a new trader has its default contact, as the ERP gives it.</summary>
        protected TC WithDefaultContact<TC>(TC contacts) where TC : TraderContacts
        {
            if (IsNew && contacts.IsEmpty)
            {
                contacts.AddNew().IsDefaultContact = true;
            }
            return contacts;
        }

        public void SetDefaultContact(TraderContact contact)
        {
            foreach (TraderContact other in TraderContacts)
            {
                other.IsDefaultContact = other == contact;
            }
        }

        /// <summary>Writes the trader; its main address first so the trader can refer to it.</summary>
        public override void Update()
        {
            MainAddress.Update();
            base.Update();
        }
    }

    public class TraderAddress : BusinessObject
    {
        public string AddressLine1 { get { return Get<string>(); } set { Set(value); } }
        public string AddressLine2 { get { return Get<string>(); } set { Set(value); } }
        public string AddressLine3 { get { return Get<string>(); } set { Set(value); } }
        public string AddressLine4 { get { return Get<string>(); } set { Set(value); } }
        public string City { get { return Get<string>(); } set { Set(value); } }
        public string County { get { return Get<string>(); } set { Set(value); } }
        public string PostCode { get { return Get<string>(); } set { Set(value); } }
        public string Country { get { return Get<string>(); } set { Set(value); } }
        public CountryCode AddressCountryCode { get { return GetRef<CountryCode>("SYSCountryCodeID") ?? new CountryCode(); } set { SetRef(value, "SYSCountryCodeID"); } }
        public CountryCode CountryCode { get { return AddressCountryCode; } }
    }

    /// <summary>A phone number, e-mail address or web site of a contact; it refers to its contact by kind and contact table (e.g. EmailSLCustomerContactID), as customer and supplier contacts are numbered apart.</summary>
    public class TraderContactValue : BusinessObject
    {
        public string Kind { get { return Get<string>(); } set { Set(value); } }
        public string Value { get { return Get<string>(); } set { Set(value); } }
        public bool IsPreferredValue { get { return Get<bool>(); } set { Set(value); } }
        public string ValueCountryCode { get { return Get<string>(); } set { Set(value); } }
        public string ValueAreaCode { get { return Get<string>(); } set { Set(value); } }
        public string ValueSubscriberNumber { get { return Get<string>(); } set { Set(value); } }
    }

    public class TraderContactValues : BusinessObjectCollection<TraderContactValue> { }

    public class TraderContact : BusinessObject
    {
        public string ContactName { get { return Get<string>(); } set { Set(value); } }
        public string FirstName { get { return Get<string>(); } set { Set(value); NameFromNames(); } }
        public string MiddleName { get { return Get<string>(); } set { Set(value); NameFromNames(); } }
        public string LastName { get { return Get<string>(); } set { Set(value); NameFromNames(); } }
        public bool IsDefaultContact { get { return Get<bool>(); } set { Set(value); } }
        public bool SuppressIsOnlyTraderContactException { get; set; }
        public Salutation Salutation { get { return GetRef<Salutation>("SalutationID"); } set { SetRef(value, "SalutationID"); } }
        public TraderContactValues Emails { get { return Children<TraderContactValues>("Email" + KeyColumn); } }
        public TraderContactValues Telephones { get { return Children<TraderContactValues>("Telephone" + KeyColumn); } }
        public TraderContactValues Faxes { get { return Children<TraderContactValues>("Fax" + KeyColumn); } }
        public TraderContactValues Mobiles { get { return Children<TraderContactValues>("Mobile" + KeyColumn); } }
        public TraderContactValues Websites { get { return Children<TraderContactValues>("Website" + KeyColumn); } }
        public TraderContactValue DefaultEmail { get { return Preferred(Emails); } }
        public TraderContactValue DefaultTelephone { get { return Preferred(Telephones); } }
        public TraderContactValue DefaultFax { get { return Preferred(Faxes); } }
        public TraderContactValue DefaultMobile { get { return Preferred(Mobiles); } }
        public TraderContactValue DefaultWebsite { get { return Preferred(Websites); } }

        public TraderAddress TraderContactAddress
        {
            get
            {
                TraderAddress address = GetRef<TraderAddress>("TraderAddressID");
                if (address == null)
                {
                    address = new TraderAddress();
                    SetRef(address, "TraderAddressID");
                }
                return address;
            }
        }

        /// <summary>The contact's name: its first, middle and last names, those it has, with a space between.</summary>
        private void NameFromNames()
        {
            ContactName = string.Join(" ", new[] { FirstName, MiddleName, LastName }.Where(name => name.Length > 0).ToArray());
        }

        private static TraderContactValue Preferred(TraderContactValues values)
        {
            foreach (TraderContactValue value in values)
            {
                if (value.IsPreferredValue)
                {
                    return value;
                }
            }
            return values.First;
        }
    }

    public class TraderContacts : BusinessObjectCollection<TraderContact>
    {
        public TraderContact AddNew(Trader trader) { return AddNew(); }
    }

    /// <summary>The contacts of one kind of trader, kept in that kind's table.</summary>
    public class TraderContacts<TC> : TraderContacts where TC : TraderContact, new()
    {
        protected override IEnumerable<TraderContact> FindItems() { return Store.Find<TC>(Query); }

        /// <summary>A new contact, with one preferred value of each kind, as the ERP gives every contact.</summary>
        protected override TraderContact NewItem()
        {
            TC contact = new TC();
            foreach (TraderContactValues values in new[] { contact.Emails, contact.Telephones, contact.Faxes, contact.Mobiles, contact.Websites })
            {
                values.AddNew().IsPreferredValue = true;
            }
            return contact;
        }
    }

    /// <summary>The ledger's account-reference numbering.</summary>
    public abstract class TradeLedger : BusinessObject
    {
        protected TradeLedger() { Fields.Add(new Sage.ObjectStore.DeltaField("NextAccountNumber")); }

        public bool GenerateAccountReference { get { return Get<bool>(); } set { Set(value); } }
        public string NextAccountReference { get { return NextAccountNumber.ToString().PadLeft(8, '0'); } }
        public long NextAccountNumber { get { return Get<long>(); } set { Set(value); } }
    }
}

namespace Sage.Accounting.SalesLedger
{
    using Sage.Accounting.TradeLedger;

    public class Customer : Trader
    {
        public override string TableName { get { return "SLCustomerAccount"; } }
        public Customer CustomerAccount { get { return this; } }
        public long SLCustomerAccount { get { return PrimaryKey.GetInt64(); } }
        public override string Reference { get { return Get<string>("CustomerAccountNumber"); } set { Set(value, "CustomerAccountNumber"); } }
        public override string Name { get { return Get<string>("CustomerAccountName"); } set { Set(value, "CustomerAccountName"); } }
        public override string ShortName { get { return Get<string>("CustomerAccountShortName"); } set { Set(value, "CustomerAccountShortName"); } }
        public override bool OnHold { get { return Get<bool>("AccountIsOnHold"); } set { Set(value, "AccountIsOnHold"); } }
        public override decimal Balance { get { return Get<decimal>("AccountBalance"); } set { Set(value, "AccountBalance"); } }
        public long PriceBandID { get { return Get<long>(); } set { Set(value); } }
        public EnumTradingAccountType TradingAccountType { get { return Get<EnumTradingAccountType>(); } set { Set(value); } }
        public long OrderValueDiscountDbKey { get { return Get<long>("OrderValueDiscountID"); } set { Set(value, "OrderValueDiscountID"); } }
        public long CustomerDiscountGroupDbKey { get { return Get<long>("CustomerDiscountGroupID"); } set { Set(value, "CustomerDiscountGroupID"); } }
        public int ExchangeRateType { get { return Get<int>(); } set { Set(value); } }
        public decimal InvoiceDiscountPercent { get { return Get<decimal>(); } set { Set(value); } }
        public decimal LineDiscountPercent { get { return Get<decimal>(); } set { Set(value); } }
        public bool UseTaxCodeAsDefault { get { return Get<bool>(); } set { Set(value); } }
        public string DefaultNominalAccountNumber { get { return Get<string>(); } set { Set(value); } }
        public string DefaultNominalDepartment { get { return Get<string>(); } set { Set(value); } }
        public string DefaultNominalCostCentre { get { return Get<string>(); } set { Set(value); } }
        public Customer CustomerDocumentTerms { get { return this; } }
        public long OrderValueDiscountID { get { return OrderValueDiscountDbKey; } }
        public CustomerContacts Contacts { get { return WithDefaultContact(Children<CustomerContacts>("SLCustomerAccountID")); } }
        public override TraderContacts TraderContacts { get { return Contacts; } }
        protected override string DeleteLogName { get { return Sage.Accounting.Integration.CRM.DeleteLog.DELMSG_CUSTOMERACCOUNT; } }
    }

    public class CustomerContact : TraderContact
    {
        public override string TableName { get { return "SLCustomerContact"; } }
    }

    public class CustomerContacts : TraderContacts<CustomerContact> { }

    public class Customers : BusinessObjectCollection<Customer> { }
    public class CustomersFactory : CollectionFactory<Customers, CustomersFactory> { }

    public class CustomerFactory : BusinessObjectFactory<Customer, CustomerFactory>
    {
        public Customer Fetch(string reference) { return FetchBy("CustomerAccountNumber", reference); }
    }

    public class SalesLedger : Sage.Accounting.TradeLedger.TradeLedger
    {
    }

    public class SalesLedgerFactory : BusinessObjectFactory<SalesLedger, SalesLedgerFactory> { }
}

namespace Sage.Accounting.PurchaseLedger
{
    using Sage.Accounting.TradeLedger;

    public class Supplier : Trader
    {
        public override string TableName { get { return "PLSupplierAccount"; } }
        public long PLSupplierAccount { get { return PrimaryKey.GetInt64(); } }
        public override string Reference { get { return Get<string>("SupplierAccountNumber"); } set { Set(value, "SupplierAccountNumber"); } }
        public override string Name { get { return Get<string>("SupplierAccountName"); } set { Set(value, "SupplierAccountName"); } }
        public SupplierContacts Contacts { get { return WithDefaultContact(Children<SupplierContacts>("PLSupplierAccountID")); } }
        public override TraderContacts TraderContacts { get { return Contacts; } }
        protected override string DeleteLogName { get { return Sage.Accounting.Integration.CRM.DeleteLog.DELMSG_SUPPLIERACCOUNT; } }
    }

    public class SupplierContact : TraderContact
    {
        public override string TableName { get { return "PLSupplierContact"; } }
    }

    public class SupplierContacts : TraderContacts<SupplierContact> { }

    public class Suppliers : BusinessObjectCollection<Supplier> { }
    public class SuppliersFactory : CollectionFactory<Suppliers, SuppliersFactory> { }

    public class SupplierFactory : BusinessObjectFactory<Supplier, SupplierFactory>
    {
        public Supplier Fetch(string reference) { return FetchBy("SupplierAccountNumber", reference); }
    }

    public class PurchaseLedger : Sage.Accounting.TradeLedger.TradeLedger { }

    public class PurchaseLedgerFactory : BusinessObjectFactory<PurchaseLedger, PurchaseLedgerFactory> { }
}
