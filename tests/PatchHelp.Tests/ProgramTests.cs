using System;
using System.IO;
using System.Reflection;
using ICSharpCode.SharpZipLib.Zip;
using Xunit;

namespace PatchHelp.Tests
{
    public class ProgramTests
    {
        [Fact]
        public void RunStopsAtTheMetabaseWithItsOwnMessage()
        {
            Assembly program = Assembly.Load("PatchHelp");
            using (ZipFile help = new ZipFile(program.GetManifestResourceStream("PatchHelp.CyraliaHelpSP3.zip")))
                Assert.True(help.Count > 0);

            TextWriter output = Console.Out;
            TextReader input = Console.In;
            StringWriter captured = new StringWriter();
            try
            {
                Console.SetOut(captured);
                Console.SetIn(new StringReader("\n"));
                program.GetType("PatchHelp.Program").GetMethod("Main", BindingFlags.Static | BindingFlags.NonPublic)
                    .Invoke(null, new object[] { new string[0] });
            }
            finally
            {
                Console.SetOut(output);
                Console.SetIn(input);
            }
            string[] lines = captured.ToString().Split(new[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
            Assert.Equal("Extracting help files...", lines[0]);
            Assert.StartsWith("Update failed. Cannot find IIS://" + Environment.MachineName + "/W3svc", lines[1]);
            Assert.Equal("Update failed...", lines[2]);
        }
    }
}
