/*
 * Declares the SOAP contract for payment provider configuration. It covers provider URLs,
 * live-account checks, vendor and provider names per company number, remote user credentials and
 * login. Every operation returns a ResultInfoHeader. All except Login also declare an inbound
 * LogonInfoHeader, so Login is the one call declared without that header.
 */
using System.Web;
using System.Web.Services.Protocols;
using Sage.MMSAdmin.AdminAPI;
using System.Web.Services;
using Sage.MMSAdmin.Extensibility;

[WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]
[WebService(Namespace = "http://vendor.example/Suite/SAA")]
internal interface ICyraliaPaymentProviderConfigurationService
{
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    Sage.MMSAdmin.Extensibility.URLResponseDetail GetPaymentProviderURLs(int CompanyNumber);

    [WebMethod]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    Sage.MMSAdmin.Extensibility.PaymentProviderURL GetPaymentURLByTransactionType(int CompanyNumber, string TransactionType);

    [WebMethod]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    bool IsLiveAccount(int CompanyNumber);

    /// <summary>
    /// Has no parameters, so the inbound LogonInfoHeader is the only request data declared for it.
    /// </summary>
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    Sage.MMSAdmin.DBLayer.UserCredentials GetRemoteUserCredentials();

    /// <summary>
    /// Takes the password in plain text as a SOAP parameter and declares no inbound logon header.
    /// </summary>
    [WebMethod]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    Sage.MMSAdmin.DBLayer.UserInfo Login(string loginName, string passwordPlainText);

    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    string GetVendorName(int CompanyNumber);

    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [WebMethod]
    string GetPaymentProviderName(int CompanyNumber);
}
