using System;

using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework.Data;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.BusinessLogic
{
    /// <summary>
    /// The price service is only a wrapper around PriceServiceUtilities. Its standard entity
    /// operations either throw or pass through.
    /// </summary>
    public class PriceServiceEntity : Entity
    {

        /// <summary>
        /// With no wrapper, any base-class method that needs DataAccessor gets null. Only the price
        /// methods below work.
        /// </summary>
        override  protected Sage.Web.Services.DataObjects.CyraliaDataWrapper DataAccessor
        {
            get { return null; }
        }


        /// <summary>
        /// This override only passes through, so it depends on the null DataAccessor above.
        /// </summary>
        public override Framework.ERPData GetInformation(string reference)
        {
            return base.GetInformation(reference);
        }

        /// <summary>
        /// Retrieves the Price information for use in the order diary
        /// </summary>
        /// <param name="priceInformation"></param>
        /// <returns></returns>
        public Framework.ERPData GetInformation(Framework.ERPData priceInformation, Framework.ERPData erpData)
        {
            // The request names the customer by account number and the item by code; erpData holds
            // the quantity and is priced in place, in the item's stock unit and the customer's currency.
            Sage.Accounting.SalesLedger.Customer customer = (Sage.Accounting.SalesLedger.Customer)new Customer().GetInformationAsObject(priceInformation.GetString("CustomerAccountNumber")).DataList[PriceServiceUtilities.FIELD_CUSTOMER];
            ERPData stockItem = (ERPData)new StockItem().GetInformationAsObject(priceInformation.GetString("StockItemCode")).DataList[PriceServiceUtilities.FIELD_STOCKITEM];
            erpData.DataList[PriceServiceUtilities.FIELD_ISPROSPECTACCOUNT] = false;
            erpData.DataList[PriceServiceUtilities.FIELD_ACCOUNTID] = (int)customer.PrimaryKey.GetInt64();
            erpData.DataList[PriceServiceUtilities.FIELD_PRODUCTID] = stockItem.GetString(Sage.Web.Services.DataObjects.StockItem.CHANGE_PRIMARYKEY);
            erpData.DataList[PriceServiceUtilities.FIELD_UOMID] = stockItem.GetString(Sage.Web.Services.DataObjects.StockItem.CHANGE_STOCKUNITOFMEASURE);
            erpData.DataList[PriceServiceUtilities.FIELD_CURRENCY] = customer.CustomerAccount.Currency.CurrencyISOCode.Code;
            erpData.DataList[PriceServiceUtilities.FIELD_DONOTREPRICE] = false;
            erpData.DataList[PriceServiceUtilities.FIELD_QUOTEDPRICE] = 0m;
            CheckPrice(erpData);
            // Pricing writes the discount percentage as DiscountRate; the price service reads it as DiscountPercent.
            erpData.DataList[PriceServiceUtilities.FIELD_DISCOUNTPERCENT] = erpData.DataList[PriceServiceUtilities.FIELD_DISCOUNTRATE];
            return erpData;
        }
#region Non Entity Methods
        /// <summary>
        /// Price changes are never polled, so this throws if it is part of a synchronisation run.
        /// </summary>
        public override Sage.Web.Services.Framework.ERPDataList GetChanges(Sage.Web.Services.DataObjects.CyraliaApplication application, string lastIdentity)
        {
            throw new Exception("The method or operation is not implemented.");
        }
        /// <summary>
        /// A public implementation of the entity name.
        /// </summary>
        override public string Name
        {
            get
            {
                throw new Exception("The method or operation is not implemented.");
            }
        }
        /// <summary>
        /// Create a new entity in ERP system.
        /// </summary>
        /// <param name="detailsToCreate">The details to create the entity.</param>
        /// <param name="foreignID">The foreign ID for the entity.</param>
        /// <returns>An ERPTransactionResult.</returns>
        override public ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
            // The exception message names the entity, so logs show that writes to prices were
            // refused on purpose.
            throw new Exception("The PriceServiceEntity cannot be created.");
        }
        /// <summary>
        /// Update an existing entity in ERP system.
        /// </summary>
        /// <param name="detailsToUpdate">The details to update the entity.</param>
        /// <returns>An ERPTransactionResult.</returns>
        override public ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            throw new Exception("The PriceServiceEntity cannot be updated.");
        }
        /// <summary>
        /// Delete an existing entity.
        /// </summary>
        /// <param name="detailsToDelete">The details to delete the entity.</param>
        /// <returns>An ERPTransactionResult</returns>
        override public ERPTransactionResult Delete(DataChange detailsToDelete)
        {
            throw new Exception("The PriceServiceEntity cannot be deleted.");
        }
        /// <summary>
        /// Loops through all the responses to requests in the transaction batch.
        /// <para>If all have failed, throw an exception.</para>
        /// <para>If some have failed, log them.</para>
        /// </summary>
        /// <param name="changeList">A transaction list.</param>
        public override ERPTransactionResult[] ExecuteTransactions(TransactionList changeList)
        {
            // The base-class batch handling is used unchanged.
            return base.ExecuteTransactions(changeList);
        }

        /// <summary>
        /// Create Remote entities.
        /// </summary>
        override public void CreateEntities()
        {
            // Remote price entities cannot be created.
            throw new Exception("The method or operation is not implemented.");
        }


        #region Price

        /// <summary>
        /// CheckPrice
        /// Retrieves the date of the last price on the date given for the given account,
        /// stock item and quantity.
        /// </summary>
        /// <param name="data">Price details.</param>
        public ERPData CheckPrice(ERPData data)
        {
            // This full name is used as the prefix on every log line and in the wrapped exception
            // message.
            string _name = "Sage.Web.Services.BusinessLogic.PriceServiceEntity.CheckPrice";
            // The input data is written to the debug log as-is.
            Logger.Debug(string.Format("{0}({1})", _name, data));

            ERPData dataList;

            try
            {
                // A new PriceServiceUtilities is created on each call. No state is kept between
                // price checks.
                dataList = new PriceServiceUtilities().CheckPrice(data);

                Logger.Debug(string.Format("{0} complete.", _name));
                return dataList;
            }
            catch (Exception e)
            {
                string message = string.Format("Exception in {0}: {1}", _name, e.Message);
                Logger.Error(message);
                // The error is re-thrown as a plain Exception with the method name in the message.
                // The original stays as the inner exception.
                throw new Exception(message, e);
            }
        }
        /// <summary>
        /// GetPricingDetails
        /// Retrieves the data for a price for a given account
        /// </summary>
        /// <param name="data">Pricing Detail.</param>
        public ERPData GetPricingDetails(ERPData data)
        {
            // This shares its logging name with the OrderDetail overload, so the two cannot be
            // told apart in the logs.
            string _name = "Sage.Web.Services.BusinessLogic.PriceServiceEntity.GetPricingDetails";
            Logger.Debug(string.Format("{0}({1})", _name, data));

            ERPData dataList;

            try
            {
                // This overload takes and returns ERPData. The overload below works on the
                // sales-order types.
                dataList = new PriceServiceUtilities().GetPricingDetails(data);

                Logger.Debug(string.Format("{0} complete.", _name));
                return dataList;
            }
            catch (Exception e)
            {
                string message = string.Format("Exception in {0}: {1}", _name, e.Message);
                Logger.Error(message);
                throw new Exception(message, e);
            }
        }

        /// <summary>
        /// GetPricingDetails
        /// Retrieves the data for a price for a given account.
        /// Called from the Sales Order Integration.
        /// </summary>
        /// <param name="orderDetail">Pricing Detail.</param>
        public PricingDetail GetPricingDetails(OrderDetail orderDetail)
        {
            // Same logging name as the ERPData overload above.
            string _name = "Sage.Web.Services.BusinessLogic.PriceServiceEntity.GetPricingDetails";
            Logger.Debug(string.Format("{0}({1})", _name, orderDetail));

            // The null start value is never returned, because the method either returns the result
            // or throws.
            PricingDetail pricingDetail = null;

            try
            {
                // This overload is the one called from the Sales Order Integration.
                pricingDetail = new PriceServiceUtilities().GetPricingDetails(orderDetail);

                Logger.Debug(string.Format("{0} complete.", _name));
                return pricingDetail;
            }
            catch (Exception e)
            {
                string message = string.Format("Exception in {0}: {1}", _name, e.Message);
                Logger.Error(message);
                // Failures are wrapped the same way as in CheckPrice, keeping the original as the
                // inner exception.
                throw new Exception(message, e);
            }
        }

        #endregion
#endregion Non Entity Methods
    }
}
