// Stand-in for the CRM's record, entity and query objects (IeWareRecord, IeWareEntity, IeWareQuery):
// rows of the SQLite database, read when first used and written back by SaveChanges.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using FensaTec.Wrapper;

namespace CrmHost
{
    public class CrmRecord : MarshalByRefObject, IeWareEntity
    {
        readonly CrmServer server;
        readonly string table, from, where;
        string orderBy = "";
        List<Dictionary<string, object>> rows;
        int position;
        bool isNew, delete;
        readonly HashSet<string> changed = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

        /// <summary>The records of table (or "table,view" to read through the view) that match where.</summary>
        public CrmRecord(CrmServer server, string tableSpec, string where)
        {
            this.server = server;
            string[] names = tableSpec.Split(',');
            table = names[0].Trim();
            from = names[names.Length - 1].Trim();
            this.where = where;
        }

        /// <summary>A new record of table, inserted by its first SaveChanges.</summary>
        public CrmRecord(CrmServer server, string table) : this(server, table, null)
        {
            isNew = true;
            rows = new List<Dictionary<string, object>> { new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase) };
        }

        List<Dictionary<string, object>> Rows
        {
            get
            {
                if (rows == null)
                {
                    rows = server.Select("SELECT * FROM " + from + (string.IsNullOrEmpty(where) ? "" : " WHERE " + where)
                        + (orderBy == "" ? "" : " ORDER BY " + orderBy));
                    position = 0;
                }
                return rows;
            }
        }

        Dictionary<string, object> Current => position < Rows.Count ? Rows[position] : null;

        public string IdField => (string)server.First("SELECT bord_idfield FROM custom_tables WHERE bord_name = @p0", table)?["bord_idfield"];
        public bool eof => Current == null;
        public int RecordCount => Rows.Count;
        public int RecordID => Current != null && Current.TryGetValue(IdField ?? "", out var id) && id != null ? Convert.ToInt32(id) : -1;
        public string OrderBy { get => orderBy; set { orderBy = value ?? ""; if (!isNew) rows = null; } }
        public bool DeleteRecord { set => delete = value; }

        public object this[string FieldName]
        {
            get => Current != null && Current.TryGetValue(FieldName, out var value) ? value : null;
            set
            {
                if (Current == null) throw new InvalidOperationException("No current record in " + table);
                Current[FieldName] = value;
                changed.Add(FieldName);
            }
        }

        public string get_ItemAsString(string FieldName) => Convert.ToString(this[FieldName]);
        public void FirstRecord() => position = 0;
        public void NextRecord() => position++;

        public void SaveChanges()
        {
            string idField = IdField;
            if (delete)
                server.Execute("DELETE FROM " + table + " WHERE " + idField + " = @p0", RecordID);
            else
            {
                // Only the table's own columns are written; screen-only fields are left out.
                var columns = server.Columns(table);
                var fields = changed.Where(columns.Contains).ToList();
                var values = fields.Select(f => Current[f]).ToList();
                if (isNew)
                {
                    server.Execute("INSERT INTO " + table + (fields.Count == 0 ? " DEFAULT VALUES" : " (" + string.Join(", ", fields)
                        + ") VALUES (" + string.Join(", ", fields.Select((f, i) => "@p" + i)) + ")"), values.ToArray());
                    Current[idField] = server.LastInsertId();
                    isNew = false;
                }
                else if (fields.Count > 0)
                {
                    values.Add(RecordID);
                    server.Execute("UPDATE " + table + " SET " + string.Join(", ", fields.Select((f, i) => f + " = @p" + i))
                        + " WHERE " + idField + " = @p" + fields.Count, values.ToArray());
                }
            }
            changed.Clear();
        }

        public string RecordLock() => "";
        public string ErrorMessage() => "";
        public IEnumerator GetEnumerator() => throw CrmWebPage.Unsupported();
        public void UpdateFromBlock(string BlockName) => throw CrmWebPage.Unsupported();
        public void SetUpdateQuery() => throw CrmWebPage.Unsupported();
        public void SetWorkflowInfo(string vWorkflowName, string vWorkflowState) => throw CrmWebPage.Unsupported();
        public valbeRenEntityCollection GetCollection(string EntityName) => throw CrmWebPage.Unsupported();
    }

    public class CrmQuery : MarshalByRefObject, IeWareQuery, IeWareFieldValues
    {
        readonly CrmServer server;
        string sql;
        List<Dictionary<string, object>> rows;
        int position;

        public CrmQuery(CrmServer server) { this.server = server; }

        public string SQL { set => sql = value; }
        public int ExecSql() => server.Execute(sql);
        public void SelectSql() { rows = server.Select(sql); position = 0; }
        public bool eof => rows == null || position >= rows.Count;
        public void Next() => position++;
        public void NextRecord() => position++;
        public void Previous() => position--;
        public IeWareFieldValues FieldValue => this;
        object IeWareFieldValues.this[string FieldName] => !eof && rows[position].TryGetValue(FieldName, out var value) ? value : null;
        public IEnumerator GetEnumerator() => throw CrmWebPage.Unsupported();
    }
}
