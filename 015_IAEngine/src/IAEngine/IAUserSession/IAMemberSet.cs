/*
 * Holds a user-built set of members and the operation list that defines it. Adding members, sets,
 * named sets, calculated members and KPIs appends steps to the IAMemberSetOps in _ops. That object
 * also stores the set's flags and generates its MDX. The base collection is a cached view of the
 * resulting members, refetched from the server on the first indexer read after an XML load marks
 * it stale. _SideListItem reads one set item in the older XML layout and turns it into the
 * matching operation on a target set.
 */
using System;
using IAEngine.IAEngineEnum;
using IAEngine.IAEngineMDX;
using IAEngine.IAUserCommand;
using IAEngine.IAUserSession;
using IAEngine.IAEngineRx;

using DrameVo;
 
namespace IAEngine.IAUserSession
{

    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
	[System.Runtime.InteropServices.ComVisible(true)]
	public class IAMemberSet : IARootCollection, IIAMemberSet, IIARootCollection
	{
        #region Properties

            /// <summary>
            /// _operations is a facade that forwards back into this set; _ops holds the real
            /// operation list, flags and MDX generation.
            /// </summary>
            private IAOperations _operations;
            private IAMemberSetOps _ops;
            /// <summary>
            /// _mdxExpression starts null and nothing in this class assigns it, so
            /// _PreBuild_MDXExpression always returns null.
            /// </summary>
            private string _mdxExpression = null;
            /// <summary>
            /// Marks the cached member list as stale; _resolve_ clears and refills it on the next
            /// indexer read.
            /// </summary>
            private bool _collection_invalid = false;

            #region Constructors

            /// <summary>
            /// Passes a null sender through so that the operation objects are still created.
            /// </summary>
            public IAMemberSet()
                : this((IARoot)null)
            {
            }

            public IAMemberSet(IARoot sender)
                : base(sender)
            {
                _operations = new IAOperations(this);
                _ops = new IAMemberSetOps(this);
            }

            /// <summary>
            /// The MDXExpression setter hands the text to Operation.AddMDX; the cached members are
            /// not reloaded here.
            /// </summary>
            public IAMemberSet(IARoot sender, string mdxSetExpression)
                : this(sender)
            {
                this.MDXExpression = mdxSetExpression;
            }

            /// <summary>
            /// Loads every member of the dimension (IA_TO_ALL) through IABaseMembers, which calls
            /// _m_loader once per row. Each row becomes an IAMember and goes through Add, so it is
            /// recorded both in the collection and as an operation.
            /// </summary>
            public IAMemberSet(IARoot sender, IADimension aDim)
                : this(sender)
            {
                IABase.LoadDelegate ld = this._m_loader;
                new IABaseMembers(this.baseSession, aDim.UniqueName, IABaseMembers.IA_TREEOPS.IA_TO_ALL, ld);
            }
            #endregion

            private void _m_loader(object[] a)
            {
                IAMember am = new IAMember(this, a);
                this.Add(am);
            }

        #endregion

        #region Collection Modifiers

            /// <summary>
            /// Overridden with an empty body: removing by index changes neither the collection nor
            /// the operation list.
            /// </summary>
            public override void RemoveAt(int atIndex)
            {
            }

            /// <summary>
            /// Every added item is stored in the collection and also appended as an operation,
            /// which is what puts it into the generated MDX. The argument must be an IARoot, or the
            /// cast throws.
            /// </summary>
            public override void Add(object aMember)
            {
                base.Add(aMember);
                Operation.AddMember((IARoot)aMember);
            }

            /// <summary>
            /// Looks the item up by name and removes it through RemoveThis; unlike Add, it makes no
            /// call on Operation.
            /// </summary>
            public void Remove(string aName)
            {
                object o = Get_this(aName);
                this.RemoveThis(o);
            }

            /// <summary>
            /// Exclude, ExcludeSet and AddMemberSet only record operations and do not touch the
            /// member collection directly.
            /// </summary>
            public void Exclude(IAMember aMember)
            {
                Operation.Exclude(aMember);
            }

            public void RemoveByString(string aString)
            {
            }

            public void ExcludeSet(IAMemberSet aSet)
            {
                Operation.ExcludeSet(aSet);
            }

            public void ExcludeChildren(IAMember aMember)
            {
            }

            public void AddMemberSet(IAMemberSet aSet)
            {
                Operation.AddMemberSet(aSet);
            }

            /// <summary>
            /// Takes the same two steps as Add, written out because the argument type differs.
            /// </summary>
            public void AddCalcMember(IACalcMember aCalcMember)
            {
                base.Add(aCalcMember);
                Operation.AddMember((IARoot)aCalcMember);
            }

            public void InsertMemberSet(string afterMember, IAMemberSet aSet)
            {
            }

            /// <summary>
            /// Named sets go into the collection and reach the operation list through AddNamedSet
            /// rather than AddMember.
            /// </summary>
            public void AddNamedSet(IANamedSet aNSet)
            {
                base.Add(aNSet);
                this._ops.AddNamedSet(aNSet);
            }

            /// <summary>
            /// The KPI is stored as one collection item, but four operations are appended: its
            /// value, goal, status and trend members. The MDX therefore names the components, not
            /// the KPI itself.
            /// </summary>
            public void AddKpiMembers(IAKpi aKpi)
            {
                base.Add(aKpi); //Add the KPI to the member set
                Operation.AddMember(aKpi.MemberValue);
                Operation.AddMember(aKpi.MemberGoal);
                Operation.AddMember(aKpi.MemberStatus);
                Operation.AddMember(aKpi.MemberTrend);
            }

            public void InsertNamedSet(string afterMember, IANamedSet aNSet)
            {
            }

            /// <summary>
            /// Both overloads return false without looking at the set.
            /// </summary>
            public bool ContainsChildrenOf(string aMemberName)
            {
                return false;
            }

            public bool ContainsChildrenOf(IAMember aMember)
            {
                return false;
            }

            public void RemoveDescendantsOf(IAMember aMember)
            {
            }
        #endregion

        #region Set Properties and Methods

            public bool HasContent
            {
                get { return Operation.HasContent; }
            }

            public bool HasCalculatedMember
            {
                get
                {
                    return Operation.HasCalculatedMember;
                }
            }
            public System.Collections.ArrayList CalculatedMembers
            {
                get
                {
                    return Operation.CalculatedMembers;
                }
            }

            public object GetMemberFromSide()
            {
                return Operation.GetSingleEntry;
            }

            internal bool SingleEntry
            {
                get
                {
                    return Operation.SingleEntry;
                }
            }

            /// <summary>
            /// Tuple, Hierarchize, HierarchizePost and Distinct live on the operation list; this
            /// object keeps no copy of them.
            /// </summary>
            public bool Tuple
            {
                get { return Operation.Tuple; }
                set { Operation.Tuple = value; }
            }

            public bool IsTuple()
            {
                return Tuple;
            }

            public void SetIsTuple(bool aBool)
            {
                Tuple = aBool;
            }

            public IAMemberSet TupleAt(int anIndex)
            {
                return null; //NotSupported
            }

            public void AddSetAsTuples(IAMemberSet aSet)
            {
                Operation.AddTuple(aSet);
                aSet.Tuple = true;
                this.Tuple = true;
            }

            /// <summary>
            /// The getter regenerates the whole set's MDX from the operation list on every read, so
            /// it does not simply echo back text given to the setter.
            /// </summary>
            public string MDXExpression
            {
                get 
                {
                    IA_MDXBuild m = new IA_MDXBuild();
                    this._ops.Generate_Set_MDX(m);
                    return m.MDX_string();
                }
                set { Operation.AddMDX(value); }
            }

            internal string _PreBuild_MDXExpression
            {
                get { return _mdxExpression; }
            }

            public IAOperations AsOperations
            {
                get { return _operations; }
            }

            public IAMemberSetOps Operation
            {
                get { return _ops; }
            }

            public bool HasOperations
            {
                get { return Operation.HasOperations; }
            }

            public bool Hierarchize
            {
                get { return Operation.Hierarchize; }
                set { Operation.Hierarchize = value; }
            }

            /// <summary>
            /// Setting the post flag true also turns Hierarchize on. Setting it false leaves
            /// Hierarchize as it was.
            /// </summary>
            public bool HierarchizePost
            {
                get { return Operation.PostHierarchize; }
                set
                {
                    Operation.PostHierarchize = value;
                    if (value == true)
                        Hierarchize = true; // as a pre should proceed a post
                }
            }

            public bool Distinct
            {
                get { return Operation.DistinctSet; }
                set { Operation.DistinctSet = value; }
            }
        #endregion

        #region MDX Statements
        internal void Generate_Set_MDX(IAEngineMDXGenerator m)
        {
            this._ops.Generate_Set_MDX(m);
        }

        internal void Generate_Tuple_MDX(IAEngineMDXGenerator m)
        {
            this._ops.Generate_Tuple_MDX(m);
        }
        #endregion

        /// <summary>
        /// Two sets match when their counts are equal and every member here has a member in aSet
        /// with the same unique name, in any order. Example: {A,B} against {B,A} has counts 2 and
        /// 2, and both A and B are found, so the result is true.
        /// </summary>
        internal bool IsMemberSet(IAMemberSet aSet)
        {
            if (aSet.Count == Count)
            {
                foreach (IAMember aMember in this)
                    if (!aSet.Contains(aMember))
                        return false;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Compares by UniqueName, not by reference, so separately built objects for the same
        /// member still match.
        /// </summary>
        internal bool Contains(IAMember aMember)
        {
            foreach (IAMember aNode in this)
                if (aNode.UniqueName == aMember.UniqueName)
                    return true;
            return false;
        }

        #region Indexer
        /// <summary>
        /// Refreshes the cached members first if an XML load marked them stale, then looks the
        /// index up in the base collection.
        /// </summary>
        public IAMember this[object index]
        {
            get
            {
                this._resolve_();
                return (IAMember)_get_this(index);
            }
        }
        #endregion

        #region SAVE RESTORE

        public void SaveXML(IAXmlSave _save)
        {
            _xmlsave(_save._writer());
        }

        /// <summary>
        /// Writes the four flags as elements with an "is" attribute, in the fixed order Distinct,
        /// Hierarchize, HierarchizePost, Tuple. It then opens a Members element that holds the
        /// operation list. _xmlload reads back in exactly this order.
        /// </summary>
        internal void _xmlsave(IAXmlWriter _xmlw)
        {
            _xmlw._attr("Distinct", "is", this.Distinct.ToString());
            _xmlw._attr("Hierarchize", "is", this.Hierarchize.ToString());
            _xmlw._attr("HierarchizePost", "is", this.HierarchizePost.ToString());
            _xmlw._attr("Tuple", "is", this.Tuple.ToString());
            _xmlw._node("Members");
            Operation._xmlsave(_xmlw);
            _xmlw._end();
        }

        /// <summary>
        /// Returns null when the load reaches its end; otherwise it returns the error block.
        /// </summary>
        public IAErrorBlock LoadXML(IAXmlRestore _restore)
        {
            IAErrorBlock _errors = new IAErrorBlock(this);
            return _xmlload(_restore._reader(), _errors) ? null : _errors;
        }

        /// <summary>
        /// The flags must appear in save order. The first missing one returns false, leaving any
        /// earlier flags already applied. Because setting HierarchizePost true forces Hierarchize
        /// on, a saved Hierarchize=False with HierarchizePost=True loads as both true.
        /// </summary>
        internal bool _xmlload(IAXmlReader _xmlr, IAErrorBlock _errors)
        {
            string v;
            if (!_xmlr._match("Distinct", "is", out v))
                return false;
            this.Distinct = Convert.ToBoolean(v);
            if (!_xmlr._match("Hierarchize", "is", out v))
                return false;
            this.Hierarchize = Convert.ToBoolean(v);
            if (!_xmlr._match("HierarchizePost", "is", out v))
                return false;
            this.HierarchizePost = Convert.ToBoolean(v);
            if (!_xmlr._match("Tuple", "is", out v))
                return false;
            this.Tuple = Convert.ToBoolean(v);
            if (!_xmlr._match("Members"))
                return false;
            // Streams with a version above 2 store the operation list directly. Older streams
            // store SetItem entries, each translated by _SideListItem.
            if (IAUserCommand.IACommand.__XMLVN > 2)
                Operation._xmlload(_xmlr, _errors);
            else
                while (_xmlr._match("SetItem"))
                    _SideListItem._xmlload(_xmlr, _errors, this);

            // Marks the cache stale so the next indexer read refetches members for the loaded
            // operations.
            MakesCollectionInvalid();
            return true;
        }

        internal bool MakeValid(IAErrorBlock _errors)
        {
            return true;
        }

        internal void MakesCollectionInvalid()
        {
            _collection_invalid = true;
        }

        /// <summary>
        /// Uses base.Add, not this.Add, so refetched members fill the cache without being appended
        /// again as operations.
        /// </summary>
        internal void __delegate_fill_collection(object[] a)
        {
            base.Add(new IAMember(this, a));
        }

        /// <summary>
        /// Clears the flag, empties the cache, then fills it from the members the server returns
        /// for this set or tuple.
        /// </summary>
        internal override void _resolve_()
        {
            if (_collection_invalid)
            {
                _collection_invalid = false;
                this.Clear();
                IABaseMembers.GetMembersOfSetOrTuple(this.baseSession, this, this.__delegate_fill_collection);
            }
        }

        #endregion

        /// <summary>
        /// Unlike the axis version, this does not recurse: on a type mismatch it does nothing.
        /// </summary>
        internal void _postExecute(Type aType, IABase.LoadDelegateObject byMethod)
        {
            if (GetType() == aType)
                byMethod(this);
        }
	}

    /// <summary>
    /// Reads one legacy set item and applies the matching operation to onSet. The item is made of a
    /// function code, an optional modifier, the item itself (member, named set, calculated member,
    /// nested member set or level) and up to two extra values.
    /// </summary>
    internal class _SideListItem
    {
        /// <summary>
        /// These are the function codes read from the Function element; any other code fails the
        /// item with a conversion error.
        /// </summary>
        private const int IA_ADD_DEFAULT = 0;
        private const int IA_CHILDREN_OF = 1;
        private const int IA_DESCENDANT_OF = 12;
        private const int IA_ADD_SELECTION = 20;
        private const int IA_ADD_ADD_RECALC = 21;

        internal static bool _xmlload(IAXmlReader _xmlr, IAErrorBlock _errors, IAMemberSet onSet)
        {
            bool __ret = true;
            // Slot 0 holds the resolved item, slot 1 the modifier (null when empty), and slots 2
            // and 3 the extra values in order.
            object[] aList = new Object[4];
            int aFunct;
            string _functionValue;
            _xmlr._match("Function", "istype", out _functionValue);
            aFunct = Convert.ToInt32(_functionValue);
            string _modifierValue;
            _xmlr._match("Modifier", "isa", out _modifierValue);
            aList[1] = (_modifierValue == null || _modifierValue.Length == 0 ? null : _modifierValue);
            string _memberName;

            if (_xmlr._match("Member", "memname", out _memberName))
            {
                object[] a = null;
                aList[0] = null;
                // For stream versions above 0, the member row comes from the XML and aList[0]
                // stays null until the block below. Older streams resolve the name against the
                // schema first, then against the members.
                if (IAUserCommand.IACommand.__XMLVN > 0)
                    a = IAMember._xmlload(_xmlr);
                else
                    if (IABaseMember.FindSchemaMemberByName(onSet.baseSession, _memberName, out a))
                        aList[0] = new IAMember(onSet, a);
                    else
                        if (IABaseMember.FindMemberByName(onSet.baseSession, _memberName, out a))
                            aList[0] = new IAMember(onSet, a);
                // With the NO MEMBER CHECK option, or with no error block, the member is built
                // without a server check: from the row if one was found, else from the bare name.
                // Otherwise an unresolved member is looked up again. If it is still missing, it is
                // logged, reported as IA_TXT_ERR_MISSING_MEM and the result becomes false, but
                // reading continues.
                if (IAServiceCore.IAService.IsOptOption("NO MEMBER CHECK") || _errors == null)
                {
                    if (a != null)
                        aList[0] = new IAMember(onSet, a);
                    else
                        aList[0] = new IAMember(onSet, _memberName);
                }
                else if (aList[0] == null)
                    if (IABaseMember.FindSchemaMemberByName(onSet.baseSession, _memberName, out a))
                        aList[0] = new IAMember(onSet, a);
                    else
                        if (IABaseMember.FindMemberByName(onSet.baseSession, _memberName, out a))
                            aList[0] = new IAMember(onSet, a);
                        else
                        {
                            DrameVo.IALog.Stat("Missing member " + _memberName);
                            IABaseMember.Debug(onSet.baseSession);
                            if (_errors != null)
                                _errors.Add(IAExceptionCodes.IA_TXT_ERR_MISSING_MEM, _memberName);
                            __ret = false;
                        }
            }
            else
                if (_xmlr._match("NamedSet", "name", out _memberName))
                {
                    // Takes the named set from the session by name; a missing one is logged and
                    // reported like a missing member.
                    aList[0] = onSet.mySession.NamedSets[_memberName];
                    if (aList[0] == null)
                    {
                        DrameVo.IALog.Stat("Missing named set " + _memberName);
                        IABaseMember.Debug(onSet.baseSession);
                        if (_errors != null)
                            _errors.Add(IAExceptionCodes.IA_TXT_ERR_MISSING_MEM, _memberName);
                        __ret = false;
                    }
                }
                else
                    if (_xmlr._match("CalcMember", "name", out _memberName))
                    {
                        object[] cm = null;
                        object[] a = null;
                        if (IAUserCommand.IACommand.__XMLVN > 0)
                            cm = IACalcMember._xmlload(_xmlr);
                        // Calculated members also skip the server lookup while the error block is
                        // still empty. Otherwise the name must be found in the schema or the
                        // members before the calculated member is built.
                        if (IAServiceCore.IAService.IsOptOption("NO MEMBER CHECK") || _errors == null || _errors.Count == 0)
                            if (cm != null)
                                aList[0] = IACalcMember._load(onSet, cm);
                            else
                                aList[0] = new IACalcMember(onSet, _memberName);
                        else
                            if (IABaseMember.FindSchemaMemberByName(onSet.baseSession, _memberName, out a))
                            {
                                if (a != null)
                                    aList[0] = IACalcMember._load(onSet, cm);
                                else
                                    aList[0] = new IACalcMember(onSet, _memberName);
                            }
                            else
                                if (IABaseMember.FindMemberByName(onSet.baseSession, _memberName, out a))
                                {
                                    if (a != null)
                                        aList[0] = IACalcMember._load(onSet, cm);
                                    else
                                        aList[0] = new IACalcMember(onSet, _memberName);
                                }
                                else
                                {
                                    DrameVo.IALog.Stat("Missing member " + _memberName);
                                    IABaseMember.Debug(onSet.baseSession);
                                    if (_errors != null)
                                        _errors.Add(IAExceptionCodes.IA_TXT_ERR_MISSING_MEM, _memberName);
                                    __ret = false;
                                }
                    }
                    else
                        if (_xmlr._match("SetItemMemberSet"))
                        {
                            // A nested member set is loaded recursively with the same error block
                            // and later added through AddMemberSet.
                            aList[0] = new IAMemberSet(onSet);
                            ((IAMemberSet)aList[0])._xmlload(_xmlr, _errors);
                        }
            // A Level element, when present, replaces any item read above.
            if (_xmlr._match("Level", "name", out _memberName))
                aList[0] = new IALevel(onSet, _memberName);
            string _extraVal;
            // Extra values fill slot 2 and then slot 3. For IA_DESCENDANT_OF, slot 2 is a level
            // name and slot 3 the mode.
            for (int i = 2; _xmlr._match("extra", "value", out _extraVal); i++)
                aList[i] = _extraVal;
            // When no item was resolved, no operation is added and the function code is not
            // checked.
            if (aList[0] != null)
            {
                Type t = aList[0].GetType();
                switch (aFunct)
                {
                    case IA_ADD_DEFAULT:
                    case IA_ADD_SELECTION:
                    case IA_ADD_ADD_RECALC:
                        // For the add codes, items of other types, such as IALevel, add nothing.
                        if (t == typeof(IAMember) || t == typeof(IANamedSet) || t == typeof(IACalcMember))
                            onSet.Operation.AddMember((IARoot)aList[0]);
                        else
                            if (t == typeof(IAMemberSet))
                                onSet.Operation.AddMemberSet((IAMemberSet)aList[0]);
                            break;
                    case IA_DESCENDANT_OF:
                        // A slot 3 equal to LEAVES adds leaves. Otherwise an empty slot 2 adds
                        // descendants with slot 3 as the mode, and a non-empty slot 2 adds
                        // descendants at that named level. Example: extras ("", m) give
                        // AddDescendants(item, m).
                        if ((string)aList[3] == "LEAVES")
                            onSet.Operation.AddLeaves((IARoot)aList[0]);
                        else
                            if (aList[2] == null || (string)aList[2] == "")
                                onSet.Operation.AddDescendants((IARoot)aList[0], (string)aList[3]);
                            else
                                onSet.Operation.AddAtLevel((IARoot)aList[0], new IALevel(onSet, (string)aList[2]), (string)aList[3]);
                        break;
                    case IA_CHILDREN_OF:
                        onSet.Operation.AddChildren((IARoot)aList[0]);
                        break;
                    // An unknown code reports a conversion error and returns false at once,
                    // whatever __ret holds.
                    default:
                        if (_errors != null)
                            _errors.Add(IAExceptionCodes.IA_TXT_ERR_XML_LOAD_CONVERT_ERR, aList[0]);
                        return false;
                }
            }
            return __ret;
        }
    }
}
