using System;
using System.Data.SqlClient;
using System.IO;
using Microsoft.AnalysisServices;
using ValmeVex.Database.SQL;
using Xunit;

namespace ValmeVex.Database.SQL.Tests
{
    public class DBSetupTests
    {
        /// <summary>SQL Server can't be had here: creating the warehouse stops at the connection with its error.</summary>
        [Fact]
        public void CreatingTheWarehouseStopsAtTheConnection()
        {
            DBSetup setup = new DBSetup { DatabaseName = "AcmeDWH" };
            Assert.Throws<SqlException>(() => setup.CreateNew("127.0.0.1,1", "AcmeDWH", "sa", "x"));
        }

        /// <summary>The embedded XMLA, named for the company's cube database, creates it on the server.</summary>
        [Fact]
        public void TheCubeDatabaseIsCreatedFromTheEmbeddedScript()
        {
            string cubeFile = Path.Combine(Path.GetTempPath(), "dbsetup-" + Guid.NewGuid().ToString("N") + ".xml");
            File.WriteAllText(cubeFile, "<Olap><Catalog Name='Other'/></Olap>");
            try
            {
                Server server = new Server();
                server.Connect(cubeFile);
                new DBSetup().CreateOrUpdateAnalysisServicesDB(server, "Provider=SQLOLEDB.1;Data Source=" + server.Name, "Acme BI");
                Assert.NotNull(server.Databases.FindByName("Acme BI"));
                Assert.Null(server.Databases.FindByName("BI"));
                server.Disconnect();
            }
            finally
            {
                File.Delete(cubeFile);
            }
        }
    }
}
