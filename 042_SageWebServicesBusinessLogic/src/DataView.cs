#region System References
using System;
using System.Xml;
using System.Collections.Generic;

#endregion
#region Sage 200 References
using CalbeLor.SAA.Client;
using Sage.Web.Services.Framework;
using Sage.Web.Services.DataObjects;
#endregion
namespace Sage.Web.Services.BusinessLogic
{
    /// <summary>
    /// Serves schemas, customisations, prefixes, field types and query results for the views listed
    /// by DataViewFactory.
    /// </summary>
    public class DataView
    {
        public DataView() {}
        
        #region Query Methods

        /// <summary>
        /// Gets the Schemas For the CRM->ERP Views
        /// </summary>
        /// <returns>XmlNode with Schemas of Views</returns>
        public XmlNode GetViewSchemas()
        {
            // use a try-catch to log any exceptions 
            try
            {
                // Paired with the debug line in finally, so entry and exit are logged even when an
                // exception escapes.
                Logger.Debug("Entering DataView::GetViewSchemas");

                // create the xml document
                XmlDocument viewSchemaDoc = new XmlDocument();

                // create the root node
                XmlNode root = viewSchemaDoc.CreateElement("SchemaRoot");
                // The root must be the document element, since that element is what the method
                // returns.
                viewSchemaDoc.AppendChild(root);

                // get a list of the views
                List<string> viewNames = DataViewFactory.Factory.GetAllViewNames();

                // for each view name 
                foreach (string name in viewNames)
                {
                    // get the view from the factory 
                    IDataView viewObject = DataViewFactory.Factory.GetView(name);
                    // A name the factory lists but cannot build is skipped, so the result can hold
                    // fewer schemas than there are names.
                    if (viewObject != null)
                    {
                        // get the schema from the view 
                        XmlNode viewNode = viewObject.GetSchema();

                        // create a schema node 
                        XmlNode schemaNode = viewSchemaDoc.CreateElement("Schema");

                        // create and add the Name attribute
                        XmlAttribute schemaNameAttribute = viewSchemaDoc.CreateAttribute("Name");
                        // The view name is what lets the caller match each schema to its view.
                        schemaNameAttribute.Value = name;
                        schemaNode.Attributes.Append(schemaNameAttribute);

                        // create and add the IDField Attribute
                        XmlAttribute schemaIDAttribute = viewSchemaDoc.CreateAttribute("IDField");
                        // The IDField attribute is always appended with no value, so callers see
                        // it present but empty.
                        schemaNode.Attributes.Append(schemaIDAttribute);
                        
                        // allow the outer xml to match
                        string outerXml = viewNode.OuterXml;
                        // set the innerXML of the node 
                        schemaNode.InnerXml = viewNode.OuterXml;
                        // add to the root node
                        root.AppendChild(schemaNode); 
                    }
                }
                // Returns the SchemaRoot element; with no views it is an empty SchemaRoot rather
                // than null.
                return viewSchemaDoc.DocumentElement;
            }
            catch (Exception ex)
            {
                // The exception is logged here before it is thrown on to the caller.
                Logger.Error("Unable to Get View Schemas: " + ex.Message, ex);
                // throw ex resets the stack trace, so the logged exception above holds the
                // original trace.
                throw ex;
            }
            finally
            {
                Logger.Debug("Leaving DataView::GetViewSchemas");
            }
        }

        /// <summary>
        /// Gets the Results of a GetChanges call for a particular entity
        /// </summary>
        /// <param name="entityName">Name of Entity </param>
        /// <param name="orderBy">Ordering of returned results (sequential)</param>
        /// <param name="filterBy">Filters to apply to returned results (logical AND)</param>
        /// <returns>ERP Changes</returns>
        public ERPDataList GetDataViewResults(string entityName, List<OrderBy> orderBy, List<FilterBy> filterBy)
        {
            // Entity name is logged on entry and exit so a failing query can be traced to its
            // view.
            Logger.Debug("Entering DataView::GetDataViewResults for entity: " + entityName);
            ERPDataList data = null;

            try
            {
                DataViewQuery viewQuery = new DataViewQuery();
                // Filter list comes before order list here, the reverse of this method's own
                // parameters.
                data = viewQuery.GetDataResult(entityName, filterBy, orderBy);
            }
            catch (Exception exc)
            {
                Logger.Error("Exception passing through DataView::GetDataViewResults for entity: " + entityName);
                Logger.Error("Exception Message: " + exc.Message);
                // Only the message is logged, so the stack trace must come from the caller's
                // handler.
                throw exc;
            }
            finally
            {
                Logger.Debug("Leaving DataView::GetDataViewResults for entity: " + entityName);
            }

            // Only reached when the query did not throw, so data holds the query result.
            return data;
        }

        /// <summary>
        /// should build a view for the customisation of the 
        /// end data
        /// </summary>
        /// <returns></returns>
        public List<DataViewCustomisation> GetViewCustomisations()
        {

            // use a try-catch to log any exceptions 
            try
            {
                Logger.Debug("Entering DataView::GetViewCustomisations");

                // init the list
                List<DataViewCustomisation> customisations = new List<DataViewCustomisation>();

                // get a list of the views
                List<string> viewNames = DataViewFactory.Factory.GetAllViewNames();

                // for each view name 
                foreach (string name in viewNames)
                {
                    // Views with no customisation give null and are left out, so the list may be
                    // shorter than the view names or empty.
                    DataViewCustomisation viewCustomisation = this.GetCustomisationForView(name);
                    if (viewCustomisation != null)
                        customisations.Add(viewCustomisation);

                }
                // return the value
                return customisations;
            }
            catch (Exception ex)
            {
                Logger.Error("Unable to Get View Customisation: " + ex.Message, ex);
                // Logged with the exception before it goes on to the caller.
                throw ex;
            }
            finally
            {
                Logger.Debug("Leaving DataView::GetViewCustomisations");
            }
        }

        /// <summary>
        /// Returns null when the view is unknown or has no customisation; exceptions are not logged
        /// here, only passed on.
        /// </summary>
        public DataViewCustomisation GetCustomisationForView(string viewName)
        {
            try
            {
                Logger.Debug("Entering DataView::GetCustomisationForView");

                DataViewCustomisation viewCustomisation = null;

                // get the view from the factory 
                IDataView viewObject = DataViewFactory.Factory.GetView(viewName);
                if (viewObject != null)
                {
                    // get the schema from the view 
                    XmlNode viewCustomisationNode = viewObject.GetCustomisations();
                    // A view with no customisation xml yields null even though its prefix exists.
                    if (viewCustomisationNode != null)
                    {
                        // get the external prefix 
                        string externalPrefix = viewObject.ExternalPrefix;

                        // build the customisation value
                        viewCustomisation = new DataViewCustomisation();
                        viewCustomisation.Prefix = externalPrefix;
                        viewCustomisation.Customisation = viewCustomisationNode;
                        // Prefix and ExcludePrefix are copied together so the CRM applies them as
                        // a pair.
                        viewCustomisation.ExcludePrefix = viewObject.ExcludePrefix;
                    }
                }
                // return value
                return viewCustomisation;
            }

            finally
            {
                Logger.Debug("Leaving DataView::GetCustomisationForView");
            }
        }

        /// <summary>
        /// Unlike GetCustomisationForView, this returns prefix data for any known view, customised
        /// or not; unknown views give null.
        /// </summary>
        public DataViewPrefix GetViewPrefixInformation(string viewName)
        {
            try
            {
                Logger.Debug("Entering DataView::GetViewPrefixInformation");

                DataViewPrefix viewPrefix = null;

                // get the view from the factory 
                IDataView viewObject = DataViewFactory.Factory.GetView(viewName);
                if (viewObject != null)
                {
                    viewPrefix = new DataViewPrefix();
                    viewPrefix.Prefix = viewObject.ExternalPrefix;
                    viewPrefix.ExcludePrefix = viewObject.ExcludePrefix;
                }
                // return value
                return viewPrefix;
            }

            finally
            {
                Logger.Debug("Leaving DataView::GetViewPrefixInformation");
            }
        }

        /// <summary>
        /// Null or empty names throw ArgumentNullException even when the value is empty.
        /// </summary>
        public string GetFieldType(string viewName, string fieldName)
        {
            if (string.IsNullOrEmpty(viewName))
            {
                throw new ArgumentNullException("viewName");
            }
            if (string.IsNullOrEmpty(fieldName))
            {
                throw new ArgumentNullException("fieldName");
            }

            // An unknown view yields an empty string rather than null or an exception.
            String fieldType = String.Empty;
            IDataView dataView = DataViewFactory.Factory.GetView(viewName);
            if (dataView != null)
            {
                fieldType = dataView.GetFieldType(fieldName);
            }
            return fieldType;
        }
        #endregion
    }

   /// <summary>
    /// this class represents a set of customisation to be applied to the view results
    /// remotely from the CRM system from the design page
    /// </summary>
    public class DataViewCustomisation : DataViewPrefix
    {
        private XmlNode _customisation;

        /// <summary>
        /// Inherits Prefix and ExcludePrefix from DataViewPrefix and adds the customisation xml.
        /// </summary>
        public DataViewCustomisation() : base() {}

        /// <summary>
        /// the customisation xml node 
        /// </summary>
        public XmlNode Customisation
        {
            get
            {
                return _customisation;
            }
            set
            {
                _customisation = value;
            }
        }
        
    }

}
