// Stand-in for the report server's web service (ReportService.asmx) that 015's report client
// (AlteRo.IASQLRS through AlteRo.ReportingService) calls. The real server can't be had: this .asmx
// service keeps the published items in a folder (web.config Catalog): a report-server folder is a
// folder, a report is <name>.rdl, a data source is <name>.rds. It answers only the calls the client
// makes; a report is rendered by Renderer from its parameters and its own text (no data set is run).
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Text;
using System.Web;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Xml;
using System.Xml.Serialization;

namespace ReportServer
{
    [WebService(Namespace = Ns.Rs)]
    [WebServiceBinding(Name = "ReportingServiceSoap", Namespace = Ns.Rs)]
    public class ReportService : WebService
    {
        const string ReportExt = ".rdl", DataSourceExt = ".rds";
        static readonly XmlSerializer _dsXml = new XmlSerializer(typeof(DataSourceDefinition));

        public SessionHeader SessionHeaderValue;

        /// <summary>The folder that holds the catalog; the item path "/A/B" is the entry A/B in it.</summary>
        public static string CatalogFolder
        {
            get
            {
                string f = Path.Combine(HttpRuntime.AppDomainAppPath, ConfigurationManager.AppSettings["Catalog"] ?? "App_Data/Catalog");
                Directory.CreateDirectory(f);
                return f;
            }
        }

        static string Local(string path)
        {
            string l = CatalogFolder;
            foreach (string part in (path ?? "/").Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries))
                l = Path.Combine(l, part);
            return l;
        }

        static string Join(string parent, string name)
        {
            return (parent == null || parent.TrimEnd('/').Length == 0 ? "" : "/" + parent.Trim('/')) + "/" + name;
        }

        static ItemTypeEnum TypeOf(string path)
        {
            string l = Local(path);
            if (Directory.Exists(l)) return ItemTypeEnum.Folder;
            if (File.Exists(l + ReportExt)) return ItemTypeEnum.Report;
            if (File.Exists(l + DataSourceExt)) return ItemTypeEnum.DataSource;
            return ItemTypeEnum.Unknown;
        }

        /// <summary>A fault with the server's error code in its detail, as the client reads it.</summary>
        internal static SoapException Fault(string code, string message)
        {
            XmlDocument d = new XmlDocument();
            XmlElement detail = d.CreateElement(SoapException.DetailElementName.Name, SoapException.DetailElementName.Namespace);
            XmlElement e = d.CreateElement("ErrorCode", Ns.Rs);
            e.InnerText = code;
            detail.AppendChild(e);
            e = d.CreateElement("Message", Ns.Rs);
            e.InnerText = message;
            detail.AppendChild(e);
            return new SoapException(message, SoapException.ClientFaultCode, "", detail);
        }

        static SoapException NotFound(string path)
        {
            return Fault("rsItemNotFound", "The item '" + path + "' cannot be found.");
        }

        /// <summary>Every call answers with the caller's session id, or a new one.</summary>
        void Session()
        {
            if (SessionHeaderValue == null) SessionHeaderValue = new SessionHeader();
            if (string.IsNullOrEmpty(SessionHeaderValue.SessionId)) SessionHeaderValue.SessionId = Guid.NewGuid().ToString("N");
        }

        [WebMethod]
        [SoapHeader("SessionHeaderValue", Direction = SoapHeaderDirection.InOut)]
        [SoapDocumentMethod(Ns.Rs + "/ListChildren", ParameterStyle = SoapParameterStyle.Wrapped)]
        [return: XmlArray("CatalogItems")]
        public CatalogItem[] ListChildren(string Item, bool Recursive)
        {
            Session();
            if (TypeOf(Item) != ItemTypeEnum.Folder) throw NotFound(Item);
            List<CatalogItem> items = new List<CatalogItem>();
            AddChildren(Item, Recursive, items);
            return items.ToArray();
        }

        static void AddChildren(string folder, bool recursive, List<CatalogItem> items)
        {
            string l = Local(folder);
            string[] dirs = Directory.GetDirectories(l);
            Array.Sort(dirs, StringComparer.OrdinalIgnoreCase);
            foreach (string d in dirs)
            {
                string path = Join(folder, Path.GetFileName(d));
                items.Add(Item(path, ItemTypeEnum.Folder));
                if (recursive) AddChildren(path, true, items);
            }
            string[] files = Directory.GetFiles(l);
            Array.Sort(files, StringComparer.OrdinalIgnoreCase);
            foreach (string f in files)
            {
                string ext = Path.GetExtension(f);
                if (ext == ReportExt || ext == DataSourceExt)
                    items.Add(Item(Join(folder, Path.GetFileNameWithoutExtension(f)), ext == ReportExt ? ItemTypeEnum.Report : ItemTypeEnum.DataSource));
            }
        }

        static CatalogItem Item(string path, ItemTypeEnum type)
        {
            CatalogItem c = new CatalogItem();
            c.Path = path;
            c.Name = path.Substring(path.LastIndexOf('/') + 1);
            c.Type = type;
            c.ID = path;
            return c;
        }

        [WebMethod]
        [SoapHeader("SessionHeaderValue", Direction = SoapHeaderDirection.InOut)]
        [SoapDocumentMethod(Ns.Rs + "/GetItemType", ParameterStyle = SoapParameterStyle.Wrapped)]
        [return: XmlElement("Type")]
        public ItemTypeEnum GetItemType(string Item)
        {
            Session();
            return TypeOf(Item);
        }

        /// <summary>
        /// Keeps the definition as &lt;name&gt;.rdl in its parent folder. A definition that is not XML
        /// is refused; a shared data source it names that is not in the catalog gives a warning.
        /// </summary>
        [WebMethod]
        [SoapHeader("SessionHeaderValue", Direction = SoapHeaderDirection.InOut)]
        [SoapDocumentMethod(Ns.Rs + "/CreateReport", ParameterStyle = SoapParameterStyle.Wrapped)]
        [return: XmlArray("Warnings")]
        public Warning[] CreateReport(string Report, string Parent, bool Overwrite, [XmlElement(DataType = "base64Binary")] byte[] Definition, Property[] Properties)
        {
            Session();
            string path = Join(Parent, Report);
            CheckCreate(Parent, path, ItemTypeEnum.Report, Overwrite);
            XmlDocument rdl = new XmlDocument();
            try
            {
                using (MemoryStream m = new MemoryStream(Definition ?? new byte[0]))
                    rdl.Load(m);
            }
            catch (XmlException ex)
            {
                throw Fault("rsInvalidReportDefinition", "The report definition is not valid. Details: " + ex.Message);
            }
            File.WriteAllBytes(Local(path) + ReportExt, Definition);

            List<Warning> warnings = new List<Warning>();
            foreach (XmlNode r in rdl.SelectNodes("//*[local-name()='DataSourceReference']"))
            {
                string ds = r.InnerText.StartsWith("/") ? r.InnerText : Join(Parent, r.InnerText);
                if (TypeOf(ds) != ItemTypeEnum.DataSource)
                {
                    Warning w = new Warning();
                    w.Code = "rsDataSourceReferenceNotPublished";
                    w.Severity = "Warning";
                    w.ObjectName = path;
                    w.ObjectType = "Report";
                    w.Message = "The report '" + path + "' refers to the shared data source '" + ds + "', which is not published.";
                    warnings.Add(w);
                }
            }
            return warnings.Count > 0 ? warnings.ToArray() : null;
        }

        static void CheckCreate(string parent, string path, ItemTypeEnum type, bool overwrite)
        {
            if (TypeOf(parent) != ItemTypeEnum.Folder) throw NotFound(parent);
            ItemTypeEnum now = TypeOf(path);
            if (now != ItemTypeEnum.Unknown && (now != type || !overwrite))
                throw Fault("rsItemAlreadyExists", "The item '" + path + "' already exists.");
        }

        [WebMethod]
        [SoapHeader("SessionHeaderValue", Direction = SoapHeaderDirection.InOut)]
        [SoapDocumentMethod(Ns.Rs + "/CreateDataSource", ParameterStyle = SoapParameterStyle.Wrapped)]
        public void CreateDataSource(string DataSource, string Parent, bool Overwrite, DataSourceDefinition Definition, Property[] Properties)
        {
            Session();
            string path = Join(Parent, DataSource);
            CheckCreate(Parent, path, ItemTypeEnum.DataSource, Overwrite);
            if (Definition == null || string.IsNullOrEmpty(Definition.Extension))
                throw Fault("rsMissingElement", "The data source definition has no Extension.");
            using (FileStream f = File.Create(Local(path) + DataSourceExt))
                _dsXml.Serialize(f, Definition);
        }

        [WebMethod]
        [SoapHeader("SessionHeaderValue", Direction = SoapHeaderDirection.InOut)]
        [SoapDocumentMethod(Ns.Rs + "/ListExtensions", ParameterStyle = SoapParameterStyle.Wrapped)]
        [return: XmlArray("Extensions")]
        public Extension[] ListExtensions(ExtensionTypeEnum ExtensionType)
        {
            Session();
            List<Extension> list = new List<Extension>();
            if (ExtensionType == ExtensionTypeEnum.Render || ExtensionType == ExtensionTypeEnum.All)
                foreach (string name in Renderer.Formats)
                {
                    Extension e = new Extension();
                    e.ExtensionType = ExtensionTypeEnum.Render;
                    e.Name = e.LocalizedName = name;
                    e.Visible = true;
                    list.Add(e);
                }
            return list.ToArray();
        }

        static Report Load(string path)
        {
            if (TypeOf(path) != ItemTypeEnum.Report) throw NotFound(path);
            XmlDocument rdl = new XmlDocument();
            rdl.Load(Local(path) + ReportExt);
            return new Report(path, rdl);
        }

        [WebMethod]
        [SoapHeader("SessionHeaderValue", Direction = SoapHeaderDirection.InOut)]
        [SoapDocumentMethod(Ns.Rs + "/GetReportParameters", ParameterStyle = SoapParameterStyle.Wrapped)]
        [return: XmlArray("Parameters")]
        public ReportParameter[] GetReportParameters(string Report, string HistoryID, bool ForRendering, ParameterValue[] Values, DataSourceCredentials[] Credentials)
        {
            Session();
            return Load(Report).Parameters(Values);
        }

        [WebMethod]
        [SoapHeader("SessionHeaderValue", Direction = SoapHeaderDirection.InOut)]
        [SoapDocumentMethod(Ns.Rs + "/Render", ParameterStyle = SoapParameterStyle.Wrapped)]
        [return: XmlElement("Result", DataType = "base64Binary")]
        public byte[] Render(string Report, string Format, string HistoryID, string DeviceInfo, ParameterValue[] Parameters, DataSourceCredentials[] Credentials, string ShowHideToggle,
            out string Encoding, out string MimeType, out ParameterValue[] ParametersUsed, out Warning[] Warnings, out string[] StreamIds)
        {
            Session();
            Report report = Load(Report);
            ParametersUsed = report.Values(Parameters);
            string url = Context.Request.Url.GetLeftPart(UriPartial.Authority) + Context.Request.ApplicationPath.TrimEnd('/');
            Renderer r = new Renderer(report, ParametersUsed, url);
            Warnings = null;
            StreamIds = new string[0];
            Encoding = "utf-8";
            switch (Format)
            {
                case "HTML4.0":
                    MimeType = "text/html";
                    return System.Text.Encoding.UTF8.GetBytes(r.Html());
                case "MHTML":
                    MimeType = "multipart/related";
                    return System.Text.Encoding.UTF8.GetBytes(r.Mhtml());
                case "EXCEL":
                    MimeType = "application/vnd.ms-excel";
                    Encoding = null;
                    return r.Xls();
            }
            throw Fault("rsUnknownRenderingExtension", "The rendering extension '" + Format + "' is not known.");
        }
    }
}
