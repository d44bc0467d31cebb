using System;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// This is used internally to identify an operation.
    /// </summary>
    /// <remarks>The order of the values in must be the same as the Order in the CRM and SData.</remarks>
    public enum OperatorValue
    {
        Equals = 0,
        NotEquals,
        GreaterThanEquals,
        LessThanEquals,
        Begins,
        Contains,
        Relative,
        Relative_,
    }//End of Enum
}//End of Namespace
