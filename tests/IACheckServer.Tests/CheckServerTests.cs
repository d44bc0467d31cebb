using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Windows.Forms;
using IAServiceCore;
using Microsoft.Win32;
using Xunit;

namespace IACheckServer.Tests
{
    // checkServer against the stand-in servers (stubs/IAEngineServerHost) on a free 127.0.0.1 port,
    // with a services.cfg that names a wrong server; the prompt is answered as a user would.
    public class CheckServerTests : IDisposable
    {
        static readonly string Root = Path.Combine(Path.GetTempPath(), "IACheckServerTests");
        static readonly string Cfg = Path.Combine(Root, "Config", "services.cfg");
        static readonly int Port = FreePort();
        readonly object _oldRoot;

        static CheckServerTests()
        {
            IAEngineServerHost.Program.Start(Path.Combine(Root, "store"), Path.Combine(Root, "none.cube.xml"), Port, FreePort());
        }

        public CheckServerTests()
        {
            RegistryKey key = IAService.OurRootKey.CreateSubKey(IAService.OurKey);
            _oldRoot = key.GetValue("FileRoot");
            key.SetValue("FileRoot", Root);
            Directory.CreateDirectory(Path.GetDirectoryName(Cfg));
            File.WriteAllText(Cfg, "http://127.0.0.1:8080/IALoggingService/EltaTixService.asmx\nTCP://127.0.0.2:" + Port + "/IAApplicationLibraryServices\n");
            IAEngineServer.IACentralFiles.ResetConnection();
        }

        public void Dispose()
        {
            RegistryKey key = IAService.OurRootKey.CreateSubKey(IAService.OurKey);
            if (_oldRoot == null) key.DeleteValue("FileRoot", false); else key.SetValue("FileRoot", _oldRoot);
        }

        static int FreePort()
        {
            TcpListener l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            return port;
        }

        // Answers each dialog that opens: the server prompt with serverName, a message box with
        // its button "answer".
        static Timer Answer(string serverName, string answer, Action<frmGetServerName> seen)
        {
            Timer t = new Timer { Interval = 100 };
            t.Tick += delegate
            {
                foreach (Form f in Application.OpenForms)
                {
                    if (!f.Visible) continue;
                    frmGetServerName prompt = f as frmGetServerName;
                    if (prompt != null)
                    {
                        seen(prompt);
                        prompt.edtServerName.Text = serverName;
                        ((Button)(serverName == "" ? prompt.CancelButton : prompt.AcceptButton)).PerformClick();
                        return;
                    }
                    foreach (Control c in f.Controls)
                        if (c is Button && c.Text.Replace("&", "") == answer) { ((Button)c).PerformClick(); return; }
                }
            };
            t.Start();
            return t;
        }

        [Fact]
        public void CheckServerAsksForTheServerRewritesTheConfigAndConnects()
        {
            string service = null;
            using (Answer("127.0.0.1", "Yes", p => service = p.forService))
                Assert.True(IACheckServer.checkServer("IAApplicationLibraryServices"));
            Assert.Equal("Application Library Server", service);
            string[] lines = File.ReadAllLines(Cfg);
            Assert.Equal("http://127.0.0.1:8080/IALoggingService/EltaTixService.asmx", lines[0]);
            Assert.Equal("TCP://127.0.0.1:" + Port + "/IAApplicationLibraryServices", lines[1]);
        }

        [Fact]
        public void ALineWithoutAPortIsRewrittenAndTheOtherLinesKept()
        {
            File.WriteAllText(Cfg, "http://127.0.0.1:8080/IALoggingService/EltaTixService.asmx\nTCP://127.0.0.2/IAApplicationLibraryServices\n");
            using (Answer("127.0.0.1", "No", p => { }))
                IACheckServer.checkServer("IAApplicationLibraryServices");
            string[] lines = File.ReadAllLines(Cfg);
            Assert.Equal("http://127.0.0.1:8080/IALoggingService/EltaTixService.asmx", lines[0]);
            Assert.Equal("TCP://127.0.0.1/IAApplicationLibraryServices", lines[1]);
        }

        [Fact]
        public void CheckServerGivesUpWhenThePromptIsCancelled()
        {
            using (Answer("", "Yes", p => { }))
                Assert.False(IACheckServer.checkServer("IAApplicationLibraryServices"));
            Assert.Contains("TCP://127.0.0.2:" + Port, File.ReadAllText(Cfg));
        }
    }
}
