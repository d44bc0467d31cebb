/*
 * Holds one search criterion: a field name, an OperatorValue and the value as text, with no checks
 * on any of them.
 */
namespace Sage.Web.Services.DataObjects
{
    public class SearchField
    {
        private string _fieldName;
        public string Name
        {
            get { return _fieldName; }
            set { _fieldName = value; }
        }
        private OperatorValue _operator;
        public OperatorValue Operator
        {
            get { return _operator; }
            set { _operator = value; }
        }
        private string _value;
        public string Value
        {
            get { return _value; }
            set { _value = value; }
        }
    }
}
