using System.Web.Services;
using System.Web.Services.Protocols;
using System.Xml.Serialization;

namespace Sage.ERPWebServices.SAA.Adapter.WebService
{
    /// <summary>
    /// SOAP client of the admin site's payment-provider configuration service.
    /// </summary>
    [WebServiceBinding(Name = "CyraliaPaymentProviderConfigurationServiceSoap", Namespace = Namespace)]
    public class PaymentProviderConfigurationService : SoapHttpClientProtocol
    {
        public const string Namespace = "http://vendor.example/Accounts200/SAA";

        public LogonInfo LogonInfoValue;

        [SoapDocumentMethod(Namespace + "/Login", RequestNamespace = Namespace, ResponseNamespace = Namespace)]
        public UserInfo Login(string loginName, string passwordPlainText)
        {
            return (UserInfo)Invoke("Login", new object[] { loginName, passwordPlainText })[0];
        }

        [SoapHeader("LogonInfoValue")]
        [SoapDocumentMethod(Namespace + "/GetPaymentURLByTransactionType", RequestNamespace = Namespace, ResponseNamespace = Namespace)]
        public PaymentProviderURL GetPaymentURLByTransactionType(int CompanyNumber, string TransactionType)
        {
            return (PaymentProviderURL)Invoke("GetPaymentURLByTransactionType", new object[] { CompanyNumber, TransactionType })[0];
        }

        [SoapHeader("LogonInfoValue")]
        [SoapDocumentMethod(Namespace + "/GetVendorName", RequestNamespace = Namespace, ResponseNamespace = Namespace)]
        public string GetVendorName(int CompanyNumber)
        {
            return (string)Invoke("GetVendorName", new object[] { CompanyNumber })[0];
        }

        [SoapHeader("LogonInfoValue")]
        [SoapDocumentMethod(Namespace + "/GetPaymentProviderName", RequestNamespace = Namespace, ResponseNamespace = Namespace)]
        public string GetPaymentProviderName(int CompanyNumber)
        {
            return (string)Invoke("GetPaymentProviderName", new object[] { CompanyNumber })[0];
        }

        [SoapHeader("LogonInfoValue")]
        [SoapDocumentMethod(Namespace + "/GetRemoteUserCredentials", RequestNamespace = Namespace, ResponseNamespace = Namespace)]
        public UserCredentials GetRemoteUserCredentials()
        {
            return (UserCredentials)Invoke("GetRemoteUserCredentials", new object[0])[0];
        }
    }

    [XmlType(Namespace = PaymentProviderConfigurationService.Namespace)]
    [XmlRoot(Namespace = PaymentProviderConfigurationService.Namespace)]
    public class LogonInfo : SoapHeader
    {
        public string SessionID;
        public string UserName;
    }

    [XmlType(Namespace = PaymentProviderConfigurationService.Namespace)]
    public class UserInfo
    {
        public string SessionID;
        public string UserName;
    }

    [XmlType(Namespace = PaymentProviderConfigurationService.Namespace)]
    public class PaymentProviderURL
    {
        public string TransactionType;
        public string ServiceURL;
    }
}
