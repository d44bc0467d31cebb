/*
 * Base class for wrappers that page changed records out of one entity collection and take incoming
 * changes through the abstract Create, Update and Delete. GetChanges fetches created or updated
 * records with OpLock past the last token, capped at MaxRecords, and delete-log entries past the
 * same token, merges them, sorts them and reports AtEnd only when both parts are exhausted.
 * Derived classes supply the collection, the OpLock field name, the delete-log entity name and
 * ProcessEntity, which turns each record into an ERPData. Extension fields are read by
 * ProcessAdditionalFields and written by ProcessExtentionFields; both cache reflected converters
 * and accessors on the shared FieldExtension objects. GetConfiguration loads or builds the XML
 * describing the entity and keeps it for later calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Xml;
using Sage.Web.Services.Framework;
using Sage.ObjectStore;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.Accounting.Integration.CRM;
using FilterOperator = Sage.Common.Data.FilterOperator;

namespace Sage.Web.Services.DataObjects
{
    public abstract class CyraliaDataWrapper
    {
        /// <summary>
        /// int.MinValue marks the value as not yet read; MaxRecords replaces it on first access
        /// with the configured page size or the MAXRECORDS fallback.
        /// </summary>
        private static int _maxRecords = int.MinValue;
        /// <summary>
        /// Cached root of the configuration XML, kept per instance; once set, GetConfiguration
        /// returns it without reading the resource again.
        /// </summary>
        private XmlNode _customisations;
        /// <summary>
        /// Fallback page size, used when the configuration lookup throws.
        /// </summary>
        public static int MAXRECORDS = 10;
        public static string CHANGES_FOREIGNID = "ForeignID";
        public static string CHANGES_LOCALID = "LocalID";

        public static string FIRSTTOKEN = "0,0,0,0,0,0,0,0";

        public bool IgnoreInactiveEntities;

        /// <summary>
        /// Page size for GetCreatedAndUpdated, read lazily from the PaginationMaxRecordsToReturn
        /// setting and then kept in the static field for every wrapper.
        /// </summary>
        protected static int MaxRecords
        {
            get
            {
                // A failed lookup caches the MAXRECORDS default, so it is not retried and the failure is logged once.
                if (_maxRecords == int.MinValue)
                {
                    try
                    {
                        _maxRecords = ConfigurationService.GetInt("PaginationMaxRecordsToReturn");
                    }
                    catch (Exception ex)
                    {
                        _maxRecords = MAXRECORDS;
                        Logger.Warn(ex.Message, ex);
                    }
                }
                return _maxRecords;
            }
        }

        /// <summary>
        /// Value matched against the EntityName column of the delete log in GetDeleted.
        /// </summary>
        public abstract string DeleteLogEntityName { get; }
        /// <summary>
        /// GetCreatedAndUpdated adds filters, sorts and paging to the query of the collection it
        /// gets, so each get should return its own collection.
        /// </summary>
        public abstract PersistentObjectCollection EntityCollection { get; }
        /// <summary>
        /// Name of the row-version column used to filter and order records; when it is empty,
        /// GetCreatedAndUpdated applies no token filter or sort.
        /// </summary>
        public abstract string FIELD_OPLOCK { get; }
        /// <summary>
        /// Converts one found record into an ERPData; a null result makes GetCreatedAndUpdated skip
        /// the record, though it still counts toward the page size.
        /// </summary>
        public abstract ERPData ProcessEntity(object entity, string lastIdentity);
        public abstract ERPTransactionResult Create(DataChange detailsToCreate, string foreignID);
        public abstract ERPTransactionResult Update(DataChange detailsToUpdate);
        public abstract ERPTransactionResult Delete(DataChange detailsToDelete);

        /// <summary>
        /// Turns one delete-log entry into a delete change; a null entry throws before anything is
        /// logged as an error.
        /// </summary>
        protected ERPData ProcessDeletion(DeleteLog deletion)
        {
            string logString = "Sage.Web.Services.DataObjects.CyraliaDataWrapper.ProcessDeletion";
            Logger.Debug(String.Format("{0}({1})", logString, deletion));
            if (deletion == null)
            {
                throw new ArgumentNullException("deletion", "Cannot process Null Delete Log entry");
            }
            try
            {
                // The OpLock bytes become the change identity in the same string form that
                // GetDeleted turns back into bytes for the next token comparison.
                string identity = ConversionHelper.ByteArrayToString(deletion.OpLock);
                var changes = new ERPData(identity, ERPChangeTypeEnum.ChangeDelete);
                // Only the foreign ID is carried with a delete change.
                changes.DataList.Add(ERPData.FOREIGN_ID, deletion.ForeignID);
                Logger.Debug(String.Format("{0} complete.", logString));
                return changes;
            }
            catch (Exception ex)
            {
                // Failures are logged and rethrown wrapped, with the method name in the message.
                String message = String.Format("Exception in {0}: {1}", logString, ex.Message);
                Logger.Error(message);
                throw new Exception(message, ex);
            }
        }

        /// <summary>
        /// Adds the values of the entity's configured extension fields to changes, keyed by
        /// FieldName. A field with no PropertyName is read through a static converter method given
        /// the entity, or else from the object's Fields collection by the same name; a field with a
        /// PropertyName is read through its property getter. Resolved types, methods and getters
        /// are stored on the FieldExtension, so later entities reuse them.
        /// </summary>
        protected virtual void ProcessAdditionalFields(object entity, ERPData changes, string entityName)
        {

            EntityExtension entityExtension = EntityExtensionsCoordinator.Extensions.GetExtensionsForEntity(entityName);
            if (entityExtension != null)
            {
                foreach (FieldExtension field in entityExtension.Fields)
                {
                    if (string.IsNullOrEmpty(field.PropertyName))
                    {
                        if (!String.IsNullOrEmpty(field.ConverterForGet))
                        {
                            // The converter lookup runs only while no method is cached, so a
                            // failed lookup is tried again for the next entity.
                            if (field.ConverterForGetMethod == null)
                            {
                                if (field.ConverterType == null)
                                {
                                    // The type is resolved from the configured assembly and type
                                    // name, then shared with the set path in
                                    // ProcessExtentionFields through the same field.
                                    field.ConverterType = Utilities.ObtainTypeInformation(field.ConverterAssembly, field.ConverterTypeName);
                                }

                                if (field.ConverterType != null)
                                {
                                    field.ConverterForGetMethod = Utilities.ObtainMethodInformation(field.ConverterType, field.ConverterForGet);
                                }
                            }

                            // The converter is static: it is invoked with no target and the entity
                            // as its one argument, and its result is added even when null.
                            if (field.ConverterForGetMethod != null)
                            {
                                object[] param = new object[1];
                                param[0] = entity;
                                object val = field.ConverterForGetMethod.Invoke(null, param);
                                changes.DataList.Add(field.FieldName, val);
                            }

                        }
                        else if (entity is BusinessObject)
                        {
                            // Without a converter, the raw value of the same-named field is
                            // copied; fields the object doesn't hold are skipped.
                            var bo = entity as BusinessObject;
                            if (bo != null && bo.Fields.ContainsKey(field.FieldName))
                            {
                                changes.DataList.Add(field.FieldName, bo.Fields[field.FieldName].ValueRaw);
                            }
                        }
                        else if (entity is PersistentObject)
                        {
                            var po = entity as PersistentObject;
                            if (po != null && po.Fields.ContainsKey(field.FieldName))
                            {
                                changes.DataList.Add(field.FieldName, po.Fields[field.FieldName].ValueRaw);
                            }
                        }
                    }
                    else
                    {
                        if (field.PropertyGetInfo == null)
                        {
                            // The getter is looked up on the runtime type of the first entity seen
                            // and then cached on the shared field for all later entities.
                            field.PropertyGetInfo = Utilities.ObtainPropertyGetMethod(entity.GetType(), field.PropertyName);
                        }

                        if (field.PropertyGetInfo != null)
                        {
                            object val = field.PropertyGetInfo.Invoke(entity, null);

                            // Unlike the converter and raw-field paths, a null property value adds
                            // no entry.
                            if (val != null)
                            {
                                changes.DataList.Add(field.FieldName, val);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Writes incoming extension-field values from change onto entity, the reverse of
        /// ProcessAdditionalFields. For each configured field present in ChangeList, the value is
        /// converted according to the field's Type and then passed to a static converter taking the
        /// entity and the value, or to the property setter named by PropertyName. A null change or
        /// entity, or an empty entity name, throws ArgumentNullException.
        /// </summary>
        protected void ProcessExtentionFields(DataChange change, List<string> processed, BusinessObject entity, string entityName)
        {
            if (change == null)
            {
                throw new ArgumentNullException("DataChange");
            }

            if (entity == null)
            {
                throw new ArgumentNullException("Entity");
            }

            if (string.IsNullOrEmpty(entityName))
            {
                throw new ArgumentNullException("Entity Name");
            }

            EntityExtension entityExtension = EntityExtensionsCoordinator.Extensions.GetExtensionsForEntity(entityName);

            if (entityExtension != null && entityExtension.Fields != null && entityExtension.Fields.Length > 0)
            {
                foreach (FieldExtension field in entityExtension.Fields)
                {
                    object value = null;

                    // Fields absent from the change are left untouched on the entity.
                    if (change.ChangeList.ContainsKey(field.FieldName))
                    {
                        value = change.ChangeList[field.FieldName];
                        // Type is matched case-insensitively, and an unlisted type passes the
                        // value through unchanged. For example, "int" with "12" gives 12, while
                        // "abc" makes Convert.ToInt32 throw a FormatException out of this method;
                        // the string case is a cast, so a non-string value throws
                        // InvalidCastException.
                        switch (field.Type.ToLower())
                        {
                            case "string":
                                value = (string)value;
                                break;
                            case "int":
                                value = Convert.ToInt32(value);
                                break;
                            case "double":
                                value = Convert.ToDouble(value);
                                break;
                            case "decimal":
                                value = Convert.ToDecimal(value);
                                break;
                            case "datetime":
                                value = Convert.ToDateTime(value);
                                break;

                        }
                        MethodInfo methodInfo = null;

                        if (string.IsNullOrEmpty(field.PropertyName))
                        {
                            if (!String.IsNullOrEmpty(field.ConverterForSet))
                            {
                                // The set converter is looked up only while none is cached; if the
                                // lookup fails, methodInfo stays null and the value is not
                                // written.
                                if (field.ConverterForSetMethod == null)
                                {
                                    // As in the get path, ConverterType is resolved here when it
                                    // has not been set yet.
                                    if (field.ConverterType == null)
                                    {
                                        field.ConverterType = Utilities.ObtainTypeInformation(field.ConverterAssembly, field.ConverterTypeName);
                                    }

                                    if (field.ConverterType != null)
                                    {
                                        field.ConverterForSetMethod = Utilities.ObtainMethodInformation(field.ConverterType, field.ConverterForSet);
                                    }
                                    methodInfo = field.ConverterForSetMethod;
                                }
                                else
                                {
                                    methodInfo = field.ConverterForSetMethod;
                                }

                                if (methodInfo != null)
                                {
                                    // The converter is called statically, with the entity first
                                    // and the converted value second, and its return value is
                                    // ignored.
                                    object[] param = new object[2];
                                    param[0] = entity;
                                    param[1] = value;
                                    methodInfo.Invoke(null, param);
                                }
                            }
                        }
                        else
                        {
                            if (field.PropertySetInfo == null)
                            {
                                // The setter is cached from the runtime type of the first entity
                                // seen, as the getter is in ProcessAdditionalFields.
                                field.PropertySetInfo = Utilities.ObtainPropertySetMethod(entity.GetType(), field.PropertyName);
                                methodInfo = field.PropertySetInfo;
                            }
                            else
                            {
                                methodInfo = field.PropertySetInfo;
                            }

                            if (methodInfo != null)
                            {
                                // The value goes through the setter even when it is null.
                                object[] param = new object[1];
                                param[0] = value;
                                methodInfo.Invoke(entity, param);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns one page of changes since lastToken by fetching created or updated records and
        /// delete-log entries with the same token and merging them. The base fetchers below only
        /// log application, but it must not be null. Any error is logged and rethrown.
        /// </summary>
        public virtual ERPDataList GetChanges(CyraliaApplication application, string lastToken)
        {
            Logger.Debug(String.Format("Sage.Web.Services.DataObjects.CyraliaDataWrapper.GetChanges({0}, {1})", application, lastToken));
            if (application == null)
            {
                throw new ArgumentNullException("application");
            }

            try
            {
                ERPDataList erpDataArray = new ERPDataList();
                ERPDataList createAndUpdate = GetCreatedAndUpdated(application, lastToken);
                erpDataArray.DataList.AddRange(createAndUpdate.DataList);

                ERPDataList deleted = GetDeleted(application, lastToken);
                erpDataArray.DataList.AddRange(deleted.DataList);

                // Sorting after the merge puts both sets into the single order given by ERPData's
                // own comparison.
                erpDataArray.DataList.Sort();

                // For example, a full page of updates (AtEnd false) with all deletions read (AtEnd
                // true) gives false, so the caller keeps paging.
                erpDataArray.AtEnd = createAndUpdate.AtEnd && deleted.AtEnd;

                Logger.Debug("Sage.Web.Services.DataObjects.CyraliaDataWrapper.GetChanges complete.");
                return erpDataArray;
            }
            catch (Exception ex)
            {
                Logger.Error(String.Format("Error in GetChanges: {0}", ex.Message), ex);
                throw ex;
            }
        }

        /// <summary>
        /// Finds records past lastIdentity, capped at MaxRecords, and converts each one through
        /// ProcessEntity.
        /// </summary>
        protected virtual ERPDataList GetCreatedAndUpdated(CyraliaApplication application, string lastIdentity)
        {
            ERPDataList changes = new ERPDataList();
            int changeRetrieved = 0;
            int idErrorsRetrieved = 0;

            PersistentObjectCollection poc = EntityCollection;
            if (!string.IsNullOrEmpty(FIELD_OPLOCK))
            {
                // lastIdentity is turned back into bytes, so records compare on the same
                // row-version value that was written out as an identity.
                poc.Query.Filters.Add(new Filter(FIELD_OPLOCK, FilterOperator.GreaterThan, ConversionHelper.StringToByteArray(lastIdentity)));
                // Ordering by the same column keeps each page in token order.
                poc.Query.Sorts.Add(new Sort(FIELD_OPLOCK, true));
            }

            poc.Query.AllowPaging = AllowPagingType.Forwards;
            // The query is limited to MaxRecords rows, and the loop below applies the same cap to
            // the list.
            poc.Query.Max = MaxRecords;

            // populate Common Collection
            poc.Find();


            foreach (object entity in poc)
            {
                // Stops once MaxRecords changes have been collected.
                if (changes.DataList.Count >= MaxRecords)
                {
                    break;
                }
                ERPData changed = ProcessEntity(entity, lastIdentity);

                if (changed == null)
                {
                    idErrorsRetrieved++;
                    continue;
                }
                else
                {
                    changes.DataList.Add(changed);
                    changeRetrieved++;
                }
            }

            // Null results count toward the page size, so a page filled partly with unconvertible
            // records still reports that more remain. With MaxRecords 10, 7 changes and 3 nulls
            // give 10 and AtEnd false; 9 records in total give AtEnd true.
            if (changeRetrieved + idErrorsRetrieved >= MaxRecords)
            {
                changes.AtEnd = false;
            }
            else
            {
                changes.AtEnd = true;
            }

            return changes;
        }

        /// <summary>
        /// Reads the delete-log entries for this entity with OpLock past lastToken, optionally
        /// narrowed to one parent key compared as a string, and converts each through
        /// ProcessDeletion. No MaxRecords cap is applied, so every matching deletion is returned in
        /// one list.
        /// </summary>
        protected virtual ERPDataList GetDeleted(CyraliaApplication application, string lastToken, Object parentKey)
        {
            string logString = "Sage.Web.Services.DataObjects.CyraliaDataWrapper.GetDeleted";
            Logger.Debug(String.Format("{0}({1}, {2}, {3})", logString, application, lastToken, parentKey));

            try
            {
                ERPDataList erpDataList = new ERPDataList();
                DeleteLogs deleteLogs = DeleteLogsFactory.Factory.CreateNew();
                deleteLogs.Query.Filters.Add(new Filter("OpLock", FilterOperator.GreaterThan, ConversionHelper.StringToByteArray(lastToken)));
                deleteLogs.Query.Filters.Add(new Filter("EntityName", FilterOperator.Equal, DeleteLogEntityName));
                if (parentKey != null)
                {
                    deleteLogs.Query.Filters.Add(new Filter("ParentKey", FilterOperator.Equal, parentKey.ToString())); 
                }
                deleteLogs.Query.Sorts.Add(new Sort("OpLock", true));
                deleteLogs.Find();

                // An empty result skips the loop and returns an empty list.
                if (deleteLogs.First != null)
                {
                    foreach (DeleteLog deletion in deleteLogs)
                    {
                        erpDataList.DataList.Add(ProcessDeletion(deletion));
                    }
                }
                Logger.Debug(String.Format("{0} complete.", logString));
                return erpDataList;
            }
            catch (Exception ex)
            {
                String message = String.Format("Exception in {0}: {1}", logString, ex.Message);
                Logger.Error(message);
                throw new Exception(message, ex);
            }
        }

        /// <summary>
        /// Two-argument form used by GetChanges; it runs the same query without the parent-key
        /// filter. Errors already wrapped by the inner call are wrapped again with the same message
        /// prefix.
        /// </summary>
        protected virtual ERPDataList GetDeleted(CyraliaApplication application, string lastToken)
        {
            string logString = "Sage.Web.Services.DataObjects.CyraliaDataWrapper.GetDeleted";

            Logger.Debug(String.Format("{0}({1}, {2})", logString, application, lastToken));

            try
            {
                return GetDeleted(application, lastToken, null);
            }
            catch (Exception ex)
            {
                String message = String.Format("Exception in {0}: {1}", logString, ex.Message);
                Logger.Error(message);
                throw new Exception(message, ex);
            }
        }


        /// <summary>
        /// Determine whether the parameter identifies an existing entity.
        /// </summary>
        /// <param name="reference">The identity string representing an entity.</param>
        /// <returns>True if the parameter identifies an existing entity.</returns>
        public virtual bool Exists(string reference)
        {
            throw new Exception("This method should be overridden in a derived class");
        }

        /// <summary>
        /// Resource name of the embedded configuration XML. When it is empty, GetConfiguration
        /// builds the XML from the entity's extensions instead.
        /// </summary>
        protected virtual string ConfigurationFileName
        {
            get { return string.Empty; }
        }

        /// <summary>
        /// Key into the extension registry; when it is empty, GetConfiguration adds nothing from
        /// extensions.
        /// </summary>
        protected virtual string EntityName
        {
            get { return string.Empty; }
        }

        /// <summary>
        /// Return an XmlNode which contains information about changes which the Data Wrapper will apply to the
        /// Sage 200 database.
        /// </summary>
        public virtual XmlNode GetConfiguration()
        {
            try
            {
                Logger.Debug("Entering CyraliaDataWrapper::getConfiguration");

                string fileName = ConfigurationFileName;

                XmlDocument document = null;

                // The embedded resource is read only on the first call that has a file name; later
                // calls reuse the cached root.
                if (!string.IsNullOrEmpty(fileName) && _customisations == null)
                {
                    document = FileHelper.ReadXmlFromResource(Assembly.GetExecutingAssembly().FullName, fileName);
                    _customisations = document.DocumentElement;
                }

                string entityName = EntityName;
                if (!string.IsNullOrEmpty(entityName))
                {
                    EntityExtension entityExtension = EntityExtensionsCoordinator.Extensions.GetExtensionsForEntity(entityName);
                    if (entityExtension != null && entityExtension.Fields != null && entityExtension.Fields.Length > 0)
                    {
                        // Without a resource, an Entity element is built from the extension's own
                        // settings, and each attribute is written only when set, except IsPrimary,
                        // which is always written as y or n. For example, EntityName PriceBand
                        // gives MappingName "PriceBand Mapping" and TargetEntity PriceBand.
                        if (_customisations == null)
                        {
                            document = new XmlDocument();
                            XmlElement entityElement = document.CreateElement("Entity");
                            document.AppendChild(entityElement);

                            if (!string.IsNullOrEmpty(entityExtension.EntityName))
                            {
                                AppendAttribute(entityElement, "MappingName", entityExtension.EntityName + " Mapping");
                            }

                            if (!string.IsNullOrEmpty(entityExtension.Priority))
                            {
                                AppendAttribute(entityElement, "Winner", entityExtension.Priority);
                            }

                            if (!string.IsNullOrEmpty(entityExtension.Prefix))
                            {
                                AppendAttribute(entityElement, "Prefix", entityExtension.Prefix);
                            }

                            if (!string.IsNullOrEmpty(entityExtension.EntityName))
                            {
                                AppendAttribute(entityElement, "TargetEntity", entityExtension.EntityName);
                            }

                            if (entityExtension.SequenceNumber > 0)
                            {
                                AppendAttribute(entityElement, "SequenceNumber", entityExtension.SequenceNumber.ToString());
                            }

                            if (!string.IsNullOrEmpty(entityExtension.Direction))
                            {
                                AppendAttribute(entityElement, "Direction", entityExtension.Direction);
                            }

                            if (!string.IsNullOrEmpty(entityExtension.IDField))
                            {
                                AppendAttribute(entityElement, "IDField", entityExtension.IDField);
                            }

                            AppendAttribute(entityElement, "IsPrimary", (entityExtension.IsPrimaryTable ? "y" : "n"));

                            _customisations = document.DocumentElement;
                        }

                        // Field elements are added to the local document only when it was read or
                        // built in this call; a cached result already holds them.
                        if (document != null)
                        {
                            foreach (FieldExtension field in entityExtension.Fields)
                            {
                                // Each field becomes a Field element carrying its name, type,
                                // size, nullability as True or False, and caption.
                                XmlElement fieldElement = document.CreateElement("Field");
                                AppendAttribute(fieldElement, "Name", field.FieldName);
                                AppendAttribute(fieldElement, "Type", field.Type);
                                AppendAttribute(fieldElement, "Size", field.Size.ToString());
                                AppendAttribute(fieldElement, "Nullable", field.IsNullable.ToString());
                                AppendAttribute(fieldElement, "Caption", field.Caption);
                                document.DocumentElement.AppendChild(fieldElement);
                            }
                        }
                    }
                }

                // This may be null: with no resource name and no extension fields, nothing is
                // cached.
                return _customisations;
            }
            finally
            {
                Logger.Debug("Leaving ScyraliaDataWrapper::GetConfiguration");
            }
        }

        private void AppendAttribute(XmlElement element, string attributeName, string attributeValue)
        {
            // The attribute is created through the element's own document, because XmlDocument
            // requires nodes to belong to the document they are appended into.
            XmlAttribute attribute = element.OwnerDocument.CreateAttribute(attributeName);
            attribute.Value = attributeValue;
            element.Attributes.Append(attribute);
        }
    }
}
