using System;
using System.Runtime.InteropServices;

namespace IAEngine.IAUserCommand
{
	/// <summary>
	/// The hierarchies that appear on one result axis.
	/// </summary>
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.AutoDual)]
	public class IAResultDimensions : IARootCollection, IIARootCollection
	{
		private bool _firstMemberOnly;

		public IAResultDimensions() : base(null) { }

		public IAResultDimensions(IARoot sender, bool firstMemberOnly) : base(sender)
		{
			_firstMemberOnly = firstMemberOnly;
		}

		/// <summary>
		/// Receives the "[Dimension].[Hierarchy]" keys found on the axis.
		/// </summary>
		internal void __delegate_fetch_Dimensions(object[] a)
		{
			foreach (object name in a)
				Add(new IAResultDimension(this, (string)name, _firstMemberOnly));
		}

		public IAResultDimension this[object index]
		{
			get { return (IAResultDimension)_get_this(index); }
		}

		internal void _postExecute(Type aType, IABase.LoadDelegateObject byMethod)
		{
			if (GetType() == aType)
				byMethod(this);
			else
				foreach (IAResultDimension d in this)
					d._postExecute(aType, byMethod);
		}
	}
}
