using System;
using FensaTec.Wrapper;

namespace FensaTec.Blocks
{
	/// <summary>
	/// Summary description for DotNetBlocks.
	/// </summary>
	public class FensaTecBlock
	{
		internal IeWareBlock baseCrmBlock;
		
		/// <summary>
		/// Constructor requires name of the block to use.
		/// </summary>
		/// <param name="blockName"></param>
		public FensaTecBlock(string blockName)
		{
			// Requires CRMWrapper.ICrmWebPage to be set before the block is constructed.
			baseCrmBlock = CRMWrapper.ICrmWebPage.GetBlock(blockName);
		}
		
		/// <summary>
		/// Destructor. Release the com object.
		/// </summary>
		~FensaTecBlock()
		{
			try
			{
				if (baseCrmBlock!=null)
				{
					// Releases the COM block when the wrapper is finalized. Failures are only
					// logged, so finalization never throws.
					if (System.Runtime.InteropServices.Marshal.IsComObject(baseCrmBlock)) System.Runtime.InteropServices.Marshal.ReleaseComObject(baseCrmBlock);
				}
			}
			catch(Exception e)
			{
				CRMWrapper.LogDotNetErrorMessage("FensaTecBlock", "Destructor", e.Message);
			}
		}
		
		/// <summary>
		/// Simple execute with no params. 
		/// </summary>
		/// <returns></returns>
		public string Execute()
		{
			return Execute("");
		}
		
		/// <summary>
		/// Pass a prameter into the block
		/// </summary>
		/// <param name="Arg"></param>
		/// <returns></returns>
		public string Execute(string Arg)
		{
			return baseCrmBlock.Execute(Arg);
		}
		
		/// <summary>
		/// If false the header is not written. Needed if the block is added to a table.
		/// </summary>
		public bool DisplayForm 
		{
			get
			{
				return baseCrmBlock.DisplayForm;
			}
			
			set
			{
				baseCrmBlock.DisplayForm = value;
			}
		}
		
	}
}
