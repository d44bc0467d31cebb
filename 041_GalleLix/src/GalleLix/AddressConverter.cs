/*
 * Maps address records in both directions between the CRM side's lower-case field names and the
 * ERP change-list names kept in an ERPData entry. GetTransactionRequestEntry turns one incoming
 * CRM field into a DictionaryEntry keyed by its ERP name. ConvertAddress goes the other way: it
 * writes one ERPData change onto an XML element, as child elements plus state and id attributes.
 * The two directions share names for most fields. The ship postal name, telephone, fax and email
 * elements are only written outward and have no mapping back.
 */
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;

using System;
using System.Collections;
using System.Xml;

using DataObjects = Sage.Web.Services.DataObjects;

namespace GalleLix
{
    /// <summary>
    /// Supplies the address entity name and address field mappings to the shared CRMConverter base.
    /// </summary>
    public class AddressConverter : CRMConverter
    {
        #region Constants
        /// <summary>
        /// Returned through CrmEntityName, which identifies this converter's entity as "address".
        /// </summary>
        public const string CRMENTITYNAME = "address";

        #endregion

        protected override string CrmEntityName
        {
            get
            {
                return CRMENTITYNAME;
            }
        }

        public AddressConverter()
        { }

        protected override void ConvertChangeLogCreated(ERPData erpData, XmlDocument document, XmlElement element)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Returns null for any field name that is not listed, including the four outward-only ship
        /// fields, so a caller gets no entry for them.
        /// </summary>
        protected override DictionaryEntry? GetTransactionRequestEntry(string name, string value)
        {
            DictionaryEntry? entry = null;

            switch (name)
            {
                case "address1":
                    {
                        entry = new DictionaryEntry(DataObjects.Address.CHANGE_ADDRESS1, value);
                        break;
                    }
                case "address2":
                    {
                        entry = new DictionaryEntry(DataObjects.Address.CHANGE_ADDRESS2, value);
                        break;
                    }
                case "address3":
                    {
                        entry = new DictionaryEntry(DataObjects.Address.CHANGE_ADDRESS3, value);
                        break;
                    }
                case "address4":
                    {
                        entry = new DictionaryEntry(DataObjects.Address.CHANGE_ADDRESS4, value);
                        break;
                    }
                case "city":
                    {
                        entry = new DictionaryEntry(DataObjects.Address.CHANGE_ADDRESSCITY, value);
                        break;
                    }
                case "country":
                    {
                        entry = new DictionaryEntry(DataObjects.Address.CHANGE_ADDRESSCOUNTRY, value);
                        break;
                    }
                case "postcode":
                    {
                        entry = new DictionaryEntry(DataObjects.Address.CHANGE_ADDRESSPOSTCODE, value);
                        break;
                    }
                // The same FIELD_STATE name is also used by ConvertAddress, both as an attribute
                // and as a child element for the address state.
                case FIELD_STATE:
                    {
                        entry = new DictionaryEntry(DataObjects.Address.CHANGE_ADDRESSSTATE, value);
                        break;
                    }
                case "primaryaddress":
                    {
                        // Convert.ToBoolean on a string accepts "true" or "false" in any case and
                        // throws a FormatException on other text. This fits the lower-cased
                        // "true"/"false" that ConvertAddress writes for primaryaddress.
                        bool primaryAddress = Convert.ToBoolean(value);
                        entry = new DictionaryEntry("PrimaryAddress", primaryAddress);
                        break ;
                    }

                case "shipcontact":
                    {
                        // The CRM name shipcontact maps to the ERP key AddressPostalContact, the
                        // same key ConvertAddress reads to write shipcontact.
                        entry = new DictionaryEntry("AddressPostalContact", value);
                        break;
                    }
                case "type":
                    {
                        entry = new DictionaryEntry("Type", value);
                        break;
                    }
            }

            return entry;
        }

        /// <summary>
        /// Convert an ERPData object into xml, adding it to the parent of the document
        /// </summary>
        /// 
        /// <param name="entry">The ERPData object to convert</param>
        /// <param name="containingNode">The node to add the xml to</param>
        public void ConvertAddress(ERPData entry, XmlElement containingNode)
        {

            // A delete only marks the node and records its id, and no field elements are written.
            // A change type other than delete or create/update leaves the node untouched.
            if (entry.ChangeType == ERPChangeTypeEnum.ChangeDelete)
            {
                containingNode.SetAttribute(FIELD_STATE, FIELD_DELETED);

                //Save the id for exception processing
                object foreignId = Utilities.GetNamedValue(ERPData.FOREIGN_ID, entry.DataList);
                // The ToString call needs a non-null foreign id in the data list.
                containingNode.SetAttribute(FIELD_ID, foreignId.ToString());

            }
            else if (entry.ChangeType == ERPChangeTypeEnum.ChangeCreateUpdate)
            {
                // Creates and updates share one change type, so both are marked with the created
                // state.
                containingNode.SetAttribute(FIELD_STATE, FIELD_CREATED);

                // For a create or update, the id attribute comes from the address primary key
                // instead of the foreign id that a delete uses.
                object primaryKey = Utilities.GetNamedValue(DataObjects.Address.CHANGE_PRIMARYKEY, entry.DataList);
                containingNode.SetAttribute(FIELD_ID, primaryKey.ToString());

                #region Add Element
                // Each field is looked up by its ERP key and written as a child element under its
                // CRM name, in this fixed order.
                object fieldValue = Utilities.GetNamedValue(DataObjects.Address.CHANGE_ADDRESS1, entry.DataList);
                CreateChildElement(containingNode, "address1", fieldValue);

                fieldValue = Utilities.GetNamedValue(DataObjects.Address.CHANGE_ADDRESS2, entry.DataList);
                CreateChildElement(containingNode, "address2", fieldValue);

                fieldValue = Utilities.GetNamedValue(DataObjects.Address.CHANGE_ADDRESS3, entry.DataList);
                CreateChildElement(containingNode, "address3", fieldValue);

                fieldValue = Utilities.GetNamedValue(DataObjects.Address.CHANGE_ADDRESS4, entry.DataList);
                CreateChildElement(containingNode, "address4", fieldValue);

                fieldValue = Utilities.GetNamedValue(DataObjects.Address.CHANGE_ADDRESSCITY, entry.DataList);
                CreateChildElement(containingNode, "city", fieldValue);

                fieldValue = Utilities.GetNamedValue(DataObjects.Address.CHANGE_ADDRESSSTATE, entry.DataList);
                CreateChildElement(containingNode, FIELD_STATE, fieldValue);

                fieldValue = Utilities.GetNamedValue(DataObjects.Address.CHANGE_ADDRESSCOUNTRY, entry.DataList);
                CreateChildElement(containingNode, "country", fieldValue);

                fieldValue = Utilities.GetNamedValue(DataObjects.Address.CHANGE_ADDRESSPOSTCODE, entry.DataList);
                CreateChildElement(containingNode, "postcode", fieldValue);

                fieldValue = Utilities.GetNamedValue("AddressPostalName", entry.DataList);
                CreateChildElement(containingNode, "shippostalname", fieldValue);

                fieldValue = Utilities.GetNamedValue("AddressPostalContact", entry.DataList);
                CreateChildElement(containingNode, "shipcontact", fieldValue);

                fieldValue = Utilities.GetNamedValue("AddressPostalTelephone", entry.DataList);
                CreateChildElement(containingNode, "shiptelephone", fieldValue);

                fieldValue = Utilities.GetNamedValue("AddressPostalFax", entry.DataList);
                CreateChildElement(containingNode, "shipfax", fieldValue);

                fieldValue = Utilities.GetNamedValue("AddressPostalEmail", entry.DataList);
                CreateChildElement(containingNode, "shipemail", fieldValue);

                fieldValue = Utilities.GetNamedValue("PrimaryAddress", entry.DataList);
                // A boolean's ToString gives "True" or "False", and lower-casing turns "True" into
                // "true". This call requires a value to be present.
                CreateChildElement(containingNode, "primaryaddress", fieldValue.ToString().ToLower());

                fieldValue = Utilities.GetNamedValue("Type", entry.DataList);
                // Type is the only field that is checked for null here, so its element is written
                // only when the list holds a value.
                if (fieldValue != null)
                {
                    CreateChildElement(containingNode, "type", fieldValue.ToString());
                }
                #endregion

                // Passes the node, the entry and the entity label "Address" so that the base
                // converter can add entries for extensions.
                AddEntriesForExtensions(containingNode, entry, "Address");
            }
        }
    }
}
