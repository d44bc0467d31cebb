using System;
using System.IO;
using System.Collections;
using System.Xml;
using System.Xml.XPath;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.BusinessLogic
{
    /// <summary>
    /// Mappings Class
    /// Loads xml mappings documents from file.
    /// <para>These are then used in the Sage 200 WebService. </para>
    /// </summary>
    public class Mappings
    {
        // path to external xml file extending mapping functionality
        private const string PATHTOXML = @"\App_Code\FensaTec\Configuration\EntityMappingsExtensions.xml";

        /// <summary>
        /// Mappings are loaded when the object is constructed, so any load or merge failure is
        /// thrown from the constructor.
        /// </summary>
        public Mappings(string entityName)
        {
            GetMappings(entityName);
        }

        /// <summary>
        /// Mapping values hashtable object
        /// </summary>
        private System.Collections.Hashtable _mappings;

        private System.Collections.Hashtable MappingValues
        {
            get
            {
                // The table is created on first use, so lookups never see a null table even before
                // loading.
                if (_mappings == null)
                    _mappings = new System.Collections.Hashtable();
                return _mappings;
            }
        }

        /// <summary>
        /// Indicates whether or not a mapping exists.
        /// </summary>
        /// <param name="cyraliaMapping">The Sage 200 mapping.</param>
        /// <returns>If the mappings exists.</returns>
        public bool ContainsKey(string cyraliaMapping)
        {
            // A null or empty key throws rather than returning false.
            if (string.IsNullOrEmpty(cyraliaMapping))
            {
                throw new ArgumentNullException("cyraliaMapping");
            }
            bool containsKey = false;
            if (MappingValues.ContainsKey(cyraliaMapping))
            {
                containsKey = true;
            }
            return containsKey;
        }

        /// <summary>
        /// Returns the mapped entity corresponding to the given Sage 200 mapping.
        /// </summary>
        /// <param name="cyraliaMapping">The Sage 200 mapping.</param>
        /// <returns>The corresponding mapping key.</returns>
        public string GetMappedValue(string cyraliaMapping)
        {
            if (string.IsNullOrEmpty(cyraliaMapping))
            {
                throw new ArgumentNullException("cyraliaMapping");
            }
            // An unmapped key returns an empty string, not null, so callers cannot tell it apart
            // from a mapping to an empty value.
            string value = string.Empty;
            if (ContainsKey(cyraliaMapping))
            {
                // The table stores Mapping objects under the ERP name, and the CRM name is read
                // from Key.
                value = ((Mapping)MappingValues[cyraliaMapping]).Key;
            }
            return value;
        }

        /// <summary>
        /// Gets mappings
        /// This will load the default EntityMappings.xml residing in the Resources Dll
        /// then attempt to merge in extensions from EntityMappingsExtensions.xml placed in the same directory
        /// as the sdk.
        /// </summary>
        /// <param name="entityName">entity name as found in the entity definition xml file.</param>
        private void GetMappings(string entityName)
        {
            string _name = PATHTOXML;
            Logger.Debug("Private GetMappings called");

            // read resource dll to get standard mappings xml, read file externally to determine which method is appropriate
            XmlDocument xmlStandardMappingDoc = new XmlDocument();
            // A null resolver stops external references in the XML from being fetched while the
            // documents load.
            xmlStandardMappingDoc.XmlResolver = null;
            try
            {
                // The standard mappings are embedded in the resources assembly. If they are
                // missing or invalid, loading stops.
                xmlStandardMappingDoc.LoadXml(FileHelper.ReadFromResource("Sage.Web.Services.Resources", "Sage.Web.Services.Resources.CRM.XML.SageEntityMappings.xml"));
            }
            catch (Exception e)
            {
                throw new Exception("Failed to Load customisations from Resource", e);
            }

            XmlDocument xmlExternalMappingDoc = new XmlDocument();
            xmlExternalMappingDoc.XmlResolver = null;
            // The extension file path is the application path followed by PATHTOXML, which begins
            // with a backslash.
            string externalMappingFileName = CyraliaIntegrator.ApplicationPath + PATHTOXML;
            // check whether file exists externally
            if (File.Exists(externalMappingFileName))
            {
                // merge internal standard xml with external xml
                try
                {
                    xmlExternalMappingDoc.LoadXml(FileHelper.ReadFromFile(CyraliaIntegrator.ApplicationPath + PATHTOXML));
                    // When the extension file has no node for this entity, this returns null and
                    // the next line throws, which is reported as a merge failure.
                    XmlNode xmlExternalSpecificEntityNode = xmlExternalMappingDoc.SelectSingleNode("/mappings/" + entityName);
                    XmlNodeList mappingElements = xmlExternalSpecificEntityNode.ChildNodes;
                    //only merge if there have been any specified
                    if (mappingElements.Count > 0)
                    {
                        foreach (XmlNode node in mappingElements)
                        {
                            // Each extension child is added to the end of this entity's node in
                            // the standard document. It never replaces an existing one.
                            XmlNode destinationNode = xmlStandardMappingDoc.SelectSingleNode("/mappings/" + entityName);
                            // ImportNode copies the node into the standard document's ownership,
                            // which is required before it can be appended there.
                            XmlNode sourceNode = xmlStandardMappingDoc.ImportNode(node, true);
                            destinationNode.AppendChild(sourceNode);
                        }
                    }
                }
                catch (Exception externalError)
                {
                    // Any merge error is logged and thrown again, so a broken extension file
                    // blocks all mappings for the entity.
                    Logger.Error("GetMappings Failed merging external xml file", externalError);
                    throw new Exception("Failed to merge EntityMappingsExtensions.xml", externalError);
                }
            }
            else
            {
                Logger.Debug(externalMappingFileName + " does not exist.");
            }

            // merge of standard xml and external xml successfully completed
            // load merged data into mapping values hashtable
            XmlNode specificEntityNodes = xmlStandardMappingDoc.SelectSingleNode("/mappings/" + entityName);
            // Every child must be an element with both a "crm" and an "erp" attribute. A comment
            // node or a missing attribute throws.
            foreach (XmlElement mappingElement in specificEntityNodes)
            {
                Mapping mapping = new Mapping(mappingElement.Attributes["crm"].Value);
                // Hashtable.Add throws on a duplicate ERP name, so an extension cannot override a
                // standard mapping.
                MappingValues.Add(mappingElement.Attributes["erp"].Value, mapping);
            }
            Logger.Debug("Private GetMappings completed successfully");
        }
    }
}
