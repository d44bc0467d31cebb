using System;
using System.IO;
using DrameVo;
using EltaTix;
using IAEngine.AlteRo.Tests;
using IAServiceCore;
using Microsoft.Win32;
using Xunit;

namespace DrameVo.Tests
{
    // The stand-in log service hosted in this process, and what 019 finds it and its file by: the first
    // *.cfg under <FileRoot>/Config naming its address, and LocalLogFile. The values are put back after.
    public class LogService : IDisposable
    {
        static readonly string[] Seeded = { "FileRoot", "LocalLogFile" };
        readonly object[] old = new object[Seeded.Length];

        public LogService()
        {
            RegistryKey key = IAService.OurRootKey.CreateSubKey(IAService.OurKey);
            for (int i = 0; i < Seeded.Length; i++) old[i] = key.GetValue(Seeded[i]);
            string root = Path.Combine(Path.GetTempPath(), "DrameVoTests");
            Directory.CreateDirectory(Path.Combine(root, "Config"));
            ReportServerHost.Start("/IALoggingService");
            File.WriteAllText(Path.Combine(root, "Config", "services.cfg"), ReportServerHost.Url + "/EltaTixService.asmx\n");
            key.SetValue("FileRoot", root);
            key.SetValue("LocalLogFile", Path.Combine(root, "Log"));
        }

        public void Dispose()
        {
            RegistryKey key = IAService.OurRootKey.CreateSubKey(IAService.OurKey);
            for (int i = 0; i < Seeded.Length; i++)
                if (old[i] == null) key.DeleteValue(Seeded[i], false); else key.SetValue(Seeded[i], old[i]);
        }
    }

    public class IALogTests : IClassFixture<LogService>
    {
        // Mono's default hash codes may be negative, which the dump's code markers don't take.
        class Node
        {
            public Node Next;
            readonly int _code;
            public Node(int code) { _code = code; }
            public override int GetHashCode() { return _code; }
        }

        [Fact]
        public void EventsAreAppendedToTheDailyLocalFile()
        {
            string mark = Guid.NewGuid().ToString("N");

            IALog.Debug("debug " + mark, "DrameVo.Tests");
            IALog.MDXSchema("schema " + mark);

            string text = File.ReadAllText(IAService.LocalLogFile());
            Assert.Contains("DBUG;;DrameVo.Tests;", text);
            Assert.Contains(";debug " + mark + ";", text);
            Assert.Contains("MDXSchema;;DrameVo.Tests;" + System.Net.Dns.GetHostName(), text);
        }

        [Fact]
        public void SendingAndReadingGoOnAfterAnExceptionEvent()
        {
            string mark = Guid.NewGuid().ToString("N");
            // The event carries the stack of its caller, one line a frame.
            IALog.SendException("failed " + mark, "boom");
            IALog.Stat("after " + mark);

            LogEvent[] last = IALog.LastEvents(2);
            Assert.Equal("failed " + mark, last[0].Message);
            Assert.Contains("\n  at DrameVo.Tests.IALogTests.SendingAndReadingGoOnAfterAnExceptionEvent", last[0].ExStack);
            Assert.Equal("after " + mark, last[1].Message);
        }

        [Fact]
        public void HtmlOfADumpedExceptionLinksEachFieldToItsObject()
        {
            var inner = new Node(42);
            var e = new LogEvent { Ex = "boom", ExStack = "at A\nat B", Dump = _PrideDex.__dump(new Node(7) { Next = inner }) };

            string html = IALog.ToHTML(e);
            int code = 42;
            Assert.Contains("<a href=\"#Code" + code + "\" target=_self>Goto Code" + code + "</a>", html);
            Assert.Contains("<a Name=\"Code" + code + "\">Code" + code + "</a>", html);
            Assert.Contains("at A<br>at B", html);
            Assert.Contains("Dump : \n", IALog.AsString(e));
        }
    }
}
