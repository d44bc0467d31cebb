namespace Sage.StandaloneUtilities
{
    /// <summary>
    /// Class that supplies all extra outlook constants
    /// </summary>
    public class OutlookConstants
    {
        /// <summary>
        /// MAPI property tags used by the Redemption calls; the user-property names are stored on
        /// Outlook items.
        /// </summary>
        public static int PR_ADDRTYPE = 0x3002001E;
        public static int PR_EMAIL = 0x39FE001E;
        public static int PR_RECIPIENT_TRACKSTATUS = 0x5FFF0003;
        public static string UP_MEETING = "SOSFMEETINGID";
        public static string UP_ITEMID = "SOSFITEMID";
    }
}
