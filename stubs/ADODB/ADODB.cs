// Stand-in for the ADODB COM library (ADO 2.x interop): the connection, command, recordset, field
// and property members that ValmeVex.AdomdProxy calls, served by the stand-in OLAP server
// (stubs/OlapStandIn). The connection's Data Source names the cube data file; Initial Catalog
// (or Catalog/Database) picks the database, the file's first catalog by default.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Runtime.CompilerServices;
using OlapStandIn;

[assembly: InternalsVisibleTo("ADOMD")]

namespace ADODB
{
    public enum ObjectStateEnum
    {
        adStateClosed = 0,
        adStateOpen = 1,
    }

    /// <summary>The OLAP schema rowsets, with ADO's names and numbers.</summary>
    public enum SchemaEnum
    {
        adSchemaCatalogs = 1,
        adSchemaCubes = 32,
        adSchemaDimensions = 33,
        adSchemaHierarchies = 34,
        adSchemaLevels = 35,
        adSchemaMeasures = 36,
        adSchemaProperties = 37,
        adSchemaMembers = 38,
        adSchemaFunctions = 40,
        adSchemaActions = 41,
        adSchemaSets = 43,
        // Rowsets of later servers that the callers ask for by name; ADO 2.x itself has no member for them.
        adSchemaKpis = 1001,
        adSchemaMeasureGroups = 1002,
    }

    public class Connection
    {
        int state;
        int transactions;
        readonly Properties properties;
        internal OlapSession Session;

        public Connection()
        {
            properties = new Properties(new[] { "DBMS Version", "Provider Version", "Current Catalog", "Data Source" }, OnPropertySet);
        }

        public string Provider { get; set; }
        string ConnectionString;
        public int State { get { return state; } }
        public Properties Properties { get { return properties; } }
        public string DefaultDatabase
        {
            get { return Session == null ? "" : Session.Catalog; }
            set { properties["Current Catalog"].Value = value; }
        }

        void OnPropertySet(Property p)
        {
            if (p.Name == "Current Catalog" && Session != null)
            {
                if (Session.Server.FindCatalog((string)p.Value) == null) throw new OlapException("Database '" + p.Value + "' does not exist.");
                Session.Catalog = (string)p.Value;
            }
        }

        public void Open(string ConnectionString, string UserID, string Password, int Options)
        {
            if (state == (int)ObjectStateEnum.adStateOpen) throw new InvalidOperationException("The connection is already open.");
            if (!string.IsNullOrEmpty(ConnectionString)) this.ConnectionString = ConnectionString;
            DbConnectionStringBuilder b = new DbConnectionStringBuilder { ConnectionString = this.ConnectionString ?? "" };
            object source, provider;
            if (!b.TryGetValue("Data Source", out source)) throw new OlapException("The connection string names no Data Source.");
            if (b.TryGetValue("Provider", out provider)) Provider = (string)provider;
            string catalog = null;
            foreach (string k in new[] { "Initial Catalog", "Catalog", "Database" })
            {
                object v;
                if (b.TryGetValue(k, out v)) catalog = (string)v;
            }
            Session = new OlapSession(OlapServer.Open((string)source), catalog);
            if (Session.Server.FindCatalog(Session.Catalog) == null) throw new OlapException("Database '" + catalog + "' does not exist.");
            properties.Set("DBMS Version", OlapServer.Version);
            properties.Set("Provider Version", OlapServer.Version);
            properties.Set("Current Catalog", Session.Catalog);
            properties.Set("Data Source", (string)source);
            state = (int)ObjectStateEnum.adStateOpen;
        }

        internal OlapSession OpenSession
        {
            get
            {
                if (state != (int)ObjectStateEnum.adStateOpen) throw new InvalidOperationException("Operation is not allowed when the object is closed.");
                return Session;
            }
        }

        public void Close()
        {
            if (state != (int)ObjectStateEnum.adStateOpen) throw new InvalidOperationException("Operation is not allowed when the object is closed.");
            state = (int)ObjectStateEnum.adStateClosed;
            Session = null;
        }

        public int BeginTrans() { OpenSession.BeginTransaction(); return ++transactions; }
        public void CommitTrans() { EndTrans(); Session.CommitTransaction(); }
        public void RollbackTrans() { EndTrans(); Session.RollbackTransaction(); }
        void EndTrans()
        {
            if (transactions == 0) throw new InvalidOperationException("No transaction is active.");
            transactions--;
        }

        /// <summary>The schema rowset, restricted as OLE DB for OLAP orders the restrictions.</summary>
        public Recordset OpenSchema(SchemaEnum Schema, object Restrictions)
        {
            return new Recordset(OpenSession.Rowset(Schema.ToString().Substring("adSchema".Length), Restrictions as object[]));
        }

        /// <summary>
        /// Runs an MDX statement and returns its answer flattened as ADO does: one column per
        /// member of the row tuples, then one column per column position.
        /// </summary>
        public Recordset Execute(string CommandText, out object RecordsAffected, int Options)
        {
            CellSetData cs = OpenSession.Execute(CommandText);
            RecordsAffected = 0;
            DataTable t = new DataTable();
            // A statement that defines or drops a member or set returns no rows.
            if (cs == null) return new Recordset(t);
            AxisData cols = cs.Axes.Count > 0 ? cs.Axes[0] : null;
            AxisData rows = cs.Axes.Count > 1 ? cs.Axes[1] : null;
            int rowDims = rows == null || rows.Positions.Count == 0 ? 0 : rows.Positions[0].Length;
            for (int i = 0; i < rowDims; i++)
                t.Columns.Add(rows.Positions[0][i].Level.UniqueName + ".[MEMBER_CAPTION]", typeof(object));
            if (cols != null)
                foreach (OlapMember[] p in cols.Positions)
                    t.Columns.Add(string.Join(".", p.Select(m => m.UniqueName)), typeof(object));
            else
                t.Columns.Add("Value", typeof(object));
            int nRows = rows == null ? 1 : rows.Positions.Count;
            int nCols = cols == null ? 1 : cols.Positions.Count;
            for (int r = 0; r < nRows; r++)
            {
                object[] values = new object[t.Columns.Count];
                for (int i = 0; i < rowDims; i++) values[i] = rows.Positions[r][i].Caption;
                for (int c = 0; c < nCols; c++) values[rowDims + c] = cs.Values[r * nCols + c] ?? DBNull.Value;
                t.Rows.Add(values);
            }
            return new Recordset(t);
        }
    }

    public class ConnectionClass : Connection
    {
    }

    public class Command
    {
        public string CommandText { get; set; }
        public Connection ActiveConnection { get; set; }
    }

    public class CommandClass : Command
    {
    }

    /// <summary>A forward-reading recordset over one rowset.</summary>
    public class Recordset
    {
        readonly DataTable table;
        int row;
        bool open = true;

        internal Recordset(DataTable table) { this.table = table; }

        public bool EOF { get { Check(); return row >= table.Rows.Count; } }
        public int RecordCount { get { Check(); return table.Rows.Count; } }

        /// <summary>The fields of the current record.</summary>
        public Fields Fields { get { Check(); return new Fields(table, row); } }

        public void MoveNext()
        {
            if (EOF) throw new InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.");
            row++;
        }

        public void Close()
        {
            Check();
            open = false;
        }

        void Check()
        {
            if (!open) throw new InvalidOperationException("Operation is not allowed when the object is closed.");
        }
    }

    public class Fields : IEnumerable
    {
        readonly DataTable table;
        readonly int row;

        internal Fields(DataTable table, int row) { this.table = table; this.row = row; }

        public int Count { get { return table.Columns.Count; } }

        public Field this[object Index]
        {
            get
            {
                DataColumn c = Index is string ? table.Columns[(string)Index] : table.Columns[Convert.ToInt32(Index)];
                if (c == null) throw new IndexOutOfRangeException("Item cannot be found in the collection corresponding to the requested name or ordinal.");
                return new Field(c.ColumnName, table, row, c.Ordinal);
            }
        }

        public IEnumerator GetEnumerator()
        {
            for (int i = 0; i < Count; i++) yield return this[i];
        }
    }

    public class Field
    {
        readonly DataTable table;
        readonly int row, column;

        internal Field(string name, DataTable table, int row, int column)
        {
            Name = name;
            this.table = table;
            this.row = row;
            this.column = column;
        }

        public string Name { get; private set; }

        public object Value
        {
            get
            {
                if (row < 0 || row >= table.Rows.Count) throw new InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.");
                return table.Rows[row][column];
            }
        }
    }

    public class Properties : IEnumerable
    {
        readonly List<Property> list = new List<Property>();
        readonly Action<Property> onSet;

        internal Properties(IEnumerable<string> names, Action<Property> onSet)
        {
            this.onSet = onSet;
            foreach (string n in names) list.Add(new Property(n, DBNull.Value, this));
        }

        internal Properties(IEnumerable<KeyValuePair<string, object>> values)
        {
            foreach (KeyValuePair<string, object> v in values) list.Add(new Property(v.Key, v.Value ?? DBNull.Value, this));
        }

        internal void Set(string name, object value) { list.First(p => p.Name == name).value = value; }
        internal void Changed(Property p) { if (onSet != null) onSet(p); }

        public int Count { get { return list.Count; } }

        public Property this[object Index]
        {
            get
            {
                Property p = Index is string ? list.FirstOrDefault(x => string.Equals(x.Name, (string)Index, StringComparison.OrdinalIgnoreCase)) : list[Convert.ToInt32(Index)];
                if (p == null) throw new IndexOutOfRangeException("Item cannot be found in the collection corresponding to the requested name or ordinal.");
                return p;
            }
        }

        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class Property
    {
        internal object value;
        readonly Properties owner;

        internal Property(string name, object value, Properties owner)
        {
            Name = name;
            this.value = value;
            this.owner = owner;
        }

        public string Name { get; private set; }

        public object Value
        {
            get { return value; }
            set
            {
                object old = this.value;
                this.value = value;
                try { owner.Changed(this); }
                catch { this.value = old; throw; }
            }
        }
    }
}
