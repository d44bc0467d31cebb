using System;
using System.Xml.Serialization;
using System.Web.Services;
using System.Web.Services.Protocols;
using Sage.Web.Services.Framework;
using Sage.Web.Services.Framework.Data;
using Sage.Web.Services.DataObjects;
using System.Xml.Schema;
using System.Data;
using Sage.Web.Services.BusinessLogic;
using System.Web;
using System.Diagnostics;
using Sage.Web.Services.CardProcessing.Common;

/// <summary>
/// Web service that the CRM calls to reach the accounting system. Every web method logs its inputs,
/// wraps any failure in a SoapException with a server fault code and, where it opens an ERP
/// context, resets that context in a finally block.
/// </summary>
[WebService(Namespace = "http://www.vendor.example")]
[WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]
public class FensaTec : System.Web.Services.WebService
{

    #region constructors
    public FensaTec()
    {
    }
    #endregion constructors

    #region public methods

    /// <summary>
    /// Method to open up new session for CyraliaERP Account. It will first authenticate user with ERP.
    /// If authenticated, a valid sessionkey will return else exception is thrown back to client.
    /// </summary>
    [WebMethod(EnableSession = true)] //we have to make this flag enabled in order to creare new session.
    [SoapHeader("HeaderInfo")]
    [SoapHeader("CustomisationVersionInformation", Direction = SoapHeaderDirection.Out)]
    [SoapHeader("unknownHeaders")]
    [SoapHeader("SchemaVersionInformation", Direction = SoapHeaderDirection.Out)]
    public SessionOpenResult OpenSession() 
    {
        // HeaderInfo is dereferenced before the try block, so a failure here is not wrapped in a
        // SoapException.
        Logger.GetLogger().Debug(string.Format("({0})", this.HeaderInfo.ToString()));
        CyraliaSessionContext oERPContext = null;
        SessionOpenResult oResult = null;
        try
        {
            oResult = new SessionOpenResult();
            // FensaTec actually has a weird and wonderful way of handling concurrency and SessionInfo
            // so for the purposes of compatability we are going to mimic it here
            this.HeaderInfo.SessionId = this.Session.SessionID;
            // The session id used here is the ASP.NET one, and EnableSession on this method is
            // what makes Session available.
            oERPContext = CRMIntegration.OpenSession(this.HeaderInfo.UserName,
                                                            this.HeaderInfo.Password,
                                                            this.HeaderInfo.CompanyName,
                                                            this.Session.SessionID);
            this.SchemaVersionInformation.VersionNumber = Sage.Web.Services.Framework.ConfigurationService.GetString(SCHEMA_VERSION_NUMBER_ATTRIBUTE);
            this.CustomisationVersionInformation.VersionNumber = Sage.Web.Services.Framework.ConfigurationService.GetString(CUSTOMISATION_VERSION_NUMBER_ATTRIBUTE);
            // The client gets back the ASP.NET session id as its key, and the same value was
            // passed to OpenSession above.
            oResult.SessionKey = this.Session.SessionID;
            Logger.GetLogger().Debug("Complete");
            return oResult;
        }
        catch(Exception e)
        {
            Logger.GetLogger().Error(e.Message, e);
            throw new SoapException("FensaTec.OpenSession: Unable to open session: " + e.Message, SoapException.ServerFaultCode);
        }
        finally
        {
            // This runs on success and on failure alike. oERPContext is still null if OpenSession
            // threw, so ResetSessionContext is handed null in that case.
            CRMIntegration.ResetSessionContext(oERPContext, this.Session.SessionID);
        }
    }

    /// <summary>
    /// This method close session for sessionkeyid passed as a parameter.
    /// </summary>
    [WebMethod]
    [SoapHeader("HeaderInfo")]
    [SoapHeader("unknownHeaders")]
    public void CloseSession(string SessionKey)
    {
        // This method does not enable session state, so it works only from the key passed in and
        // never touches this.Session.
        Logger.GetLogger().Debug(string.Format("({0})", SessionKey));
        try
        {
            CRMIntegration.CloseSession(SessionKey);
            Logger.GetLogger().Debug("Complete");
        }
        catch (Exception e)
        {
            Logger.GetLogger().Error(e.Message, e);
            throw new SoapException("Unable to close session: " + e.Message, SoapException.ServerFaultCode);
        }
    }

    /// <summary>
    /// This method return the Authentication scheme for the user credentials passed in the soap header entry called as HeaderInfo
    /// </summary>
    /// <returns>Return authentication schema for the user.</returns>
    [WebMethod(EnableSession = true)]
    [SoapHeader("HeaderInfo")]
    [SoapHeader("unknownHeaders")]
    public AuthenticationResult GetAuthenticationScheme() 
    {
        Logger.GetLogger().Debug(string.Empty);
        try
        {
            AuthenticationResult oResult = CRMIntegration.GetAuthenticationScheme(this.HeaderInfo);
            Logger.GetLogger().Debug("Complete");
            return oResult;
        }
        catch (Exception e)
        {
            Logger.GetLogger().Error(e.Message, e);
            throw new SoapException("Error in FensaTec.GetAuthenticationScheme: " + e.Message, SoapException.ServerFaultCode);
        }
    }

    /// <summary>
    /// This Method returns the configuration for the settings specified in the soap header.
    /// </summary>
    /// <returns>Configuration information about FensaTec.</returns>
    [WebMethod(EnableSession = true)]
    [SoapHeader("HeaderInfo")]
    [SoapHeader("unknownHeaders")]
    public Configuration GetConfiguration() 
    {
        Logger.GetLogger().Debug(string.Empty);
        try
        {
            Configuration config = CRMIntegration.GetConfiguration(this.HeaderInfo);
            Logger.GetLogger().Debug("Complete");
            return config;
        }
        catch(Exception e)
        {
            Logger.GetLogger().Error(e.Message, e);
            throw new SoapException("Error in GetConfiguration: " + e.Message, SoapException.ServerFaultCode);
        }
    }

    /// <summary>
    /// This method is call when you want to fetch Cyralia Customisations currently configured 
    /// to the user database.
    /// </summary>
    [WebMethod(EnableSession = true)]
    [SoapHeader("HeaderInfo")]
    [SoapHeader("unknownHeaders")]
    public ERPCustomisations GetCustomisations() 
    {
        Logger.GetLogger().Debug(string.Empty);
        try
        {
            ERPCustomisations oResult = CRMIntegration.GetCustomisations(this.HeaderInfo);
            Logger.GetLogger().Debug("Complete");
            return oResult;
        }
        catch(Exception e)
        {
            Logger.GetLogger().Error(e.Message, e);
            throw new SoapException("Error in GetCustomisations: " + e.Message, SoapException.ServerFaultCode);
        }
    }

    /// <summary>
    /// This method is used to get the changelog from ERP for their OOTB entities.
    /// </summary>
    /// <param name="EntityName">EntityName for which changelog have to be fetched.</param>
    /// <param name="Token">Token for which changelog have to be fetched.</param>
    /// <param name="LastIdentity">Last identity passed on to the integration layer.</param>
    /// <returns>Change log along with synch token for session, entity & token specified.</returns>
    [WebMethod(EnableSession = true)]
    [SoapHeader("HeaderInfo")]
    [SoapHeader("unknownHeaders")]
    public ChangeLog GetChangeLog(string EntityName, string Token, string LastIdentity)
    {
        Logger.GetLogger().Debug(string.Format("({0}, {1}, {2})",
                                                EntityName,
                                                Token,
                                                LastIdentity));
        CyraliaSessionContext oERPContext = null;
        try
        {
            // Unlike OpenSession, this uses the session id sent in the header. It will be whatever
            // the client sent, which may be empty.
            oERPContext = CRMIntegration.OpenSession(this.HeaderInfo.UserName,
                                                     this.HeaderInfo.Password,
                                                     this.HeaderInfo.CompanyName,
                                                     this.HeaderInfo.SessionId);
            ChangeLog oResult = CRMIntegration.GetChangeLog(oERPContext, EntityName, Token, LastIdentity);
            Logger.GetLogger().Debug("Complete");
            return oResult;
        }
        catch (Exception e)
        {
            Logger.GetLogger().Error(e.Message, e);
            throw new SoapException("Error in GetChangeLog: " + e.Message, SoapException.ServerFaultCode);
        }
        finally
        {
            // The context is reset with the same header session id it was opened with, and the two
            // must match.
            CRMIntegration.ResetSessionContext(oERPContext, this.HeaderInfo.SessionId);
        }
    }

    /// <summary>
    /// This method will do all CRUD(create/read/update/delete) operations for OOTB entities. It is also used to 
    /// synchronize data on demand if session is from CRM. According to transaction action supplied OOTB
    /// entity method will be called with action supplied.
    /// </summary>
    /// <param name="EntityName">On which any of CRUD(create/read/update/delete) operation will befrom peformed.</param>
    /// <param name="TransactionData">Array of transactions being requested.</param>
    /// <returns>Return transaction result for supplied transaction data.</returns>
    [WebMethod(EnableSession = true)]
    [SoapHeader("HeaderInfo")]
    [SoapHeader("unknownHeaders")]
    public TransactionResult[] ExecuteTransactions(string EntityName, Transaction[] TransactionData)
    {
        // The array is formatted with its type name, not its contents.
        Logger.GetLogger().Debug(string.Format("({0}, {1})",
                                                EntityName,
                                                TransactionData));
        CyraliaSessionContext oERPContext = null;
        try
        {
            // A context is opened only to authenticate and bind the session. ExecuteTransactions
            // then receives HeaderInfo, not oERPContext.
            oERPContext = CRMIntegration.OpenSession(this.HeaderInfo.UserName,
                                                     this.HeaderInfo.Password,
                                                     this.HeaderInfo.CompanyName,
                                                     this.HeaderInfo.SessionId);
            TransactionResult[] oResult = CRMIntegration.ExecuteTransactions(EntityName, TransactionData, HeaderInfo);
            Logger.GetLogger().Debug("Complete");
            return oResult;
        }
        catch (Exception e)
        {
            Logger.GetLogger().Error(e.Message, e);
            throw new SoapException("Error in ExecuteTransactions: " + e.Message, SoapException.ServerFaultCode);
        }
        finally
        {
            CRMIntegration.ResetSessionContext(oERPContext, this.HeaderInfo.SessionId);
        }
    }

    /// <summary>
    /// This method is responsible for fetching ERP data with supplied filter criteria and also user can specify
    /// view columns and order by column names.
    /// </summary>
    /// <param name="EntityName">For which entity view is requested.</param>
    /// <param name="SelectFields">Fields to be fetched from ERP data.</param>
    /// <param name="SearchFields">Conditions based on which search should performed.</param>
    /// <param name="OrderByFields">Fields on which order by should be done.</param>
    /// <param name="RowsPerPage">Total number of records per page.</param>
    /// <param name="PageNumber">Page number for which records are requested.</param>
    /// <returns>Return ERP data based on search criteria.</returns>
    [WebMethod(EnableSession = true)]
    [SoapHeader("HeaderInfo")]
    [SoapHeader("unknownHeaders")]
    public ViewRealTimeDataResult ViewRealTimeData(string EntityName,
                                                    string[] SelectFields,
                                                    SearchField[] SearchFields,
                                                    OrderFields[] OrderByFields,
                                                    string RowsPerPage,
                                                    string PageNumber)
    {
        Logger.GetLogger().Debug(string.Format("({0}, {1}, {2}, {3}, {4}, {5})",
                                                EntityName,
                                                SelectFields,
                                                SearchFields,
                                                OrderByFields,
                                                RowsPerPage,
                                                PageNumber));
        CyraliaSessionContext oERPContext = null;
        try
        {
            // A missing session id is replaced with a fresh GUID so OpenSession and
            // ResetSessionContext always get a non-empty key. Such a key is used for this call
            // only.
            if (String.IsNullOrEmpty(this.HeaderInfo.SessionId))
            {
                this.HeaderInfo.SessionId = Guid.NewGuid().ToString();
            }
            oERPContext = CRMIntegration.OpenSession(this.HeaderInfo.UserName,
                                                     this.HeaderInfo.Password,
                                                     this.HeaderInfo.CompanyName,
                                                     this.HeaderInfo.SessionId);
            // A null check header is passed on purpose, so the lookup is not tied to the caller's
            // header.
            CheckHeader oCheckHeader = null;
            // int.Parse throws on null or non-numeric text, for example "ten". The exception is
            // caught below and returned as a SOAP fault.
            int rowsPerPage = int.Parse(RowsPerPage);
            int pageNumber = int.Parse(PageNumber);

            ViewRealTimeDataResult oResult = CRMIntegration.ViewRealTimeData(EntityName,
                                            SelectFields,
                                            SearchFields,
                                            OrderByFields,
                                            rowsPerPage,
                                            pageNumber,
                                            oCheckHeader);
            Logger.GetLogger().Debug("Complete");
            return oResult;
        }
        catch (Exception e)
        {
            Logger.GetLogger().Error(e.Message, e);
            throw new SoapException("Error in ViewRealTimeData: " + e.Message, SoapException.ServerFaultCode);
        }
        finally
        {
            CRMIntegration.ResetSessionContext(oERPContext, this.HeaderInfo.SessionId);
        }
    }

    /// <summary>
    /// This method performs the pricing calculations based on information passed in the PricingInformation structure.
    /// The PricingInformation object will then be updated with the pricing results and returned to the caller.
    /// </summary>
    /// <param name="PricingInformation">Price detail information.</param>
    /// <returns>Pricing Information about the price.</returns>
    [WebMethod(EnableSession = true)]
    [SoapHeader("HeaderInfo")]
    [SoapHeader("unknownHeaders")]
    public Pricing CheckPrice(Pricing PricingInformation)
    {
        Logger.GetLogger().Debug(string.Format("({0})", PricingInformation));
        Pricing oResult = null;
        CyraliaSessionContext oERPContext = null;
        try
        {
            if (string.IsNullOrEmpty(this.HeaderInfo.SessionId))
            {
                this.HeaderInfo.SessionId = Guid.NewGuid().ToString();
            }
            oERPContext = CRMIntegration.OpenSession(this.HeaderInfo.UserName,
                                                     this.HeaderInfo.Password,
                                                     this.HeaderInfo.CompanyName,
                                                     this.HeaderInfo.SessionId);
            oResult = CRMIntegration.CheckPrice(PricingInformation, this.HeaderInfo);
            Logger.GetLogger().Debug("Complete");
            return oResult;
        }
        catch (Exception e)
        {
            string strMsg = string.Format("Error in CheckPrice: {0}", e.Message);
            Logger.GetLogger().Error(e.Message, e);
            // Unlike most methods here, the inner exception is kept on the SoapException.
            throw new SoapException(strMsg, SoapException.ServerFaultCode, e);
        }
        finally
        {
            CRMIntegration.ResetSessionContext(oERPContext, this.HeaderInfo.SessionId);
        }
    }

    /// <summary>
    /// This method returns the pricing details for the order details passed in.
    /// </summary>
    /// <param name="OrderDetails">Order detail information.</param>
    /// <returns>Pricing details for the order.</returns>
    [WebMethod(EnableSession = true)]
    [SoapHeader("HeaderInfo")]
    [SoapHeader("unknownHeaders")]
    public PricingDetail GetPricingDetails(OrderDetailInformation OrderDetails)
    {
        Logger.GetLogger().Debug(string.Format("({0})", OrderDetails));
        PricingDetail oResult = null;
        CyraliaSessionContext oERPContext = null;
        try
        {
            if (string.IsNullOrEmpty(this.HeaderInfo.SessionId))
            {
                this.HeaderInfo.SessionId = Guid.NewGuid().ToString();
            }
            oERPContext = CRMIntegration.OpenSession(this.HeaderInfo.UserName,
                                                     this.HeaderInfo.Password,
                                                     this.HeaderInfo.CompanyName,
                                                     this.HeaderInfo.SessionId); 
            // This is the only pricing call that also receives the opened ERP context.
            oResult = CRMIntegration.GetPricingDetails(OrderDetails, this.HeaderInfo, oERPContext);
            Logger.GetLogger().Debug("Complete");
            return oResult;
        }
        catch (Exception e)
        {
            string strMsg = string.Format("Error in GetPricingDetails: {0}", e.Message);
            Logger.GetLogger().Error(e.Message, e);
            throw new SoapException(strMsg, SoapException.ServerFaultCode, e);
        }
        finally
        {
            CRMIntegration.ResetSessionContext(oERPContext, this.HeaderInfo.SessionId);
        }
    }


    #endregion public methods

    #region privates
    /// <summary>
    /// Private reference to CRMIntegration objects
    /// </summary>
    private FensaTecIntegration _oCRMIntegration;
    /// <summary>
    /// The integration layer between FensaTec and Cyralia
    /// </summary>
    private FensaTecIntegration CRMIntegration
    {
        // The integration object is created lazily on first use and then reused for the rest of
        // this instance. It is rooted at the application's physical path.
        get
        {
            if (_oCRMIntegration == null)
            {
                _oCRMIntegration = new FensaTecIntegration(Server.MapPath(null));
            }
            return _oCRMIntegration;
        }
    }

    #endregion privates

    #region fields

    #region constants
    const string SCHEMA_VERSION_NUMBER_ATTRIBUTE = "SchemaVersionNumber";
    const string CUSTOMISATION_VERSION_NUMBER_ATTRIBUTE = "CustomisationVersionNumber";

    /// <summary>
    /// These header names must match the field names below and the SoapHeader attribute strings.
    /// </summary>
    private const string SOAP_HEADER_INFO = "HeaderInfo";
    private const string SOAP_HEADER_SCHEMA_VERSION_INFORMATION = "SchemaVersionInformation";
    private const string SOAP_HEADER_CUSTOMISATION_VERSION_INFORMATION = "CustomisationVersionInformation";
    private const string SOAP_HEADER_UNKNOWN_HEADERS = "unknownHeaders";
    #endregion constants

    #region public fields
    /// <summary>
    /// ASP.NET binds SOAP headers to these public fields by name, so renaming one breaks the header
    /// mapping.
    /// </summary>
    public CheckHeader HeaderInfo = new CheckHeader();
    public SchemaVersionInfo SchemaVersionInformation = new SchemaVersionInfo();
    public CustomisationVersionInfo CustomisationVersionInformation = new CustomisationVersionInfo();
    /// <summary>
    /// Headers the service does not recognise are collected here, so clients that send extra
    /// headers are not rejected.
    /// </summary>
    public System.Web.Services.Protocols.SoapUnknownHeader[] unknownHeaders;
    #endregion public fields

    #endregion fields
}
