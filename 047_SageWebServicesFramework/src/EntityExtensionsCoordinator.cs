using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using System.IO;

namespace Sage.Web.Services.Framework
{
    /// <summary>
    /// Singleton class to manage all the entity extension dll data
    /// </summary>
    public class EntityExtensionsCoordinator
    {
        #region Fields

        // member variable collection of entity extensions
        private List<EntityExtension> _extensions;

        // member variable for singleton
        private static EntityExtensionsCoordinator _extension;

        /// <summary>
        /// Guards both creation of the singleton and loading of the extension files.
        /// </summary>
        private static object lockObject = new object();

        #endregion

        #region Constructor

        private EntityExtensionsCoordinator()
        {
        }

        #endregion

        #region Properties

        /// <summary>
        /// gets a new object if not already created or the existing object
        /// </summary>
        public static EntityExtensionsCoordinator Extensions
        {
            get
            {
                lock (lockObject)
                {
                    // Creation happens inside the lock, so only one instance is ever built.
                    if (_extension == null)
                    {
                        _extension = new EntityExtensionsCoordinator();
                    }
                }
                return _extension;
            }
        }

        #endregion

        #region Key Methods

        /// <summary>
        /// Searches list of entities and returns a extension object if
        /// available.
        /// </summary>
        /// <param name="EntityName"></param>
        /// <returns></returns>
        public EntityExtension GetExtensionsForEntity(string EntityName)
        {
            if (string.IsNullOrEmpty(EntityName))
            {
                throw new ArgumentNullException("EntityName");
            }
            //find required object
            EntityExtension extension = null;
            // Loads lazily on first use; the null check and the load run under the lock, so other
            // threads wait until the list is complete.
            lock (lockObject)
            {
                if (_extensions == null)
                {
                    LoadEntityExtensions();
                }
            }

            foreach (EntityExtension ee in _extensions)
            {
                // Entity names match case-insensitively; returns null when nothing matches.
                if (ee.EntityName.Equals(EntityName, StringComparison.InvariantCultureIgnoreCase))
                {
                    extension = ee;
                    break;
                }
            }
            return extension;
        }

        /// <summary>
        /// Gets all the current extensions
        /// </summary>
        /// <returns></returns>
        public List<EntityExtension> GetAllExtensions()
        {
            // Returns the live list, so changes made by a caller affect every later lookup.
            lock (lockObject)
            {
                if (_extensions == null)
                {
                    LoadEntityExtensions();
                }
            }
            return _extensions;
        }

        /// <summary>
        /// Method to remove the current extensions from the main memory
        /// </summary>
        public void DropEntityExtensions()
        {

            // Clears the cache so the next call reloads the files from disk.
            _extensions = null;
        }

        #endregion

        #region Private Helper Methods

        /// <summary>
        /// Private Helper to load the extension files.
        /// </summary>
        private void LoadEntityExtensions()
        {
            lock (lockObject)
            {
                // Starting with a new list means a reload never keeps entries from an earlier
                // load.
                this._extensions = new List<EntityExtension>();

                string extensionFolder = Utilities.GetExtensionsPath();
                // Check the directory exists
                if (System.IO.Directory.Exists(extensionFolder))
                {
                    // read all files in xml directory
                    string[] fileNames = System.IO.Directory.GetFiles(extensionFolder, "*.xml");

                    // looping through found files
                    XmlSerializer s = new XmlSerializer(typeof(EntityExtension));
                    foreach (string fileName in fileNames)
                    {
                        EntityExtension entity = null;
                        //look through and deserialise into entityextension object
                        XmlDocument doc = new XmlDocument();
                        // No resolver on either reader, so no external entities or DTDs are
                        // fetched.
                        doc.XmlResolver = null;
                        doc.Load(fileName);
                        String xmlString = doc.InnerXml;
                        XmlReader reader = new XmlTextReader(new StringReader(xmlString)) { XmlResolver = null };
                        try
                        {
                            // A file that fails to deserialize or merge is logged and skipped; the
                            // remaining files still load.
                            entity = (EntityExtension)s.Deserialize(reader);
                            MergeExtensions(entity);
                        }
                        catch (Exception)
                        {
                            Logger.Fatal("Failed to load Entity Extensions for file: " + fileName);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Merges one file's extension into the list. Same entity name ignoring case is treated as
        /// one entity, and only fields whose FieldName is not already present are appended. The
        /// first file to define a field wins.
        /// </summary>
        private void MergeExtensions(EntityExtension theseExtensions)
        {
            if (_extensions == null)
            {
                _extensions = new List<EntityExtension>();
            }
            bool entityExists = false;
            foreach (EntityExtension existingExtension in _extensions)
            {
                if (existingExtension.EntityName.Equals(theseExtensions.EntityName, StringComparison.InvariantCultureIgnoreCase))
                {
                    foreach (FieldExtension f in theseExtensions.Fields)
                    {
                        bool fieldExists = false;

                        foreach (FieldExtension existingField in existingExtension.Fields)
                        {
                            // Field names are compared case-sensitively, unlike entity names.
                            if (existingField.FieldName.Equals(f.FieldName))
                            {
                                fieldExists = true;
                                break;
                            }
                        }
                        if (!fieldExists)
                        {
                            // add field to collection
                            FieldExtension[] newFields = new FieldExtension[existingExtension.Fields.Length + 1];
                            int i = 0;
                            for (i = 0; i < existingExtension.Fields.Length; i++)
                            {
                                newFields[i] = existingExtension.Fields[i];
                            }
                            newFields[i] = f;
                            existingExtension.Fields = newFields;
                        }
                    }

                    entityExists = true;
                    break;
                }
            }
            if (!entityExists)
            {
                _extensions.Add(theseExtensions);
            }

        }
        #endregion

    }

}
