// Stand-in for the ERP data-access layer: reads a view's attribute mapping and writes the SQL of its query.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Text;
using Mono.Data.Sqlite;
using Sage.Common.Data;
using Sage.Common.Expressions;
using Sage.ObjectStore.Builder;

namespace Sage.ObjectStore
{
    internal class MappedField
    {
        public string Name;
        public string Column;
        public FieldInfo Member;
        public bool Selected;
        public string Sql;
        public System.Data.DbType DbType;
    }

    /// <summary>The table and the mapped fields of a persistent object type.</summary>
    internal class Mapping
    {
        private static readonly Dictionary<Type, Mapping> _cache = new Dictionary<Type, Mapping>();

        public string TableName;
        public readonly List<MappedField> Fields = new List<MappedField>();

        public static Mapping For(Type type)
        {
            lock (_cache)
            {
                Mapping mapping;
                if (!_cache.TryGetValue(type, out mapping))
                {
                    mapping = new Mapping(type);
                    _cache[type] = mapping;
                }
                return mapping;
            }
        }

        private Mapping(Type type)
        {
            PersistentObjectAttribute table = (PersistentObjectAttribute)Attribute.GetCustomAttribute(type, typeof(PersistentObjectAttribute), true);
            TableName = table != null ? table.TableName : type.Name;

            List<KeyValuePair<PropertyInfo, MetaDataFieldAttribute>> expressions = new List<KeyValuePair<PropertyInfo, MetaDataFieldAttribute>>();
            foreach (PropertyInfo property in type.GetProperties(BindingFlags.Public | BindingFlags.Instance))
            {
                MetaDataFieldAttribute meta = (MetaDataFieldAttribute)Attribute.GetCustomAttribute(property, typeof(MetaDataFieldAttribute), true);
                if (meta == null)
                {
                    continue;
                }
                MappedField field = new MappedField();
                field.Name = meta.Name ?? property.Name;
                field.Column = meta.ColumnName ?? property.Name;
                field.Member = FindMember(type, meta.FieldPropertyName);
                field.Selected = !meta.IsTransient || meta.IsExpression;
                field.DbType = meta.DbType;
                field.Sql = Quote(meta.TableName ?? TableName) + "." + Quote(field.Column);
                Fields.Add(field);
                if (meta.IsExpression)
                {
                    expressions.Add(new KeyValuePair<PropertyInfo, MetaDataFieldAttribute>(property, meta));
                }
            }
            foreach (KeyValuePair<PropertyInfo, MetaDataFieldAttribute> pair in expressions)
            {
                ExpressionAttribute root = (ExpressionAttribute)Attribute.GetCustomAttribute(pair.Key, typeof(ExpressionAttribute));
                Fields.First(f => f.Name == (pair.Value.Name ?? pair.Key.Name)).Sql = ExpressionSql(pair.Key, root.ExpressionID);
            }
        }

        private static FieldInfo FindMember(Type type, string name)
        {
            for (Type t = type; name != null && t != null; t = t.BaseType)
            {
                FieldInfo member = t.GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.DeclaredOnly);
                if (member != null)
                {
                    return member;
                }
            }
            return null;
        }

        private string ExpressionSql(PropertyInfo property, string id)
        {
            foreach (FieldExpressionAttribute part in property.GetCustomAttributes(typeof(FieldExpressionAttribute), true))
            {
                if (part.ID == id)
                {
                    return ColumnSql(part.FieldName);
                }
            }
            foreach (BinaryExpressionAttribute part in property.GetCustomAttributes(typeof(BinaryExpressionAttribute), true))
            {
                if (part.ID == id)
                {
                    string[] operators = { " + ", " - ", " * ", " / " };
                    return "(" + ExpressionSql(property, part.LeftParameterID) + operators[(int)part.Operator] + ExpressionSql(property, part.RightParameterID) + ")";
                }
            }
            throw new InvalidOperationException("Expression part " + id + " of " + property.Name + " is not defined.");
        }

        public MappedField Find(string name)
        {
            return Fields.FirstOrDefault(f => string.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
                ?? Fields.FirstOrDefault(f => f.Selected && string.Equals(f.Column, name, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>The SQL of a field named by its field name or column name; other names are left to the database.</summary>
        public string ColumnSql(string name)
        {
            MappedField field = Find(name);
            if (field != null && field.Selected)
            {
                return field.Sql;
            }
            return string.Join(".", name.Split('.').Select(Quote).ToArray());
        }

        public static string Quote(string name)
        {
            return "\"" + name.Replace("\"", "\"\"") + "\"";
        }
    }

    /// <summary>Writes SELECT ... FROM ... JOIN ... WHERE ... ORDER BY ... LIMIT for a query, its values as parameters.</summary>
    internal class SqlBuilder
    {
        private readonly Mapping _mapping;
        private readonly List<Join> _joins;
        private readonly Query _query;
        private readonly SqliteCommand _command;

        public SqlBuilder(Mapping mapping, List<Join> joins, Query query, SqliteCommand command)
        {
            _mapping = mapping;
            _joins = joins;
            _query = query;
            _command = command;
        }

        public string Build()
        {
            StringBuilder sql = new StringBuilder("SELECT ");
            sql.Append(string.Join(", ", _mapping.Fields.Where(f => f.Selected).Select(f => f.Sql).ToArray()));
            sql.Append(" FROM ").Append(Mapping.Quote(_mapping.TableName));
            HashSet<string> tables = new HashSet<string>(StringComparer.OrdinalIgnoreCase) { _mapping.TableName };
            foreach (Join join in _joins)
            {
                // A join adds whichever of its two tables the query does not have yet.
                string table = tables.Contains(join.Table2) ? join.Table1 : join.Table2;
                tables.Add(table);
                sql.Append(join.Type == JoinType.Inner ? " INNER JOIN " : join.Type == JoinType.Left ? " LEFT JOIN " : " RIGHT JOIN ");
                sql.Append(Mapping.Quote(table)).Append(" ON ")
                   .Append(Mapping.Quote(join.Table1)).Append('.').Append(Mapping.Quote(join.Column1)).Append(" = ")
                   .Append(Mapping.Quote(join.Table2)).Append('.').Append(Mapping.Quote(join.Column2));
            }
            if (_query.Filters.Count > 0)
            {
                sql.Append(" WHERE ").Append(string.Join(" AND ", _query.Filters.Select(Condition).ToArray()));
            }
            if (_query.Sorts.Count > 0)
            {
                sql.Append(" ORDER BY ").Append(string.Join(", ", _query.Sorts.Select(s => _mapping.ColumnSql(s.Name) + (s.Ascending ? " ASC" : " DESC")).ToArray()));
            }
            if (_query.Max > 0)
            {
                sql.Append(" LIMIT ").Append(_query.Max);
            }
            return sql.ToString();
        }

        private string Condition(Filter filter)
        {
            string column = _mapping.ColumnSql(filter.Name);
            InFilter inFilter = filter as InFilter;
            if (inFilter != null || filter.Operator == FilterOperator.In)
            {
                IEnumerable values = inFilter != null ? inFilter.Values
                    : filter.Value is IEnumerable && !(filter.Value is string) ? (IEnumerable)filter.Value : new[] { filter.Value };
                string list = string.Join(", ", values.Cast<object>().Select(Parameter).ToArray());
                bool negate = inFilter != null && inFilter.InOperator == InOperator.NotIn;
                return column + (negate ? " NOT IN (" : " IN (") + list + ")";
            }
            if (filter.Value == null)
            {
                return column + (filter.Operator == FilterOperator.NotEquals ? " IS NOT NULL" : " IS NULL");
            }
            string op;
            switch (filter.Operator)
            {
                case FilterOperator.NotEquals: op = " <> "; break;
                case FilterOperator.GreaterThan: op = " > "; break;
                case FilterOperator.GreaterThanEquals: op = " >= "; break;
                case FilterOperator.LessThan: op = " < "; break;
                case FilterOperator.LessThanEquals: op = " <= "; break;
                case FilterOperator.Like: op = " LIKE "; break;
                default: op = " = "; break;
            }
            object value = filter.Value;
            MappedField field = _mapping.Find(filter.Name);
            if (field != null && value is string && (field.DbType == System.Data.DbType.Date || field.DbType == System.Data.DbType.DateTime))
            {
                // Dates arrive as text in the current culture and are compared as dates.
                value = DateTime.Parse((string)value);
            }
            return column + op + Parameter(value);
        }

        private string Parameter(object value)
        {
            string name = "@p" + _command.Parameters.Count;
            if (value is decimal)
            {
                // The SQLite provider binds a decimal as text, which never equals a computed number.
                value = (double)(decimal)value;
            }
            _command.Parameters.Add(new SqliteParameter(name, value));
            return name;
        }
    }
}
