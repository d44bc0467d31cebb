using System;
using System.IO;
using IA35Compatibility;
using IAEngine;
using IAEngine.IAEngineEnum;
using IAEngine.IAUserCommand;
using IAEngine.IAUserSession;
using Xunit;

namespace IA35Compatibility.Tests
{
    public class IA35LoaderTests
    {
        static string Beside(string name) { return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name); }

        [Fact]
        public void CreateConnDetailsTurnsA35DefinitionIntoACommandThatRuns()
        {
            IASource src = new IASource();
            src.Login("MSOLAP.2", Beside("Shop.cube.xml"));
            IASession ses = src.Catalog("Shop").Cubes["Sales"].CreateSession();
            string log = Path.Combine(Path.GetTempPath(), "IA35Tests", "convert.log");
            IACommand com;
            new IA35Loader().createConnDetails(src, ses, out com, File.ReadAllText(Beside("Report35.xml")), log);

            Assert.NotNull(ses.NamedSets["[Bike Items]"]);
            Assert.Equal(1, ses.CalcMembers.Count);
            Assert.True(com.Axes[IAAxisConstants.AXIS_ROWS].DimSelections[0].SubtotalOn);
            Assert.True(com.Execute(), com.MDXString);
            IADataStatusConstants st;
            // The subtotal of the bike items (350.5 in 2024) tops the rows, then the best item.
            Assert.Equal(2, com.Result.ResultGrid.ResultRowCount);
            Assert.Equal(350.5, com.Result.ResultGrid.GetValue(0, 0, out st));
            Assert.Equal(200.5, com.Result.ResultGrid.GetValue(1, 0, out st));
            Assert.Equal(401.0, com.Result.ResultGrid.GetValue(1, 1, out st));
        }
    }
}
