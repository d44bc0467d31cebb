/*
 * Web service for card processing. GetTransactionID hands out a fresh GUID string and keeps no
 * state. ProcessTransaction builds a coordinator for the request and opens an integration session
 * with credentials from that coordinator's settings. It then runs the request and turns any
 * exception into a GatewayError response instead of throwing. The session is keyed by the ASP.NET
 * session ID, and it is reset and closed after every call. The integration object is created
 * lazily, once per service instance.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Web.Services;
using Sage.Accounting.SystemManager;
using Sage.ObjectStore;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;
using Sage.Accounting.Common;
using Sage.Web.Services.BusinessLogic;
using Sage.Web.Services.CardProcessing.Common;
using System.Web.Services.Protocols;
using System.Data.SqlClient;


[WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]
[WebService(Namespace = "http://www.cardservices.example")]
public class SageCardProcessing : System.Web.Services.WebService
{
    /// <summary>
    /// Stays null until the CRMIntegration property first needs it.
    /// </summary>
    FensaTecIntegration _oCRMIntegration = null;
    #region Constructors

    public SageCardProcessing()
    {

    }

    #endregion

    #region Instance methods

    /// <summary>
    /// Handles the getting of the current transaction ID.
    /// </summary>
    /// <returns>Returns teh Transaction ID</returns>
    [WebMethod]
    public string GetTransactionID()
    {
        // Each call returns a new GUID, which is not recorded anywhere.
        return System.Guid.NewGuid().ToString();
    }

    /// <summary>
    /// Actual method which performs the card processing transaction
    /// </summary>
    /// <returns></returns>
    [WebMethod(EnableSession = true)]
    public CardProcessingResponse ProcessTransaction(CardProcessingRequest oRequest)
    {
        Logger.Debug(string.Format("SageCardProcessing.ProcessTransaction({0})", oRequest));
        CardProcessingResponse oResponse = new CardProcessingResponse();

        CyraliaSessionContext oSageSession = null;

        // This ID keys the open, reset and close calls, which is why the method enables session
        // state.
        string sessionID = Session.SessionID;

        try
        {
            CardProcessingCoordinator oProcessor = new CardProcessingCoordinator(oRequest);

            CardProcessingSAASettings.RemoteUserCredentials credentials = oProcessor.SAASettings.GetRemoteUserCredentials();

            // If the coordinator or its settings throw before this line, oSageSession is still
            // null when the finally block runs.
            oSageSession = CRMIntegration.OpenSession(credentials.UserName, credentials.Password, oRequest.CompanyName,
                sessionID);

            // call whole object method to process the request
            oResponse = oProcessor.ProcessRequest();
        }
        //If the integration is not setup correctly act as a switch.
        catch (CardProcessingConfigurationException configException)
        {
            // For configuration errors, the raw message goes into both ErrorMessage and
            // StatusDetail.
            Logger.Error("Error in ProcessTransaction.", configException);
            oResponse.Status = CardTransactionStatusEnum.GatewayError;
            oResponse.ErrorCode = (short)CardProcessingErrorProvider.ErrorCodes.GatewayConnectionException;
            oResponse.ErrorMessage = configException.Message;
            oResponse.StatusDetail = configException.Message;
        }
        catch (Exception ex)
        {
            Logger.Error("Error in ProcessTransaction.", ex);
            oResponse.Status = CardTransactionStatusEnum.GatewayError;

            oResponse.ErrorCode = (short)CardProcessingErrorProvider.ErrorCodes.GatewayConnectionException;
            // Other errors get the provider's standard message for the code, and the raw message
            // appears only in StatusDetail.
            oResponse.ErrorMessage = CardProcessingErrorProvider.GetErrorMessage(oResponse.ErrorCode);
            oResponse.StatusDetail = ex.Message;
        }
        finally
        {
            // This runs on success and on failure alike, resetting the context before closing the
            // session.
            CRMIntegration.ResetSessionContext(oSageSession, sessionID);
            CRMIntegration.CloseSession(sessionID);
        }

        // This is also logged after a caught error, because failures come back in the response
        // rather than as exceptions.
        Logger.Debug("SageCardProcessing.ProcessTransaction called successfully.");
        return oResponse;
    }

    #endregion

    #region Properties

    private FensaTecIntegration CRMIntegration
    {
        get
        {

            // Built from Server.MapPath(null) on first use and reused for the rest of this
            // instance's life.
            if (_oCRMIntegration == null)
                _oCRMIntegration = new FensaTecIntegration(Server.MapPath(null));

            return _oCRMIntegration;
        }
    }



    #endregion

}
