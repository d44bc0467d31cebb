using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Xml.Linq;
using Xunit;

namespace Sage.MMSAdmin.WebService.Tests
{
    /// <summary>
    /// The config-database settings as an administrator saves and reads them over SOAP from the service served by the
    /// web host (nginx and fastcgi, as README starts it): the service rewrites its own web.config, and the application
    /// starts afresh, as under IIS, so the saved values are the ones read back.
    /// </summary>
    public class ConfigDatabaseJobsTests
    {
        const string Ns = "http://vendor.example/MMS/Admin";

        [Fact]
        public void SavedConfigDatabaseIsReadBack()
        {
            Served("ConfigDatabaseJobsTests", (url, site) =>
            {
                Assert.Contains("<ConfigDBParametersGetResult>localhost</ConfigDBParametersGetResult><DB>CyraliaConfig</DB>", Soap(url, "ConfigDBParametersGet", ""));
                Soap(url, "ConfigDBParametersSave", "<serverName>sqlbox</serverName><dbName>NewCfg</dbName>");
                string answer = "";
                for (int i = 0; i < 40 && !answer.Contains("<ConfigDBParametersGetResult>sqlbox</ConfigDBParametersGetResult><DB>NewCfg</DB>"); i++)
                {
                    Thread.Sleep(250);
                    answer = Soap(url, "ConfigDBParametersGet", "");
                }
                Assert.Contains("<ConfigDBParametersGetResult>sqlbox</ConfigDBParametersGetResult><DB>NewCfg</DB>", answer);
                // Saving secures the configuration: a client that has not logged on is refused before any server is reached.
                Assert.Contains("<ResultID>DBConfigInvalidLogonSessionId</ResultID>", Soap(url, "CheckMMSAdminExists", "<server>127.0.0.1,1</server>"));
            });
        }

        /// <summary>
        /// An update of the configuration database names the new server in web.config while it works, so the web host
        /// restarts the application; the old one is stopped as IIS stops it: its update thread is aborted, puts the first
        /// configuration database back in its catch block and reports, web.config keeps every setting while a client polls the
        /// task, and the Manager session goes on.
        /// </summary>
        [Fact]
        public void ConfigDatabaseUpdateOfUnreachableServerReportsAndPutsWebConfigBack()
        {
            Served("ConfigDatabaseUpdateTests", (url, site) =>
            {
                string session = ServiceContractsTests.Between(Soap(url, "Login", "<loginName>Manager</loginName><passwordPlainText></passwordPlainText>"), "SessionID");
                XDocument before = XDocument.Load(Path.Combine(site, "web.config"));
                string server = "127.0.0.1," + FreePort();
                string task = Guid.NewGuid().ToString();
                Soap(url, "ConfigDBStartUpdate", "<TaskId>" + task + "</TaskId><ServerName>" + server + "</ServerName><DBName>CfgNew</DBName><DBType>S</DBType>");
                string status = "";
                for (int i = 0; i < 300 && !status.Contains("<TaskProgress>100</TaskProgress>"); i++)
                {
                    Thread.Sleep(100);
                    status = Soap(url, "GetAsyncTaskStatus", "<server>" + server + "</server><guid>" + task + "</guid>");
                }
                Assert.Contains("<TaskStatus>2</TaskStatus><TaskProgress>100</TaskProgress>", status);
                Assert.Contains("Thread was being aborted.", status);
                XDocument after = XDocument.Load(Path.Combine(site, "web.config"));
                foreach (string section in new[] { "appSettings", "system.web" })
                    foreach (XElement setting in before.Root.Element(section).Elements())
                        Assert.Contains(after.Root.Element(section).Elements(), e => XNode.DeepEquals(e, setting));
                Assert.Contains("<CyraliaSitePathResult>", Soap(url, "CyraliaSitePath", "",
                    "<LogonInfo xmlns=\"" + Ns + "\"><SessionID>" + session + "</SessionID><UserName>Manager</UserName></LogonInfo>"));
            });
        }

        /// <summary>Serves a fresh copy of the site, named name in the temp folder, in the web host and calls calls(url, site).</summary>
        static void Served(string name, Action<string, string> calls)
        {
            string root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."));
            string site = Path.Combine(Path.GetTempPath(), name);
            SoapHost.CopySite(site);

            int port = FreePort();
            WebHost(root, "start -p " + port + " /cyralia:" + site);
            try
            {
                calls("http://127.0.0.1:" + port + "/cyralia/CyraliaAdminService.asmx", site);
            }
            finally
            {
                WebHost(root, "stop -p " + port);
            }
        }

        static int FreePort()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        static void WebHost(string root, string arguments)
        {
            using (Process host = Process.Start(new ProcessStartInfo("bash", Path.Combine(root, "stubs", "WebHost", "run") + " " + arguments) { UseShellExecute = false }))
                Assert.True(host.WaitForExit(60000));
        }

        static string Soap(string url, string method, string parameters, string header = "")
        {
            using (var client = new WebClient())
            {
                client.Headers["Content-Type"] = "text/xml; charset=utf-8";
                client.Headers["SOAPAction"] = "\"" + Ns + "/" + method + "\"";
                return client.UploadString(url, "<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Header>" + header + "</soap:Header><soap:Body><"
                    + method + " xmlns=\"" + Ns + "\">" + parameters + "</" + method + "></soap:Body></soap:Envelope>");
            }
        }
    }
}
