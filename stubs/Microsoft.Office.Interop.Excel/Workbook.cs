// Stand-in for Excel's object model (Microsoft.Office.Interop.Excel): workbooks and worksheets kept in
// memory, saved to and opened from a plain XML file of their cells; an .xls file (as a report server
// renders it) is opened through ExcelDataReader. Chart sheets keep their series only. See Application.cs.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Xml.Linq;

namespace Microsoft.Office.Interop.Excel
{
    public class Workbook
    {
        internal Worksheet fActiveSheet;

        internal Workbook(Application aApplication, string aName, string aPath)
        {
            Application = aApplication;
            Name = aName;
            Path = aPath;
            Sheets = new Sheets(this);
        }

        public Application Application { get; }
        public string Name { get; private set; }
        public string Path { get; private set; }
        public string FullName { get { return Path == "" ? Name : System.IO.Path.Combine(Path, Name); } }
        public bool IsAddin { get { return false; } }
        public bool Saved { get; set; } = true;
        public Sheets Sheets { get; }
        public Sheets Worksheets { get { return Sheets; } }
        public Charts Charts { get; } = new Charts();

        public void Activate() { Application.Workbooks.fActive = this; }

        /// <summary>Stand-in workbooks hold no macros, so there is no Auto_Open to run.</summary>
        public void RunAutoMacros(XlRunAutoMacro Which) { }

        public void SaveAs(object Filename)
        {
            string lPath = System.IO.Path.GetFullPath(Convert.ToString(Filename));
            WorkbookFile.Save(this, lPath);
            Name = System.IO.Path.GetFileName(lPath);
            Path = System.IO.Path.GetDirectoryName(lPath);
            Saved = true;
        }

        /// <summary>Saves the workbook to its own file (one SaveAs or Open gave it).</summary>
        public void Save() { SaveAs(FullName); }

        public void SaveCopyAs(object Filename) { WorkbookFile.Save(this, System.IO.Path.GetFullPath(Convert.ToString(Filename))); }

        public void Close([Optional] object SaveChanges)
        {
            Workbooks lBooks = Application.Workbooks;
            if (SaveChanges is bool && (bool)SaveChanges && Path != "") SaveAs(FullName);
            lBooks.fList.Remove(this);
            if (lBooks.fActive == this) lBooks.fActive = lBooks.fList.LastOrDefault();
        }
    }

    public class Sheets : IEnumerable
    {
        private readonly Workbook fWorkbook;
        internal readonly List<Worksheet> fList = new List<Worksheet>();

        internal Sheets(Workbook aWorkbook) { fWorkbook = aWorkbook; }

        public int Count { get { return fList.Count; } }
        /// <summary>A sheet by position (from 1) or by name.</summary>
        public object this[object Index]
        {
            get
            {
                if (!(Index is string)) return fList[Convert.ToInt32(Index) - 1];
                Worksheet lSheet = fList.Find(s => string.Equals(s.Name, (string)Index, StringComparison.OrdinalIgnoreCase));
                if (lSheet == null) throw new COMException("Subscript out of range: no sheet named " + Index + ".");
                return lSheet;
            }
        }

        /// <summary>A new sheet (Sheet1, Sheet2, ...) after the last one, made active.</summary>
        public object Add([Optional] object Before, [Optional] object After, [Optional] object Count, [Optional] object Type)
        {
            int lNumber = fList.Count + 1;
            while (fList.Exists(s => s.Name == "Sheet" + lNumber)) lNumber++;
            Worksheet lSheet = new Worksheet(fWorkbook, "Sheet" + lNumber);
            fList.Add(lSheet);
            lSheet.Activate();
            return lSheet;
        }

        public IEnumerator GetEnumerator() { return new List<Worksheet>(fList).GetEnumerator(); }
    }

    /// <summary>The chart sheets of a workbook (kept apart from its worksheets).</summary>
    public class Charts : IEnumerable
    {
        private readonly List<Chart> fList = new List<Chart>();

        public int Count { get { return fList.Count; } }
        public Chart this[object Index] { get { return Index is string ? fList.Find(c => c.Name == (string)Index) : fList[Convert.ToInt32(Index) - 1]; } }

        /// <summary>A new chart sheet (Chart1, Chart2, ...) with no data yet.</summary>
        public Chart Add([Optional] object Before, [Optional] object After, [Optional] object Count)
        {
            Chart lChart = new Chart { Name = "Chart" + (fList.Count + 1) };
            fList.Add(lChart);
            return lChart;
        }

        public IEnumerator GetEnumerator() { return new List<Chart>(fList).GetEnumerator(); }
    }

    /// <summary>
    /// A chart: nothing is drawn; its series are taken from the source block as Excel does when the
    /// block's top left cell is empty: one series a column, named by the first row, over the
    /// categories of the first column.
    /// </summary>
    public class Chart
    {
        private readonly List<Series> fSeries = new List<Series>();

        public string Name { get; set; }

        public void SetSourceData(Range Source, [Optional] object PlotBy)
        {
            fSeries.Clear();
            object[] lCategories = Enumerable.Range(Source.fRow1 + 1, Source.fRow2 - Source.fRow1).Select(r => Source.Worksheet.Cells[r, Source.fColumn1].Value).ToArray();
            for (int c = Source.fColumn1 + 1; c <= Source.fColumn2; c++)
                fSeries.Add(new Series
                {
                    Name = Convert.ToString(Source.Worksheet.Cells[Source.fRow1, c].Value, CultureInfo.CurrentCulture),
                    XValues = lCategories,
                    Values = Enumerable.Range(Source.fRow1 + 1, Source.fRow2 - Source.fRow1).Select(r => Source.Worksheet.Cells[r, c].Value).ToArray()
                });
        }

        public Series SeriesCollection(object Index) { return fSeries[Convert.ToInt32(Index) - 1]; }
    }

    public class Series
    {
        public string Name { get; set; }
        public object Values { get; set; }
        public object XValues { get; set; }
    }

    public class Worksheet
    {
        internal const int MaxRows = 1048576, MaxColumns = 16384;
        internal readonly Dictionary<(int Row, int Column), Cell> fCells = new Dictionary<(int, int), Cell>();

        internal Worksheet(Workbook aWorkbook, string aName) { Parent = aWorkbook; Name = aName; }

        public Workbook Parent { get; private set; }
        public Application Application { get { return Parent.Application; } }
        public string Name { get; set; }
        public Range Cells { get { return new Range(this, 1, 1, MaxRows, MaxColumns); } }
        public Range Columns { get { return new Range(this, 1, 1, MaxRows, MaxColumns, Microsoft.Office.Interop.Excel.Range.Kind.Columns); } }

        /// <summary>The cells at an address ("B2", "$A$1:C3"), or from one corner cell to another.</summary>
        public Range Range(object Cell1, [Optional] object Cell2)
        {
            Range lFirst = Cell1 as Range ?? Address(Convert.ToString(Cell1));
            Range lLast = Cell2 == null || Cell2 is Missing ? lFirst : Cell2 as Range ?? Address(Convert.ToString(Cell2));
            return new Range(this, lFirst.Row, lFirst.Column, lLast.fRow2, lLast.fColumn2);
        }

        private Range Address(string aAddress)
        {
            Match lMatch = Regex.Match(aAddress.ToUpperInvariant(), @"^\$?([A-Z]{1,3})\$?(\d+)(?::\$?([A-Z]{1,3})\$?(\d+))?$");
            if (!lMatch.Success) throw new COMException("'" + aAddress + "' is not a cell address.");
            int lColumn1 = ColumnNumber(lMatch.Groups[1].Value), lRow1 = int.Parse(lMatch.Groups[2].Value);
            return lMatch.Groups[3].Success ? new Range(this, lRow1, lColumn1, int.Parse(lMatch.Groups[4].Value), ColumnNumber(lMatch.Groups[3].Value))
                : new Range(this, lRow1, lColumn1, lRow1, lColumn1);
        }

        internal static int ColumnNumber(string aLetters)
        {
            int lColumn = 0;
            foreach (char lLetter in aLetters.ToUpperInvariant()) lColumn = lColumn * 26 + lLetter - 'A' + 1;
            return lColumn;
        }

        /// <summary>The cells from A1's corner of the filled area to its far corner.</summary>
        public Range UsedRange
        {
            get
            {
                if (fCells.Count == 0) return Cells[1, 1];
                return new Range(this, fCells.Keys.Min(k => k.Row), fCells.Keys.Min(k => k.Column), fCells.Keys.Max(k => k.Row), fCells.Keys.Max(k => k.Column));
            }
        }

        public void Activate()
        {
            Parent.fActiveSheet = this;
            Parent.Activate();
        }

        /// <summary>Moves the sheet before or after a sheet of this or another workbook.</summary>
        public void Move([Optional] object Before, [Optional] object After)
        {
            Worksheet lTarget = (Before as Worksheet) ?? (After as Worksheet);
            if (lTarget == null) throw new COMException("Move needs a sheet to go before or after.");
            Parent.Sheets.fList.Remove(this);
            if (Parent.fActiveSheet == this) Parent.fActiveSheet = Parent.Sheets.fList.FirstOrDefault();
            Parent = lTarget.Parent;
            List<Worksheet> lList = Parent.Sheets.fList;
            lList.Insert(lList.IndexOf(lTarget) + (Before is Worksheet ? 0 : 1), this);
            // A name the workbook has already gets " (2)", " (3)", ... as in Excel.
            string lName = Name;
            for (int n = 2; lList.Exists(s => s != this && string.Equals(s.Name, Name, StringComparison.OrdinalIgnoreCase)); n++) Name = lName + " (" + n + ")";
            Activate();
        }
    }

    /// <summary>What one cell holds: a constant value, or a formula (text starting with '=').</summary>
    internal class Cell
    {
        public object Value;
        public string Formula;
        public string NumberFormat;
        public object Color;
    }

    /// <summary>The workbook file of the stand-in: an XML list of each sheet's filled cells; an .xls file is read too.</summary>
    internal static class WorkbookFile
    {
        public static void Save(Workbook aBook, string aPath)
        {
            XElement lRoot = new XElement("workbook");
            foreach (Worksheet lSheet in aBook.Sheets)
            {
                XElement lSheetElement = new XElement("sheet", new XAttribute("name", lSheet.Name));
                foreach (KeyValuePair<(int Row, int Column), Cell> lCell in lSheet.fCells.OrderBy(c => c.Key.Row).ThenBy(c => c.Key.Column))
                {
                    XElement lCellElement = new XElement("cell", new XAttribute("row", lCell.Key.Row), new XAttribute("column", lCell.Key.Column));
                    if (lCell.Value.Formula != null) lCellElement.Add(new XAttribute("formula", lCell.Value.Formula));
                    else if (lCell.Value.Value is double) lCellElement.Add(new XAttribute("number", ((double)lCell.Value.Value).ToString("R", CultureInfo.InvariantCulture)));
                    else if (lCell.Value.Value is bool) lCellElement.Add(new XAttribute("boolean", lCell.Value.Value));
                    else lCellElement.Add(new XAttribute("text", Convert.ToString(lCell.Value.Value, CultureInfo.InvariantCulture)));
                    lSheetElement.Add(lCellElement);
                }
                lRoot.Add(lSheetElement);
            }
            lRoot.Save(aPath);
        }

        public static void Load(Workbook aBook, string aPath)
        {
            byte[] lHead = new byte[4];
            using (FileStream lFile = File.OpenRead(aPath)) lFile.Read(lHead, 0, 4);
            if (lHead[0] == 0xD0 && lHead[1] == 0xCF && lHead[2] == 0x11 && lHead[3] == 0xE0) { LoadBiff(aBook, aPath); return; }
            XElement lRoot;
            try { lRoot = XElement.Load(aPath); }
            catch (Exception ex) { throw new COMException("'" + aPath + "' is not a workbook file: " + ex.Message); }
            foreach (XElement lSheetElement in lRoot.Elements("sheet"))
            {
                Worksheet lSheet = (Worksheet)aBook.Sheets.Add();
                lSheet.Name = (string)lSheetElement.Attribute("name");
                foreach (XElement lCellElement in lSheetElement.Elements("cell"))
                {
                    Cell lCell = new Cell { Formula = (string)lCellElement.Attribute("formula") };
                    if (lCellElement.Attribute("number") != null) lCell.Value = double.Parse((string)lCellElement.Attribute("number"), CultureInfo.InvariantCulture);
                    else if (lCellElement.Attribute("boolean") != null) lCell.Value = (bool)lCellElement.Attribute("boolean");
                    else lCell.Value = (string)lCellElement.Attribute("text");
                    lSheet.fCells[((int)lCellElement.Attribute("row"), (int)lCellElement.Attribute("column"))] = lCell;
                }
            }
            if (aBook.Sheets.Count == 0) aBook.Sheets.Add();
            ((Worksheet)aBook.Sheets[1]).Activate();
        }

        /// <summary>An Excel 97-2003 workbook (an OLE2 file), such as a report server renders: each sheet's values.</summary>
        private static void LoadBiff(Workbook aBook, string aPath)
        {
            using (FileStream lFile = File.OpenRead(aPath))
            using (ExcelDataReader.IExcelDataReader lReader = ExcelDataReader.ExcelReaderFactory.CreateBinaryReader(lFile))
                do
                {
                    Worksheet lSheet = (Worksheet)aBook.Sheets.Add();
                    lSheet.Name = lReader.Name;
                    for (int lRow = 1; lReader.Read(); lRow++)
                        for (int c = 0; c < lReader.FieldCount; c++)
                            if (lReader.GetValue(c) != null) lSheet.fCells[(lRow, c + 1)] = new Cell { Value = lReader.GetValue(c) is double ? lReader.GetValue(c) : Convert.ToString(lReader.GetValue(c), CultureInfo.InvariantCulture) };
                } while (lReader.NextResult());
            if (aBook.Sheets.Count == 0) aBook.Sheets.Add();
            ((Worksheet)aBook.Sheets[1]).Activate();
        }
    }
}
