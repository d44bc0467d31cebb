/*
 * Abstract base for sales order and quote data wrappers. The CHANGE_ fields are the keys under
 * which entity values are stored in an ERPData DataList. Create, Update, Delete, Exists,
 * ProcessEntity and the entity-specific properties all throw unless a subclass overrides them.
 * AddChangesToChangeList is the shared part: it lets the base class add its entries first, then
 * adds document, customer, pricing and address values from a SOPOrderReturn. The billing and
 * delivery addresses are each flattened into an eight-element string array.
 */
using System;
using System.Collections.Generic;

using System.Data.SqlClient;

using Sage.Accounting.Common;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.SOP;
using Sage.Accounting.TradeLedger;
using Sage.Common;
using Sage.ObjectStore;

using Sage.Web.Services.Framework;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// SOPOrderQuote abstract data wrapper.
    /// </summary>
    public abstract class SOPOrderQuote : OrderQuote
    {
        /// <summary>
        /// Keys into ERPData.DataList. Consumers see the string value, not the field name; for
        /// example, CHANGE_CRMDOCUMENTNO maps to "CRMDocumentNumber" and CHANGE_BILLADDRESS maps to
        /// "BillingAddress".
        /// </summary>
        public static string CHANGE_DOCUMENTSTATUS = "DocumentStatus";
        public static string CHANGE_ABSSUBTOTALDISCOUNTVALUE = "AbsSubtotalDiscountValue";
        public static string CHANGE_ALWAYSRECALCULATEORDERLINES = "AlwaysRecalculateOrderLines";
        public static string CHANGE_CASHACCTINVOICEADDRESS = "CashAcctInvoiceAddress";
        public static string CHANGE_CONTAINSNEGATIVELINES = "ContainsNegativeLines";
        public static string CHANGE_CURRENCY = "Currency";
        public static string CHANGE_CURRENCYDBKEY = "CurrencyDbKey";
        public static string CHANGE_CUSTOMER = "Customer";
        public static string CHANGE_CUSTOMERPRICEBANDID = "CustomerPriceBandID";
        public static string CHANGE_CUSTOMERDBKEY = "CustomerDbKey";
        public static string CHANGE_CUSTOMERDOCUMENTNO = "CustomerDocumentNo";
        public static string CHANGE_DOCUMENTDISCOUNTVALUE = "DocumentDiscountValue";
        public static string CHANGE_DISCOUNTORSURCHARGETYPE = "DiscountOrSurchargeType";
        public static string CHANGE_DOCUMENTDUEDATE = "DocumentDueDate";
        public static string CHANGE_ENTRYTYPE = "EntryType";
        public static string CHANGE_ISFULLYALLOCATED = "IsFullyAllocated";
        public static string CHANGE_ISFULLYDESPATCHED = "IsFullyDespatched";
        public static string CHANGE_ISPARTIALLYINVOICED = "IsPartiallyInvoiced";
        public static string CHANGE_ORDERCONVERSIONSUMMARY = "OrderConversionSummary";
        public static string CHANGE_PAYMENTBANKACCOUNT = "PaymentBankAccount";
        public static string CHANGE_PAYMENTBANKACCOUNTDBKEY = "PaymentBankAccountDbKey";
        public static string CHANGE_PAYMENTDETAILS = "PaymentDetails";
        public static string CHANGE_PAYMENTINVOICED = "PaymentInvoiced";
        public static string CHANGE_PAYMENTMETHOD = "PaymentMethod";
        public static string CHANGE_PAYMENTMETHODDBKEY = "PaymentMethodDbKey";
        public static string CHANGE_PAYMENTMETHODNAME = "PaymentMethodName";
        public static string CHANGE_PAYMENTNOMINALACCOUNTREF = "PaymentNominalAccountRef";
        public static string CHANGE_PAYMENTNOMINALCODE = "PaymentNominalCode";
        public static string CHANGE_PAYMENTNOMINALCODEDBKEY = "PaymentNominalCodeDbKey";
        public static string CHANGE_PAYMENTNOMINALCOSTCENTRE = "PaymentNominalCostCentre";
        public static string CHANGE_PAYMENTNOMINALDEPARTMENT = "PaymentNominalDepartment";
        public static string CHANGE_PAYMENTREFERENCE = "PaymentReference";
        public static string CHANGE_PAYMENTTYPE = "PaymentType";
        public static string CHANGE_PAYMENTTYPEDBKEY = "PaymentTypeDbKey";
        public static string CHANGE_PAYMENTVALUE = "PaymentValue";
        public static string CHANGE_PAYMENTWITHORDER = "PaymentWithOrder";
        public static string CHANGE_POPTOREORDERSOPLINES = "POPToReorderSOPLines";
        public static string CHANGE_PRICINGCUSTOMER = "PricingCustomer";
        public static string CHANGE_PRIORITY = "Priority";
        public static string CHANGE_PROMISEDDELIVERYDATE = "PromisedDeliveryDate";
        public static string CHANGE_READYFORINVOICEPRINT = "ReadyForInvoicePrint";
        public static string CHANGE_REPEATORDERSCHEDULE = "RepeatOrderSchedule";
        public static string CHANGE_SOPDESPATCHRECEIPTS = "SOPDespatchReceipts";
        public static string CHANGE_SOPDOCDELADDRESS = "SOPDocDelAddress";
        public static string CHANGE_SOPDOCDELADDRESSES = "SOPDocDelAddresses";
        public static string CHANGE_SOPORDERPROFITANALYSISS = "SOPOrderProfitAnalysiss";
        public static string CHANGE_SOPREPEATORDERSCHEDULE = "SOPRepeatOrderSchedule";
        public static string CHANGE_TOTALGROSSVALUEINCSETT = "TotalGrossValueIncSett";
        public static string CHANGE_TRADECOUNTERORDER = "TradeCounterOrder";
        public static string CHANGE_USEINVOICEADDRESS = "UseInvoiceAddress";
        public static string CHANGE_CRMDOCUMENTNO = "CRMDocumentNumber";
        public static string CHANGE_BILLADDRESS = "BillingAddress";
        public static string CHANGE_INVOICEADDRESSPOSTALNAME = "InvoiceAddressPostalName";
        public static string CHANGE_DELIVERYADDRESSPOSTALNAME = "DeliveryAddressPostalName";
        public static string CHANGE_DELIVERYADDRESSCONTACT = "DeliveryAddressContact";
        public static string CHANGE_DELIVERYADDRESSTELEPHONENUMBER = "DeliveryAddressTelephoneNumber";
        public static string CHANGE_DELIVERYADDRESSFAXNUMBER = "DeliveryAddressFaxNumber";
        public static string CHANGE_DELIVERYADDRESSEMAILADDRESS = "DeliveryAddressEmailAddress";


        #region Constructor
        /// <summary>
        /// Protected, so instances exist only as concrete subclasses.
        /// </summary>
        protected SOPOrderQuote()
            : base()
        {
        }
        #endregion

        #region Methods

        /// <summary>
        /// Creates an order using the information from the given change information.
        /// </summary>
        /// <param name="detailsToCreate">The information about the creation to process.</param>
        public override ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
            // Throws until overridden. SOPQuote, for example, overrides it by copying the change
            // list into an ERPData and passing that to OrderQuoteUtilities.CreateOrderQuote.
            throw new Exception("This method should be overridden.");
        }
        /// <summary>
        /// Updates an order using the information from the given change value.
        /// </summary>
        /// <param name="detailsToUpdate">Change-value containing the information about what is to be updated.</param>
        /// <returns>Results of the transaction.</returns>
        public override ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            // Like Create, this throws a plain Exception unless a subclass supplies the update.
            throw new Exception("This method should be overridden.");
        }
        /// <summary>
        /// Deletes a sales order using the information from the given change value.
        /// </summary>
        /// <param name="detailsToDelete">Change-value containing the information about what is to be deleted.</param>
        /// <returns>Results of the transaction.</returns>
        public override ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            // Throws unless overridden; a subclass decides whether deletion is supported at all.
            throw new Exception("This method should be overridden.");
        }
        /// <summary>
        /// Gets the name of the entity that should be recorded in the delete log.
        /// </summary>
        public override string DeleteLogEntityName
        {
            get
            {
                // A subclass must return the name written to the delete log; SOPQuote returns a
                // fixed string.
                throw new Exception("This property should be overridden.");
            }
        }
        /// <summary>
        /// Get the sales order collection object.
        /// </summary>
        public override Sage.ObjectStore.PersistentObjectCollection EntityCollection
        {
            get
            {
                // A subclass must return the persistent collection it queries; SOPQuote returns a
                // new SOPQuotes collection.
                throw new Exception("The property should be overridden.");
            }
        }
        /// <summary>
        /// oplock field name
        /// </summary>
        public override string FIELD_OPLOCK
        {
            get
            {
                // A subclass must name its optimistic lock field; SOPQuote returns "OpLock".
                throw new Exception("The method should be overridden.");
            }
        }
        /// <summary>
        /// Does the Entity with the given details, exist against those on the database.
        /// </summary>
        /// <param name="reference">Object containing the entity reference.</param>
        /// <returns>Does the Entity exist.</returns>
        public override bool Exists(string reference)
        {
            // Throws unless overridden; SOPQuote checks for a quote with the given document
            // number.
            throw new Exception("This method should be overridden.");
        }
        /// <summary>
        /// Get the data needed by the client to represent this entity.
        /// </summary>
        /// <param name="entity">The entity for which data is needed.</param>
        /// <param name="lastIdentity">The data that has been sent to the client.</param>
        /// <returns>A structure containing the data.</returns>
        public override ERPData ProcessEntity(object entity, string lastIdentity)
        {
            // Throws unless overridden. In SOPQuote, the override builds the ERPData and then
            // calls AddChangesToChangeList.
            throw new Exception("This method should be overriden.");
        }
        /// <summary>
        /// Adds the SOP-level values of entity to erpData.DataList. SOPQuote calls this through
        /// base after its own argument checks, then adds its CRM account entry.
        /// </summary>
        protected override void AddChangesToChangeList(Sage.Accounting.SOP.SOPOrderReturn entity, ERPData erpData, string lastIdentity)
        {
            // Used in both debug messages and in the text of the wrapped exception, so it
            // identifies this method in the logs.
            string methodName = "Sage.Web.Services.DataObjects.SOPOrderQuote.AddChangesToChangeList";

            Logger.Debug(String.Format("{0}({1}, {2})", methodName, entity, erpData));

            try
            {
                // Runs first, so the entries from the OrderQuote level are already in the list
                // before the SOP-level keys below are added.
                base.AddChangesToChangeList(entity, erpData, lastIdentity);

                erpData.DataList.Add(CHANGE_DOCUMENTSTATUS, entity.DocumentStatus);
                erpData.DataList.Add(CHANGE_ABSSUBTOTALDISCOUNTVALUE, entity.AbsSubtotalDiscountValue);
                erpData.DataList.Add(CHANGE_AREPRICESTAXINCLUSIVE, entity.ArePricesTaxInclusive);
                erpData.DataList.Add(CHANGE_CASHACCTINVOICEADDRESS, entity.CashAcctInvoiceAddress);
                erpData.DataList.Add(CHANGE_CONTAINSNEGATIVELINES, entity.ContainsNegativeLines);
                // Stores the currency as its ISO code string, not as the currency object. This
                // needs Currency and SYSCurrencyISOCode to be non-null; otherwise the failure
                // surfaces through the catch block below.
                erpData.DataList.Add(CHANGE_CURRENCY, entity.Currency.SYSCurrencyISOCode.Code);
                erpData.DataList.Add(CHANGE_CURRENCYDBKEY, entity.CurrencyDbKey);
                erpData.DataList.Add(CHANGE_CUSTOMER, entity.Customer);
                // The price band is read through the customer's account, so a customer without one
                // fails here.
                erpData.DataList.Add(CHANGE_CUSTOMERPRICEBANDID, entity.Customer.CustomerAccount.PriceBandID);
                erpData.DataList.Add(CHANGE_CUSTOMERDBKEY, entity.CustomerDbKey);
                erpData.DataList.Add(CHANGE_CUSTOMERDOCUMENTNO, entity.CustomerDocumentNo);
                erpData.DataList.Add(CHANGE_DOCUMENTDISCOUNTVALUE, entity.DocumentDiscountValue);
                erpData.DataList.Add(CHANGE_DISCOUNTORSURCHARGETYPE, entity.DiscountOrSurchargeType);
                erpData.DataList.Add(CHANGE_DOCUMENTDUEDATE, entity.DocumentDueDate);
                erpData.DataList.Add(CHANGE_ENTRYTYPE, entity.EntryType);
                erpData.DataList.Add(CHANGE_POPTOREORDERSOPLINES, entity.POPToReorderSOPLines);
                erpData.DataList.Add(CHANGE_PRICINGCUSTOMER, entity.PricingCustomer);
                erpData.DataList.Add(CHANGE_PRIORITY, entity.Priority);

                // This key may already be in the list after the base call, so it is overwritten in
                // that case instead of being added again.
                if (erpData.DataList.ContainsKey(CHANGE_PROMISEDDELIVERYDATE))
                {
                    erpData.DataList[CHANGE_PROMISEDDELIVERYDATE] = entity.PromisedDeliveryDate;
                }
                else
                {
                    erpData.DataList.Add(CHANGE_PROMISEDDELIVERYDATE, entity.PromisedDeliveryDate);
                }

                // The billing address comes from the customer's main address, not from the
                // document. The element order is fixed: AddressLine1 to AddressLine4 at indexes 0
                // to 3, then City, County, PostCode and Country at indexes 4 to 7.
                List<string> tmpbillAddtoArray = new List<string>();
                tmpbillAddtoArray.Add(entity.Customer.MainAddress.AddressLine1);
                tmpbillAddtoArray.Add(entity.Customer.MainAddress.AddressLine2);
                tmpbillAddtoArray.Add(entity.Customer.MainAddress.AddressLine3);
                tmpbillAddtoArray.Add(entity.Customer.MainAddress.AddressLine4);
                tmpbillAddtoArray.Add(entity.Customer.MainAddress.City);
                tmpbillAddtoArray.Add(entity.Customer.MainAddress.County);
                tmpbillAddtoArray.Add(entity.Customer.MainAddress.PostCode);
                tmpbillAddtoArray.Add(entity.Customer.MainAddress.Country);
                erpData.DataList.Add(CHANGE_BILLADDRESS, tmpbillAddtoArray.ToArray());

                List<string> tmpdelAddtoArray  = new List<string>();
                // The flag tested here belongs to the delivery address object. It is a separate
                // property from entity.UseInvoiceAddress, which is stored later under
                // CHANGE_USEINVOICEADDRESS.
                if (entity.SOPDocDelAddress.UseInvoiceAddress)
                {
                    // Reuses the billing list. Each ToArray call makes its own array, so both keys
                    // get separate arrays with the same eight values.
                    tmpdelAddtoArray = tmpbillAddtoArray;
                }
                else
                {
                    // Same eight-element order as the billing array, so a consumer can read either
                    // array by the same indexes.
                    tmpdelAddtoArray.Add(entity.SOPDocDelAddress.AddressLine1);
                    tmpdelAddtoArray.Add(entity.SOPDocDelAddress.AddressLine2);
                    tmpdelAddtoArray.Add(entity.SOPDocDelAddress.AddressLine3);
                    tmpdelAddtoArray.Add(entity.SOPDocDelAddress.AddressLine4);
                    tmpdelAddtoArray.Add(entity.SOPDocDelAddress.City);
                    tmpdelAddtoArray.Add(entity.SOPDocDelAddress.County);
                    tmpdelAddtoArray.Add(entity.SOPDocDelAddress.PostCode);
                    tmpdelAddtoArray.Add(entity.SOPDocDelAddress.Country);
                }
                erpData.DataList.Add(CHANGE_SOPDOCDELADDRESS, tmpdelAddtoArray.ToArray());

                // The invoice postal name is the customer's Name. The delivery postal name,
                // contact, phone, fax and email come from the delivery address object.
                erpData.DataList.Add(CHANGE_INVOICEADDRESSPOSTALNAME, entity.Customer.Name);
                erpData.DataList.Add(CHANGE_DELIVERYADDRESSPOSTALNAME, entity.SOPDocDelAddress.PostalName);
                erpData.DataList.Add(CHANGE_DELIVERYADDRESSCONTACT, entity.SOPDocDelAddress.Contact);
                erpData.DataList.Add(CHANGE_DELIVERYADDRESSTELEPHONENUMBER, entity.SOPDocDelAddress.TelephoneNo);
                erpData.DataList.Add(CHANGE_DELIVERYADDRESSFAXNUMBER, entity.SOPDocDelAddress.FaxNo);
                erpData.DataList.Add(CHANGE_DELIVERYADDRESSEMAILADDRESS, entity.SOPDocDelAddress.EmailAddress);
                // Stores the whole delivery address collection object as-is under
                // "SOPDocDelAddresses", next to the flattened single address above.
                erpData.DataList.Add(CHANGE_SOPDOCDELADDRESSES, entity.SOPDocDelAddresss);
                erpData.DataList.Add(CHANGE_TOTALGROSSVALUEINCSETT, entity.TotalGrossValueIncSett);
                erpData.DataList.Add(CHANGE_TRADECOUNTERORDER, entity.TradeCounterOrder);
                erpData.DataList.Add(CHANGE_USEINVOICEADDRESS, entity.UseInvoiceAddress);

                // Logged only when every entry has been added. Any exception skips this and goes
                // to the catch block.
                Sage.Web.Services.Framework.Logger.Debug(String.Format("{0} complete.",
                    methodName));
            }
            catch (Exception e)
            {
                // Log and rethrow the error.
                string errorString = String.Format("Exception in {0}: {1}",
                    methodName,
                    e.Message);
                // Any failure, including one inside the base call, is logged at error level. For
                // example, a null Currency would be logged as "Exception in
                // Sage.Web.Services.DataObjects.SOPOrderQuote.AddChangesToChangeList: " followed
                // by the original message.
                Logger.Error(errorString);
                // Rethrows a new Exception with the same text and the original as InnerException.
                // Entries added before the failure stay in erpData.DataList.
                throw new Exception(errorString, e);
            }
        }
        #endregion
    }
}
