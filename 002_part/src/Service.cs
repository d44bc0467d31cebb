/*
 * Exposes user, role and async-task administration as SOAP web methods that pass their arguments
 * to DB layer routines and return the results. Almost every method has the same shape: it calls
 * CheckLogonInfo against the incoming LogonInfo header, keeps its int result as the acting user's
 * id where the DB layer needs one, makes one DB layer call and returns its result. Exceptions
 * raised in the method bodies are caught. A ResultException has its message logged and its
 * ResultInfo copied into the outgoing ResultInfoHeader. Any other exception is logged as unhandled
 * and wrapped in a new ResultInfo, and the method then returns a default such as null, 0, false or
 * -1. Callers must read the result header to tell a failure from an empty or negative answer, and
 * UsersLoggedOnList is the one method that combines several data sources with logic of its own.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Services;
using System.Web.Services.Protocols;
using Sage.MMSAdmin.Cryptography;
using Sage.MMSAdmin.Util;
using Sage.MMSAdmin.DBLayer;
using Sage.MMSAdmin.DBSchema.Others;
using Sage.MMSAdmin.Licensing;
using Sage.MMSAdmin.AdminAPI;
using Sage.MMSAdmin.DBSchema.Users;
using Sage.MMSAdmin.DBSchema.Roles;
using System.Collections.Generic;

[WebService(Namespace = "http://vendor.example/MMS/Admin")]
[WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]
public partial class Service : System.Web.Services.WebService
{
    /// <summary>
    /// The ASMX runtime fills this from the incoming SOAP header that the SoapHeader attributes
    /// name. It is a public field because header binding needs a public member.
    /// </summary>
    public LogonInfo LogonInfoHeader;
    /// <summary>
    /// Holds the outgoing result header. This class assigns it only in catch blocks, through
    /// ResultInfoHeader, so a successful call leaves it as it was.
    /// </summary>
    private Sage.MMSAdmin.AdminAPI.ResultInfo _ResultInfoHeader;

    #region Users

    #region Retrieve user

    /// <summary>
    /// Retrieve all users from DB
    /// </summary>
    /// <returns></returns>
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod()]
    public DataSet UserGetList()
    {
        try
        {
            // The logon check runs first inside the try, so a rejected logon skips the database
            // call and is reported through the catch blocks like any other failure.
            CheckLogonInfo();

            // The boolean is passed straight to the DB layer. UsersLoggedOnList calls the same
            // routine with false and then filters the rows itself.
            Sage.MMSAdmin.DBSchema.Users.UserList result = Sage.MMSAdmin.DBLayer.Users.UserGetList(true);

            // The typed UserList is returned directly as the DataSet, since the method's return
            // type accepts it.
            return result;
        }
        catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
        {
            // Expected failures carry their own ResultInfo, which goes back to the client
            // unchanged after its message is logged.
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            // Any other exception is logged in full and wrapped, so the client still gets a result
            // header instead of a SOAP fault.
            Logging.UnhandledException(ex);
            ResultInfoHeader = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
        }
        // This line is reached only after a caught exception. Null means failure, and the details
        // are in the result header.
        return null;
    }

    /// <summary>
    /// Retrieve User by user id from DB.
    /// </summary>
    /// <param name="id">User id</param>
    /// <returns></returns>
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod()]
    public DataSet UserGetbyId(int id)
    {
        try
        {
            CheckLogonInfo();

            Sage.MMSAdmin.DBSchema.Users.UserList user = Sage.MMSAdmin.DBLayer.Users.UserGetbyId(id);

            return user;
        }
        catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
        }
        return null;
    }

    /// <summary>
    /// Retrieve User by user id from DB.
    /// </summary>
    /// <param name="id">User id</param>
    /// <returns></returns>
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod()]
    public DataSet UserGetForEditById(int id)
    {
        try
        {
            CheckLogonInfo();

            // Returns the UserForEdit schema, the same type that UserUpdateAfterEdit,
            // UserUpdateCompaniesAccess and UserUpdateRoleAssignment rebuild from the client's
            // DataSet. An edit round trip therefore fetches here and posts back to one of those
            // methods.
            Sage.MMSAdmin.DBSchema.Users.UserForEdit user = Sage.MMSAdmin.DBLayer.Users.UserGetForEditById(id);

            return user;
        }
        catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
        }
        return null;
    }

    #endregion

    #region Update user

    /// <summary>
    /// Update role assignment for edited user.
    /// </summary>
    /// <param name="ds"></param>
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod()]
    public void UserUpdateAssignment(DataSet ds)
    {
        try
        {
            // The logon check's result is kept as the acting user's id and is passed to the DB
            // layer together with the change.
            int currentUserID = CheckLogonInfo();

            // This method rebuilds the posted DataSet as the Roles RoleForEdit schema.
            // UserUpdateRoleAssignment instead builds UserForEdit and calls a different DB
            // routine.
            Sage.MMSAdmin.DBSchema.Roles.RoleForEdit grid = Sage.MMSAdmin.DBSchema.Roles.RoleForEdit.NewMerged(ds);
            Sage.MMSAdmin.DBLayer.Users.UserUpdateAssignment(grid, currentUserID);
        }
        catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
        }
    }

    #endregion

    #region Other stuff

    /// <summary>
    /// Add specified user to the database
    /// </summary>
    /// <param name="ds"></param>
    /// <returns></returns>
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod()]
    public int UserAdd(DataSet ds, out Sage.MMSAdmin.DBLayer.PasswordPolicyResult result)
    {
        // An out parameter must be assigned on every path, including the catch paths, so it starts
        // as OK. A caller who gets 0 with OK has hit an exception, not a policy rejection, and
        // should check the result header.
        result = Sage.MMSAdmin.DBLayer.PasswordPolicyResult.OK;
        try
        {
            int currentUserId = CheckLogonInfo();

            Sage.MMSAdmin.DBSchema.Users.User4Edit User = Sage.MMSAdmin.DBSchema.Users.User4Edit.NewMerged(ds);
            // Only the first tblUser row is read for the password. An empty table throws here, and
            // the method then returns 0 with an error header.
            Sage.MMSAdmin.DBSchema.Users.User4Edit.tblUserRow user = User.tblUser[0];

            // The policy check is given 0 as the user id. Any result other than OK returns 0
            // before anything is hashed or written, and the caller reads the reason from the out
            // parameter.
            result = Sage.MMSAdmin.DBLayer.LoginTicket.IsPasswordValidForChange(0, user.UserPassword);
            if (result != Sage.MMSAdmin.DBLayer.PasswordPolicyResult.OK)
                return 0;
            // The plain password is turned into a hash and salt here, and those two values are the
            // credentials handed to UserAdd.
            Sage.MMSAdmin.Cryptography.PasswordHash pwdHash = PasswordHash.Create(user.UserPassword);
            // Returns whatever int the DB layer's UserAdd gives, together with the acting user's
            // id. Every failure path in this method returns 0 instead.
            return Sage.MMSAdmin.DBLayer.Users.UserAdd(User, pwdHash.Hash, pwdHash.Salt, currentUserId);
        }
        catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
        }
        // This is the exception path. The out parameter is still OK here, so only the result
        // header shows what went wrong.
        return 0;
    }

    /// <summary>
    /// Update user
    /// </summary>
    /// <param name="ds"></param>
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod()]
    public LockingInfo UserUpdateAfterEdit(DataSet ds)
    {
        try
        {
            CheckLogonInfo();

            // The posted DataSet is rebuilt as a typed UserForEdit before the update. The
            // LockingInfo that the DB layer returns goes back to the client as is.
            Sage.MMSAdmin.DBSchema.Users.UserForEdit user = Sage.MMSAdmin.DBSchema.Users.UserForEdit.NewMerged(ds);
            return Sage.MMSAdmin.DBLayer.Users.UserUpdateAfterEdit(user);
        }
        catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
        }
        // Null LockingInfo means the update failed, and the reason is in the result header.
        return null;
    }

    /// <summary>
    /// Update company access flags for specified user.
    /// </summary>
    /// <param name="ds"></param>
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod()]
    public LockingInfo UserUpdateCompaniesAccess(DataSet ds)
    {
        try
        {
            CheckLogonInfo();

            Sage.MMSAdmin.DBSchema.Users.UserForEdit user = Sage.MMSAdmin.DBSchema.Users.UserForEdit.NewMerged(ds);
            // Takes the same UserForEdit input as UserUpdateAfterEdit but calls a different DB
            // routine. No acting user id is passed.
            return Sage.MMSAdmin.DBLayer.Users.UserUpdateCompaniesAccess(user);
        }
        catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
        }
        return null;
    }

    /// <summary>
    /// Update role assignment for edited user.
    /// </summary>
    /// <param name="ds"></param>
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod()]
    public void UserUpdateRoleAssignment(DataSet ds)
    {
        try
        {
            int currentUserID = CheckLogonInfo();

            // Builds UserForEdit from the post, unlike UserUpdateAssignment, which builds
            // RoleForEdit. The acting user's id from the logon check goes along with it.
            Sage.MMSAdmin.DBSchema.Users.UserForEdit grid = Sage.MMSAdmin.DBSchema.Users.UserForEdit.NewMerged(ds);
            Sage.MMSAdmin.DBLayer.Users.UserUpdateRoleAssignment(grid, currentUserID);
        }
        catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
        }
    }

    /// <summary>
    /// Test if given user name already exists in database.
    /// </summary>
    /// <param name="name">Name to test</param>
    /// <returns>0 - if name doesn't exist or negative if name exists</returns>
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod()]
    public int UserCheckIfNameExists(string name)
    {
        // Starts at 0, which the summary gives as the 'name does not exist' answer. A failed call
        // also returns 0, so only the result header tells the two cases apart.
        int result = 0;
        try
        {
            CheckLogonInfo();

            result = Sage.MMSAdmin.DBLayer.Users.UserCheckIfNameExists(name);
        }
        catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
        }
        return result;
    }

    /// <summary>
    /// Check if account is locked
    /// </summary>
    /// <param name="userID">ID of the user to check</param>
    /// <param name="removeLockIfPossible">Completely removes the lock from the database</param>
    /// <returns></returns>
    [WebMethod()]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public bool UserAccountIsLocked(int userID, bool removeLockIfPossible)
    {
        // Defaults to false, so an error reads as 'not locked' unless the caller checks the result
        // header.
        bool result = false;
        try
        {
            int currentUserID = CheckLogonInfo();
            // The acting user's id is sent along with removeLockIfPossible, so the DB layer gets
            // both the request to remove the lock and the id of the user asking.
            result = Sage.MMSAdmin.DBLayer.UserAccount.UserAccountIsLocked(userID, removeLockIfPossible, currentUserID);
        }
        catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
        }
        return result;
    }

    /// <summary>
    /// Clears the lockout of the account given by UserID and passes the acting user's id from the
    /// logon check to the DB layer. It returns nothing, so the result header is the only sign of
    /// failure.
    /// </summary>
    [WebMethod()]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void UserAccountLockoutClear(int UserID)
    {
        try
        {
            int currentUserID = CheckLogonInfo();
            Sage.MMSAdmin.DBLayer.UserAccount.ClearUserLockout(UserID, currentUserID);
        }
        catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
        }
    }

    /// <summary>
    /// Check if user has admin role.
    /// </summary>
    /// <param name="userID"></param>
    /// <returns></returns>
    [WebMethod()]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public bool UserIsAdminRole(int userID)
    {
        // Defaults to false, so a failed check reports the user as not in the admin role.
        bool result = false;
        try
        {
            CheckLogonInfo();
            result = Sage.MMSAdmin.DBLayer.UserAccount.UserIsAdminRole(userID);
        }
        catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
        }
        return result;
    }

    /// <summary>
    /// Disable user account
    /// </summary>
    /// <param name="Id"></param>
    /// <param name="OpLock"></param>
    /// <returns></returns>
    [WebMethod()]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public int UserDisable(int Id, byte[] OpLock, int currentUserID, out LockingInfo info)
    {
        // -1 marks failure, and info stays null unless the DB call sets it.
        int result = -1;
        info = null;
        try
        {
            // The currentUserID argument is overwritten by the logon check's id before use, so the
            // value the client sends does not reach the DB layer.
            currentUserID = CheckLogonInfo();
            // OpLock is passed through unchanged, and the LockingInfo comes back through the DB
            // layer's own out parameter.
            result = Sage.MMSAdmin.DBLayer.Users.UserDisable(Id, OpLock, currentUserID, out info);
        }
        catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
        }
        return result;
    }

    /// <summary>
    /// Enable user account
    /// </summary>
    /// <param name="id"></param>
    /// <param name="OpLock"></param>
    /// <returns></returns>
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod()]
    public LockingInfo UserEnable(int id, byte[] OpLock)
    {
        try
        {
            CheckLogonInfo();

            // Unlike UserDisable, this call passes no acting user id. OpLock goes through
            // unchanged and the DB layer's LockingInfo is returned.
            return Sage.MMSAdmin.DBLayer.Users.UserEnable(id, OpLock);
        }
        catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
        }
        return null;
    }
    /// <summary>
    /// Change user can edit roles flag
    /// </summary>
    /// <param name="userID"></param>
    /// <param name="canEditRoles"></param>
    /// <param name="OpLock"></param>
    /// <returns></returns>
    [WebMethod()]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public LockingInfo UserChangeCanEditRolesFlag(int userID, int canEditRoles, byte[] OpLock)
    {
        try
        {
            CheckLogonInfo();
            // The flag is an int rather than a bool and is forwarded as is. This method applies no
            // range check of its own.
            return Sage.MMSAdmin.DBLayer.Users.UserChangeCanEditRolesFlag(userID, canEditRoles, OpLock);
        }
        catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
        }
        return null;
    }

    /// <summary>
    /// Change user can edit workspaces flag
    /// </summary>
    /// <param name="userID"></param>
    /// <param name="canEditWorkspaces"></param>
    /// <param name="OpLock"></param>
    /// <returns></returns>
    [WebMethod()]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public LockingInfo UserChangeCanEditWorkspacesFlag(int userID, int canEditWorkspaces, byte[] OpLock)
    {
        try
        {
            CheckLogonInfo();

            // Same pattern as the roles flag: the int flag and OpLock go straight to the DB layer,
            // and null is returned on failure.
            return Sage.MMSAdmin.DBLayer.Users.UserChangeCanEditWorkspacesFlag(userID, canEditWorkspaces, OpLock);
        }
        catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
        }
        return null;
    }

    /// <summary>
    /// Change password never expires flag
    /// </summary>
    /// <param name="userID"></param>
    /// <param name="userPasswordNeverExpires"></param>
    /// <param name="OpLock"></param>
    /// <returns></returns>
    [WebMethod()]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public LockingInfo UserPasswordNeverExpiresFlag(int userID, int userPasswordNeverExpires, byte[] OpLock)
    {
        try
        {
            CheckLogonInfo();

            // The int flag is forwarded without checking, and the LockingInfo or null is returned
            // as in the other flag setters.
            return Sage.MMSAdmin.DBLayer.Users.UserPasswordNeverExpiresFlag(userID, userPasswordNeverExpires, OpLock);
        }
        catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
        }
        return null;
    }

    #endregion

    #region User disabled

    /// <summary>
    /// Check if user account is disabled.
    /// </summary>
    /// <param name="id"></param>
    /// <returns></returns>
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod()]
    public bool UserAccountIsDisabled(int id)
    {
        try
        {
            CheckLogonInfo();

            return Sage.MMSAdmin.DBLayer.UserAccount.UserAccountIsDisabled(id);
        }
        catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
        }
        // Returns true after a failure, so an error makes the account read as disabled. The other
        // boolean checks in this service default to false instead.
        return true;
    }

    #endregion


    /// <summary>
    /// Lists users who are currently active in some company, with that company, their login details
    /// and, when known, the client's IP address and host name. It returns an empty list when there
    /// is nothing to report and null only on failure.
    /// </summary>
    [WebMethod()]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet UsersLoggedOnList()
    {
        try
        {
            CheckLogonInfo();

            // Created up front so that the early exits below return an empty list rather than
            // null.
            LoggedOnUserList result = new LoggedOnUserList();

            //get enabled not locked users
            var resUserGetList = Sage.MMSAdmin.DBLayer.Users.UserGetList(false);

            // Maps each user id to the id of the company where the user was found active, with 0
            // meaning not found yet, so a company whose id is 0 could never mark a user active.
            // Add throws on a repeated user id, and the outer catch turns that into a failure.
            var usersToCheckState = new Dictionary<int, int>();
            // Keeps a user only when Disabled and IsLocked are each null or not positive. For
            // example, Disabled 1 drops the user, while Disabled null with IsLocked 0 keeps them.
            foreach (var user in resUserGetList.tblUser)
                if ((user.IsDisabledNull() || user.Disabled <= 0) &&
                    (user.IsIsLockedNull() || user.IsLocked <= 0))
                    usersToCheckState.Add(user.UserID, 0);
            // With no candidate users, nobody can be active, so the empty list is returned without
            // reading companies.
            if (usersToCheckState.Count == 0)
                return result;

            //get companies (for subscribing later)
            var resCompanyGetList = Sage.MMSAdmin.DBLayer.Companies.CompanyGetList();

            var attachmentsPaths = new Dictionary<int, string>();
            foreach (var company in resCompanyGetList.tblCompany)
            {
                // Skips a company when its database name, database server or attachments path is
                // null or empty, because such a company cannot be checked.
                if (company.IsCompanyDBNameNull() ||
                    company.IsCompanyDBServerNameNull() ||
                    company.IsCompanyAttachmentsUNCNull() ||
                    (company.CompanyDBName == String.Empty) ||
                    (company.CompanyDBServerName == String.Empty) ||
                    (company.CompanyAttachmentsUNC == String.Empty))
                    continue;

                // Upper-casing the path makes the duplicate test below ignore letter case, so
                // paths that differ only in case share one activity check.
                var attachmentsPath = company.CompanyAttachmentsUNC.ToUpper();

                // Only the first company with a given path is kept, keyed by its id. A later
                // company on the same path is never reported as a user's company, and
                // ContainsValue scans every entry on each test.
                if (!attachmentsPaths.ContainsValue(attachmentsPath))
                    attachmentsPaths.Add(company.CompanyID, attachmentsPath);
            }

            // With no usable path there is nothing to query, so the empty list goes back.
            if (attachmentsPaths.Count == 0)
                return result;//only dummy companies, non of live users

            //for each DB check who is using it
            foreach (var attachmentsPath in attachmentsPaths)
            {
                // The candidate list is rebuilt for each path from the users still at 0. A user
                // found active on one path is not checked again and keeps the first company found,
                // in the dictionary's enumeration order.
                var candidates = new List<int>();
                foreach (var user in usersToCheckState)
                    if (user.Value == 0)
                        candidates.Add(user.Key);
                // Once every user has a company, the remaining paths are not queried.
                if (candidates.Count == 0)
                    break;//everybody is checked

                List<int> activeInThisCompany = null;
                try
                {
                    // Asks the licensing ActiveUsers helper which of the candidate ids are active
                    // against this attachments path.
                    activeInThisCompany = Sage.MMSAdmin.Licensing.SvnTools.ActiveUsers(candidates, attachmentsPath.Value);
                }
                catch (Exception ex)
                {
                    // A failure on one path is logged and that path is skipped, so one unreachable
                    // share does not fail the whole list.
                    Logging.UnhandledException(ex);
                }

                // Each id the check returns is set to this path's company id, which takes it out
                // of the candidate lists for later paths.
                if (activeInThisCompany != null &&
                    activeInThisCompany.Count > 0)
                    foreach (var activeInThisCompanyUserId in activeInThisCompany)
                        usersToCheckState[activeInThisCompanyUserId] = attachmentsPath.Key;
            }

            //create result - all active users with company
            foreach (var activeUserInfo in usersToCheckState)
            {
                // Users still mapped to 0 were not found on any path and are left out of the
                // result.
                if (activeUserInfo.Value == 0)
                    continue;//not active
                // Both lookups use the tables fetched earlier, so building the rows makes no
                // further database calls.
                var company = resCompanyGetList.tblCompany.FindByCompanyID(activeUserInfo.Value);
                var user = resUserGetList.tblUser.FindByUserID(activeUserInfo.Key);
                var userRow = result.User.NewUserRow();
                userRow.UserID = user.UserID;
                userRow.UserLoginName = user.UserLoginName;
                userRow.CompanyID = company.CompanyID;
                userRow.CompanyName = company.CompanyName;
                // The optional email and name columns are copied only when the source has a value,
                // leaving the result column unset otherwise.
                if (!user.IsUserEmailNull())
                    userRow.UserEmail = user.UserEmail;
                if (!user.IsUserNameNull())
                    userRow.UserName = user.UserName;
                result.User.AddUserRow(userRow);
            }

            // Reads logged-client data held by another service class, keyed by login. When it is
            // present, each result row whose login matches a key, ignoring case through ToUpper,
            // gets that client's IP address and host name. If several keys match one login, the
            // last key visited wins.
            var data = CyraliaSAAService.DicLoggedClientInformation;
            if (data != null)
                foreach (LoggedOnUserList.UserRow user in result.User.Rows)
                    foreach (string login in data.Keys)
                        if (login.ToUpper() == user.UserLoginName.ToUpper())
                        {
                            user.IPAddress = data[login].ClientIP;
                            user.HostName = data[login].ClientInformation.ClientHostName;
                        }

            return result;
        }
        catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
        }
        return null;
    }
    /// <summary>
    /// Fills three out parameters: the total number of users, the number of locked users and the
    /// logged-on list. They are set before the try, so each has a value even when the logon check
    /// fails. The int return is 0 on every path, so the results travel only through the out
    /// parameters.
    /// </summary>
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod()]
    public int GetSystemInformation(out int number, out int lockedUsers, out DataSet ds)
    {
        number = 0;
        lockedUsers = 0;
        ds = null;

        try
        {
            CheckLogonInfo();

            number = 0;
            lockedUsers = 0;
            number = Sage.MMSAdmin.DBLayer.Users.UserGetNumberOfUsers();
            lockedUsers = Sage.MMSAdmin.DBLayer.Users.UserGetLockedUsersNumber();
            // UsersLoggedOnList repeats the logon check and catches its own errors. A failure
            // there leaves ds null and sets the result header without throwing here, and the two
            // counts keep their values.
            ds = UsersLoggedOnList();
        }
        catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
        }

        // Always 0, whether the calls above succeeded or not.
        return 0;
    }

    /// <summary>
    /// Retrieve details about specified Async Task
    /// </summary>
    /// <param name="server"></param>
    /// <param name="guid"></param>
    /// <returns></returns>
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod()]
    public DataSet GetAsyncTaskStatus(string server, string guid)
    {
        // Only the outgoing header is declared on this method, so no logon header is read and
        // CheckLogonInfo is not called.
        try
        {
            // new Guid throws for a null string or one not in a GUID format. The general catch
            // then reports that as a failure and the method returns null.
            return Sage.MMSAdmin.DBLayer.AsyncTasks.GetTaskInfo(server, new Guid(guid));
        }
        catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
            // Each catch returns null itself, so no return statement follows the try.
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
            return null;
        }
    }

    /// <summary>
    /// Removes details about specified Async Task
    /// </summary>
    /// <param name="server"></param>
    /// <param name="guid"></param>
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod()]
    public void DeleteAsyncTask(string server, string guid)
    {
        try
        {
            // The guid string is parsed the same way as in GetAsyncTaskStatus, so a malformed id
            // fails before the DB layer is called and shows up only in the result header.
            Sage.MMSAdmin.DBLayer.AsyncTasks.DeleteTask(server, new Guid(guid));
        }
        catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
        }
    }
    #endregion

    #region Roles

    /// <summary>
    /// Retrieve all roles from database.
    /// </summary>
    /// <returns></returns>
    [WebMethod()]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet RoleGetList()
    {
        try
        {
            CheckLogonInfo();
            // The role list is returned as produced by the DB layer, or null after a failure.
            return Sage.MMSAdmin.DBLayer.Roles.RoleGetList();
        }
        catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
        }
        return null;
    }

    /// <summary>
    /// Retrieve details about specified role
    /// </summary>
    /// <param name="roleID"></param>
    /// <returns></returns>
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod()]
    public DataSet RoleGetByID(int roleID)
    {
        try
        {
            CheckLogonInfo();
            // The role with the given roleID is returned as the DB layer builds it, and a failed
            // call returns null with the reason in the result header.
            return Sage.MMSAdmin.DBLayer.Roles.RoleGetByID(roleID);
        }
        catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
        }
        return null;
    }

    #endregion
}
