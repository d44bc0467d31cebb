/*
 * Represents one dimension hierarchy in a query result, resolved from a bracketed name against the
 * session's dimensions. On first use it fetches the result members on that hierarchy through a row
 * callback. It also passes a post-execution visitor either to itself or, after refetching its
 * members, down into its member set.
 */
using System;
using System.Text.RegularExpressions;
using System.Runtime.InteropServices;

using IAEngine.IAUserSession;
using IAEngine.IAEngineEnum;


namespace IAEngine.IAUserCommand
{
    /// <summary>
    /// Summary description for IAResultDimension.
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComVisible(true)]
    public class IAResultDimension : IARoot, IIAResultDimension
    {
        private IAMemberSet _theMemberSet = null;
        private IADimension _theDimension = null;
        private IAHierarchy _theHierarchy = null;

        public IAResultDimension() : this(null)
        {
        }

        public IAResultDimension(IARoot sender) : this(sender, null, false)
        {
        }

        /// <summary>
        /// With a null name nothing is resolved, and dimension and hierarchy stay null. Otherwise
        /// the name is split by the bracket pattern: the first piece names the dimension and the
        /// second, with brackets removed, the hierarchy. An unknown hierarchy falls back to the
        /// dimension's default one, whose names become this object's own.
        /// </summary>
        public IAResultDimension(IARoot sender, string s, bool firstMemberOnly) : base(sender)
        {
            if (s == null)
            {
                return;
            }

            string[] theMemberName = ((Regex)IABaseCommand._IABracketNameRx).Split(s);

            _theDimension = ((IADimensions)myDimensions)[theMemberName[0]];
            string lookUpMemberName = theMemberName[1].Replace("[", "");
            lookUpMemberName = lookUpMemberName.Replace("]", "");
            IAHierarchy aHH = _theDimension.Hierarchies[lookUpMemberName];
            if (aHH != null)
            {
                _theHierarchy = aHH;
            }
            else
            {
                _theHierarchy = _theDimension.DefaultHierarchy;
            }
            this.UniqueName = _theHierarchy.UniqueName;
            this.Caption = _theHierarchy.Caption;
            this.ShortName = _theHierarchy.ShortName;
        }

        public IAHierarchy Hierarchy
        {
            get
            {
                return _theHierarchy;
            }
        }



        /// <summary>
        /// Called once per fetched row; each row becomes a member of the resolved hierarchy.
        /// </summary>
        internal void __delegate_fetch_MemberSet(object[] a)
        {
            IAMember aMember = new IAMember(_theHierarchy, a);
            _theMemberSet.Add(aMember);
        }

        /// <summary>
        /// The fetch runs only when no set exists yet, so later reads return the same members
        /// without another query.
        /// </summary>
        public IAMemberSet MemberSet
        {
            get
            {
                if (this._theMemberSet == null)
                {
                    _theMemberSet = new IAMemberSet(this);
                    ((IABaseCommand)baseCommand).GetResultMemberSet(new IABase.LoadDelegate(__delegate_fetch_MemberSet), baseRef, _theDimension.UniqueName, _theHierarchy.Name, false);
                }
                return this._theMemberSet;
            }
        }

        public IADimension Dimension
        {
            get
            {
                return this._theDimension;
            }
        }

        internal override object myDimension
        {
            get
            {
                return this.Dimension;
            }
        }

        /// <summary>
        /// If this object's exact runtime type is the requested one, the callback gets this object.
        /// Otherwise the member set is replaced by a new fetch and the request passes down to it.
        /// </summary>
        internal void _postExecute(Type aType, IABase.LoadDelegateObject byMethod)
        {
            if (this.GetType() == aType)
            {
                byMethod(this);
            }
            else
            {
                _theMemberSet = new IAMemberSet(this);
                ((IABaseCommand)baseCommand).GetResultMemberSet(new IABase.LoadDelegate(__delegate_fetch_MemberSet), baseRef, _theDimension.UniqueName, _theHierarchy.Name, false);
                _theMemberSet._postExecute(aType, byMethod);
            }
        }
    }
}
