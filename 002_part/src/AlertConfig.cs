/// <summary>
/// Holds the application-setting key names for the alert publisher and monitor, and two plain
/// carrier classes whose fields receive the values read under those keys. The alerts service looks
/// up each key and passes the results to the full constructors, so every value, ports and intervals
/// included, stays an unparsed string. The parameterless constructors leave all fields null, and
/// the service returns such an object when reading the settings fails.
/// </summary>
public class AlertConfig {
    public const string STR_APP_SETTING_PUBLISHER_SMTP_USER = "PublisherSMTPuser";
    public const string STR_APP_SETTING_PUBLISHER_SMTP_PASSWORD = "PublisherSMTPpassword";
    public const string STR_APP_SETTING_PUBLISHER_SMTP_HOST = "PublisherSMTPhost";
    public const string STR_APP_SETTING_PUBLISHER_SMTP_PORT = "PublisherSMTPport";
    public const string STR_APP_SETTING_PUBLISHER_SMTP_DEFAULTMAIL = "PublisherSMTPdefaultMail";
    public const string STR_APP_SETTING_PUBLISHER_ALERT_POOLING_INTERVAL = "PublisherAlertPoolingInterval";
    public const string STR_APP_SETTING_PUBLISHER_CONFIG_POOLING_INTERVAL = "PublisherConfigurationPoolingInterval";
    public const string STR_APP_SETTING_PUBLISHER_SMTP_SSL = "PublisherConfigurationSMTP_SSL";
    public const string STR_APP_SETTING_MONITOR_ALERT_POOLING_INTERVAL = "MonitorAlertPoolingInterval";
    public const string STR_APP_SETTING_MONITOR_CONFIG_POOLING_INTERVAL = "MonitorConfigurationPoolingInterval";

    public AlertConfig() {

    }

    public class PublisherConfig {
        public string SMTPUser;
        public string SMTPPassword;
        public string SMTPHost;
        public string SMTPPort;
        public string SMTPDefaultMail;
        /// <summary>
        /// Receives the text "false" from the service when its setting is absent, otherwise the
        /// stored text as is.
        /// </summary>
        public string SMTPClientUseSSL;
        public string AlertPoolingInterval;
        public string ConfigPoolingInterval;

        public PublisherConfig() {

        }

        /// <summary>
        /// Argument order differs from field order: the two interval strings come before the SSL
        /// flag, so positional callers must pass them in that sequence.
        /// </summary>
        public PublisherConfig(string SMTPUser, string SMTPPassword, string SMTPHost, string SMTPPort, string SMTPDefaultMail, string AlertPoolingInterval, string ConfigPoolingInterval, string SMTPClientUseSSL) {
            this.SMTPDefaultMail = SMTPDefaultMail;
            this.SMTPHost = SMTPHost;
            this.SMTPPassword = SMTPPassword;
            this.SMTPPort = SMTPPort;
            this.SMTPUser = SMTPUser;
            this.AlertPoolingInterval = AlertPoolingInterval;
            this.ConfigPoolingInterval = ConfigPoolingInterval;
            this.SMTPClientUseSSL = SMTPClientUseSSL;
        }
    }

    public class MonitorConfig {
        public string AlertPoolingInterval;
        public string ConfigPoolingInterval;

        public MonitorConfig() {

        }

        public MonitorConfig(string AlertPoolingInterval, string ConfigPoolingInterval) {
            this.AlertPoolingInterval = AlertPoolingInterval;
            this.ConfigPoolingInterval = ConfigPoolingInterval;
        }
    }
}
