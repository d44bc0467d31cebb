/*
 * Describes one entity extension as an XmlSerializer mapping: most scalar properties map to
 * attributes of the element and Fields to repeated child elements, while EntityType and
 * ConstructorInfo are excluded from XML and must be set in code after loading. The class only
 * stores values; it resolves no type or constructor from AssemblyName or EntityTypeName itself.
 */
using Sage.Web.Services.Framework;
using System.Xml.Serialization;
using log4net;
using System.Reflection;
using System;

namespace Sage.Web.Services.Framework
{
    public class EntityExtension
    {
        private string _entityName;

        private string _entityTypeName;

        private FieldExtension[] _fields;

        private string _assemblyName;

        private Type _entityType;

        private string _priority;


        private string _prefix;


        private int _sequenceNumber;


        private string _direction;


        private bool _primaryTable;


        private string _idField;

        private ConstructorInfo _constructorInfo;

        /// <summary>
        /// XmlSerializer calls this constructor and only invokes setters for attributes it finds,
        /// so EntityName and EntityTypeName stay empty rather than null when omitted; other strings
        /// stay null, SequenceNumber 0 and IsPrimaryTable false.
        /// </summary>
        public EntityExtension()
        { 
            _entityName = string.Empty;

            _entityTypeName = string.Empty;
        }

        [XmlAttribute]
        public string EntityName
        {
            get
            {
                return _entityName;
            }
            set
            {
                _entityName = value;
            }
        }

        /// <summary>
        /// Each array item is written as a sibling fields element with no wrapper; when the XML has
        /// none, the array stays null rather than empty.
        /// </summary>
        [XmlElement("fields")]
        public FieldExtension[] Fields
        {
            get
            {
                return _fields;
            }

            set
            {
                _fields = value;
            }
        }

        [XmlAttribute]
        public string EntityTypeName
        {
            get
            {
                return _entityTypeName;
            }
            set
            {
                _entityTypeName = value;
            }
        }

        [XmlAttribute]
        public string AssemblyName
        {
            get
            {
                return _assemblyName;
            }
            set
            {
                _assemblyName = value;
            }
        }

        [XmlIgnore]
        public Type EntityType
        {
            get
            {
                return _entityType;
            }
            set
            {
                _entityType = value;
            }
        }

        [XmlAttribute]
        public string Priority
        {
            get
            {
                return _priority;
            }
            set
            {
                _priority = value;
            }
        }


        [XmlAttribute]
        public string Prefix
        {
            get
            {
                return _prefix;
            }
            set
            {
                _prefix = value;
            }
        }


        /// <summary>
        /// Parsed as an integer attribute, so a non-numeric value makes deserialization fail;
        /// Priority, by contrast, is kept as text.
        /// </summary>
        [XmlAttribute]
        public int SequenceNumber
        {
            get
            {
                return _sequenceNumber;
            }
            set
            {
                _sequenceNumber = value;
            }
        }


        [XmlAttribute]
        public string Direction
        {
            get
            {
                return _direction;
            }
            set
            {
                _direction = value;
            }
        }


        /// <summary>
        /// Read as an XML boolean, which accepts true, false, 1 or 0.
        /// </summary>
        [XmlAttribute]
        public bool IsPrimaryTable
        {
            get
            {
                return _primaryTable;
            }
            set
            {
                _primaryTable = value;
            }
        }


        [XmlAttribute]
        public string IDField
        {
            get
            {
                return _idField;
            }
            set
            {
                _idField = value;
            }
        }

        /// <summary>
        /// Excluded from XML like EntityType; it only holds a reflected constructor that other code
        /// assigns, and is null until then.
        /// </summary>
        [XmlIgnore]
        public ConstructorInfo ConstructorInfo
        {
            get 
            { 
                return _constructorInfo; 
            }
            set 
            { 
                _constructorInfo = value;
            }
        }
    }
}
