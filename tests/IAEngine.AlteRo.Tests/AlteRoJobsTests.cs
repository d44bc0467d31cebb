using System;
using System.Collections;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Text;
using AlteRo;
using IAEngine.IAEngineEnum;
using IAEngine.IAUserCommand;
using IAEngine.IAUserSession;
using IAServiceCore;
using Microsoft.Win32;
using OpenMcdf;
using Xunit;

namespace IAEngine.AlteRo.Tests
{
    // One class, so the tests run in turn: they share the hosted report server, the registry
    // values below and the engine's static link table.
    public class AlteRoJobsTests : IDisposable
    {
        static readonly string Root = Path.Combine(Path.GetTempPath(), "IAEngineAlteRoTests");
        static readonly string Here = AppDomain.CurrentDomain.BaseDirectory;
        const string Regions = "/Sales/Regions";
        readonly object _fileRoot, _optimize;

        // The store root (rendered files go to its Temp folder) and the options (RS-MHTML) that
        // IAService reads; what was there is put back after each test.
        public AlteRoJobsTests()
        {
            ReportServerHost.Start();
            Directory.CreateDirectory(Path.Combine(ReportServerHost.Catalog, "Sales"));
            Directory.CreateDirectory(Root);
            RegistryKey key = IAService.OurRootKey.CreateSubKey(IAService.OurKey);
            _fileRoot = key.GetValue("FileRoot");
            _optimize = key.GetValue("Optimize");
            key.SetValue("FileRoot", Root);
            Options("");
        }

        public void Dispose()
        {
            RegistryKey key = IAService.OurRootKey.CreateSubKey(IAService.OurKey);
            foreach (var v in new[] { Tuple.Create("FileRoot", _fileRoot), Tuple.Create("Optimize", _optimize) })
                if (v.Item2 == null) key.DeleteValue(v.Item1, false); else key.SetValue(v.Item1, v.Item2);
        }

        static void Options(string o)
        {
            IAService.OurRootKey.CreateSubKey(IAService.OurKey).SetValue("Optimize", o);
        }

        static IASQLRS Published()
        {
            IASQLRS rs = new IASQLRS(ReportServerHost.Url);
            Assert.Null(rs.Publish("/Sales", "Regions", File.ReadAllBytes(Path.Combine(Here, "Regions.rdl")), "Sales by region"));
            return rs;
        }

        static byte[] WorkbookBytes(string xlsFile)
        {
            using (RootStorage root = RootStorage.OpenRead(xlsFile))
            using (CfbStream s = root.OpenStream("Workbook"))
            {
                MemoryStream m = new MemoryStream();
                s.CopyTo(m);
                return m.ToArray();
            }
        }

        static string WorkbookText(string xlsFile)
        {
            byte[] b = WorkbookBytes(xlsFile);
            return Encoding.Unicode.GetString(b) + Encoding.Unicode.GetString(b, 1, b.Length - 1) + Encoding.GetEncoding(28591).GetString(b);
        }

        static IASession Session()
        {
            IASource src = new IASource();
            src.Login("MSOLAP.2", Path.Combine(Here, "Shop.cube.xml"));
            return src.Catalog("Shop").Cubes["Sales"].CreateSession();
        }

        [Fact]
        public void J9_BrowsePublishMakeADataSourceSetParametersAndRender()
        {
            IASQLRS rs = Published();
            Assert.True(rs.MakeDataSource("/Sales/Shop", null, "Data Source=127.0.0.1;Initial Catalog=Shop"));
            Assert.Equal(new[,] { { "+Sales", "/Sales" } }, rs.Directory(null, null));
            Assert.Equal(new[,] { { " Regions", Regions } }, rs.Directory("/Sales", null));
            Assert.Equal(new[,] { { " Shop", "/Sales/Shop" } }, rs.DirectoryOfSources("/Sales", null));
            Assert.True(rs.ReportExists(Regions));
            Assert.False(rs.ReportExists("/Sales/Shop"));
            Assert.Equal(new[] { "HTML4.0", "MHTML", "EXCEL" }, rs.ExtensionsAvailable());

            // City's valid values follow Region, so setting Region drops the City set before it.
            Assert.Equal(new[] { "+Region", " City" }, rs.web_ParametersFor(Regions));
            rs.SetParameterValueFor(Regions, "City", "N2");
            rs.SetParameterValueFor(Regions, "Region", "S");
            Assert.False(rs.CurrentParameters().Contains("City"));
            string prompt, type;
            Assert.Equal(new[,] { { "South Central", "South Coast" }, { "S1", "S2" } }, rs.ParameterValuesFor(Regions, "City", out prompt, out type));
            Assert.Equal("S", rs.ParameterValueForCaption(Regions, "Region", "South"));

            // The HTML render and the workbook both send the set values.
            Assert.Contains("Sales for South Central", rs.RenderAsHTML(Regions, null));
            string error;
            string xls = rs.RenderAsXL(out error);
            Assert.Null(error);
            Assert.EndsWith(".xls", xls);
            Assert.Contains("Sales for South Central", WorkbookText(xls));
            Assert.Equal("S1", rs.CurrentParameters()["City"]);
        }

        [Fact]
        public void J9_AFailedRenderGoesBackToTheLastValuesThatRendered()
        {
            IASQLRS rs = Published();
            rs.Report = Regions;
            rs.SetParameterValueFor("Region", "S");
            string error;
            Assert.NotNull(rs.RenderAsXL(out error));
            rs.SetParameterValueFor("City", "X9");
            string xls = rs.RenderAsXL(out error);
            Assert.Equal("S1", rs.CurrentParameters()["City"]);
            Assert.Contains("Sales for South Central", WorkbookText(xls));
        }

        [Fact]
        public void J10_MembersSetLinkedParametersAndRenderedLinksAreRewritten()
        {
            IASQLRS rs = Published();
            rs.Report = Regions;
            rs.YourRef = "Q1";
            RSLinking link = rs.CreateLinkToParameter("Shop", "Sales", "[Product]", Regions, "Region");
            link.LinkListPairFromText("Road,S\nMountain,N\n");
            IASession s = Session();
            IAMember road = s.LookupMember("[Product].[Bikes].[Road]");
            Assert.Equal("S", rs.GetParameterValueFromMember(link, road));

            string[] reports, names, cells;
            Assert.True(RSLinking.SliceChange("Shop", "Sales", "[Product]", road, out reports, out names, out cells));
            Assert.Equal(new[] { Regions }, reports);
            Assert.Equal("S", rs.CurrentParameters()["Region"]);

            // MHTML: the drill-through link in the HTML part becomes an IADrillRS formula.
            Options("RS-MHTML");
            ArrayList hlinks;
            string error;
            string[] lines = File.ReadAllLines(rs.RenderAsXL(out hlinks, out error));
            int at = Array.FindIndex(lines, l => l.StartsWith("Content-Location")) + 2;
            string html = Encoding.UTF8.GetString(Convert.FromBase64String(string.Concat(lines.Skip(at).TakeWhile(l => l.Length > 0))));
            Assert.Matches("=IADrillRS\\(\"Q1\".\"Road\".\"/Sales/Detail\".\"Region=S;\"\\)", html);

            // Excel: the HLINK records are listed as row, column, sheet, report and parameters.
            Options("");
            rs.RenderAsXL(out hlinks, out error);
            Assert.Equal(new object[] { 1, 0, "Sheet1", "/Sales/Detail", "Region=S;" }, (object[])Assert.Single(hlinks));

            // RS-SP2: the HLINK becomes an IADRILLRS formula in a workbook written anew.
            Options("RS-SP2");
            string sp2 = rs.RenderAsXL(out hlinks, out error);
            Assert.Null(hlinks);
            Assert.Contains("IADRILLRS", WorkbookText(sp2));
            Assert.Contains("Q1", WorkbookText(sp2));

            string file = Path.Combine(Root, "links.xml");
            RSLinking.SaveXML(file);
            RSLinking.DeleteLinkToRS(link);
            Assert.Null(RSLinking.FindLinkToRS("Shop", "Sales", "[Product]", Regions, "Region"));
            RSLinking.LoadXML(file, false);
            RSLinking loaded = RSLinking.FindLinkToRS("Shop", "Sales", "[Product]", Regions, "Region");
            Assert.Equal("N", loaded.ResolveToParameter(s.LookupMember("[Product].[Bikes].[Mountain]")));
        }

        [Fact]
        public void J10_APlainPairGivesItsValueOnlyToItsOwnMember()
        {
            IASQLRS rs = Published();
            RSLinking link = rs.CreateLinkToParameter("Shop", "Sales", "[Product]", Regions, "Region");
            link.LinkListPairFromText("ROAD,S\nMOUNTAIN,N\n");
            link.IgnoreCase = true;
            IASession s = Session();
            Assert.Equal("S", rs.GetParameterValueFromMember(link, s.LookupMember("[Product].[Bikes].[Road]")));
            Assert.Equal("N", rs.GetParameterValueFromMember(link, s.LookupMember("[Product].[Bikes].[Mountain]")));
            Assert.Null(rs.GetParameterValueFromMember(link, s.LookupMember("[Product].[Parts].[Chain]")));
            RSLinking.DeleteLinkToRS(link);
        }

        [Fact]
        public void J10_AWorkbookWrittenAnewStillFindsItsSheet()
        {
            IASQLRS rs = Published();
            rs.Report = Regions;
            rs.YourRef = "Q1";
            Options("RS-SP2");
            ArrayList hlinks;
            string error;
            byte[] b = WorkbookBytes(rs.RenderAsXL(out hlinks, out error));

            // The BOUNDSHEET record gives the stream position of its worksheet's BOF record, which
            // follows the records added to the workbook globals.
            int at = 0;
            while (BitConverter.ToUInt16(b, at) != 0x85) at += 4 + BitConverter.ToUInt16(b, at + 2);
            int sheet = BitConverter.ToInt32(b, at + 4);
            Assert.Equal(0x809, BitConverter.ToUInt16(b, sheet));
            Assert.Equal(0x10, BitConverter.ToUInt16(b, sheet + 6));
        }

        [Fact]
        public void J11_AQueryIsExportedAsRdlAndPublishedAndASqlExportStopsAtTheConnection()
        {
            IASession s = Session();
            IACommand c = new IACommand();
            c.Session = s;
            c.MoveDimension("[Product]", IAAxisConstants.AXIS_ROWS, 0, null);
            c.MoveDimension("[Measures]", IAAxisConstants.AXIS_COLUMNS, 0, null);
            IADimSelection rows = c.Axes[IAAxisConstants.AXIS_ROWS].DimSelections[0];
            IADimSelection cols = c.Axes[IAAxisConstants.AXIS_COLUMNS].DimSelections[0];
            rows.isInQuery = cols.isInQuery = true;
            rows.AddChildren(s.LookupMember("[Product].[Bikes]"));
            cols.AddMember(s.LookupMember("[Measures].[Amount]"));
            Assert.True(c.Execute());

            IARSExport export = new IARSExport(c);
            export.Title = "Bikes by amount";
            string rdl = Path.Combine(Root, "bikes.rdl");
            export.Publish(rdl, ReportServerHost.Url, "/Sales", "Bikes");
            Assert.Contains("Bikes by amount", File.ReadAllText(rdl));
            IASQLRS rs = new IASQLRS(ReportServerHost.Url);
            Assert.True(rs.ReportExists("/Sales/Bikes"));
            Assert.Contains("Bikes by amount", rs.RenderAsHTML("/Sales/Bikes", null));

            // The provider and unknown keys are taken out before SqlClient sees the string.
            Assert.Throws<SqlException>(() => new IARSExportSQL("Provider=SQL;Data Source=127.0.0.1,1;Initial Catalog=Shop;Connect Timeout=1;Colour=red",
                null, "SELECT Name FROM Product", new IARSStyle()));
        }
    }
}
