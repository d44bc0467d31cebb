// Data layer stand-in: alert configurations (set up by the admin service), the alerts the monitor
// publishes and the publisher processes, plugins found in the site's plugin folder, audit events and
// audit flags (see Store.cs).
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using Sage.MMSAdmin.AdminAPI;
using Sage.MMSAdmin.DBSchema;
using Sage.MMSAdmin.DBSchema.Alerts;
using Sage.MMSAdmin.DBSchema.Others;
using Sage.MMSAdmin.Extensibility;

namespace Sage.MMSAdmin.DBLayer
{
    public static class SystemAlerts
    {
        static ConfigDatabase Db { get { return Store.Db; } }

        public static AlertsList AlertGetList()
        {
            lock (Store.Sync)
                return Store.Fill(new AlertsList(), "tblAlertConfiguration", null);
        }

        public static int AlertCheckIfNameAlreadyExist(string alertName)
        {
            lock (Store.Sync)
                return Db.tblAlertConfiguration.Any(a => string.Equals(a.AlertConfigurationName, alertName, StringComparison.OrdinalIgnoreCase)) ? -1 : 0;
        }

        public static int AlertAdd(AlertsList alertList)
        {
            lock (Store.Sync)
            {
                AlertsList.tblAlertConfigurationRow values = alertList.tblAlertConfiguration[0];
                if (AlertCheckIfNameAlreadyExist(values.AlertConfigurationName) != 0)
                    ResultException.Throw(ResultCode.NameAlreadyExists, new Exception(values.AlertConfigurationName));
                DataRow row = Store.Insert(Db.tblAlertConfiguration, values);
                if (row.IsNull("AlertConfigurationEnabled"))
                    row["AlertConfigurationEnabled"] = 1;
                return (int)row["AlertConfigurationID"];
            }
        }

        /// <summary>The alert with its notification e-mails and monitored databases.</summary>
        public static AlertForEdit AlertGetAlertForEditByID(int alertID)
        {
            lock (Store.Sync)
            {
                Store.Get(Db.tblAlertConfiguration, alertID);
                var afe = new AlertForEdit();
                Store.Fill(afe, "tblAlertConfiguration", r => Store.Int(r, "AlertConfigurationID") == alertID);
                Store.Fill(afe, "tblAlertEmail", r => Store.Int(r, "AlertEmailAlertConfigurationID") == alertID);
                return Store.Fill(afe, "tblAlertDatabase", r => Store.Int(r, "AlertDatabaseAlertConfigurationID") == alertID);
            }
        }

        public static LockingInfo AlertUpdateGeneral(AlertForEdit.tblAlertConfigurationRow row)
        {
            lock (Store.Sync)
            {
                DataRow stored = Store.Get(Db.tblAlertConfiguration, row.AlertConfigurationID);
                Store.CheckLock(stored, row.IsOpLockNull() ? null : row.OpLock);
                return Store.Write(stored, row);
            }
        }

        /// <summary>The alert's e-mail addresses become those of the set.</summary>
        public static void AlertUpdateNotification(AlertForEdit afe)
        {
            lock (Store.Sync)
            {
                int id = afe.tblAlertConfiguration[0].AlertConfigurationID;
                Store.Get(Db.tblAlertConfiguration, id);
                Store.Delete("tblAlertEmail", r => Store.Int(r, "AlertEmailAlertConfigurationID") == id);
                foreach (AlertForEdit.tblAlertEmailRow e in afe.tblAlertEmail)
                    Db.tblAlertEmail.Rows.Add(id, e.AlertEmailAddress);
                Db.tblAlertEmail.AcceptChanges();
            }
        }

        /// <summary>The alert's monitored databases become those of the set.</summary>
        public static void AlertUpdateDatabaseBackupList(AlertForEdit afe)
        {
            lock (Store.Sync)
            {
                int id = afe.tblAlertConfiguration[0].AlertConfigurationID;
                Store.Get(Db.tblAlertConfiguration, id);
                Store.Delete("tblAlertDatabase", r => Store.Int(r, "AlertDatabaseAlertConfigurationID") == id);
                foreach (AlertForEdit.tblAlertDatabaseRow d in afe.tblAlertDatabase)
                    Db.tblAlertDatabase.Rows.Add(id, d.AlertDatabaseServerName, d.AlertDatabaseName);
                Db.tblAlertDatabase.AcceptChanges();
            }
        }

        public static void AlertChangeEnabledFlag(int alertID, bool isEnabled)
        {
            lock (Store.Sync)
            {
                DataRow stored = Store.Get(Db.tblAlertConfiguration, alertID);
                stored["AlertConfigurationEnabled"] = isEnabled ? 1 : 0;
                Store.Stamp(stored);
            }
        }

        public static void AlertDelete(int alertID)
        {
            lock (Store.Sync)
            {
                Store.Get(Db.tblAlertConfiguration, alertID);
                Store.Delete("tblAlertEmail", r => Store.Int(r, "AlertEmailAlertConfigurationID") == alertID);
                Store.Delete("tblAlertDatabase", r => Store.Int(r, "AlertDatabaseAlertConfigurationID") == alertID);
                Store.Delete("tblAlertConfiguration", r => Store.Int(r, "AlertConfigurationID") == alertID);
            }
        }

        /// <summary>The alert plugin's settings (XML).</summary>
        public static LockingInfo AlertUpdateProperties(int alertID, string xmlProperties, byte[] opLock)
        {
            lock (Store.Sync)
            {
                DataRow stored = Store.Get(Db.tblAlertConfiguration, alertID);
                Store.CheckLock(stored, opLock);
                stored["AlertConfigurationProperties"] = xmlProperties;
                return Store.Stamp(stored);
            }
        }
    }

    public static class Plugins
    {
        static string Folder { get { return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "bin", "Plugins"); } }

        static IEnumerable<Type> PluginTypes<T>()
        {
            if (!Directory.Exists(Folder))
                yield break;
            foreach (string file in Directory.GetFiles(Folder, "*.dll"))
            {
                Type[] types;
                try
                {
                    types = Assembly.LoadFrom(file).GetExportedTypes();
                }
                catch (Exception ex)
                {
                    Util.Logging.UnhandledException(ex);
                    continue;
                }
                foreach (Type t in types)
                    if (typeof(T).IsAssignableFrom(t) && !t.IsAbstract && t.GetConstructor(Type.EmptyTypes) != null)
                        yield return t;
            }
        }

        /// <summary>The plugins of kind T in the site's plugin folder (bin/Plugins).</summary>
        public static List<ExtensibilityPluginItem> GetPluginsList<T>() where T : ISAAPlugin
        {
            var list = new List<ExtensibilityPluginItem>();
            foreach (Type t in PluginTypes<T>())
            {
                var plugin = (T)Activator.CreateInstance(t);
                list.Add(new ExtensibilityPluginItem { FileName = Path.GetFileName(t.Assembly.Location), TypeName = t.FullName, PluginName = plugin.PluginName, PluginDescription = plugin.PluginDescription });
            }
            return list;
        }

        /// <summary>A new instance of the plugin of kind T with this name.</summary>
        public static T CreatePlugin<T>(string pluginName) where T : ISAAPlugin
        {
            foreach (Type t in PluginTypes<T>())
            {
                var plugin = (T)Activator.CreateInstance(t);
                if (plugin.PluginName == pluginName)
                    return plugin;
            }
            ResultException.Throw(ResultCode.RecordNotFound, new Exception("plugin " + pluginName));
            return default(T);
        }
    }

    namespace Alerts
    {
        /// <summary>What the alert monitor and publisher read and write.</summary>
        public static class AlertsAPI
        {
            static ConfigDatabase Db { get { return Store.Db; } }

            public static void AddAlert(PublishedAlertItem alert)
            {
                lock (Store.Sync)
                {
                    Store.Get(Db.tblAlertConfiguration, alert.AlertConfigurationID);
                    var row = (ConfigDatabase.tblAlertRow)Store.Insert(Db.tblAlert, null);
                    row.AlertAlertConfigurationID = alert.AlertConfigurationID;
                    row.AlertSubject = alert.Subject;
                    row.AlertMessage = alert.Message;
                    row.AlertCreated = alert.Created == default(DateTime) ? DateTime.Now : alert.Created;
                    row.AlertSent = 0;
                }
            }

            /// <summary>The enabled alert configurations.</summary>
            public static List<AlertConfigurationItem> GetConfigurations()
            {
                lock (Store.Sync)
                    return Db.tblAlertConfiguration.Where(a => a.AlertConfigurationEnabled > 0).Select(a => new AlertConfigurationItem
                    {
                        AlertConfigurationID = a.AlertConfigurationID,
                        Name = a.AlertConfigurationName,
                        PluginName = a.IsAlertConfigurationPluginNameNull() ? null : a.AlertConfigurationPluginName,
                        Properties = a.IsAlertConfigurationPropertiesNull() ? null : a.AlertConfigurationProperties,
                        Enabled = true,
                    }).ToList();
            }

            public static List<string> GetEmailsForAlertConfiguration(int alertConfiguration)
            {
                lock (Store.Sync)
                    return Db.tblAlertEmail.Where(e => e.AlertEmailAlertConfigurationID == alertConfiguration).Select(e => e.AlertEmailAddress).ToList();
            }

            /// <summary>Published alerts the publisher has not processed yet.</summary>
            public static List<PublishedAlertItem> GetPendingsAlerts()
            {
                lock (Store.Sync)
                    return Db.tblAlert.Where(a => a.IsAlertProcessedNull()).Select(a => new PublishedAlertItem
                    {
                        AlertID = a.AlertID,
                        AlertConfigurationID = a.AlertAlertConfigurationID,
                        Subject = a.AlertSubject,
                        Message = a.AlertMessage,
                        Created = a.AlertCreated,
                    }).ToList();
            }

            public static void AddAlertHistory(PublishedAlertHistoryItem item)
            {
                lock (Store.Sync)
                {
                    var row = (ConfigDatabase.tblAlertRow)Store.Get(Db.tblAlert, item.AlertID);
                    row.AlertProcessed = item.Processed == default(DateTime) ? DateTime.Now : item.Processed;
                    row.AlertSent = item.Sent ? 1 : 0;
                    row.AlertDetails = item.Details;
                }
            }

            public static List<MonitoredServerItem> GetMonitoredDatabases(int configurationId)
            {
                lock (Store.Sync)
                    return Db.tblAlertDatabase.Where(d => d.AlertDatabaseAlertConfigurationID == configurationId)
                        .Select(d => new MonitoredServerItem { ServerName = d.AlertDatabaseServerName, DatabaseName = d.AlertDatabaseName }).ToList();
            }
        }
    }

    public static class EventsAu
    {
        /// <summary>Audit events of the given event types.</summary>
        public static EventList EventGetList(List<int> eventTypeIds)
        {
            lock (Store.Sync)
                return Store.Fill(new EventList(), "tblEvent", r => eventTypeIds.Contains(Store.Int(r, "EventTypeID")));
        }

        public static void EventClear()
        {
            lock (Store.Sync)
                Store.Delete("tblEvent", r => true);
        }

        internal static void Record(int eventTypeId, int userId, string description)
        {
            var row = (ConfigDatabase.tblEventRow)Store.Insert(Store.Db.tblEvent, null);
            row.EventTypeID = eventTypeId;
            row.EventUserID = userId;
            row.EventDate = DateTime.Now;
            row.EventDescription = description;
        }
    }

    public static class AuditFlagsRef
    {
        static bool Set(int policyId, int auditFlagId, int userId, bool enabled)
        {
            lock (Store.Sync)
            {
                Store.Get(Store.Db.tblPolicy, policyId);
                Store.Delete("tblAuditFlag", r => Store.Int(r, "AuditFlagPolicyID") == policyId && Store.Int(r, "AuditFlagID") == auditFlagId);
                Store.Db.tblAuditFlag.Rows.Add(policyId, auditFlagId, enabled ? 1 : 0);
                Store.Db.tblAuditFlag.AcceptChanges();
                EventsAu.Record(auditFlagId, userId, "Audit flag " + auditFlagId + (enabled ? " enabled" : " disabled"));
                return true;
            }
        }

        public static bool AuditFlagsEnable(int policyId, int auditFlagId, int userId) { return Set(policyId, auditFlagId, userId, true); }

        public static bool AuditFlagsDisable(int policyId, int auditFlagId, int userId) { return Set(policyId, auditFlagId, userId, false); }
    }
}
