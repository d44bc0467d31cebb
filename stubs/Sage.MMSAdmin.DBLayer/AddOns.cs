// Data layer stand-in: installed add-ons (package, manifest, the features and targets they define, the
// conflicts accepted at installation), core-component packages, asynchronous tasks, and information
// management models and data sources (see Store.cs).
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.IO;
using System.Linq;
using System.Threading;
using Sage.MMSAdmin.AdminAPI;
using Sage.MMSAdmin.DBSchema;
using Sage.MMSAdmin.DBSchema.AddOns;
using Sage.MMSAdmin.DBSchema.InformationManagement;
using Sage.MMSAdmin.DBSchema.Others;
using Sage.MMSAdmin.ManifestSchema;
using Sage.MMSAdmin.Packager;

namespace Sage.MMSAdmin.DBLayer
{
    public delegate void AsyncTaskMethod(object parameters);

    /// <summary>Long jobs run on a thread; their state is a row the caller polls.</summary>
    public static class AsyncTasks
    {
        public static void StartTask(string server, Guid task, AsyncTaskMethod method, object parameters)
        {
            UpdateTaskStatus(server, AsyncTaskStatus.Create(task, AsyncTaskStatus.Running, null, null));
            var thread = new Thread(() =>
            {
                try
                {
                    method(parameters);
                }
                catch (Exception ex)
                {
                    UpdateTaskStatus(server, AsyncTaskStatus.CreateError(task, new ResultInfo(ex).Serialize()));
                }
            });
            thread.IsBackground = true;
            thread.Start();
        }

        public static void UpdateTaskStatus(string server, AsyncTaskStatus status)
        {
            lock (Store.Sync)
                foreach (AsyncTaskStatus.tblAsyncTaskRow values in status.tblAsyncTask)
                {
                    DataRow stored = Store.Db.tblAsyncTask.Rows.Find(values.TaskGuid);
                    if (stored == null)
                    {
                        stored = Store.Db.tblAsyncTask.NewRow();
                        stored["TaskGuid"] = values.TaskGuid;
                        stored["TaskStarted"] = DateTime.Now;
                        Store.Db.tblAsyncTask.Rows.Add(stored);
                    }
                    stored["TaskServer"] = (object)server ?? DBNull.Value;
                    foreach (string column in new[] { "TaskStatus", "TaskProgress", "TaskMessage", "TaskResult" })
                        stored[column] = values[column];
                    if (values.TaskStatus != AsyncTaskStatus.Running)
                        stored["TaskFinished"] = DateTime.Now;
                    Store.Db.tblAsyncTask.AcceptChanges();
                }
        }

        public static AsyncTaskStatus GetTaskInfo(string server, Guid task)
        {
            lock (Store.Sync)
                return Store.Fill(new AsyncTaskStatus(), "tblAsyncTask", r => (Guid)r["TaskGuid"] == task);
        }

        public static void DeleteTask(string server, Guid task)
        {
            lock (Store.Sync)
                Store.Delete("tblAsyncTask", r => (Guid)r["TaskGuid"] == task);
        }
    }

    public static class AddOns
    {
        /// <summary>Where the features a conflict check looks at come from.</summary>
        public enum FeatureSource
        {
            Installed = 1,
            Memory = 2,
            Required = 3,
        }

        static ConfigDatabase Db { get { return Store.Db; } }

        static AddOn Select(Func<DataRow, bool> match, bool withPackage, bool withManifest)
        {
            lock (Store.Sync)
            {
                AddOn result = Store.Fill(new AddOn(), "tblAddOn", match);
                foreach (AddOn.tblAddOnRow row in result.tblAddOn)
                {
                    if (!withPackage)
                        row.SetAddOnSDBXNull();
                    if (!withManifest)
                        row.SetAddOnManifestNull();
                    row.SetAddOnConflictsNull();
                }
                result.AcceptChanges();
                return result;
            }
        }

        public static AddOn AddOnGetList() { return Select(null, false, false); }

        public static AddOn AddOnGetList(bool withPackage, bool withConflicts, bool withManifest) { return Select(null, withPackage, withManifest); }

        public static AddOn AddOnGetList(Microsoft.Practices.EnterpriseLibrary.Data.Database db, DbTransaction tran, bool withPackage, bool withConflicts, bool withManifest)
        {
            return AddOnGetList(withPackage, withConflicts, withManifest);
        }

        public static AddOn AddOnGetByGuid(string guid, bool withPackage, bool withManifest)
        {
            return Select(r => string.Equals(Store.Str(r, "AddOnGuid"), guid, StringComparison.OrdinalIgnoreCase), withPackage, withManifest);
        }

        public static AddOn AddOnGetById(int id, bool withPackage, bool withManifest)
        {
            return Select(r => Store.Int(r, "AddOnID") == id, withPackage, withManifest);
        }

        static MemoryStream Manifest(AddOn addOn)
        {
            return addOn.tblAddOn.Count == 0 || addOn.tblAddOn[0].IsAddOnManifestNull() ? null : new MemoryStream(addOn.tblAddOn[0].AddOnManifest);
        }

        public static MemoryStream AddOnGetManifest(int id) { return Manifest(AddOnGetById(id, false, true)); }

        public static MemoryStream AddOnGetManifestByGuid(string guid) { return Manifest(AddOnGetByGuid(guid, false, true)); }

        public static bool CheckIfAddOnInstalled(Guid id) { return AddOnGetByGuid(id.ToString(), false, false).tblAddOn.Count > 0; }

        static T StoredConflicts<T>(int addOnId, T target) where T : TypedDataSet
        {
            lock (Store.Sync)
            {
                DataRow row = Store.Get(Db.tblAddOn, addOnId);
                if (!row.IsNull("AddOnConflicts"))
                    using (var reader = new StringReader((string)row["AddOnConflicts"]))
                        target.ReadXml(reader, XmlReadMode.IgnoreSchema);
                target.AcceptChanges();
                return target;
            }
        }

        public static RequirementConflicts GetRequirementConflicts(int addOnId) { return StoredConflicts(addOnId, new RequirementConflicts()); }

        public static FileNameConflicts GetFileNameConflicts(int addOnId) { return StoredConflicts(addOnId, new FileNameConflicts()); }

        public static FeatureConflicts GetFeatureConflicts(int addOnId) { return StoredConflicts(addOnId, new FeatureConflicts()); }

        static string ConflictsXml(params DataSet[] sets)
        {
            var all = new DataSet("Conflicts");
            foreach (DataSet s in sets)
                if (s != null)
                    foreach (DataTable t in s.Tables)
                        if (!all.Tables.Contains(t.TableName))
                            all.Tables.Add(t.Copy());
            using (var writer = new StringWriter())
            {
                all.WriteXml(writer);
                return writer.ToString();
            }
        }

        /// <summary>Stores the features and targets the add-on defines (by GUID: new ones are added, known ones updated).</summary>
        static void SaveFeatures(AddOnFeatures fts)
        {
            var ids = new Dictionary<int, int>();
            foreach (AddOnFeatures.tblFeatureRow f in fts.tblFeature)
            {
                ConfigDatabase.tblFeatureRow stored = Db.tblFeature.FirstOrDefault(x => string.Equals(x.FeatureGUID, f.FeatureGUID, StringComparison.OrdinalIgnoreCase));
                if (stored == null)
                    stored = (ConfigDatabase.tblFeatureRow)Store.Insert(Db.tblFeature, f);
                else
                {
                    stored.FeatureName = f.FeatureName;
                    stored.FeatureFeatureSourceID = f.FeatureFeatureSourceID;
                    Store.Stamp(stored);
                }
                ids[f.FeatureID] = stored.FeatureID;
                if (!f.IsFeatureFeatureGroupPathNull() && f.FeatureFeatureGroupPath.Length > 0)
                    Users.AddLink("tblFeatureGroupMember", "FeatureGroupMemberGroupID", GroupByPath(f.FeatureFeatureGroupPath), "FeatureGroupMemberFeatureID", stored.FeatureID);
            }
            foreach (AddOnFeatures.tblFeatureTargetRow t in fts.tblFeatureTarget)
            {
                DataRow stored = Db.tblFeatureTarget.FirstOrDefault(x => string.Equals(x.FeatureTargetGUID, t.FeatureTargetGUID, StringComparison.OrdinalIgnoreCase));
                if (stored == null)
                    stored = Store.Insert(Db.tblFeatureTarget, t);
                else
                    Store.Write(stored, t);
                int featureId;
                stored["FeatureTargetFeatureID"] = ids.TryGetValue(t.FeatureTargetFeatureID, out featureId) ? featureId : t.FeatureTargetFeatureID;
            }
        }

        /// <summary>The ID of the feature group at a path of group names joined by '\' or '/', created as needed.</summary>
        static int GroupByPath(string path)
        {
            int parent = 0;
            foreach (string name in path.Split(new[] { '\\', '/' }, StringSplitOptions.RemoveEmptyEntries))
            {
                ConfigDatabase.tblFeatureGroupRow group = Db.tblFeatureGroup.FirstOrDefault(g => g.FeatureGroupParentID == parent && g.FeatureGroupName == name);
                if (group == null)
                {
                    group = (ConfigDatabase.tblFeatureGroupRow)Store.Insert(Db.tblFeatureGroup, null);
                    group.FeatureGroupName = name;
                    group.FeatureGroupParentID = parent;
                }
                parent = group.FeatureGroupID;
            }
            return parent;
        }

        public static void AddOnAdd(AddOn addOnData, AddOnFeatures fts, RequirementConflicts reqConf, FileNameConflicts fanaConf, FeatureConflicts featConf)
        {
            lock (Store.Sync)
            {
                DataRow row = Store.Insert(Db.tblAddOn, addOnData.tblAddOn[0]);
                row["AddOnInstalled"] = DateTime.Now;
                row["AddOnConflicts"] = ConflictsXml(reqConf, fanaConf, featConf);
                SaveFeatures(fts);
            }
        }

        public static void AddOnUpdateAll(AddOn addOnData, AddOn dbAddOn, RequirementConflicts reqConf, FileNameConflicts fanaConf, AddOnFeatures fts, FeatureConflicts featConf)
        {
            lock (Store.Sync)
            {
                AddOn.tblAddOnRow values = addOnData.tblAddOn[0];
                DataRow stored = Store.Get(Db.tblAddOn, dbAddOn.tblAddOn[0].AddOnID);
                Store.Write(stored, values);
                stored["AddOnInstalled"] = DateTime.Now;
                stored["AddOnConflicts"] = ConflictsXml(reqConf, fanaConf, featConf);
                SaveFeatures(fts);
            }
        }

        /// <summary>Removes the add-on and the features it defined.</summary>
        public static void AddOnDelete(AddOn addon, List<string> featureGuids, RequirementConflicts reqConf, FileNameConflicts fanaConf, FeatureConflicts featConf)
        {
            lock (Store.Sync)
            {
                int id = addon.tblAddOn[0].AddOnID;
                Store.Get(Db.tblAddOn, id);
                foreach (string guid in featureGuids ?? new List<string>())
                    foreach (ConfigDatabase.tblFeatureRow f in Db.tblFeature.Where(x => string.Equals(x.FeatureGUID, guid, StringComparison.OrdinalIgnoreCase)).ToList())
                        Features.DeleteFeature(f.FeatureID);
                Store.Delete("tblAddOn", r => Store.Int(r, "AddOnID") == id);
            }
        }
    }

    /// <summary>A component of a core-components package in the site's bin/CoreComponents folder.</summary>
    public class CoreComponentItem
    {
        public string FileName;
        public string ComponentName;
        public string AddOnGuid;
        public string AddOnName;
        public string PackageVersion;
        public string InstalledVersion;
        public bool UpdateAvailable;
    }

    public static class CoreComponents
    {
        static string Folder { get { return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "bin", "CoreComponents"); } }

        /// <summary>Each add-on of each package, with the version installed on the site.</summary>
        public static List<CoreComponentItem> CoreComponentGetFullList()
        {
            var list = new List<CoreComponentItem>();
            if (!Directory.Exists(Folder))
                return list;
            foreach (string file in Directory.GetFiles(Folder))
                using (PackageFile package = PackageFile.Open(file))
                    foreach (string component in package.GetComponents())
                        foreach (KeyValuePair<string, Manifest> addOn in package.GetAddOnFileList(component))
                        {
                            AddOn installed = AddOns.AddOnGetByGuid(addOn.Value.Guid, false, false);
                            string installedVersion = installed.tblAddOn.Count == 0 ? null : installed.tblAddOn[0].AddOnVersion;
                            list.Add(new CoreComponentItem
                            {
                                FileName = Path.GetFileName(file),
                                ComponentName = component,
                                AddOnGuid = addOn.Value.Guid,
                                AddOnName = addOn.Value.Name,
                                PackageVersion = addOn.Value.Version,
                                InstalledVersion = installedVersion,
                                UpdateAvailable = installedVersion == null || CompareVersions(addOn.Value.Version, installedVersion) > 0,
                            });
                        }
            return list;
        }

        static int CompareVersions(string a, string b)
        {
            Version va, vb;
            if (Version.TryParse(a, out va) && Version.TryParse(b, out vb))
                return va.CompareTo(vb);
            return string.CompareOrdinal(a, b);
        }

        public static bool CoreComponentCheckForUpdates()
        {
            return CoreComponentGetFullList().Any(c => c.UpdateAvailable);
        }
    }

    public static class InformationManagement
    {
        static ConfigDatabase Db { get { return Store.Db; } }

        public static ModelList IMGetListOfModels()
        {
            lock (Store.Sync)
                return Store.Fill(new ModelList(), "tblModel", null);
        }

        public static DataSourceList IMDataSourceGetList()
        {
            lock (Store.Sync)
                return Store.Fill(new DataSourceList(), "tblDataSource", null);
        }

        public static DataSourceForEdit IMGetDataSourceForEdit(int dataSourceID)
        {
            lock (Store.Sync)
            {
                DataRow source = Store.Get(Db.tblDataSource, dataSourceID);
                int connection = Store.Int(source, "DataSourceDefaultConnectionInfoID");
                var dfe = Store.Fill(new DataSourceForEdit(), "tblDataSource", r => Store.Int(r, "DataSourceID") == dataSourceID);
                return Store.Fill(dfe, "tblConnectionInfo", r => Store.Int(r, "ConnectionInfoID") == connection);
            }
        }

        public static ModelForEdit IMGetModelForEditById(int modelID)
        {
            lock (Store.Sync)
            {
                Store.Get(Db.tblModel, modelID);
                return Store.Fill(new ModelForEdit(), "tblModel", r => Store.Int(r, "ModelID") == modelID);
            }
        }

        static int IdByName(DataTable table, string column, string name)
        {
            foreach (DataRow r in table.Rows)
                if (string.Equals(Store.Str(r, column), name, StringComparison.OrdinalIgnoreCase))
                    return Convert.ToInt32(r[table.PrimaryKey[0]]);
            return 0;
        }

        public static int IMCheckIfDataSourceNameExist(string name)
        {
            lock (Store.Sync)
                return IdByName(Db.tblDataSource, "DataSourceName", name);
        }

        public static int IMCheckIfModelNameExist(string name)
        {
            lock (Store.Sync)
                return IdByName(Db.tblModel, "ModelName", name);
        }

        public static LockingInfo IMAddModel(ModelList data)
        {
            lock (Store.Sync)
            {
                ModelList.tblModelRow values = data.tblModel[0];
                if (IMCheckIfModelNameExist(values.ModelName) > 0)
                    ResultException.Throw(ResultCode.NameAlreadyExists, new Exception(values.ModelName));
                DataRow row = Store.Insert(Db.tblModel, values);
                return new LockingInfo((int)row["ModelID"], (byte[])row["OpLock"]);
            }
        }

        public static LockingInfo IMUpdateModel(ModelList data)
        {
            lock (Store.Sync)
            {
                ModelList.tblModelRow values = data.tblModel[0];
                DataRow stored = Store.Get(Db.tblModel, values.ModelID);
                Store.CheckLock(stored, values.IsOpLockNull() ? null : values.OpLock);
                return Store.Write(stored, values);
            }
        }

        public static void IMDeleteModel(int modelID, LockingInfo info)
        {
            lock (Store.Sync)
            {
                Store.CheckLock(Store.Get(Db.tblModel, modelID), info.OpLock);
                Store.Delete("tblModel", r => Store.Int(r, "ModelID") == modelID);
            }
        }

        /// <summary>Adds the data source and its connection (the set's connection row, renumbered).</summary>
        public static LockingInfo IMAddDataSource(DataSourceForEdit data)
        {
            lock (Store.Sync)
            {
                DataSourceForEdit.tblDataSourceRow values = data.tblDataSource[0];
                if (IMCheckIfDataSourceNameExist(values.DataSourceName) > 0)
                    ResultException.Throw(ResultCode.NameAlreadyExists, new Exception(values.DataSourceName));
                DataRow source = Store.Insert(Db.tblDataSource, values);
                if (data.tblConnectionInfo.Count > 0)
                {
                    DataRow connection = Store.Db.tblConnectionInfo.NewRow();
                    connection["ConnectionInfoType"] = data.tblConnectionInfo[0]["ConnectionInfoType"];
                    connection["ConnectionInfoParameters"] = data.tblConnectionInfo[0]["ConnectionInfoParameters"];
                    connection["ConnectionInfoID"] = Store.NextId(Db.tblConnectionInfo);
                    Db.tblConnectionInfo.Rows.Add(connection);
                    source["DataSourceDefaultConnectionInfoID"] = connection["ConnectionInfoID"];
                }
                return new LockingInfo((int)source["DataSourceID"], (byte[])source["OpLock"]);
            }
        }

        public static LockingInfo IMUpdateDataSource(DataSourceForEdit data)
        {
            lock (Store.Sync)
            {
                DataSourceForEdit.tblDataSourceRow values = data.tblDataSource[0];
                DataRow stored = Store.Get(Db.tblDataSource, values.DataSourceID);
                Store.CheckLock(stored, values.IsOpLockNull() ? null : values.OpLock);
                foreach (DataSourceForEdit.tblConnectionInfoRow c in data.tblConnectionInfo)
                {
                    DataRow connection = Db.tblConnectionInfo.Rows.Find(c.ConnectionInfoID);
                    if (connection != null)
                        connection["ConnectionInfoParameters"] = c["ConnectionInfoParameters"];
                }
                return Store.Write(stored, values);
            }
        }

        public static void IMDeleteDataSource(LockingInfo info)
        {
            lock (Store.Sync)
            {
                DataRow stored = Store.Get(Db.tblDataSource, info.ID);
                Store.CheckLock(stored, info.OpLock);
                int connection = Store.Int(stored, "DataSourceDefaultConnectionInfoID");
                Store.Delete("tblConnectionInfo", r => Store.Int(r, "ConnectionInfoID") == connection);
                Store.Delete("tblDataSource", r => Store.Int(r, "DataSourceID") == info.ID);
            }
        }
    }
}
