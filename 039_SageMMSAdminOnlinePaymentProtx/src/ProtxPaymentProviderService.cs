using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Net;
using System.Text;
using System.Web;
using Sage.MMSAdmin.Extensibility;

namespace Sage.MMSAdmin.OnlinePayment.Protx
{
    /// <summary>
    /// Client of the payment gateway. The gateway's addresses are appSettings of the host, or else of
    /// the plugin's own .dll.config: ProtxTestGatewayURL and ProtxLiveGatewayURL (where transactions
    /// are posted) and ProtxTestAdminURL and ProtxLiveAdminURL (its account administration). Administration requests
    /// are form posts answered by "Name=Value" lines, as transaction replies are.
    /// </summary>
    internal static class ProtxPaymentProviderService
    {
        /// <summary>The transaction types the gateway takes, all posted to its one service address.</summary>
        private static readonly string[] TransactionTypes = { "PAYMENT", "DEFERRED", "REFUND", "REPEAT", "REPEATDEFERRED", "RELEASE", "VOID", "ABORT" };

        private static string Setting(string name, bool live)
        {
            string key = "Protx" + (live ? "Live" : "Test") + name;
            string value = ConfigurationManager.AppSettings[key];
            if (value != null)
                return value;
            KeyValueConfigurationElement own = ConfigurationManager.OpenExeConfiguration(typeof(ProtxPaymentProviderService).Assembly.Location).AppSettings.Settings[key];
            return own == null ? null : own.Value;
        }

        private static URLResponseDetail URLs(bool live, IEnumerable<string> types)
        {
            var detail = new URLResponseDetail();
            string url = Setting("GatewayURL", live);
            if (string.IsNullOrEmpty(url))
            {
                detail.HasErrorOccurred = true;
                detail.ErrorMessage = "The gateway address is not configured (appSetting Protx" + (live ? "Live" : "Test") + "GatewayURL).";
                return detail;
            }
            var list = new List<PaymentProviderURL>();
            foreach (string type in types)
                list.Add(new PaymentProviderURL { TransactionType = type, ServiceURL = url });
            detail.VendorURLs = list.ToArray();
            return detail;
        }

        public static URLResponseDetail GetURLs(string adminUser, string adminPassword, string vendorName, bool live)
        {
            return URLs(live, TransactionTypes);
        }

        public static URLResponseDetail GetURLByTransactionType(string adminUser, string adminPassword, string vendorName, string transactionType, bool live)
        {
            if (Array.IndexOf(TransactionTypes, (transactionType ?? string.Empty).ToUpperInvariant()) < 0)
                return new URLResponseDetail { HasErrorOccurred = true, ErrorMessage = "Unknown transaction type " + transactionType };
            return URLs(live, new[] { transactionType.ToUpperInvariant() });
        }

        /// <summary>Has the gateway create a user with all rights on the vendor's account.</summary>
        public static ResponseDetail CreateFullRightsUser(string adminUser, string adminPassword, string vendorName, string userName, string userPassword, bool live)
        {
            var detail = new ResponseDetail();
            Dictionary<string, string> reply = Administer(detail, live, "AddUser", adminUser, adminPassword, vendorName,
                "&UserName=" + HttpUtility.UrlEncode(userName) + "&Password=" + HttpUtility.UrlEncode(userPassword) + "&Rights=ALL");
            return detail;
        }

        /// <summary>The merchant accounts of the vendor.</summary>
        public static MerchantAccountsResponseDetail GetMerchantAccounts(string adminUser, string adminPassword, string vendorName, bool live)
        {
            var detail = new MerchantAccountsResponseDetail();
            Dictionary<string, string> reply = Administer(detail, live, "GetMerchantAccounts", adminUser, adminPassword, vendorName, string.Empty);
            string accounts;
            if (reply != null && reply.TryGetValue("MerchantAccounts", out accounts))
                detail.MerchantAccounts = accounts.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
            return detail;
        }

        /// <summary>Posts one administration command; a reply whose Status is not OK is reported in the detail.</summary>
        private static Dictionary<string, string> Administer(ResponseDetail detail, bool live, string command, string adminUser, string adminPassword, string vendorName, string fields)
        {
            string url = Setting("AdminURL", live);
            if (string.IsNullOrEmpty(url))
            {
                detail.HasErrorOccurred = true;
                detail.ErrorMessage = "The gateway administration address is not configured (appSetting Protx" + (live ? "Live" : "Test") + "AdminURL).";
                return null;
            }
            string post = "Command=" + command + "&Vendor=" + HttpUtility.UrlEncode(vendorName) + "&AdminUser=" + HttpUtility.UrlEncode(adminUser)
                + "&AdminPassword=" + HttpUtility.UrlEncode(adminPassword) + fields;
            try
            {
                var request = (HttpWebRequest)WebRequest.Create(url);
                request.Method = "POST";
                request.ContentType = "application/x-www-form-urlencoded";
                request.Timeout = 60000;
                byte[] body = Encoding.ASCII.GetBytes(post);
                request.ContentLength = body.Length;
                using (Stream s = request.GetRequestStream())
                    s.Write(body, 0, body.Length);
                var reply = new Dictionary<string, string>();
                using (var reader = new StreamReader(request.GetResponse().GetResponseStream()))
                    foreach (string line in reader.ReadToEnd().Split(new[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries))
                    {
                        int eq = line.IndexOf('=');
                        if (eq > 0)
                            reply[line.Substring(0, eq)] = line.Substring(eq + 1);
                    }
                string status, statusDetail;
                reply.TryGetValue("Status", out status);
                reply.TryGetValue("StatusDetail", out statusDetail);
                if (status != "OK")
                {
                    detail.HasErrorOccurred = true;
                    detail.ErrorMessage = statusDetail;
                }
                return reply;
            }
            catch (WebException ex)
            {
                detail.HasErrorOccurred = true;
                detail.ErrorMessage = ex.Message;
                return null;
            }
        }
    }
}
