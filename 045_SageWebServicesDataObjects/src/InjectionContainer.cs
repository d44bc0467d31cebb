namespace Sage.Web.Services.DataObjects
{
    using System;
    using System.Configuration;
    using Unity;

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
                _container = Configure();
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
                _container = Configure();
            }

            // Resolves the registration under the given name, separate from the default unnamed
            // one.
            return _container.Resolve<T>(Name);
        }

        /// <summary>
        /// Registrations come from the appSettings "unity:{type}:{name}" = "{mapped type}"
        /// (assembly-qualified type names; an empty name registers the default).
        /// </summary>
        private static IUnityContainer Configure()
        {
            IUnityContainer container = new UnityContainer();
            foreach (string key in ConfigurationManager.AppSettings.AllKeys)
            {
                string[] parts = key.Split(':');
                if (parts.Length == 3 && parts[0] == "unity")
                {
                    container.RegisterType(Type.GetType(parts[1], true), Type.GetType(ConfigurationManager.AppSettings[key], true), parts[2].Length == 0 ? null : parts[2]);
                }
            }
            return container;
        }

    }
}
