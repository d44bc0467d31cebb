using System;
using Sage.ERPWebServices.SAA.Adapter.WebService;

namespace Sage.ERPWebServices.SAA.Adapter
{
    /// <summary>
    /// Error numbers the card processors report; each is the number of its message in the card
    /// processing error resource (CardProcessingErrorProvider).
    /// </summary>
    public static class ErrorCodes
    {
        public const short VendorNameNotSupplied = 1;
        public const short AmountOutOfRange = 2;
        public const short DescriptionTooLong = 3;
        public const short CardHolderNameTooLong = 4;
        public const short BillingAddressTooLong = 5;
        public const short BillingPostCodeTooLong = 6;
        public const short RelatedProcessorTransactionIdInvalid = 9;
        public const short RelatedTransactionIdInvalid = 10;
        public const short RelatedSecurityKeyInvalid = 11;
        public const short RelatedAuthNumberInvalid = 12;
        public const short CardNumberInvalid = 15;
        public const short NoCurrency = 20;
        public const short CardProcessorError = 21;
        public const short CardAuthorisationFailed = 22;
        public const short UnrecognisedTransactionType = 24;
        public const short UnableToFindCardProcessorServiceUri = 29;
    }

    /// <summary>
    /// Where the admin site's service is: Url is the address of its admin service, and the
    /// payment-provider configuration service sits beside it.
    /// </summary>
    public class SAAServiceSettings
    {
        private static readonly SAAServiceSettings _current = new SAAServiceSettings();

        public static SAAServiceSettings Current
        {
            get { return _current; }
        }

        public string Url { get; set; }
    }

    /// <summary>
    /// Login of the online payments user held by the admin site.
    /// </summary>
    public class UserCredentials
    {
        public string LoginName { get; set; }
        public string Password { get; set; }
    }

    /// <summary>
    /// Calls the payment-provider configuration service: Logon opens a session that the other
    /// calls carry in their logon header.
    /// </summary>
    public static class OnlinePaymentConfigurationAPI
    {
        private const string SERVICE_PAGE = "CyraliaPaymentProviderConfigurationService.asmx";

        private static LogonInfo _logonInfo;

        public static void Logon(string userName, string password)
        {
            UserInfo user = CreateService(null).Login(userName, password);
            if (user == null || string.IsNullOrEmpty(user.SessionID))
            {
                throw new UnauthorizedAccessException("The payment-provider configuration service refused the logon of " + userName + ".");
            }
            _logonInfo = new LogonInfo { SessionID = user.SessionID, UserName = userName };
        }

        public static string GetVendorName(int companyNumber)
        {
            return CreateService(_logonInfo).GetVendorName(companyNumber);
        }

        public static string GetPaymentProviderName(int companyNumber)
        {
            return CreateService(_logonInfo).GetPaymentProviderName(companyNumber);
        }

        public static UserCredentials GetOnlinePaymentsUser()
        {
            return CreateService(_logonInfo).GetRemoteUserCredentials();
        }

        public static PaymentProviderURL GetPaymentURLByTransactionType(int companyNumber, string transactionType)
        {
            return CreateService(_logonInfo).GetPaymentURLByTransactionType(companyNumber, transactionType);
        }

        private static PaymentProviderConfigurationService CreateService(LogonInfo logonInfo)
        {
            if (string.IsNullOrEmpty(SAAServiceSettings.Current.Url))
            {
                throw new InvalidOperationException("SAAServiceSettings.Current.Url is not set.");
            }
            PaymentProviderConfigurationService service = new PaymentProviderConfigurationService();
            service.Url = new Uri(new Uri(SAAServiceSettings.Current.Url), SERVICE_PAGE).ToString();
            service.LogonInfoValue = logonInfo;
            return service;
        }
    }
}
