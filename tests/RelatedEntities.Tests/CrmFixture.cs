using System;
using System.Diagnostics;
using System.IO;
using Xunit;
using CrmHost;

namespace RelatedEntities.Tests
{
    /// <summary>
    /// A fresh CRM database with two companies and three people, and the host program run on it.
    /// Each page runs in its own host process, as the plugin's domain is built from the process's own base.
    /// </summary>
    public sealed class CrmFixture : IDisposable
    {
        readonly string directory = AppDomain.CurrentDomain.BaseDirectory;
        readonly string database = Path.Combine(Path.GetTempPath(), "crm-" + Guid.NewGuid().ToString("N") + ".sqlite");
        public CrmServer Server { get; }

        public CrmFixture()
        {
            Server = CrmServer.Open(database, directory);
            Server.Execute("INSERT INTO Company (comp_name) VALUES ('Acme Ltd'), ('Globex')");
            Server.Execute("INSERT INTO Person (pers_firstname, pers_lastname) VALUES ('Ann', 'Smith'), ('Bob', 'Jones'), ('Cid', 'Brown')");
        }

        public string Run(string function, string query = "", string form = "")
        {
            var start = new ProcessStartInfo("mono", "CrmHost.exe \"" + database + "\" " + function + " \"" + query + "\" \"" + form + "\"")
            {
                UseShellExecute = false, RedirectStandardOutput = true, WorkingDirectory = directory
            };
            using (var host = Process.Start(start))
            {
                string html = host.StandardOutput.ReadToEnd();
                host.WaitForExit();
                Assert.Equal(0, host.ExitCode);
                return html;
            }
        }

        public long Count(string sql) => (long)Server.First("SELECT COUNT(*) AS n FROM " + sql)["n"];

        public object Value(string sql) => Server.First(sql)["v"];

        public long AddLink(string type, string entity1, string entity2, string relationship, string reciprocal)
        {
            Server.Execute("INSERT INTO RelatedEntityLinks (renl_type, renl_entity1, renl_entity2, renl_relationship, renl_reciprocal, renl_color) VALUES (@p0, @p1, @p2, @p3, @p4, '99CCFF')",
                type, entity1, entity2, "code_" + relationship, "code_" + reciprocal);
            long id = Server.LastInsertId();
            Server.Execute("INSERT INTO custom_captions (capt_family, capt_code, capt_us) VALUES ('RelatedEntityLink', @p0, @p1), ('RelatedEntityLink', @p2, @p3)",
                "code_" + relationship, relationship, "code_" + reciprocal, reciprocal);
            return id;
        }

        public long AddRelationship(long link, int entity1Id, int entity2Id, string notes)
        {
            Server.Execute("INSERT INTO RelatedEntityData (rend_relatedentitylinkid, rend_entity1id, rend_entity2id, rend_notes) VALUES (@p0, @p1, @p2, @p3)", link, entity1Id, entity2Id, notes);
            return Server.LastInsertId();
        }

        public void Dispose()
        {
            Server.Dispose();
            File.Delete(database);
        }
    }
}
