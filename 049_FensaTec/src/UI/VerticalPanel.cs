namespace FensaTec.UI
{
    /// <summary>
    /// This class is able to display a list of UIObjects as if they were within a panel
    /// </summary>
    public class VerticalPanel : Panel
    {/// <summary>
        /// This constructor has the same behaviour as Panel
        /// </summary>
        public VerticalPanel() { }

        /// <summary>
        /// This constructor has the same behaviour as Panel
        /// </summary>
        /// <param name="items"></param>
        public VerticalPanel(params UIObject[] items) : base(items) { }

        /// <summary>
        /// This method transforms the body as if it were a table but creating one row for each item
        /// </summary>
        /// <returns>One row for each item, containing a column with the item</returns>
        protected override string HtmlBody()
        {
            string html = "";

            // Each item becomes its own one-cell row, so items stack top to bottom; with no items
            // the body is empty.
            foreach (UIObject item in this)
            {
                // Repeated string concatenation; cost grows with the square of the item count for
                // large panels.
                html += "<tr><td>" + (item == null ? "" : item.ToHtml()) + "</td></tr>";
            }

            return html;
        }
    }
}
