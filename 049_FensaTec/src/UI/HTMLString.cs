/*
 * Wraps a ready-made HTML string as a UI object so it can be placed in panels; HtmlBody and ToHtml
 * both return the stored markup as-is, and it starts out empty.
 */
namespace FensaTec.UI
{
    public class HTMLString : UIObject
    {
        string _html = "";

        public HTMLString(): base("")
        {
        }

        public HTMLString(string html): base("")
        {
            _html = html;
        }

        public string Html
        {
            get { return _html; }
            set { _html = value; }
        }

        protected override string HtmlBody()
        {
            return _html;
        }

        public override string ToHtml()
        {
            return HtmlBody();

        }
    }
}
