using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Security;
using System.Threading;
using System.Xml;

namespace Sage.Web.Services.CardProcessing.Protx.Tests
{
    /// <summary>
    /// Answers the SOAP calls of the admin site's payment-provider configuration service, as its
    /// contract in 002_part names them, from a table of payment URLs per company and transaction type.
    /// </summary>
    internal sealed class SaaServiceListener : IDisposable
    {
        private const string Ns = "http://vendor.example/Accounts200/SAA";
        private readonly HttpListener _listener = new HttpListener();
        private readonly string _session = Guid.NewGuid().ToString();

        public SaaServiceListener()
        {
            BaseUrl = "http://127.0.0.1:" + FreePort() + "/saa/";
            _listener.Prefixes.Add(BaseUrl);
            _listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public string BaseUrl { get; private set; }
        public readonly Dictionary<string, string> PaymentUrls = new Dictionary<string, string>();
        public readonly List<string> Calls = new List<string>();

        public static int FreePort()
        {
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            return port;
        }

        private void Serve()
        {
            while (_listener.IsListening)
            {
                HttpListenerContext context;
                try { context = _listener.GetContext(); } catch (Exception) { return; }
                XmlDocument request = new XmlDocument();
                request.Load(context.Request.InputStream);
                XmlNamespaceManager ns = new XmlNamespaceManager(request.NameTable);
                ns.AddNamespace("s", "http://schemas.xmlsoap.org/soap/envelope/");
                ns.AddNamespace("a", Ns);
                XmlElement call = (XmlElement)request.SelectSingleNode("/s:Envelope/s:Body/*", ns);
                XmlNode session = request.SelectSingleNode("/s:Envelope/s:Header/a:LogonInfo/a:SessionID", ns);
                Calls.Add(call.LocalName + " " + context.Request.Url.AbsolutePath);
                string result = "";
                if (call.LocalName == "Login" && Text(call, "loginName", ns) == "webuser" && Text(call, "passwordPlainText", ns) == "secret")
                {
                    result = "<SessionID>" + _session + "</SessionID><UserName>webuser</UserName>";
                }
                else if (call.LocalName == "GetPaymentURLByTransactionType" && session != null && session.InnerText == _session)
                {
                    string url;
                    string type = Text(call, "TransactionType", ns);
                    if (PaymentUrls.TryGetValue(Text(call, "CompanyNumber", ns) + "/" + type, out url))
                    {
                        result = "<TransactionType>" + type + "</TransactionType><ServiceURL>" + SecurityElement.Escape(url) + "</ServiceURL>";
                    }
                }
                string body = "<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body>"
                    + "<" + call.LocalName + "Response xmlns=\"" + Ns + "\">"
                    + (result.Length > 0 ? "<" + call.LocalName + "Result>" + result + "</" + call.LocalName + "Result>" : "")
                    + "</" + call.LocalName + "Response></soap:Body></soap:Envelope>";
                context.Response.ContentType = "text/xml; charset=utf-8";
                using (StreamWriter writer = new StreamWriter(context.Response.OutputStream))
                {
                    writer.Write(body);
                }
            }
        }

        private static string Text(XmlElement call, string name, XmlNamespaceManager ns)
        {
            XmlNode node = call.SelectSingleNode("a:" + name, ns);
            return node == null ? null : node.InnerText;
        }

        public void Dispose()
        {
            _listener.Close();
        }
    }
}
