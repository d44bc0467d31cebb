/*
 * Wraps one cube session for COM clients: the sender constructor opens a base session on the
 * parent's catalog and cube, and member, pattern and tree lookups go to static
 * IABaseMember/IABaseMembers helpers over that base session. Named sets, calculated members,
 * measures and KPIs are created lazily on first access, while dimensions are built up front.
 * Session-scoped named sets, calculated members and per-type property tables are written to XML in
 * a fixed order and read back in the same order. Loaded items are then rebuilt in dependency order
 * through a to-do list. IAReportEntry and ReportEntry dispatch command arrays whose first element
 * names the operation, and IAAction and IAActions turn action rows returned for a tuple into
 * objects.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;

using IAEngine.IAMetadata;
using IAEngine.IAEngineEnum;

using ValmeVex.AdomdProxy;

namespace IAEngine.IAUserSession
{
    #region IASession

    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComVisible(true)]
    public class IASession : IARoot, IIASession
    {
        /// <summary>
        /// Base session that every lookup and transaction goes through; only the sender constructor
        /// assigns it.
        /// </summary>
        IABaseSession _theBaseSession;
        string _theCatalogName, _theCubeName;
        IADimensions _theDimensions;
        IANamedSets _theNamedSets;
        IACalcMembers _theCalcMembers;
        IAMeasures _theMeasures;
        IAKpis _theKpis;
        bool _nonEmptyCrossJoin;
        bool _cellsHaveChanged;
        /// <summary>
        /// Two-level table from member property type to a Hashtable of key to string value; it is
        /// null whenever no property is set, and SetProperty returns it to null when the last entry
        /// is removed.
        /// </summary>
        Hashtable _thePropList;

        /// <summary>
        /// Named sets and calculated members loaded from XML, keyed by their Key; a later item with
        /// the same key replaces the earlier entry.
        /// </summary>
        Hashtable _todoList = new Hashtable();

        /// <summary>
        /// Leaves the base session and dimensions unset, so lookups and dimension searches need the
        /// sender constructor instead.
        /// </summary>
        public IASession()
            : base(null)
        { }

        public IASession(IARoot sender)
            : base(sender)
        {
            _theCubeName = sender.myCubeName;
            _theCatalogName = sender.myCatalogName;
            string cnstr = "";
            // With a shared connection cnstr stays empty and the base session receives an empty
            // string; otherwise a dedicated non-pooled connection is created for this catalog and
            // its string is passed on.
            if (!onConnection().ConnectionShared)
            {
                cnstr = onConnection().CreateNewNonPooledConnection(_theCatalogName);
            }
            _theBaseSession = new IABaseSession(onConnection(), _theCatalogName, _theCubeName, cnstr);
            // Dimensions are built eagerly here, unlike the other collections, which are created
            // on first access.
            _theDimensions = new IADimensions(this);
        }

        public IAMember AddCalcMeasure(string Caption, string Description, string Equation, string Format)
        {
            return null;
        }

        public IAMemberSet CreateMemberSet()
        {
            return new IAMemberSet(this);
        }

        public IAMemberSet CreateMemberSetFromString(string anMdxExpression)
        {
            return new IAMemberSet(this, anMdxExpression);
        }

        public IAMemberSet CreateAllMemberSet(IADimension aDim)
        {
            return new IAMemberSet(this, aDim);
        }

        /// <summary>
        /// Returns null for a null or empty name, or when neither calculated members nor the server
        /// know the name.
        /// </summary>
        public IAMember LookupMember(string aName)
        {
            if (aName == null || aName == string.Empty)
                return null;

            // Calculated members are checked first.
            IAMember foundCalcMember = FindCalcMemberByName(aName);
            if (foundCalcMember != null)
                return foundCalcMember;

            // The server is asked only when no calculated member matched; the returned row is
            // wrapped in a new IAMember bound to this session.
            object[] foundMember = IABaseMembers.GetMember(_theBaseSession, aName);
            if (foundMember != null)
                return new IAMember(this, foundMember);

            return null;
        }

        public IACalcMember FindCalcMemberByName(string aName)
        {
            if (aName == null || aName == string.Empty)
                return null;
            return CalcMembers.FindCalcMemberByName(aName);
        }

        /// <summary>
        /// Tries a regular member lookup first and falls back to the schema lookup, so a name known
        /// only from schema rows is still found; null when both fail.
        /// </summary>
        public IAMember FindMemberByName(string aName)
        {
            object[] foundMember;
            if (aName == null || aName == string.Empty)
                return null;
            if (IABaseMember.FindMemberByName(_theBaseSession, aName, out foundMember))
                return new IAMember(this, foundMember);
            if (IABaseMember.FindSchemaMemberByName(_theBaseSession, aName, out foundMember))
                return new IAMember(this, foundMember);
            return null;
        }

        public IAMember FindSchemaMemberByName(string aName)
        {
            object[] foundMember;
            if (aName == null || aName == string.Empty)
                return null;
            if (IABaseMember.FindSchemaMemberByName(_theBaseSession, aName, out foundMember))
                return new IAMember(this, foundMember);
            return null;
        }

        /// <summary>
        /// An empty member name short-circuits to null before the base session is queried; aDimName
        /// is passed on unchecked.
        /// </summary>
        public string[] BuildMemberTree(string aDimName, string aName)
        {
            if (aName == null || aName == string.Empty)
                return null;
            return IABaseMember.BuildMemberTree(_theBaseSession, aDimName, aName);
        }

        /// <summary>
        /// Uses the unique names of both objects, so neither argument may be null.
        /// </summary>
        public string[] BuildMemberTree(IADimension aDim, IAMember aMem)
        {
            return BuildMemberTree(aDim.UniqueName, aMem.UniqueName);
        }

        /// <summary>
        /// Report request layout: a[2] dimension name, a[3] member name, a[4] an int flag; a flag
        /// of 0 builds only the child branch of the member, any other value builds the full tree.
        /// </summary>
        string[] BuildMemberTreeForReport(object[] a)
        {
            if ((int)a[4] == 0)
            {
                return IABaseMember.BuildChildMemberBranch(_theBaseSession, (string)a[2], (string)a[3]);
            }
            return IABaseMember.BuildMemberTree(_theBaseSession, (string)a[2], (string)a[3]);
        }

        public string[] FindMemberByPattern(string aDimName, string aPattern)
        {
            return FindMemberByPattern(aDimName, aPattern, false);
        }

        /// <summary>
        /// Looks up the dimension's current hierarchy so the search can fall back to it; an unknown
        /// dimension gives a null hierarchy and therefore no fallback.
        /// </summary>
        public string[] FindMemberByPattern(string aDimName, string aPattern, bool IgnoreCase)
        {
            IADimension c = FindDimensionByName(aDimName);
            string aHierName = c != null ? c.CurrentHierarchyName : null;
            return FindMemberByPattern(aDimName, aHierName, aPattern, IgnoreCase);
        }

        /// <summary>
        /// Returns null for an empty pattern. Each result joins the member's unique name and
        /// caption with a single U+0001 character, so unique name U and caption C become U, U+0001,
        /// C in one string.
        /// </summary>
        public string[] FindMemberByPattern(string aDimName, string aHierName, string aPattern, bool IgnoreCase)
        {
            if (aPattern == null || aPattern == string.Empty)
                return null;

            ArrayList members = new ArrayList();
            string appStr = (new string(new char[] { '\x0001' }));
            int pos = -1, more;

            // pos starts at -1 and count is 0; both go unchanged to the base search, and the total
            // count it reports is discarded.
            IAMemberSet set = FindMembersByPattern(aDimName, aHierName, ref pos, 0, out more, aPattern, IgnoreCase);

            foreach (IAMember mem in set)
            {
                string mbr = mem.UniqueName;
                mbr += appStr;
                mbr += mem.Caption;
                members.Add(mbr);
            }
            return (string[])members.ToArray(typeof(string));
        }

        /// <summary>
        /// a[2] is first tried as a hierarchy name: on a match its dimension name and its own name
        /// are used, otherwise a[2] is treated as a dimension name with no hierarchy. a[3] is the
        /// pattern, and a[4] equal to 0 turns on case-insensitive matching.
        /// </summary>
        string[] FindMemberByPattern(object[] a)
        {
            IAHierarchy c = FindHierarchyByName((string)a[2]);
            string aHierName = c != null ? c.Name : null;
            string aDimName = c != null ? c.Dimension.Name : (string)a[2];
            return FindMemberByPattern(aDimName, aHierName, (string)a[3], (int)a[4] == 0);
        }

        #region new find members by pattern w/ pos

        /// <summary>
        /// Result set shared between FindMembersByPattern and its load_patterns callback; each
        /// search replaces it with a new set.
        /// </summary>
        IAMemberSet _tempset;

        /// <summary>
        /// The base search reports each match by calling load_patterns, which appends to _tempset,
        /// so the new set must exist before the search starts.
        /// </summary>
        public IAMemberSet FindMembersByPattern(string aDimName, string aHierName,
            ref int from, int count, out int total_count, string aPattern, bool ignoreCase)
        {
            _tempset = new IAMemberSet(this);
            if (!IABaseMembers.FindMembersByPattern(_theBaseSession, aDimName,
                ref from, count, out total_count, aPattern, ignoreCase, load_patterns))
            {  // if fails ...
                // When the search by dimension name fails and a hierarchy name is known, the same
                // search is repeated by hierarchy name with the same from and total_count
                // references.
                if (aHierName != null)
                    IABaseMembers.FindMembersByPattern(_theBaseSession, aHierName,
                           ref from, count, out total_count, aPattern, ignoreCase, load_patterns);
            }
            return _tempset;
        }

        internal void load_patterns(object[] a)
        {
            _tempset.Add(new IAMember(this, a));
        }

        #endregion new find members by pattern w/ pos

        // some static calls have to be bridged to some SAFE ones
        public object[] ReportEntry(object[] a)
        {
            // a[0] names the operation; any other value yields a one-element string array with an
            // error text rather than an exception.
            switch ((string)a[0])
            {
                case "GETMEM":
                    return BuildMemberTreeForReport(a);
                case "FINDMEM":
                    return FindMemberByPattern(a);
            };
            return new string[] { "Unknown Engine Function" };
        }

        /// <summary>
        /// Static dispatcher for authentication and user-switch commands, keyed by a[0] like
        /// ReportEntry. Both SSPI steps take a[2] as a byte array and return the reply token as the
        /// second element, with null as the first.
        /// </summary>
        public static object[] IAReportEntry(object[] a)
        {
            string errMsg = null;
            byte[] ans;
            switch ((string)a[0])
            {
                case "SSPI1":
                    ans = IAServiceCore.IAService.GetTokenToSendToClient((byte[])a[2]);
                    return new object[] { null, ans };
                case "SSPI2":
                    ans = IAServiceCore.IAService.AcceptClientResponse((byte[])a[2]);
                    return new object[] { null, ans };
                case "LOGIN":
                    // LOGIN reverts to the original user before switching to the user in a[2] and
                    // a[3]; ChangeUser overwrites errMsg from the revert, so only its message is
                    // returned.
                    IAServiceCore.IAService.RevertUser(out errMsg);
                    IAServiceCore.IAService.ChangeUser((string)a[2], (string)a[3], out errMsg);
                    return new object[] { errMsg };
                case "LOGOFF":
                    try
                    {
                        IAServiceCore.IAService.LogoutUser(out errMsg);
                    }
                    catch (Exception e)
                    {
                        // CHANNEL 0. REPORT
                        IAReport.__e("Exception on reset user ", e);
                        IADebug.WriteLine("Error from reset user " + errMsg);
                        // The returned message combines any text LogoutUser left in errMsg with
                        // the exception message.
                        errMsg = "Reset user error : " + errMsg + " : exception : " + e.Message;
                    }
                    return new object[] { errMsg };
            }
            return new string[] { "Unknown Engine Function" };
        }

        public IADimension FindDimensionByName(string aName)
        {
            return Dimensions.FindDimensionByName(aName);
        }

        public IAHierarchy FindHierarchyByName(string aName)
        {
            return Dimensions.FindHierarchyByName(aName);
        }

        // CALC_MEMBERS
        public IACalcMembers CalcMembers
        {
            get
            {
                // The field stays null until this first access, which lets _xmlsave skip
                // calculated members entirely when none were ever requested.
                if (_theCalcMembers == null)
                {
                    _theCalcMembers = new IACalcMembers(this);
                }
                return _theCalcMembers;
            }
        }

        // returns true if there's one in the dim.
        internal bool DimensionHasCalculatedMember(IADimension aDim)
        {
            return CalcMembers.DimensionHasCalculatedMember(aDim);
        }

        /// <summary>
        /// Keeps calculated members in alphabetical order after a change.
        /// </summary>
        internal void CalcMembersUpdated()
        {
            CalcMembers.AlphaSort();
        }

        public IACube Cube
        {
            get
            {
                // The parent must be an IARoot; a non-null cube of another type makes the IACube
                // cast throw.
                return (IACube)((IARoot)Parent).myCube;
            }
        }

        public BICubeDef Cubedef
        {
            get
            {
                return _theBaseSession.cubeDef;
            }
        }

        // DIMENSIONS
        public IADimensions Dimensions
        {
            get
            {
                return _theDimensions;
            }
        }
        // DIMENSIONS

        // MEASURES
        public IAMeasures Measures
        {
            get
            {
                // First access also creates a new KPI collection together with the measures,
                // replacing any one already created through Kpis.
                if (_theMeasures == null)
                {
                    _theKpis = new IAKpis(this);
                    _theMeasures = new IAMeasures(this);
                }
                return _theMeasures;
            }
        }

        public IAKpis Kpis
        {
            get
            {
                if (_theKpis == null)
                {
                    _theKpis = new IAKpis(this);
                }
                return _theKpis;
            }
        }
        // MEASURES

        //NAMED_SETS
        public IANamedSets NamedSets
        {
            get
            {
                if (_theNamedSets == null)
                {
                    _theNamedSets = new IANamedSets(this);
                }
                return _theNamedSets;
            }
        }

        internal void NamedSetsUpdated()
        { }
        //NAMED_SETS

        public string GetProperty(
            IAMemberPropertyTypes aType,
            string onKey)
        {
            // Returns null when no table exists, the type has no table, or the key is absent.
            if (_thePropList == null)
                return null;
            Hashtable perType = (Hashtable)_thePropList[aType];
            if (perType == null)
                return null;
            return (string)(perType[onKey]);
        }

        /// <summary>
        /// Returns the value held before the call. A null or empty value removes the key, drops an
        /// emptied per-type table and resets an emptied outer table to null. Example: setting
        /// (MEMPROP_CAPTION, "Time", "Name") and then (MEMPROP_CAPTION, "Time", "") returns "Name"
        /// the second time and leaves _thePropList null again.
        /// </summary>
        public string SetProperty(
            IAMemberPropertyTypes aType,
            string onKey,
            string aValue)
        {
            string oldValue = GetProperty(aType, onKey);
            // Clearing a key while nothing is stored returns at once without allocating tables.
            if ((aValue == null || aValue.Length == 0) &&
                 _thePropList == null)
                return oldValue;
            if (_thePropList == null)
                _thePropList = new Hashtable();

            Hashtable perType = (Hashtable)_thePropList[aType];
            if (perType == null)
            {
                perType = new Hashtable();
                _thePropList[aType] = perType;
            }

            if (aValue == null || aValue.Length == 0)
            {
                perType.Remove(onKey);
                if (perType.Count == 0)
                    _thePropList.Remove(aType);
                if (_thePropList.Count == 0)
                    _thePropList = null;
            }
            else
            {
                perType[onKey] = aValue;
            }
            return oldValue;
        }

        /// <summary>
        /// Caption properties are keyed by dimension name; an empty value clears the entry.
        /// </summary>
        public string SetCaptionProperty(string forMembersOfDimension, string aValue)
        {
            return SetProperty(
                IAMemberPropertyTypes.MEMPROP_CAPTION,
                forMembersOfDimension,
                aValue);
        }

        public string GetCaptionProperty(string forMembersOfDimension)
        {
            return GetProperty(
                IAMemberPropertyTypes.MEMPROP_CAPTION,
                forMembersOfDimension);
        }

        //
        // PROPERTIES
        //
        public bool WriteAllowed
        {
            get
            {
                // False when the session has no cube; otherwise the cube decides.
                if (Cube == null)
                    return false;
                return Cube.WriteAllowed;
            }
        }

        public bool WriteEnabled
        {
            get
            {
                // Mirrors WriteAllowed; assignments to this property have no effect.
                return WriteAllowed;
            }
            set
            {
                // no set for this one 
            }
        }


        public bool NonEmptyCrossJoin
        {
            get
            {
                return _nonEmptyCrossJoin;
            }
            set
            {
                _nonEmptyCrossJoin = value;
            }
        }

        bool showMemberPropertyOnly = false;
        public bool ShowMemberPropertyOnly
        {
            get
            {
                return showMemberPropertyOnly;
            }
            set
            {
                showMemberPropertyOnly = value;
            }
        }

        /// <summary>
        /// Commit and Rollback clear this flag after the base session call returns.
        /// </summary>
        public bool CellValuesChanged
        {
            get
            {
                return _cellsHaveChanged;
            }
            set
            {
                _cellsHaveChanged = value;
            }
        }

        /// <summary>
        /// Transactions run on the object returned by the baseSession override, which is
        /// _theBaseSession.
        /// </summary>
        public void BeginTransaction()
        {
            ((IABaseSession)baseSession).BeginTransaction();
        }

        public void Commit()
        {
            ((IABaseSession)baseSession).Commit();
            // Reset only after the base commit returns, so a throwing commit leaves the flag set.
            _cellsHaveChanged = false;
        }

        public void Rollback(object hint)
        {
            ((IABaseSession)baseSession).Rollback();
           _cellsHaveChanged = false;
        }

        // SAVE/LOAD XML
        public void SaveXML(IAXmlSave saver)
        {
            // Writes into the saver's own writer without closing it, so the saver can keep
            // appending and closes the writer in its Close.
            IAXmlWriter w = saver._writer();
            _xmlsave(w);
        }

        // special case: called from UI
        public void SaveXML(string toFile)
        {
            // Opens a writer on the file, writes the session and closes the writer.
            IAXmlWriter w = new IAXmlWriter(toFile);
            _xmlsave(w);
            w._close();
        }

        // called from the ui straight up
        public IAErrorBlock LoadXML(string aString)
        {
            IAXmlReader _r = new IAXmlReader(aString, true);
            return _LoadXML(_r);
        }

        public IAErrorBlock LoadXML(string aFile, bool checkAll)
        {
            // The reader opened here is closed after the load even when errors were collected,
            // because _LoadXML does not throw.
            IAXmlReader _r = new IAXmlReader(aFile);
            IAErrorBlock result = _LoadXML(_r);
            _r._close();
            return result;
        }

        public IAErrorBlock LoadXML(IAXmlRestore restorer)
        {
            IAXmlReader _r = restorer._reader();
            return _LoadXML(_r);
        }

        internal IAErrorBlock _LoadXML(IAXmlReader _xmlr)
        {
            // Collects load errors. Any exception is reported and swallowed, so the caller gets
            // the errors gathered up to that point, or null when there are none.
            IAErrorBlock _errors = new IAErrorBlock(this);
            try
            {
                _xmlload(_xmlr, _errors);
            }
            catch (Exception e)
            {
                // CHANNEL 0. REPORT
                object[] e_args = new object[]
                    {e, this,
                     IAExceptionCodes.IA_TXT_EX_LXML,
                     "IASession - LoadXML",
                     e.Message,
                     true
                    };
                IAReport.__e(e_args);
            }
            return _errors.Count == 0 ? null : _errors;
        }

        // _xmlsave
        // write self.
        internal void _xmlsave(IAXmlWriter _xmlw)
        {
            // Layout: Session, then SessionNamedSet and SessionCalcMember entries for
            // session-scoped items only, then one SessionPropTable per property type holding a
            // Prop node with the type and one entry per key; _xmlload expects this order.
            _xmlw._node("Session");

            // Testing the field rather than the property avoids creating an empty collection just
            // to save it.
            if (_theNamedSets != null)
            {
                foreach (IANamedSet ns in NamedSets)
                {
                    if (ns.Scope == IA_DDLScopeConstants.IA_DDL_SCOPE_SESSION)
                    {
                        _xmlw._node("SessionNamedSet");
                        ns._xmlsave(_xmlw);
                        _xmlw._end();
                    }
                }
            }
            if (_theCalcMembers != null)
            {
                foreach (IACalcMember cm in CalcMembers)
                {
                    if (cm.Scope == IA_DDLScopeConstants.IA_DDL_SCOPE_SESSION)
                    {
                        _xmlw._node("SessionCalcMember");
                        cm._xmlsave(_xmlw);
                        _xmlw._end();
                    }
                }
            }
            {
                {
                    {
                        // iterate over property type hashes
                        if (_thePropList != null)
                        {
                            foreach (DictionaryEntry dims in _thePropList)
                            {
                                IAMemberPropertyTypes aType =
                                    (IAMemberPropertyTypes)dims.Key;
                                Hashtable propList = (Hashtable)dims.Value;
                                _xmlw._node("SessionPropTable");
                                _xmlw._node("Prop", "type", aType.ToString());
                                foreach (DictionaryEntry ents in propList)
                                {
                                    _xmlw._attr("entry",
                                                "key", (string)ents.Key,
                                                "value", (string)ents.Value);
                                }
                                // The two ends close Prop and then SessionPropTable.
                                _xmlw._end();
                                _xmlw._end();
                            }
                        }
                        // Closes the Session node opened at the start.
                        _xmlw._end();
                    }
                }
            }
        }

        /// <summary>
        /// Rebuilds loaded items in dependency order, calling each phase by method name through
        /// __IA_.perform. Every item first builds its dependency list from the whole to-do list,
        /// then each checks for loops, then items are made in repeated passes.
        /// </summary>
        void _makeToDoList()
        {
            // call BuildDependListFrom
            foreach (DictionaryEntry entry in _todoList)
            {
                IARoot each = (IARoot)entry.Value;
                __IA_.perform("BuildDependListFrom", each, new Object[] { _todoList });
            }

            // Check for depend loops
            foreach (DictionaryEntry entry in _todoList)
            {
                IARoot each = (IARoot)entry.Value;
                __IA_.perform("CheckForDependLoop", each, new Object[] { });
            }

            // Make in order
            for (int times = 0; times < _todoList.Count; times++)
            {
                // Each pass tries every item, and an item made in this pass is announced to all
                // items through ObjectWasMade. Passes are capped at the item count, so three items
                // get at most three passes, and the method returns early once no item in a pass
                // still needs a remake.
                bool failed = false;

                foreach (DictionaryEntry entry in _todoList)
                {
                    IARoot each = (IARoot)entry.Value;
                    if ((bool)__IA_.perform("MakeIfNeeded", each, new Object[] { }))
                    {
                        foreach (DictionaryEntry entry2 in _todoList)
                        {
                            IARoot another = (IARoot)entry2.Value;
                            __IA_.perform("ObjectWasMade", another, new Object[] { each });
                        }
                        continue;
                    }
                    failed |= (bool)__IA_.perform("NeedsRemake", each, new Object[] { });
                }
                if (!failed) return;
            }
        }

        // LOADERS
        //
        // loaders not called directly. 
        // 
        // _xmlload
        // called by Session : LoadXML
        // loads session specific items.
        internal void _xmlload(IAXmlReader _xmlr, IAErrorBlock _errors)
        {
            // ensure these are viable structs
            {
                // Reading both properties forces the collections to exist before loaded items are
                // added.
                IACalcMembers cm = CalcMembers;
            }
            {
                IANamedSets sm = NamedSets;
            }
            // named sets and calcmems may have entries that depend on each other
            // or other things within the session (but not between sessions).
            // pass will build all to do lists of items that need reconciliation, and
            // make them again.

            _xmlr._match("Session");
            while (_xmlr._match("SessionNamedSet"))
            {
                IANamedSet ns = IANamedSet.LoadXML(this, _xmlr);
                if (ns != null)
                {
                    NamedSets.Add(ns);
                    // Queued by key for the dependency rebuild in _makeToDoList.
                    _todoList[ns.Key] = ns;
                }
            }
            while (_xmlr._match("SessionCalcMember"))
            {
                IACalcMember cm = IACalcMember.LoadXML(this, _xmlr);
                if (cm != null)
                {
                    CalcMembers.Add(cm);
                    _todoList[cm.Key] = cm;
                }

                // alpha-sort
                CalcMembers.AlphaSort();
            }
            // The rebuild runs after all named sets and calculated members are read, so an item
            // can depend on one that appears later in the XML.
            _makeToDoList();

            string propTypeStr;
            string atrKey, atrValue;
            while (_xmlr._match("SessionPropTable"))
            {
                while (_xmlr._match("Prop", "type", out propTypeStr))
                {
                    // An unknown type name makes Enum.Parse throw, which ends the load inside
                    // _LoadXML's handler.
                    IAMemberPropertyTypes aType = (IAMemberPropertyTypes)Enum.Parse(typeof(IAMemberPropertyTypes), propTypeStr);
                    while (_xmlr._match_multi("entry", "key", out atrKey, "value", out atrValue))
                    {
                        // Entries go through SetProperty, so an empty value removes a key instead
                        // of storing it.
                        SetProperty(aType,
                                    atrKey, atrValue);
                    }
                }
            }
        }

        /// <summary>
        /// These IARoot overrides return this session's own base session, its dimensions and the
        /// session itself.
        /// </summary>
        internal override IABaseSession baseSession
        {
            get
            {
                return _theBaseSession;
            }
        }

        internal override object myDimensions
        {
            get
            {
                return Dimensions;
            }
        }

        internal override IASession mySession
        {
            get
            {
                return this;
            }
        }

        public override IASession Session
        {
            get
            {
                return (IASession)mySession;
            }
            // Assignments are ignored; the session is always this object.
            set
            {
                // do nothing
            }
        }
    }
    #endregion IASession

    #region IAAction Class
    /// <summary>
    /// Holds one action row as strings; each DBNull column becomes an empty string.
    /// </summary>
    public class IAAction
    {
        string name;
        string caption;
        string coordinate;
        string coordinateType;
        string actionType;
        string content;
        string application;
        string invocation;

        /// <summary>
        /// Columns read: 0 caption, 2 coordinate, 3 coordinate type, 4 action type, 5 content, 6
        /// application, 7 invocation; column 1 is not read, so Name stays null until assigned.
        /// </summary>
        public IAAction(object[] a)
        {
            caption = Convert.IsDBNull(a[0]) ? "" : Convert.ToString(a[0]);
            coordinate = Convert.IsDBNull(a[2]) ? "" : Convert.ToString(a[2]);
            coordinateType = Convert.IsDBNull(a[3]) ? "" : Convert.ToString(a[3]);
            actionType = Convert.IsDBNull(a[4]) ? "" : Convert.ToString(a[4]);
            content = Convert.IsDBNull(a[5]) ? "" : Convert.ToString(a[5]);
            application = Convert.IsDBNull(a[6]) ? "" : Convert.ToString(a[6]);
            invocation = Convert.IsDBNull(a[7]) ? "" : Convert.ToString(a[7]);
        }
        public string Name { get { return name; } set { name = value; } }
        public string Caption { get { return caption; } set { caption = value; } }
        public string Coordinate { get { return coordinate; } set { coordinate = value; } }
        public string CoordinateType { get { return coordinateType; } set { coordinateType = value; } }
        public string ActionType { get { return actionType; } set { actionType = value; } }
        public string Content { get { return content; } set { content = value; } }
        public string Application { get { return application; } set { application = value; } }
        public string Invocation { get { return invocation; } set { invocation = value; } }
    }
    #endregion

    #region IAActions Class
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComVisible(true)]
    public class IAActions : List<IAAction>
    {
        /// <summary>
        /// Fills the list with the actions returned for the tuple MDX, one load_Actions call per
        /// row. Any exception is caught and ignored, keeping the rows added before it.
        /// </summary>
        public IAActions(IARoot sender, string tupleMDX)
        {
            {
                try
                {
                    IABaseActions.Load((IABaseSession)sender.baseSession, tupleMDX, load_Actions);
                }
                catch (Exception)
                {
                }
            };
        }
        public void load_Actions(object[] a)
        {
            Add(new IAAction(a));
        }
    }
    #endregion
}
