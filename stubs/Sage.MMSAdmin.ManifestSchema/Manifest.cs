// Stand-in for the admin framework's add-on manifest schema (Sage.MMSAdmin.ManifestSchema): the
// manifest an add-on package carries (what it defines, requires and deploys), as XML. Called members only.
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;
using Sage.MMSAdmin.ManifestSchema.Common;

namespace Sage.MMSAdmin.ManifestSchema.Common
{
    /// <summary>What a feature's target opens.</summary>
    public enum TargetType
    {
        Unknown = 0,
        Form = 1,
        Report = 2,
        Web = 3,
        Workspace = 4,
        Program = 5,
        Action = 6,
    }
}

namespace Sage.MMSAdmin.ManifestSchema
{
    [XmlRoot("Manifest")]
    public class Manifest
    {
        public string Guid { get; set; }
        public string Name { get; set; }
        public string Version { get; set; }
        public string Description { get; set; }
        public string Author { get; set; }
        public string CreationDate { get; set; }
        public bool IsCyraliaCoreComponent { get; set; }
        public bool RequireAllClientsToBeLoggedOutDuringInstallation { get; set; }

        [XmlArrayItem("Dependency")]
        public List<Dependency> RequiresApplications { get; set; }

        [XmlArrayItem("Feature")]
        public List<Feature> DefinesFeatures { get; set; }

        [XmlArrayItem("Feature")]
        public List<Feature> RequiresFeatures { get; set; }

        [XmlArrayItem("File", typeof(File)), XmlArrayItem("ReportFile", typeof(ReportFile)),
         XmlArrayItem("ResourceFile", typeof(ResourceFile)), XmlArrayItem("DBScript", typeof(DBScript))]
        public List<File> Files { get; set; }

        [XmlArrayItem("DataSource")]
        public List<DataSource> DataSources { get; set; }

        [XmlArrayItem("DataModel")]
        public List<DataModel> DataModels { get; set; }
    }

    public enum DependencyType
    {
        Cyralia = 0,
        AddOn = 1,
    }

    /// <summary>A product (Cyralia) or add-on (by Guid) that must be present in one of the versions.</summary>
    public class Dependency
    {
        [XmlAttribute]
        public DependencyType Type { get; set; }

        [XmlAttribute]
        public string Guid { get; set; }

        [XmlArrayItem("Version")]
        public List<string> Versions { get; set; }
    }

    public class Feature
    {
        [XmlAttribute]
        public string Guid { get; set; }

        [XmlAttribute]
        public string Name { get; set; }

        [XmlAttribute]
        public string GroupPath { get; set; }

        [XmlArrayItem("Target")]
        public List<Target> Targets { get; set; }
    }

    public class Target
    {
        [XmlAttribute]
        public string Guid { get; set; }

        [XmlAttribute]
        public string Name { get; set; }

        [XmlAttribute]
        public TargetType Type { get; set; }

        [XmlAttribute]
        public string Action { get; set; }

        [XmlAttribute]
        public string Launcher { get; set; }

        [XmlAttribute]
        public string Description { get; set; }
    }

    /// <summary>Kinds of packaged file (the numbers are the add-on library's).</summary>
    public enum FileType
    {
        Unknown = 0,
        Report = 4, Bat = 5, SqlScript = 6, Bitmap = 7, Doc = 8, Email = 9, Catalog = 11, Workspace = 12,
        ContentParts = 13, QueryDefinition = 14, Action = 15, DataModel = 16, ReportAction = 17,
        ContentPartInfo = 18, IMReport = 19, Style = 20,
        SchemaScript = 21, Web, Code, Diary, MenuSetup, MenuLayoutSchema, MenuGraphics, SystemEvent,
        ObjectStore, AddinScript, Adaptor, WorkspaceLayout, FolderDefinition,
    }

    /// <summary>A file the package deploys; Path is its name inside the package.</summary>
    public class File
    {
        [XmlAttribute]
        public string Path { get; set; }

        [XmlAttribute]
        public FileType Type { get; set; }

        /// <summary>The same file: same type and path (case aside).</summary>
        public bool Equal(File other)
        {
            return other != null && Type == other.Type && string.Equals(Path, other.Path, System.StringComparison.OrdinalIgnoreCase);
        }
    }

    public class ReportFile : File
    {
        [XmlAttribute]
        public string RelativeDeploymentPath { get; set; }
    }

    public class ResourceFile : File
    {
        [XmlAttribute]
        public string RelativeDeploymentPath { get; set; }
    }

    /// <summary>A company-database script of an extension version.</summary>
    public class DBScript : File
    {
        [XmlAttribute]
        public int Version { get; set; }
    }

    public class DataSource
    {
        [XmlAttribute]
        public string Name { get; set; }

        [XmlAttribute]
        public bool UseCompanyConnectionString { get; set; }

        public string ConnectionString { get; set; }
    }

    public class DataModel
    {
        [XmlAttribute]
        public string Name { get; set; }

        [XmlAttribute]
        public string DataSourceName { get; set; }

        [XmlAttribute]
        public string FileName { get; set; }
    }

    public static class SchemaTools
    {
        public static Manifest DeserializeManifest(Stream stream)
        {
            return (Manifest)new XmlSerializer(typeof(Manifest)).Deserialize(stream);
        }

        public static byte[] SerializeManifest(Manifest manifest)
        {
            using (var ms = new MemoryStream())
            {
                new XmlSerializer(typeof(Manifest)).Serialize(ms, manifest);
                return ms.ToArray();
            }
        }
    }
}
