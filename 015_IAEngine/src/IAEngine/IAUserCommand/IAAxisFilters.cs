/*
 * Holds the filter slots of an axis and turns them into nested MDX. Each filter type maps to a row
 * of _functions giving the MDX function, whether members are eliminated, how many value operands
 * to list and the comparison operators. _generate_filter_mdx writes one slot's function around the
 * set from the slot below it, or around the parent axis's own set when that slot emits nothing,
 * and wraps the result in EXCEPT when elimination applies. Filled slots round-trip through
 * _xmlsave and _xmlload by index.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using IAEngine;
using IAEngine.IAEngineMDX;
using IAEngine.IAEngineEnum;
using IAServiceCore;

namespace IAEngine.IAUserCommand
{  
   [ClassInterface(ClassInterfaceType.AutoDual)]
   [ComVisible(true)]
     class IAAxisFilters : IARootCollection, IIARootCollection
     {
        //  Function Operand structure
        //	    0.  Filter Type
        //	    1.  Mdx Function Name
        //      2.  Eliminate option
        //      3.  Filter Count
        //      4.  Use text quotes
        //      5.  Operand 1
        //      6.  Function combination
        //      7.  Operand 2       
        private enum _function_struct { t, s, x, a, m, o1, c, o2 };

        /// <summary>
        /// Rows are searched in order by their first column; FILTER rows list no value operands but
        /// compare the member tuple with the values through the operator columns, and the EXCL rows
        /// always eliminate.
        /// </summary>
        static private object[][] _functions = new object[][]
        {
       new object[] { IAFilterTypeConstants.FILTERTYPE_NONE,			null,		    false,  0, false, null, null, null },
       new object[] { IAFilterTypeConstants.FILTERTYPE_TOPCOUNT,			"TOPCOUNT",	    false,  1, true, null, null, null },
       new object[] { IAFilterTypeConstants.FILTERTYPE_BOTTOMCOUNT,	    "BOTTOMCOUNT",	false,  1, true, null, null, null },
       new object[] { IAFilterTypeConstants.FILTERTYPE_TOPPERCENT,		"TOPPERCENT",	false , 1, true, null, null, null },
       new object[] { IAFilterTypeConstants.FILTERTYPE_BOTTOMPERCENT,	"BOTTOMPERCENT",false , 1, true, null, null, null },
       new object[] { IAFilterTypeConstants.FILTERTYPE_TOPSUM,			"TOPSUM",     	false,  1, true, null, null, null },
       new object[] { IAFilterTypeConstants.FILTERTYPE_BOTTOMSUM,		"BOTTOMSUM",  	false,  1, true, null, null, null },
       new object[] { IAFilterTypeConstants.FILTERTYPE_ABOVE_INCL,		"FILTER",	    false,  0, true, ">", null, null },
       new object[] { IAFilterTypeConstants.FILTERTYPE_BELOW_INCL,		"FILTER",	    false,  0, true, "<", null, null },
       new object[] { IAFilterTypeConstants.FILTERTYPE_BETWEEN_INCL,	"FILTER",	    false,  0, true , ">",   " AND ", "<" },
       new object[] { IAFilterTypeConstants.FILTERTYPE_ABOVE_EXCL,		"FILTER",	    true,   0, true, ">", null, null },
       new object[] { IAFilterTypeConstants.FILTERTYPE_BELOW_EXCL,		"FILTER",       true,   0, true, "<", null, null },
       new object[] { IAFilterTypeConstants.FILTERTYPE_BETWEEN_EXCL,	"FILTER",       true,   0, true , ">",   " AND ", "<" }
        };

        internal IAAxisFilters()
          : base(null)
        {
        }

        /// <summary>
        /// Slots 0 and 3 stay empty and slots 1 and 2 get filters, so recursion from slot 2 through
        /// slot 1 ends at the empty slot 0.
        /// </summary>
        internal IAAxisFilters(IARoot sender)
          : base(sender)
        {
           //  Add empty ones
           this.Add(null);

           this.Add(new IAAxisFilter(this));
           this.Add(new IAAxisFilter(this));  

           this.Add(null);
        }

        /// <summary>
        /// Returns the filter at aFilterNumber, inserting a new one at that position when the slot
        /// holds null; _xmlload uses this to fill slots named in saved XML.
        /// </summary>
        internal IAAxisFilter GetFilter(int aFilterNumber)
        {
            IAAxisFilter filter = this[aFilterNumber];
            if (filter == null)
            {
                filter = new IAAxisFilter(this);
                this.List.Insert(aFilterNumber, filter);
            }

            return filter;
        }

        /// <summary>
        /// Returns null both for an unknown type and for a row with no function name, as with
        /// FILTERTYPE_NONE, so callers treat both as no filter.
        /// </summary>
        internal object[] _filter(IAFilterTypeConstants aFilter)
        {
            foreach (object[] fn in _functions)
            {
                if ((IAFilterTypeConstants)fn[(int)_function_struct.t] == aFilter)
                    return (fn[(int)_function_struct.s] == null) ? (object[])null : fn;
            }

            return null;
        }

        internal Boolean _generate_filter_mdx(int findex, IAEngineMDXGenerator m)
        {
            IAAxisFilter filter = this[findex];
            object[] _fn = null;

            if (filter != null)
            {
                if (filter.FilterType != IAFilterTypeConstants.FILTERTYPE_NONE)
                {
                    if ((_fn = this._filter(filter.FilterType))!= null)
                    {
                        // Elimination comes either from the table row or from the filter's own
                        // Eliminate flag.
                        bool ex = ((Boolean)_fn[(int)_function_struct.x] || filter.Eliminate);


                        if (ex)
                        {
                            // EXCEPT gets the full axis set first and the filtered set second,
                            // giving the axis set minus the members the filter selects.
                            m.M._clause_start("EXCEPT", "(", ")", ",");
                            if (m.M._clause_start(null, "{", "}"))
                            {
                                ((IAAxis)Parent).Generate_SetTuplePart_MDX(m);
                                m.M._clause_end();
                            }

                            m.M._list_item();

                        }

                        if (m.M._clause_start((String)_fn[(int)_function_struct.s], "(", ")", ","))
                        {
                            if (m.M._clause_start(null, "{", "}"))
                            {
                                // The inner set is the lower slot's output when it emits anything,
                                // else the axis set; TOPCOUNT in slot 1 and BOTTOMCOUNT in slot 2
                                // nest roughly as BOTTOMCOUNT({TOPCOUNT({axis set}, ...)}, ...).
                                if (!_generate_filter_mdx(findex - 1, m))
                                    ((IAAxis)Parent).Generate_SetTuplePart_MDX(m);
                                m.M._clause_end();
                            }

                            m.M._list_item();

                            // Lists as many value operands as the row's count column: one for the
                            // TOP and BOTTOM functions, none for FILTER.
                            for (int op = 0; op < (int)_fn[(int)_function_struct.a]; op++)
                            switch (op)
                            {
                                case 0:
                                    m.M._list_item(filter.Value_1_string);
                                    break;

                                case 1:
                                    m.M._list_item(filter.Value_2_string);
                                    break;

                                default:
                                    break;
                            }

                            // For FILTER rows this tuple starts the comparison, so BETWEEN with
                            // values 100 and 500 builds roughly tuple > 100 AND tuple < 500, the
                            // tuple written again before the second operator.
                            if (filter.MemberSet != null) filter.MemberSet.Generate_Tuple_MDX(m);

                            String s;

                            if ((s = (String)_fn[(int)_function_struct.o1]) != null)
                            {
                                m.M._emit_string(s);
                                m.M._emit_string(filter.Value_1_string);
                            }

                            if ((s = (String)_fn[(int)_function_struct.c]) != null)
                            {
                                m.M._emit_string(s);

                                if (filter.MemberSet != null)
                                    filter.MemberSet.Generate_Tuple_MDX(m);

                                if ((s = (String)_fn[(int)_function_struct.o2]) != null)
                                {
                                    m.M._emit_string(s);
                                    m.M._emit_string(filter.Value_2_string);
                                }
                            }

                            m.M._list_item();
                            m.M._clause_end();
                        }

                        if (ex)
                        {
                            m.M._list_item();
                            m.M._clause_end();
                        }

                        return true;
                    }
                }
            }

            return false;
        }

        internal Boolean Generate_MDX(IAEngineMDXGenerator m)
        {
            // Slot 2 is tried first because its recursion already includes slot 1; slot 1 alone is
            // generated only when slot 2 emits nothing.
            return (_generate_filter_mdx(2, m) || _generate_filter_mdx(1, m));
        }

        /// <summary>
        /// Writes one Filter element per non-null slot, tagged with its index so _xmlload restores
        /// it to the same slot.
        /// </summary>
        internal void _xmlsave(IAXmlWriter _xmlw)
        {
            _xmlw._node("Filters");

            for (int i = 0; i < this.Count; i++)
            {
                if (this[i] != null)
                {
                    _xmlw._node("Filter", "index", i.ToString());
                    this[i]._xmlsave(_xmlw);
                    _xmlw._end();
                }
            }

            _xmlw._end();
        }

        internal void _xmlload(IAXmlReader _xmlr, IAErrorBlock _errors)
        {
            if (_xmlr._match("Filters"))
            {
                {
                    String s;
                    while (_xmlr._match("Filter", "index", out s))
                    {
                        int index = Convert.ToInt32(s);
                        IAAxisFilter filter = this.GetFilter(index);
                        filter._xmlload(_xmlr, _errors);
                    }
                }
            }
        }


        //  Properties
        internal new IAAxisFilter this[Object index]
        {
            get { return (IAAxisFilter)this._get_this(index); }
        }
     }
}
