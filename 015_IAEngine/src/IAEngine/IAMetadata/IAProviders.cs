/*
 * Collection of OLE DB multidimensional providers that fills itself at construction:
 * IAEngine.Providers scans the registry and calls _delegate_load by name once for each provider.
 */
using System.Runtime.InteropServices;

namespace IAEngine.IAMetadata
{
    [ComVisible(true)] 
	[ClassInterface(ClassInterfaceType.AutoDual)]
	public class IAProviders : IARootCollection, IIAProviders
	{
		#region Public Constructors, Destructors & Initializers

		// Allow unitialized derived class 
		public IAProviders() 
			: base(null)
		{
		}

		// the actual constructor
		public IAProviders(IARoot sender)
			: base(sender)
		{
			IAEngine.Providers(this, "_delegate_load");
		}
		#endregion

		#region Public Properties

		public new IAProvider this[object index]
		{
			get
			{
				return (IAProvider) base._get_this(index);
			}
		}

		#endregion

		#region Internal Static methods

		/// <summary>
		/// Found by the string name in the constructor, so renaming it silently stops loading; it
		/// wraps each four-element registry array in a new IAProvider.
		/// </summary>
		internal void _delegate_load(object[] a)
		{
			Add(new IAMetadata.IAProvider(this, a));
		}

		#endregion
	}

}
