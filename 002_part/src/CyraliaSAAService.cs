/*
 * Exposes site user, company, feature, target, role, payment, password, add-on and service-address
 * operations as web methods by handing each call to static helpers such as SAAAPI, AOMAPI,
 * LoginTicket, Payments and SiteManagement. Nearly every method first runs
 * SiteManagement.ValidateIncomingCall, then delegates and returns the helper's result unchanged.
 * On any exception the method logs it, stores a ResultInfo in ResultInfoHeader and returns a
 * default value (null, false or PasswordPolicyResult.UserNotFound), so callers must read that
 * property to tell a failure from an empty answer. ResultInfoHeader and ClientInformationHeader
 * belong to the instance, while Logon records each user's client details in a static dictionary
 * that every instance shares. GetServiceAddress builds service URLs from the scheme, host and path
 * of the current HTTP request.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.SessionState;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.IO;
using System.Text;
using System.Web.Services;
using Sage.MMSAdmin.ManifestSchema;
using Sage.MMSAdmin.ManifestSchema.Common;
using Sage.MMSAdmin.Util;
using Sage.MMSAdmin.DBLayer;
using Sage.MMSAdmin.DBLayer.AOM;
using Sage.MMSAdmin.DBLayer.SAA;
using Sage.MMSAdmin.AddOnPackager;
using Sage.MMSAdmin.AdminAPI;
using Sage.MMSAdmin.Extensibility;
using Sage.MMSAdmin.DBSchema.Users;


/// <summary>
/// Description   : Web Service Class to host Sage 200 Site Licensing aka Site Access and Control methods
/// </summary>
[WebService(Namespace = "http://vendor.example/Site200/SAA")]
[WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]
public class CyraliaSAAService : ICyraliaSAAService, ICyraliaAOMService
{
    /// <summary>
    /// Stays null while calls succeed; only the catch blocks below assign it, and they always go
    /// through the property so that its setter runs.
    /// </summary>
    ResultInfo _ResultInfoHeader = null;
    public ResultInfo ResultInfoHeader
    {
        get { return _ResultInfoHeader; }
        // Every assignment traces the new ResultInfo, so each failure recorded by a method is also
        // written to the trace.
        set 
        { 
            _ResultInfoHeader = value;
            _ResultInfoHeader.TraceInfo();
        }
    }
    /// <summary>
    /// Client details supplied by the caller. Logon copies them into that user's logged-user record
    /// only when they are not null.
    /// </summary>
    ClientInformation _ClientInformationHeader;
    public ClientInformation ClientInformationHeader
    {
        get { return _ClientInformationHeader; }
        set { _ClientInformationHeader = value; }
    }

    /// <summary>
    /// Static, so it is shared by all instances and requests. It is created on the first Logon,
    /// keyed by user name and holds one record per user.
    /// </summary>
    static Dictionary<string, LoggedUserInformation> _dicLoggedClientInformation;
    public static Dictionary<string, LoggedUserInformation> DicLoggedClientInformation
    {
        get { return _dicLoggedClientInformation; }
    }

    /// <summary>
    /// Login method to log onto the sage 200 site
    /// </summary>
    UserInfo ICyraliaSAAService.Logon(string user, string password)
    {
        UserInfo userInfo = null;
        try
        {
            // Validation comes before the login. If it throws a ResultException, the catch records
            // its ResultInfo and no login or dictionary update happens.
            SiteManagement.ValidateIncomingCall();

            // If Login throws, control jumps to a catch block and the dictionary is left unchanged
            // for this user.
            userInfo = LoginTicket.Login(user, password);

            if (_dicLoggedClientInformation == null)
            {
                _dicLoggedClientInformation = new Dictionary<string, LoggedUserInformation>();
            }

            // The lock serialises updates to the shared dictionary across concurrent requests,
            // because Dictionary is not safe for concurrent writes.
            lock (_dicLoggedClientInformation)
            {
                // A new record is built for each logon. If the client header is absent, the stored
                // entry therefore has no client information, even when an earlier logon supplied
                // some.
                LoggedUserInformation lui = new LoggedUserInformation();

                if (this._ClientInformationHeader != null)
                {
                    lui.ClientInformation = this._ClientInformationHeader;
                }

                // The caller's address is taken from the current HTTP request, so this method
                // needs HttpContext.Current to be available.
                lui.ClientIP = HttpContext.Current.Request.UserHostAddress;

                // Dictionary.Add throws on a duplicate key, so an existing user's entry is
                // overwritten instead. For example, two logons as the same user leave one entry
                // that holds the second caller's IP.
                if (_dicLoggedClientInformation.ContainsKey(user))
                {
                    _dicLoggedClientInformation[user] = lui;
                }
                else
                {
                    _dicLoggedClientInformation.Add(user, lui);
                }
            }
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            // Null tells the caller the logon failed, and the reason is in ResultInfoHeader.
            ResultInfoHeader = rx.ResultInfo;
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return userInfo;
    }


    /// <summary>
    /// Returns the list of users in the SITE database.
    /// </summary>
    List<SAAUser> ICyraliaSAAService.GetUsers()
    {
        try
        {
            SiteManagement.ValidateIncomingCall();
            // The helper's list is returned as is. This validate, delegate, catch and record shape
            // repeats in most methods below.
            return SAAAPI.GetUsers();
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        // Reached only after a catch block, so null here means failure rather than "no users".
        return null;

    }


    /// <summary>
    /// Gets a list of all companies in the current site
    /// </summary>
    List<SAACompany> ICyraliaSAAService.GetAllCompanies()
    {
        try
        {
            SiteManagement.ValidateIncomingCall();
            // Unlike GetCompanies(userName), this passes no user, so the list is not narrowed to
            // one user's companies.
            return SAAAPI.GetCompanies();
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;

    }


    /// <summary>
    /// Returns the list of companies asscociated with the given user name.
    /// </summary>
    List<SAACompany> ICyraliaSAAService.GetCompanies(string userName)
    {
        try
        {
            SiteManagement.ValidateIncomingCall();
            return SAAAPI.GetCompanies(userName);
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;

    }

    /// <summary>
    /// Retrieves the information about a Target by its GUID (if present)
    /// </summary>
    SAATarget ICyraliaSAAService.FeatureTargetGetByGuid(string targetGuid)
    {
        try
        {
            SiteManagement.ValidateIncomingCall();
            // Both catch blocks return null, the same value a caller gets when the helper itself
            // finds no target, so only ResultInfoHeader separates the two cases.
            return SAAAPI.FeatureTargetGetByGuid(targetGuid);
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
            return null;
        }
    }

    /// <summary>
    /// Retrieves the information about a list of Targets by their GUIDs
    /// </summary>
    SAATarget[] ICyraliaSAAService.FeatureTargetsGetByGuidList(List<string> targetGuidList)
    {
        try
        {
            SiteManagement.ValidateIncomingCall();
            // The GUID list goes to the helper unchanged. Its handling of null or empty lists and
            // of unknown GUIDs is decided there.
            return SAAAPI.FeatureTargetsGetByGuidList(targetGuidList);
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
            return null;
        }
    }


    /// <summary>
    /// Retrieves the information about features with a list of Target GUIDs
    /// </summary>
    SAAFeature[] ICyraliaSAAService.FeaturesGetByTargetGuidList(List<string> targetGuidList)
    {
        try
        {
            SiteManagement.ValidateIncomingCall();
            return SAAAPI.FeaturesGetByTargetGuidList(targetGuidList);
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
            return null;
        }
    }


    /// <summary>
    /// Returns a grouped list of Features along with the Group and Group-Feature Relation information
    /// </summary>
    List<SAAFeature> ICyraliaSAAService.GetGroupedFeaturesForRoles(string[] roleNames, out List<SAAGroup> groups, out List<SAAGroupFeatureRelation> relation)
    {
        // C# requires out parameters to be assigned on every path, including the catch paths that
        // fall through to return null. These defaults cover those paths.
        relation = null;
        groups = null;
        try
        {
            SiteManagement.ValidateIncomingCall();
            // The groups and relation lists are filled by the helper alongside the returned
            // features, so the three results describe the same set of roles.
            return SAAAPI.GetGroupedFeaturesForRoles(roleNames, out groups, out relation);
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;

    }

    /// <summary>
    ///  returns a grouped list of all the Features with Targets. 
    /// </summary>
    List<SAAFeature> ICyraliaSAAService.GetGroupedFeaturesWithTargets(out List<SAAGroup> groups, out List<SAAGroupFeatureRelation> relation)
    {
        // Defaults for the out parameters on the failure paths, as in GetGroupedFeaturesForRoles.
        relation = null;
        groups = null;
        try
        {
            SiteManagement.ValidateIncomingCall();
            return SAAAPI.GetGroupedFeaturesWithTargets(out groups, out relation);
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;

    }


    /// <summary>
    /// Load the feature - target relations from the API data base
    /// </summary>
    List<SAATarget> ICyraliaSAAService.GetFeatureTargetsForRoles(string[] roles)
    {
        try
        {
            SiteManagement.ValidateIncomingCall();
            // Roles go to the helper unchanged. A failure gives null rather than an empty list.
            return SAAAPI.GetFeatureTargetsForRoles(roles);
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    /// <summary>
    /// Returns a list of user roles that a given user id has access to
    /// </summary>
    List<SAARole> ICyraliaSAAService.GetRolesForUser(int userID)
    {
        try
        {
            SiteManagement.ValidateIncomingCall();
            // The user is identified by numeric id here, while PasswordChange looks the user up by
            // name.
            return SAAAPI.GetRolesForUser(userID);
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    PasswordPolicyResult ICyraliaSAAService.PasswordChange(string userName, string newPassword, string oldPassword)
    {
        try
        {
            SiteManagement.ValidateIncomingCall();

            // The account is looked up by name because the password-change call below needs the
            // numeric UserID as well as the name.
            UserData.tblUserRow user = UserAccount.UserGetByName(userName);
            int traceID;

            PasswordPolicyResult result = PasswordPolicyResult.UserNotFound;
            // The old password is passed along with the new one. The policy outcome from the call
            // is what the method returns, and the trace id it outputs is not used further here.
            result = LoginTicket.UserPasswordChangeNoOpLockCheck(user.UserID, userName, oldPassword, newPassword, out traceID);
            return result;
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
            // Both catch blocks return UserNotFound, so any failure, including a validation
            // failure, looks like a missing user unless the caller checks ResultInfoHeader.
            return PasswordPolicyResult.UserNotFound;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
            return PasswordPolicyResult.UserNotFound;
        }
    }

    VersionInfo ICyraliaSAAService.ServiceVersionInfo()
    {
        try
        {
            SiteManagement.ValidateIncomingCall();
            // Version details come from SiteManagement rather than from this service's own
            // assembly.
            return SiteManagement.SiteProductVersion();
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    /// <summary>
    /// returns the user details based on id
    /// </summary>
    SAAUser ICyraliaSAAService.GetUserById(int UserId)
    {
        try
        {
            SiteManagement.ValidateIncomingCall();
            return SAAAPI.GetUserById(UserId);
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    bool ICyraliaSAAService.HasUserAccessToTarget(int UserId, string FeatureTargetGUID)
    {
        try
        {
            SiteManagement.ValidateIncomingCall();
            // Access is decided by the helper for the given user id and target GUID.
            return SAAAPI.HasUserAccessToTarget(UserId, FeatureTargetGUID);
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        // False is returned both when access is denied and when the call failed, and only
        // ResultInfoHeader tells them apart.
        return false;
    }

    bool ICyraliaSAAService.SiteInRestrictedMode()
    {
        // Starts as true, so if the check below throws, the site is reported as restricted. Unlike
        // the other methods, this one makes no ValidateIncomingCall before the check.
        bool restrictedMode = true;

        try
        {
            restrictedMode = SiteManagement.SiteInRestrictedMode();
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return restrictedMode;
    }

    SAAFeature ICyraliaSAAService.FeatureGetByID(int featureID)
    {
        try
        {
            SiteManagement.ValidateIncomingCall();
            // A missing feature and a failed call both give null to the caller.
            return SAAAPI.FeatureGetByID(featureID);
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    /// <summary>
    /// Get List of Targets of GIVEN TYPE
    /// </summary>
    /// <param name="targetType"></param>
    SAATarget[] ICyraliaSAAService.TargetGetListOfGivenType(TargetType targetType)
    {
        try
        {
            SiteManagement.ValidateIncomingCall();
            // Returns an array rather than a List, like the other target lookups by GUID.
            return SAAAPI.TargetGetListOfGivenType(targetType);
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
            return null;
        }
    }

    /// <summary>
    /// Get List of Targets of GIVEN TYPE
    /// </summary>
    /// <param name="targetType"></param>
    SAATarget[] ICyraliaSAAService.TargetGetListOfGivenTypeForRoles(TargetType targetType, string[] roles)
    {
        try
        {
            SiteManagement.ValidateIncomingCall();
            // Same as TargetGetListOfGivenType, but the helper also narrows the targets by the
            // given role names.
            return SAAAPI.TargetGetListOfGivenTypeForRoles(targetType, roles);
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
            return null;
        }
    }

    /// <summary>
    /// Get the information about the Site name and Products and Company databases where applicable.
    /// </summary>
    /// <param name="modelName"></param>
    /// <param name="companyNumber"></param>
    SAADataSourceInfo ICyraliaSAAService.IMGetDataSourceInformation(string modelName, int companyNumber)
    {
        try
        {
            SiteManagement.ValidateIncomingCall();
            // The model name and company number are passed unchanged. The helper decides which
            // databases apply.
            return SAAAPI.IMGetDataSourceInformation(modelName, companyNumber);
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
            return null;
        }
    }




    /// <summary>
    /// Get the information for all non-admin models that are currently in the manifest tables.
    /// </summary>
    List<SAAModelInfo> ICyraliaSAAService.IMGetModels()
    {
        try
        {
            SiteManagement.ValidateIncomingCall();
            // The helper builds the model list; the choice of which models to include is made
            // there.
            return SAAAPI.IMGetModels();
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
            return null;
        }
    }

    /// <summary>
    /// Verify if the user has permission to do refund. 
    /// </summary>
    bool ICyraliaSAAService.PaymentsCanUserDoRefund(int userID, int companyID, string selectedRoleName)
    {
        try
        {
            SiteManagement.ValidateIncomingCall();
            // The role name is the one the caller has selected. The refund permission is checked
            // against it together with the user and company.
            return SAAAPI.PaymentsCanUserDoRefund(userID, companyID, selectedRoleName);
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        // False here also covers failures, so a refused refund and an error look the same without
        // ResultInfoHeader.
        return false;
    }

    /// <summary>
    /// Gets all merchant accounts. 
    /// </summary>
    MerchantAccountsResponseDetail ICyraliaSAAService.GetMerchantAccounts(int companyID)
    {
        try
        {
            SiteManagement.ValidateIncomingCall();
            // Merchant accounts come from Payments, not SAAAPI, and are looked up by company id
            // only.
            return Payments.GetMerchantAccountsByCompanyID(companyID);
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    /// <summary>
    /// Returns the Service URL and WebSite URLS. Used primarily by the 200 Payment Gateway ASP.NET side of the service 
    /// so that the service URL parameters can be retrieved
    /// </summary>
    string ICyraliaSAAService.GetServiceAddress(ServiceTypeEnum service)
    {
        // Starts empty, so an enum value the switch does not handle returns an empty string rather
        // than null. Null is returned only after an exception.
        string serviceAddress = "";
        string baseUrl = "";
        string siteUrl = "";

        try
        {

            SiteManagement.ValidateIncomingCall();
            // baseUrl is the request's folder path without a leading '/'. siteUrl is the scheme
            // plus the host followed by '/'. For a request path of "/Site/Services/X.asmx",
            // AdminService gives siteUrl followed by "Site/Services/CyraliaAdminService.asmx".
            baseUrl = GetCurrentBaseURL();
            siteUrl = GetWebsiteRoot() + "/";

            switch (service)
            {
                case ServiceTypeEnum.AdminService:
                    // The .asmx services are addressed in the same folder as the service handling
                    // this request.
                    serviceAddress = siteUrl + baseUrl + "CyraliaAdminService.asmx";
                    break;
                case ServiceTypeEnum.AlertsService:
                    serviceAddress = siteUrl + baseUrl + "CyraliaAlertsService.asmx";
                    break;
                case ServiceTypeEnum.CardProcessingAppService:
                    // This address is read from a stored parameter instead of being built from the
                    // current request, so it can point elsewhere.
                    serviceAddress = SAAAPI.ParametersGetCyraliaCardProccessingWebService();
                    break;
                case ServiceTypeEnum.CardProcessingAdminService:
                    serviceAddress = siteUrl + baseUrl + "CyraliaPaymentProviderConfigurationService.asmx";
                    break;
                case ServiceTypeEnum.SAAService:
                    serviceAddress = siteUrl + baseUrl + "CyraliaSAAService.asmx";
                    break;
                // Help and content sit directly under the site root, so baseUrl is left out.
                case ServiceTypeEnum.SageHelp:
                    serviceAddress = siteUrl + "CyraliaHelp";
                    break;
                case ServiceTypeEnum.SageContent:
                    serviceAddress = siteUrl + "CyraliaContent";
                    break;
                // Unmatched values leave serviceAddress as its empty initial value.
                default:
                    break;
            }

            return serviceAddress;
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    /// <summary>
    /// Returns the request path up to and including its last '/', without the leading '/' (the site
    /// root it is appended to ends with one). For example,
    /// "/Site/Services/CyraliaSAAService.asmx" gives "Site/Services/". A path with no '/' gives an
    /// empty string, because LastIndexOf returns -1 and Substring(0, 0) is empty.
    /// </summary>
    private string GetCurrentBaseURL()
    {
        StringBuilder linkUrl = new StringBuilder();
        linkUrl.Append(HttpContext.Current.Request.ServerVariables["URL"]);
        string linkString = linkUrl.ToString();
        linkString = linkString.Substring(0, linkString.LastIndexOf('/') + 1).TrimStart('/');
        return linkString;
    }

    /// <summary>
    /// Builds the scheme from IsSecureConnection and appends the HTTP Host header, which carries a
    /// port when the client sent one. There is no trailing '/', so callers add it.
    /// </summary>
    private string GetWebsiteRoot()
    {
        StringBuilder linkUrl = new StringBuilder();

        if (HttpContext.Current.Request.IsSecureConnection)
        {
            linkUrl.Append("https://");
        }
        else
        {
            linkUrl.Append("http://");
        }

        linkUrl.Append(HttpContext.Current.Request.ServerVariables["HTTP_HOST"]);
        string linkString = linkUrl.ToString();
        return linkString;
    }

    /// <summary>
    /// Returns a list of all Sage 200 Application AddOns to the provided user for the selected roles
    /// </summary>
    /// <param name="loginName"></param>
    /// <param name="selectedRoles"></param>
    List<AddOnInfo> ICyraliaAOMService.GetUserAddOns(string loginName,
                                                     List<string> selectedRoles,
                                                     out List<AddOnValidationInfo> invalidAddons)
    {
        try
        {
            SiteManagement.ValidateIncomingCall();
            // Add-ons are chosen by the selected roles. The helper fills invalidAddons with the
            // add-ons it rejected.
            return AOMAPI.GetAddOns(selectedRoles, out invalidAddons);
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
            // The out parameter must be assigned on this path too before returning.
            invalidAddons = null;
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        // Reached only after the general catch, which does not assign invalidAddons itself.
        invalidAddons = null;
        return null;
    }

    byte[] ICyraliaAOMService.FileGet(string username, string fileName, string addOnGuid)
    {
        try
        {
            SiteManagement.ValidateIncomingCall();

            // The helper supplies a stream from which AddOnFile extracts the entry named fileName.
            // The using blocks dispose the file and then the stream, whether the bytes are
            // returned or an exception is thrown.
            using (MemoryStream memStream = AOMAPI.FileGet(username, fileName, addOnGuid))
            {
                using (AddOnFile file = new AddOnFile(memStream))
                {
                    return file.GetFile(fileName);
                }
            }
        }
        catch (ResultException rx)
        {
            Logging.Error(rx.Message);
            ResultInfoHeader = rx.ResultInfo;
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        // Reached only after an unexpected exception. The ResultException path has already
        // returned null.
        return null;
    }
}
