/*
 * Copies a CRM line item into an ERPData field list keyed by the FIELD_ constants. It adds a
 * computed line total and fixed tax values. A single method does the work, and any failure is
 * logged and rethrown with the method name in the message.
 */
using System;
using System.ComponentModel;
using Sage.Web.Services.Framework;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework.Data;

namespace GalleLix
{
    public class LineItemDetailConverter 
    {
        public const string FIELD_DESCRIPTION = "Description";
        public const string FIELD_DONOTREPRICE = "DoNotReprice";
        public const string FIELD_INTFOREIGNID = "IntForeignId";
        public const string FIELD_LINETYPE = "LineType";
        public const string FIELD_LOCATION = "Location";
        public const string FIELD_PRODUCTFAMILYID = "ProductFamilyId";
        public const string FIELD_PRODUCTID = "ProductId";
        public const string FIELD_QUANTITY = "Quantity";
        public const string FIELD_QUOTEDPRICE = "QuotedPrice";
        public const string FIELD_UOMID = "UomId";
        public const string FIELD_LINEITEMID = "LineItemId";

        /// <summary>
        /// A null line throws on the first property read, and the catch wraps that exception.
        /// </summary>
        public ERPData ConvertCRMEntityToERPEntity(LineItemDetail line)
        {
            string methodInfo = "GalleLix.LineItemDetailConverter.ConvertCRMEntityToERPEntity";
            Logger.Debug(string.Format("{0}({1})", methodInfo, line));

            try
            {
                ERPData oERPInfo = new ERPData();
                oERPInfo.DataList[FIELD_DESCRIPTION] = line.Description;
                oERPInfo.DataList[FIELD_DONOTREPRICE] = line.DoNotReprice;
                oERPInfo.DataList[FIELD_INTFOREIGNID] = line.IntForeignId;
                oERPInfo.DataList[FIELD_LINETYPE] = line.LineType;
                oERPInfo.DataList[FIELD_LOCATION] = line.Location;
                oERPInfo.DataList[FIELD_PRODUCTFAMILYID] = line.ProductFamilyId;
                oERPInfo.DataList[FIELD_PRODUCTID] = line.ProductId;
                oERPInfo.DataList[FIELD_QUANTITY] = line.Quantity;
                oERPInfo.DataList[FIELD_QUOTEDPRICE] = line.QuotedPrice;
                oERPInfo.DataList[FIELD_UOMID] = line.UomId;
                oERPInfo.DataList[FIELD_LINEITEMID] = line.LineItemId;
                // Tax value is always set to zero here rather than taken from the line.
                oERPInfo.DataList["LineTaxValue"] = 0m;
                // Line total is quantity times quoted price; for example, a quantity of 3 at a
                // quoted price of 12.50 gives 37.50.
                oERPInfo.DataList["LineTotalValue"] = line.Quantity * line.QuotedPrice;
                // This overwrites the LineType value stored above with LineTypeEnum, so the
                // earlier assignment never reaches the result.
                oERPInfo.DataList[FIELD_LINETYPE] = line.LineTypeEnum;
                // LineTaxCode is always the fixed value 2, whatever the line carries.
                oERPInfo.DataList["LineTaxCode"] = 2;
                Logger.Debug(string.Format("{0} complete.", methodInfo));
                return oERPInfo;
            }
            catch (Exception e)
            {
                // The message starts with the method name, so both the log and the thrown
                // exception show where the conversion failed.
                string strMsg = string.Format("Exception in {0}: {1}", methodInfo, e.Message);
                Logger.Error(strMsg);
                throw new Exception(strMsg,e);
            }
        }
    }
}
