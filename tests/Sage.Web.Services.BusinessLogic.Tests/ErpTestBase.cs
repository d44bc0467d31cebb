using System;
using System.IO;
using Mono.Data.Sqlite;
using Sage.Accounting;
using Sage.ObjectStore;
using Xunit;

// The tests share the ERP store's static path, so they run one at a time; the card-processing collection runs last
// (see CardProcessingTests).
[assembly: CollectionBehavior(DisableTestParallelization = true)]
[assembly: TestCollectionOrderer("Sage.Web.Services.BusinessLogic.Tests.CardProcessingLast", "Sage.Web.Services.BusinessLogic.Tests")]

namespace Sage.Web.Services.BusinessLogic.Tests
{
    /// <summary>Each test gets its own ERP company store with one company, "Demo".</summary>
    public abstract class ErpTestBase : IDisposable
    {
        private readonly string _database = Path.Combine(Path.GetTempPath(), "erp-" + Guid.NewGuid().ToString("N") + ".sqlite");

        protected ErpTestBase()
        {
            ObjectStoreDatabase.Path = _database;
            new Company { Name = "Demo" }.Update();
        }

        public virtual void Dispose()
        {
            SqliteConnection.ClearAllPools();
            File.Delete(_database);
        }

        protected static void Run(string sql)
        {
            using (SqliteConnection connection = ObjectStoreDatabase.Open())
            using (SqliteCommand command = new SqliteCommand(sql, connection))
            {
                command.ExecuteNonQuery();
            }
        }
    }
}
