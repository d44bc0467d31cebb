using System.Drawing;

namespace AlteRo
{
	///	<summary>
	/// This class defines the style for the subtitle header.
	/// This cell typically contains the _filter() values and therefore 
	/// has a default contrasting style from the report title.
	/// </summary>
	public class IARSSubTitleStyle : IARSTitleStyle
	{
		/// <summary>
		/// Make a default style for output.
		/// </summary>
		public override void MakeDefault()
		{
			// basic left aligned, lightblue box
			this.BackColor = Color.LightBlue;
			// Overrides the title defaults with a thin blue border on all four sides. The base
			// constructor calls this through MakeDefault.
			this.Font = new Font(new FontFamily("Times New Roman"), 12, FontStyle.Bold);
			this.Color = Color.Black;
			this.Align = IARSStyle.IARSTextAlignment.Left;
			this.TopBorderStyle = IARSStyle.IARSBorderStyle.Solid;
			this.BottomBorderStyle = IARSStyle.IARSBorderStyle.Solid;
			this.LeftBorderStyle = IARSStyle.IARSBorderStyle.Solid;
			this.RightBorderStyle = IARSStyle.IARSBorderStyle.Solid;
			this.TopBorderColor = Color.Blue;
			this.BottomBorderColor = Color.Blue;
			this.LeftBorderColor = Color.Blue;
			this.RightBorderColor = Color.Blue;
			this.TopBorderWidth = 0.5;
			this.BottomBorderWidth = 0.5;
			this.LeftBorderWidth = 0.5;
			this.RightBorderWidth = 0.5;
		}
	}
}
