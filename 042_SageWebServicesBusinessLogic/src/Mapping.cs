using System;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.BusinessLogic
{
    /// <summary>
    /// Mapping
    /// </summary>
    public class Mapping
    {
        /// <summary>
        /// Key holds the CRM field name. Mappings stores each Mapping under its ERP name.
        /// </summary>
        private string key;
        private bool complex;
        // this being set indicates that the field is generated with a mappingCode, and also
        // the erp mappingCode needs to be supplied to the client
        private string mappingCode = string.Empty;

        /// <summary>
        /// A plain mapping is not complex and has a null code, not the empty-string default.
        /// </summary>
        public Mapping(string key)
            : this(key, false, null) { }

        /// <summary>
        /// Constructor	
        /// </summary>
        /// <param name="key"> </param>
        /// <param name="complex"> </param>
        /// <param name="mappingCode"> </param>
        public Mapping(string key, bool complex, string mappingCode)
        {
            // A null or empty key is rejected. The setter below can still set Key to null or empty
            // later.
            if (String.IsNullOrEmpty(key))
            {
                throw new ArgumentNullException("key");
            }
            this.key = key;
            this.complex = complex;
            // Whatever is passed is stored, including null, which replaces the empty-string
            // initialiser.
            this.mappingCode = mappingCode;
        }

        public string Key
        {
            get { return key; }
            set { key = value; }
        }

        public bool Complex
        {
            get { return complex; }
            set { complex = value; }
        }

        public string MappingCode
        {
            get { return mappingCode; }
            set { mappingCode = value; }
        }
    }
}
