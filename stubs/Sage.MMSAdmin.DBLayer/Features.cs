// Data layer stand-in: features, feature groups and feature targets (see Store.cs).
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Sage.MMSAdmin.AdminAPI;
using Sage.MMSAdmin.DBSchema;
using Sage.MMSAdmin.DBSchema.Others;

namespace Sage.MMSAdmin.DBLayer
{
    /// <summary>Where a feature comes from.</summary>
    public enum FeatureSourceEnum
    {
        CoreComponent = 1,
        Manual = 2,
        AddOn = 3,
    }

    public static class Features
    {
        static ConfigDatabase Db { get { return Store.Db; } }

        public static FeatureList FeatureGetList()
        {
            lock (Store.Sync)
                return Store.Fill(new FeatureList(), "tblFeature", null);
        }

        public static FeatureGroupList FeatureGetFeatureGroupForFeature(int featureID)
        {
            lock (Store.Sync)
            {
                var ids = new HashSet<int>(Members().Where(r => Store.Int(r, "FeatureGroupMemberFeatureID") == featureID).Select(r => Store.Int(r, "FeatureGroupMemberGroupID")));
                return Store.Fill(new FeatureGroupList(), "tblFeatureGroup", r => ids.Contains(Store.Int(r, "FeatureGroupID")));
            }
        }

        static IEnumerable<DataRow> Members() { return Store.Rows("tblFeatureGroupMember"); }

        /// <summary>Groups, features (with the IDs of their groups) and targets, to draw the feature tree.</summary>
        public static FeatureTreeData FeatureGetFeatureTreeData()
        {
            lock (Store.Sync)
            {
                var tree = new FeatureTreeData();
                Store.Fill(tree, "tblFeatureGroup", null);
                Store.Fill(tree, "tblFeature", null);
                Store.Fill(tree, "tblFeatureTarget", null);
                foreach (FeatureTreeData.tblFeatureRow f in tree.tblFeature)
                    f.FeatureGroupsIDs = Members().Where(r => Store.Int(r, "FeatureGroupMemberFeatureID") == f.FeatureID).Select(r => Store.Int(r, "FeatureGroupMemberGroupID")).ToArray();
                tree.AcceptChanges();
                return tree;
            }
        }

        public static FeatureGroupList FeatureGroupGetByID(int featureGroupID)
        {
            lock (Store.Sync)
                return Store.Fill(new FeatureGroupList(), "tblFeatureGroup", r => Store.Int(r, "FeatureGroupID") == featureGroupID);
        }

        public static int FeatureGroupAdd(FeatureGroupList groups, out LockingInfo info)
        {
            lock (Store.Sync)
            {
                DataRow row = Store.Insert(Db.tblFeatureGroup, groups.tblFeatureGroup[0]);
                if (row.IsNull("FeatureGroupParentID"))
                    row["FeatureGroupParentID"] = 0;
                info = new LockingInfo((int)row["FeatureGroupID"], (byte[])row["OpLock"]);
                return info.ID;
            }
        }

        static LockingInfo SetGroup(int featureGroupID, byte[] opLock, Action<DataRow> change)
        {
            lock (Store.Sync)
            {
                DataRow stored = Store.Get(Db.tblFeatureGroup, featureGroupID);
                Store.CheckLock(stored, opLock);
                change(stored);
                return Store.Stamp(stored);
            }
        }

        public static LockingInfo FeatureGroupRename(int featureGroupID, string newName, byte[] opLock)
        {
            return SetGroup(featureGroupID, opLock, g => g["FeatureGroupName"] = newName);
        }

        /// <summary>The group moves one level up, beside its parent.</summary>
        public static void FeatureGroupMoveToParent(int featureGroupID, byte[] opLock)
        {
            SetGroup(featureGroupID, opLock, g =>
            {
                int parent = Store.Int(g, "FeatureGroupParentID");
                g["FeatureGroupParentID"] = parent == 0 ? 0 : Store.Int(Store.Get(Db.tblFeatureGroup, parent), "FeatureGroupParentID");
            });
        }

        public static void FeatureGroupMoveToRoot(int featureGroupID, byte[] opLock)
        {
            SetGroup(featureGroupID, opLock, g => g["FeatureGroupParentID"] = 0);
        }

        /// <summary>The distinct launchers the targets name.</summary>
        public static List<string> FeatureLaunchersList()
        {
            lock (Store.Sync)
                return Db.tblFeatureTarget.Where(t => !t.IsFeatureTargetLauncherNull() && t.FeatureTargetLauncher.Length > 0).Select(t => t.FeatureTargetLauncher).Distinct().OrderBy(s => s).ToList();
        }

        /// <summary>The feature also appears in another group.</summary>
        public static void FeatureCopy(int featureID, int destinationFeatureGroupID)
        {
            lock (Store.Sync)
            {
                Store.Get(Db.tblFeature, featureID);
                Store.Get(Db.tblFeatureGroup, destinationFeatureGroupID);
                Users.AddLink("tblFeatureGroupMember", "FeatureGroupMemberGroupID", destinationFeatureGroupID, "FeatureGroupMemberFeatureID", featureID);
            }
        }

        public static LockingInfo FeatureMove(int featureID, int sourceFeatureGroupID, int destinationFeatureGroupID, byte[] opLock)
        {
            lock (Store.Sync)
            {
                DataRow stored = Store.Get(Db.tblFeature, featureID);
                Store.CheckLock(stored, opLock);
                Store.Get(Db.tblFeatureGroup, destinationFeatureGroupID);
                Store.Delete("tblFeatureGroupMember", r => Store.Int(r, "FeatureGroupMemberFeatureID") == featureID && Store.Int(r, "FeatureGroupMemberGroupID") == sourceFeatureGroupID);
                Users.AddLink("tblFeatureGroupMember", "FeatureGroupMemberGroupID", destinationFeatureGroupID, "FeatureGroupMemberFeatureID", featureID);
                stored["FeatureFeatureGroupID"] = destinationFeatureGroupID;
                return Store.Stamp(stored);
            }
        }

        /// <summary>The role's features become featuresIDs.</summary>
        public static void FeatureUpdateFeaturesAssignmentForRole(List<int> featuresIDs, int roleID)
        {
            lock (Store.Sync)
            {
                Store.Get(Db.tblRole, roleID);
                Store.Delete("tblRoleFeature", r => Store.Int(r, "RoleFeatureRoleID") == roleID);
                foreach (int id in featuresIDs ?? new List<int>())
                    Users.AddLink("tblRoleFeature", "RoleFeatureRoleID", roleID, "RoleFeatureFeatureID", id);
            }
        }

        public static bool IsFeatureGuidUnique(string featureGUID, int featureID)
        {
            lock (Store.Sync)
                return !Db.tblFeature.Any(f => f.FeatureID != featureID && string.Equals(f.FeatureGUID, featureGUID, StringComparison.OrdinalIgnoreCase));
        }

        public static int FeatureAdd(string featureName, string featureGUID, int groupID, FeatureSourceEnum source, out LockingInfo info)
        {
            lock (Store.Sync)
            {
                if (!IsFeatureGuidUnique(featureGUID, 0))
                    ResultException.Throw(ResultCode.NameAlreadyExists, new Exception(featureGUID));
                var row = (ConfigDatabase.tblFeatureRow)Store.Insert(Db.tblFeature, null);
                row.FeatureName = featureName;
                row.FeatureGUID = featureGUID.ToLower();
                row.FeatureFeatureSourceID = (int)source;
                row.FeatureFeatureGroupID = groupID;
                if (groupID > 0)
                    Users.AddLink("tblFeatureGroupMember", "FeatureGroupMemberGroupID", groupID, "FeatureGroupMemberFeatureID", row.FeatureID);
                info = new LockingInfo(row.FeatureID, row.OpLock);
                return row.FeatureID;
            }
        }

        public static LockingInfo FeatureUpdate(string featureGUID, string featureName, int featureID, byte[] opLock)
        {
            lock (Store.Sync)
            {
                DataRow stored = Store.Get(Db.tblFeature, featureID);
                Store.CheckLock(stored, opLock);
                if (!IsFeatureGuidUnique(featureGUID, featureID))
                    ResultException.Throw(ResultCode.NameAlreadyExists, new Exception(featureGUID));
                stored["FeatureGUID"] = featureGUID.ToLower();
                stored["FeatureName"] = featureName;
                return Store.Stamp(stored);
            }
        }

        public static void FeatureDelete(string featureGUID, int featureID, byte[] opLock)
        {
            lock (Store.Sync)
            {
                DataRow stored = Store.Get(Db.tblFeature, featureID);
                Store.CheckLock(stored, opLock);
                DeleteFeature(featureID);
            }
        }

        internal static void DeleteFeature(int featureID)
        {
            Store.Delete("tblFeatureTarget", r => Store.Int(r, "FeatureTargetFeatureID") == featureID);
            Store.Delete("tblFeatureGroupMember", r => Store.Int(r, "FeatureGroupMemberFeatureID") == featureID);
            Store.Delete("tblRoleFeature", r => Store.Int(r, "RoleFeatureFeatureID") == featureID);
            Store.Delete("tblFeature", r => Store.Int(r, "FeatureID") == featureID);
        }
    }

    public static class Targets
    {
        static ConfigDatabase Db { get { return Store.Db; } }

        public static TargetList TargetGetList()
        {
            lock (Store.Sync)
                return Store.Fill(new TargetList(), "tblFeatureTarget", null);
        }

        public static int TargetAdd(TargetList data, out LockingInfo info)
        {
            lock (Store.Sync)
            {
                TargetList.tblFeatureTargetRow values = data.tblFeatureTarget[0];
                Store.Get(Db.tblFeature, values.FeatureTargetFeatureID);
                DataRow row = Store.Insert(Db.tblFeatureTarget, values);
                if (row.IsNull("FeatureTargetGUID"))
                    row["FeatureTargetGUID"] = Guid.NewGuid().ToString();
                info = new LockingInfo((int)row["FeatureTargetID"], (byte[])row["OpLock"]);
                return info.ID;
            }
        }

        public static void TargetDelete(string targetGuid)
        {
            lock (Store.Sync)
                Store.Delete("tblFeatureTarget", r => string.Equals(Store.Str(r, "FeatureTargetGUID"), targetGuid, StringComparison.OrdinalIgnoreCase));
        }

        public static LockingInfo TargetUpdate(TargetList data)
        {
            lock (Store.Sync)
            {
                TargetList.tblFeatureTargetRow values = data.tblFeatureTarget[0];
                DataRow stored = Store.Get(Db.tblFeatureTarget, values.FeatureTargetID);
                Store.CheckLock(stored, values.IsOpLockNull() ? null : values.OpLock);
                return Store.Write(stored, values);
            }
        }

        public static TargetList TargetsByTypeActionAndLauncher(int type, string action, string launcher)
        {
            lock (Store.Sync)
                return Store.Fill(new TargetList(), "tblFeatureTarget", r => Store.Int(r, "FeatureTargetFeatureTargetType") == type
                    && string.Equals(Store.Str(r, "FeatureTargetAction"), action, StringComparison.OrdinalIgnoreCase)
                    && string.Equals(Store.Str(r, "FeatureTargetLauncher") ?? string.Empty, launcher ?? string.Empty, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>A menu item of an older menu becomes a feature target (creating the feature, its group
        /// and the target when asked) and, when asked, the named role is given the feature.</summary>
        public static void AddMigratedMenuTarget(string roleName, string menuItemName, string featureGuid, string targetGuid, string targetAction, string targetLauncher,
            int featureSourceId, int targetFeatureSourceId, int targetType, bool createFeaturesAndTargets, bool authorizeFeatureForRole, string featureGroupName)
        {
            lock (Store.Sync)
            {
                ConfigDatabase.tblFeatureRow feature = Db.tblFeature.FirstOrDefault(f => string.Equals(f.FeatureGUID, featureGuid, StringComparison.OrdinalIgnoreCase));
                if (feature == null && createFeaturesAndTargets)
                {
                    ConfigDatabase.tblFeatureGroupRow group = Db.tblFeatureGroup.FirstOrDefault(g => g.FeatureGroupName == featureGroupName);
                    int groupId = 0;
                    if (group == null && !string.IsNullOrEmpty(featureGroupName))
                    {
                        DataRow g = Store.Insert(Db.tblFeatureGroup, null);
                        g["FeatureGroupName"] = featureGroupName;
                        g["FeatureGroupParentID"] = 0;
                        groupId = (int)g["FeatureGroupID"];
                    }
                    else if (group != null)
                        groupId = group.FeatureGroupID;
                    LockingInfo info;
                    Features.FeatureAdd(menuItemName, featureGuid, groupId, (FeatureSourceEnum)featureSourceId, out info);
                    feature = (ConfigDatabase.tblFeatureRow)Db.tblFeature.Rows.Find(info.ID);
                }
                if (feature == null)
                    ResultException.Throw(ResultCode.RecordNotFound, new Exception(featureGuid));
                if (createFeaturesAndTargets && !Db.tblFeatureTarget.Any(t => string.Equals(t.FeatureTargetGUID, targetGuid, StringComparison.OrdinalIgnoreCase)))
                {
                    var t = (ConfigDatabase.tblFeatureTargetRow)Store.Insert(Db.tblFeatureTarget, null);
                    t.FeatureTargetFeatureID = feature.FeatureID;
                    t.FeatureTargetGUID = targetGuid;
                    t.FeatureTargetName = menuItemName;
                    t.FeatureTargetAction = targetAction;
                    t.FeatureTargetLauncher = targetLauncher ?? string.Empty;
                    t.FeatureTargetDescription = string.Empty;
                    t.FeatureTargetFeatureTargetType = targetType;
                    t.FeatureFeatureSourceID = targetFeatureSourceId;
                }
                if (authorizeFeatureForRole)
                    AuthoriseFeatureForNamedRole(roleName, feature.FeatureID);
            }
        }

        public static void AuthoriseFeatureForNamedRole(string roleName, int featureId)
        {
            lock (Store.Sync)
            {
                ConfigDatabase.tblRoleRow role = Db.tblRole.FirstOrDefault(r => string.Equals(r.RoleName, roleName, StringComparison.OrdinalIgnoreCase));
                if (role == null)
                    ResultException.Throw(ResultCode.RecordNotFound, new Exception(roleName));
                Store.Get(Db.tblFeature, featureId);
                Users.AddLink("tblRoleFeature", "RoleFeatureRoleID", role.RoleID, "RoleFeatureFeatureID", featureId);
            }
        }

        /// <summary>The cut or copied targets are moved to the feature; returns them as stored.</summary>
        public static TargetList PasteTargets(CutAndPasteTargets data, int featureId)
        {
            lock (Store.Sync)
            {
                Store.Get(Db.tblFeature, featureId);
                var ids = new HashSet<int>();
                foreach (CutAndPasteTargets.tblFeatureTargetRow t in data.tblFeatureTarget)
                {
                    DataRow stored = Store.Get(Db.tblFeatureTarget, t.FeatureTargetID);
                    stored["FeatureTargetFeatureID"] = featureId;
                    Store.Stamp(stored);
                    ids.Add(t.FeatureTargetID);
                }
                return Store.Fill(new TargetList(), "tblFeatureTarget", r => ids.Contains(Store.Int(r, "FeatureTargetID")));
            }
        }
    }
}
