using System;
using System.Xml;
using System.Collections;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;

namespace GalleLix
{
	/// <summary>
	/// Conversion class for all addresses.
	/// </summary>
	public class AddressesConverter : CRMConverter
	{
        #region constants

        /// <summary>
        /// Name of the CRM entity handled by this converter
        /// </summary>
        public const string CRMENTITYNAME = "addresses";

        #endregion

        #region Properties

        protected override string CrmEntityName
        {
            get
            {
                return CRMENTITYNAME;
            }
        }

        #endregion

        /// <summary>
        /// Create a new instance of this converter object.
        /// </summary>
        public AddressesConverter()
            : base()
		{
		}

        /// <summary>
        /// Addresses cannot be sent as created change records; any call throws.
        /// </summary>
        protected override void ConvertChangeLogCreated(ERPData erpData, XmlDocument document, XmlElement element)
		{
            throw new Exception("The method or operation is not implemented.");

		}

        /// <summary>
        /// Determine the empty tag stings.
        /// </summary>
        /// <param name="name">The name of the child node</param>
        /// <param name="value">The value of interest</param>
        /// <returns>
        /// DictionaryEntry:
        ///     Key = Name of the child element
        ///     Value = String name of an element to send with the name regardless of the value
        /// </returns>
        /// <remarks>
        /// Verify that a value is not a type we are looking for that we should send as a tag only
        /// </remarks>
        protected override DictionaryEntry? GetTransactionRequestEntry(string name, string value)
        {
            // Returning null means no child element is sent as a bare tag for addresses.
            return null;
        }

    }
}
