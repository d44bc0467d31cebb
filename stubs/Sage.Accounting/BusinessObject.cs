// Stand-in for the ERP business-object layer: the base of every business object, collection and factory.
// An object keeps its values in Fields, one per column of its table, and Update writes them to the SQLite
// store that Sage.ObjectStore.ObjectStoreDatabase names (tables and columns are made on first use); every
// write stamps the row with the next OpLock, an 8-byte big-endian counter, so rows sort by change.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using Mono.Data.Sqlite;
using Sage.Common.Data;
using Sage.ObjectStore;

namespace Sage.Common.DataAccess
{
    public abstract class BusinessObject : PersistentObject, IDisposable
    {
        private readonly Dictionary<string, object> _children = new Dictionary<string, object>();

        /// <summary>The table that holds objects of this type.</summary>
        public virtual string TableName { get { return GetType().Name; } }

        public string KeyColumn { get { return TableName + "ID"; } }

        /// <summary>Another name of the key column, as the persistent base names its key property.</summary>
        public virtual string KeyAlias { get { return GetType().Name; } }

        /// <summary>
        /// The column a filter or sort names: the key under "PrimaryKey", the key alias or the table's name, XDbKey as XID,
        /// and a reference by its XID column.
        /// </summary>
        public string ColumnFor(string name, ICollection<string> columns)
        {
            if (string.Equals(name, "PrimaryKey", StringComparison.OrdinalIgnoreCase) || string.Equals(name, KeyAlias, StringComparison.OrdinalIgnoreCase)
                || string.Equals(name, TableName, StringComparison.OrdinalIgnoreCase))
            {
                return KeyColumn;
            }
            if (name.EndsWith("DbKey"))
            {
                return name.Substring(0, name.Length - 5) + "ID";
            }
            return !columns.Contains(name) && columns.Contains(name + "ID") ? name + "ID" : name;
        }

        public override Field PrimaryKey { get { return F(KeyColumn); } }

        public byte[] OpLock { get { return F("OpLock").GetBinary(); } }

        public bool IsNew { get { return PrimaryKey.GetInt64() == 0; } }

        public bool IsDirty { get; set; }

        public bool IsValidPrimaryKey() { return !IsNew; }

        /// <summary>The field of a column, made on first use.</summary>
        public Field F(string column)
        {
            if (!Fields.ContainsKey(column))
            {
                Fields.Add(new Field(column));
            }
            return Fields[column];
        }

        protected T Get<T>([CallerMemberName] string column = null)
        {
            return Store.To<T>(F(column).ValueRaw);
        }

        protected void Set(object value, [CallerMemberName] string column = null)
        {
            F(column).ValueRaw = value;
            IsDirty = true;
        }

        /// <summary>An object this one refers to by the key in the given column.</summary>
        protected T GetRef<T>(string column) where T : BusinessObject, new()
        {
            object child;
            if (_children.TryGetValue(column, out child))
            {
                return (T)child;
            }
            long key = F(column).GetInt64();
            T found = key == 0 ? null : Store.Fetch<T>(key);
            _children[column] = found;
            return found;
        }

        protected void SetRef(BusinessObject value, string column)
        {
            _children[column] = value;
            F(column).ValueRaw = value == null ? (object)null : value.PrimaryKey.GetInt64();
            IsDirty = true;
        }

        /// <summary>The objects of a child collection whose column holds this object's key; kept and saved with this object.</summary>
        protected TC Children<TC>(string column, [CallerMemberName] string name = null) where TC : PersistentObjectCollection, IChildCollection, new()
        {
            object children;
            if (!_children.TryGetValue("*" + name, out children))
            {
                TC collection = new TC();
                collection.SetParent(this, column);
                if (!IsNew)
                {
                    collection.Query.Filters.Add(new Filter(column, PrimaryKey.GetInt64()));
                    collection.Find();
                }
                _children["*" + name] = children = collection;
            }
            return (TC)children;
        }

        /// <summary>Writes the object, then the objects it refers to that are new and its child collections.</summary>
        public virtual void Update()
        {
            foreach (KeyValuePair<string, object> pair in _children.Where(p => !p.Key.StartsWith("*")).ToList())
            {
                BusinessObject child = pair.Value as BusinessObject;
                if (child != null && child.IsNew && child != this)
                {
                    child.Update();
                }
                if (child != null)
                {
                    F(pair.Key).ValueRaw = child.PrimaryKey.GetInt64();
                }
            }
            Store.Save(this);
            IsDirty = false;
            foreach (IChildCollection children in _children.Values.OfType<IChildCollection>())
            {
                children.SaveAll();
            }
        }

        /// <summary>The delete-log name of an object the CRM follows; null for others.</summary>
        protected virtual string DeleteLogName { get { return null; } }

        /// <summary>The key of the object this one belongs to, kept in the delete log.</summary>
        protected virtual object DeleteLogParentKey { get { return null; } }

        /// <summary>Deletes the row; an object the CRM follows leaves an entry in the delete log.</summary>
        public virtual void Delete()
        {
            Store.Delete(this);
            if (DeleteLogName != null)
            {
                Sage.Accounting.Integration.CRM.DeleteLog entry = new Sage.Accounting.Integration.CRM.DeleteLog();
                entry.EntityName = DeleteLogName;
                entry.ForeignID = PrimaryKey.GetString();
                entry.ParentKey = Convert.ToString(DeleteLogParentKey);
                entry.Update();
            }
        }

        public void Read() { }

        public virtual void Dispose() { }
    }

    public interface IChildCollection
    {
        void SetParent(BusinessObject parent, string column);
        void SaveAll();
    }

    /// <summary>The objects of one type that the query finds in their table.</summary>
    public class BusinessObjectCollection<T> : PersistentObjectCollection, IChildCollection, IDisposable where T : BusinessObject, new()
    {
        private BusinessObject _parent;
        private string _parentColumn;

        public BusinessObjectCollection()
        {
            Query.Owner = new T();
        }

        private bool _found;

        /// <summary>The object at the position; a collection not yet found runs its query first.</summary>
        public new T this[int index]
        {
            get
            {
                FindOnce();
                return (T)Items[index];
            }
        }
        public new T First { get { FindOnce(); return (T)base.First; } }

        private void FindOnce()
        {
            if (!_found && _parent == null)
            {
                Find();
            }
        }

        public override void Find()
        {
            _found = true;
            Items.Clear();
            Items.AddRange(FindItems());
        }

        /// <summary>The objects the query finds, and a new one: of type T, or of the type a derived collection holds.</summary>
        protected virtual IEnumerable<T> FindItems() { return Store.Find<T>(Query); }
        protected virtual T NewItem() { return new T(); }

        /// <summary>A new object of the collection; a child collection's object refers to its parent.</summary>
        public virtual T AddNew()
        {
            T item = NewItem();
            if (_parent != null)
            {
                item.F(_parentColumn).ValueRaw = _parent.PrimaryKey.GetInt64();
            }
            Items.Add(item);
            return item;
        }

        public void Add(T item) { Items.Add(item); }

        /// <summary>Takes the object out of the collection and the store.</summary>
        public void Remove(T item)
        {
            Items.Remove(item);
            if (!item.IsNew)
            {
                item.Delete();
            }
        }

        public void Clear() { Items.Clear(); }

        void IChildCollection.SetParent(BusinessObject parent, string column)
        {
            _parent = parent;
            _parentColumn = column;
        }

        void IChildCollection.SaveAll()
        {
            foreach (T item in Items)
            {
                item.F(_parentColumn).ValueRaw = _parent.PrimaryKey.GetInt64();
                item.Update();
            }
        }

        public void Dispose() { }
    }

    /// <summary>Makes and fetches objects of one type: XFactory.Factory.CreateNew() / Fetch(key).</summary>
    public class BusinessObjectFactory<T, TFactory> where T : BusinessObject, new() where TFactory : new()
    {
        private static readonly TFactory _factory = new TFactory();

        public static TFactory Factory { get { return _factory; } }

        public virtual T CreateNew() { return new T(); }

        public T Fetch(DbKey key) { return Fetch((long)key); }

        public virtual T Fetch(long key) { return Store.Fetch<T>(key); }

        /// <summary>The first object whose column holds the value, or null.</summary>
        protected T FetchBy(string column, object value)
        {
            Query query = new Query();
            query.Filters.Add(new Filter(column, value));
            return Store.Find<T>(query).FirstOrDefault();
        }

        /// <summary>The single object of a ledger or settings table, made on first use.</summary>
        public T Fetch()
        {
            T found = Store.Find<T>(new Query()).FirstOrDefault();
            if (found == null)
            {
                found = new T();
                found.Update();
            }
            return found;
        }
    }

    /// <summary>Makes empty collections: XsFactory.Factory.CreateNew().</summary>
    public class CollectionFactory<TCollection, TFactory> where TCollection : new() where TFactory : new()
    {
        private static readonly TFactory _factory = new TFactory();

        public static TFactory Factory { get { return _factory; } }

        public TCollection CreateNew() { return new TCollection(); }
    }

    /// <summary>Reads and writes business objects in the ObjectStore's SQLite database.</summary>
    public static class Store
    {
        private static string Q(string name) { return "\"" + name.Replace("\"", "\"\"") + "\""; }

        public static T To<T>(object value)
        {
            Type type = Nullable.GetUnderlyingType(typeof(T)) ?? typeof(T);
            if (value == null || value is DBNull)
            {
                return type == typeof(string) ? (T)(object)string.Empty : default(T);
            }
            if (type.IsInstanceOfType(value))
            {
                return (T)value;
            }
            if (type.IsEnum)
            {
                return (T)Enum.ToObject(type, Convert.ToInt64(value));
            }
            if (type == typeof(DbKey))
            {
                return (T)(object)new DbKey(Convert.ToInt64(value));
            }
            return (T)Convert.ChangeType(value, type);
        }

        private static object ToDb(object value)
        {
            if (value is Enum) return Convert.ToInt64(value);
            if (value is DbKey) return ((DbKey)value).Value;
            if (value is decimal) return (double)(decimal)value;
            if (value is BusinessObject) return ((BusinessObject)value).PrimaryKey.GetInt64();
            if (value is Field) return ToDb(((Field)value).ValueRaw);
            return value;
        }

        private static void Run(SqliteConnection connection, string sql, params object[] values)
        {
            using (SqliteCommand command = new SqliteCommand(sql, connection))
            {
                for (int i = 0; i < values.Length; i++)
                {
                    command.Parameters.Add(new SqliteParameter("@p" + i, ToDb(values[i])));
                }
                command.ExecuteNonQuery();
            }
        }

        /// <summary>Makes the table and any of the columns it lacks.</summary>
        private static HashSet<string> Ensure(SqliteConnection connection, string table, string key, IEnumerable<string> columns)
        {
            Run(connection, "CREATE TABLE IF NOT EXISTS " + Q(table) + " (" + Q(key) + " INTEGER PRIMARY KEY, \"OpLock\" BLOB)");
            HashSet<string> existing = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            using (SqliteCommand command = new SqliteCommand("PRAGMA table_info(" + Q(table) + ")", connection))
            using (SqliteDataReader reader = command.ExecuteReader())
            {
                while (reader.Read())
                {
                    existing.Add(reader.GetString(1));
                }
            }
            foreach (string column in columns.Where(c => !existing.Contains(c)).Distinct(StringComparer.OrdinalIgnoreCase).ToList())
            {
                Run(connection, "ALTER TABLE " + Q(table) + " ADD COLUMN " + Q(column));
                existing.Add(column);
            }
            return existing;
        }

        /// <summary>The next change stamp of the company: a counter kept in the store, as 8 big-endian bytes.</summary>
        public static byte[] NextOpLock(SqliteConnection connection)
        {
            Run(connection, "CREATE TABLE IF NOT EXISTS \"OpLockCounter\" (\"Value\" INTEGER)");
            Run(connection, "INSERT INTO \"OpLockCounter\" SELECT 0 WHERE NOT EXISTS (SELECT 1 FROM \"OpLockCounter\")");
            Run(connection, "UPDATE \"OpLockCounter\" SET \"Value\" = \"Value\" + 1");
            using (SqliteCommand command = new SqliteCommand("SELECT \"Value\" FROM \"OpLockCounter\"", connection))
            {
                byte[] bytes = BitConverter.GetBytes(Convert.ToInt64(command.ExecuteScalar()));
                Array.Reverse(bytes);
                return bytes;
            }
        }

        public static void Save(BusinessObject item)
        {
            using (ObjectStoreDatabase.Open(out SqliteConnection connection))
            {
                List<Field> fields = item.Fields.Where(f => f.Name != item.KeyColumn && f.Name != "OpLock").ToList();
                Ensure(connection, item.TableName, item.KeyColumn, fields.Select(f => f.Name));
                item.F("OpLock").ValueRaw = NextOpLock(connection);
                List<object> values = fields.Select(f => f.ValueRaw).ToList();
                values.Add(item.OpLock);
                string columns = string.Join(", ", fields.Select(f => Q(f.Name)).Concat(new[] { "\"OpLock\"" }).ToArray());
                string parameters = string.Join(", ", values.Select((v, i) => "@p" + i).ToArray());
                if (item.IsNew)
                {
                    Run(connection, "INSERT INTO " + Q(item.TableName) + " (" + columns + ") VALUES (" + parameters + ")", values.ToArray());
                    using (SqliteCommand command = new SqliteCommand("SELECT last_insert_rowid()", connection))
                    {
                        item.PrimaryKey.ValueRaw = Convert.ToInt64(command.ExecuteScalar());
                    }
                }
                else
                {
                    values.Add(item.PrimaryKey.GetInt64());
                    Run(connection, "INSERT OR REPLACE INTO " + Q(item.TableName) + " (" + Q(item.KeyColumn) + ", " + columns + ") VALUES (@p" + (values.Count - 1) + ", " + parameters + ")", values.ToArray());
                }
            }
        }

        public static void Delete(BusinessObject item)
        {
            using (ObjectStoreDatabase.Open(out SqliteConnection connection))
            {
                Ensure(connection, item.TableName, item.KeyColumn, new string[0]);
                Run(connection, "DELETE FROM " + Q(item.TableName) + " WHERE " + Q(item.KeyColumn) + " = @p0", item.PrimaryKey.GetInt64());
            }
        }

        public static T Fetch<T>(long key) where T : BusinessObject, new()
        {
            Query query = new Query();
            query.Filters.Add(new Filter(new T().KeyColumn, key));
            return Find<T>(query).FirstOrDefault();
        }

        /// <summary>The objects whose columns meet the query's filters, in its sort order, at most Max.</summary>
        public static List<T> Find<T>(Query query) where T : BusinessObject, new()
        {
            T owner = new T();
            List<T> found = new List<T>();
            using (ObjectStoreDatabase.Open(out SqliteConnection connection))
            using (SqliteCommand command = connection.CreateCommand())
            {
                HashSet<string> columns = Ensure(connection, owner.TableName, owner.KeyColumn, new string[0]);
                Func<string, string> column = name => owner.ColumnFor(name, columns);
                Ensure(connection, owner.TableName, owner.KeyColumn, query.Filters.Select(f => column(f.Name)).Concat(query.Sorts.Select(s => column(s.Name))));
                List<string> conditions = new List<string>();
                foreach (Filter filter in query.Filters)
                {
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
                    string name = "@p" + command.Parameters.Count;
                    object value = ToDb(filter.Value);
                    long key;
                    if (value is string && column(filter.Name).EndsWith("ID") && long.TryParse((string)value, out key))
                    {
                        // Keys are stored as integers; a key given as text is compared as one.
                        value = key;
                    }
                    command.Parameters.Add(new SqliteParameter(name, value));
                    conditions.Add(filter.Value == null ? Q(column(filter.Name)) + " IS NULL" : Q(column(filter.Name)) + op + name);
                }
                command.CommandText = "SELECT * FROM " + Q(owner.TableName)
                    + (conditions.Count > 0 ? " WHERE " + string.Join(" AND ", conditions.ToArray()) : "")
                    + (query.Sorts.Count > 0 ? " ORDER BY " + string.Join(", ", query.Sorts.Select(s => Q(column(s.Name)) + (s.Ascending ? " ASC" : " DESC")).ToArray()) : "")
                    + (query.Max > 0 ? " LIMIT " + query.Max : "");
                using (SqliteDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        T item = new T();
                        for (int i = 0; i < reader.FieldCount; i++)
                        {
                            item.F(reader.GetName(i)).ValueRaw = reader.IsDBNull(i) ? null : reader.GetValue(i);
                        }
                        item.IsDirty = false;
                        found.Add(item);
                    }
                }
            }
            return found;
        }
    }
}
