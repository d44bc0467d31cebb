/*
 * Gives MDX-generating code one narrow object for reading a user command's axes, session named
 * sets, calc members, cube flags and result-grid settings. The sender passed to the constructor is
 * cast to IACommand and kept. Most members then either read a value from that command or pass an
 * IAEngineMDXGenerator on to the axis, axes collection or session collection that writes the MDX
 * text. Set, named set and calc member arguments arrive as Object and are cast to their concrete
 * types, so an argument of another type throws InvalidCastException. WithError and DidError keep
 * the last error text that callers report.
 */
using System;

using IAEngine;
using IAEngine.IAEngineMDX;
using IAEngine.IAEngineEnum;
using IAEngine.IAMetadata;
using IAEngine.IAUserSession;

// This class exists to de-couple access to the User Session Command's security and main
// operating methods from the World.  That is, by simplifying the access to the user
// session, we are in effect be creating a Service to the user commands data

namespace IAEngine.IAUserCommand
{
    public class IACommandDelegate : IARoot, IIACommandDelegate
    {
        /// <summary>
        /// The command that axis, session and result members read from; it stays null when the
        /// parameterless constructor is used, so only the sender constructor prepares those members
        /// for use.
        /// </summary>
        IACommand _theCommand;
        /// <summary>
        /// Holds the most recent non-null error passed to WithError; nothing in this class resets
        /// it to null.
        /// </summary>
        String _withError = null;

        public IACommandDelegate() { }

        public IACommandDelegate(IARoot sender)
            : base(sender)           
        {
            // The same sender goes to the base constructor and is cast here, so a sender that is
            // not an IACommand throws InvalidCastException during construction.
            _theCommand = (IACommand)sender; 
        }

        /// <summary>
        /// Returns true only when an error is given, so a caller can record and branch in one step.
        /// For example, WithError("bad") returns true and DidError reads "bad"; a later
        /// WithError(null) returns false and DidError still reads "bad".
        /// </summary>
        internal bool WithError(String _error)
        {
            if (_error != null)
                _withError = _error;
            return (_error != null);
        }

        internal String DidError
        {
            get { return _withError; }
        }

        //======================================================================
        // Samples from the User Session - Sets
        //======================================================================
        internal String SetExpression(Object aSet)
        {
            IAMemberSet mySet1 = (IAMemberSet)aSet;
            // Returns the expression text the set holds before any build, rather than asking the
            // set to generate MDX through a generator.
            return mySet1._PreBuild_MDXExpression; ;
        }
        

        //======================================================================
        // Samples from the User Session - Named Sets
        //======================================================================
        internal String NamedSetName(Object aNamedSet)
        {
            IANamedSet myNamedSet = (IANamedSet)aNamedSet;
            // Returns the unique name, which differs from CalcOnDimension's use of the plain Name.
            return myNamedSet.UniqueName;
        }
        internal String NamedSetScope(Object aNamedSet)
        {
            IANamedSet myNamedSet = (IANamedSet)aNamedSet;
            IAEngineEnum.IA_DDLScopeConstants s = myNamedSet.Scope;
            // NamedSetScope and CalcMemberScope share one mapping, so both write the same scope
            // keywords.
            return _scope_string(s);
        }
        /// <summary>
        /// Turns a scope constant into the keyword text GLOBAL, SESSION or USER.
        /// </summary>
        private String _scope_string(IAEngineEnum.IA_DDLScopeConstants aScope)
        {
            switch (aScope)
            {
                case IAEngineEnum.IA_DDLScopeConstants.IA_DDL_SCOPE_GLOBAL: 
                    return "GLOBAL";
                case IAEngineEnum.IA_DDLScopeConstants.IA_DDL_SCOPE_SESSION: 
                    return "SESSION";
                case IAEngineEnum.IA_DDLScopeConstants.IA_DDL_SCOPE_USER: 
                    return "USER";
                default:
                    // Any value besides the three listed also becomes SESSION, so a session-scope
                    // member and an unlisted value produce the same text.
                    return "SESSION";
            }
        }
        internal String NamedSetExpression(Object aNamedSet)
        {
            IANamedSet myNamedSet = (IANamedSet)aNamedSet;
            return myNamedSet.ExpressionString;            
        }

        //======================================================================
        // Samples from the User Session - Calc Members
        //======================================================================
        internal String CalcMemberScope(Object aCalcMember)
        {
            IACalcMember myCalcMember = (IACalcMember)aCalcMember;
            IAEngineEnum.IA_DDLScopeConstants s = myCalcMember.Scope;
            return _scope_string(s);
        }
        internal Int32 CalcMemberSolveOrder(Object aCalcMember)
        {
            IACalcMember myCalcMember = (IACalcMember)aCalcMember;
            // Passes the solve order through as stored, with no default or clamping here.
            return myCalcMember.SolveOrder;
        }
        internal String CalcMemberName(Object aCalcMember)
        {
            IACalcMember myCalcMember = (IACalcMember)aCalcMember;
            return myCalcMember.UniqueName;
        }
        internal String CalcOnDimension(Object aCalcMember)
        {
            IACalcMember myCalcMember = (IACalcMember)aCalcMember;
            // Gives the dimension's Name, not a unique name.
            return myCalcMember.Dimension.Name;
        }
        internal String CalcOnParentMember(Object aCalcMember)
        {
            IACalcMember myCalcMember = (IACalcMember)aCalcMember;
            IAMember parentMember = myCalcMember.Member;
            // A calc member without a parent member yields null rather than a name, so callers
            // must treat null as "no parent".
            if (parentMember == null)
                return null;
            return parentMember.Name;
        }
        internal String CalcMemberExpression(Object aCalcMember)
        {
            IACalcMember myCalcMember = (IACalcMember)aCalcMember;
            return myCalcMember.ExpressionString;
        }

        //======================================================================
        // Samples from the Cube
        //======================================================================
        internal String CubeName
        {
            // myCubeName and myCube are not declared in this class, so they come from the base
            // class; IsVirtualCube and CubeHasCustomRollups cast myCube to IACube on each read.
            get { return myCubeName; }
        }

        internal bool IsVirtualCube
        {
            get { return ((IACube)myCube).IsVirtualCube; }
        }

        internal bool CubeHasCustomRollups
        {
            get { return ((IACube)myCube).HasCustomRollup;  }
        }

        //======================================================================
        // Axes Subtotal Handling
        // These commands switches the knowledge of knowing about dimension 
        // members subtotal into generator code and extracter ( handling 
        // total rendering if any ) code.
        //======================================================================
        internal void Generate_SubtotalSpec_MDX(IAEngineMDXGenerator m)
        {
            // The axes collection as a whole writes the subtotal specification, not a single axis.
            _theCommand.Axes.Generate_SubtotalSpec_MDX(m);
        }
        internal bool Query_ThisAxis_Subtotal(IAAxisConstants aAxis, String aDimName)
        {
            // Looks up one axis by constant and asks whether subtotals apply to the named
            // dimension on it.
            IAAxis axis1 = _theCommand.Axes[aAxis];
            return axis1.Query_ThisAxis_Subtotal(aDimName);
        }

        //======================================================================
        // Extract Sets using the Delegation Pattern
        //======================================================================
        internal void Generate_Set_MDX(IAEngineMDXGenerator m, Object aSet)
        {
            IAMemberSet mySet1 = (IAMemberSet)aSet;
            mySet1.Generate_Set_MDX(m);
        }
        internal void Generate_SliceSet_MDX(IAEngineMDXGenerator m)
        {
            // Reads the filter axis, which supplies the slicer set.
            IAAxis axis1 = _theCommand.Axes[IAAxisConstants.AXIS_FILTER];
            axis1.Generate_SliceSet_MDX(m);
        }

        //======================================================================
        // Extract Axis as SET using the Delegation Pattern
        //======================================================================
        internal void Generate_Axis_SetClause_MDX(IAEngineMDXGenerator m, Int32 anIndex)
        {
            // The int index is cast straight to IAAxisConstants with no check here, so it must
            // match an axis the Axes indexer accepts; Generate_X_Join uses the same cast.
            IAAxis axis1 = _theCommand.Axes[(global::IAEngine.IAEngineEnum.IAAxisConstants)anIndex];
            axis1.Generate_Axis_SetClause_MDX(m);
        }

        internal void Generate_X_Join(IAEngineMDXGenerator m, Int32 anIndex)
        {
            IAAxis axis1 = _theCommand.Axes[(IAEngineEnum.IAAxisConstants)anIndex];
            axis1.Generate_X_Join(m);
        }

        //======================================================================
        // Query Axes Join Functions 
        //======================================================================
        internal bool Query_NonEmpty(IAAxisConstants aAxis)
        {
            return _theCommand.Axes[aAxis].NonEmpty;
        }
        internal bool Query_NonEmptyCrossJoin(IAAxisConstants aAxis)
        {
            return _theCommand.Axes[aAxis].NonEmptyCrossJoin;
        }
        internal bool Query_CanResolveCalcs()
        {
            // Query_CanResolveCalcs and Query_DoesCalcDepend consider all axes together, while the
            // other Query_ members below take one axis.
            return _theCommand.Axes.Query_CanResolveCalcs();
        }
        internal bool Query_DoesCalcDepend()
        {
            return _theCommand.Axes.Query_DoesCalcDepend();
        }
        internal bool Query_IsTupleCollection(IAAxisConstants aAxis)
        {
            return _theCommand.Axes[aAxis].Query_IsTupleCollection();
        }
        internal int Query_MultipleDimensions(IAAxisConstants aAxis)
        {
            return _theCommand.Axes[aAxis].Query_MultipleDimensions();
        }
        internal bool Query_DimensionsHaveCalcs(IAAxisConstants aAxis)
        {
            return _theCommand.Axes[aAxis].Query_DimensionsHaveCalcs();
        }
        internal bool Query_FilterDimHaveAggregates()
        {
            IAAxis axis1 = _theCommand.Axes[IAAxisConstants.AXIS_FILTER];
            // Scans the filter axis's dimension selections and returns true at the first one with
            // an aggregate. An empty filter axis returns false.
            foreach (IADimSelection dimSelection1 in axis1.DimSelections)
            {
                if (dimSelection1.HasAggregateInFilter())
                    return true;
            }
            return false;
        }

        internal bool Query_DimensionsHaveOps(IAAxisConstants aAxis)
        {
            return _theCommand.Axes[aAxis].Query_DimensionsHaveOps();
        }

        internal void Generate_CalcDependsSet_MDX(IAEngineMDXGenerator m)
        {
            // Writes the set that calculations depend on, using all axes.
            _theCommand.Axes.Generate_CalcDependsSet_MDX(m);
        }

        internal void Generate_AsTuples_MDX(IAEngineMDXGenerator m, IAAxisConstants aAxis)
        {
            IAAxis axis = _theCommand.Axes[aAxis];
            axis.Generate_AsTuples_MDX(m);
        }

        internal void Generate_OtherAxesTuples_MDX(IAEngineMDXGenerator m, IAAxisConstants aAxis)
        {
            // The given axis is passed on so the axes collection can write tuples for the other
            // axes.
            _theCommand.Axes.Generate_OtherAxesTuples_MDX(m, aAxis);
        }

        internal void Generate_AggregateFilter_MDX(IAEngineMDXGenerator m)
        {
            IAAxis axis1 = _theCommand.Axes[IAAxisConstants.AXIS_FILTER];
            axis1.Generate_AggregateFilter_MDX(m);
        }

        internal void Generate_SessionNamedSets_MDX(IAEngineMDXGenerator m)
        {
            // Named sets come from the command's session, not from its axes, so they cover the
            // whole session.
            _theCommand.Session.NamedSets.Generate_SessionNamedSets_MDX(m);
        }

        internal bool IsPageCounting()
        {
            return _theCommand.IsPageCounting();
        }

        internal bool AxisSubset(int anIndex)
        {
            // Asks the command whether the axis, given as an int cast to an axis constant, is
            // limited to a subset.
            return _theCommand.Subset((IAAxisConstants)anIndex);
        }

        internal void AxisSubset(int anIndex, out int at, out int len)
        {
            // This overload returns the subset's start through at and its size through len; both
            // are set by the command.
            _theCommand.Subset((IAAxisConstants)anIndex, out at, out len);
        }

        internal String Query_AxisDimension_CalcName(IAAxisConstants aAxis)
        {
            IAAxis axis1 = _theCommand.Axes[aAxis];
            return axis1.Query_AxisDimension_CalcName();
        }

        internal IADimSelections Query_AxisDimensions(IAAxisConstants aAxis)
        {
            IAAxis axis1 = _theCommand.Axes[aAxis];
            // Returns the axis's live selection collection itself, not a copy made here.
            return axis1.DimSelections;
        }

        internal void Generate_SlicerSet_MDX(IAEngineMDXGenerator m)
        {
            IAAxis axis1 = _theCommand.Axes[IAAxisConstants.AXIS_FILTER];
            // Calls the same axis method as Generate_SliceSet_MDX, so the two produce the same
            // output.
            axis1.Generate_SliceSet_MDX(m);
        }

        internal void Generate_SessionCalcs_MDX(IAEngineMDXGenerator m)
        {
            // Session calculated members are written from the session collection, just as the
            // session named sets are.
            _theCommand.Session.CalcMembers.Generate_SessionCalcs_MDX(m);
        }

        internal int DrillMaxRows()
        {
            // The drill and update members that follow all read settings from the result grid of
            // the command's result.
            IAResultGrid myGrid = _theCommand.Result.ResultGrid;
            return myGrid.DrillMaxRows;
        }

        internal int FirstRowSet()
        {
            IAResultGrid myGrid = _theCommand.Result.ResultGrid;
            return myGrid.FirstRowSet;
        }

        internal String DrillSpec(int anIndex)
        {
            IAResultGrid myGrid = _theCommand.Result.ResultGrid;
            // Returns the drill set name the grid stores at that index.
            return myGrid.DrillSetName(anIndex);
        }

        internal String UpdateValue()
        {
            IAResultGrid myGrid = _theCommand.Result.ResultGrid;
            return myGrid.UpdateValue;
        }

        internal Object UpdateTuple()
        {
            IAResultGrid myGrid = _theCommand.Result.ResultGrid;
            // The update tuple is returned as Object, and its type is left to the caller.
            return myGrid.UpdateTuple;
        }

        internal void UpdateAlloc(out String anAlloc, out String anExpr)
        {
            IAResultGrid myGrid = _theCommand.Result.ResultGrid;
            // Allocation is boxed to Object and turned into text through ToString, and the
            // allocation expression comes back through the second out parameter.
            anAlloc = ((Object)myGrid.Allocation).ToString();
            anExpr = myGrid.AllocationExpression;
        }
    }
}
