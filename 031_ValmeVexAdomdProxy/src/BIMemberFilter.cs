/*
 * Describes a member filter (property name, comparison type and value) for the access type chosen
 * by the caller. The filter is held in a type-specific proxy. The AdomdClient level proxy reads
 * these three values back to build AdomdClient MemberFilter objects.
 */
using System;
using Microsoft.AnalysisServices.AdomdClient;
using MSADOMD = Microsoft.AnalysisServices.AdomdClient;

namespace ValmeVex.AdomdProxy
{
    /// <summary>
    ///   Summary description for BIMemberFilter.
    /// </summary>
    public class BIMemberFilter : BIProxyManagerBase
    {
        #region PRIVATE_METHODS
        
        private ADOMDMemberFilterBase ADOMDMemberFilterBaseObject { get { return (ADOMDMemberFilterBase)this.ADOMDBaseObject; } }

        #endregion

        #region PUBLIC_INTERFACE

        #region PUBLIC_PROPERTIES

        public string PropertyName
        {
            get { return this.ADOMDMemberFilterBaseObject.PropertyName; }
        }

        public string PropertyValue
        {
            get { return this.ADOMDMemberFilterBaseObject.PropertyValue; }

        }

        public MemberFilterType FilterType
        {
            get { return this.ADOMDMemberFilterBaseObject.FilterType; }
        }
        
        #endregion

        #endregion

        #region CREATORS

        /// <summary>
        /// With no filter type given, the filter defaults to MemberFilterType.Equals.
        /// </summary>
        public BIMemberFilter(AdomdTypeEnum eAdomdType, string strPropertyName, string strPropertyValue) : this(eAdomdType, strPropertyName, MemberFilterType.Equals, strPropertyValue) { }

        /// <summary>
        /// The caller passes the access type explicitly rather than taking it from a parent object.
        /// Mondrian shares the AdomdClientV9 filter proxy.
        /// </summary>
        public BIMemberFilter(AdomdTypeEnum eAdomdType, string strPropertyName, MSADOMD.MemberFilterType eMemberFilterType, string strPropertyValue)
        {
            this.AdomdType = eAdomdType;
            switch (eAdomdType)
            {
                case AdomdTypeEnum.ADOMDDBV8:
                    this.ADOMDBaseObject = new ADOMDMemberFilterProxy(this, strPropertyName, eMemberFilterType, strPropertyValue); 
                    break;
                case AdomdTypeEnum.AdomdClientV9:
                case AdomdTypeEnum.Mondrian:
                    this.ADOMDBaseObject = new AdomdClientV9MemberFilterProxy(this, strPropertyName, eMemberFilterType, strPropertyValue); 
                    break;
            }
        }

        #endregion
    }
}
