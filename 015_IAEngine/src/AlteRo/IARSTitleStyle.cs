using System.Drawing;

namespace AlteRo
{
	/// <summary>
	/// This class defines the style of the title.
	/// The default constructor will create a default 
	/// style but this can be changed. The constructor
	/// provides the basic style and default gaps after the
	/// title (for output before and after).
	/// </summary>
	public class IARSTitleStyle : IARSCellStyle
	{
		/// <summary>
		/// A negative gap means not set. The first read computes a value from Height and stores it,
		/// so later font changes do not alter it.
		/// </summary>
		private double _topGap= -1;
		private double _bottomGap = -1;
		
		public IARSTitleStyle()
		{
			// This is a virtual call from the constructor, so a subclass override runs before that
			// subclass's own constructor body.
			MakeDefault();
		}
			
		/// <summary>
		/// If changes are made to the style then this method can be called
		/// to reset the style.
		/// </summary>
		public virtual void MakeDefault()
		{
			// basic center aligned brown 3pt open top box
			this.BackColor = Color.Brown;
			this.Font = new Font(new FontFamily("Times New Roman"),18, FontStyle.Bold);
			this.Color = Color.White;
			this.Align = IARSStyle.IARSTextAlignment.Center;
			this.TopBorderStyle = IARSStyle.IARSBorderStyle.None;
			this.BottomBorderStyle = IARSStyle.IARSBorderStyle.Solid;
			this.LeftBorderStyle = IARSStyle.IARSBorderStyle.None;
			this.RightBorderStyle = IARSStyle.IARSBorderStyle.None;
			this.BottomBorderColor = Color.Black;
			this.BottomBorderWidth = 3;
		}

		/// <summary>
		/// Get or set the height to leave between the report
		/// header and the top of the report. If not explicitly 
		/// set then style height + (half of style height) is used.
		/// </summary>
		public virtual double TopGap
		{
			get
			{
				// A height of 16pt gives a gap of 16 + 8 = 24 points (0.33 inch).
				if (_topGap < 0)
					_topGap = Height + Height/2;
				return _topGap;
			}
			set
			{
				_topGap = value;
			}
		}
		
		public virtual double TopGapAsInches
		{
			get
			{
				return TopGap / 72;
			}
		}

		/// <summary>
		/// Get or set the height to leave between the header
		/// and the top of the report. If not explicitly 
		/// set then style height + (quarter of style height) is used.
		/// </summary>
		public virtual double BottomGap
		{
			get
			{
				// A height of 16pt gives a gap of 16 + 4 = 20 points.
				if (_bottomGap < 0)
					_bottomGap = Height + Height/4;
				return _bottomGap;
			}
			set
			{
				_bottomGap = value;
			}
		}
		public virtual double BottomGapAsInches
		{
			get
			{
				return BottomGap / 72;
			}
		}


	}
}
