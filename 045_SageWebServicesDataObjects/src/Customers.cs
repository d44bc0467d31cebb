/*
 * Maps sales-ledger customers to and from the ERPData and DataChange records used by the Traders
 * base. Outbound, ProcessEntity lets the base processEntity fill the shared fields, then adds
 * pricing, account type, discount and credit values, additional fields, contacts and delivery
 * addresses. Contacts and addresses deleted since lastIdentity are appended after the current
 * ones. Inbound, GetTrader picks a new or fetched customer by change type, ProcessAccount writes
 * the customer-specific values into it, and create and update both run CreateOrUpdateAccount. The
 * sales ledger is fetched once and cached for the life of the instance.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using Sage.ObjectStore;
using Sage.Accounting.SalesLedger;
using Sage.Accounting;
using Sage.Accounting.SOP;
using Sage.Accounting.TradeLedger;
using Sage.Web.Services.Framework;
using Sage.Accounting.Integration.CRM;
using Sage.Accounting.Exceptions;
using Sage.Common.Data;
using FilterOperator = Sage.Common.Data.FilterOperator;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// Customers provides all customer methods
    /// </summary>
    public class Customers : Traders
    {
        #region Constants
        /// <summary>
        /// Change key for the invoice discount
        /// </summary>
        public const string CHANGE_INVOICEDISCOUNT = "InvoiceDiscount";

        /// <summary>
        /// Change key for the line discount
        /// </summary>
        public const string CHANGE_LINEDISCOUNT = "LineDiscount";

        /// <summary>
        /// Change key for the order value discount group
        /// </summary>
        public const string CHANGE_VALUEDISCOUNTGROUP = "ValueDiscountGroup";

        /// <summary>
        /// Change key for the customer discount group
        /// </summary>
        public const string CHANGE_DISCOUNTGROUP = "DiscountGroup";

        /// <summary>
        /// Indicates if the contact has been changed
        /// </summary>
        public const string CHANGE_CONTACT = "Contact";

        /// <summary>
        /// Indicates if the available credit has been changed
        /// </summary>
        public const string CHANGE_AVAILABLECREDIT = "AvailableCredit";
        #endregion

        #region Data Variables

        private String _localID = String.Empty;
        /// <summary>
        /// Filled lazily by GetTradeLedger on its first call; later calls return this same ledger
        /// object.
        /// </summary>
        private Sage.Accounting.SalesLedger.SalesLedger _salesLedger = null;
        #endregion

        #region Properties

        /// <summary>
        /// Gets the name of the entity for deleting.
        /// </summary>
        /// <value>The name of the delete log entity.</value>
        public override string DeleteLogEntityName
        {
            get { return Sage.Accounting.Integration.CRM.DeleteLog.DELMSG_CUSTOMERACCOUNT; }
        }

        /// <summary>
        /// Gets the entity collection.
        /// </summary>
        /// <value>The entity collection.</value>
        public override PersistentObjectCollection EntityCollection
        {
            get { return CustomersFactory.Factory.CreateNew(); }
        }

        /// <summary>
        /// Gets the field opLock for detecting collisions.
        /// </summary>
        /// <value>The field opLock.</value>
        public override string FIELD_OPLOCK
        {
            get { return "OpLock"; }
        }
        #endregion

        #region Overrides

        #region Abstract

        /// <summary>
        /// The main starting point for client-specific TradeLedger object.
        /// </summary>
        /// <returns></returns>
        protected override Sage.Accounting.TradeLedger.TradeLedger GetTradeLedger()
        {
            Logger.GetLogger().Debug(String.Format("()"));

            // Only the first call fetches; the check keeps later calls from fetching the ledger
            // again.
            if (_salesLedger == null)
            {
                _salesLedger = SalesLedgerFactory.Factory.Fetch();
            }

            Logger.GetLogger().Debug("Complete");

            return _salesLedger;
        }

        /// <summary>
        /// Indicates if the account exists
        /// </summary>
        /// <param name="accountRef">accountRef to seek</param>
        protected override bool IsExistingAccount(String accountRef)
        {
            Logger.GetLogger().Debug(String.Format("({0})", accountRef));
            //Validate Method params
            if (String.IsNullOrEmpty(accountRef))
            {
                throw new ArgumentNullException("accountRef");
            }
            bool result = false;
            Customer cust = null;
            // A null result from the reference lookup counts as no account, so result is true only
            // when a customer comes back.
            cust = CustomerFactory.Factory.Fetch(accountRef);
            if (cust == null)
            {
                result = false;
            }
            else
            {
                result = true;
            }
            Logger.GetLogger().Debug("Complete");
            return result;
        }

        /// <summary>
        /// Processes the entity
        /// </summary>
        /// <param name="entity">The entity</param>
        /// <param name="lastIdentity">The lastIdentity</param>
        /// <returns>A collection containing the entity</returns>
        public override ERPData ProcessEntity(object entity, string lastIdentity)
        {
            // Passing a null opLock makes the three-argument overload read the lock from the
            // customer's own OpLock bytes.
            return this.ProcessEntity(entity, lastIdentity, null);
        }

        /// <summary>
        /// Builds the full outbound record for one customer; a non-null opLock is used as given
        /// instead of the entity's own lock.
        /// </summary>
        protected ERPData ProcessEntity(object entity, string lastIdentity, string opLock)
        {
            Logger.Debug((string.Format("Sage.Web.Services.DataObjects.Customers.ProcessEntity({0})", entity)));

            if (entity == null)
            {
                throw new ArgumentNullException("entity", "Cannot process a Null Product Group Entity");
            }

            // The check compares exact types, so an object of a type derived from Customer is
            // rejected as well.
            if (entity.GetType() != typeof(Customer))
            {
                throw new ArgumentOutOfRangeException("entity", String.Format("Expected type Sage.Accounting.SalesLedger.Customer but got {0}", entity.GetType()));
            }

            try
            {
                Customer theEntity = (Customer)entity;
                string entityOpLock = opLock;
                if (entityOpLock == null)
                {
                    // The byte lock is turned into a string once, and every contact record below
                    // is given this same value.
                    entityOpLock = ConversionHelper.ByteArrayToString(theEntity.OpLock);
                }

                ERPData result = new ERPData(entityOpLock, ERPChangeTypeEnum.ChangeCreateUpdate);
                // The object built on the line above is replaced at once, so the record's lock and
                // change type are whatever processEntity sets.
                result = this.processEntity(theEntity, entityOpLock);

                result.DataList.Add(CHANGE_PRIMARYKEY, theEntity.SLCustomerAccount);
                result.DataList.Add(CHANGE_ACCOUNTTYPE, "Customer");
                result.DataList.Add(CHANGE_PRICINGLISTID, theEntity.CustomerAccount.PriceBandID);
                // The trading account type is turned into its name, parsed back as
                // EnumTradingAccountType and stored as an int; ProcessAccount reverses this by
                // casting that int back to the enum.
                result.DataList.Add(CHANGE_ACCOUNTINGTYPE, (int)Enum.Parse(typeof(Sage.Accounting.EnumTradingAccountType), theEntity.CustomerAccount.TradingAccountType.ToString()));
                result.DataList.Add(CHANGE_VALUEDISCOUNTGROUP, theEntity.CustomerAccount.OrderValueDiscountDbKey);
                result.DataList.Add(CHANGE_DISCOUNTGROUP, theEntity.CustomerAccount.CustomerDiscountGroupDbKey);
                result.DataList.Add(CHANGE_INVOICEDISCOUNT, theEntity.InvoiceDiscountPercent);
                result.DataList.Add(CHANGE_LINEDISCOUNT, theEntity.LineDiscountPercent);
                result.DataList.Add(CHANGE_AVAILABLECREDIT, theEntity.TradingAccount.AvailableCredit);

                // Additional fields are applied twice: once under the fixed name "Customer" and
                // once under EntityName.
                this.ProcessAdditionalFields(theEntity, result, "Customer");
                this.ProcessAdditionalFields(theEntity, result, EntityName);

                // Contacts
                CustomerContactDataWrapper wrapper = new CustomerContactDataWrapper();
                // Holds one ERPData per current contact, followed by the deletion records for this
                // customer.
                ArrayList contactList = new ArrayList();
                foreach (CustomerContact contact in theEntity.Contacts)
                {
                    // Each contact is processed with the parent's lock, and its own primary key is
                    // added to the contact record.
                    ERPData subResult = wrapper.ProcessEntity(contact, entityOpLock);
                    subResult.DataList.Add(Person.CHANGE_PRIMARYKEY, (contact).PrimaryKey.Value);
                    contactList.Add(subResult);
                }

                // Contact deletions logged since lastIdentity for this customer's key are appended
                // after the live contacts.
                ERPDataList dataList = wrapper.GetDeleted(null, lastIdentity, theEntity.PrimaryKey.Value);
                contactList.AddRange(dataList.DataList);


                result.DataList.Add(CHANGE_CONTACT, contactList);

                // Addresses
                CustDeliveryAddresses deliveryAddresses = new CustDeliveryAddresses();
                // Delivery addresses are found by querying on the customer's database key rather
                // than through the entity.
                deliveryAddresses.Query.Filters.Add(new Filter("CustomerDbKey", FilterOperator.Equals, theEntity.PrimaryKey.Value));
                deliveryAddresses.Find();

                CustomerDeliveryAddressDataWrapper deliveryAddressWrapper = new CustomerDeliveryAddressDataWrapper();

                List<ERPData> addresses = null;

                // An address list already placed by processEntity is taken out and extended, then
                // stored again under the same key by the Add further down.
                if (result.DataList.ContainsKey(CHANGE_ADDRESSES))
                {
                    addresses = result.DataList[CHANGE_ADDRESSES] as List<ERPData>;
                    // The key is removed here so the later Add of the merged list does not meet an
                    // existing entry.
                    result.DataList.Remove(CHANGE_ADDRESSES);
                }
                else
                {
                    addresses = new List<ERPData>();
                }

                for (int i = 0; i < deliveryAddresses.Count; i++)
                {
                    CustDeliveryAddress deliveryAddress = deliveryAddresses[i];
                    // Addresses are processed with an empty lock string, unlike contacts, which
                    // get the customer's lock.
                    ERPData data = deliveryAddressWrapper.ProcessEntity(deliveryAddress, String.Empty);
                    addresses.Add(data);
                }

                // Delete check
                dataList = deliveryAddressWrapper.GetDeleted(null, lastIdentity, theEntity.PrimaryKey.Value);


                addresses.AddRange(dataList.DataList);
                result.DataList.Add(CHANGE_ADDRESSES, addresses);


                Logger.Debug((string.Format("Sage.Web.Services.DataObjects.Customers.ProcessEntity complete.")));
                return result;
            }
            catch (Exception ex)
            {
                // The error is logged with its message and then rethrown to the caller.
                Logger.Error(string.Format("Error in Sage.Web.Services.DataObjects.Customers.ProcessEntity: {0}", ex.Message), ex);
                throw ex;
            }
        }

        /// <summary>
        /// Processes the incoming change object for a trader
        /// </summary>
        protected override void ProcessAccount(DataChange change, List<String> processed, Trader entity)
        {
            if (entity == null)
            {
                throw new ArgumentNullException("entity");
            }
            // As in ProcessEntity, only the exact Customer type is accepted.
            if (entity.GetType() != typeof(Customer))
            {
                throw new ArgumentOutOfRangeException("entity", "Specified Trader must be of type Sage.Accounting.SalesLedger.Customer.");
            }
            Customer cus = entity as Customer;

            // ProcessData decides for each key whether this change carries it; only keys it
            // accepts are converted and written, so absent keys leave the customer's values
            // unchanged.
            if (ProcessData(change, processed, CHANGE_PRICINGLISTID))
            {
                // Values go through Convert, so a string "3" or a boxed number both become 3; a
                // value that cannot be converted throws.
                cus.CustomerAccount.PriceBandID = Convert.ToInt64(change.ChangeList[CHANGE_PRICINGLISTID]);
            }

            if (this.ProcessData(change, processed, CHANGE_ACCOUNTINGTYPE))
            {
                // The int sent out by ProcessEntity is cast straight back to
                // EnumTradingAccountType.
                cus.CustomerAccount.TradingAccountType = (EnumTradingAccountType)Convert.ToInt32(change.ChangeList[CHANGE_ACCOUNTINGTYPE]);
            }

            if (this.ProcessData(change, processed, CHANGE_VALUEDISCOUNTGROUP))
            {
                cus.CustomerAccount.OrderValueDiscountDbKey = Convert.ToInt64(change.ChangeList[CHANGE_VALUEDISCOUNTGROUP]);
            }

            if (this.ProcessData(change, processed, CHANGE_DISCOUNTGROUP))
            {
                cus.CustomerAccount.CustomerDiscountGroupDbKey = Convert.ToInt64(change.ChangeList[CHANGE_DISCOUNTGROUP]);
            }

            if (this.ProcessData(change, processed, CHANGE_INVOICEDISCOUNT))
            {
                // Convert.ToDecimal parses strings under the current culture, so "2.5" becomes
                // 2.5m where the dot is the decimal separator.
                cus.InvoiceDiscountPercent = Convert.ToDecimal(change.ChangeList[CHANGE_INVOICEDISCOUNT]);
            }

            if (this.ProcessData(change, processed, CHANGE_LINEDISCOUNT))
            {
                cus.LineDiscountPercent = Convert.ToDecimal(change.ChangeList[CHANGE_LINEDISCOUNT]);
            }
        }

        /// <summary>
        /// Returns the trader contacts for a specified trader.
        /// </summary>
        /// <param name="trader">the trader.</param>
        /// <returns>The trader contacts.</returns>
        protected override Sage.Accounting.TradeLedger.TraderContacts GetTraderContacts(Trader trader)
        {
            if (trader == null)
            {
                throw new ArgumentNullException("trader");
            }
            if (trader.GetType() != typeof(Customer))
            {
                throw new ArgumentOutOfRangeException("trader", "Specified Trader must be of type Sage.Accounting.SalesLedger.Customer.");
            }
            Sage.Accounting.TradeLedger.TraderContacts result = null;
            Customer customer = null;

            customer = trader as Customer;

            // The customer's Contacts collection is returned as the trader contacts.
            result = customer.Contacts;

            return result;
        }

        /// <summary>
        /// Gets a string representation of the Trader's primary key.
        /// </summary>
        /// <param name="trader">the customer.</param>
        /// <returns>String</returns>
        protected override string GetTraderPrimaryKey(Trader trader)
        {
            if (trader.GetType() != typeof(Customer))
            {
                throw new ArgumentOutOfRangeException("trader", "Specified Trader must be of type Sage.Accounting.SalesLedger.Customer.");
            }
            // The key handed back is the customer's SLCustomerAccount value as a string.
            return ((Customer)trader).SLCustomerAccount.ToString();
        }
        /// <summary>
        /// Gets the customer for the change object.
        /// </summary>
        protected override Trader GetTrader(DataChange dataChange)
        {
            Customer customer = null;

            // Created yields a new customer from the factory; Updated and Deleted fetch the
            // existing one by LocalID; any other change type leaves the result null.
            if (dataChange.ChangeType == ERPTransactionActionEnum.Created)
            {
                customer = CustomerFactory.Factory.CreateNew();
            }
            else if (dataChange.ChangeType == ERPTransactionActionEnum.Updated || dataChange.ChangeType == ERPTransactionActionEnum.Deleted)
            {
                // LocalID is read as a long, so "42" becomes 42 and is passed to GetTrader(long).
                customer = (Customer)this.GetTrader(Convert.ToInt64(dataChange.LocalID));
            }

            return customer;
        }

        /// <summary>
        /// Gets the customer for the specified dbKey.
        /// </summary>
        protected override Trader GetTrader(long dbKey)
        {
            Customer customer = null;

            try
            {
                // Any exception from the fetch is wrapped under MSG_ENTITYNOTFOUND with the
                // original as inner exception; a fetch that returns null without throwing is
                // passed back as null.
                customer = CustomerFactory.Factory.Fetch((DbKey)dbKey);
            }
            catch (Exception e)
            {
                throw new Exception(MSG_ENTITYNOTFOUND, e);
            }
            return customer;
        }

        /// <summary>
        /// Handles the customer creation.
        /// </summary>
        protected override ERPTransactionResult CreateAccount(DataChange dataChange)
        {
            // Create and update share one path, so both kinds of change are handled by
            // CreateOrUpdateAccount.
            return CreateOrUpdateAccount(dataChange);
        }
        /// <summary>
        /// Handles the customer update.
        /// </summary>
        protected override ERPTransactionResult UpdateAccount(DataChange dataChange)
        {
            return CreateOrUpdateAccount(dataChange);
        }
        #endregion

        #region Virtual
        /// <summary>
        /// Function indicates if a customer exists in the Sage ERP System
        /// </summary>
        /// <param name="detailsToCheck">detailsToCheck to seek</param>
        public override bool Exists(String detailsToCheck)
        {
            //Validate Method params
            if (detailsToCheck == null || detailsToCheck == String.Empty)
            {
                // Null and empty strings are both rejected before any lookup.
                throw new ArgumentNullException("detailsToCheck");
            }

            // The reference is fetched directly, so an unknown reference yields null and false.
            if (CustomerFactory.Factory.Fetch(detailsToCheck) == null)
            {
                return false;
            }
            else
            {
                return true;
            }
        }
        #endregion


        #endregion

        #region Functions

        /// <summary>
        /// Obtains a Customer object
        /// </summary>
        /// <param name="primaryKey">primaryKey</param>
        public Customer GetCustomer(int primaryKey)
        {
            string functionString = "Sage.Web.Services.DataObjects.Customers.GetCustomer";
            Logger.Debug(string.Format("{0}({1})", functionString, primaryKey));

            //Validate Method params
            if (primaryKey < 0)
            {
                throw new ArgumentOutOfRangeException("primaryKey");
            }

            try
            {
                DbKey dbKey = new DbKey(primaryKey); ;
                Customer customer = CustomerFactory.Factory.Fetch(dbKey);
                if (customer == null)
                {
                    // Thrown inside the try, so the catch below wraps it, like any other failure,
                    // in a plain Exception carrying the message and the original as inner
                    // exception.
                    throw new CustomerNotFoundException();
                }

                Logger.Debug(string.Format("{0} complete.", functionString));
                return customer;
            }
            catch (Exception ex)
            {
                string errorString = string.Format("Exception in {0}: {1}", functionString, ex.Message);
                Logger.Error(errorString);
                throw new Exception(errorString, ex);
            }
        }

        /// <summary>
        /// Obtains a customer
        /// </summary>
        /// <param name="reference">Reference</param>
        public object GetCustomerObject(String reference)
        {
            //Validate Method params
            if (reference == null || reference == String.Empty)
            {
                throw new ArgumentNullException("reference");
            }

            // Unlike Exists, a missing customer here raises CustomerNotFoundException rather than
            // returning a flag, and the result is handed back typed as object.
            Customer cust = CustomerFactory.Factory.Fetch(reference);

            if (cust == null)
            {
                throw new CustomerNotFoundException();
            }
            return cust;
        }

        #endregion
    }
}
