/*
 * Builds a CRM pricing line from an ERPData record by mapping named values onto
 * PricingDetailLineItem properties. The nullable repricing flag is turned into a short status
 * code. Line types are translated through PricingConverter, and any failure is logged and rethrown
 * with the method name prefixed.
 */
using System;
using System.ComponentModel;
using System.Text;
using System.Data;
using Sage.Web.Services.Framework;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework.Data;
using LineType = Sage.Accounting.OrderProcessing.LineTypeEnum;

namespace GalleLix
{
    public class PricingDetailLineItemConverter
    {
        public PricingDetailLineItem ConvertERPEntityToCRMEntity(ERPData data)
        {
            string strMethodInfo = "GalleLix.LineItemDetailConverter.ConvertERPEntityToCRMEntity";
            Logger.Debug(string.Format("{0}({1})", strMethodInfo, data));

            try
            {
                PricingDetailLineItem oERPPriceDetail = new PricingDetailLineItem();
                string repriceStatus = "ok";
                // The repricing flag maps to a status: null gives "ok", true gives "up" and false
                // gives "dn".
                bool? status = data.GetNullableBoolean("RepricingStatus");
                if (null == status)
                    repriceStatus = "ok";
                else if (true == (bool)status)
                    repriceStatus = "up";
                else
                    repriceStatus = "dn";

                // Description is always empty, because the ERP data is not read for it.
                oERPPriceDetail.Description = string.Empty;
                oERPPriceDetail.Discount = data.GetDecimal("DiscountValue");
                oERPPriceDetail.DiscountRate = data.GetDecimal("DiscountRate");
                oERPPriceDetail.DiscountSum = data.GetDecimal("DiscountSum");
                oERPPriceDetail.LineItemId = data.GetString("LineItemId");
                // LineType must come back as a boxed LineTypeEnum; null or any other type makes
                // the cast throw, and the catch wraps that exception.
                oERPPriceDetail.LineType = new PricingConverter().ConvertErpLineTypeToCrmLineType((LineType)data.GetObject("LineType"));
                oERPPriceDetail.ListPrice = data.GetDecimal("PriceBeforeDiscount");
                // Quoted price and its total use the figures that include both discount and tax,
                // while ListPrice holds the price before discount.
                oERPPriceDetail.QuotedPrice = data.GetDecimal("priceIncludingDiscountAndTax");
                oERPPriceDetail.QuotedPriceTotal = data.GetDecimal("totalpriceincludingdiscountandtax");
                oERPPriceDetail.RepricingStatus = repriceStatus;
                oERPPriceDetail.SynchMessage = data.GetString("SyncMessage");
                oERPPriceDetail.Tax = data.GetDecimal("Tax");
                oERPPriceDetail.TaxRate = data.GetDecimal("TaxRate");
                Logger.Debug(string.Format("{0} complete.", strMethodInfo));
                return oERPPriceDetail;
            }
            catch (Exception e)
            {
                // The wrapped message carries the method label, so the log and the exception name
                // the failing conversion.
                string strMsg = string.Format("Exception in {0}: {1}", strMethodInfo, e.Message);
                Logger.Error(strMsg);
                throw new Exception(strMsg, e);
            }
        }
    }
}
