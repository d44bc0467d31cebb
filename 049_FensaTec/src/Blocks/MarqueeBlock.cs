/*
 * Wraps a marquee block whose properties pass straight to the wrapper marquee object taken from
 * the base block at construction. Two helpers set all four bounds at once to pick a scroll
 * direction. Pinning the vertical range to one row gives sideways movement, and pinning the
 * horizontal range to one column gives up-and-down movement.
 */
using FensaTec.Utils;

namespace FensaTec.Blocks
{
	public class MarqueeBlock : FensaTecBlock
	{
        private FensaTec.Wrapper.IeWareMarqueeBlock _marqueeBlock;

        public MarqueeBlock() : base( "marquee" )
        {
            _marqueeBlock = baseCrmBlock as FensaTec.Wrapper.IeWareMarqueeBlock;
        }

        public MarqueeBlock(string blockName) : base(blockName)
        {
            _marqueeBlock = baseCrmBlock as FensaTec.Wrapper.IeWareMarqueeBlock;
        }

		~MarqueeBlock()
		{
		}

        public int HorizontalMax
        {
            set{_marqueeBlock.HorizontalMaximum = value;}
            get{return _marqueeBlock.HorizontalMaximum;}
        }

        public int HorizontalMin 
        {
            set{_marqueeBlock.HorizontalMinimum = value;}
            get{return _marqueeBlock.HorizontalMinimum;}
        }

        public string NewsFamily 
        {
            set{_marqueeBlock.NewsFamily = value;}
            get{return _marqueeBlock.NewsFamily;}
        }

        public int ScrollSpeed 
        {
            set{_marqueeBlock.ScrollSpeed = value;}
            get{return _marqueeBlock.ScrollSpeed;}
        }

        public string StyleSheet
        {
            set{_marqueeBlock.StyleSheet = value;}
            get{return _marqueeBlock.StyleSheet;}
        }

        public string Title
        {
            set{_marqueeBlock.Title = value;}
            get{return _marqueeBlock.Title;}
        }

        public int VerticalMax
        {
            set{_marqueeBlock.VerticalMaximum = value;}
            get{return _marqueeBlock.VerticalMaximum;}
        }

        public int VerticalMin 
        {
            set{_marqueeBlock.VerticalMinimum = value;}
            get{return _marqueeBlock.VerticalMinimum;}
        }

        /// <summary>
        /// Collapses the vertical range to rowPos and opens the horizontal range to 0..800. For
        /// rowPos 40 the bounds become vertical 40..40 and horizontal 0..800.
        /// </summary>
        public void ScrollSideways(int rowPos)
        {
            _marqueeBlock.VerticalMinimum = rowPos;
            _marqueeBlock.VerticalMaximum = rowPos;
            _marqueeBlock.HorizontalMinimum = 0;
            _marqueeBlock.HorizontalMaximum = 800;
        }

        /// <summary>
        /// Mirror of ScrollSideways: both horizontal bounds become colPos and the vertical range
        /// spans 0..500. For colPos 120 the bounds become horizontal 120..120 and vertical 0..500.
        /// </summary>
        public void ScrollUpAndDown(int colPos)
        {
            //Text Move Up and Down Vertically 
            _marqueeBlock.VerticalMinimum = 0;
            _marqueeBlock.VerticalMaximum = 500;
            _marqueeBlock.HorizontalMinimum = colPos;
            _marqueeBlock.HorizontalMaximum = colPos;
        }
    }
}
