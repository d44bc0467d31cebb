using System;
using System.IO;
using IAEngine;
using IAEngine.IAEngineEnum;
using IAEngine.IAUserCommand;
using IAEngine.IAUserSession;
using IAReportClasses;
using Microsoft.Win32;
using Xunit;

namespace VelviBex.Tests
{
    /// <summary>
    /// The worksheet functions as Excel calls them on 053's automation add-in, reading the live report
    /// "Bikes" that the Excel add-in holds: the bikes by amount and units in 2024 on the stand-in cube,
    /// sorted down by amount and cut to the top 5.
    /// </summary>
    public class WorksheetFunctionsTests : IDisposable
    {
        const string ProviderKey = @"CLSID\{0F3B8C1E-5A1D-4C1B-9E3A-5E1A0C0B0D15}";
        readonly bool hadProvider = Registry.ClassesRoot.OpenSubKey(ProviderKey) != null;
        readonly XLLFunctions sheet = new XLLFunctions();

        public WorksheetFunctionsTests()
        {
            if (!hadProvider)
            {
                RegistryKey p = Registry.ClassesRoot.CreateSubKey(ProviderKey);
                p.CreateSubKey("OLE DB MD Provider").SetValue("", "Stand-in OLAP provider");
                p.CreateSubKey("ProgID").SetValue("", "MSOLAP.2");
            }
            IASource src = new IASource();
            src.Login("MSOLAP.2", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Shop.cube.xml"));
            IASession s = src.Catalog("Shop").Cubes["Sales"].CreateSession();
            IACommand c = new IACommand { Session = s, QueryName = "Bikes", QueryTitle = "Bikes sold" };
            c.MoveDimension("[Product]", IAAxisConstants.AXIS_ROWS, 0, null);
            c.MoveDimension("[Measures]", IAAxisConstants.AXIS_COLUMNS, 0, null);
            c.MoveDimension("[Year]", IAAxisConstants.AXIS_FILTER, 0, null);
            IADimSelection rows = c.Axes[IAAxisConstants.AXIS_ROWS].DimSelections["[Product]"];
            IADimSelection cols = c.Axes[IAAxisConstants.AXIS_COLUMNS].DimSelections["[Measures]"];
            IADimSelection page = c.Axes[IAAxisConstants.AXIS_FILTER].DimSelections["[Year]"];
            rows.isInQuery = cols.isInQuery = page.isInQuery = true;
            rows.AddChildren(s.LookupMember("[Product].[Bikes]"));
            cols.AddMember(s.LookupMember("[Measures].[Amount]"));
            cols.AddMember(s.LookupMember("[Measures].[Units]"));
            page.AddMember(s.LookupMember("[Year].[2024]"));
            IAMemberSet amount = s.CreateMemberSet();
            amount.Add(s.LookupMember("[Measures].[Amount]"));
            c.Axes[IAAxisConstants.AXIS_ROWS].SetSortInfo(IASortTypeConstants.SORTTYPE_DESC, amount);
            c.Axes[IAAxisConstants.AXIS_ROWS].SetFilter1Info(IAFilterTypeConstants.FILTERTYPE_TOPCOUNT, false, 5, 0, amount);
            clsSubReport report = new clsSubReport { name = "Bikes", title = "Bikes sold", Command_Renamed = c };
            Assert.True(report.executeCommand(false));
            Hold(report);
        }

        /// <summary>The report as the Excel add-in holds it once drawn.</summary>
        static void Hold(clsSubReport report)
        {
            IAReporterClass.MainReport = new clsMainReport();
            IAReporterClass.MainReport.Add(report);
        }

        public void Dispose()
        {
            IAReporterClass.MainReport = null;
            if (!hadProvider) Registry.ClassesRoot.DeleteSubKeyTree(ProviderKey);
        }

        [Fact]
        public void CellValuesByPositionAndByMembers()
        {
            // Mountain (200.5) sorts above Road (150) in 2024.
            Assert.Equal(200.5m, sheet.CELLVALUEXY("Bikes", "1", "1"));
            Assert.Equal(2m, sheet.CELLVALUEXY("Bikes", "Road", "Units"));
            Assert.Equal("100", sheet.CELLVALUECUBE("Bikes", "[Product].[Bikes].[Road],[Year].[2023],[Measures].[Amount]", 0));
            // Every year: 100 + 150 + 200.5.
            Assert.Equal(" 450.50", sheet.CELLVALUECUBE("Bikes", "[Product].[Bikes]", 1));
        }

        [Fact]
        public void MemberNamesCodesAndPropertiesOnEachAxis()
        {
            Assert.Equal("Mountain", sheet.ROWMEMBERNAME("Bikes", 1, 1));
            Assert.Equal("[Product].[Bikes].[Road]", sheet.ROWMEMBERCODE("Bikes", 1, 2));
            Assert.Equal("Units", sheet.COLMEMBERNAME("Bikes", 1, 2));
            Assert.Equal("[Measures].[Amount]", sheet.COLMEMBERCODE("Bikes", 1, 1));
            Assert.Equal("Road", sheet.CONCATROWNAME("Bikes", 2));
            Assert.Equal("Road", sheet.MEMBERNAME("Bikes", "[Product].[Bikes].[Road]"));
            Assert.Equal("[Product].[Bikes].[Road]", sheet.QUALIFIEDMEMBERNAME("Bikes", "Road"));
            Assert.Equal("Product", sheet.DIMENSIONNAME("Bikes", "[Product]"));
            Assert.Equal("", sheet.ROWMEMBERFORMULA("Bikes", 1, 1));
            Assert.Equal("", sheet.COLMEMBERPROPERTY("Bikes", 1, 1, "KEY"));
        }

        [Fact]
        public void PageValues()
        {
            Assert.Equal("[Year].[2024]", sheet.PAGEVALUE("Bikes", "Year"));
            Assert.Equal("2024", sheet.PAGEVALUENAME("Bikes", "[Year]"));
        }

        [Fact]
        public void Sizes()
        {
            Assert.Equal("2", sheet.MAXROWS("Bikes"));
            Assert.Equal("2", sheet.MAXCOLS("Bikes"));
            Assert.Equal("1", sheet.MAXROWLEVELS("Bikes"));
            Assert.Equal("1", sheet.MAXCOLLEVELS("Bikes"));
        }

        [Fact]
        public void ReportSettings()
        {
            Assert.Equal("Bikes sold", sheet.REPORTTITLE("Bikes"));
            Assert.Equal(" TOPCOUNT 5 0", sheet.REPFILTERSETTING("Bikes", 1));
            Assert.Equal(" ", sheet.REPFILTERSETTING("Bikes", 2));
            Assert.Equal("DESC Amount", sheet.REPSORTSETTING("Bikes"));
            Assert.Equal("False", sheet.REPEMPTYSETTING("Bikes"));
        }

        [Fact]
        public void QueryErrorAndAQueryThatIsNotOpen()
        {
            Assert.Equal("no rows", sheet.QUERYERROR("Bikes", "no rows"));
            Assert.Equal("", sheet.BLANKROWCELL("Bikes"));
            Assert.Equal("", sheet.BLANKCOLCELL("Bikes"));
            Assert.Equal("Query 'Cars' is not open", sheet.QUERYERROR("Cars", "no rows"));
            Assert.Equal("Query 'Cars' is not open", sheet.BLANKCOLCELL("Cars"));
            Assert.Equal("Query 'Cars' is not open", sheet.CELLVALUEXY("Cars", "1", "1"));
            Assert.Equal("0", sheet.MAXROWS("Cars"));
        }
    }
}
