/*
 * Describes a calculated member: its expression, format, solve order, scope and visibility, with a
 * unique name built from its hierarchy or dimension and its caption when none is set. The
 * definition is written to a CalcMember XML node and read back into a 13-slot array, which _load
 * turns into a new object. Make builds the member on the server through a nested command object,
 * and DropSelf removes it unless it is global. Session-scoped members loaded from XML are marked
 * for rebuilding, and a dependency table with loop checks decides when MakeIfNeeded may build
 * them.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;

using IAEngine.IAEngineEnum;
using IAEngine.IAUserCommand;
using ValmeVex.Utility;

namespace IAEngine.IAUserSession
{
    /// <summary>
    /// Summary description for IACalcMember.
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComVisible(true)]
    public class IACalcMember : IAMember, IIACalcMember
    {
        private string _theExpressionString;
        private string _theFormatString;
        private int _theSolveOrder;
        private IA_DDLScopeConstants _theScope;
        private bool _isVisible;
        private string _anID;
        /// <summary>
        /// Set on load for session-scoped members; cleared by MakeIfNeeded before building and by
        /// CheckForDependLoop when a loop is found.
        /// </summary>
        private bool _needsRemake;
        /// <summary>
        /// Caches a found loop; while it is true, _checkForDependLoop answers true at once without
        /// searching.
        /// </summary>
        private bool _isInLoop;
        private bool _isValid;

        public IA_DDLObjectTypeConstants DDLObjectType
        {
            get { return IA_DDLObjectTypeConstants.IA_DDL_OBJECT_CALCMEMBER; }
        }

        public IACalcMember() : base(null)
        {
        }

        public IACalcMember(IARoot sender) : base(sender)
        {
        }

        /// <summary>
        /// Leaves the unique name null so that the UniqueName getter builds it later from hierarchy
        /// and caption.
        /// </summary>
        public IACalcMember(IARoot sender, string aName) : base(sender)
        {
            this.ShortName = aName;
            this.Caption = aName;
            this.UniqueName = null;
            base.MemberType = IAMemberTypes.MDMEMBER_TYPE_FORMULA;
        }

        /// <summary>
        /// A null expression makes the first ExpressionString read fetch it from the server.
        /// </summary>
        public IACalcMember(IARoot sender, object[] a) : base(sender, a)
        {
            this.ExpressionString = null;
            this.Scope = IA_DDLScopeConstants.IA_DDL_SCOPE_GLOBAL;
            base.MemberType = IAMemberTypes.MDMEMBER_TYPE_FORMULA;
        }

        public IACalcMember(IARoot sender, object[] a, string expr)
            : base(sender, a)
        {
            this.ExpressionString = expr;
            this.Scope = IA_DDLScopeConstants.IA_DDL_SCOPE_GLOBAL;
            base.MemberType = IAMemberTypes.MDMEMBER_TYPE_FORMULA;
        }

        /// <summary>
        /// Built and stored on first read when unset; after that, the stored value is returned as
        /// is.
        /// </summary>
        public override string UniqueName
        {
            get
            {
                if (base.UniqueName == null)
                {
                    base.UniqueName = _makeUniqueName;
                }
                return base.UniqueName;
            }
            set
            {
                base.UniqueName = value;
            }
        }

        public IAMember Member
        {
            get
            {
                return this.ParentMember;
            }

            set
            {
                this.ParentMember = value;
            }
        }

        public string MemberName
        {
            get
            {
                return this.ParentName;
            }

            set
            {
                this.ParentName = value;
            }
        }

        /// <summary>
        /// Hides the base property and always reports a formula member.
        /// </summary>
        public IAMemberTypes MemberType
        {
            get
            {
                return IAMemberTypes.MDMEMBER_TYPE_FORMULA;
            }
        }

        public bool IsCalculatedMember
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Fetched lazily from the server by unique name and then kept. The setter ignores an empty
        /// string but accepts null, which makes the next read fetch again.
        /// </summary>
        public string ExpressionString
        {
            get
            {
                if (this._theExpressionString == null)
                {
                    this._theExpressionString = IABaseMembers.GetExpression((IABaseSession)baseSession, this.UniqueName);
                }

                return this._theExpressionString;
            }
            set
            {
                if (value != String.Empty)
                {
                    _theExpressionString = value;
                }
            }
        }

        public string FormatString
        {
            get
            {
                return this._theFormatString;
            }
            set
            {
                this._theFormatString = value;
            }
        }

        public int SolveOrder
        {
            get
            {
                return this._theSolveOrder;
            }
            set
            {
                this._theSolveOrder = value;
            }
        }


        public IA_DDLScopeConstants Scope
        {
            get
            {
                return this._theScope;
            }
            set
            {
                this._theScope = value;
            }
        }

        public bool Visible
        {
            get
            {
                return this._isVisible;
            }
            set
            {
                this._isVisible = value;
            }
        }

        public string PersistenceID
        {
            get
            {
                return _anID;
            }
            set
            {
                _anID = value;
            }
        }

        public IA_DDLObjectTypeConstants DDLObjectType0
        {
            get { return IA_DDLObjectTypeConstants.IA_DDL_OBJECT_CALCMEMBER; }
        }

        public bool IsValid
        {
            get
            {
                return _isValid;
            }
            set
            {
                _isValid = value;
            }
        }

        public void SaveXML(IAXmlSave saver)
        {
            IAXmlWriter _xmlw = saver._writer();
            this._xmlsave(_xmlw);
        }

        /// <summary>
        /// Sets the shared static session first, because reading an old node without a hierarchy
        /// uses it. Returns null when the error block has entries or when an exception was
        /// reported.
        /// </summary>
        public static IACalcMember LoadXML(IASession aSession, IAXmlReader _xmlr)
        {
            IAErrorBlock _errors = new IAErrorBlock(aSession);
            sessionSTATIC = aSession;
            object[] _cmAttr;

            try
            {
                _cmAttr = _xmlload(_xmlr, _errors);
                if (_errors.Count == 0)
                {
                    return IACalcMember._load (aSession, _cmAttr);
                }
            }
            catch (Exception ex)
            {
                object[] report = { ex, aSession, IAExceptionCodes.IA_TXT_EX_LXML, "IACalcMember - LoadXML", ex.Message, true };
                IAReport.__e(report);
            }

            return null;
        }

        /// <summary>
        /// Expects the slot layout from _xmlload: 0 name, 1 caption, 2 unique name, 3 description,
        /// 4 expression, 5 parent, 6 dimension, 7 persistence ID, 8 solve order, 9 format, 10
        /// visible, 11 scope as int, 12 hierarchy. Only session-scoped members come back marked for
        /// rebuilding.
        /// </summary>
        public static IACalcMember _load(IARoot sender, object[] a)
        {
            IACalcMember item = new IACalcMember(sender, (string)a[0]);
            item.BaseNames(a);
            item.ExpressionString = (string)a[4];
            item.MemberName = (string)a[5];
            item.DimensionName = (string)a[6];
            item.HierarchyName = (string)a[12];
            item.PersistenceID = (string)a[7];
            item.SolveOrder = (int)a[8];
            item.FormatString = (string)a[9];
            item.Visible = (bool)a[10];
            item.Scope = (IA_DDLScopeConstants)(int)a[11];
            item.SetNeedsRemake(item.Scope == IA_DDLScopeConstants.IA_DDL_SCOPE_SESSION);
            return item;
        }

        public static IACalcMember LoadXML(IASession aSession, IAXmlRestore restorer)
        {
            IAXmlReader _xmlr = restorer._reader();
            return IACalcMember.LoadXML(aSession, _xmlr);
        }

        /// <summary>
        /// The attribute order must match the reads in _xmlload. Reading UniqueName and
        /// ExpressionString here can build the name or fetch the expression.
        /// </summary>
        internal void _xmlsave(IAXmlWriter _xmlw)
        {
            _xmlw._node("CalcMember");
            _xmlw._attr("ID", "name", this.ShortName);
            _xmlw._attr("ID", "caption", this.Caption);
            _xmlw._attr("ID", "uniquename", this.UniqueName);
            _xmlw._attr("ID", "desc", this.Description);
            _xmlw._attr("Expression", "value", this.ExpressionString);
            _xmlw._attr("Parent", "name", this.MemberName);
            _xmlw._attr("Dimension", "value", this.DimensionName);
            _xmlw._attr("Hierarchy", "value", this.HierarchyName);
            _xmlw._attr("ID", "PID", this.PersistenceID);
            _xmlw._attr("SOLVEORDER", "value", this.SolveOrder.ToString());
            _xmlw._attr("Format", "value", this.FormatString);
            _xmlw._attr("Visible", "bool", this.Visible.ToString());
            _xmlw._attr("Scope", "value_asint", ((int)this.Scope).ToString());
            _xmlw._end();
        }

        internal static object[] _xmlload(IAXmlReader _xmlr, IAErrorBlock _errors) 
        {
            return _xmlload(_xmlr);
        }
        
        /// <summary>
        /// Reads the attributes in the order _xmlsave wrote them, into fixed slots; the hierarchy
        /// goes into slot 12 even though it is read eighth. A missing solve order or scope becomes
        /// 0, and a missing visible flag becomes false through Convert.
        /// </summary>
        internal static object[] _xmlload(IAXmlReader _xmlr)
        {
            _xmlr._match("CalcMember");
            object[] _v = new object[13];
            string _value;
            _xmlr._match("ID", "name", out _value);
            _v[0] = _value;
            _xmlr._match("ID", "caption", out _value);
            _v[1] = _value;
            _xmlr._match("ID", "uniquename", out _value);
            _v[2] = _value;
            _xmlr._match("ID", "desc", out _value);
            _v[3] = _value;
            _xmlr._match("Expression", "value", out _value);
            _v[4] = _value;
            _xmlr._match("Parent", "name", out _value);
            _v[5] = _value;
            _xmlr._match("Dimension", "value", out _value);
            _v[6] = _value;
            _xmlr._match("Hierarchy", "value", out _value);

            if (String.IsNullOrEmpty(_value))
            {
                // Hierarchy can be null for BackwardCompatibility Reasons. Load
                // would fail next time, when upgraded to the new format.
                if (sessionSTATIC == null)
                {
                    // Without a session the dimension name is doubled, so [Time] gives
                    // [Time].[Time].
                    _v[12] = _v[6] + "." + _v[6];
                }
                else
                {
                    IADimension _theDimension = sessionSTATIC.Dimensions[(string)_v[6]];
                    if (_theDimension.Hierarchies.Count == 1)
                    {
                        // A single hierarchy is picked without asking.
                        _v[12] = _theDimension.Hierarchies[0].UniqueName;
                    }
                    else
                    {
                        //ask hierarchyName from User
                        DimensionBrowser _dimensionBrowser = new DimensionBrowser(_theDimension);
                        _dimensionBrowser.Text = ValmeVex.Utility.TerminologyManager._MSG_(ValmeVex.Utility.TerminologyManager.TextType.TextPrompt, "Dim for Calc Member:- " + _v[1]);
                        // Blocks until the user closes the dialog; the selected hierarchy is
                        // stored as it is.
                        _dimensionBrowser.ShowDialog();
                        _v[12] = _dimensionBrowser.SelectedHierarchy;
                    }
                }
            }
            else
            {
                // Expose that Name also
                _v[12] = _value;
            }

            _xmlr._match("ID", "PID", out _value);
            _v[7] = _value;
            _xmlr._match("SOLVEORDER", "value", out _value);
            _v[8] = Convert.ToInt32(_value);
            _xmlr._match("Format", "value", out _value);
            _v[9] = _value;
            _xmlr._match("Visible", "bool", out _value);
            _v[10] = Convert.ToBoolean(_value);
            _xmlr._match("Scope", "value_asint", out _value);
            _v[11] = Convert.ToInt32(_value);
            return _v;
        }

        /// <summary>
        /// Sets the unique name from _makeUniqueName, which keeps a name already starting with [.
        /// The builder object then runs the create command as it is constructed, and its result
        /// becomes IsValid.
        /// </summary>
        public bool Make()
        {
            this.UniqueName = _makeUniqueName;

            IACalcMember._CalcMemberBuilderDelegate _calcMemberBuilderDelegate = new IACalcMember._CalcMemberBuilderDelegate(this);
            this.IsValid = _calcMemberBuilderDelegate.IsValid;

            return this.IsValid;
        }

        /// <summary>
        /// The flag is cleared before building, so a failed build is not retried here; the return
        /// value says that a build was attempted, not that it succeeded.
        /// </summary>
        public bool MakeIfNeeded()
        {
            if (this.NeedsRemake() && this.CanMake)
            {
                this.SetNeedsRemake(false);
                this.Make();
                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns the previous flag so that a caller can restore it.
        /// </summary>
        public bool SetNeedsRemake(bool b)
        {
            bool p = this._needsRemake;
            this._needsRemake = b;
            return p;
        }

        public bool NeedsRemake()
        {
            return this._needsRemake;
        }

        /// <summary>
        /// True only when no dependencies are pending; ObjectWasMade sets the table to null once
        /// the last one is removed.
        /// </summary>
        public bool CanMake
        {
            get
            {
                return _dependList == null;
            }
        }

        /// <summary>
        /// Removes the made object by key; a key that is not in the table changes nothing.
        /// </summary>
        internal void ObjectWasMade(IARoot p)
        {
            if (this._dependList != null)
            {
                this._dependList.Remove(p.Key);

                if (this._dependList.Count == 0)
                {
                    this._dependList = null;
                }
            }
        }

        /// <summary>
        /// Objects, keyed by their Key, that still need rebuilding and are named in this member's
        /// expression; null means none are pending.
        /// </summary>
        private Hashtable _dependList = null;

        /// <summary>
        /// An object counts as a dependency when it is not this member, it reports that it needs
        /// rebuilding, and its unique name, name or ShortName1 occurs anywhere in the expression
        /// text. Matching is plain substring search, so a name that is part of a longer one also
        /// matches. A null or empty expression adds nothing.
        /// </summary>
        private void BuildDependListFrom(Hashtable h)
        {
            string expr = this.ExpressionString;
            string exprC = expr;
            if (expr == null || exprC.Length == 0)
            {
                return;
            }

            foreach (DictionaryEntry e in h)
            {
                IARoot ei = (IARoot)e.Value;

                if (ei != this && (bool)__IA_.perform("NeedsRemake", ei))
                {
                    if ((exprC.IndexOf(ei.UniqueName) > -1) || (exprC.IndexOf(ei.Name) > -1) || (exprC.IndexOf(ei.ShortName1) > -1))
                    {
                        if (_dependList == null)
                        {
                            _dependList = new Hashtable();
                        }
                        _dependList[ei.Key] = ei;
                    }
                }
            }
        }

        /// <summary>
        /// Marks this member as being on the current search path; meeting the mark again during the
        /// search means the dependencies lead back here.
        /// </summary>
        private bool _checkingForLoop = false;

        /// <summary>
        /// Depth-first search for a cycle. If A depends on B and B on A, A marks itself and asks B;
        /// B asks A, A sees its mark and answers true, and then B and A both record the loop. The
        /// mark is cleared on every exit so that later checks start fresh.
        /// </summary>
        internal bool _checkForDependLoop()
        {
            if (_checkingForLoop)
            {
                return true;
            }

            if (_isInLoop)
            {
                return true;
            }

            if (_dependList != null)
            {
                _checkingForLoop = true;
                foreach (DictionaryEntry e in _dependList)
                {
                    IARoot i_k = (IARoot)e.Value;
                    if (_isInLoop = (bool)__IA_.perform("_checkForDependLoop", i_k))
                    {
                        _checkingForLoop = false;
                        return true;
                    }
                }
                _checkingForLoop = false;
            }
            return false;
        }

        /// <summary>
        /// Starts the search from this member; a loop clears the rebuild flag, so MakeIfNeeded
        /// never builds it.
        /// </summary>
        internal void CheckForDependLoop()
        {
            if (_dependList != null)
            {
                _checkingForLoop = true;
                foreach (DictionaryEntry e in _dependList)
                {
                    IARoot i_k = (IARoot)e.Value;
                    if (_isInLoop = (bool)__IA_.perform("_checkForDependLoop", i_k))
                    {
                        _needsRemake = false;
                        break;
                    }
                }
                _checkingForLoop = false;
            }
        }

        /// <summary>
        /// Global members are reported as dropped without running any command; others are dropped
        /// through a command whose result is returned.
        /// </summary>
        internal bool DropSelf()
        {
            if (this.Scope == IA_DDLScopeConstants.IA_DDL_SCOPE_GLOBAL)
            {
                return true;
            }

            _DropCalcMemberDelegate _dropCalcMemberDelegate = new IACalcMember._DropCalcMemberDelegate(this);
            return _dropCalcMemberDelegate.IsValid;
        }

        /// <summary>
        /// Keeps an existing name that starts with [. Otherwise the parent part is the dimension
        /// for a pre-2005 cube whose only hierarchy is named like the dimension, and also for the
        /// Measures dimension; in all other cases it is the hierarchy. The caption is then appended
        /// in brackets, so hierarchy [Time].[Fiscal] and caption Growth give
        /// [Time].[Fiscal].[Growth], and the Measures dimension gives [Measures].[Growth].
        /// </summary>
        internal string _makeUniqueName
        {
            get
            {
                if (base.UniqueName != null && base.UniqueName.StartsWith("["))
                    // We need to have this excaption in order to support treating a url type queary as
                    // the calc member query.
                    return UniqueName;
                else
                {
                    string uName;
                    if (this.Hierarchy.IsCubePre2005)
                    {
                        // Older cubes with one hierarchy named like the dimension attach the
                        // member to the dimension itself. Measures are also attached to the
                        // dimension. The hierarchy's own name is compared as the server gives it
                        // (IAHierarchy puts the dimension's name in front of it).
                        if (this.Dimension.Hierarchies.Count == 1 && this.DimensionName == this.Hierarchy.myHierarchyAggregateName)
                        {
                            uName = this.Dimension.UniqueName;
                        }
                        else
                        {
                            uName = Hierarchy.UniqueName;
                        }
                    }
                    else if (this.Dimension.UniqueName.ToUpper().StartsWith("[MEASURES]"))
                    {
                        uName = this.Dimension.UniqueName;
                    }
                    else
                    {
                        uName = Hierarchy.UniqueName;
                    }
                    uName = uName + ".[" + this.CalcCaption + "]";
                    return uName;
                }
            }
        }

        private void __delegate_find_dimension(object[] a)
        {
            this.Dimension = new IADimension((IARoot)this.mySession, a);
        }


        internal void __delegate_load_parent(object[] a)
        {
            this.ParentMember = new IAMember(this, a);
        }

        /// <summary>
        /// Shared by all instances and set by each LoadXML call, so the session of the latest load
        /// is the one used when an old node lacks a hierarchy.
        /// </summary>
        private static IASession sessionSTATIC;

        /// <summary>
        /// Creates the calculated member on the server as soon as it is constructed, with the calc
        /// member as sender, and keeps the command so that its MDX text can be read back.
        /// </summary>
        internal class _CalcMemberBuilderDelegate : IARoot
        {
            private IACommand _theCommand;
            private bool _isValid;

            internal _CalcMemberBuilderDelegate(IARoot sender) : base(sender)
            {
                _theCommand = new IACommand(this);
                _theCommand.Session = (IASession)mySession;
                _isValid = _theCommand.CalcMemberCreate(sender);
            }

            internal bool IsValid
            {
                get
                {
                    return this._isValid;
                }
            }
            internal string _getMDX()
            {
                return _theCommand.MDXString;
            }
        }

        /// <summary>
        /// Follows the same pattern as the builder, but drops the member when constructed.
        /// </summary>
        internal class _DropCalcMemberDelegate : IARoot
        {
            private IACommand _theCommand;
            private bool _isValid;

            internal _DropCalcMemberDelegate(IARoot sender) : base(sender)
            {
                _theCommand = new IACommand(this);
                _theCommand.Session = (IASession)mySession;
                _isValid = _theCommand.DropCalcMember(sender);
            }

            internal bool IsValid
            {
                get
                {
                    return this._isValid;
                }
            }

            internal string _getMDX()
            {
                return _theCommand.MDXString;
            }
        }
    }
}
