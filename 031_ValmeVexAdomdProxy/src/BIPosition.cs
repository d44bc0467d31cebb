/*
 * Public wrapper for one position on a cellset axis. It acts as a member parent whose
 * MemberParentType is BIPosition. The ADOMD COM member proxy checks that value to resolve a
 * member's level through a levels schema query instead of taking the parent itself. The proxy is
 * chosen from the parent axis's AdomdType, with AdomdClientV9 and Mondrian sharing one class.
 */
using MemberCollection = Microsoft.AnalysisServices.AdomdClient.MemberCollection;

namespace ValmeVex.AdomdProxy
{
	public class BIPosition : BIMemberParent
	{
		private ADOMDPositionBase ADOMDPositionBaseObject => (ADOMDPositionBase)ADOMDBaseObject;

		internal override MemberParentTypeEnum MemberParentType => MemberParentTypeEnum.BIPosition;

		internal BIAxis ParentBIAxisObject => ADOMDPositionBaseObject.ParentBIAxisObject;

		public object ADOMDPositionObject => ADOMDPositionBaseObject.ADOMDObject;

		public BIMemberCollection Members => ADOMDPositionBaseObject.Members;

		public int Ordinal => ADOMDPositionBaseObject.Ordinal;

		internal BIPosition(object oADOMDPosition, BIAxis oParentBIAxis)
		{
			AdomdType = oParentBIAxis.AdomdType;
			if (AdomdTypeEnum.ADOMDDBV8 == AdomdType)
			{
				ADOMDBaseObject = new ADOMDPositionProxy(this, oADOMDPosition, oParentBIAxis);
			}
			else if (AdomdType == AdomdTypeEnum.AdomdClientV9 || AdomdType == AdomdTypeEnum.Mondrian)
			{
				ADOMDBaseObject = new AdomdClientV9PositionProxy(this, oADOMDPosition, oParentBIAxis);
			}
		}
	}
}
