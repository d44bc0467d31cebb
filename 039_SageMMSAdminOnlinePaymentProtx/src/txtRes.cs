namespace Sage.MMSAdmin.OnlinePayment.Protx
{
    /// <summary>
    /// The texts and image of txtRes.resx (the image is a blank placeholder).
    /// </summary>
    internal class txtRes
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new global::System.Resources.ResourceManager("Sage.MMSAdmin.OnlinePayment.Protx.txtRes", typeof(txtRes).Assembly);
                return resourceMan;
            }
        }

        internal static global::System.Drawing.Bitmap SagePayImage => (global::System.Drawing.Bitmap)ResourceManager.GetObject("SagePayImage");

        internal static string AddUserFailed => ResourceManager.GetString("AddUserFailed");

        internal static string AddUserOK => ResourceManager.GetString("AddUserOK");

        internal static string ErrorFromProtx => ResourceManager.GetString("ErrorFromProtx");
    }
}
