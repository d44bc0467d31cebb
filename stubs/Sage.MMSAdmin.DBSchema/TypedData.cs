// Stand-in for the admin framework's schema library (Sage.MMSAdmin.DBSchema): the typed DataSets the
// admin web service exchanges. This file holds the shared base of the typed sets, tables and rows;
// Schema.cs declares the sets themselves (tables and columns the callers use).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Reflection;

namespace Sage.MMSAdmin.DBSchema
{
    public abstract class TypedDataSet : DataSet
    {
        /// <summary>Copies the rows of a plain DataSet (as a client sends it) into a typed set.</summary>
        protected static T Merge<T>(T target, DataSet source) where T : TypedDataSet
        {
            target.EnforceConstraints = false;
            if (source != null)
                foreach (DataTable table in source.Tables)
                    if (target.Tables.Contains(table.TableName))
                        target.Tables[table.TableName].Merge(table, false, MissingSchemaAction.Ignore);
            return target;
        }
    }

    public abstract class TypedTable<TRow> : DataTable, IEnumerable<TRow> where TRow : DataRow
    {
        protected TypedTable() { }

        /// <summary>Columns as name, type pairs; a key column name makes the primary key.</summary>
        protected TypedTable(string name, string key, params object[] columns) : base(name)
        {
            for (int i = 0; i < columns.Length; i += 2)
                Columns.Add((string)columns[i], (Type)columns[i + 1]);
            if (key != null)
                PrimaryKey = new[] { Columns[key] };
        }

        public TRow this[int index] { get { return (TRow)Rows[index]; } }

        public int Count { get { return Rows.Count; } }

        protected TRow Find(object key) { return (TRow)Rows.Find(key); }

        protected override Type GetRowType() { return typeof(TRow); }

        protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
        {
            return (TRow)Activator.CreateInstance(typeof(TRow), BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, new object[] { builder }, null);
        }

        protected override DataTable CreateInstance() { return (DataTable)Activator.CreateInstance(GetType()); }

        public IEnumerator<TRow> GetEnumerator()
        {
            foreach (DataRow row in Rows)
                if (row.RowState != DataRowState.Deleted)
                    yield return (TRow)row;
        }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    public abstract class TypedRow : DataRow
    {
        protected TypedRow(DataRowBuilder builder) : base(builder) { }

        protected T Get<T>(string column)
        {
            object value = this[column];
            if (value == DBNull.Value)
                throw new StrongTypingException("The value for column '" + column + "' in table '" + Table.TableName + "' is DBNull.", null);
            return (T)value;
        }

        protected void Set(string column, object value) { this[column] = value ?? DBNull.Value; }

        protected void SetNull(string column) { this[column] = DBNull.Value; }
    }
}
