// Typed DataSets of the admin framework schema stand-in (see TypedData.cs): one column set per table
// name (the columns the callers use), shared by every set that holds the table.
using System.Data;

namespace Sage.MMSAdmin.DBSchema.Tables
{
    public abstract class tblUserTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblUserTable() : base("tblUser", "UserID", "UserID", typeof(int), "UserLoginName", typeof(string), "UserName", typeof(string), "UserEmail", typeof(string), "UserPassword", typeof(string), "UserPasswordChanged", typeof(System.DateTime), "UserPasswordNeverExpires", typeof(int), "UserCanEditRoles", typeof(int), "UserCanEditWorkspaces", typeof(int), "UserAccessAllCompanies", typeof(int), "Disabled", typeof(int), "IsLocked", typeof(int), "UserFailedLogons", typeof(int), "UserLastLogon", typeof(System.DateTime), "OpLock", typeof(byte[])) { }
        public TRow NewtblUserRow() { return (TRow)NewRow(); }
        public void AddtblUserRow(TRow row) { Rows.Add(row); }
        public TRow FindByUserID(int UserID) { return Find(UserID); }
    }
    public abstract class tblUserRowBase : TypedRow
    {
        protected tblUserRowBase(DataRowBuilder builder) : base(builder) { }
        public int UserID { get { return Get<int>("UserID"); } set { Set("UserID", value); } }
        public bool IsUserIDNull() { return IsNull("UserID"); }  public void SetUserIDNull() { SetNull("UserID"); }
        public string UserLoginName { get { return Get<string>("UserLoginName"); } set { Set("UserLoginName", value); } }
        public bool IsUserLoginNameNull() { return IsNull("UserLoginName"); }  public void SetUserLoginNameNull() { SetNull("UserLoginName"); }
        public string UserName { get { return Get<string>("UserName"); } set { Set("UserName", value); } }
        public bool IsUserNameNull() { return IsNull("UserName"); }  public void SetUserNameNull() { SetNull("UserName"); }
        public string UserEmail { get { return Get<string>("UserEmail"); } set { Set("UserEmail", value); } }
        public bool IsUserEmailNull() { return IsNull("UserEmail"); }  public void SetUserEmailNull() { SetNull("UserEmail"); }
        public string UserPassword { get { return Get<string>("UserPassword"); } set { Set("UserPassword", value); } }
        public bool IsUserPasswordNull() { return IsNull("UserPassword"); }  public void SetUserPasswordNull() { SetNull("UserPassword"); }
        public System.DateTime UserPasswordChanged { get { return Get<System.DateTime>("UserPasswordChanged"); } set { Set("UserPasswordChanged", value); } }
        public bool IsUserPasswordChangedNull() { return IsNull("UserPasswordChanged"); }  public void SetUserPasswordChangedNull() { SetNull("UserPasswordChanged"); }
        public int UserPasswordNeverExpires { get { return Get<int>("UserPasswordNeverExpires"); } set { Set("UserPasswordNeverExpires", value); } }
        public bool IsUserPasswordNeverExpiresNull() { return IsNull("UserPasswordNeverExpires"); }  public void SetUserPasswordNeverExpiresNull() { SetNull("UserPasswordNeverExpires"); }
        public int UserCanEditRoles { get { return Get<int>("UserCanEditRoles"); } set { Set("UserCanEditRoles", value); } }
        public bool IsUserCanEditRolesNull() { return IsNull("UserCanEditRoles"); }  public void SetUserCanEditRolesNull() { SetNull("UserCanEditRoles"); }
        public int UserCanEditWorkspaces { get { return Get<int>("UserCanEditWorkspaces"); } set { Set("UserCanEditWorkspaces", value); } }
        public bool IsUserCanEditWorkspacesNull() { return IsNull("UserCanEditWorkspaces"); }  public void SetUserCanEditWorkspacesNull() { SetNull("UserCanEditWorkspaces"); }
        public int UserAccessAllCompanies { get { return Get<int>("UserAccessAllCompanies"); } set { Set("UserAccessAllCompanies", value); } }
        public bool IsUserAccessAllCompaniesNull() { return IsNull("UserAccessAllCompanies"); }  public void SetUserAccessAllCompaniesNull() { SetNull("UserAccessAllCompanies"); }
        public int Disabled { get { return Get<int>("Disabled"); } set { Set("Disabled", value); } }
        public bool IsDisabledNull() { return IsNull("Disabled"); }  public void SetDisabledNull() { SetNull("Disabled"); }
        public int IsLocked { get { return Get<int>("IsLocked"); } set { Set("IsLocked", value); } }
        public bool IsIsLockedNull() { return IsNull("IsLocked"); }  public void SetIsLockedNull() { SetNull("IsLocked"); }
        public int UserFailedLogons { get { return Get<int>("UserFailedLogons"); } set { Set("UserFailedLogons", value); } }
        public bool IsUserFailedLogonsNull() { return IsNull("UserFailedLogons"); }  public void SetUserFailedLogonsNull() { SetNull("UserFailedLogons"); }
        public System.DateTime UserLastLogon { get { return Get<System.DateTime>("UserLastLogon"); } set { Set("UserLastLogon", value); } }
        public bool IsUserLastLogonNull() { return IsNull("UserLastLogon"); }  public void SetUserLastLogonNull() { SetNull("UserLastLogon"); }
        public byte[] OpLock { get { return Get<byte[]>("OpLock"); } set { Set("OpLock", value); } }
        public bool IsOpLockNull() { return IsNull("OpLock"); }  public void SetOpLockNull() { SetNull("OpLock"); }
    }
    public abstract class tblUserSecretTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblUserSecretTable() : base("tblUserSecret", "UserSecretUserID", "UserSecretUserID", typeof(int), "UserSecretHash", typeof(byte[]), "UserSecretSalt", typeof(byte[])) { }
        public TRow NewtblUserSecretRow() { return (TRow)NewRow(); }
        public void AddtblUserSecretRow(TRow row) { Rows.Add(row); }
        public TRow FindByUserSecretUserID(int UserSecretUserID) { return Find(UserSecretUserID); }
    }
    public abstract class tblUserSecretRowBase : TypedRow
    {
        protected tblUserSecretRowBase(DataRowBuilder builder) : base(builder) { }
        public int UserSecretUserID { get { return Get<int>("UserSecretUserID"); } set { Set("UserSecretUserID", value); } }
        public bool IsUserSecretUserIDNull() { return IsNull("UserSecretUserID"); }  public void SetUserSecretUserIDNull() { SetNull("UserSecretUserID"); }
        public byte[] UserSecretHash { get { return Get<byte[]>("UserSecretHash"); } set { Set("UserSecretHash", value); } }
        public bool IsUserSecretHashNull() { return IsNull("UserSecretHash"); }  public void SetUserSecretHashNull() { SetNull("UserSecretHash"); }
        public byte[] UserSecretSalt { get { return Get<byte[]>("UserSecretSalt"); } set { Set("UserSecretSalt", value); } }
        public bool IsUserSecretSaltNull() { return IsNull("UserSecretSalt"); }  public void SetUserSecretSaltNull() { SetNull("UserSecretSalt"); }
    }
    public abstract class tblLoginTicketTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblLoginTicketTable() : base("tblLoginTicket", "LoginTicketSessionID", "LoginTicketSessionID", typeof(string), "LoginTicketUserID", typeof(int), "LoginTicketCreated", typeof(System.DateTime)) { }
        public TRow NewtblLoginTicketRow() { return (TRow)NewRow(); }
        public void AddtblLoginTicketRow(TRow row) { Rows.Add(row); }
        public TRow FindByLoginTicketSessionID(string LoginTicketSessionID) { return Find(LoginTicketSessionID); }
    }
    public abstract class tblLoginTicketRowBase : TypedRow
    {
        protected tblLoginTicketRowBase(DataRowBuilder builder) : base(builder) { }
        public string LoginTicketSessionID { get { return Get<string>("LoginTicketSessionID"); } set { Set("LoginTicketSessionID", value); } }
        public bool IsLoginTicketSessionIDNull() { return IsNull("LoginTicketSessionID"); }  public void SetLoginTicketSessionIDNull() { SetNull("LoginTicketSessionID"); }
        public int LoginTicketUserID { get { return Get<int>("LoginTicketUserID"); } set { Set("LoginTicketUserID", value); } }
        public bool IsLoginTicketUserIDNull() { return IsNull("LoginTicketUserID"); }  public void SetLoginTicketUserIDNull() { SetNull("LoginTicketUserID"); }
        public System.DateTime LoginTicketCreated { get { return Get<System.DateTime>("LoginTicketCreated"); } set { Set("LoginTicketCreated", value); } }
        public bool IsLoginTicketCreatedNull() { return IsNull("LoginTicketCreated"); }  public void SetLoginTicketCreatedNull() { SetNull("LoginTicketCreated"); }
    }
    public abstract class tblUserRoleTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblUserRoleTable() : base("tblUserRole", null, "UserRoleUserID", typeof(int), "UserRoleRoleID", typeof(int)) { }
        public TRow NewtblUserRoleRow() { return (TRow)NewRow(); }
        public void AddtblUserRoleRow(TRow row) { Rows.Add(row); }
    }
    public abstract class tblUserRoleRowBase : TypedRow
    {
        protected tblUserRoleRowBase(DataRowBuilder builder) : base(builder) { }
        public int UserRoleUserID { get { return Get<int>("UserRoleUserID"); } set { Set("UserRoleUserID", value); } }
        public bool IsUserRoleUserIDNull() { return IsNull("UserRoleUserID"); }  public void SetUserRoleUserIDNull() { SetNull("UserRoleUserID"); }
        public int UserRoleRoleID { get { return Get<int>("UserRoleRoleID"); } set { Set("UserRoleRoleID", value); } }
        public bool IsUserRoleRoleIDNull() { return IsNull("UserRoleRoleID"); }  public void SetUserRoleRoleIDNull() { SetNull("UserRoleRoleID"); }
    }
    public abstract class tblUserCompanyTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblUserCompanyTable() : base("tblUserCompany", null, "UserCompanyUserID", typeof(int), "UserCompanyCompanyID", typeof(int)) { }
        public TRow NewtblUserCompanyRow() { return (TRow)NewRow(); }
        public void AddtblUserCompanyRow(TRow row) { Rows.Add(row); }
    }
    public abstract class tblUserCompanyRowBase : TypedRow
    {
        protected tblUserCompanyRowBase(DataRowBuilder builder) : base(builder) { }
        public int UserCompanyUserID { get { return Get<int>("UserCompanyUserID"); } set { Set("UserCompanyUserID", value); } }
        public bool IsUserCompanyUserIDNull() { return IsNull("UserCompanyUserID"); }  public void SetUserCompanyUserIDNull() { SetNull("UserCompanyUserID"); }
        public int UserCompanyCompanyID { get { return Get<int>("UserCompanyCompanyID"); } set { Set("UserCompanyCompanyID", value); } }
        public bool IsUserCompanyCompanyIDNull() { return IsNull("UserCompanyCompanyID"); }  public void SetUserCompanyCompanyIDNull() { SetNull("UserCompanyCompanyID"); }
    }
    public abstract class tblRoleTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblRoleTable() : base("tblRole", "RoleID", "RoleID", typeof(int), "RoleName", typeof(string), "RoleDescription", typeof(string), "RoleIsAdministrative", typeof(int), "OpLock", typeof(byte[])) { }
        public TRow NewtblRoleRow() { return (TRow)NewRow(); }
        public void AddtblRoleRow(TRow row) { Rows.Add(row); }
        public TRow FindByRoleID(int RoleID) { return Find(RoleID); }
    }
    public abstract class tblRoleRowBase : TypedRow
    {
        protected tblRoleRowBase(DataRowBuilder builder) : base(builder) { }
        public int RoleID { get { return Get<int>("RoleID"); } set { Set("RoleID", value); } }
        public bool IsRoleIDNull() { return IsNull("RoleID"); }  public void SetRoleIDNull() { SetNull("RoleID"); }
        public string RoleName { get { return Get<string>("RoleName"); } set { Set("RoleName", value); } }
        public bool IsRoleNameNull() { return IsNull("RoleName"); }  public void SetRoleNameNull() { SetNull("RoleName"); }
        public string RoleDescription { get { return Get<string>("RoleDescription"); } set { Set("RoleDescription", value); } }
        public bool IsRoleDescriptionNull() { return IsNull("RoleDescription"); }  public void SetRoleDescriptionNull() { SetNull("RoleDescription"); }
        public int RoleIsAdministrative { get { return Get<int>("RoleIsAdministrative"); } set { Set("RoleIsAdministrative", value); } }
        public bool IsRoleIsAdministrativeNull() { return IsNull("RoleIsAdministrative"); }  public void SetRoleIsAdministrativeNull() { SetNull("RoleIsAdministrative"); }
        public byte[] OpLock { get { return Get<byte[]>("OpLock"); } set { Set("OpLock", value); } }
        public bool IsOpLockNull() { return IsNull("OpLock"); }  public void SetOpLockNull() { SetNull("OpLock"); }
    }
    public abstract class tblRoleFeatureTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblRoleFeatureTable() : base("tblRoleFeature", null, "RoleFeatureRoleID", typeof(int), "RoleFeatureFeatureID", typeof(int)) { }
        public TRow NewtblRoleFeatureRow() { return (TRow)NewRow(); }
        public void AddtblRoleFeatureRow(TRow row) { Rows.Add(row); }
    }
    public abstract class tblRoleFeatureRowBase : TypedRow
    {
        protected tblRoleFeatureRowBase(DataRowBuilder builder) : base(builder) { }
        public int RoleFeatureRoleID { get { return Get<int>("RoleFeatureRoleID"); } set { Set("RoleFeatureRoleID", value); } }
        public bool IsRoleFeatureRoleIDNull() { return IsNull("RoleFeatureRoleID"); }  public void SetRoleFeatureRoleIDNull() { SetNull("RoleFeatureRoleID"); }
        public int RoleFeatureFeatureID { get { return Get<int>("RoleFeatureFeatureID"); } set { Set("RoleFeatureFeatureID", value); } }
        public bool IsRoleFeatureFeatureIDNull() { return IsNull("RoleFeatureFeatureID"); }  public void SetRoleFeatureFeatureIDNull() { SetNull("RoleFeatureFeatureID"); }
    }
    public abstract class tblRoleFeatureGroupTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblRoleFeatureGroupTable() : base("tblRoleFeatureGroup", null, "RoleFeatureGroupRoleID", typeof(int), "RoleFeatureGroupFeatureGroupID", typeof(int)) { }
        public TRow NewtblRoleFeatureGroupRow() { return (TRow)NewRow(); }
        public void AddtblRoleFeatureGroupRow(TRow row) { Rows.Add(row); }
    }
    public abstract class tblRoleFeatureGroupRowBase : TypedRow
    {
        protected tblRoleFeatureGroupRowBase(DataRowBuilder builder) : base(builder) { }
        public int RoleFeatureGroupRoleID { get { return Get<int>("RoleFeatureGroupRoleID"); } set { Set("RoleFeatureGroupRoleID", value); } }
        public bool IsRoleFeatureGroupRoleIDNull() { return IsNull("RoleFeatureGroupRoleID"); }  public void SetRoleFeatureGroupRoleIDNull() { SetNull("RoleFeatureGroupRoleID"); }
        public int RoleFeatureGroupFeatureGroupID { get { return Get<int>("RoleFeatureGroupFeatureGroupID"); } set { Set("RoleFeatureGroupFeatureGroupID", value); } }
        public bool IsRoleFeatureGroupFeatureGroupIDNull() { return IsNull("RoleFeatureGroupFeatureGroupID"); }  public void SetRoleFeatureGroupFeatureGroupIDNull() { SetNull("RoleFeatureGroupFeatureGroupID"); }
    }
    public abstract class tblCompanyTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblCompanyTable() : base("tblCompany", "CompanyID", "CompanyID", typeof(int), "CompanyName", typeof(string), "CompanyDBName", typeof(string), "CompanyDBServerName", typeof(string), "CompanyAttachmentsUNC", typeof(string), "CompanyNumber", typeof(int), "OpLock", typeof(byte[])) { }
        public TRow NewtblCompanyRow() { return (TRow)NewRow(); }
        public void AddtblCompanyRow(TRow row) { Rows.Add(row); }
        public TRow FindByCompanyID(int CompanyID) { return Find(CompanyID); }
    }
    public abstract class tblCompanyRowBase : TypedRow
    {
        protected tblCompanyRowBase(DataRowBuilder builder) : base(builder) { }
        public int CompanyID { get { return Get<int>("CompanyID"); } set { Set("CompanyID", value); } }
        public bool IsCompanyIDNull() { return IsNull("CompanyID"); }  public void SetCompanyIDNull() { SetNull("CompanyID"); }
        public string CompanyName { get { return Get<string>("CompanyName"); } set { Set("CompanyName", value); } }
        public bool IsCompanyNameNull() { return IsNull("CompanyName"); }  public void SetCompanyNameNull() { SetNull("CompanyName"); }
        public string CompanyDBName { get { return Get<string>("CompanyDBName"); } set { Set("CompanyDBName", value); } }
        public bool IsCompanyDBNameNull() { return IsNull("CompanyDBName"); }  public void SetCompanyDBNameNull() { SetNull("CompanyDBName"); }
        public string CompanyDBServerName { get { return Get<string>("CompanyDBServerName"); } set { Set("CompanyDBServerName", value); } }
        public bool IsCompanyDBServerNameNull() { return IsNull("CompanyDBServerName"); }  public void SetCompanyDBServerNameNull() { SetNull("CompanyDBServerName"); }
        public string CompanyAttachmentsUNC { get { return Get<string>("CompanyAttachmentsUNC"); } set { Set("CompanyAttachmentsUNC", value); } }
        public bool IsCompanyAttachmentsUNCNull() { return IsNull("CompanyAttachmentsUNC"); }  public void SetCompanyAttachmentsUNCNull() { SetNull("CompanyAttachmentsUNC"); }
        public int CompanyNumber { get { return Get<int>("CompanyNumber"); } set { Set("CompanyNumber", value); } }
        public bool IsCompanyNumberNull() { return IsNull("CompanyNumber"); }  public void SetCompanyNumberNull() { SetNull("CompanyNumber"); }
        public byte[] OpLock { get { return Get<byte[]>("OpLock"); } set { Set("OpLock", value); } }
        public bool IsOpLockNull() { return IsNull("OpLock"); }  public void SetOpLockNull() { SetNull("OpLock"); }
    }
    public abstract class tblFeatureTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblFeatureTable() : base("tblFeature", "FeatureID", "FeatureID", typeof(int), "FeatureName", typeof(string), "FeatureGUID", typeof(string), "FeatureFeatureSourceID", typeof(int), "FeatureFeatureGroupPath", typeof(string), "FeatureFeatureGroupID", typeof(int), "FeatureGroups", typeof(string[]), "FeatureGroupsIDs", typeof(int[]), "FeatureRoles", typeof(string[]), "OpLock", typeof(byte[])) { Columns["FeatureID"].AutoIncrement = true; Columns["FeatureID"].AutoIncrementSeed = -1; Columns["FeatureID"].AutoIncrementStep = -1; }
        public TRow NewtblFeatureRow() { return (TRow)NewRow(); }
        public void AddtblFeatureRow(TRow row) { Rows.Add(row); }
        public TRow FindByFeatureID(int FeatureID) { return Find(FeatureID); }
    }
    public abstract class tblFeatureRowBase : TypedRow
    {
        protected tblFeatureRowBase(DataRowBuilder builder) : base(builder) { }
        public int FeatureID { get { return Get<int>("FeatureID"); } set { Set("FeatureID", value); } }
        public bool IsFeatureIDNull() { return IsNull("FeatureID"); }  public void SetFeatureIDNull() { SetNull("FeatureID"); }
        public string FeatureName { get { return Get<string>("FeatureName"); } set { Set("FeatureName", value); } }
        public bool IsFeatureNameNull() { return IsNull("FeatureName"); }  public void SetFeatureNameNull() { SetNull("FeatureName"); }
        public string FeatureGUID { get { return Get<string>("FeatureGUID"); } set { Set("FeatureGUID", value); } }
        public bool IsFeatureGUIDNull() { return IsNull("FeatureGUID"); }  public void SetFeatureGUIDNull() { SetNull("FeatureGUID"); }
        public int FeatureFeatureSourceID { get { return Get<int>("FeatureFeatureSourceID"); } set { Set("FeatureFeatureSourceID", value); } }
        public bool IsFeatureFeatureSourceIDNull() { return IsNull("FeatureFeatureSourceID"); }  public void SetFeatureFeatureSourceIDNull() { SetNull("FeatureFeatureSourceID"); }
        public string FeatureFeatureGroupPath { get { return Get<string>("FeatureFeatureGroupPath"); } set { Set("FeatureFeatureGroupPath", value); } }
        public bool IsFeatureFeatureGroupPathNull() { return IsNull("FeatureFeatureGroupPath"); }  public void SetFeatureFeatureGroupPathNull() { SetNull("FeatureFeatureGroupPath"); }
        public int FeatureFeatureGroupID { get { return Get<int>("FeatureFeatureGroupID"); } set { Set("FeatureFeatureGroupID", value); } }
        public bool IsFeatureFeatureGroupIDNull() { return IsNull("FeatureFeatureGroupID"); }  public void SetFeatureFeatureGroupIDNull() { SetNull("FeatureFeatureGroupID"); }
        public string[] FeatureGroups { get { return Get<string[]>("FeatureGroups"); } set { Set("FeatureGroups", value); } }
        public bool IsFeatureGroupsNull() { return IsNull("FeatureGroups"); }  public void SetFeatureGroupsNull() { SetNull("FeatureGroups"); }
        public int[] FeatureGroupsIDs { get { return Get<int[]>("FeatureGroupsIDs"); } set { Set("FeatureGroupsIDs", value); } }
        public bool IsFeatureGroupsIDsNull() { return IsNull("FeatureGroupsIDs"); }  public void SetFeatureGroupsIDsNull() { SetNull("FeatureGroupsIDs"); }
        public string[] FeatureRoles { get { return Get<string[]>("FeatureRoles"); } set { Set("FeatureRoles", value); } }
        public bool IsFeatureRolesNull() { return IsNull("FeatureRoles"); }  public void SetFeatureRolesNull() { SetNull("FeatureRoles"); }
        public byte[] OpLock { get { return Get<byte[]>("OpLock"); } set { Set("OpLock", value); } }
        public bool IsOpLockNull() { return IsNull("OpLock"); }  public void SetOpLockNull() { SetNull("OpLock"); }
    }
    public abstract class tblFeatureGroupMemberTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblFeatureGroupMemberTable() : base("tblFeatureGroupMember", null, "FeatureGroupMemberGroupID", typeof(int), "FeatureGroupMemberFeatureID", typeof(int)) { }
        public TRow NewtblFeatureGroupMemberRow() { return (TRow)NewRow(); }
        public void AddtblFeatureGroupMemberRow(TRow row) { Rows.Add(row); }
    }
    public abstract class tblFeatureGroupMemberRowBase : TypedRow
    {
        protected tblFeatureGroupMemberRowBase(DataRowBuilder builder) : base(builder) { }
        public int FeatureGroupMemberGroupID { get { return Get<int>("FeatureGroupMemberGroupID"); } set { Set("FeatureGroupMemberGroupID", value); } }
        public bool IsFeatureGroupMemberGroupIDNull() { return IsNull("FeatureGroupMemberGroupID"); }  public void SetFeatureGroupMemberGroupIDNull() { SetNull("FeatureGroupMemberGroupID"); }
        public int FeatureGroupMemberFeatureID { get { return Get<int>("FeatureGroupMemberFeatureID"); } set { Set("FeatureGroupMemberFeatureID", value); } }
        public bool IsFeatureGroupMemberFeatureIDNull() { return IsNull("FeatureGroupMemberFeatureID"); }  public void SetFeatureGroupMemberFeatureIDNull() { SetNull("FeatureGroupMemberFeatureID"); }
    }
    public abstract class tblFeatureGroupTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblFeatureGroupTable() : base("tblFeatureGroup", "FeatureGroupID", "FeatureGroupID", typeof(int), "FeatureGroupName", typeof(string), "FeatureGroupParentID", typeof(int), "OpLock", typeof(byte[])) { }
        public TRow NewtblFeatureGroupRow() { return (TRow)NewRow(); }
        public void AddtblFeatureGroupRow(TRow row) { Rows.Add(row); }
        public TRow FindByFeatureGroupID(int FeatureGroupID) { return Find(FeatureGroupID); }
    }
    public abstract class tblFeatureGroupRowBase : TypedRow
    {
        protected tblFeatureGroupRowBase(DataRowBuilder builder) : base(builder) { }
        public int FeatureGroupID { get { return Get<int>("FeatureGroupID"); } set { Set("FeatureGroupID", value); } }
        public bool IsFeatureGroupIDNull() { return IsNull("FeatureGroupID"); }  public void SetFeatureGroupIDNull() { SetNull("FeatureGroupID"); }
        public string FeatureGroupName { get { return Get<string>("FeatureGroupName"); } set { Set("FeatureGroupName", value); } }
        public bool IsFeatureGroupNameNull() { return IsNull("FeatureGroupName"); }  public void SetFeatureGroupNameNull() { SetNull("FeatureGroupName"); }
        public int FeatureGroupParentID { get { return Get<int>("FeatureGroupParentID"); } set { Set("FeatureGroupParentID", value); } }
        public bool IsFeatureGroupParentIDNull() { return IsNull("FeatureGroupParentID"); }  public void SetFeatureGroupParentIDNull() { SetNull("FeatureGroupParentID"); }
        public byte[] OpLock { get { return Get<byte[]>("OpLock"); } set { Set("OpLock", value); } }
        public bool IsOpLockNull() { return IsNull("OpLock"); }  public void SetOpLockNull() { SetNull("OpLock"); }
    }
    public abstract class tblFeatureTargetTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblFeatureTargetTable() : base("tblFeatureTarget", "FeatureTargetID", "FeatureTargetID", typeof(int), "FeatureTargetFeatureID", typeof(int), "FeatureTargetGUID", typeof(string), "FeatureTargetName", typeof(string), "FeatureTargetAction", typeof(string), "FeatureTargetLauncher", typeof(string), "FeatureTargetDescription", typeof(string), "FeatureTargetFeatureTargetType", typeof(int), "FeatureFeatureSourceID", typeof(int), "OpLock", typeof(byte[])) { Columns["FeatureTargetID"].AutoIncrement = true; Columns["FeatureTargetID"].AutoIncrementSeed = -1; Columns["FeatureTargetID"].AutoIncrementStep = -1; }
        public TRow NewtblFeatureTargetRow() { return (TRow)NewRow(); }
        public void AddtblFeatureTargetRow(TRow row) { Rows.Add(row); }
        public TRow FindByFeatureTargetID(int FeatureTargetID) { return Find(FeatureTargetID); }
    }
    public abstract class tblFeatureTargetRowBase : TypedRow
    {
        protected tblFeatureTargetRowBase(DataRowBuilder builder) : base(builder) { }
        public int FeatureTargetID { get { return Get<int>("FeatureTargetID"); } set { Set("FeatureTargetID", value); } }
        public bool IsFeatureTargetIDNull() { return IsNull("FeatureTargetID"); }  public void SetFeatureTargetIDNull() { SetNull("FeatureTargetID"); }
        public int FeatureTargetFeatureID { get { return Get<int>("FeatureTargetFeatureID"); } set { Set("FeatureTargetFeatureID", value); } }
        public bool IsFeatureTargetFeatureIDNull() { return IsNull("FeatureTargetFeatureID"); }  public void SetFeatureTargetFeatureIDNull() { SetNull("FeatureTargetFeatureID"); }
        public string FeatureTargetGUID { get { return Get<string>("FeatureTargetGUID"); } set { Set("FeatureTargetGUID", value); } }
        public bool IsFeatureTargetGUIDNull() { return IsNull("FeatureTargetGUID"); }  public void SetFeatureTargetGUIDNull() { SetNull("FeatureTargetGUID"); }
        public string FeatureTargetName { get { return Get<string>("FeatureTargetName"); } set { Set("FeatureTargetName", value); } }
        public bool IsFeatureTargetNameNull() { return IsNull("FeatureTargetName"); }  public void SetFeatureTargetNameNull() { SetNull("FeatureTargetName"); }
        public string FeatureTargetAction { get { return Get<string>("FeatureTargetAction"); } set { Set("FeatureTargetAction", value); } }
        public bool IsFeatureTargetActionNull() { return IsNull("FeatureTargetAction"); }  public void SetFeatureTargetActionNull() { SetNull("FeatureTargetAction"); }
        public string FeatureTargetLauncher { get { return Get<string>("FeatureTargetLauncher"); } set { Set("FeatureTargetLauncher", value); } }
        public bool IsFeatureTargetLauncherNull() { return IsNull("FeatureTargetLauncher"); }  public void SetFeatureTargetLauncherNull() { SetNull("FeatureTargetLauncher"); }
        public string FeatureTargetDescription { get { return Get<string>("FeatureTargetDescription"); } set { Set("FeatureTargetDescription", value); } }
        public bool IsFeatureTargetDescriptionNull() { return IsNull("FeatureTargetDescription"); }  public void SetFeatureTargetDescriptionNull() { SetNull("FeatureTargetDescription"); }
        public int FeatureTargetFeatureTargetType { get { return Get<int>("FeatureTargetFeatureTargetType"); } set { Set("FeatureTargetFeatureTargetType", value); } }
        public bool IsFeatureTargetFeatureTargetTypeNull() { return IsNull("FeatureTargetFeatureTargetType"); }  public void SetFeatureTargetFeatureTargetTypeNull() { SetNull("FeatureTargetFeatureTargetType"); }
        public int FeatureFeatureSourceID { get { return Get<int>("FeatureFeatureSourceID"); } set { Set("FeatureFeatureSourceID", value); } }
        public bool IsFeatureFeatureSourceIDNull() { return IsNull("FeatureFeatureSourceID"); }  public void SetFeatureFeatureSourceIDNull() { SetNull("FeatureFeatureSourceID"); }
        public byte[] OpLock { get { return Get<byte[]>("OpLock"); } set { Set("OpLock", value); } }
        public bool IsOpLockNull() { return IsNull("OpLock"); }  public void SetOpLockNull() { SetNull("OpLock"); }
    }
    public abstract class tblParametersTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblParametersTable() : base("tblParameters", "ParameterName", "ParameterName", typeof(string), "ParameterValue", typeof(string), "OpLock", typeof(byte[])) { }
        public TRow NewtblParametersRow() { return (TRow)NewRow(); }
        public void AddtblParametersRow(TRow row) { Rows.Add(row); }
        public TRow FindByParameterName(string ParameterName) { return Find(ParameterName); }
    }
    public abstract class tblParametersRowBase : TypedRow
    {
        protected tblParametersRowBase(DataRowBuilder builder) : base(builder) { }
        public string ParameterName { get { return Get<string>("ParameterName"); } set { Set("ParameterName", value); } }
        public bool IsParameterNameNull() { return IsNull("ParameterName"); }  public void SetParameterNameNull() { SetNull("ParameterName"); }
        public string ParameterValue { get { return Get<string>("ParameterValue"); } set { Set("ParameterValue", value); } }
        public bool IsParameterValueNull() { return IsNull("ParameterValue"); }  public void SetParameterValueNull() { SetNull("ParameterValue"); }
        public byte[] OpLock { get { return Get<byte[]>("OpLock"); } set { Set("OpLock", value); } }
        public bool IsOpLockNull() { return IsNull("OpLock"); }  public void SetOpLockNull() { SetNull("OpLock"); }
    }
    public abstract class tblPolicyTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblPolicyTable() : base("tblPolicy", "PolicyID", "PolicyID", typeof(int), "PolicyMinLength", typeof(int), "PolicyRequireDigit", typeof(int), "PolicyRequireMixedCase", typeof(int), "PolicyMaxFailedLogons", typeof(int), "PolicyExpiryDays", typeof(int), "PolicyHistoryCount", typeof(int), "OpLock", typeof(byte[])) { }
        public TRow NewtblPolicyRow() { return (TRow)NewRow(); }
        public void AddtblPolicyRow(TRow row) { Rows.Add(row); }
        public TRow FindByPolicyID(int PolicyID) { return Find(PolicyID); }
    }
    public abstract class tblPolicyRowBase : TypedRow
    {
        protected tblPolicyRowBase(DataRowBuilder builder) : base(builder) { }
        public int PolicyID { get { return Get<int>("PolicyID"); } set { Set("PolicyID", value); } }
        public bool IsPolicyIDNull() { return IsNull("PolicyID"); }  public void SetPolicyIDNull() { SetNull("PolicyID"); }
        public int PolicyMinLength { get { return Get<int>("PolicyMinLength"); } set { Set("PolicyMinLength", value); } }
        public bool IsPolicyMinLengthNull() { return IsNull("PolicyMinLength"); }  public void SetPolicyMinLengthNull() { SetNull("PolicyMinLength"); }
        public int PolicyRequireDigit { get { return Get<int>("PolicyRequireDigit"); } set { Set("PolicyRequireDigit", value); } }
        public bool IsPolicyRequireDigitNull() { return IsNull("PolicyRequireDigit"); }  public void SetPolicyRequireDigitNull() { SetNull("PolicyRequireDigit"); }
        public int PolicyRequireMixedCase { get { return Get<int>("PolicyRequireMixedCase"); } set { Set("PolicyRequireMixedCase", value); } }
        public bool IsPolicyRequireMixedCaseNull() { return IsNull("PolicyRequireMixedCase"); }  public void SetPolicyRequireMixedCaseNull() { SetNull("PolicyRequireMixedCase"); }
        public int PolicyMaxFailedLogons { get { return Get<int>("PolicyMaxFailedLogons"); } set { Set("PolicyMaxFailedLogons", value); } }
        public bool IsPolicyMaxFailedLogonsNull() { return IsNull("PolicyMaxFailedLogons"); }  public void SetPolicyMaxFailedLogonsNull() { SetNull("PolicyMaxFailedLogons"); }
        public int PolicyExpiryDays { get { return Get<int>("PolicyExpiryDays"); } set { Set("PolicyExpiryDays", value); } }
        public bool IsPolicyExpiryDaysNull() { return IsNull("PolicyExpiryDays"); }  public void SetPolicyExpiryDaysNull() { SetNull("PolicyExpiryDays"); }
        public int PolicyHistoryCount { get { return Get<int>("PolicyHistoryCount"); } set { Set("PolicyHistoryCount", value); } }
        public bool IsPolicyHistoryCountNull() { return IsNull("PolicyHistoryCount"); }  public void SetPolicyHistoryCountNull() { SetNull("PolicyHistoryCount"); }
        public byte[] OpLock { get { return Get<byte[]>("OpLock"); } set { Set("OpLock", value); } }
        public bool IsOpLockNull() { return IsNull("OpLock"); }  public void SetOpLockNull() { SetNull("OpLock"); }
    }
    public abstract class tblAsyncTaskTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblAsyncTaskTable() : base("tblAsyncTask", "TaskGuid", "TaskGuid", typeof(System.Guid), "TaskServer", typeof(string), "TaskStatus", typeof(int), "TaskProgress", typeof(int), "TaskMessage", typeof(string), "TaskResult", typeof(string), "TaskStarted", typeof(System.DateTime), "TaskFinished", typeof(System.DateTime)) { }
        public TRow NewtblAsyncTaskRow() { return (TRow)NewRow(); }
        public void AddtblAsyncTaskRow(TRow row) { Rows.Add(row); }
        public TRow FindByTaskGuid(System.Guid TaskGuid) { return Find(TaskGuid); }
    }
    public abstract class tblAsyncTaskRowBase : TypedRow
    {
        protected tblAsyncTaskRowBase(DataRowBuilder builder) : base(builder) { }
        public System.Guid TaskGuid { get { return Get<System.Guid>("TaskGuid"); } set { Set("TaskGuid", value); } }
        public bool IsTaskGuidNull() { return IsNull("TaskGuid"); }  public void SetTaskGuidNull() { SetNull("TaskGuid"); }
        public string TaskServer { get { return Get<string>("TaskServer"); } set { Set("TaskServer", value); } }
        public bool IsTaskServerNull() { return IsNull("TaskServer"); }  public void SetTaskServerNull() { SetNull("TaskServer"); }
        public int TaskStatus { get { return Get<int>("TaskStatus"); } set { Set("TaskStatus", value); } }
        public bool IsTaskStatusNull() { return IsNull("TaskStatus"); }  public void SetTaskStatusNull() { SetNull("TaskStatus"); }
        public int TaskProgress { get { return Get<int>("TaskProgress"); } set { Set("TaskProgress", value); } }
        public bool IsTaskProgressNull() { return IsNull("TaskProgress"); }  public void SetTaskProgressNull() { SetNull("TaskProgress"); }
        public string TaskMessage { get { return Get<string>("TaskMessage"); } set { Set("TaskMessage", value); } }
        public bool IsTaskMessageNull() { return IsNull("TaskMessage"); }  public void SetTaskMessageNull() { SetNull("TaskMessage"); }
        public string TaskResult { get { return Get<string>("TaskResult"); } set { Set("TaskResult", value); } }
        public bool IsTaskResultNull() { return IsNull("TaskResult"); }  public void SetTaskResultNull() { SetNull("TaskResult"); }
        public System.DateTime TaskStarted { get { return Get<System.DateTime>("TaskStarted"); } set { Set("TaskStarted", value); } }
        public bool IsTaskStartedNull() { return IsNull("TaskStarted"); }  public void SetTaskStartedNull() { SetNull("TaskStarted"); }
        public System.DateTime TaskFinished { get { return Get<System.DateTime>("TaskFinished"); } set { Set("TaskFinished", value); } }
        public bool IsTaskFinishedNull() { return IsNull("TaskFinished"); }  public void SetTaskFinishedNull() { SetNull("TaskFinished"); }
    }
    public abstract class UserTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected UserTable() : base("User", "UserID", "UserID", typeof(int), "UserLoginName", typeof(string), "UserName", typeof(string), "UserEmail", typeof(string), "CompanyID", typeof(int), "CompanyName", typeof(string), "IPAddress", typeof(string), "HostName", typeof(string)) { }
        public TRow NewUserRow() { return (TRow)NewRow(); }
        public void AddUserRow(TRow row) { Rows.Add(row); }
        public TRow FindByUserID(int UserID) { return Find(UserID); }
    }
    public abstract class UserRowBase : TypedRow
    {
        protected UserRowBase(DataRowBuilder builder) : base(builder) { }
        public int UserID { get { return Get<int>("UserID"); } set { Set("UserID", value); } }
        public bool IsUserIDNull() { return IsNull("UserID"); }  public void SetUserIDNull() { SetNull("UserID"); }
        public string UserLoginName { get { return Get<string>("UserLoginName"); } set { Set("UserLoginName", value); } }
        public bool IsUserLoginNameNull() { return IsNull("UserLoginName"); }  public void SetUserLoginNameNull() { SetNull("UserLoginName"); }
        public string UserName { get { return Get<string>("UserName"); } set { Set("UserName", value); } }
        public bool IsUserNameNull() { return IsNull("UserName"); }  public void SetUserNameNull() { SetNull("UserName"); }
        public string UserEmail { get { return Get<string>("UserEmail"); } set { Set("UserEmail", value); } }
        public bool IsUserEmailNull() { return IsNull("UserEmail"); }  public void SetUserEmailNull() { SetNull("UserEmail"); }
        public int CompanyID { get { return Get<int>("CompanyID"); } set { Set("CompanyID", value); } }
        public bool IsCompanyIDNull() { return IsNull("CompanyID"); }  public void SetCompanyIDNull() { SetNull("CompanyID"); }
        public string CompanyName { get { return Get<string>("CompanyName"); } set { Set("CompanyName", value); } }
        public bool IsCompanyNameNull() { return IsNull("CompanyName"); }  public void SetCompanyNameNull() { SetNull("CompanyName"); }
        public string IPAddress { get { return Get<string>("IPAddress"); } set { Set("IPAddress", value); } }
        public bool IsIPAddressNull() { return IsNull("IPAddress"); }  public void SetIPAddressNull() { SetNull("IPAddress"); }
        public string HostName { get { return Get<string>("HostName"); } set { Set("HostName", value); } }
        public bool IsHostNameNull() { return IsNull("HostName"); }  public void SetHostNameNull() { SetNull("HostName"); }
    }
    public abstract class tblPaymentConfigurationTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblPaymentConfigurationTable() : base("tblPaymentConfiguration", "PaymentConfigurationID", "PaymentConfigurationID", typeof(int), "PaymentConfigurationName", typeof(string), "PaymentConfigurationType", typeof(string), "PaymentConfigurationParameters", typeof(string), "PaymentConfigurationIsLive", typeof(int), "PaymentConfigurationVendorName", typeof(string), "PaymentConfigurationRefundRoleID", typeof(int), "OpLock", typeof(byte[])) { }
        public TRow NewtblPaymentConfigurationRow() { return (TRow)NewRow(); }
        public void AddtblPaymentConfigurationRow(TRow row) { Rows.Add(row); }
        public TRow FindByPaymentConfigurationID(int PaymentConfigurationID) { return Find(PaymentConfigurationID); }
    }
    public abstract class tblPaymentConfigurationRowBase : TypedRow
    {
        protected tblPaymentConfigurationRowBase(DataRowBuilder builder) : base(builder) { }
        public int PaymentConfigurationID { get { return Get<int>("PaymentConfigurationID"); } set { Set("PaymentConfigurationID", value); } }
        public bool IsPaymentConfigurationIDNull() { return IsNull("PaymentConfigurationID"); }  public void SetPaymentConfigurationIDNull() { SetNull("PaymentConfigurationID"); }
        public string PaymentConfigurationName { get { return Get<string>("PaymentConfigurationName"); } set { Set("PaymentConfigurationName", value); } }
        public bool IsPaymentConfigurationNameNull() { return IsNull("PaymentConfigurationName"); }  public void SetPaymentConfigurationNameNull() { SetNull("PaymentConfigurationName"); }
        public string PaymentConfigurationType { get { return Get<string>("PaymentConfigurationType"); } set { Set("PaymentConfigurationType", value); } }
        public bool IsPaymentConfigurationTypeNull() { return IsNull("PaymentConfigurationType"); }  public void SetPaymentConfigurationTypeNull() { SetNull("PaymentConfigurationType"); }
        public string PaymentConfigurationParameters { get { return Get<string>("PaymentConfigurationParameters"); } set { Set("PaymentConfigurationParameters", value); } }
        public bool IsPaymentConfigurationParametersNull() { return IsNull("PaymentConfigurationParameters"); }  public void SetPaymentConfigurationParametersNull() { SetNull("PaymentConfigurationParameters"); }
        public int PaymentConfigurationIsLive { get { return Get<int>("PaymentConfigurationIsLive"); } set { Set("PaymentConfigurationIsLive", value); } }
        public bool IsPaymentConfigurationIsLiveNull() { return IsNull("PaymentConfigurationIsLive"); }  public void SetPaymentConfigurationIsLiveNull() { SetNull("PaymentConfigurationIsLive"); }
        public string PaymentConfigurationVendorName { get { return Get<string>("PaymentConfigurationVendorName"); } set { Set("PaymentConfigurationVendorName", value); } }
        public bool IsPaymentConfigurationVendorNameNull() { return IsNull("PaymentConfigurationVendorName"); }  public void SetPaymentConfigurationVendorNameNull() { SetNull("PaymentConfigurationVendorName"); }
        public int PaymentConfigurationRefundRoleID { get { return Get<int>("PaymentConfigurationRefundRoleID"); } set { Set("PaymentConfigurationRefundRoleID", value); } }
        public bool IsPaymentConfigurationRefundRoleIDNull() { return IsNull("PaymentConfigurationRefundRoleID"); }  public void SetPaymentConfigurationRefundRoleIDNull() { SetNull("PaymentConfigurationRefundRoleID"); }
        public byte[] OpLock { get { return Get<byte[]>("OpLock"); } set { Set("OpLock", value); } }
        public bool IsOpLockNull() { return IsNull("OpLock"); }  public void SetOpLockNull() { SetNull("OpLock"); }
    }
    public abstract class tblPaymentCompanyTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblPaymentCompanyTable() : base("tblPaymentCompany", null, "PaymentCompanyPaymentConfigurationID", typeof(int), "PaymentCompanyCompanyID", typeof(int)) { }
        public TRow NewtblPaymentCompanyRow() { return (TRow)NewRow(); }
        public void AddtblPaymentCompanyRow(TRow row) { Rows.Add(row); }
    }
    public abstract class tblPaymentCompanyRowBase : TypedRow
    {
        protected tblPaymentCompanyRowBase(DataRowBuilder builder) : base(builder) { }
        public int PaymentCompanyPaymentConfigurationID { get { return Get<int>("PaymentCompanyPaymentConfigurationID"); } set { Set("PaymentCompanyPaymentConfigurationID", value); } }
        public bool IsPaymentCompanyPaymentConfigurationIDNull() { return IsNull("PaymentCompanyPaymentConfigurationID"); }  public void SetPaymentCompanyPaymentConfigurationIDNull() { SetNull("PaymentCompanyPaymentConfigurationID"); }
        public int PaymentCompanyCompanyID { get { return Get<int>("PaymentCompanyCompanyID"); } set { Set("PaymentCompanyCompanyID", value); } }
        public bool IsPaymentCompanyCompanyIDNull() { return IsNull("PaymentCompanyCompanyID"); }  public void SetPaymentCompanyCompanyIDNull() { SetNull("PaymentCompanyCompanyID"); }
    }
    public abstract class tblServiceAccountTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblServiceAccountTable() : base("tblServiceAccount", null, "UserLoginName", typeof(string), "UserPassword", typeof(string)) { }
        public TRow NewtblServiceAccountRow() { return (TRow)NewRow(); }
        public void AddtblServiceAccountRow(TRow row) { Rows.Add(row); }
    }
    public abstract class tblServiceAccountRowBase : TypedRow
    {
        protected tblServiceAccountRowBase(DataRowBuilder builder) : base(builder) { }
        public string UserLoginName { get { return Get<string>("UserLoginName"); } set { Set("UserLoginName", value); } }
        public bool IsUserLoginNameNull() { return IsNull("UserLoginName"); }  public void SetUserLoginNameNull() { SetNull("UserLoginName"); }
        public string UserPassword { get { return Get<string>("UserPassword"); } set { Set("UserPassword", value); } }
        public bool IsUserPasswordNull() { return IsNull("UserPassword"); }  public void SetUserPasswordNull() { SetNull("UserPassword"); }
    }
    public abstract class tblAddOnTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblAddOnTable() : base("tblAddOn", "AddOnID", "AddOnID", typeof(int), "AddOnTitle", typeof(string), "AddOnGuid", typeof(string), "AddOnDateOfPackaging", typeof(System.DateTime), "AddOnAuthor", typeof(string), "AddOnVersion", typeof(string), "AddOnDescription", typeof(string), "AddOnManifest", typeof(byte[]), "AddOnSDBX", typeof(byte[]), "AddOnIsCyraliaCoreComponent", typeof(short), "AddOnInstalled", typeof(System.DateTime), "AddOnConflicts", typeof(string), "OpLock", typeof(byte[])) { }
        public TRow NewtblAddOnRow() { return (TRow)NewRow(); }
        public void AddtblAddOnRow(TRow row) { Rows.Add(row); }
        public TRow FindByAddOnID(int AddOnID) { return Find(AddOnID); }
    }
    public abstract class tblAddOnRowBase : TypedRow
    {
        protected tblAddOnRowBase(DataRowBuilder builder) : base(builder) { }
        public int AddOnID { get { return Get<int>("AddOnID"); } set { Set("AddOnID", value); } }
        public bool IsAddOnIDNull() { return IsNull("AddOnID"); }  public void SetAddOnIDNull() { SetNull("AddOnID"); }
        public string AddOnTitle { get { return Get<string>("AddOnTitle"); } set { Set("AddOnTitle", value); } }
        public bool IsAddOnTitleNull() { return IsNull("AddOnTitle"); }  public void SetAddOnTitleNull() { SetNull("AddOnTitle"); }
        public string AddOnGuid { get { return Get<string>("AddOnGuid"); } set { Set("AddOnGuid", value); } }
        public bool IsAddOnGuidNull() { return IsNull("AddOnGuid"); }  public void SetAddOnGuidNull() { SetNull("AddOnGuid"); }
        public System.DateTime AddOnDateOfPackaging { get { return Get<System.DateTime>("AddOnDateOfPackaging"); } set { Set("AddOnDateOfPackaging", value); } }
        public bool IsAddOnDateOfPackagingNull() { return IsNull("AddOnDateOfPackaging"); }  public void SetAddOnDateOfPackagingNull() { SetNull("AddOnDateOfPackaging"); }
        public string AddOnAuthor { get { return Get<string>("AddOnAuthor"); } set { Set("AddOnAuthor", value); } }
        public bool IsAddOnAuthorNull() { return IsNull("AddOnAuthor"); }  public void SetAddOnAuthorNull() { SetNull("AddOnAuthor"); }
        public string AddOnVersion { get { return Get<string>("AddOnVersion"); } set { Set("AddOnVersion", value); } }
        public bool IsAddOnVersionNull() { return IsNull("AddOnVersion"); }  public void SetAddOnVersionNull() { SetNull("AddOnVersion"); }
        public string AddOnDescription { get { return Get<string>("AddOnDescription"); } set { Set("AddOnDescription", value); } }
        public bool IsAddOnDescriptionNull() { return IsNull("AddOnDescription"); }  public void SetAddOnDescriptionNull() { SetNull("AddOnDescription"); }
        public byte[] AddOnManifest { get { return Get<byte[]>("AddOnManifest"); } set { Set("AddOnManifest", value); } }
        public bool IsAddOnManifestNull() { return IsNull("AddOnManifest"); }  public void SetAddOnManifestNull() { SetNull("AddOnManifest"); }
        public byte[] AddOnSDBX { get { return Get<byte[]>("AddOnSDBX"); } set { Set("AddOnSDBX", value); } }
        public bool IsAddOnSDBXNull() { return IsNull("AddOnSDBX"); }  public void SetAddOnSDBXNull() { SetNull("AddOnSDBX"); }
        public short AddOnIsCyraliaCoreComponent { get { return Get<short>("AddOnIsCyraliaCoreComponent"); } set { Set("AddOnIsCyraliaCoreComponent", value); } }
        public bool IsAddOnIsCyraliaCoreComponentNull() { return IsNull("AddOnIsCyraliaCoreComponent"); }  public void SetAddOnIsCyraliaCoreComponentNull() { SetNull("AddOnIsCyraliaCoreComponent"); }
        public System.DateTime AddOnInstalled { get { return Get<System.DateTime>("AddOnInstalled"); } set { Set("AddOnInstalled", value); } }
        public bool IsAddOnInstalledNull() { return IsNull("AddOnInstalled"); }  public void SetAddOnInstalledNull() { SetNull("AddOnInstalled"); }
        public string AddOnConflicts { get { return Get<string>("AddOnConflicts"); } set { Set("AddOnConflicts", value); } }
        public bool IsAddOnConflictsNull() { return IsNull("AddOnConflicts"); }  public void SetAddOnConflictsNull() { SetNull("AddOnConflicts"); }
        public byte[] OpLock { get { return Get<byte[]>("OpLock"); } set { Set("OpLock", value); } }
        public bool IsOpLockNull() { return IsNull("OpLock"); }  public void SetOpLockNull() { SetNull("OpLock"); }
    }
    public abstract class RequiresTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected RequiresTable() : base("Requires", null, "ReqConflictAddOnGuid", typeof(string), "ReqConflictAddOnTitle", typeof(string), "ReqConflictAllowed", typeof(int), "ReqConflictConflictedWith", typeof(int), "ReqConflictVersionFound", typeof(string), "ReqConflictVersions", typeof(string)) { }
        public TRow NewRequiresRow() { return (TRow)NewRow(); }
        public void AddRequiresRow(TRow row) { Rows.Add(row); }
    }
    public abstract class RequiresRowBase : TypedRow
    {
        protected RequiresRowBase(DataRowBuilder builder) : base(builder) { }
        public string ReqConflictAddOnGuid { get { return Get<string>("ReqConflictAddOnGuid"); } set { Set("ReqConflictAddOnGuid", value); } }
        public bool IsReqConflictAddOnGuidNull() { return IsNull("ReqConflictAddOnGuid"); }  public void SetReqConflictAddOnGuidNull() { SetNull("ReqConflictAddOnGuid"); }
        public string ReqConflictAddOnTitle { get { return Get<string>("ReqConflictAddOnTitle"); } set { Set("ReqConflictAddOnTitle", value); } }
        public bool IsReqConflictAddOnTitleNull() { return IsNull("ReqConflictAddOnTitle"); }  public void SetReqConflictAddOnTitleNull() { SetNull("ReqConflictAddOnTitle"); }
        public int ReqConflictAllowed { get { return Get<int>("ReqConflictAllowed"); } set { Set("ReqConflictAllowed", value); } }
        public bool IsReqConflictAllowedNull() { return IsNull("ReqConflictAllowed"); }  public void SetReqConflictAllowedNull() { SetNull("ReqConflictAllowed"); }
        public int ReqConflictConflictedWith { get { return Get<int>("ReqConflictConflictedWith"); } set { Set("ReqConflictConflictedWith", value); } }
        public bool IsReqConflictConflictedWithNull() { return IsNull("ReqConflictConflictedWith"); }  public void SetReqConflictConflictedWithNull() { SetNull("ReqConflictConflictedWith"); }
        public string ReqConflictVersionFound { get { return Get<string>("ReqConflictVersionFound"); } set { Set("ReqConflictVersionFound", value); } }
        public bool IsReqConflictVersionFoundNull() { return IsNull("ReqConflictVersionFound"); }  public void SetReqConflictVersionFoundNull() { SetNull("ReqConflictVersionFound"); }
        public string ReqConflictVersions { get { return Get<string>("ReqConflictVersions"); } set { Set("ReqConflictVersions", value); } }
        public bool IsReqConflictVersionsNull() { return IsNull("ReqConflictVersions"); }  public void SetReqConflictVersionsNull() { SetNull("ReqConflictVersions"); }
    }
    public abstract class ConflictsTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected ConflictsTable() : base("Conflicts", null, "FileName", typeof(string), "AddOnGuid", typeof(string), "AddOnId", typeof(int), "AddOnTitle", typeof(string), "Allowed", typeof(int), "ConflictName", typeof(string)) { }
        public TRow NewConflictsRow() { return (TRow)NewRow(); }
        public void AddConflictsRow(TRow row) { Rows.Add(row); }
    }
    public abstract class ConflictsRowBase : TypedRow
    {
        protected ConflictsRowBase(DataRowBuilder builder) : base(builder) { }
        public string FileName { get { return Get<string>("FileName"); } set { Set("FileName", value); } }
        public bool IsFileNameNull() { return IsNull("FileName"); }  public void SetFileNameNull() { SetNull("FileName"); }
        public string AddOnGuid { get { return Get<string>("AddOnGuid"); } set { Set("AddOnGuid", value); } }
        public bool IsAddOnGuidNull() { return IsNull("AddOnGuid"); }  public void SetAddOnGuidNull() { SetNull("AddOnGuid"); }
        public int AddOnId { get { return Get<int>("AddOnId"); } set { Set("AddOnId", value); } }
        public bool IsAddOnIdNull() { return IsNull("AddOnId"); }  public void SetAddOnIdNull() { SetNull("AddOnId"); }
        public string AddOnTitle { get { return Get<string>("AddOnTitle"); } set { Set("AddOnTitle", value); } }
        public bool IsAddOnTitleNull() { return IsNull("AddOnTitle"); }  public void SetAddOnTitleNull() { SetNull("AddOnTitle"); }
        public int Allowed { get { return Get<int>("Allowed"); } set { Set("Allowed", value); } }
        public bool IsAllowedNull() { return IsNull("Allowed"); }  public void SetAllowedNull() { SetNull("Allowed"); }
        public string ConflictName { get { return Get<string>("ConflictName"); } set { Set("ConflictName", value); } }
        public bool IsConflictNameNull() { return IsNull("ConflictName"); }  public void SetConflictNameNull() { SetNull("ConflictName"); }
    }
    public abstract class RequiresFeaturesTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected RequiresFeaturesTable() : base("RequiresFeatures", null, "FeatureGuid", typeof(string), "FeatureName", typeof(string), "ConflictName", typeof(string), "Core", typeof(int)) { }
        public TRow NewRequiresFeaturesRow() { return (TRow)NewRow(); }
        public void AddRequiresFeaturesRow(TRow row) { Rows.Add(row); }
    }
    public abstract class RequiresFeaturesRowBase : TypedRow
    {
        protected RequiresFeaturesRowBase(DataRowBuilder builder) : base(builder) { }
        public string FeatureGuid { get { return Get<string>("FeatureGuid"); } set { Set("FeatureGuid", value); } }
        public bool IsFeatureGuidNull() { return IsNull("FeatureGuid"); }  public void SetFeatureGuidNull() { SetNull("FeatureGuid"); }
        public string FeatureName { get { return Get<string>("FeatureName"); } set { Set("FeatureName", value); } }
        public bool IsFeatureNameNull() { return IsNull("FeatureName"); }  public void SetFeatureNameNull() { SetNull("FeatureName"); }
        public string ConflictName { get { return Get<string>("ConflictName"); } set { Set("ConflictName", value); } }
        public bool IsConflictNameNull() { return IsNull("ConflictName"); }  public void SetConflictNameNull() { SetNull("ConflictName"); }
        public int Core { get { return Get<int>("Core"); } set { Set("Core", value); } }
        public bool IsCoreNull() { return IsNull("Core"); }  public void SetCoreNull() { SetNull("Core"); }
    }
    public abstract class DefinesFeaturesTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected DefinesFeaturesTable() : base("DefinesFeatures", null, "AddOnGuid", typeof(string), "AddOnId", typeof(int), "AddOnTitle", typeof(string), "AddOnVersion", typeof(string), "FeatureGuid", typeof(string), "FeatureName", typeof(string), "ConflictName", typeof(string), "Core", typeof(int)) { }
        public TRow NewDefinesFeaturesRow() { return (TRow)NewRow(); }
        public void AddDefinesFeaturesRow(TRow row) { Rows.Add(row); }
    }
    public abstract class DefinesFeaturesRowBase : TypedRow
    {
        protected DefinesFeaturesRowBase(DataRowBuilder builder) : base(builder) { }
        public string AddOnGuid { get { return Get<string>("AddOnGuid"); } set { Set("AddOnGuid", value); } }
        public bool IsAddOnGuidNull() { return IsNull("AddOnGuid"); }  public void SetAddOnGuidNull() { SetNull("AddOnGuid"); }
        public int AddOnId { get { return Get<int>("AddOnId"); } set { Set("AddOnId", value); } }
        public bool IsAddOnIdNull() { return IsNull("AddOnId"); }  public void SetAddOnIdNull() { SetNull("AddOnId"); }
        public string AddOnTitle { get { return Get<string>("AddOnTitle"); } set { Set("AddOnTitle", value); } }
        public bool IsAddOnTitleNull() { return IsNull("AddOnTitle"); }  public void SetAddOnTitleNull() { SetNull("AddOnTitle"); }
        public string AddOnVersion { get { return Get<string>("AddOnVersion"); } set { Set("AddOnVersion", value); } }
        public bool IsAddOnVersionNull() { return IsNull("AddOnVersion"); }  public void SetAddOnVersionNull() { SetNull("AddOnVersion"); }
        public string FeatureGuid { get { return Get<string>("FeatureGuid"); } set { Set("FeatureGuid", value); } }
        public bool IsFeatureGuidNull() { return IsNull("FeatureGuid"); }  public void SetFeatureGuidNull() { SetNull("FeatureGuid"); }
        public string FeatureName { get { return Get<string>("FeatureName"); } set { Set("FeatureName", value); } }
        public bool IsFeatureNameNull() { return IsNull("FeatureName"); }  public void SetFeatureNameNull() { SetNull("FeatureName"); }
        public string ConflictName { get { return Get<string>("ConflictName"); } set { Set("ConflictName", value); } }
        public bool IsConflictNameNull() { return IsNull("ConflictName"); }  public void SetConflictNameNull() { SetNull("ConflictName"); }
        public int Core { get { return Get<int>("Core"); } set { Set("Core", value); } }
        public bool IsCoreNull() { return IsNull("Core"); }  public void SetCoreNull() { SetNull("Core"); }
    }
    public abstract class DefinesTargetsTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected DefinesTargetsTable() : base("DefinesTargets", null, "AddOnGuid", typeof(string), "AddOnId", typeof(int), "AddOnTitle", typeof(string), "AddOnVersion", typeof(string), "TargetGuid", typeof(string), "TargetName", typeof(string), "ConflictName", typeof(string), "Core", typeof(int)) { }
        public TRow NewDefinesTargetsRow() { return (TRow)NewRow(); }
        public void AddDefinesTargetsRow(TRow row) { Rows.Add(row); }
    }
    public abstract class DefinesTargetsRowBase : TypedRow
    {
        protected DefinesTargetsRowBase(DataRowBuilder builder) : base(builder) { }
        public string AddOnGuid { get { return Get<string>("AddOnGuid"); } set { Set("AddOnGuid", value); } }
        public bool IsAddOnGuidNull() { return IsNull("AddOnGuid"); }  public void SetAddOnGuidNull() { SetNull("AddOnGuid"); }
        public int AddOnId { get { return Get<int>("AddOnId"); } set { Set("AddOnId", value); } }
        public bool IsAddOnIdNull() { return IsNull("AddOnId"); }  public void SetAddOnIdNull() { SetNull("AddOnId"); }
        public string AddOnTitle { get { return Get<string>("AddOnTitle"); } set { Set("AddOnTitle", value); } }
        public bool IsAddOnTitleNull() { return IsNull("AddOnTitle"); }  public void SetAddOnTitleNull() { SetNull("AddOnTitle"); }
        public string AddOnVersion { get { return Get<string>("AddOnVersion"); } set { Set("AddOnVersion", value); } }
        public bool IsAddOnVersionNull() { return IsNull("AddOnVersion"); }  public void SetAddOnVersionNull() { SetNull("AddOnVersion"); }
        public string TargetGuid { get { return Get<string>("TargetGuid"); } set { Set("TargetGuid", value); } }
        public bool IsTargetGuidNull() { return IsNull("TargetGuid"); }  public void SetTargetGuidNull() { SetNull("TargetGuid"); }
        public string TargetName { get { return Get<string>("TargetName"); } set { Set("TargetName", value); } }
        public bool IsTargetNameNull() { return IsNull("TargetName"); }  public void SetTargetNameNull() { SetNull("TargetName"); }
        public string ConflictName { get { return Get<string>("ConflictName"); } set { Set("ConflictName", value); } }
        public bool IsConflictNameNull() { return IsNull("ConflictName"); }  public void SetConflictNameNull() { SetNull("ConflictName"); }
        public int Core { get { return Get<int>("Core"); } set { Set("Core", value); } }
        public bool IsCoreNull() { return IsNull("Core"); }  public void SetCoreNull() { SetNull("Core"); }
    }
    public abstract class RequiresTargetsTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected RequiresTargetsTable() : base("RequiresTargets", null, "TargetGuid", typeof(string), "TargetName", typeof(string), "ConflictName", typeof(string), "Core", typeof(int)) { }
        public TRow NewRequiresTargetsRow() { return (TRow)NewRow(); }
        public void AddRequiresTargetsRow(TRow row) { Rows.Add(row); }
    }
    public abstract class RequiresTargetsRowBase : TypedRow
    {
        protected RequiresTargetsRowBase(DataRowBuilder builder) : base(builder) { }
        public string TargetGuid { get { return Get<string>("TargetGuid"); } set { Set("TargetGuid", value); } }
        public bool IsTargetGuidNull() { return IsNull("TargetGuid"); }  public void SetTargetGuidNull() { SetNull("TargetGuid"); }
        public string TargetName { get { return Get<string>("TargetName"); } set { Set("TargetName", value); } }
        public bool IsTargetNameNull() { return IsNull("TargetName"); }  public void SetTargetNameNull() { SetNull("TargetName"); }
        public string ConflictName { get { return Get<string>("ConflictName"); } set { Set("ConflictName", value); } }
        public bool IsConflictNameNull() { return IsNull("ConflictName"); }  public void SetConflictNameNull() { SetNull("ConflictName"); }
        public int Core { get { return Get<int>("Core"); } set { Set("Core", value); } }
        public bool IsCoreNull() { return IsNull("Core"); }  public void SetCoreNull() { SetNull("Core"); }
    }
    public abstract class DataSourcesTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected DataSourcesTable() : base("DataSources", null, "Name", typeof(string), "Description", typeof(string)) { }
        public TRow NewDataSourcesRow() { return (TRow)NewRow(); }
        public void AddDataSourcesRow(TRow row) { Rows.Add(row); }
    }
    public abstract class DataSourcesRowBase : TypedRow
    {
        protected DataSourcesRowBase(DataRowBuilder builder) : base(builder) { }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public bool IsNameNull() { return IsNull("Name"); }  public void SetNameNull() { SetNull("Name"); }
        public string Description { get { return Get<string>("Description"); } set { Set("Description", value); } }
        public bool IsDescriptionNull() { return IsNull("Description"); }  public void SetDescriptionNull() { SetNull("Description"); }
    }
    public abstract class DataModelsTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected DataModelsTable() : base("DataModels", null, "Name", typeof(string), "Description", typeof(string)) { }
        public TRow NewDataModelsRow() { return (TRow)NewRow(); }
        public void AddDataModelsRow(TRow row) { Rows.Add(row); }
    }
    public abstract class DataModelsRowBase : TypedRow
    {
        protected DataModelsRowBase(DataRowBuilder builder) : base(builder) { }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public bool IsNameNull() { return IsNull("Name"); }  public void SetNameNull() { SetNull("Name"); }
        public string Description { get { return Get<string>("Description"); } set { Set("Description", value); } }
        public bool IsDescriptionNull() { return IsNull("Description"); }  public void SetDescriptionNull() { SetNull("Description"); }
    }
    public abstract class tblModelTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblModelTable() : base("tblModel", "ModelID", "ModelID", typeof(int), "ModelName", typeof(string), "ModelDescription", typeof(string), "ModelVersionNo", typeof(int), "ModelDataSourceID", typeof(int), "OpLock", typeof(byte[])) { }
        public TRow NewtblModelRow() { return (TRow)NewRow(); }
        public void AddtblModelRow(TRow row) { Rows.Add(row); }
        public TRow FindByModelID(int ModelID) { return Find(ModelID); }
    }
    public abstract class tblModelRowBase : TypedRow
    {
        protected tblModelRowBase(DataRowBuilder builder) : base(builder) { }
        public int ModelID { get { return Get<int>("ModelID"); } set { Set("ModelID", value); } }
        public bool IsModelIDNull() { return IsNull("ModelID"); }  public void SetModelIDNull() { SetNull("ModelID"); }
        public string ModelName { get { return Get<string>("ModelName"); } set { Set("ModelName", value); } }
        public bool IsModelNameNull() { return IsNull("ModelName"); }  public void SetModelNameNull() { SetNull("ModelName"); }
        public string ModelDescription { get { return Get<string>("ModelDescription"); } set { Set("ModelDescription", value); } }
        public bool IsModelDescriptionNull() { return IsNull("ModelDescription"); }  public void SetModelDescriptionNull() { SetNull("ModelDescription"); }
        public int ModelVersionNo { get { return Get<int>("ModelVersionNo"); } set { Set("ModelVersionNo", value); } }
        public bool IsModelVersionNoNull() { return IsNull("ModelVersionNo"); }  public void SetModelVersionNoNull() { SetNull("ModelVersionNo"); }
        public int ModelDataSourceID { get { return Get<int>("ModelDataSourceID"); } set { Set("ModelDataSourceID", value); } }
        public bool IsModelDataSourceIDNull() { return IsNull("ModelDataSourceID"); }  public void SetModelDataSourceIDNull() { SetNull("ModelDataSourceID"); }
        public byte[] OpLock { get { return Get<byte[]>("OpLock"); } set { Set("OpLock", value); } }
        public bool IsOpLockNull() { return IsNull("OpLock"); }  public void SetOpLockNull() { SetNull("OpLock"); }
    }
    public abstract class tblDataSourceTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblDataSourceTable() : base("tblDataSource", "DataSourceID", "DataSourceID", typeof(int), "DataSourceName", typeof(string), "DataSourceUseCompanyConnectionString", typeof(short), "DataSourceDefaultConnectionInfoID", typeof(int), "OpLock", typeof(byte[])) { }
        public TRow NewtblDataSourceRow() { return (TRow)NewRow(); }
        public void AddtblDataSourceRow(TRow row) { Rows.Add(row); }
        public TRow FindByDataSourceID(int DataSourceID) { return Find(DataSourceID); }
    }
    public abstract class tblDataSourceRowBase : TypedRow
    {
        protected tblDataSourceRowBase(DataRowBuilder builder) : base(builder) { }
        public int DataSourceID { get { return Get<int>("DataSourceID"); } set { Set("DataSourceID", value); } }
        public bool IsDataSourceIDNull() { return IsNull("DataSourceID"); }  public void SetDataSourceIDNull() { SetNull("DataSourceID"); }
        public string DataSourceName { get { return Get<string>("DataSourceName"); } set { Set("DataSourceName", value); } }
        public bool IsDataSourceNameNull() { return IsNull("DataSourceName"); }  public void SetDataSourceNameNull() { SetNull("DataSourceName"); }
        public short DataSourceUseCompanyConnectionString { get { return Get<short>("DataSourceUseCompanyConnectionString"); } set { Set("DataSourceUseCompanyConnectionString", value); } }
        public bool IsDataSourceUseCompanyConnectionStringNull() { return IsNull("DataSourceUseCompanyConnectionString"); }  public void SetDataSourceUseCompanyConnectionStringNull() { SetNull("DataSourceUseCompanyConnectionString"); }
        public int DataSourceDefaultConnectionInfoID { get { return Get<int>("DataSourceDefaultConnectionInfoID"); } set { Set("DataSourceDefaultConnectionInfoID", value); } }
        public bool IsDataSourceDefaultConnectionInfoIDNull() { return IsNull("DataSourceDefaultConnectionInfoID"); }  public void SetDataSourceDefaultConnectionInfoIDNull() { SetNull("DataSourceDefaultConnectionInfoID"); }
        public byte[] OpLock { get { return Get<byte[]>("OpLock"); } set { Set("OpLock", value); } }
        public bool IsOpLockNull() { return IsNull("OpLock"); }  public void SetOpLockNull() { SetNull("OpLock"); }
    }
    public abstract class tblConnectionInfoTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblConnectionInfoTable() : base("tblConnectionInfo", "ConnectionInfoID", "ConnectionInfoID", typeof(int), "ConnectionInfoType", typeof(string), "ConnectionInfoParameters", typeof(string)) { Columns["ConnectionInfoID"].AutoIncrement = true; Columns["ConnectionInfoID"].AutoIncrementSeed = -1; Columns["ConnectionInfoID"].AutoIncrementStep = -1; }
        public TRow NewtblConnectionInfoRow() { return (TRow)NewRow(); }
        public void AddtblConnectionInfoRow(TRow row) { Rows.Add(row); }
        public TRow FindByConnectionInfoID(int ConnectionInfoID) { return Find(ConnectionInfoID); }
    }
    public abstract class tblConnectionInfoRowBase : TypedRow
    {
        protected tblConnectionInfoRowBase(DataRowBuilder builder) : base(builder) { }
        public int ConnectionInfoID { get { return Get<int>("ConnectionInfoID"); } set { Set("ConnectionInfoID", value); } }
        public bool IsConnectionInfoIDNull() { return IsNull("ConnectionInfoID"); }  public void SetConnectionInfoIDNull() { SetNull("ConnectionInfoID"); }
        public string ConnectionInfoType { get { return Get<string>("ConnectionInfoType"); } set { Set("ConnectionInfoType", value); } }
        public bool IsConnectionInfoTypeNull() { return IsNull("ConnectionInfoType"); }  public void SetConnectionInfoTypeNull() { SetNull("ConnectionInfoType"); }
        public string ConnectionInfoParameters { get { return Get<string>("ConnectionInfoParameters"); } set { Set("ConnectionInfoParameters", value); } }
        public bool IsConnectionInfoParametersNull() { return IsNull("ConnectionInfoParameters"); }  public void SetConnectionInfoParametersNull() { SetNull("ConnectionInfoParameters"); }
    }
    public abstract class tblAlertConfigurationTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblAlertConfigurationTable() : base("tblAlertConfiguration", "AlertConfigurationID", "AlertConfigurationID", typeof(int), "AlertConfigurationName", typeof(string), "AlertConfigurationPluginName", typeof(string), "AlertConfigurationProperties", typeof(string), "AlertConfigurationEnabled", typeof(int), "OpLock", typeof(byte[])) { }
        public TRow NewtblAlertConfigurationRow() { return (TRow)NewRow(); }
        public void AddtblAlertConfigurationRow(TRow row) { Rows.Add(row); }
        public TRow FindByAlertConfigurationID(int AlertConfigurationID) { return Find(AlertConfigurationID); }
    }
    public abstract class tblAlertConfigurationRowBase : TypedRow
    {
        protected tblAlertConfigurationRowBase(DataRowBuilder builder) : base(builder) { }
        public int AlertConfigurationID { get { return Get<int>("AlertConfigurationID"); } set { Set("AlertConfigurationID", value); } }
        public bool IsAlertConfigurationIDNull() { return IsNull("AlertConfigurationID"); }  public void SetAlertConfigurationIDNull() { SetNull("AlertConfigurationID"); }
        public string AlertConfigurationName { get { return Get<string>("AlertConfigurationName"); } set { Set("AlertConfigurationName", value); } }
        public bool IsAlertConfigurationNameNull() { return IsNull("AlertConfigurationName"); }  public void SetAlertConfigurationNameNull() { SetNull("AlertConfigurationName"); }
        public string AlertConfigurationPluginName { get { return Get<string>("AlertConfigurationPluginName"); } set { Set("AlertConfigurationPluginName", value); } }
        public bool IsAlertConfigurationPluginNameNull() { return IsNull("AlertConfigurationPluginName"); }  public void SetAlertConfigurationPluginNameNull() { SetNull("AlertConfigurationPluginName"); }
        public string AlertConfigurationProperties { get { return Get<string>("AlertConfigurationProperties"); } set { Set("AlertConfigurationProperties", value); } }
        public bool IsAlertConfigurationPropertiesNull() { return IsNull("AlertConfigurationProperties"); }  public void SetAlertConfigurationPropertiesNull() { SetNull("AlertConfigurationProperties"); }
        public int AlertConfigurationEnabled { get { return Get<int>("AlertConfigurationEnabled"); } set { Set("AlertConfigurationEnabled", value); } }
        public bool IsAlertConfigurationEnabledNull() { return IsNull("AlertConfigurationEnabled"); }  public void SetAlertConfigurationEnabledNull() { SetNull("AlertConfigurationEnabled"); }
        public byte[] OpLock { get { return Get<byte[]>("OpLock"); } set { Set("OpLock", value); } }
        public bool IsOpLockNull() { return IsNull("OpLock"); }  public void SetOpLockNull() { SetNull("OpLock"); }
    }
    public abstract class tblAlertEmailTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblAlertEmailTable() : base("tblAlertEmail", null, "AlertEmailAlertConfigurationID", typeof(int), "AlertEmailAddress", typeof(string)) { }
        public TRow NewtblAlertEmailRow() { return (TRow)NewRow(); }
        public void AddtblAlertEmailRow(TRow row) { Rows.Add(row); }
    }
    public abstract class tblAlertEmailRowBase : TypedRow
    {
        protected tblAlertEmailRowBase(DataRowBuilder builder) : base(builder) { }
        public int AlertEmailAlertConfigurationID { get { return Get<int>("AlertEmailAlertConfigurationID"); } set { Set("AlertEmailAlertConfigurationID", value); } }
        public bool IsAlertEmailAlertConfigurationIDNull() { return IsNull("AlertEmailAlertConfigurationID"); }  public void SetAlertEmailAlertConfigurationIDNull() { SetNull("AlertEmailAlertConfigurationID"); }
        public string AlertEmailAddress { get { return Get<string>("AlertEmailAddress"); } set { Set("AlertEmailAddress", value); } }
        public bool IsAlertEmailAddressNull() { return IsNull("AlertEmailAddress"); }  public void SetAlertEmailAddressNull() { SetNull("AlertEmailAddress"); }
    }
    public abstract class tblAlertDatabaseTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblAlertDatabaseTable() : base("tblAlertDatabase", null, "AlertDatabaseAlertConfigurationID", typeof(int), "AlertDatabaseServerName", typeof(string), "AlertDatabaseName", typeof(string)) { }
        public TRow NewtblAlertDatabaseRow() { return (TRow)NewRow(); }
        public void AddtblAlertDatabaseRow(TRow row) { Rows.Add(row); }
    }
    public abstract class tblAlertDatabaseRowBase : TypedRow
    {
        protected tblAlertDatabaseRowBase(DataRowBuilder builder) : base(builder) { }
        public int AlertDatabaseAlertConfigurationID { get { return Get<int>("AlertDatabaseAlertConfigurationID"); } set { Set("AlertDatabaseAlertConfigurationID", value); } }
        public bool IsAlertDatabaseAlertConfigurationIDNull() { return IsNull("AlertDatabaseAlertConfigurationID"); }  public void SetAlertDatabaseAlertConfigurationIDNull() { SetNull("AlertDatabaseAlertConfigurationID"); }
        public string AlertDatabaseServerName { get { return Get<string>("AlertDatabaseServerName"); } set { Set("AlertDatabaseServerName", value); } }
        public bool IsAlertDatabaseServerNameNull() { return IsNull("AlertDatabaseServerName"); }  public void SetAlertDatabaseServerNameNull() { SetNull("AlertDatabaseServerName"); }
        public string AlertDatabaseName { get { return Get<string>("AlertDatabaseName"); } set { Set("AlertDatabaseName", value); } }
        public bool IsAlertDatabaseNameNull() { return IsNull("AlertDatabaseName"); }  public void SetAlertDatabaseNameNull() { SetNull("AlertDatabaseName"); }
    }
    public abstract class tblAlertTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblAlertTable() : base("tblAlert", "AlertID", "AlertID", typeof(int), "AlertAlertConfigurationID", typeof(int), "AlertSubject", typeof(string), "AlertMessage", typeof(string), "AlertCreated", typeof(System.DateTime), "AlertProcessed", typeof(System.DateTime), "AlertSent", typeof(int), "AlertDetails", typeof(string)) { }
        public TRow NewtblAlertRow() { return (TRow)NewRow(); }
        public void AddtblAlertRow(TRow row) { Rows.Add(row); }
        public TRow FindByAlertID(int AlertID) { return Find(AlertID); }
    }
    public abstract class tblAlertRowBase : TypedRow
    {
        protected tblAlertRowBase(DataRowBuilder builder) : base(builder) { }
        public int AlertID { get { return Get<int>("AlertID"); } set { Set("AlertID", value); } }
        public bool IsAlertIDNull() { return IsNull("AlertID"); }  public void SetAlertIDNull() { SetNull("AlertID"); }
        public int AlertAlertConfigurationID { get { return Get<int>("AlertAlertConfigurationID"); } set { Set("AlertAlertConfigurationID", value); } }
        public bool IsAlertAlertConfigurationIDNull() { return IsNull("AlertAlertConfigurationID"); }  public void SetAlertAlertConfigurationIDNull() { SetNull("AlertAlertConfigurationID"); }
        public string AlertSubject { get { return Get<string>("AlertSubject"); } set { Set("AlertSubject", value); } }
        public bool IsAlertSubjectNull() { return IsNull("AlertSubject"); }  public void SetAlertSubjectNull() { SetNull("AlertSubject"); }
        public string AlertMessage { get { return Get<string>("AlertMessage"); } set { Set("AlertMessage", value); } }
        public bool IsAlertMessageNull() { return IsNull("AlertMessage"); }  public void SetAlertMessageNull() { SetNull("AlertMessage"); }
        public System.DateTime AlertCreated { get { return Get<System.DateTime>("AlertCreated"); } set { Set("AlertCreated", value); } }
        public bool IsAlertCreatedNull() { return IsNull("AlertCreated"); }  public void SetAlertCreatedNull() { SetNull("AlertCreated"); }
        public System.DateTime AlertProcessed { get { return Get<System.DateTime>("AlertProcessed"); } set { Set("AlertProcessed", value); } }
        public bool IsAlertProcessedNull() { return IsNull("AlertProcessed"); }  public void SetAlertProcessedNull() { SetNull("AlertProcessed"); }
        public int AlertSent { get { return Get<int>("AlertSent"); } set { Set("AlertSent", value); } }
        public bool IsAlertSentNull() { return IsNull("AlertSent"); }  public void SetAlertSentNull() { SetNull("AlertSent"); }
        public string AlertDetails { get { return Get<string>("AlertDetails"); } set { Set("AlertDetails", value); } }
        public bool IsAlertDetailsNull() { return IsNull("AlertDetails"); }  public void SetAlertDetailsNull() { SetNull("AlertDetails"); }
    }
    public abstract class tblEventTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblEventTable() : base("tblEvent", "EventID", "EventID", typeof(int), "EventTypeID", typeof(int), "EventUserID", typeof(int), "EventDate", typeof(System.DateTime), "EventDescription", typeof(string)) { }
        public TRow NewtblEventRow() { return (TRow)NewRow(); }
        public void AddtblEventRow(TRow row) { Rows.Add(row); }
        public TRow FindByEventID(int EventID) { return Find(EventID); }
    }
    public abstract class tblEventRowBase : TypedRow
    {
        protected tblEventRowBase(DataRowBuilder builder) : base(builder) { }
        public int EventID { get { return Get<int>("EventID"); } set { Set("EventID", value); } }
        public bool IsEventIDNull() { return IsNull("EventID"); }  public void SetEventIDNull() { SetNull("EventID"); }
        public int EventTypeID { get { return Get<int>("EventTypeID"); } set { Set("EventTypeID", value); } }
        public bool IsEventTypeIDNull() { return IsNull("EventTypeID"); }  public void SetEventTypeIDNull() { SetNull("EventTypeID"); }
        public int EventUserID { get { return Get<int>("EventUserID"); } set { Set("EventUserID", value); } }
        public bool IsEventUserIDNull() { return IsNull("EventUserID"); }  public void SetEventUserIDNull() { SetNull("EventUserID"); }
        public System.DateTime EventDate { get { return Get<System.DateTime>("EventDate"); } set { Set("EventDate", value); } }
        public bool IsEventDateNull() { return IsNull("EventDate"); }  public void SetEventDateNull() { SetNull("EventDate"); }
        public string EventDescription { get { return Get<string>("EventDescription"); } set { Set("EventDescription", value); } }
        public bool IsEventDescriptionNull() { return IsNull("EventDescription"); }  public void SetEventDescriptionNull() { SetNull("EventDescription"); }
    }
    public abstract class tblAuditFlagTable<TRow> : TypedTable<TRow> where TRow : DataRow
    {
        protected tblAuditFlagTable() : base("tblAuditFlag", null, "AuditFlagPolicyID", typeof(int), "AuditFlagID", typeof(int), "AuditFlagEnabled", typeof(int)) { }
        public TRow NewtblAuditFlagRow() { return (TRow)NewRow(); }
        public void AddtblAuditFlagRow(TRow row) { Rows.Add(row); }
    }
    public abstract class tblAuditFlagRowBase : TypedRow
    {
        protected tblAuditFlagRowBase(DataRowBuilder builder) : base(builder) { }
        public int AuditFlagPolicyID { get { return Get<int>("AuditFlagPolicyID"); } set { Set("AuditFlagPolicyID", value); } }
        public bool IsAuditFlagPolicyIDNull() { return IsNull("AuditFlagPolicyID"); }  public void SetAuditFlagPolicyIDNull() { SetNull("AuditFlagPolicyID"); }
        public int AuditFlagID { get { return Get<int>("AuditFlagID"); } set { Set("AuditFlagID", value); } }
        public bool IsAuditFlagIDNull() { return IsNull("AuditFlagID"); }  public void SetAuditFlagIDNull() { SetNull("AuditFlagID"); }
        public int AuditFlagEnabled { get { return Get<int>("AuditFlagEnabled"); } set { Set("AuditFlagEnabled", value); } }
        public bool IsAuditFlagEnabledNull() { return IsNull("AuditFlagEnabled"); }  public void SetAuditFlagEnabledNull() { SetNull("AuditFlagEnabled"); }
    }
}

namespace Sage.MMSAdmin.DBSchema.Users
{
    using Sage.MMSAdmin.DBSchema.Tables;
    public partial class UserList : TypedDataSet
    {
        public UserList() { DataSetName = "UserList"; Tables.Add(new tblUserDataTable()); }
        public static UserList NewMerged(DataSet ds) { return Merge(new UserList(), ds); }
        public tblUserDataTable tblUser { get { return (tblUserDataTable)Tables["tblUser"]; } }
        public partial class tblUserDataTable : tblUserTable<tblUserRow> { }
        public partial class tblUserRow : tblUserRowBase { internal tblUserRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class UserForEdit : TypedDataSet
    {
        public UserForEdit() { DataSetName = "UserForEdit"; Tables.Add(new tblUserDataTable()); Tables.Add(new tblRoleDataTable()); Tables.Add(new tblUserRoleDataTable()); Tables.Add(new tblCompanyDataTable()); Tables.Add(new tblUserCompanyDataTable()); }
        public static UserForEdit NewMerged(DataSet ds) { return Merge(new UserForEdit(), ds); }
        public tblUserDataTable tblUser { get { return (tblUserDataTable)Tables["tblUser"]; } }
        public partial class tblUserDataTable : tblUserTable<tblUserRow> { }
        public partial class tblUserRow : tblUserRowBase { internal tblUserRow(DataRowBuilder builder) : base(builder) { } }
        public tblRoleDataTable tblRole { get { return (tblRoleDataTable)Tables["tblRole"]; } }
        public partial class tblRoleDataTable : tblRoleTable<tblRoleRow> { }
        public partial class tblRoleRow : tblRoleRowBase { internal tblRoleRow(DataRowBuilder builder) : base(builder) { } }
        public tblUserRoleDataTable tblUserRole { get { return (tblUserRoleDataTable)Tables["tblUserRole"]; } }
        public partial class tblUserRoleDataTable : tblUserRoleTable<tblUserRoleRow> { }
        public partial class tblUserRoleRow : tblUserRoleRowBase { internal tblUserRoleRow(DataRowBuilder builder) : base(builder) { } }
        public tblCompanyDataTable tblCompany { get { return (tblCompanyDataTable)Tables["tblCompany"]; } }
        public partial class tblCompanyDataTable : tblCompanyTable<tblCompanyRow> { }
        public partial class tblCompanyRow : tblCompanyRowBase { internal tblCompanyRow(DataRowBuilder builder) : base(builder) { } }
        public tblUserCompanyDataTable tblUserCompany { get { return (tblUserCompanyDataTable)Tables["tblUserCompany"]; } }
        public partial class tblUserCompanyDataTable : tblUserCompanyTable<tblUserCompanyRow> { }
        public partial class tblUserCompanyRow : tblUserCompanyRowBase { internal tblUserCompanyRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class User4Edit : TypedDataSet
    {
        public User4Edit() { DataSetName = "User4Edit"; Tables.Add(new tblUserDataTable()); Tables.Add(new tblUserRoleDataTable()); Tables.Add(new tblUserCompanyDataTable()); }
        public static User4Edit NewMerged(DataSet ds) { return Merge(new User4Edit(), ds); }
        public tblUserDataTable tblUser { get { return (tblUserDataTable)Tables["tblUser"]; } }
        public partial class tblUserDataTable : tblUserTable<tblUserRow> { }
        public partial class tblUserRow : tblUserRowBase { internal tblUserRow(DataRowBuilder builder) : base(builder) { } }
        public tblUserRoleDataTable tblUserRole { get { return (tblUserRoleDataTable)Tables["tblUserRole"]; } }
        public partial class tblUserRoleDataTable : tblUserRoleTable<tblUserRoleRow> { }
        public partial class tblUserRoleRow : tblUserRoleRowBase { internal tblUserRoleRow(DataRowBuilder builder) : base(builder) { } }
        public tblUserCompanyDataTable tblUserCompany { get { return (tblUserCompanyDataTable)Tables["tblUserCompany"]; } }
        public partial class tblUserCompanyDataTable : tblUserCompanyTable<tblUserCompanyRow> { }
        public partial class tblUserCompanyRow : tblUserCompanyRowBase { internal tblUserCompanyRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class UserData : TypedDataSet
    {
        public UserData() { DataSetName = "UserData"; Tables.Add(new tblUserDataTable()); }
        public static UserData NewMerged(DataSet ds) { return Merge(new UserData(), ds); }
        public tblUserDataTable tblUser { get { return (tblUserDataTable)Tables["tblUser"]; } }
        public partial class tblUserDataTable : tblUserTable<tblUserRow> { }
        public partial class tblUserRow : tblUserRowBase { internal tblUserRow(DataRowBuilder builder) : base(builder) { } }
    }
}

namespace Sage.MMSAdmin.DBSchema.Roles
{
    using Sage.MMSAdmin.DBSchema.Tables;
    public partial class RoleList : TypedDataSet
    {
        public RoleList() { DataSetName = "RoleList"; Tables.Add(new tblRoleDataTable()); }
        public static RoleList NewMerged(DataSet ds) { return Merge(new RoleList(), ds); }
        public tblRoleDataTable tblRole { get { return (tblRoleDataTable)Tables["tblRole"]; } }
        public partial class tblRoleDataTable : tblRoleTable<tblRoleRow> { }
        public partial class tblRoleRow : tblRoleRowBase { internal tblRoleRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class RoleForEdit : TypedDataSet
    {
        public RoleForEdit() { DataSetName = "RoleForEdit"; Tables.Add(new tblRoleDataTable()); Tables.Add(new tblUserDataTable()); Tables.Add(new tblUserRoleDataTable()); Tables.Add(new tblFeatureDataTable()); Tables.Add(new tblRoleFeatureDataTable()); }
        public static RoleForEdit NewMerged(DataSet ds) { return Merge(new RoleForEdit(), ds); }
        public tblRoleDataTable tblRole { get { return (tblRoleDataTable)Tables["tblRole"]; } }
        public partial class tblRoleDataTable : tblRoleTable<tblRoleRow> { }
        public partial class tblRoleRow : tblRoleRowBase { internal tblRoleRow(DataRowBuilder builder) : base(builder) { } }
        public tblUserDataTable tblUser { get { return (tblUserDataTable)Tables["tblUser"]; } }
        public partial class tblUserDataTable : tblUserTable<tblUserRow> { }
        public partial class tblUserRow : tblUserRowBase { internal tblUserRow(DataRowBuilder builder) : base(builder) { } }
        public tblUserRoleDataTable tblUserRole { get { return (tblUserRoleDataTable)Tables["tblUserRole"]; } }
        public partial class tblUserRoleDataTable : tblUserRoleTable<tblUserRoleRow> { }
        public partial class tblUserRoleRow : tblUserRoleRowBase { internal tblUserRoleRow(DataRowBuilder builder) : base(builder) { } }
        public tblFeatureDataTable tblFeature { get { return (tblFeatureDataTable)Tables["tblFeature"]; } }
        public partial class tblFeatureDataTable : tblFeatureTable<tblFeatureRow> { }
        public partial class tblFeatureRow : tblFeatureRowBase { internal tblFeatureRow(DataRowBuilder builder) : base(builder) { } }
        public tblRoleFeatureDataTable tblRoleFeature { get { return (tblRoleFeatureDataTable)Tables["tblRoleFeature"]; } }
        public partial class tblRoleFeatureDataTable : tblRoleFeatureTable<tblRoleFeatureRow> { }
        public partial class tblRoleFeatureRow : tblRoleFeatureRowBase { internal tblRoleFeatureRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class Role4Edit : TypedDataSet
    {
        public Role4Edit() { DataSetName = "Role4Edit"; Tables.Add(new tblRoleDataTable()); Tables.Add(new tblRoleFeatureDataTable()); Tables.Add(new tblRoleFeatureGroupDataTable()); }
        public static Role4Edit NewMerged(DataSet ds) { return Merge(new Role4Edit(), ds); }
        public tblRoleDataTable tblRole { get { return (tblRoleDataTable)Tables["tblRole"]; } }
        public partial class tblRoleDataTable : tblRoleTable<tblRoleRow> { }
        public partial class tblRoleRow : tblRoleRowBase { internal tblRoleRow(DataRowBuilder builder) : base(builder) { } }
        public tblRoleFeatureDataTable tblRoleFeature { get { return (tblRoleFeatureDataTable)Tables["tblRoleFeature"]; } }
        public partial class tblRoleFeatureDataTable : tblRoleFeatureTable<tblRoleFeatureRow> { }
        public partial class tblRoleFeatureRow : tblRoleFeatureRowBase { internal tblRoleFeatureRow(DataRowBuilder builder) : base(builder) { } }
        public tblRoleFeatureGroupDataTable tblRoleFeatureGroup { get { return (tblRoleFeatureGroupDataTable)Tables["tblRoleFeatureGroup"]; } }
        public partial class tblRoleFeatureGroupDataTable : tblRoleFeatureGroupTable<tblRoleFeatureGroupRow> { }
        public partial class tblRoleFeatureGroupRow : tblRoleFeatureGroupRowBase { internal tblRoleFeatureGroupRow(DataRowBuilder builder) : base(builder) { } }
    }
}

namespace Sage.MMSAdmin.DBSchema.Others
{
    using Sage.MMSAdmin.DBSchema.Tables;
    public partial class FeatureList : TypedDataSet
    {
        public FeatureList() { DataSetName = "FeatureList"; Tables.Add(new tblFeatureDataTable()); }
        public static FeatureList NewMerged(DataSet ds) { return Merge(new FeatureList(), ds); }
        public tblFeatureDataTable tblFeature { get { return (tblFeatureDataTable)Tables["tblFeature"]; } }
        public partial class tblFeatureDataTable : tblFeatureTable<tblFeatureRow> { }
        public partial class tblFeatureRow : tblFeatureRowBase { internal tblFeatureRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class FeatureGroupList : TypedDataSet
    {
        public FeatureGroupList() { DataSetName = "FeatureGroupList"; Tables.Add(new tblFeatureGroupDataTable()); }
        public static FeatureGroupList NewMerged(DataSet ds) { return Merge(new FeatureGroupList(), ds); }
        public tblFeatureGroupDataTable tblFeatureGroup { get { return (tblFeatureGroupDataTable)Tables["tblFeatureGroup"]; } }
        public partial class tblFeatureGroupDataTable : tblFeatureGroupTable<tblFeatureGroupRow> { }
        public partial class tblFeatureGroupRow : tblFeatureGroupRowBase { internal tblFeatureGroupRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class FeatureTreeData : TypedDataSet
    {
        public FeatureTreeData() { DataSetName = "FeatureTreeData"; Tables.Add(new tblFeatureGroupDataTable()); Tables.Add(new tblFeatureDataTable()); Tables.Add(new tblFeatureTargetDataTable()); }
        public static FeatureTreeData NewMerged(DataSet ds) { return Merge(new FeatureTreeData(), ds); }
        public tblFeatureGroupDataTable tblFeatureGroup { get { return (tblFeatureGroupDataTable)Tables["tblFeatureGroup"]; } }
        public partial class tblFeatureGroupDataTable : tblFeatureGroupTable<tblFeatureGroupRow> { }
        public partial class tblFeatureGroupRow : tblFeatureGroupRowBase { internal tblFeatureGroupRow(DataRowBuilder builder) : base(builder) { } }
        public tblFeatureDataTable tblFeature { get { return (tblFeatureDataTable)Tables["tblFeature"]; } }
        public partial class tblFeatureDataTable : tblFeatureTable<tblFeatureRow> { }
        public partial class tblFeatureRow : tblFeatureRowBase { internal tblFeatureRow(DataRowBuilder builder) : base(builder) { } }
        public tblFeatureTargetDataTable tblFeatureTarget { get { return (tblFeatureTargetDataTable)Tables["tblFeatureTarget"]; } }
        public partial class tblFeatureTargetDataTable : tblFeatureTargetTable<tblFeatureTargetRow> { }
        public partial class tblFeatureTargetRow : tblFeatureTargetRowBase { internal tblFeatureTargetRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class TargetList : TypedDataSet
    {
        public TargetList() { DataSetName = "TargetList"; Tables.Add(new tblFeatureTargetDataTable()); }
        public static TargetList NewMerged(DataSet ds) { return Merge(new TargetList(), ds); }
        public tblFeatureTargetDataTable tblFeatureTarget { get { return (tblFeatureTargetDataTable)Tables["tblFeatureTarget"]; } }
        public partial class tblFeatureTargetDataTable : tblFeatureTargetTable<tblFeatureTargetRow> { }
        public partial class tblFeatureTargetRow : tblFeatureTargetRowBase { internal tblFeatureTargetRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class CutAndPasteTargets : TypedDataSet
    {
        public CutAndPasteTargets() { DataSetName = "CutAndPasteTargets"; Tables.Add(new tblFeatureTargetDataTable()); }
        public static CutAndPasteTargets NewMerged(DataSet ds) { return Merge(new CutAndPasteTargets(), ds); }
        public tblFeatureTargetDataTable tblFeatureTarget { get { return (tblFeatureTargetDataTable)Tables["tblFeatureTarget"]; } }
        public partial class tblFeatureTargetDataTable : tblFeatureTargetTable<tblFeatureTargetRow> { }
        public partial class tblFeatureTargetRow : tblFeatureTargetRowBase { internal tblFeatureTargetRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class ParametersList : TypedDataSet
    {
        public ParametersList() { DataSetName = "ParametersList"; Tables.Add(new tblParametersDataTable()); }
        public static ParametersList NewMerged(DataSet ds) { return Merge(new ParametersList(), ds); }
        public tblParametersDataTable tblParameters { get { return (tblParametersDataTable)Tables["tblParameters"]; } }
        public partial class tblParametersDataTable : tblParametersTable<tblParametersRow> { }
        public partial class tblParametersRow : tblParametersRowBase { internal tblParametersRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class Company : TypedDataSet
    {
        public Company() { DataSetName = "Company"; Tables.Add(new tblCompanyDataTable()); }
        public static Company NewMerged(DataSet ds) { return Merge(new Company(), ds); }
        public tblCompanyDataTable tblCompany { get { return (tblCompanyDataTable)Tables["tblCompany"]; } }
        public partial class tblCompanyDataTable : tblCompanyTable<tblCompanyRow> { }
        public partial class tblCompanyRow : tblCompanyRowBase { internal tblCompanyRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class CompanyForEdit : TypedDataSet
    {
        public CompanyForEdit() { DataSetName = "CompanyForEdit"; Tables.Add(new tblCompanyDataTable()); Tables.Add(new tblUserDataTable()); Tables.Add(new tblUserCompanyDataTable()); }
        public static CompanyForEdit NewMerged(DataSet ds) { return Merge(new CompanyForEdit(), ds); }
        public tblCompanyDataTable tblCompany { get { return (tblCompanyDataTable)Tables["tblCompany"]; } }
        public partial class tblCompanyDataTable : tblCompanyTable<tblCompanyRow> { }
        public partial class tblCompanyRow : tblCompanyRowBase { internal tblCompanyRow(DataRowBuilder builder) : base(builder) { } }
        public tblUserDataTable tblUser { get { return (tblUserDataTable)Tables["tblUser"]; } }
        public partial class tblUserDataTable : tblUserTable<tblUserRow> { }
        public partial class tblUserRow : tblUserRowBase { internal tblUserRow(DataRowBuilder builder) : base(builder) { } }
        public tblUserCompanyDataTable tblUserCompany { get { return (tblUserCompanyDataTable)Tables["tblUserCompany"]; } }
        public partial class tblUserCompanyDataTable : tblUserCompanyTable<tblUserCompanyRow> { }
        public partial class tblUserCompanyRow : tblUserCompanyRowBase { internal tblUserCompanyRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class Policy : TypedDataSet
    {
        public Policy() { DataSetName = "Policy"; Tables.Add(new tblPolicyDataTable()); }
        public static Policy NewMerged(DataSet ds) { return Merge(new Policy(), ds); }
        public tblPolicyDataTable tblPolicy { get { return (tblPolicyDataTable)Tables["tblPolicy"]; } }
        public partial class tblPolicyDataTable : tblPolicyTable<tblPolicyRow> { }
        public partial class tblPolicyRow : tblPolicyRowBase { internal tblPolicyRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class LoggedOnUserList : TypedDataSet
    {
        public LoggedOnUserList() { DataSetName = "LoggedOnUserList"; Tables.Add(new UserDataTable()); }
        public static LoggedOnUserList NewMerged(DataSet ds) { return Merge(new LoggedOnUserList(), ds); }
        public UserDataTable User { get { return (UserDataTable)Tables["User"]; } }
        public partial class UserDataTable : UserTable<UserRow> { }
        public partial class UserRow : UserRowBase { internal UserRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class AsyncTaskStatus : TypedDataSet
    {
        public AsyncTaskStatus() { DataSetName = "AsyncTaskStatus"; Tables.Add(new tblAsyncTaskDataTable()); }
        public static AsyncTaskStatus NewMerged(DataSet ds) { return Merge(new AsyncTaskStatus(), ds); }
        public tblAsyncTaskDataTable tblAsyncTask { get { return (tblAsyncTaskDataTable)Tables["tblAsyncTask"]; } }
        public partial class tblAsyncTaskDataTable : tblAsyncTaskTable<tblAsyncTaskRow> { }
        public partial class tblAsyncTaskRow : tblAsyncTaskRowBase { internal tblAsyncTaskRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class EventList : TypedDataSet
    {
        public EventList() { DataSetName = "EventList"; Tables.Add(new tblEventDataTable()); }
        public static EventList NewMerged(DataSet ds) { return Merge(new EventList(), ds); }
        public tblEventDataTable tblEvent { get { return (tblEventDataTable)Tables["tblEvent"]; } }
        public partial class tblEventDataTable : tblEventTable<tblEventRow> { }
        public partial class tblEventRow : tblEventRowBase { internal tblEventRow(DataRowBuilder builder) : base(builder) { } }
    }
}

namespace Sage.MMSAdmin.DBSchema.Payments
{
    using Sage.MMSAdmin.DBSchema.Tables;
    public partial class PaymentConfiguration : TypedDataSet
    {
        public PaymentConfiguration() { DataSetName = "PaymentConfiguration"; Tables.Add(new tblPaymentConfigurationDataTable()); Tables.Add(new tblPaymentCompanyDataTable()); }
        public static PaymentConfiguration NewMerged(DataSet ds) { return Merge(new PaymentConfiguration(), ds); }
        public tblPaymentConfigurationDataTable tblPaymentConfiguration { get { return (tblPaymentConfigurationDataTable)Tables["tblPaymentConfiguration"]; } }
        public partial class tblPaymentConfigurationDataTable : tblPaymentConfigurationTable<tblPaymentConfigurationRow> { }
        public partial class tblPaymentConfigurationRow : tblPaymentConfigurationRowBase { internal tblPaymentConfigurationRow(DataRowBuilder builder) : base(builder) { } }
        public tblPaymentCompanyDataTable tblPaymentCompany { get { return (tblPaymentCompanyDataTable)Tables["tblPaymentCompany"]; } }
        public partial class tblPaymentCompanyDataTable : tblPaymentCompanyTable<tblPaymentCompanyRow> { }
        public partial class tblPaymentCompanyRow : tblPaymentCompanyRowBase { internal tblPaymentCompanyRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class PaymentServiceAccountInfo : TypedDataSet
    {
        public PaymentServiceAccountInfo() { DataSetName = "PaymentServiceAccountInfo"; Tables.Add(new tblServiceAccountDataTable()); }
        public static PaymentServiceAccountInfo NewMerged(DataSet ds) { return Merge(new PaymentServiceAccountInfo(), ds); }
        public tblServiceAccountDataTable tblServiceAccount { get { return (tblServiceAccountDataTable)Tables["tblServiceAccount"]; } }
        public partial class tblServiceAccountDataTable : tblServiceAccountTable<tblServiceAccountRow> { }
        public partial class tblServiceAccountRow : tblServiceAccountRowBase { internal tblServiceAccountRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class PaymentCompanies : TypedDataSet
    {
        public PaymentCompanies() { DataSetName = "PaymentCompanies"; Tables.Add(new tblPaymentCompanyDataTable()); Tables.Add(new tblCompanyDataTable()); }
        public static PaymentCompanies NewMerged(DataSet ds) { return Merge(new PaymentCompanies(), ds); }
        public tblPaymentCompanyDataTable tblPaymentCompany { get { return (tblPaymentCompanyDataTable)Tables["tblPaymentCompany"]; } }
        public partial class tblPaymentCompanyDataTable : tblPaymentCompanyTable<tblPaymentCompanyRow> { }
        public partial class tblPaymentCompanyRow : tblPaymentCompanyRowBase { internal tblPaymentCompanyRow(DataRowBuilder builder) : base(builder) { } }
        public tblCompanyDataTable tblCompany { get { return (tblCompanyDataTable)Tables["tblCompany"]; } }
        public partial class tblCompanyDataTable : tblCompanyTable<tblCompanyRow> { }
        public partial class tblCompanyRow : tblCompanyRowBase { internal tblCompanyRow(DataRowBuilder builder) : base(builder) { } }
    }
}

namespace Sage.MMSAdmin.DBSchema.AddOns
{
    using Sage.MMSAdmin.DBSchema.Tables;
    public partial class AddOn : TypedDataSet
    {
        public AddOn() { DataSetName = "AddOn"; Tables.Add(new tblAddOnDataTable()); }
        public static AddOn NewMerged(DataSet ds) { return Merge(new AddOn(), ds); }
        public tblAddOnDataTable tblAddOn { get { return (tblAddOnDataTable)Tables["tblAddOn"]; } }
        public partial class tblAddOnDataTable : tblAddOnTable<tblAddOnRow> { }
        public partial class tblAddOnRow : tblAddOnRowBase { internal tblAddOnRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class AddOnFeatures : TypedDataSet
    {
        public AddOnFeatures() { DataSetName = "AddOnFeatures"; Tables.Add(new tblFeatureDataTable()); Tables.Add(new tblFeatureTargetDataTable()); }
        public static AddOnFeatures NewMerged(DataSet ds) { return Merge(new AddOnFeatures(), ds); }
        public tblFeatureDataTable tblFeature { get { return (tblFeatureDataTable)Tables["tblFeature"]; } }
        public partial class tblFeatureDataTable : tblFeatureTable<tblFeatureRow> { }
        public partial class tblFeatureRow : tblFeatureRowBase { internal tblFeatureRow(DataRowBuilder builder) : base(builder) { } }
        public tblFeatureTargetDataTable tblFeatureTarget { get { return (tblFeatureTargetDataTable)Tables["tblFeatureTarget"]; } }
        public partial class tblFeatureTargetDataTable : tblFeatureTargetTable<tblFeatureTargetRow> { }
        public partial class tblFeatureTargetRow : tblFeatureTargetRowBase { internal tblFeatureTargetRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class RequirementConflicts : TypedDataSet
    {
        public RequirementConflicts() { DataSetName = "RequirementConflicts"; Tables.Add(new RequiresDataTable()); }
        public static RequirementConflicts NewMerged(DataSet ds) { return Merge(new RequirementConflicts(), ds); }
        public RequiresDataTable Requires { get { return (RequiresDataTable)Tables["Requires"]; } }
        public partial class RequiresDataTable : RequiresTable<RequiresRow> { }
        public partial class RequiresRow : RequiresRowBase { internal RequiresRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class FileNameConflicts : TypedDataSet
    {
        public FileNameConflicts() { DataSetName = "FileNameConflicts"; Tables.Add(new ConflictsDataTable()); }
        public static FileNameConflicts NewMerged(DataSet ds) { return Merge(new FileNameConflicts(), ds); }
        public ConflictsDataTable Conflicts { get { return (ConflictsDataTable)Tables["Conflicts"]; } }
        public partial class ConflictsDataTable : ConflictsTable<ConflictsRow> { }
        public partial class ConflictsRow : ConflictsRowBase { internal ConflictsRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class FeatureConflicts : TypedDataSet
    {
        public FeatureConflicts() { DataSetName = "FeatureConflicts"; Tables.Add(new DefinesFeaturesDataTable()); Tables.Add(new RequiresFeaturesDataTable()); Tables.Add(new DefinesTargetsDataTable()); Tables.Add(new RequiresTargetsDataTable()); }
        public static FeatureConflicts NewMerged(DataSet ds) { return Merge(new FeatureConflicts(), ds); }
        public DefinesFeaturesDataTable DefinesFeatures { get { return (DefinesFeaturesDataTable)Tables["DefinesFeatures"]; } }
        public partial class DefinesFeaturesDataTable : DefinesFeaturesTable<DefinesFeaturesRow> { }
        public partial class DefinesFeaturesRow : DefinesFeaturesRowBase { internal DefinesFeaturesRow(DataRowBuilder builder) : base(builder) { } }
        public RequiresFeaturesDataTable RequiresFeatures { get { return (RequiresFeaturesDataTable)Tables["RequiresFeatures"]; } }
        public partial class RequiresFeaturesDataTable : RequiresFeaturesTable<RequiresFeaturesRow> { }
        public partial class RequiresFeaturesRow : RequiresFeaturesRowBase { internal RequiresFeaturesRow(DataRowBuilder builder) : base(builder) { } }
        public DefinesTargetsDataTable DefinesTargets { get { return (DefinesTargetsDataTable)Tables["DefinesTargets"]; } }
        public partial class DefinesTargetsDataTable : DefinesTargetsTable<DefinesTargetsRow> { }
        public partial class DefinesTargetsRow : DefinesTargetsRowBase { internal DefinesTargetsRow(DataRowBuilder builder) : base(builder) { } }
        public RequiresTargetsDataTable RequiresTargets { get { return (RequiresTargetsDataTable)Tables["RequiresTargets"]; } }
        public partial class RequiresTargetsDataTable : RequiresTargetsTable<RequiresTargetsRow> { }
        public partial class RequiresTargetsRow : RequiresTargetsRowBase { internal RequiresTargetsRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class IMConflicts : TypedDataSet
    {
        public IMConflicts() { DataSetName = "IMConflicts"; Tables.Add(new DataSourcesDataTable()); Tables.Add(new DataModelsDataTable()); }
        public static IMConflicts NewMerged(DataSet ds) { return Merge(new IMConflicts(), ds); }
        public DataSourcesDataTable DataSources { get { return (DataSourcesDataTable)Tables["DataSources"]; } }
        public partial class DataSourcesDataTable : DataSourcesTable<DataSourcesRow> { }
        public partial class DataSourcesRow : DataSourcesRowBase { internal DataSourcesRow(DataRowBuilder builder) : base(builder) { } }
        public DataModelsDataTable DataModels { get { return (DataModelsDataTable)Tables["DataModels"]; } }
        public partial class DataModelsDataTable : DataModelsTable<DataModelsRow> { }
        public partial class DataModelsRow : DataModelsRowBase { internal DataModelsRow(DataRowBuilder builder) : base(builder) { } }
    }
}

namespace Sage.MMSAdmin.DBSchema.InformationManagement
{
    using Sage.MMSAdmin.DBSchema.Tables;
    public partial class ModelList : TypedDataSet
    {
        public ModelList() { DataSetName = "ModelList"; Tables.Add(new tblModelDataTable()); }
        public static ModelList NewMerged(DataSet ds) { return Merge(new ModelList(), ds); }
        public tblModelDataTable tblModel { get { return (tblModelDataTable)Tables["tblModel"]; } }
        public partial class tblModelDataTable : tblModelTable<tblModelRow> { }
        public partial class tblModelRow : tblModelRowBase { internal tblModelRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class ModelForEdit : TypedDataSet
    {
        public ModelForEdit() { DataSetName = "ModelForEdit"; Tables.Add(new tblModelDataTable()); }
        public static ModelForEdit NewMerged(DataSet ds) { return Merge(new ModelForEdit(), ds); }
        public tblModelDataTable tblModel { get { return (tblModelDataTable)Tables["tblModel"]; } }
        public partial class tblModelDataTable : tblModelTable<tblModelRow> { }
        public partial class tblModelRow : tblModelRowBase { internal tblModelRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class DataSourceList : TypedDataSet
    {
        public DataSourceList() { DataSetName = "DataSourceList"; Tables.Add(new tblDataSourceDataTable()); }
        public static DataSourceList NewMerged(DataSet ds) { return Merge(new DataSourceList(), ds); }
        public tblDataSourceDataTable tblDataSource { get { return (tblDataSourceDataTable)Tables["tblDataSource"]; } }
        public partial class tblDataSourceDataTable : tblDataSourceTable<tblDataSourceRow> { }
        public partial class tblDataSourceRow : tblDataSourceRowBase { internal tblDataSourceRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class DataSourceForEdit : TypedDataSet
    {
        public DataSourceForEdit() { DataSetName = "DataSourceForEdit"; Tables.Add(new tblDataSourceDataTable()); Tables.Add(new tblConnectionInfoDataTable()); }
        public static DataSourceForEdit NewMerged(DataSet ds) { return Merge(new DataSourceForEdit(), ds); }
        public tblDataSourceDataTable tblDataSource { get { return (tblDataSourceDataTable)Tables["tblDataSource"]; } }
        public partial class tblDataSourceDataTable : tblDataSourceTable<tblDataSourceRow> { }
        public partial class tblDataSourceRow : tblDataSourceRowBase { internal tblDataSourceRow(DataRowBuilder builder) : base(builder) { } }
        public tblConnectionInfoDataTable tblConnectionInfo { get { return (tblConnectionInfoDataTable)Tables["tblConnectionInfo"]; } }
        public partial class tblConnectionInfoDataTable : tblConnectionInfoTable<tblConnectionInfoRow> { }
        public partial class tblConnectionInfoRow : tblConnectionInfoRowBase { internal tblConnectionInfoRow(DataRowBuilder builder) : base(builder) { } }
    }
}

namespace Sage.MMSAdmin.DBSchema.Alerts
{
    using Sage.MMSAdmin.DBSchema.Tables;
    public partial class AlertsList : TypedDataSet
    {
        public AlertsList() { DataSetName = "AlertsList"; Tables.Add(new tblAlertConfigurationDataTable()); }
        public static AlertsList NewMerged(DataSet ds) { return Merge(new AlertsList(), ds); }
        public tblAlertConfigurationDataTable tblAlertConfiguration { get { return (tblAlertConfigurationDataTable)Tables["tblAlertConfiguration"]; } }
        public partial class tblAlertConfigurationDataTable : tblAlertConfigurationTable<tblAlertConfigurationRow> { }
        public partial class tblAlertConfigurationRow : tblAlertConfigurationRowBase { internal tblAlertConfigurationRow(DataRowBuilder builder) : base(builder) { } }
    }
    public partial class AlertForEdit : TypedDataSet
    {
        public AlertForEdit() { DataSetName = "AlertForEdit"; Tables.Add(new tblAlertConfigurationDataTable()); Tables.Add(new tblAlertEmailDataTable()); Tables.Add(new tblAlertDatabaseDataTable()); }
        public static AlertForEdit NewMerged(DataSet ds) { return Merge(new AlertForEdit(), ds); }
        public tblAlertConfigurationDataTable tblAlertConfiguration { get { return (tblAlertConfigurationDataTable)Tables["tblAlertConfiguration"]; } }
        public partial class tblAlertConfigurationDataTable : tblAlertConfigurationTable<tblAlertConfigurationRow> { }
        public partial class tblAlertConfigurationRow : tblAlertConfigurationRowBase { internal tblAlertConfigurationRow(DataRowBuilder builder) : base(builder) { } }
        public tblAlertEmailDataTable tblAlertEmail { get { return (tblAlertEmailDataTable)Tables["tblAlertEmail"]; } }
        public partial class tblAlertEmailDataTable : tblAlertEmailTable<tblAlertEmailRow> { }
        public partial class tblAlertEmailRow : tblAlertEmailRowBase { internal tblAlertEmailRow(DataRowBuilder builder) : base(builder) { } }
        public tblAlertDatabaseDataTable tblAlertDatabase { get { return (tblAlertDatabaseDataTable)Tables["tblAlertDatabase"]; } }
        public partial class tblAlertDatabaseDataTable : tblAlertDatabaseTable<tblAlertDatabaseRow> { }
        public partial class tblAlertDatabaseRow : tblAlertDatabaseRowBase { internal tblAlertDatabaseRow(DataRowBuilder builder) : base(builder) { } }
    }
}

namespace Sage.MMSAdmin.DBSchema
{
    using Sage.MMSAdmin.DBSchema.Tables;
    public partial class ConfigDatabase : TypedDataSet
    {
        public ConfigDatabase() { DataSetName = "ConfigDatabase"; Tables.Add(new tblUserDataTable()); Tables.Add(new tblUserSecretDataTable()); Tables.Add(new tblLoginTicketDataTable()); Tables.Add(new tblUserRoleDataTable()); Tables.Add(new tblUserCompanyDataTable()); Tables.Add(new tblRoleDataTable()); Tables.Add(new tblRoleFeatureDataTable()); Tables.Add(new tblRoleFeatureGroupDataTable()); Tables.Add(new tblCompanyDataTable()); Tables.Add(new tblFeatureDataTable()); Tables.Add(new tblFeatureGroupDataTable()); Tables.Add(new tblFeatureGroupMemberDataTable()); Tables.Add(new tblFeatureTargetDataTable()); Tables.Add(new tblParametersDataTable()); Tables.Add(new tblPolicyDataTable()); Tables.Add(new tblAsyncTaskDataTable()); Tables.Add(new tblPaymentConfigurationDataTable()); Tables.Add(new tblPaymentCompanyDataTable()); Tables.Add(new tblServiceAccountDataTable()); Tables.Add(new tblAddOnDataTable()); Tables.Add(new tblModelDataTable()); Tables.Add(new tblDataSourceDataTable()); Tables.Add(new tblConnectionInfoDataTable()); Tables.Add(new tblAlertConfigurationDataTable()); Tables.Add(new tblAlertEmailDataTable()); Tables.Add(new tblAlertDatabaseDataTable()); Tables.Add(new tblAlertDataTable()); Tables.Add(new tblEventDataTable()); Tables.Add(new tblAuditFlagDataTable()); }
        public static ConfigDatabase NewMerged(DataSet ds) { return Merge(new ConfigDatabase(), ds); }
        public tblUserDataTable tblUser { get { return (tblUserDataTable)Tables["tblUser"]; } }
        public partial class tblUserDataTable : tblUserTable<tblUserRow> { }
        public partial class tblUserRow : tblUserRowBase { internal tblUserRow(DataRowBuilder builder) : base(builder) { } }
        public tblUserSecretDataTable tblUserSecret { get { return (tblUserSecretDataTable)Tables["tblUserSecret"]; } }
        public partial class tblUserSecretDataTable : tblUserSecretTable<tblUserSecretRow> { }
        public partial class tblUserSecretRow : tblUserSecretRowBase { internal tblUserSecretRow(DataRowBuilder builder) : base(builder) { } }
        public tblLoginTicketDataTable tblLoginTicket { get { return (tblLoginTicketDataTable)Tables["tblLoginTicket"]; } }
        public partial class tblLoginTicketDataTable : tblLoginTicketTable<tblLoginTicketRow> { }
        public partial class tblLoginTicketRow : tblLoginTicketRowBase { internal tblLoginTicketRow(DataRowBuilder builder) : base(builder) { } }
        public tblUserRoleDataTable tblUserRole { get { return (tblUserRoleDataTable)Tables["tblUserRole"]; } }
        public partial class tblUserRoleDataTable : tblUserRoleTable<tblUserRoleRow> { }
        public partial class tblUserRoleRow : tblUserRoleRowBase { internal tblUserRoleRow(DataRowBuilder builder) : base(builder) { } }
        public tblUserCompanyDataTable tblUserCompany { get { return (tblUserCompanyDataTable)Tables["tblUserCompany"]; } }
        public partial class tblUserCompanyDataTable : tblUserCompanyTable<tblUserCompanyRow> { }
        public partial class tblUserCompanyRow : tblUserCompanyRowBase { internal tblUserCompanyRow(DataRowBuilder builder) : base(builder) { } }
        public tblRoleDataTable tblRole { get { return (tblRoleDataTable)Tables["tblRole"]; } }
        public partial class tblRoleDataTable : tblRoleTable<tblRoleRow> { }
        public partial class tblRoleRow : tblRoleRowBase { internal tblRoleRow(DataRowBuilder builder) : base(builder) { } }
        public tblRoleFeatureDataTable tblRoleFeature { get { return (tblRoleFeatureDataTable)Tables["tblRoleFeature"]; } }
        public partial class tblRoleFeatureDataTable : tblRoleFeatureTable<tblRoleFeatureRow> { }
        public partial class tblRoleFeatureRow : tblRoleFeatureRowBase { internal tblRoleFeatureRow(DataRowBuilder builder) : base(builder) { } }
        public tblRoleFeatureGroupDataTable tblRoleFeatureGroup { get { return (tblRoleFeatureGroupDataTable)Tables["tblRoleFeatureGroup"]; } }
        public partial class tblRoleFeatureGroupDataTable : tblRoleFeatureGroupTable<tblRoleFeatureGroupRow> { }
        public partial class tblRoleFeatureGroupRow : tblRoleFeatureGroupRowBase { internal tblRoleFeatureGroupRow(DataRowBuilder builder) : base(builder) { } }
        public tblCompanyDataTable tblCompany { get { return (tblCompanyDataTable)Tables["tblCompany"]; } }
        public partial class tblCompanyDataTable : tblCompanyTable<tblCompanyRow> { }
        public partial class tblCompanyRow : tblCompanyRowBase { internal tblCompanyRow(DataRowBuilder builder) : base(builder) { } }
        public tblFeatureDataTable tblFeature { get { return (tblFeatureDataTable)Tables["tblFeature"]; } }
        public partial class tblFeatureDataTable : tblFeatureTable<tblFeatureRow> { }
        public partial class tblFeatureRow : tblFeatureRowBase { internal tblFeatureRow(DataRowBuilder builder) : base(builder) { } }
        public tblFeatureGroupDataTable tblFeatureGroup { get { return (tblFeatureGroupDataTable)Tables["tblFeatureGroup"]; } }
        public partial class tblFeatureGroupDataTable : tblFeatureGroupTable<tblFeatureGroupRow> { }
        public partial class tblFeatureGroupRow : tblFeatureGroupRowBase { internal tblFeatureGroupRow(DataRowBuilder builder) : base(builder) { } }
        public tblFeatureGroupMemberDataTable tblFeatureGroupMember { get { return (tblFeatureGroupMemberDataTable)Tables["tblFeatureGroupMember"]; } }
        public partial class tblFeatureGroupMemberDataTable : tblFeatureGroupMemberTable<tblFeatureGroupMemberRow> { }
        public partial class tblFeatureGroupMemberRow : tblFeatureGroupMemberRowBase { internal tblFeatureGroupMemberRow(DataRowBuilder builder) : base(builder) { } }
        public tblFeatureTargetDataTable tblFeatureTarget { get { return (tblFeatureTargetDataTable)Tables["tblFeatureTarget"]; } }
        public partial class tblFeatureTargetDataTable : tblFeatureTargetTable<tblFeatureTargetRow> { }
        public partial class tblFeatureTargetRow : tblFeatureTargetRowBase { internal tblFeatureTargetRow(DataRowBuilder builder) : base(builder) { } }
        public tblParametersDataTable tblParameters { get { return (tblParametersDataTable)Tables["tblParameters"]; } }
        public partial class tblParametersDataTable : tblParametersTable<tblParametersRow> { }
        public partial class tblParametersRow : tblParametersRowBase { internal tblParametersRow(DataRowBuilder builder) : base(builder) { } }
        public tblPolicyDataTable tblPolicy { get { return (tblPolicyDataTable)Tables["tblPolicy"]; } }
        public partial class tblPolicyDataTable : tblPolicyTable<tblPolicyRow> { }
        public partial class tblPolicyRow : tblPolicyRowBase { internal tblPolicyRow(DataRowBuilder builder) : base(builder) { } }
        public tblAsyncTaskDataTable tblAsyncTask { get { return (tblAsyncTaskDataTable)Tables["tblAsyncTask"]; } }
        public partial class tblAsyncTaskDataTable : tblAsyncTaskTable<tblAsyncTaskRow> { }
        public partial class tblAsyncTaskRow : tblAsyncTaskRowBase { internal tblAsyncTaskRow(DataRowBuilder builder) : base(builder) { } }
        public tblPaymentConfigurationDataTable tblPaymentConfiguration { get { return (tblPaymentConfigurationDataTable)Tables["tblPaymentConfiguration"]; } }
        public partial class tblPaymentConfigurationDataTable : tblPaymentConfigurationTable<tblPaymentConfigurationRow> { }
        public partial class tblPaymentConfigurationRow : tblPaymentConfigurationRowBase { internal tblPaymentConfigurationRow(DataRowBuilder builder) : base(builder) { } }
        public tblPaymentCompanyDataTable tblPaymentCompany { get { return (tblPaymentCompanyDataTable)Tables["tblPaymentCompany"]; } }
        public partial class tblPaymentCompanyDataTable : tblPaymentCompanyTable<tblPaymentCompanyRow> { }
        public partial class tblPaymentCompanyRow : tblPaymentCompanyRowBase { internal tblPaymentCompanyRow(DataRowBuilder builder) : base(builder) { } }
        public tblServiceAccountDataTable tblServiceAccount { get { return (tblServiceAccountDataTable)Tables["tblServiceAccount"]; } }
        public partial class tblServiceAccountDataTable : tblServiceAccountTable<tblServiceAccountRow> { }
        public partial class tblServiceAccountRow : tblServiceAccountRowBase { internal tblServiceAccountRow(DataRowBuilder builder) : base(builder) { } }
        public tblAddOnDataTable tblAddOn { get { return (tblAddOnDataTable)Tables["tblAddOn"]; } }
        public partial class tblAddOnDataTable : tblAddOnTable<tblAddOnRow> { }
        public partial class tblAddOnRow : tblAddOnRowBase { internal tblAddOnRow(DataRowBuilder builder) : base(builder) { } }
        public tblModelDataTable tblModel { get { return (tblModelDataTable)Tables["tblModel"]; } }
        public partial class tblModelDataTable : tblModelTable<tblModelRow> { }
        public partial class tblModelRow : tblModelRowBase { internal tblModelRow(DataRowBuilder builder) : base(builder) { } }
        public tblDataSourceDataTable tblDataSource { get { return (tblDataSourceDataTable)Tables["tblDataSource"]; } }
        public partial class tblDataSourceDataTable : tblDataSourceTable<tblDataSourceRow> { }
        public partial class tblDataSourceRow : tblDataSourceRowBase { internal tblDataSourceRow(DataRowBuilder builder) : base(builder) { } }
        public tblConnectionInfoDataTable tblConnectionInfo { get { return (tblConnectionInfoDataTable)Tables["tblConnectionInfo"]; } }
        public partial class tblConnectionInfoDataTable : tblConnectionInfoTable<tblConnectionInfoRow> { }
        public partial class tblConnectionInfoRow : tblConnectionInfoRowBase { internal tblConnectionInfoRow(DataRowBuilder builder) : base(builder) { } }
        public tblAlertConfigurationDataTable tblAlertConfiguration { get { return (tblAlertConfigurationDataTable)Tables["tblAlertConfiguration"]; } }
        public partial class tblAlertConfigurationDataTable : tblAlertConfigurationTable<tblAlertConfigurationRow> { }
        public partial class tblAlertConfigurationRow : tblAlertConfigurationRowBase { internal tblAlertConfigurationRow(DataRowBuilder builder) : base(builder) { } }
        public tblAlertEmailDataTable tblAlertEmail { get { return (tblAlertEmailDataTable)Tables["tblAlertEmail"]; } }
        public partial class tblAlertEmailDataTable : tblAlertEmailTable<tblAlertEmailRow> { }
        public partial class tblAlertEmailRow : tblAlertEmailRowBase { internal tblAlertEmailRow(DataRowBuilder builder) : base(builder) { } }
        public tblAlertDatabaseDataTable tblAlertDatabase { get { return (tblAlertDatabaseDataTable)Tables["tblAlertDatabase"]; } }
        public partial class tblAlertDatabaseDataTable : tblAlertDatabaseTable<tblAlertDatabaseRow> { }
        public partial class tblAlertDatabaseRow : tblAlertDatabaseRowBase { internal tblAlertDatabaseRow(DataRowBuilder builder) : base(builder) { } }
        public tblAlertDataTable tblAlert { get { return (tblAlertDataTable)Tables["tblAlert"]; } }
        public partial class tblAlertDataTable : tblAlertTable<tblAlertRow> { }
        public partial class tblAlertRow : tblAlertRowBase { internal tblAlertRow(DataRowBuilder builder) : base(builder) { } }
        public tblEventDataTable tblEvent { get { return (tblEventDataTable)Tables["tblEvent"]; } }
        public partial class tblEventDataTable : tblEventTable<tblEventRow> { }
        public partial class tblEventRow : tblEventRowBase { internal tblEventRow(DataRowBuilder builder) : base(builder) { } }
        public tblAuditFlagDataTable tblAuditFlag { get { return (tblAuditFlagDataTable)Tables["tblAuditFlag"]; } }
        public partial class tblAuditFlagDataTable : tblAuditFlagTable<tblAuditFlagRow> { }
        public partial class tblAuditFlagRow : tblAuditFlagRowBase { internal tblAuditFlagRow(DataRowBuilder builder) : base(builder) { } }
    }
}
