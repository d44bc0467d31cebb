using System;
using System.IO;
using System.Reflection;
using CalbeLor.BILauncher;
using LorriNo;
using LorriNo.Tests;
using Microsoft.Win32;
using Xunit;
using Excel = Microsoft.Office.Interop.Excel;

namespace CalbeLor.BILauncher.Tests
{
    /// <summary>
    /// The launcher, as the ERP desktop calls it for company 7 whose server is a stand-in cube
    /// file. The licence check refuses, so the launch steps behind it are called one by one.
    /// One class: the tests share the settings file.
    /// </summary>
    public class VBLauncherTests : IDisposable
    {
        readonly string folder = Path.Combine(Path.GetTempPath(), "bilauncher-" + Guid.NewGuid().ToString("N"));
        readonly string cubeFile;
        readonly SaaServiceFake saa = new SaaServiceFake(7, "Acme Ltd");

        public VBLauncherTests()
        {
            Directory.CreateDirectory(folder);
            cubeFile = Path.Combine(folder, "server.xml");
            File.WriteAllText(cubeFile, "<Olap><Catalog Name='Acme BI' Description='Acme cubes'><Cube Name='Sales'><Measure Name='Amount'/></Cube></Catalog></Olap>");
            Directory.CreateDirectory(Path.GetDirectoryName(BISettings.NewSettingsFile));
            File.WriteAllText(BISettings.NewSettingsFile, "<CyraliaBI><Company CompanyNumber='7' Name='Acme Ltd'><DWHDB Name='AcmeDWH'/><CubeDatabase Name='Acme BI'/></Company></CyraliaBI>");
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(RegistrySetting.KeyName))
                key.SetValue("FileRoot", folder);
            using (RegistryKey key = Registry.ClassesRoot.CreateSubKey(@"excel.application\CurVer"))
                key.SetValue("", "Excel.Application.12");
            Sage.Accounting.Application.ActiveUser = new Sage.Accounting.User { UserName = "manager" };
            Sage.Accounting.Application.StaticActiveCompany = new Sage.Accounting.Company { Name = "Acme Ltd", Number = 7, Server = cubeFile };
        }

        public void Dispose()
        {
            saa.Dispose();
            File.Delete(BISettings.NewSettingsFile);
            Directory.Delete(folder, true);
            Registry.CurrentUser.DeleteSubKeyTree(RegistrySetting.KeyName, false);
        }

        [Fact]
        public void ALaunchEndsInTheLicenceRefusal()
        {
            using (MessageBoxCloser boxes = new MessageBoxCloser())
            using (VBLauncher launcher = new VBLauncher())
            {
                string name = "Sales";
                Assert.Null(launcher.LaunchForm(ref name));
                Assert.Equal(new[] { "No valid licence for the BI products was found on this machine." }, boxes.Texts);
                Assert.False(Directory.Exists(Path.Combine(folder, "Connections")));
            }
        }

        [Fact]
        public void BehindTheLicenceTheReportIsLinkedToTheCompanysCubesAndOpened()
        {
            using (MessageBoxCloser boxes = new MessageBoxCloser())
            using (VBLauncher launcher = new VBLauncher())
            {
                Assert.Equal(new[] { "AcmeDWH", "Acme BI" }, launcher.GetDataWarhouseDBNames("Acme Ltd", "7"));

                // A connection file keeps its other keys and is pointed at the company's server, catalog and cube.
                string con = Path.Combine(folder, "sales.con");
                launcher.UpdateConnectionFile(con, cubeFile, "Acme BI", "Sales");
                Assert.Equal(new[] { "Provider=MSOLAP", "Source=" + cubeFile, "Catalog=Acme BI", "CUBE=Sales" }, File.ReadAllLines(con));
                File.WriteAllText(con, "Provider=MSOLAP.4\r\nSource=old\r\nTimeout=30\r\n");
                launcher.UpdateConnectionFile(con, cubeFile, "Acme BI", "Sales");
                Assert.Equal(new[] { "Provider=MSOLAP.4", "Source=" + cubeFile, "Timeout=30", "Catalog=Acme BI", "CUBE=Sales" }, File.ReadAllLines(con));

                // The cube database's last processing time and description.
                MethodInfo lastProcessed = typeof(VBLauncher).GetMethod("getAnalysisDBLastProcessTime", BindingFlags.NonPublic | BindingFlags.Instance);
                Microsoft.AnalysisServices.Server server = new Microsoft.AnalysisServices.Server();
                server.Connect(cubeFile);
                server.Databases.FindByName("Acme BI").Process();
                DateTime processed = server.Databases.FindByName("Acme BI").LastProcessed;
                server.Disconnect();
                string[] times = (string[])lastProcessed.Invoke(launcher, new object[] { "Acme Ltd", cubeFile, "Acme BI" });
                Assert.Equal(new[] { processed.ToString(""), "Acme cubes" }, times);
                Assert.Equal(new[] { "", "" }, (string[])lastProcessed.Invoke(launcher, new object[] { "Acme Ltd", cubeFile, "Missing" }));
                Assert.StartsWith("You do not have any cubes for your ContosoBI reports.", Assert.Single(boxes.Texts));

                // The report opens in Excel and is listed as open.
                string report = Path.Combine(folder, "Sales.xls");
                new Excel.Application("12.0").Workbooks.Add().SaveAs(report);
                string[,] open = new string[25, 2];
                ReportGeneration generation = new ReportGeneration(report, "Acme Ltd", times, open);
                Assert.Equal("Sales.xls", generation.Excel.ActiveWorkbook.Name);
                Assert.Equal("Sales.xls - Acme Ltd (data as at " + times[0] + ") Acme cubes", generation.Title);
                Assert.Equal(report, open[0, 0]);
                Assert.Equal(System.Diagnostics.Process.GetCurrentProcess().Id.ToString(), open[0, 1]);
            }
        }
    }
}
