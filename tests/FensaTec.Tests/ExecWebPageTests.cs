using System;
using System.CodeDom.Compiler;
using System.Diagnostics;
using System.IO;
using CrmHost;
using FensaTec.Wrapper;
using Microsoft.CSharp;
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

        [Fact]
        public void PluginWithATypeThatCannotLoadStillRunsItsPage()
        {
            // The host beside a plugin of its own, one of whose types derives from an assembly that is not there.
            string directory = Path.Combine(Path.GetTempPath(), "crmhost-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(directory, "gone"));
            try
            {
                foreach (string file in new[] { "CrmHost.exe", "CrmHost.exe.config", "FensaTec.dll", "FensaTec.Wrapper.dll", "MSXML2.dll", "Mono.Data.Sqlite.dll", "crm.sql" })
                    File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file), Path.Combine(directory, file));
                string dependency = Compile(Path.Combine(directory, "gone", "Missing.dll"), "namespace Missing { public class Base { } }");
                Compile(Path.Combine(directory, "RelatedEntities.dll"),
                    "namespace Plugin {"
                    + " public class Broken : Missing.Base { }"
                    + " public class Hello : FensaTec.WebObject.Web { public override void BuildContents() { AddContent(\"Hello from the plugin\"); } }"
                    + " public class AppFactory { public static void RunHello(ref FensaTec.WebObject.Web page) { page = new Hello(); } } }",
                    dependency, Path.Combine(directory, "FensaTec.dll"));
                Directory.Delete(Path.Combine(directory, "gone"), true);

                var start = new ProcessStartInfo("mono", "CrmHost.exe crm.sqlite RunHello")
                {
                    UseShellExecute = false, RedirectStandardOutput = true, WorkingDirectory = directory
                };
                using (var host = Process.Start(start))
                {
                    string html = host.StandardOutput.ReadToEnd();
                    host.WaitForExit();
                    Assert.Equal(0, host.ExitCode);
                    Assert.Contains("Hello from the plugin", html);
                    Assert.DoesNotContain("ErrorContent", html);
                }
            }
            finally
            {
                Directory.Delete(directory, true);
            }
        }

        static string Compile(string output, string source, params string[] references)
        {
            CompilerResults results = new CSharpCodeProvider().CompileAssemblyFromSource(new CompilerParameters(references, output), source);
            Assert.False(results.Errors.HasErrors, results.Errors.Count > 0 ? results.Errors[0].ToString() : "");
            return output;
        }
    }
}
