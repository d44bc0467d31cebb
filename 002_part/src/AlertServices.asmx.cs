/*
 * Declares the SOAP contract for the alerts service. It covers publishing alerts, reading alert
 * configurations, recipient emails, plugins and monitored databases, recording alert history, and
 * fetching publisher and monitor settings. Every operation sends a ResultInfoHeader back in the
 * response. None of them reads an inbound header, so callers send no logon header to this service.
 */
using System.Web;
using System.Web.Services;
using System.Collections.Generic;
using Sage.MMSAdmin.Util;
using Sage.MMSAdmin.AdminAPI;
using Sage.MMSAdmin.DBSchema.Others;
using Sage.MMSAdmin.DBLayer;
using Sage.MMSAdmin.ManifestSchema;
using Sage.MMSAdmin.ManifestSchema.Common;
using System.Web.Services.Protocols;
using Sage.MMSAdmin.Extensibility;

[WebService(Namespace = "http://vendor.example/Suite/SAA")]
[WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]
public interface ICyraliaAlertsService
{
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    void PublishAlert(Sage.MMSAdmin.Extensibility.PublishedAlertItem alert);

    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    List<Sage.MMSAdmin.Extensibility.AlertConfigurationItem> GetAlertsConfigurations();

    /// <summary>
    /// The configuration is passed as an int identifier, so clients send a number rather than a
    /// configuration item.
    /// </summary>
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    List<string> GetEmailsForAlertConfiguration(int AlertConfiguration);

    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    List<Sage.MMSAdmin.Extensibility.ExtensibilityPluginItem> GetAlertsPlugins();

    [WebMethod]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    List<Sage.MMSAdmin.Extensibility.PublishedAlertItem> GetPendingsAlerts();

    [WebMethod]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    void AddAlertHistory(Sage.MMSAdmin.Extensibility.PublishedAlertHistoryItem item);

    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    List<Sage.MMSAdmin.Extensibility.MonitoredServerItem> GetMonitoredDatabases(int ConfigurationId);

    /// <summary>
    /// Returns the plugin file as raw bytes, which ASMX XML serialization sends base64-encoded in
    /// the SOAP body.
    /// </summary>
    [WebMethod]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    byte[] DownloadPlugin(string filename);

    /// <summary>
    /// Both configuration results are nested classes of AlertConfig, so their XML shape follows
    /// those types.
    /// </summary>
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    AlertConfig.PublisherConfig GetPublisherConfiguration();

    [WebMethod]
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    AlertConfig.MonitorConfig GetMonitorConfiguration();
}
