/*
 * Two plain property holders: one stores an XML customisation node, the other a prefix string
 * paired with a dictionary of names to exclude, with no validation on any setter.
 */
namespace Sage.Web.Services.BusinessLogic
{
    using System.Xml;
    using System.Collections.Generic;

    public class EntityConfiguration
    {
        private XmlNode _customisation;

        public EntityConfiguration() { }

        public XmlNode Customisation
        {
            get { return _customisation; }
            set { _customisation = value; }
        }
    }

    public class DataViewPrefix
    {
        private string _prefix;
        private Dictionary<string, object> _fieldsToExclude;

        public DataViewPrefix() { }

        public string Prefix
        {
            get { return _prefix; }
            set { _prefix = value; }
        }

        /// <summary>
        /// Exposes the _fieldsToExclude dictionary under a different name; it stays null until a
        /// caller assigns one.
        /// </summary>
        public Dictionary<string, object> ExcludePrefix
        {
            get { return _fieldsToExclude; }
            set { _fieldsToExclude = value; }
        }
    }
}
