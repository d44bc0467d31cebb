// Stand-in for Excel's object model (Microsoft.Office.Interop.Excel). Excel is a host program and is not
// rebuilt: this is a plain in-memory spreadsheet application for the Excel add-ins (022, 006, 053 through
// 022's AddIns) and the host program stubs/ExcelHost. Workbooks hold sheets of cells with values and
// formulas; a formula calls the functions of the installed automation add-ins. Only the members the
// add-ins and the host call.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Excel
{
    public enum XlMousePointer { xlWait = 2, xlDefault = -4143 }
    public enum XlRunAutoMacro { xlAutoOpen = 1 }
    public enum XlBuiltInDialog { xlDialogApplyStyle = 212 }

    public delegate void AppEvents_SheetChangeEventHandler(object Sh, Range Target);

    public class Application
    {
        internal Range fSelection;

        /// <summary>Cells of a sheet were changed (typed, or written by code), while EnableEvents is on.</summary>
        public event AppEvents_SheetChangeEventHandler SheetChange;

        internal void OnSheetChange(Range aTarget)
        {
            if (EnableEvents && SheetChange != null) SheetChange(aTarget.Worksheet, aTarget);
        }

        /// <summary>A running Excel of the given version ("11.0" is 2003 with menus, "12.0" and up have the ribbon).</summary>
        public Application(string aVersion)
        {
            Version = aVersion;
            Workbooks = new Workbooks(this);
            AddIns = new AddIns(this);
            CommandBars.Add("Worksheet Menu Bar");
            CommandBars.Add("Cell");
        }

        public string Version { get; }
        public bool Visible { get; set; } = true;
        public bool EnableEvents { get; set; } = true;
        public bool ScreenUpdating { get; set; } = true;
        public XlMousePointer Cursor { get; set; } = XlMousePointer.xlDefault;
        public string DefaultFilePath { get; set; } = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments);
        public CommandBars CommandBars { get; } = new CommandBars();
        public Workbooks Workbooks { get; }
        public AddIns AddIns { get; }
        public Dialogs Dialogs { get; } = new Dialogs();

        public Workbook ActiveWorkbook { get { return Workbooks.fActive; } }
        public object ActiveSheet { get { return ActiveWorkbook?.fActiveSheet; } }
        public Sheets Sheets { get { return ActiveWorkbook?.Sheets; } }
        public Range Cells { get { return ActiveWorkbook?.fActiveSheet.Cells; } }
        public object Selection { get { return fSelection != null && fSelection.Worksheet == ActiveSheet ? fSelection : ActiveCell; } }
        public Range ActiveCell
        {
            get
            {
                Worksheet lSheet = ActiveWorkbook?.fActiveSheet;
                if (lSheet == null) return null;
                return fSelection != null && fSelection.Worksheet == lSheet ? fSelection.fActiveCell : lSheet.Cells[1, 1];
            }
        }

        /// <summary>
        /// Runs a macro. Stand-in workbooks hold no macros, so a name in a workbook ('Book1'!Macro) is never
        /// found; a plain name runs the function of that name in an installed automation add-in.
        /// </summary>
        public object Run(object Macro, params object[] Args)
        {
            string lName = Convert.ToString(Macro);
            if (lName.Contains("!")) throw new COMException("Cannot run the macro '" + lName + "'. The macro may not be available in this workbook.");
            object lResult;
            if (!CallAddInFunction(lName, Args, out lResult)) throw new COMException("Cannot run the macro '" + lName + "'.");
            return lResult;
        }

        /// <summary>Keystrokes go to the active window; the stand-in has no cell editor to receive them.</summary>
        public void SendKeys(object Keys, [Optional] object Wait) { }

        /// <summary>Calls the function aName of the first installed automation add-in that has one taking these arguments.</summary>
        internal bool CallAddInFunction(string aName, object[] aArgs, out object aResult)
        {
            aResult = null;
            foreach (AddIn lAddIn in AddIns)
            {
                if (lAddIn.fObject == null) continue;
                foreach (MethodInfo lMethod in lAddIn.fObject.GetType().GetMethods(BindingFlags.Public | BindingFlags.Instance))
                {
                    ParameterInfo[] lParams = lMethod.GetParameters();
                    if (!string.Equals(lMethod.Name, aName, StringComparison.OrdinalIgnoreCase) || lParams.Length != aArgs.Length) continue;
                    object[] lArgs = new object[aArgs.Length];
                    for (int i = 0; i < aArgs.Length; i++)
                        lArgs[i] = lParams[i].ParameterType == typeof(object) ? aArgs[i]
                            : Convert.ChangeType(aArgs[i] ?? "", lParams[i].ParameterType, System.Globalization.CultureInfo.InvariantCulture);
                    aResult = lMethod.Invoke(lAddIn.fObject, lArgs);
                    return true;
                }
            }
            return false;
        }
    }

    public class Workbooks : IEnumerable
    {
        private readonly Application fApplication;
        internal readonly List<Workbook> fList = new List<Workbook>();
        internal Workbook fActive;
        private int fNewCount;

        internal Workbooks(Application aApplication) { fApplication = aApplication; }

        public int Count { get { return fList.Count; } }
        public Workbook this[object Index]
        {
            get { return Index is string ? fList.Find(w => string.Equals(w.Name, (string)Index, StringComparison.OrdinalIgnoreCase)) : fList[Convert.ToInt32(Index) - 1]; }
        }

        /// <summary>A new workbook (Book1, Book2, ...) with one sheet, made active.</summary>
        public Workbook Add([Optional] object Template)
        {
            Workbook lBook = new Workbook(fApplication, "Book" + ++fNewCount, "");
            lBook.Sheets.Add();
            return Adopt(lBook);
        }

        /// <summary>Opens a workbook file that SaveAs wrote; one already open is made active again.</summary>
        public Workbook Open(string Filename, [Optional] object UpdateLinks, [Optional] object ReadOnly)
        {
            string lPath = System.IO.Path.GetFullPath(Filename);
            Workbook lOpen = fList.Find(w => w.FullName == lPath);
            if (lOpen != null) { lOpen.Activate(); return lOpen; }
            if (!File.Exists(lPath)) throw new COMException("'" + Filename + "' could not be found.");
            Workbook lBook = new Workbook(fApplication, System.IO.Path.GetFileName(lPath), System.IO.Path.GetDirectoryName(lPath));
            WorkbookFile.Load(lBook, lPath);
            lBook.Saved = true;
            return Adopt(lBook);
        }

        private Workbook Adopt(Workbook aBook)
        {
            fList.Add(aBook);
            fActive = aBook;
            return aBook;
        }

        public IEnumerator GetEnumerator() { return new List<Workbook>(fList).GetEnumerator(); }
    }

    /// <summary>Excel's list of add-ins: XLL or workbook files, and automation add-ins named by their ProgId.</summary>
    public class AddIns : IEnumerable
    {
        private readonly Application fApplication;
        private readonly List<AddIn> fList = new List<AddIn>();

        internal AddIns(Application aApplication) { fApplication = aApplication; }

        public int Count { get { return fList.Count; } }
        public AddIn this[object Index]
        {
            get { return Index is string ? fList.Find(a => string.Equals(a.Name, (string)Index, StringComparison.OrdinalIgnoreCase)) : fList[Convert.ToInt32(Index) - 1]; }
        }

        public AddIn Add(string Filename, [Optional] object CopyFile)
        {
            AddIn lAddIn = this[Filename] ?? fList.Find(a => a.FullName == Filename);
            if (lAddIn == null) { lAddIn = new AddIn(Filename); fList.Add(lAddIn); }
            return lAddIn;
        }

        public IEnumerator GetEnumerator() { return new List<AddIn>(fList).GetEnumerator(); }
    }

    public class AddIn
    {
        /// <summary>The automation add-in object while it is installed; formulas call its functions.</summary>
        internal object fObject;
        private bool fInstalled;

        internal AddIn(string aFilename)
        {
            FullName = aFilename;
            bool lIsFile = aFilename.IndexOfAny(new[] { '\\', '/' }) >= 0 || System.Array.IndexOf(new[] { ".xll", ".xla", ".xlam" }, System.IO.Path.GetExtension(aFilename).ToLowerInvariant()) >= 0;
            Name = lIsFile ? System.IO.Path.GetFileName(aFilename.Replace('\\', '/')) : aFilename;
            Title = lIsFile ? System.IO.Path.GetFileNameWithoutExtension(Name) : aFilename;
            IsAutomation = !lIsFile;
        }

        public string Name { get; }
        public string Title { get; }
        public string FullName { get; }
        internal bool IsAutomation { get; }

        /// <summary>
        /// Installing an automation add-in creates it by its ProgId; uninstalling drops it. A file add-in
        /// (XLL, add-in workbook) is only marked, as the stand-in cannot run native or macro code.
        /// </summary>
        public bool Installed
        {
            get { return fInstalled; }
            set
            {
                if (value && fObject == null && IsAutomation) fObject = Microsoft.VisualBasic.Interaction.CreateObject(FullName);
                if (!value) fObject = null;
                fInstalled = value;
            }
        }
    }

    public class Dialogs
    {
        public Dialog this[XlBuiltInDialog Index] { get { return new Dialog(); } }
    }

    public class Dialog
    {
        /// <summary>Excel's built-in dialogs are not part of the stand-in: Show answers as a user who cancels (False).</summary>
        public bool Show(params object[] Args) { return false; }
    }
}
