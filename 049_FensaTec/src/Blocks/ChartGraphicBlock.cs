/*
 * Exposes a chart block's settings as properties and methods that pass through to the wrapper
 * chart object taken from the base block at construction. Most getters read back from that
 * wrapper, so values live there rather than here. BackImage and StyleName keep a local copy,
 * because the wrapper receives them through method calls that give nothing back to read. The
 * boolean methods return the wrapper's result unchanged, except Make3d(int), which screens its
 * argument first.
 */
using FensaTec.Utils;
using FensaTec.Wrapper;
using FensaTec.Graphics;

namespace FensaTec.Blocks
{
	public class ChartGraphicBlock : GraphicBlock
	{
        /// <summary>
        /// Set from baseCrmBlock with an 'as' cast, so it is null if the base block is not a chart
        /// wrapper; every member here then throws a NullReferenceException.
        /// </summary>
        private FensaTec.Wrapper.IeWareChartGraphicBlock _chartBlock;
        private string _backImage = "";
        /// <summary>
        /// Local copy of the style, starting at Bar. The wrapper is only told through Stylename(),
        /// so StyleName's getter answers from here.
        /// </summary>
        private ChartStyleNames _stylename = ChartStyleNames.Bar;

        /// <summary>
        /// The default constructor names the block "chart" for the base class.
        /// </summary>
        public ChartGraphicBlock() : base( "chart" )
        {
            _chartBlock = baseCrmBlock as FensaTec.Wrapper.IeWareChartGraphicBlock;
        }

        public ChartGraphicBlock(string blockName) : base(blockName)
        {
            _chartBlock = baseCrmBlock as FensaTec.Wrapper.IeWareChartGraphicBlock;
        }

		~ChartGraphicBlock()
		{
		}

        public string BackImage
        {
            set
            {
                // Kept locally because the wrapper takes the image through a BackImage method call
                // that has no matching read.
                _backImage = value;
                _chartBlock.BackImage(_backImage);
            }
            get{return _backImage;}
        }

        public int BarWidthPercent
        {
            set{_chartBlock.BarWidthPerc = value;}
            get{return _chartBlock.BarWidthPerc;}
        }

        public string DateTimeFormat 
        {
            set {_chartBlock.DateTimeFormat = value;}
            get {return _chartBlock.DateTimeFormat;}
        }

        public bool DifferentColors
        {
            set{_chartBlock.DifferentColors = value;}
            get{return _chartBlock.DifferentColors;}
        }

        public string LableX
        {
            set{_chartBlock.LabelX = value;}
            get{return _chartBlock.LabelX;}
        }

        public string LableY
        {
            set{_chartBlock.LabelY = value;}
            get{return _chartBlock.LabelY;}
        }

        public bool LegendOnly 
        {
            set{_chartBlock.LegendOnly = value;}
            get{return _chartBlock.LegendOnly;}
        }

        public int MaxX 
        {
            set{_chartBlock.MaxX = value;}
            get{return _chartBlock.MaxX;}
        }

        public int MaxY 
        {
            set{_chartBlock.MaxY = value;}
            get{return _chartBlock.MaxY;}
        }

        public int MinX 
        {
            set{_chartBlock.MinX = value;}
            get{return _chartBlock.MinX;}
        }

        public int MinY 
        {
            set{_chartBlock.MinY = value;}
            get{return _chartBlock.MinY;}
        }

        public ChartStyleNames StyleName
	    {
		    set
            {
                _stylename = value;
                // The enum is converted to the wrapper's constant form by CRMWrapper.EnumToConst
                // before it is passed on.
                _chartBlock.Stylename(CRMWrapper.EnumToConst(_stylename));
            }
		    get{return _stylename;}
	    }

        public string SqlText 
        {
            set{_chartBlock.SQLText = value;}
            get{return _chartBlock.SQLText;}
        }

        public string XProp 
        {
            set{_chartBlock.XProp = value;}
        }

        public string XLProp 
        {
            set{_chartBlock.XLProp = value;}
            get{return _chartBlock.XLProp;}
       }

        public string YProp 
        {
            set{_chartBlock.YProp = value;}
            get{return _chartBlock.YProp;}
        }

        public bool ApplyBarStyle(string command)
        {
            return _chartBlock.ApplyBarStyle(command);
        }

        public bool BackGradient(bool isVisible, string startColor, string endColor)
        {
            return _chartBlock.BackGradient(isVisible, startColor, endColor);
        }

        public bool ChartTitle(string text) 
        {
            return _chartBlock.ChartTitle(text);
        }

        public bool Make2d()
        {
            return _chartBlock.Make2d();
        }

        public bool Make3d()
        {
            return _chartBlock.Make3d(100);
        }

        public bool Make3d(int percentage)
        {
            // Only percentages strictly between 0 and 100 reach the wrapper: 50 is forwarded,
            // while 0, 100 or -5 return false without any call.
            if ((percentage > 0) && (percentage < 100))
                return _chartBlock.Make3d(percentage);
            else
                return false;
        }

        public bool ManualChartEntry(string values, bool makeNull)
        {
            return _chartBlock.ManualChartEntry(values,makeNull);
        }

        public bool MoveLegend(string text)
        {
            return _chartBlock.MoveLegend(text);
        }

        public bool ShowLegend(bool onoff) 
        {
            return _chartBlock.ShowLegend(onoff);
        }

        public bool ShowAxis(bool onoff)
        {
            return _chartBlock.ShowAxis(onoff);
        }

        public bool ShowMarks(bool onoff)
        {
            return _chartBlock.ShowMarks(onoff);
        }
    }
}
