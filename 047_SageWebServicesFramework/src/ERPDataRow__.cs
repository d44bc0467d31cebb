/*
 * One row as a string-keyed dictionary, created empty in the constructor and with no setter, so
 * Columns is never null and keys are case-sensitive.
 */
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Xml.Schema;

namespace Sage.Web.Services.Framework
{
    public class ERPDataRow__
    {
        private Dictionary<string, object> _columns = null;

        public ERPDataRow__()
        {
            _columns = new Dictionary<string, object>();
        }
      
        public Dictionary<string, object> Columns
        {
            get { return _columns; }
        }
    }



}
