using FensaTec.Wrapper;
using FensaTec.Graphics;
using FensaTec.Errors;
using FensaTec.UI;

namespace FensaTec.Blocks
{
	/// <summary>
	/// Class related to the Organisation hierachy tree view component
	/// </summary>
	public class OrgGraphicBlock : GraphicBlock	
	{
		private IeWareOrgGraphicBlock _orgGraphicsBlock;
		
		/// <summary>
		/// Constructor method
		/// </summary>
		public OrgGraphicBlock() : base("orgchart") 
		{
			// Null if the base block does not implement IeWareOrgGraphicBlock, in which case
			// OrgTree calls throw.
			_orgGraphicsBlock = this.baseCrmBlock as IeWareOrgGraphicBlock;
		}

		/// <summary>
		/// Constructor method
		/// </summary>
		/// <param name="blockName">
		/// The name of the block
		/// </param>
		public OrgGraphicBlock(string blockName) : base(blockName) 
		{
			_orgGraphicsBlock = this.baseCrmBlock as IeWareOrgGraphicBlock;
		}
		
		/// <summary>
		/// Destructor method
		/// </summary>
		~OrgGraphicBlock() 
		{
		}
		
		/// <summary>
		/// Sets an OrgTree property.  
		/// </summary>
		/// <param name="property">The property to set</param>
		/// <param name="value">The new value for the property as a string.</param>
		/// <returns>0 in all cases.</returns>
		public string OrgTree(OrgTreeProperties property, string value) 
		{
			// Turns the enum member into the constant string the block expects, then uses the
			// string overload.
			return OrgTree(CRMWrapper.EnumToConst(property), value);
		}
		
		/// <summary>
		/// Sets an OrgTree property as string.  
		/// </summary>
		/// <param name="property">The property to set as string</param>
		/// <param name="value">The new value for the property as a string.</param>
		/// <returns>0 in all cases.</returns>
		public string OrgTree(string property, string value) 
		{
			return this._orgGraphicsBlock.OrgTree(property, value);
		}
	}
}
