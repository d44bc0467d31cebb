using System.Runtime.InteropServices;


namespace ValmeVex.Utility
{
    public static class InteropServicesHelper
    {
       
        /// <summary>
        /// This method is used to release the COM object and also to reduce the reference count for the passed COM object. 
        /// We need this since before calling this method we need to make sure that reference has been passed or this is 
        /// COM instance. This release the object only when count has been falls to zero.
        /// </summary>
        /// <param name="oComObject">Any COM object</param>
        public static void ReleaseComObject(object oComObject)
        {
            // Null and non-COM objects are ignored. Each call decrements the runtime callable
            // wrapper's count once.
            if (oComObject != null)
            {
                if (Marshal.IsComObject(oComObject))
                {
                    Marshal.ReleaseComObject(oComObject);
                }
            }
        }
    }
}
