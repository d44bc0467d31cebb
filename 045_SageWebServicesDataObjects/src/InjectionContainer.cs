namespace Sage.Web.Services.DataObjects
{
    using Microsoft.Practices.Unity;
    using Microsoft.Practices.Unity.Configuration;
    using System.Configuration;

    /// <summary>
    /// The entry point for unity to resolve all of it's dependancies
    /// Unity allows you to resolve dependancies using its container.
    /// This class encapsulates the container configuration and a method for resolving a type
    /// </summary>
    public static class InjectionContainer
    {
        private static IUnityContainer _container;

        /// <summary>
        /// Resolves an instance of the specified type using the Unity container
        /// </summary>
        /// <typeparam name="T">the type of instance to create and resolve dependancies for</typeparam>
        /// <returns></returns>
        public static T Resolve<T>()
        {
            // The check and the creation are not locked. Two threads calling at once could each
            // build and configure a container, and one of them would be kept.
            if (_container == null)
            {
                UnityConfigurationSection section = (UnityConfigurationSection)ConfigurationManager.GetSection("unity");
                _container = new UnityContainer();
                // Registrations come only from the default container in the config section. If the
                // section is missing, the cast gives null and this line throws.
                section.Containers.Default.Configure(_container);
            }

            return _container.Resolve<T>();
        }

        /// <summary>
        /// Resolves an instance of the specified type using the Unity container
        /// </summary>
        /// <typeparam name="T">the type of instance to create and resolve dependancies for</typeparam>
        /// <param name="Name">The name or tag of the type to locate within the container.</param>
        /// <returns></returns>
        public static T Resolve<T>(string Name)
        {
            if (_container == null)
            {
                UnityConfigurationSection section = (UnityConfigurationSection)ConfigurationManager.GetSection("unity");
                _container = new UnityContainer();
                section.Containers.Default.Configure(_container);
            }

            // Resolves the registration under the given name, separate from the default unnamed
            // one.
            return _container.Resolve<T>(Name);
        }

    }
}
