// Stand-in for the ERP data-access layer: the expression attributes that compute a view field in SQL.
using System;

namespace Sage.Common.Expressions
{
    public enum BinaryExpressionOperator { Add, Subtract, Multiply, Divide }

    /// <summary>Names the expression that gives a field its value; its root part has this ExpressionID.</summary>
    [AttributeUsage(AttributeTargets.Property, AllowMultiple = true)]
    public class ExpressionAttribute : Attribute
    {
        public string ExpressionName { get; set; }
        public string ExpressionID { get; set; }
    }

    /// <summary>A part of an expression that reads one field of the view.</summary>
    [AttributeUsage(AttributeTargets.Property, AllowMultiple = true)]
    public class FieldExpressionAttribute : Attribute
    {
        public string ID { get; set; }
        public string FieldName { get; set; }
    }

    /// <summary>A part of an expression that combines two other parts.</summary>
    [AttributeUsage(AttributeTargets.Property, AllowMultiple = true)]
    public class BinaryExpressionAttribute : Attribute
    {
        public string ID { get; set; }
        public string LeftParameterID { get; set; }
        public string RightParameterID { get; set; }
        public BinaryExpressionOperator Operator { get; set; }
    }
}

namespace Sage.Common.Expressions
{
    public enum AggregateFunction { Max, Min, Sum, Count }

    /// <summary>A part of an expression that aggregates another part over the grouped rows.</summary>
    [AttributeUsage(AttributeTargets.Property, AllowMultiple = true)]
    public class AggregateExpressionAttribute : Attribute
    {
        public string ID { get; set; }
        public string ParameterID { get; set; }
        public AggregateFunction AggregateFunction { get; set; }
    }
}
