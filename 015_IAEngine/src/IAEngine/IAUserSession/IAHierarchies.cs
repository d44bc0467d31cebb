using System;
using System.Runtime.InteropServices;

namespace IAEngine.IAUserSession
{
	/// <summary>
	/// The hierarchies of one dimension.
	/// </summary>
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.AutoDual)]
	public class IAHierarchies : IARootCollection, IIARootCollection
	{
		public IAHierarchies() : base(null) { }

		public IAHierarchies(IADimension sender) : base(sender)
		{
			IABaseHierarchies.Load(baseSession, sender.UniqueName, new IABase.LoadDelegate(__delegate_load));
		}

		internal void __delegate_load(object[] a)
		{
			Add(new IAHierarchy(this, a));
		}

		public IAHierarchy this[object index]
		{
			get { return (IAHierarchy)_get_this(index); }
		}
	}
}
