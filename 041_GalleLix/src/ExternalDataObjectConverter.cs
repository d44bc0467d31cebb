/*
 * Converts changes for an extended entity whose name is fixed at construction, with no built-in
 * entity name. In the CRM-to-ERP direction, GetTransactionRequestEntry looks up the extension
 * registered for that entity name and passes through only names that match one of its fields. In
 * the ERP-to-CRM direction, ConvertChangeLogCreated sets the record id from the primary key and
 * then adds the extension entries for the same entity name. Both directions depend on _entityName,
 * so it must name an entity that has registered extensions.
 */
using System;
using System.Xml;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;
using System.Collections;

/// <summary>
/// Converters both CRM to ERP and ERP to CRM information for External Data Objects
/// </summary>
public class ExternalDataObjectConverter : GalleLix.CRMConverter
{
    #region constructors

    /// <summary>
    /// Contstructor
    /// </summary>
    /// <param name="entityName">name of the extended entity</param>
    /// <exception cref="ArgumentNullException">If the entity name is not supplied</exception>
    public ExternalDataObjectConverter(string entityName)
    {
        // Null and empty names are both rejected, so every later extension lookup has a real
        // entity name.
        if (string.IsNullOrEmpty(entityName))
            throw new ArgumentNullException("Entity Name not supplied to External Data Object Converter");

        _entityName = entityName;
    }
    #endregion

    #region Instance Members

    String _entityName;
    #endregion

    #region Base class overrides
    /// <summary>
    /// CRM Entity Name
    /// </summary>
    protected override string CrmEntityName
    {
        get { return _entityName; }
    }

    protected override DictionaryEntry? GetTransactionRequestEntry(string name, string value)
    {
        DictionaryEntry? dictionaryEntry = null;

        //Iterate through the converter's extensions looking for matching text. 
        Sage.Web.Services.Framework.EntityExtension extension = Sage.Web.Services.Framework.EntityExtensionsCoordinator.Extensions.GetExtensionsForEntity(_entityName);
        
        if (extension != null && extension.Fields != null && extension.Fields.Length > 0)
        {

            foreach (Sage.Web.Services.Framework.FieldExtension field in extension.Fields)
            {
                // The match ignores case, but the key uses the extension's own spelling: an
                // incoming "CUSTOMFIELD" against field "CustomField" yields ("CustomField",
                // value). The first match wins because of the break.
                if (field.FieldName.Equals(name, StringComparison.InvariantCultureIgnoreCase))
                {
                    dictionaryEntry = new DictionaryEntry(field.FieldName, value);
                    break;
                }
            }


        }

        // Null when there is no extension, the extension has no fields, or no field name matches.
        return dictionaryEntry;
    }


   
    #endregion

    protected override void ConvertChangeLogCreated(ERPData erpData, XmlDocument document, XmlElement element)
    {
        Logger.GetLogger().Debug(string.Format("({0}, {1}, {2})", erpData, document, element));

        if (erpData == null)
            throw new ArgumentNullException("erpData");

        if (document == null)
            throw new ArgumentNullException("document");

        if (element == null)
            throw new ArgumentNullException("element");

        try
        {
            object oValue = Utilities.GetNamedValue(ExternalDataObject.CHANGE_PRIMARYKEY, erpData.DataList);

            // Without a primary key value, the element gets no id attribute, but extension entries
            // are still added.
            if (oValue != null)
                element.SetAttribute(FIELD_ID, oValue.ToString());

            AddEntriesForExtensions(element, erpData, _entityName);


            Logger.GetLogger().Debug("Complete");
        }
        catch (Exception ex)
        {

            Logger.GetLogger().Error(ex.Message, ex);
            // Every failure is logged, then rethrown as a plain Exception with the original as its
            // inner exception.
            throw new Exception(ex.Message, ex);
        }
    }
}
