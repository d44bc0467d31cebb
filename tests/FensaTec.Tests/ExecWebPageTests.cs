using System;
using System.Diagnostics;
using System.IO;
using CrmHost;
using FensaTec.Wrapper;
using Xunit;

namespace FensaTec.Tests
{
    /// <summary>How the entry point reports a page it cannot run to the host page.</summary>
    public class ExecWebPageTests
    {
        [Fact]
        public void MissingFunctionOrPluginFileIsReportedOnThePage()
        {
            using (var server = CrmServer.Open(":memory:", AppDomain.CurrentDomain.BaseDirectory))
            {
                var page = new CrmWebPage(server, "RelatedEntities.dll", "", "", "");
                new FensaTecBase().ExecWebPage(page, "RelatedEntities.dll", "", "");
                Assert.Equal("No Function named.<br>", page.ErrorsHtml);

                page = new CrmWebPage(server, "Missing.dll", "RunREList", "", "");
                new FensaTecBase().ExecWebPage(page, Path.Combine(Path.GetTempPath(), "Missing.dll"), "RunREList", "");
                Assert.StartsWith("assembly does not exist", page.ErrorsHtml);
            }
        }

        [Fact]
        public void UnknownFunctionOfThePluginIsReportedAndTheHostCarriesOn()
        {
            string database = Path.Combine(Path.GetTempPath(), "crm-" + Guid.NewGuid().ToString("N") + ".sqlite");
            var start = new ProcessStartInfo("mono", "CrmHost.exe \"" + database + "\" RunNothing")
            {
                UseShellExecute = false, RedirectStandardOutput = true, WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory
            };
            try
            {
                using (var host = Process.Start(start))
                {
                    string html = host.StandardOutput.ReadToEnd();
                    host.WaitForExit();
                    Assert.Equal(0, host.ExitCode);
                    Assert.Contains("Method not found in dll (", html);
                    Assert.Contains("RelatedEntities.dll) RunNothing", html);
                    Assert.DoesNotContain("Exception in", html);
                }
            }
            finally
            {
                File.Delete(database);
            }
        }
    }
}
