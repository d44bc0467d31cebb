namespace Sage.Web.Services.Framework.Properties
{
    /// <summary>
    /// Application settings of the framework; each value comes from the appSetting of the same name,
    /// else its default.
    /// </summary>
    internal sealed class Settings
    {
        private static readonly Settings defaultInstance = new Settings();

        public static Settings Default
        {
            get { return defaultInstance; }
        }

        /// <summary>
        /// Name of the folder, under the install path, that holds the entity extension XML files and DLLs.
        /// </summary>
        public string SynchronisationExtensions
        {
            get { return System.Configuration.ConfigurationManager.AppSettings["SynchronisationExtensions"] ?? "SynchronisationExtensions"; }
        }
    }
}
