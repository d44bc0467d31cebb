/*
 * Passes a member filter's property name, filter type and value straight to the shared base, with
 * no back-end-specific behaviour.
 */
using Microsoft.AnalysisServices.AdomdClient;

namespace ValmeVex.AdomdProxy
{
	internal class ADOMDMemberFilterProxy : ADOMDMemberFilterBase
	{
		internal ADOMDMemberFilterProxy(BIMemberFilter oBIMemberFilter, string strPropertyName, MemberFilterType eMemberFilterType, string strPropertyValue)
			: base(oBIMemberFilter, strPropertyName, eMemberFilterType, strPropertyValue)
		{
		}
	}
}
