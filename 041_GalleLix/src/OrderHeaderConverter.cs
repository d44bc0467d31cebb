/*
 * Converts an order header between its typed form and a keyed ERPData bag, in both directions. The
 * request direction copies header totals and settings under fixed keys and stores each line as its
 * own ERPData in a list under LineItems. The response direction reads those keys back and rebuilds
 * the lines from that list. Both methods reject a null argument before the try block, so that case
 * surfaces as ArgumentNullException, while any later failure is logged and rethrown as a plain
 * Exception that wraps the original.
 */
using DiscountOrSurchargeType = Sage.Accounting.PriceBook.DiscountOrSurchargeTypeEnum;
using System;
using Sage.Web.Services.Framework;

public class OrderHeaderConverter
{

    public ERPData ConvertHeaderRequest(
        OrderHeader header)
    {
        Logger.Debug(string.Format(
            "OrderHeaderConverter.ConvertHeaderRequest({0})",
            header));

        if (header == null)
        {
            throw new ArgumentNullException("header");
        }

        try
        {
            // The bag has an empty name and a create-or-update change type, and each line below is
            // given the same.
            ERPData data = new ERPData(string.Empty, ERPChangeTypeEnum.ChangeCreateUpdate);

            data.DataList.Add("ArePricesTaxInclusive", header.ArePricesTaxInclusive);
            data.DataList.Add("DiscountOrSurchargeType", header.DiscountOrSurchargeType);
            data.DataList.Add("DocumentDiscountPercentValue", header.DocumentDiscountPercentValue);
            data.DataList.Add("SettlementDiscPercent", header.SettlementDiscPercent);
            data.DataList.Add("SettlementDiscDays", header.SettlementDiscDays);
            data.DataList.Add("TaxOnlyDocument", header.TaxOnlyDocument);
            data.DataList.Add("TotalBaseTaxValue", header.TotalBaseTaxValue);
            data.DataList.Add("TotalChargesValue", header.TotalChargesValue);
            data.DataList.Add("TotalDiscountedNetValue", header.TotalDiscountedNetValue);
            data.DataList.Add("TotalDiscountValue", header.TotalDiscountValue);
            data.DataList.Add("TotalGoodsValue", header.TotalGoodsValue);
            data.DataList.Add("TotalGrossValue", header.TotalGrossValue);
            data.DataList.Add("TotalGrossValueInclSettDisc", header.TotalGrossValueInclSettDisc);
            data.DataList.Add("TotalNetValue", header.TotalNetValue);
            
            System.Collections.Generic.List<ERPData> items =
                new System.Collections.Generic.List<ERPData>();

            // A null Lines collection throws here, and the catch block reports it as a wrapped
            // error.
            foreach (OrderLine line in header.Lines)
            {
                ERPData item = new ERPData(string.Empty, ERPChangeTypeEnum.ChangeCreateUpdate);
                item.DataList.Add("LineTaxCode", line.TaxCode);
                item.DataList.Add("LineTaxRate", line.TaxRate);
                item.DataList.Add("LineTaxValue", line.LineTaxValue);
                item.DataList.Add("LineTotalValue", line.LineTotalValue);
                item.DataList.Add("LineType", line.LineType);

                items.Add(item);
            }

            // The lines travel as a typed List of ERPData, which ConvertHeaderResponse relies on
            // when it reads LineItems with an as cast.
            data.DataList.Add("LineItems", items);

            Logger.Debug(string.Format("OrderHeaderConverter.ConvertHeaderRequest complete."));

            return data;
        }
        catch (Exception ex)
        {
            string sError = string.Format("Error in OrderHeaderConverter.ConvertHeaderRequest: {0}", ex.Message);
            Logger.Error(sError, ex);
            // The original exception stays as InnerException, so its type and stack trace remain
            // available.
            throw new Exception(sError, ex);
        }
    }

    public OrderHeader ConvertHeaderResponse(ERPData data)
    {
        Logger.Debug(string.Format(
            "OrderHeaderConverter.ConvertHeaderResponse({0})",
            data));

        if (data == null)
        {
            throw new ArgumentNullException("data");
        }

        try
        {
            OrderHeader header = new OrderHeader();

            // Convert.ToBoolean and Convert.ToDecimal turn a null value into false or 0, so these
            // fields tolerate null. String values are parsed and can throw FormatException.
            header.ArePricesTaxInclusive = Convert.ToBoolean(data.DataList["ArePricesTaxInclusive"]);
            // This field uses a direct cast instead of Convert, so the stored object must already
            // be a compatible enum value, as ConvertHeaderRequest stores it. A null value throws
            // here.
            header.DiscountOrSurchargeType = (DiscountOrSurchargeType)data.DataList["DiscountOrSurchargeType"];
            header.DocumentDiscountPercentValue = Convert.ToDecimal(data.DataList["DocumentDiscountPercentValue"]);
            // The list is created before the loop, so the header has an empty, not null, Lines
            // collection when LineItems is empty.
            header.Lines = new System.Collections.Generic.List<OrderLine>();
            header.SettlementDiscPercent = Convert.ToDecimal(data.DataList["SettlementDiscPercent"]);
            header.TaxOnlyDocument = Convert.ToBoolean(data.DataList["TaxOnlyDocument"]);
            header.TotalBaseTaxValue = Convert.ToDecimal(data.DataList["TotalBaseTaxValue"]);
            header.TotalChargesValue = Convert.ToDecimal(data.DataList["TotalChargesValue"]);
            header.TotalDiscountedNetValue = Convert.ToDecimal(data.DataList["TotalDiscountedNetValue"]);
            header.TotalDiscountValue = Convert.ToDecimal(data.DataList["TotalDiscountValue"]);
            header.TotalGoodsValue = Convert.ToDecimal(data.DataList["TotalGoodsValue"]);
            header.TotalGrossValue = Convert.ToDecimal(data.DataList["TotalGrossValue"]);
            header.TotalGrossValueInclSettDisc = Convert.ToDecimal(data.DataList["TotalGrossValueInclSettDisc"]);
            header.TotalNetValue = Convert.ToDecimal(data.DataList["TotalNetValue"]);

            // If LineItems holds anything other than a List of ERPData, the as cast yields null
            // and the foreach throws, which ends in the catch block.
            var lines = data.DataList["LineItems"] as System.Collections.Generic.List<ERPData>;

            foreach (var line in lines)
            {
                OrderLine item = new OrderLine();
                // Only each line's tax and total values are read back, and its other properties
                // keep their defaults.
                item.LineTaxValue = Convert.ToDecimal(line.DataList["LineTaxValue"]);
                item.LineTotalValue = Convert.ToDecimal(line.DataList["LineTotalValue"]);

                header.Lines.Add(item);
            }
            Logger.Debug(string.Format("OrderHeaderConverter.ConvertHeaderResponse complete."));

            return header;
        }
        catch (Exception ex)
        {
            string sError = string.Format("Error in OrderHeaderConverter.ConvertHeaderResponse: {0}", ex.Message);
            Logger.Error(sError, ex);
            throw new Exception(sError, ex);
        }
    }
}
