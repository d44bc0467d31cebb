// The client programs' side of the admin site's site-access (SAA) service (002's CyraliaSAAService.asmx):
// the company list and the addresses of the site's other services. The service's address is the client
// program's appSetting CyraliaSAAServiceUrl (e.g. http://127.0.0.1:8080/cyralia/CyraliaSAAService.asmx).
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Xml.Serialization;

namespace CalbeLor.SAA.Client
{
    /// <summary>A company of the site, as client programs list it.</summary>
    public class Company
    {
        public int CompanyNo { get; set; }
        public string CompanyName { get; set; }
    }

    /// <summary>The site's services; the names the service publishes are given in XmlEnum.</summary>
    public enum ServiceTypeEnum
    {
        [XmlEnum("AdminService")] Admin = 0,
        [XmlEnum("SAAService")] SAA = 1,
        [XmlEnum("CardProcessingAdminService")] CardProcessingAdmin = 2,
        [XmlEnum("AlertsService")] Alerts = 3,
        [XmlEnum("CardProcessingAppService")] CardProcessingApp = 4,
        [XmlEnum("SageHelp")] Help = 5,
        [XmlEnum("SageContent")] Content = 6,
    }

    public static class SAAClientAPI
    {
        // Read once: under Mono a later read in a second AppDomain can come back empty once System.Web is loaded.
        static readonly string ServiceUrl = ConfigurationManager.AppSettings["CyraliaSAAServiceUrl"];

        static WebService.SAAService Service()
        {
            string url = ServiceUrl;
            if (string.IsNullOrEmpty(url))
                throw new InvalidOperationException("The site-access service address is not configured (appSetting CyraliaSAAServiceUrl).");
            return new WebService.SAAService { Url = url };
        }

        /// <summary>The companies the user may open.</summary>
        public static List<Company> CompaniesGet(string userName)
        {
            var list = new List<Company>();
            using (WebService.SAAService service = Service())
            {
                WebService.SAACompany[] companies = service.GetCompanies(userName);
                if (companies == null)
                    throw new InvalidOperationException(service.ResultMessage ?? "The site-access service gave no company list.");
                foreach (WebService.SAACompany c in companies)
                    list.Add(new Company { CompanyNo = c.CompanyNumber, CompanyName = c.CompanyName });
            }
            return list;
        }

        /// <summary>The address of one of the site's services.</summary>
        public static string GetServiceAddress(ServiceTypeEnum service)
        {
            using (WebService.SAAService client = Service())
                return client.GetServiceAddress(service);
        }
    }
}

namespace CalbeLor.SAA.Client.WebService
{
    /// <summary>SOAP client of CyraliaSAAService.asmx (it publishes in the namespace below).</summary>
    [WebServiceBinding(Name = "CyraliaSAAServiceSoap", Namespace = Namespace)]
    public class SAAService : SoapHttpClientProtocol
    {
        public const string Namespace = "http://vendor.example/Site200/SAA";

        public SAAResultInfo ResultInfoValue;

        /// <summary>The message of the result header of the last call, when the service reported an error.</summary>
        public string ResultMessage { get { return ResultInfoValue == null ? null : ResultInfoValue.ResultID + ": " + ResultInfoValue.Message; } }

        [SoapHeader("ResultInfoValue", Direction = SoapHeaderDirection.Out)]
        [SoapDocumentMethod(Namespace + "/GetCompanies", RequestNamespace = Namespace, ResponseNamespace = Namespace)]
        public SAACompany[] GetCompanies(string userName)
        {
            return (SAACompany[])Invoke("GetCompanies", new object[] { userName })[0];
        }

        [SoapHeader("ResultInfoValue", Direction = SoapHeaderDirection.Out)]
        [SoapDocumentMethod(Namespace + "/GetServiceAddress", RequestNamespace = Namespace, ResponseNamespace = Namespace)]
        public string GetServiceAddress(ServiceTypeEnum service)
        {
            return (string)Invoke("GetServiceAddress", new object[] { service })[0];
        }
    }

    [XmlType(Namespace = SAAService.Namespace)]
    public class SAACompany
    {
        public int CompanyID;
        public int CompanyNumber;
        public string CompanyName;
    }

    [XmlRoot("ResultInfo", Namespace = SAAService.Namespace)]
    public class SAAResultInfo : SoapHeader
    {
        public string ResultID;
        public string Message;
    }
}
