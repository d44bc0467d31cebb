using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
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
            string root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."));
            string site = Path.Combine(Path.GetTempPath(), "ConfigDatabaseJobsTests");
            SoapHost.CopySite(site);

            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            string url = "http://127.0.0.1:" + port + "/cyralia/CyraliaAdminService.asmx";
            WebHost(root, "start -p " + port + " /cyralia:" + site);
            try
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
            }
            finally
            {
                WebHost(root, "stop -p " + port);
            }
        }

        static void WebHost(string root, string arguments)
        {
            using (Process host = Process.Start(new ProcessStartInfo("bash", Path.Combine(root, "stubs", "WebHost", "run") + " " + arguments) { UseShellExecute = false }))
                Assert.True(host.WaitForExit(60000));
        }

        static string Soap(string url, string method, string parameters)
        {
            using (var client = new WebClient())
            {
                client.Headers["Content-Type"] = "text/xml; charset=utf-8";
                client.Headers["SOAPAction"] = "\"" + Ns + "/" + method + "\"";
                return client.UploadString(url, "<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body><"
                    + method + " xmlns=\"" + Ns + "\">" + parameters + "</" + method + "></soap:Body></soap:Envelope>");
            }
        }
    }
}
