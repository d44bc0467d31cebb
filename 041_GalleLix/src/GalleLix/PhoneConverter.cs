/*
 * Handles the phone entity for CRM-to-ERP changes only; ERP-to-CRM phone XML is built inside
 * AccountConverter instead.
 */
using GalleLix;
using System;
using System.Xml;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;
	
namespace GalleLix
{
    public class PhoneConverter : CRMConverter
    {
        public const string CRMENTITYNAME = "phone";
        protected override string  CrmEntityName
        {
            get { return CRMENTITYNAME; }
        }
        public PhoneConverter()
        {
        }

        /// <summary>
        /// Always throws, so ERP-to-CRM conversion cannot go through this converter.
        /// </summary>
        protected override void ConvertChangeLogCreated(ERPData erpData, XmlDocument document, XmlElement element)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// The five phone field names are passed through unchanged as ERP keys; they match the
        /// FIELD_PHONE_* values in AccountConverter. Any other name returns null, with no extension
        /// lookup.
        /// </summary>
        protected override  System.Collections.DictionaryEntry? GetTransactionRequestEntry(string name, string value)
        {
            System.Collections.DictionaryEntry? returnValue = null;

            switch (name)
            {
                case "type":
                    returnValue = new System.Collections.DictionaryEntry(name, value);
                    break;
                case "countrycode":
                    returnValue = new System.Collections.DictionaryEntry(name, value);
                    break;
                case "areacode":
                    returnValue = new System.Collections.DictionaryEntry(name, value);
                    break;
                case "number":
                    returnValue = new System.Collections.DictionaryEntry(name, value);
                    break;
                case "segmentid":
                    returnValue = new System.Collections.DictionaryEntry(name, value);
                    break;
            }

            return returnValue;
        }
   }
}
