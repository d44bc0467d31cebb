/*
 * Runs administrative database jobs and keeps database connection settings in the hosting
 * application's configuration file. The four thread methods each receive their arguments as an
 * object array, trim and validate them, and accept only the one-letter type "S". They run a create
 * or update through a maintenance object, then record success or the serialized error as an
 * asynchronous task status keyed by a GUID. The company-database jobs get their maintenance and
 * create-argument objects by reflection from a separately loaded assembly, while the
 * configuration-database jobs build theirs directly. Around a configuration-database update,
 * PushDBConnectionInfo and PopDBConnectionInfo point the stored settings at the target database
 * and then restore them, sharing the two static saved-value fields.
 */
using System;

internal static class Internals {
    /// <summary>
    /// Values saved by PushDBConnectionInfo and read by PopDBConnectionInfo and
    /// DatabaseParametersAreLive. They form one static slot shared by every thread, so a second
    /// Push before the matching Pop replaces the first saved pair.
    /// </summary>
    private static string _savedDbName = null;
    private static string _savedDbServer = null;

    /// <summary>
    /// Same fallback as the web service's copy: executable configuration first, and the web root
    /// configuration if opening it throws.
    /// </summary>
    public static System.Configuration.Configuration GetServiceAppConfiguration() {
        System.Configuration.Configuration cfg = null;
        try {
            // this token here is in the case of windows service executable .
            cfg = System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.None);
        } catch (Exception ex) {
            cfg = System.Web.Configuration.WebConfigurationManager.OpenWebConfiguration("~");
        }
        return cfg;
    }

    /// <summary>
    /// Adds each key when absent or overwrites its value, then writes the file and refreshes the
    /// appSettings section so the next ConfigurationManager.AppSettings read sees the new values
    /// instead of cached ones. Note the parameter order: server first, then database.
    /// </summary>
    public static void ConfigDBParamsSavePriv(string serverName, string dbName) {
        System.Configuration.Configuration cfg = GetServiceAppConfiguration();
        System.Configuration.KeyValueConfigurationCollection cfgSettings = cfg.AppSettings.Settings;
        if (cfgSettings["ConfigurationSQLServerName"] == null)
            cfgSettings.Add("ConfigurationSQLServerName", serverName);
        else
            cfgSettings["ConfigurationSQLServerName"].Value = serverName;

        if (cfgSettings["ConfigurationDatabaseName"] == null)
            cfgSettings.Add("ConfigurationDatabaseName", dbName);
        else
            cfgSettings["ConfigurationDatabaseName"].Value = dbName;

        SaveConfigFile(cfg);

        System.Configuration.ConfigurationManager.RefreshSection(cfg.AppSettings.SectionInformation.Name);
    }

    private static void SaveConfigFile(System.Configuration.Configuration cfg) {
        try {
            // Modified mode writes only the settings changed since the configuration was opened.
            cfg.Save(System.Configuration.ConfigurationSaveMode.Modified);
        } catch (System.Configuration.ConfigurationErrorsException e) {
            string msg = String.Empty;
            if (cfg != null)
                msg = cfg.FilePath;
            // Configuration errors are rethrown as a plain Exception naming the file path and the
            // original message, so callers lose the specific exception type.
            throw new Exception(String.Format("Error saving changes to configuration file {0} ({1})", msg, e.Message));
        }
    }

    /// <summary>
    /// Records the secured flag as Boolean.TrueString ("True"), adding the key if needed, then
    /// saves and refreshes exactly as ConfigDBParamsSavePriv does.
    /// </summary>
    public static void SecureConfiguration() {
        System.Configuration.Configuration cfg = GetServiceAppConfiguration();
        System.Configuration.KeyValueConfigurationCollection cfgSettings = cfg.AppSettings.Settings;
        if (cfgSettings["CyraliaConfigurationSecured"] == null)
            cfgSettings.Add("CyraliaConfigurationSecured", Boolean.TrueString);
        else
            cfgSettings["CyraliaConfigurationSecured"].Value = Boolean.TrueString;

        SaveConfigFile(cfg);

        System.Configuration.ConfigurationManager.RefreshSection(cfg.AppSettings.SectionInformation.Name);
    }

    /// <summary>
    /// The ref arguments act as defaults: each is overwritten only when its key exists, and any
    /// error while reading leaves the caller's value untouched.
    /// </summary>
    public static void ConfigDBParametersGetPriv(ref string DB, ref string Srv) {
        try {
            string verString = System.Configuration.ConfigurationManager.AppSettings["ConfigurationSQLServerName"];
            if (verString != null)
                Srv = verString;
        } catch {
        }
        try {
            string verString = System.Configuration.ConfigurationManager.AppSettings["ConfigurationDatabaseName"];
            if (verString != null)
                DB = verString;
        } catch {
        }
    }

    /// <summary>
    /// For every feature row, makes two further lookups and copies the group names, group IDs and
    /// role names into array columns of that row. A feature with no groups or roles gets empty
    /// arrays, not null. The filled FeatureList is returned as a DataSet.
    /// </summary>
    public static System.Data.DataSet FeatureGetList() {
        Sage.MMSAdmin.DBSchema.Others.FeatureList featureList = Sage.MMSAdmin.DBLayer.Features.FeatureGetList();
        foreach (Sage.MMSAdmin.DBSchema.Others.FeatureList.tblFeatureRow featureRow in featureList.tblFeature) {
            Sage.MMSAdmin.DBSchema.Others.FeatureGroupList groupsTable = Sage.MMSAdmin.DBLayer.Features.FeatureGetFeatureGroupForFeature(featureRow.FeatureID);
            Sage.MMSAdmin.DBSchema.Roles.Role4Edit rolesTable = Sage.MMSAdmin.DBLayer.Roles.RoleGetRoleListForFeature(featureRow.FeatureID);

            System.Collections.Generic.List<string> groupNames = new System.Collections.Generic.List<string>();
            System.Collections.Generic.List<string> roleNames = new System.Collections.Generic.List<string>();
            System.Collections.Generic.List<int> groupIDs = new System.Collections.Generic.List<int>();
            foreach (Sage.MMSAdmin.DBSchema.Others.FeatureGroupList.tblFeatureGroupRow groupRow in groupsTable.tblFeatureGroup) {
                groupNames.Add(groupRow.FeatureGroupName);
                groupIDs.Add(groupRow.FeatureGroupID);
            }

            // Names and IDs are added in the same loop, so index i in both arrays refers to the
            // same group.
            featureRow.FeatureGroups = groupNames.ToArray();
            featureRow.FeatureGroupsIDs = groupIDs.ToArray();

            foreach (Sage.MMSAdmin.DBSchema.Roles.Role4Edit.tblRoleRow roleRow in rolesTable.tblRole)
                roleNames.Add(roleRow.RoleName);

            featureRow.FeatureRoles = roleNames.ToArray();
        }
        return featureList;
    }

    /// <summary>
    /// Reads the current values from the refreshed appSettings before overwriting them, so the
    /// saved pair is what the file held just before this call; an absent key is saved as null.
    /// </summary>
    private static void PushDBConnectionInfo(string newDBName, string newDBServer) {
        _savedDbName = System.Configuration.ConfigurationManager.AppSettings["ConfigurationDatabaseName"];
        _savedDbServer = System.Configuration.ConfigurationManager.AppSettings["ConfigurationSQLServerName"];

        ConfigDBParamsSavePriv(newDBServer, newDBName);
    }

    /// <summary>
    /// Writes the saved pair back through ConfigDBParamsSavePriv and leaves the saved fields as
    /// they are.
    /// </summary>
    private static void PopDBConnectionInfo() {
        ConfigDBParamsSavePriv(_savedDbServer, _savedDbName);
    }

    /// <summary>
    /// Expects six elements: GUID, server name, database name, type, year and month, with the last
    /// two as boxed ints. The array is unpacked before the try block, so only failures after
    /// unpacking are recorded as task status.
    /// </summary>
    public static void CompanyDBCreateThread(object args) {
        object[] unwrapArray = (Object[])args;
        System.Guid guid = (System.Guid)unwrapArray[0];
        string serverName = (string)unwrapArray[1];
        string dbName = (string)unwrapArray[2];
        string dbType = (string)unwrapArray[3];

        // Year and month are used only for the create arguments built by reflection.
        int year = (int)unwrapArray[4];
        int month = (int)unwrapArray[5];

        try {
            serverName = serverName.Trim();
            dbName = dbName.Trim();
            // The type is trimmed and upper-cased, so " s " becomes "S". A value such as "sql"
            // becomes "SQL", fails the length check and is reported through the outer catch.
            dbType = dbType.Trim().ToUpper();

            if (serverName == null)
                throw new System.ArgumentNullException("ServerName");
            if (serverName.Length == 0)
                throw new System.ArgumentOutOfRangeException("ServerName");
            if (dbName == null)
                throw new System.ArgumentNullException("DBName");
            if (dbName.Length == 0)
                throw new System.ArgumentOutOfRangeException("DBName");
            if (dbType == null)
                throw new System.ArgumentNullException("DBType");
            // Exactly one character is required; the switch then accepts only "S", so any other
            // single letter reaches the default branch.
            if (dbType.Length != 1)
                throw new System.ArgumentOutOfRangeException("DBType");

            switch (dbType) {
                case "S":
                    try {
                        // The password is looked up for the same login name that is passed as the
                        // connection user.
                        string sa200pass = Sage.MMSAdmin.Licensing.SvnTools.GetPassword("MMSAdmin");
                        Sage.MMSAdmin.DBEngine.SQL.DBConnectionData connectionData = new Sage.MMSAdmin.DBEngine.SQL.DBConnectionData(serverName, dbName, "MMSAdmin", sa200pass);

                        // Both objects come from the reflectively loaded assembly; the maintenance
                        // object is rooted at the configured site path.
                        Sage.MMSAdmin.DBEngine.SQL.DatabaseCreateArgs dbCreateArgs = NewCyraliaDatabaseCreateArgs(year, month);
                        Sage.MMSAdmin.DBEngine.SQL.IDatabaseMaintenance dbMaintenance = NewSAADatabaseMaintenance(Sage.MMSAdmin.AdminAPI.ServerConfigHelper.CyraliaSite);

                        dbMaintenance.CreateDatabase(connectionData, dbCreateArgs);
                    } catch (Exception ex) {
                        Sage.MMSAdmin.AdminAPI.ResultInfo ri = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
                        // The error detail is the ResultInfo serialized to text, stored with the
                        // task's GUID.
                        Sage.MMSAdmin.DBSchema.Others.AsyncTaskStatus taskStatus = Sage.MMSAdmin.DBSchema.Others.AsyncTaskStatus.CreateError(guid, ri.Serialize());
                        Sage.MMSAdmin.DBLayer.AsyncTasks.UpdateTaskStatus(serverName, taskStatus);
                        // Returning here keeps the success status below from overwriting the error
                        // just recorded.
                        return;
                    }

                    Sage.MMSAdmin.DBSchema.Others.AsyncTaskStatus taskStatus2 = Sage.MMSAdmin.DBSchema.Others.AsyncTaskStatus.CreateSuccess(guid);
                    Sage.MMSAdmin.DBLayer.AsyncTasks.UpdateTaskStatus(serverName, taskStatus2);
                    break;
                default:
                    throw new System.ArgumentOutOfRangeException("DBType");
            }
        } catch (Exception ex) {
            // Reports validation failures and the unsupported-type default through the same status
            // call as the inner catch.
            Sage.MMSAdmin.AdminAPI.ResultInfo ri = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
            Sage.MMSAdmin.DBSchema.Others.AsyncTaskStatus taskStatus = Sage.MMSAdmin.DBSchema.Others.AsyncTaskStatus.CreateError(guid, ri.Serialize());
            Sage.MMSAdmin.DBLayer.AsyncTasks.UpdateTaskStatus(serverName, taskStatus);
        }
    }

    /// <summary>
    /// Same flow as CompanyDBCreateThread, but with a four-element array, and the success status
    /// carries a version string built from the value UpdateDatabase returns.
    /// </summary>
    public static void CompanyDBUpdateThread(object args) {
        object[] unwrapArray = (Object[])args;
        System.Guid guid = (System.Guid)unwrapArray[0];
        string serverName = (string)unwrapArray[1];
        string dbName = (string)unwrapArray[2];
        string dbType = (string)unwrapArray[3];

        try {
            serverName = serverName.Trim();
            dbName = dbName.Trim();
            dbType = dbType.Trim().ToUpper();

            if (serverName == null)
                throw new System.ArgumentNullException("ServerName");
            if (serverName.Length == 0)
                throw new System.ArgumentOutOfRangeException("ServerName");
            if (dbName == null)
                throw new System.ArgumentNullException("DBName");
            if (dbName.Length == 0)
                throw new System.ArgumentOutOfRangeException("DBName");
            if (dbType == null)
                throw new System.ArgumentNullException("DBType");
            if (dbType.Length != 1)
                throw new System.ArgumentOutOfRangeException("DBType");

            // Assigned only inside the try; every path that leaves the try without assigning it
            // returns, so it is set when the success status is built.
            string newVersion;
            switch (dbType) {
                case "S":
                    try {
                        string sa200pass = Sage.MMSAdmin.Licensing.SvnTools.GetPassword("MMSAdmin");
                        Sage.MMSAdmin.DBEngine.SQL.DBConnectionData connectionData = new Sage.MMSAdmin.DBEngine.SQL.DBConnectionData(serverName, dbName, "MMSAdmin", sa200pass);
                        Sage.MMSAdmin.DBEngine.SQL.IDatabaseMaintenance dbMaintenance = NewSAADatabaseMaintenance(Sage.MMSAdmin.AdminAPI.ServerConfigHelper.CyraliaSite);
                        newVersion = Sage.MMSAdmin.Util.ProductVersion.CreateProductVersionStringLine100Compatible(dbMaintenance.UpdateDatabase(connectionData));
                    } catch (Exception ex) {
                        Sage.MMSAdmin.AdminAPI.ResultInfo ri = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
                        Sage.MMSAdmin.DBSchema.Others.AsyncTaskStatus taskStatus = Sage.MMSAdmin.DBSchema.Others.AsyncTaskStatus.CreateError(guid, ri.Serialize());
                        Sage.MMSAdmin.DBLayer.AsyncTasks.UpdateTaskStatus(serverName, taskStatus);
                        return;
                    }

                    Sage.MMSAdmin.DBSchema.Others.AsyncTaskStatus taskStatus2 = Sage.MMSAdmin.DBSchema.Others.AsyncTaskStatus.CreateSuccess(guid, newVersion);
                    Sage.MMSAdmin.DBLayer.AsyncTasks.UpdateTaskStatus(serverName, taskStatus2);
                    break;
                default:
                    throw new System.ArgumentOutOfRangeException("DBType");
            }
        } catch (Exception ex) {
            Sage.MMSAdmin.AdminAPI.ResultInfo ri = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
            Sage.MMSAdmin.DBSchema.Others.AsyncTaskStatus taskStatus = Sage.MMSAdmin.DBSchema.Others.AsyncTaskStatus.CreateError(guid, ri.Serialize());
            Sage.MMSAdmin.DBLayer.AsyncTasks.UpdateTaskStatus(serverName, taskStatus);
        }
    }

    /// <summary>
    /// Creates the configuration database with a directly constructed ConfigDBBuilder and null
    /// create arguments, then runs its update while the stored settings point at the new database.
    /// </summary>
    public static void ConfigDBCreateThread(object args) {
        object[] unwrapArray = (Object[])args;
        System.Guid guid = (System.Guid)unwrapArray[0];
        string serverName = (string)unwrapArray[1];
        string dbName = (string)unwrapArray[2];
        string dbType = (string)unwrapArray[3];

        try {
            serverName = serverName.Trim();
            dbName = dbName.Trim();
            dbType = dbType.Trim().ToUpper();

            if (serverName == null)
                throw new System.ArgumentNullException("ServerName");
            if (serverName.Length == 0)
                throw new System.ArgumentOutOfRangeException("ServerName");
            if (dbName == null)
                throw new System.ArgumentNullException("DBName");
            if (dbName.Length == 0)
                throw new System.ArgumentOutOfRangeException("DBName");
            if (dbType == null)
                throw new System.ArgumentNullException("DBType");
            if (dbType.Length != 1)
                throw new System.ArgumentOutOfRangeException("DBType");

            switch (dbType) {
                case "S":
                    try {
                        string saapass = Sage.MMSAdmin.Licensing.SvnTools.GetPassword("MMSAdmin");
                        Sage.MMSAdmin.DBEngine.SQL.DBConnectionData connectionData = new Sage.MMSAdmin.DBEngine.SQL.DBConnectionData(serverName, dbName, "MMSAdmin", saapass);
                        Sage.MMSAdmin.DBEngine.SQL.IDatabaseMaintenance configDBMaintenance = new Sage.MMSAdmin.SAA.Database.SQL.ConfigDBBuilder();
                        configDBMaintenance.CreateDatabase(connectionData, null);

                        try {
                            // Settings are switched before UpdateDatabase and restored on both the
                            // success and the failure path; the failure path rethrows so the
                            // enclosing handler records the error.
                            PushDBConnectionInfo(dbName, serverName);
                            configDBMaintenance.UpdateDatabase(connectionData);
                            PopDBConnectionInfo();
                        } catch {
                            PopDBConnectionInfo();
                            throw;
                        }
                    } catch (Exception ex) {
                        Sage.MMSAdmin.AdminAPI.ResultInfo ri = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
                        string messageAsJson = ri.Serialize();
                        Sage.MMSAdmin.DBSchema.Others.AsyncTaskStatus taskStatus = Sage.MMSAdmin.DBSchema.Others.AsyncTaskStatus.CreateError(guid, messageAsJson);
                        Sage.MMSAdmin.DBLayer.AsyncTasks.UpdateTaskStatus(serverName, taskStatus);
                        return;
                    }

                    // Create success carries no version string, unlike the update jobs.
                    Sage.MMSAdmin.DBSchema.Others.AsyncTaskStatus taskStatus2 = Sage.MMSAdmin.DBSchema.Others.AsyncTaskStatus.CreateSuccess(guid);
                    Sage.MMSAdmin.DBLayer.AsyncTasks.UpdateTaskStatus(serverName, taskStatus2);
                    break;
                default:
                    throw new System.ArgumentOutOfRangeException("DBType");
            }
        } catch (Exception ex) {
            Sage.MMSAdmin.AdminAPI.ResultInfo ri = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
            Sage.MMSAdmin.DBSchema.Others.AsyncTaskStatus taskStatus = Sage.MMSAdmin.DBSchema.Others.AsyncTaskStatus.CreateError(guid, ri.Serialize());
            Sage.MMSAdmin.DBLayer.AsyncTasks.UpdateTaskStatus(serverName, taskStatus);
        }
    }

    /// <summary>
    /// Updates an existing configuration database between Push and Pop. If the target equals the
    /// database the settings named before the switch, it also marks the configuration as secured.
    /// </summary>
    public static void ConfigDBUpdateThread(object args) {
        object[] unwrapArray = (Object[])args;
        System.Guid guid = (System.Guid)unwrapArray[0];
        string serverName = (string)unwrapArray[1];
        string dbName = (string)unwrapArray[2];
        string dbType = (string)unwrapArray[3];

        try {
            serverName = serverName.Trim();
            dbName = dbName.Trim();
            dbType = dbType.Trim().ToUpper();

            if (serverName == null)
                throw new System.ArgumentNullException("ServerName");
            if (serverName.Length == 0)
                throw new System.ArgumentOutOfRangeException("ServerName");
            if (dbName == null)
                throw new System.ArgumentNullException("DBName");
            if (dbName.Length == 0)
                throw new System.ArgumentOutOfRangeException("DBName");
            if (dbType == null)
                throw new System.ArgumentNullException("DBType");
            if (dbType.Length != 1)
                throw new System.ArgumentOutOfRangeException("DBType");

            string newVersion;
            switch (dbType) {
                case "S":
                    try {
                        string saapass = Sage.MMSAdmin.Licensing.SvnTools.GetPassword("MMSAdmin");
                        Sage.MMSAdmin.DBEngine.SQL.DBConnectionData connectionData = new Sage.MMSAdmin.DBEngine.SQL.DBConnectionData(serverName, dbName, "MMSAdmin", saapass);
                        Sage.MMSAdmin.DBEngine.SQL.IDatabaseMaintenance configDBMaintenance = new Sage.MMSAdmin.SAA.Database.SQL.ConfigDBBuilder();

                        try {
                            PushDBConnectionInfo(dbName, serverName);
                            // The version string in the success status comes from the
                            // configuration database's own UpdateDatabase result.
                            newVersion = Sage.MMSAdmin.Util.ProductVersion.CreateProductVersionStringLine100Compatible(configDBMaintenance.UpdateDatabase(connectionData));
                            // Compared against the pair saved by PushDBConnectionInfo.
                            // SecureConfiguration runs before PopDBConnectionInfo, and Pop
                            // rewrites only the server and database keys, so the secured flag
                            // survives the restore.
                            if (DatabaseParametersAreLive(serverName, dbName)) {
                                SecureConfiguration();
                            }

                            PopDBConnectionInfo();
                        } catch {
                            PopDBConnectionInfo();
                            throw;
                        }
                    } catch (Exception ex) {
                        Sage.MMSAdmin.AdminAPI.ResultInfo ri = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
                        Sage.MMSAdmin.DBSchema.Others.AsyncTaskStatus taskStatus = Sage.MMSAdmin.DBSchema.Others.AsyncTaskStatus.CreateError(guid, ri.Serialize());
                        Sage.MMSAdmin.DBLayer.AsyncTasks.UpdateTaskStatus(serverName, taskStatus);
                        return;
                    }

                    Sage.MMSAdmin.DBSchema.Others.AsyncTaskStatus taskStatus2 = Sage.MMSAdmin.DBSchema.Others.AsyncTaskStatus.CreateSuccess(guid, newVersion);
                    Sage.MMSAdmin.DBLayer.AsyncTasks.UpdateTaskStatus(serverName, taskStatus2);
                    break;
                default:
                    throw new System.ArgumentOutOfRangeException("DBType");
            }
        } catch (Exception ex) {
            Sage.MMSAdmin.AdminAPI.ResultInfo ri = new Sage.MMSAdmin.AdminAPI.ResultInfo(ex);
            Sage.MMSAdmin.DBSchema.Others.AsyncTaskStatus taskStatus = Sage.MMSAdmin.DBSchema.Others.AsyncTaskStatus.CreateError(guid, ri.Serialize());
            Sage.MMSAdmin.DBLayer.AsyncTasks.UpdateTaskStatus(serverName, taskStatus);
        }
    }

    private static bool DatabaseParametersAreLive(string serverName, string dbName) {
        // String == is ordinal and case-sensitive: with saved "SRV" and "Cfg", a request for "srv"
        // and "Cfg" counts as not live. A key absent before the push was saved as null, which
        // never equals the trimmed, non-empty names.
        bool isLive = (_savedDbServer == serverName && _savedDbName == dbName);

        return isLive;
    }

    // Need to call external dll that can only be referenced on the server;
    public static Sage.MMSAdmin.DBEngine.SQL.DatabaseCreateArgs NewCyraliaDatabaseCreateArgs(int year, int month) {
        // Loads the assembly by name on each call, takes the first exported type assignable to
        // DatabaseCreateArgs and calls its (year, month) constructor. If none matches,
        // CreateInstance receives null and throws.
        Type[] types = GetTypesFromAccountingDBAssembly();
        System.Type t = SelectDerivedType(types, typeof(Sage.MMSAdmin.DBEngine.SQL.DatabaseCreateArgs));
        Sage.MMSAdmin.DBEngine.SQL.DatabaseCreateArgs instance = (Sage.MMSAdmin.DBEngine.SQL.DatabaseCreateArgs)Activator.CreateInstance(t, new object[] { year, month });
        return instance;
    }

    // Need to call external dll that can only be referenced on the server;
    public static Sage.MMSAdmin.DBEngine.SQL.IDatabaseMaintenance NewSAADatabaseMaintenance(string rootPath) {
        // Same lookup for IDatabaseMaintenance, constructed with the root path as its single
        // argument.
        System.Type[] types = GetTypesFromAccountingDBAssembly();
        System.Type t = SelectDerivedType(types, typeof(Sage.MMSAdmin.DBEngine.SQL.IDatabaseMaintenance));
        Sage.MMSAdmin.DBEngine.SQL.IDatabaseMaintenance instance = (Sage.MMSAdmin.DBEngine.SQL.IDatabaseMaintenance)Activator.CreateInstance(t, new object[] { rootPath });
        return instance;
    }

    /// <summary>
    /// Returns the first type in array order that baseType accepts, or null when none does. The
    /// base type itself counts as a match, and for an interface any implementing type matches.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough()]
    public static System.Type SelectDerivedType(System.Type[] types, System.Type baseType) {
        foreach (System.Type t in types)
            if (baseType.IsAssignableFrom(t))
                return t;
        return null;
    }

    /// <summary>
    /// Resolves the assembly from its simple name through the runtime's normal load rules, then
    /// returns only its public types.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough()]
    private static System.Type[] GetTypesFromAccountingDBAssembly() {
        System.Type[] types;
        System.Reflection.AssemblyName assName = new System.Reflection.AssemblyName("Sage.Accounting.Database.SQL");
        System.Reflection.Assembly classlibAssembly = System.Reflection.Assembly.Load(assName);
        types = classlibAssembly.GetExportedTypes();
        return types;
    }
}
