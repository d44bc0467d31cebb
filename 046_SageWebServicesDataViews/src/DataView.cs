using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Reflection;
using System.Xml;
using Sage.Common.DataAccess;
using Sage.Common.Expressions;
using Sage.ObjectStore;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.DataViews
{
    /// <summary>
    /// Base class for the abstract DataView class. Deals with the default behaviours of DataViews and
    /// includes functionality for querying a view and receiving results of the query.
    /// </summary>
    public abstract class DataView : IDataView
    {
        #region Abstract Methods
        /// <summary>
        /// Returns a reference to the view's underlying view class.
        /// </summary>
        protected abstract Sage.Common.DataAccess.ViewCollection DataObject { get; }
        /// <summary>
        /// Returns the defined list of fields exposed by the view.
        /// </summary>
        protected abstract String[] Fields { get; }
        /// <summary>
        /// Defines the xml file storing the view's definition.
        /// </summary>
        protected abstract String XMLFileName { get; }
        #endregion

        #region Members

        /// <summary>
        /// Cached after the first successful read in GetCustomisations; never cleared, so a later
        /// change to CustomisationFileName on the same instance is not picked up.
        /// </summary>
        private XmlNode _customisations;
        /// <summary>
        /// Set only by GetSchema. GetFieldType and IsDateTimeField call GetSchema when this is
        /// null, so the schema loads lazily on first lookup.
        /// </summary>
        private XmlNode _fieldList;

        #endregion

        #region Public Functions
        /// <summary>
        /// Used by FetchData as the list name passed to ProcessResults.
        /// </summary>
        public abstract String Name { get; }
        /// <summary>
        /// Column that replaces the generic filter name "intforeignid" in ApplyFilters, so callers
        /// can filter on a view's parent key without knowing its real column name.
        /// </summary>
        public abstract string ForeignID { get; }

        /// <summary>
        /// Method to apply listing filters to Data Views.
        /// </summary>
        /// <param name="collection">Sage Data Access Layer native ViewCollection object</param>
        /// <param name="orderBy">List of sorts to order by</param>
        public virtual void ApplySorts(Sage.Common.DataAccess.ViewCollection collection, List<OrderBy> orderBy)
        {
            if (collection == null)
            {
                throw new ArgumentNullException("collection");
            }

            if (orderBy == null)
            {
                throw new ArgumentNullException("orderBy");
            }

            // Sorts are appended to any already on the query. Calling this twice on the same
            // collection stacks duplicate sort clauses.
            foreach (var order in orderBy)
            {
                collection.Query.Sorts.Add(new Sage.ObjectStore.Sort(order.Name, order.Ascending));
            }
        }

        /// <summary>
        /// Method to add listing filters to the Data View.
        /// </summary>
        /// <param name="collection">Sage Data Access Layer native ViewCollection object</param>
        /// <param name="filterBy">List of filters to apply</param>
        public virtual void ApplyFilters(Sage.Common.DataAccess.ViewCollection collection, List<FilterBy> filterBy)
        {
            if (collection == null)
            {
                throw new ArgumentNullException("collection");
            }

            if (filterBy == null)
            {
                throw new ArgumentNullException("filterBy");
            }

            foreach (var filter in filterBy)
            {
                string fieldName = filter.Name;

                // The match is exact and case-sensitive. "IntForeignId" is passed through
                // unchanged as a literal field name.
                if (fieldName == "intforeignid")
                {
                    fieldName = this.ForeignID;
                }

                string fieldValue = filter.Value;
                // A null result means the operator has no scalar equivalent. Only In and NotIn are
                // then handled; any other unmapped operator is dropped without error, so the query
                // runs less filtered than requested.
                Sage.Common.Data.FilterOperator? filterOperator = Helper.ConvertFilterType(filter.Operator);

                if (filterOperator.HasValue)
                {
                    collection.Query.Filters.Add(new Sage.ObjectStore.Filter(fieldName, filterOperator.Value, fieldValue));
                }
                else if (filter.Operator == Sage.Web.Services.Framework.FilterOperator.In || filter.Operator == Sage.Web.Services.Framework.FilterOperator.NotIn)
                {
                    InOperator inOperator = InOperator.Contained;
                    if (filter.Operator == Sage.Web.Services.Framework.FilterOperator.NotIn)
                    {
                        inOperator = InOperator.NotContained;
                    }

                    // In and NotIn take the list in filter.Values, while scalar operators use
                    // filter.Value. Each branch ignores the other property.
                    collection.Query.Filters.Add(InFilter.CreateNew(fieldName, inOperator, filter.Values));
                }
            }
        }

        /// <summary>
        /// Throws ArgumentNullException if the schema cannot be loaded, because GetFieldType does.
        /// A name missing from the schema returns false, since its type comes back as an empty
        /// string.
        /// </summary>
        private bool IsDateTimeField(string columnName)
        {
            if (string.IsNullOrEmpty(columnName))
            {
                throw new ArgumentNullException("columnName");
            }

            bool retVal = false;

            if (this._fieldList == null)
            {
                GetSchema();
            }

            string type = GetFieldType(columnName);

            if (type.Equals("datetime", StringComparison.InvariantCultureIgnoreCase))
            {
                retVal = true;
            }

            return retVal;
        }

        /// <summary>
        /// Returns a collection of data held within the DAL view with the fields that was requested
        /// </summary>
        /// <param name="viewName">Name of the view being accessed</param>
        /// <param name="collection">DAL collection with query results attached</param>
        /// <param name="fields">Field list to return over service (Schema Column Id)</param>
        public virtual ERPDataList ProcessResults(string viewName, Sage.Common.DataAccess.ViewCollection collection, string[] fields)
        {
            // Arrays and collections format as their type names here, so this logs the view name
            // and little else.
            Sage.Web.Services.Framework.Logger.GetLogger().Debug(string.Format("({0}, {1}, {2})", viewName, collection, fields));

            if (viewName == null)
            {
                throw new ArgumentNullException("viewName");
            }

            if (collection == null)
            {
                throw new ArgumentNullException("collection");
            }

            if (fields == null)
            {
                throw new ArgumentNullException("fields");
            }

            ERPDataList viewResult;

            try
            {
                viewResult = new ERPDataList(viewName);

                // Add each returned row.
                foreach (Sage.Common.DataAccess.View v in collection)
                {
                    ERPData erpd = new ERPData();

                    // Add all of the fields that we need.
                    foreach (var f in fields)
                    {
                        try
                        {
                            // A field name absent from the row makes the indexer throw. The
                            // wrapper names the failing field so the error can be traced to an
                            // entry in Fields.
                            erpd.DataList.Add(f, v.Fields[f].Value);
                        }
                        catch (Exception fex)
                        {
                            // Rethrown inside the outer try, which logs it and wraps it again. The
                            // caller therefore sees two layers of Exception around the original.
                            throw new Exception("Error adding field " + f + " to view.", fex);
                        }
                    }

                    viewResult.DataList.Add(erpd);
                }

                Sage.Web.Services.Framework.Logger.GetLogger().Debug("Complete");
            }
            catch (Exception ex)
            {
                Sage.Web.Services.Framework.Logger.GetLogger().Error(ex.Message, ex);
                // ex.Message is kept as the outer message, so the cause is readable without
                // unwrapping InnerException.
                throw new System.Exception(ex.Message, ex);
            }

            return viewResult;
        }

        /// <summary>
        /// Virtual so a derived view can name the assembly that holds its FieldList resource.
        /// </summary>
        protected virtual string GetExecutingAssembly()
        {
            return Assembly.GetExecutingAssembly().FullName;
        }

        /// <summary>
        /// Fetches data for view
        /// </summary>
        /// <param name="orderBy">List of sorts to order by</param>
        /// <param name="filterBy">List of filters to apply</param>
        /// <returns>Collection of results</returns>
        public virtual ERPDataList FetchData(List<OrderBy> orderBy, List<FilterBy> filterBy)
        {
            Sage.Web.Services.Framework.Logger.GetLogger().Debug(String.Format("({0}, {1})", orderBy, filterBy));

            if (orderBy == null)
            {
                throw new ArgumentNullException("orderBy");
            }

            if (filterBy == null)
            {
                throw new ArgumentNullException("filterBy");
            }

            try
            {
                Sage.Common.DataAccess.ViewCollection view = DataObject;
                if (view == null)
                {
                    // This reaches the outer catch, is logged and rethrown as a plain Exception
                    // whose message is the parameter-name text.
                    throw new ArgumentNullException("No Data Object available");
                }

                String[] fields = this.Fields;

                // Filters and sorts go onto the shared DataObject query before Find. DataObject
                // comes from one collection field per instance, so every call on the same view
                // instance adds more clauses to that query.
                ApplyFilters(view, filterBy);
                ApplySorts(view, orderBy);

                // Runs the query. Rows are read only after this, in ProcessResults.
                view.Find();

                ERPDataList results = ProcessResults(this.Name, view, fields);
                Sage.Web.Services.Framework.Logger.GetLogger().Debug("Complete");
                return results;
            }
            catch (Exception ex)
            {
                Sage.Web.Services.Framework.Logger.GetLogger().Error(ex.Message, ex);
                throw new System.Exception(ex.Message, ex);
            }
        }

        /// <summary>
        /// Returns an XMLDocument containing the list of fields of the view, their properties, their type,
        /// their column name in the DAL and their SystemDescription (used in ISV screen configuration)
        /// </summary>
        /// <returns>XML Document containing DataView metadata</returns>
        public virtual XmlNode GetSchema()
        {
            try
            {
                Logger.Debug("Entering DataView::GetSchema");

                string fileName = XMLFileName;
                XmlDocument xdFieldList = null;
                // Unlike GetCustomisations, this reads the resource again on every call and
                // reassigns _fieldList; nothing is cached here.
                xdFieldList = FileHelper.ReadXmlFromResource(GetExecutingAssembly(), fileName);
                if (xdFieldList != null)
                {
                    // Stamps ExternalPrefix on the root as a "Prefix" attribute so consumers of
                    // the schema can see the view's external field prefix.
                    XmlAttribute xa = xdFieldList.CreateAttribute("Prefix");
                    xa.Value = ExternalPrefix;
                    xdFieldList.DocumentElement.Attributes.Append(xa);
                    _fieldList = xdFieldList.DocumentElement;
                    return _fieldList;
                }
                // _fieldList keeps its previous value when the resource is missing.
                return null;
            }
            finally
            {
                Logger.Debug("Leaving DataView::GetSchema");
            }
        }
        /// <summary>
        /// Returns the customisations document of the view, read once from the embedded resource
        /// named by CustomisationFileName.
        /// </summary>
        /// <returns>Customisations root node, or null if the view has none</returns>
        public virtual XmlNode GetCustomisations()
        {
            try
            {
                Logger.Debug("Entering DataView::GetCustomisations");

                string fileName = CustomisationFileName;
                // An empty name means the view defines no customisations, and null is returned
                // without touching the cache.
                if (string.IsNullOrEmpty(fileName))
                {
                    return null;
                }

                if (_customisations == null)
                {
                    XmlDocument dvc = null;
                    // Always reads from this base assembly, not GetExecutingAssembly(). A derived
                    // view's customisation resource must therefore live in this assembly.
                    dvc = FileHelper.ReadXmlFromResource(Assembly.GetExecutingAssembly().FullName, fileName);
                    _customisations = dvc.DocumentElement;
                }
                return _customisations;
            }
            finally
            {
                Logger.Debug("Leaving DataView::GetCustomisations");
            }
        }

        /// <summary>
        /// Gets the field type.
        /// </summary>
        /// <param name="fieldName">The Field name from the DataView to query the .XML for</param>
        /// <returns>The Field Type (.NET Native) or String.Empty if not found</returns>
        public String GetFieldType(string fieldName)
        {
            if (string.IsNullOrEmpty(fieldName))
            {
                throw new ArgumentNullException("fieldName");
            }

            string fieldType = string.Empty;

            if (this._fieldList == null)
            {
                GetSchema();
            }

            if (this._fieldList == null)
            {
                throw new ArgumentNullException("Field List is null");
            }

            // Scans only direct children of the schema root. The first case-insensitive match on
            // its Name attribute wins; an entry without a Type attribute yields an empty string.
            foreach (XmlElement ele in this._fieldList.ChildNodes)
            {
                XmlAttribute attrName = ele.Attributes["Name"];

                if (attrName != null && attrName.Value.Equals(fieldName, StringComparison.InvariantCultureIgnoreCase))
                {
                    XmlAttribute attrType = ele.Attributes["Type"];

                    if (attrType == null)
                    {
                        // Leave the loop
                        break;
                    }

                    fieldType = attrType.Value;

                    break;
                }
            }

            return fieldType;
        }

        #endregion

        #region Properties

        public virtual string ExternalPrefix { get { return string.Empty; } }
        public virtual Dictionary<string, object> ExcludePrefix
        {
            get
            {
                // Returns a new case-insensitive dictionary on each get, so overrides can add keys
                // without affecting other calls.
                return new Dictionary<string, object>(StringComparer.CurrentCultureIgnoreCase);
            }
        }

        public virtual string CustomisationFileName { get { return string.Empty; } }
        public virtual string Context { get {  return string.Empty; } }
        #endregion
    }
}
