// Stand-in for the admin framework's data layer (Sage.MMSAdmin.DBLayer). The configuration database it
// fronts (SQL Server) can't be had here, so its tables are kept in one typed DataSet
// (DBSchema.ConfigDatabase), shared by the whole process: what one call writes, the next reads. When
// appSettings name the configuration database (ConfigurationSQLServerName, ConfigurationDatabaseName),
// the set is also kept in the file <server>.<database>.xml in the folder of appSetting
// ConfigurationStoreFolder (default: the site's App_Data), so it outlives a restart of the site. A
// fresh store holds what the configuration database's creation scripts insert: the administrators
// role, the "Manager" user (empty password) in it, and the default password policy.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using Sage.MMSAdmin.AdminAPI;
using Sage.MMSAdmin.Cryptography;
using Sage.MMSAdmin.DBSchema;

namespace Sage.MMSAdmin.DBLayer
{
    /// <summary>ID and optimistic-lock stamp of a record after a change.</summary>
    public class LockingInfo
    {
        public int ID;
        public byte[] OpLock;

        public LockingInfo() { }

        public LockingInfo(int id) { ID = id; }

        public LockingInfo(int id, byte[] opLock)
        {
            ID = id;
            OpLock = opLock;
        }
    }

    internal static class Store
    {
        internal static readonly object Sync = new object();
        private static ConfigDatabase _db;
        private static string _file;
        private static bool _dirty;
        private static bool _unloading;
        private static long _stamp = DateTime.UtcNow.Ticks;
        private static readonly System.Threading.Timer Flusher = new System.Threading.Timer(_ => Flush(), null, 500, 500);

        static Store()
        {
            AppDomain.CurrentDomain.DomainUnload += (s, e) =>
            {
                _unloading = true;
                Flush();
            };
            AppDomain.CurrentDomain.ProcessExit += (s, e) => Flush();
        }

        /// <summary>The file of the configured configuration database, or null when none is configured.</summary>
        static string FileOf()
        {
            string server = ServerConfigHelper.Setting("ConfigurationSQLServerName");
            string database = ServerConfigHelper.Setting("ConfigurationDatabaseName");
            if (string.IsNullOrEmpty(server) || string.IsNullOrEmpty(database))
                return null;
            string folder = ServerConfigHelper.Setting("ConfigurationStoreFolder");
            if (string.IsNullOrEmpty(folder))
                folder = System.IO.Path.Combine(ServerConfigHelper.CyraliaSite, "App_Data");
            string name = server + "." + database + ".xml";
            foreach (char c in System.IO.Path.GetInvalidFileNameChars())
                name = name.Replace(c, '_');
            return System.IO.Path.Combine(folder, name);
        }

        internal static ConfigDatabase Db
        {
            get
            {
                lock (Sync)
                {
                    string file = FileOf();
                    if (_db == null || file != _file)
                    {
                        Flush();
                        _file = file;
                        _db = CreateInitial();
                        if (file != null && System.IO.File.Exists(file))
                        {
                            foreach (DataTable t in _db.Tables)
                                t.Clear();
                            _db.ReadXml(file, XmlReadMode.IgnoreSchema);
                            _db.AcceptChanges();
                        }
                        foreach (DataTable t in _db.Tables)
                        {
                            t.RowChanged += (s, e) => Changed();
                            t.RowDeleted += (s, e) => Changed();
                            t.TableCleared += (s, e) => Changed();
                        }
                        _dirty = file != null && !System.IO.File.Exists(file);
                    }
                    return _db;
                }
            }
        }

        /// <summary>
        /// Marks the store changed. Once the domain unloads, the timer no longer runs, and the threads it aborts still
        /// write in their catch and finally blocks: the store is written at once.
        /// </summary>
        static void Changed()
        {
            _dirty = true;
            if (_unloading)
                Flush();
        }

        /// <summary>Writes the store to its file when it changed.</summary>
        internal static void Flush()
        {
            lock (Sync)
            {
                if (!_dirty || _db == null || _file == null)
                    return;
                System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(_file));
                string temp = _file + ".tmp";
                _db.WriteXml(temp, XmlWriteMode.IgnoreSchema);
                if (System.IO.File.Exists(_file))
                    System.IO.File.Delete(_file);
                System.IO.File.Move(temp, _file);
                _dirty = false;
            }
        }

        static ConfigDatabase CreateInitial()
        {
            var db = new ConfigDatabase();
            var role = db.tblRole.NewtblRoleRow();
            role.RoleID = 1;
            role.RoleName = "Administrators";
            role.RoleDescription = "System administrators";
            role.RoleIsAdministrative = 1;
            role.OpLock = NewStamp();
            db.tblRole.AddtblRoleRow(role);

            PasswordHash hash = PasswordHash.Create(string.Empty);
            var user = db.tblUser.NewtblUserRow();
            user.UserID = 1;
            user.UserLoginName = "Manager";
            user.UserName = "Manager";
            user.UserPasswordChanged = DateTime.Now;
            user.UserPasswordNeverExpires = 0;
            user.UserCanEditRoles = 1;
            user.UserCanEditWorkspaces = 1;
            user.UserAccessAllCompanies = 1;
            user.Disabled = 0;
            user.IsLocked = 0;
            user.UserFailedLogons = 0;
            user.OpLock = NewStamp();
            db.tblUser.AddtblUserRow(user);
            db.tblUserSecret.AddtblUserSecretRow(Users.Secret(db, 1, hash));

            var link = db.tblUserRole.NewtblUserRoleRow();
            link.UserRoleUserID = 1;
            link.UserRoleRoleID = 1;
            db.tblUserRole.AddtblUserRoleRow(link);

            var policy = db.tblPolicy.NewtblPolicyRow();
            policy.PolicyID = 1;
            policy.PolicyMinLength = 0;
            policy.PolicyRequireDigit = 0;
            policy.PolicyRequireMixedCase = 0;
            policy.PolicyMaxFailedLogons = 5;
            policy.PolicyExpiryDays = 0;
            policy.PolicyHistoryCount = 0;
            policy.OpLock = NewStamp();
            db.tblPolicy.AddtblPolicyRow(policy);
            db.AcceptChanges();
            return db;
        }

        internal static byte[] NewStamp()
        {
            return BitConverter.GetBytes(System.Threading.Interlocked.Increment(ref _stamp));
        }

        internal static int NextId(DataTable table)
        {
            string key = table.PrimaryKey[0].ColumnName;
            int max = 0;
            foreach (DataRow r in table.Rows)
                if (r.RowState != DataRowState.Deleted && !r.IsNull(key))
                    max = Math.Max(max, Convert.ToInt32(r[key]));
            return max + 1;
        }

        /// <summary>The stored row with this key; RecordNotFound when there is none.</summary>
        internal static DataRow Get(DataTable table, object key)
        {
            DataRow row = table.Rows.Find(key);
            if (row == null)
                ResultException.Throw(ResultCode.RecordNotFound, new Exception(table.TableName + " " + key));
            return row;
        }

        /// <summary>RecordChanged when the caller's lock stamp is not the stored one.</summary>
        internal static void CheckLock(DataRow stored, byte[] opLock)
        {
            if (opLock == null || !stored.Table.Columns.Contains("OpLock") || stored.IsNull("OpLock"))
                return;
            byte[] current = (byte[])stored["OpLock"];
            if (Convert.ToBase64String(current) != Convert.ToBase64String(opLock))
                ResultException.Throw(ResultCode.RecordChanged);
        }

        /// <summary>Copies the caller's values (columns both tables have, key and stamp aside) and stamps the row.</summary>
        internal static LockingInfo Write(DataRow stored, DataRow values)
        {
            string key = stored.Table.PrimaryKey.Length > 0 ? stored.Table.PrimaryKey[0].ColumnName : null;
            foreach (DataColumn c in stored.Table.Columns)
                if (c.ColumnName != key && c.ColumnName != "OpLock" && values.Table.Columns.Contains(c.ColumnName))
                    stored[c] = values[c.ColumnName];
            return Stamp(stored);
        }

        internal static LockingInfo Stamp(DataRow stored)
        {
            byte[] stamp = NewStamp();
            if (stored.Table.Columns.Contains("OpLock"))
                stored["OpLock"] = stamp;
            int id = stored.Table.PrimaryKey.Length > 0 && stored.Table.PrimaryKey[0].DataType == typeof(int) ? (int)stored[stored.Table.PrimaryKey[0]] : 0;
            return new LockingInfo(id, stamp);
        }

        /// <summary>Adds a new row built from the caller's values under the next free ID.</summary>
        internal static DataRow Insert(DataTable table, DataRow values)
        {
            DataRow row = table.NewRow();
            foreach (DataColumn c in table.Columns)
                if (values != null && values.Table.Columns.Contains(c.ColumnName))
                    row[c] = values[c.ColumnName];
            if (table.PrimaryKey.Length > 0 && table.PrimaryKey[0].DataType == typeof(int))
                row[table.PrimaryKey[0]] = NextId(table);
            if (table.Columns.Contains("OpLock"))
                row["OpLock"] = NewStamp();
            table.Rows.Add(row);
            return row;
        }

        /// <summary>Copies the stored rows that match into the caller's table of the same name.</summary>
        internal static T Fill<T>(T target, string tableName, Func<DataRow, bool> match) where T : DataSet
        {
            DataTable source = Db.Tables[tableName];
            DataTable dest = target.Tables[tableName];
            foreach (DataRow r in source.Rows)
                if (r.RowState != DataRowState.Deleted && (match == null || match(r)))
                    dest.ImportRow(r);
            target.AcceptChanges();
            return target;
        }

        internal static IEnumerable<DataRow> Rows(string tableName)
        {
            foreach (DataRow r in Db.Tables[tableName].Select())
                yield return r;
        }

        internal static void Delete(string tableName, Func<DataRow, bool> match)
        {
            foreach (DataRow r in Db.Tables[tableName].Select())
                if (match(r))
                    r.Delete();
            Db.Tables[tableName].AcceptChanges();
        }

        internal static int Int(DataRow r, string column)
        {
            return r.IsNull(column) ? 0 : Convert.ToInt32(r[column]);
        }

        internal static string Str(DataRow r, string column)
        {
            return r.IsNull(column) ? null : Convert.ToString(r[column]);
        }
    }

    /// <summary>The configuration database's connection (appSettings ConfigurationSQLServerName and
    /// ConfigurationDatabaseName); in this stand-in a configured database is the in-memory store.</summary>
    public static class DatabaseFactory
    {
        public static bool TestConnection()
        {
            string server = ServerConfigHelper.Setting("ConfigurationSQLServerName");
            string database = ServerConfigHelper.Setting("ConfigurationDatabaseName");
            if (string.IsNullOrEmpty(server) || string.IsNullOrEmpty(database))
                return false;
            return Store.Db != null;
        }
    }

    public static class Misc
    {
        /// <summary>Version of the configuration database schema.</summary>
        public static string ConfigDBGetVersion()
        {
            return "12.0.0";
        }
    }
}
