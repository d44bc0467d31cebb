/*
 * Lets a custom .NET entry render its HTML from a UIEntry body. The constructor names the body
 * after the field, and OnChangeScript adds the script as an attribute on that body. Prepare copies
 * the body's HTML into the wrapper entry, so it must run after all changes to the body for them to
 * be included.
 */
using FensaTec.Data;
using FensaTec.UI;
using FensaTec.Wrapper;
using Sage;

namespace FensaTec.Controls
{
	public class EntryCustom : Entry
	{
        protected UIEntry _body;
        protected ICrmEntryDotNet iCrmEntryDotNet;
        private string _onChange="";

        public EntryCustom(string fieldName, FensaTec.UI.UIEntry body)
            : base(fieldName, EntryTypes.CustomDotNet)
        {
            iCrmEntryDotNet = iBaseEntry as ICrmEntryDotNet;
            _body = body;
            _body.AddAttribute("name",fieldName);
        }

        public UIEntry Body 
        {
            set{_body = value;}
            get{return _body;}
        }

        public override string OnChangeScript
        {
            set
            {
                _onChange = value;
                _body.AddAttribute("OnChange", _onChange);
            }
            get{return _onChange;}
        }

        internal void  Prepare()
        {
            iCrmEntryDotNet.HtmlBody = _body.ToHtml();
        }
    }
}
