// Data layer stand-in: the site-access (SAA) lookups client programs make, and the add-on manager
// (AOM) lookups: which add-ons a client loads and their files (see Store.cs).
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using Sage.MMSAdmin.AdminAPI;
using Sage.MMSAdmin.DBSchema;
using Sage.MMSAdmin.ManifestSchema.Common;

namespace Sage.MMSAdmin.DBLayer.SAA
{
    public class SAAUser
    {
        public int UserID;
        public string LoginName;
        public string UserName;
        public string Email;
        public bool Disabled;
        public bool Locked;
    }

    public class SAACompany
    {
        public int CompanyID;
        public int CompanyNumber;
        public string CompanyName;
        public string DBServerName;
        public string DBName;
        public string AttachmentsUNC;
    }

    public class SAARole
    {
        public int RoleID;
        public string RoleName;
    }

    public class SAATarget
    {
        public int TargetID;
        public int FeatureID;
        public string TargetGUID;
        public string Name;
        public string Action;
        public string Launcher;
        public string Description;
        public TargetType TargetType;
    }

    public class SAAFeature
    {
        public int FeatureID;
        public string FeatureGUID;
        public string FeatureName;
        public SAATarget[] Targets;
    }

    public class SAAGroup
    {
        public int GroupID;
        public int ParentID;
        public string GroupName;
    }

    public class SAAGroupFeatureRelation
    {
        public int GroupID;
        public int FeatureID;
    }

    public class SAADataSourceInfo
    {
        public string DataSourceName;
        public string ConnectionType;
        public string ConnectionString;
        public bool UseCompanyConnectionString;
    }

    public class SAAModelInfo
    {
        public int ModelID;
        public string ModelName;
        public int ModelVersionNo;
        public string DataSourceName;
    }

    public static class SAAAPI
    {
        static ConfigDatabase Db { get { return Store.Db; } }

        static SAAUser User(ConfigDatabase.tblUserRow u)
        {
            return new SAAUser
            {
                UserID = u.UserID,
                LoginName = u.UserLoginName,
                UserName = u.IsUserNameNull() ? null : u.UserName,
                Email = u.IsUserEmailNull() ? null : u.UserEmail,
                Disabled = !u.IsDisabledNull() && u.Disabled > 0,
                Locked = !u.IsIsLockedNull() && u.IsLocked > 0,
            };
        }

        public static List<SAAUser> GetUsers()
        {
            lock (Store.Sync)
                return Db.tblUser.Select(User).ToList();
        }

        public static SAAUser GetUserById(int userId)
        {
            lock (Store.Sync)
                return User((ConfigDatabase.tblUserRow)Store.Get(Db.tblUser, userId));
        }

        static SAACompany Company(ConfigDatabase.tblCompanyRow c)
        {
            return new SAACompany
            {
                CompanyID = c.CompanyID,
                CompanyNumber = c.IsCompanyNumberNull() ? c.CompanyID : c.CompanyNumber,
                CompanyName = c.CompanyName,
                DBServerName = c.IsCompanyDBServerNameNull() ? null : c.CompanyDBServerName,
                DBName = c.IsCompanyDBNameNull() ? null : c.CompanyDBName,
                AttachmentsUNC = c.IsCompanyAttachmentsUNCNull() ? null : c.CompanyAttachmentsUNC,
            };
        }

        public static List<SAACompany> GetCompanies()
        {
            lock (Store.Sync)
                return Db.tblCompany.Select(Company).ToList();
        }

        /// <summary>The companies the user may open (all of them with all-companies access).</summary>
        public static List<SAACompany> GetCompanies(string userName)
        {
            lock (Store.Sync)
            {
                ConfigDatabase.tblUserRow user = Db.tblUser.FirstOrDefault(u => string.Equals(u.UserLoginName, userName, StringComparison.OrdinalIgnoreCase));
                if (user == null)
                    ResultException.Throw(ResultCode.RecordNotFound, new Exception(userName));
                if (!user.IsUserAccessAllCompaniesNull() && user.UserAccessAllCompanies > 0)
                    return GetCompanies();
                var ids = new HashSet<int>(Db.tblUserCompany.Where(l => l.UserCompanyUserID == user.UserID).Select(l => l.UserCompanyCompanyID));
                return Db.tblCompany.Where(c => ids.Contains(c.CompanyID)).Select(Company).ToList();
            }
        }

        static SAATarget Target(ConfigDatabase.tblFeatureTargetRow t)
        {
            return new SAATarget
            {
                TargetID = t.FeatureTargetID,
                FeatureID = t.FeatureTargetFeatureID,
                TargetGUID = t.FeatureTargetGUID,
                Name = t.FeatureTargetName,
                Action = t.IsFeatureTargetActionNull() ? null : t.FeatureTargetAction,
                Launcher = t.IsFeatureTargetLauncherNull() ? null : t.FeatureTargetLauncher,
                Description = t.IsFeatureTargetDescriptionNull() ? null : t.FeatureTargetDescription,
                TargetType = t.IsFeatureTargetFeatureTargetTypeNull() ? TargetType.Unknown : (TargetType)t.FeatureTargetFeatureTargetType,
            };
        }

        static SAAFeature Feature(ConfigDatabase.tblFeatureRow f)
        {
            return new SAAFeature
            {
                FeatureID = f.FeatureID,
                FeatureGUID = f.FeatureGUID,
                FeatureName = f.FeatureName,
                Targets = Db.tblFeatureTarget.Where(t => t.FeatureTargetFeatureID == f.FeatureID).Select(Target).ToArray(),
            };
        }

        static bool SameGuid(string a, string b) { return string.Equals(a, b, StringComparison.OrdinalIgnoreCase); }

        public static SAATarget FeatureTargetGetByGuid(string targetGuid)
        {
            lock (Store.Sync)
            {
                ConfigDatabase.tblFeatureTargetRow t = Db.tblFeatureTarget.FirstOrDefault(x => SameGuid(x.FeatureTargetGUID, targetGuid));
                return t == null ? null : Target(t);
            }
        }

        public static SAATarget[] FeatureTargetsGetByGuidList(List<string> targetGuidList)
        {
            lock (Store.Sync)
                return Db.tblFeatureTarget.Where(x => targetGuidList.Any(g => SameGuid(g, x.FeatureTargetGUID))).Select(Target).ToArray();
        }

        public static SAAFeature[] FeaturesGetByTargetGuidList(List<string> targetGuidList)
        {
            lock (Store.Sync)
            {
                var ids = new HashSet<int>(Db.tblFeatureTarget.Where(x => targetGuidList.Any(g => SameGuid(g, x.FeatureTargetGUID))).Select(x => x.FeatureTargetFeatureID));
                return Db.tblFeature.Where(f => ids.Contains(f.FeatureID)).Select(Feature).ToArray();
            }
        }

        public static SAAFeature FeatureGetByID(int featureID)
        {
            lock (Store.Sync)
                return Feature((ConfigDatabase.tblFeatureRow)Store.Get(Db.tblFeature, featureID));
        }

        static HashSet<int> RoleIds(string[] roleNames)
        {
            var names = roleNames ?? new string[0];
            return new HashSet<int>(Db.tblRole.Where(r => names.Any(n => string.Equals(n, r.RoleName, StringComparison.OrdinalIgnoreCase))).Select(r => r.RoleID));
        }

        /// <summary>The features the roles hold, directly or through a feature group.</summary>
        static HashSet<int> FeatureIdsOf(HashSet<int> roleIds)
        {
            var features = new HashSet<int>(Db.tblRoleFeature.Where(l => roleIds.Contains(l.RoleFeatureRoleID)).Select(l => l.RoleFeatureFeatureID));
            var groups = new HashSet<int>(Db.tblRoleFeatureGroup.Where(l => roleIds.Contains(l.RoleFeatureGroupRoleID)).Select(l => l.RoleFeatureGroupFeatureGroupID));
            foreach (var m in Db.tblFeatureGroupMember.Where(m => groups.Contains(m.FeatureGroupMemberGroupID)))
                features.Add(m.FeatureGroupMemberFeatureID);
            return features;
        }

        static List<SAAFeature> Grouped(Func<int, bool> include, out List<SAAGroup> groups, out List<SAAGroupFeatureRelation> relation)
        {
            List<SAAFeature> features = Db.tblFeature.Where(f => include(f.FeatureID)).Select(Feature).ToList();
            var ids = new HashSet<int>(features.Select(f => f.FeatureID));
            relation = Db.tblFeatureGroupMember.Where(m => ids.Contains(m.FeatureGroupMemberFeatureID))
                .Select(m => new SAAGroupFeatureRelation { GroupID = m.FeatureGroupMemberGroupID, FeatureID = m.FeatureGroupMemberFeatureID }).ToList();
            groups = Db.tblFeatureGroup.Select(g => new SAAGroup { GroupID = g.FeatureGroupID, ParentID = g.IsFeatureGroupParentIDNull() ? 0 : g.FeatureGroupParentID, GroupName = g.FeatureGroupName }).ToList();
            return features;
        }

        public static List<SAAFeature> GetGroupedFeaturesForRoles(string[] roleNames, out List<SAAGroup> groups, out List<SAAGroupFeatureRelation> relation)
        {
            lock (Store.Sync)
            {
                HashSet<int> allowed = FeatureIdsOf(RoleIds(roleNames));
                return Grouped(allowed.Contains, out groups, out relation);
            }
        }

        public static List<SAAFeature> GetGroupedFeaturesWithTargets(out List<SAAGroup> groups, out List<SAAGroupFeatureRelation> relation)
        {
            lock (Store.Sync)
                return Grouped(id => true, out groups, out relation);
        }

        public static List<SAATarget> GetFeatureTargetsForRoles(string[] roles)
        {
            lock (Store.Sync)
            {
                HashSet<int> allowed = FeatureIdsOf(RoleIds(roles));
                return Db.tblFeatureTarget.Where(t => allowed.Contains(t.FeatureTargetFeatureID)).Select(Target).ToList();
            }
        }

        public static List<SAARole> GetRolesForUser(int userID)
        {
            lock (Store.Sync)
            {
                var ids = new HashSet<int>(UserAccount.RoleIdsOf(userID));
                return Db.tblRole.Where(r => ids.Contains(r.RoleID)).Select(r => new SAARole { RoleID = r.RoleID, RoleName = r.RoleName }).ToList();
            }
        }

        public static bool HasUserAccessToTarget(int userId, string featureTargetGUID)
        {
            lock (Store.Sync)
            {
                ConfigDatabase.tblFeatureTargetRow t = Db.tblFeatureTarget.FirstOrDefault(x => SameGuid(x.FeatureTargetGUID, featureTargetGUID));
                return t != null && FeatureIdsOf(new HashSet<int>(UserAccount.RoleIdsOf(userId))).Contains(t.FeatureTargetFeatureID);
            }
        }

        public static SAATarget[] TargetGetListOfGivenType(TargetType targetType)
        {
            lock (Store.Sync)
                return Db.tblFeatureTarget.Where(t => !t.IsFeatureTargetFeatureTargetTypeNull() && t.FeatureTargetFeatureTargetType == (int)targetType).Select(Target).ToArray();
        }

        public static SAATarget[] TargetGetListOfGivenTypeForRoles(TargetType targetType, string[] roles)
        {
            lock (Store.Sync)
            {
                HashSet<int> allowed = FeatureIdsOf(RoleIds(roles));
                return TargetGetListOfGivenType(targetType).Where(t => allowed.Contains(t.FeatureID)).ToArray();
            }
        }

        /// <summary>The data source of the model; with the company's connection when the source uses it.</summary>
        public static SAADataSourceInfo IMGetDataSourceInformation(string modelName, int companyNumber)
        {
            lock (Store.Sync)
            {
                ConfigDatabase.tblModelRow model = Db.tblModel.FirstOrDefault(m => string.Equals(m.ModelName, modelName, StringComparison.OrdinalIgnoreCase));
                if (model == null)
                    ResultException.Throw(ResultCode.RecordNotFound, new Exception(modelName));
                var source = (ConfigDatabase.tblDataSourceRow)Store.Get(Db.tblDataSource, model.ModelDataSourceID);
                var info = new SAADataSourceInfo { DataSourceName = source.DataSourceName, UseCompanyConnectionString = source.DataSourceUseCompanyConnectionString > 0 };
                DataRow connection = Db.tblConnectionInfo.Rows.Find(source.IsDataSourceDefaultConnectionInfoIDNull() ? 0 : source.DataSourceDefaultConnectionInfoID);
                if (connection != null)
                {
                    info.ConnectionType = Store.Str(connection, "ConnectionInfoType");
                    info.ConnectionString = Store.Str(connection, "ConnectionInfoParameters");
                }
                if (info.UseCompanyConnectionString)
                {
                    ConfigDatabase.tblCompanyRow company = Db.tblCompany.FirstOrDefault(c => (c.IsCompanyNumberNull() ? c.CompanyID : c.CompanyNumber) == companyNumber);
                    if (company == null)
                        ResultException.Throw(ResultCode.RecordNotFound, new Exception("company " + companyNumber));
                    info.ConnectionType = "SQL Server";
                    info.ConnectionString = "Data Source=" + company.CompanyDBServerName + ";Initial Catalog=" + company.CompanyDBName + ";Integrated Security=True";
                }
                return info;
            }
        }

        public static List<SAAModelInfo> IMGetModels()
        {
            lock (Store.Sync)
                return Db.tblModel.Select(m =>
                {
                    DataRow source = Db.tblDataSource.Rows.Find(m.IsModelDataSourceIDNull() ? 0 : m.ModelDataSourceID);
                    return new SAAModelInfo { ModelID = m.ModelID, ModelName = m.ModelName, ModelVersionNo = m.IsModelVersionNoNull() ? 0 : m.ModelVersionNo, DataSourceName = source == null ? null : Store.Str(source, "DataSourceName") };
                }).ToList();
        }

        /// <summary>Address of the card-processing web service (site parameter).</summary>
        public static string ParametersGetCyraliaCardProccessingWebService()
        {
            return Parameters.Get(Parameters.OnlinePaymentsAddress);
        }

        /// <summary>True when the selected role is one the user holds and is the refund role of the company's payment configuration.</summary>
        public static bool PaymentsCanUserDoRefund(int userID, int companyID, string selectedRoleName)
        {
            lock (Store.Sync)
            {
                ConfigDatabase.tblRoleRow role = Db.tblRole.FirstOrDefault(r => string.Equals(r.RoleName, selectedRoleName, StringComparison.OrdinalIgnoreCase));
                if (role == null || !UserAccount.RoleIdsOf(userID).Contains(role.RoleID))
                    return false;
                DataRow link = Store.Rows("tblPaymentCompany").FirstOrDefault(r => Store.Int(r, "PaymentCompanyCompanyID") == companyID);
                if (link == null)
                    return false;
                DataRow config = Store.Get(Db.tblPaymentConfiguration, Store.Int(link, "PaymentCompanyPaymentConfigurationID"));
                return Store.Int(config, "PaymentConfigurationRefundRoleID") == role.RoleID;
            }
        }
    }
}

namespace Sage.MMSAdmin.DBLayer.AOM
{
    public class AddOnInfo
    {
        public string AddOnGuid;
        public string Name;
        public string Version;
        public bool IsCoreComponent;
        public string[] Files;
    }

    public class AddOnValidationInfo
    {
        public string AddOnGuid;
        public string Name;
        public string Reason;
    }

    public static class AOMAPI
    {
        /// <summary>The installed add-ons a client loads; those whose manifest can't be read are reported apart.</summary>
        public static List<AddOnInfo> GetAddOns(List<string> selectedRoles, out List<AddOnValidationInfo> invalidAddons)
        {
            var result = new List<AddOnInfo>();
            invalidAddons = new List<AddOnValidationInfo>();
            foreach (DBSchema.AddOns.AddOn.tblAddOnRow row in DBLayer.AddOns.AddOnGetList(false, false, true).tblAddOn)
            {
                try
                {
                    ManifestSchema.Manifest m = AddOnPackager.AddOnTools.GetManifestFromBinary(row.AddOnManifest);
                    result.Add(new AddOnInfo
                    {
                        AddOnGuid = row.AddOnGuid,
                        Name = row.AddOnTitle,
                        Version = row.AddOnVersion,
                        IsCoreComponent = m.IsCyraliaCoreComponent,
                        Files = (m.Files ?? new List<ManifestSchema.File>()).Select(f => f.Path).ToArray(),
                    });
                }
                catch (Exception ex)
                {
                    invalidAddons.Add(new AddOnValidationInfo { AddOnGuid = row.AddOnGuid, Name = row.AddOnTitle, Reason = ex.Message });
                }
            }
            return result;
        }

        /// <summary>The package of the add-on (the caller takes the file out of it).</summary>
        public static MemoryStream FileGet(string username, string fileName, string addOnGuid)
        {
            DBSchema.AddOns.AddOn addOn = DBLayer.AddOns.AddOnGetByGuid(addOnGuid, true, false);
            if (addOn.tblAddOn.Count == 0 || addOn.tblAddOn[0].IsAddOnSDBXNull())
                ResultException.Throw(ResultCode.AddonNotFound, new Exception(addOnGuid));
            return new MemoryStream(addOn.tblAddOn[0].AddOnSDBX);
        }
    }
}
