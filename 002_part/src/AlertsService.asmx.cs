/*
 * Exposes the alert store, the plugin list, plugin files and the publisher and monitor settings
 * through an ASMX web service, each method a thin wrapper around a data-layer or settings call.
 * Every method catches failures instead of letting them reach the caller. A ResultException
 * contributes its own ResultInfo, and any other exception is wrapped in a new one; either is
 * assigned to ResultInfoHeader. Methods with a result then return null, or an empty configuration
 * object for the two settings methods, so callers must inspect the header to tell an error from an
 * empty answer.
 */
using System;
using System.Configuration;
using System.Collections.Generic;
using System.Web;
using System.Web.Services;

using Sage.MMSAdmin.AdminAPI;
using Sage.MMSAdmin.DBLayer;
using Sage.MMSAdmin.Util;
using Sage.MMSAdmin.Extensibility;
using Sage.MMSAdmin.DBSchema.Others;

[WebService(Namespace = "http://vendor.example/Accounts200/SAA")]
[WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]
public class CyraliaAlertsService : System.Web.Services.WebService, ICyraliaAlertsService {
    public CyraliaAlertsService() {
    }

    public ResultInfo _ResultInfoHeader;
    public ResultInfo ResultInfoHeader {
        set {
            _ResultInfoHeader = value;
            // Tracing runs on every assignment, so each failure recorded by the methods below is
            // traced at the moment it is stored in the header.
            _ResultInfoHeader.TraceInfo();
        }
        get { return _ResultInfoHeader; }
    }

    /// <summary>
    /// Only this method logs as well as recording the header: known results go to the error log by
    /// message, and anything else goes through the unhandled-exception logger.
    /// </summary>
    void ICyraliaAlertsService.PublishAlert(PublishedAlertItem alert) {
        try {
            Sage.MMSAdmin.DBLayer.Alerts.AlertsAPI.AddAlert(alert);
        } catch (ResultException rEx) {
            Logging.Error(rEx.Message);
            ResultInfoHeader = rEx.ResultInfo;
        } catch (Exception ex) {
            Logging.UnhandledException(ex);
            ResultInfoHeader = new ResultInfo(ex);
        }
    }

    List<AlertConfigurationItem> ICyraliaAlertsService.GetAlertsConfigurations() {
        try {
            return Sage.MMSAdmin.DBLayer.Alerts.AlertsAPI.GetConfigurations();
        } catch (ResultException rEx) {
            ResultInfoHeader = rEx.ResultInfo;
        } catch (Exception ex) {
            ResultInfoHeader = new ResultInfo(ex);
        }
        // Reached only after a caught failure, when the header holds the reason.
        return null;
    }

    List<string> ICyraliaAlertsService.GetEmailsForAlertConfiguration(int AlertConfiguration) {
        try {
            return Sage.MMSAdmin.DBLayer.Alerts.AlertsAPI.GetEmailsForAlertConfiguration(AlertConfiguration);
        } catch (ResultException rEx) {
            ResultInfoHeader = rEx.ResultInfo;
        } catch (Exception ex) {
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    List<ExtensibilityPluginItem> ICyraliaAlertsService.GetAlertsPlugins() {
        try {
            // The generic type argument limits the list to plugins for the alerts extensibility
            // interface.
            return Sage.MMSAdmin.DBLayer.Plugins.GetPluginsList<ISAAExtensibilityPlugin>();
        } catch (ResultException rEx) {
            ResultInfoHeader = rEx.ResultInfo;
        } catch (Exception ex) {
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    List<PublishedAlertItem> ICyraliaAlertsService.GetPendingsAlerts() {
        try {
            return Sage.MMSAdmin.DBLayer.Alerts.AlertsAPI.GetPendingsAlerts();
        } catch (ResultException rEx) {
            ResultInfoHeader = rEx.ResultInfo;
        } catch (Exception ex) {
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    void ICyraliaAlertsService.AddAlertHistory(PublishedAlertHistoryItem item) {
        try {
            Sage.MMSAdmin.DBLayer.Alerts.AlertsAPI.AddAlertHistory(item);
        } catch (ResultException rEx) {
            ResultInfoHeader = rEx.ResultInfo;
        } catch (Exception ex) {
            ResultInfoHeader = new ResultInfo(ex);
        }
    }

    List<MonitoredServerItem> ICyraliaAlertsService.GetMonitoredDatabases(int ConfigurationId) {
        try {
            return Sage.MMSAdmin.DBLayer.Alerts.AlertsAPI.GetMonitoredDatabases(ConfigurationId);
        } catch (ResultException rEx) {
            ResultInfoHeader = rEx.ResultInfo;
        } catch (Exception ex) {
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    byte[] ICyraliaAlertsService.DownloadPlugin(string filename) {
        try {
            // A name that fails the validity check yields null with no header set, so a null
            // result alone does not say whether validation or reading failed.
            if (FileHelper.IsValidFilename(filename)) {
                // Plugin files are read from the bin\Plugins folder under the application base
                // directory; the name is appended directly to that path.
                return FileHelper.ReadFile(AppDomain.CurrentDomain.BaseDirectory + "bin\\Plugins\\" + filename);
            }
        } catch (ResultException rEx) {
            ResultInfoHeader = rEx.ResultInfo;
        } catch (Exception ex) {
            ResultInfoHeader = new ResultInfo(ex);
        }
        return null;
    }

    /// <summary>
    /// Opens the executable's configuration first and falls back to the web configuration of the
    /// application root when that call throws; the exception itself is discarded.
    /// </summary>
    private static System.Configuration.Configuration GetServiceAppConfiguration() {
        System.Configuration.Configuration cfg = null;
        try {
            // this token here is in the case of windows service executable .
            cfg = System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.None);
        } catch (Exception ex) {
            cfg = System.Web.Configuration.WebConfigurationManager.OpenWebConfiguration("~");
        }
        return cfg;
    }

    AlertConfig.PublisherConfig ICyraliaAlertsService.GetPublisherConfiguration() {
        // Starts as an empty object, so a failure below still returns a non-null configuration
        // with all fields null.
        AlertConfig.PublisherConfig theConfig = new AlertConfig.PublisherConfig(); ;

        try {
            // Reloading before every read makes setting changes visible to each call without
            // restarting the service.
            ParametersHolder.Current.Reload();
            string SMTPUser = ParametersHolder.Current[AlertConfig.STR_APP_SETTING_PUBLISHER_SMTP_USER];
            string SMTPPassword = ParametersHolder.Current[AlertConfig.STR_APP_SETTING_PUBLISHER_SMTP_PASSWORD];
            string SMTPHost = ParametersHolder.Current[AlertConfig.STR_APP_SETTING_PUBLISHER_SMTP_HOST];
            string SMTPPort = ParametersHolder.Current[AlertConfig.STR_APP_SETTING_PUBLISHER_SMTP_PORT];
            string SMTPDefaultMail = ParametersHolder.Current[AlertConfig.STR_APP_SETTING_PUBLISHER_SMTP_DEFAULTMAIL];
            string AlertPoolingInterval = ParametersHolder.Current[AlertConfig.STR_APP_SETTING_PUBLISHER_ALERT_POOLING_INTERVAL];
            string ConfigPoolingInterval = ParametersHolder.Current[AlertConfig.STR_APP_SETTING_PUBLISHER_CONFIG_POOLING_INTERVAL];
            // A missing SSL setting becomes the text "false"; a present one is passed through
            // unchanged, whatever its case or content.
            string SMTPClientUseSSL = ParametersHolder.Current[AlertConfig.STR_APP_SETTING_PUBLISHER_SMTP_SSL] == null ? "false" : ParametersHolder.Current[AlertConfig.STR_APP_SETTING_PUBLISHER_SMTP_SSL];

            theConfig = new AlertConfig.PublisherConfig(SMTPUser, SMTPPassword, SMTPHost, SMTPPort, SMTPDefaultMail, AlertPoolingInterval, ConfigPoolingInterval, SMTPClientUseSSL);
        } catch (ResultException rEx) {
            ResultInfoHeader = rEx.ResultInfo;
        } catch (Exception ex) {
            ResultInfoHeader = new ResultInfo(ex);
        }

        return theConfig;
    }

    AlertConfig.MonitorConfig ICyraliaAlertsService.GetMonitorConfiguration() {
        // Same empty-object fallback as the publisher settings: a failure returns both intervals
        // null, with the reason in the header.
        AlertConfig.MonitorConfig theConfig = new AlertConfig.MonitorConfig(); ;

        try {
            ParametersHolder.Current.Reload();
            string AlertPoolingInterval = ParametersHolder.Current[AlertConfig.STR_APP_SETTING_MONITOR_ALERT_POOLING_INTERVAL];
            string ConfigPoolingInterval = ParametersHolder.Current[AlertConfig.STR_APP_SETTING_MONITOR_CONFIG_POOLING_INTERVAL];

            theConfig = new AlertConfig.MonitorConfig(AlertPoolingInterval, ConfigPoolingInterval);
        } catch (ResultException rEx) {
            ResultInfoHeader = rEx.ResultInfo;
        } catch (Exception ex) {
            ResultInfoHeader = new ResultInfo(ex);
        }

        return theConfig;
    }
}
