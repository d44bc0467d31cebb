// Stand-in for the ERP data-access layer (ObjectStore): fields, persistent objects and collections whose
// query (owner mapping, joins, filters, sorts) is turned into SQL and run on the SQLite database that
// ObjectStoreDatabase names. Called members only.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.IO;
using Mono.Data.Sqlite;
using Sage.Common.Data;
using Sage.Common.Expressions;

namespace Sage.ObjectStore
{
    /// <summary>
    /// Where the ERP company data lives: a SQLite file, from appSetting "Sage.ObjectStore.Database",
    /// else erp.sqlite beside the program. Shared by every stand-in of the ERP.
    /// </summary>
    public static class ObjectStoreDatabase
    {
        private static string _path;

        public static string Path
        {
            get
            {
                if (_path == null)
                {
                    _path = ConfigurationManager.AppSettings["Sage.ObjectStore.Database"]
                        ?? System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "erp.sqlite");
                }
                return _path;
            }
            set { _path = value; }
        }

        /// <summary>The connection of the open PersistentObjectTransaction of this thread, if any.</summary>
        [ThreadStatic] internal static SqliteConnection Shared;

        /// <summary>The open transaction's connection, else a new one; what it gives back closes only a new one.</summary>
        public static IDisposable Open(out SqliteConnection connection)
        {
            connection = Shared ?? Open();
            return Shared == null ? connection : null;
        }

        public static SqliteConnection Open()
        {
            SqliteConnection connection = new SqliteConnection("Data Source=" + Path);
            connection.Open();
            return connection;
        }
    }

    /// <summary>One value of a persistent object.</summary>
    public class Field
    {
        public Field(string name) { Name = name; }

        public string Name { get; private set; }
        public object ValueRaw { get; set; }
        public object Value { get { return ValueRaw; } set { ValueRaw = value; } }

        private bool IsNull { get { return ValueRaw == null || ValueRaw is DBNull; } }

        public string GetString() { return IsNull ? string.Empty : Convert.ToString(ValueRaw); }
        public double GetDouble() { return IsNull ? 0 : Convert.ToDouble(ValueRaw); }
        public decimal GetDecimal() { return IsNull ? 0 : Convert.ToDecimal(ValueRaw); }
        public long GetInt64() { return IsNull ? 0 : Convert.ToInt64(ValueRaw); }
        public int GetInt32() { return IsNull ? 0 : Convert.ToInt32(ValueRaw); }
        public short GetInt16() { return IsNull ? (short)0 : Convert.ToInt16(ValueRaw); }
        public bool GetBoolean() { return !IsNull && Convert.ToBoolean(ValueRaw); }
        public DateTime GetDateTime() { return IsNull ? DateTime.MinValue : Convert.ToDateTime(ValueRaw); }
        public byte[] GetBinary() { return IsNull ? null : (byte[])ValueRaw; }
        public DbKey GetDbKey() { return new DbKey(GetInt64()); }
        public override string ToString() { return GetString(); }
    }

    /// <summary>A counter field; AbsoluteValue sets its stored value outright.</summary>
    public class DeltaField : Field
    {
        public DeltaField(string name) : base(name) { }
        public object AbsoluteValue { get { return ValueRaw; } set { ValueRaw = value; } }
    }

    /// <summary>The fields of a persistent object by name.</summary>
    public class Fields : IEnumerable<Field>
    {
        private readonly Dictionary<string, Field> _fields = new Dictionary<string, Field>(StringComparer.OrdinalIgnoreCase);

        public Field this[string name]
        {
            get
            {
                Field field;
                if (!_fields.TryGetValue(name, out field))
                {
                    throw new ArgumentOutOfRangeException("name", name, "No such field");
                }
                return field;
            }
        }

        public bool ContainsKey(string name) { return _fields.ContainsKey(name); }
        public int Count { get { return _fields.Count; } }
        public void Add(Field field) { _fields[field.Name] = field; }
        public IEnumerator<Field> GetEnumerator() { return _fields.Values.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    /// <summary>An object mapped to a table by its [PersistentObject] and [MetaDataField] attributes.</summary>
    public abstract class PersistentObject
    {
        private readonly Fields _fields = new Fields();

        protected PersistentObject()
        {
            foreach (MappedField mapped in Mapping.For(GetType()).Fields)
            {
                Field field = new Field(mapped.Name);
                _fields.Add(field);
                if (mapped.Member != null)
                {
                    mapped.Member.SetValue(this, field);
                }
            }
        }

        public Fields Fields { get { return _fields; } }

        /// <summary>The key field: the column named after the table with "ID".</summary>
        public virtual Field PrimaryKey
        {
            get
            {
                string key = Mapping.For(GetType()).TableName + "ID";
                return _fields.ContainsKey(key) ? _fields[key] : null;
            }
        }
    }

    /// <summary>A join of the owner's query: table1.column1 = table2.column2.</summary>
    public class Join
    {
        public Join(string table1, string table2, string column1, string column2)
        {
            Table1 = table1;
            Table2 = table2;
            Column1 = column1;
            Column2 = column2;
            Type = JoinType.Inner;
        }

        public string Table1 { get; private set; }
        public string Table2 { get; private set; }
        public string Column1 { get; private set; }
        public string Column2 { get; private set; }
        public JoinType Type { get; set; }
    }

    public class Joins : List<Join>
    {
    }

    /// <summary>A condition on one field or column of the query.</summary>
    public class Filter
    {
        public Filter(string name, object value) : this(name, FilterOperator.Equals, value) { }

        public Filter(string name, FilterOperator op, object value)
        {
            Name = name;
            Operator = op;
            Value = value;
        }

        public string Name { get; private set; }
        public FilterOperator Operator { get; private set; }
        public object Value { get; private set; }
    }

    /// <summary>A condition that a field's value is (or is not) one of a list.</summary>
    public class InFilter : Filter
    {
        private InFilter(string name, InOperator op, IEnumerable values) : base(name, FilterOperator.In, null)
        {
            InOperator = op;
            Values = new List<object>();
            if (values != null)
            {
                foreach (object value in values)
                {
                    Values.Add(value);
                }
            }
        }

        public InOperator InOperator { get; private set; }
        public List<object> Values { get; private set; }

        public static InFilter CreateNew(string name, InOperator op, IEnumerable values)
        {
            return new InFilter(name, op, values);
        }
    }

    public class Sort
    {
        public Sort(string name) : this(name, true) { }

        public Sort(string name, bool ascending)
        {
            Name = name;
            Ascending = ascending;
        }

        public string Name { get; private set; }
        public bool Ascending { get; private set; }
    }

    /// <summary>What a collection finds: the owner that describes the mapping, filters, sorts and a row limit.</summary>
    public class Query
    {
        private readonly List<Filter> _filters = new List<Filter>();
        private readonly List<Sort> _sorts = new List<Sort>();

        public PersistentObject Owner { get; set; }
        public List<Filter> Filters { get { return _filters; } }
        public List<Sort> Sorts { get { return _sorts; } }
        public int Max { get; set; }
        public AllowPagingType AllowPaging { get; set; }
    }

    public enum AllowPagingType { None, Forwards }

    /// <summary>A collection of persistent objects filled by Find from its query.</summary>
    public class PersistentObjectCollection : IEnumerable
    {
        private readonly Query _query = new Query();
        private readonly Joins _joins = new Joins();
        private readonly List<PersistentObject> _items = new List<PersistentObject>();

        /// <summary>The objects the last Find returned; a business-object collection fills them from its own table.</summary>
        protected List<PersistentObject> Items { get { return _items; } }

        public Query Query { get { return _query; } }

        public virtual PersistentObject Owner
        {
            get { return _query.Owner; }
            set { _query.Owner = value; }
        }

        public virtual Joins Joins { get { return _joins; } }

        public PersistentObject this[int index]
        {
            get { return _items[index]; }
            set { _items[index] = value; }
        }

        public PersistentObject First { get { return _items.Count > 0 ? _items[0] : null; } }
        public int Count { get { return _items.Count; } }
        public bool IsEmpty { get { return _items.Count == 0; } }
        public IEnumerator GetEnumerator() { return _items.GetEnumerator(); }

        /// <summary>Runs the query and replaces the items with the rows it returns.</summary>
        public virtual void Find()
        {
            PersistentObject owner = Owner;
            if (owner == null)
            {
                throw new InvalidOperationException("The query has no owner.");
            }
            Mapping mapping = Mapping.For(owner.GetType());
            _items.Clear();

            using (ObjectStoreDatabase.Open(out SqliteConnection connection))
            using (SqliteCommand command = connection.CreateCommand())
            {
                command.CommandText = new SqlBuilder(mapping, Joins, _query, command).Build();
                using (IDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        PersistentObject item = (PersistentObject)Activator.CreateInstance(owner.GetType());
                        int ordinal = 0;
                        foreach (MappedField mapped in mapping.Fields)
                        {
                            if (mapped.Selected)
                            {
                                object value = reader.GetValue(ordinal++);
                                item.Fields[mapped.Name].ValueRaw = value is DBNull ? null : ToDbType(value, mapped.DbType);
                            }
                        }
                        Sage.Common.DataAccess.View view = item as Sage.Common.DataAccess.View;
                        if (view != null)
                        {
                            view.RaiseAfterRead(true);
                        }
                        _items.Add(item);
                    }
                }
            }
        }

        /// <summary>SQLite keeps few storage classes; a value is handed on as the type its field declares.</summary>
        private static object ToDbType(object value, DbType dbType)
        {
            switch (dbType)
            {
                case DbType.Boolean: return Convert.ToBoolean(value);
                case DbType.Decimal: case DbType.Currency: return Convert.ToDecimal(value);
                case DbType.Double: return Convert.ToDouble(value);
                case DbType.Int64: return Convert.ToInt64(value);
                case DbType.Int32: return Convert.ToInt32(value);
                case DbType.Int16: return Convert.ToInt16(value);
                case DbType.Date: case DbType.DateTime: return Convert.ToDateTime(value);
                case DbType.String: return Convert.ToString(value);
                default: return value;
            }
        }
    }
}

namespace Sage.ObjectStore.Builder
{
    [AttributeUsage(AttributeTargets.Class, Inherited = true)]
    public class PersistentObjectAttribute : Attribute
    {
        public string TableName { get; set; }
    }

    /// <summary>Maps a property to a column (TableName.ColumnName) and names the Field member that holds it.</summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class MetaDataFieldAttribute : Attribute
    {
        public string Name { get; set; }
        public string TableName { get; set; }
        public string ColumnName { get; set; }
        public string FieldPropertyName { get; set; }
        public DbType DbType { get; set; }
        public bool IsIndexed { get; set; }
        public bool IsUnique { get; set; }
        public bool IsTransient { get; set; }
        public bool IsExpression { get; set; }
        public int Precision { get; set; }
    }
}

namespace Sage.ObjectStore
{
    /// <summary>Groups writes in one SQLite transaction, rolled back unless committed; one opened inside another joins it.</summary>
    public class PersistentObjectTransaction : IDisposable
    {
        private readonly SqliteTransaction _transaction;
        private bool _committed;

        public PersistentObjectTransaction()
        {
            if (ObjectStoreDatabase.Shared == null)
            {
                ObjectStoreDatabase.Shared = ObjectStoreDatabase.Open();
                _transaction = ObjectStoreDatabase.Shared.BeginTransaction();
            }
        }

        public void Commit()
        {
            if (_transaction != null && !_committed)
            {
                _transaction.Commit();
                _committed = true;
            }
        }

        public void Dispose()
        {
            if (_transaction != null && ObjectStoreDatabase.Shared != null)
            {
                if (!_committed)
                {
                    _transaction.Rollback();
                }
                ObjectStoreDatabase.Shared.Dispose();
                ObjectStoreDatabase.Shared = null;
            }
        }
    }
}
