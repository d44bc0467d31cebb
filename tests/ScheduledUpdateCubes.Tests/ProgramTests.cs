using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using LorriNo;
using Xunit;

namespace ScheduledUpdateCubes.Tests
{
    /// <summary>
    /// The scheduled update as the Task Scheduler starts it, for companies of the site's list. The
    /// warehouse's SQL Server can't be had, so a company with settings stops at its load, and the
    /// run's log (a new file in the documents folder) says why.
    /// </summary>
    public class ProgramTests : IDisposable
    {
        readonly string documents = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
        readonly LorriNo.Tests.SaaServiceFake saa = new LorriNo.Tests.SaaServiceFake(7, "Acme Ltd", 8, "Beta Ltd");

        public ProgramTests()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(BISettings.NewSettingsFile));
            File.WriteAllText(BISettings.NewSettingsFile, "<CyraliaBI><Company CompanyNumber='7' Name='Acme Ltd'><Server Name='nosuchhost.invalid'/><CyraliaDB Name='Acme'/><DWHDB Name='AcmeDWH'/><CubeDatabase Name='Acme BI'/></Company></CyraliaBI>");
        }

        public void Dispose()
        {
            saa.Dispose();
            File.Delete(BISettings.NewSettingsFile);
        }

        /// <summary>Starts the program as the Task Scheduler does, pointed at the test's site-access service; returns its log.</summary>
        string Run(string arguments)
        {
            string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ScheduledUpdateCubes.exe");
            string config = File.ReadAllText(exe + ".config");
            File.WriteAllText(exe + ".config", System.Text.RegularExpressions.Regex.Replace(config, "http://[^/\"]+/", LorriNo.Tests.SaaServiceFake.Url.GetLeftPart(UriPartial.Authority) + "/"));
            string[] before = Directory.GetFiles(documents, "*_Log.txt");
            using (Process program = Process.Start(new ProcessStartInfo("mono", "\"" + exe + "\" " + arguments) { UseShellExecute = false }))
            {
                program.WaitForExit();
                Assert.Equal(0, program.ExitCode);
            }
            string file = Assert.Single(Directory.GetFiles(documents, "*_Log.txt").Except(before));
            Assert.StartsWith(arguments == "ALL" ? "ALL_" : "Acme Ltd_", Path.GetFileName(file));
            string text = File.ReadAllText(file);
            File.Delete(file);
            return text;
        }

        [Fact]
        public void ACompanyByNumberStopsAtTheWarehouseLoad()
        {
            string log = Run("/n:7");
            Assert.Contains("Error: Task Scheduler Error: Problem updating cube for company 'Acme Ltd':", log);
            Assert.DoesNotContain("successfully", log);
        }

        [Fact]
        public void AllCompaniesAreTriedOneByOne()
        {
            string log = Run("ALL");
            Assert.Contains("Problem updating cube for company 'Acme Ltd'", log);
            Assert.Contains("Problem updating cube for company Beta Ltd:" + Environment.NewLine + Environment.NewLine + "Detail:" + Environment.NewLine + " There are no BI settings for company Beta Ltd (8).", log.Replace("\r\n", Environment.NewLine));
        }
    }
}
