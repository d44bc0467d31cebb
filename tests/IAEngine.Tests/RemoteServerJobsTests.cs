using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using IAEngine.IAExcelRemote;
using IAEngineServer;
using IAServiceCore;
using Microsoft.Win32;
using Xunit;

namespace IAEngine.Tests
{
    // J12 and J13 through the clients as 012, 022 and 027 call them, against the stand-in servers
    // (stubs/IAEngineServerHost) started here on free 127.0.0.1 ports and named in the store's
    // services.cfg, where IAService.FindConfig finds them.
    public class RemoteServerJobsTests
    {
        static readonly string Root = Path.Combine(Path.GetTempPath(), "IAEngineTests");
        static readonly string Store = Path.Combine(Path.GetTempPath(), "IAEngineTests-store");
        static readonly string Lib;

        static RemoteServerJobsTests()
        {
            RegistryKey key = IAService.OurRootKey.CreateSubKey(IAService.OurKey);
            key.SetValue("FileRoot", Root);
            RegistryKey p = Registry.ClassesRoot.CreateSubKey(@"CLSID\{0F3B8C1E-5A1D-4C1B-9E3A-5E1A0C0B0D15}");
            p.CreateSubKey("OLE DB MD Provider").SetValue("", "Stand-in OLAP provider");
            p.CreateSubKey("ProgID").SetValue("", "MSOLAP.2");
            if (Directory.Exists(Store)) Directory.Delete(Store, true);
            int lib = FreePort(), xl = FreePort();
            // A copy of the cube of its own, apart from the write-back tests' data file.
            Directory.CreateDirectory(Path.Combine(Root, "Config"));
            string cube = Path.Combine(Root, "remote.cube.xml");
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Shop.cube.xml"), cube, true);
            IAEngineServerHost.Program.Start(Store, cube, lib, xl);
            File.WriteAllText(Path.Combine(Root, "Config", "services.cfg"),
                "TCP://127.0.0.1:" + lib + "/IAApplicationLibraryServices\nTCP://127.0.0.1:" + xl + "/IAWebDeploymentServices\n");
            IACentralFiles.ResetConnection();
            IAExcelClient.ResetConnection();
            Lib = IACentralFiles.BaseRoot() + "Library";
            IACentralFiles.CreateDirectory(Lib);
        }

        static int FreePort()
        {
            TcpListener l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            return port;
        }

        static string Local(string name, string text)
        {
            string f = Path.Combine(Root, name);
            File.WriteAllText(f, text);
            return f;
        }

        [Fact]
        public void J12_StoreListsClaimsCopiesRenamesAndDeletesFiles()
        {
            string onServer = Lib + "\\budget.xls";
            Assert.True(IACentralFiles.CopyToServer(Local("budget.xls", new string('x', 20000)), onServer));
            Assert.True(IACentralFiles.FileExists(onServer));

            string[,] list = IACentralFiles.Directory(Lib, "*.xls");
            Assert.Equal("budget.xls", list[0, 0]);
            Assert.Equal(onServer, list[0, 1]);

            int claim = IACentralFiles.Claim(null, null, onServer, "session-1");
            Assert.NotEqual(0, claim);
            Assert.Equal(onServer, IACentralFiles.Resolve(claim));
            Assert.Equal(0, IACentralFiles.Claim(null, null, onServer, "session-2"));
            IACentralFiles.SessionEnd("session-1");
            Assert.Null(IACentralFiles.Resolve(claim));

            string back = Path.Combine(Root, "budget-back.xls");
            Assert.True(IACentralFiles.CopyFromServer(onServer, back));
            Assert.Equal(20000, File.ReadAllText(back).Length);

            string renamed = Lib + "\\budget-2024.xls";
            Assert.True(IACentralFiles.Rename(onServer, renamed));
            Assert.False(IACentralFiles.FileExists(onServer));
            Assert.True(IACentralFiles.Delete(renamed));
            Assert.False(IACentralFiles.FileExists(renamed));
        }

        [Fact]
        public void J12_FailedCopiesReportFalseAndLeaveNoPartialFile()
        {
            Assert.False(IACentralFiles.CopyToServer(Path.Combine(Root, "no-such.xls"), Lib + "\\x.xls"));
            string local = Path.Combine(Root, "never.xls");
            Assert.False(IACentralFiles.CopyFromServer(Lib + "\\no-such.xls", local));
            Assert.False(File.Exists(local));
        }

        [Fact]
        public void J12_AnEmptyFolderCopiesFromTheServer()
        {
            string empty = Lib + "\\Empty";
            Assert.True(IACentralFiles.CreateDirectory(empty));
            Assert.True(IACentralFiles.CopyDirectoryFromServer(empty, Path.Combine(Root, "empty-back")));
        }

        const string ReportSet =
            "<ReportSet Catalog=\"Shop\" Cube=\"Sales\">" +
            "<Query Name=\"Bikes\" Title=\"Bikes by amount\">SELECT {[Measures].[Amount]} ON COLUMNS, {[Product].[Bikes].CHILDREN} ON ROWS FROM [Sales]</Query>" +
            "<Report Path=\"/Shop/Summary\" Ref=\"Summary!A1\"><Parameter Name=\"Year\" Prompt=\"Which year?\" Dimension=\"Year\" Value=\"[Year].[2024]\"/></Report>" +
            "</ReportSet>";

        [Fact]
        public void J13_ReportServerRunsQueriesAndReportSetsListsReportsAndTakesBatches()
        {
            string book = Lib + "\\sales.xml";
            Assert.True(IACentralFiles.CopyToServer(Local("sales.xml", ReportSet), book));

            string qName = null, qTitle, aResponse;
            string[] slice;
            int[] paging = null;
            int ran = IAExcelClient.RunQuery(Guid.NewGuid().ToString(), null, null, 0, book, ref qName, out qTitle,
                null, null, null, ref paging, out slice, out aResponse);
            Assert.True(ran == 1, aResponse);
            Assert.Equal("Bikes", qName);
            Assert.Equal("Bikes by amount", qTitle);
            Assert.Contains("<th>Road</th><td>250</td>", aResponse);

            int claim = IACentralFiles.Claim(null, null, book);
            Assert.True(IAExcelClient.RunReportSet(claim, book, "Today"), IAExcelClient.LastError);
            Assert.Contains("Road", File.ReadAllText(Path.Combine(Store, "Library", "Today", "Bikes.html")));

            string[] paths, refs, pars, captions, values;
            int sel;
            string prompt;
            Assert.Equal(1, IAExcelClient.GetRSReports("y", 0, book, out paths, out refs));
            Assert.Equal(new[] { "/Shop/Summary" }, paths);
            Assert.Equal(1, IAExcelClient.GetRSParams("y", 0, book, paths[0], refs[0], out pars));
            Assert.Equal(2, IAExcelClient.GetRSValues("y", 0, book, paths[0], refs[0], pars[0], out sel, out prompt, out captions, out values));
            Assert.Equal(new[] { "[Year].[2023]", "[Year].[2024]" }, values);
            Assert.Equal(1, sel);

            string[] batch = IAExcelClient.SubmitBatch("y", book, null, null);
            Assert.Equal("Done", batch[1]);
            Assert.Equal(Lib + "\\Batch" + batch[0], IAExcelClient.ReportFile(int.Parse(batch[0])));
        }

        [Fact]
        public void J13_AReportSetWhoseQueryFailsReportsWhy()
        {
            string book = Lib + "\\broken.xml";
            Assert.True(IACentralFiles.CopyToServer(Local("broken.xml", ReportSet.Replace("[Product].[Bikes].CHILDREN", "{[Product].[Nowhere]}")), book));
            Assert.False(IAExcelClient.RunReportSet(0, book, "Today"));
            Assert.Contains("Bikes", IAExcelClient.LastError);
        }
    }
}
