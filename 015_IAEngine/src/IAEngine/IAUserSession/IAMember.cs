/*
 * Represents one hierarchy member and fills in its relations lazily. Its parent, first child,
 * child ranges, ascendants, child, descendant and leaf counts, and its level, hierarchy and
 * dimension objects are each fetched through IABaseMembers or the session on first access, then
 * cached in fields. Detail arrays from the back end or from _xmlload share one slot layout that
 * _load_self_details reads: 4 level number, 5 member type, 6 parent name, 7 parent count, 8 level
 * name, 9 hierarchy name, 10 dimension name, 11 child count. Load callbacks turn each delivered
 * row into a child or parent IAMember with this member as sender. In the count fields, -1 means
 * not yet fetched.
 */
using System;
using System.Data;
using System.Collections;

using IAEngine.IAEngineEnum;

namespace IAEngine.IAUserSession
{
    /// <summary>
    /// This class represents a 'User Session member'. 
    /// A user specifies the member using the OLAP style unique name 'format', e.g. [mydimension].[myhierarchy].[myMember] or better [mydimension].[myhierarchy].&[mymemberkey] 
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class IAMember : IARoot, IIAMember
    {

        private IAUserProperties _theUserProperties = null;

        private IAProperties _theProperties = null;

        /// <summary>
        /// Cached children subset, together with the (from, count) it was fetched for; GetChildren
        /// refetches whenever either differs.
        /// </summary>
        private IAMemberSet _theChildrenSubSet = null;
        private int _theChildrenSubSetStart;
        private int _theChildrenSubSetCount;


        private IAMember _theParentMember = null;

        private IAMember _theFirstChild = null;

        /// <summary>
        /// -1 means unknown. _load_self_details sets it from slot 11, with a DB null giving 0, and
        /// GetChildrenCount treats 0 as final.
        /// </summary>
        protected int _theChildCount = -1;
        private int _theDescCount = -1;
        private int _theLeafCount = -1;

        /// <summary>
        /// Set after GetChildrenCount has queried the back end once, so later calls return the
        /// stored count.
        /// </summary>
        private bool _childrenCounted = false;

        private int _theLevelNumber;

        protected int _theMemberType;

        protected string _theParentName;

        private int _theParentCount;

        private string _theLevelName;

        private string _theHierarchyName;

        private string _theDimensionName;

        private IALevel _theLevel = null;

        private IAHierarchy _theHierarchy = null;

        private IADimension _theDimension = null;

        /// <summary>
        /// Descendant counts keyed by level unique name; the count across all levels is kept in
        /// _theDescCount instead.
        /// </summary>
        private Hashtable _theDescCounts = null;

        public IAMember()
            : base(null)
        {

        }

        public IAMember(IARoot sender)
            : base(sender)
        {

        }

        /// <summary>
        /// A null or empty name is reported through IAReport as a member access error; the member
        /// is still constructed.
        /// </summary>
        public IAMember(IARoot sender, string aName)
            : base(sender, aName)
        {
            if (aName == string.Empty || aName == null)
                IAReport
                    .__e(null,
                        this,
                        IAExceptionCodes.IA_TXT_EX_MEMACCESS,
                        "Member - constructor",
                        "Member name null or empty", true);
        }

        public IAMember(IARoot sender, object[] a)
            : base(sender, a)
        {
            // Both a failure while reading the detail array and an empty resulting unique name end
            // in the same IAReport member access error.
            try
            {
                _load_self_details(a);
                if (UniqueName == string.Empty || UniqueName == null) throw new Exception("Member name null or empty");
            }
            catch (Exception _ex)
            {
                IAReport
                    .__e(_ex,
                        this,
                        IAExceptionCodes.IA_TXT_EX_MEMACCESS,
                        "Member - constructor", "Extracting Member details", true);
            }
        }

        #region XMLStuff

        /// <summary>
        /// Builds the 12-slot detail array in the order _xmlsave writes it. Empty parent, level,
        /// hierarchy and dimension names become null rather than "", so the lazy getters
        /// (ParentName, myLevelName, myHierarchyName, myDimensionName) resolve them again later.
        /// </summary>
        internal static object[] _xmlload(IAXmlReader _xmlr)
        {
            object[] r = new object[12];
            _xmlr._match("MemberDetails");
            string _str_val;
            _xmlr._match("sname", "s", out _str_val);
            r[0] = _str_val;
            _xmlr._match("caption", "s", out _str_val);
            r[1] = _str_val;
            _xmlr._match("uname", "s", out _str_val);
            r[2] = _str_val;
            _xmlr._match("desc", "s", out _str_val);
            r[3] = _str_val;
            _xmlr._match("lnum", "i", out _str_val);
            r[4] = Convert.ToInt32(_str_val);
            _xmlr._match("mtype", "i", out _str_val);
            r[5] = Convert.ToInt32(_str_val);
            _xmlr._match("pname", "s", out _str_val);
            r[6] = _str_val.Length > 0 ? _str_val : null;
            _xmlr._match("pcount", "i", out _str_val);
            r[7] = Convert.ToInt32(_str_val);
            _xmlr._match("lname", "s", out _str_val);
            r[8] = _str_val.Length > 0 ? _str_val : null;
            _xmlr._match("hname", "s", out _str_val);
            r[9] = _str_val.Length > 0 ? _str_val : null;
            _xmlr._match("dname", "s", out _str_val);
            r[10] = _str_val.Length > 0 ? _str_val : null;
            _xmlr._match("ccount", "i", out _str_val);
            r[11] = Convert.ToInt32(_str_val);
            return r;
        }

        /// <summary>
        /// The unique name passes through _xmlw._macro("member", ...). The child count is written
        /// raw, so an uncounted member stores -1, and _xmlload reads that -1 back into slot 11.
        /// </summary>
        internal void _xmlsave(IAXmlWriter _xmlw)
        {
            _xmlw._node("MemberDetails");
            _xmlw._attr("sname", "s", ShortName);
            _xmlw._attr("caption", "s", base.Caption);
            _xmlw._attr("uname", "s", _xmlw._macro("member", UniqueName));
            _xmlw._attr("desc", "s", Description);
            _xmlw._attr("lnum", "i", Convert.ToString(LevelNumber));
            _xmlw._attr("mtype", "i", Convert.ToString((int)_theMemberType));
            _xmlw._attr("pname", "s", _theParentName);
            _xmlw._attr("pcount", "i", Convert.ToString(ParentCount));
            _xmlw._attr("lname", "s", myLevelName);
            _xmlw._attr("hname", "s", myHierarchyName);
            _xmlw._attr("dname", "s", myDimensionName);
            _xmlw._attr("ccount", "i", Convert.ToString(_theChildCount));
            _xmlw._end();
        }
        #endregion
        #region Objects
        /// <summary>
        /// The getter goes through myDimension. The setter also records the unique name so
        /// myDimensionName need not parse it; setting null leaves the previous name in place.
        /// </summary>
        public IADimension Dimension
        {
            get { return (IADimension)myDimension; }
            set
            {
                _theDimension = value;
                if (value != null) _theDimensionName = _theDimension.UniqueName;
            }
        }

        /// <summary>
        /// The setter records the hierarchy's unique name for myHierarchyName; a null value leaves
        /// the stored name unchanged.
        /// </summary>
        public IAHierarchy Hierarchy
        {
            get { return (IAHierarchy)myHierarchy; }
            set
            {
                _theHierarchy = value;
                if (value != null) _theHierarchyName = _theHierarchy.UniqueName;
            }
        }

        public IALevel Level
        {
            get { return (IALevel)myLevel; }
        }
        /// <summary>
        /// Created on first access and kept for the life of the member; GetMemberProperty reads
        /// through it.
        /// </summary>
        public IAUserProperties UserProperties
        {
            get
            {
                if (_theUserProperties == null) _theUserProperties = new IAUserProperties(this);
                return _theUserProperties;
            }
        }

        private string originalCaption;

        /// <summary>
        /// If the session names a caption property for this hierarchy and the member has a value
        /// for it, that value wins. With ShowMemberPropertyOnly it is returned alone; otherwise it
        /// is appended, e.g. base "Paris" and property "FR" give "Paris (FR)". Without such a
        /// property, IAMemberCaptionTable.CaptionOf decides from the unique name and base caption.
        /// </summary>
        public override string Caption
        {
            get
            {
                    string _capt;
                    if ((_capt = ((IASession)mySession).GetCaptionProperty(myHierarchyName)) != null)
                    {
                        string _mem_capt;
                        if ((_mem_capt = this.GetMemberProperty(_capt)) != null)
                        {
                            if (((IASession)mySession).ShowMemberPropertyOnly == true)
                            {
                                return (_mem_capt);
                            }
                            else
                            {
                                return (String.Format("{0} ({1})", base.Caption, _mem_capt));
                            }
                        }
                    }
                
                return (IAMemberCaptionTable.CaptionOf(UniqueName, base.Caption));
            }

            set
            {
                // The first non-empty caption seen is kept as originalCaption: the existing base
                // caption, or the incoming value when the base is empty.
                if (originalCaption == null || originalCaption == string.Empty)
                {
                    if (base.Caption == null || base.Caption == string.Empty)
                    {
                        originalCaption = value;
                    }
                    else
                    {
                        originalCaption = base.Caption;
                    }
                }
                // If the caption table refuses the new caption, the base caption reverts to
                // originalCaption instead of taking the value.
                if (IAMemberCaptionTable.SetNewCaption(base.UniqueName, base.Caption, value))
                {
                    base.Caption = value;
                }
                else
                {
                    base.Caption = originalCaption;
                }
            }
        }


        /// <summary>
        /// Same table lookup as the tail of Caption, but without the session caption-property step.
        /// </summary>
        internal string CalcCaption
        {
            get
            {
                return (IAMemberCaptionTable.CaptionOf(base.UniqueName, base.Caption));
            }
        }

        public override string GetCaption()
        {
            return (this.Caption);
        }

        public IAMember GetFirstChild()
        {
            // Cached after the first lookup; a child count of -1 (not yet counted) is read first,
            // and a count of 0 returns null.
            if (_theFirstChild != null) return _theFirstChild;
            if (_theChildCount == -1) GetChildrenCount();
            if (_theChildCount > 0)
            {
                // The first child is built from the detail row IABaseMembers.GetFirstChild
                // returns, with this member as sender, and is cached for later calls.
                _theFirstChild = new IAMember(this, IABaseMembers.GetFirstChild(this.baseSession, _theDimensionName, UniqueName));
                return _theFirstChild;
            }
            else
                return null;
        }

        /// <summary>
        /// Records from and count before fetching, so a later GetChildren with the same pair reuses
        /// the set. A fresh empty set is created here because __delegate_load_children_subset
        /// appends each delivered row into _theChildrenSubSet.
        /// </summary>
        private void _getChildren(int from, int count)
        {
            _theChildrenSubSetStart = from;
            _theChildrenSubSetCount = count;
            _theChildrenSubSet = new IAMemberSet(this);

            IABaseMembers.GetChildren(baseSession, _theDimensionName, UniqueName, from, count, new IABase.LoadDelegate(__delegate_load_children_subset));
        }

        private void _getParent()
        {
            // Only queries while no parent object is cached. A parent name of "" marks a member
            // known to have none, and level 0 has none either.
            if (_theParentMember == null)
            {
                if (_theParentName == "") return;
                // A null name becomes "" before the query. If the back end then delivers no
                // parent, the next call stops at the "" check instead of asking again.
                if (_theParentName == null) _theParentName = "";
                if (_theLevelNumber == 0) return;
                IABaseMembers.GetParent(baseSession, _theDimensionName, UniqueName, new IABase.LoadDelegate(__delegate_load_parent));
            }
        }

        private void _getDetails()
        {
            // __details_lock limits the self lookup to one request per member; it is set after
            // LookupMember returns.
            if (!__details_lock)
            {
                IABaseMembers.LookupMember(baseSession, myDimensionName, myHierarchyName, UniqueName, new IABase.LoadDelegate(__delegate_load_self));
                __details_lock = true;
            }
        }
        #endregion
        #region Properties

        public IAMember ParentMember
        {
            // Reading may trigger the back-end parent lookup; the setter also records the parent's
            // unique name for ParentMemberName and ParentName.
            get { _getParent(); return _theParentMember; }
            set
            {
                _theParentMember = value;
                if (value != null) _theParentName = _theParentMember.UniqueName;
            }
        }

        /// <summary>
        /// returns the Name of this members parent.
        /// </summary>
        public string ParentMemberName
        {
            get
            {
                // A cached non-empty name is returned without any lookup. Otherwise the parent
                // member is resolved, and null comes back for a member with no parent.
                if (_theParentName != null && _theParentName.Length > 0)
                {
                    return (_theParentName);
                }
                IAMember _parmemb = this.ParentMember;
                if (_parmemb != null)
                {
                    return (_parmemb.UniqueName);
                }
                return (null);
            }
        }

        /// <summary>
        /// returns the Level Number of this member.
        /// </summary>
        public int LevelNumber
        {
            get { return _theLevelNumber; }
        }

        /// <summary>
        /// returns the Level Name of this member.
        /// </summary>
        public String LevelName
        {
            get { return _theLevelName; }
        }

        /// <summary>
        /// returns the MemberType of this member.
        /// </summary>
        public IAMemberTypes MemberType
        {
            get
            {
                // A stored type of 0 or below counts as unknown. The session's calculated members
                // are then searched by unique name, and FORMULA or REGULAR is cached as the
                // result.
                if (_theMemberType <= 0)
                {
                    if (Session.FindCalcMemberByName(UniqueName) != null)
                    {
                        _theMemberType = (int)IAMemberTypes.MDMEMBER_TYPE_FORMULA;
                    }
                    else
                    {
                        _theMemberType = (int)IAMemberTypes.MDMEMBER_TYPE_REGULAR;
                    }
                }
                return ((IAMemberTypes)_theMemberType);
            }
            set { _theMemberType = (int)value; }
        }
        /// <summary>
        /// Boolean method to determine whether this memeber is a calcuated member.
        /// </summary>
        public bool IsCalculatedMember
        {
            get
            {
                return (MemberType == IAMemberTypes.MDMEMBER_TYPE_FORMULA);
            }
        }
        /// <summary>
        /// booolean to determine whether this member has chilren, or else if it's in fact a leaf member.
        /// </summary>
        public bool IsParent
        {
            get
            {
                // May query the back end through GetChildrenCount when the count is still -1.
                if (_theChildCount == -1) GetChildrenCount();
                return (_theChildCount > 0);

            }
        }

        #endregion
        #region Methods

        public IAProperties Properties
        {
            get
            {
                if (_theProperties == null) _theProperties = new IAProperties(this);
                return _theProperties;
            }
        }

        public String GetMemberProperty(String aPropertyName)
        {
            // Returns null when the member has no user property of that name, otherwise the
            // property's value.
            IAUserProperty _property = UserProperties[aPropertyName];
            if (_property == null)
            {
                return (null);
            }
            else
            {
                return (_property.Value);
            }
        }

        public int ParentCount
        {
            get { return _theParentCount; }
        }

        private ArrayList _ascendants = null;
        /// <summary>
        /// returns an ArrayList of MemberDetails_IAMember, who are the members of this Memebrs Parents
        /// and in turn their Parents.
        /// </summary>


        public ArrayList GetAscendants()
        {
            // On the first call the raw ascendant rows are replaced in place by IAMember objects.
            // The same list instance is returned on every call, so callers that change it change
            // the cache.
            if (_ascendants == null)
            {
                _ascendants = IABaseMembers.GetAscendants(baseSession, _theDimensionName, UniqueName);
                for (int i = 0; i < _ascendants.Count; i++)
                {
                    _ascendants[i] = new IAMember(this, (object[])_ascendants[i]);
                }
            }
            return (_ascendants);
        }

        public int GetChildrenCount()
        {
            // A count of 0, for example from slot 11 of the detail array, is returned without a
            // query. A count of -1, or a positive loaded count, triggers one back-end query, after
            // which _childrenCounted stops further queries.
            if (_childrenCounted || _theChildCount == 0) return (_theChildCount);
            _theChildCount = IABaseMembers.GetChildCount(baseSession, _theDimensionName, UniqueName);
            _childrenCounted = true;
            return (_theChildCount);
        }

        public int GetDescendantCount()
        {
            return (GetDescendantCount(null));
        }
        public int GetDescendantCount(IALevel atLevel)
        {
            // A null level means the count across all levels, cached in _theDescCount. A level's
            // count is cached under its unique name, so a second call with the same level returns
            // the stored value without a query.
            if (atLevel == null && _theDescCount != -1)
            {
                return (_theDescCount);
            }
            if (atLevel != null && _theDescCounts != null)
            {
                Object c;
                if ((c = _theDescCounts[atLevel.UniqueName]) != null)
                {
                    return ((int)c);
                }
            }
            // Passes null as the level name when no level is given.
            int a = IABaseMembers.GetDescCount(baseSession, _theDimensionName, atLevel != null ? atLevel.UniqueName : null, UniqueName);
            if (atLevel != null)
            {
                if (_theDescCounts == null)
                {
                    _theDescCounts = new Hashtable();
                }
                _theDescCounts[atLevel.UniqueName] = a;
            }
            else
            {
                _theDescCount = a;
            }
            return (a);
        }


        public int GetLeafCount()
        {
            // Cached after the first back-end query; -1 means not fetched yet.
            if (_theLeafCount != -1)
            {
                return (_theLeafCount);
            }

            _theLeafCount = IABaseMembers.GetLeafCount(baseSession, _theDimensionName, UniqueName);
            return (_theLeafCount);
        }

        public IAMemberSet GetChildren()
        {
            // Child(index) makes the same (-1, 0) request, so both share one cached subset.
            return (GetChildren(-1, 0));
        }

        public IAMember Child(int index)
        {
            GetChildren(-1, 0);
            // Indexes into the subset fetched or reused by the call above.
            return (_theChildrenSubSet[index]);
        }

        public IAMemberSet GetChildren(int from, int count)
        {
            // Any change of from or count discards the cached subset and fetches again. For
            // example, GetChildren(0, 10) then GetChildren(10, 10) fetch twice, while repeating
            // (10, 10) reuses the set.
            if (_theChildrenSubSet == null || _theChildrenSubSetStart != from || _theChildrenSubSetCount != count)
            {
                _theChildrenSubSet = null;
                _getChildren(from, count);
            }
            return (_theChildrenSubSet);
        }

        internal void __delegate_load_children_subset(object[] a)
        {
            // Each delivered row becomes a child with this member as sender, appended to the set
            // _getChildren created.
            _theChildrenSubSet.Add(new IAMember(this, a));
        }

        internal void __delegate_load_parent(object[] a)
        {
            // The parent is built from the delivered row, and its unique name replaces the stored
            // parent name.
            _theParentMember = new IAMember(this, a);
            if (_theParentMember != null)
            {
                _theParentName = _theParentMember.UniqueName;
            }
        }

        internal void __delegate_load_self(object[] a)
        {
            _load_self_details(a);
        }

        internal virtual void _load_self_details(object[] a)
        {
            // DB nulls become 0 or "". Slots 0 to 3 are not read here. Note that the hierarchy
            // name comes from slot 9 and the dimension name from slot 10, even though the
            // dimension is assigned first.
            _theLevelNumber = Convert.IsDBNull(a[4]) ? 0 : Convert.ToInt32(a[4]);
            _theMemberType = Convert.IsDBNull(a[5]) ? 0 : Convert.ToInt32(a[5]);
            _theParentName = Convert.IsDBNull(a[6]) ? "" : (string)a[6];
            _theParentCount = Convert.IsDBNull(a[7]) ? 0 : Convert.ToInt32(a[7]);
            _theLevelName = Convert.IsDBNull(a[8]) ? "" : (string)a[8];
            _theDimensionName = Convert.IsDBNull(a[10]) ? "" : (string)a[10];
            _theHierarchyName = Convert.IsDBNull(a[9]) ? "" : (string)a[9];
            _theChildCount = Convert.IsDBNull(a[11]) ? 0 : Convert.ToInt32(a[11]);
        }


        public string DimensionName
        {
            get { return (myDimensionName); }
            // The setter writes the field only; the getter goes through myDimensionName, which may
            // parse the unique name when no name is set.
            set { _theDimensionName = value; }
        }

        internal string ParentName
        {
            // Only a null name triggers the parent lookup; an empty name is returned as is.
            get { if (_theParentName == null) _getParent(); return (_theParentName); }
            set { _theParentName = value; }
        }

        public string HierarchyName
        {
            get { return (myHierarchyName); }
            set { _theHierarchyName = value; }
        }

        /// <summary>
        /// Walks up from aMember, returning true as soon as aMember or one of its ancestors has a
        /// parent name equal to this member's Name. The walk ends with false when ParentMember
        /// yields null.
        /// </summary>
        internal bool RelatedTo(IAMember aMember)
        {
            if (aMember == null)
            {
                return (false);
            }
            if (aMember.ParentName == Name)
            {
                return (true);
            }
            return (RelatedTo(aMember.ParentMember));
        }

        #endregion

        #region Details Accessors

        // inner concept access methods back to IARoot and the root of this object

        internal override object myMember
        {
            get { return (this);  }
        }

        internal override object myLevel
        {
            get
            {
                // An unknown level name is fetched from the back end before any level object is
                // looked up.
                if (_theLevel == null)
                {
                    if (_theLevelName == null)
                    {
                        _theLevelName = IABaseMembers.GetLevelName(baseSession, myDimensionName, UniqueName);
                    }
                }

                if (_theLevel == null)
                {
                    // Returns null without caching while the dimension, hierarchy or its Levels is
                    // unavailable, so a later call tries again.
                    if (myDimension == null) return null;
                    if (myHierarchy == null) return null;
                    if (((IAHierarchy)myHierarchy).Levels == null) return null;

                    // Looks the level up by name when one is known, and by level number otherwise.
                    _theLevel = (_theLevelName != null) ?
                        ((IAHierarchy)myHierarchy).Levels[_theLevelName] :
                        ((IAHierarchy)myHierarchy).Levels[_theLevelNumber];
                }

                if (_theLevel != null && _theLevelName == null) _theLevelName = _theLevel.UniqueName;
                return (_theLevel);
            }
        }

        internal override object myDimension
        {
            get
            {
                // Without a stored dimension name it falls back to myDimensionName, which may
                // parse the unique name; the dimension object then comes from Session.Dimensions
                // and is cached.
                if (_theDimensionName == null) _theDimensionName = myDimensionName;
                if (_theDimension == null)
                    _theDimension = Session.Dimensions[_theDimensionName];

                return (_theDimension);
            }
        }

        internal override object myHierarchy
        {
            get
            {

                // The parent object's hierarchy is tried first.
                if (_theHierarchy == null)
                    _theHierarchy = (IAHierarchy)((IARoot)Parent).myHierarchy;

                if (_theHierarchyName == null)
                {
                    if (_theHierarchy != null)
                    {
                        _theHierarchyName = _theHierarchy.UniqueName;
                    }
                    else
                    {
                        // If the back-end hierarchy-name lookup throws, the name stays null and
                        // the getter carries on.
                        try
                        {
                            _theHierarchyName = IABaseMembers.GetHierarchyName(baseSession, myDimensionName, myLevelName, UniqueName);
                        }
                        catch
                        {
                            _theHierarchyName = null;
                        }
                    }
                }

                if (_theHierarchy == null)
                {
                    if (myDimension == null) return null;
                    if (((IADimension)myDimension).Hierarchies == null) return null;
                    // Looks the hierarchy up by name when myHierarchyName yields one, and
                    // otherwise takes the dimension's first hierarchy.
                    if (myHierarchyName != null)
                    {
                        _theHierarchy = ((IADimension)myDimension).Hierarchies[_theHierarchyName];
                    }
                    else
                    {
                        _theHierarchy = ((IADimension)myDimension).Hierarchies[0];
                    }
                }

                if (_theHierarchyName == null && _theHierarchy != null)
                {
                    _theHierarchyName = _theHierarchy.UniqueName;
                }
                return (_theHierarchy);
            }
        }

        /// <summary>
        /// Specialise Member Access Here
        /// </summary>
        internal override string myLevelName
        {
            // With no level name and no cached level, it resolves the level through myLevel, which
            // also fills in the name. With a cached level it copies that level's unique name.
            get { if (_theLevelName == null)
                    if (_theLevel == null)
                    {
                        _theLevel = (IALevel)myLevel;
                    }
                    else
                    {
                        _theLevelName = _theLevel.UniqueName;
                    }
                return (_theLevelName);
            }
            
        }

        /// <summary>
        /// Specialise Member Access Here
        /// </summary>
        internal override string myDimensionName
        {
            // Prefers the cached dimension object's unique name. Failing that, it takes the first
            // element ParseName returns for the unique name.
            get { if (_theDimensionName == null && _theDimension != null) _theDimensionName = _theDimension.UniqueName;
                if (_theDimensionName == null) {
                    string[] bits = ParseName(UniqueName);
                    if (bits != null && bits.Length > 0) {
                        _theDimensionName = bits[0];
                    }
                }
                return (_theDimensionName);
            }
        }

        /// <summary>
        /// Specialise Member Access Here
        /// </summary>
        internal override string myHierarchyName
        {
            get
            {

                // Tries the base class name first, then the cached hierarchy object, then a full
                // hierarchy resolution.
                if (_theHierarchyName == null)
                    _theHierarchyName = base.myHierarchyName;

                if (_theHierarchyName == null)
                {
                    if (_theHierarchy != null)
                    {
                        _theHierarchyName = _theHierarchy.UniqueName;
                    }
                    else
                    {
                        _theHierarchy = (IAHierarchy)myHierarchy;
                    }
                }
                global::IAEngine.IAEngineRx.IABracketNameRx brkpatt = new global::IAEngine.IAEngineRx.IABracketNameRx();
                string[] _splitdetails = brkpatt.Split(_theHierarchyName);
                // When IABracketNameRx splits the name into a single part, the dimension name and
                // a dot are prefixed. The prefixed form is stored, so it is built only once.
                if (_splitdetails.Length == 1)
                {
                    _theHierarchyName = myDimensionName + "." + _theHierarchyName;
                }

                return (_theHierarchyName);
            }
        }

        /// <summary>
        /// Specialise Member Access Here
        /// </summary>
        internal string myHierarchyAggregateName
        {
            get
            {
                string r;
                // Delegates to the resolved hierarchy.
                IAHierarchy h = (IAHierarchy)myHierarchy;
                r = h.myHierarchyAggregateName;
                return (r);
            }
        }

        internal override string myMemberName
        {
            get { return UniqueName; }
        }

        private string _path;
        public string Path
        {
            get
            {
                if (_path == null)
                {
                    // Built once from ParentName with each ".&" replaced by a backslash, e.g.
                    // "[D].[H].&[1]" becomes "[D].[H]\[1]".
                    _path = ParentName.Replace(".&", "\\");
                }
                return (_path);
            }
        }
        #endregion

        /// <summary>
        /// Set by _getDetails after its first LookupMember call.
        /// </summary>
        private bool __details_lock = false;

    }
}
