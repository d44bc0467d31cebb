/*
 * Exposes role, password policy, company and add-on administration as SOAP web methods that read a
 * LogonInfo header and write a ResultInfo header. Every method in this file except
 * PolicyGetBasicInfo first calls CheckLogonInfo, then passes its arguments to a data-layer class
 * such as DBLayer.Roles, PasswordPolicy, Companies or AddOns. Where the argument is a client
 * DataSet, NewMerged first rebuilds it as a typed set. Exceptions are caught rather than sent as
 * SOAP faults. A ResultException has its message logged and its own ResultInfo copied to
 * ResultInfoHeader; any other exception is logged as unhandled and wrapped in a new ResultInfo.
 * Methods with a result then return a fixed failure value (null, 0, 1, -1, true or a LockingInfo
 * built from -1), so callers must read ResultInfoHeader to tell a failure from real data.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Web;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Xml;
using ManifestSchema = Sage.MMSAdmin.ManifestSchema;
using DBLayer = Sage.MMSAdmin.DBLayer;
using Sage.MMSAdmin.Packager;
using Sage.MMSAdmin.AdminAPI;
using Sage.MMSAdmin.DBLayer;
using Sage.MMSAdmin.DBSchema.Others;
using Sage.MMSAdmin.DBSchema.Roles;
using Sage.MMSAdmin.ManifestSchema.Common;
using Sage.MMSAdmin.Util;
using Sage.MMSAdmin.AddOns;
using Sage.MMSAdmin.SAA.Database.SQL;

public partial class Service : System.Web.Services.WebService 
{
    //Role
    
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet RoleGetForEditByID(int roleID)
    {
        // CheckLogonInfo runs before any data access, so if it throws, control goes straight to a
        // catch and the data layer is never called.
        try
        {
            CheckLogonInfo();
            return DBLayer.Roles.RoleGetForEditByID(roleID);
        }
        catch (ResultException ex)
        {
            // A ResultException already carries a ResultInfo, so that object goes back to the
            // client unchanged in the output header and only its message is logged.
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            // Any other exception is logged in full and wrapped in a new ResultInfo, so the client
            // still gets a failure header instead of a SOAP fault.
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        // Reached only after one of the catches has run; null is the failure value here.
        return null;
    }

    /// <summary>
    /// Returns the data layer's int result on success and 0 on failure.
    /// </summary>
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public int RoleAdd(DataSet r4e)
    {
        try
        {
            CheckLogonInfo();
            // NewMerged turns the loosely typed DataSet from the client into a typed Role4Edit
            // before it reaches the data layer.
            Role4Edit roleToAdd = Role4Edit.NewMerged(r4e);
            return DBLayer.Roles.RoleAdd(roleToAdd);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        // Callers must read ResultInfoHeader to tell this failure 0 apart from a 0 returned by the
        // data layer.
        return 0;
    }

    /// <summary>
    /// Returns the data layer's result, or 1 from either catch branch.
    /// </summary>
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public int RoleDelete(int roleID)
    {
        try
        {
            CheckLogonInfo();
            return DBLayer.Roles.RoleDelete(roleID);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
            // Both catch branches return 1 directly, so no statement follows the try block.
            return 1;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
            return 1;
        }
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public LockingInfo RoleUpdate(DataSet ds)
    {
        // info starts as null and is returned only when RoleUpdate completes; both catches return
        // null explicitly.
        LockingInfo info = null;
        try
        {
            // The id returned by CheckLogonInfo is kept here and handed to RoleUpdate as the admin
            // user id; most methods in this file discard it.
            int adminUserID = CheckLogonInfo();
            // NewMerged builds a typed RoleList from the incoming DataSet before it is passed on
            // with the admin id.
            RoleList rolesToUpdate = RoleList.NewMerged(ds);
            info = DBLayer.Roles.RoleUpdate(rolesToUpdate, adminUserID);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
            return null;
        }
        return info;
    }

    /// <summary>
    /// Returns nothing, so a failed copy shows up only in ResultInfoHeader.
    /// </summary>
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void RoleCopy(int SourceRoleID, int TargetRoleID)
    {
        try
        {
            CheckLogonInfo();
            // Source and target ids go to the data layer as received, with no checks here.
            DBLayer.Roles.RoleCopy(SourceRoleID, TargetRoleID );
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
    }

    /// <summary>
    /// Returns the data layer's DataSet for the feature, or null after a caught exception.
    /// </summary>
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet RoleGetRoleListForFeature(int featureID)
    {
        try
        {
            CheckLogonInfo();
            return DBLayer.Roles.RoleGetRoleListForFeature(featureID);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    public void RoleUpdateRolesAssignmentForFeature(List<int> rolesIDs, int featureID)
    {
        // The list and featureID are passed through unchanged; what the assignment does with them
        // is decided in DBLayer.Roles.
        try
        {
            CheckLogonInfo();
            DBLayer.Roles.RoleUpdateRolesAssignmentForFeature(rolesIDs, featureID);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void RoleUpdateRolesAssignmentForFeatureGroup(List<int> rolesIDs, int featureGroupID)
    {
        // Same flow as the feature version, but keyed by a feature group id.
        try
        {
            CheckLogonInfo();
            DBLayer.Roles.RoleUpdateRolesAssignmentForFeatureGroup(rolesIDs, featureGroupID);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void RoleUnassignRolesForFeatureGroup(List<int> rolesIDs, int featureGroupID)
    {
        // Passes the role ids and the group id to the data layer's unassign call; failures are
        // reported only through the header.
        try
        {
            CheckLogonInfo();
            DBLayer.Roles.RoleUnassignRolesForFeatureGroup(rolesIDs, featureGroupID);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public int RoleCheckIfRoleNameExist(string roleName)
    {
        // Returns the data layer's value for the name, or -1 from either catch branch.
        try
        {
            CheckLogonInfo();
            return DBLayer.Roles.RoleCheckIfNameExists(roleName);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
            return -1;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
            return -1;
        }
    }

    //Password Policy
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet PolicyGet()
    {
        // Both catch paths end with null: the ResultException branch returns it directly, and the
        // generic branch falls through to the final return.
        try
        {
            CheckLogonInfo();
            return PasswordPolicy.PolicyGet();
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void PolicyUpdateColumn(string PolicyName, string value, DataSet policy, out LockingInfo info)
    {
        // An out parameter must be assigned on every path, so it is cleared first; it is still
        // null if CheckLogonInfo or NewMerged throws.
        info = null;
        try
        {
            // The admin user id from CheckLogonInfo is passed on to PolicyUpdateColumn along with
            // the column name and value.
            int adminUserID = CheckLogonInfo();            
            // The DataSet parameter is already named policy, so the typed copy that NewMerged
            // builds is held in policy2.
            Policy policy2 = Policy.NewMerged(policy);
            // info is filled directly by PolicyUpdateColumn through the out argument, so no
            // assignment follows.
            PasswordPolicy.PolicyUpdateColumn(PolicyName, value, adminUserID, policy2, out info);

        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public PasswordPolicySettings PolicyGetBasicInfo()
    {
        // Unlike every other method in this file, this one does not call CheckLogonInfo before
        // reading the settings.
        try
        {
            return PasswordPolicy.PolicySettingsInfo();
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        // Reached only after a caught exception; success returns from inside the try.
        return null;
    }

    #region Companies

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet CompanyGetList()
    {
        try
        {
            CheckLogonInfo();
            // This is the parameterless overload; CompanyGetSelectedList uses the one that takes a
            // list of ids.
            return Companies.CompanyGetList();
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet CompanyGetSelectedList(int[] ids)
    {
        try
        {
            CheckLogonInfo();
            // The array is wrapped in a List<int> for the list-taking overload; a null array makes
            // the List constructor throw ArgumentNullException, which the generic catch turns into
            // a ResultInfo.
            return Companies.CompanyGetList(new List<int>(ids));
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet CompanyGetbyId(int id)
    {
        try
        {
            CheckLogonInfo();
            // Returns the data layer's DataSet for the id, or null after a caught exception.
            return Companies.CompanyGetbyId( id );
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet CompanyGetCompanyForEditByID(int companyID)
    {
        try
        {
            CheckLogonInfo();
            // Unlike the other company readers, the ResultException branch does not return; it
            // falls through to the final null.
            return Companies.CompanyGetCompanyForEditByID(companyID);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public LockingInfo CompanyAdd(DataSet ds)
    {
        try
        {
            CheckLogonInfo();
            // NewMerged builds a typed Company set from the client DataSet, and the whole set is
            // handed to CompanyAdd.
            Company company2 = Company.NewMerged(ds);
            // Indexing row 0 means a DataSet with no tblCompany row throws here, before CompanyAdd
            // runs.
            Company.tblCompanyRow r = company2.tblCompany[0];
            return Companies.CompanyAdd(company2);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        // Failure returns a LockingInfo built from -1 rather than null, unlike CompanyUpdate which
        // returns null.
        return new LockingInfo(-1);
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void CompanyDelete(int companyID)
    {
        try
        {
            CheckLogonInfo();
            // Returns nothing, so the caller learns of a failed delete only from ResultInfoHeader.
            Companies.CompanyDelete(companyID);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public LockingInfo CompanyUpdate(DataSet ds)
    {
        try
        {
            CheckLogonInfo();

            // The update uses the CompanyForEdit schema, while CompanyAdd uses Company.
            CompanyForEdit company = CompanyForEdit.NewMerged(ds);
            // Only the first tblCompany row is sent to CompanyUpdate, so later rows in the DataSet
            // are not passed on; an empty table throws here.
            CompanyForEdit.tblCompanyRow c = company.tblCompany[0];
            return Companies.CompanyUpdate(c);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
            return null;
        }
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void CompanyUpdateUsersAssignment(int companyID, List<int> userIDs, List<int> switchOffAllCompaniesAccess)
    {
        try
        {
            CheckLogonInfo();
            // The company id and both id lists go to the data layer exactly as received.
            Companies.CompanyUpdateUsersAssignment(companyID, userIDs, switchOffAllCompaniesAccess);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
    }

    
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]    
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    /// <summary>
    /// Checks if companyName allready exists. If compamy exists method returns companyID, otherwise -1
    /// </summary>
    /// <param name="name">Company name to check</param>
    /// <returns>Company ID of returns -1</returns>
    public int CompanyCheckIfNameExists(string name)
    {
        // Starts at 0 and keeps that value if an exception is caught, so a failed check returns 0,
        // not -1.
        int returnValue = 0;
        
        try
        {
            CheckLogonInfo();
            // On success returnValue holds whatever the data layer reports for the name.
            returnValue = Companies.CompanyCheckIfNameExists(name);
            
        }
        catch(ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }

        return returnValue;
    }
    #endregion

    #region AddOn

    // Returns all add-ons from CalbeLorAdmin.DB.AddOn
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet AddOnGetList()
    {
        try
        {
            CheckLogonInfo();
            // Returns the data layer's DataSet of add-ons, or null after a caught exception.
            return AddOns.AddOnGetList();
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        return null;        
    }

    // Returns manifest from DB or null if manifest does not exist
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public XmlDocument AddOnGetManifest(int id)
    {
        try
        {
            CheckLogonInfo();
            // The using block disposes the data layer's stream after the document is loaded, and
            // the return inside it still triggers that disposal.
            using (MemoryStream manifestStream = AddOns.AddOnGetManifest(id))
            {
                XmlDocument manifest = new XmlDocument();
                // With no resolver, Load does not fetch external DTDs or entities referenced by
                // the stored manifest.
                manifest.XmlResolver = null;
                // A stream that is not well-formed XML makes Load throw XmlException, which the
                // generic catch turns into a failure header and a null result.
                manifest.Load(manifestStream);
                return manifest;
            }
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }
    
    // Returns manifest from DB or null if manifest does not exist
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public XmlDocument AddOnGetManifestByGuid(string guid)
    {
        try
        {
            CheckLogonInfo();
            // The guid is passed as text to the data layer; it is not parsed here, unlike in
            // CheckIfAddOnInstalled.
            using (MemoryStream manifestStream = AddOns.AddOnGetManifestByGuid(guid))
            {
                XmlDocument manifest = new XmlDocument();
                // No resolver is set here either, so external references in the manifest are not
                // fetched during Load.
                manifest.XmlResolver = null;
                manifest.Load(manifestStream);
                return manifest;
            }
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    // Checks whather AddOn is installed or not.
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public bool CheckIfAddOnInstalled(string AddOnGuid)
    {
        try
        {
            CheckLogonInfo();
            // new Guid throws FormatException for a malformed string and ArgumentNullException for
            // null, so bad input ends in the single catch below.
            Guid id = new Guid(AddOnGuid);
            return AddOns.CheckIfAddOnInstalled(id);
        }
        catch (Exception ex)
        {
            // With no separate ResultException branch, a ResultException is logged as unhandled
            // and its own ResultInfo is replaced by a new one.
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
            // On any failure the method returns true, so callers see the add-on as installed when
            // the check could not be completed.
            return true;
        }
    }

    // AddOn related methods
    [WebMethod]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    public DataSet GetRequirementConflicts(int AddOnId)
    {
        try
        {
            CheckLogonInfo();
            // Returns the data layer's conflict DataSet for the add-on id, or null after a caught
            // exception.
            return AddOns.GetRequirementConflicts(AddOnId);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet AddOnInstallationConflicts(byte[] manifest)
    {
        try
        {
            CheckLogonInfo();
            // _manifest stays null when no bytes are sent or when they fail to deserialize.
            ManifestSchema.Manifest _manifest = null;
            if (manifest != null)
            {
                try
                {
                    // The byte array is read through a MemoryStream so DeserializeManifest can
                    // parse it as a stream.
                    MemoryStream ms = new MemoryStream(manifest);
                    _manifest = ManifestSchema.SchemaTools.DeserializeManifest(ms);
                }
                catch (Exception ex)
                {
                    // A deserialization failure is only logged and does not set ResultInfoHeader,
                    // so the conflict check below still runs.
                    Logging.UnhandledException(ex);
                }
            }
            // CheckConficts is always called with 0 as its first argument and with either the
            // parsed manifest or null.
            return AddOnConflicts.CheckConficts(0, _manifest);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }
    #endregion AddOn       

}
