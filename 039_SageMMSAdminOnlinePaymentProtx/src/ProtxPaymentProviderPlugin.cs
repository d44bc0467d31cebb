using System;
using Sage.MMSAdmin.Extensibility;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Xml.XPath;
using System.Drawing;
using System.Diagnostics;
using Sage.MMSAdmin.Util;

/// <summary>
/// Provides the Implementation for the Protx Payment Provider
/// </summary>
namespace Sage.MMSAdmin.OnlinePayment.Protx
{
    /// <summary>
    /// Provides the main implementation for the access methods to the Protx VPS.
    /// </summary>
    /// <remarks>Implements the mandated ISAAOnlinePaymentProviderPlugin interface.</remarks>
    public class ProtxPaymentProviderPlugin : ISAAOnlinePaymentProviderPlugin
    {
        #region ISAAExtensibilityPlugin Members

        private string _strAdminUser = string.Empty;
        /// <summary>
        /// Gets or sets the administration user.
        /// </summary>
        /// <value>The admin user.</value>
        public string AdminUser
        {
            [DebuggerStepThrough]
            get
            {
                return _strAdminUser;
            }

            [DebuggerStepThrough]
            set
            {
                _strAdminUser = value;
            }
        }


        string _strAdminPassword;
        /// <summary>
        /// Gets or sets the administration password.
        /// </summary>
        /// <value>The admin password.</value>
        public string AdminPassword
        {
            [DebuggerStepThrough]
            get
            {
                return _strAdminPassword;
            }

            [DebuggerStepThrough]
            set
            {
                _strAdminPassword = value;
            }
        }
        #endregion
        #region ISAAPlugin Members
        /// <summary>
        /// Gets the type of the plugin.
        /// </summary>
        /// <value>The type of the plugin.</value>
        /// <remarks>Always returns SAAPluginType.OnlinePaymentProvider.</remarks>
        public SAAPluginType PluginType
        {
            get { return SAAPluginType.OnlinePaymentProvider; }
        }

        /// <summary>
        /// Gets the name of the plugin.
        /// </summary>
        /// <value>The Website name will be presented to the user.</value>
        public string PluginName
        {
            get { return "Protx"; }
        }

        /// <summary>
        /// Gets the plugin description, displayed when the plugin is selected.
        /// </summary>
        /// <value>Short text explanation about the plugin.</value>
        public string PluginDescription
        {
            get { return "Sage Pay"; }
        }

        /// <summary>
        /// Gets if the plugin has an additional property page.
        /// </summary>
        /// <value><c>true</c> if have property page; otherwise, <c>false</c>.</value>
        public bool HaveParametersPage
        {
            get { return true; }
        }

        #endregion
        #region SAA member methods

        /// <summary>
        /// Creates a full right user.
        /// </summary>
        /// <param name="userName">String containing the user name of the new user.</param>
        /// <param name="userPassword">String containing the user password of the new user.</param>
        /// <returns>The response detail of the user creation.</returns>
        public ResponseDetail CreateFullRightsUser(string userName, string userPassword)
        {
            // Passes the current LiveAccount flag through, so the new user is created on whichever
            // gateway, test or live, this instance points at.
            return ProtxPaymentProviderService.CreateFullRightsUser(this.AdminUser, this.AdminPassword, this.VendorName, userName, userPassword, this.LiveAccount);
        }

        #endregion

        #region ISAAOnlinePaymentProvider Members

        public URLResponseDetail GetURLs()
        {
            // Each service call passes the four connection values, so SetParameters or the setters
            // must run first.
            return ProtxPaymentProviderService.GetURLs(AdminUser, AdminPassword, VendorName, LiveAccount);
        }

        public URLResponseDetail GetURLByTransactionType(string transactionType)
        {
            // The transaction type string is passed to the service unchanged, as in the "PAYMENT"
            // and "REFUND" calls the form makes.
            return ProtxPaymentProviderService.GetURLByTransactionType(AdminUser, AdminPassword, VendorName, transactionType, LiveAccount);
        }

        public void SetParameters(string xmlParameters)
        {
            // The stored XML is the only source of these four values; any field it omits falls
            // back to the parameter class defaults.
            ProtxPaymentProviderParameters parameters = SerializationHelper.Deserialize<ProtxPaymentProviderParameters>(xmlParameters);
            this.VendorName = parameters.ProtxVendorName;
            // Only LiveAccount counts as live, so both NoAccount and TestAccount route calls to
            // the test gateway.
            this.LiveAccount = parameters.AccountStatus == ProtxAccountStatus.LiveAccount;
            // The created gateway user, not the vendor admin, becomes the admin identity for every
            // later service call from this plugin.
            AdminUser = parameters.AccountUserName;
            AdminPassword = parameters.AccountUserPassword;
        }

        /// <summary>
        /// Starts as an empty string, not null, so calls made before SetParameters send an empty
        /// vendor name.
        /// </summary>
        string _strVendorName = string.Empty;
        public string VendorName
        {
            [DebuggerStepThrough]
            get
            {
                return _strVendorName;
            }
            [DebuggerStepThrough]
            set
            {
                _strVendorName = value;
            }
        }

        /// <summary>
        /// Defaults to the test gateway until SetParameters or the setter says otherwise.
        /// </summary>
        bool _bLiveAccount = false;
        public bool LiveAccount
        {
            [DebuggerStepThrough]
            get
            {
                return _bLiveAccount;
            }
            [DebuggerStepThrough]
            set
            {
                _bLiveAccount = value;
            }
        }

        /// <summary>
        /// Gets the merchant accounts.
        /// </summary>
        public MerchantAccountsResponseDetail GetMerchantAccounts()
        {

            // Uses the same admin, vendor and live settings as the other service calls.
            return ProtxPaymentProviderService.GetMerchantAccounts(AdminUser, AdminPassword, VendorName, LiveAccount);

        }

        public string ProviderWebPage
        {
            get
            {
                return "http://www.payment-gateway.example/provider/";
            }
        }

        public Image ProviderIcon
        {
            get
            {
                return txtRes.SagePayImage;
            }
        }

        #endregion

        #region ISAAOnlinePaymentProviderPlugin Members


        public ISAAPropertyPage GetPropertyPageForm()
        {
            // A new page is returned on every call, so no state is shared between pages.
            return new ProtxPaymentProviderPropertyPage();
        }
        #endregion
    }
}
