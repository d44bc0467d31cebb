// Stand-in for the ERP data-access layer: the Sage.Common.Data, Sage.Common.DataAccess and
// Sage.Common.Expressions types that the web-service parts call. Called members only.
using System;
using System.Collections.Generic;

namespace Sage.Common.Data
{
    /// <summary>Kind of SQL join; the several spellings callers use name the same three joins.</summary>
    public enum JoinType
    {
        Inner, InnerJoin = Inner, LeftInnerJoin = Inner,
        Left, LeftJoin = Left, LeftOuter = Left, LeftOuterJoin = Left,
        Right
    }

    /// <summary>Comparison of a filter; the several spellings callers use name the same operators.</summary>
    public enum FilterOperator
    {
        Equals, Equal = Equals, EqualTo = Equals,
        NotEquals, NotEqual = NotEquals, NotEqualTo = NotEquals,
        GreaterThan,
        GreaterThanEquals, GreaterThanOrEqual = GreaterThanEquals, GreaterThanOrEqualTo = GreaterThanEquals,
        LessThan,
        LessThanEquals, LessThanOrEqual = LessThanEquals,
        Like,
        In
    }

    /// <summary>Database key of a row.</summary>
    public class DbKey
    {
        private readonly long _value;
        public DbKey(long value) { _value = value; }
        public long Value { get { return _value; } }
        public static implicit operator long(DbKey key) { return key._value; }
        public static implicit operator DbKey(long value) { return new DbKey(value); }
        public static implicit operator DbKey(string value) { return new DbKey(long.Parse(value)); }
        public override string ToString() { return _value.ToString(); }
        public override bool Equals(object obj) { return obj is DbKey && ((DbKey)obj)._value == _value; }
        public override int GetHashCode() { return _value.GetHashCode(); }
    }
}

namespace Sage.Common.Expressions
{
    public enum InOperator { In, Contained = In, NotIn, NotContained = NotIn }
}

namespace Sage.Common.DataAccess
{
    /// <summary>A read-only row of an attribute-mapped view.</summary>
    public abstract class View : Sage.ObjectStore.PersistentObject
    {
        protected virtual void AfterRead(bool success) { }
        internal void RaiseAfterRead(bool success) { AfterRead(success); }
    }

    /// <summary>The rows of a view that its query finds.</summary>
    public class ViewCollection : Sage.ObjectStore.PersistentObjectCollection
    {
    }
}
