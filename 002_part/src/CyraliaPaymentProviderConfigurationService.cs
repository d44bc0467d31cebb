/*
 * Exposes payment-provider lookups, mostly keyed by company number, plus a login call, as methods
 * of a web service class. Each lookup first runs CheckLogonInfo against the LogonInfoHeader field,
 * then delegates to a Payments call and returns its result directly. Failures are not thrown to
 * the caller. A ResultException passes its own ResultInfo into ResultInfoHeader, and any other
 * exception is wrapped in a new ResultInfo. The method then returns null or false, so a caller
 * must read ResultInfoHeader to tell a failure from an empty result.
 */
using System;
using System.Diagnostics;
using System.Security.Principal;
using System.Web;
using System.Web.Security;
using System.Web.Services;
using System.Web.Services.Protocols;
using Sage.MMSAdmin.DBLayer;
using Sage.MMSAdmin.AdminAPI;
using Sage.MMSAdmin.Util;
using Sage.MMSAdmin.Extensibility;


[WebService(Namespace = "http://vendor.example/Accounts200/SAA")]
[WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]
public class CyraliaPaymentProviderConfigurationService : System.Web.Services.WebService, ICyraliaPaymentProviderConfigurationService
{
    /// <summary>
    /// Read by CheckLogonInfo for its SessionID and UserName; Login never reads it.
    /// </summary>
    public LogonInfo LogonInfoHeader;
    private ResultInfo _ResultInfoHeader;

    /// <summary>
    /// Carries the outcome of a failed call; every assignment also runs TraceInfo on the new value,
    /// so each error path triggers that trace once.
    /// </summary>
    public ResultInfo ResultInfoHeader
    {
        [System.Diagnostics.DebuggerStepThrough()]
        get
        {
            return _ResultInfoHeader;
        }

        [System.Diagnostics.DebuggerStepThrough()]
        set
        {
            _ResultInfoHeader = value;
            _ResultInfoHeader.TraceInfo();
        }
    }

    public URLResponseDetail GetPaymentProviderURLs(int CompanyNumber)
    {
        try
        {
            this.CheckLogonInfo();
            return Payments.GetPaymentProviderURLsByCompanyID(CompanyNumber);
        }
        catch (ResultException resultEx)
        {
            //It's an AdminApi error
            Logging.Error(resultEx.Message);
            this.ResultInfoHeader = resultEx.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }

        // Reached only after one of the catch blocks has set ResultInfoHeader.
        return null;
    }

    public PaymentProviderURL GetPaymentURLByTransactionType(int CompanyNumber, string TransactionType)
    {
        try
        {
            this.CheckLogonInfo();
            return Payments.GetPaymentURLByTransactionTypeByCompanyID(CompanyNumber, TransactionType);
        }
        catch (ResultException resultEx)
        {
            //It's an AdminApi error
            Logging.Error(resultEx.Message);
            this.ResultInfoHeader = resultEx.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    /// <summary>
    /// On failure this also returns false, so false alone does not tell a non-live account from an
    /// error; ResultInfoHeader does.
    /// </summary>
    public bool IsLiveAccount(int CompanyNumber)
    {
        try
        {
            this.CheckLogonInfo();
            return Payments.PaymentsIsLiveAccountByCompanyID(CompanyNumber);
        }
        catch (ResultException resultEx)
        {
            //It's an AdminApi error
            Logging.Error(resultEx.Message);
            this.ResultInfoHeader = resultEx.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        return false;
    }

    public UserCredentials GetRemoteUserCredentials()
    {
        try
        {
            this.CheckLogonInfo();
            return Payments.PaymentsGetServiceAccountCredentials();
        }
        catch (ResultException resultEx)
        {
            //It's an AdminApi error
            Logging.Error(resultEx.Message);
            this.ResultInfoHeader = resultEx.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        // Credentials come from Payments for any session that passes CheckLogonInfo; no company
        // number is involved.
        return null;
    }

    /// <summary>
    /// Skips CheckLogonInfo. If LoginUser throws something other than a ResultException, userInfo
    /// is never assigned and the final return yields null, the same as the ResultException branch.
    /// </summary>
    public UserInfo Login(string loginName, string passwordPlainText)
    {
        UserInfo userInfo = null;
        try
        {
            userInfo = LoginTicket.LoginUser(loginName, passwordPlainText);
        }
        catch (ResultException resultEx)
        {
            //It's an AdminApi error
            Logging.Error(resultEx.Message);
            this.ResultInfoHeader = resultEx.ResultInfo;
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        return userInfo;
    }

    /// <summary>
    /// Validates the logon header in four steps: the header is present, SessionID is non-empty,
    /// UserName is non-empty, and LoginTicket.SessionValid returns a positive number, which is
    /// returned. Each failing step goes through ResultException.Throw with
    /// ResultCode.LogonInfoHeaderIncorrect.
    /// </summary>
    [DebuggerStepThrough()]
	private int CheckLogonInfo()
	{
		// Frame 1 of a new stack trace is the method that called this one, e.g. "IsLiveAccount";
		// its name appears only in the DevMode message texts, which are empty otherwise.
		string ThisFunct = new StackTrace().GetFrame(1).GetMethod().Name;
		if (this.LogonInfoHeader == null)
		{
			ResultException.Throw(ResultCode.LogonInfoHeaderIncorrect, new IncorectLogonInfoHeaderException(ServerConfigHelper.DevMode ? ThisFunct + " (case 1: logon info header is null)" : ""));
		}
		if (this.LogonInfoHeader.SessionID == null || this.LogonInfoHeader.SessionID.Length == 0)
		{
            ResultException.Throw(ResultCode.LogonInfoHeaderIncorrect, new IncorectLogonInfoHeaderException(ServerConfigHelper.DevMode ? ThisFunct + " (case 2: Session id is null or invalid)" : ""));
		}
        if (this.LogonInfoHeader.UserName == null || this.LogonInfoHeader.UserName.Length == 0)
		{
            ResultException.Throw(ResultCode.LogonInfoHeaderIncorrect, new IncorectLogonInfoHeaderException(ServerConfigHelper.DevMode ? ThisFunct + " (case 3: User name is null or empty)" : ""));
		}

		// A result of 0 or less is treated as an invalid session (case 4); only a positive value
		// is handed back to callers.
		int SessionID = LoginTicket.SessionValid(this.LogonInfoHeader.SessionID, false);
		if (SessionID <= 0)
		{
            ResultException.Throw(ResultCode.LogonInfoHeaderIncorrect, new IncorectLogonInfoHeaderException(ServerConfigHelper.DevMode ? ThisFunct + " (case 4: Session is not valid)" : ""));
		}
		return SessionID;
	}

    public string GetVendorName(int CompanyNumber)
    {
        try
        {
            this.CheckLogonInfo();
            return Payments.PaymentsGetVendorNameByCompanyID(CompanyNumber);
        }
        catch (ResultException resultEx)
        {
            //It's an AdminApi error
            Logging.Error(resultEx.Message);
            this.ResultInfoHeader = resultEx.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    public string  GetPaymentProviderName(int companyNumber)
    {
        try
        {
            this.CheckLogonInfo();
            return Payments.PaymentProviderName(companyNumber);
        }
        catch (ResultException resultEx)
        {
            //It's an AdminApi error
            Logging.Error(resultEx.Message);
            this.ResultInfoHeader = resultEx.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

}
