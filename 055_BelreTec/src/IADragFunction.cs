/*
 * Plain data holder pairing a display string with a syntax string, both read and written through
 * unchecked properties.
 */
namespace BelreTec
{
	public class IADragFunction
	{
		private string p_display;
		private string p_syntax;
		
		public IADragFunction()
		{
		}
		
		public string display
		{
			get
			{
				return p_display;
			}
			set
			{
				p_display = value;
			}
		}
		
		public string syntax
		{
			get
			{
				return p_syntax;
			}
			set
			{
				p_syntax = value;
			}
		}
	}
}
