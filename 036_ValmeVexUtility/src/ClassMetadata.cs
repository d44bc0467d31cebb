/*
 * Wraps one reflected type and creates instances of it, reporting failure as null rather than as
 * an exception.
 */
using System;
using System.Diagnostics;

namespace ValmeVex.Utility
{
    internal class ClassMetadata
    {
        public string LibraryName
        {
            get { return _strLibraryName; }
        }

        public string TypeName
        {
            get { return _strTypeName; }
        }

        public Type ObjectType
        {
            get { return _oObjectType; }
        }

        internal ClassMetadata(Type oObjetType)
        {
            _oObjectType = oObjetType;
            // LibraryName holds the type's namespace, not the name of the file it was loaded from.
            _strLibraryName = oObjetType.Namespace;
            _strTypeName = oObjetType.Name;
        }

        public object CreateInstance(params object[] oArgs)
        {
            object oInstance = null;

            if (this.ObjectType.IsAbstract)
            {
                return null;
            }

            try
            {
                // Any constructor failure, including no constructor matching oArgs, is swallowed
                // and leaves the result null.
                oInstance = Activator.CreateInstance(_oObjectType, oArgs);
            }
            catch (Exception)
            {
            }

            // After each attempt, successful or not, the call waits for this process's message
            // loop to go idle; a process without a message loop raises InvalidOperationException,
            // which is ignored.
            try
            {
                //Wait till the messages in the process are fully processed....
                Process.GetCurrentProcess().WaitForInputIdle();
            }
            catch (System.InvalidOperationException)
            {
            }

            return oInstance;
        }

        private string _strLibraryName;

        private string _strTypeName;

        private Type _oObjectType;
    }
}
