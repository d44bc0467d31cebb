using System;
using Sage.ERPWebServices.SAA.Adapter;
using CalbeLor.SAA.Client;
using CalbeLor.SAA.Client.WebService;

namespace Sage.Web.Services.BusinessLogic
{
    /// <summary>
    /// Class for providing access to settings and resources used by
    /// the credit card processing.
    /// </summary>
    public class CardProcessingSAASettings
    {
        #region constants
        /// <summary>
        /// This constant is not used in the methods shown.
        /// </summary>
        private const string ADMIN_CARD_PROCESSING_URL = "AdminCardProcessingURL";
        #endregion

        /// <summary>
        /// Constructor includes work to set up static fields for use by other classes
        /// </summary>
        /// <param name="userName">SAA User Name configured for Online Payments in Admin</param>
        /// <param name="password">SAA Password configured for Online Payments in Admin</param>
        public CardProcessingSAASettings(string userName, string password)
        {
            try
            {
                // The service URL and logon are set on shared static state, so each new instance
                // changes them for the whole process.
                SAAServiceSettings.Current.Url = SAAClientAPI.GetServiceAddress(ServiceTypeEnum.Admin);
                // If either the address lookup or the logon fails, the error is replaced by a
                // CardProcessingConfigurationException and the original exception is discarded.
                OnlinePaymentConfigurationAPI.Logon(userName, password);
            }
            catch (Exception)
            {
                throw new CardProcessingConfigurationException();
            }

        }

        #region public methods
        public string GetVendorName(int companyId)
        {
            try
            {
                // Any lookup failure, such as an unknown company, is reported as the same
                // configuration exception.
                return OnlinePaymentConfigurationAPI.GetVendorName(companyId);
            }
            catch (Exception)
            {
                throw new CardProcessingConfigurationException();
            }
        }

        public string GetPaymentProviderName(int companyId)
        {
            try
            {
                return OnlinePaymentConfigurationAPI.GetPaymentProviderName(companyId);
            }
            catch (Exception)
            {
                throw new CardProcessingConfigurationException();
            }
        }

        /// <summary>
        /// The credentials are copied into a local struct, so callers never depend on the API's
        /// UserCredentials type.
        /// </summary>
        public RemoteUserCredentials GetRemoteUserCredentials()
        {
            try
            {
                UserCredentials sageUser = OnlinePaymentConfigurationAPI.GetOnlinePaymentsUser();

                // Copy the credentials to a new object to hide implementation details
                // and to protect against API changes.
                return new RemoteUserCredentials
                {
                    UserName = sageUser.LoginName,
                    Password = sageUser.Password
                };
            }
            catch (Exception)
            {
                throw new CardProcessingConfigurationException();
            }

        }
        #endregion

        /// <summary>
        /// This is a value type, so every assignment gives an independent copy of the name and
        /// password.
        /// </summary>
        public struct RemoteUserCredentials
        {
            public string UserName;
            public string Password; 
        }

    }

    public class CardProcessingConfigurationException : Exception
    {
        /// <summary>
        /// The fixed message points the user to the online payments setup in System Administration,
        /// whatever the underlying cause was.
        /// </summary>
        public CardProcessingConfigurationException()
            : base("Unable to retrieve card processing settings. Please check online payments has been configured correctly in Sage 200 System Administration.")
        {
        }
    }
}
