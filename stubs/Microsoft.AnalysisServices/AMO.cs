// Stand-in for Analysis Management Objects (Microsoft.AnalysisServices): the Server, Database, Cube,
// Dimension and DimensionAttribute members that 035, 003, 034 and 037 call, over the stand-in OLAP
// server (stubs/OlapStandIn). The server named in Connect (a name, or a connection string's Data
// Source) is the path of the cube data file; each catalog in it is a database.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.Common;
using System.Linq;
using System.Xml;
using OlapStandIn;

namespace Microsoft.AnalysisServices
{
    public enum UpdateOptions
    {
        Default = 0,
        ExpandFull = 1,
        AlterDependents = 2,
    }

    /// <summary>Named objects kept in order; FindByName returns null when none matches.</summary>
    public class NamedCollection<T> : IEnumerable<T> where T : class
    {
        internal readonly List<T> Items = new List<T>();
        readonly Func<T, string> name;

        internal NamedCollection(Func<T, string> name) { this.name = name; }

        public T FindByName(string name) { return Items.FirstOrDefault(x => Names.Eq(this.name(x), name)); }
        public IEnumerator<T> GetEnumerator() { return Items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return Items.GetEnumerator(); }
    }

    public class DatabaseCollection : NamedCollection<Database> { internal DatabaseCollection() : base(d => d.Name) { } }
    public class CubeCollection : NamedCollection<Cube> { internal CubeCollection() : base(c => c.Name) { } }
    public class DimensionCollection : NamedCollection<Dimension> { internal DimensionCollection() : base(d => d.Name) { } }

    public class Server
    {
        OlapServer olap;
        readonly DatabaseCollection databases = new DatabaseCollection();

        public string Name { get; private set; }
        public bool Connected { get { return olap != null; } }

        public DatabaseCollection Databases
        {
            get
            {
                Check();
                return databases;
            }
        }

        public void Connect(string connectionString)
        {
            if (Connected) throw new InvalidOperationException("The client is already connected.");
            string source = connectionString;
            if (connectionString.Contains("="))
            {
                DbConnectionStringBuilder b = new DbConnectionStringBuilder { ConnectionString = connectionString };
                object v;
                if (!b.TryGetValue("Data Source", out v)) throw new OlapException("The connection string names no Data Source.");
                source = ((string)v).Trim();
            }
            olap = OlapServer.Open(source);
            Name = source;
            Refresh();
        }

        public void Disconnect() { Disconnect(true); }

        public void Disconnect(bool endSession)
        {
            Check();
            olap = null;
            databases.Items.Clear();
        }

        /// <summary>Reads the list of databases from the server again.</summary>
        public void Refresh()
        {
            Check();
            databases.Items.Clear();
            foreach (OlapCatalog c in olap.Catalogs) databases.Items.Add(new Database(c, olap));
        }

        /// <summary>
        /// Runs an XMLA script. The stand-in runs one kind: a Create command whose object is a
        /// database, which adds an empty database of that name. Any other command, or a database
        /// that exists already, gives a result carrying an error, as AMO reports a failed command.
        /// </summary>
        public XmlaResultCollection Execute(string command)
        {
            Check();
            XmlaResult r = new XmlaResult();
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(command);
            XmlNamespaceManager ns = new XmlNamespaceManager(doc.NameTable);
            ns.AddNamespace("ddl", "http://schemas.microsoft.com/analysisservices/2003/engine");
            XmlNode name = doc.SelectSingleNode("/ddl:Create/ddl:ObjectDefinition/ddl:Database/ddl:Name", ns);
            if (name == null)
                r.Messages.Add(new XmlaError("Only a Create command for a database is run by the stand-in OLAP server; process databases and cubes instead."));
            else if (olap.FindCatalog(name.InnerText) != null)
                r.Messages.Add(new XmlaError("The database '" + name.InnerText + "' already exists."));
            else
            {
                XmlNode description = name.ParentNode.SelectSingleNode("ddl:Description", ns);
                olap.Catalogs.Add(new OlapCatalog { Name = name.InnerText, Description = description == null ? null : description.InnerText });
                Refresh();
            }
            XmlaResultCollection results = new XmlaResultCollection();
            results.Add(r);
            return results;
        }

        void Check()
        {
            if (!Connected) throw new InvalidOperationException("The operation requires the client to be connected to the server.");
        }
    }

    public class XmlaResultCollection : List<XmlaResult>
    {
    }

    public class XmlaResult
    {
        public List<XmlaMessage> Messages = new List<XmlaMessage>();
    }

    public class XmlaMessage
    {
        public string Description { get; protected set; }
    }

    public class XmlaError : XmlaMessage
    {
        public XmlaError(string description) { Description = description; }
    }

    public class Database
    {
        OlapCatalog catalog;
        readonly OlapServer olap;
        readonly CubeCollection cubes = new CubeCollection();
        readonly DimensionCollection dimensions = new DimensionCollection();

        internal Database(OlapCatalog catalog, OlapServer olap)
        {
            this.catalog = catalog;
            this.olap = olap;
            Refresh();
        }

        public string Name { get { return catalog.Name; } }
        public string Description { get { return catalog.Description; } }
        public DateTime LastProcessed { get { return catalog.LastProcessed; } }
        public CubeCollection Cubes { get { return cubes; } }
        public DimensionCollection Dimensions { get { return dimensions; } }

        /// <summary>Reads the database's cubes and dimensions from the server again.</summary>
        public void Refresh()
        {
            cubes.Items.Clear();
            foreach (OlapCube c in catalog.Cubes) cubes.Items.Add(new Cube(c.Name, this));
            dimensions.Items.Clear();
            foreach (string d in catalog.DimensionNames) dimensions.Items.Add(new Dimension(d, this));
        }

        /// <summary>Sends the definitions changed on the client (dimension attributes) to the server.</summary>
        public void Update(UpdateOptions options)
        {
            foreach (Dimension d in dimensions) d.Update();
        }

        public void Process()
        {
            olap.Process(catalog);
            Refresh();
        }

        internal OlapCatalog Catalog { get { return catalog; } }
        internal OlapServer Olap { get { return olap; } }
    }

    public class Cube
    {
        internal Cube(string name, Database parent)
        {
            Name = name;
            Parent = parent;
        }

        public string Name { get; private set; }
        internal Database Parent { get; private set; }
        public DateTime LastProcessed { get { return Parent.Catalog.FindCube(Name).LastProcessed; } }

        /// <summary>The cube's definition holds nothing the client can change here.</summary>
        public void Update() { }

        public void Process()
        {
            Parent.Olap.Process(Parent.Catalog, Name);
        }
    }

    public class Dimension
    {
        readonly DimensionAttributeCollection attributes;

        internal Dimension(string name, Database parent)
        {
            Name = name;
            Parent = parent;
            attributes = new DimensionAttributeCollection(parent.Catalog.AttributesOf(name).Select(a => new DimensionAttribute(a)));
        }

        public string Name { get; private set; }
        internal Database Parent { get; private set; }
        public DimensionAttributeCollection Attributes { get { return attributes; } }

        internal void Update()
        {
            List<OlapAttribute> stored = Parent.Catalog.AttributesOf(Name);
            stored.Clear();
            stored.AddRange(attributes.Select(a => a.ToOlap()));
        }

        /// <summary>Processes every cube of the database that uses this dimension.</summary>
        public void Process()
        {
            string[] cubes = Parent.Catalog.Cubes.Where(c => c.FindDimension(Name) != null).Select(c => c.Name).ToArray();
            if (cubes.Length > 0) Parent.Olap.Process(Parent.Catalog, cubes);
        }
    }

    public class DimensionAttributeCollection : IEnumerable<DimensionAttribute>
    {
        readonly List<DimensionAttribute> items;

        internal DimensionAttributeCollection(IEnumerable<DimensionAttribute> items) { this.items = items.ToList(); }

        /// <summary>The attribute with this ID, ignoring case, or null.</summary>
        public DimensionAttribute Find(string id) { return items.FirstOrDefault(a => Names.Eq(a.ID, id)); }

        public DimensionAttribute Add(DimensionAttribute item)
        {
            if (Find(item.ID) != null) throw new InvalidOperationException("An attribute with ID '" + item.ID + "' already exists.");
            items.Add(item);
            return item;
        }

        public void Remove(DimensionAttribute item) { items.Remove(item); }

        public IEnumerator<DimensionAttribute> GetEnumerator() { return items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return items.GetEnumerator(); }
    }

    public class DimensionAttribute
    {
        public DimensionAttribute(string name, string id)
        {
            Name = name;
            ID = id;
            KeyColumns = new DataItemCollection();
        }

        internal DimensionAttribute(OlapAttribute a) : this(a.Name, a.ID)
        {
            foreach (string[] k in a.KeyColumns) KeyColumns.Add(k[0], k[1]);
        }

        public string Name { get; set; }
        public string ID { get; set; }
        public DataItemCollection KeyColumns { get; private set; }

        internal OlapAttribute ToOlap()
        {
            OlapAttribute a = new OlapAttribute { Name = Name, ID = ID };
            a.KeyColumns.AddRange(KeyColumns.Select(k => new[] { k.TableID, k.ColumnID }));
            return a;
        }
    }

    public class DataItemCollection : List<DataItem>
    {
        public DataItem Add(string tableId, string columnId)
        {
            DataItem d = new DataItem { TableID = tableId, ColumnID = columnId };
            Add(d);
            return d;
        }
    }

    public class DataItem
    {
        public string TableID { get; set; }
        public string ColumnID { get; set; }
    }
}
