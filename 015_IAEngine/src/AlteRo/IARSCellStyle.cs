using System;
using System.Drawing;

namespace AlteRo
{

	///	<summary>
	/// This class represents style for cell in the range.
	/// Cells occupying a single column use <see cref="AlteRo.IARSColumnStyle"/> 
	/// which is derived from this class.
	/// If you just need to change a cell's style, use this class,
	/// but if you need to place a set of output values into a column, use 
	/// the column style <see cref="AlteRo.IARSColumnStyle"/>.
	/// </summary>
	public class IARSCellStyle
	{
		/// <summary>
		/// Every border starts as the first IARSBorderStyle member (None), colour white and width
		/// 1pt.
		/// </summary>
		private Color	_color;
		private Color	_backcolor;
		private Font	_font;
		private IARSStyle.IARSTextAlignment	_align;
		private IARSStyle.IARSTextVerticalAlign	_valign;
		private double _width;
		private double _height;

		private IARSStyle.IARSBorderStyle _topBorder;
		private IARSStyle.IARSBorderStyle _bottomBorder;
		private IARSStyle.IARSBorderStyle _leftBorder;
		private IARSStyle.IARSBorderStyle _rightBorder;
		private Color _topBorderColor=Color.White;
		private Color _bottomBorderColor=Color.White;
		private Color _leftBorderColor=Color.White;
		private Color _rightBorderColor=Color.White;
		private double _topBorderW=1;
		private double _bottomBorderW=1;
		private double _leftBorderW=1;
		private double _rightBorderW=1;


		/// <summary>
		/// Cell style constructor
		/// Create as default, a style with black text, white background, arial font size 12,
		/// horizontally centered.
		/// </summary>
		public IARSCellStyle()
		{
			_color = Color.Black;
			_backcolor = Color.White;
			_font = new System.Drawing.Font("Arial", 12);
			_align = IARSStyle.IARSTextAlignment.Center;
		}

		/// <summary>
		/// Width of cell (match width of column). This value really doesn't 
		/// get used since it is not possible to predict correctly column width
		/// from the data being returned.
		/// </summary>
		public double Width
		{
			// An unset width of 0 is reported as 1.0, so callers never get a zero width.
			get
			{
				if (_width != 0)
					return _width;
				else
					return 1.0;
			}
			set
			{
				_width = value;
			}
		}

		/// <summary>
		/// Height of cell. If not specified then the cell uses the 
		/// height of the font associated with the cell plus something 
		/// extra (4 points).
		/// </summary>
		public double Height
		{
			// An unset height follows the font. The default Arial 12 gives 12 + 4 = 16 points.
			get
			{
				if (_height != 0 )
					return _height;
				else
					return FontSize + 4;
			}
			set
			{
				_height = value;
			}
		}

		public double HeightAsInches
		{
			get
			{
				// 72 points to an inch
				return Height / 72;
			}
		}
		
		/// <summary>
		/// Output text color in xml format (#BBGGRR)
		/// </summary>
		public string XMLColor
		{
			get
			{
				// Named colours are written by name. Other colours are written as lowercase hex of
				// the RGB value, alpha byte dropped, so opaque red gives "#ff0000".
				if (_color.IsNamedColor)
					return _color.Name;
				else
					return "#" + String.Format("{0:x}",_color.ToArgb() & 0xFFFFFF).PadLeft(6,'0');
			}
		}
		public Color Color
		{
			get
			{
				return _color;
			}
			set
			{
				_color = value;
			}
		}

		/// <summary>
		/// Convert a .Net color value to an MS Excel color value
		/// </summary>
		/// <param name="v">.Net color value</param>
		/// <returns>Excel color value</returns>
		private int _convertColor(int v)
		{
			// convert color from .Net to Excel format.
			// BGR -> RGB
			// input BGR (xxRRGGBB) becomes (xxBBGGRR)
			uint iv = (uint)v;
			// Swaps the low and high bytes and drops the top byte. For example 0x0000FF (red in
			// Excel) becomes 0xFF0000.
			uint R =  (iv >> 16) &  0xFF;
			uint G =  (iv >>  8) &   0xFF;
			uint B =  (iv >>  0) &    0xFF;
			uint v2 = (B << 16) + (G << 8) + R;
			return (int)v2;
		}

		/// <summary>
		/// Excel color to set _color to.
		/// </summary>
		public int ExcelColor
		{
			// set on Color
			set
			{
				// The converted value has alpha 0, so Color.FromArgb gives a fully transparent
				// colour with the swapped RGB.
				_color = Color.FromArgb(_convertColor(value));
			}
		}

		/// <summary>
		/// Background color in xml format (#BBGGRR)
		/// </summary>
		public string XMLBackColor
		{
			get
			{
				if (_backcolor.IsNamedColor)
					return _backcolor.Name;
				else
					return "#" + String.Format("{0:x}", _backcolor.ToArgb() & 0xFFFFFF).PadLeft(6, '0');
			}
		}

		public Color BackColor
		{
			get
			{
				return _backcolor;
			}
			set
			{
				_backcolor = value;
			}
		}

		/// <summary>
		/// Excel color to set BackColor to.
		/// </summary>
		public int ExcelBackColor
		{
			set
			{
				_backcolor = Color.FromArgb(_convertColor(value));
			}
		}

		/// <summary>
		/// Font to use for the cell.
		/// </summary>
		public string XMLFontFamily
		{
			get
			{
				if (_font != null)
					return _font.Name;
				else
					return "Times New Roman";
			}
		}

		/// <summary>
		/// Font size to use in the cell.
		/// </summary>
		public string XMLFontSize
		{
			get
			{
				// Rounds the point size to a whole number, so 10.5pt is written as "10pt"
				// (banker's rounding) and 11.5pt as "12pt".
				return Convert.ToInt32(FontSize).ToString()+"pt";
			}
		}

		/// <summary>
		/// Font weight to use for cell.
		/// </summary>
		public string XMLFontWeight
		{
			get
			{
				if (_font != null)
					if (!_font.Bold)
						return "Normal";
					else
						return "Bold";
				else
					return "Normal";
			}
		}

		/// <summary>
		/// Get/set the current font.
		/// </summary>
		public Font Font
		{
			get
			{
				return _font;
			}
			set
			{
				_font = value;
			}
		}

		/// <summary>
		/// Get font size for style font.
		/// </summary>
		public double FontSize
		{
			get
			{
				// With no font set, 8 points is used, which makes the default height 12.
				if (_font != null)
					return _font.SizeInPoints;
				else
					return 8;
			}
		}


		/// <summary>
		/// Set the font to use for this style. This is a simple way of creating a new font
		/// with a change to either the font size or whether the font uses bold or not.
		/// </summary>
		/// <param name="fName">Font name</param>
		/// <param name="fSize">Font size</param>
		/// <param name="asBold">If true then the font to be rendered as bold</param>
		public void SetFont(string fName, double fSize, bool asBold)
		{
			// Replaces the whole font object. Any style other than bold, for example italic, is
			// lost.
			_font = 
				new Font(
				fName, 
				Convert.ToSingle(fSize), 
				asBold==true ? FontStyle.Bold : FontStyle.Regular);
		}

		/// <summary>
		/// Text alignment for cell contents.
		/// </summary>
		public string XMLAlign
		{
			get
			{
				return _align.ToString();
			}
		}

		public IARSStyle.IARSTextAlignment Align
		{
			get
			{
				return _align;
			}
			set
			{
				_align = value;
			}
		}

		public IARSStyle.IARSTextVerticalAlign VAlign
		{
			get
			{
				return _valign;
			}
			set
			{
				_valign = value;
			}
		}

		/// <summary>
		/// Text alignment for cell contents.
		/// </summary>
		public int ExcelAlign
		{
			set
			{
				// The value is compared as unsigned, so Excel's negative alignment constants match
				// these large literals. Any code not listed falls back to General.
				switch ((uint)value)
				{
					case 4294963144 :
						_align = IARSStyle.IARSTextAlignment.Right;
						break;
					case 4294963165 :
						_align = IARSStyle.IARSTextAlignment.Left;
						break;
					case 4294963188 :
						_align = IARSStyle.IARSTextAlignment.Center;
						break;
					default :
						_align = IARSStyle.IARSTextAlignment.General;
						break;
				}
			}
		}

		public IARSStyle.IARSBorderStyle TopBorderStyle
		{
			get
			{
				return _topBorder;
			}
			set
			{
				_topBorder = value;
			}
		}

		public string XMLTopBorderStyle
		{
			get
			{
				return _topBorder.ToString();
			}
		}

		public Color TopBorderColor
		{
			get
			{
				return _topBorderColor;
			}
			set
			{
				_topBorderColor = value;
			}
		}

		public string XMLTopBorderColor
		{
			get
			{
				if (_topBorderColor.IsNamedColor)
					return _topBorderColor.Name;
				else
					return "#" + String.Format("{0:x}", _topBorderColor.ToArgb() & 0xFFFFFF).PadLeft(6, '0');
			}
		}

		public double TopBorderWidth
		{
			get
			{
				return _topBorderW;
			}
			set
			{
				_topBorderW = value;
			}
		}

		public string XMLTopBorderWidth
		{
			get
			{
				// The "F" format gives two decimals, so a width of 1 is written as "1.00pt".
				return String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0:F}pt",_topBorderW);
			}
		}

		public IARSStyle.IARSBorderStyle BottomBorderStyle
		{
			get
			{
				return _bottomBorder;
			}
			set
			{
				_bottomBorder = value;
			}
		}

		public string XMLBottomBorderStyle
		{
			get
			{
				return _bottomBorder.ToString();
			}
		}

		public Color BottomBorderColor
		{
			get
			{
				return _bottomBorderColor;
			}
			set
			{
				_bottomBorderColor = value;
			}
		}

		public string XMLBottomBorderColor
		{
			get
			{
				if (_bottomBorderColor.IsNamedColor)
					return _bottomBorderColor.Name;
				else
					return "#" + String.Format("{0:x}", _bottomBorderColor.ToArgb() & 0xFFFFFF).PadLeft(6, '0');
			}
		}

		public double BottomBorderWidth
		{
			get
			{
				return _bottomBorderW;
			}
			set
			{
				_bottomBorderW = value;
			}
		}

		public string XMLBottomBorderWidth
		{
			get
			{
				return String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0:F}pt",_bottomBorderW);
			}
		}

		public IARSStyle.IARSBorderStyle LeftBorderStyle
		{
			get
			{
				return _leftBorder;
			}
			set
			{
				_leftBorder = value;
			}
		}

		public string XMLLeftBorderStyle
		{
			get
			{
				return _leftBorder.ToString();
			}
		}

		public Color LeftBorderColor
		{
			get
			{
				return _leftBorderColor;
			}
			set
			{
				_leftBorderColor = value;
			}
		}

		public string XMLLeftBorderColor
		{
			get
			{
				if (_leftBorderColor.IsNamedColor)
					return _leftBorderColor.Name;
				else
					return "#" + String.Format("{0:x}", _leftBorderColor.ToArgb() & 0xFFFFFF).PadLeft(6, '0');
			}
		}

		public double LeftBorderWidth
		{
			get
			{
				return _leftBorderW;
			}
			set
			{
				_leftBorderW = value;
			}
		}

		public string XMLLeftBorderWidth
		{
			get
			{
				return String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0:F}pt",_leftBorderW);
			}
		}

		public IARSStyle.IARSBorderStyle RightBorderStyle
		{
			get
			{
				return _rightBorder;
			}
			set
			{
				_rightBorder = value;
			}
		}

		public string XMLRightBorderStyle
		{
			get
			{
				return _rightBorder.ToString();
			}
		}

		public Color RightBorderColor
		{
			get
			{
				return _rightBorderColor;
			}
			set
			{
				_rightBorderColor = value;
			}
		}

		public string XMLRightBorderColor
		{
			get
			{
				if (_rightBorderColor.IsNamedColor)
					return _rightBorderColor.Name;
				else
					return "#" + String.Format("{0:x}", _rightBorderColor.ToArgb() & 0xFFFFFF).PadLeft(6, '0');
			}
		}

		public double RightBorderWidth
		{
			get
			{
				return _rightBorderW;
			}
			set
			{
				_rightBorderW = value;
			}
		}

		public string XMLRightBorderWidth
		{
			get
			{
				return String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0:F}pt",_rightBorderW);
			}
		}


	}
}
