// Data layer stand-in: online-payment configurations (each names a payment-provider plugin and holds
// its settings), their company assignments, the payments service account, and site parameters.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Sage.MMSAdmin.AdminAPI;
using Sage.MMSAdmin.DBSchema;
using Sage.MMSAdmin.DBSchema.Others;
using Sage.MMSAdmin.DBSchema.Payments;
using Sage.MMSAdmin.Extensibility;

namespace Sage.MMSAdmin.DBLayer
{
    public class ServiceAccountTestResult
    {
        public string TestName;
        public bool Passed;

        public ServiceAccountTestResult() { }

        public ServiceAccountTestResult(string testName, bool passed)
        {
            TestName = testName;
            Passed = passed;
        }
    }

    public static class Payments
    {
        static ConfigDatabase Db { get { return Store.Db; } }

        public static PaymentConfiguration PaymentsGetList()
        {
            lock (Store.Sync)
                return Store.Fill(Store.Fill(new PaymentConfiguration(), "tblPaymentConfiguration", null), "tblPaymentCompany", null);
        }

        /// <summary>All configurations, with the company's assignment.</summary>
        public static PaymentConfiguration PaymentsGetListWithSelectedConfiguration(int companyID)
        {
            lock (Store.Sync)
                return Store.Fill(Store.Fill(new PaymentConfiguration(), "tblPaymentConfiguration", null), "tblPaymentCompany", r => Store.Int(r, "PaymentCompanyCompanyID") == companyID);
        }

        /// <summary>The company uses this configuration (0: none).</summary>
        public static void PaymentsCompanyAssignmentUpdate(int paymentConfigurationID, int companyID)
        {
            lock (Store.Sync)
            {
                Store.Get(Db.tblCompany, companyID);
                Store.Delete("tblPaymentCompany", r => Store.Int(r, "PaymentCompanyCompanyID") == companyID);
                if (paymentConfigurationID > 0)
                {
                    Store.Get(Db.tblPaymentConfiguration, paymentConfigurationID);
                    Users.AddLink("tblPaymentCompany", "PaymentCompanyPaymentConfigurationID", paymentConfigurationID, "PaymentCompanyCompanyID", companyID);
                }
            }
        }

        public static PaymentCompanies PaymentsGetAssignedCompanies()
        {
            lock (Store.Sync)
                return Store.Fill(Store.Fill(new PaymentCompanies(), "tblPaymentCompany", null), "tblCompany", null);
        }

        public static LockingInfo PaymentsAdd(PaymentConfiguration pay)
        {
            lock (Store.Sync)
            {
                DataRow row = Store.Insert(Db.tblPaymentConfiguration, pay.tblPaymentConfiguration[0]);
                return new LockingInfo((int)row["PaymentConfigurationID"], (byte[])row["OpLock"]);
            }
        }

        public static PaymentConfiguration PaymentsGetByID(int paymentID)
        {
            lock (Store.Sync)
                return Store.Fill(new PaymentConfiguration(), "tblPaymentConfiguration", r => Store.Int(r, "PaymentConfigurationID") == paymentID);
        }

        /// <summary>The names of the payment-provider plugins in the site's plugin folder.</summary>
        public static List<string> PaymentsGetTypes()
        {
            return Plugins.GetPluginsList<ISAAOnlinePaymentProviderPlugin>().Select(p => p.PluginName).ToList();
        }

        public static LockingInfo PaymentsUpdate(PaymentConfiguration pay)
        {
            lock (Store.Sync)
            {
                PaymentConfiguration.tblPaymentConfigurationRow values = pay.tblPaymentConfiguration[0];
                DataRow stored = Store.Get(Db.tblPaymentConfiguration, values.PaymentConfigurationID);
                Store.CheckLock(stored, values.IsOpLockNull() ? null : values.OpLock);
                return Store.Write(stored, values);
            }
        }

        public static void PaymentsDelete(LockingInfo info)
        {
            lock (Store.Sync)
            {
                DataRow stored = Store.Get(Db.tblPaymentConfiguration, info.ID);
                Store.CheckLock(stored, info.OpLock);
                Store.Delete("tblPaymentCompany", r => Store.Int(r, "PaymentCompanyPaymentConfigurationID") == info.ID);
                Store.Delete("tblPaymentConfiguration", r => Store.Int(r, "PaymentConfigurationID") == info.ID);
            }
        }

        public static void PaymentsUpdateRoleReferences(List<int> paymentIds, int roleId)
        {
            lock (Store.Sync)
                foreach (int id in paymentIds ?? new List<int>())
                {
                    DataRow stored = Store.Get(Db.tblPaymentConfiguration, id);
                    stored["PaymentConfigurationRefundRoleID"] = roleId;
                    Store.Stamp(stored);
                }
        }

        /// <summary>The site user the card-processing site logs on as.</summary>
        public static void PaymentsServiceAccountUpdate(string userName, string userPassword)
        {
            lock (Store.Sync)
            {
                Db.tblServiceAccount.Clear();
                var row = Db.tblServiceAccount.NewtblServiceAccountRow();
                row.UserLoginName = userName;
                row.UserPassword = userPassword;
                Db.tblServiceAccount.AddtblServiceAccountRow(row);
                Db.tblServiceAccount.AcceptChanges();
            }
        }

        /// <summary>The service account's name (the password is not handed out here).</summary>
        public static PaymentServiceAccountInfo PaymentsGetServiceAccount()
        {
            lock (Store.Sync)
            {
                var info = Store.Fill(new PaymentServiceAccountInfo(), "tblServiceAccount", null);
                foreach (PaymentServiceAccountInfo.tblServiceAccountRow r in info.tblServiceAccount)
                    r.SetUserPasswordNull();
                info.AcceptChanges();
                return info;
            }
        }

        public static UserCredentials PaymentsGetServiceAccountCredentials()
        {
            lock (Store.Sync)
            {
                if (Db.tblServiceAccount.Count == 0)
                    return null;
                var row = Db.tblServiceAccount[0];
                return new UserCredentials { LoginName = row.UserLoginName, Password = row.IsUserPasswordNull() ? null : row.UserPassword };
            }
        }

        /// <summary>Checks the account exists, is enabled and is not locked.</summary>
        public static void PaymentsTestServiceAccount(PaymentServiceAccountInfo account, out List<ServiceAccountTestResult> result)
        {
            result = new List<ServiceAccountTestResult>();
            var user = UserAccount.UserGetByName(account.tblServiceAccount[0].UserLoginName);
            result.Add(new ServiceAccountTestResult("User Exists", user != null));
            if (user == null)
                return;
            result.Add(new ServiceAccountTestResult("User Enabled", user.IsDisabledNull() || user.Disabled <= 0));
            result.Add(new ServiceAccountTestResult("User Not Locked", user.IsIsLockedNull() || user.IsLocked <= 0));
        }

        static ConfigDatabase.tblPaymentConfigurationRow ConfigurationOf(int companyNumber)
        {
            ConfigDatabase.tblCompanyRow company = Db.tblCompany.FirstOrDefault(c => (c.IsCompanyNumberNull() ? c.CompanyID : c.CompanyNumber) == companyNumber);
            if (company == null)
                ResultException.Throw(ResultCode.RecordNotFound, new Exception("company " + companyNumber));
            DataRow link = Store.Rows("tblPaymentCompany").FirstOrDefault(r => Store.Int(r, "PaymentCompanyCompanyID") == company.CompanyID);
            if (link == null)
                ResultException.Throw(ResultCode.RecordNotFound, new Exception("no payment configuration for company " + companyNumber));
            return (ConfigDatabase.tblPaymentConfigurationRow)Store.Get(Db.tblPaymentConfiguration, Store.Int(link, "PaymentCompanyPaymentConfigurationID"));
        }

        /// <summary>The company's provider plugin, given its stored settings.</summary>
        static ISAAOnlinePaymentProviderPlugin ProviderOf(int companyNumber)
        {
            string type, parameters;
            lock (Store.Sync)
            {
                var config = ConfigurationOf(companyNumber);
                type = config.PaymentConfigurationType;
                parameters = config.IsPaymentConfigurationParametersNull() ? null : config.PaymentConfigurationParameters;
            }
            ISAAOnlinePaymentProviderPlugin plugin = Plugins.CreatePlugin<ISAAOnlinePaymentProviderPlugin>(type);
            if (!string.IsNullOrEmpty(parameters))
                plugin.SetParameters(parameters);
            return plugin;
        }

        public static URLResponseDetail GetPaymentProviderURLsByCompanyID(int companyNumber)
        {
            return ProviderOf(companyNumber).GetURLs();
        }

        public static PaymentProviderURL GetPaymentURLByTransactionTypeByCompanyID(int companyNumber, string transactionType)
        {
            URLResponseDetail detail = ProviderOf(companyNumber).GetURLByTransactionType(transactionType);
            return detail == null || detail.VendorURLs == null || detail.VendorURLs.Length == 0 ? null : detail.VendorURLs[0];
        }

        public static MerchantAccountsResponseDetail GetMerchantAccountsByCompanyID(int companyNumber)
        {
            return ProviderOf(companyNumber).GetMerchantAccounts();
        }

        public static bool PaymentsIsLiveAccountByCompanyID(int companyNumber)
        {
            lock (Store.Sync)
            {
                var config = ConfigurationOf(companyNumber);
                return !config.IsPaymentConfigurationIsLiveNull() && config.PaymentConfigurationIsLive > 0;
            }
        }

        public static string PaymentsGetVendorNameByCompanyID(int companyNumber)
        {
            lock (Store.Sync)
            {
                var config = ConfigurationOf(companyNumber);
                return config.IsPaymentConfigurationVendorNameNull() ? null : config.PaymentConfigurationVendorName;
            }
        }

        public static string PaymentProviderName(int companyNumber)
        {
            lock (Store.Sync)
                return ConfigurationOf(companyNumber).PaymentConfigurationType;
        }
    }

    public static class Parameters
    {
        /// <summary>Name of the parameter holding the card-processing web service address.</summary>
        internal const string OnlinePaymentsAddress = "OnlinePaymentsAddress";

        public static ParametersList ParametersGetList()
        {
            lock (Store.Sync)
                return Store.Fill(new ParametersList(), "tblParameters", null);
        }

        /// <summary>Adds or replaces each parameter by name.</summary>
        public static void ParametersUpdate(ParametersList data)
        {
            lock (Store.Sync)
                foreach (ParametersList.tblParametersRow values in data.tblParameters)
                    Set(values.ParameterName, values.IsParameterValueNull() ? null : values.ParameterValue);
        }

        internal static LockingInfo Set(string name, string value)
        {
            DataRow stored = Store.Db.tblParameters.Rows.Find(name);
            if (stored == null)
            {
                stored = Store.Db.tblParameters.NewRow();
                stored["ParameterName"] = name;
                Store.Db.tblParameters.Rows.Add(stored);
            }
            stored["ParameterValue"] = (object)value ?? DBNull.Value;
            return Store.Stamp(stored);
        }

        internal static string Get(string name)
        {
            lock (Store.Sync)
            {
                DataRow stored = Store.Db.tblParameters.Rows.Find(name);
                return stored == null ? null : Store.Str(stored, "ParameterValue");
            }
        }

        /// <summary>Sets the card-processing web service address to the row's value.</summary>
        public static LockingInfo ParametersUpdateOnlinePaymentsAddress(ParametersList.tblParametersRow row)
        {
            lock (Store.Sync)
            {
                DataRow stored = Store.Db.tblParameters.Rows.Find(OnlinePaymentsAddress);
                if (stored != null)
                    Store.CheckLock(stored, row.IsOpLockNull() ? null : row.OpLock);
                return Set(OnlinePaymentsAddress, row.IsParameterValueNull() ? null : row.ParameterValue);
            }
        }
    }
}
