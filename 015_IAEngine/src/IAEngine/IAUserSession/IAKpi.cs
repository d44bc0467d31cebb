/*
 * Models a KPI as a member that also carries the names of its value, goal, status and trend
 * expressions, plus icon names, measure group and display folder. All of these are read from fixed
 * slots of one schema row. From those names the constructor builds one member per component,
 * wrapping status and trend as icon members. The read-only properties expose both the raw strings
 * and the built members, and IAMemberSet.AddKpiMembers uses the four component members to place a
 * KPI in a set.
 */
using System;
using IAEngine.IAUserCommand;
using IAEngine.IAUserSession;
using IAEngine.IAEngineEnum;

namespace IAEngine.IAUserSession
{
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class IAKpi : IAMember, IIAKpi, IIARoot
    {
        #region Properties
            private IAMember _theMember;
            private IAMember _theMemberValue;
            private IAMember _theMemberGoal;
            private IAIconMember _theMemberStatus;
            private IAIconMember _theMemberTrend;
            private string _theKpiValue;
            private string _theKpiGoal;
            private string _theKpiTrend;
            private string _theKpiStatus;
            private string _theKpiTrendIcon;
            private string _theKpiStatusIcon;
            private string _theMeasureGroup;
            private string _theDisplayFolder;

            public IAKpi() : base(null) { }
            public IAKpi(IARoot sender, object[] a)
                : base(sender, a)
            {
                // Builds a twelve-slot row for the inner IAMember. Slots 0 and 1 come from the KPI
                // row, slot 2 is the value expression a[12], and slots 9 and 10 copy a[9] and
                // a[10]. The remaining slots are fixed literals.
                object[] memberData = { a[0], a[1], a[12], null, 0, 4, null, 0, null, a[9], a[10], 0 };
                _theMember = new IAMember(this, memberData);
                // Each field maps DBNull to an empty string. The slot order is not sequential:
                // status is a[14] with its icon at a[17], while trend is a[16] with its icon at
                // a[15].
                _theKpiValue = (Convert.IsDBNull(a[12])) ? "" : Convert.ToString(a[12]);
                _theKpiGoal = (Convert.IsDBNull(a[13])) ? "" : Convert.ToString(a[13]);
                _theKpiStatus = (Convert.IsDBNull(a[14])) ? "" : Convert.ToString(a[14]);
                _theKpiTrend = (Convert.IsDBNull(a[16])) ? "" : Convert.ToString(a[16]);
                _theKpiTrendIcon = (Convert.IsDBNull(a[15])) ? "" : Convert.ToString(a[15]);
                _theKpiStatusIcon = (Convert.IsDBNull(a[17])) ? "" : Convert.ToString(a[17]);
                _theMeasureGroup = (Convert.IsDBNull(a[18])) ? "" : Convert.ToString(a[18]);
                _theDisplayFolder = (Convert.IsDBNull(a[19])) ? "" : Convert.ToString(a[19]);
                // The component members are built from Session and the expression strings, not
                // from this KPI as parent. An empty string from a DBNull slot is still passed on
                // to build a member.
                _theMemberValue = new IAMember(Session, _theKpiValue);
                _theMemberGoal = new IAMember(Session, _theKpiGoal);
                _theMemberStatus = new IAIconMember(Session, _theKpiStatus, _theKpiStatusIcon);
                _theMemberTrend = new IAIconMember(Session, _theKpiTrend, _theKpiTrendIcon);
            }

            /// <summary>
            /// Fetches the member row for memberName through IABaseMembers on the base session and
            /// wraps it in an IAMember whose parent is this KPI.
            /// </summary>
            private IAMember CreateKPIMember(string memberName)
            {
                object[] memberData =  IABaseMembers.GetMember(baseSession, memberName);
                IAMember member = new IAMember(this, memberData);                
                return member;
            }

            public IAMember Member
            {
                get
                {
                    return _theMember;
                }
            }
            /// <summary>
            /// Dimension comes from the inner member built in the constructor, not from the KPI's
            /// own base member.
            /// </summary>
            public IADimension Dimension
            {
                get
                {
                    return _theMember.Dimension;
                }
            }
            public string Value
            {
                get
                {
                    return _theKpiValue;
                }
            }
            public string Goal
            {
                get
                {
                    return _theKpiGoal;
                }
            }
            public string Status
            {
                get
                {
                    return _theKpiStatus;
                }
            }
            public string Trend
            {
                get
                {
                    return _theKpiTrend;
                }
            }

            /// <summary>
            /// MemberValue, MemberGoal, MemberStatus and MemberTrend are created once in the
            /// constructor and never rebuilt. They always reflect the expression strings as they
            /// were loaded.
            /// </summary>
            public IAMember MemberValue
            {
                get
                {
                    return _theMemberValue;
                }
            }
            public IAMember MemberGoal
            {
                get
                {
                    return _theMemberGoal;
                }
            }
            public IAIconMember MemberStatus
            {
                get
                {
                    return _theMemberStatus;
                }
            }
            public IAIconMember MemberTrend
            {
                get
                {
                    return _theMemberTrend;
                }
            }
            public string MeasureGroup
            {
                get
                {
                    return _theMeasureGroup;
                }
            }
            public string DisplayFolder
            {
                get
                {
                    return _theDisplayFolder;
                }
            }
            public string TrendIconName
            {
                get
                {
                    return _theKpiTrendIcon;
                }
            }
            public string StatusIconName
            {
                get
                {
                    return _theKpiStatusIcon;
                }
            }
               

        #endregion
    }
    
}
