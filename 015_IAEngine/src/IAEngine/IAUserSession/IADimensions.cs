using System;
using System.Runtime.InteropServices;

namespace IAEngine.IAUserSession
{
	/// <summary>
	/// The dimensions of a session's cube, in the server's order.
	/// </summary>
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.AutoDual)]
	public class IADimensions : IARootCollection, IIARootCollection
	{
		public IADimensions() : base(null) { }

		public IADimensions(IASession sender) : base(sender)
		{
			IABaseDimensions.Load(baseSession, new IABase.LoadDelegate(__delegate_load));
		}

		internal void __delegate_load(object[] a)
		{
			Add(new IADimension(this, a));
		}

		public IADimension this[object index]
		{
			get { return (IADimension)_get_this(index); }
		}

		/// <summary>
		/// By the dimension's own names first, else the dimension that holds a hierarchy of that
		/// name, else by the first part of a qualified name ("[Time].[Year]" finds [Time]).
		/// </summary>
		public IADimension FindDimensionByName(string aName)
		{
			IADimension d = this[aName];
			if (d != null)
				return d;
			IAHierarchy h = FindHierarchyByName(aName);
			if (h != null)
				return h.Dimension;
			string[] parts = ParseName(aName);
			return parts.Length > 1 ? this["[" + parts[0] + "]"] : null;
		}

		/// <summary>
		/// The hierarchy of that name in any dimension, or the default hierarchy of the dimension
		/// of that name; null when neither is found.
		/// </summary>
		public IAHierarchy FindHierarchyByName(string aName)
		{
			foreach (IADimension d in this)
				foreach (IAHierarchy h in d.Hierarchies)
					if (h.IsNamed(aName))
						return h;
			IADimension byName = this[aName];
			return byName == null ? null : byName.DefaultHierarchy;
		}

	}
}
