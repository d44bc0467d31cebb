// Stand-in for the admin framework's extensibility library (Sage.MMSAdmin.Extensibility): the plugin
// contracts (alert and online-payment provider plugins and their property pages), the items the alert
// and payment services exchange, and the parameters holder base. Called members only.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Sage.MMSAdmin.Extensibility
{
    public enum SAAPluginType
    {
        Alert = 0,
        OnlinePaymentProvider = 1,
    }

    public interface ISAAPlugin
    {
        SAAPluginType PluginType { get; }
        string PluginName { get; }
        string PluginDescription { get; }
        bool HaveParametersPage { get; }
    }

    public interface ISAAExtensibilityPlugin : ISAAPlugin
    {
    }

    /// <summary>The property page a plugin gives the admin console to edit its settings (as XML).</summary>
    public interface ISAAPropertyPage
    {
        BasePropertyForm GetPropertyForm(PageIsDirtyCallback callback);
    }

    public delegate void PageIsDirtyCallback();

    /// <summary>Base of a plugin's settings page, shown by the admin console.</summary>
    public class BasePropertyForm : Form
    {
        public virtual string GetParameters() { return string.Empty; }

        public virtual void SetParameters(string xmlParameters) { }
    }

    public interface ISAAOnlinePaymentProvider
    {
        URLResponseDetail GetURLs();
        URLResponseDetail GetURLByTransactionType(string transactionType);
        MerchantAccountsResponseDetail GetMerchantAccounts();
        ResponseDetail CreateFullRightsUser(string userName, string userPassword);
        void SetParameters(string xmlParameters);
        string ProviderWebPage { get; }
        Image ProviderIcon { get; }
    }

    public interface ISAAOnlinePaymentProviderPlugin : ISAAPlugin, ISAAOnlinePaymentProvider
    {
        ISAAPropertyPage GetPropertyPageForm();
    }

    public class ResponseDetail
    {
        public bool HasErrorOccurred { get; set; }
        public string ErrorMessage { get; set; }
    }

    public class PaymentProviderURL
    {
        public string TransactionType { get; set; }
        public string ServiceURL { get; set; }
    }

    public class URLResponseDetail : ResponseDetail
    {
        public PaymentProviderURL[] VendorURLs { get; set; }
    }

    public class MerchantAccountsResponseDetail : ResponseDetail
    {
        public string[] MerchantAccounts { get; set; }
    }

    /// <summary>A plugin assembly found in the site's plugin folder.</summary>
    public class ExtensibilityPluginItem
    {
        public string FileName { get; set; }
        public string TypeName { get; set; }
        public string PluginName { get; set; }
        public string PluginDescription { get; set; }
    }

    /// <summary>An alert a monitor publishes for an alert configuration.</summary>
    public class PublishedAlertItem
    {
        public int AlertID { get; set; }
        public int AlertConfigurationID { get; set; }
        public string Subject { get; set; }
        public string Message { get; set; }
        public DateTime Created { get; set; }
    }

    /// <summary>What the publisher did with a pending alert.</summary>
    public class PublishedAlertHistoryItem
    {
        public int AlertID { get; set; }
        public bool Sent { get; set; }
        public string Details { get; set; }
        public DateTime Processed { get; set; }
    }

    public class AlertConfigurationItem
    {
        public int AlertConfigurationID { get; set; }
        public string Name { get; set; }
        public string PluginName { get; set; }
        public string Properties { get; set; }
        public bool Enabled { get; set; }
    }

    public class MonitoredServerItem
    {
        public string ServerName { get; set; }
        public string DatabaseName { get; set; }
    }

    public class ParameterItem
    {
        public string ParameterName { get; set; }
        public string ParameterValue { get; set; }
        public bool Modified { get; set; }
    }

    /// <summary>Named string parameters kept in the config database; a derived class loads and saves them.</summary>
    public abstract class ParametersHolderBase
    {
        protected static ParametersHolderBase phInstance;
        protected Dictionary<string, ParameterItem> parameters = new Dictionary<string, ParameterItem>();

        public string this[string name]
        {
            get
            {
                ParameterItem item;
                return parameters.TryGetValue(name, out item) ? item.ParameterValue : null;
            }
            set
            {
                ParameterItem item;
                if (!parameters.TryGetValue(name, out item))
                    parameters.Add(name, item = new ParameterItem { ParameterName = name });
                item.ParameterValue = value;
                item.Modified = true;
            }
        }

        public abstract void Save();

        public abstract void Reload();
    }
}
