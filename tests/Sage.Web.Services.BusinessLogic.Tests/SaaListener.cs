using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Security;
using System.Threading;
using System.Xml;

namespace Sage.Web.Services.BusinessLogic.Tests
{
    /// <summary>
    /// Answers the admin site's SAA and payment-provider configuration SOAP calls that card processing makes
    /// (service address, login, vendor and gateway names, payment URL per company and transaction type).
    /// </summary>
    internal sealed class SaaListener : IDisposable
    {
        private readonly HttpListener _listener = new HttpListener();
        private readonly string _session = Guid.NewGuid().ToString();

        public SaaListener(string baseUrl)
        {
            BaseUrl = baseUrl;
            _listener.Prefixes.Add(baseUrl);
            _listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public string BaseUrl { get; private set; }
        public readonly Dictionary<string, string> Answers = new Dictionary<string, string>();

        private void Serve()
        {
            while (_listener.IsListening)
            {
                HttpListenerContext context;
                try { context = _listener.GetContext(); } catch (Exception) { return; }
                XmlDocument request = new XmlDocument();
                request.Load(context.Request.InputStream);
                XmlElement call = (XmlElement)request.DocumentElement.LastChild.FirstChild;
                XmlNode session = request.SelectSingleNode("//*[local-name()='SessionID']");
                string key = call.LocalName + "/" + (call.FirstChild == null ? "" : call.FirstChild.InnerText);
                string result;
                if (call.LocalName == "Login")
                {
                    result = call.FirstChild.InnerText == "webuser" ? "<SessionID>" + _session + "</SessionID><UserName>webuser</UserName>" : "";
                }
                else if (call.LocalName == "GetPaymentURLByTransactionType")
                {
                    string url;
                    result = session != null && session.InnerText == _session && Answers.TryGetValue(key + "/" + call.LastChild.InnerText, out url)
                        ? "<TransactionType>" + call.LastChild.InnerText + "</TransactionType><ServiceURL>" + SecurityElement.Escape(url) + "</ServiceURL>" : "";
                }
                else
                {
                    string answer;
                    result = Answers.TryGetValue(key, out answer) ? SecurityElement.Escape(answer) : "";
                }
                string body = "<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body>"
                    + "<" + call.LocalName + "Response xmlns=\"" + call.NamespaceURI + "\">"
                    + (result.Length > 0 ? "<" + call.LocalName + "Result>" + result + "</" + call.LocalName + "Result>" : "")
                    + "</" + call.LocalName + "Response></soap:Body></soap:Envelope>";
                context.Response.ContentType = "text/xml; charset=utf-8";
                using (StreamWriter writer = new StreamWriter(context.Response.OutputStream))
                {
                    writer.Write(body);
                }
            }
        }

        public void Dispose()
        {
            _listener.Stop();
            _listener.Close();
        }
    }
}
