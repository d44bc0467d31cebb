using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Security;
using System.Text;
using System.Threading;

namespace LorriNo.Tests
{
    /// <summary>
    /// Answers the site-access service's GetCompanies call on the address the test's config names
    /// (appSetting CyraliaSAAServiceUrl) with the test's companies, and keeps the user names asked for.
    /// </summary>
    public sealed class SaaServiceFake : IDisposable
    {
        // Read once: on Mono the app's settings can no longer be read after the first SOAP call.
        public static readonly Uri Url = new Uri(System.Configuration.ConfigurationManager.AppSettings["CyraliaSAAServiceUrl"]);
        public readonly List<string> UsersAsked = new List<string>();
        private readonly HttpListener listener = new HttpListener();
        private readonly string companies;

        public SaaServiceFake(params object[] numbersAndNames)
        {
            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < numbersAndNames.Length; i += 2)
                sb.AppendFormat("<SAACompany><CompanyID>{0}</CompanyID><CompanyNumber>{1}</CompanyNumber><CompanyName>{2}</CompanyName></SAACompany>", i / 2 + 1, numbersAndNames[i], SecurityElement.Escape((string)numbersAndNames[i + 1]));
            companies = sb.ToString();
            listener.Prefixes.Add(Url.GetLeftPart(UriPartial.Authority) + "/");
            listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        private void Serve()
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try { context = listener.GetContext(); }
                catch (HttpListenerException) { return; }
                catch (ObjectDisposedException) { return; }
                string request = new StreamReader(context.Request.InputStream).ReadToEnd();
                int start = request.IndexOf("<userName>", StringComparison.Ordinal) + "<userName>".Length;
                lock (UsersAsked) UsersAsked.Add(request.Substring(start, request.IndexOf("</userName>", StringComparison.Ordinal) - start));
                byte[] reply = Encoding.UTF8.GetBytes("<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body>"
                    + "<GetCompaniesResponse xmlns=\"http://vendor.example/Site200/SAA\"><GetCompaniesResult>" + companies + "</GetCompaniesResult></GetCompaniesResponse></soap:Body></soap:Envelope>");
                context.Response.ContentType = "text/xml; charset=utf-8";
                context.Response.OutputStream.Write(reply, 0, reply.Length);
                context.Response.Close();
            }
        }

        public void Dispose()
        {
            listener.Close();
        }
    }
}
