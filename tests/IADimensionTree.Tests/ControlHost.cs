using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using IAEngine.IAEngineEnum;
using IAEngine.IAUserCommand;
using IAEngine.IAUserSession;
using IAServiceCore;
using Microsoft.Win32;

namespace IADimensionTree.Tests
{
    // The stand-in cube behind a command with Product on rows and Measures on columns, as the
    // selector (013) hands it to the tree; the registry values the engine reads are put back after.
    public sealed class ControlHost : IDisposable
    {
        const string Provider = @"CLSID\{0F3B8C1E-5A1D-4C1B-9E3A-5E1A0C0B0D15}";
        static readonly string[] Seeded = { "FileRoot", "Optimize", "Menus" };
        readonly object[] old = new object[Seeded.Length];
        readonly bool hadProvider;
        public IASession Session;
        public IACommand Command;
        public IADimSelection Rows;
        public static readonly System.Collections.Generic.List<string> Messages = new System.Collections.Generic.List<string>();
        readonly Timer watch = new Timer();

        public ControlHost()
        {
            RegistryKey key = IAService.OurRootKey.CreateSubKey(IAService.OurKey);
            for (int i = 0; i < Seeded.Length; i++) old[i] = key.GetValue(Seeded[i]);
            string root = Path.Combine(Path.GetTempPath(), "IAControlsTests");
            Directory.CreateDirectory(root);
            key.SetValue("FileRoot", root);
            key.SetValue("Optimize", "");
            key.SetValue("Menus", "True");
            hadProvider = Registry.ClassesRoot.OpenSubKey(Provider) != null;
            RegistryKey p = Registry.ClassesRoot.CreateSubKey(Provider);
            p.CreateSubKey("OLE DB MD Provider").SetValue("", "Stand-in OLAP provider");
            p.CreateSubKey("ProgID").SetValue("", "MSOLAP.2");

            IAEngine.IASource src = new IAEngine.IASource();
            src.Login("MSOLAP.2", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Shop.cube.xml"));
            Session = src.Catalog("Shop").Cubes["Sales"].CreateSession();
            Command = new IACommand();
            Command.Session = Session;
            Command.MoveDimension("[Product]", IAAxisConstants.AXIS_ROWS, 0, null);
            Command.MoveDimension("[Measures]", IAAxisConstants.AXIS_COLUMNS, 0, null);
            Rows = Command.Axes[IAAxisConstants.AXIS_ROWS].DimSelections[0];
            IADimSelection cols = Command.Axes[IAAxisConstants.AXIS_COLUMNS].DimSelections[0];
            // As the selector's addSelectionToList does: in the query, with its first member.
            Rows.isInQuery = cols.isInQuery = true;
            Rows.ReduceToFirstMember();
            cols.AddMember(Session.LookupMember("[Measures].[Amount]"));

            // A message box the controls show is noted and closed, so a failing job ends.
            Messages.Clear();
            watch.Interval = 100;
            watch.Tick += delegate
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.GetType() != typeof(Form) && f.GetType().Assembly == typeof(Form).Assembly && f.Visible).ToArray())
                {
                    Messages.Add(f.Text + ": " + f.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)?.GetValue(f));
                    f.Close();
                }
            };
            watch.Start();
        }

        public void Dispose()
        {
            watch.Stop();
            RegistryKey key = IAService.OurRootKey.CreateSubKey(IAService.OurKey);
            for (int i = 0; i < Seeded.Length; i++)
                if (old[i] == null) key.DeleteValue(Seeded[i], false); else key.SetValue(Seeded[i], old[i]);
            if (!hadProvider) Registry.ClassesRoot.DeleteSubKeyTree(Provider, false);
        }

        public static T Find<T>(Control parent) where T : Control
        {
            foreach (Control c in parent.Controls)
            {
                if (c is T) return (T)c;
                T found = Find<T>(c);
                if (found != null) return found;
            }
            return null;
        }

        public static void Click(Control parent, string text)
        {
            parent.Controls.Cast<Control>().Concat(parent.Controls.Cast<Control>().SelectMany(c => c.Controls.Cast<Control>()))
                .OfType<Button>().First(b => b.Text.Replace("&", "") == text).PerformClick();
        }

        // Drags the node of the editor's tree (trvCube or trvFunctions) into its text at the caret, as
        // the mouse does; the tree's DoDragDrop loop waits for a real button, so the item it would carry
        // is handed on as its ItemDrag handler does.
        public static void Drag(TalteTo.TalteTo editor, string tree, TreeNode node, int caret)
        {
            Control edt = editor.Controls.Find("edtMDX", true)[0];
            ((RichTextBox)edt).SelectionStart = caret;
            Raise(editor.Controls.Find(tree, true)[0], "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0));
            typeof(TalteTo.TalteTo).GetField("dragItem", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(editor, node.Tag);
            DragEventArgs e = new DragEventArgs(new DataObject(node.Tag), 1, 0, 0, DragDropEffects.All, DragDropEffects.Copy);
            Raise(edt, "OnDragEnter", e);
            Raise(edt, "OnDragDrop", e);
        }

        static void Raise(Control c, string on, EventArgs e)
        {
            c.GetType().GetMethod(on, BindingFlags.NonPublic | BindingFlags.Instance, null, new[] { e.GetType() }, null).Invoke(c, new object[] { e });
        }

        // Runs act on the dialog of type T once the caller has opened it modally; a failing act closes it.
        public static void OnDialog<T>(Action<T> act) where T : Form
        {
            Timer t = new Timer();
            t.Interval = 50;
            t.Tick += delegate
            {
                T f = Application.OpenForms.OfType<T>().FirstOrDefault(x => x.Visible);
                if (f == null) return;
                t.Stop();
                try { act(f); } catch (Exception e) { Messages.Add(e.ToString()); f.Close(); }
            };
            t.Start();
        }
    }
}
