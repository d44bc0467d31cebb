using System;
using System.Collections;
using System.Runtime.InteropServices;

namespace IAEngine
{
	/// <summary>
	/// The MDX functions the source's server offers.
	/// </summary>
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.AutoDual)]
	public class IAMDXFunctions : IARootCollection, IIARootCollection
	{
		public IAMDXFunctions() : base(null) { }

		public IAMDXFunctions(IASource sender) : base(sender)
		{
			IABaseFunctions.Load(onConnection(), new IABase.LoadDelegate(__delegate_load));
		}

		internal void __delegate_load(object[] a)
		{
			Add(new IAMDXFunction(this, a));
		}

		public IAMDXFunction this[object index]
		{
			get { return (IAMDXFunction)_get_this(index); }
		}

		/// <summary>
		/// The categories of the functions, each once, in the server's order.
		/// </summary>
		public ArrayList Categories
		{
			get
			{
				ArrayList l = new ArrayList();
				foreach (IAMDXFunction f in this)
					if (!l.Contains(f.Category))
						l.Add(f.Category);
				return l;
			}
		}

		public ArrayList FunctionsInCategory(string aCategory)
		{
			ArrayList l = new ArrayList();
			foreach (IAMDXFunction f in this)
				if (f.Category == aCategory)
					l.Add(f);
			return l;
		}
	}
}
