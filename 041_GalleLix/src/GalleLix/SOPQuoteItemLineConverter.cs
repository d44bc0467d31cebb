/*
 * Quote item line converter registered as "quoteitems". Only the entity name is its own, other
 * behaviour is inherited from SOPOrderQuoteItemLineConverter, and its change-log conversion always
 * throws.
 */
using System;
using Sage.Web.Services.Framework;
using Sage.Web.Services.DataObjects;
using System.Xml;
using Sage.Common.Helper;


namespace GalleLix
{
    /// <summary>
    /// Converter class for sop Quote items
    /// </summary>
    public class SOPQuoteItemLineConverter : SOPOrderQuoteItemLineConverter
    {
        /// <summary>
        /// Matched by the factory's SOPQuoteItemLineConverter.CRMENTITYNAME case.
        /// </summary>
        public const string CRMENTITYNAME = "quoteitems";

        protected override string CrmEntityName
        {
            get
            {
                return CRMENTITYNAME;
            }
        }

        protected override void ConvertChangeLogCreated(ERPData erpData, XmlDocument document, XmlElement element)
        {

            throw new Exception("The method or operation is not implemented.");

        }

    }
}
