/*
 * Keeps the size, splitter positions and filter switches of a conflicts view form and stores them
 * under a current-user registry key given by the caller. Load reads every value with the current
 * field as the fallback, so missing values keep the defaults below. Save opens the key for writing
 * and stores the same set of values.
 */
using System.Windows.Forms;
using Microsoft.Win32;
using Sage.Utilities;

namespace Sage.CrmOtlPlugin
    {
    public class CrmViewConflictsFormSettings
        {
        private string fRegistryKeyName;
        public FormWindowState WindowState = FormWindowState.Normal;
        public int Width = 800;
        public int Height = 600;
        /// <summary>
        /// Stored in the registry under the name "ConflictDetailsSplitter_SplitterDistance"; the
        /// field name is spelled differently.
        /// </summary>
        public int ConflictDetailsSplitter_SplitterDiestance = 291;
        public int ConflictValuesSplitter_SplitterDiestance = 144;
        public bool DetailsVisible = false;
        public bool OnlyDifferentSet = true;
        public bool HideEmptySet = true;

        public CrmViewConflictsFormSettings(string aRegistryKeyName)
            {
            fRegistryKeyName = aRegistryKeyName;
            }

        public void SaveRegistrySettings()
            {
            // The last argument is true here and false in LoadRegistrySettings, so only saving
            // opens the key for writing.
            SageSafeRegistry lReg = new SageSafeRegistry(Registry.CurrentUser, fRegistryKeyName, true);
            // Saved as the enum's integer (Normal 0, Minimized 1, Maximized 2) and cast back the
            // same way when loaded.
            lReg.SetIntValue("WindowState", (int)WindowState);
            lReg.SetIntValue("Width", Width);
            lReg.SetIntValue("Height", Height);
            lReg.SetIntValue("ConflictDetailsSplitter_SplitterDistance", ConflictDetailsSplitter_SplitterDiestance);
            lReg.SetIntValue("ConflictValuesSplitter_SplitterDistance", ConflictValuesSplitter_SplitterDiestance);
            lReg.SetBoolValue("DetailsVisible", DetailsVisible);
            lReg.SetBoolValue("OnlyDifferentSet", OnlyDifferentSet);
            lReg.SetBoolValue("HideEmptySet", HideEmptySet);
            }

        public void LoadRegistrySettings()
            {
            SageSafeRegistry lReg = new SageSafeRegistry(Registry.CurrentUser, fRegistryKeyName, false);
            // Each call passes the current value as the default, so loading an empty key leaves
            // the object unchanged.
            WindowState = (FormWindowState)lReg.GetIntValue("WindowState", (int)WindowState);
            Width = lReg.GetIntValue("Width", Width);
            Height = lReg.GetIntValue("Height", Height);
            ConflictDetailsSplitter_SplitterDiestance = lReg.GetIntValue("ConflictDetailsSplitter_SplitterDistance", ConflictDetailsSplitter_SplitterDiestance);
            ConflictValuesSplitter_SplitterDiestance = lReg.GetIntValue("ConflictValuesSplitter_SplitterDistance", ConflictValuesSplitter_SplitterDiestance);
            DetailsVisible = lReg.GetBoolValue("DetailsVisible", DetailsVisible);
            OnlyDifferentSet = lReg.GetBoolValue("OnlyDifferentSet", OnlyDifferentSet);
            HideEmptySet = lReg.GetBoolValue("HideEmptySet", HideEmptySet);
            }
        }
    }
