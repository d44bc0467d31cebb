using System;
using System.Collections;

namespace Sage.StandaloneUtilities
{
    /// <summary>
    /// Singleton implementation of ArrayList
    /// Usage: In order to share large quantities of data between two custom form classes
    /// FormA calls SageSingletoneList.Instance().Add(DataObject) which makes sure that only one instance of our data is created and used.
    /// FormB calls SageSingeltoneList.Instance().Get(IndexPosition) in order to get data that was added by FormA
    /// </summary>
    class SageSingletoneList
    {
        /// <summary>
        /// Lock object for the double-checked creation of the single instance; the volatile field
        /// makes that pattern hold across threads.
        /// </summary>
        private static object fMutex = new object();
        /// <summary>
        /// The one and only
        /// </summary>
		private static volatile SageSingletoneList fSageSingletoneList;
		/// <summary>
		/// ArrayList that will be shared
		/// </summary>
        private ArrayList fList;
        /// <summary>
        /// Constructor
        /// </summary>
        private SageSingletoneList()
        {
            fList = new ArrayList();
        }
        /// <summary>
        /// Singleton instance of SageSingletoneList
        /// </summary>
        /// <returns>Global shared instance of SageSingletoneList</returns>
        public static SageSingletoneList Instance()
        {
            if (fSageSingletoneList == null)
            {
                lock (fMutex)
                {
                    if (fSageSingletoneList == null)
                    {
                        fSageSingletoneList = new SageSingletoneList();
                    }
                }
            }
            return fSageSingletoneList;
        }
        /// <summary>
        /// Add an object to the singleton
        /// </summary>
        /// <param name="aObject"></param>
        /// <returns></returns>
        public int Add(object aObject)
        {
            // There is no locking here, so only creating the instance is thread-safe; Add, Get and
            // Clear are not.
            return fList.Add(aObject);
        }
        /// <summary>
        /// Get an object from the singleton
        /// </summary>
        /// <param name="aIndex">index position</param>
        /// <returns>Object from postion aIndex</returns>
        public object Get(int aIndex)
        {
            return fList[aIndex];
        }
        /// <summary>
        /// Clears the singleton array
        /// </summary>
        public void Clear()
        {
            // A new list is created instead of clearing the old one, so code still holding the old
            // list keeps its contents.
            fList = new ArrayList();
        }
    }
}
