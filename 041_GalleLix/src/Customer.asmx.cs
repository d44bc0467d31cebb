using System;
using System.Web;
using System.Web.UI;
using System.Web.Services;
using System.Web.Services.Protocols;

using Sage.Web.Services.BusinessLogic;
using Sage.Web.Services.Framework;
using Sage.Web.Services.DataObjects;
       


using GalleLix;

/// <summary>
/// Web service returning customer information.
/// </summary>
[WebService(Namespace="http://tempuri.org/")]
[WebServiceBinding(ConformsTo=WsiProfiles.BasicProfile1_1)]
public class Customer : System.Web.Services.WebService
{
    #region Web Methods

    #region Constant Definition
    /// <summary>
    /// Names the public field that receives SOAP headers the service does not declare; the
    /// SoapHeader attribute binds to it by this exact name.
    /// </summary>
    private const string SOAP_HEADER_UNKNOWN_HEADERS = "unknownHeaders";
    /// <summary>
    /// Must match the name of the public HeaderInfo field so the credentials header binds to it.
    /// </summary>
    private const string SOAP_HEADER_INFO = "HeaderInfo";
    #endregion
    
    #region Private Members
    // The CRMIntegration object providing the actual implementation of the Web
    // methods.
    private FensaTecIntegration _oCRMIntegration;
    #endregion

    #region Public Members
    // The unknown SOAP headers.
    public SoapUnknownHeader[] unknownHeaders;

    // The SOAP header containing the user login and password credentials.
    public CheckHeader HeaderInfo = new CheckHeader();
    #endregion
    

    /// <summary>
    /// Return information about customer/contact with the given reference.
    /// </summary>
    ///
    /// <param name="customerReference"> 
    /// The reference of the customer to look up.
    /// </param>
    ///
    [WebMethod(EnableSession=true)]
    [SoapHeader("HeaderInfo")]
    [SoapHeader(SOAP_HEADER_UNKNOWN_HEADERS)]
    public CustomerInfo GetCustomerInformation(
        string customerReference)
    {
        // The reference is logged as supplied, before any credentials are checked.
        Logger.Debug(string.Format("Customer.GetCustomerInformation({0})",
            customerReference
        ));

        // Starts as null so the finally block can tell that no session was opened when OpenSession
        // itself fails.
        CyraliaSessionContext objSession = null;
        CustomerInfo objCustomerInfo;
        
        try
        {                        
            //Open session
            objSession = CRMIntegration.OpenSession(
                HeaderInfo.UserName,
                HeaderInfo.Password,
                HeaderInfo.CompanyName,
                HeaderInfo.SessionId
            );

            //Return the data
            objCustomerInfo = CRMIntegration.GetCustomerInfo(
                objSession, customerReference
            );
        }
        catch (Exception exc)
        {
            Logger.Error("Error in GetCustomerInformation.", exc);
            // Every failure reaches the SOAP client as a server fault carrying only the inner
            // message; the full exception and stack are kept in the log above.
            throw new SoapException("Error in GetCustomerInformation: " + exc.Message,
                SoapException.ServerFaultCode);
        }
        finally
        {            
            // The finally block runs on success and on failure, so the session context is reset
            // even when OpenSession threw and objSession is still null; the header's session id is
            // passed alongside it for that case.
            CRMIntegration.ResetSessionContext(objSession, HeaderInfo.SessionId);
        }

        Logger.Debug("Customer.GetCustomerInformation called successfully.");

        return objCustomerInfo;
    }

    #endregion


    #region Properties
    /// <summary>
    /// Lazily creates the integration object on first use within this service instance, rooted at
    /// the application's physical path.
    /// </summary>
    private FensaTecIntegration CRMIntegration
    {
        get
        {
            if (this._oCRMIntegration == null)
            {
                //Create a new instance of the FensaTecIntegration class based on the 
                //current application path.
                this._oCRMIntegration = new FensaTecIntegration(Server.MapPath(null));
            }
            return this._oCRMIntegration;
        }
    }
    #endregion
}
