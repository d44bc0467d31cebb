using System.Reflection;

namespace ValmeVex.Client
{
    /// <summary>
    /// Process-wide registry of loaded add-ins; nothing removes entries, and duplicates are not
    /// checked.
    /// </summary>
    public static class AddIns
    {
        public enum AddInEnum
        {
            IAReporter,
            IACalcVis,
            IADataEntry,
            // The names 006 and 022 use for the same add-ins.
            Add_In = IACalcVis,
            ExcelAddIn = IAReporter,
            DataEntry = IADataEntry,
        }

        /// <summary>
        /// The list of all currently loaded add-ins
        /// </summary>
        private static System.Collections.Generic.List<AddInBase> _oLoadedAddIns;
        /// <summary>
        /// Returns the live list, so callers can change it directly.
        /// </summary>
        public static System.Collections.Generic.List<AddInBase> LoadedAddIns { get { return _oLoadedAddIns; } }

        static AddIns()
        {
            _oLoadedAddIns = new System.Collections.Generic.List<AddInBase>();
        }

        public static void RegisterAddIn(AddInBase oAddIn)
        {
            // A null argument is accepted here, and GetAddIn would then fail on it when reading
            // AddInType.
            _oLoadedAddIns.Add(oAddIn);
        }

        /// <summary>
        /// Determines of a given add-in type is loaded and if so returns the AddInBase instance else null.
        /// </summary>
        public static AddInBase GetAddIn(AddInEnum eAddIn)
        {
            // If several entries share a type, the first registered one is returned; null when
            // none match.
            AddInBase oReturn = null;
            foreach (AddInBase oAddIn in _oLoadedAddIns)
            {
                if (eAddIn== oAddIn.AddInType)
                {
                    oReturn = oAddIn;
                    break;
                }
            }
            return oReturn;
        }
    }

    public class AddInBase
    {
        public AddInBase() { }

        /// <summary>
        /// The add-in name as read-only property
        /// </summary>
        public string AddInName 
        { 
            get
            {
                string strAddInName = null;

                // An AddInType outside these three cases leaves the name null.
                switch (AddInType)
                {
                    case AddIns.AddInEnum.IAReporter:
                        strAddInName = "Reporter";
                        break;
                    case AddIns.AddInEnum.IADataEntry:
                        strAddInName = "Data Entry";
                        break;
                    case AddIns.AddInEnum.IACalcVis:
                        strAddInName = "Calculation Viewer";
                        break;
                }

                return strAddInName;
            } 
        }

        /// <summary>
        /// The Add-in version based on the add-in assembly.
        /// </summary>
        public System.Version AddInVersion
        {
            get
            {
                return this.AddInAssembly.GetName().Version;
            }
        }

        public virtual Assembly AddInAssembly
        {
            get
            {
                // Gives the assembly that called this getter. Subclasses override it so the
                // version reflects their own assembly.
                return Assembly.GetCallingAssembly();
             }
        }
        public virtual AddIns.AddInEnum AddInType
        {
            get
            {
                // Defaults to Reporter; other add-ins override this so GetAddIn and AddInName can
                // tell them apart.
                return AddIns.AddInEnum.IAReporter;
            }
        }
    }
}
