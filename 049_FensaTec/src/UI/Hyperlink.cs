using FensaTec.Wrapper;

namespace FensaTec.UI
{
	/// <summary>
	/// An anchor element whose href is stored as an attribute, and whose caption is written as the
	/// element body.
	/// </summary>
	public class Hyperlink: UIObject
	{
		private string _caption;

		public Hyperlink(string caption,string url):base("a")
		{
			// The url is stored as the href attribute, so reading URL later returns that
			// attribute.
			URL = url;		
			Caption = caption;
		}
		#region public properties

		public string URL
		{
			get
			{
				return ReadAttribute("href");
			}
			set
			{
				AddAttribute("href",value);
			}
		}

		public string Caption
		{
			get{return _caption;}
			set{_caption = value;}
		}
		#endregion
		#region Method overides

		protected override string HtmlBody()
		{
			// The caption is written as given, without HTML encoding.
			return Caption;
		}
		#endregion
	}

	/// <summary>
	/// A link whose body is the caption followed by an image.
	/// </summary>
	public class ImageLink :  Hyperlink
	{
		private ImageObject _image;		

		public ImageLink():this("","","")
		{
		}

		public ImageLink(string image,string caption,string url):base(caption,url)
		{
			_image = new ImageObject(image);
					
		}

		public string Image
		{
			get{return _image.Image;}
			set{_image.Image=value;}
		}
		/// <summary>
		/// Returns teh image object that this link uses to display itself, you can use this to override size and class attributes 
		/// but not the source attribute.
		/// </summary>
		public ImageObject ImageObject
		{
			get{return _image;}
		}
		protected override string HtmlBody()
		{
			// The caption comes first, then the image markup.
			return base.HtmlBody() + _image.ToHtml();
		}
	}	
}
