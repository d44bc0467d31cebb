/*
 * Exposes SOAP web methods for the configuration database, SQL login setup, site status and admin
 * mode, passwords and features. Nearly every method follows one pattern: it checks the incoming
 * LogonInfoHeader through CheckLogonInfo, either always or only while IsConfigurationSecured is
 * true, then hands the work to a helper. Any exception is logged and turned into the outgoing
 * ResultInfoHeader, and a default value is returned instead of a SOAP fault. Database create and
 * update are started as async tasks keyed by the caller's TaskId, so those calls return before the
 * work ends. ConfigDBParametersSave calls Internals.SecureConfiguration when the configuration is
 * not yet secured, which is the same flag that gates the config-DB methods.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Diagnostics;
using System.IO;
using System.Configuration;

using Sage.MMSAdmin.Util;
using Sage.MMSAdmin.DBLayer;
using Sage.MMSAdmin.AdminAPI;
using Sage.MMSAdmin.DBEngine.SQL;
using Sage.MMSAdmin.Licensing;
using Sage.MMSAdmin.SAA.Database.SQL;

/// <summary>
/// Manage Service UI web service
/// </summary>
public partial class Service : System.Web.Services.WebService
{
    /// <summary>
    /// Outgoing SOAP header that carries an error result back to the client; the catch blocks set
    /// it. The setter calls TraceInfo on every value assigned, so assigning null would throw there.
    /// </summary>
    public ResultInfo ResultInfoHeader
    {
        [DebuggerStepThrough]
        get
        {
            return _ResultInfoHeader;
        }
        [DebuggerStepThrough]
        set
        {
            _ResultInfoHeader = value;
            _ResultInfoHeader.TraceInfo();
        }
    }

    /// <summary>
    /// ASP.NET web services create the instance through this parameterless constructor for each
    /// request, so the header properties belong to a single call.
    /// </summary>
    public Service()
    {
    }

    #region Config DB

    /// <summary>
    /// Tests a config database using the stored MMSAdmin login and returns its version as a
    /// formatted string. Server and database are trimmed first, so " SQL01 " and "SQL01" test the
    /// same server. A null argument throws in Trim; that is caught, and the method returns null
    /// with the error in ResultInfoHeader.
    /// </summary>
    [WebMethodAttribute]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public string ConfigDBTestConnection(string server, string database)
    {
        try
        {
            // No session is needed before the configuration is secured. After that, a missing or
            // invalid session throws and lands in the catch below.
            if (this.IsConfigurationSecured())
            {
                this.CheckLogonInfo();
            }

            // registered?
            SvnTools.IsRegistered(ServerConfigHelper.LogonPath);

            // get password
            server = server.Trim();
            database = database.Trim();
            // The SQL password comes from the stored credentials for the name MMSAdmin, not from
            // the caller.
            string password = SvnTools.GetPassword("MMSAdmin");

            // create connection data
            DBConnectionData data = new Sage.MMSAdmin.DBEngine.SQL.DBConnectionData(server, database,
                "MMSAdmin", password);

            // test database
            IDatabaseMaintenance ConfigDB = new ConfigDBBuilder();
            // TestDatabase returns the raw version string, which
            // CreateProductVersionStringLine100Compatible reformats before it is returned.
            string version = ConfigDB.TestDatabase(data);

			// return version
			return ProductVersion.CreateProductVersionStringLine100Compatible(version);
        }
        catch (Exception ex)
        {
            // This method has no separate ResultException catch, so a ResultException's own
            // ResultInfo is not reused; a new ResultInfo is built from the exception.
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
            return null;
        }
    }


    /// <summary>
    /// Queues creation of the config database as an async task and returns at once; the caller
    /// follows progress by the TaskId it supplied. The array goes as is to
    /// Internals.ConfigDBCreateThread, so its positions (TaskId, ServerName, DBName, DBType) are
    /// the contract with that method.
    /// </summary>
    [WebMethodAttribute]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void ConfigDBStartCreate(Guid TaskId, string ServerName, string DBName, string DBType)
    {
        try
        {

            if (this.IsConfigurationSecured())
            {
                this.CheckLogonInfo();
            }

            // create parameters
            Object[] parameters = new Object[4];
            parameters[0] = TaskId;
            parameters[1] = ServerName;
            parameters[2] = DBName;
            parameters[3] = DBType;

            // create the async task to do the work
            AsyncTasks.StartTask(ServerName, TaskId, new AsyncTaskMethod(Internals.ConfigDBCreateThread), parameters);
        }
        catch (ResultException ex)
        {
            // A ResultException already holds a ResultInfo, so that object is passed on unchanged
            // and only the message is logged.
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
    }


    /// <summary>
    /// Works like ConfigDBStartCreate but runs Internals.ConfigDBUpdateThread. The String result is
    /// null on every path, so errors reach the caller only through ResultInfoHeader.
    /// </summary>
    [WebMethodAttribute]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public String ConfigDBStartUpdate(Guid TaskId, string ServerName, string DBName, string DBType)
    {
        try
        {
            if (this.IsConfigurationSecured())
            {
                this.CheckLogonInfo();
            }

            // create parameters
            Object[] parameters = new Object[4];
            parameters[0] = TaskId;
            parameters[1] = ServerName;
            parameters[2] = DBName;
            parameters[3] = DBType;

            // create the async task to do the work
            AsyncTasks.StartTask(ServerName, TaskId, new AsyncTaskMethod(Internals.ConfigDBUpdateThread), parameters);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }


    /// <summary>
    /// Unlike the config-DB methods, this one demands a valid session whatever
    /// IsConfigurationSecured says, then queues Internals.CompanyDBUpdateThread with the same
    /// four-slot parameter array.
    /// </summary>
    [WebMethodAttribute]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void CompanyDBStartUpdate(Guid TaskId, string ServerName, string DBName, string DBType)
    {
        try
        {
            CheckLogonInfo();

            // create parameters
            Object[] parameters = new Object[4];
            parameters[0] = TaskId;
            parameters[1] = ServerName;
            parameters[2] = DBName;
            parameters[3] = DBType;

            // create the async task to do the work
            AsyncTasks.StartTask(ServerName, TaskId, new AsyncTaskMethod(Internals.CompanyDBUpdateThread), parameters);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
    }


    /// <summary>
    /// Connects with the stored MMSAdmin credentials and an empty database name, and asks DBUtils
    /// whether that login exists on the server. Any failure also returns false, so the caller must
    /// read ResultInfoHeader to tell an error from a missing login.
    /// </summary>
    [WebMethodAttribute]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public bool CheckMMSAdminExists(string server)
    {
        try
        {
            if (this.IsConfigurationSecured())
            {
                this.CheckLogonInfo();
            }

            // get password
            string password = SvnTools.GetPassword("MMSAdmin");

            // create connection data
            DBConnectionData data = new Sage.MMSAdmin.DBEngine.SQL.DBConnectionData(server, String.Empty,
                "MMSAdmin", password);

            // check if the login name exists in sql
            return DBUtils.CheckMMSAdminExists(data);
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
            return false;
        }
    }

    /// <summary>
    /// Connects with the caller's usr and pwd rather than the stored ones. DBUtils then creates the
    /// MMSAdmin login with the stored password, which ConfigDBTestConnection and
    /// CheckMMSAdminExists later read back from the same store.
    /// </summary>
    [WebMethodAttribute]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void CreateMMSAdminAccount(string server, string database, string usr, string pwd)
    {
        try
        {
            if (this.IsConfigurationSecured())
            {
                this.CheckLogonInfo();
            }

            // get password
            string password = SvnTools.GetPassword("MMSAdmin");

            // create connection data
            DBConnectionData data = new Sage.MMSAdmin.DBEngine.SQL.DBConnectionData(server, database, usr, pwd);

            // create the login in sql
            DBUtils.CreateMMSAdminAccount(data, "MMSAdmin", password);
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
    }

    #endregion


    /// <summary>
    /// Returns ServerConfigHelper.CyraliaSite as a network path. A path that is not absolute fails
    /// in the Uri constructor and yields null plus ResultInfoHeader.
    /// </summary>
    [WebMethodAttribute()]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    public String CyraliaSitePath()
    {
        try
        {
            CheckLogonInfo();

            String result = String.Empty;
            Uri cyraliaLocation = new Uri(ServerConfigHelper.CyraliaSite, UriKind.Absolute);
            // For a local path such as C:\Sites\App on machine WEB1, the result is \\WEB1 joined
            // to FullName minus its first two characters, giving \\WEB1\Sites\App. A path that is
            // already UNC is returned unchanged.
            if (!cyraliaLocation.IsUnc)
            {
                result = "\\\\" + System.Environment.MachineName;
                DirectoryInfo dirInfo = new DirectoryInfo(ServerConfigHelper.CyraliaSite);
                // Remove(0, 2) drops the drive letter and colon, so the drive itself does not
                // appear in the result.
                result += dirInfo.FullName.Remove(0, 2);
            }
            else
                result = ServerConfigHelper.CyraliaSite;
            return result;
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        // Reached only after one of the catch blocks has filled ResultInfoHeader.
        return null;
    }


    // login as admin
    [WebMethodAttribute()]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public UserInfo Login(String loginName, String passwordPlainText)
    {
        // Logs in through LoginTicket.LoginAdmin and returns the UserInfo; no LogonInfoHeader is
        // read. A ResultException returns null directly. Any other exception falls through to
        // return LoggedUser, which is still null because the assignment never finished.
        UserInfo LoggedUser = null;
        try
        {
            LoggedUser = LoginTicket.LoginAdmin(loginName, passwordPlainText);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
            return null;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }

        return LoggedUser;
    }


    [WebMethodAttribute()]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public PasswordPolicyResult IsPasswordValid(string password)
    {
        // Checks a password against the policy for a logged-in caller. On failure it returns
        // default(PasswordPolicyResult) and puts the error in ResultInfoHeader.
        try
        {
            CheckLogonInfo();

            return LoginTicket.IsPasswordValid(password);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }

        return default(PasswordPolicyResult);
    }


    [WebMethodAttribute()]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    public PasswordPolicyResult UserPasswordChange(String userName, String newPassword, out int PolicyId, byte[] OpLock, out LockingInfo info)
    {
        // Out parameters must be assigned before any return, including the ones in the catch
        // blocks, so they are set first.
        PolicyId = 0;
        info = null;

        try
        {
            // The session id from CheckLogonInfo is passed to UserPasswordChange; this is the only
            // caller that uses that return value.
            int sessionId = CheckLogonInfo();

            PasswordPolicyResult pwdchangeres = LoginTicket.UserPasswordChange(sessionId, userName, newPassword, out PolicyId, OpLock, out info);

            return pwdchangeres;
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
            // Both failure paths return PasswordPolicyResult.Failed explicitly, unlike
            // IsPasswordValid, which returns the default value.
            return PasswordPolicyResult.Failed;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
            return PasswordPolicyResult.Failed;
        }
    }


    /// <summary>
    /// Builds a SiteState flag set for the site's health and reports the service and config-DB
    /// versions; no session is needed. Flags are ORed into sstate, which starts as Success. The
    /// checks run in order: registration, license days, admin mode, config server connection,
    /// developer mode. Two cases return early: an invalid license key and an invalid config logon.
    /// </summary>
    [WebMethodAttribute()]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public SiteState SiteStatus(out VersionInfo configDBVersion, out VersionInfo serviceVersion)
    {
        // set the site state to success
        SiteState sstate = SiteState.Success;
        configDBVersion = null;
        serviceVersion = null;

        try
        {
            // get the version of this service
            serviceVersion = SiteManagement.SiteProductVersion();

            try
            {
                // license correct ??
                if (!SvnTools.IsRegistered(ServerConfigHelper.LogonPath))
                    sstate |= SiteState.NoConfigFile;
            }
            catch (ResultException ex)
            {
                Logging.Error(ex.Message);
                this.ResultInfoHeader = ex.ResultInfo;
                // An invalid license key ends the method at once with NoConfigFile added. Other
                // ResultExceptions are logged and put in the header, but they add no flag and the
                // checks go on.
                if (ex.ResultID == ResultCode.DBConfigInvalidLicenseKey)
                {
                    sstate |= SiteState.NoConfigFile;
                    return sstate;
                }
            }
            catch (Exception ex)
            {
                // Any other error while checking registration counts as a missing configuration.
                Logging.UnhandledException(ex);

                sstate |= SiteState.NoConfigFile;
            }

            // continue only if we have valid license and server found
            if ((sstate & SiteState.NoConfigFile) != SiteState.NoConfigFile)
            {
                // some problems with licence ??
                try
                {
                    // Checked only while NoConfigFile is clear. Zero or negative days left, or an
                    // error reading them, sets InvalidLicense; for example, DaysLeft 0 sets it and
                    // 1 does not.
                    if (LicensingInfo.DaysLeft() <= 0)
                        sstate |= SiteState.InvalidLicense;
                }
                catch (Exception ex)
                {
                    Logging.UnhandledException(ex);

                    sstate |= SiteState.InvalidLicense;
                }
            }

            // Determine if Sage 200 Site is in Admin Mode
            try
            {
                // An error reading admin mode is only logged and leaves DisableSiteMode unset.
                if (ServerConfigHelper.SiteInAdminMode())
                    sstate |= SiteState.DisableSiteMode;
            }
            catch (Exception ex)
            {
                Logging.UnhandledException(ex);
            }

            // initialize to false
            Boolean remoteConfigServerRunning = false;
            Boolean configServerConnected = false;

            // Is config server running?
            try
            {
                // real check of the config server
                configServerConnected = DatabaseFactory.TestConnection();
            }
            catch (Sage.MMSAdmin.AdminAPI.ResultException ex)
            {
                Logging.Error(ex.Message);

                // Only the two logon codes stop the method, returning InvalidConfigPassword with
                // the result in the header. Other ResultExceptions leave configServerConnected
                // false and lead to NoConfigServer. Non-ResultException errors go to the outer
                // catch, which skips the remaining checks.
                if (ex.ResultID == ResultCode.DBConfigInvalidLogon ||
                    ex.ResultID == ResultCode.DBConfigInvalidLogonAccessDenied)
                {
                    //mark that the configuration problems are detected
                    this.ResultInfoHeader = ex.ResultInfo;
                    configServerConnected = false;
                    sstate |= SiteState.InvalidConfigPassword;
                    return sstate;
                }
            }

            // configServerConnected is false both when TestConnection returns false and after a
            // non-logon ResultException.
            if (!configServerConnected)
                sstate |= SiteState.NoConfigServer;

            if (!remoteConfigServerRunning)
            {
                sstate |= SiteState.NoRemoteConfigServer;
            }

            if (configServerConnected)
            {
                // The config-DB version is read only after a successful connection; otherwise
                // configDBVersion stays null.
                configDBVersion = new VersionInfo(Misc.ConfigDBGetVersion());
            }

            if (ServerConfigHelper.IsCyraliaCoreDeveloperMode())
            {
                sstate |= SiteState.SessionValidationDisabled;
            }
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }

        // Flags gathered before an exception are still returned, so the caller gets partial status
        // along with ResultInfoHeader.
        return sstate;
    }


    [WebMethodAttribute()]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public string ConfigDBParametersGet(out string DB)
    {
        // The server name is the return value and the database the out parameter. Both start
        // empty, so after an error the caller gets empty strings plus ResultInfoHeader. No session
        // is needed.
        string Server = string.Empty;
        DB = string.Empty;
        try
        {
            // read from manage.webservice.exe.config file
            Internals.ConfigDBParametersGetPriv(ref DB, ref Server);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        return Server;
    }


    [WebMethodAttribute()]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void ConfigDBParametersSave(string serverName, string dbName)
    {
        try
        {
            // A session is required only when the configuration is already secured.
            if(IsConfigurationSecured())
            {
                CheckLogonInfo();
            }
            // save to manage.webservice.exe.config file
            Internals.ConfigDBParamsSavePriv(serverName, dbName);
            
            // Secure cofiguration change. 
            // Disable access to methods
            if(!IsConfigurationSecured())
            {
                Internals.SecureConfiguration();
            }
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
    }


    /// <summary>
    /// Exposed as a web method with no SOAP headers and no error handling; the other methods here
    /// also call it as a plain method.
    /// </summary>
    [WebMethodAttribute]
    public Boolean IsConfigurationSecured()
    {
        return ServerConfigHelper.IsConfigurationSecured;
    }


    /// <summary>
    /// Writes CyraliaAdminMode into the service's appSettings and returns true only when the value
    /// changed. Requesting the mode already in effect returns false without touching the file. An
    /// error also returns false, so only ResultInfoHeader tells the two apart.
    /// </summary>
    [WebMethodAttribute()]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    public Boolean SiteAdminModeSet(Boolean disableSite)
    {
        try
        {
            CheckLogonInfo();

            System.Configuration.Configuration configuration = Internals.GetServiceAppConfiguration();
            System.Configuration.KeyValueConfigurationCollection appSettings = configuration.AppSettings.Settings;

            Boolean adminMode = ServerConfigHelper.SiteInAdminMode();
            if (adminMode == disableSite)
            {
                return false;
            }
            else
            {
                const string AdminKey = "CyraliaAdminMode";
                // Adds the key when it is absent and overwrites it otherwise; the stored value is
                // Boolean.ToString, so "True" or "False".
                if (appSettings[AdminKey] == null)
                {
                    appSettings.Add(AdminKey, disableSite.ToString());
                }
                else
                {
                    appSettings[AdminKey].Value = disableSite.ToString();
                }

                try
                {
                    // Saves only modified settings. A ConfigurationErrorsException is logged and
                    // reported as ConfigFileIsNotWritable through ResultException.Throw, which the
                    // outer catch passes to the header.
                    configuration.Save(System.Configuration.ConfigurationSaveMode.Modified);
                }
                catch (ConfigurationErrorsException ex)
                {
                    Logging.Error(ex.Message);
                    ResultException.Throw(ResultCode.ConfigFileIsNotWritable);
                }

                // Drops the cached appSettings section so later ConfigurationManager reads load
                // the new value from disk.
                ConfigurationManager.RefreshSection(configuration.AppSettings.SectionInformation.Name);

                return true;
            }
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }

        return false;
    }


    /// <summary>
    /// Checks the incoming LogonInfoHeader and returns the session id. Four checks run in order:
    /// the header exists, SessionID is non-empty, UserName is non-empty, and
    /// LoginTicket.SessionValid returns a positive id. Each failure goes to ResultException.Throw
    /// with DBConfigInvalidLogonSessionId.
    /// </summary>
    private int CheckLogonInfo()
    {
        // Frame 1 is the method that called CheckLogonInfo, and its name goes into the error text.
        // The case description is appended only in DevMode.
        string callerName = new StackTrace().GetFrame(1).GetMethod().Name;

        if (this.LogonInfoHeader == null)
            ResultException.Throw(ResultCode.DBConfigInvalidLogonSessionId
                , new IncorectLogonInfoHeaderException(callerName + (ServerConfigHelper.DevMode ? " (case 1: logon info header is null)" : "")));

        if (this.LogonInfoHeader.SessionID == null || this.LogonInfoHeader.SessionID.Length == 0)
            ResultException.Throw(ResultCode.DBConfigInvalidLogonSessionId
                , new IncorectLogonInfoHeaderException(callerName + (ServerConfigHelper.DevMode ? " (case 2: Session id is null or invalid)" : "")));

        if ((this.LogonInfoHeader.UserName == null) || (this.LogonInfoHeader.UserName.Length == 0))
            ResultException.Throw(ResultCode.DBConfigInvalidLogonSessionId
                , new IncorectLogonInfoHeaderException(callerName + (ServerConfigHelper.DevMode ? " (case 3: User name is null or empty)" : "")));

        int sessionId = LoginTicket.SessionValid(this.LogonInfoHeader.SessionID, true);
        // SessionValid returns an int for the SessionID string; zero or less is treated as an
        // invalid session.
        if (sessionId <= 0)
            ResultException.Throw(ResultCode.DBConfigInvalidLogonSessionId
                , new IncorectLogonInfoHeaderException(callerName + (ServerConfigHelper.DevMode ? " (case 4: Session is not valid)" : "")));

        return sessionId;
    }


    [WebMethodAttribute()]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public Boolean CanWriteToPath(string path)
    {
        // Delegates to PathPermissionPolicy.CanWriteToPath. An error returns false, the same as a
        // denied path; only ResultInfoHeader shows the difference.
        try
        {
            bool hasPermissionResult = PathPermissionPolicy.CanWriteToPath(path);
            return hasPermissionResult;
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        return false;
    }


    [WebMethodAttribute()]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    public void FeatureCopy(int featureID, int destinationFeatureGroupID)
    {
        // Each feature method checks the session first, then delegates to Features. Errors come
        // back only through ResultInfoHeader.
        try
        {
            CheckLogonInfo();
            Features.FeatureCopy(featureID, destinationFeatureGroupID);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
    }


    [WebMethodAttribute()]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    public LockingInfo FeatureMove(int featureID, int sourceFeatureGroupID, int destinationFeatureGroupID, byte[] opLock)
    {
        // Passes opLock to Features and returns its LockingInfo, or null after an error.
        try
        {
            CheckLogonInfo();
            return Features.FeatureMove(featureID, sourceFeatureGroupID, destinationFeatureGroupID, opLock);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }


    [WebMethodAttribute()]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void FeatureUpdateFeaturesAssignmentForRole(List<int> featuresIDs, int roleID)
    {
        // Passes the id list and role to Features unchanged; this method does no check of the list
        // itself.
        try
        {
            CheckLogonInfo();
            Features.FeatureUpdateFeaturesAssignmentForRole(featuresIDs, roleID);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
    }


    [WebMethodAttribute()]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public int FeatureAdd(string featureName, string featureGUID, int groupID, FeatureSourceEnum source, out LockingInfo info)
    {
        // info starts as an empty LockingInfo so the out value exists even after an error; a
        // failure returns featureId 0.
        info = new LockingInfo();
        int featureId = 0;
        try
        {
            CheckLogonInfo();
            featureId = Features.FeatureAdd(featureName, featureGUID, groupID, source, out info);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        return featureId;
    }


    [WebMethodAttribute()]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    public LockingInfo FeatureManualUpdate(string featureName, string featureGUID, int featureID, byte[] opLock)
    {
        // Features.FeatureUpdate takes the GUID before the name, the reverse of this method's
        // parameters. After an error this method returns LockingInfo(-1), where FeatureMove
        // returns null.
        try
        {
            CheckLogonInfo();
            return Features.FeatureUpdate(featureGUID, featureName, featureID, opLock);

        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        return new LockingInfo(-1);
    }


    [WebMethodAttribute()]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    public void FeatureDelete(string featureGUID, int featureID, byte[] opLock)
    {
        // Nothing is returned, so success shows only as the absence of an error in
        // ResultInfoHeader.
        try
        {
            CheckLogonInfo();
            Features.FeatureDelete(featureGUID, featureID, opLock);

        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
    }


    [WebMethodAttribute()]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [SoapHeader("LogonInfoHeader", Direction = SoapHeaderDirection.In)]
    public Boolean IsFeatureGuidUnique(string featureGUID, int FeatureID)
    {
        // Starts as false, so an error reads the same as "not unique" unless ResultInfoHeader is
        // checked; FeatureID is passed to Features along with the GUID.
        Boolean isFeatureGuidUnique = false;
        try
        {
            CheckLogonInfo();
            isFeatureGuidUnique = Features.IsFeatureGuidUnique(featureGUID, FeatureID);
        }
        catch (ResultException ex)
        {
            Logging.Error(ex.Message);
            this.ResultInfoHeader = ex.ResultInfo;
        }
        catch (Exception ex)
        {
            Logging.UnhandledException(ex);
            this.ResultInfoHeader = new ResultInfo(ex);
        }
        return isFeatureGuidUnique;
    }
}
