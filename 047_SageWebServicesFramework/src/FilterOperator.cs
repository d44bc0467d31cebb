namespace Sage.Web.Services.Framework
{
    /// <summary>
    /// Specifies the operator to use to filter a field.
    /// </summary>
    public enum FilterOperator
    {
        /// <summary>
        /// Equal operator
        /// </summary>
        Equal,
        /// <summary>
        /// Not equal operator
        /// </summary>
        NotEqual,
        /// <summary>
        /// Less Than operator
        /// </summary>
        LessThan,
        /// <summary>
        /// Less than or equal operator
        /// </summary>
        LessThanOrEqual,
        /// <summary>
        /// Greater Than operator
        /// </summary>
        GreaterThan,
        /// <summary>
        /// Greater than or equal operator
        /// </summary>
        GreaterThanOrEqual,
        /// <summary>
        /// Like operator
        /// </summary>
        Like,
        /// <summary>
        /// Not like operator
        /// </summary>
        NotLike,

        /// <summary>
        /// Relative operator for dates.
        /// </summary>
        Relative,

        /// <summary>
        /// In an array operator
        /// </summary>
        In,
        /// <summary>
        /// Not in an array operator
        /// </summary>
        NotIn,
    }

}
