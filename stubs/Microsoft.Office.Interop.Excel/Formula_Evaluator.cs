// Stand-in for Excel's calculation (Microsoft.Office.Interop.Excel): works out a cell formula of numbers,
// "text", cell references (A1, $B$2, Sheet2!C3), & + - * / and brackets, and calls of worksheet functions,
// which are the functions of the installed automation add-ins. An error gives Excel's error text
// (#NAME?, #VALUE!, #REF!). See Application.cs.
using System;
using System.Globalization;
using System.Reflection;
using System.Text.RegularExpressions;

namespace Microsoft.Office.Interop.Excel
{
    internal class Formula_Evaluator
    {
        private class FormulaError : Exception { public FormulaError(string aCode) : base(aCode) { } }

        [ThreadStatic] private static int fDepth;
        private readonly Worksheet fSheet;
        private readonly string fText;
        private int fPos;

        private Formula_Evaluator(Worksheet aSheet, string aText) { fSheet = aSheet; fText = aText; }

        public static object Evaluate(Worksheet aSheet, string aFormula)
        {
            if (fDepth > 64) return "#REF!";
            fDepth++;
            try
            {
                Formula_Evaluator lEvaluator = new Formula_Evaluator(aSheet, aFormula.Substring(1));
                object lResult = lEvaluator.Concat();
                lEvaluator.Skip();
                if (lEvaluator.fPos < lEvaluator.fText.Length) throw new FormulaError("#NAME?");
                return lResult;
            }
            catch (FormulaError ex) { return ex.Message; }
            finally { fDepth--; }
        }

        private void Skip() { while (fPos < fText.Length && fText[fPos] == ' ') fPos++; }

        private bool Take(char aChar)
        {
            Skip();
            if (fPos >= fText.Length || fText[fPos] != aChar) return false;
            fPos++;
            return true;
        }

        private object Concat()
        {
            object lValue = Sum();
            while (Take('&')) lValue = Convert.ToString(lValue, CultureInfo.CurrentCulture) + Convert.ToString(Sum(), CultureInfo.CurrentCulture);
            return lValue;
        }

        private object Sum()
        {
            object lValue = Product();
            while (true)
            {
                if (Take('+')) lValue = Number(lValue) + Number(Product());
                else if (Take('-')) lValue = Number(lValue) - Number(Product());
                else return lValue;
            }
        }

        private object Product()
        {
            object lValue = Unary();
            while (true)
            {
                if (Take('*')) lValue = Number(lValue) * Number(Unary());
                else if (Take('/'))
                {
                    double lDivisor = Number(Unary());
                    if (lDivisor == 0) throw new FormulaError("#DIV/0!");
                    lValue = Number(lValue) / lDivisor;
                }
                else return lValue;
            }
        }

        private object Unary()
        {
            if (Take('-')) return -Number(Unary());
            if (Take('('))
            {
                object lValue = Concat();
                if (!Take(')')) throw new FormulaError("#NAME?");
                return lValue;
            }
            Skip();
            Match lMatch;
            if ((lMatch = Next("\"((?:[^\"]|\"\")*)\"")).Success) return lMatch.Groups[1].Value.Replace("\"\"", "\"");
            if ((lMatch = Next(@"\d+(\.\d+)?([eE][+-]?\d+)?")).Success) return double.Parse(lMatch.Value, CultureInfo.InvariantCulture);
            if ((lMatch = Next(@"(?:'([^']+)'|([A-Za-z_][\w.]*))!\$?([A-Za-z]{1,3})\$?(\d+)")).Success)
                return CellValue(lMatch.Groups[1].Success ? lMatch.Groups[1].Value : lMatch.Groups[2].Value, lMatch.Groups[3].Value, lMatch.Groups[4].Value);
            if ((lMatch = Next(@"([A-Za-z_][\w.]*)\s*\(")).Success) return Call(lMatch.Groups[1].Value);
            if ((lMatch = Next(@"\$?([A-Za-z]{1,3})\$?(\d+)(?![\w(])")).Success) return CellValue(null, lMatch.Groups[1].Value, lMatch.Groups[2].Value);
            if ((lMatch = Next(@"(?i:TRUE|FALSE)(?!\w)")).Success) return bool.Parse(lMatch.Value);
            throw new FormulaError("#NAME?");
        }

        private Match Next(string aPattern)
        {
            Match lMatch = new Regex(@"\G" + aPattern).Match(fText, fPos);
            if (lMatch.Success) fPos += lMatch.Length;
            return lMatch;
        }

        private object CellValue(string aSheetName, string aColumn, string aRow)
        {
            Worksheet lSheet = fSheet;
            if (aSheetName != null)
            {
                lSheet = fSheet.Parent.Sheets.fList.Find(s => string.Equals(s.Name, aSheetName, StringComparison.OrdinalIgnoreCase));
                if (lSheet == null) throw new FormulaError("#REF!");
            }
            return lSheet.Cells[int.Parse(aRow), Worksheet.ColumnNumber(aColumn)].Value;
        }

        /// <summary>A function call: the arguments up to ')', then the add-in function of that name (the last part of a dotted name).</summary>
        private object Call(string aName)
        {
            System.Collections.Generic.List<object> lArgs = new System.Collections.Generic.List<object>();
            if (!Take(')'))
            {
                do lArgs.Add(Concat()); while (Take(','));
                if (!Take(')')) throw new FormulaError("#NAME?");
            }
            object lResult;
            try
            {
                if (!fSheet.Application.CallAddInFunction(aName.Substring(aName.LastIndexOf('.') + 1), lArgs.ToArray(), out lResult)) throw new FormulaError("#NAME?");
            }
            catch (TargetInvocationException) { throw new FormulaError("#VALUE!"); }
            catch (FormatException) { throw new FormulaError("#VALUE!"); }
            catch (InvalidCastException) { throw new FormulaError("#VALUE!"); }
            // Excel keeps every number a function gives back as a double.
            return lResult is decimal || lResult is int || lResult is float ? Convert.ToDouble(lResult) : lResult;
        }

        private static double Number(object aValue)
        {
            if (aValue == null) return 0;
            if (aValue is bool) return (bool)aValue ? 1 : 0;
            double lNumber;
            if (aValue is string && !double.TryParse((string)aValue, NumberStyles.Float, CultureInfo.CurrentCulture, out lNumber)) throw new FormulaError("#VALUE!");
            return Convert.ToDouble(aValue, CultureInfo.CurrentCulture);
        }
    }
}
