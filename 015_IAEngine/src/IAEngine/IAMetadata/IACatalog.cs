using System;
using System.Runtime.InteropServices;

namespace IAEngine.IAMetadata
{
	/// <summary>
	/// A catalog (database) of the source; its cubes load on first use.
	/// </summary>
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.AutoDual)]
	public class IACatalog : IARoot, IIARoot
	{
		private IACubes _theCubes;
		private DateTime _theDateModified;

		public IACatalog() : base(null) { }

		/// <summary>
		/// Row layout: 0-3 names and description, 4 date modified.
		/// </summary>
		public IACatalog(IARoot sender, object[] a) : base(sender, a)
		{
			if (a.Length > 4 && a[4] != null && !Convert.IsDBNull(a[4]))
				try { _theDateModified = Convert.ToDateTime(a[4]); } catch { }
		}

		public IACubes Cubes
		{
			get
			{
				if (_theCubes == null)
					_theCubes = new IACubes(this);
				return _theCubes;
			}
		}

		public DateTime DateModified { get { return _theDateModified; } }

		internal override object myCatalog { get { return this; } }
		internal override string myCatalogName { get { return Name; } }
	}
}
