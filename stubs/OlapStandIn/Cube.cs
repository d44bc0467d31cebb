// Stand-in for an OLAP server (Analysis Services): the cube model that the ADODB, ADOMD and AMO
// stand-ins serve. The caller supplies the cube as an XML data file; every answer is computed from it.
//
// Data file format (element and attribute names are case-sensitive):
//   <Olap>
//     <Catalog Name="Shop" Description="...">
//       <Cube Name="Sales" Description="...">
//         <Dimension Name="Product">            one hierarchy of the same name, topped by [Product].[All Product]
//           <Level Name="Category"/>            levels from the top down
//           <Level Name="Item"/>
//           <Member Name="Bikes">               members nest as the levels do
//             <Member Name="Road"/>
//           </Member>
//         </Dimension>
//         <Measure Name="Amount" Aggregator="Sum" FormatString="#,##0.00"/>   Sum (default), Count, Min, Max
//         <Row Product="Road" Amount="10"/>     a fact row: dimension name = member name (leaf or any level),
//                                               measure name = number; a dimension left out counts under All only
//       </Cube>
//     </Catalog>
//   </Olap>
// Unique names: [Product].[All Product], [Product].[Bikes], [Product].[Bikes].[Road]; levels
// [Product].[(All)], [Product].[Category]; measures [Measures].[Amount].
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml;

namespace OlapStandIn
{
    public class OlapMember
    {
        public string Name;
        public string UniqueName;
        public string Caption;
        public OlapLevel Level;
        public OlapMember Parent;
        public List<OlapMember> Children = new List<OlapMember>();
        public int Order;          // place in the hierarchy, parents before children
        public int PostOrder;      // place with children before parents
        public int Ordinal;        // place within its level
        public string Aggregator;  // measures only
        public string FormatString;
        public Expr Formula;       // calculated members only
        public string Expression;
        public int SolveOrder;
        public OlapDimension Dimension { get { return Level.Dimension; } }
        public bool IsCalculated { get { return Formula != null; } }
        public bool IsAncestorOf(OlapMember m)
        {
            for (OlapMember p = m.Parent; p != null; p = p.Parent)
                if (p == this) return true;
            return false;
        }
    }

    public class OlapLevel
    {
        public string Name;
        public string UniqueName;
        public int Number;
        public OlapDimension Dimension;
        public List<OlapMember> Members = new List<OlapMember>();
    }

    public class OlapDimension
    {
        public string Name;
        public string UniqueName;
        public bool IsMeasures;
        public int Ordinal;
        public List<OlapLevel> Levels = new List<OlapLevel>();
        public OlapMember AllMember;
        public OlapMember DefaultMember { get { return AllMember ?? Levels[0].Members.FirstOrDefault(); } }
        public IEnumerable<OlapMember> AllMembers { get { return Levels.SelectMany(l => l.Members); } }
    }

    public class OlapFact
    {
        public OlapMember[] Keys;   // by dimension ordinal; null where the row names no member
        public double?[] Values;    // by measure ordinal
    }

    public class OlapCube
    {
        public string Name;
        public string Description;
        public OlapCatalog Catalog;
        public List<OlapDimension> Dimensions = new List<OlapDimension>();
        public List<OlapFact> Facts = new List<OlapFact>();
        public DateTime LastProcessed = DateTime.MinValue;
        public OlapDimension Measures { get { return Dimensions[0]; } }

        public OlapDimension FindDimension(string name)
        {
            string n = Names.Strip(name);
            return Dimensions.FirstOrDefault(d => Names.Eq(d.Name, n) || Names.Eq(d.UniqueName, name));
        }

        public IEnumerable<OlapMember> AllMembers { get { return Dimensions.SelectMany(d => d.AllMembers); } }

        /// <summary>Aggregates the fact rows that fall under every member of the coordinate.</summary>
        public object Aggregate(OlapMember[] coordinate)
        {
            OlapMember measure = coordinate[0];
            int mi = measure.Ordinal;
            string agg = (measure.Aggregator ?? "Sum").ToUpperInvariant();
            double result = 0;
            int count = 0;
            foreach (OlapFact f in Facts)
            {
                bool match = true;
                for (int d = 1; d < coordinate.Length && match; d++)
                {
                    OlapMember m = coordinate[d];
                    if (m == m.Dimension.AllMember) continue;
                    OlapMember k = f.Keys[d];
                    match = k != null && (k == m || m.IsAncestorOf(k));
                }
                if (!match) continue;
                double? v = f.Values[mi];
                if (agg == "COUNT") { count++; continue; }
                if (!v.HasValue) continue;
                if (count == 0) result = v.Value;
                else if (agg == "MIN") result = Math.Min(result, v.Value);
                else if (agg == "MAX") result = Math.Max(result, v.Value);
                else result += v.Value;
                count++;
            }
            if (count == 0) return null;
            return agg == "COUNT" ? (double)count : result;
        }
    }

    /// <summary>A dimension attribute as an administration client defines it: name, id and key columns.</summary>
    public class OlapAttribute
    {
        public string Name;
        public string ID;
        public List<string[]> KeyColumns = new List<string[]>();
    }

    public class OlapCatalog
    {
        public string Name;
        public string Description;
        public List<OlapCube> Cubes = new List<OlapCube>();
        public DateTime LastProcessed = DateTime.MinValue;
        /// <summary>Attributes by dimension name; they start as the dimension's levels and outlive processing.</summary>
        public Dictionary<string, List<OlapAttribute>> Attributes = new Dictionary<string, List<OlapAttribute>>(StringComparer.OrdinalIgnoreCase);

        /// <summary>The dimensions of all cubes, by name (the measures aside).</summary>
        public IEnumerable<string> DimensionNames
        {
            get { return Cubes.SelectMany(c => c.Dimensions.Skip(1)).Select(d => d.Name).Distinct(StringComparer.OrdinalIgnoreCase); }
        }

        public List<OlapAttribute> AttributesOf(string dimension)
        {
            List<OlapAttribute> list;
            if (!Attributes.TryGetValue(dimension, out list))
            {
                OlapDimension d = Cubes.Select(c => c.FindDimension(dimension)).FirstOrDefault(x => x != null);
                list = d == null ? new List<OlapAttribute>() : d.Levels.Skip(1).Select(l => new OlapAttribute { Name = l.Name, ID = l.Name }).ToList();
                Attributes[dimension] = list;
            }
            return list;
        }
        public OlapCube FindCube(string name)
        {
            string n = Names.Strip(name);
            return Cubes.FirstOrDefault(c => Names.Eq(c.Name, n));
        }
    }

    /// <summary>The stand-in server: the catalogs read from one data file.</summary>
    public class OlapServer
    {
        public const string Version = "8.0.0";
        public string DataFile;
        public List<OlapCatalog> Catalogs = new List<OlapCatalog>();

        static readonly Dictionary<string, OlapServer> loaded = new Dictionary<string, OlapServer>();

        /// <summary>
        /// Opens the server whose data file is named by the connection's Data Source; one
        /// instance per file, so processing and session state are seen by every connection.
        /// </summary>
        public static OlapServer Open(string dataFile)
        {
            string full = Path.GetFullPath(dataFile);
            lock (loaded)
            {
                OlapServer s;
                if (!loaded.TryGetValue(full, out s))
                {
                    if (!File.Exists(full)) throw new OlapException("Cannot connect to the server '" + dataFile + "': no such cube data file.");
                    s = new OlapServer { DataFile = full };
                    s.Load();
                    loaded[full] = s;
                }
                return s;
            }
        }

        public OlapCatalog FindCatalog(string name)
        {
            string n = Names.Strip(name);
            return Catalogs.FirstOrDefault(c => Names.Eq(c.Name, n));
        }

        void Load()
        {
            XmlDocument doc = new XmlDocument();
            doc.Load(DataFile);
            foreach (XmlElement ce in doc.DocumentElement.SelectNodes("Catalog"))
            {
                OlapCatalog cat = new OlapCatalog { Name = ce.GetAttribute("Name"), Description = ce.GetAttribute("Description") };
                Catalogs.Add(cat);
                foreach (XmlElement xe in ce.SelectNodes("Cube"))
                    cat.Cubes.Add(LoadCube(xe, cat));
            }
        }

        /// <summary>
        /// Processes a catalog's cubes (all, or those named): reads their members and fact rows
        /// again from the data file and stamps the time.
        /// </summary>
        public void Process(OlapCatalog cat, params string[] cubes)
        {
            XmlDocument doc = new XmlDocument();
            doc.Load(DataFile);
            DateTime now = DateTime.Now;
            foreach (XmlElement ce in doc.DocumentElement.SelectNodes("Catalog"))
            {
                if (!Names.Eq(ce.GetAttribute("Name"), cat.Name)) continue;
                cat.Description = ce.GetAttribute("Description");
                foreach (XmlElement xe in ce.SelectNodes("Cube"))
                {
                    if (cubes.Length > 0 && !cubes.Any(n => Names.Eq(n, xe.GetAttribute("Name")))) continue;
                    OlapCube fresh = LoadCube(xe, cat);
                    fresh.LastProcessed = now;
                    int i = cat.Cubes.FindIndex(c => Names.Eq(c.Name, fresh.Name));
                    if (i < 0) cat.Cubes.Add(fresh);
                    else cat.Cubes[i] = fresh;
                }
            }
            cat.LastProcessed = now;
        }

        static OlapCube LoadCube(XmlElement xe, OlapCatalog cat)
        {
            OlapCube cube = new OlapCube { Name = xe.GetAttribute("Name"), Description = xe.GetAttribute("Description"), Catalog = cat };
            OlapDimension measures = new OlapDimension { Name = "Measures", UniqueName = "[Measures]", IsMeasures = true };
            OlapLevel ml = new OlapLevel { Name = "MeasuresLevel", UniqueName = "[Measures].[MeasuresLevel]", Dimension = measures };
            measures.Levels.Add(ml);
            cube.Dimensions.Add(measures);
            foreach (XmlElement me in xe.SelectNodes("Measure"))
            {
                string name = me.GetAttribute("Name");
                ml.Members.Add(new OlapMember
                {
                    Name = name, Caption = name, UniqueName = "[Measures].[" + name + "]", Level = ml, Ordinal = ml.Members.Count,
                    Aggregator = me.HasAttribute("Aggregator") ? me.GetAttribute("Aggregator") : "Sum",
                    FormatString = me.HasAttribute("FormatString") ? me.GetAttribute("FormatString") : null
                });
            }
            foreach (XmlElement de in xe.SelectNodes("Dimension"))
            {
                string name = de.GetAttribute("Name");
                OlapDimension dim = new OlapDimension { Name = name, UniqueName = "[" + name + "]", Ordinal = cube.Dimensions.Count };
                OlapLevel all = new OlapLevel { Name = "(All)", UniqueName = dim.UniqueName + ".[(All)]", Dimension = dim };
                dim.Levels.Add(all);
                foreach (XmlElement le in de.SelectNodes("Level"))
                    dim.Levels.Add(new OlapLevel { Name = le.GetAttribute("Name"), UniqueName = dim.UniqueName + ".[" + le.GetAttribute("Name") + "]", Number = dim.Levels.Count, Dimension = dim });
                dim.AllMember = new OlapMember { Name = "All " + name, Caption = "All " + name, UniqueName = dim.UniqueName + ".[All " + name + "]", Level = all };
                all.Members.Add(dim.AllMember);
                AddMembers(de, dim.AllMember, dim, 1, dim.UniqueName);
                cube.Dimensions.Add(dim);
            }
            foreach (OlapDimension d in cube.Dimensions) Number(d);
            foreach (XmlElement re in xe.SelectNodes("Row"))
            {
                OlapFact f = new OlapFact { Keys = new OlapMember[cube.Dimensions.Count], Values = new double?[ml.Members.Count] };
                foreach (XmlAttribute a in re.Attributes)
                {
                    OlapMember m = ml.Members.FirstOrDefault(x => Names.Eq(x.Name, a.Name));
                    if (m != null) { f.Values[m.Ordinal] = double.Parse(a.Value, CultureInfo.InvariantCulture); continue; }
                    OlapDimension d = cube.FindDimension(a.Name);
                    if (d == null) throw new OlapException("Row names no dimension or measure '" + a.Name + "'.");
                    OlapMember k = d.AllMembers.Reverse().FirstOrDefault(x => Names.Eq(x.Name, a.Value));
                    if (k == null) throw new OlapException("Row names no member '" + a.Value + "' of dimension '" + d.Name + "'.");
                    f.Keys[d.Ordinal] = k;
                }
                cube.Facts.Add(f);
            }
            return cube;
        }

        static void AddMembers(XmlElement parentElement, OlapMember parent, OlapDimension dim, int depth, string prefix)
        {
            foreach (XmlElement e in parentElement.SelectNodes("Member"))
            {
                if (depth >= dim.Levels.Count) throw new OlapException("Member '" + e.GetAttribute("Name") + "' lies below the last level of '" + dim.Name + "'.");
                string name = e.GetAttribute("Name");
                OlapLevel level = dim.Levels[depth];
                OlapMember m = new OlapMember { Name = name, Caption = name, UniqueName = prefix + ".[" + name + "]", Level = level, Parent = parent, Ordinal = level.Members.Count };
                level.Members.Add(m);
                parent.Children.Add(m);
                AddMembers(e, m, dim, depth + 1, m.UniqueName);
            }
        }

        static void Number(OlapDimension d)
        {
            int pre = 0, post = 0;
            Action<OlapMember> walk = null;
            walk = m => { m.Order = pre++; foreach (OlapMember c in m.Children) walk(c); m.PostOrder = post++; };
            if (d.IsMeasures) foreach (OlapMember m in d.Levels[0].Members) walk(m);
            else walk(d.AllMember);
        }
    }

    public class OlapException : Exception
    {
        public OlapException(string message) : base(message) { }
    }

    public static class Names
    {
        public static bool Eq(string a, string b) { return string.Equals(a, b, StringComparison.OrdinalIgnoreCase); }
        public static string Strip(string name)
        {
            if (name != null && name.StartsWith("[") && name.EndsWith("]") && name.IndexOf("].[") < 0) return name.Substring(1, name.Length - 2);
            return name;
        }
    }
}
