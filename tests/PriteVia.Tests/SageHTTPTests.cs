using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using Xunit;

namespace PriteVia.Tests
{
    public class SageHTTPTests
    {
        private static int FreePort()
        {
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            return port;
        }

        // Answers one request with its method, path and body, as a CRM page would answer with HTML.
        private static Task<string> ServeOnce(HttpListener listener)
        {
            return Task.Run(() =>
            {
                HttpListenerContext context = listener.GetContext();
                string body = new StreamReader(context.Request.InputStream, Encoding.UTF8).ReadToEnd();
                byte[] reply = Encoding.UTF8.GetBytes(context.Request.HttpMethod + " " + context.Request.Url.AbsolutePath + " " + body);
                context.Response.OutputStream.Write(reply, 0, reply.Length);
                context.Response.Close();
                return context.Request.ContentType;
            });
        }

        [Fact]
        public void GetAndPostReturnTheServersReply()
        {
            string server = "http://127.0.0.1:" + FreePort();
            using (HttpListener listener = new HttpListener())
            {
                listener.Prefixes.Add(server + "/");
                listener.Start();

                Task<string> served = ServeOnce(listener);
                SageHTTP get = new SageHTTP(server, "/crm/list.asp", "", false, "", "");
                Assert.Equal("GET /crm/list.asp ", get.SendRequest());
                Assert.Equal(200, get.StatusCode);
                served.Wait();

                served = ServeOnce(listener);
                SageHTTP post = new SageHTTP();
                post.Server = server;
                post.Url = "/crm/save.asp";
                post.Data = "<email>é</email>";
                Assert.Equal("POST /crm/save.asp <email>é</email>", post.SendRequest());
                Assert.Equal("text/xml", served.Result);
            }
        }

        [Fact]
        public void FailuresAreReportedThroughStatusAndLastException()
        {
            SageHTTP both = new SageHTTP("http://127.0.0.1:1", "/", "<x/>", false, "", "");
            both.FileName = "report.xml";
            Assert.Equal("", both.SendRequest());
            Assert.Equal(-1, both.StatusCode);
            Assert.Equal("At least one of FileName and Data must be empty", both.LastException);

            SageHTTP refused = new SageHTTP("http://127.0.0.1:" + FreePort(), "/", "", false, "", "");
            Assert.Equal("", refused.SendRequest());
            Assert.Equal(-1, refused.StatusCode);
            Assert.NotEqual("", refused.LastException);
        }

        [Fact]
        public void ASuccessAfterAFailureOnTheSameInstanceClearsLastException()
        {
            string server = "http://127.0.0.1:" + FreePort();
            using (HttpListener listener = new HttpListener())
            {
                listener.Prefixes.Add(server + "/");
                listener.Start();

                // The first pass is refused with 401, as the CRM answers an anonymous request.
                Task refuse = Task.Run(() =>
                {
                    HttpListenerContext context = listener.GetContext();
                    context.Response.StatusCode = 401;
                    context.Response.Close();
                });
                SageHTTP http = new SageHTTP(server, "/crm/list.asp", "", false, "", "");
                Assert.Equal("", http.SendRequest());
                Assert.Equal(401, http.StatusCode);
                Assert.NotEqual("", http.LastException);
                refuse.Wait();

                // The same instance is sent again with authentication, and this time succeeds.
                Task<string> served = ServeOnce(listener);
                http.Authenticate = true;
                http.User = "crm";
                http.Password = "secret";
                Assert.Equal("GET /crm/list.asp ", http.SendRequest());
                Assert.Equal(200, http.StatusCode);
                Assert.Equal("", http.LastException);
                served.Wait();
            }
        }
    }
}
