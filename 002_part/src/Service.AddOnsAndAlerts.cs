/*
 * Exposes add-on installation, conflict queries, async task tracking, alert management, alert
 * publisher and monitor settings, plugin download and company database checks as SOAP web methods
 * on the partial Service class. Nearly every method follows the same shape: validate the incoming
 * LogonInfoHeader with CheckLogonInfo, delegate to a library call, and on failure log the
 * exception, fill the outbound ResultInfoHeader, and return a default value such as null, 0 or -1.
 * Callers must inspect that header to tell a failure from a genuine empty result. Task GUIDs
 * supplied by the client for install, uninstall and database creation are the keys that
 * AddOnGetProgressStatus and AddOnDeleteAsyncTask use. The settings methods share
 * ParametersHolder.Current, writing keys that the matching Get methods read back after a Reload.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Web;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Security.Principal;
using System.ServiceProcess;

using Sage.MMSAdmin.ManifestSchema;
using Sage.MMSAdmin.AdminAPI;
using Sage.MMSAdmin.DBSchema;
using Sage.MMSAdmin.DBSchema.Alerts;

using Sage.MMSAdmin.Util;
using Sage.MMSAdmin.Extensibility;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography;
using Sage.MMSAdmin.DBLayer;
using Sage.MMSAdmin.DBEngine.SQL;
using Sage.MMSAdmin.DBEngine;
using Sage.MMSAdmin.AddOns;

using Sage.MMSAdmin.Licensing;

public partial class Service : System.Web.Services.WebService
{
    /// <summary>
    /// Returns the conflicts reported for removing the given add-on, as a DataSet, or null after
    /// any failure.
    /// </summary>
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet AddOnUninstallationConflicts(int addonID)
    {
        try
        {
            // If the logon check throws, control jumps to the catch blocks, the conflict query
            // never runs, and the client receives null plus a ResultInfoHeader.
            CheckLogonInfo();
            // The cast gives the null argument the Manifest parameter type, so the add-on ID alone
            // drives the conflict check.
            return AddOnConflicts.CheckConficts( addonID, (Manifest)null );
        }
        catch (ResultException ex)
        {
            // A ResultException already carries its own ResultInfo, so that object is sent back
            // as-is instead of being rebuilt from the exception.
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            // Any other exception is logged as unhandled and wrapped in a new ResultInfo, so the
            // client still gets a structured error header.
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        // Reached only after one of the catch blocks has run, because the try block returns on
        // success.
        return null;
    }

    /// <summary>
    /// Pass-through to the DBLayer file-name conflict query for an add-on, with the standard logon
    /// check and error-to-header handling.
    /// </summary>
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet GetFileNameConflicts(int AddOnId)
    {
        try
        {
            CheckLogonInfo(); 
            // The fully qualified name pins the DBLayer AddOns class, since several imported
            // Sage.MMSAdmin namespaces are in scope.
            return Sage.MMSAdmin.DBLayer.AddOns.GetFileNameConflicts( AddOnId );
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    

    /// <summary>
    /// Same wrapper as GetFileNameConflicts, but for feature conflicts of the add-on.
    /// </summary>
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet GetFeatureConflicts(int AddOnId)
    {
        try
        {
            CheckLogonInfo();
            return Sage.MMSAdmin.DBLayer.AddOns.GetFeatureConflicts( AddOnId );
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    /// <summary>
    /// Installs an add-on package sent as raw bytes, tied to a client-chosen task GUID; nothing is
    /// returned, so failures surface only through ResultInfoHeader.
    /// </summary>
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void AddOnInstall(string strTaskGuid, byte[] byAddOnFile, DataSet ds)
    {
        try
        {
            CheckLogonInfo();
            // new Guid throws for a null or malformed string, and that exception becomes a
            // ResultInfo in the general catch before any installation work starts.
            AddOnInstallation.Install(new Guid(strTaskGuid),false, byAddOnFile, ds);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
    }

    /// <summary>
    /// Uninstalls the add-on with the given ID under a client-supplied task GUID, reporting failure
    /// only through the header.
    /// </summary>
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void AddOnUninstall(string strTaskGuid, int iAddonID, DataSet ds)
    {
        try
        {
            CheckLogonInfo();
            // As with install, a bad task GUID string fails at parsing before Uninstall is called.
            AddOnInstallation.Uninstall(new Guid(strTaskGuid), iAddonID, ds);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
    }

    /// <summary>
    /// Declares only the outbound ResultInfoHeader and makes no CheckLogonInfo call, so the task
    /// status is read without a logon header.
    /// </summary>
    [WebMethod]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet AddOnGetProgressStatus(string strTaskGuid)
    {
        try
        {
            // The task row is read from the SQL server named by the ConfigurationSQLServerName
            // appSettings entry, using the parsed task GUID as key.
            return Sage.MMSAdmin.DBLayer.AsyncTasks.GetTaskInfo(System.Configuration.ConfigurationManager.AppSettings["ConfigurationSQLServerName"],new Guid(strTaskGuid));
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
            // Each catch returns null itself because the try block has no fall-through return.
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
            return null;
        }
    }

    /// <summary>
    /// Removes the async task record for the GUID from the same configured server that
    /// AddOnGetProgressStatus reads, again without a logon header.
    /// </summary>
    [WebMethod]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void AddOnDeleteAsyncTask(string guid)
    {
        try
        {
            Sage.MMSAdmin.DBLayer.AsyncTasks.DeleteTask(System.Configuration.ConfigurationManager.AppSettings["ConfigurationSQLServerName"], new Guid(guid));
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
    }

    /// <summary>
    /// Returns the alert list DataSet from SystemAlerts, or null after a failure.
    /// </summary>
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet AlertGetList()
    {
        try
        {
            CheckLogonInfo();

            return SystemAlerts.AlertGetList();
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public int AlertAdd(DataSet ds)
    {
        try
        {
            CheckLogonInfo();

            // NewMerged builds a typed AlertsList from the client's untyped DataSet before it is
            // handed to SystemAlerts.
            AlertsList alertList = AlertsList.NewMerged(ds);
            // The int from SystemAlerts.AlertAdd is returned unchanged on success.
            return SystemAlerts.AlertAdd(alertList);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        // 0 is returned after any failure, so the header, not this value, marks the error.
        return 0;
    }    

    /// <summary>
    /// Loads a single alert in its editable form for the given ID; null after a failure.
    /// </summary>
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public DataSet AlertGetAlertForEditByID(int alertID)
    {
        try
        {
            CheckLogonInfo();
            return SystemAlerts.AlertGetAlertForEditByID(alertID);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    /// <summary>
    /// Saves the general settings of one alert and returns the LockingInfo produced by
    /// SystemAlerts, or null after a failure.
    /// </summary>
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public LockingInfo AlertUpdateGeneral(DataSet ds)
    {
        try
        {
            CheckLogonInfo();

            // The client DataSet is merged into a typed AlertForEdit so its configuration table
            // can be read as typed rows.
            AlertForEdit afe = AlertForEdit.NewMerged(ds);
            // Only the first configuration row is used and any further rows are ignored; an empty
            // table throws here and is reported through the general catch.
            AlertForEdit.tblAlertConfigurationRow row = afe.tblAlertConfiguration[0];

            return SystemAlerts.AlertUpdateGeneral(row);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
            return null;
        }
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void AlertUpdateNotification(DataSet ds)
    {
        try
        {
            CheckLogonInfo();
            // Unlike AlertUpdateGeneral, the whole merged AlertForEdit is passed on rather than a
            // single row.
            AlertForEdit afe = AlertForEdit.NewMerged(ds);
            
            SystemAlerts.AlertUpdateNotification(afe);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
    }    


    /// <summary>
    /// Same shape as AlertUpdateNotification, but it updates the alert's database backup list from
    /// the merged data.
    /// </summary>
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void AlertUpdateDatabaseBackupList(DataSet ds)
    {
        try
        {
            CheckLogonInfo();
            AlertForEdit afe = AlertForEdit.NewMerged(ds);

            SystemAlerts.AlertUpdateDatabaseBackupList(afe);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
    }  

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void AlertChangeEnabledFlag(int alertID, bool isEnabled)
    {
        try
        {
            CheckLogonInfo();
            // Flips only the enabled flag of the alert, leaving its other settings as they are.
            SystemAlerts.AlertChangeEnabledFlag(alertID, isEnabled);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
    }    

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void AlertDelete(int alertID)
    {
        try
        {
            CheckLogonInfo();
            // Deletes the alert by ID; a failure is reported only through ResultInfoHeader since
            // nothing is returned.
            SystemAlerts.AlertDelete(alertID);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public int AlertCheckIfNameAlreadyExist(string alertName)
    {
        try
        {
            CheckLogonInfo();            
            // The int from SystemAlerts is passed through as-is on success.
            return  SystemAlerts.AlertCheckIfNameAlreadyExist(alertName);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
            // -1 is returned from both catch paths to mark a failed check.
            return -1;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
            return -1;
        }
        
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public List<ExtensibilityPluginItem> AlertGetPlugins()
    {
        try
        {
            CheckLogonInfo();
            // The generic argument limits the listing to plugins that implement
            // ISAAExtensibilityPlugin.
            return Sage.MMSAdmin.DBLayer.Plugins.GetPluginsList<ISAAExtensibilityPlugin>();
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
            return null;
        }
        
    }

    /// <summary>
    /// The opLock bytes go to SystemAlerts together with the XML properties, and the resulting
    /// LockingInfo comes back through the out parameter.
    /// </summary>
    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void AlertUpdateProperties(int alertID, string XMLProperties, byte[] opLock, out LockingInfo info)
    {
        // An out parameter must be assigned on every path, including both catch paths, so it is
        // set to null before the try; after a failure the caller receives null.
        info = null;
        try
        {
            CheckLogonInfo();
            info = SystemAlerts.AlertUpdateProperties(alertID, XMLProperties, opLock);                             
         }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void AlertUpdatePublisherProperties(
        string userName, string password, string host, int port, int alertInterval, int configInterval, string defaultMail, bool SMTPUseSSL)
    {
        try
        {
            // Each value below is converted to a string and stored under a fixed key of the shared
            // parameter holder; GetPublisherConfiguration reads back the same keys.
            CheckLogonInfo();
                                            
            // The SMTP user name and password are stored exactly as received.
            ParametersHolder.Current["PublisherSMTPuser"] = userName;
            ParametersHolder.Current["PublisherSMTPpassword"] = password;
            ParametersHolder.Current["PublisherSMTPhost"] = host;
            ParametersHolder.Current["PublisherSMTPport"] = port.ToString();
            ParametersHolder.Current["PublisherSMTPdefaultMail"] = defaultMail;
            // bool.ToString stores "True" or "False", for example SMTPUseSSL = true becomes
            // "True".
            ParametersHolder.Current["PublisherConfigurationSMTP_SSL"] = SMTPUseSSL.ToString();
            ParametersHolder.Current["PublisherAlertPoolingInterval"] = alertInterval.ToString();
            ParametersHolder.Current["PublisherConfigurationPoolingInterval"] = configInterval.ToString();

            // Save runs only after all eight keys have been assigned, so the values are persisted
            // together in one call.
            ParametersHolder.Current.Save();
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void AlertUpdateMonitorProperties(int alertInterval, int configInterval)
    {
        try
        {
            CheckLogonInfo();

            // The two monitor polling intervals are stored as strings, for example 60 becomes
            // "60", under keys that GetMonitorConfiguration reads.
            ParametersHolder.Current["MonitorAlertPoolingInterval"] = alertInterval.ToString();
            ParametersHolder.Current["MonitorConfigurationPoolingInterval"] = configInterval.ToString();

            // Persists both monitor intervals in a single Save call.
            ParametersHolder.Current.Save();
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
    }


    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public AlertConfig.PublisherConfig GetPublisherConfiguration()
    {
        // A default PublisherConfig is built up front so that, after a failure, the caller still
        // receives a non-null object with default contents next to the error header.
        AlertConfig.PublisherConfig ac = new AlertConfig.PublisherConfig();
        try
        {
            CheckLogonInfo();
            // The stored parameters are reloaded before the lookups, so the values read are the
            // most recently saved ones.
            ParametersHolder.Current.Reload();

            string userName = ParametersHolder.Current["PublisherSMTPuser"];
            string password = ParametersHolder.Current["PublisherSMTPpassword"];
            string host = ParametersHolder.Current["PublisherSMTPhost"];
            string port = ParametersHolder.Current["PublisherSMTPport"];
            string defaultMail = ParametersHolder.Current["PublisherSMTPdefaultMail"];
            string alertPooling = ParametersHolder.Current["PublisherAlertPoolingInterval"];
            string configPooling = ParametersHolder.Current["PublisherConfigurationPoolingInterval"];
            // Only the SSL flag gets a fallback: a missing key yields "false", while a stored
            // "True" passes through unchanged; the other values reach the constructor exactly as
            // the holder returns them.
            string useSSL = ParametersHolder.Current["PublisherConfigurationSMTP_SSL"] == null ? "false" : ParametersHolder.Current["PublisherConfigurationSMTP_SSL"];

            ac = new AlertConfig.PublisherConfig(userName, password, host, port, defaultMail, alertPooling, configPooling, useSSL);
                                  
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return ac;
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public AlertConfig.MonitorConfig GetMonitorConfiguration()
    {
        // As in GetPublisherConfiguration, a default object is prepared so that a failure still
        // returns a non-null MonitorConfig.
        AlertConfig.MonitorConfig ac = new AlertConfig.MonitorConfig();
        try
        {
            ParametersHolder.Current.Reload();

            string alertPooling = ParametersHolder.Current["MonitorAlertPoolingInterval"];
            string configPooling = ParametersHolder.Current["MonitorConfigurationPoolingInterval"];

            ac = new AlertConfig.MonitorConfig(alertPooling, configPooling);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return ac;
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public byte[] AlertDownloadPlugin(string filename)
    {
        try
        {
            CheckLogonInfo();
            
            // A name rejected by IsValidFilename skips the read and reaches the final return null
            // without any ResultInfoHeader being set.
            if (FileHelper.IsValidFilename(filename))
            {
                // The path is formed by plain concatenation under the application base directory,
                // for example a filename "X.dll" is read from the base directory followed by
                // bin\Plugins\X.dll.
                return FileHelper.ReadFile(AppDomain.CurrentDomain.BaseDirectory + "bin\\Plugins\\" + filename);
            }

        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public string CompanyDBTestConnection(string server, string database)
    {
        try
        {
            CheckLogonInfo();

            // Surrounding whitespace is trimmed from both names before the connection data is
            // built; a null argument throws here and is reported through the catch.
            server = server.Trim();
            database = database.Trim();

            // The connection always uses the MMSAdmin login, with the password obtained from
            // SvnTools rather than from the caller.
            string password = SvnTools.GetPassword("MMSAdmin");
            DBConnectionData data = new DBConnectionData(server, database, "MMSAdmin", password);

            // The maintenance object is created for ServerConfigHelper.CyraliaSite and tests the
            // database described by the connection data.
            IDatabaseMaintenance dbm = Internals.NewSAADatabaseMaintenance(ServerConfigHelper.CyraliaSite);
            string ls = dbm.TestDatabase(data);

            // The raw result of the test is converted by ProductVersion before it is returned to
            // the client.
            return ProductVersion.CreateProductVersionStringLine100Compatible(ls);
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
            return null;
        }
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public string CompanyDBGetVersion(string server, string database)
    {
        try
        {
            CheckLogonInfo();

            // Builds the same MMSAdmin connection as CompanyDBTestConnection, but passes server
            // and database as received, without trimming.
            string password = SvnTools.GetPassword("MMSAdmin");
            DBConnectionData data = new DBConnectionData(server, database, "MMSAdmin", password);
            IDatabaseMaintenance dbm = Internals.NewSAADatabaseMaintenance(ServerConfigHelper.CyraliaSite);
            string status = dbm.GetDBVersion(data);

            // The database version string is converted to the same compatible form as the
            // connection test result.
            return ProductVersion.CreateProductVersionStringLine100Compatible( status );
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
            return null;
        }
    }

    [WebMethod]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void CompanyDBStartCreate(Guid TaskId, string ServerName, string DBName, string DBType, int Year, int Month)
    {
        try
        {
            CheckLogonInfo();

            // The task is registered under ServerName and TaskId, and
            // Internals.CompanyDBCreateThread receives all of its inputs as one boxed object
            // array. The element order (task ID, server, database name, type, year, month) is the
            // only contract between this call and that method, so changing it requires changing
            // both.
            AsyncTasks.StartTask(ServerName, TaskId,
                new AsyncTaskMethod(Internals.CompanyDBCreateThread), (object)new object[]{
                                                TaskId ,
                                                ServerName,
                                                DBName,
                                                DBType,
                                                Year,
                                                Month
                                            }
            );
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
    }

}
