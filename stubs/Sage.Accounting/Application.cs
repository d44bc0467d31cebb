// Stand-in for the ERP business-object layer: the application object (install path, report service, the
// session with its companies, locks and allowed warnings). Sign-in is not rebuilt: Connect takes the user
// as given; the companies are the rows of the store's Company table.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Linq;
using Sage.Common.DataAccess;

namespace Sage.Accounting
{
    public partial class Application
    {
        private static readonly AllowableWarnings _allowableWarnings = new AllowableWarnings();
        private static int _lastSessionHandle;

        /// <summary>The ERP's install folder: appSetting "Sage.Accounting.RootPath", else the program's folder.</summary>
        public static string RootPath
        {
            get { return ConfigurationManager.AppSettings["Sage.Accounting.RootPath"] ?? AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/', '\\'); }
        }

        public static Sage.Accounting.Reporting.ReportingService ReportingService
        {
            get { return new Sage.Accounting.Reporting.ReportingService(); }
        }

        public static AllowableWarnings AllowableWarnings { get { return _allowableWarnings; } }

        public int SessionHandle { get; set; }

        public Company ActiveCompany { get; set; }

        public string UserName { get; private set; }

        public List<Company> Companies
        {
            get { return Store.Find<Company>(new Sage.ObjectStore.Query()); }
        }

        public void Connect(string userName, string password)
        {
            UserName = userName;
            SessionHandle = System.Threading.Interlocked.Increment(ref _lastSessionHandle);
        }

        public void Disconnect()
        {
            ActiveCompany = null;
            UserName = null;
        }

        /// <summary>Holds a business object for editing until the lock is disposed.</summary>
        public static Sage.Accounting.Common.ActiveLock Lock(BusinessObject item)
        {
            return new Sage.Accounting.Common.ActiveLock();
        }
    }

    /// <summary>A company of the ERP: a row of the Company table.</summary>
    public partial class Company : BusinessObject
    {
        public string Name { get { return Get<string>(); } set { Set(value); } }
    }

    /// <summary>The warnings that an operation on an object may pass instead of failing.</summary>
    public class AllowableWarnings
    {
        private readonly List<KeyValuePair<object, Type>> _allowed = new List<KeyValuePair<object, Type>>();

        public void Add(object item, Type warning) { lock (_allowed) _allowed.Add(new KeyValuePair<object, Type>(item, warning)); }

        public void Delete(object item, Type warning) { lock (_allowed) _allowed.Remove(new KeyValuePair<object, Type>(item, warning)); }

    }

    public enum EnumTradingAccountType { Customer, Supplier }

    public enum TraderPaymentDueFromEnum { InvoiceDate, EndOfInvoiceMonth }

    public enum CurrencyTransactionTypeEnum { Sales, Purchase, Quote }
}

namespace Sage.Accounting.OrderProcessing
{
    public enum LineTypeEnum { Standard, FreeText, Charge, Comment, FreeTextNotes, Heading, Footer, Freight = Charge, Invenory = Standard, EnumLineTypeStandard = Standard, EnumLineTypeComment = Comment, Item = Standard, Freetext = FreeText, EnumLineTypeFreeText = FreeText }
}
