/*
 * Holds how one axis is to be sorted: a sort type, a member set and an untyped hint. The type is
 * turned into MDX text for queries. The type and member set are written to XML under a Sorter node
 * and read back from it.
 */
using System;
using System.Runtime.InteropServices;

using IAEngine.IAEngineEnum;
using IAEngine.IAUserSession;


namespace IAEngine.IAUserCommand
{
    /// <summary>
    /// Summary description for IAAxisSorter.
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComVisible(true)]
    internal class IAAxisSorter : IARoot
    {
        private IAMemberSet _theMemberSet = null;
        private object _theHint = null;
        private IASortTypeConstants _theType = IASortTypeConstants.SORTTYPE_NONE;

        /// <summary>
        /// Creates no member set, so MemberSet stays null until it is assigned or loaded, and
        /// saving then writes only the type.
        /// </summary>
        internal IAAxisSorter()
            : base(null)
        {
        }

        internal IAAxisSorter(IARoot sender)
            : base(sender)
        {
            _theMemberSet = new IAMemberSet(this);
        }

        internal IASortTypeConstants SortType
        {
            get
            {
                return _theType;
            }
            set
            {
                _theType = value;
            }
        }

        internal IAMemberSet MemberSet
        {
            get
            {
                return _theMemberSet;
            }
            set
            {
                _theMemberSet = value;
            }
        }

        /// <summary>
        /// Returns false and null for SORTTYPE_NONE. Otherwise the text is the enum name without
        /// its first nine characters, which is the length of the SORTTYPE_ prefix.
        /// </summary>
        internal bool IsSorting(out string sort_mdx)
        {
            if (_theType == IASortTypeConstants.SORTTYPE_NONE)
            {
                sort_mdx = null;
                return false;
            }

            sort_mdx = _theType.ToString().Substring(9);
            return true;
        }

        internal object Hint
        {
            get
            {
                return _theHint;
            }
            set
            {
                _theHint = value;
            }
        }
        /// <summary>
        /// The hint is not written, so it does not survive a save and load.
        /// </summary>
        internal void _xmlsave(IAXmlWriter _xmlw)
        {
            _xmlw._node("Sorter");
            _xmlw._attr("Type", "istype", ((int)_theType).ToString());
            if (_theMemberSet != null)
            {
                _theMemberSet._xmlsave(_xmlw);
            }
            _xmlw._end();
        }

        /// <summary>
        /// Returns without change when the next node is not Sorter. A missing Type reads as null,
        /// which Convert.ToInt32 turns into 0, and the member set is always replaced by a newly
        /// loaded one.
        /// </summary>
        internal void _xmlload(IAXmlReader _xmlr, IAErrorBlock _errors)
        {
            if (!_xmlr._match("Sorter"))
            {
                return;
            }

            string _value;
            _xmlr._match("Type", "istype", out _value);
            this.SortType = (IASortTypeConstants)System.Convert.ToInt32(_value);

            _theMemberSet = new IAMemberSet(this);
            _theMemberSet._xmlload(_xmlr, _errors);
        }
    }
}
