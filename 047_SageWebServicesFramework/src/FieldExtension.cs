using System;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using System.Reflection;

namespace Sage.Web.Services.Framework
{
    /// <summary>
    /// Serializable method information
    /// </summary>
    [Serializable]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public class FieldExtension
    {
        // private data members of properties
        private string _fieldName;
        /// <summary>
        /// Only the XML-attribute members travel through serialization; the MethodInfo and Type
        /// members are filled in after loading and start null.
        /// </summary>
        private string _fieldType;
        private int _fieldSize;
        private bool _isNullable;
        private string _fieldCaption;

        private string _propertyName;
        private MethodInfo _getMethodInfo; // method info - get (not serialized)
        private MethodInfo _setMethodInfo; // method info - set (not serialized)

        private string _converterForGet; // name of method to use as converter
        private string _converterForSet; // name of method to use as converter
        private string _converterAssembly;
        private string _converterTypeName;

        private MethodInfo _converterForGetMethod; // method info from converter type
        private MethodInfo _converterForSetMethod; // method info from converter type
        private Type _converterType; // type of converter type

        /// <summary>
        /// Initialising constructor.
        /// </summary>
        public FieldExtension()
        {
            // Empty strings rather than null so string comparisons on a fresh instance do not
            // throw; PropertyName and the converter names still start null.
            _fieldName = string.Empty;
            _fieldType = string.Empty;
            _fieldSize = 0;
            // Fields are nullable by default, so a missing IsNullable attribute in the XML reads
            // as true.
            _isNullable = true;
            _fieldCaption = string.Empty;
        }

        #region Properties

        /// <summary>
        /// The name of the field exposed by the external application data store
        /// In the case of SQL, this will be the FieldName, in the case of BO,
        /// this will be a column aliased as the FieldName.
        /// </summary>
        [XmlAttribute]
        public string FieldName
        {
            get { return _fieldName; }
            set { _fieldName = value; }
        }

        /// <summary>
        /// Serialized as attribute "Type", which differs from the backing field name.
        /// </summary>
        [XmlAttribute]
        public string Type
        {
            get { return _fieldType; }
            set { _fieldType = value; }
        }

        [XmlAttribute]
        public int Size
        {
            get { return _fieldSize; }
            set { _fieldSize = value; }
        }

        /// <summary>
        /// When absent in the XML, the default of true set in the constructor stays in place.
        /// </summary>
        [XmlAttribute]
        public bool IsNullable
        {
            get { return _isNullable; }
            set { _isNullable = value; }
        }

        [XmlAttribute]
        public string Caption
        {
            get { return _fieldCaption; }
            set { _fieldCaption = value; }
        }

        /// <summary>
        /// Property Name to expose in CRM
        /// </summary>
        [XmlAttribute]
        public string PropertyName
        {
            get { return _propertyName; }
            set { _propertyName = value; }
        }

        /// <summary>
        /// MethodInfo Getter property
        /// </summary>
        [XmlIgnore]
        public MethodInfo PropertyGetInfo
        {
            get { return _getMethodInfo; }
            set { _getMethodInfo = value; }
        }

        /// <summary>
        /// MethodInfo Setter property
        /// </summary>
        [XmlIgnore]
        public MethodInfo PropertySetInfo
        {
            get { return _setMethodInfo; }
            set { _setMethodInfo = value; }
        }

        /// <summary>
        /// Name of Converter method to convert value from CRM->Sage Get
        /// </summary>
        [XmlAttribute]
        public string ConverterForGet
        {
            get { return _converterForGet; }
            set { _converterForGet = value; }
        }

        /// <summary>
        /// Name of Converter method to convert value from CRM->Sage Set
        /// </summary>
        [XmlAttribute]
        public string ConverterForSet
        {
            get { return _converterForSet; }
            set { _converterForSet = value; }
        }

        /// <summary>
        /// The full path to the assembly that contains the type that contains the converter
        /// </summary>
        [XmlAttribute]
        public string ConverterAssembly
        {
            get { return _converterAssembly; }
            set { _converterAssembly = value; }
        }

        /// <summary>
        /// The full type name (including namespace) of the type that contains the converter
        /// </summary>
        [XmlAttribute]
        public string ConverterTypeName
        {
            get { return _converterTypeName; }
            set { _converterTypeName = value; }
        }

        /// <summary>
        /// MethodInfo OF CONVERTER from CRM->Sage Get
        /// </summary>
        [XmlIgnore]
        public MethodInfo ConverterForGetMethod
        {
            // Resolved from ConverterTypeName in ConverterAssembly; stays null until some caller
            // looks it up.
            get { return _converterForGetMethod; }
            set { _converterForGetMethod = value; }
        }

        /// <summary>
        /// MethodInfo OF CONVERTER from CRM->Sage Set
        /// </summary>
        [XmlIgnore]
        public MethodInfo ConverterForSetMethod
        {
            get { return _converterForSetMethod; }
            set { _converterForSetMethod = value; }
        }

        /// <summary>
        /// Type of the class containing converter methods
        /// </summary>
        [XmlIgnore]
        public Type ConverterType
        {
            get { return _converterType; }
            set { _converterType = value; }
        }

        #endregion // Properties
    }

}
