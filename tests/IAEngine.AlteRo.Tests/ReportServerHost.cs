using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Runtime.InteropServices;
using System.Threading;
using System.Web;
using System.Web.Hosting;

namespace IAEngine.AlteRo.Tests
{
    /// <summary>
    /// The stand-in report server (stubs/ReportServer: its .asmx, web.config and assemblies, copied
    /// beside the tests; or another stand-in web service under its own virtual path) hosted by ASP.NET
    /// in this process, reached over HTTP on 127.0.0.1 through an HttpListener that hands each request
    /// to it, so the engine's SOAP client calls it as it calls the web host. Catalog is the folder that
    /// holds its items.
    /// </summary>
    public class ReportServerHost : MarshalByRefObject
    {
        static ReportServerHost _site;
        static HttpListener _listener;
        public static string Url;
        public static string Catalog;
        static int _port;
        static string _vpath;

        public static void Start(string vpath = "/ReportServer")
        {
            if (_site != null) return;
            string test = AppDomain.CurrentDomain.BaseDirectory;
            string dir = Path.Combine(test, "ReportServerSite");
            if (Directory.Exists(dir)) Directory.Delete(dir, true);
            Directory.CreateDirectory(Path.Combine(dir, "bin"));
            foreach (string f in Directory.GetFiles(Path.Combine(test, "site")))
                File.Copy(f, Path.Combine(dir, Path.GetFileName(f)));
            foreach (string f in Directory.GetFiles(test, "*.dll"))
                File.Copy(f, Path.Combine(dir, "bin", Path.GetFileName(f)));
            Catalog = Path.Combine(dir, "App_Data", "Catalog");
            Directory.CreateDirectory(Catalog);

            TcpListener free = new TcpListener(IPAddress.Loopback, 0);
            free.Start();
            _port = ((IPEndPoint)free.LocalEndpoint).Port;
            free.Stop();
            _vpath = vpath;
            Url = "http://127.0.0.1:" + _port + vpath;
            _site = (ReportServerHost)ApplicationHost.CreateApplicationHost(typeof(ReportServerHost), vpath, dir);
            _site.Port = _port;
            _listener = new HttpListener();
            _listener.Prefixes.Add(Url + "/");
            _listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public override object InitializeLifetimeService() { return null; }

        public int Port;

        static void Serve()
        {
            while (_listener.IsListening)
            {
                HttpListenerContext c;
                try { c = _listener.GetContext(); } catch (Exception) { return; }
                MemoryStream body = new MemoryStream();
                c.Request.InputStream.CopyTo(body);
                int status;
                string type;
                byte[] answer = _site.Process(c.Request.Url.AbsolutePath.Substring(_vpath.Length + 1), c.Request.Url.Query.TrimStart('?'),
                    c.Request.HttpMethod, c.Request.ContentType, c.Request.Headers["SOAPAction"], body.ToArray(), out status, out type);
                c.Response.StatusCode = status;
                if (type != null) c.Response.ContentType = type;
                c.Response.OutputStream.Write(answer, 0, answer.Length);
                c.Response.Close();
            }
        }

        public byte[] Process(string page, string query, string verb, string contentType, string action, byte[] body, out int status, out string type)
        {
            Request r = new Request(page, query, verb, contentType, action, body, Port);
            HttpRuntime.ProcessRequest(r);
            r.Done.WaitOne(TimeSpan.FromSeconds(60));
            status = r.Status;
            type = r.Type;
            return r.Output.ToArray();
        }

        class Request : SimpleWorkerRequest
        {
            readonly string _verb, _contentType, _action;
            readonly byte[] _body;
            readonly int _port;
            public readonly ManualResetEvent Done = new ManualResetEvent(false);
            public readonly MemoryStream Output = new MemoryStream();
            public int Status = 200;
            public string Type;

            public Request(string page, string query, string verb, string contentType, string action, byte[] body, int port)
                : base(page, query, TextWriter.Null)
            {
                _verb = verb;
                _contentType = contentType;
                _action = action;
                _body = body;
                _port = port;
            }

            public override string GetHttpVerbName() { return _verb; }
            public override string GetRemoteAddress() { return "127.0.0.1"; }
            public override string GetServerName() { return "127.0.0.1"; }
            public override int GetLocalPort() { return _port; }
            public override byte[] GetPreloadedEntityBody() { return _body; }
            public override bool IsEntireEntityBodyIsPreloaded() { return true; }
            public override int ReadEntityBody(byte[] buffer, int size) { return 0; }
            public override void SendStatus(int statusCode, string statusDescription) { Status = statusCode; }
            public override void SendResponseFromMemory(byte[] data, int length) { Output.Write(data, 0, length); }

            public override void SendResponseFromMemory(IntPtr data, int length)
            {
                byte[] b = new byte[length];
                Marshal.Copy(data, b, 0, length);
                Output.Write(b, 0, length);
            }

            public override void SendKnownResponseHeader(int index, string value)
            {
                if (index == HeaderContentType) Type = value;
            }

            public override void SendUnknownResponseHeader(string name, string value)
            {
                if (name == "Content-Type") Type = value;
            }

            public override string GetKnownRequestHeader(int index)
            {
                if (index == HeaderContentType) return _contentType;
                if (index == HeaderContentLength) return _body.Length.ToString();
                if (index == HeaderHost) return "127.0.0.1:" + _port;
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
