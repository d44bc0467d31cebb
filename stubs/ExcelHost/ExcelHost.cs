// Stand-in host program for Excel: does Excel's part for the Excel add-ins (022, 006, and 053 through
// 022's AddIns) and no more. It starts the stand-in Excel application (stubs/Microsoft.Office.Interop.Excel)
// with one new workbook, loads the add-in assemblies named on the command line, creates each COM add-in
// (a [ProgId] class that implements IDTExtensibility2, served by the NuGet package Microsoft.VisualStudio.Interop)
// by its ProgId as Excel does, connects it, loads its ribbon, and then takes a user's commands, one a line,
// from standard input:
//   bars | menu Bar>Caption>... | combo Bar>...>Caption=text     command bars, menus, popup (the "Cell" bar)
//   ribbon | ribbon <id> [argument...]                            ribbon controls and their callbacks
//   select [Sheet!]A1[:B2] | set <address> <value or =formula> | get <address> | sheet
//   addin <ProgId> | new | open <file> | saveas <file> | forms | press <button text> | quit
// Usage: mono ExcelHost.exe [--version 11.0|12.0|...] add-in.dll ...   (under xvfb-run -a for the forms;
// the add-in assemblies lie in ExcelHost's directory, see Load)
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using System.Xml.Linq;
using Extensibility;
using Microsoft.Office.Core;
using Excel = Microsoft.Office.Interop.Excel;

namespace ExcelHost
{
    public static class ExcelHost
    {
        private static Excel.Application fExcel;
        private static readonly List<IDTExtensibility2> fAddIns = new List<IDTExtensibility2>();
        private static readonly Dictionary<object, XDocument> fRibbons = new Dictionary<object, XDocument>();
        private static readonly RibbonUI fRibbonUI = new RibbonUI();

        [STAThread]
        public static int Main(string[] args)
        {
            string lVersion = "12.0";
            List<string> lFiles = new List<string>(args);
            int lAt = lFiles.IndexOf("--version");
            if (lAt >= 0 && lAt + 1 < lFiles.Count) { lVersion = lFiles[lAt + 1]; lFiles.RemoveRange(lAt, 2); }
            if (lFiles.Count == 0) { Console.WriteLine("usage: ExcelHost.exe [--version 11.0|12.0] add-in.dll ..."); return 1; }

            fExcel = new Excel.Application(lVersion);
            fExcel.Workbooks.Add();
            Console.WriteLine("Excel " + lVersion + " stand-in started with " + fExcel.ActiveWorkbook.Name);

            // A window of the message loop, which the lines read on another thread are posted to.
            Control lUI = new Control();
            IntPtr lWindow = lUI.Handle;
            // Start-up runs in the message loop like every command, so a form it shows can be answered.
            IAsyncResult lStart = lUI.BeginInvoke((Action)(() => Start(lFiles)));
            Thread lReader = new Thread(() =>
            {
                // Steps (start-up, commands) waiting in a modal form for the user's answer, the last on top.
                Stack<IAsyncResult> lWaiting = new Stack<IAsyncResult>();
                if (!WaitFor(lUI, lStart)) lWaiting.Push(lStart);
                string lLine;
                while ((lLine = Console.ReadLine()) != null && lLine.Trim() != "quit")
                {
                    string lCommand = lLine;
                    IAsyncResult lStep = lUI.BeginInvoke((Action)(() => Execute(lCommand)));
                    if (!WaitFor(lUI, lStep)) lWaiting.Push(lStep);
                    // A button that closes a modal form lets the step that opened it go on before the next line.
                    if (lCommand.Trim().StartsWith("press") && lWaiting.Count > 0 && lWaiting.Peek().AsyncWaitHandle.WaitOne(5000)) lWaiting.Pop();
                }
                lUI.BeginInvoke((Action)Quit);
            }) { IsBackground = true };
            lReader.Start();
            System.Windows.Forms.Application.Run();
            return 0;
        }

        /// <summary>
        /// Waits until a step is done (true), or until it shows a modal form that the next lines may answer
        /// (false; they then run inside that form's message loop).
        /// </summary>
        private static bool WaitFor(Control aUI, IAsyncResult aStep)
        {
            while (!aStep.AsyncWaitHandle.WaitOne(100))
                if ((bool)aUI.Invoke((Func<bool>)(() => System.Windows.Forms.Application.OpenForms.Cast<Form>().Any(f => f.Modal)))) return false;
            return true;
        }

        /// <summary>Connects the add-ins, then tells them start-up is complete and loads their ribbons.</summary>
        private static void Start(List<string> aFiles)
        {
            foreach (string lFile in aFiles) Call("loading " + lFile, () => Load(lFile));
            foreach (IDTExtensibility2 lAddIn in fAddIns.ToList()) Call("OnStartupComplete", () => { Array lCustom = new object[0]; lAddIn.OnStartupComplete(ref lCustom); });
            foreach (KeyValuePair<object, XDocument> lRibbon in fRibbons)
            {
                string lOnLoad = (string)lRibbon.Value.Root.Attribute("onLoad");
                if (lOnLoad != null) Call(lOnLoad, () => Callback(lRibbon.Key, lOnLoad, fRibbonUI));
            }
        }

        /// <summary>
        /// Loads an add-in assembly and connects the COM add-ins it holds, created by ProgId. Under Mono,
        /// CreateObject looks for the ProgId in the assemblies of this program's directory (and of its
        /// caller's), so the add-ins, like an automation add-in that one installs, are put beside ExcelHost.exe.
        /// </summary>
        private static void Load(string aFile)
        {
            string lPath = Path.GetFullPath(File.Exists(aFile) ? aFile : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, aFile));
            if (Path.GetDirectoryName(lPath) != Path.GetFullPath(AppDomain.CurrentDomain.BaseDirectory).TrimEnd('/', '\\'))
                Console.WriteLine("note: " + lPath + " is not in ExcelHost's directory, where CreateObject looks for ProgIds");
            Assembly lAssembly = Assembly.LoadFrom(lPath);
            Type[] lTypes;
            try { lTypes = lAssembly.GetTypes(); }
            catch (ReflectionTypeLoadException ex) { lTypes = ex.Types.Where(t => t != null).ToArray(); }
            foreach (Type lType in lTypes)
            {
                ProgIdAttribute lProgId = lType.GetCustomAttribute<ProgIdAttribute>();
                if (lProgId == null || !typeof(IDTExtensibility2).IsAssignableFrom(lType)) continue;
                Console.WriteLine("connecting COM add-in " + lProgId.Value);
                object lObject = null;
                Array lCustom = new object[0];
                if (!Call("OnConnection", () =>
                {
                    lObject = Microsoft.VisualBasic.Interaction.CreateObject(lProgId.Value);
                    ((IDTExtensibility2)lObject).OnConnection(fExcel, ext_ConnectMode.ext_cm_Startup, lObject, ref lCustom);
                })) continue;
                fAddIns.Add((IDTExtensibility2)lObject);
                if (lObject is IRibbonExtensibility && double.Parse(fExcel.Version, System.Globalization.CultureInfo.InvariantCulture) >= 12)
                    Call("GetCustomUI", () =>
                    {
                        string lXml = ((IRibbonExtensibility)lObject).GetCustomUI("Microsoft.Excel.Workbook");
                        if (!string.IsNullOrEmpty(lXml)) fRibbons[lObject] = XDocument.Parse(lXml);
                    });
                if (lObject is ICustomTaskPaneConsumer) Call("CTPFactoryAvailable", () => ((ICustomTaskPaneConsumer)lObject).CTPFactoryAvailable(new TaskPaneFactory()));
            }
        }

        private static void Quit()
        {
            foreach (IDTExtensibility2 lAddIn in fAddIns)
            {
                Call("OnBeginShutdown", () => { Array lCustom = new object[0]; lAddIn.OnBeginShutdown(ref lCustom); });
                Call("OnDisconnection", () => { Array lCustom = new object[0]; lAddIn.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, ref lCustom); });
            }
            Console.WriteLine("Excel stand-in closed");
            // Ends the process as Excel's does, also when a quit comes while an add-in's modal form is open.
            Environment.Exit(0);
        }

        /// <summary>Runs one step of the host and reports, as Excel would, what the add-in threw.</summary>
        private static bool Call(string aWhat, Action aAction)
        {
            try
            {
                aAction();
                return true;
            }
            catch (Exception ex)
            {
                if (ex is TargetInvocationException && ex.InnerException != null) ex = ex.InnerException;
                Console.WriteLine(aWhat + " failed: " + ex.GetType().Name + ": " + ex.Message);
                return false;
            }
        }

        private static void Execute(string aLine)
        {
            string lLine = aLine.Trim();
            int lSpace = lLine.IndexOf(' ');
            string lVerb = lSpace < 0 ? lLine : lLine.Substring(0, lSpace), lRest = lSpace < 0 ? "" : lLine.Substring(lSpace + 1).Trim();
            Call(lVerb, () =>
            {
                switch (lVerb)
                {
                    case "": break;
                    case "bars": foreach (CommandBar lBar in fExcel.CommandBars) ShowControls(lBar.Name + (lBar.Enabled ? "" : " (disabled)"), lBar.Controls, ""); break;
                    case "menu": UseControl(lRest, null); break;
                    case "combo": UseControl(lRest.Substring(0, lRest.IndexOf('=')), lRest.Substring(lRest.IndexOf('=') + 1)); break;
                    case "ribbon": Ribbon(lRest); break;
                    case "select": Address(lRest).Select(); Console.WriteLine("selected " + lRest); break;
                    case "set":
                        int lValueAt = lRest.IndexOf(' ');
                        Address(lRest.Substring(0, lValueAt)).Formula = lRest.Substring(lValueAt + 1);
                        break;
                    case "get":
                        Excel.Range lCell = Address(lRest);
                        Console.WriteLine(lRest + " = " + lCell.Text + (lCell.Formula.ToString().StartsWith("=") ? "   (" + lCell.Formula + ")" : ""));
                        break;
                    case "sheet": ShowSheet(); break;
                    case "addin":
                        fExcel.AddIns.Add(lRest).Installed = true;
                        Console.WriteLine("automation add-in " + lRest + " installed");
                        break;
                    case "new": fExcel.Workbooks.Add(); break;
                    case "open": fExcel.Workbooks.Open(lRest); break;
                    case "saveas": fExcel.ActiveWorkbook.SaveAs(lRest); break;
                    case "forms": foreach (Form lForm in System.Windows.Forms.Application.OpenForms) ShowForm(lForm); break;
                    case "press": Press(lRest); break;
                    default: Console.WriteLine("unknown command: " + lVerb); break;
                }
            });
        }

        private static Excel.Range Address(string aAddress)
        {
            int lBang = aAddress.LastIndexOf('!');
            Excel.Worksheet lSheet = lBang < 0 ? (Excel.Worksheet)fExcel.ActiveSheet : (Excel.Worksheet)fExcel.ActiveWorkbook.Sheets[aAddress.Substring(0, lBang).Trim('\'')];
            return lSheet.Range(aAddress.Substring(lBang + 1));
        }

        private static void ShowSheet()
        {
            Excel.Worksheet lSheet = (Excel.Worksheet)fExcel.ActiveSheet;
            Excel.Range lUsed = lSheet.UsedRange;
            Console.WriteLine(fExcel.ActiveWorkbook.Name + " " + lSheet.Name + ", from row " + lUsed.Row + " column " + lUsed.Column + ":");
            object lValues = lUsed.Value;
            Array lArray = lValues as Array;
            if (lArray == null) { Console.WriteLine(lUsed.Text); return; }
            for (int r = 1; r <= lArray.GetLength(0); r++)
                Console.WriteLine(string.Join("\t", Enumerable.Range(1, lArray.GetLength(1)).Select(c => Convert.ToString(lArray.GetValue(r, c)))));
        }

        private static string Plain(string aCaption) { return (aCaption ?? "").Replace("&", ""); }

        private static void ShowControls(string aTitle, CommandBarControls aControls, string aIndent)
        {
            Console.WriteLine(aIndent + aTitle);
            foreach (CommandBarControl lControl in aControls)
            {
                string lTitle = Plain(lControl.Caption) + " [" + lControl.GetType().Name + "]" + (lControl.Enabled ? "" : " (disabled)") + (lControl.Visible ? "" : " (hidden)");
                if (lControl is CommandBarPopup) ShowControls(lTitle, ((CommandBarPopup)lControl).Controls, aIndent + "  ");
                else Console.WriteLine(aIndent + "  " + lTitle + (lControl is CommandBarComboBox ? " = " + ((CommandBarComboBox)lControl).Text : ""));
            }
        }

        /// <summary>
        /// What a user does with a control found by bar name and captions (or tags): opening a popup on the
        /// way runs its OnAction macro; a button runs its macro and its Click handlers; a combo box takes aText.
        /// </summary>
        private static void UseControl(string aPath, string aText)
        {
            string[] lParts = aPath.Split('>').Select(p => p.Trim()).ToArray();
            CommandBar lBar = fExcel.CommandBars[lParts[0]];
            if (lBar == null || !lBar.Enabled) throw new ArgumentException("no enabled command bar " + lParts[0]);
            CommandBarControls lControls = lBar.Controls;
            CommandBarControl lControl = null;
            foreach (string lPart in lParts.Skip(1))
            {
                if (lControls == null) throw new ArgumentException(Plain(lControl.Caption) + " is not a menu");
                lControl = lControls.Cast<CommandBarControl>().FirstOrDefault(c => c.Visible && (string.Equals(Plain(c.Caption), lPart, StringComparison.OrdinalIgnoreCase) || c.Tag == lPart));
                if (lControl == null) throw new ArgumentException("no control " + lPart);
                if (!lControl.Enabled) throw new ArgumentException(lPart + " is disabled");
                if (!string.IsNullOrEmpty(lControl.OnAction)) Call(lControl.OnAction, () => fExcel.Run(lControl.OnAction));
                lControls = (lControl as CommandBarPopup)?.Controls;
            }
            if (lControl is CommandBarButton) ((CommandBarButton)lControl).Execute();
            else if (lControl is CommandBarComboBox) ((CommandBarComboBox)lControl).Execute(aText ?? "");
            Console.WriteLine("done: " + aPath);
        }

        /// <summary>Lists the ribbon controls with their labels and states, or uses one control by its id.</summary>
        private static void Ribbon(string aCommand)
        {
            string[] lWords = aCommand.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            foreach (KeyValuePair<object, XDocument> lRibbon in fRibbons)
                foreach (XElement lElement in lRibbon.Value.Descendants().Where(e => e.Attribute("id") != null))
                {
                    RibbonControl lControl = new RibbonControl((string)lElement.Attribute("id"), (string)lElement.Attribute("tag"), fExcel);
                    if (lWords.Length == 0)
                    {
                        Console.WriteLine(lElement.Name.LocalName + " " + lControl.Id + " \"" + Property(lRibbon.Key, lElement, lControl, "label", "getLabel") + "\""
                            + (Property(lRibbon.Key, lElement, lControl, "enabled", "getEnabled") == "false" ? " (disabled)" : "")
                            + (Property(lRibbon.Key, lElement, lControl, "visible", "getVisible") == "false" ? " (hidden)" : ""));
                        continue;
                    }
                    if (lControl.Id != lWords[0]) continue;
                    string lAction = (string)lElement.Attribute("onAction") ?? (string)lElement.Attribute("onChange");
                    if (lAction == null) throw new ArgumentException(lControl.Id + " has no action");
                    object[] lArgs = new object[] { lControl }.Concat(lWords.Skip(1)).ToArray();
                    Callback(lRibbon.Key, lAction, lArgs);
                    Console.WriteLine("done: " + lAction + "(" + lControl.Id + ")");
                    return;
                }
            if (lWords.Length > 0) throw new ArgumentException("no ribbon control " + lWords[0]);
        }

        private static string Property(object aAddIn, XElement aElement, RibbonControl aControl, string aAttribute, string aCallback)
        {
            string lName = (string)aElement.Attribute(aCallback);
            if (lName == null) return (string)aElement.Attribute(aAttribute) ?? "";
            try
            {
                string lValue = Convert.ToString(Callback(aAddIn, lName, aControl));
                return lValue.ToLowerInvariant() == "false" ? "false" : lValue;
            }
            catch (Exception ex) { return "(" + lName + " failed: " + (ex.InnerException ?? ex).Message + ")"; }
        }

        /// <summary>Calls a ribbon callback by name, as Office does through the add-in's dispatch interface.</summary>
        private static object Callback(object aAddIn, string aName, params object[] aArgs)
        {
            MethodInfo lMethod = aAddIn.GetType().GetMethods(BindingFlags.Public | BindingFlags.Instance)
                .FirstOrDefault(m => string.Equals(m.Name, aName, StringComparison.OrdinalIgnoreCase) && m.GetParameters().Length == aArgs.Length);
            if (lMethod == null) throw new MissingMethodException(aAddIn.GetType().Name, aName);
            ParameterInfo[] lParams = lMethod.GetParameters();
            object[] lArgs = aArgs.Select((a, i) => lParams[i].ParameterType.IsInstanceOfType(a) ? a : Convert.ChangeType(a, lParams[i].ParameterType, System.Globalization.CultureInfo.InvariantCulture)).ToArray();
            return lMethod.Invoke(aAddIn, lArgs);
        }

        private static void ShowForm(Form aForm)
        {
            Console.WriteLine("form \"" + aForm.Text + "\"" + (aForm.Modal ? " (modal)" : "") + (aForm.Visible ? "" : " (hidden)"));
            foreach (Control lControl in Descendants(aForm))
                if (lControl is ButtonBase || lControl is Label) Console.WriteLine("  " + lControl.GetType().Name + " \"" + lControl.Text + "\"" + (lControl.Enabled ? "" : " (disabled)"));
        }

        private static IEnumerable<Control> Descendants(Control aParent)
        {
            foreach (Control lChild in aParent.Controls)
            {
                yield return lChild;
                foreach (Control lGrandChild in Descendants(lChild)) yield return lGrandChild;
            }
        }

        /// <summary>A user's click on a button of the open forms, the last opened first.</summary>
        private static void Press(string aText)
        {
            foreach (Form lForm in System.Windows.Forms.Application.OpenForms.Cast<Form>().Reverse())
            {
                Button lButton = Descendants(lForm).OfType<Button>().FirstOrDefault(b => b.Enabled && string.Equals(Plain(b.Text), aText, StringComparison.OrdinalIgnoreCase));
                if (lButton == null) continue;
                Console.WriteLine("pressed " + aText + " on \"" + lForm.Text + "\"");
                lButton.PerformClick();
                return;
            }
            throw new ArgumentException("no button " + aText + " on an open form");
        }

        private class RibbonControl : IRibbonControl
        {
            public RibbonControl(string aId, string aTag, object aContext) { Id = aId; Tag = aTag ?? ""; Context = aContext; }
            public string Id { get; }
            public string Tag { get; }
            public object Context { get; }
        }

        /// <summary>The ribbon as the add-in sees it; the host asks the callbacks again on each listing, so nothing is cached.</summary>
        private class RibbonUI : IRibbonUI
        {
            public void Invalidate() { }
            public void InvalidateControl(string ControlID) { }
        }

        /// <summary>Makes a task pane holding the control created by its ProgId, as Office does.</summary>
        private class TaskPaneFactory : ICTPFactory
        {
            public CustomTaskPane CreateCTP(string CTPAxID, string CTPTitle, [Optional] object CTPParentWindow)
            {
                Console.WriteLine("task pane \"" + CTPTitle + "\" created with " + CTPAxID);
                return new CustomTaskPane(CTPTitle, Microsoft.VisualBasic.Interaction.CreateObject(CTPAxID));
            }
        }
    }
}
