// Stand-in for the ERP business-object layer: the application object's install path and report service.
using System;
using System.Configuration;

namespace Sage.Accounting
{
    public class Application
    {
        /// <summary>The ERP's install folder: appSetting "Sage.Accounting.RootPath", else the program's folder.</summary>
        public static string RootPath
        {
            get { return ConfigurationManager.AppSettings["Sage.Accounting.RootPath"] ?? AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/', '\\'); }
        }

        public static Sage.Accounting.Reporting.ReportingService ReportingService
        {
            get { return new Sage.Accounting.Reporting.ReportingService(); }
        }
    }
}

namespace Sage.Accounting.OrderProcessing
{
    public enum LineTypeEnum { Standard, FreeText, Charge, Comment, Freight = Charge, Invenory = Standard }
}
