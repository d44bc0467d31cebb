using System;
using System.Runtime.InteropServices;

namespace IAEngine.IAUserSession
{
	/// <summary>
	/// The levels of one hierarchy, from the top down.
	/// </summary>
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.AutoDual)]
	public class IALevels : IARootCollection, IIALevels
	{
		public IALevels() : base(null) { }

		public IALevels(IAHierarchy sender) : base(sender)
		{
			IABaseLevels.Load(baseSession, sender.myDimensionName, sender.UniqueName, new IABase.LoadDelegate(__delegate_load));
		}

		internal void __delegate_load(object[] a)
		{
			Add(new IALevel(this, a));
		}

		public IALevel this[object index]
		{
			get { return (IALevel)_get_this(index); }
		}
	}
}
