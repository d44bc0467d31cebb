using System;
using System.Data;
using System.IO;
using System.Linq;
using Microsoft.AnalysisServices.AdomdClient;
using ValmeVex.AdomdProxy;
using Xunit;

namespace ValmeVex.AdomdProxy.Tests
{
    /// <summary>
    /// The OLAP jobs through the MSOLAP.2 (ADODB/ADOMD) back end, over the stand-in server
    /// serving Shop.cube.xml.
    /// </summary>
    public class AdomdProxyTests : IDisposable
    {
        readonly BIConnection connection;

        public AdomdProxyTests()
        {
            string file = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Shop.cube.xml");
            connection = new BIConnection(Utilities.GetADOMDTypeFromProvider("MSOLAP.2"), "Provider=MSOLAP.2;Data Source=" + file);
            connection.Open();
        }

        public void Dispose()
        {
            connection.CleanUp(true);
        }

        [Fact]
        public void ConnectListsCatalogsAndCubes()
        {
            Assert.Equal(ConnectionState.Open, connection.State);
            Assert.StartsWith("8", connection.ServerVersion);
            Assert.Equal("Shop", connection.Database);

            DataTable catalogs = connection.GetSchemaDataSet(AdomdSchemaGuid.Catalogs).Tables[0];
            Assert.Equal(new[] { "Shop", "Archive" }, catalogs.Rows.Cast<DataRow>().Select(r => (string)r["CATALOG_NAME"]));

            Assert.Equal(2, connection.Cubes.Count);
            Assert.Equal(new[] { "Sales", "Stock" }, connection.Cubes.Cast<BICubeDef>().Select(c => c.Name));
            Assert.Equal("Sales by product and year", connection.Cubes["Sales"].Description);
        }

        [Fact]
        public void ReadsDimensionMembers()
        {
            BICubeDef cube = connection.Cubes["Sales"];
            BILevel items = cube.Dimensions["[Product]"].Hierarchies["[Product]"].Levels["[Product].[Item]"];
            Assert.Equal(3, items.MemberCount);

            BIMemberCollection members = items.GetMembers(0, 2);
            Assert.Equal(new[] { "[Product].[Bikes].[Road]", "[Product].[Bikes].[Mountain]" }, members.Cast<BIMember>().Select(m => m.UniqueName));

            BIMember bikes = cube.Dimensions["[Product]"].Hierarchies["[Product]"].Levels["[Product].[Category]"].GetMembers(-1, 0)[0];
            Assert.Equal("Bikes", bikes.Caption);
            Assert.Equal(2, bikes.ChildCount);

            DataTable children = connection.GetSchemaDataSet(AdomdSchemaGuid.Members, null, null, "Sales", null, null, null, null, null, "[Product].[Bikes]", null, null, 1).Tables[0];
            Assert.Equal(new[] { "Road", "Mountain" }, children.Rows.Cast<DataRow>().Select(r => (string)r["MEMBER_NAME"]));
        }

        [Fact]
        public void SchemaAndDatabaseRulesOfTheComBackEnd()
        {
            // Mining models have no ADO schema rowset, so the mapping refuses them.
            Exception e = Assert.ThrowsAny<Exception>(() => connection.GetSchemaDataSet(AdomdSchemaGuid.MiningModels));
            Assert.Equal("Cannot map AdomdSchemaGuid to SchemaEnum.", e.Message);
            // Member properties are ADO's adSchemaProperties rowset.
            Assert.Equal("PROPERTY_NAME", connection.GetSchemaDataSet(AdomdSchemaGuid.MemberProperties).Tables[0].Columns["PROPERTY_NAME"].ColumnName);
            Assert.Null(connection.Cubes["Nope"]);

            // Cubes are cached per database: switching and back gives the first collection again.
            BICubeDefCollection shop = connection.Cubes;
            connection.ChangeDatabase("Archive");
            Assert.Equal("Archive", connection.Database);
            Assert.Equal(0, connection.Cubes.Count);
            connection.ChangeDatabase("Shop");
            Assert.Same(shop, connection.Cubes);
        }

        [Fact]
        public void RunsMdxAndReadsCellsAndAxes()
        {
            BICubeDef cube = connection.Cubes["Sales"];
            BICommand command = new BICommand(
                "SELECT {[Year].[2023], [Year].[2024]} ON COLUMNS, NON EMPTY [Product].[Category].Members ON ROWS FROM [Sales] WHERE ([Measures].[Amount])",
                connection, cube);
            BICellSet cells = command.ExecuteCellSet();

            Assert.Equal(new[] { "2023", "2024" }, cells.Axes[0].Positions.Cast<BIPosition>().Select(p => p.Members[0].Caption));
            Assert.Equal(new[] { "Bikes", "Parts" }, cells.Axes[1].Positions.Cast<BIPosition>().Select(p => p.Members[0].Caption));
            Assert.Equal(4, cells.Cells.Count);
            Assert.Equal(100.0, cells.Cells[0, 0].Value);
            Assert.Equal("350.50", cells.Cells[1, 0].FormattedValue);
            Assert.Equal(12.0, cells.Cells[0, 1].Value);
            Assert.Null(cells.Cells[1, 1].Value);
        }

        [Fact]
        public void CellSetWithAnEmptyFirstAxisHasNoCells()
        {
            BICellSet cells = new BICommand(
                "SELECT NON EMPTY {[Year].[2024]} ON COLUMNS, {[Product].[Parts]} ON ROWS FROM [Sales] WHERE ([Measures].[Amount])",
                connection, connection.Cubes["Sales"]).ExecuteCellSet();

            Assert.Equal(0, cells.Axes[0].Positions.Count);
            Assert.Equal(1, cells.Axes[1].Positions.Count);
            Assert.Equal(0, cells.Cells.Count);
        }
    }
}
