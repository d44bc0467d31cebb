// The client of the CRM's SOAP web service (logon, logoff, update), in the form the proxy generator writes;
// its address is the appSetting "Sage.Web.Services.DataObjects.CRM.WebServices.WebService".
namespace Sage.Web.Services.DataObjects.CRM.WebServices {
    using System.Configuration;
    using System.Web.Services;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;

    [WebServiceBinding(Name = "WebServiceSoap", Namespace = "http://tempuri.org/type")]
    [XmlInclude(typeof(ewarebase))]
    public class WebService : SoapHttpClientProtocol {

        public SessionHeader SessionHeaderValue;

        public WebService() {
            Url = ConfigurationManager.AppSettings["Sage.Web.Services.DataObjects.CRM.WebServices.WebService"];
        }

        [SoapDocumentMethod("http://tempuri.org/type/logon", RequestNamespace = "http://tempuri.org/type", ResponseNamespace = "http://tempuri.org/type", ParameterStyle = SoapParameterStyle.Wrapped)]
        public logonresult logon(string username, string password) {
            return (logonresult)Invoke("logon", new object[] { username, password })[0];
        }

        [SoapHeader("SessionHeaderValue")]
        [SoapDocumentMethod("http://tempuri.org/type/logoff", RequestNamespace = "http://tempuri.org/type", ResponseNamespace = "http://tempuri.org/type", ParameterStyle = SoapParameterStyle.Wrapped)]
        public logoffresult logoff(string sessionId) {
            return (logoffresult)Invoke("logoff", new object[] { sessionId })[0];
        }

        [SoapHeader("SessionHeaderValue")]
        [SoapDocumentMethod("http://tempuri.org/type/update", RequestNamespace = "http://tempuri.org/type", ResponseNamespace = "http://tempuri.org/type", ParameterStyle = SoapParameterStyle.Wrapped)]
        public updateresult update(string entityname, ewarebase[] records) {
            return (updateresult)Invoke("update", new object[] { entityname, records })[0];
        }
    }

    [XmlType(Namespace = "http://tempuri.org/type")]
    [XmlRoot(Namespace = "http://tempuri.org/type", IsNullable = false)]
    public class SessionHeader : SoapHeader {
        public string sessionId;
    }

    [XmlType(Namespace = "http://tempuri.org/type")]
    public class logonresult {
        public string sessionid;
    }

    [XmlType(Namespace = "http://tempuri.org/type")]
    public class logoffresult {
        public bool success;
    }

    [XmlType(Namespace = "http://tempuri.org/type")]
    public class updateresult {
        public bool updatesuccess;
    }

    [XmlType(Namespace = "http://tempuri.org/type")]
    [XmlInclude(typeof(orders))]
    public abstract class ewarebase {
    }

    [XmlType(Namespace = "http://tempuri.org/type")]
    public class orders : ewarebase {
        public int orderquoteid;
        [XmlIgnore]
        public bool orderquoteidSpecified;
        public string synchstatus;
    }
}
