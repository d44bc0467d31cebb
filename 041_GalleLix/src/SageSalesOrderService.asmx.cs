using System;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Web.Services;
using System.Web.Services.Protocols;
// ERP Integration starts
using Sage.Web.Services.BusinessLogic;
using Sage.Web.Services.CardProcessing.Common;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;
using Sage.Web.Services.OrderProcessing.OrderCreation;
// ERP Integration ends

//Services are being used to transmit XML messages over SOAP

/// <summary>
/// Web service used to evaluate sales order headers, calculate order line values and create sales orders
/// </summary>

[WebService(Namespace = "http://www.erp-vendor.example")]
[WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]
public class SageSalesOrderService : System.Web.Services.WebService
{
    #region Private Constants

    private const string SOAP_HEADER_UNKNOWN_HEADERS = "unknownHeaders";
    private const string SOAP_HEADER_INFO = "HeaderInfo";

    #endregion

    #region Private Members

    private FensaTecIntegration _oCRMIntegration = null;

    #endregion

    #region Properties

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

    #endregion

    #region Public Members

    //Soap message uses unknownHeadrs for namespaces and HeaderInfo for security
    public SoapUnknownHeader[] unknownHeaders;
    public CheckHeader HeaderInfo = new CheckHeader();

    #endregion

    #region Constructors
    /// <summary>
    /// Initializes a new instance of the <see cref="SageSalesOrderService"/> class.
    /// </summary>
    public SageSalesOrderService()
    {
    }

    #endregion

    #region Public Methods

    /// <summary>
    /// Evaluates the supplied order header
    /// </summary>
    [SoapHeader(SOAP_HEADER_INFO)]
    [WebMethod(EnableSession = true)]
    [SoapHeader(SOAP_HEADER_UNKNOWN_HEADERS)]
    public OrderHeader EvaulateOrderHeader(OrderHeader orderHeader)
    {
        Logger.Debug(string.Format("SageSalesOrderService.EvaulateOrderHeader({0})", orderHeader));
        OrderHeader _oSalesOrderHeader = null;

        CyraliaSessionContext _oSessionContext = null;
        //Defined the local integration class and opens the session

        try
        {
            _oSessionContext = CRMIntegration.OpenSession(HeaderInfo.UserName, HeaderInfo.Password, HeaderInfo.CompanyName, HeaderInfo.SessionId);

            _oSalesOrderHeader = CRMIntegration.EvaulateOrderHeader(_oSessionContext, orderHeader);
        }
        catch (Exception oException)
        {
            string _sMessage = string.Format("Error in EvaulateOrderHeader: {0}", oException.Message);
            Logger.Error(_sMessage, oException);
            throw new SoapException(_sMessage, SoapException.ServerFaultCode, oException);
        }
        finally
        {
            CRMIntegration.ResetSessionContext(_oSessionContext, HeaderInfo.SessionId);
        }
        
        //Logs that the method is complete then returns the response
        Logger.Debug("SageSalesOrderService.EvaulateOrderHeader called successfully.");
        return _oSalesOrderHeader;
    }

    [WebMethod(EnableSession = true)]
    [SoapHeader(SOAP_HEADER_INFO)]
    [SoapHeader(SOAP_HEADER_UNKNOWN_HEADERS)]
    public OrderLineValuesResponse GetOrderLineValues(OrderLineValues orderLineValues)
    {
        Logger.Debug("SageSalesOrderService :: GetOrderLineValues");

        OrderLineValuesResponse _oOrderLineResponse = null;
        CyraliaSessionContext _oSessionContext = null;
        //Defined the local integration class and opens the session

        try
        {
            _oSessionContext = CRMIntegration.OpenSession(HeaderInfo.UserName, HeaderInfo.Password, HeaderInfo.CompanyName, HeaderInfo.SessionId);
            _oOrderLineResponse = CRMIntegration.GetOrderLineValues(_oSessionContext, orderLineValues);
        }
        catch (Exception oException)
        {
            string _sMessage = string.Format("Error in GetOrderLineValues: {0}", oException.Message);
            Logger.Error(_sMessage, oException);
            throw new SoapException(_sMessage, SoapException.ServerFaultCode, oException);
        }
        finally
        {
            CRMIntegration.ResetSessionContext(_oSessionContext, HeaderInfo.SessionId);
        }

        //Logs that the method is complete then returns the response
        Logger.Debug("SageSalesOrderService.GetOrderLineValues called successfully.");
        return _oOrderLineResponse;
    }

    /// <summary>
    /// Test method that creates an order quote from an empty transaction.
    /// </summary>
    /// <returns></returns>
    [SoapHeader(SOAP_HEADER_INFO)]
    [SoapHeader(SOAP_HEADER_UNKNOWN_HEADERS)]
    [WebMethod(EnableSession = true)]
    public TransactionResult[] TestCreateOrderQuote(int customer, int product, decimal qty, decimal price, int taxCode)
    {
        Transaction transaction = new Transaction();
        return CreateOrderQuote(transaction);
    }

    /// <summary>
    /// Creates a sales order from the supplied transaction and responds with the transaction results.
    /// </summary>
    [WebMethod(EnableSession = true)]
    [SoapHeader(SOAP_HEADER_UNKNOWN_HEADERS)]
    [SoapHeader(SOAP_HEADER_INFO)]
    public TransactionResult[] CreateOrderQuote(Transaction OrderQuote)
    {
        Logger.Debug(string.Format("SageSalesOrderService.CreateOrderQuote({0})", OrderQuote));

        CyraliaSessionContext _oSessionContext = null;

        Transaction[] _oTransactions = new Transaction[] { OrderQuote };

        string _sTransactionType = "orders";
        TransactionResult[] _oResults;

        try
        {
            _oSessionContext = CRMIntegration.OpenSession(HeaderInfo.UserName, HeaderInfo.Password, HeaderInfo.CompanyName, HeaderInfo.SessionId);

            _oResults = CRMIntegration.ExecuteTransactions(_sTransactionType, _oTransactions, HeaderInfo);
        }
        catch (Exception e)
        {
            Logger.Error("Error in ExecuteTransactions.", e);
            throw new SoapException("Error in ExecuteTransactions: " + e.Message, SoapException.ServerFaultCode);
        }
        finally
        {
            // Must reset the session to close it.
            CRMIntegration.ResetSessionContext(_oSessionContext, HeaderInfo.SessionId);
        }
        //Logs that the method is complete and returns the response
        Logger.Debug("SageSalesOrderService.CreateOrderQuote called successfully.");
        return _oResults;
    }

    #endregion
}
