using FensaTec.Graphics;
using FensaTec.Wrapper;

namespace FensaTec.Blocks
{
	/// <summary>
	/// This can be used to implement vertical opportunity pipelines
	/// </summary>
	/// <remarks>
	/// contains wrappers for the IeWarePipelineGraphic object
	/// See IeWarePipelineGraphic documentation for more information
	/// </remarks>
	public class PipelineGraphicBlock : GraphicBlock
	{
		/// <summary>Wrapper for IeWarePipelineGraphic</summary>
		private IeWarePipelineGraphic _pipelineGraphicBlock;

		/// <summary>
		/// Default constructor
		/// </summary>
		public PipelineGraphicBlock()
			: base( "pipeline" )
		{
			// The block name must create a pipeline graphic, or the cast gives null and the next
			// line throws.
			_pipelineGraphicBlock = baseCrmBlock as IeWarePipelineGraphic;
			// Background 14 is set as the default for every new pipeline; call ChooseBackground to
			// change it.
			_pipelineGraphicBlock.ChooseBackground( 14 );
		}

		/// <summary>
		/// constructor
		/// </summary>
		public PipelineGraphicBlock( string blockName )
			: base( blockName )
		{
			_pipelineGraphicBlock = baseCrmBlock as IeWarePipelineGraphic;
			// The same default background is applied for named blocks.
			_pipelineGraphicBlock.ChooseBackground( 14 );
		}

		/// <summary>
		/// Class destructor
		/// </summary>
		~PipelineGraphicBlock()
		{

		}

		/// <summary>Get or set the alternative text<br/></summary>
		public string Summary
		{
			get
			{
				return _pipelineGraphicBlock.Pipe_Summary;
			}
			set
			{
				_pipelineGraphicBlock.Pipe_Summary = value;
			}
		}

		/// <summary>
		/// Get or set the index of the selected step in the pipeline
		/// </summary>
		/// <remarks>
		/// <para>Default=-1</para>
		/// <para>Valid Values= values between -1 and number of steps in the pipeline</para>
		/// </remarks>
		public int Selected
		{
			get
			{
				return _pipelineGraphicBlock.Selected;
			}
			set
			{
				_pipelineGraphicBlock.Selected = value;
			}
		}

		/// <summary>
		/// Add an entry in a pipeline
		/// </summary>
		/// <param name="name">Name of the pipe step in the pipeline.</param>
		/// <param name="value">Current page of the pipeline. (unit set depending on which custom variables are set)</param>
		/// <remarks>
		/// <para>The description and url are left blank and the default colour is used.</para>
		/// <para>You have to pass the entry in the right order, because all of then will be drawn in that way.</para>
		/// </remarks>
		public void AddPipeEntry( string name, int value )
		{
			// Steps are drawn in the order they are added, so callers must add them in pipeline
			// order; colour index 0 is the default.
			_pipelineGraphicBlock.AddPipeEntry( name, value , "", "", 0 );
		}


		/// <overload>
		///<para>Add a pipeline step</para>
		///<example><code>
		///<para>Basic Pipeline step</para>
		///myPipeBlock.AddPipeEntry( opp_OpportunityName, currStepNum, opp_OpportunityName , "");
		///
		///<para>Use of link</para>
		///myPipeBlock.AddPipeEntry( opp_OpportunityName, currStepNum, opp_OpportunityName , WebSite.JumpURL("Opportunity", opportunityId));
		///
		///<para>Use of colour</para>
		///myPipeBlock.AddPipeEntry( opp_OpportunityName, currStepNum, opp_OpportunityName , "",(int)PipelineColors.Green);
		///</code></example>
		///<seealso cref="PipelineColors"/>
		///</overload>
		/// <summary>
		/// Add a pipeline step with additional parameters
		/// </summary>
		/// <param name="name">Name of the pipe step in the pipeline.</param>
		/// <param name="value">Current page of the pipeline. (unit set depending on which custom variables are set)</param>
		/// <param name="description">Text description for that part of the pipeline (i.e. metrics)</param>
		/// <param name="url">A url embedded in the pipe step that the user will jump to whey they select the pipe step.</param>
		/// <seealso cref="Web.Url"/>
		public void AddPipeEntry( string name, int value, string description, string url )
		{
			_pipelineGraphicBlock.AddPipeEntry( name, value, description, url, 0 );
		}

		/// <summary>
		/// Add a pipeline step with all parameters
		/// </summary>
		/// <remarks>
		/// <para>Attention! With this method only is possible to add a pipe step with all the properties defined!
		///<example><code>
		///<para>Use of link</para>
		///myPipeBlock.AddPipeEntry( opp_OpportunityName, currStepNum, opp_OpportunityName , WebSite.JumpURL("Opportunity", opportunityId));
		///
		///<para>Use of colour</para>
		///myPipeBlock.AddPipeEntry( opp_OpportunityName, currStepNum, opp_OpportunityName , "",(int)PipelineColors.Green);
		///</code></example>
		///</para>
		///</remarks>
		/// <param name="name">Name of the pipe step in the pipeline.</param>
		/// <param name="value">Current page of the pipeline. (unit set depending on which custom variables are set)</param>
		/// <param name="description">Extra metrics for each pipe step.</param>
		/// <param name="url">A URL embedded in the pipeline block that the user will jump to when they select the pipe step.</param>
		/// <param name="colorIndex">Colour of the pipe step</param>
		/// <seealso cref="PipelineColors"/>
		public void AddPipeEntry( string name, int value, string description, string url, int colorIndex )
		{
			_pipelineGraphicBlock.AddPipeEntry( name, value, description, url, colorIndex );
		}

		/// <summary>
		/// Set the pipeline appearance. property style must be set to "styles" which makes the appearance of the demos work. 
		/// </summary>
		/// <param name="property">The style type to override</param>
		/// <param name="value">The name of the alternative style. (defaults to style)</param>
		public bool PipelineStyle( PipelineStyles property, string value )
		{
			// The enum is turned into its COM constant name and passed to the string overload.
			return PipelineStyle( CRMWrapper.EnumToConst( property ), value );
		}

		/// <overload>
		///<code>
		///<para>Example:</para>
		///myPipeBlock.PipelineStyle(PipelineStyles.Step, "StepDottedGray");
		///myPipeBlock.PipelineStyle(PipelineStyles.Marker, "MarkerDark");
		///myPipeBlock.PipelineStyle(PipelineStyles.Text, "TextDark");
		///myPipeBlock.PipelineStyle(PipelineStyles.Indicator, "IndicatorNone");
		///myPipeBlock.PipelineStyle(PipelineStyles.Switch, "SwitchGreenRedOnly");
		///myPipeBlock.PipelineStyle(PipelineStyles.Highlight, "highlightOff");
		///</code>
		///</overload>
		/// <summary>
		/// Set the pipeline appearance
		/// </summary>
		/// <remarks>property style must be set to "styles" which makes the appearance of the demos work.</remarks>
		/// <param name="property">The color property.</param>
		/// <param name="value">Color. For the switch the value may either be <see cref="PipelineSwitches"/> or "X,Y" to indicate which color (Zero based) from the default value of PipelineColors to use.</param>
		/// <seealso cref="PipelineSwitches"/>
		/// <seealso cref="PipelineColors"/>
		public bool PipelineStyle( string property, string value )
		{
			return _pipelineGraphicBlock.PipelineStyle( property, value );
		}

		/// <summary>
		/// Use to change the image used for the background.
		///</summary>
		/// <param name="value">A number from 0-14 (Zero Based).</param>
		/// <remarks>
		/// <para>The numbers actually refer to the grades the block will accept, for example:</para>
		/// <list type="bullet">Img14
		///<item>0 = Traingle</item>
		///<item>1 = Arrow</item>
		///<item>2 = Diamond</item>
		///<item>3 = Pillar</item>
		///<item>4 = Cylinder</item>
		///<item>5 = Cone</item>
		///<item>6 = Dustbin</item>
		///<item>7 = Pipes</item>
		///<item>10 to 14 range from Simple progression image to fancy looking metal ball image.</item>
		///</list>
		/// </remarks>
		public bool ChooseBackground( int value )
		{
			// Valid values are 0 to 14; other values are passed to the COM object without checks.
			return _pipelineGraphicBlock.ChooseBackground( value );
		}
	}
}
