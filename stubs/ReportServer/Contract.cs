// Stand-in for the report server's web service: the message types of the calls that 015's report
// client (AlteRo.ReportingService) makes, in the service's XML namespace, written from that client.
using System.Web.Services.Protocols;
using System.Xml.Serialization;

namespace ReportServer
{
    public static class Ns
    {
        public const string Rs = "http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices";
    }

    [XmlType(Namespace = Ns.Rs)]
    [XmlRoot(Namespace = Ns.Rs, IsNullable = false)]
    public class SessionHeader : SoapHeader
    {
        public string SessionId;
        public bool IsNewExecution;
        [XmlIgnore]
        public bool IsNewExecutionSpecified;
    }

    [XmlType(Namespace = Ns.Rs)]
    public enum ItemTypeEnum { Unknown, Folder, Report, Resource, LinkedReport, DataSource }

    [XmlType(Namespace = Ns.Rs)]
    public enum ExtensionTypeEnum { Delivery, Render, Data, All }

    [XmlType(Namespace = Ns.Rs)]
    public enum CredentialRetrievalEnum { Prompt, Store, Integrated, None }

    [XmlType(Namespace = Ns.Rs)]
    public enum ParameterTypeEnum { Boolean, DateTime, Integer, Float, String }

    [XmlType(Namespace = Ns.Rs)]
    public enum ParameterStateEnum { HasValidValue, MissingValidValue, HasOutstandingDependencies, DynamicValuesUnavailable }

    [XmlType(Namespace = Ns.Rs)]
    public class CatalogItem
    {
        public string ID;
        public string Name;
        public string Path;
        public ItemTypeEnum Type;
        public string Description;
    }

    [XmlType(Namespace = Ns.Rs)]
    public class Property
    {
        public string Name;
        public string Value;
    }

    [XmlType(Namespace = Ns.Rs)]
    public class Warning
    {
        public string Code;
        public string Severity;
        public string ObjectName;
        public string ObjectType;
        public string Message;
    }

    [XmlType(Namespace = Ns.Rs)]
    public class Extension
    {
        public ExtensionTypeEnum ExtensionType;
        public string Name;
        public string LocalizedName;
        public bool Visible;
    }

    [XmlType(Namespace = Ns.Rs)]
    [XmlRoot(Namespace = Ns.Rs)]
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

    [XmlType(Namespace = Ns.Rs)]
    public class DataSourceCredentials
    {
        public string DataSourceName;
        public string UserName;
        public string Password;
    }

    [XmlType(Namespace = Ns.Rs)]
    public class ParameterValue
    {
        public string Name;
        public string Value;
        public string Label;
    }

    [XmlType(Namespace = Ns.Rs)]
    public class ValidValue
    {
        public string Label;
        public string Value;
    }

    [XmlType(Namespace = Ns.Rs)]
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
}
