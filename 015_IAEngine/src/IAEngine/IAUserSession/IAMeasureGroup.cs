using System;
using System.Runtime.InteropServices;

namespace IAEngine.IAUserSession
{
	/// <summary>
	/// A measure group of the cube, as IABaseMeasureGroups reads it.
	/// </summary>
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.AutoDual)]
	public class IAMeasureGroup : IARoot, IIAMeasureGroup
	{
		public IAMeasureGroup() : base(null) { }

		public IAMeasureGroup(IARoot sender, object[] a) : base(sender, a) { }

		public IAMember Member { get { return myMember as IAMember; } }
	}
}
