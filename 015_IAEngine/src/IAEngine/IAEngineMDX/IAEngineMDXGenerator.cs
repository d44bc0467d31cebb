/*
 * Builds MDX statement text for a cube query engine by walking the statement grammar piece by
 * piece and writing every token through the IA_MDXBuild builder `m`. It covers SELECT, WITH, FROM,
 * WHERE, CELL PROPERTIES, CREATE/DROP of sets and members, UPDATE CUBE and DRILLTHROUGH. Facts
 * about the query come from the caller delegate, and set expressions, tuples and axis contents are
 * produced by calling back into the caller, which writes through this same generator. One axis
 * cursor, MDX_Callers_Axis_spec_index, is shared by every method; it is saved, reset and restored
 * around passes so the WITH pass and the axis list both see columns, then rows. Rule flags set by
 * __set_X_rules per axis choose the cross-join form, and two axis bitmasks carry named-set needs
 * from the WITH clause into the axis expressions.
 */
using System;

namespace IAEngine.IAEngineMDX
{
    public class IAEngineMDXGenerator
    {
        internal static global::IAEngine.IAEngineRx.IAEnclCurlRx _IAEnclCurlRx = new global::IAEngine.IAEngineRx.IAEnclCurlRx();
        internal static global::IAEngine.IAEngineRx.IAEnclBrktRx _IAEnclBrktRx = new global::IAEngine.IAEngineRx.IAEnclBrktRx();



        /// <summary>
        /// Axis order walked by the cursor. Index 0 is the filter axis, 1 columns, 2 rows, and
        /// NO_AXIS at index 3 is the sentinel that makes MDX_Caller_Axis_spec return false. Because
        /// that method increments before reading, a pass starting from 0 visits columns and rows
        /// only.
        /// </summary>
        private static global::IAEngine.IAEngineEnum.IAAxisConstants[] OnAxis =
           new global::IAEngine.IAEngineEnum.IAAxisConstants[] { 
             global::IAEngine.IAEngineEnum.IAAxisConstants.AXIS_FILTER
             , global::IAEngine.IAEngineEnum.IAAxisConstants.AXIS_COLUMNS
             , global::IAEngine.IAEngineEnum.IAAxisConstants.AXIS_ROWS
             , global::IAEngine.IAEngineEnum.IAAxisConstants.NO_AXIS,
           };

        /// <summary>
        /// Source of all query facts and the target of every Generate_* callback; callbacks receive
        /// this generator so nested output lands in the same builder.
        /// </summary>
        private IAUserCommand.IACommandDelegate caller;

        /// <summary>
        /// Builder that collects the emitted text. Clause starts and ends on it must stay balanced
        /// across all the methods, including code the caller runs during callbacks.
        /// </summary>
        IA_MDXBuild m;

        /// <summary>
        /// Per-axis cross-join choices. __set_X_rules clears and recomputes them for the current
        /// axis, and MDX_CrossJoin and the axis emitters read them. They describe only the axis
        /// most recently passed to __set_X_rules.
        /// </summary>
        private bool __X_useNECJ;
        private bool __X_useUNECJ;
        private bool __X_useSUMJOIN;
        private bool __X_useNEX;
        private bool __X_useFILTER;
        private bool __X_useSUBSET;
        private bool __X_SUPPRESS;
        private bool __X_useXJ;
        /// <summary>
        /// Bitmask of axes whose contents need a [__y_AXIS__] set and a COUNT-based calculated
        /// member in the WITH clause. Unlike the bool flags, it accumulates across axes and is
        /// zeroed only at the start of MDX_SUMJoin_spec.
        /// </summary>
        private global::IAEngine.IAEngineEnum.IAAxisConstants __X_usingSUM;
        /// <summary>
        /// Bitmask of axes that need a [__x_AXIS__] named set in the WITH clause. It accumulates
        /// like __X_usingSUM and is tested with ThisAxis or OtherAxis by the join emitters.
        /// </summary>
        private global::IAEngine.IAEngineEnum.IAAxisConstants __X_usingSET;
        /// <summary>
        /// Number of dimensions on the current axis, as reported by the caller. MDX_NEXJoin opens
        /// this many Crossjoin clauses.
        /// </summary>
        private int __X_dims;

        /// <summary>
        /// Each generator owns a fresh builder, so the text of one statement stays separate from
        /// other generator instances.
        /// </summary>
        public IAEngineMDXGenerator(IAUserCommand.IACommandDelegate aCaller)
        {
            caller = aCaller;
            m = new IA_MDXBuild();
        }

        internal IA_MDXBuild M
        {
            get { return m; }
        }

        /// <summary>
        /// Emits CREATE &lt;scope&gt; SET &lt;cube&gt;.&lt;name&gt; AS '&lt;expr&gt;'. The scope
        /// and name come from the caller for the given sender object. Always returns true, even
        /// when the builder declines the CREATE clause.
        /// </summary>
        internal bool MDX_NamedSet_create(object sender, object aSet)
        {
            if (m._clause_start("CREATE"))
            {

                string SetScope = this.MDX_Caller_SetScope(sender);
                m._emit_string(SetScope);
                m._emit_string(" SET ");

                string setName = this.MDX_Caller_NamedSet(sender);

                m._emit_string(m.MDX_Semantic_NameForm(caller.CubeName, setName));

                // With no member set object, the caller supplies the finished expression text,
                // which is quoted before emitting. Otherwise the member set writes its own MDX
                // through this generator between the quote-clause markers.
                if (aSet == null)
                {
                    string setExpr = this.MDX_Caller_NamedSetExpression(sender);
                    if (m._clause_start("AS", "'", "'"))
                    {
                        m._emit_string(m.MDX_Semantic_Quote(setExpr));
                        m._clause_end();
                    }
                }
                else
                {
                    if (m._clause_start("AS", "'", "'"))
                    {
                        // The quote-clause markers bracket text that the member set generates, so
                        // MDX_Semantic_Quote can act on output that is not available here as one
                        // string.
                        m.MDX_Semantic_Quote_Clause_start();
                        ((IAUserSession.IAMemberSet)aSet).Generate_Set_MDX(this);
                        m.MDX_Semantic_Quote_Clause_end();
                        m._clause_end();
                    }
                }
                m._clause_end();
            }

            return true;
        }
        /// <summary>
        /// Emits DROP SESSION SET with the set name qualified by the cube name, the session-scoped
        /// counterpart of MDX_NamedSet_delete.
        /// </summary>
        internal bool MDX_SessionNamedSet_delete(object sender)
        {
            if (m._clause_start("DROP SESSION SET"))
            {
                string setName = this.MDX_Caller_NamedSet(sender);

                m._emit_string(m.MDX_Semantic_NameForm(caller.CubeName, setName));

                m._clause_end();
            }
            return true;
        }
        /// <summary>
        /// Emits ALTER CUBE &lt;cube&gt; DROP SET &lt;name&gt;. The cube and the set name are
        /// formed separately, unlike the session form, which joins them into one qualified name.
        /// </summary>
        internal bool MDX_NamedSet_delete(object sender)
        {
            if (m._clause_start("ALTER CUBE"))
            {
                m._emit_string(m.MDX_Semantic_NameForm(caller.CubeName));
                m._emit_string(" DROP SET ");
                string setName = this.MDX_Caller_NamedSet(sender);
                m._emit_string(m.MDX_Semantic_NameForm(setName));
                m._clause_end();
            }
            return true;
        }
        /// <summary>
        /// Emits CREATE &lt;scope&gt; MEMBER &lt;cube&gt;.&lt;member&gt; AS
        /// '&lt;expr&gt;',SOLVE_ORDER=&lt;n&gt;. All parts are fetched from the caller for the
        /// sender object.
        /// </summary>
        internal bool MDX_CalcMember_create(object sender)
        {
            if (m._clause_start("CREATE"))
            {
                string CalcScope = this.MDX_Caller_CalcScope(sender);
                m._emit_string(CalcScope);
                m._emit_string(" MEMBER ");

                string CalcMember = this.MDX_Caller_CalcMember(sender);

                m._emit_string(m.MDX_Semantic_NameForm(caller.CubeName, CalcMember));
                string CalcExpr = this.MDX_Caller_CalcMemberExpression(sender);

                if (m._clause_start("AS", "'", "'"))
                {
                    m._emit_string(m.MDX_Semantic_Quote(CalcExpr));
                    m._clause_end();
                }

                // The solve order follows the closed AS clause, so the quoted expression ends
                // before the comma.
                m._emit_string(",SOLVE_ORDER=");
                m._emit_int(this.MDX_Caller_CalcSolveOrder(sender));
                m._clause_end();

            }

            return true;
        }
        internal bool MDX_SessionCalcMember_delete(object sender)
        {
            if (m._clause_start("DROP SESSION MEMBER"))
            {
                string CalcMember = this.MDX_Caller_CalcMember(sender);

                m._emit_string(m.MDX_Semantic_NameForm(caller.CubeName, CalcMember));

                m._clause_end();
            }
            return true;
        }
        internal bool MDX_CalcMember_delete(object sender)
        {
            if (m._clause_start("ALTER CUBE"))
            {
                m._emit_string(m.MDX_Semantic_NameForm(caller.CubeName));
                m._emit_string(" DROP MEMBER ");
                string CalcMember = this.MDX_Caller_CalcMember(sender);

                m._emit_string(m.MDX_Semantic_NameForm(CalcMember));
                m._clause_end();


            }
            return true;
        }

        /// <summary>
        /// Emits UPDATE CUBE &lt;cube&gt; SET &lt;tuple&gt; = &lt;value&gt; USE_&lt;alloc&gt; [BY
        /// &lt;expr&gt;]. The tuple object from the caller is cast to IAUserSession.IAMemberSet and
        /// writes itself through this generator.
        /// </summary>
        internal bool MDX_SetCellValue()
        {

            if (m._clause_start("UPDATE CUBE"))
            {
                this.MDX_Cube_spec();
                if (
                  m._clause_start("SET"))
                {

                    object pSelections = this.MDX_Caller_Update_Tuple();
                    ((IAUserSession.IAMemberSet)pSelections).Generate_Tuple_MDX(this);
                    m._clause_end();
                }
                if (
                  m._clause_start("="))
                {

                    string pUpdateValue = this.MDX_Caller_Update_Value();
                    m._emit_string(pUpdateValue);
                    m._clause_end();
                }

                // A clause with no keyword groups the allocation text so the builder can separate
                // it from the preceding value.
                if (
                  m._clause_start(null))
                {
                    string pAlloc;
                    string pAllocOn;
                    this.MDX_Caller_Update_Alloc(out pAlloc, out pAllocOn);
                    m._emit_string("USE_" + pAlloc);
                    // BY is added only for a non-null, non-empty allocation expression. For
                    // example, an alloc of "EQUAL_ALLOCATION" with an empty expression gives just
                    // USE_EQUAL_ALLOCATION.
                    if ((!(pAllocOn == null)) && (pAllocOn.Length > 0))
                    {
                        m._emit_string(" BY " + pAllocOn);
                    }
                    m._clause_end();
                }

                m._clause_end();

            }
            return true;
        }

        /// <summary>
        /// Emits DRILLTHROUGH [MAXROWS n] [FIRSTROWSET n] SELECT ... FROM cube WHERE (tuple
        /// members). The final _clause_end(true) runs even when the DRILLTHROUGH clause is not
        /// started.
        /// </summary>
        internal bool MDX_Drill_Through()
        {
            if (m._clause_start("DRILLTHROUGH"))
            {
                //DRILLTHROUGH {[MAXROWS n] [FIRSTROWSET n] }
                //SELECT MDX_expr
                //FROM cube_spec
                //[WHERE  Set_of_members] |
                //[WHERE  Tuple_of_members]
                //[RETURN [Set_of_Columns ] ]
                if (m._clause_start("MAXROWS"))
                {
                    int count;
                    this.MDX_Caller_Drill_Maxrows(out count);
                    // The MAXROWS keyword clause is still started and ended when the count is zero
                    // or negative; only the number is left out.
                    if (count > 0)
                    {
                        m._emit_int(count);
                    }
                    m._clause_end();
                }
                if (m._clause_start("FIRSTROWSET"))
                {
                    int firstrow;
                    this.MDX_Caller_Drill_Firstrow(out firstrow);
                    if (firstrow > 0)
                    {
                        m._emit_int(firstrow);
                    }
                    m._clause_end();
                }
                if (m._clause_start("SELECT"))
                {
                    // SELECT is opened and closed at once with nothing inside, so only the keyword
                    // is written.
                    m._clause_end(true);
                }
                this.MDX_From_clause();
                this.MDX_Where_Drill_spec();
            }
            m._clause_end(true);
            return true;
        }

        /// <summary>
        /// The three statement kinds are tried in order with short-circuit OR. MDX_Select_stmt
        /// always returns true, so the create and drop branches are not evaluated.
        /// </summary>
        internal bool MDX_statement()
        {
            //can have at most one of select_stmts, create formula stmt or drop formula stmt.
            return (this.MDX_Select_stmt() ||
            this.MDX_Create_Formula_stmt() ||
            this.MDX_Drop_formula_stmt());
        }
        /// <summary>
        /// Clause order here fixes the output order: WITH definitions come before SELECT so the
        /// axis expressions can name the [__x_ and [__y_ sets they define. The closing
        /// _clause_end(true) runs whether or not the outer clause started, and the method always
        /// returns true.
        /// </summary>
        internal bool MDX_Select_stmt()
        {
            //SELECT
            //[ WITH { MDX_formula_spec } ]
            //MDX_Axis_spec_list
            //[ FROM [ Cube_spec ] ]
            //[ WHERE [ MDX_Where_spec ] ]
            //[ CELL PROPERTIES MDX_Cell_prop_list ]

            if (m._clause_start())
            {

                this.MDX_Formula_spec();
                if (m._clause_start("SELECT"))
                {
                    this.MDX_Axis_spec_list();
                    m._clause_end("SELECT");
                }
                this.MDX_From_clause();
                this.MDX_Where_spec();
                this.MDX_Cell_props();
            }
            // Closes the unnamed outer clause opened at the top of this method.
            m._clause_end(true);
            return true;
        }
        /// <summary>
        /// The loop repeats while a formula spec reports that it emitted something. Every branch of
        /// MDX_Single_formula_spec returns false, so the body runs once and each formula generator
        /// is called exactly once per WITH clause.
        /// </summary>
        internal void MDX_Formula_spec()
        {
            //    WITH { MDX_formula_spec }+

            if (m._clause_start("WITH"))
            {
                while (this.MDX_Single_formula_spec())
                {
                }
                m._clause_end("WITH");
            }
        }
        /// <summary>
        /// Short-circuit OR fixes the order: aggregate filter, SUM-join sets, subtotals, session
        /// calculated members, then session named sets. Each returns false after emitting, so all
        /// five run in sequence.
        /// </summary>
        internal bool MDX_Single_formula_spec()
        {
            //  Member_spec | Set_spec | Aggregate_Filter | SUMJoin_spec | Subtotal_spec
            return (this.MDX_Aggregate_Filter() || this.MDX_SUMJoin_spec() || this.MDX_Subtotal_spec() || this.MDX_Member_spec() || this.MDX_Set_spec());
        }
        /// <summary>
        /// Session calculated members are written by the caller; returning false lets the next
        /// formula spec run.
        /// </summary>
        internal bool MDX_Member_spec()
        {
            caller.Generate_SessionCalcs_MDX(this);
            return false;
        }
        internal bool MDX_Set_spec()
        {
            caller.Generate_SessionNamedSets_MDX(this);
            return false;
        }
        internal bool MDX_Subtotal_spec()
        {
            caller.Generate_SubtotalSpec_MDX(this);
            return false;
        }
        /// <summary>
        /// Emits WITH-clause definitions that the axis joins depend on. The first pass runs
        /// __set_X_rules on every axis to accumulate the __X_usingSET and __X_usingSUM masks. The
        /// second pass writes the sets those masks ask for. The axis cursor is saved first and
        /// restored at the end, so MDX_Axis_spec_list starts from the same position afterwards.
        /// </summary>
        internal bool MDX_SUMJoin_spec()
        {
            object[] axis_spec_count = this.MDX_Caller_Stack_state();
            this.MDX_Caller_New_state();

            // The masks are cleared only here, so a second statement from the same instance does
            // not inherit sets from the previous one.
            this.__X_usingSUM = 0;
            this.__X_usingSET = 0;

            while ((this.MDX_Caller_Axis_spec()))
            {
                this.__set_X_rules();
            }

            // Rewinds the cursor so the emitting pass walks the same axes as the rules pass. The
            // rule flags left over are those of the last axis, but this pass reads only the masks.
            this.MDX_Caller_New_state();

            while ((this.MDX_Caller_Axis_spec())) // loop through axis selections
            {
                // An axis in __X_usingSET gets SET [__x_AXIS__] AS '{...}', where AXIS is the enum
                // name. For example, for columns the name is [__x_AXIS_COLUMNS__]. The contents
                // are the axis tuples when the caller reports a tuple collection, and the caller's
                // cross join of the axis dimensions otherwise.
                if ((this.__X_usingSET & ThisAxis) != 0)
                {
                    m._clause_start(" SET ");

                    string setname = "[__x_" + ThisAxis.ToString() + "__]";
                    m._emit_string(setname);

                    m._emit_string(" AS ");
                    if (m._clause_start(null, "'{", "}'"))
                    {
                        m.MDX_Semantic_Quote_Clause_start();

                        if (caller.Query_IsTupleCollection(ThisAxis))
                        {
                            this.Generate_Axis_SetClause_MDX();
                        }
                        else
                        {
                            this.MDX_CrossJoin_Function();
                        }
                        m.MDX_Semantic_Quote_Clause_end();
                        m._clause_end();
                    }
                    m._clause_end();
                }
                // An axis in __X_usingSUM gets the same set under a [__y_ name, plus, when the
                // caller names a calculated dimension for it, a member that is 1 when the set has
                // any non-empty tuple and NULL otherwise. MDX_SUMJoin and NEXJDIM filter on that
                // member with NOT ISEMPTY.
                if ((this.__X_usingSUM & ThisAxis) != 0)
                {
                    m._clause_start(" SET ");
                    string setname = "[__y_" + ThisAxis.ToString() + "__]";
                    m._emit_string(setname);
                    m._emit_string(" AS ");
                    if (m._clause_start(null, "'{", "}'"))
                    {
                        m.MDX_Semantic_Quote_Clause_start();

                        if (caller.Query_IsTupleCollection(ThisAxis))
                        {
                            this.Generate_Axis_SetClause_MDX();
                        }
                        else
                        {
                            this.MDX_CrossJoin_Function();
                        }
                        m.MDX_Semantic_Quote_Clause_end();
                        m._clause_end();
                    }
                    m._clause_end();

                    string set_dim_name = caller.Query_AxisDimension_CalcName(ThisAxis);
                    if (set_dim_name != null)
                    {
                        m._clause_start(" MEMBER ");
                        m._emit_string(m.MDX_Semantic_NameForm(set_dim_name, setname));
                        m._emit_string(" AS ");
                        // Builds IIF(COUNT(<set>, EXCLUDEEMPTY)>0, 1, NULL) by using
                        // comma-separated clauses; each _list_item separates or ends one argument.
                        if (m._clause_start(null, "'IIF(", ")'", ","))
                        {
                            if (m._clause_start("COUNT", "(", ")", ","))
                            {
                                m._emit_string(m.MDX_Semantic_Quote(setname));
                                m._list_item();
                                m._emit_string("EXCLUDEEMPTY");
                                m._list_item();
                                m._clause_end();
                            }
                            m._emit_string(">0");
                            m._list_item();
                            m._emit_string("1");
                            m._list_item();
                            m._emit_string("NULL");
                            m._list_item();
                            m._clause_end();
                        }
                        m._clause_end();
                    }
                }
            }

            // Restores the cursor saved at entry. Returning false keeps the formula-spec chain
            // going.
            this.MDX_Caller_Pop_state(axis_spec_count);
            return false;
        }

        internal bool MDX_Aggregate_Filter()
        {
            caller.Generate_AggregateFilter_MDX(this);
            return false;
        }
        /// <summary>
        /// Emits the comma-separated axis list. MDX_Axis_spec advances the shared cursor on each
        /// call and returns false at NO_AXIS, which ends the list.
        /// </summary>
        internal void MDX_Axis_spec_list()
        {
            m._list_start();
            while ((this.MDX_Axis_spec()))
            {
                m._list_item();
            }
            m._list_end();
        }

        /// <summary>
        /// Chooses the join form for the current axis, setting exactly the flags MDX_CrossJoin and
        /// MDX_Axis_spec read. Priority: a caller request for NonEmptyCrossjoin wins. Without NON
        /// EMPTY, only a plain cross join for more than one dimension applies. With NON EMPTY, the
        /// outcome depends on subsetting, on virtual or custom-rollup cubes, and on calculated
        /// members or aggregates. SUM-join outcomes also add bits to the shared set masks.
        /// </summary>
        internal void __set_X_rules()
        {
            // Flags are reset every call, but the usingSUM and usingSET masks are not, so bits
            // added for one axis stay visible while the next axis is evaluated.
            __X_useNECJ = __X_useUNECJ = __X_useNEX = __X_useSUMJOIN = __X_useFILTER = __X_useSUBSET = __X_SUPPRESS = __X_useXJ = false;
            __X_dims = 0;
            __X_useSUBSET = this.MDX_Caller_Axis_Subset();
            __X_SUPPRESS = caller.Query_NonEmpty(ThisAxis);
            __X_useNECJ = caller.Query_NonEmptyCrossJoin(ThisAxis);
            __X_dims = caller.Query_MultipleDimensions(ThisAxis);

            // A caller-requested NonEmptyCrossjoin is used as is, with every other flag left
            // false.
            if (__X_useNECJ)
            {
                return;
            }

            // Without NON EMPTY, no filtering is needed; a cross join is flagged only when the
            // axis has two or more dimensions.
            if (!__X_SUPPRESS)
            {
                __X_useXJ = __X_dims > 1;
                return;
            }

            // NON EMPTY with no subset can rely on the NON EMPTY keyword plus the union form. With
            // a subset, both stay false, because the axis is wrapped in SUBSET and needs explicit
            // filtering instead.
            if (!__X_useSUBSET)
            {
                __X_useNEX = true;
                __X_useUNECJ = true;
            }

            // Virtual cubes and cubes with custom rollups never get NonEmptyCrossjoin here.
            // Without a subset, NON EMPTY alone is kept. With a subset, the choice is FILTER or
            // SUM join, depending on the other axis.
            if (this.MDX_Caller_Cube_Is_Virtual() || this.MDX_Caller_Cube_HasCustomRollups())
            {
                __X_useNECJ = false;
                if (__X_useNEX)
                {
                    __X_useSUMJOIN = __X_useFILTER = __X_useUNECJ = false;
                    return;
                }
                // A single dimension with no operations on the other axis may be in natural order,
                // so a plain Filter against the other axis tuples is used instead of the SUM-join
                // sets.
                if (caller.Query_MultipleDimensions(OtherAxis) == 1 && !caller.Query_DimensionsHaveOps(OtherAxis))
                {
                    // Might be natural order so do not use SUM JOIN Flags.
                    __X_useSUMJOIN = false;
                    __X_useFILTER = true;
                    __X_useNECJ = __X_useUNECJ = __X_useNEX = false;
                    return;
                }
                // SUM join: this axis needs an [__x_ set and the other axis needs a [__y_ set and
                // member, which MDX_SUMJoin_spec writes in the WITH clause.
                __X_useSUMJOIN = true;
                __X_usingSUM |= OtherAxis;
                __X_usingSET |= ThisAxis;
                __X_useFILTER = false;
                return;
            }

            //    This branch assumes base cube definition.
            if (this.MDX_Caller_Any_Axis_HasCalc() || this.MDX_Caller_FilterAxis_HasAggregates())
            {
                // Calculated members or filter-axis aggregates on a base cube make the choice
                // between NON EMPTY alone, FILTER and SUM join.
                if (!this.MDX_Caller_Any_Axis_HasCalc() && !this.MDX_Caller_FilterAxis_HasAggregates())
                {
                    __X_useNECJ = caller.Query_CanResolveCalcs();
                }
                __X_useFILTER = true;
                __X_useSUMJOIN = true;
                if (__X_useNECJ)
                {
                    __X_useSUMJOIN = __X_useFILTER = __X_useUNECJ = __X_useNEX = false;
                    return;
                }
                if (__X_useNEX)
                {
                    __X_useSUMJOIN = __X_useFILTER = __X_useUNECJ = false;
                    __X_useXJ = __X_dims > 1;
                    return;
                }
                // With a subset, the union form is not used.
                if (__X_useUNECJ)
                {
                    __X_useUNECJ = false;
                }
                // The same natural-order test as the virtual-cube branch decides between Filter
                // and SUM join; the SUM-join path also records the mask bits.
                if (__X_useSUMJOIN)
                {
                    if (caller.Query_MultipleDimensions(OtherAxis) == 1 && !caller.Query_DimensionsHaveOps(OtherAxis))
                    {
                        // Might be natural order so do not use SUM JOIN Flags.
                        __X_useSUMJOIN = false;
                        __X_useFILTER = true;
                    }
                    else
                    {
                        __X_usingSUM |= OtherAxis;
                        __X_usingSET |= ThisAxis;
                        __X_useFILTER = false;
                        return;
                    }
                }
                if (__X_useFILTER)
                {
                    // True when __X_usingSUM holds an axis that __X_usingSET lacks. In that case
                    // the masks are left alone. Otherwise this axis's bits are removed from both
                    // masks, so no [__x_ or [__y_ set is written for it.
                    if ((__X_usingSET | __X_usingSUM) != __X_usingSET)
                    {
                        return;
                    }

                    __X_usingSET &= ~ThisAxis;
                    __X_usingSUM &= ~ThisAxis;
                    return;
                }
                __X_useNEX = true;
                __X_useSUBSET = false;
                __X_useXJ = __X_dims > 1;
                return;
            }

            // Base cube with no calcs or aggregates: NonEmptyCrossjoin is used, and the other axis
            // is marked to get an [__x_ set, which NEXJDIM appends to the join.
            __X_useNECJ = true;
            __X_useSUMJOIN = __X_useFILTER = __X_useUNECJ = __X_useNEX = false;
            __X_usingSET |= OtherAxis;
        }

        /// <summary>
        /// Advances the cursor; at NO_AXIS it returns false, ending the axis list. For columns or
        /// rows it emits [NON EMPTY] [SUBSET(] {set [DIMENSION PROPERTIES ...]} [, at, len)] ON
        /// &lt;axis&gt;. Each SUBSET start is matched by the end inside the second __X_useSUBSET
        /// block, so the two tests must stay paired.
        /// </summary>
        internal bool MDX_Axis_spec()
        {// AXIS_SPEC [ NON EMPTY ] ’{’ Set_exp ’}’[ Dimension_props ] ON [ AXISi | COLUMNS | ROWS | PAGES | CHAPTERS | SECTIONS ]

            if (this.MDX_Caller_Axis_spec())
            {
                this.__set_X_rules();
                // Only rows and columns are written. With the OnAxis order the cursor reaches no
                // other real axis, so this test guards against other table contents.
                if (this.ThisRowColumnAxis)
                {
                    // NON EMPTY is written for the keyword-based and union forms; the other forms
                    // filter inside the set expression.
                    if ((__X_useNEX || __X_useUNECJ))
                    {
                        if ((m._clause_start("NON EMPTY")))
                        {
                            m._clause_end(true);
                        }
                    }
                    if (__X_useSUBSET)
                    {
                        m._clause_start("SUBSET", "(", ")", ",");
                    }
                    if ((m._clause_start(null, "{", "}")))
                    {
                        this.Generate_Axis_SetClause_MDX();
                        this.MDX_Dimension_props();
                        m._clause_end();
                    }
                    // Closes SUBSET with the start position and length the caller gives for this
                    // axis index. For example, at=0 and len=50 yield SUBSET({...}, 0, 50).
                    if (__X_useSUBSET)
                    {
                        m._list_item();
                        int at;
                        int len;
                        this.MDX_Caller_Axis_Subset(out at, out len);
                        m._emit_int(at);
                        m._list_item();
                        m._emit_int(len);
                        m._list_item();
                        m._clause_end(true);
                    }
                    if ((m._clause_start("ON")))
                    {
                        switch (ThisAxis)
                        {
                            case IAEngineEnum.IAAxisConstants.AXIS_COLUMNS:
                                m._emit_string("COLUMNS");
                                break;
                            case IAEngineEnum.IAAxisConstants.AXIS_ROWS:
                                m._emit_string("ROWS");
                                break;
                            case IAEngineEnum.IAAxisConstants.AXIS_PAGES:
                                m._emit_string("PAGES");
                                break;
                            case IAEngineEnum.IAAxisConstants.AXIS_CHAPTERS:
                                m._emit_string("CHAPTERS");
                                break;
                            case IAEngineEnum.IAAxisConstants.AXIS_SECTIONS:
                                m._emit_string("SECTIONS");
                                break;
                            // Unnamed axes fall back to AXIS(n), using the enum's integer value as
                            // the axis number.
                            default:
                                m._emit_string("AXIS(");
                                m._emit_int((int)ThisAxis);
                                m._emit_string(")");
                                break;
                        }
                        m._clause_end(true);
                    }
                }
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// SUM-join axis expression: FILTER([__x_This__], NOT ISEMPTY(&lt;dim&gt;.[__y_Other__])).
        /// It keeps tuples of this axis that have data against the other axis's set. It relies on
        /// MDX_SUMJoin_spec having defined both names in the WITH clause.
        /// </summary>
        private void MDX_SUMJoin()
        {
            if ((m._clause_start(" FILTER ", "(", ")", ", ")))
            {
                m._emit_string("[__x_" + ThisAxis.ToString() + "__]");
                m._list_item();
                m._clause_start("NOT ISEMPTY", "(", ")");
                string SumDim = caller.Query_AxisDimension_CalcName(OtherAxis);
                string setname = "[__y_" + OtherAxis.ToString() + "__]";
                m._emit_string(m.MDX_Semantic_NameForm(SumDim, setname));
                m._clause_end();
                m._list_item();
                m._clause_end();
            }
        }

        /// <summary>
        /// Handles the dimensions after the first in the nested Crossjoin chain opened by
        /// MDX_NEXJoin. Each step writes one operand and closes one Crossjoin clause, then recurses
        /// while the enumerator stays valid. A dimension with calculated members is written alone
        /// and skipped past. Other dimensions go to NEXJDIM, which may consume several at once and
        /// leaves the enumerator on the next calculated dimension or past the end.
        /// </summary>
        private void XDIM2(IARootEnumerator dimsIEnum)
        {
            if (dimsIEnum.IsValid)
            {
                m._list_item();
                IAUserCommand.IADimSelection dim = (IAUserCommand.IADimSelection)dimsIEnum.Current;
                if (dim.DimensionHasCalcs)
                {
                    dim.Generate_Set_MDX(this);
                    dimsIEnum.MoveNext();
                }
                else
                {
                    NEXJDIM(dimsIEnum);
                }
                m._list_item();
                m._clause_end();
                this.XDIM2(dimsIEnum);
            }
        }
        /// <summary>
        /// Single-dimension case. A dimension with calculated members becomes Union(&lt;dimension
        /// set&gt;, NonEmptyCrossjoin(...)), keeping the calculated members next to the non-empty
        /// members. Otherwise only the NonEmptyCrossjoin is written.
        /// </summary>
        private void XDIM1(IARootEnumerator dimsIEnum)
        {
            if (dimsIEnum.MoveNext())
            {
                IAUserCommand.IADimSelection dim = (IAUserCommand.IADimSelection)dimsIEnum.Current;
                if (dim.DimensionHasCalcs)
                {
                    m._clause_start("Union", "(", ")", ",");
                    dim.Generate_Set_MDX(this);
                    m._list_item();
                    NEXJDIM(dimsIEnum);
                    m._list_item();
                    m._clause_end();
                }
                else
                {
                    NEXJDIM(dimsIEnum);
                }
            }
        }
        /// <summary>
        /// Writes the first operand of the Crossjoin chain, then hands the rest to XDIM2. If the
        /// first dimension has calcs and is also the last, the method returns before XDIM2.
        /// </summary>
        private void XDIM(IARootEnumerator dimsIEnum)
        {
            if (dimsIEnum.MoveNext())
            {
                IAUserCommand.IADimSelection dim = (IAUserCommand.IADimSelection)dimsIEnum.Current;
                if (dim.DimensionHasCalcs)
                {
                    dim.Generate_Set_MDX(this);
                    if (!(dimsIEnum.MoveNext()))
                    {
                        return;
                    }
                }
                else
                {
                    this.NEXJDIM(dimsIEnum);
                }
            }
            this.XDIM2(dimsIEnum);
        }
        /// <summary>
        /// Union form for NON EMPTY without a subset: UNION({&lt;caller cross join&gt;},
        /// NonEmptyCrossjoin(&lt;every axis dimension set&gt;)). The enumerator is reset first, so
        /// all dimensions are listed regardless of where the caller left it.
        /// </summary>
        private void UXDIM(IARootEnumerator dimsIEnum)
        {
            m._clause_start("UNION", "(", ")", ",");
            m._clause_start(null, "{", "}");
            this.MDX_CrossJoin_Function();
            m._clause_end();
            m._list_item();
            m._clause_start("NonEmptyCrossjoin", "(", ")", ",");
            dimsIEnum.Reset();
            while (dimsIEnum.MoveNext())
            {
                ((IAUserCommand.IADimSelection)dimsIEnum.Current).Generate_Set_MDX(this);
                m._list_item();
            }
            m._clause_end();
            m._list_item();
            m._clause_end();
        }

        /// <summary>
        /// Opens XJOIN and then one Crossjoin clause per dimension before writing operands; XDIM1,
        /// XDIM and XDIM2 close them as they go. The _clause_pop with the same name ends the XJOIN
        /// opened here.
        /// </summary>
        internal void MDX_NEXJoin()
        {
            m._clause_start("XJOIN");
            for (int i = 0; i < __X_dims; i++)
            {
                m._clause_start("Crossjoin", "(", ")", ",");
            }
            IAUserCommand.IADimSelections dims = caller.Query_AxisDimensions(ThisAxis);
            IARootEnumerator dimsIEnum = dims.GetEnumerator();
            // One dimension needs the Union form of XDIM1; two or more go through the Crossjoin
            // chain of XDIM.
            if (__X_dims == 1)
            {
                this.XDIM1(dimsIEnum);
            }
            else
            {
                this.XDIM(dimsIEnum);
            }
            m._clause_pop("XJOIN");
        }
        /// <summary>
        /// Fetches the current axis's dimensions and writes the union form; see UXDIM.
        /// </summary>
        internal void MDX_UNEXJoin()
        {
            IAUserCommand.IADimSelections dims = caller.Query_AxisDimensions(ThisAxis);
            IARootEnumerator dimsIEnum = dims.GetEnumerator();
            this.UXDIM(dimsIEnum);
        }

        /// <summary>
        /// Writes NonEmptyCrossjoin(...) for a run of axis dimensions, optionally wrapped in
        /// FILTER(..., NOT ISEMPTY(...)) for SUM-join axes. The run starts at the enumerator's
        /// current dimension and ends before the next dimension with calculated members. The number
        /// of dimensions written, len, is the last argument, which NonEmptyCrossjoin uses as the
        /// count of leading sets kept in the result.
        /// </summary>
        private void NEXJDIM(IARootEnumerator dimsIEnum)
        {
            int len = 0;
            // The FILTER opened here is closed by the second _clause_end in the matching test at
            // the end, so both tests read the same mask and must agree.
            if ((__X_usingSUM & ThisAxis) != 0)
            {
                m._clause_start(" FILTER ", "(", ")", ", ");
            }
            m._clause_start("NonEmptyCrossjoin", "(", ")", ",");
            object[] validCount = null;
            object[] lastCount = null;
            // The starting dimension is captured before the reset, because the scan restarts from
            // the first dimension and skips everything until this name reappears.
            string firstdim = ((IAUserCommand.IADimSelection)dimsIEnum.Current).UniqueName;

            System.Collections.Hashtable hash = new System.Collections.Hashtable();

            // Example trace with dimensions A, B and calc dimension C, starting at A. A matches,
            // so len becomes 1. B follows, so len becomes 2. C has calcs, so the loop breaks with
            // the enumerator on C. The output is NonEmptyCrossjoin(A, B, ..., 2), and XDIM2 then
            // handles C.
            dimsIEnum.Reset();
            dimsIEnum.MoveNext();
            do
            {
                IAUserCommand.IADimSelection dim = (IAUserCommand.IADimSelection)dimsIEnum.Current;
                bool haveCalc = dim.DimensionHasCalcs;
                // Every dimension sharing the starting unique name is written, so repeated
                // selections of one dimension all join the run.
                if (dim.UniqueName == firstdim)
                {
                    len++;
                    dim.Generate_Set_MDX(this);
                    m._list_item();
                    hash[firstdim] = 1;
                }
                else if (len > 0)
                {
                    // A calculated dimension ends the run, leaving the enumerator on it for the
                    // caller.
                    if (haveCalc)
                    {
                        validCount = lastCount;
                        break;
                    }
                    len++;
                    dim.Generate_Set_MDX(this);
                    m._list_item();
                    hash[dim.UniqueName] = 1;
                }
                // Snapshots the axis cursor on each pass so the restore below leaves it where it
                // was, even if the callbacks move it.
                lastCount = this.MDX_Caller_Stack_state();
            } while (dimsIEnum.MoveNext());

            // When the caller reports that calcs depend on other members, its dependency set and
            // the non-calculated dimensions of the other axis are added as extra operands. They
            // come after the counted sets, so len is not raised for them.
            if ((this.caller.Query_DoesCalcDepend()))
            {
                caller.Generate_CalcDependsSet_MDX(this);
                m._list_item();
                IAUserCommand.IADimSelections dims = caller.Query_AxisDimensions(OtherAxis);
                IARootEnumerator dimEnum = dims.GetEnumerator();
                while (dimEnum.MoveNext())
                {
                    IAUserCommand.IADimSelection dim = (IAUserCommand.IADimSelection)dimEnum.Current;
                    if (!dim.DimensionHasCalcs)
                    {
                        dim.Generate_Set_MDX(this);
                        m._list_item();
                    }
                }
            }

            if (validCount == null)
            {
                validCount = this.MDX_Caller_Stack_state();
            }
            //POP
            this.MDX_Caller_Pop_state(validCount);
            // An other axis in __X_usingSET contributes its [__x_ set from the WITH clause as one
            // more trailing operand.
            if ((__X_usingSET & OtherAxis) != 0)
            {
                m._emit_string("{[__x_" + OtherAxis.ToString() + "__]}");
                m._list_item();
            }
            // Writes the count argument. For example, after two matching dimensions it writes 2,
            // even when dependency sets or an [__x_ set follow.
            m._list_item(len.ToString());
            m._clause_end();
            // Ends the NOT ISEMPTY test against the other axis's [__y_ member and closes the
            // FILTER opened at the top.
            if ((this.__X_usingSUM & ThisAxis) != 0)
            {
                m._list_item();
                m._clause_start("NOT ISEMPTY", "(", ")");
                string setname = "[__y_" + OtherAxis.ToString() + "__]";
                string dimname = caller.Query_AxisDimension_CalcName(OtherAxis);
                m._emit_string(m.MDX_Semantic_NameForm(dimname, setname));
                m._clause_end();
                m._list_item();
                m._clause_end();
            }
        }

        /// <summary>
        /// Writes the current axis's join in fixed priority order: NonEmptyCrossjoin, SUM join,
        /// union, Filter against the other axes' tuples, then the caller's plain cross join.
        /// Returns false when no flag is set and nothing is written. The flags must come from
        /// __set_X_rules for the same axis the cursor points to.
        /// </summary>
        internal bool MDX_CrossJoin()
        {
            if ((this.__X_useNECJ))
            {
                this.MDX_NEXJoin();
                return true;
            }
            if ((this.__X_useSUMJOIN))
            {
                this.MDX_SUMJoin();
                return true;
            }
            if ((this.__X_useUNECJ))
            {
                this.MDX_UNEXJoin();
                return true;
            }
            if ((this.__X_useFILTER))
            {
                m._clause_start("Filter", "(", ")", ",");
                this.MDX_CrossJoin_Function();
                m._list_item();
                caller.Generate_OtherAxesTuples_MDX(this, OtherAxis);
                m._list_item();
                m._clause_end();
                return true;
            }
            if ((this.__X_useXJ))
            {
                this.MDX_CrossJoin_Function();
                return true;
            }
            return false;
        }
        internal void MDX_CrossJoin_Function()
        {
            this.Generate_X_Join();
        }
        /// <summary>
        /// DIMENSION PROPERTIES is offered to the builder every time; the list inside is empty
        /// because the item source reports no properties.
        /// </summary>
        internal void MDX_Dimension_props()
        {
            if ((m._clause_start("DIMENSION PROPERTIES")))
            {
                this.MDX_Dimension_props_list();
                m._clause_end();
            }
        }
        internal void MDX_Dimension_props_list()
        {
            m._list_start();
            string pDimProp = null;
            // MDX_Caller_Dimension_props returns false on its first call, so no item is added; its
            // index still advances on every call.
            while ((this.MDX_Caller_Dimension_props(out pDimProp)))
            {
                m._list_item(pDimProp);
            }
            m._list_end();
        }
        /// <summary>
        /// Writes FROM followed by the cube name as a list item.
        /// </summary>
        internal void MDX_From_clause()
        {
            if ((m._clause_start("FROM", ",")))
            {
                this.MDX_Cube_spec();
                m._clause_end("FROM", true);
            }
        }
        /// <summary>
        /// The cube name comes from the caller and is put into name form by the builder; it is used
        /// for both FROM and UPDATE CUBE.
        /// </summary>
        internal void MDX_Cube_spec()
        {
            m._list_item(m.MDX_Semantic_NameForm(caller.CubeName));
        }
        /// <summary>
        /// WHERE (...) holds the slicer; the slicer set is written by the caller.
        /// </summary>
        internal void MDX_Where_spec()
        {
            if ((m._clause_start("WHERE", "(", ")", ",")))
            {
                this.MDX_Slicer_spec();
                m._clause_end("WHERE");
            }
        }
        /// <summary>
        /// MDX_set always returns true, so MDX_tuple is never evaluated here.
        /// </summary>
        internal bool MDX_Slicer_spec()
        {
            return (this.MDX_set() || this.MDX_tuple());
        }
        internal bool MDX_set()
        {
            caller.Generate_SliceSet_MDX(this);
            return true;
        }
        internal bool MDX_tuple()
        {
            return false;
        }
        /// <summary>
        /// WHERE for DRILLTHROUGH lists one member per drill spec until the caller returns null.
        /// </summary>
        internal void MDX_Where_Drill_spec()
        {
            if ((m._clause_start("WHERE", "(", ")", ",")))
            {
                string pMember;
                // The drill index starts at -1 and is incremented before each lookup, so specs are
                // requested from 0 upward. It is not reset in this class, so a second drillthrough
                // from the same instance continues from the last index.
                while ((this.MDX_Callers_Drill_Tuple(out pMember)))
                {
                    m._list_item(pMember);
                }
                m._clause_end();
            }
        }
        /// <summary>
        /// CELL PROPERTIES is offered to the builder, but its list comes out empty because every
        /// cell-property source here reports nothing.
        /// </summary>
        internal void MDX_Cell_props()
        {
            if ((m._clause_start("CELL PROPERTIES")))
            {
                this.MDX_Cell_prop_list();
                m._clause_end();
            }
        }
        /// <summary>
        /// MDX_Cell_prop is false on its first call, since the mandatory and optional sources
        /// return 0 and the provider source returns false, so the loop adds no items.
        /// </summary>
        internal void MDX_Cell_prop_list()
        {
            m._list_start();
            while ((this.MDX_Cell_prop()))
            {
                m._list_item();
            }
            m._list_end();
        }
        internal bool MDX_Cell_prop()
        {
            return (this.MDX_Mandatory_Cell_prop() || this.MDX_Optional_Cell_prop() || this.MDX_Provider_Cell_prop());
        }
        /// <summary>
        /// Maps the code from MDX_Caller_Mandatory_Cell_prop to a property keyword; 1, 2 and 3 are
        /// the known codes. Any other value, including the 0 that method returns, writes nothing
        /// and returns false.
        /// </summary>
        internal bool MDX_Mandatory_Cell_prop()
        {
            switch (this.MDX_Caller_Mandatory_Cell_prop())
            {
                case 1:
                    m._emit_string("CELL_ORDINAL ");
                    break;
                case 2:
                    m._emit_string("VALUE ");
                    break;
                case 3:
                    m._emit_string("FORMATTED_VALUE ");
                    break;
                default:
                    return false;
            }
            return true;
        }
        /// <summary>
        /// Same scheme as the mandatory list, with codes 1 to 6; anything else returns false
        /// without writing.
        /// </summary>
        internal bool MDX_Optional_Cell_prop()
        {
            switch (this.MDX_Caller_Optional_Cell_prop())
            {
                case 1:
                    m._emit_string("FORMAT_STRING ");
                    break;
                case 2:
                    m._emit_string("FORE_COLOR ");
                    break;
                case 3:
                    m._emit_string("BACK_COLOR ");
                    break;
                case 4:
                    m._emit_string("FONT_NAME ");
                    break;
                case 5:
                    m._emit_string("FONT_SIZE ");
                    break;
                case 6:
                    m._emit_string("FONT_FLAGS ");
                    break;
                default:
                    return false;
            }
            return true;
        }
        /// <summary>
        /// Writes a provider-specific property name only when the source returns true; that source
        /// currently returns false with a null name.
        /// </summary>
        internal bool MDX_Provider_Cell_prop()
        {
            string aProvidersCellProp;
            if ((this.MDX_Caller_Provider_Cell_prop(out aProvidersCellProp)))
            {
                m._emit_string(aProvidersCellProp);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Placeholder in the statement chain; it returns false without writing anything.
        /// </summary>
        internal bool MDX_Create_Formula_stmt()
        {
            //    CREATE
            //[ SESSION ]
            //[ NOTIFY función [ WITH ARGUMENTS cadena_caracteres ][ AT plazo ][ EVERY plazo ] ]
            //{
            //MDX_Formula_spec
            //    }
            return false;

        }
        internal bool MDX_Drop_formula_stmt()
        {
            //    DROP
            //[ SESSION ]
            //MDX_Formula_spec
            return false;
        }

        /// <summary>
        /// The axis under the shared cursor. An index past the sentinel would fall outside OnAxis,
        /// so callers stop advancing once NO_AXIS is returned.
        /// </summary>
        private global::IAEngine.IAEngineEnum.IAAxisConstants ThisAxis
        {
            get
            {
                return OnAxis[MDX_Callers_Axis_spec_index];
            }
        }
        /// <summary>
        /// Columns and rows are each other's other axis; the filter axis and the sentinel map to
        /// NO_AXIS. In the mask tests, NO_AXIS then decides whether the other-axis sets apply.
        /// </summary>
        private global::IAEngine.IAEngineEnum.IAAxisConstants OtherAxis
        {
            get
            {
                switch (ThisAxis)
                {
                    case global::IAEngine.IAEngineEnum.IAAxisConstants.AXIS_COLUMNS:
                        return global::IAEngine.IAEngineEnum.IAAxisConstants.AXIS_ROWS;
                    case global::IAEngine.IAEngineEnum.IAAxisConstants.AXIS_ROWS:
                        return global::IAEngine.IAEngineEnum.IAAxisConstants.AXIS_COLUMNS;
                };

                return global::IAEngine.IAEngineEnum.IAAxisConstants.NO_AXIS;
            }
        }
        /// <summary>
        /// True only for the two axes that MDX_Axis_spec writes.
        /// </summary>
        private bool ThisRowColumnAxis
        {
            get
            {
                return ((this.ThisAxis == global::IAEngine.IAEngineEnum.IAAxisConstants.AXIS_ROWS) || (this.ThisAxis == global::IAEngine.IAEngineEnum.IAAxisConstants.AXIS_COLUMNS));
            }
        }

        /// <summary>
        /// Shared cursor into OnAxis. Its default of 0 points at the filter axis, so the first
        /// advance lands on columns.
        /// </summary>
        private int MDX_Callers_Axis_spec_index;
        /// <summary>
        /// These indexes start at -1 and are incremented before use, so the first request is for
        /// item 0.
        /// </summary>
        private int MDX_Callers_Dimension_props_index = -1;
        private int MDX_Callers_Drill_Spec_index = -1;
        private int MDX_Callers_Mandatory_Cell_prop_index = -1;
        private int MDX_Callers_Optional_Cell_prop_index = -1;
        private int MDX_Callers_Provider_Cell_prop_index = -1;

        /// <summary>
        /// Captures the cursor in a one-element array. Pass it to MDX_Caller_Pop_state to restore
        /// it after a pass that rewinds or advances the cursor.
        /// </summary>
        internal object[] MDX_Caller_Stack_state()
        {
            object[] state_obj = new object[1];
            state_obj[0] = MDX_Callers_Axis_spec_index;
            return state_obj;
        }
        /// <summary>
        /// Restores the cursor from a snapshot made by MDX_Caller_Stack_state; element 0 must hold
        /// the boxed int index.
        /// </summary>
        internal void MDX_Caller_Pop_state(object[] a)
        {
            MDX_Callers_Axis_spec_index = (int)a[0];
        }
        /// <summary>
        /// Rewinds the cursor to the filter-axis slot so the next MDX_Caller_Axis_spec call yields
        /// columns.
        /// </summary>
        internal void MDX_Caller_New_state()
        {
            MDX_Callers_Axis_spec_index = Convert.ToInt32(0);
        }
        /// <summary>
        /// Advances the cursor by one from its saved value and reports whether a real axis remains.
        /// From 0, successive calls give columns (true), rows (true), then NO_AXIS (false).
        /// </summary>
        internal bool MDX_Caller_Axis_spec()
        {
            object[] state_obj = this.MDX_Caller_Stack_state();
            this.MDX_Caller_New_state();
            this.MDX_Callers_Axis_spec_index = (Convert.ToInt32(state_obj[0]) + 1);
            return (ThisAxis != global::IAEngine.IAEngineEnum.IAAxisConstants.NO_AXIS);


        }
        internal bool Query_NonEmpty(global::IAEngine.IAEngineEnum.IAAxisConstants aAxis)
        {
            return caller.Query_NonEmpty(aAxis);
        }

        internal bool Query_NonEmptyCrossJoin(global::IAEngine.IAEngineEnum.IAAxisConstants aAxis)
        {
            return caller.Query_NonEmptyCrossJoin(aAxis);
        }

        internal bool MDX_Caller_FilterAxis_HasAggregates()
        {
            return caller.Query_FilterDimHaveAggregates();
        }
        /// <summary>
        /// True when the filter, rows or columns axis has calculated members, checked in that order
        /// with short-circuit OR.
        /// </summary>
        internal bool MDX_Caller_Any_Axis_HasCalc()
        {
            return caller.Query_DimensionsHaveCalcs(global::IAEngine.IAEngineEnum.IAAxisConstants.AXIS_FILTER) || caller.Query_DimensionsHaveCalcs(global::IAEngine.IAEngineEnum.IAAxisConstants.AXIS_ROWS) || caller.Query_DimensionsHaveCalcs(global::IAEngine.IAEngineEnum.IAAxisConstants.AXIS_COLUMNS);
        }
        internal int Query_MultipleDimensions(global::IAEngine.IAEngineEnum.IAAxisConstants aAxis)
        {
            return caller.Query_MultipleDimensions(aAxis);
        }

        internal bool Query_IsTupleCollection(global::IAEngine.IAEngineEnum.IAAxisConstants aAxis)
        {
            return caller.Query_IsTupleCollection(aAxis);
        }

        /// <summary>
        /// Passes the raw cursor index, not the axis constant, so the caller must index its subsets
        /// with the same OnAxis order.
        /// </summary>
        private bool MDX_Caller_Axis_Subset()
        {
            return (caller.AxisSubset(MDX_Callers_Axis_spec_index));
        }

        private void MDX_Caller_Axis_Subset(out int at, out int len)
        {
            caller.AxisSubset(MDX_Callers_Axis_spec_index, out at, out len);
        }

        private bool MDX_Caller_IsPageCounting()
        {
            return caller.IsPageCounting();
        }
        /// <summary>
        /// Lets the caller write the set for the axis under the cursor; it is used inside braces
        /// and inside the [__x_ and [__y_ definitions.
        /// </summary>
        internal void Generate_Axis_SetClause_MDX()
        {
            caller.Generate_Axis_SetClause_MDX(this, MDX_Callers_Axis_spec_index);
        }
        internal void Generate_X_Join()
        {
            caller.Generate_X_Join(this, MDX_Callers_Axis_spec_index);
        }
        internal string MDX_Caller_Set_Expression(Object aSet)
        {
            return caller.SetExpression(aSet);
        }
        private string MDX_Caller_NamedSet(Object aNamedSet)
        {
            return (string)caller.NamedSetName(aNamedSet);
        }
        private string MDX_Caller_CalcMember(Object aCalcMember)
        {
            return (string)caller.CalcMemberName(aCalcMember);
        }
        private string MDX_Caller_Calc_Dimension(Object aCalcMember)
        {
            return (string)caller.CalcOnDimension(aCalcMember);
        }
        private string MDX_Caller_Calc_Parent(Object aCalcMember)
        {
            return (string)caller.CalcOnParentMember(aCalcMember);
        }
        private string MDX_Caller_CalcScope(Object aCalcMember)
        {
            return caller.CalcMemberScope(aCalcMember);
        }
        private int MDX_Caller_CalcSolveOrder(Object aCalcMember)
        {
            return caller.CalcMemberSolveOrder(aCalcMember);
        }
        private string MDX_Caller_CalcMemberExpression(Object aCalcMember)
        {
            return (string)caller.CalcMemberExpression(aCalcMember);
        }
        private string MDX_Caller_SetScope(Object aNamedSet)
        {
            return caller.NamedSetScope(aNamedSet);
        }
        private string MDX_Caller_NamedSetExpression(Object aNamedSet)
        {
            return (string)caller.NamedSetExpression(aNamedSet);
        }
        /// <summary>
        /// Reports no dimension properties and sets the output to null; only the index moves.
        /// </summary>
        private bool MDX_Caller_Dimension_props(out string aDimName)
        {
            this.MDX_Callers_Dimension_props_index++;
            aDimName = null;
            return false;
        }
        private bool MDX_Caller_Cube_Is_Virtual()
        {
            return caller.IsVirtualCube;
        }
        private bool MDX_Caller_Cube_HasCustomRollups()
        {
            return caller.CubeHasCustomRollups;
        }

        #region DRILLTHROUGH

        /// <summary>
        /// Asks the caller for the drill member at the next index; a null result ends the WHERE
        /// list in MDX_Where_Drill_spec.
        /// </summary>
        private bool MDX_Callers_Drill_Tuple(out String aMember)
        {
            this.MDX_Callers_Drill_Spec_index++;
            aMember = caller.DrillSpec(MDX_Callers_Drill_Spec_index);
            return (aMember != null);
        }
        /// <summary>
        /// Always returns 0, which MDX_Mandatory_Cell_prop treats as no property.
        /// </summary>
        private int MDX_Caller_Mandatory_Cell_prop()
        {
            this.MDX_Callers_Mandatory_Cell_prop_index++;
            return 0;
        }
        private int MDX_Caller_Optional_Cell_prop()
        {
            this.MDX_Callers_Optional_Cell_prop_index++;
            return 0;
        }
        private bool MDX_Caller_Provider_Cell_prop(out string aProvidersCellProp)
        {
            this.MDX_Callers_Provider_Cell_prop_index++;
            aProvidersCellProp = null;
            return false;
        }
        /// <summary>
        /// The caller's value is used as is; MDX_Drill_Through writes it only when it is greater
        /// than zero.
        /// </summary>
        private void MDX_Caller_Drill_Maxrows(out int anInt)
        {
            anInt = caller.DrillMaxRows();
        }
        private void MDX_Caller_Drill_Firstrow(out int anInt)
        {
            anInt = caller.FirstRowSet();
        }
        private string MDX_Caller_Update_Value()
        {
            return (string)caller.UpdateValue();
        }
        private object MDX_Caller_Update_Tuple()
        {
            return caller.UpdateTuple();
        }
        /// <summary>
        /// Both outputs come straight from the caller; a null or empty expression means the BY part
        /// is left out.
        /// </summary>
        private void MDX_Caller_Update_Alloc(out string anAlloc, out string anExpr)
        {
            caller.UpdateAlloc(out anAlloc, out anExpr);

        }

        #endregion
    }
}
