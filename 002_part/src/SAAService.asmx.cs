/*
 * Declares the SOAP contract for lookups of users, companies, roles, features and targets, plus
 * logon, password change, data-source and model information, refund checks, merchant accounts and
 * service addresses. Every operation returns a ResultInfoHeader. Only Logon declares an inbound
 * header, the client information one, and no method here declares a LogonInfoHeader.
 * ServiceTypeEnum names the services whose address GetServiceAddress returns.
 */
using System.Web;
using System.Web.Security;
using System.Web.Services;
using System.Web.Services.Protocols;
using Sage.MMSAdmin.Util;
using Sage.MMSAdmin.AdminAPI;
using Sage.MMSAdmin.DBLayer;
using System.Collections.Generic;
using Sage.MMSAdmin.DBSchema.Others;
using Sage.MMSAdmin.Extensibility;
using Sage.MMSAdmin.ManifestSchema;
using Sage.MMSAdmin.ManifestSchema.Common;
using Sage.MMSAdmin;



[WebService(Namespace = "http://vendor.example/Suite/SAA")]
[WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]
internal interface ICyraliaSAAService
{
    [WebMethod]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [SoapHeader("ClientInformationHeader", Direction = SoapHeaderDirection.In)]
    Sage.MMSAdmin.DBLayer.UserInfo Logon(string userName, string passwordPlainText);

    [WebMethod]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    List<Sage.MMSAdmin.DBLayer.SAA.SAAUser> GetUsers();

    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    List<Sage.MMSAdmin.DBLayer.SAA.SAACompany> GetAllCompanies();

    [WebMethod]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    List<Sage.MMSAdmin.DBLayer.SAA.SAACompany> GetCompanies(string userName);

    /// <summary>
    /// Returns features and fills two out lists, groups and group-feature relations. SOAP sends
    /// these as extra response elements, so one call yields all three lists.
    /// </summary>
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    List<Sage.MMSAdmin.DBLayer.SAA.SAAFeature> GetGroupedFeaturesForRoles(string[] roleName, out List<Sage.MMSAdmin.DBLayer.SAA.SAAGroup> groups, out List<Sage.MMSAdmin.DBLayer.SAA.SAAGroupFeatureRelation> relation);

    /// <summary>
    /// Same three-list shape as the role-filtered call, but it takes no roles.
    /// </summary>
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    List<Sage.MMSAdmin.DBLayer.SAA.SAAFeature> GetGroupedFeaturesWithTargets(out List<Sage.MMSAdmin.DBLayer.SAA.SAAGroup> groups, out List<Sage.MMSAdmin.DBLayer.SAA.SAAGroupFeatureRelation> relation);

    [WebMethod]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    List<Sage.MMSAdmin.DBLayer.SAA.SAATarget> GetFeatureTargetsForRoles(string[] roles);

    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    Sage.MMSAdmin.DBLayer.SAA.SAATarget FeatureTargetGetByGuid(string featureTargetGuid);

    /// <summary>
    /// This and the next lookup return arrays where most others return List. ASMX XML serialization
    /// renders both the same way on the wire.
    /// </summary>
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    Sage.MMSAdmin.DBLayer.SAA.SAATarget[] FeatureTargetsGetByGuidList(List<string> featureTargetGuidList);

    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    Sage.MMSAdmin.DBLayer.SAA.SAAFeature[] FeaturesGetByTargetGuidList(List<string> featureTargetGuidList);

    [WebMethod]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    List<Sage.MMSAdmin.DBLayer.SAA.SAARole> GetRolesForUser(int userID);

    /// <summary>
    /// Takes both the old and new passwords in plain text as parameters and returns a
    /// PasswordPolicyResult.
    /// </summary>
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    Sage.MMSAdmin.DBLayer.PasswordPolicyResult PasswordChange(string userName, string newPassword, string oldPassword);

    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    Sage.MMSAdmin.AdminAPI.VersionInfo ServiceVersionInfo();

    [WebMethod]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    Sage.MMSAdmin.DBLayer.SAA.SAAUser GetUserById(int UserId);

    /// <summary>
    /// The target GUID travels as a string, not as a Guid type.
    /// </summary>
    [WebMethod]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    bool HasUserAccessToTarget(int UserId, string FeatureTargetGUID);

    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    bool SiteInRestrictedMode();

    [WebMethod]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    Sage.MMSAdmin.DBLayer.SAA.SAAFeature FeatureGetByID(int featureID);

    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    Sage.MMSAdmin.DBLayer.SAA.SAATarget[] TargetGetListOfGivenType(Sage.MMSAdmin.ManifestSchema.Common.TargetType targetType);

    /// <summary>
    /// Same as TargetGetListOfGivenType but also takes a role-name array, as
    /// GetFeatureTargetsForRoles does.
    /// </summary>
    [WebMethod]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    Sage.MMSAdmin.DBLayer.SAA.SAATarget[] TargetGetListOfGivenTypeForRoles(Sage.MMSAdmin.ManifestSchema.Common.TargetType targetType, string[] roles);

    [WebMethod]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    Sage.MMSAdmin.DBLayer.SAA.SAADataSourceInfo IMGetDataSourceInformation(string modelName, int companyNumber);

    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    List<Sage.MMSAdmin.DBLayer.SAA.SAAModelInfo> IMGetModels();

    /// <summary>
    /// The caller passes the role it is acting in as well as the user and company ids.
    /// </summary>
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    bool PaymentsCanUserDoRefund(int userID, int companyID, string selectedRoleName);

    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    Sage.MMSAdmin.Extensibility.MerchantAccountsResponseDetail GetMerchantAccounts(int companyID);

    /// <summary>
    /// ASMX XML serialization sends the ServiceTypeEnum member name here, not its number.
    /// </summary>
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    string GetServiceAddress(ServiceTypeEnum service);
}

/// <summary>
/// The explicit numbers fix each member's int value, so casts to and from int stay stable if
/// members are reordered. Renaming a member changes what SOAP clients send.
/// </summary>
public enum ServiceTypeEnum : int
{
    AdminService = 0,
    SAAService = 1,
    CardProcessingAdminService = 2,
    AlertsService = 3,
    CardProcessingAppService = 4,
    SageHelp = 5,
    SageContent = 6,
}
