using FensaTec.Wrapper;
using FensaTec.Utils;


namespace FensaTec.UI
{
	/// <summary>
	/// This class manages the content box that holds the main content within the CRM display area.
	/// 
	/// This differs from the blocks within the display area as it does not display a title or the 
	/// buttons to the right of the block.
	/// </summary>
	/// <remarks>
	/// Use the AddContent method of the web object to add a ContentBox to the display area,
	/// this box can then be retrieved later if any changes need to be made after creation. For
	/// Example: contentBox.Inner = new Html(&quot;Hello World&quot;);
	/// </remarks>
	/// <example>
	/// <code>
	/// // Create a new datapage web object
	/// DataPage.DataPage dataPage = new DataPage.DataPage
	/// 	(&quot;ListDef&quot;, &quot;lst_listdef_id&quot;, &quot;ListDefs&quot;);
	/// // Set up the dispatch object
	/// dataPage.Dispatch = dsp;
	/// // Add some content to the display area underneath the Metabase form
	/// dataPage.AddContent(new ContentBox(new Html(&quot;Hello World&quot;)));
	/// </code>
	/// </example>
	public class ContentBox : ComplexBox
	{
		public ContentBox()
		{
			this.AddAttribute("BORDER","0");
			this.AddAttribute("CELLPADDING","0");
			this.AddAttribute("CELLSPACING","0");
		}
		/// <summary>
		/// Create a new ContentBox inside the display area
		/// </summary>
		/// <param name="inner">
		/// The Content to display inside the ContentBox
		/// </param>
		public ContentBox(UIObject inner) : this()
		{
			Inner = inner;
		}


		/// <summary>
		/// Gets or sets the Content to display inside the ContentBox
		/// </summary>
		/// <remarks>
		/// Any child of the UIObject class will work.
		/// </remarks>
		public UIObject Inner
		{
			get {return _inner;}
			set {_inner = value;}
		}

		protected override string HtmlBody()
		{
			string captionBlock = "";
			string innerHtml = "";

			// A caption row is added only when a caption exists with non-empty text.
			if(_caption != null && _caption.Text.Length > 0)
			{
				// Spans 3 columns to match the 3 columns given to BoxContent below.
				captionBlock = "<tr><td colspan=" + 3 +  ">" 
					+ _caption.ToHtml() + "</td></tr>";
			}
			// A null Inner gives an empty content box rather than an error.
			if(_inner != null)
			{
				innerHtml += _inner.ToHtml();
			}


			// The content box follows the caption row, so the caption always appears above the
			// content.
			captionBlock += CRMWrapper._HTMLBuilder.BoxContent (innerHtml, 3, "CONTENT", BottomBorder, TopBorder, "");

			return captionBlock;
		}
	}
}
