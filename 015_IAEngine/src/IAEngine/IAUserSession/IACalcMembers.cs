/*
 * Holds a session's calculated members, loads them from the server on construction and keeps them
 * sorted by name. Loaded rows arrive through callbacks that turn each row into an IACalcMember and
 * skip duplicate unique names. Adding and dropping members notify the session through
 * CalcMembersUpdated. Generate_SessionCalcs_MDX writes each session-scope member as a MEMBER
 * clause for the query generator.
 */
using System;
using System.Runtime.InteropServices;

using IAEngine;
using IAEngine.IAEngineEnum;
using IAEngine.IAEngineMDX;

namespace IAEngine.IAUserSession
{
    //**************************************************************************************************
    [ClassInterface(ClassInterfaceType.AutoDual),
    ComVisible(true)]
    public class IACalcMembers : IARootCollection, IIACalcMembers 
    //**************************************************************************************************
    { // e.g. calculated members
        /// <summary>
        /// Loads nothing and has no owner.
        /// </summary>
        public IACalcMembers()
            : base(null)
        {
        }

        /// <summary>
        /// With the UseSchemaMDX option on, members are fetched dimension by dimension, and any
        /// dimension whose call returns -1 is fetched again hierarchy by hierarchy. Otherwise a
        /// single schema call loads them all. Either way rows come in through the load callbacks,
        /// and the list is sorted alphabetically at the end.
        /// </summary>
        public IACalcMembers(IARoot sender)
            : base(sender) 
        {
            if (IAServiceCore.IAService.IsOptOption("UseSchemaMDX"))
            {
                foreach (IADimension aDim in (IADimensions)this.myDimensions)
                {
                    if (IABaseMembers.GetCalcMembers((IABaseSession)baseSession, aDim.UniqueName, null, (IABase.LoadDelegate)__delegate_load) == -1)
                    {
                        IAHierarchies aHs = aDim.Hierarchies;
                        foreach (IAHierarchy aH in aHs)
                        {
                            IABaseMembers.GetCalcMembers((IABaseSession)baseSession, aDim.UniqueName, aH.UniqueName, (IABase.LoadDelegate)__delegate_load);
                        }
                    }
                }
            }
            else
            {
                IABaseMembers.GetCalcMembersBySchema((IABaseSession)baseSession, (IABase.LoadDelegate)__delegate_schema_load);
            }
            
            base.AlphaSort();
        }
        /// <summary>
        /// Skips a row whose unique name is already present, so the first row loaded wins.
        /// </summary>
        internal void __delegate_load(object[] a)
        {
            IACalcMember i = new IACalcMember(this, a);
            if (this[i.UniqueName] == null) this.Add(i);
        }
        internal void __delegate_schema_load(object[] a)
        {
            // Column 12 of the schema row is passed on as an extra string; Convert.ToString gives
            // an empty string for null.
            IACalcMember i = new IACalcMember(this, a, Convert.ToString(a[12]));
            if (this[i.UniqueName] == null) this.Add(i);
        }
        /// <summary>
        /// Looks the caption up in the hierarchy. Only when it is found is a member built from that
        /// row, given the supplied settings, added and announced to the session; otherwise the
        /// method returns null and nothing changes. Unlike the load callbacks, it does not check
        /// for an existing member with the same unique name.
        /// </summary>
        public IACalcMember FindCalcMemberAndAddToDim(IAHierarchy aHier,
            IAMember aParentMember, string aCaption, string anExpression, string aFormatString,
            Int32 aSolveOrder, IA_DDLScopeConstants aScope, bool isVisible, string aReservedID)
        {
            object[] anObjectArray = null;
            IACalcMember aCalcMember = null;
            bool rc = IABaseMember._FindMemberByName((IABaseSession)baseSession, aHier.Dimension.Name, aHier.Name, null, aCaption, out anObjectArray);
            if (rc)
            {
                aCalcMember = new IACalcMember(this, anObjectArray);
                aCalcMember.Dimension = aHier.Dimension;
                aCalcMember.Hierarchy = aHier;
                aCalcMember.Member = aParentMember;
                aCalcMember.ExpressionString = anExpression;
                aCalcMember.FormatString = aFormatString;
                aCalcMember.SolveOrder = aSolveOrder;
                aCalcMember.Scope = aScope;
                aCalcMember.PersistenceID = aReservedID;
                this.Add(aCalcMember);
                ((IASession)mySession).CalcMembersUpdated();
            }
            return aCalcMember;
        }

        public IACalcMember CreateCalcMemberFromString(
            IADimension aDimension, IAMember aParentMember, string aCaption,
            string anExpression, string aFormatString, Int32 aSolveOrder,
            IA_DDLScopeConstants aScope, bool isVisible, string aReservedID, object aHint)
        {
            // Uses the dimension's default hierarchy.
            return CreateCalcMemberFromString(aDimension.DefaultHierarchy, aParentMember, aCaption, anExpression, aFormatString,
                aSolveOrder, aScope, isVisible, aReservedID, aHint);
        }
        /// <summary>
        /// Builds the member locally and lets Make decide whether it is valid; only then is it
        /// added. The session is notified either way, and null is returned when Make fails.
        /// </summary>
        public IACalcMember CreateCalcMemberFromString(IAHierarchy aHierarchy,
            IAMember aParentMember, string aCaption,
            string anExpression, string aFormatString, Int32 aSolveOrder,
            IA_DDLScopeConstants aScope, bool isVisible, string aReservedID, object aHint = null)
        {
            IACalcMember aCalcMember = new IACalcMember(this, aReservedID);
            aCalcMember.Caption = aCaption;
            aCalcMember.Hierarchy = aHierarchy;
            aCalcMember.Dimension = aHierarchy.Dimension;
            aCalcMember.Member = aParentMember;
            aCalcMember.ExpressionString = anExpression;
            aCalcMember.FormatString = aFormatString;
            aCalcMember.SolveOrder = aSolveOrder;
            aCalcMember.Scope = aScope;
            aCalcMember.PersistenceID = aReservedID;
            bool rz = false;
            if (rz = aCalcMember.Make())
            {
                this.Add(aCalcMember);
            }
            ((IASession)mySession).CalcMembersUpdated();
            return (rz ? aCalcMember : null);
        }
        /// <summary>
        /// Linear search that returns the first member IsNamed accepts, or null.
        /// </summary>
        internal IACalcMember FindCalcMemberByName(string aName)
        {
            foreach (IACalcMember aCalcMember in this)
            {
                if (aCalcMember.IsNamed(aName)) return (aCalcMember);
            }
            return (null);
        }
        /// <summary>
        /// Compares each member's DimensionName with the dimension's unique name, so the stored
        /// name must be in unique-name form to match.
        /// </summary>
        internal bool DimensionHasCalculatedMember(IADimension aDimension)
        {
            foreach (IACalcMember aCalcMember in this)
            {
                if (aCalcMember.DimensionName == aDimension.UniqueName) return (true);
            }
            return (false);
        }
        /// <summary>
        /// Passes each member whose dimension name equals aDimName exactly to the callback, in list
        /// order.
        /// </summary>
        internal void LoadForDimension(string aDimName, IABase.LoadDelegateObject byMethod)
        {
            foreach (IACalcMember aCalcMember in this)
            {
                if (aCalcMember.DimensionName == aDimName) // quicker
                {
                    byMethod(aCalcMember);
                }
            }
        }
        internal void LoadForHierarchy(string aHierName, IABase.LoadDelegateObject byMethod)
        {
            foreach (IACalcMember aCalcMember in this)
            {
                if (aCalcMember.HierarchyName == aHierName) // quicker
                {
                    byMethod(aCalcMember);
                }
            }
        }
        /// <summary>
        /// Lets the member drop itself first, notifies the session, then removes the member from
        /// the list and sorts the list again.
        /// </summary>
        public void DropCalcMember(IACalcMember aCalcMember, object aHint)
        {
            aCalcMember.DropSelf();
            ((IASession)mySession).CalcMembersUpdated();
            base.RemoveThis(aCalcMember);
            AlphaSort();
        }
        // MDX
        internal void Generate_SessionCalcs_MDX(IAEngineMDXGenerator m)
        {
            // Writes only session-scope members, each as a MEMBER clause made of its name form,
            // AS, the quoted expression, and SOLVE_ORDER= with its solve order.
            foreach (IACalcMember aCalcMember in this)
            {
                if (aCalcMember.Scope == IA_DDLScopeConstants.IA_DDL_SCOPE_SESSION)
                {
                    if (m.M._clause_start("MEMBER"))
                    {
                        String[] s = { aCalcMember.DimensionName, aCalcMember.MemberName, aCalcMember.ShortName, null };
                        // An empty member name becomes null, so the name form treats that part as
                        // absent.
                        s[1] = ((s[1] == null) || (s[1] == String.Empty) ? null : s[1]);
                        m.M._emit_string(m.M.MDX_Semantic_NameForm(s));
                        m.M._emit_string(" AS ");
                        m.M._emit_qstring(m.M.MDX_Semantic_Quote(aCalcMember.ExpressionString));
                        m.M._emit_string(", SOLVE_ORDER=");
                        m.M._emit_int(aCalcMember.SolveOrder);
                    };
                    m.M._clause_end();
                }
            }
        }
        /// <summary>
        /// Looks up by any key _get_this accepts and casts the result to IACalcMember; the load
        /// callbacks rely on it returning null for an unknown unique name.
        /// </summary>
        public IACalcMember this[object index]
        {
            get
            {
                return (IACalcMember)_get_this(index);
            }
        }
    }
}
