/*
 * Member filter for the ADOMD.NET client back end. It only forwards all four arguments to the full
 * base constructor, so callers must always give the match type explicitly.
 */
using Microsoft.AnalysisServices;

namespace ValmeVex.AdomdProxy
{
    internal class AdomdClientV9MemberFilterProxy : ADOMDMemberFilterBase
    {
        #region ctors

        internal AdomdClientV9MemberFilterProxy(BIMemberFilter oBIMemberFilter, string strPropertyName, 
            Microsoft.AnalysisServices.AdomdClient.MemberFilterType eMemberFilterType, string strPropertyValue) 
            : base(oBIMemberFilter, strPropertyName, eMemberFilterType, strPropertyValue) 
        {
        }


        #endregion

    }//end of class
}//end of namepsace

//end of file
