// The SOAP client of the report server's web service (ReportService.asmx, namespace
// .../2003/12/reporting/reportingservices) in the form the web-reference generator gives: the
// calls and data types IASQLRS and IACatalogManager use. Its enums are in IACGlobals.cs.
namespace AlteRo
{
    using System.Web.Services;
    using System.Web.Services.Protocols;
    using System.Web.Services.Description;
    using System.Xml.Serialization;

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [WebServiceBinding(Name = "ReportingServiceSoap", Namespace = ReportingService.Ns)]
    public class ReportingService : SoapHttpClientProtocol
    {
        internal const string Ns = "http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices";

        public SessionHeader SessionHeaderValue;

        public ReportingService()
        {
            this.Url = "http://localhost/ReportServer/ReportService.asmx";
        }

        /// <remarks/>
        [SoapHeader("SessionHeaderValue", Direction = SoapHeaderDirection.InOut)]
        [SoapDocumentMethod(Ns + "/ListChildren", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        [return: XmlArray("CatalogItems")]
        public CatalogItem[] ListChildren(string Item, bool Recursive)
        {
            object[] results = this.Invoke("ListChildren", new object[] { Item, Recursive });
            return ((CatalogItem[])(results[0]));
        }

        /// <remarks/>
        [SoapHeader("SessionHeaderValue", Direction = SoapHeaderDirection.InOut)]
        [SoapDocumentMethod(Ns + "/GetItemType", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        [return: XmlElement("Type")]
        public ItemTypeEnum GetItemType(string Item)
        {
            object[] results = this.Invoke("GetItemType", new object[] { Item });
            return ((ItemTypeEnum)(results[0]));
        }

        /// <remarks/>
        [SoapHeader("SessionHeaderValue", Direction = SoapHeaderDirection.InOut)]
        [SoapDocumentMethod(Ns + "/CreateReport", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        [return: XmlArray("Warnings")]
        public Warning[] CreateReport(string Report, string Parent, bool Overwrite, [XmlElement(DataType = "base64Binary")] byte[] Definition, Property[] Properties)
        {
            object[] results = this.Invoke("CreateReport", new object[] { Report, Parent, Overwrite, Definition, Properties });
            return ((Warning[])(results[0]));
        }

        /// <remarks/>
        [SoapHeader("SessionHeaderValue", Direction = SoapHeaderDirection.InOut)]
        [SoapDocumentMethod(Ns + "/CreateDataSource", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public void CreateDataSource(string DataSource, string Parent, bool Overwrite, DataSourceDefinition Definition, Property[] Properties)
        {
            this.Invoke("CreateDataSource", new object[] { DataSource, Parent, Overwrite, Definition, Properties });
        }

        /// <remarks/>
        [SoapHeader("SessionHeaderValue", Direction = SoapHeaderDirection.InOut)]
        [SoapDocumentMethod(Ns + "/ListExtensions", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        [return: XmlArray("Extensions")]
        public Extension[] ListExtensions(ExtensionTypeEnum ExtensionType)
        {
            object[] results = this.Invoke("ListExtensions", new object[] { ExtensionType });
            return ((Extension[])(results[0]));
        }

        /// <remarks/>
        [SoapHeader("SessionHeaderValue", Direction = SoapHeaderDirection.InOut)]
        [SoapDocumentMethod(Ns + "/GetReportParameters", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        [return: XmlArray("Parameters")]
        public ReportParameter[] GetReportParameters(string Report, string HistoryID, bool ForRendering, ParameterValue[] Values, DataSourceCredentials[] Credentials)
        {
            object[] results = this.Invoke("GetReportParameters", new object[] { Report, HistoryID, ForRendering, Values, Credentials });
            return ((ReportParameter[])(results[0]));
        }

        /// <remarks/>
        [SoapHeader("SessionHeaderValue", Direction = SoapHeaderDirection.InOut)]
        [SoapDocumentMethod(Ns + "/Render", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        [return: XmlElement("Result", DataType = "base64Binary")]
        public byte[] Render(string Report, string Format, string HistoryID, string DeviceInfo, ParameterValue[] Parameters, DataSourceCredentials[] Credentials, string ShowHideToggle,
            out string Encoding, out string MimeType, out ParameterValue[] ParametersUsed, out Warning[] Warnings, out string[] StreamIds)
        {
            object[] results = this.Invoke("Render", new object[] { Report, Format, HistoryID, DeviceInfo, Parameters, Credentials, ShowHideToggle });
            Encoding = ((string)(results[1]));
            MimeType = ((string)(results[2]));
            ParametersUsed = ((ParameterValue[])(results[3]));
            Warnings = ((Warning[])(results[4]));
            StreamIds = ((string[])(results[5]));
            return ((byte[])(results[0]));
        }
    }

    /// <remarks/>
    [XmlType(Namespace = ReportingService.Ns)]
    [XmlRoot(Namespace = ReportingService.Ns, IsNullable = false)]
    public class SessionHeader : SoapHeader
    {
        public string SessionId;
        public bool IsNewExecution;
        [XmlIgnore]
        public bool IsNewExecutionSpecified;
    }

    /// <remarks/>
    [XmlType(Namespace = ReportingService.Ns)]
    public class CatalogItem
    {
        public string ID;
        public string Name;
        public string Path;
        public ItemTypeEnum Type;
        public string Description;
    }

    /// <remarks/>
    [XmlType(Namespace = ReportingService.Ns)]
    public class Property
    {
        public string Name;
        public string Value;
    }

    /// <remarks/>
    [XmlType(Namespace = ReportingService.Ns)]
    public class Warning
    {
        public string Code;
        public string Severity;
        public string ObjectName;
        public string ObjectType;
        public string Message;
    }

    /// <remarks/>
    [XmlType(Namespace = ReportingService.Ns)]
    public class Extension
    {
        public ExtensionTypeEnum ExtensionType;
        public string Name;
        public string LocalizedName;
        public bool Visible;
    }

    /// <remarks/>
    [XmlType(Namespace = ReportingService.Ns)]
    public class DataSourceDefinition
    {
        public string Extension;
        public string ConnectString;
        public bool UseOriginalConnectString;
        public bool OriginalConnectStringExpressionBased;
        public CredentialRetrievalEnum CredentialRetrieval;
        public bool WindowsCredentials;
        public bool ImpersonateUser;
        [XmlIgnore]
        public bool ImpersonateUserSpecified;
        public string Prompt;
        public string UserName;
        public string Password;
        public bool Enabled;
        [XmlIgnore]
        public bool EnabledSpecified;
    }

    /// <remarks/>
    [XmlType(Namespace = ReportingService.Ns)]
    public class DataSourceCredentials
    {
        public string DataSourceName;
        public string UserName;
        public string Password;
    }

    /// <remarks/>
    [XmlType(Namespace = ReportingService.Ns)]
    public class ParameterValue
    {
        public string Name;
        public string Value;
        public string Label;
    }

    /// <remarks/>
    [XmlType(Namespace = ReportingService.Ns)]
    public class ValidValue
    {
        public string Label;
        public string Value;
    }

    /// <remarks/>
    [XmlType(Namespace = ReportingService.Ns)]
    public class ReportParameter
    {
        public string Name;
        public ParameterTypeEnum Type;
        public bool Nullable;
        public bool AllowBlank;
        public bool MultiValue;
        public bool QueryParameter;
        public string Prompt;
        public bool PromptUser;
        [XmlIgnore]
        public bool PromptUserSpecified;
        [XmlArrayItem("Dependency")]
        public string[] Dependencies;
        public bool ValidValuesQueryBased;
        public ValidValue[] ValidValues;
        public bool DefaultValuesQueryBased;
        [XmlArrayItem("Value")]
        public string[] DefaultValues;
        public ParameterStateEnum State;
        public string ErrorMessage;
    }

    /// <summary>
    /// Keeps the report-server client for one server URL and lists the items of its folders.
    /// </summary>
    public class IACatalogManager
    {
        private ReportingService _rs;
        private System.Net.ICredentials _credentials;

        public System.Net.ICredentials Credentials
        {
            get { return _credentials; }
            set { _credentials = value; if (_rs != null) _rs.Credentials = value; }
        }

        /// <summary>
        /// Points the client at the report server: "http://host/ReportServer" reaches its
        /// ReportService.asmx.
        /// </summary>
        public void Connect(string url)
        {
            _rs = new ReportingService();
            _rs.Credentials = _credentials;
            _rs.Url = url.TrimEnd('/') + "/ReportService.asmx";
        }

        public ReportingService rs { get { return _rs; } }

        public CatalogItem[] ListChildren(string path)
        {
            return _rs.ListChildren(path, false);
        }
    }
}
