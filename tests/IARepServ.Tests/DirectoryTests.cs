using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using IAEngine.AlteRo.Tests;
using Microsoft.Win32;
using Xunit;

namespace IARepServ.Tests
{
    public class DirectoryTests
    {
        const string Key = @"SOFTWARE\BridaTix\Excel Edition\4.0";

        static Control Find(Form f, string name)
        {
            return f.Controls.Find(name, true).Single();
        }

        [Fact]
        public void ShowDirectoryListsTheServerAndReturnsTheChosenReportAndUrl()
        {
            ReportServerHost.Start();
            Directory.CreateDirectory(Path.Combine(ReportServerHost.Catalog, "Sales", "2024"));
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Regions.rdl"), Path.Combine(ReportServerHost.Catalog, "Sales", "Regions.rdl"), true);
            RegistryKey key = Registry.CurrentUser.CreateSubKey(Key);
            object last = key.GetValue("LastWRSLocation");
            key.SetValue("LastWRSLocation", ReportServerHost.Url);
            try
            {
                IARepServ repServ = new IARepServ();
                string[] folders = null;
                // What a user does: Go, pick the first report of the first folder, OK.
                Timer t = new Timer { Interval = 200 };
                t.Tick += delegate
                {
                    Form f = Application.OpenForms.Cast<Form>().FirstOrDefault(x => x is frmDirectory);
                    if (f == null || !f.Visible) return;
                    t.Stop();
                    ((Button)Find(f, "butGO")).PerformClick();
                    TreeView tree = (TreeView)Find(f, "trvFolders");
                    folders = tree.Nodes[0].Nodes.Cast<TreeNode>().Select(n => n.FullPath + "|" + string.Join(",", n.Nodes.Cast<TreeNode>().Select(c => c.Text))).ToArray();
                    ListView files = (ListView)Find(f, "lstFiles");
                    foreach (ListViewItem i in files.Items)
                        i.Selected = i.Text == "Regions";
                    f.BeginInvoke((Action)(() => ((Button)Find(f, "butOK")).PerformClick()));
                    f.BeginInvoke((Action)(() => { if (f.Visible) f.Close(); }));
                };
                t.Start();
                repServ.showDirectory(true);
                t.Dispose();

                Assert.Equal(new[] { "Reporting Services\\Sales|2024" }, folders);
                Assert.Equal("/Sales/Regions", repServ.theFilename);
                Assert.Equal(ReportServerHost.Url, repServ.theURL);
                Assert.Equal(ReportServerHost.Url, Registry.CurrentUser.OpenSubKey(Key).GetValue("LastWRSLocation"));
            }
            finally
            {
                // The dialog saves its own settings under the same key, so it is opened afresh.
                key = Registry.CurrentUser.CreateSubKey(Key);
                if (last == null) key.DeleteValue("LastWRSLocation", false); else key.SetValue("LastWRSLocation", last);
            }
        }

        [Fact]
        public void SaveIntoAnEmptyFolderReturnsItsPathWithTheName()
        {
            ReportServerHost.Start();
            Directory.CreateDirectory(Path.Combine(ReportServerHost.Catalog, "Sales", "2024"));
            RegistryKey key = Registry.CurrentUser.CreateSubKey(Key);
            object last = key.GetValue("LastWRSLocation");
            key.SetValue("LastWRSLocation", ReportServerHost.Url);
            try
            {
                IARepServ repServ = new IARepServ();
                // What a user does: Go, type a name, pick the empty folder, Save.
                Timer t = new Timer { Interval = 200 };
                t.Tick += delegate
                {
                    Form f = Application.OpenForms.Cast<Form>().FirstOrDefault(x => x is frmDirectory);
                    if (f == null || !f.Visible) return;
                    t.Stop();
                    ((Button)Find(f, "butGO")).PerformClick();
                    Find(f, "edtName").Text = "Q1";
                    TreeView tree = (TreeView)Find(f, "trvFolders");
                    TreeNode sales = tree.Nodes[0].Nodes.Cast<TreeNode>().Single(n => n.Text == "Sales");
                    tree.SelectedNode = sales.Nodes.Cast<TreeNode>().Single(n => n.Text == "2024");
                    f.BeginInvoke((Action)(() => ((Button)Find(f, "butOK")).PerformClick()));
                    f.BeginInvoke((Action)(() => { if (f.Visible) f.Close(); }));
                };
                t.Start();
                repServ.showDirectory(false);
                t.Dispose();

                Assert.Equal("/Sales/2024/Q1", repServ.theFilename);
            }
            finally
            {
                key = Registry.CurrentUser.CreateSubKey(Key);
                if (last == null) key.DeleteValue("LastWRSLocation", false); else key.SetValue("LastWRSLocation", last);
            }
        }
    }
}
