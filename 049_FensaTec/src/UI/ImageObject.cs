/*
 * Renders an img element through UIObject, keeping the source in the "src" attribute, setting the
 * border to "0", and leaving the body empty.
 */
using FensaTec.Wrapper;
using FensaTec.Blocks;


namespace FensaTec.UI
{
	public class ImageObject:UIObject
	{

		public ImageObject(string image):base("img")
		{
			Image = image;
			CloseElement = false;
			AddAttribute("border","0");
		}

		public string Image
		{
			get{return ReadAttribute("src");}
			set{AddAttribute("src",value);}
		}
		protected  override string  HtmlBody()
		{		
			return "";
		}
	}
}
