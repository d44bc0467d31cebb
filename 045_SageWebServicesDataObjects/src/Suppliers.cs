/*
 * Adapts purchase-ledger suppliers to the shared Traders processing by supplying the supplier
 * collection, the delete-log entity name, the op-lock field name and a purchase ledger that is
 * fetched once and then cached. Incoming DataChange records are resolved to suppliers: a create
 * builds a new one and an update fetches one by its LocalID. Creates and updates both go through
 * the inherited CreateOrUpdateAccount. Outgoing, ProcessEntity turns a supplier into ERPData that
 * carries its account key, account type, a price band key and a list of its live and deleted
 * contacts.
 */
namespace Sage.Web.Services.DataObjects
{
  using System;
  using System.Collections;
  using System.Collections.Generic;
  using Sage.Common.Data;
  using Sage.ObjectStore;
  using Sage.Accounting.TradeLedger;
  using Sage.Accounting.PurchaseLedger;

  using Sage.Web.Services.Framework;

  using SupplierBO = Sage.Accounting.PurchaseLedger.Supplier;

  using Sage.Accounting.Integration.CRM;
  #region Suppliers

  public class Suppliers : Traders
  {
    #region Constants

    /// <summary>
    /// Keys written into ERPData.DataList; CHANGE_CONTACT holds the contact list that ProcessEntity
    /// builds.
    /// </summary>
    public static string CHANGE_INVOICEDISCOUNT = "InvoiceDiscount";
    public static string CHANGE_LINEDISCOUNT = "LineDiscount";
    public static string CHANGE_VALUEDISCOUNTGROUP = "ValueDiscountGroup";
    public static string CHANGE_DISCOUNTGROUP = "DiscountGroup";
    public static string CHANGE_CONTACT = "Contact";

    #endregion Constants

    #region Fields

    /// <summary>
    /// Stays null until GetTradeLedger first runs, then holds that fetched ledger for the life of
    /// this instance.
    /// </summary>
    private PurchaseLedger _purchaseLedger;

    #endregion Fields

    /// <summary>
    /// Returns the entity name used to obtain the delete log.
    /// </summary>
    public override string DeleteLogEntityName
    {
      get { return DeleteLog.DELMSG_SUPPLIERACCOUNT; }
    }

    public override PersistentObjectCollection EntityCollection
    {
      get { return Sage.Accounting.PurchaseLedger.SuppliersFactory.Factory.CreateNew(); }
    }

    public override string FIELD_OPLOCK
    {
      get { return "OpLock"; }
    }

    /// <summary>
    /// Gets the purchase ledger, fetching it on first use.
    /// </summary>
    protected override TradeLedger GetTradeLedger()
    {
      Logger.GetLogger().Debug(string.Format("()"));
      // The factory fetch runs only on the first call; every later call returns the same cached
      // ledger.
      if (_purchaseLedger == null)
      {
        _purchaseLedger = PurchaseLedgerFactory.Factory.Fetch();
      }
      Logger.GetLogger().Debug(string.Format("Complete"));
      return _purchaseLedger;
    }

    /// <summary>
    /// Determines whether an account exists in the Purchase ledger.
    /// </summary>
    /// <param name="accountRef">account reference to test against</param>
    /// <returns>true if the trader account exists, otherwise false</returns>
    protected override bool IsExistingAccount(string accountRef)
    {
      Logger.GetLogger().Debug(string.Format("({0})", accountRef));
      // An empty reference is rejected the same way as null, with ArgumentNullException.
      if (string.IsNullOrEmpty(accountRef))
      {
        throw new ArgumentNullException("accountRef");
      }
      bool returnValue = false;
      SupplierBO supplierBO = null;
      // Existence rests only on whether the factory returns a supplier: null gives false and any
      // object gives true.
      supplierBO = Sage.Accounting.PurchaseLedger.SupplierFactory.Factory.Fetch(accountRef);
      if (supplierBO == null)
      {
        returnValue = false;
      }
      else
      {
        returnValue = true;
      }
      Logger.GetLogger().Debug(string.Format("Complete"));
      return returnValue;
    }

    /// <summary>
    /// Provides the extended processing logic for a supplier.
    /// A supplier has no specific extended processing requirements and nor does any extended data
    /// need adding to the change data
    /// </summary>
    /// <param name="change">DataChange object representing the change data</param>
    /// <param name="processed">A collection containing the serialized Lock properties of objects that
    /// have been processed.</param>
    /// <param name="entity">The supplier being processed</param>
    protected override void ProcessAccount(DataChange change, List<string> processed, Trader entity)
    {
      if (entity == null)
      {
        throw new ArgumentNullException("entity");
      }
      // This is an exact type comparison, so a subclass of Supplier is rejected as well as any
      // other Trader.
      if (entity.GetType() != typeof(SupplierBO))
      {
        throw new ArgumentOutOfRangeException("entity", "Specified Trader must be of type Sage.Accounting.PurchaseLedger.Supplier.");
      }
    }

    protected override Sage.Accounting.TradeLedger.TraderContacts GetTraderContacts(Trader trader)
    {
      if (trader == null)
      {
        throw new ArgumentNullException("trader");
      }
      if (trader.GetType() != typeof(SupplierBO))
      {
        throw new ArgumentOutOfRangeException("trader", "Specified Trader must be of type Sage.Accounting.PurchaseLedger.Supplier.");
      }
      Sage.Accounting.TradeLedger.TraderContacts returnValue = null;
      Supplier supplier;
      supplier = trader as Supplier;
      // Returns the supplier's own contact collection rather than a copy built here.
      returnValue = supplier.Contacts;
      return returnValue;
    }

    protected override string GetTraderPrimaryKey(Trader trader)
    {
      // Uses the same exact-type rule; the key is the supplier's PLSupplierAccount converted to
      // text.
      if (trader.GetType() != typeof(SupplierBO))
      {
        throw new ArgumentOutOfRangeException("trader", "Specified Trader must be of type Sage.Accounting.PurchaseLedger.Supplier.");
      }
      return (((SupplierBO)trader).PLSupplierAccount).ToString();
    }

    protected override Trader GetTrader(DataChange dataChange)
    {
      SupplierBO retVal = null;
      // Created gives a new unsaved supplier, Updated fetches by LocalID, and any other change
      // type returns null. A LocalID that is not numeric makes Convert.ToInt64 throw.
      if (dataChange.ChangeType == ERPTransactionActionEnum.Created)
      {
        retVal = SupplierFactory.Factory.CreateNew();
      }
      else if (dataChange.ChangeType == ERPTransactionActionEnum.Updated || dataChange.ChangeType == ERPTransactionActionEnum.Updated)
      {
        retVal = (SupplierBO)GetTrader(Convert.ToInt64(dataChange.LocalID));
      }
      return retVal;
    }

    protected override Trader GetTrader(long dbKey)
    {
      SupplierBO retVal = null;
      try
      {
        // Any exception from the fetch is wrapped in an Exception with MSG_ENTITYNOTFOUND, keeping
        // the original as the inner exception.
        retVal = SupplierFactory.Factory.Fetch(dbKey);
      }
      catch (Exception ex)
      {
        throw new Exception(MSG_ENTITYNOTFOUND, ex);
      }
      return retVal;
    }

    protected override ERPTransactionResult CreateAccount(DataChange dataChange)
    {
      // Creation and update share one path, so a change to CreateOrUpdateAccount affects both.
      return this.CreateOrUpdateAccount(dataChange);
    }

    protected override ERPTransactionResult UpdateAccount(DataChange dataChange)
    {
      return this.CreateOrUpdateAccount(dataChange);
    }

    /// <summary>
    /// Processes the entity.
    /// </summary>
    public override ERPData ProcessEntity(object entity, string lastIdentity)
    {
      Sage.Web.Services.Framework.Logger.Debug(string.Format("Sage.Web.Services.DataObjects.Suppliers.ProcessEntity({0})", entity));
      if (entity == null)
      {
        throw new ArgumentNullException("entity", "Cannot process a Null Product Group Entity");
      }
      // An exact type match is required, as in the other overrides.
      if (entity.GetType() != typeof(Sage.Accounting.PurchaseLedger.Supplier))
      {
        throw new ArgumentOutOfRangeException("entity", string.Format("Expected type Sage.Accounting.PurchaseLedger.Supplier but got {0}", entity.GetType()));
      }

      try
      {
        Sage.Accounting.PurchaseLedger.Supplier supplier = entity as Sage.Accounting.PurchaseLedger.Supplier;

        // The serialized op-lock identifies this ERPData and is also passed to each contact's
        // wrapper below.
        string serializedLock = Sage.Web.Services.Framework.ConversionHelper.ByteArrayToString(supplier.OpLock);

        ERPData dataObject = new ERPData(serializedLock, ERPChangeTypeEnum.ChangeCreateUpdate);
        // The base processEntity supplies the data object, and the supplier-specific keys below
        // are added to it.
        dataObject = this.processEntity(supplier, serializedLock);
        dataObject.DataList.Add(CHANGE_PRIMARYKEY, supplier.PLSupplierAccount);
        dataObject.DataList.Add(CHANGE_ACCOUNTTYPE, "Supplier");
        PriceBands priceBands = new PriceBands();
        // The pricing list id is whatever key GetAnyPriceBandPrimaryKey returns; nothing from this
        // supplier is passed in to choose it.
        object priceBandPrimaryKey = priceBands.GetAnyPriceBandPrimaryKey();
        dataObject.DataList.Add(CHANGE_PRICINGLISTID, priceBandPrimaryKey);

        // We have an entity to process - process the details.
        SupplierContactDataWrapper supplierDataWrapper = new SupplierContactDataWrapper();
        ArrayList contacts = new ArrayList();
        // Each live contact is converted with the supplier's lock and tagged with the contact's
        // own primary key under Person.CHANGE_PRIMARYKEY.
        foreach (SupplierContact supplierContact in supplier.Contacts)
        {
          ERPData wrapperData = supplierDataWrapper.ProcessEntity(supplierContact, serializedLock);
          wrapperData.DataList.Add(Person.CHANGE_PRIMARYKEY, supplierContact.PrimaryKey.Value);

          contacts.Add(wrapperData);
        }

        // Deleted contacts reported for this supplier's key and lastIdentity are added after the
        // live ones, so one list under CHANGE_CONTACT holds both kinds.
        ERPDataList deletedContactData = supplierDataWrapper.GetDeleted(null, lastIdentity, supplier.PrimaryKey.Value);
        contacts.AddRange(deletedContactData.DataList);

        dataObject.DataList.Add(CHANGE_CONTACT, contacts);

        Sage.Web.Services.Framework.Logger.Debug("Sage.Web.Services.DataObjects.Suppliers.ProcessEntity complete.");
        return dataObject;
      }
      catch (Exception ex)
      {
        // Logs the message and the exception before rethrowing it to the caller.
        Sage.Web.Services.Framework.Logger.Error(string.Format("Error in Sage.Web.Services.DataObjects.Suppliers.ProcessEntity: {0}", ex.Message), ex);
        throw ex;
      }
    }
  }

  #endregion Suppliers
}
