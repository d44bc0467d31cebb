/*
 * Loads one library file and indexes its public, top-level exported types by simple name, keeping
 * only subclasses of the manager's filter type when one is set. Loading happens in the
 * constructor, so a missing or unloadable file throws there.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;

namespace ValmeVex.Utility
{
    internal class AssemblyMetadata
    {
        private string _strAssemblyName;

        private Assembly _oAssembly;

        private Dictionary<string, ClassMetadata> _oClassMetadataList;

        internal Assembly AssemblyObject
        {
            get { return _oAssembly; }
        }

        #region Initialize

        internal AssemblyMetadata(string strAssemblyName)
        {
            _strAssemblyName = strAssemblyName;
            _oClassMetadataList = new Dictionary<string,ClassMetadata>();

            this.InitialzeAssemblyMetadata();
        }

        internal List<ClassMetadata> GetClassMetadataList()
        {
            List<ClassMetadata> oList = new List<ClassMetadata>();

            // Copies the values into a new list on each call, so callers can't change the index
            // through it.
            IEnumerator<KeyValuePair<string, ClassMetadata>> oKey = _oClassMetadataList.GetEnumerator();

            while (oKey.MoveNext())
                oList.Add(oKey.Current.Value);

            return oList;
        }

        private void InitialzeAssemblyMetadata()
        {
            // The file is the library name plus ".dll" in the manager's library directory, and
            // LoadFile loads from that exact path.
            _oAssembly = Assembly.LoadFile(Path.Combine(AssemblyManager.LibraryPath, _strAssemblyName + ".dll"));

            // IsSubclassOf holds for direct or indirect base classes only, so the filter type
            // itself and types that only implement it as an interface are skipped.
            foreach (Type oType in _oAssembly.GetExportedTypes())
            {
                //Select only subclass of a specific type only. This is used to prevent loading data conenctions not
                //used.
                if (AssemblyManager.AssemblyFilterType == null || oType.IsSubclassOf(AssemblyManager.AssemblyFilterType))
                {
                    //Select only public, non-nested classes not already listed...
                    if (oType.IsPublic && !oType.IsNested && !_oClassMetadataList.ContainsKey(oType.Name))
                    {
                        // When two exported types share a simple name in different namespaces, the
                        // first one enumerated wins.
                        _oClassMetadataList.Add(oType.Name, new ClassMetadata(oType));
                    }
                }
             }
          }
        #endregion
    }
}
