using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Web;
using System.Web.Hosting;

namespace GalleLix.Tests
{
    /// <summary>
    /// The web application hosted by ASP.NET in this process, as the web host runs it: a copy of the site (the .asmx
    /// files, order pages and web.config of 041, the built assemblies in bin) answers SOAP posts and page requests. Its ERP store is site/erp.sqlite.
    /// </summary>
    public class SoapSite : MarshalByRefObject
    {
        private static SoapSite _site;

        public static string Folder
        {
            get { return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "site"); }
        }

        private static SoapSite Site
        {
            get
            {
                if (_site == null)
                {
                    string source = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "galleLix");
                    if (Directory.Exists(Folder))
                    {
                        Directory.Delete(Folder, true);
                    }
                    Directory.CreateDirectory(Path.Combine(Folder, "bin"));
                    foreach (string file in Directory.GetFiles(source, "*.as?x", SearchOption.AllDirectories).Concat(Directory.GetFiles(source, "*.master", SearchOption.AllDirectories)))
                    {
                        string target = Path.Combine(Folder, file.Substring(source.Length + 1));
                        Directory.CreateDirectory(Path.GetDirectoryName(target));
                        File.Copy(file, target);
                    }
                    // The site's ERP store and SAA service address point at this test's store and at no service; its order pages log on to the company "Demo".
                    File.WriteAllText(Path.Combine(Folder, "web.config"), File.ReadAllText(Path.Combine(source, "web.config"))
                        .Replace("/tmp/galleLix/erp.sqlite", Path.Combine(Folder, "erp.sqlite")).Replace("127.0.0.1:8080", "127.0.0.1:9").Replace("\"demodata_2\"", "\"Demo\""));
                    foreach (string file in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll"))
                    {
                        File.Copy(file, Path.Combine(Folder, "bin", Path.GetFileName(file)));
                    }
                    _site = (SoapSite)ApplicationHost.CreateApplicationHost(typeof(SoapSite), "/galleLix", Folder);
                }
                return _site;
            }
        }

        public override object InitializeLifetimeService() { return null; }

        /// <summary>Posts one SOAP call to a service of the site and gives back the response envelope.</summary>
        public static string Post(string page, string ns, string method, string parameters, string header = "")
        {
            return Site.Call(page, ns, method, parameters, header);
        }

        /// <summary>Gets a page of the site and gives back what it drew.</summary>
        public static string Get(string page, string query)
        {
            return Site.Call(page, query);
        }

        public string Call(string page, string query)
        {
            StringWriter output = new StringWriter();
            PostRequest request = new PostRequest(page, query, output);
            HttpRuntime.ProcessRequest(request);
            request.Done.WaitOne(TimeSpan.FromSeconds(60));
            return output.ToString();
        }

        public string Call(string page, string ns, string method, string parameters, string header)
        {
            string body = "<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">"
                + "<soap:Header>" + header + "</soap:Header><soap:Body><" + method + " xmlns=\"" + ns + "\">" + parameters + "</" + method + "></soap:Body></soap:Envelope>";
            StringWriter output = new StringWriter();
            PostRequest request = new PostRequest(page, "\"" + ns.TrimEnd('/') + "/" + method + "\"", Encoding.UTF8.GetBytes(body), output);
            HttpRuntime.ProcessRequest(request);
            request.Done.WaitOne(TimeSpan.FromSeconds(60));
            return output.ToString();
        }

        private class PostRequest : SimpleWorkerRequest
        {
            private readonly string _page;
            private readonly string _action;
            private readonly byte[] _body;
            public readonly ManualResetEvent Done = new ManualResetEvent(false);

            public PostRequest(string page, string action, byte[] body, TextWriter output) : base(page, "", output)
            {
                _page = page;
                _action = action;
                _body = body;
            }

            /// <summary>A GET of the page with the query.</summary>
            public PostRequest(string page, string query, TextWriter output) : base(page, query, output)
            {
                _page = page;
            }

            // A page may lie in a folder of the site (FensaTec/Orders/Summary.aspx).
            public override string GetUriPath() { return HttpRuntime.AppDomainAppVirtualPath + "/" + _page; }
            public override string GetFilePath() { return GetUriPath(); }
            public override string GetPathInfo() { return ""; }
            public override string GetFilePathTranslated() { return Path.Combine(HttpRuntime.AppDomainAppPath, _page); }

            public override string GetHttpVerbName() { return _body == null ? "GET" : "POST"; }
            public override string GetRemoteAddress() { return "127.0.0.1"; }
            public override byte[] GetPreloadedEntityBody() { return _body; }
            public override bool IsEntireEntityBodyIsPreloaded() { return _body != null; }
            public override int ReadEntityBody(byte[] buffer, int size) { return 0; }

            public override string GetKnownRequestHeader(int index)
            {
                if (_body == null) return base.GetKnownRequestHeader(index);
                if (index == HeaderContentType) return "text/xml; charset=utf-8";
                if (index == HeaderContentLength) return _body.Length.ToString();
                if (index == HeaderHost) return "localhost";
                return base.GetKnownRequestHeader(index);
            }

            public override string GetUnknownRequestHeader(string name)
            {
                return name == "SOAPAction" ? _action : base.GetUnknownRequestHeader(name);
            }

            public override void EndOfRequest()
            {
                base.EndOfRequest();
                Done.Set();
            }
        }
    }
}
