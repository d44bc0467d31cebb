using System;
using System.Collections;
using System.IO;
using IAEngine.IAEngineEnum;
using IAEngine.IAMetadata;
using IAEngine.IAUserCommand;
using IAEngine.IAUserSession;
using IAServiceCore;
using Microsoft.Win32;
using ValmeVex.Utility;
using Xunit;

namespace IAEngine.Tests
{
    // One class, so the tests run in turn: IAService caches the root it reads first, and the
    // stand-in server keeps its session state per data file.
    public partial class EngineJobsTests
    {
        static readonly string Root = Path.Combine(Path.GetTempPath(), "IAEngineTests");
        static readonly string CubeFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Shop.cube.xml");

        // The registry values IAService reads, and the stand-in provider registered as an
        // OLE DB MD provider (HKCR\CLSID\{id}\OLE DB MD Provider with its ProgID).
        static EngineJobsTests()
        {
            Directory.CreateDirectory(Root);
            RegistryKey key = IAService.OurRootKey.CreateSubKey(IAService.OurKey);
            key.SetValue("FileRoot", Root);
            key.SetValue("LocalLogFile", Path.Combine(Root, "Log"));
            key.SetValue("Optimize", "");
            key.SetValue("Logging", "INFO DBUG");
            RegistryKey p = Registry.ClassesRoot.CreateSubKey(@"CLSID\{0F3B8C1E-5A1D-4C1B-9E3A-5E1A0C0B0D15}");
            p.CreateSubKey("OLE DB MD Provider").SetValue("", "Stand-in OLAP provider");
            p.CreateSubKey("ProgID").SetValue("", "MSOLAP.2");
        }

        static IASource Login()
        {
            IASource src = new IASource();
            src.Login("MSOLAP.2", CubeFile);
            return src;
        }

        static IASession Session()
        {
            return Login().Catalog("Shop").Cubes["Sales"].CreateSession();
        }

        [Fact]
        public void J1_StartupLoadsTheTerminologyFromTheStore()
        {
            File.WriteAllText(Path.Combine(Root, "Messages.csv"), "2|Dimension|Axis line\n");
            global::IAEngine.IAEngine.Startup();
            Assert.Equal("Axis line", TerminologyManager._MSG_(TerminologyManager.TextType.LABEL, "Dimension"));

            global::IAEngine.IAEngine.LocalCulture = "no-such-culture";
            Assert.Equal(System.Globalization.CultureInfo.CurrentCulture, global::IAEngine.IAEngine.LocalCultureInfo);
            global::IAEngine.IAEngine.LocalCulture = "de-DE";
            Assert.Equal("de-DE", global::IAEngine.IAEngine.LocalCultureInfo.Name);
        }

        [Fact]
        public void J2_LoginListsCatalogsCubesProvidersPropertiesAndFunctions()
        {
            IASource src = Login();
            Assert.Equal(new[] { "Shop", "Archive" }, Names(src.Catalogs));
            IACatalog shop = src.Catalog("Shop");
            Assert.Equal(new[] { "Sales", "Stock" }, Names(shop.Cubes));
            Assert.Equal("CUBE", shop.Cubes["Sales"].CubeType);
            Assert.Equal("Shop", shop.Cubes["Sales"].CatalogName);

            Assert.Equal("Stand-in OLAP provider", src.Providers["MSOLAP.2"].Description);
            Assert.Equal("MSOLAP.2", src.CurrentProvider.Name);
            Assert.Equal(CubeFile, src.Properties["Data Source"].Value);
            Assert.Equal("8.0.0", src.Properties["DBMS Version"].Value);
            IAMDXFunction crossjoin = src.MDXFunctions["CROSSJOIN"];
            Assert.Contains(crossjoin, src.MDXFunctions.FunctionsInCategory(crossjoin.Category).ToArray());
            Assert.Equal(src.MDXFunctions.Categories.Count, new System.Collections.Generic.HashSet<object>(src.MDXFunctions.Categories.ToArray()).Count);
        }

        [Fact]
        public void J2_LoginWithAConnectionStringOpensItsCatalog()
        {
            IASource src = new IASource();
            src.LoginWithConnectionString("Provider=MSOLAP.2;Data Source=" + CubeFile + ";Initial Catalog=Shop");
            Assert.Equal("Shop", src.CurrentCatalog);
            Assert.Equal(new[] { "Sales", "Stock" }, Names(src.Catalog("Shop").Cubes));
        }

        [Fact]
        public void J2_LoginToAMissingServerReportsTheFailure()
        {
            IASource src = new IASource();
            Assert.Throws<IAException>(() => src.Login("MSOLAP.2", Path.Combine(Root, "none.cube.xml")));
        }

        [Fact]
        public void J3_SessionBrowsesDimensionsHierarchiesLevelsMeasuresAndMembers()
        {
            IASession s = Session();
            Assert.Equal(new[] { "[Measures]", "[Product]", "[Year]" }, UniqueNames(s.Dimensions));
            IADimension product = s.Dimensions["Product"];
            Assert.False(product.MeasureType);
            Assert.True(s.Dimensions["Measures"].MeasureType);
            IAHierarchy h = product.DefaultHierarchy;
            Assert.Equal("[Product].[Product]", h.UniqueName);
            Assert.Same(h, s.FindHierarchyByName("[Product].[Product]"));
            Assert.Equal(new[] { "[Product].[(All)]", "[Product].[Category]", "[Product].[Item]" }, UniqueNames(h.Levels));
            Assert.Equal(3, h.Levels["Item"].MemberCount);
            Assert.Equal("[Product].[All Product]", h.DefaultMember.UniqueName);

            Assert.Equal(new[] { "[Measures].[Amount]", "[Measures].[Units]" }, UniqueNames(s.Measures));
            Assert.Equal(0, s.Kpis.Count);
            Assert.Empty(new IAActions(s, "[Product].[Bikes]"));

            IAMember road = s.FindMemberByName("[Product].[Bikes].[Road]");
            Assert.Equal("[Product].[Bikes]", road.ParentMember.UniqueName);
            IAMember bikes = s.LookupMember("[Product].[Bikes]");
            Assert.Equal(new[] { "[Product].[Bikes].[Road]", "[Product].[Bikes].[Mountain]" }, UniqueNames(bikes.GetChildren()));
            Assert.Null(s.LookupMember("[Product].[Bikes].[Tandem]"));

            string[] tree = s.BuildMemberTree("[Product]", "[Product].[Bikes].[Road]");
            Assert.Equal("[Product].[All Product]", tree[0].Split('\x01')[0]);
            Assert.Contains(tree, t => t.StartsWith("[Product].[Bikes].[Road]\x01Road\x01[Product].[Bikes]"));
        }

        [Fact]
        public void J3_SessionNamedSetsAreMadeAndDroppedOnTheServer()
        {
            IASession s = Session();
            IANamedSet set = s.NamedSets.CreateNamedSetFromString("Bikes", "{[Product].[Bikes].Children}",
                global::IAEngine.IAEngineEnum.IA_DDLScopeConstants.IA_DDL_SCOPE_SESSION, "Bikes", null);
            Assert.NotNull(set);
            Assert.Same(set, s.NamedSets["Bikes"]);
            Assert.Null(s.NamedSets.CreateNamedSetFromString("Broken", "{[Product].[Nowhere].Children",
                global::IAEngine.IAEngineEnum.IA_DDLScopeConstants.IA_DDL_SCOPE_SESSION, "Broken", null));
            s.NamedSets.DropNamedSet(set, null);
            Assert.Null(s.NamedSets["Bikes"]);
        }

        [Fact]
        public void J7_SessionSavedAsXmlRestoresItsNamedSets()
        {
            IASession s = Session();
            IANamedSet years = s.NamedSets.CreateNamedSetFromString("Years", "{[Year].[Year].Members}",
                global::IAEngine.IAEngineEnum.IA_DDLScopeConstants.IA_DDL_SCOPE_SESSION, "Years", null);
            years.DimensionNames = "[Year]";
            string file = Path.Combine(Root, "session.xml");
            s.SaveXML(file);
            Assert.Contains("{[Year].[Year].Members}", File.ReadAllText(file));

            IASession restored = Session();
            Assert.Null(restored.LoadXML(file, true));
            IANamedSet set = restored.NamedSets["[Years]"];
            Assert.Equal("{[Year].[Year].Members}", set.ExpressionString);
            Assert.Equal(global::IAEngine.IAEngineEnum.IA_DDLScopeConstants.IA_DDL_SCOPE_SESSION, set.Scope);

            // A COM host streams the same XML: IAXmlSave collects it, IAXmlRestore hands each
            // element to the host, which gives the reader to the session at its element.
            IAXmlSave saver = new IAXmlSave();
            s.SaveXML(saver);
            saver.Close();
            StreamingHost host = new StreamingHost { Session = Session() };
            host.Restorer.Callback = host;
            host.Restorer.Write(saver.ToString());
            host.Restorer.Write(null);
            Assert.True(host.Loaded);
            Assert.Equal("{[Year].[Year].Members}", host.Session.NamedSets["[Years]"].ExpressionString);
        }

        class StreamingHost
        {
            public IASession Session;
            public IAXmlRestore Restorer = new IAXmlRestore();
            public bool Loaded;
            public void XmlLoad(string what, string value, string extra)
            {
                if (what == "Session" && !Loaded)
                    Loaded = Session.LoadXML(Restorer) == null;
            }
            public object XmlLoadFinalize() { return null; }
        }

        // The selections a UI would make: bikes' children on rows, the amount on columns.
        static IACommand BikesByAmount(IASession s)
        {
            IACommand c = new IACommand();
            c.Session = s;
            c.MoveDimension("[Product]", IAAxisConstants.AXIS_ROWS, 0, null);
            c.MoveDimension("[Measures]", IAAxisConstants.AXIS_COLUMNS, 0, null);
            IADimSelection rows = c.Axes[IAAxisConstants.AXIS_ROWS].DimSelections[0];
            IADimSelection cols = c.Axes[IAAxisConstants.AXIS_COLUMNS].DimSelections[0];
            rows.isInQuery = cols.isInQuery = true;
            rows.AddChildren(s.LookupMember("[Product].[Bikes]"));
            cols.AddMember(s.LookupMember("[Measures].[Amount]"));
            return c;
        }

        [Fact]
        public void J4_CommandRunsItsAxesAsMdxAndReadsTheGrid()
        {
            IACommand c = BikesByAmount(Session());
            Assert.True(c.Execute());
            Assert.Contains("[Product].[Bikes].CHILDREN", c.MDXString);
            IADataStatusConstants st;
            Assert.Equal(250, c.Result.ResultGrid.GetValue(0, 0, out st));
            Assert.Equal("200.50", c.Result.ResultGrid.GetFormattedValue(1, 0, out st));
            Assert.False(c.ExecuteMDXString("SELECT {[Product].[Nowhere]} ON COLUMNS FROM [Sales]"));

            IACommand typed = new IACommand();
            typed.Session = c.Session;
            Assert.True(typed.ExecuteMDXString("SELECT {[Measures].[Units]} ON COLUMNS, {[Year].[2023], [Year].[2024]} ON ROWS FROM [Sales]"));
            Assert.Equal(5, typed.Result.ResultGrid.GetValue(0, 0, out st));
            Assert.Equal("[Year].[Year]", typed.Axes[IAAxisConstants.AXIS_ROWS].DimSelections[0].UniqueName);
        }

        [Fact]
        public void J7_QuerySavedAsXmlRunsTheSameMdxWhenLoaded()
        {
            IASession s = Session();
            IACommand c = BikesByAmount(s);
            c.RowPageSize = 7;
            Assert.True(c.Execute());
            string file = Path.Combine(Root, "query.xml");
            c.SaveXML(file);

            IACommand loaded = new IACommand();
            loaded.Session = s;
            Assert.Null(loaded.LoadXML(file, true));
            Assert.True(loaded.Execute());
            Assert.Equal(c.MDXString, loaded.MDXString);
            Assert.Equal(7, loaded.RowPageSize);
        }

        [Fact]
        public void J14_StorageKeepsFilesByTypeAndTheFileSystemListsADirectory()
        {
            IAStorage store = new IAStorage();
            object w = store.WriteToStore("notes.txt", IAStorage.IA_File_Types.FTYPE_REPORTS);
            store.StringToStore("quarter report", w);
            store.CloseStore(w);
            object r = store.ReadFromStore("notes.txt", IAStorage.IA_File_Types.FTYPE_REPORTS);
            string text;
            store.StringFromStore(out text, r);
            store.CloseStore(r);
            Assert.Equal("quarter report", text);
            store.DeleteFile("notes.txt", IAStorage.IA_File_Types.FTYPE_REPORTS);
            Assert.Equal(0, store.GetCount(IAStorage.IA_File_Types.FTYPE_REPORTS));

            string dir = Path.Combine(Root, "Files");
            Directory.CreateDirectory(dir);
            File.WriteAllText(Path.Combine(dir, "a.xml"), "");
            File.WriteAllText(Path.Combine(dir, "b.txt"), "");
            Hashtable files = new IAFileSystem(dir).Files("*.xml");
            Assert.Equal(new object[] { Path.Combine(dir, "a.xml") }, new ArrayList(files.Keys).ToArray());
        }

        [Fact]
        public void J14_StorageKeepsAFileAndALongTextWhole()
        {
            IAStorage store = new IAStorage();
            // A text file that starts with a character outside the basic plane.
            string src = Path.Combine(Root, "smile.txt"), back = Path.Combine(Root, "smile.back");
            byte[] data = System.Text.Encoding.UTF8.GetBytes("\U0001F600 sales notes");
            File.WriteAllBytes(src, data);
            store.WriteFileToStore(src, "smile.txt", IAStorage.IA_File_Types.FTYPE_GENERAL);
            store.ReadFileFromStore(back, "smile.txt", IAStorage.IA_File_Types.FTYPE_GENERAL);
            Assert.Equal(data, File.ReadAllBytes(back));
            store.DeleteFile("smile.txt", IAStorage.IA_File_Types.FTYPE_GENERAL);

            // The two bytes of the umlaut lie on both sides of the first 4096-byte read.
            string text = new string('a', 4095) + "\u00e4b";
            object w = store.WriteToStore("long.txt", IAStorage.IA_File_Types.FTYPE_GENERAL);
            store.StringToStore(text, w);
            store.CloseStore(w);
            object r = store.ReadFromStore("long.txt", IAStorage.IA_File_Types.FTYPE_GENERAL);
            string read;
            store.StringFromStore(out read, r);
            store.CloseStore(r);
            store.DeleteFile("long.txt", IAStorage.IA_File_Types.FTYPE_GENERAL);
            Assert.Equal(text, read);
        }

        [Fact]
        public void J15_ReportAndDebugWriteToTheLocalLogAndFailuresRethrowOnRequest()
        {
            string mark = Guid.NewGuid().ToString("N");
            IAReport.Log("info " + mark);
            IADebug.WriteLine("debug {0}", mark);
            string log = File.ReadAllText(IAService.LocalLogFile());
            Assert.Contains("info " + mark, log);
            Assert.Contains("debug " + mark, log);

            IAReport.__e(new Exception("quiet"), null, global::IAEngine.IAEngineEnum.IAExceptionCodes.IA_TXT_EX_CMD, "test", "quiet", false);
            IAException x = Assert.Throws<IAException>(() =>
                IAReport.__e(new Exception("loud"), null, global::IAEngine.IAEngineEnum.IAExceptionCodes.IA_TXT_EX_CMD, "test", "loud", true));
            Assert.Contains("loud", x.Message);
        }

        [Fact]
        public void J16_ReportEntrySignsInThroughTheSspiExchange()
        {
            object client;
            byte[] request = IAService.ClientContextToken(out client);
            byte[] challenge = (byte[])IASession.IAReportEntry(new object[] { "SSPI1", null, request })[1];
            byte[] response = IAService.AcceptServerResponse(client, challenge);
            IASession.IAReportEntry(new object[] { "SSPI2", null, response });

            Assert.Null(IASession.IAReportEntry(new object[] { "LOGIN", null, "user", "pw" })[0]);
            Assert.Equal(Environment.UserName, System.Threading.Thread.CurrentPrincipal.Identity.Name);
            Assert.Null(IASession.IAReportEntry(new object[] { "LOGOFF" })[0]);
            Assert.Equal("Unknown Engine Function", IASession.IAReportEntry(new object[] { "NOPE" })[0]);
        }

        static string[] Names(IARootCollection c)
        {
            ArrayList l = new ArrayList();
            foreach (IARoot r in c) l.Add(r.Name);
            return (string[])l.ToArray(typeof(string));
        }

        static string[] UniqueNames(IARootCollection c)
        {
            ArrayList l = new ArrayList();
            foreach (IARoot r in c) l.Add(r.UniqueName);
            return (string[])l.ToArray(typeof(string));
        }
    }
}
