using System;
using System.Collections;
using System.Runtime.InteropServices;

namespace IAEngine.IAUserCommand
{
	/// <summary>
	/// One column of a drill-through record set: its name and its values by row; the record set
	/// moves __cursor to pick the current row's value.
	/// </summary>
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.AutoDual)]
	public class IAField : IARoot, IIARoot
	{
		private ArrayList _theValues = new ArrayList();
		internal int __cursor;

		public IAField() : base(null) { }

		public IAField(IARoot sender, object[] a) : base(sender, Convert.ToString(a[0])) { }

		/// <summary>
		/// Appends the value of the next row.
		/// </summary>
		public object NextValue
		{
			set { _theValues.Add(value); }
		}

		/// <summary>
		/// The value at the cursor; null past the last row.
		/// </summary>
		public object Value
		{
			get { return (__cursor >= 0 && __cursor < _theValues.Count) ? _theValues[__cursor] : null; }
		}
	}
}
