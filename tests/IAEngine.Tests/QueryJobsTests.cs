using System;
using System.IO;
using IAEngine.IAEngineEnum;
using IAEngine.IAUserCommand;
using IAEngine.IAUserSession;
using Xunit;

namespace IAEngine.Tests
{
    // Queries, write-back, calculated members and named sets, and the pattern lookup of J3.
    public partial class EngineJobsTests
    {
        [Fact]
        public void J3_MembersAreFoundByPatternWithOrWithoutCase()
        {
            IASession s = Session();
            Assert.Equal(new[] { "[Product].[Bikes].[Road]\x01Road" }, s.FindMemberByPattern("[Product]", "road", true));
            Assert.Empty(s.FindMemberByPattern("[Product]", "road", false));
        }

        [Fact]
        public void J3_PatternSearchByPagesDeliversOnePage()
        {
            IASession s = Session();
            int from = 0, total;
            IAMemberSet page = s.FindMembersByPattern("[Product]", null, ref from, 1, out total, "*o*", true);
            Assert.Equal(3, total);
            Assert.Equal(1, page.Count);
        }

        // Bikes by amount, with the rows filtered to an amount of 200.75 and above.
        static IACommand BikesAbove200_75(IASession s)
        {
            IACommand c = BikesByAmount(s);
            IAMemberSet amount = s.CreateMemberSet();
            amount.Add(s.LookupMember("[Measures].[Amount]"));
            c.Axes[IAAxisConstants.AXIS_ROWS].SetFilter1Info(IAFilterTypeConstants.FILTERTYPE_ABOVE_INCL, false, 200.75, 0, amount);
            return c;
        }

        [Fact]
        public void J4_FilterWithAFractionalValueRunsUnderACommaCulture()
        {
            IACommand c = BikesAbove200_75(Session());
            System.Globalization.CultureInfo culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
            try
            {
                Assert.True(c.Execute());
                Assert.Equal(new[,] { { "Road" } }, c.Result.ResultGrid.GetRowHeaders(false));
            }
            finally { System.Threading.Thread.CurrentThread.CurrentCulture = culture; }
        }

        [Fact]
        public void J7_FilterValueSavedUnderOneCultureLoadsTheSameUnderAnother()
        {
            IACommand c = BikesAbove200_75(Session());
            string file = Path.Combine(Root, "filter.xml");
            System.Globalization.CultureInfo culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            try
            {
                foreach (string[] saveLoad in new[] { new[] { "en-US", "de-DE" }, new[] { "de-DE", "en-US" } })
                {
                    System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo(saveLoad[0]);
                    c.SaveXML(file);
                    System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo(saveLoad[1]);
                    IACommand loaded = new IACommand();
                    loaded.Session = c.Session;
                    Assert.Null(loaded.LoadXML(file, true));
                    Assert.Equal(200.75, loaded.Axes[IAAxisConstants.AXIS_ROWS].Filter1Val1);
                }
            }
            finally { System.Threading.Thread.CurrentThread.CurrentCulture = culture; }
        }

        [Fact]
        public void J4_QueryWithSlicerSortAndPagesDrillsThroughToItsRows()
        {
            IASession s = Session();
            IACommand c = BikesByAmount(s);
            c.MoveDimension("[Year]", IAAxisConstants.AXIS_FILTER, 0, null);
            IADimSelection year = c.Axes[IAAxisConstants.AXIS_FILTER].DimSelections[0];
            year.isInQuery = true;
            year.AddMember(s.LookupMember("[Year].[2024]"));
            IAMemberSet byAmount = s.CreateMemberSet();
            byAmount.Add(s.LookupMember("[Measures].[Amount]"));
            c.Axes[IAAxisConstants.AXIS_ROWS].SetSortInfo(IASortTypeConstants.SORTTYPE_BASC, byAmount, null);
            IADataStatusConstants st;
            c.RowPageSize = 1;
            // The registry's Paging option, read once at start.
            bool paging = IACommand.IsPaging;
            IACommand.IsPaging = true;
            try
            {
                Assert.True(c.Execute());
                Assert.Contains("SUBSET", c.MDXString);
                Assert.DoesNotContain("SUBSET", c.PreSubsetMDXString);
                Assert.Equal(150, c.Result.ResultGrid.GetValue(0, 0, out st));
                Assert.False(c.PreviousRows());

                c.AdvanceRows();
                Assert.True(c.Execute());
                Assert.Equal("200.50", c.Result.ResultGrid.GetFormattedValue(0, 0, out st));
                Assert.True(c.PreviousRows());

                IARecordSet rows = c.Result.ResultGrid.GetDrillThrough(0, 0, 10);
                Assert.Equal(1, rows.RecordCount);
                Assert.Equal("Mountain", rows.Fields["[Product].[Item]"].Value);
            }
            finally { IACommand.IsPaging = paging; }
        }

        [Fact]
        public void J5_WriteBackToALeafCellIsKeptOnCommitAndUndoneOnRollback()
        {
            // Its own copy of the cube, so the rows written back stay out of the other tests.
            string cube = Path.Combine(Root, "writeback.cube.xml");
            File.Copy(CubeFile, cube, true);
            IASource src = new IASource();
            src.Login("MSOLAP.2", cube);
            IASession s = src.Catalog("Shop").Cubes["Sales"].CreateSession();
            IACommand c = new IACommand();
            c.Session = s;
            c.MoveDimension("[Product]", IAAxisConstants.AXIS_ROWS, 0, null);
            c.MoveDimension("[Measures]", IAAxisConstants.AXIS_COLUMNS, 0, null);
            c.MoveDimension("[Year]", IAAxisConstants.AXIS_FILTER, 0, null);
            IAMember road = s.LookupMember("[Product].[Bikes].[Road]"), y2023 = s.LookupMember("[Year].[2023]"), amount = s.LookupMember("[Measures].[Amount]");
            foreach (IAAxisConstants a in new[] { IAAxisConstants.AXIS_ROWS, IAAxisConstants.AXIS_COLUMNS, IAAxisConstants.AXIS_FILTER })
                c.Axes[a].DimSelections[0].isInQuery = true;
            c.Axes[IAAxisConstants.AXIS_ROWS].DimSelections[0].AddMember(road);
            c.Axes[IAAxisConstants.AXIS_COLUMNS].DimSelections[0].AddMember(amount);
            c.Axes[IAAxisConstants.AXIS_FILTER].DimSelections[0].AddMember(y2023);
            Assert.True(c.Execute());
            IADataStatusConstants st;
            Assert.Equal(100, c.Result.ResultGrid.GetValue(0, 0, out st));

            IAMemberSet cell = s.CreateMemberSet();
            cell.Add(road);
            cell.Add(y2023);
            cell.Add(amount);
            string error;
            s.BeginTransaction();
            Assert.True(c.Result.ResultGrid.SetValue(cell, 120.0, IAAllocationConstants.EQUAL_ALLOCATION, null, null, out error));
            Assert.True(c.Execute());
            Assert.Equal(120, c.Result.ResultGrid.GetValue(0, 0, out st));
            s.Rollback(null);
            Assert.True(c.Execute());
            Assert.Equal(100, c.Result.ResultGrid.GetValue(0, 0, out st));

            s.BeginTransaction();
            Assert.True(c.Result.ResultGrid.SetValue(cell, 130.0, IAAllocationConstants.EQUAL_ALLOCATION, null, null, out error));
            s.Commit();
            Assert.True(c.Execute());
            Assert.Equal(130, c.Result.ResultGrid.GetValue(0, 0, out st));
        }

        [Fact]
        public void J6_CalculatedMemberAndNamedSetAreUsedInAQueryAndDropped()
        {
            IASession s = Session();
            IAHierarchy measures = s.Dimensions["Measures"].DefaultHierarchy;
            IACalcMember avg = s.CalcMembers.CreateCalcMemberFromString(measures, null, "Average", "[Measures].[Amount] / [Measures].[Units]",
                "#,##0.00", 0, IA_DDLScopeConstants.IA_DDL_SCOPE_SESSION, true, "Average", null);
            IACalcMember share = s.CalcMembers.CreateCalcMemberFromString(measures, null, "Double", "[Measures].[Amount] * 2",
                "", 0, IA_DDLScopeConstants.IA_DDL_SCOPE_GLOBAL, true, "Double", null);
            IANamedSet bikes = s.NamedSets.CreateNamedSetFromString("BikeItems", "{[Product].[Bikes].Children}",
                IA_DDLScopeConstants.IA_DDL_SCOPE_GLOBAL, "BikeItems", null);

            IACommand c = new IACommand();
            c.Session = s;
            c.MoveDimension("[Product]", IAAxisConstants.AXIS_ROWS, 0, null);
            c.MoveDimension("[Measures]", IAAxisConstants.AXIS_COLUMNS, 0, null);
            IADimSelection rows = c.Axes[IAAxisConstants.AXIS_ROWS].DimSelections[0];
            IADimSelection cols = c.Axes[IAAxisConstants.AXIS_COLUMNS].DimSelections[0];
            rows.isInQuery = cols.isInQuery = true;
            IAMemberSet set = s.CreateMemberSet();
            set.AddNamedSet(bikes);
            rows.AddSet(set);
            cols.AddMember(avg);
            cols.AddMember(share);
            Assert.True(c.Execute());
            IADataStatusConstants st;
            Assert.Equal(250.0 / 3, Convert.ToDouble(c.Result.ResultGrid.GetValue(0, 0, out st)), 6);
            Assert.Equal(401, c.Result.ResultGrid.GetValue(1, 1, out st));

            s.CalcMembers.DropCalcMember(avg, null);
            s.CalcMembers.DropCalcMember(share, null);
            s.NamedSets.DropNamedSet(bikes, null);
            Assert.Equal(0, s.CalcMembers.Count);
            Assert.Null(s.NamedSets["BikeItems"]);
            Assert.False(c.Execute());
        }
    }
}
