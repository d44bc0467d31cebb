/*
 * Base for a member property wrapper: it keeps the owning member, a name and a value that
 * subclasses fill in through the protected setters. It also derives a unique name by appending the
 * bracketed property name to the parent level's unique name.
 */
namespace ValmeVex.AdomdProxy
{
	internal class ADOMDMemberPropertyBase : ADOMDBase
	{
		private BIMember _oParentBIMember;
		private string _strName;
		private object _oValue;
		internal BIMember ParentBIMemberObject
		{
			get
			{
				return this._oParentBIMember;
			}
		}
		public string Name
		{
			get
			{
				return this._strName;
			}
			protected set
			{
				this._strName = value;
			}
		}
		internal string UniqueName
		{
			get
			{
				// Example: parent level "[Time].[Year]" and Name "Caption" give
				// "[Time].[Year].[Caption]"; this needs a parent member with a non-null
				// ParentLevel.
				return this._oParentBIMember.ParentLevel.UniqueName + ".[" + this.Name + "]";
			}
		}
		public object Value
		{
			get
			{
				return this._oValue;
			}
			protected set
			{
				this._oValue = value;
			}
		}
		internal ADOMDMemberPropertyBase(object oADOMDMemberProperty, BIMember oParentBIMember) : base(oADOMDMemberProperty)
		{
			this._oParentBIMember = oParentBIMember;
		}
		internal override void PopulateADOMDProperties()
		{
			base.PopulateADOMDProperties();
		}
	}
}
