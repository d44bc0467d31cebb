using System;
using Sage.MMSAdmin.AdminAPI;
using Sage.MMSAdmin.DBLayer;
using Sage.MMSAdmin.DBSchema.Others;
using Sage.MMSAdmin.DBSchema.Roles;
using Sage.MMSAdmin.DBSchema.Users;
using Xunit;

namespace Sage.MMSAdmin.WebService.Tests
{
    public class UserJobsTests
    {
        static int AddUser(Service admin, string login, string password)
        {
            var ds = new User4Edit();
            var row = ds.tblUser.NewtblUserRow();
            row.UserID = 0;
            row.UserLoginName = login;
            row.UserName = login;
            row.UserPassword = password;
            ds.tblUser.AddtblUserRow(row);
            PasswordPolicyResult result;
            int id = admin.UserAdd(ds, out result);
            Assert.Equal(PasswordPolicyResult.OK, result);
            return id;
        }

        [Fact]
        public void LoginOpensASessionAndRefusesAWrongPassword()
        {
            Service admin = AdminSession.Open();
            Assert.NotNull(admin.UserGetList());

            var refused = new Service();
            Assert.Null(refused.Login("Manager", "wrong"));
            Assert.Equal(ResultCode.InvalidPassword, refused.ResultInfoHeader.ResultID);

            var noSession = new Service { LogonInfoHeader = new LogonInfo { SessionID = "none", UserName = "Manager" } };
            Assert.Null(noSession.UserGetList());
            Assert.Equal(ResultCode.DBConfigInvalidLogonSessionId, noSession.ResultInfoHeader.ResultID);
        }

        [Fact]
        public void ChangedPasswordIsTheOneThatLogsOn()
        {
            Service admin = AdminSession.Open();
            int id = AddUser(admin, "pwchange", "old");
            RoleListAssign(admin, id);
            int policy;
            LockingInfo info;
            Assert.Equal(PasswordPolicyResult.ValidPassword, admin.UserPasswordChange("pwchange", "new", out policy, null, out info));
            Assert.Null(new Service().Login("pwchange", "old"));
            Assert.NotNull(new Service().Login("pwchange", "new"));
        }

        static void RoleListAssign(Service admin, int userId)
        {
            var grid = UserForEdit.NewMerged(admin.UserGetForEditById(userId));
            grid.tblUserRole.Rows.Add(userId, 1);
            admin.UserUpdateRoleAssignment(grid);
            Assert.True(admin.UserIsAdminRole(userId));
        }

        [Fact]
        public void AddedUserIsListedEditedAndDisabled()
        {
            Service admin = AdminSession.Open();
            int id = AddUser(admin, "clerk", "pw");
            Assert.True(admin.UserCheckIfNameExists("clerk") < 0);

            var edit = UserForEdit.NewMerged(admin.UserGetForEditById(id));
            edit.tblUser[0].UserEmail = "clerk@example.test";
            LockingInfo edited = admin.UserUpdateAfterEdit(edit);
            Assert.NotNull(edited);
            var listed = UserList.NewMerged(admin.UserGetbyId(id));
            Assert.Equal("clerk@example.test", listed.tblUser[0].UserEmail);

            // The lock stamp of the first read is stale now.
            Assert.Null(admin.UserUpdateAfterEdit(edit));
            Assert.Equal(ResultCode.RecordChanged, admin.ResultInfoHeader.ResultID);

            LockingInfo disabled;
            Assert.Equal(0, admin.UserDisable(id, edited.OpLock, 0, out disabled));
            Assert.True(admin.UserAccountIsDisabled(id));
            var refused = new Service();
            Assert.Null(refused.Login("clerk", "pw"));
            Assert.Equal(ResultCode.UserDisabled, refused.ResultInfoHeader.ResultID);
        }

        [Fact]
        public void RepeatedWrongPasswordsLockTheAccountUntilCleared()
        {
            Service admin = AdminSession.Open();
            int id = AddUser(admin, "locked", "pw");
            RoleListAssign(admin, id);
            for (int i = 0; i < 5; i++)
                new Service().Login("locked", "bad");
            Assert.True(admin.UserAccountIsLocked(id, false));
            Assert.Null(new Service().Login("locked", "pw"));
            admin.UserAccountLockoutClear(id);
            Assert.NotNull(new Service().Login("locked", "pw"));
        }

        [Fact]
        public void RoleAddedIsListedAndGivenToAUser()
        {
            Service admin = AdminSession.Open();
            var role = new Role4Edit();
            role.tblRole.Rows.Add(0, "Clerks", "Sales ledger clerks", 0);
            int roleId = admin.RoleAdd(role);
            Assert.True(roleId > 1);
            Assert.Contains(RoleList.NewMerged(admin.RoleGetList()).tblRole, r => r.RoleName == "Clerks");

            int userId = AddUser(admin, "roleuser", "pw");
            var grid = RoleForEdit.NewMerged(admin.RoleGetForEditByID(roleId));
            grid.tblUserRole.Rows.Add(userId, roleId);
            admin.UserUpdateAssignment(grid);
            var user = UserForEdit.NewMerged(admin.UserGetForEditById(userId));
            Assert.Contains(user.tblUserRole, l => l.UserRoleRoleID == roleId);
            Assert.Equal(1, admin.RoleDelete(roleId));
        }

        [Fact]
        public void PasswordPolicyChangeRejectsShortPasswords()
        {
            Service admin = AdminSession.Open();
            LockingInfo info;
            admin.PolicyUpdateColumn("PolicyMinLength", "6", admin.PolicyGet(), out info);
            try
            {
                Assert.Equal(6, admin.PolicyGetBasicInfo().MinLength);
                Assert.Equal(PasswordPolicyResult.Failed, admin.IsPasswordValid("short"));
                Assert.Equal(PasswordPolicyResult.OK, admin.IsPasswordValid("longer1"));
            }
            finally
            {
                admin.PolicyUpdateColumn("PolicyMinLength", "0", admin.PolicyGet(), out info);
            }
        }

        [Fact]
        public void CompanyAddedIsListedAndAssignedToUsers()
        {
            Service admin = AdminSession.Open();
            var company = new Company();
            var row = company.tblCompany.NewtblCompanyRow();
            row.CompanyID = 0;
            row.CompanyName = "Demo Ltd";
            row.CompanyDBServerName = "localhost";
            row.CompanyDBName = "DemoData";
            company.tblCompany.AddtblCompanyRow(row);
            LockingInfo added = admin.CompanyAdd(company);
            Assert.True(added.ID > 0);
            Assert.True(admin.CompanyCheckIfNameExists("Demo Ltd") < 0);

            int userId = AddUser(admin, "companyuser", "pw");
            admin.CompanyUpdateUsersAssignment(added.ID, new System.Collections.Generic.List<int> { userId }, null);
            var edit = CompanyForEdit.NewMerged(admin.CompanyGetCompanyForEditByID(added.ID));
            Assert.Contains(edit.tblUserCompany, l => l.UserCompanyUserID == userId);
        }
    }
}
