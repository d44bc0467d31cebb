using System;
using System.IO;
using System.Text;
using System.Threading;
using System.Web;
using System.Web.Hosting;

namespace Sage.MMSAdmin.WebService.Tests
{
    /// <summary>
    /// The web application hosted by ASP.NET in this process (no sockets): a copy of the site (its
    /// web.config and .asmx files, with the built assemblies in bin) answers SOAP posts, so a service
    /// that reads the HTTP request (the caller's address, the site URL) runs as it does on the web host.
    /// </summary>
    public class SoapHost : MarshalByRefObject
    {
        static SoapHost _site;
        static string _dir;

        /// <summary>The hosted site; when ASP.NET has unloaded it (it does when web.config changes), it starts again.</summary>
        public static SoapHost Site
        {
            get
            {
                if (_site != null)
                {
                    try
                    {
                        _site.Ping();
                    }
                    catch (AppDomainUnloadedException)
                    {
                        _site = (SoapHost)ApplicationHost.CreateApplicationHost(typeof(SoapHost), "/site", _dir);
                    }
                }
                if (_site == null)
                {
                    string dir = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "site");
                    CopySite(dir);
                    _dir = dir;
                    _site = (SoapHost)ApplicationHost.CreateApplicationHost(typeof(SoapHost), "/site", dir);
                }
                return _site;
            }
        }

        /// <summary>A fresh copy of the site in dir: 002's .asmx files and web.config, the built assemblies in bin.</summary>
        public static void CopySite(string dir)
        {
            string test = AppDomain.CurrentDomain.BaseDirectory;
            string source = Path.GetFullPath(Path.Combine(test, "..", "..", "..", "..", "002_part", "src"));
            if (Directory.Exists(dir))
                Directory.Delete(dir, true);
            Directory.CreateDirectory(Path.Combine(dir, "bin"));
            foreach (string f in Directory.GetFiles(source))
                if (f.EndsWith(".asmx") || f.EndsWith("web.config"))
                    File.Copy(f, Path.Combine(dir, Path.GetFileName(f)));
            foreach (string f in Directory.GetFiles(test, "*.dll"))
                File.Copy(f, Path.Combine(dir, "bin", Path.GetFileName(f)));
        }

        public override object InitializeLifetimeService() { return null; }

        public void Ping() { }

        /// <summary>Posts one SOAP call to the site; when ASP.NET unloads the site meanwhile, the call is made again.</summary>
        public static string Post(string page, string ns, string method, string parameters, string header = "")
        {
            try
            {
                return Site.Call(page, ns, method, parameters, header);
            }
            catch (AppDomainUnloadedException)
            {
                return Site.Call(page, ns, method, parameters, header);
            }
        }

        /// <summary>Posts one SOAP call and gives back the response envelope.</summary>
        public string Call(string page, string ns, string method, string parameters, string header = "")
        {
            string body = "<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">"
                + "<soap:Header>" + header + "</soap:Header><soap:Body><" + method + " xmlns=\"" + ns + "\">" + parameters + "</" + method + "></soap:Body></soap:Envelope>";
            var output = new StringWriter();
            var request = new PostRequest(page, "\"" + ns + "/" + method + "\"", Encoding.UTF8.GetBytes(body), output);
            HttpRuntime.ProcessRequest(request);
            request.Done.WaitOne(TimeSpan.FromSeconds(60));
            return output.ToString();
        }

        class PostRequest : SimpleWorkerRequest
        {
            readonly string _action;
            readonly byte[] _body;
            public readonly ManualResetEvent Done = new ManualResetEvent(false);

            public PostRequest(string page, string action, byte[] body, TextWriter output) : base(page, "", output)
            {
                _action = action;
                _body = body;
            }

            public override string GetHttpVerbName() { return "POST"; }
            public override string GetRemoteAddress() { return "127.0.0.1"; }
            public override byte[] GetPreloadedEntityBody() { return _body; }
            public override bool IsEntireEntityBodyIsPreloaded() { return true; }
            public override int ReadEntityBody(byte[] buffer, int size) { return 0; }

            public override string GetKnownRequestHeader(int index)
            {
                if (index == HeaderContentType)
                    return "text/xml; charset=utf-8";
                if (index == HeaderContentLength)
                    return _body.Length.ToString();
                if (index == HeaderHost)
                    return "localhost";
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
