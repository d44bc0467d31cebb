using Unity;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// Keeps container access in one place. Resolution failures from the container pass straight to
    /// the caller.
    /// </summary>
    public static class InjectionFactory<T>
    {
        /// <summary>
        /// Creates a new instance of an object using the dependency injection paradigm.
        /// </summary>
        /// <returns>a new instance of T</returns>
        /// <remarks>
        /// This method wraps the calls to the DI inside a class instead of each individual
        /// classes being tied to the DI container. Whenever using Unity in this application
        /// you must call the InjectionFactory.CreateInstance.
        /// </remarks>
        public static T CreateInstance()
        {
            return InjectionContainer.Resolve<T>();
        }
        /// <summary>
        /// Creates a new instance of an object using the dependency injection paradigm.
        /// </summary>
        /// <param name="Name">the name of the resource key in the web.config file</param>
        /// <returns>a new instance of T</returns>
        /// <remarks>
        /// This method wraps the calls to the DI inside a class instead of each individual
        /// classes being tied to the DI container. Whenever using Unity in this application
        /// you must call the InjectionFactory.CreateInstance. 
        /// </remarks>
        public static T CreateInstance(string Name)
        {
            // Name selects a named registration in the container; an unregistered name fails at
            // resolution.
            return InjectionContainer.Resolve<T>(Name);
        }
    }
}
