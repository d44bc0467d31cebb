using System;

namespace Sage.MMSAdmin.OnlinePayment.Protx
{
    /// <summary>
    /// How far the vendor's gateway account has been set up from the property page.
    /// </summary>
    public enum ProtxAccountStatus
    {
        NoAccount = 0,
        TestAccount = 1,
        LiveAccount = 2,
    }

    /// <summary>
    /// The plugin's settings, kept as XML by the admin console: the vendor, its admin password, and the
    /// gateway user the plugin created and works as.
    /// </summary>
    [Serializable]
    public class ProtxPaymentProviderParameters
    {
        public string ProtxVendorName { get; set; }
        public ProtxAccountStatus AccountStatus { get; set; }
        public string AccountUserName { get; set; }
        public string AccountUserPassword { get; set; }
        public string AdminPassword { get; set; }
    }

    /// <summary>
    /// The property page the admin console asks the plugin for.
    /// </summary>
    public class ProtxPaymentProviderPropertyPage : Sage.MMSAdmin.Extensibility.ISAAPropertyPage
    {
        public Sage.MMSAdmin.Extensibility.BasePropertyForm GetPropertyForm(Sage.MMSAdmin.Extensibility.PageIsDirtyCallback callback)
        {
            return new ProtxPaymentProviderForm(callback);
        }
    }
}
