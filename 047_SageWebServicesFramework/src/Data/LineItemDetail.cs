/*
 * Holds one order or quote line as plain settable values, plus a single computed property that
 * turns the one-letter LineType code into an enum value. Setting a value checks nothing, so a bad
 * code only shows up when LineTypeEnum is read.
 */
using System;
using Sage.Accounting.OrderProcessing;

namespace Sage.Web.Services.Framework.Data
{
    public class LineItemDetail
    {
        #region Properties
        public string LineItemId
        { get; set; }

        public string ProductFamilyId
        { get; set; }

        public string ProductId
        { get; set; }

        public decimal Quantity
        { get; set; }

        public decimal QuotedPrice
        { get; set; }

        public decimal QuotedPriceTotal
        { get; set; }

        public decimal ListPrice
        { get; set; }

        public decimal DiscountValue
        { get; set; }

        public decimal DiscountPercent
        { get; set; }

        public string UomId
        { get; set; }

        public string LineType
        { get; set; }

        public bool DoNotReprice
        { get; set; }

        public string Location
        { get; set; }

        public string IntForeignId
        { get; set; }

        public string Description
        { get; set; }

        public string SynchMessage
        { get; set; }

        public string RepricingStatus
        { get; set; }

        public LineTypeEnum LineTypeEnum
        {
            get
            {
                // The mapping ignores case, so "C" and "c" both give Comment; a null LineType
                // throws here, before the switch runs.
                switch (LineType.ToLowerInvariant())
                {
                    case "c":
                        return LineTypeEnum.Comment;
                    case "f":
                        return LineTypeEnum.Freight;
                    case "i":
                        return LineTypeEnum.Invenory;
                    // Any other code, including an empty string, throws with the raw value quoted
                    // in the message.
                    default:
                        throw new Exception(string.Format("Unexpected CRM Line Item type \"{0}\"", LineType)); 
                }
            }
        }
        #endregion
    }
}
