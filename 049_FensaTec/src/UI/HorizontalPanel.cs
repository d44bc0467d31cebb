namespace FensaTec.UI
{
	/// <summary>
	/// Summary description for HorizontalPanel.
	/// </summary>
	public class HorizontalPanel : Panel
	{
		/// <summary>
		/// Constructor method
		/// </summary>
		public HorizontalPanel() : base()
		{
		}
		/// <summary>
		/// Constructor method
		/// </summary>
		/// <param name="items">
		/// An array of UIObject
		/// </param>
		public HorizontalPanel(params UIObject[] items) : base(items)
		{
		}

		/// <summary>
		/// Create a new Horizontal panel HTML string using inline CSS
		/// </summary>
		/// <returns>
		/// The HTML shown of the horizontal panel
		/// </returns>
		protected override string HtmlBody()
		{
			// Each child goes into its own cell, all in one table row.
			string buff = "";
			
			foreach (UIObject obj in this)
			{
				buff = buff + "<td>" + (obj == null ? "" : obj.ToHtml()) + "</td>";
			}
			
			buff = "<tr>" + buff + "</tr>";

			return buff;
		}
	}
}
