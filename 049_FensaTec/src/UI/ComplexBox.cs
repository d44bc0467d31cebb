using FensaTec.Utils;

namespace FensaTec.UI
{
    /// <summary>
    /// Base class for all controls that are drawn as boxes and may contain a caption.
    /// </summary>
    /// <param name="colSpan">Tells how many columns will be shown for this final user (useful for custom checkboxes that are shown
    /// in more than one column)
    /// <param name="caption">A caption that is shown as the title for this box</param>
    public abstract class ComplexBox : UIObject
    {
        // Private variables
        protected const int COL_SPAN = 3;

        /// <summary>
        /// Always created by the constructor; a null value could only come from code that replaces
        /// it later.
        /// </summary>
        internal ContentBoxTitle _caption;
        protected UIObject _inner;

        private bool _topBorder = true;
        private bool _bottomBorder = true;

        public ComplexBox() : base("table")
        {
            AddAttribute("BORDER", "0");
            AddAttribute("CELLPADDING", "0");
            AddAttribute("CELLSPACING", "0");

            // Created with empty text, so a box shows no caption until Title is set.
            _caption = new ContentBoxTitle();
        }

        public bool TopBorder
        {
            get
            {
                // Since boxes with captions already have
                // borders on the top, this optimizes the 
                // presentation of the page.
                if (_caption != null && _caption.Text.Length > 0)
                    return false;
                else
                    return _topBorder;
            }
            // The stored value still applies once the caption text is cleared again.
            set { _topBorder = value; }
        }

        public bool BottomBorder
        {
            get { return _bottomBorder; }
            set { _bottomBorder = value; }
        }

        public string Title
        {
            get { return _caption.Text; }
            set { _caption.Text = value; }
        }

        public string TitleURL
        {
            get { return _caption.URL; }
            set { _caption.URL = value; }
        }

        public UIObject AddToTitle
        {
            get { return _caption.AddToTitle; }
            set { _caption.AddToTitle = value; }
        }
    }
}
