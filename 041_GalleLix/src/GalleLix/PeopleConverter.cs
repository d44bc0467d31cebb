/*
 * Registers the "people" entity name with a converter that maps nothing: request entries are
 * always null and change conversion always throws.
 */
using System;
using System.Collections;
using Sage.Web.Services.Framework;
using System.Xml;
using Sage.Web.Services.DataObjects;

namespace GalleLix
{
	/// <summary>
	/// Converter class People
	/// </summary>
	public class PeopleConverter : CRMConverter
	{
		/// <summary>
		/// Matched by the factory's PeopleConverter.CRMENTITYNAME case.
		/// </summary>
		public const string CRMENTITYNAME = "people";

		public PeopleConverter()
			: base()
		{
		}

		protected override string CrmEntityName
		{
			get
			{
				return CRMENTITYNAME;
			}
		}

		protected override DictionaryEntry? GetTransactionRequestEntry(string name, string value)
		{
			// No CRM field maps to an ERP request entry for this entity.
			return null;
		}

        protected override void ConvertChangeLogCreated(ERPData erpData, XmlDocument document, XmlElement element)
        {
			// Every call throws, so change-log conversion is not available for "people".
			throw new Exception("The method or operation is not implemented.");
        }
	}
}
