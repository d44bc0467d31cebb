using System;

using System.Collections;
using System.Collections.Generic;

using System.Runtime.InteropServices;

using IAEngine.IAEngineMDX;

using IAEngine.IAUserSession;

using IAEngine.IAEngineEnum;

namespace IAEngine.IAUserCommand
{
    //
    //               IADimSelection
    //
    // An IADimSelection is the specification of a part of an IADimension.
    // It is the unit of filtering that a query operates on.  To first approximation all
    // queries are composed of a dimselection for Sales Market, a dimselection for
    // Item, a dimselection for fiscal time and a dimselecection for Measures. 
    // The dimselection specifies one or more MemberSets.
    // The IADimSelection normally contains a dimension and hierarchy and member.
    // The dimension is required, and its defaulted if not specified in the api.
    // If not specified, the DimSelection uses the dimension's DefaultHierarchy
    // and within the dimension's DefaultHierarchy, the dimensions DefaultMember
    // is used, or if no Default member is found in the hierarchy the first member of
    // the DefaultLevel, or if nothing to default to, then leave DimSelection empty.
    // 
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class IADimSelection : IARoot, IIADimSelection, IIARoot
    {
        IAHierarchy _theHierarchy; // the hierarchy we're in.
        IADimension _theDimension; // the dimension we're in.  (hiers must be from the same dim)
        IAMemberSet _theMemberSet; // the member specified.
        bool _subtotal;			// subtotal
        string _aggregateName;	// if aggregating auery, ovverriden aggregate name..
        string _subtotalName = "Subtotal";	// subtotal name
        string _subtotalAsSetString;	// at generation, filled in with a set containing the Subtotal string
        string _subtotalExpression;	// user subtotal expression
        bool _hierarchize;		// hierarchize the set
        bool _hierarchizepost;	// hierarchzie the set POST
        IADimRules _dimRules;
        ArrayList _calcDepends;	// Calculated members (calc measures) that depend on this dimselection.  On slice axis only.
        private List<IAIconMember> _iconmembers;
        bool _firstMemberOnly = true;
        public bool isInQuery
        {
            get { return _isInQuery; }
            set { _isInQuery = value; }
        }
        bool _isInQuery;

        public IADimSelection()
            : base(null)
        {
            _iconmembers = new List<IAIconMember>();
        }

        public IADimSelection(IARoot sender)
            : base(sender)
        {
        }

        public IADimSelection(IARoot sender, string aName)
            : base(sender)
        {
            // Throws if no dimension has this name.
            _theDimension = ((IADimensions)myDimensions).FindDimensionByName(aName);
            _theHierarchy = _theDimension.CurrentHierarchy;
        }

        public IADimSelection(IARoot sender, IADimension aDimension)
            : base(sender)
        {
            _theDimension = aDimension;
            _theHierarchy = _theDimension.CurrentHierarchy;	// Insure OnePath when DimSel created, if not specifically specified.
        }

        public IADimSelection(IARoot sender, IAHierarchy aHierarchy)
            : base(sender)
        {
            // A null aHierarchy throws here; the hierarchy supplies the dimension.
            _theHierarchy = aHierarchy;			// possible that both dim and Hier are null...
            _theDimension = _theHierarchy.Dimension;
        }

        internal bool MakeValid(IAErrorBlock _errors)
        {
            if (_theMemberSet == null)
                return true;
            return _theMemberSet.MakeValid(_errors);
        }

        //
        // SUBTOTAL
        //
        // Turn subtotal on or off
        public bool SubtotalOn
        {
            get { return _subtotal; }
            set
            {
                _subtotal = value;
                DimSelectionHasChanged(_theDimension, null);
            }
        }

        // SubtotalName
        //
        // This returns the subtotal name.  If no subtotal name has been specified,
        // it returns "Subtotal".
        public string SubtotalName
        {
            get { return _subtotalName; }

            set
            {
                _subtotalName = value;
            }
        }


        //
        //		AddChildren
        //
        //			This selects the children specified by member
        //			(A Children operation)
        public void AddChildren(IARoot member)
        {
            if (_theMemberSet == null)
                _theMemberSet = new IAMemberSet(this);
            _theMemberSet.Operation.AddChildren(member);
            DimSelectionHasChanged(_theDimension, null);
        }

        //
        //		AddDescendants
        //
        //			This selects the descendants specified by member
        //			(A descendant operation)
        public void AddDescendants(IARoot member)
        {
            if (_theMemberSet == null)
                _theMemberSet = new IAMemberSet(this);
            _theMemberSet.Operation.AddDescendants(member);
            DimSelectionHasChanged(_theDimension, null);
        }

        //
        //		AddLeaves
        //
        //			This selects the leaves of the specified member
        //			(A Leaves operation)
        public void AddLeaves(IARoot member)
        {
            if (_theMemberSet == null)
                _theMemberSet = new IAMemberSet(this);
            _theMemberSet.Operation.AddLeaves(member);
            DimSelectionHasChanged(_theDimension, null);
        }


        //
        //		AddMember
        //
        // This selects the member specified by member
        // (A single member operation)
        public void AddMember(IARoot member)
        {
            if (_theMemberSet == null)
                _theMemberSet = new IAMemberSet(this);
            _theMemberSet.Operation.AddMember(member);
            DimSelectionHasChanged(_theDimension, null);
        }

        //
        //		AddAtLevel
        //
        // This selectes the member specified by member (and level)
        public void AddAtLevel(IARoot member, IARoot level)
        {
            if (_theMemberSet == null)
                _theMemberSet = new IAMemberSet(this);
            _theMemberSet.Operation.AddAtLevel(member, level);
            DimSelectionHasChanged(_theDimension, null);
        }

        //
        //		AddSet
        //
        //			Adds the set to the list to be retrieved.
        public void AddSet(IAMemberSet memberset)
        {
            if (_theMemberSet == null)
                _theMemberSet = new IAMemberSet(this);
            _theMemberSet.Operation.AddMemberSet(memberset);
            DimSelectionHasChanged(_theDimension, null);
        }


        //
        //		Exclude
        //
        //			This excludes a member (proviso later member overrides this..)
        public void Exclude(IAMember member)
        {
            if (_theMemberSet == null)
                _theMemberSet = new IAMemberSet(this);
            // Exclusions and tuples do not raise DimSelectionHasChanged, unlike the Add methods.
            _theMemberSet.Operation.Exclude(member);
        }

        //
        //		ExcludeSet
        //
        //			Excludes a Set.  The set needs to be enclosed in
        //			{ set members }
        public void ExcludeSet(IAMemberSet memberset)
        {
            if (_theMemberSet == null)
                _theMemberSet = new IAMemberSet(this);
            _theMemberSet.Operation.ExcludeSet(memberset);
        }

        //
        //		AddTuple
        //
        //			This method adds Tuples. Think of the MemberSet list
        //			as a collection of objects, since they aren't really the same type
        //			of thing, you can't use a set operator to add
        //			the the MemberSet list.  The last item in the list is the
        //			current member set (FToday,DAY_OF_WEEK).  When you execute
        //			addtuple, MemberSet creates a new membreset and ties it to the
        //			current member set
        //
        //			Example (FToday,DAY_OF_WEEK),(PastDay.next,DAY_OF_WEEK),
        //			(PastDay.prior,DAY_OF_WEEK).
        //
        //			Operation on a tuple are applied only to the last tuple in the list.
        public void AddTuple(IAMemberSet aSet)
        {
            if (_theMemberSet == null)
                _theMemberSet = new IAMemberSet(this);
            _theMemberSet.Operation.AddTuple(aSet);
        }

        public void AddMemberSet(IAMemberSet aSet)
        {
            if (_theMemberSet == null)
                _theMemberSet = aSet;
            else
                _theMemberSet.Operation.AddMemberSet(aSet);
            DimSelectionHasChanged(_theDimension, null);
        }

        private bool AllTuples()
        {
            return _theMemberSet == null || _theMemberSet.IsTuple();
        }

        public bool IsTuple
        {
            get { return AllTuples(); }
        }

        //
        //		RemoveAll
        //
        //			Removes all of the member specifications in the
        //			current DimSelection, including hierarchize and hierarchize-post.
        public void RemoveAll()
        {
            if (_theMemberSet != null)
            {
                // Clears the operations before dropping the set, since a set passed to
                // AddMemberSet may still be referenced elsewhere.
                _theMemberSet.Operation.RemoveAll();
                _theMemberSet = null;
                DimSelectionHasChanged(_theDimension, null);
            }
        }

        //
        // Remove All instances of member.
        //
        public void RemoveAll(IARoot member)
        {
            if (_theMemberSet != null)
            {
                _theMemberSet.Operation.RemoveAll(member);
                DimSelectionHasChanged(_theDimension, null);
            }
        }

        //
        // remove the descendants of member from the set
        //
        public void RemoveDescendants(IARoot member)
        {
            if (_theMemberSet != null)
            {
                _theMemberSet.Operation.RemoveDescendants(member);
                DimSelectionHasChanged(_theDimension, null);
            }
        }

        public void RemoveChildren(IARoot member)
        {
            if (_theMemberSet != null)
            {
                _theMemberSet.Operation.RemoveChildren(member);
                DimSelectionHasChanged(_theDimension, null);
            }
        }

        public void RemoveLeaves(IARoot member)
        {
            if (_theMemberSet != null)
            {
                _theMemberSet.Operation.RemoveLeaves(member);
                DimSelectionHasChanged(_theDimension, null);
            }
        }

        // RemoveMember
        //
        // Remove member from the membersets If its in the set.
        public void RemoveMember(IARoot member)
        {
            if (_theMemberSet != null)
            {
                _theMemberSet.Operation.RemoveMember(member);
                DimSelectionHasChanged(_theDimension, null);
            }
        }

        // RemoveLevel
        //
        // Remove member from membersets if in the set.
        public void RemoveLevel(IARoot member, IARoot level)
        {
            if (_theMemberSet != null)
            {
                _theMemberSet.Operation.RemoveLevel(member, level);
                DimSelectionHasChanged(_theDimension, null);
            }
        }

        //
        // rule framework support.
        internal void DrillModeChange(IAAxis.DrillOnMode fromMode, IAAxis.DrillOnMode toMode)
        {
            if (HasDimRulesEnabled())
            {
                // When rules are enabled, they take the drill change and the member set is left
                // untouched.
                _dimRules.DrillModeChange(fromMode, toMode);
                return;
            }
            if (_theMemberSet != null)
                _theMemberSet.Operation.DrillModeChange(fromMode, toMode);
        }

        public bool DrillOn(IARoot member, IAAxis.DrillOnMode drillmode)
        {
            if (HasDimRulesEnabled())
            {
                // The change is signalled before drilling, even if the drill then finds nothing.
                DimSelectionHasChanged(_theDimension, null);
                return _dimRules.DrillOn(member, drillmode);
            }
            if (_theMemberSet != null && _theMemberSet.Operation.CanDrillDownOn(member))
            {
                DimSelectionHasChanged(_theDimension, null);
                // first a non-split-on
                if (_theMemberSet.Operation.DrillOn(member, drillmode, false))
                    // -> 2 add the children (normally) of this unit.
                    return true;
                else // nothing found in a non-split-on, search split-on items
                    return _theMemberSet.Operation.DrillOn(member, drillmode, true);
            }
            return false;
        }

        public bool CanDrillUpOn(IARoot member)
        {
            if (HasDimRulesEnabled())
                return _dimRules.CanDrillUpOn(member);

            return (_theMemberSet != null) && _theMemberSet.Operation.CanDrillUpOn(member);
        }

        public bool CanDrillDownOn(IARoot member)
        {
            if (HasDimRulesEnabled())
                return _dimRules.CanDrillDownOn(member);

            return _theMemberSet != null && _theMemberSet.Operation.CanDrillDownOn(member);
        }

        //
        // Draw support. This section provides tools used by the renderer
        //
        internal string SubtotalAsString
        {
            get
            {
                if (!_subtotal)
                    return null;
                return _subtotalAsSetString;
            }
            set
            {
                _subtotalAsSetString = value;
            }
        }
        //
        // HasSubtotal
        //
        // This extracts MDX text from either the subtotal attributes or the subtotal membersets
        // It returns false if no subtotal is needed.  Otherwise it returns true and sets _mdx.
        internal bool HasSubtotal(out string _mdx)
        {
            // SubtotalAsString returns null whenever subtotal is off, so a stale set string left
            // from an earlier generation is never emitted.
            _mdx = SubtotalAsString; // this is updated at time of axis generation.
            if (_mdx == null)
                return false;
            return true;
        }

        public bool HasDimRulesEnabled()
        {
            return ((_dimRules != null) && (_dimRules.HasDimRulesEnabled()));
        }

        internal bool DimRulesHaveMultipleMembers()
        {
            return ((_dimRules != null) && _dimRules.DimRulesHaveMultipleMembers());
        }

        internal IARoot GetDimRulesSingleMember()
        {
            if (_dimRules != null)
                return _dimRules.GetDimRulesSingleMember();

            return null;
        }

        private string resolveSubTotalAsSetString(IAEngineMDXGenerator m)
        {
            // The set string is computed once and cached; a value loaded from XML or set by
            // Generate_SubtotalSpec_MDX takes precedence over the default name form.
            if (string.IsNullOrEmpty(_subtotalAsSetString))
                _subtotalAsSetString = m.M.MDX_Semantic_NameForm(new string[] { Hierarchy.myHierarchyAggregateName, SubtotalName });
            return _subtotalAsSetString;
        }

        internal void Generate_Set_MDX(IAEngineMDXGenerator m)
        {
            
            // HIERARCHIZE opens before the set so that it wraps either the rule set or the member
            // set; the matching close is at the end of this method.
            if (_hierarchize)
                m.M._clause_start("HIERARCHIZE", "(", ")", ",");
            if (HasDimRulesEnabled())
            {
                if (m.M._clause_start(null, "{", "}", ","))
                {
                    _dimRules.Generate_Set_MDX(m);
                    if (_subtotal)
                        m.M._list_item(resolveSubTotalAsSetString(m));
                    m.M._clause_end();
                }
            }
            else
            {
                // normally you're going to find members in the member set.  To allow hierarchize to be
                // meaningful, members must be specified as a set.
                // e.G. Order hierarchize.
                // If you don't want a set (you want a NON sorted set), then either..
                //		: use Nonempty(..) around a hierarchize
                //		: or no hierarchize, BUT be aware that you'll get people complaining
                //		  about ill-ordered query results.
                if (_theMemberSet != null && m.M._clause_start(null, "{", "}", ","))
                {
                    _theMemberSet.Generate_Set_MDX(m);
                    m.M._list_item();

                    if (_subtotal)
                        m.M._list_item(resolveSubTotalAsSetString(m));
                    m.M._clause_end();
                }
            }
            if (_hierarchize)
            {
                m.M._list_item();
                // POST is only meaningful inside HIERARCHIZE, which is why it is emitted only
                // within the _hierarchize branch.
                if (_hierarchizepost)
                    m.M._list_item("POST");
                m.M._clause_end();
            }
        }
        // Generate a Tuple set MDX expression.
        internal bool Generate_Tuple_MDX(IAEngineMDXGenerator m)
        {
            if (_theMemberSet != null && _theMemberSet.HasContent)
            {
            if (m.M._clause_start(null, "{", "}", ","))
            {
                _theMemberSet.Generate_Tuple_MDX(m);
                m.M._list_item();
                if (_subtotal)
                    m.M._list_item(_subtotalAsSetString);
                m.M._clause_end();
            }
            // True means a tuple clause was attempted for non-empty content, even if _clause_start
            // declined to open it.
            return true;
            }
            return false;
        }

        internal void Generate_OtherAxesTuples_MDX(IAEngineMDXGenerator m)
        {
            // Each member becomes a NOT IsEmpty(member) term and the terms are joined with OR, so
            // the filter passes when any selected member is non-empty.
            if (m.M._clause_start(null, " ", " ", " OR "))
            {
                IAMemberSet _memberSet = _theMemberSet;
                // Assumes _theMemberSet is not null; an empty member set yields an empty OR
                // clause.
                foreach (IAMember member in _memberSet)
                {
                    if (m.M._clause_start("NOT IsEmpty", "(", ")"))
                    {
                        m.M._emit_string(member.UniqueName);
                        m.M._clause_end();
                        m.M._list_item();
                    }
                }
                m.M._clause_end();
            }
        }

        // Generate as part of baseline wrapper collection.
        internal bool Generate_CalcDependsSet_MDX(IAEngineMDXGenerator m)
        {
            if ((_calcDepends != null) && (_calcDepends.Count > 0))
            {
                if (m.M._clause_start(null, "{", "}", ","))
                {
                    foreach (string mem in _calcDepends)
                    {
                        m.M._list_item(mem);
                    }
                    m.M._clause_end();
                    return true;
                }
            }
            return false;
        }

        // Generate the SubTotal expression as an MDX various.
        internal void Generate_SubtotalSpec_MDX(IAEngineMDXGenerator m)
        {
            if (SubtotalOn && m.M._clause_start("MEMBER"))
            {
                m.M._emit_string(m.M.MDX_Semantic_NameForm(new string[] { Hierarchy.myHierarchyAggregateName, SubtotalName }));
                m.M._emit_string(" AS ");
                if (m.M._clause_start("'SUM", "(", ")'"))
                {
                    m.M.MDX_Semantic_Quote_Clause_start();
                    // Generate_Set_MDX appends the subtotal member when _subtotal is set, so it is
                    // cleared while the SUM body is emitted; otherwise the subtotal member would
                    // be defined in terms of itself.
                    _subtotal = false;	// prevent recursion
                    Generate_Set_MDX(m);
                    // Restored immediately so the axis set that is generated later still carries
                    // the subtotal entry.
                    _subtotal = true;
                    m.M.MDX_Semantic_Quote_Clause_end();
                    // we need to recover the MDX that was emitted inside the quotes for the subtotal expression
                    // so you can name it/strip it for display later
                    SubtotalAsString = m.M.MDX_Semantic_Encl(IAEngineMDXGenerator._IAEnclCurlRx, "{", m.M.MDX_Semantic_NameForm(new string[] { Hierarchy.myHierarchyAggregateName, SubtotalName }), "}");
                    m.M._clause_end("SUBTOTAL_EXPRESSION");
                    // Setting SubtotalExpression also recomputes _calcDepends from the hashed
                    // clause text, so this assignment must follow _clause_end.
                    SubtotalExpression = m.M._clause_hash("SUBTOTAL_EXPRESSION");
                }
                m.M._emit_string(", SOLVE_ORDER= ");
                // solve order is a significant factor in both query performance and determining correctness
                // of application of various expressions.
                int so_subtotal = IAServiceCore.IAService.SumSolveOrder();
                m.M._emit_string(Convert.ToString(so_subtotal));
                m.M._clause_end(false);
            }
        }

        internal void Generate_AggregateFilter_MDX(IAEngineMDXGenerator m)
        {
            string aggName;
            // construct an MDX expression to aggregate all members of the memberset, when the memberset is MULTVALUED
            if (WillAggregateFilter(out aggName) && m.M._clause_start("MEMBER"))
            {
                m.M._emit_string(aggName);
                m.M._emit_string(" AS ");
                if (m.M._clause_start("'AGGREGATE", "({", "})'"))
                {
                    m.M.MDX_Semantic_Quote_Clause_start();
                    // SubtotalOn is saved and restored here rather than cleared directly, and its
                    // setter raises DimSelectionHasChanged on both assignments, so generating an
                    // aggregate filter notifies the collection twice.
                    bool saveSubtotal = SubtotalOn;
                    SubtotalOn = false;
                    // With subtotal off, the AGGREGATE body holds only the selected members, so
                    // the subtotal member is not counted again inside the aggregate.
                    Generate_Set_MDX(m);
                    SubtotalOn = saveSubtotal;
                    m.M.MDX_Semantic_Quote_Clause_end();
                    m.M._clause_end();
                }
                m.M._emit_string(", SOLVE_ORDER= ");
                // solve order is a significant factor in both query performance and determining correctness
                // of application of various expressions.
                int so_aggfilter = IAServiceCore.IAService.AggregateSolveOrder();
                m.M._emit_string(Convert.ToString(so_aggfilter));
                m.M._clause_end(false);
            }
        }


        // SliceSet
        //
        // The slice set is the membersets restricted to a single entry.
        // This is used by certain OP_AM mdx expressions and by the subtotalFilter.

        internal void Generate_SliceSet_MDX(IAEngineMDXGenerator m)
        {
            string aggName;

            // A multi-member selection on the column axis is represented on the slice by its
            // aggregate member name, not by the members themselves.
            if (WillAggregateFilter(out aggName))
            {
                m.M._list_item(AggregateName);
                return;
            }

            IADimRule dr;
            if (SingleDimRuleSelected(out dr))
            {
                dr.MemberSet.Operation.SingleEntryAsString(m.M);
                m.M._list_item();
                return;
            }

            if (MemberSet != null)
            {
                MemberSet.Operation.SingleEntryAsString(m.M);
                m.M._list_item();
            }

        }

        // Produce true if exactly one rule is enabled and that rule
        // is a single member entry.
        internal bool SingleDimRuleSelected(out IADimRule aRule)
        {
            int enabledcount = 0;
            aRule = null;
            if (_dimRules == null)
                return false;

            int rulountcount = _dimRules.Count;
            if (rulountcount == 0)
            return false;

            // Any enabled rule that is not a single member entry stops the search immediately, so
            // a mixed set of rules never counts as a single selection.
            if (rulountcount > 0)
            {
                foreach (IADimRule r in _dimRules)
                {
                    if (r.Enabled)
                    {
                        if (!r.IsSingleMemberEntry())
                        {
                            aRule = null;
                            return false;
                        }
                        enabledcount++;
                        aRule = r;
                    }
                }
            }

            // Zero enabled rules also returns false, so an all-disabled rule list falls through to
            // the member set in Generate_SliceSet_MDX.
            if (enabledcount == 1)
                return true;

            aRule = null;
            return false;
        }

        // SubtotalExpression
        //
        // This is the user-specified subtotal expression.  (e.g. /   property subtotalexpression )
        internal string SubtotalExpression
        {
            get { return _subtotalExpression; }
            set
            {
                // An expression is kept only while _calcDepends is null or non-empty; an empty
                // list means some calculation has no base members, and then the expression is
                // discarded as null.
                if ((value != null) && DoesCalcDepend())
                {
                    // Surrounding whitespace and single quotes are stripped; for example
                    // "'SUM(x)'" becomes SUM(x).
                    _subtotalExpression = value.Trim().Trim(new char[] { '\'' });
                    // The reason simple member sets can be evaluated safely in a subtotal expression is that they
                    // always have to produce the SAME VALUES that are included in the query and they will indeed
                    // always be included in the query result set somewhere.
                    ArrayList base_members = IA_MDX_Expression_Engine.DependentBaseMembers((IACommand)myCommand, SubtotalExpression);
                    // important: we're going to MERGE duplicates (chances are good that a subtotal referenced some attribute values)
                    // and hash them out.
                    Hashtable hashed_base_members = new Hashtable();
                    foreach (IAMember depMember in base_members)
                    {
                        if (depMember != null)
                        {
                            // The Hashtable keys on UniqueName, so a member referenced several
                            // times appears only once in _calcDepends.
                            hashed_base_members[depMember.UniqueName] = 1;
                        }
                    }
                    // When nothing resolves, _calcDepends keeps its earlier value, and the
                    // expression is still stored.
                    if (hashed_base_members.Count > 0)
                    {
                        _calcDepends = new ArrayList();
                        _calcDepends.AddRange(hashed_base_members.Keys);
                    }
                    // if not, dont fail the property, it can still be used for tooltips
                }
                else
                    _subtotalExpression = null;
            }
        }

        //
        //		IAMemberSet support.
        //

        //		MemberSets
        //
        //			Gets the member sets for this DimSelection
        public IADimSelectionMembers MemberSets
        {
            get { return new IADimSelectionMembers(_theMemberSet); }

            set
            {
                // Only the first set of the assigned collection is kept.
                _theMemberSet = value[0];
                DimSelectionHasChanged(_theDimension, null);
            }
        }

        public IAMemberSet MemberSet
        {
            get { return _theMemberSet; }
            set
            {
                _theMemberSet = value;
                DimSelectionHasChanged(_theDimension, null);
            }
        }

        //
        // MemberCount
        //
        // Returns the member count for ALL the members that are in the memberset.
        internal int MemberCount
        {
            // Throws when no member set exists.
            get { return _theMemberSet.Count; }
        }

        // extract the n'th member that has been added to the
        // list of members being acted on by this DimSelection.
        internal IAMember MemberAt(int index)
        {
            // Negative indices are not checked here.
            if (index >= _theMemberSet.Count)
                return null;

            return _theMemberSet[index];
        }

        // "whole set" as in all the rules in totality
        public IAMemberSet AllMemberSet
        {
            get
            {
                if (HasDimRulesEnabled())
                    return _dimRules.AllMemberSet;

                return _theMemberSet;
            }
        }

        internal bool DimensionHasCalcs
        {
            get
            {
                // use a quick test first.
                if (SubtotalOn || Dimension.HasCalculatedMembers)
                {

                    if (HasDimRulesEnabled())
                    {
                        foreach (IADimRule r in DimSelectionRules)
                        {
                            if (r.Enabled)
                            {
                                if (r.MemberSet.HasCalculatedMember)
                                    return true;
                            }
                        }
                        return false;
                    }

                    return DimensionMemberSetHasCalcs();
                }
                return false;

            }
        }

        internal bool DimensionMemberSetHasCalcs()
        {
            // the dimension and the subtotal
            if (_theMemberSet != null)
                return (SubtotalOn || _theMemberSet.HasCalculatedMember);

            // just the subtotal
            return SubtotalOn;
        }

        internal bool HasAggregateInFilter()
        {
            if (isInQuery)
            {
                // NOT ok for slice
                if (onAxis != IAAxisConstants.AXIS_COLUMNS)
                    return false;
                if (_needsAggregateName())
                    return true;
            }
            return false;
        }


        internal bool CollectCalcDepends(ArrayList a)
        {
            if ((_calcDepends != null) && (_calcDepends.Count > 0))
            {
                a.AddRange(_calcDepends);
                return true;
            }
            // Returns true when there is nothing to collect because dependencies were never
            // computed (null), and false when they were computed as empty.
            return (_calcDepends == null);
        }

        internal bool DoesCalcDepend()
        {
            // Null counts as depending, because the dependencies are unknown; an empty list means
            // explicitly none.
            return ((_calcDepends == null) || (_calcDepends.Count > 0));
        }

        // Collects the base members that the calculated members of the memberset depend on.
        private void _prepareCalcDepends()
        {
            // Reset on every preparation, so dependencies from a previous execution never carry
            // over.
            _calcDepends = null;
            if (isInQuery)
            {
                // Dependencies are gathered only when some axis suppresses empties; otherwise
                // _calcDepends stays null.
                if (!((IACommand)myCommand).AnyAxisSuppress())
                    return;
                Hashtable hashed_base_members = new Hashtable();
                // _prepareForExecute creates a member set first for in-query selections without
                // enabled rules; rule-driven selections may have none.
                if (_theMemberSet == null)
                    return;
                ArrayList memberSetList = _theMemberSet.CalculatedMembers;
                foreach (IAMember m in memberSetList)
                {
                    if (m.IsCalculatedMember)
                    {
                        ArrayList base_members = IA_MDX_Expression_Engine.DependentBaseMembers((IACommand)myCommand, m);
                        foreach (IAMember depMember in base_members)
                        {
                            if (depMember != null)
                            {
                                hashed_base_members[depMember.UniqueName] = 1;
                            }
                        }
                        // A calculated member with no base members makes the whole result an empty
                        // list, which DoesCalcDepend reports as not depending, and the scan stops.
                        if (base_members.Count == 0)
                        {
                            _calcDepends = new ArrayList(); // empty string array.
                            return;
                        }
                    }
                }
                if (hashed_base_members.Count > 0)
                {
                    _calcDepends = new ArrayList();
                    _calcDepends.AddRange(hashed_base_members.Keys);
                }
            }
        }

        internal bool DimensionHasOps
        {
            get
            {
                if ((_theMemberSet != null) && _theMemberSet.HasOperations)
                    return true;
                return false;
            }
        }

        public bool IsSingleMemberInSelection(out IAMember m)
        {
            m = null;
            if (HasDimRulesEnabled())
            {
                if (DimRulesHaveMultipleMembers())
                    return false;
                m = (IAMember)GetDimRulesSingleMember();
                return true;
            }
            else if (_theMemberSet != null && _theMemberSet.SingleEntry)
            {
                m = (IAMember)_theMemberSet.Operation.GetSingleEntry;
                return true;
            }
            return false;
        }

        private bool _needsAggregateName()
        {
            // A tuple member set never needs an aggregate name.
            if (_theMemberSet != null && _theMemberSet.IsTuple())
                return false;

            if (HasDimRulesEnabled())
            {
                return (DimRulesHaveMultipleMembers());
            }

            if (_theMemberSet == null)
                return false;
            if (_theMemberSet.SingleEntry)
                return false;
            return true;
        }

        public bool WillAggregateFilter(out string isLegal)
        {
            isLegal = null;
            // Aggregate filters are generated only for selections on COL_AXIS; any other axis
            // returns false with isLegal left null.
            if (onAxis != IAAxisConstants.AXIS_COLUMNS)
                return false;
            if (_needsAggregateName())
            {
                isLegal = _makeAggregateName();
                return true;
            }
            return false;
        }

        private string _makeAggregateName()
        {
            string hierName = null;

            if (HasDimRulesEnabled())
            {
                hierName = _dimRules.AggregateHierName;
            }
            else 
            {
                // Takes the first member whose hierarchy aggregate name is non-empty; if none has
                // one, the dimselection's UniqueName, which is the hierarchy's unique name, is
                // used instead.
                foreach (IAMember member in _theMemberSet)
                {
                    hierName = member.myHierarchyAggregateName;
                    if (hierName != null && hierName.Length > 0) break;
                }
            }

            string dimselname = string.IsNullOrEmpty(hierName) ? UniqueName : hierName;

            // A user-set aggregate name replaces the literal aggregate_name part, e.g. [Hier].[My
            // Total] rather than [Hier].[aggregate_name].
            if (_aggregateName != null)
                return dimselname + ".[" + _aggregateName + "]";
            return dimselname + ".[aggregate_name]";
        }
        //
        //		AggregateName
        //
        //			If several members are selected, returns the aggregate name
        //			(hierarchy.[aggregate name]); otherwise the unique name of the
        //			single selected member, or the aggregate name if there is none.
        public string AggregateName
        {
            get
            {
                if (_needsAggregateName())
                    return _makeAggregateName();

                if (HasDimRulesEnabled())
                {
                    IARoot singleMember = (IARoot)_dimRules.GetDimRulesSingleMember();
                    if (singleMember == null)
                    {
                        return _makeAggregateName();
                    }
                    return singleMember.UniqueName;
                }
                else
                {
                    // Assumes _theMemberSet is not null when rules are not enabled and a single
                    // entry is in effect.
                    IARoot member = (IARoot)_theMemberSet.GetMemberFromSide();
                    if (member == null)
                    {
                        return _makeAggregateName();
                    }
                    return member.UniqueName;
                }
            }
            set
            {
                _aggregateName = value;
            }
        }
        //
        // AggregateCaption
        //
        // Produces a caption for the aggregate filter when in a query.
        // the caption is a concatenation of the names of the items in the
        // memberset, from left to right.
        //
        // The user specifies the length of the hybrid caption to produce
        // to avoid overly long captions.
        //
        // If the user has specified an aggregate name, that takes precendence.
        public string AggregateCaption(int ofLength)
        {
            // An explicit aggregate name wins even when ofLength is invalid or rules are enabled.
            if (_aggregateName != null)
                return _aggregateName;
            int count = 0;
            // Zero or negative lengths fall back to three captions.
            if (ofLength <= 0)
                ofLength = 3;

            if (HasDimRulesEnabled())
                return _dimRules.AggregateCaption(ofLength);

            string captions = null;
            // Assumes a member set exists; with an empty set the result is null, not an empty
            // string.
            foreach (IAMember m in _theMemberSet)
            {
                if (count > 0)
                    captions += ", ";
                count++;
                // For example, with ofLength 3 and five members the result is "A, B, C, ..."; the
                // separator is added before the count check, so the text ends with ", ...".
                if (count > ofLength)
                    break;
                captions += m.Caption;
            }
            if (count > ofLength)
                captions += "...";
            return captions;
        }

        //
        //		Hierarchize
        //
        //			This will hierarchize the selected members
        //			Selection order is respected by default.
        public bool Hierarchize
        {
            get { return _hierarchize; }

            set
            {
                // The notification is raised before the field is updated, so listeners that read
                // Hierarchize during the notification see the old value.
                if (_hierarchize != value)
                    DimSelectionHasChanged(_theDimension, null);
                _hierarchize = value;
            }
        }

        //
        //		HierarchizePostMode
        //
        //			If Hierarchize, you can turn this on to
        //			cause HTE execution POST
        public bool HierarchizePost
        {
            get { return _hierarchizepost; }

            set
            {
                // Turning POST on also forces Hierarchize on; turning it off leaves Hierarchize
                // unchanged.
                if (value)
                    Hierarchize = true;
                if (_hierarchizepost != value)
                    DimSelectionHasChanged(_theDimension, null);
                _hierarchizepost = value;
            }
        }

        // like reducetofirst member if needed except it always happens.
        public void ForceReduceToFirstMember()
        {
            // isInQuery is raised only for the duration of the call so ReduceToFirstMember acts,
            // and it is always left false afterwards, even if it was true before.
            isInQuery = true;
            ReduceToFirstMember();
            isInQuery = false;
        }

        // ReduceToFirstMember
        //
        // If the dimension selection is in a query (i.e.. this applies to a querydimselection,
        // not an ordinary one) then the member set is reduced
        // to the default member.  If the hierarchy has
        // no default member, then
        // the dimension's default member is used.  If the Hierarchy/dimension have no
        // default members, the first member of the hierarchy's first level is used.
        public void ReduceToFirstMember()
        {
            if (isInQuery)
            {
                _firstMemberOnly = true;
                IAMember m = Hierarchy.DefaultMember;
                if (m == null)
                    m = Dimension.DefaultMember;
                if (m == null)
                {
                    // Falls back to the first member of the first level; this indexes without
                    // checking, so an empty level would throw rather than leave m null.
                    IALevel newlevel = Hierarchy.Levels[0];
                    IAMemberSet ms = newlevel.GetMembers();
                    m = ms[0];
                }
                if (m != null)
                {
                    // The MemberSet setter raises the change notification; the member is added
                    // after that notification.
                    MemberSet = new IAMemberSet(this);
                    MemberSet.Add(m);
                }
            }
        }

        // If the member set is missing, or has no content and is not a tuple,
        // reduce it to the first member.  This is for queries..
        public void ReduceToFirstMemberIfNeeded()
        {
            if ((_theMemberSet == null) || ((!_theMemberSet.HasContent) && !_theMemberSet.Tuple))
            {
                ReduceToFirstMember();
            }
        }


        //		Dimension
        //
        //			This returns the dimension object associated
        //			with the current DimSection.
        public IADimension Dimension
        {
            get { return _theDimension; }
        }

        //		Hierarchy
        //
        //			This returns the active hierarchy in this
        //			DimSection
        public IAHierarchy Hierarchy
        {
            get { return _theHierarchy; }
        }

        public bool IsFirstMemberOnly
        {
            get { return _firstMemberOnly; }
        }

        // Axis
        //
        // This gets the axis that this dimension is on
        public IAAxis Axis
        {
            get { return (IAAxis)myAxis; }
        }

        public IAAxisConstants OnAxis
        {
            get { return onAxis; }
        }

        // DimSelection Rules.
        public IADimRules DimSelectionRules
        {

            set
            {
                _dimRules = value;
            }
            get
            {
                // Reading DimSelectionRules always creates a rule collection, so afterwards
                // _dimRules is never null, although HasDimRulesEnabled can still be false.
                if (_dimRules == null)
                    _dimRules = new IADimRules(this);
                return _dimRules;
            }
        }

        public IADimRule AddDimRule()
        {
            IADimRule d = new IADimRule(this);
            DimSelectionRules.Add(d);
            return d;
        }

        // _prepareForExecute
        // PUBLIC: Repairs the data structures (sometimes back from
        //         null to default settings) and prepares it for
        //         execution.  Normally called by generate.

        internal void _prepareForExecute()
        {
            // Selections driven by enabled rules are not repaired, since the rules supply the set.
            if (isInQuery && !HasDimRulesEnabled())
            {
                if ((MemberSet == null) || ((!MemberSet.HasContent) && !MemberSet.IsTuple()))
                {
                    MemberSet = new IAMemberSet(this);
                    // Unlike ReduceToFirstMember, this adds the hierarchy's default member with no
                    // fallback, even when that member is null.
                    MemberSet.Add(Hierarchy.DefaultMember);
                }
            }
            // Runs for every selection, so _calcDepends is reset even when the selection is not in
            // a query.
            _prepareCalcDepends();
        }


        // _xmlsave
        // PUBLIC:  Save an IADimSelection to an IAXMLWriter

        internal void _xmlsave(IAXmlWriter _xmlw)
        {
            _xmlw._node("Dimension", "dimname", _xmlw._macro("dimension", Dimension.UniqueName));
            _xmlw._attr("CurrentH", "hiername", _xmlw._macro("hierarchy", UniqueName)); // the current hierarchy
            _xmlw._attr("Subtotal", "ison", _subtotal.ToString());
            _xmlw._attr("Subtotal", "name", _subtotalName);
            _xmlw._attr("Subtotal", "set", _subtotalAsSetString); // overriden expression
            _xmlw._attr("Hierarchize", "is", _hierarchize.ToString());
            _xmlw._attr("HierarchizePost", "is", _hierarchizepost.ToString());
            _xmlw._attr("MDXQuery", "isIncluded", isInQuery.ToString());
            // The member set and rules are written only for in-query selections; others save just
            // the header attributes.
            if (isInQuery)
            {
                if (_theMemberSet != null)
                {
                    _theMemberSet._xmlsave(_xmlw);
                }
                if ((_dimRules != null) && (_dimRules.Count > 0))
                {
                    _xmlw._node("DimRules");
                    _dimRules._xmlsave(_xmlw);
                    _xmlw._end();
                }
            }
            _xmlw._end(); // dimselection
        }

        // _xmlload
        // Read back in an IADimSelection from its XML representation
        // "Kernel Version 3"

        internal void _xmlload(IAXmlReader _xmlr, IAErrorBlock _errors)
        {
            string ison;
            string distinct;
            string hierarchize, hierarchizepost;
            string isinmdxquery;
            string currentH;

            _xmlr._match("CurrentH", "hiername", out currentH);
            if (currentH != null && currentH.Length > 0)
                Dimension.CurrentHierarchyName = currentH; // the current hierarchy
            _xmlr._match("Subtotal", "ison", out ison);
            // Convert.ToBoolean treats a null string as false, so a missing attribute loads as
            // off.
            _subtotal = Convert.ToBoolean(ison);
            _xmlr._match("Subtotal", "name", out _subtotalName);
            _xmlr._match("Subtotal", "set", out _subtotalAsSetString); // overriden expression
            if (IACommand.__XMLVN >= 3)
            {
                _xmlr._match("Hierarchize", "is", out hierarchize);
                _xmlr._match("HierarchizePost", "is", out hierarchizepost);
                _hierarchize = Convert.ToBoolean(hierarchize);
                _hierarchizepost = Convert.ToBoolean(hierarchizepost);
            }
            _xmlr._match("MDXQuery", "isIncluded", out isinmdxquery);
            isInQuery = Convert.ToBoolean(isinmdxquery);
            // Formats before version 5 have no meaningful in-query flag, so every loaded selection
            // is treated as in the query.
            if (IACommand.__XMLVN < 5) isInQuery = true;

            _theMemberSet = new IAMemberSet(this);
            int errorstart = 0;
            if (IACommand.__XMLVN < 3)
            {
                // Older formats stored several membersets per selection;
                // they are merged into a single memberset on load.
                if (_errors != null)
                    errorstart = _errors.Count;
                // Reads membersets until one fails to load; tuples and plain sets are merged into
                // the single member set, and their hierarchize flags are ORed together.
                for (;;)
                {
                    IAMemberSet _memberSetOrTuple = new IAMemberSet(this);
                    if (!_memberSetOrTuple._xmlload(_xmlr, _errors)) break;
                    if (_memberSetOrTuple.HasContent)
                    {
                        if (_memberSetOrTuple.Tuple)
                        {
                            _theMemberSet.Tuple = true;
                            _theMemberSet.Operation.AddTuple(_memberSetOrTuple);
                        }
                        else
                        {
                            _theMemberSet.Operation.AddMemberSet(_memberSetOrTuple);
                            _theMemberSet.Hierarchize |= _memberSetOrTuple.Hierarchize;
                            _theMemberSet.HierarchizePost |= _memberSetOrTuple.HierarchizePost;
                        }
                    }

                }
                // Any error added while loading members is summarised with one missing-member
                // error for this selection.
                if (_errors != null && _errors.Count > errorstart)
                {
                    _errors.Add(IAExceptionCodes.IA_DIM_ERR_MISSING_MEM_DIMSEL, this);
                }
            }
            else if (isInQuery)
            {
                // one distinct memberset to load.
                if (_errors != null)
                    errorstart = _errors.Count;
                _theMemberSet._xmlload(_xmlr, _errors);
                if (_errors != null && _errors.Count > errorstart)
                {
                    _errors.Add(IAExceptionCodes.IA_DIM_ERR_MISSING_MEM_DIMSEL, this);
                }

            }
            else
            {
                // Values for non-query selections are read only to consume the attributes; they
                // are not applied.
                _xmlr._match("Distinct", "is", out distinct);
                _xmlr._match("Hierarchize", "is", out hierarchize);
                _xmlr._match("HierarchizePost", "is", out hierarchizepost);
                _xmlr._match("Tuple", "is", out isinmdxquery);
                if (_xmlr._match("Members") && IACommand.__XMLVN < 5)
                {
                    _xmlr._skip("Members");
                }
            }
            if (IACommand.__XMLVN < 3)
            {
                // earlier versions only allowed one flag per set of membersets.
                _hierarchize = _theMemberSet.Hierarchize;
                _hierarchizepost = _theMemberSet.HierarchizePost;
            }

            if (_xmlr._match("DimRules"))
            {
                _dimRules = new IADimRules(this);
                _dimRules._xmlload(_xmlr, _errors);
            }
        }

        internal bool _postExecuteUpdate(bool forceIt)
        {
            string isLegal;
            // Returns false when an aggregate filter was in use and true otherwise; forceIt is not
            // consulted.
            if (WillAggregateFilter(out isLegal))
                return false;
            return true;
        }

        internal void _postExecuteFinish()
        {
            // NADA
        }

        // delegate_load method for the loading of memberset content on demand
        // Creates a new IAMember from the record and adds it to the MemberSet.
        internal void __delegate_load(object[] a)
        {
            MemberSet.Add(new IAMember(this, a));
        }

        public string FullHierarchyName
        {
            get
            {
                String s = Hierarchy.UniqueName;
                // Brackets are stripped and a single outer pair is added, e.g. [Time].[Fiscal]
                // becomes [Time.Fiscal].
                s = s.Replace("[", "");
                s = s.Replace("]", "");
                return "[" + s + "]";
            }
        }

        // Back to IARoot base class

        // Name
        //
        // Name returns the same as hierarchy name
        public override string Name
        {
            get { return Hierarchy.Name; }
            set
            {				// NADA
            }
        }

        // Unique Name
        //
        // Unique name returns the same as hierarchy unique name
        public override string UniqueName
        {
            get { return Hierarchy.UniqueName; }
            set
            {				// NADA
            }
        }

        // ShortName
        //
        // ShortName returns the same as hierarchy node short name

        public override string ShortName
        {
            get { return Hierarchy.ShortName; }
            set
            {				// NADA
            }
        }

        // Caption
        //
        // Caption returns the same as hierarchy caption
        public override string Caption
        {
            get { return Hierarchy.Caption; }
            set
            {				// NADA
            }
        }

        public override string Description
        {
            get { return Hierarchy.Description; }
            set
            {				// NADA
            }
        }

        internal override string myDimensionName
        {
            get { return Dimension.UniqueName; }
        }

        internal override object myDimension
        {
            get { return Dimension; }
        }

        //
        // Notify (the command that this (modified) object changed..
        // DimSelectionHasChanged
        //
        // This notifies the IADimSelections collection that a DimSelection (this) has
        // changed at a member level.  (the most common case) 
        // this could just as easily be a DimChanged if the dimension
        // was "this".  But we're not sure that we know that because this might be a backend "update"
        // meaning that someone changed an underlying member set element.
        // 
        public void DimSelectionHasChanged(IADimension aDimension, object hint)
        {
            ((IADimSelections)myDimSelections).DimSelectionHasChanged(aDimension, hint);
        }

        public List<IAIconMember> IconMembers
        {
            get
            {
                // The constructors that take a sender leave _iconmembers null, so it is created
                // here on first use.
                if (_iconmembers == null)
                    _iconmembers = new List<IAIconMember>();
                return _iconmembers;
            }
        }
    }
}
