// Stand-in for the admin framework's API library (Sage.MMSAdmin.AdminAPI): result codes and the
// ResultInfo SOAP header, site settings read from the application's configuration, versions and site
// state flags. Called members only.
using System;
using System.Configuration;
using System.IO;
using System.Web.Script.Serialization;
using System.Web.Services.Protocols;
using Sage.MMSAdmin.Util;

namespace Sage.MMSAdmin.AdminAPI
{
    public enum ResultCode
    {
        Success = 0,
        Unknown = 1,
        DBConfigInvalidLogon = 100,
        DBConfigInvalidLogonAccessDenied = 101,
        DBConfigInvalidLogonSessionId = 102,
        DBConfigInvalidLicenseKey = 103,
        LogonInfoHeaderIncorrect = 104,
        ConfigFileIsNotWritable = 105,
        SiteIsInAdminMode = 106,
        InvalidPassword = 200,
        UserLockout = 201,
        UserDisabled = 202,
        RecordNotFound = 300,
        RecordChanged = 301,
        NameAlreadyExists = 302,
        AddOnInstallationError = 400,
        AddOnIsCyraliaCoreComponentIncorrect = 401,
        AddonAlreadyInstalled = 402,
        AddonNotFound = 403,
        ExistSomeUsersDuringInstall = 404,
        AddOnProcessing = 405,
        ANNOTATION_PROCESSING = AddOnProcessing,
        MENU_TEMPLATE_FILE_INVALID = 406,
    }

    /// <summary>Outcome of a call, sent back as an out SOAP header.</summary>
    public class ResultInfo : SoapHeader
    {
        public ResultCode ResultID { get; set; }
        public string Message { get; set; }
        public string Details { get; set; }

        public ResultInfo() { }

        public ResultInfo(Exception ex)
        {
            var rex = ex as ResultException;
            ResultID = rex != null ? rex.ResultID : ResultCode.Unknown;
            Message = ex == null ? string.Empty : ex.Message;
            Details = ex == null || ex.InnerException == null ? string.Empty : ex.InnerException.Message;
        }

        public ResultInfo(ResultCode code, string message)
        {
            ResultID = code;
            Message = message;
        }

        public void TraceInfo()
        {
            System.Diagnostics.Trace.TraceInformation("Result {0}: {1} {2}", ResultID, Message, Details);
        }

        /// <summary>JSON form, stored as an async task's error text.</summary>
        public string Serialize()
        {
            return new JavaScriptSerializer().Serialize(new { ResultID = ResultID.ToString(), Code = (int)ResultID, Message, Details });
        }
    }

    public class ResultException : Exception
    {
        public ResultCode ResultID { get; private set; }

        public ResultInfo ResultInfo { get { return new ResultInfo(this); } }

        public ResultException(ResultCode code, string message, Exception inner) : base(message, inner)
        {
            ResultID = code;
        }

        public static void Throw(ResultCode code)
        {
            throw new ResultException(code, code.ToString(), null);
        }

        public static void Throw(ResultCode code, Exception inner)
        {
            throw new ResultException(code, code + (inner == null || string.IsNullOrEmpty(inner.Message) ? "" : ": " + inner.Message), inner);
        }
    }

    /// <summary>Site settings from the application's appSettings.</summary>
    public static class ServerConfigHelper
    {
        /// <summary>An appSetting as the configuration file holds it now: a web site's settings are read from
        /// its web.config on each call, since the service rewrites them while it runs (Mono keeps serving
        /// the values it first read).</summary>
        public static string Setting(string key)
        {
            string appPath = System.Web.HttpRuntime.AppDomainAppPath;
            string file = appPath == null ? null : Path.Combine(appPath, "web.config");
            if (file != null && File.Exists(file))
            {
                System.Xml.XmlDocument doc = WebConfig(file);
                foreach (System.Xml.XmlElement add in doc.SelectNodes("/configuration/appSettings/add"))
                    if (add.GetAttribute("key") == key)
                        return add.GetAttribute("value");
                return null;
            }
            return ConfigurationManager.AppSettings[key];
        }

        private static System.Xml.XmlDocument _webConfig;
        private static DateTime _webConfigTime;

        /// <summary>web.config as last written (read again when the file changes).</summary>
        static System.Xml.XmlDocument WebConfig(string file)
        {
            lock (typeof(ServerConfigHelper))
            {
                DateTime time = File.GetLastWriteTimeUtc(file);
                if (_webConfig == null || time != _webConfigTime)
                {
                    var doc = new System.Xml.XmlDocument { XmlResolver = null };
                    doc.Load(file);
                    _webConfig = doc;
                    _webConfigTime = time;
                }
                return _webConfig;
            }
        }

        static bool Flag(string key)
        {
            bool value;
            return bool.TryParse(Setting(key), out value) && value;
        }

        /// <summary>Root folder of the site (appSetting CyraliaSite, else the application folder).</summary>
        public static string CyraliaSite
        {
            get
            {
                string site = Setting("CyraliaSite");
                if (string.IsNullOrEmpty(site))
                    site = System.Web.HttpRuntime.AppDomainAppPath ?? AppDomain.CurrentDomain.BaseDirectory;
                return site.TrimEnd('/', '\\');
            }
        }

        /// <summary>The site's Logon folder, where the licence file and menu template live.</summary>
        public static string LogonPath
        {
            get { return Path.Combine(CyraliaSite, "Logon"); }
        }

        public static bool DevMode
        {
            get { return Flag("CyraliaDevMode"); }
        }

        public static bool IsConfigurationSecured
        {
            get { return Flag("CyraliaConfigurationSecured"); }
        }

        public static bool SiteInAdminMode()
        {
            return Flag("CyraliaAdminMode");
        }

        public static bool IsCyraliaCoreDeveloperMode()
        {
            return Flag("CyraliaCoreDeveloperMode");
        }
    }

    public class VersionInfo
    {
        public int Major;
        public int Minor;
        public int Build;

        public VersionInfo() { }

        public VersionInfo(int major, int minor, int build)
        {
            Major = major;
            Minor = minor;
            Build = build;
        }

        public VersionInfo(string version)
        {
            Version v = new Version(version);
            Major = v.Major;
            Minor = v.Minor;
            Build = Math.Max(v.Build, 0);
        }

        public override string ToString()
        {
            return Major + "." + Minor + "." + Build;
        }
    }

    [Flags]
    public enum SiteState
    {
        Success = 0,
        NoConfigFile = 1,
        InvalidLicense = 2,
        DisableSiteMode = 4,
        NoConfigServer = 8,
        NoRemoteConfigServer = 16,
        InvalidConfigPassword = 32,
        SessionValidationDisabled = 64,
    }
}
