/*
 * Maps an MDX function name to the kind of value it returns, using the function list of the
 * command's source. The name is matched without regard to case. The matched function's category
 * string is parsed into _fn_category and folded into the smaller _fn_returnType set, and anything
 * that cannot be resolved comes back as r_unknown.
 */
using System;

using IAEngine.IAUserSession;
using IAEngine.IAUserCommand;

using Microsoft.AnalysisServices;
using Microsoft.AnalysisServices.AdomdClient;

namespace IAEngine.IAEngineMDX
{
    /// <summary>
    /// IA_MDX_RunTime classifies the MDX functions of a command's source by the kind of value they return.
    /// </summary>
    class IA_MDX_RunTime
    {
        /// <summary>
        /// Category strings from the function list are parsed against these names with Enum.Parse
        /// without ignoring case, so their spelling and case must match exactly.
        /// </summary>
        internal enum _fn_category    {Numeric=0,Logical=1,String=2,Tuple=3,Set=4,Member=5,Dimension=6,Hierarchy=7,Level=8};
        internal enum _fn_returnType  {r_numeric=0 ,r_string ,r_set ,r_tuple ,r_named ,r_unknown};

        internal	static _fn_returnType	LookupFn(IACommand _c, string s_fn)
        {   
            if (s_fn==null || s_fn.Length==0)
                {return _fn_returnType.r_unknown;}

            IAMDXFunctions l_Functions = ((IASource)_c.mySource).MDXFunctions;
            if (l_Functions==null)
            {
                return _fn_returnType.r_unknown;
            }

            // Both sides are lowered before the comparison, so "Sum" and "SUM" find the same
            // function.
            s_fn=s_fn.ToLower();

            // Only the first function whose name matches is used, because its branch either
            // returns or breaks out of the loop.
            foreach(IAMDXFunction myFunction in l_Functions)
            {
                if (myFunction.Name.ToLower() == s_fn)
                {
                    string s = myFunction.Category;
                    #region translate category string to returnType enum
                    try
                    {
                        // Enum.Parse also accepts numeric text: "3" gives Tuple and so r_tuple,
                        // while "9" parses to an undefined value that falls to the default case;
                        // text that is neither throws and ends in r_unknown.
                        _fn_category _cat = (_fn_category) Enum.Parse(typeof(_fn_category),s);
                        switch(_cat)
                        {
                            case _fn_category.Numeric: 
                            // Logical results are treated as numeric, and the four
                            // object-returning categories below all share r_named.
                            case _fn_category.Logical: 
                                return _fn_returnType.r_numeric;
                            case _fn_category.String: 
                                return _fn_returnType.r_string;
                            case _fn_category.Tuple: 
                                return _fn_returnType.r_tuple;
                            case _fn_category.Set: 
                                return _fn_returnType.r_set;
                            case _fn_category.Member: 
                            case _fn_category.Dimension: 
                            case _fn_category.Hierarchy: 
                            case _fn_category.Level: 
                                return _fn_returnType.r_named;
                            default:
                                return _fn_returnType.r_unknown;
                        }
                    }
                    catch {break;}
                    #endregion
                }
            }
            return _fn_returnType.r_unknown;
        }
    }
}
