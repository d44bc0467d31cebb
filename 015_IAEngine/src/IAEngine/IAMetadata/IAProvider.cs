/*
 * Exposes a COM-visible, dual-interface metadata type that adds no members of its own to IARoot.
 */
using System.Runtime.InteropServices;
using IAEngine.IAUserSession;

/*
 * Summary:
 * 
 *  IAEngine.IAMetadata.IAProvider
-------
*/
namespace IAEngine.IAMetadata

{
			[ComVisible(true)]
			[ClassInterface(ClassInterfaceType.AutoDual)]
	public class IAProvider : IARoot, IIAProvider, IIARoot

	{

		#region (Constructors)
		/// <summary>
		/// Creates a provider with a null sender.
		/// </summary>
		public IAProvider() : base(null)
		{
		}


		public IAProvider(IARoot sender, object[] a) : base(sender, a)
		{
		}
		#endregion


	}
}
