/*
 * Represents one position on a result axis as a tuple of members held in an IAMemberSet flagged as
 * a tuple. One constructor builds it from member arrays already in hand, resolving each through
 * the parent IAResultCoordinates member cache. The other reads the position from its array and
 * asks the base command to fetch the tuple, which adds each member it receives through
 * __delegate_fetch_Tuple. Both constructors require Parent to be an IAResultCoordinates.
 */
using System;
using System.Runtime.InteropServices;
using IAEngine;
using IAEngine.IAUserSession;
namespace IAEngine.IAUserCommand
{
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComVisible(true)]
    public class IAResultCoordinate : IARoot, IIAResultCoordinate
    {
        private IAMemberSet _theMemberSet;
        private int _onPosition;

        /// <summary>
        /// Leaves the member set unset, so Tuple returns null.
        /// </summary>
        public IAResultCoordinate()
            : base(null)
        {
        }


        public IAResultCoordinate(IARoot sender, int ordinal, object[] a)
            : base(sender)
        {
            this._onPosition = ordinal;
            this._theMemberSet = new IAMemberSet(this);
            this._theMemberSet.Tuple = true;
            for (int i = 0; i < a.Length; i++)
            {
                // Each element must itself be an object[], or the cast throws
                // InvalidCastException.
                object[] o = (object[])a[i];
                IAMember m = ((IAResultCoordinates)this.Parent).GetMemberCache(o);
                this._theMemberSet.Add(m);
            }
            return;
        }



        public IAResultCoordinate(IARoot sender, object[] a)
            : base(sender)
        {
            // a[0] must hold a boxed int, because unboxing any other type throws.
            this._onPosition = (int)a[0];
            this._theMemberSet = new IAMemberSet(this);
            this._theMemberSet.Tuple = true;
            ((IABaseCommand)this.baseCommand).GetResultCoordTuple(this._onPosition, this.__delegate_fetch_Tuple, this.baseRef);
            return;
        }
        internal void __delegate_fetch_Tuple(object[] a)
        {
            IAMember m = ((IAResultCoordinates)this.Parent).GetMemberCache(a);
            this._theMemberSet.Add(m);
        }
        public IAMemberSet Tuple
        {
            get
            {
                return this._theMemberSet;
            }
        }

        internal bool IsMemberSet(IAMemberSet aSet)
        {
            bool rc = this._theMemberSet.IsMemberSet(aSet);
            return rc;
        }


    }
}
