// Data layer stand-in: roles and companies (see Store.cs).
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Sage.MMSAdmin.AdminAPI;
using Sage.MMSAdmin.DBSchema;
using Sage.MMSAdmin.DBSchema.Others;
using Sage.MMSAdmin.DBSchema.Roles;

namespace Sage.MMSAdmin.DBLayer
{
    public static class Roles
    {
        static ConfigDatabase Db { get { return Store.Db; } }

        public static RoleList RoleGetList()
        {
            lock (Store.Sync)
                return Store.Fill(new RoleList(), "tblRole", null);
        }

        public static RoleList RoleGetByID(int roleID)
        {
            lock (Store.Sync)
                return Store.Fill(new RoleList(), "tblRole", r => Store.Int(r, "RoleID") == roleID);
        }

        public static RoleList RoleGetAdministrativeRoles()
        {
            lock (Store.Sync)
                return Store.Fill(new RoleList(), "tblRole", r => Store.Int(r, "RoleIsAdministrative") > 0);
        }

        /// <summary>The role with all users and features, and which of them it has.</summary>
        public static RoleForEdit RoleGetForEditByID(int roleID)
        {
            lock (Store.Sync)
            {
                Store.Get(Db.tblRole, roleID);
                var rfe = new RoleForEdit();
                Store.Fill(rfe, "tblRole", r => Store.Int(r, "RoleID") == roleID);
                Store.Fill(rfe, "tblUser", null);
                Store.Fill(rfe, "tblFeature", null);
                Store.Fill(rfe, "tblUserRole", r => Store.Int(r, "UserRoleRoleID") == roleID);
                return Store.Fill(rfe, "tblRoleFeature", r => Store.Int(r, "RoleFeatureRoleID") == roleID);
            }
        }

        public static int RoleCheckIfNameExists(string roleName)
        {
            lock (Store.Sync)
                return Db.tblRole.Any(r => string.Equals(r.RoleName, roleName, StringComparison.OrdinalIgnoreCase)) ? -1 : 0;
        }

        public static int RoleAdd(Role4Edit role)
        {
            lock (Store.Sync)
            {
                Role4Edit.tblRoleRow values = role.tblRole[0];
                if (RoleCheckIfNameExists(values.RoleName) != 0)
                    ResultException.Throw(ResultCode.NameAlreadyExists, new Exception(values.RoleName));
                DataRow row = Store.Insert(Db.tblRole, values);
                if (row.IsNull("RoleIsAdministrative"))
                    row["RoleIsAdministrative"] = 0;
                int id = (int)row["RoleID"];
                foreach (Role4Edit.tblRoleFeatureRow link in role.tblRoleFeature)
                    Users.AddLink("tblRoleFeature", "RoleFeatureRoleID", id, "RoleFeatureFeatureID", link.RoleFeatureFeatureID);
                foreach (Role4Edit.tblRoleFeatureGroupRow link in role.tblRoleFeatureGroup)
                    Users.AddLink("tblRoleFeatureGroup", "RoleFeatureGroupRoleID", id, "RoleFeatureGroupFeatureGroupID", link.RoleFeatureGroupFeatureGroupID);
                return id;
            }
        }

        /// <summary>0 when deleted; an administrative role, or one users still hold, stays (1).</summary>
        public static int RoleDelete(int roleID)
        {
            lock (Store.Sync)
            {
                DataRow role = Store.Get(Db.tblRole, roleID);
                if (Store.Int(role, "RoleIsAdministrative") > 0 || Store.Rows("tblUserRole").Any(r => Store.Int(r, "UserRoleRoleID") == roleID))
                    return 1;
                Store.Delete("tblRoleFeature", r => Store.Int(r, "RoleFeatureRoleID") == roleID);
                Store.Delete("tblRoleFeatureGroup", r => Store.Int(r, "RoleFeatureGroupRoleID") == roleID);
                Store.Delete("tblRole", r => Store.Int(r, "RoleID") == roleID);
                return 0;
            }
        }

        public static LockingInfo RoleUpdate(RoleList roles, int adminUserID)
        {
            lock (Store.Sync)
            {
                LockingInfo info = null;
                foreach (RoleList.tblRoleRow values in roles.tblRole)
                {
                    DataRow stored = Store.Get(Db.tblRole, values.RoleID);
                    Store.CheckLock(stored, values.IsOpLockNull() ? null : values.OpLock);
                    info = Store.Write(stored, values);
                }
                return info;
            }
        }

        /// <summary>The target role gets the source role's features and feature groups.</summary>
        public static void RoleCopy(int sourceRoleID, int targetRoleID)
        {
            lock (Store.Sync)
            {
                Store.Get(Db.tblRole, sourceRoleID);
                Store.Get(Db.tblRole, targetRoleID);
                foreach (DataRow r in Store.Rows("tblRoleFeature").Where(r => Store.Int(r, "RoleFeatureRoleID") == sourceRoleID).ToList())
                    Users.AddLink("tblRoleFeature", "RoleFeatureRoleID", targetRoleID, "RoleFeatureFeatureID", Store.Int(r, "RoleFeatureFeatureID"));
                foreach (DataRow r in Store.Rows("tblRoleFeatureGroup").Where(r => Store.Int(r, "RoleFeatureGroupRoleID") == sourceRoleID).ToList())
                    Users.AddLink("tblRoleFeatureGroup", "RoleFeatureGroupRoleID", targetRoleID, "RoleFeatureGroupFeatureGroupID", Store.Int(r, "RoleFeatureGroupFeatureGroupID"));
            }
        }

        /// <summary>The roles that have the feature.</summary>
        public static Role4Edit RoleGetRoleListForFeature(int featureID)
        {
            lock (Store.Sync)
            {
                var ids = new HashSet<int>(Store.Rows("tblRoleFeature").Where(r => Store.Int(r, "RoleFeatureFeatureID") == featureID).Select(r => Store.Int(r, "RoleFeatureRoleID")));
                var result = Store.Fill(new Role4Edit(), "tblRole", r => ids.Contains(Store.Int(r, "RoleID")));
                return Store.Fill(result, "tblRoleFeature", r => Store.Int(r, "RoleFeatureFeatureID") == featureID);
            }
        }

        public static void RoleUpdateRolesAssignmentForFeature(List<int> rolesIDs, int featureID)
        {
            lock (Store.Sync)
            {
                Store.Delete("tblRoleFeature", r => Store.Int(r, "RoleFeatureFeatureID") == featureID);
                foreach (int roleId in rolesIDs ?? new List<int>())
                    Users.AddLink("tblRoleFeature", "RoleFeatureRoleID", roleId, "RoleFeatureFeatureID", featureID);
            }
        }

        public static void RoleUpdateRolesAssignmentForFeatureGroup(List<int> rolesIDs, int featureGroupID)
        {
            lock (Store.Sync)
                foreach (int roleId in rolesIDs ?? new List<int>())
                    Users.AddLink("tblRoleFeatureGroup", "RoleFeatureGroupRoleID", roleId, "RoleFeatureGroupFeatureGroupID", featureGroupID);
        }

        public static void RoleUnassignRolesForFeatureGroup(List<int> rolesIDs, int featureGroupID)
        {
            lock (Store.Sync)
                Store.Delete("tblRoleFeatureGroup", r => Store.Int(r, "RoleFeatureGroupFeatureGroupID") == featureGroupID && (rolesIDs ?? new List<int>()).Contains(Store.Int(r, "RoleFeatureGroupRoleID")));
        }

        public static void RoleAssign(int userID, int roleID)
        {
            lock (Store.Sync)
            {
                Store.Get(Db.tblUser, userID);
                Store.Get(Db.tblRole, roleID);
                Users.AddLink("tblUserRole", "UserRoleUserID", userID, "UserRoleRoleID", roleID);
            }
        }
    }

    public static class Companies
    {
        static ConfigDatabase Db { get { return Store.Db; } }

        public static Company CompanyGetList()
        {
            lock (Store.Sync)
                return Store.Fill(new Company(), "tblCompany", null);
        }

        public static Company CompanyGetList(List<int> ids)
        {
            lock (Store.Sync)
                return Store.Fill(new Company(), "tblCompany", r => ids.Contains(Store.Int(r, "CompanyID")));
        }

        public static Company CompanyGetbyId(int id)
        {
            lock (Store.Sync)
                return Store.Fill(new Company(), "tblCompany", r => Store.Int(r, "CompanyID") == id);
        }

        /// <summary>The company with all users, and which of them have access to it.</summary>
        public static CompanyForEdit CompanyGetCompanyForEditByID(int companyID)
        {
            lock (Store.Sync)
            {
                Store.Get(Db.tblCompany, companyID);
                var cfe = new CompanyForEdit();
                Store.Fill(cfe, "tblCompany", r => Store.Int(r, "CompanyID") == companyID);
                Store.Fill(cfe, "tblUser", null);
                return Store.Fill(cfe, "tblUserCompany", r => Store.Int(r, "UserCompanyCompanyID") == companyID);
            }
        }

        public static int CompanyCheckIfNameExists(string name)
        {
            lock (Store.Sync)
                return Db.tblCompany.Any(c => string.Equals(c.CompanyName, name, StringComparison.OrdinalIgnoreCase)) ? -1 : 0;
        }

        public static LockingInfo CompanyAdd(Company company)
        {
            lock (Store.Sync)
            {
                Company.tblCompanyRow values = company.tblCompany[0];
                if (CompanyCheckIfNameExists(values.CompanyName) != 0)
                    ResultException.Throw(ResultCode.NameAlreadyExists, new Exception(values.CompanyName));
                DataRow row = Store.Insert(Db.tblCompany, values);
                if (row.IsNull("CompanyNumber"))
                    row["CompanyNumber"] = row["CompanyID"];
                return new LockingInfo((int)row["CompanyID"], (byte[])row["OpLock"]);
            }
        }

        public static void CompanyDelete(int companyID)
        {
            lock (Store.Sync)
            {
                Store.Get(Db.tblCompany, companyID);
                Store.Delete("tblUserCompany", r => Store.Int(r, "UserCompanyCompanyID") == companyID);
                Store.Delete("tblPaymentCompany", r => Store.Int(r, "PaymentCompanyCompanyID") == companyID);
                Store.Delete("tblCompany", r => Store.Int(r, "CompanyID") == companyID);
            }
        }

        public static LockingInfo CompanyUpdate(CompanyForEdit.tblCompanyRow values)
        {
            lock (Store.Sync)
            {
                DataRow stored = Store.Get(Db.tblCompany, values.CompanyID);
                Store.CheckLock(stored, values.IsOpLockNull() ? null : values.OpLock);
                return Store.Write(stored, values);
            }
        }

        /// <summary>The company's users become userIDs; users in switchOffAllCompaniesAccess lose their all-companies access.</summary>
        public static void CompanyUpdateUsersAssignment(int companyID, List<int> userIDs, List<int> switchOffAllCompaniesAccess)
        {
            lock (Store.Sync)
            {
                Store.Get(Db.tblCompany, companyID);
                Store.Delete("tblUserCompany", r => Store.Int(r, "UserCompanyCompanyID") == companyID);
                foreach (int userId in userIDs ?? new List<int>())
                    Users.AddLink("tblUserCompany", "UserCompanyUserID", userId, "UserCompanyCompanyID", companyID);
                foreach (int userId in switchOffAllCompaniesAccess ?? new List<int>())
                {
                    DataRow user = Store.Get(Db.tblUser, userId);
                    user["UserAccessAllCompanies"] = 0;
                    Store.Stamp(user);
                }
            }
        }
    }
}
