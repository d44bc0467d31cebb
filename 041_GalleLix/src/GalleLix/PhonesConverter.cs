/*
 * Placeholder converter for the "phones" container: it supports no conversion in either direction.
 */
using GalleLix;
using System;
using System.Xml;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;
	
namespace GalleLix
{
    public class PhonesConverter : CRMConverter
    {
        public const string CRMENTITYNAME = "phones";
        protected override string  CrmEntityName
        {
            get { return CRMENTITYNAME; }
        }
        public PhonesConverter()
        {
        }

        protected override void ConvertChangeLogCreated(ERPData erpData, XmlDocument document, XmlElement element)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Returns null for every name, so no field of this entity maps to an ERP change.
        /// </summary>
        protected override  System.Collections.DictionaryEntry? GetTransactionRequestEntry(string name, string value)
        {
            return null;
        }
   }
}
