// Stand-in for Excel's object model (Microsoft.Office.Interop.Excel): a block of cells of one worksheet,
// read and written by value or formula. See Application.cs.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Excel
{
    public class Range
    {
        internal enum Kind { Cells, Columns }
        internal readonly int fRow1, fColumn1, fRow2, fColumn2;
        private readonly Kind fKind;
        internal Range fActiveCell;

        internal Range(Worksheet aSheet, int aRow1, int aColumn1, int aRow2, int aColumn2, Kind aKind = Kind.Cells)
        {
            Worksheet = aSheet;
            fRow1 = aRow1; fColumn1 = aColumn1; fRow2 = aRow2; fColumn2 = aColumn2;
            fKind = aKind;
        }

        public Worksheet Worksheet { get; }
        public Application Application { get { return Worksheet.Application; } }
        public int Row { get { return fRow1; } }
        public int Column { get { return fColumn1; } }
        public Range Cells { get { return new Range(Worksheet, fRow1, fColumn1, fRow2, fColumn2); } }
        public int Count { get { return (int)Math.Min(int.MaxValue, (long)(fRow2 - fRow1 + 1) * (fColumn2 - fColumn1 + 1)); } }
        public Hyperlinks Hyperlinks { get { return new Hyperlinks(); } }

        /// <summary>A cell by row and column, counted from 1 at this range's top left corner.</summary>
        public Range this[object RowIndex, object ColumnIndex]
        {
            get
            {
                int lRow = fRow1 + Convert.ToInt32(RowIndex) - 1, lColumn = fColumn1 + Convert.ToInt32(ColumnIndex) - 1;
                return new Range(Worksheet, lRow, lColumn, lRow, lColumn);
            }
        }

        /// <summary>The n-th column of Columns, or cell of a block (row by row).</summary>
        public Range this[object Index]
        {
            get
            {
                int lIndex = Convert.ToInt32(Index) - 1;
                if (fKind == Kind.Columns) return new Range(Worksheet, 1, fColumn1 + lIndex, Worksheet.MaxRows, fColumn1 + lIndex, fKind);
                int lWidth = fColumn2 - fColumn1 + 1;
                return this[lIndex / lWidth + 1, lIndex % lWidth + 1];
            }
        }

        /// <summary>The value (a formula's result); a block gives and takes a 2-D array counted from 1.</summary>
        public object Value
        {
            get { return Read(c => c == null ? null : c.Formula != null ? Formula_Evaluator.Evaluate(Worksheet, c.Formula) : c.Value); }
            set { Write(value, false); }
        }

        /// <summary>The formula, or the constant as text ("" for an empty cell).</summary>
        public object Formula
        {
            get { return Read(c => c == null ? "" : c.Formula ?? Convert.ToString(c.Value, CultureInfo.InvariantCulture)); }
            set { Write(value, true); }
        }

        /// <summary>The value as the cell shows it: a number in the cell's number format.</summary>
        public string Text
        {
            get
            {
                object lValue = this[1, 1].Value;
                string lFormat = (string)this[1, 1].NumberFormat;
                if (lValue is double && lFormat != "General") return ((double)lValue).ToString(lFormat, CultureInfo.CurrentCulture);
                return Convert.ToString(lValue, CultureInfo.CurrentCulture) ?? "";
            }
        }

        /// <summary>The number format of the first cell ("General" when none is set); set, of every cell. Writing a value clears it.</summary>
        public object NumberFormat
        {
            get { Cell lCell; return Worksheet.fCells.TryGetValue((fRow1, fColumn1), out lCell) && lCell.NumberFormat != null ? lCell.NumberFormat : "General"; }
            set
            {
                for (int r = fRow1; r <= fRow2; r++)
                    for (int c = fColumn1; c <= fColumn2; c++)
                    {
                        Cell lCell;
                        if (!Worksheet.fCells.TryGetValue((r, c), out lCell)) Worksheet.fCells[(r, c)] = lCell = new Cell();
                        lCell.NumberFormat = Convert.ToString(value, CultureInfo.InvariantCulture);
                    }
            }
        }

        /// <summary>The fill of the cells (Color, an OLE colour, kept with each cell as NumberFormat is).</summary>
        public Interior Interior { get { return new Interior(this); } }

        public void Select()
        {
            Worksheet.Activate();
            fActiveCell = this[1, 1];
            Application.fSelection = this;
        }

        public void Activate() { this[1, 1].Select(); }

        /// <summary>Deletes whole columns (the cells to their right move left), or clears a block.</summary>
        public void Delete([Optional] object Shift)
        {
            Dictionary<(int Row, int Column), Cell> lCells = Worksheet.fCells;
            foreach ((int Row, int Column) lKey in lCells.Keys.OrderBy(k => k.Column).ToList())
            {
                Cell lCell = lCells[lKey];
                if (lKey.Column >= fColumn1 && lKey.Column <= fColumn2 && lKey.Row >= fRow1 && lKey.Row <= fRow2) lCells.Remove(lKey);
                else if (fKind == Kind.Columns && lKey.Column > fColumn2) { lCells.Remove(lKey); lCells[(lKey.Row, lKey.Column - (fColumn2 - fColumn1 + 1))] = lCell; }
            }
        }

        private object Read(Func<Cell, object> aRead)
        {
            Cell lCell;
            if (fRow1 == fRow2 && fColumn1 == fColumn2) return aRead(Worksheet.fCells.TryGetValue((fRow1, fColumn1), out lCell) ? lCell : null);
            Array lArray = Array.CreateInstance(typeof(object), new[] { fRow2 - fRow1 + 1, fColumn2 - fColumn1 + 1 }, new[] { 1, 1 });
            for (int r = fRow1; r <= fRow2; r++)
                for (int c = fColumn1; c <= fColumn2; c++)
                    lArray.SetValue(aRead(Worksheet.fCells.TryGetValue((r, c), out lCell) ? lCell : null), r - fRow1 + 1, c - fColumn1 + 1);
            return lArray;
        }

        /// <summary>
        /// Writes one value into every cell of the range, or an array cell by cell. Text starting with '='
        /// is a formula; through Value, text that reads as a number is stored as the number.
        /// </summary>
        private void Write(object aValue, bool aAsFormula)
        {
            Array lArray = aValue as Array;
            for (int r = fRow1; r <= fRow2; r++)
                for (int c = fColumn1; c <= fColumn2; c++)
                {
                    object lValue = lArray == null ? aValue : lArray.GetValue(lArray.GetLowerBound(0) + r - fRow1, lArray.GetLowerBound(1) + c - fColumn1);
                    string lText = lValue as string;
                    double lNumber;
                    if (lValue == null || "".Equals(lValue)) Worksheet.fCells.Remove((r, c));
                    else if (lText != null && lText.StartsWith("=")) Worksheet.fCells[(r, c)] = new Cell { Formula = lText };
                    else if (lText != null && double.TryParse(lText, NumberStyles.Float, aAsFormula ? CultureInfo.InvariantCulture : CultureInfo.CurrentCulture, out lNumber))
                        Worksheet.fCells[(r, c)] = new Cell { Value = lNumber };
                    else Worksheet.fCells[(r, c)] = new Cell { Value = lValue is int || lValue is decimal || lValue is float ? Convert.ToDouble(lValue) : lValue };
                }
            Worksheet.Parent.Saved = false;
            Application.OnSheetChange(this);
        }
    }

    public class Interior
    {
        private readonly Range fRange;
        internal Interior(Range aRange) { fRange = aRange; }

        /// <summary>The first cell's fill colour (white, 16777215, when none is set); set, of every cell.</summary>
        public object Color
        {
            get { Cell lCell; return fRange.Worksheet.fCells.TryGetValue((fRange.fRow1, fRange.fColumn1), out lCell) && lCell.Color != null ? lCell.Color : 16777215.0; }
            set
            {
                for (int r = fRange.fRow1; r <= fRange.fRow2; r++)
                    for (int c = fRange.fColumn1; c <= fRange.fColumn2; c++)
                    {
                        Cell lCell;
                        if (!fRange.Worksheet.fCells.TryGetValue((r, c), out lCell)) fRange.Worksheet.fCells[(r, c)] = lCell = new Cell();
                        lCell.Color = Convert.ToDouble(value, CultureInfo.InvariantCulture);
                    }
            }
        }
    }

    public class Hyperlinks
    {
        /// <summary>Stand-in cells carry no hyperlinks, so there is none to remove.</summary>
        public void Delete() { }
    }
}
