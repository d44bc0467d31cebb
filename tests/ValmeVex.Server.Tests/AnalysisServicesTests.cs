using System;
using System.IO;
using System.Linq;
using Microsoft.AnalysisServices;
using ValmeVex.Server;
using Xunit;

namespace ValmeVex.Server.Tests
{
    /// <summary>
    /// Connect, list and process through the shared AMO connection, over the stand-in server
    /// serving a cube data file the test writes.
    /// </summary>
    public class AnalysisServicesTests
    {
        const string Cube = @"<Olap><Catalog Name='Warehouse' Description='BI cubes'><Cube Name='Sales'>
  <Dimension Name='Customer'><Level Name='Name'/><Member Name='Acme'/></Dimension>
  <Measure Name='Amount'/><Row Customer='Acme' Amount='5'/>{0}</Cube></Catalog><Catalog Name='Old'/></Olap>";

        [Fact]
        public void ConnectsListsAndProcesses()
        {
            string file = Path.Combine(Path.GetTempPath(), "amo-" + Guid.NewGuid().ToString("N") + ".xml");
            File.WriteAllText(file, string.Format(Cube, ""));
            try
            {
                Microsoft.AnalysisServices.Server server = AnalysisServices.ConnectToServer(file);
                Assert.True(server.Connected);
                Assert.Same(server, AnalysisServices.ConnectToServer(file.ToUpperInvariant()));
                Assert.Equal(file, server.Name);
                Assert.Equal(new[] { "Warehouse", "Old" }, server.Databases.Select(d => d.Name));

                Database db = AnalysisServices.GetDatabaseInstance(file, "Warehouse");
                Assert.Equal("BI cubes", db.Description);
                Assert.Equal(new[] { "Sales" }, db.Cubes.Select(c => c.Name));
                Assert.Equal(DateTime.MinValue, db.LastProcessed);
                Assert.Null(AnalysisServices.GetDatabaseInstance(file, "Missing"));

                // Processing a cube stamps it; processing the database reads the changed source again.
                db.Cubes.FindByName("Sales").Process();
                Assert.NotEqual(DateTime.MinValue, db.Cubes.FindByName("Sales").LastProcessed);
                File.WriteAllText(file, string.Format(Cube, "</Cube><Cube Name='Returns'>"));
                db.Process();
                Assert.Equal(new[] { "Sales", "Returns" }, db.Cubes.Select(c => c.Name));
                Assert.NotEqual(DateTime.MinValue, AnalysisServices.GetDatabaseInstance(file, "Warehouse").LastProcessed);

                AnalysisServices.Disconnect();
                Assert.False(AnalysisServices.GetServer().Connected);
            }
            finally
            {
                File.Delete(file);
            }
        }
    }
}
