using System;
using System.Xml;

namespace Sage.Web.Services.Framework
{
    /// <summary>
    /// Static helpers that graft nodes from one XML document into another.
    /// </summary>
    public class XMLHelper
    {
        #region Public Methods

        /// <summary>
        /// Merge the supplied source document into the target whereever the supplied
        /// XPath is found.
        /// 
        /// Uses a namespace manager for the target document to support XPath operations
        /// against documents that use a default namespace.
        /// </summary>
        /// <param name="targetDocument">The target document</param>
        /// <param name="customisation">The node to merge</param>
        /// <param name="targetRootXPath">The xpath in target at which insertion of the source should take place</param>
        public static void MergeDocuments( XmlDocument targetDocument, XmlNode customisation, string targetRootXPath )
        {
            Logger.Debug("XMLHelper:MergeDocuments");
            
            // check arguments have been specified
            if ( null == targetDocument )
            {
                throw new ArgumentNullException("targetDocument");
            }

            // check arguments have been specified
            if ( null == customisation )
            {
                throw new ArgumentNullException("customisations");
            }

            if ( null == targetRootXPath )
            {
                throw new ArgumentNullException("targetRootXPath");
            }

            // Manage the namespaces in the target document
            XmlNamespaceManager namespaces = new XmlNamespaceManager( targetDocument.NameTable );
            // Prefixes declared on the customisation's root element are registered so that XPath
            // prefixes resolve against the target.
            foreach ( XmlAttribute attribute in customisation.SelectSingleNode("/*").Attributes )
            {
                if ( attribute.Prefix == "xmlns" )
                {
                    namespaces.AddNamespace( attribute.LocalName, attribute.Value );
                }
            }

            // merge modifications into the document
            foreach ( XmlNode node in customisation.ChildNodes )
            {
                // don't include comments
                if (node.NodeType != XmlNodeType.Comment)
                {
                    XmlNode clone = node.CloneNode(true);

                    // SelectSingleNode returns the first match only; if nothing matches, target is
                    // null and AppendChild throws.
                    XmlNode target = targetDocument.SelectSingleNode(targetRootXPath, namespaces);
                    // Nodes must be imported into the target document before they can be appended
                    // there.
                    XmlNode newNode = targetDocument.ImportNode(clone, true);

                    target.AppendChild(newNode);
                }
            }

            Logger.Debug("XMLHelper:MergeDocuments completed sucessfully");
        }

        /// <summary>
        /// Recursively walks the customisation. Each XSD-namespace node is appended to the sequence
        /// of the xsd:element whose name matches its parent's name, so the xsd prefix must be
        /// declared on the customisation root.
        /// </summary>
        public static void MergeSchemaCustomisations(XmlDocument targetDocument, XmlNode customisation)
        {
            Logger.Debug("XMLHelper:MergeSchemaCustomisations");

            // check arguments have been specified
            if (null == targetDocument)
            {
                throw new ArgumentNullException("targetDocument");
            }

            // check arguments have been specified
            if (null == customisation)
            {
                throw new ArgumentNullException("customisations");
            }

            // Manage the namespaces in the target document
            XmlNamespaceManager namespaces = new XmlNamespaceManager(targetDocument.NameTable);
            foreach (XmlAttribute attribute in customisation.SelectSingleNode("/*").Attributes)
            {
                if (attribute.Prefix == "xmlns")
                {
                    namespaces.AddNamespace(attribute.LocalName, attribute.Value);
                }
            }

            // merge modifications into the document
            foreach (XmlNode node in customisation.ChildNodes)
            {
                // don't include comments
                if (node.NodeType != XmlNodeType.Comment)
                {
                    if ( node.NamespaceURI == "http://www.w3.org/2001/XMLSchema" )
                    {
                        // Parent name goes into the XPath unescaped, so a name containing an
                        // apostrophe breaks the expression.
                        string xPath = "//xsd:element[@name='" + node.ParentNode.Name + "']/xsd:complexType/xsd:sequence";

                        XmlNode clone = node.CloneNode(true);

                        XmlNode target = targetDocument.SelectSingleNode(xPath, namespaces);
                        XmlNode newNode = targetDocument.ImportNode(clone, true);

                        target.AppendChild(newNode);
                    }
                    // Recursion stops at a node that was already copied whole with its descendants.
                    else if (node.HasChildNodes)
                        MergeSchemaCustomisations(targetDocument, node);
                }
            }

            Logger.Debug("XMLHelper:MergeSchemaCustomisations completed sucessfully");
        }

        #endregion
    }
}
