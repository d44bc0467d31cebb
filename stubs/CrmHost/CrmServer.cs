// Stand-in for the CRM server: its SQLite database, its caption cache, and the one signed-in
// user's session. It lives in the host's domain; the objects handed to plugins wrap it.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Mono.Data.Sqlite;

namespace CrmHost
{
    public class CrmServer : IDisposable
    {
        public SqliteConnection Connection { get; private set; }
        public CrmUserSession Session { get; } = new CrmUserSession();
        public StringBuilder Log { get; } = new StringBuilder();
        // Captions added or removed through translation families live in the server's cache only.
        readonly Dictionary<string, Dictionary<string, string>> added = new Dictionary<string, Dictionary<string, string>>(StringComparer.OrdinalIgnoreCase);
        readonly HashSet<string> removed = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        int transactions;

        /// <summary>Opens the database; a new one gets crm.sql and then each plugin's *.sql from scriptDir.</summary>
        public static CrmServer Open(string database, string scriptDir)
        {
            bool fresh = database == ":memory:" || !File.Exists(database);
            var server = new CrmServer { Connection = new SqliteConnection("Data Source=" + database) };
            server.Connection.Open();
            if (fresh)
                foreach (string script in Directory.GetFiles(scriptDir, "*.sql").OrderBy(f => Path.GetFileName(f) == "crm.sql" ? "" : f))
                    server.Execute(File.ReadAllText(script));
            return server;
        }

        SqliteCommand Command(string sql, object[] args)
        {
            var cmd = Connection.CreateCommand();
            cmd.CommandText = sql;
            for (int i = 0; i < args.Length; i++)
                cmd.Parameters.AddWithValue("@p" + i, args[i] ?? DBNull.Value);
            return cmd;
        }

        public int Execute(string sql, params object[] args)
        {
            Log.AppendLine("SQL: " + sql);
            using (var cmd = Command(sql, args)) return cmd.ExecuteNonQuery();
        }

        public List<Dictionary<string, object>> Select(string sql, params object[] args)
        {
            Log.AppendLine("SQL: " + sql);
            var rows = new List<Dictionary<string, object>>();
            using (var cmd = Command(sql, args))
            using (var reader = cmd.ExecuteReader())
                while (reader.Read())
                {
                    var row = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
                    for (int i = 0; i < reader.FieldCount; i++)
                        row[reader.GetName(i)] = reader.IsDBNull(i) ? null : reader.GetValue(i);
                    rows.Add(row);
                }
            return rows;
        }

        public Dictionary<string, object> First(string sql, params object[] args) => Select(sql, args).FirstOrDefault();

        public long LastInsertId() => (long)First("SELECT last_insert_rowid() AS id")["id"];

        public HashSet<string> Columns(string table) =>
            new HashSet<string>(Select("PRAGMA table_info(" + table + ")").Select(r => (string)r["name"]), StringComparer.OrdinalIgnoreCase);

        public void Dispose() => Connection.Dispose();

        public void StartTransaction() { if (transactions++ == 0) Execute("BEGIN"); }
        public void Commit() { if (transactions > 0 && --transactions == 0) Execute("COMMIT"); }
        public void Rollback() { if (transactions > 0) { transactions = 0; Execute("ROLLBACK"); } }

        public string Translate(string family, string code)
        {
            if (code == null) return "";
            if (added.TryGetValue(family ?? "", out var codes) && codes.TryGetValue(code, out var text)) return text;
            if (removed.Contains(family + "\n" + code)) return code;
            var row = First("SELECT capt_us FROM custom_captions WHERE capt_family = @p0 AND capt_code = @p1 AND capt_deleted IS NULL", family, code);
            return row?["capt_us"] as string ?? code;
        }

        public List<string> Codes(string family)
        {
            var codes = Select("SELECT capt_code FROM custom_captions WHERE capt_family = @p0 AND capt_deleted IS NULL ORDER BY capt_order, capt_captionid", family)
                .Select(r => (string)r["capt_code"]).Where(c => !removed.Contains(family + "\n" + c)).ToList();
            if (added.TryGetValue(family, out var more))
                codes.AddRange(more.Keys.Where(c => !codes.Contains(c, StringComparer.OrdinalIgnoreCase)));
            return codes;
        }

        public void AddCaption(string family, string code, string text, bool replace)
        {
            if (!added.TryGetValue(family, out var codes)) added[family] = codes = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            if (replace || !codes.ContainsKey(code)) codes[code] = text;
            removed.Remove(family + "\n" + code);
        }

        public void RemoveCaption(string family, string code)
        {
            if (added.TryGetValue(family, out var codes)) codes.Remove(code);
            removed.Add(family + "\n" + code);
        }
    }
}
