using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Windows.Forms;
using IAServiceCore;
using Microsoft.Win32;
using Xunit;

namespace IAStore.Tests
{
    // showStore as 022 opens it to run a report set, against the stand-in servers
    // (stubs/IAEngineServerHost) on free 127.0.0.1 ports; the dialog is answered as a user would.
    public class StoreTests : IDisposable
    {
        static readonly string Root = Path.Combine(Path.GetTempPath(), "IAStoreTests");
        static readonly string Store = Path.Combine(Root, "store");
        readonly object _oldRoot;
        object _oldOptimize;

        static StoreTests()
        {
            if (Directory.Exists(Root)) Directory.Delete(Root, true);
            Directory.CreateDirectory(Path.Combine(Store, "Library", "Sales"));
            File.WriteAllText(Path.Combine(Store, "Library", "Sales", "bikes.xls"),
                "<ReportSet Catalog=\"Shop\" Cube=\"Sales\"><Query Name=\"Bikes\" Title=\"Bikes\">" +
                "SELECT {[Measures].[Amount]} ON COLUMNS, {[Product].[Bikes].CHILDREN} ON ROWS FROM [Sales]</Query></ReportSet>");
            int lib = FreePort(), xl = FreePort();
            IAEngineServerHost.Program.Start(Store, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Shop.cube.xml"), lib, xl);
            Directory.CreateDirectory(Path.Combine(Root, "Config"));
            File.WriteAllText(Path.Combine(Root, "Config", "services.cfg"),
                "TCP://127.0.0.1:" + lib + "/IAApplicationLibraryServices\nTCP://127.0.0.1:" + xl + "/IAWebDeploymentServices\n");
        }

        public StoreTests()
        {
            RegistryKey key = IAService.OurRootKey.CreateSubKey(IAService.OurKey);
            _oldRoot = key.GetValue("FileRoot");
            _oldOptimize = key.GetValue("Optimize");
            key.SetValue("FileRoot", Root);
            key.SetValue("Optimize", "");
            RegistryKey p = Registry.ClassesRoot.CreateSubKey(@"CLSID\{0F3B8C1E-5A1D-4C1B-9E3A-5E1A0C0B0D15}");
            p.CreateSubKey("OLE DB MD Provider").SetValue("", "Stand-in OLAP provider");
            p.CreateSubKey("ProgID").SetValue("", "MSOLAP.2");
        }

        public void Dispose()
        {
            RegistryKey key = IAService.OurRootKey.CreateSubKey(IAService.OurKey);
            if (_oldRoot == null) key.DeleteValue("FileRoot", false); else key.SetValue("FileRoot", _oldRoot);
            if (_oldOptimize == null) key.DeleteValue("Optimize", false); else key.SetValue("Optimize", _oldOptimize);
        }

        static int FreePort()
        {
            TcpListener l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            return port;
        }

        [Fact]
        public void ShowStoreRunsTheReportSetChosenInTheCentralLibrary()
        {
            string caption = null;
            Timer t = new Timer { Interval = 100 };
            t.Tick += delegate
            {
                foreach (Form f in Application.OpenForms)
                {
                    if (!f.Visible) continue;
                    if (f is frmStore)
                    {
                        // Open the Sales folder of the Central library, pick the workbook, OK.
                        TreeView tree = (TreeView)f.Controls.Find("trvFolders", true)[0];
                        ListView list = (ListView)f.Controls.Find("lstFiles", true)[0];
                        if (tree.SelectedNode.Text == "Central")
                            tree.SelectedNode = tree.Nodes[0].Nodes[0];
                        else if (list.Items.Count == 1)
                        {
                            list.Items[0].Selected = true;
                            ((Button)f.Controls.Find("butOK", true)[0]).PerformClick();
                        }
                        return;
                    }
                    caption = f.Text;
                    f.Close();
                    return;
                }
            };
            t.Start();
            IAStore store = new IAStore();
            store.showStore("Reports", "*.xls", "Select Report To Run", eActions.RunReport, "Today");
            t.Dispose();

            Assert.EndsWith("Library\\Sales\\bikes.xls", store.selectedFile);
            Assert.False(store.selectedLocal);
            Assert.Equal("Report Set", caption);
            Assert.Contains("<th>Road</th><td>250</td>", File.ReadAllText(Path.Combine(Store, "Library", "Sales", "Today", "Bikes.html")));
        }
    }
}
