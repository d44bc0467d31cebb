namespace FensaTec.UI
{
    /// <summary>
    /// This class parameterizes a ExTableCell object, based in ComplexExtTable's title
    /// </summary>
    /// <param name="text">Title that is shown</param>
    /// <param name="url">URL for creating an active title</param>
    internal class ContentBoxTitle : UIObject
    {
        // Private variables
        private string _text = "";
        private string _url = "";
        /// <summary>
        /// Optional control rendered next to the title text, or on its own when the title is empty.
        /// </summary>
        private UIObject _addToTitle;        // This allows some button or label to be added to the Title

        /// <summary>
        /// A borderless full-width table with no padding, so the title lines up with the box below
        /// it.
        /// </summary>
        public ContentBoxTitle() : base("table")
        {
            AddAttribute("BORDER", "0");
            AddAttribute("CELLPADDING", "0");
            AddAttribute("CELLSPACING", "0");
            AddAttribute("WIDTH", "100%");
        }

        public ContentBoxTitle(string text, string url)
            : this()
        {
            Text = text;
            URL = url;
        }

        public string Text
        {
            get { return _text; }
            set { _text = value; }
        }

        public string URL
        {
            get { return _url; }
            set { _url = value; }
        }

        public UIObject AddToTitle
        {
            get { return _addToTitle; }
            set { _addToTitle = value; }
        }

        // This method prepares the correct HTML to show the title
        protected override string HtmlBody()
        {
            string add = "";

            if (_addToTitle != null)
            {
                add = _addToTitle.ToHtml();
            }

            // With no text, only the extra control is returned, and an empty string when there is
            // none; the URL is ignored in that case.
            return (_text.Length != 0) ? Wrapper.CRMWrapper._HTMLBuilder.BoxTitle(_text, _url, false, "", add) : add;
        }
    }
}
