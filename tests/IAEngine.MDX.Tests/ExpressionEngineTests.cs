using System;
using System.Collections;
using System.IO;
using IAEngine.IAEngineEnum;
using IAEngine.IAEngineMDX;
using IAEngine.IAUserCommand;
using IAEngine.IAUserSession;
using IAServiceCore;
using Microsoft.Win32;
using Xunit;

namespace IAEngine.MDX.Tests
{
    /// <summary>
    /// Seeds the registry values the engine reads (store root, log, the stand-in provider as an
    /// OLE DB MD provider) and puts back what was there when the tests end.
    /// </summary>
    public sealed class EngineSettings : IDisposable
    {
        const string ProviderKey = @"CLSID\{0F3B8C1E-5A1D-4C1B-9E3A-5E1A0C0B0D15}";
        readonly Hashtable _saved = new Hashtable();
        readonly bool _providerWasThere = Registry.ClassesRoot.OpenSubKey(ProviderKey) != null;
        internal static readonly string Root = Path.Combine(Path.GetTempPath(), "IAEngineTests");

        public EngineSettings()
        {
            Directory.CreateDirectory(Root);
            RegistryKey key = IAService.OurRootKey.CreateSubKey(IAService.OurKey);
            Seed(key, "FileRoot", Root);
            Seed(key, "LocalLogFile", Path.Combine(Root, "Log"));
            Seed(key, "Optimize", "");
            if (!_providerWasThere)
            {
                RegistryKey p = Registry.ClassesRoot.CreateSubKey(ProviderKey);
                p.CreateSubKey("OLE DB MD Provider").SetValue("", "Stand-in OLAP provider");
                p.CreateSubKey("ProgID").SetValue("", "MSOLAP.2");
            }
        }

        void Seed(RegistryKey key, string name, string value)
        {
            _saved[name] = key.GetValue(name);
            key.SetValue(name, value);
        }

        public void Dispose()
        {
            RegistryKey key = IAService.OurRootKey.CreateSubKey(IAService.OurKey);
            foreach (DictionaryEntry d in _saved)
                if (d.Value == null) key.DeleteValue((string)d.Key, false);
                else key.SetValue((string)d.Key, d.Value);
            if (!_providerWasThere)
                Registry.ClassesRoot.DeleteSubKeyTree(ProviderKey, false);
        }
    }

    /// <summary>
    /// The calculation viewer's jobs on the engine (J8): a calculated member of the stand-in cube
    /// worked out from its base members in one cell, stepped through, and its base members listed.
    /// </summary>
    public class ExpressionEngineTests : IClassFixture<EngineSettings>
    {
        static readonly string CubeFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Shop.cube.xml");
        readonly IASession _session;
        readonly IACalcMember _avgPrice, _priceBand;

        public ExpressionEngineTests(EngineSettings settings)
        {
            IASource src = new IASource();
            src.Login("MSOLAP.2", CubeFile);
            _session = src.Catalog("Shop").Cubes["Sales"].CreateSession();
            _avgPrice = Calc("Avg Price", "[Measures].[Amount] / [Measures].[Units]");
            _priceBand = Calc("Price Band", "IIF(" + _avgPrice.UniqueName + " > 80, 1, 0)");
        }

        IACalcMember Calc(string name, string expression)
        {
            IACalcMember m = _session.CalcMembers.CreateCalcMemberFromString(_session.Dimensions["Measures"], null, name, expression, "",
                0, IA_DDLScopeConstants.IA_DDL_SCOPE_SESSION, true, name, null);
            Assert.NotNull(m);
            return m;
        }

        // The viewer's command for one cell: Road on rows as a one-member set.
        IACommand RoadCell()
        {
            IACommand c = new IACommand();
            c.Session = _session;
            c.MoveDimension("[Product]", IAAxisConstants.AXIS_ROWS, 0, null);
            IAMemberSet road = _session.CreateMemberSet();
            road.Add(_session.LookupMember("[Product].[Bikes].[Road]"));
            c.Axes[IAAxisConstants.AXIS_ROWS].DimSelections[0].MemberSet = road;
            return c;
        }

        static HeapEntry Entry(ArrayList heap, string name)
        {
            foreach (HeapEntry e in heap)
                if (e.Name == name) return e;
            return null;
        }

        [Fact]
        public void J8_CalculatedMemberIsWorkedOutFromTheFactRowsOfTheCell()
        {
            IA_MDX_Expression_Engine top = new IA_MDX_Expression_Engine(RoadCell(), _avgPrice);
            // Road: amount 100 + 150, units 1 + 2.
            Assert.Equal(250.0 / 3, Convert.ToDouble(top.Execute()), 6);

            Token member = (Token)top.TokenList[0];
            IA_MDX_Expression_Engine formula = member.Parser;
            Assert.Same(top, formula.TopParent);
            Assert.False(formula.IsTopParser);
            Assert.Equal("[Measures].[Amount] / [Measures].[Units]", formula.Expression);
            Assert.Equal(250.0 / 3, member.SetValue, 6);
            Token units = formula.TokenAt(25);
            Assert.Equal("[Measures].[Units]", units.Member.UniqueName);
            Assert.Equal(3.0, units.RealValue);
        }

        [Fact]
        public void J8_OverriddenValuesAreUsedUntilTheyAreReset()
        {
            IA_MDX_Expression_Engine top = new IA_MDX_Expression_Engine(RoadCell(), _avgPrice);
            top.Execute();
            HeapEntry units = Entry(top.EditableHeapList(), "[Measures].[Units]");
            units.SetObject = "5";
            Assert.Equal(50.0, Convert.ToDouble(top.Execute()));
            Assert.Equal(3.0, Convert.ToDouble(units.ObjectValue));
            top.ResetValues();
            Assert.Equal(250.0 / 3, Convert.ToDouble(((Token)top.TokenList[0]).SetObject), 6);
        }

        [Fact]
        public void J8_SingleStepReportsEachInstructionOfEachParser()
        {
            IA_MDX_Expression_Engine top = new IA_MDX_Expression_Engine(RoadCell(), _priceBand);
            ArrayList steps = new ArrayList();
            object value = top.SingleStep(delegate (object[] a)
            {
                IA_MDX_Expression_Engine p = (IA_MDX_Expression_Engine)a[0];
                Assert.Same(a[1], p.TokenAt((int)a[2]));
                steps.Add(p.Expression.Substring(0, 4) + "|" + a[3] + "|" + a[7]);
            });
            Assert.Equal(1.0, Convert.ToDouble(value));
            Assert.Equal(new object[]
            {
                "[Mea|0|LD RA, " + _priceBand.UniqueName,
                "IIF(|0|LD RA, " + _avgPrice.UniqueName,
                "[Mea|0|LD RA, [Measures].[Amount]", "[Mea|1|PUSH RA", "[Mea|2|LD RA, [Measures].[Units]", "[Mea|3|POP RB",
                "[Mea|4|DIV RA, RB", "[Mea|5|RET",
                "IIF(|1|PUSH RA", "IIF(|2|LD RA, 80", "IIF(|3|POP RB", "IIF(|4|GT RA, RB", "IIF(|5|JF 8", "IIF(|6|LD RA, 1", "IIF(|7|JMP 9",
                "IIF(|9|RET",
                "[Mea|1|RET"
            }, steps.ToArray());
        }

        [Fact]
        public void J8_AQueryWithoutEmptiesAsksForTheBaseMembersItsCalculationsName()
        {
            IACommand c = RoadCell();
            c.MoveDimension("[Measures]", IAAxisConstants.AXIS_COLUMNS, 0, null);
            IADimSelection rows = c.Axes[IAAxisConstants.AXIS_ROWS].DimSelections[0];
            IADimSelection cols = c.Axes[IAAxisConstants.AXIS_COLUMNS].DimSelections[0];
            rows.isInQuery = cols.isInQuery = true;
            cols.AddMember(_priceBand);
            c.Axes[IAAxisConstants.AXIS_ROWS].SetNonEmpty(true, null);
            c.Axes[IAAxisConstants.AXIS_ROWS].NonEmptyCrossJoin = true;
            Assert.True(c.Execute());
            // The rows cross only with the cells that the calculation's base members fill.
            Assert.Matches(@"NonEmptyCrossjoin \(.*\{(\[Measures\]\.\[(Amount|Units)\],?){2}\}", c.MDXString);
        }
    }
}
