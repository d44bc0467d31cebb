// Data layer stand-in: users, accounts, logon sessions and the password policy (see Store.cs).
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Sage.MMSAdmin.AdminAPI;
using Sage.MMSAdmin.Cryptography;
using Sage.MMSAdmin.DBSchema;
using Sage.MMSAdmin.DBSchema.Others;
using Sage.MMSAdmin.DBSchema.Roles;
using Sage.MMSAdmin.DBSchema.Users;

namespace Sage.MMSAdmin.DBLayer
{
    public enum PasswordPolicyResult
    {
        OK = 0,
        ValidPassword = 1,
        Failed = 2,
        UserNotFound = 3,
        Unknown = 4,
    }

    /// <summary>The user a logon opened a session for.</summary>
    public class UserInfo
    {
        public int UserID;
        public string UserLoginName;
        public string UserName;
        public string SessionID;
        public bool IsAdministrator;
        public string[] Roles;
    }

    public class UserCredentials
    {
        public string LoginName;
        public string Password;
    }

    public class PasswordPolicySettings
    {
        public int MinLength;
        public bool RequireDigit;
        public bool RequireMixedCase;
        public int MaxFailedLogons;
        public int ExpiryDays;
    }

    public static class Users
    {
        static ConfigDatabase Db { get { return Store.Db; } }

        /// <summary>All users, or (false) only those neither disabled nor locked.</summary>
        public static UserList UserGetList(bool includeDisabledAndLocked)
        {
            lock (Store.Sync)
                return Store.Fill(new UserList(), "tblUser", r => includeDisabledAndLocked || (Store.Int(r, "Disabled") <= 0 && Store.Int(r, "IsLocked") <= 0));
        }

        public static UserList UserGetbyId(int id)
        {
            lock (Store.Sync)
                return Store.Fill(new UserList(), "tblUser", r => Store.Int(r, "UserID") == id);
        }

        /// <summary>The user with the roles and companies to choose from and those it has.</summary>
        public static UserForEdit UserGetForEditById(int id)
        {
            lock (Store.Sync)
            {
                Store.Get(Db.tblUser, id);
                var ufe = new UserForEdit();
                Store.Fill(ufe, "tblUser", r => Store.Int(r, "UserID") == id);
                Store.Fill(ufe, "tblRole", null);
                Store.Fill(ufe, "tblCompany", null);
                Store.Fill(ufe, "tblUserRole", r => Store.Int(r, "UserRoleUserID") == id);
                return Store.Fill(ufe, "tblUserCompany", r => Store.Int(r, "UserCompanyUserID") == id);
            }
        }

        public static int UserCheckIfNameExists(string name)
        {
            lock (Store.Sync)
                return Db.tblUser.Any(u => string.Equals(u.UserLoginName, name, StringComparison.OrdinalIgnoreCase)) ? -1 : 0;
        }

        public static int UserAdd(User4Edit user, byte[] hash, byte[] salt, int currentUserId)
        {
            lock (Store.Sync)
            {
                User4Edit.tblUserRow values = user.tblUser[0];
                if (UserCheckIfNameExists(values.UserLoginName) != 0)
                    ResultException.Throw(ResultCode.NameAlreadyExists, new Exception(values.UserLoginName));
                var row = (ConfigDatabase.tblUserRow)Store.Insert(Db.tblUser, values);
                row.SetUserPasswordNull();
                var secret = Db.tblUserSecret.NewtblUserSecretRow();
                secret.UserSecretUserID = row.UserID;
                secret.UserSecretHash = hash;
                secret.UserSecretSalt = salt;
                Db.tblUserSecret.AddtblUserSecretRow(secret);
                row.UserPasswordChanged = DateTime.Now;
                foreach (string flag in new[] { "Disabled", "IsLocked", "UserFailedLogons", "UserPasswordNeverExpires", "UserCanEditRoles", "UserCanEditWorkspaces", "UserAccessAllCompanies" })
                    if (row.IsNull(flag))
                        row[flag] = 0;
                foreach (User4Edit.tblUserRoleRow link in user.tblUserRole)
                    AddLink("tblUserRole", "UserRoleUserID", row.UserID, "UserRoleRoleID", link.UserRoleRoleID);
                foreach (User4Edit.tblUserCompanyRow link in user.tblUserCompany)
                    AddLink("tblUserCompany", "UserCompanyUserID", row.UserID, "UserCompanyCompanyID", link.UserCompanyCompanyID);
                return row.UserID;
            }
        }

        /// <summary>A new row of the password hashes, which no result set carries.</summary>
        internal static ConfigDatabase.tblUserSecretRow Secret(ConfigDatabase db, int userId, PasswordHash hash)
        {
            var secret = db.tblUserSecret.NewtblUserSecretRow();
            secret.UserSecretUserID = userId;
            secret.UserSecretHash = hash.Hash;
            secret.UserSecretSalt = hash.Salt;
            return secret;
        }

        internal static void AddLink(string table, string column1, int value1, string column2, int value2)
        {
            DataTable t = Store.Db.Tables[table];
            foreach (DataRow r in t.Rows)
                if (Store.Int(r, column1) == value1 && Store.Int(r, column2) == value2)
                    return;
            DataRow row = t.NewRow();
            row[column1] = value1;
            row[column2] = value2;
            t.Rows.Add(row);
            t.AcceptChanges();
        }

        /// <summary>Name, e-mail and flags as edited (the password columns stay).</summary>
        public static LockingInfo UserUpdateAfterEdit(UserForEdit user)
        {
            lock (Store.Sync)
            {
                UserForEdit.tblUserRow values = user.tblUser[0];
                DataRow stored = Store.Get(Db.tblUser, values.UserID);
                Store.CheckLock(stored, values.IsOpLockNull() ? null : values.OpLock);
                foreach (string column in new[] { "UserLoginName", "UserName", "UserEmail", "UserPasswordNeverExpires", "UserCanEditRoles", "UserCanEditWorkspaces", "UserAccessAllCompanies" })
                    if (!values.IsNull(column))
                        stored[column] = values[column];
                return Store.Stamp(stored);
            }
        }

        public static LockingInfo UserUpdateCompaniesAccess(UserForEdit user)
        {
            lock (Store.Sync)
            {
                UserForEdit.tblUserRow values = user.tblUser[0];
                DataRow stored = Store.Get(Db.tblUser, values.UserID);
                Store.CheckLock(stored, values.IsOpLockNull() ? null : values.OpLock);
                if (!values.IsUserAccessAllCompaniesNull())
                    stored["UserAccessAllCompanies"] = values.UserAccessAllCompanies;
                Store.Delete("tblUserCompany", r => Store.Int(r, "UserCompanyUserID") == values.UserID);
                foreach (UserForEdit.tblUserCompanyRow link in user.tblUserCompany)
                    AddLink("tblUserCompany", "UserCompanyUserID", values.UserID, "UserCompanyCompanyID", link.UserCompanyCompanyID);
                return Store.Stamp(stored);
            }
        }

        /// <summary>The user's roles become those of the grid's user-role rows.</summary>
        public static void UserUpdateRoleAssignment(UserForEdit grid, int currentUserID)
        {
            lock (Store.Sync)
            {
                int userId = grid.tblUser[0].UserID;
                Store.Get(Db.tblUser, userId);
                Store.Delete("tblUserRole", r => Store.Int(r, "UserRoleUserID") == userId);
                foreach (UserForEdit.tblUserRoleRow link in grid.tblUserRole)
                    AddLink("tblUserRole", "UserRoleUserID", userId, "UserRoleRoleID", link.UserRoleRoleID);
            }
        }

        /// <summary>The role's users become those of the grid's user-role rows.</summary>
        public static void UserUpdateAssignment(RoleForEdit grid, int currentUserID)
        {
            lock (Store.Sync)
            {
                int roleId = grid.tblRole[0].RoleID;
                Store.Get(Db.tblRole, roleId);
                Store.Delete("tblUserRole", r => Store.Int(r, "UserRoleRoleID") == roleId);
                foreach (RoleForEdit.tblUserRoleRow link in grid.tblUserRole)
                    AddLink("tblUserRole", "UserRoleUserID", link.UserRoleUserID, "UserRoleRoleID", roleId);
            }
        }

        static LockingInfo SetColumn(int id, string column, object value, byte[] opLock)
        {
            lock (Store.Sync)
            {
                DataRow stored = Store.Get(Db.tblUser, id);
                Store.CheckLock(stored, opLock);
                stored[column] = value;
                return Store.Stamp(stored);
            }
        }

        /// <summary>0 when the account was disabled.</summary>
        public static int UserDisable(int id, byte[] opLock, int currentUserID, out LockingInfo info)
        {
            info = SetColumn(id, "Disabled", 1, opLock);
            return 0;
        }

        public static LockingInfo UserEnable(int id, byte[] opLock) { return SetColumn(id, "Disabled", 0, opLock); }

        public static LockingInfo UserChangeCanEditRolesFlag(int id, int value, byte[] opLock) { return SetColumn(id, "UserCanEditRoles", value, opLock); }

        public static LockingInfo UserChangeCanEditWorkspacesFlag(int id, int value, byte[] opLock) { return SetColumn(id, "UserCanEditWorkspaces", value, opLock); }

        public static LockingInfo UserPasswordNeverExpiresFlag(int id, int value, byte[] opLock) { return SetColumn(id, "UserPasswordNeverExpires", value, opLock); }

        public static int UserGetNumberOfUsers()
        {
            lock (Store.Sync)
                return Db.tblUser.Count;
        }

        public static int UserGetLockedUsersNumber()
        {
            lock (Store.Sync)
                return Db.tblUser.Count(u => !u.IsIsLockedNull() && u.IsLocked > 0);
        }
    }

    public static class UserAccount
    {
        public static bool UserAccountIsLocked(int userID, bool removeLockIfPossible, int currentUserID)
        {
            lock (Store.Sync)
            {
                DataRow user = Store.Get(Store.Db.tblUser, userID);
                if (Store.Int(user, "IsLocked") <= 0)
                    return false;
                if (!removeLockIfPossible)
                    return true;
                ClearUserLockout(userID, currentUserID);
                return false;
            }
        }

        public static void ClearUserLockout(int userID, int currentUserID)
        {
            lock (Store.Sync)
            {
                DataRow user = Store.Get(Store.Db.tblUser, userID);
                user["IsLocked"] = 0;
                user["UserFailedLogons"] = 0;
                Store.Stamp(user);
            }
        }

        public static bool UserIsAdminRole(int userID)
        {
            lock (Store.Sync)
                return RoleIdsOf(userID).Any(id => Store.Int(Store.Get(Store.Db.tblRole, id), "RoleIsAdministrative") > 0);
        }

        public static bool UserAccountIsDisabled(int id)
        {
            lock (Store.Sync)
                return Store.Int(Store.Get(Store.Db.tblUser, id), "Disabled") > 0;
        }

        /// <summary>The user with this login name, or null.</summary>
        public static UserData.tblUserRow UserGetByName(string userName)
        {
            lock (Store.Sync)
            {
                UserData data = Store.Fill(new UserData(), "tblUser", r => string.Equals(Store.Str(r, "UserLoginName"), userName, StringComparison.OrdinalIgnoreCase));
                return data.tblUser.Count > 0 ? data.tblUser[0] : null;
            }
        }

        internal static List<int> RoleIdsOf(int userID)
        {
            return Store.Rows("tblUserRole").Where(r => Store.Int(r, "UserRoleUserID") == userID).Select(r => Store.Int(r, "UserRoleRoleID")).ToList();
        }
    }

    public static class LoginTicket
    {
        static ConfigDatabase.tblUserRow FindUser(string loginName)
        {
            return Store.Db.tblUser.FirstOrDefault(u => string.Equals(u.UserLoginName, loginName, StringComparison.OrdinalIgnoreCase));
        }

        static bool Matches(ConfigDatabase.tblUserRow user, string password)
        {
            var secret = (ConfigDatabase.tblUserSecretRow)Store.Db.tblUserSecret.Rows.Find(user.UserID);
            if (secret == null || secret.IsUserSecretSaltNull() || secret.IsUserSecretHashNull())
                return false;
            return PasswordHash.Create(password ?? string.Empty, secret.UserSecretSalt).Verify(secret.UserSecretHash);
        }

        /// <summary>Checks the password (counting failures up to the policy's lockout) and opens a session.</summary>
        public static UserInfo Login(string loginName, string password)
        {
            lock (Store.Sync)
            {
                ConfigDatabase.tblUserRow user = FindUser(loginName);
                if (user == null)
                    ResultException.Throw(ResultCode.InvalidPassword);
                if (user.Disabled > 0)
                    ResultException.Throw(ResultCode.UserDisabled);
                if (user.IsLocked > 0)
                    ResultException.Throw(ResultCode.UserLockout);
                if (!Matches(user, password))
                {
                    user.UserFailedLogons = user.UserFailedLogons + 1;
                    int max = Store.Db.tblPolicy[0].PolicyMaxFailedLogons;
                    if (max > 0 && user.UserFailedLogons >= max)
                    {
                        user.IsLocked = 1;
                        ResultException.Throw(ResultCode.UserLockout);
                    }
                    ResultException.Throw(ResultCode.InvalidPassword);
                }
                user.UserFailedLogons = 0;
                user.UserLastLogon = DateTime.Now;
                string session = Guid.NewGuid().ToString("N");
                var ticket = Store.Db.tblLoginTicket.NewtblLoginTicketRow();
                ticket.LoginTicketSessionID = session;
                ticket.LoginTicketUserID = user.UserID;
                ticket.LoginTicketCreated = DateTime.Now;
                Store.Db.tblLoginTicket.AddtblLoginTicketRow(ticket);
                List<int> roleIds = UserAccount.RoleIdsOf(user.UserID);
                return new UserInfo
                {
                    UserID = user.UserID,
                    UserLoginName = user.UserLoginName,
                    UserName = user.IsUserNameNull() ? user.UserLoginName : user.UserName,
                    SessionID = session,
                    IsAdministrator = UserAccount.UserIsAdminRole(user.UserID),
                    Roles = roleIds.Select(id => Store.Str(Store.Get(Store.Db.tblRole, id), "RoleName")).ToArray(),
                };
            }
        }

        /// <summary>A logon to the admin service: the user must hold an administrative role.</summary>
        public static UserInfo LoginAdmin(string loginName, string password)
        {
            UserInfo info = Login(loginName, password);
            if (!info.IsAdministrator)
            {
                lock (Store.Sync)
                    Store.Delete("tblLoginTicket", r => Store.Str(r, "LoginTicketSessionID") == info.SessionID);
                ResultException.Throw(ResultCode.DBConfigInvalidLogonAccessDenied);
            }
            return info;
        }

        public static UserInfo LoginUser(string loginName, string password) { return Login(loginName, password); }

        /// <summary>The user ID of an open session (0 when there is none); adminRequired also asks for an administrator.</summary>
        public static int SessionValid(string sessionID, bool adminRequired)
        {
            lock (Store.Sync)
            {
                DataRow ticket = sessionID == null ? null : Store.Db.tblLoginTicket.Rows.Find(sessionID);
                if (ticket == null)
                    return 0;
                int userId = Store.Int(ticket, "LoginTicketUserID");
                DataRow user = Store.Db.tblUser.Rows.Find(userId);
                if (user == null || Store.Int(user, "Disabled") > 0 || Store.Int(user, "IsLocked") > 0)
                    return 0;
                if (adminRequired && !UserAccount.UserIsAdminRole(userId))
                    return 0;
                return userId;
            }
        }

        /// <summary>OK when the password meets the policy.</summary>
        public static PasswordPolicyResult IsPasswordValid(string password)
        {
            lock (Store.Sync)
            {
                ConfigDatabase.tblPolicyRow p = Store.Db.tblPolicy[0];
                password = password ?? string.Empty;
                if (password.Length < p.PolicyMinLength)
                    return PasswordPolicyResult.Failed;
                if (p.PolicyRequireDigit > 0 && !password.Any(char.IsDigit))
                    return PasswordPolicyResult.Failed;
                if (p.PolicyRequireMixedCase > 0 && !(password.Any(char.IsUpper) && password.Any(char.IsLower)))
                    return PasswordPolicyResult.Failed;
                return PasswordPolicyResult.OK;
            }
        }

        public static PasswordPolicyResult IsPasswordValidForChange(int userID, string password)
        {
            return IsPasswordValid(password);
        }

        static PasswordPolicyResult SetPassword(ConfigDatabase.tblUserRow user, string newPassword)
        {
            if (IsPasswordValid(newPassword) != PasswordPolicyResult.OK)
                return PasswordPolicyResult.Failed;
            PasswordHash hash = PasswordHash.Create(newPassword);
            Store.Delete("tblUserSecret", r => Store.Int(r, "UserSecretUserID") == user.UserID);
            Store.Db.tblUserSecret.AddtblUserSecretRow(Users.Secret(Store.Db, user.UserID, hash));
            user.UserPasswordChanged = DateTime.Now;
            Store.Stamp(user);
            return PasswordPolicyResult.ValidPassword;
        }

        /// <summary>An administrator (session user) sets a user's password; ValidPassword when changed.</summary>
        public static PasswordPolicyResult UserPasswordChange(int sessionUserId, string userName, string newPassword, out int policyId, byte[] opLock, out LockingInfo info)
        {
            policyId = 1;
            info = null;
            lock (Store.Sync)
            {
                ConfigDatabase.tblUserRow user = FindUser(userName);
                if (user == null)
                    return PasswordPolicyResult.UserNotFound;
                Store.CheckLock(user, opLock);
                PasswordPolicyResult result = SetPassword(user, newPassword);
                info = new LockingInfo(user.UserID, user.OpLock);
                return result;
            }
        }

        public static PasswordPolicyResult UserPasswordChange(string loginName, string newPassword, out int changedWhen)
        {
            changedWhen = 0;
            lock (Store.Sync)
            {
                ConfigDatabase.tblUserRow user = FindUser(loginName);
                if (user == null)
                    return PasswordPolicyResult.UserNotFound;
                PasswordPolicyResult result = SetPassword(user, newPassword);
                changedWhen = (int)(DateTime.Now - new DateTime(2000, 1, 1)).TotalDays;
                return result;
            }
        }

        /// <summary>A user changes its own password, giving the old one.</summary>
        public static PasswordPolicyResult UserPasswordChangeNoOpLockCheck(int userID, string userName, string oldPassword, string newPassword, out int traceID)
        {
            traceID = 0;
            lock (Store.Sync)
            {
                var user = (ConfigDatabase.tblUserRow)Store.Db.tblUser.Rows.Find(userID);
                if (user == null || !string.Equals(user.UserLoginName, userName, StringComparison.OrdinalIgnoreCase))
                    return PasswordPolicyResult.UserNotFound;
                if (!Matches(user, oldPassword))
                    return PasswordPolicyResult.Failed;
                return SetPassword(user, newPassword);
            }
        }
    }

    public static class PasswordPolicy
    {
        public static Policy PolicyGet()
        {
            lock (Store.Sync)
                return Store.Fill(new Policy(), "tblPolicy", null);
        }

        /// <summary>Sets one policy column (by name) to the value given as text.</summary>
        public static void PolicyUpdateColumn(string policyName, string value, int adminUserID, Policy policy, out LockingInfo info)
        {
            lock (Store.Sync)
            {
                Policy.tblPolicyRow values = policy.tblPolicy[0];
                DataRow stored = Store.Get(Store.Db.tblPolicy, values.PolicyID);
                Store.CheckLock(stored, values.IsOpLockNull() ? null : values.OpLock);
                DataColumn column = Store.Db.tblPolicy.Columns[policyName];
                if (column == null || column.ColumnName == "PolicyID" || column.ColumnName == "OpLock")
                    throw new ArgumentException("Unknown policy setting", "PolicyName");
                stored[column] = Convert.ChangeType(value, column.DataType, System.Globalization.CultureInfo.InvariantCulture);
                info = Store.Stamp(stored);
            }
        }

        public static PasswordPolicySettings PolicySettingsInfo()
        {
            lock (Store.Sync)
            {
                ConfigDatabase.tblPolicyRow p = Store.Db.tblPolicy[0];
                return new PasswordPolicySettings
                {
                    MinLength = p.PolicyMinLength,
                    RequireDigit = p.PolicyRequireDigit > 0,
                    RequireMixedCase = p.PolicyRequireMixedCase > 0,
                    MaxFailedLogons = p.PolicyMaxFailedLogons,
                    ExpiryDays = p.PolicyExpiryDays,
                };
            }
        }
    }
}
