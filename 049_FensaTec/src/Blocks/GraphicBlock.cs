using System;
using FensaTec.Wrapper;

namespace FensaTec.Blocks
{
	/// <summary>
	/// This can be used to implement graphics that are dynamically based on data
	/// </summary>
	/// <remarks>
	/// contains wrappers for the IeWareGraphicBlock object
	/// See IeWareGraphicBlock documentation for more information
	/// </remarks>
	public class GraphicBlock : FensaTecBlock
	{
		/// <summary>Proxy Wrapper for IeWareGraphicBlock object</summary>
		private IeWareGraphicBlock _graphicBlock;

		/// <summary>Default constructor</summary>
		public GraphicBlock()
			: base( "graphic" )
		{
			// Null if the base block is not a graphic block, and every member below would then
			// throw NullReferenceException.
			_graphicBlock = baseCrmBlock  as IeWareGraphicBlock;
		}

		/// <summary>Constructor allowing you to define the name of the block</summary>
		public GraphicBlock( string blockName )
			: base( blockName )
		{
			// The named block must also create a graphic block, or the cast gives null and later
			// calls throw.
			_graphicBlock = baseCrmBlock as IeWareGraphicBlock;
		}

		/// <summary>
		/// Class destructor
		/// </summary>
		~GraphicBlock()
		{

		}

		/// <summary>
		/// get or set the width of a border around the image
		/// </summary>
		/// <remarks>
		/// <para>Default=none</para>
		/// <para>Valid values: any integer</para>
		/// <para>This has no effect if the graphic is loaded from a file</para>
		/// </remarks>
		public int Border
		{
			get
			{
				return _graphicBlock.Border;
			}
			set
			{
				_graphicBlock.Border = value;
			}
		}

		/// <summary>
		/// get or set the text to be displayed in the alt tag
		/// </summary>
		/// <remarks>
		/// <para>Default=""</para>
		/// <para>Valid values: any char array less than 255 chracters</para>
		/// <para>This has no effect if the graphic is loaded from a file</para>
		/// </remarks>
		public string Description
		{
			get
			{
				return _graphicBlock.Description;
			}
			set
			{
				_graphicBlock.Description = value;
			}
		}

		/// <summary>gets or sets the  hSpace.</summary>
		/// <value>The horiziontal spacing between the image and any other graphics.</value>
		/// <remarks>
		/// <para>Default=0</para>
		/// <para>Valid values: any integer</para>
		/// <para>This has no effect if the graphic is loaded from a file</para>
		/// </remarks>
		public int HSpace
		{
			get
			{
				return _graphicBlock.hSpace;
			}
			set
			{
				_graphicBlock.hSpace = value;
			}
		}

		/// <summary>
		/// get or set the height of the drawing area in rows
		/// </summary>
		/// <remarks>
		/// <para>Default=100</para>
		/// <para>Valid Values between 0 and 32765</para>
		/// <para>This has no affect if the graphic is loaded from a file</para>
		/// </remarks>
		public int ImageHeight
		{
			get
			{
				return _graphicBlock.ImageHeight;
			}
			// Out of range values are passed straight to the COM object without checks.
			set
			{
				_graphicBlock.ImageHeight = value;
			}
		}

		/// <summary>
		/// get or set the width of the drawing area in pixels
		/// </summary>
		/// <remarks>
		/// <para>Default=200</para>
		/// <para>Valid Values between 0 and 32765</para>
		/// <para>This has no affect if the graphic is loaded from a file</para>
		/// </remarks>
		public int ImageWidth
		{
			get
			{
				return _graphicBlock.ImageWidth;
			}
			set
			{
				_graphicBlock.ImageWidth = value;
			}
		}

		/// <summary>get or set the SaveAsGifs.</summary>
		public bool SaveAsGifs
		{
			get
			{
				return _graphicBlock.SaveAsGifs;
			}
			set
			{
				_graphicBlock.SaveAsGifs = value;
			}
		}

		/// <summary>get or set the value</summary>
		/// <remarks><para>The value can be used by some Graph commands</para></remarks>	
		public string Value
		{
			get
			{
				return _graphicBlock.Value;
			}
			set
			{
				_graphicBlock.Value = value;
			}
		}

		/// <summary>get or set the vSpace.</summary>
		/// <value>The vertical spacing between the image and any other graphics.</value>
		/// <remarks>
		/// <para>Default=0</para>
		/// <para>Valid values: any integer</para>
		/// <para>This has no effect if the graphic is loaded from a file</para>
		/// </remarks>
		public int VSpace
		{
			get
			{
				return _graphicBlock.vSpace;
			}
			set
			{
				_graphicBlock.vSpace = value;
			}
		}

		/// <summary>
		/// Set how a bitmap is animated
		/// </summary>
		/// <param name="mode">"STEPPED" or "BLINKED"</param>
		/// <param name="value">"Time in milliseconds" or "Bitmask to zero disable causing no movement and no blinking"</param>
		/// <returns>Returns true or false</returns>
		public bool Animation( string mode, string value )
		{
			// All drawing calls return the COM object's success flag and throw nothing on failure,
			// so callers must check the result.
			return _graphicBlock.Animation( mode, value );
		}

		/// <summary>
		/// Draws an arc on the Graphic
		/// </summary>
		/// <remarks>
		/// <para>Arc Draws an elliptical arc.</para>
		/// <para>This modifes the drawing area.</para>
		/// <para>It has no effect if the graphic is loaded form a file.</para>
		/// <para>Arc is drawn counterclockwise from the startpoint (x3,y3) to te endpoint (x4,y4)</para>
		/// </remarks>
		/// <param name="x1">X coordinate of the top left corner of the bounding rectangle defining the complete ellipse of which the arc is a part.</param>
		/// <param name="y1">Y coordinate of the top left corner of the bounding rectangle defining the complete ellipse of which the arc is a part.</param>
		/// <param name="x2">X coordinate of the bottom right corner of the bounding rectangle defining the complete ellipse of which the arc is a part.</param>
		/// <param name="y2">Y coordinate of the bottom right corner of the bounding rectangle defining the complete ellipse of which the arc is a part.</param>
		/// <param name="x3">X coordinate defining the endpoint of the radius defining the startpoint of the arc.</param>
		/// <param name="y3">Y coordinate defining the endpoint of the radius defining the startpoint of the arc.</param>
		/// <param name="x4">X coordinate defining the endpoint of the radius defining the endpoint of the arc.</param>
		/// <param name="y4">Y coordinate defining the endpoint of the radius defining the endpoint of the arc.</param>
		/// <returns>Returns true or false.</returns>
		public bool Arc( int x1, int y1, int x2, int y2, int x3, int y3, int x4, int y4 )
		{
			return _graphicBlock.Arc( x1, y1, x2, y2, x3, y3, x4, y4 );
		}

		/// <summary>
		/// Changes the brush for backcolor and backcolor style
		/// </summary>
		/// <remarks>
		/// <para>Brush changes the Brush for background color and background color stype.</para>
		/// *Forecolor color is set by FontColor and PenColor
		/// </remarks>
		/// <param name="mode">Text, either "COLOR" or "STYLE"</param>
		/// <param name="value">
		/// <para>color - Any color</para>
		/// <para>style - "SOLID" or "HATCHED"</para>
		/// </param>
		/// <returns>Returns a value to indicate success.</returns>
		public bool Brush( string mode, string value )
		{
			return _graphicBlock.Brush( mode, value );
		}

		/// <summary>
		/// Draws a filled chord on the image, defined by an ellipse and a line segment<br/>
		/// </summary>
		/// <remarks>
		/// <para>Chord draws a filled chord on the image, defined by an ellipse and a line segment.</para>
		/// <para>This modifes the drawing area.</para>
		/// <para>It has no effect if the graphic is loaded from a file.</para>
		/// </remarks>
		/// <param name="x1">X coordinate of the top left corner of the bounding reactangle defining the complete ellipse of which the chord is a part.</param>
		/// <param name="y1">Y coordinary of the top left corner of the bounding reactangle defining the complete ellipse of which the chord is a part.</param>
		/// <param name="x2">X coordinate of the bottom right corner of the bounding reactangle defining the complete ellipse of which the chord is a part.</param>
		/// <param name="y2">Y coordinate of the bottom right corner of the bounding reactangle defining the complete ellipse of which the chord is a part.</param>
		/// <param name="x3">X coordinate defining the startpoint of the chord.</param>
		/// <param name="y3">Y coordinate defining the startpoint of the chord.</param>
		/// <param name="x4">X coordinate defining the endpoint of the chord.</param>
		/// <param name="y4">Y coordinate defining the endpoint of the chord.</param>
		/// <returns>Returns a value to indicate success.</returns>
		public bool Chord( int x1, int y1, int x2, int y2, int x3, int y3, int x4, int y4 )
		{
			return _graphicBlock.Chord( x1, y1, x2, y2, x3, y3, x4, y4 );
		}

		/// <summary>
		/// This sets various special effects
		/// </summary>
		/// <remarks>
		/// <para>Effect sets various special effects.</para>
		/// <para>Current effects include: MASK, BLUR and TRANSLUCENCY(IE4 only).</para>
		/// <para>It has no effect if the graphic is loaded from a file.</para>
		/// </remarks>
		/// <param name="property">Property name. Valid properties are "NAME", "COLOR", "PERCENT"</param>
		/// <param name="value">
		/// <para>Name - The name of the effect.</para>
		/// <para>Color - The color for the effect. Currenlty used by effetc MASK.</para>
		/// <para>Percentage - This has two possible values: Number of row(relative for BLUR), number of percent(0-1) relative for TRANSLUCENCY.</para>
		/// </param>
		/// <returns>Returns a value to indicate success.</returns>
		public bool Effect( string property, string value )
		{
			return _graphicBlock.Effect( property, value );
		}

		/// <summary>
		/// This draws a filled ellipse on the graphic
		/// Ellipse draws a filled ellipse defined by a
		/// bounding rectangle.
		/// This modifes the drawing area.
		/// It has no effect if the graphic is loaded from a file.
		///
		/// x1,y1: X and Y coordinates of the upper left corner of the
		///        bounding rectangle defining the ellipse.
		/// x2,y2: X and Y coordinated of the lower right corner of the
		///        bounding rectangle defining the ellipse.
		///
		/// </summary>
		public bool Ellipse( int x1, int y1, int x2, int y2 )
		{
			return _graphicBlock.Ellipse( x1, y1, x2, y2 );
		}

		/// <summary>
		/// Changes the font for FONTCOLOR, FONTNAME and FONTSIZE
		/// Font changes the Font for font color, font name, font styles and font size.
		/// It has no effect if the graphic is loaded from a file.
		///
		/// mode: Either "COLOR","NAME","STYLE" or "SIZE"
		/// value: Either a color/value, styles are joined with a plus 
		///        sign, e.g "ITALIC+BOLD"
		/// </summary>
		public bool Font( string property, string value )
		{
			return _graphicBlock.Font( property, value );
		}

		/// <summary>
		/// This draws a filled shape with a gradient that starts with starColor and ends with endColor
		/// GradientFill fiils a specified area with a gradient defined
		/// by a start color and an end color.
		/// The
		/// direction is  "HORIZONTAL", "VERTICAL", "DIAGONAL", "TOPLEFT",
		/// "TOPRIGHT", "BOTTOMLEFT" or "BOTTOMRIGHT".
		/// Colors is the
		/// of colors used in the gradient, that is the number of pallete
		/// entries that will be filled with a separate shade.  If colors
		/// is set to 0, the size of the current palette is used.
		///
		/// This function has no effect if the graphic is loaded from a file.
		///
		/// </summary>
		public bool GradientFill( string startColor, string endColor, string direction, int colors )
		{
			// A colors value of 0 uses the size of the current palette.
			return _graphicBlock.GradientFill( startColor, endColor, direction, colors );
		}

		/// <summary>
		/// Draws a straight line with a specified color.
		/// LineTo draws a straight line with a specified color.  The
		/// function modifies the drawing area but has no effect if the
		/// graphic is loaded from a file.
		/// </summary>
		public bool LineTo( int x, int y )
		{
			// Draws from the current pen position, so MoveTo must be called first to set where the
			// line starts.
			return _graphicBlock.LineTo( x, y );
		}

		/// <summary>
		/// Loads a bmp into a graphic block
		/// LoadBMP loads a Windows BMP file as the current graphic.
		/// </summary>
		public bool LoadBMP( string fileName )
		{
			return _graphicBlock.LoadBMP( fileName );
		}

		/// <summary>
		/// Loads a gif or a jpeg into a graphic block
		/// LoadImage loads an image file into a graphic block.
		///
		/// Valid formats are
		///
		/// GIF through the GIFGUEST component. GIFs are always
		/// interlaced and may be transparent.  They are 24 bit inside.
		/// Depending on the actual format of the in-memory copy and the
		/// dimensions of the graphics the component will use GIF or JPEG as its
		/// primary format.
		///
		/// JPEG through the JPEGGuest component. JPEGs with exterme LargeSize(in one dimension usually) will be recompressed as JPEGs.
		///
		/// </summary>
		public bool LoadImage( string fileName )
		{
			return _graphicBlock.LoadImage( fileName );
		}

		/// <summary>
		/// Load a jpeg into a graphic block
		///
		/// LoadJPG loads a JPG file as the current graphic.
		///
		/// </summary>
		public bool LoadJPG( string fileName )
		{
			return _graphicBlock.LoadJPG( fileName );
		}

		/// <summary>
		/// Move Pen current pen position in graphic block
		///
		/// MoveTo and LineTo make up a pen that will draw on the current
		/// background. The properties of the pen can be changed with PenColor
		/// and PenWidth. MoveTo and LineTo modify the drawing area and has no
		/// effect if the graphic is loaded from a file.
		///
		/// </summary>
		public bool MoveTo( int x, int y )
		{
			// Sets the pen position only; nothing is drawn until LineTo.
			return _graphicBlock.MoveTo( x, y );
		}

		/// <summary>
		/// Changes the pen properties
		/// Pen changes the Pen for pen width and pen color.
		/// It has no effect if the graphic is loaded from a file.
		///
		/// mode: Either "COLOR" or "WIDTH"
		/// value: Either a color or a width
		///
		/// </summary>
		public bool Pen( string property, string value )
		{
			return _graphicBlock.Pen( property, value );
		}

		/// <summary>
		/// This draws a filled pie wedge shape on the image through (x3,y3) to (x4,y4)
		/// PieShape draws a filled pie wedge defined by an ellipse and
		/// radius vectors from its center to defines starting and ending
		/// angles.
		/// This modifes the drawing area.
		/// It has no effect if the graphic is loaded from a file.
		///
		/// x1,y1: X and Y coordinates of the upper left corner of the
		///        bounding rectangle defining the entire ellipse of
		///        which the pie is a wedge.
		/// x2,y2: X and Y coordinates of the lower right corner of the
		///        bounding rectangle defining the entire ellipse of
		///        which the pie is a wedge.
		/// x3,y3: X and Y coordinates defining the endpoint of the radius
		///        defining the startpoint of the pie.
		/// x4,y4: X and Y coordinates defining the enpoint of the radius
		///        defining the endpoint of the pie.
		/// </summary>
		public bool PieShape( int x1,
						   int y1,
						   int x2,
						   int y2,
						   int x3,
						   int y3,
						   int x4,
						   int y4 )
		{
			return _graphicBlock.PieShape( x1, y1, x2, y2, x3, y3, x4, y4 );
		}

		/// <summary>
		/// This draws a filled rectangle from x1,y1 to x2,y2 
		/// Rectangle draws a filled rectangle with the corners specified.
		/// This modifes the drawing area.
		/// It has no effect if the graphic is loaded from a file.
		///
		/// x1,y1 - X and Y coordinates of the top left corner
		/// x2,y2 - X and Y coordinates of the bottom right corner
		///
		/// </summary>
		public bool Rectangle( int x1, int y1, int x2, int y2 )
		{
			return _graphicBlock.Rectangle( x1, y1, x2, y2 );
		}

		/// <summary>
		/// This sets the graphic to a certain ImageWidth and ImageHeightf
		/// Resize resizes the resources graphics.  It has no effect until
		/// AddToPage is called and has no effect if the graphic is loaded
		/// from a file.
		///
		/// height The new height of the rsource graphic.
		/// width  The new width of the resources graphic.
		/// </summary>
		public bool Resize( int width, int height )
		{
			// Has no effect until the block is added to the page.
			return _graphicBlock.Resize( width, height );
		}

		/// <summary>
		/// This rotates the image clockwise by the  number of degress specified.
		/// Rotate rotates the image by 90, 180 or 270 degrees in a
		/// clockwise direction.  It has no effect if the graphic is loaded
		/// from a file
		///
		/// angle - Integer 90, 180, 270.
		/// </summary>
		public bool Rotate( int angle )
		{
			// Only 90, 180 and 270 are valid angles; the value is passed on without checks.
			return _graphicBlock.Rotate( angle );
		}

		/// <summary>
		/// Draws a rectangle with rounded corners on a graphic
		/// RoundRect draws a filled rectangle with rounded corners.
		/// This modifes the drawing area.
		/// It has no effect if the graphic is loaded from a file.
		///
		/// x1,y1: X and Y coordinates of the upper left corner of the
		///        rounded rectangle.
		/// x2,y2: X and Y coordinates of the lower right corner of the
		///        rounded rectangle.
		/// x3,y3: X and Y coordinates defining the arc used to round off
		///        the corners.
		///
		/// </summary>
		public bool RoundRect( int x1, int y1, int x2, int y2, int x3, int y3 )
		{
			return _graphicBlock.RoundRect( x1, y1, x2, y2, x3, y3 );
		}

		/// <summary>
		/// Save blocks picture as a jpg
		/// SaveAsJPG saves the resulting graphics on the server as an JPG file.
		///
		/// fileName: Physical path to resulting file.
		///
		/// </summary>
		public bool SaveAsJPG( string fileName )
		{
			return _graphicBlock.SaveAsJPG( fileName );
		}

		/// <summary>
		/// Save blocks picture as a wbmp
		/// SaveAsWBMP saves the resulting graphics on the server as an WBMP file.
		///
		/// fileName: Physical path to resulting file.
		///
		/// </summary>
		public bool SaveAsWBMP( string fileName )
		{
			return _graphicBlock.SaveAsWBMP( fileName );
		}

		/// <summary>
		/// Execute a peice of javascript
		/// Scripts allows you to place controls on web pages.
		///
		/// This is done by inserting the text string created by the graphics
		/// object into your web page.  This text string  contains all of the
		/// JavaScript needed to place the controls at the correct position on
		/// a page, with the correct dimensions.
		///
		/// </summary>
		public int Script( string text )
		{
			// Returns an int, unlike the other members, which return a success flag.
			return _graphicBlock.Script( text );
		}

		/// <summary>
		/// This mirrors the image horizontally
		/// SetFlipHorizontal flips the image horizontally, making a mirror
		/// image.  It has no effect if the graphic is loaded from a file.
		/// </summary>
		public bool SetFlipHorizontal()
		{
			// The public names differ from the COM method names: FlipHoriz, FlipVert, FontColor,
			// Grayscale and so on.
			return _graphicBlock.FlipHoriz();
		}

		/// <summary>
		/// This mirrors the image vertically
		/// SetFlipVertical flips the image vertically, making a mirror
		/// image.  It has no effect if the graphic is loaded from a file.
		/// </summary>
		public bool SetFlipVertical()
		{
			return _graphicBlock.FlipVert();
		}

		/// <summary>
		/// SetFontColor sets the color of the font.
		///
		/// It has no effect if the graphic is loaded from a file.
		///
		/// color: A valid hexideciaml color encoded as #abcdef where a,b,c,d,e and f are hex pairs of numbers representing red, green and blue color.
		/// </summary>
		public bool SetFontColor( string color )
		{
			return _graphicBlock.FontColor( color );
		}

		/// <summary>
		/// Set font size for block
		/// SetFontSize sets the size of the font
		///
		/// It has no effect if the graphic is loaded from a file.
		///
		/// size: The desired pixel size of the font
		/// </summary>
		public bool SetFontSize( int size )
		{
			return _graphicBlock.FontSize( size );
		}

		/// <summary>
		/// This will greyscale all the graphic on the image - all colors are lost
		/// SetGrayscaleOn changes the bitmaps to grayscale.
		/// It has no effect if the graphic is loaded from a file.
		/// </summary>
		public bool SetGrayscaleOn()
		{
			return _graphicBlock.Grayscale();
		}

		/// <summary>
		/// Switches the block into Blackboard emulation mode
		/// in this mode only Black and White can be used, all gray scale color conversion is done by dithering.
		/// 
		/// Monochrome sets the colorspace to 1-bit when its params is set 
		/// to "TRUE" by default all graphics are written in full color format
		/// </summary>
		public bool SetMonochrome( bool state )
		{
			// Passing true limits output to black and white by dithering; false keeps full colour.
			return _graphicBlock.Monochrome( state );
		}

		/// <summary>
		/// Set pen color
		/// SetPenColor sets the color of the pen.
		///
		/// It has no effect if loaded from a file.
		///
		/// color: A valid hexidecimal color encoded as #abcdef that is, a String beginning with an octothorpe followed by 3 bytes of hex. Red green blue.
		/// </summary>
		public bool SetPenColor( string color )
		{
			return _graphicBlock.PenColor( color );
		}

		/// <summary>
		/// Set pen width
		/// SetPenWidth sets the width of the drawing pen.
		///
		/// It has no effect if the graphic is loaded from a file.
		///
		/// width: The desired width, in pixels, of the pen
		/// </summary>
		public bool SetPenWidth( int width )
		{
			return _graphicBlock.PenWidth( width );
		}

		/// <summary>
		/// Write text on block
		/// TextOut writes the text at x, y
		/// can be transparent or opaque
		/// It has no affect if the graphic is loaded from a file.
		/// </summary>
		public bool TextOut( int x, int y, string text, bool isTransparent )
		{
			return _graphicBlock.TextOut( x, y, text, isTransparent );
		}

		/// <summary>
		/// Write text in center of block
		/// TextOutCenter writes the text centered
		/// inside the specified rectangle. Writes inside
		/// a rectangle or an ellipse, either opaque or
		/// transparent.  It has no affect if the graphic
		/// is loaded from a file.
		/// </summary>
		public bool TextOutCenter( int left, int top, int right, int bottom, string text, bool isTransparent, bool isEllipse )
		{
			return _graphicBlock.TextOutCenter( left, top, right, bottom, text, isTransparent, isEllipse );
		}

	}
}
