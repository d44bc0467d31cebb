namespace AIStoCRMContractMigration.Properties
{
    using System.Drawing;
    using System.Resources;

    /// <summary>
    /// Strongly typed access to the resources of Properties/Resources.resx.
    /// </summary>
    internal class Resources
    {
        private static ResourceManager resourceMan;

        internal static ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                {
                    resourceMan = new ResourceManager("AIStoCRMContractMigration.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        /// <summary>
        /// The background of the wizard pages.
        /// </summary>
        internal static Bitmap Wallpaper
        {
            get { return (Bitmap)ResourceManager.GetObject("Wallpaper"); }
        }
    }
}
