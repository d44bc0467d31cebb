using System;
using System.IO;
using DrameVo;
using EltaTix;
using IAServiceCore;
using Xunit;

namespace DrameVo.Tests
{
    public class IALogTests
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
            // The same values the IAServiceCore tests seed.
            string root = Path.Combine(Path.GetTempPath(), "IAStoreTests");
            var key = IAService.OurRootKey.CreateSubKey(IAService.OurKey);
            key.SetValue("FileRoot", root);
            key.SetValue("LocalLogFile", Path.Combine(root, "Log"));
            string mark = Guid.NewGuid().ToString("N");

            IALog.Debug("debug " + mark, "DrameVo.Tests");
            IALog.MDXSchema("schema " + mark);

            string text = File.ReadAllText(IAService.LocalLogFile());
            Assert.Contains("DBUG;;DrameVo.Tests;", text);
            Assert.Contains(";debug " + mark + ";", text);
            Assert.Contains("MDXSchema;;DrameVo.Tests;" + System.Net.Dns.GetHostName(), text);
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
