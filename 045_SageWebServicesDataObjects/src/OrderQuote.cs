/*
 * Flattens a sales order or quote (SOPOrderReturn) into an ERPData change record for the CRM side.
 * The CHANGE_ constants are the string keys under which each value is stored. Derived wrappers
 * create the ERPData and pass it to AddChangesToChangeList. That method copies the header fields,
 * then turns every order line into its own ERPData through a SOPOrderQuoteLine helper, appends
 * deleted-line records taken from the delete log since lastIdentity, and adds a summed line-item
 * discount. The object-typed ProcessEntity only throws, so each concrete wrapper has to override
 * it; purchase orders are not handled.
 */
using System.Collections.Generic;
using Sage.Accounting.Integration.CRM;
using Sage.Accounting.SOP;
using Sage.Common.Data;
using Sage.ObjectStore;
using Sage.Web.Services.Framework;
using Sage.Accounting.POP;
using Sage.Accounting;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// Abstract, so only derived wrappers are used; they share the key constants and the
    /// header-and-lines flattening in AddChangesToChangeList.
    /// </summary>
    public abstract class OrderQuote : CyraliaDataWrapper
    {

        #region Constants

        //Required details for the order/quote change
        public static string CHANGE_PRIMARYKEY = "PrimaryKey";

        public static string CHANGE_ANALYSISCODE1 = "AnalysisCode1";
        public static string CHANGE_ANALYSISCODE2 = "AnalysisCode2";
        public static string CHANGE_ANALYSISCODE3 = "AnalysisCode3";
        public static string CHANGE_ANALYSISCODE4 = "AnalysisCode4";
        public static string CHANGE_ANALYSISCODE5 = "AnalysisCode5";
        public static string CHANGE_ANALYSISCODE6 = "AnalysisCode6";
        public static string CHANGE_AREPRICESTAXINCLUSIVE = "ArePricesTaxInclusive";
        public static string CHANGE_BOMDETAILSONDESPATCHNOTE = "BOMDetailsOnDespatchNote";
        public static string CHANGE_CORESUBTOTALGOODSVALUE = "CoreSubtotalGoodsValue";
        public static string CHANGE_CORETOTALGROSSVALUE = "CoreTotalGrossValue";
        public static string CHANGE_DOCUMENTCREATEDBY = "DocumentCreatedBy";
        public static string CHANGE_DOCUMENTDATE = "DocumentDate";
        public static string CHANGE_DOCUMENTDISCOUNTPERCENT = "DocumentDiscountPercent";
        public static string CHANGE_DOCUMENTDISCOUNTPERCENTVALUE = "DocumentDiscountPercentValue";
        public static string CHANGE_DOCUMENTNO = "DocumentNo";
        public static string CHANGE_DOCUMENTPRINTSTATUS = "DocumentPrintStatus";
        public static string CHANGE_DOCUMENTPRINTSTATUSDBKEY = "DocumentPrintStatusDbKey";
        public static string CHANGE_DOCUMENTTYPE = "DocumentType";
        public static string CHANGE_DOCUMENTTYPEDBKEY = "DocumentTypeDbKey";
        public static string CHANGE_EXCHANGERATE = "ExchangeRate";
        public static string CHANGE_EXTERNALREFERENCE = "ExternalReference";
        public static string CHANGE_HASCANCELLEDLINES = "HasCancelledLines";
        public static string CHANGE_INTRASTATSTATUS = "IntrastatStatus";
        public static string CHANGE_ISAMENDABLE = "IsAmendable";
        public static string CHANGE_ISCOMPLETE = "IsComplete";
        public static string CHANGE_ISFULLYINVOICED = "IsFullyInvoiced";
        public static string CHANGE_ISNEWORDER = "IsNewOrder";
        public static string CHANGE_LINES = "Lines";
        public static string CHANGE_ORDERITEMS = "orderitems"; //The CRM Entity
        public static string CHANGE_QUOTEITEMS = "quoteitems"; //The CRM Entity
        public static string CHANGE_ORIGINALGROSSVALUE = "OriginalGrossValue";
        /// <summary>
        /// The key sent to the receiver is "PromisedDeliveryDate", while the value stored under it
        /// is the entity's RequestedDeliveryDate, so any consumer must look up the key string and
        /// not the constant's name.
        /// </summary>
        public static string CHANGE_REQUESTEDDELIVERYDATE = "PromisedDeliveryDate";
        public static string CHANGE_SEQUENCENUMBER = "SequenceNumber";
        public static string CHANGE_SETTLEMENTDISCOUNTDAYS = "SettlementDiscountDays";
        public static string CHANGE_SETTLEMENTDISCPERCENT = "SettlementDiscPercent";
        public static string CHANGE_SOURCEDOCUMENTNO = "SourceDocumentNo";
        public static string CHANGE_SOURCETYPE = "SourceType";
        public static string CHANGE_SOURCETYPEDBKEY = "SourceTypeDbKey";
        public static string CHANGE_SUBTOTALCHARGESNETVALUE = "SubtotalChargesNetValue";
        public static string CHANGE_SUBTOTALCHARGESTAXVALUE = "SubtotalChargesTaxValue";
        public static string CHANGE_SUBTOTALDISCOUNTVALUE = "SubtotalDiscountValue";
        public static string CHANGE_SUBTOTALGOODSVALUE = "SubtotalGoodsValue";
        public static string CHANGE_TAXONLYDOCUMENT = "TaxOnlyDocument";
        public static string CHANGE_TAXSUMMARY = "TaxSummary";
        public static string CHANGE_TEMPDOCUMENTNO = "TempDocumentNo";
        public static string CHANGE_TOTALGROSSVALUE = "TotalGrossValue";
        public static string CHANGE_TOTALNETVALUE = "TotalNetValue";
        public static string CHANGE_TOTALTAXVALUE = "TotalTaxValue";
        public static string CHANGE_WAREHOUSE = "Warehouse";
        public static string CHANGE_WAREHOUSEDBKEY = "WarehouseDbKey";
        public static string CHANGE_TOTALLINEITEMDISCOUNT = "TotalLineItemDiscount";

        #endregion Constants

        #region PublicMethods

        //Overriden from base member
        public override ERPData ProcessEntity(object entity, string lastIdentity)
        {
            // Reached when a derived class does not override ProcessEntity; every change read
            // through this wrapper then fails with this exception.
            throw new System.Exception("This method should be overriden.");
        }

        /// <summary>
        /// An overload, not an override: it is chosen only when the argument's static type is
        /// POPOrderReturn, and it always throws.
        /// </summary>
        protected ERPData ProcessEntity(POPOrderReturn entity, string token)
        {
            throw new System.Exception("POPOrders not implemented.");
        }

        #endregion PublicMethods

        #region ProtectedMethods
        ///<summary>
        ///Adds the changes to the changelist including the persistentobjectcollection (in Lines) that is a collection of data changes.
        ///</summary>
        ///<param name="entity">An instance of a SOPOrderReturn (as in the Order.cs and Quote.cs are different instances of this object).</param>
        ///<param name="erpData">An instance of an ERPData that is associated to a single change.</param>
        ///<param name="lastIdentity">Not necessary when the object is created.</param>
        ///<exception cref="ArgumentNullException">The entity has not been created.</exception>
        protected virtual void AddChangesToChangeList(SOPOrderReturn entity, ERPData erpData, string lastIdentity)
        {
            // Logs the entity and record through their ToString output before any validation, so
            // null arguments are logged too.
            Logger.Debug(string.Format("Sage.Web.Services.DataObjects.OrderQuote.AddChangesToChangeList({0}, {1})", entity, erpData));
            if (entity == null)
            {
                throw new System.ArgumentNullException("entity", "Cannot process a Null SOPOrderReturn.");
            }
            if (erpData == null)
            {
                throw new System.ArgumentNullException("erpData", "Cannot process a Null ERPData.");
            }
            // Only null is rejected here; an empty string passes through unchanged to the
            // delete-log query further down.
            if (lastIdentity == null)
            {
                throw new System.ArgumentNullException("lastIdentity", "Cannot process a Null lastIdentity.");
            }
            // Collects the live line records first and the deleted-line records after them, and is
            // stored as one nested list under the Lines key.
            List<ERPData> lines = new List<ERPData>();
            ERPData lineData = null;
            //Quote and Order SOPOrderReturn lines are of type SOPOrderQuoteLine. Both deletion log handling is the same for both order and quote. 
            SOPOrderQuoteLine lineHelper = new SOPOrderQuoteLine();
            // Running sum of each line's unit discount multiplied by its quantity, published under
            // TotalLineItemDiscount once the loop ends.
            decimal totalLineItemDiscount = 0.00m;
            // Any failure while reading the entity or its lines is logged here and then thrown
            // again, so the caller never gets a half-filled record reported as success.
            try
            {
                erpData.DataList.Add(OrderQuote.CHANGE_ANALYSISCODE1, entity.AnalysisCode1);
                erpData.DataList.Add(OrderQuote.CHANGE_ANALYSISCODE2, entity.AnalysisCode2);
                erpData.DataList.Add(OrderQuote.CHANGE_ANALYSISCODE3, entity.AnalysisCode3);
                erpData.DataList.Add(OrderQuote.CHANGE_ANALYSISCODE4, entity.AnalysisCode4);
                erpData.DataList.Add(OrderQuote.CHANGE_ANALYSISCODE5, entity.AnalysisCode5);
                erpData.DataList.Add(OrderQuote.CHANGE_ANALYSISCODE6, entity.AnalysisCode6);
                erpData.DataList.Add(OrderQuote.CHANGE_CORESUBTOTALGOODSVALUE, entity.CoreSubtotalGoodsValue);
                erpData.DataList.Add(OrderQuote.CHANGE_CORETOTALGROSSVALUE, entity.CoreTotalGrossValue);
                erpData.DataList.Add(OrderQuote.CHANGE_DOCUMENTCREATEDBY, entity.DocumentCreatedBy);
                erpData.DataList.Add(OrderQuote.CHANGE_DOCUMENTDATE, entity.DocumentDate);
                erpData.DataList.Add(OrderQuote.CHANGE_DOCUMENTDISCOUNTPERCENT, entity.DocumentDiscountPercent);
                erpData.DataList.Add(OrderQuote.CHANGE_DOCUMENTDISCOUNTPERCENTVALUE, entity.DocumentDiscountPercentValue);
                erpData.DataList.Add(OrderQuote.CHANGE_DOCUMENTNO, entity.DocumentNo);
                erpData.DataList.Add(OrderQuote.CHANGE_DOCUMENTPRINTSTATUS, entity.DocumentPrintStatus);
                erpData.DataList.Add(OrderQuote.CHANGE_DOCUMENTPRINTSTATUSDBKEY, entity.DocumentPrintStatusDbKey);
                erpData.DataList.Add(OrderQuote.CHANGE_DOCUMENTTYPE, entity.DocumentType);
                erpData.DataList.Add(OrderQuote.CHANGE_DOCUMENTTYPEDBKEY, entity.DocumentTypeDbKey);
                erpData.DataList.Add(OrderQuote.CHANGE_EXCHANGERATE, entity.ExchangeRate);
                erpData.DataList.Add(OrderQuote.CHANGE_EXTERNALREFERENCE, entity.ExternalReference);
                erpData.DataList.Add(OrderQuote.CHANGE_ISAMENDABLE, entity.IsAmendable);
                erpData.DataList.Add(OrderQuote.CHANGE_ISCOMPLETE, entity.IsComplete);
                erpData.DataList.Add(OrderQuote.CHANGE_ORIGINALGROSSVALUE, entity.OriginalGrossValue);
                // The primary key is stored as its string form, while every other header value
                // keeps its own type; a missing PrimaryKey fails here and ends in the catch below.
                erpData.DataList.Add(OrderQuote.CHANGE_PRIMARYKEY, entity.PrimaryKey.Value.ToString());
                erpData.DataList.Add(OrderQuote.CHANGE_REQUESTEDDELIVERYDATE, entity.RequestedDeliveryDate);
                erpData.DataList.Add(OrderQuote.CHANGE_SEQUENCENUMBER, entity.SequenceNumber);
                erpData.DataList.Add(OrderQuote.CHANGE_SETTLEMENTDISCOUNTDAYS, entity.SettlementDiscountDays);
                erpData.DataList.Add(OrderQuote.CHANGE_SETTLEMENTDISCPERCENT, entity.SettlementDiscPercent);
                erpData.DataList.Add(OrderQuote.CHANGE_SOURCEDOCUMENTNO, entity.SourceDocumentNo);
                erpData.DataList.Add(OrderQuote.CHANGE_SOURCETYPE, entity.SourceType);
                erpData.DataList.Add(OrderQuote.CHANGE_SOURCETYPEDBKEY, entity.SourceTypeDbKey);
                erpData.DataList.Add(OrderQuote.CHANGE_SUBTOTALCHARGESNETVALUE, entity.SubtotalChargesNetValue);
                erpData.DataList.Add(OrderQuote.CHANGE_SUBTOTALCHARGESTAXVALUE, entity.SubtotalChargesTaxValue);
                erpData.DataList.Add(OrderQuote.CHANGE_SUBTOTALDISCOUNTVALUE, entity.SubtotalDiscountValue);
                erpData.DataList.Add(OrderQuote.CHANGE_SUBTOTALGOODSVALUE, entity.SubtotalGoodsValue);
                erpData.DataList.Add(OrderQuote.CHANGE_TAXONLYDOCUMENT, entity.TaxOnlyDocument);
                erpData.DataList.Add(OrderQuote.CHANGE_TAXSUMMARY, entity.TaxSummary);
                erpData.DataList.Add(OrderQuote.CHANGE_TEMPDOCUMENTNO, entity.TempDocumentNo);
                erpData.DataList.Add(OrderQuote.CHANGE_TOTALGROSSVALUE, entity.TotalGrossValue);
                erpData.DataList.Add(OrderQuote.CHANGE_TOTALNETVALUE, entity.TotalNetValue);
                erpData.DataList.Add(OrderQuote.CHANGE_TOTALTAXVALUE, entity.TotalTaxValue);
                erpData.DataList.Add(OrderQuote.CHANGE_WAREHOUSE, entity.Warehouse);
                erpData.DataList.Add(OrderQuote.CHANGE_WAREHOUSEDBKEY, entity.WarehouseDbKey);
                //Since the EntityCollection on the line is the IPersistentObjectCollection of OrderLine|QuoteLine we will not be able to process the events declared in SOPorderreturnline
                //Process the child (WORK ITEMS Line) entities. eg. For a quote or an order these are orderline/quoteline items.
                foreach (SOPOrderReturnLine line in entity.Lines)
                {
                    // Each line is processed with an empty lastIdentity, because the identity is
                    // only used for the deleted-line query made after the loop.
                    lineData = lineHelper.ProcessEntity(line, string.Empty);
                    lines.Add(lineData);
                    // For example, lines with unit discount 2.50 × quantity 4 and 1.00 × 3 give
                    // 10.00 + 3.00 = 13.00. Deleted lines add nothing to this sum.
                    totalLineItemDiscount = totalLineItemDiscount + (line.UnitDiscountValue * line.LineQuantity);
                }
                
                // Deleted lines are looked up by the sync token and this document's primary key,
                // so only removals from this order or quote since lastIdentity are added.
                lines.AddRange(lineHelper.GetDeleted(lastIdentity, entity.PrimaryKey.Value).DataList);
                // Added after the loop so that the list already holds both the live and the
                // deleted line records.
                erpData.DataList.Add(OrderQuote.CHANGE_LINES, lines);
                erpData.DataList.Add(OrderQuote.CHANGE_TOTALLINEITEMDISCOUNT, totalLineItemDiscount);
                Logger.Debug("Sage.Web.Services.DataObjects.OrderQuote.AddChangesToChangeList complete.");
            }
            catch (System.Exception ex)
            {
                Logger.Error(string.Format("Error in Sage.Web.Services.DataObjects.OrderQuote.AddChangesToChangeList: {0}", ex.Message), ex);
                // The original exception object is thrown again after logging, so callers see the
                // same exception type and message.
                throw ex;
            }
        }
        #endregion
    }
}
