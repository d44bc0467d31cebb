/*
 * Exposes one SOAP method that opens an integration session from the credentials in the HeaderInfo
 * SOAP header, asks the integration object for price data and returns it. The session is reset in
 * a finally block whether or not the call succeeded. Any failure is logged and rethrown as a SOAP
 * server fault. The integration object is created lazily from the application's physical path and
 * reused for the rest of this instance's life.
 */
using System;
using System.Web;
using System.Web.Services;
using System.Web.Services.Protocols;
using Sage.Web.Services;
using Sage.Web.Services.DataObjects;

[WebService(Namespace = "http://www.sage.example")]
[WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]

public class SagePriceService : System.Web.Services.WebService
{
    public SagePriceService()
    {
    }

    /// <summary>
    /// Returns the price information for the given request.
    /// </summary>
    /// <returns>Response object containing the price information.</returns>
    [WebMethod(EnableSession = true)]
    [SoapHeader("unknownHeaders")]
    [SoapHeader("HeaderInfo")]
    public PriceServiceResponse GetPriceServiceInformation(PriceServiceInformation priceInformation)
    {
        Sage.Web.Services.Framework.Logger.Debug(string.Format("FensaTec.GetPriceServiceInformation({0})", priceInformation));

        // Create a response object to return data.
        Sage.Web.Services.PriceServiceResponse response = null;
        CyraliaSessionContext sessionContext = null;

        try
        {
            // Open the session.
            sessionContext = CRMIntegration.OpenSession(HeaderInfo.UserName, HeaderInfo.Password, HeaderInfo.CompanyName, HeaderInfo.SessionId);

            // Get the price information
            response = CRMIntegration.GetPriceServiceInformation(sessionContext, priceInformation);
        }
        catch (Exception ex)
        {
            string error = string.Format("Error in GetPriceServiceInformation: {0}", ex.Message);
            Sage.Web.Services.Framework.Logger.Error(error, ex);
            // Wrapping the error in a SoapException with ServerFaultCode gives the client a
            // server-side fault that carries the message.
            throw new SoapException(error, SoapException.ServerFaultCode, ex);
        }
        finally
        {
            CRMIntegration.ResetSessionContext(sessionContext, HeaderInfo.SessionId);
        }

        Sage.Web.Services.Framework.Logger.Debug("FensaTec.GetPriceServiceInformation called successfully.");
        return response;
    }

    private const string SOAP_HEADER_UNKNOWN_HEADERS = "unknownHeaders";
    /// <summary>
    /// ASP.NET fills this with any SOAP headers the method did not declare, matching it by the
    /// field name given in the SoapHeader attribute.
    /// </summary>
    public SoapUnknownHeader[] unknownHeaders;

    private const string SOAP_HEADER_INFO = "HeaderInfo";
    public CheckHeader HeaderInfo = new CheckHeader();

    FensaTecIntegration _oCRMIntegration;
    private FensaTecIntegration CRMIntegration
    {
        get
        {
            if (_oCRMIntegration == null)
            {
                _oCRMIntegration = new FensaTecIntegration(Server.MapPath(null));
            }

            return _oCRMIntegration;
        }
    }
}
