/*
 * Loads class libraries that sit beside this assembly by name and creates instances of their
 * public types by simple type name. Each library name maps to one AssemblyMetadata, which loads
 * the file and indexes its types on first request and is then reused for the life of the process.
 * A lookup goes from library name to cached metadata, then to its class list, then to the matching
 * type, and creation is handed to ClassMetadata. AssemblyFilterType is read while a library is
 * first indexed, so it must be set before that library is first requested.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;

namespace ValmeVex.Utility
{
    public static class AssemblyManager
    {
        public static string LibraryPath
        {
            get
            {
                return LIB_DIR;
            }
        }

         private static readonly string LIB_DIR;

        
        static AssemblyManager()
        {
            _oLibraryMetadataList = new Dictionary<string, AssemblyMetadata>();
            AssemblyFilterType = null;

            // The directory comes from the file this class itself was loaded from, so libraries
            // are searched next to it, not in the working directory.
            LIB_DIR = Path.GetDirectoryName(Assembly.GetAssembly(Type.GetType("ValmeVex.Utility.AssemblyManager")).Location);
        }

        private static Dictionary<string, AssemblyMetadata> _oLibraryMetadataList;

        internal static Type AssemblyFilterType;

        #region Private Methods
        
        //Look for libray metadata in the list....
        private static AssemblyMetadata GetAssemblyMetadata(string strLibraryName)
        {
            // A library whose load throws is not cached, because Add runs only after the
            // AssemblyMetadata constructor returns; the next call tries the load again.
            if (_oLibraryMetadataList.ContainsKey(strLibraryName) == false)
            {
                _oLibraryMetadataList.Add(strLibraryName, new AssemblyMetadata(strLibraryName));
            }
            
            return _oLibraryMetadataList[strLibraryName];
        }

        private static List<ClassMetadata> GetClassInfoList(string strLibraryName)
        {
            return GetAssemblyMetadata(strLibraryName).GetClassMetadataList();
        }

        private static ClassMetadata GetClassInfo(string strAssemblyName, string strTypeName)
        {
            ClassMetadata oInfo = null;

            List<ClassMetadata> oInfoList = GetClassInfoList(strAssemblyName);

            foreach (ClassMetadata oNode in oInfoList)
            {
                // Exact, case-sensitive match on the simple type name; the result stays null when
                // nothing matches.
                if (strTypeName.Equals(oNode.TypeName))
                {
                    oInfo = oNode;
                    break;
                }
            }

            return oInfo;
        }
        #endregion

        #region Public Methods
        public static object CreateInstance(string strAssemblyName, string strTypeName, params object[] oArgs)
        {
            object oInstance = null;

            ClassMetadata oInfo = GetClassInfo(strAssemblyName, strTypeName);

            if (oInfo != null)
                oInstance = oInfo.CreateInstance(oArgs);

            return oInstance;
        }

        //Used to get value of a static field which cannot be found by the
        //Assembly.CreateInstance
        public static object  GetFieldValue(string strAssemblyName, string strTypeName, string strFieldName)
        {
            object  oFieldValue = null;
            ClassMetadata oInfo = GetClassInfo(strAssemblyName, strTypeName);
            // Passing null as the params array makes the activator use the parameterless
            // constructor; for a static field GetValue ignores the instance it is given.
            oFieldValue = oInfo.ObjectType.GetField(strFieldName).GetValue(CreateInstance(strAssemblyName, strTypeName, null));
                   
            return oFieldValue;
        }

        public static Assembly GetAssembly(string strLibraryName)
        {
            return GetAssemblyMetadata(strLibraryName).AssemblyObject;
        }
        #endregion
    }
}
