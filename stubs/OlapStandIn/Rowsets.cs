// Stand-in for an OLAP server (Analysis Services): the schema rowsets (catalogs, cubes, dimensions,
// hierarchies, levels, measures, members, properties, sets, actions, functions), built from the
// cube data file and filtered by the OLE DB for OLAP restrictions in their usual order.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace OlapStandIn
{
    /// <summary>One open connection: the server, its current catalog and the MDX it runs.</summary>
    public class OlapSession
    {
        public OlapServer Server;
        public string Catalog;

        /// <summary>Calculated members and named sets created in this session, by cube name.</summary>
        public List<KeyValuePair<string, Expr>> Definitions = new List<KeyValuePair<string, Expr>>();

        public OlapSession(OlapServer server, string catalog)
        {
            Server = server;
            Catalog = string.IsNullOrEmpty(catalog) && server.Catalogs.Count > 0 ? server.Catalogs[0].Name : catalog;
        }

        public OlapCatalog CurrentCatalog
        {
            get
            {
                OlapCatalog c = Server.FindCatalog(Catalog);
                if (c == null) throw new OlapException("Database '" + Catalog + "' does not exist.");
                return c;
            }
        }

        public CellSetData Execute(string mdx)
        {
            return new MdxQuery(this, mdx).Run();
        }

        /// <summary>
        /// Rows written back in the open transaction. The rows join the cube's facts at once (other
        /// sessions read them uncommitted); a rollback takes them out again.
        /// </summary>
        List<KeyValuePair<OlapCube, OlapFact>> pending;

        public void BeginTransaction()
        {
            if (pending != null) throw new OlapException("A transaction is already open in this session.");
            pending = new List<KeyValuePair<OlapCube, OlapFact>>();
        }

        public void CommitTransaction()
        {
            if (pending == null) throw new OlapException("No transaction is open in this session.");
            pending = null;
        }

        public void RollbackTransaction()
        {
            if (pending == null) throw new OlapException("No transaction is open in this session.");
            lock (Server) foreach (KeyValuePair<OlapCube, OlapFact> w in pending) w.Key.Facts.Remove(w.Value);
            pending = null;
        }

        internal void Write(OlapCube cube, OlapFact fact)
        {
            lock (Server) cube.Facts.Add(fact);
            if (pending != null) pending.Add(new KeyValuePair<OlapCube, OlapFact>(cube, fact));
        }

        static readonly string[] Common = { "CATALOG_NAME", "SCHEMA_NAME", "CUBE_NAME" };

        static readonly Dictionary<string, string[][]> layouts = new Dictionary<string, string[][]>(StringComparer.OrdinalIgnoreCase)
        {
            // rowset: { columns, restriction columns }
            { "Catalogs", new[] { new[] { "CATALOG_NAME", "DESCRIPTION", "ROLES", "DATE_MODIFIED" }, new[] { "CATALOG_NAME" } } },
            { "Cubes", new[] { new[] { "CATALOG_NAME", "SCHEMA_NAME", "CUBE_NAME", "CUBE_TYPE", "CUBE_GUID", "CREATED_ON", "LAST_SCHEMA_UPDATE", "SCHEMA_UPDATED_BY", "LAST_DATA_UPDATE", "DATA_UPDATED_BY", "DESCRIPTION", "IS_DRILLTHROUGH_ENABLED", "IS_WRITE_ENABLED" }, Common } },
            { "Dimensions", new[] { new[] { "CATALOG_NAME", "SCHEMA_NAME", "CUBE_NAME", "DIMENSION_NAME", "DIMENSION_UNIQUE_NAME", "DIMENSION_GUID", "DIMENSION_CAPTION", "DIMENSION_ORDINAL", "DIMENSION_TYPE", "DIMENSION_CARDINALITY", "DEFAULT_HIERARCHY", "DESCRIPTION" },
                new[] { "CATALOG_NAME", "SCHEMA_NAME", "CUBE_NAME", "DIMENSION_NAME", "DIMENSION_UNIQUE_NAME" } } },
            { "Hierarchies", new[] { new[] { "CATALOG_NAME", "SCHEMA_NAME", "CUBE_NAME", "DIMENSION_UNIQUE_NAME", "HIERARCHY_NAME", "HIERARCHY_UNIQUE_NAME", "HIERARCHY_GUID", "HIERARCHY_CAPTION", "DIMENSION_TYPE", "HIERARCHY_CARDINALITY", "DEFAULT_MEMBER", "ALL_MEMBER", "DESCRIPTION" },
                new[] { "CATALOG_NAME", "SCHEMA_NAME", "CUBE_NAME", "DIMENSION_UNIQUE_NAME", "HIERARCHY_NAME", "HIERARCHY_UNIQUE_NAME" } } },
            { "Levels", new[] { new[] { "CATALOG_NAME", "SCHEMA_NAME", "CUBE_NAME", "DIMENSION_UNIQUE_NAME", "HIERARCHY_UNIQUE_NAME", "LEVEL_NAME", "LEVEL_UNIQUE_NAME", "LEVEL_GUID", "LEVEL_CAPTION", "LEVEL_NUMBER", "LEVEL_CARDINALITY", "LEVEL_TYPE", "DESCRIPTION" },
                new[] { "CATALOG_NAME", "SCHEMA_NAME", "CUBE_NAME", "DIMENSION_UNIQUE_NAME", "HIERARCHY_UNIQUE_NAME", "LEVEL_NAME", "LEVEL_UNIQUE_NAME" } } },
            { "Measures", new[] { new[] { "CATALOG_NAME", "SCHEMA_NAME", "CUBE_NAME", "MEASURE_NAME", "MEASURE_UNIQUE_NAME", "MEASURE_CAPTION", "MEASURE_GUID", "MEASURE_AGGREGATOR", "DATA_TYPE", "NUMERIC_PRECISION", "NUMERIC_SCALE", "MEASURE_UNITS", "DESCRIPTION", "EXPRESSION", "MEASURE_IS_VISIBLE", "DEFAULT_FORMAT_STRING", "MEASUREGROUP_NAME" },
                new[] { "CATALOG_NAME", "SCHEMA_NAME", "CUBE_NAME", "MEASURE_NAME", "MEASURE_UNIQUE_NAME" } } },
            { "Members", new[] { new[] { "CATALOG_NAME", "SCHEMA_NAME", "CUBE_NAME", "DIMENSION_UNIQUE_NAME", "HIERARCHY_UNIQUE_NAME", "LEVEL_UNIQUE_NAME", "LEVEL_NUMBER", "MEMBER_ORDINAL", "MEMBER_NAME", "MEMBER_UNIQUE_NAME", "MEMBER_TYPE", "MEMBER_GUID", "MEMBER_CAPTION", "CHILDREN_CARDINALITY", "PARENT_LEVEL", "PARENT_UNIQUE_NAME", "PARENT_COUNT", "DESCRIPTION", "EXPRESSION", "MEMBER_KEY", "IS_PLACEHOLDERMEMBER", "IS_DATAMEMBER" },
                new[] { "CATALOG_NAME", "SCHEMA_NAME", "CUBE_NAME", "DIMENSION_UNIQUE_NAME", "HIERARCHY_UNIQUE_NAME", "LEVEL_UNIQUE_NAME", "LEVEL_NUMBER", "MEMBER_NAME", "MEMBER_UNIQUE_NAME", "MEMBER_CAPTION", "MEMBER_TYPE", "TREE_OP" } } },
            { "Properties", new[] { new[] { "CATALOG_NAME", "SCHEMA_NAME", "CUBE_NAME", "DIMENSION_UNIQUE_NAME", "HIERARCHY_UNIQUE_NAME", "LEVEL_UNIQUE_NAME", "MEMBER_UNIQUE_NAME", "PROPERTY_TYPE", "PROPERTY_NAME", "PROPERTY_CAPTION", "DATA_TYPE", "DESCRIPTION" },
                new[] { "CATALOG_NAME", "SCHEMA_NAME", "CUBE_NAME", "DIMENSION_UNIQUE_NAME", "HIERARCHY_UNIQUE_NAME", "LEVEL_UNIQUE_NAME", "MEMBER_UNIQUE_NAME", "PROPERTY_TYPE", "PROPERTY_NAME" } } },
            { "Sets", new[] { new[] { "CATALOG_NAME", "SCHEMA_NAME", "CUBE_NAME", "SET_NAME", "SCOPE", "DESCRIPTION", "EXPRESSION", "DIMENSIONS" }, new[] { "CATALOG_NAME", "SCHEMA_NAME", "CUBE_NAME", "SET_NAME", "SCOPE" } } },
            { "Actions", new[] { new[] { "CATALOG_NAME", "SCHEMA_NAME", "CUBE_NAME", "ACTION_NAME", "ACTION_TYPE", "COORDINATE", "COORDINATE_TYPE", "ACTION_CAPTION", "DESCRIPTION", "CONTENT", "APPLICATION", "INVOCATION" },
                new[] { "CATALOG_NAME", "SCHEMA_NAME", "CUBE_NAME", "ACTION_NAME", "ACTION_TYPE", "COORDINATE", "COORDINATE_TYPE", "INVOCATION" } } },
            // One measure group per cube, named after it; a data file defines no KPIs.
            { "MeasureGroups", new[] { new[] { "CATALOG_NAME", "SCHEMA_NAME", "CUBE_NAME", "MEASUREGROUP_NAME", "DESCRIPTION", "IS_WRITE_ENABLED", "MEASUREGROUP_CAPTION" }, new[] { "CATALOG_NAME", "SCHEMA_NAME", "CUBE_NAME", "MEASUREGROUP_NAME" } } },
            { "Kpis", new[] { new[] { "CATALOG_NAME", "SCHEMA_NAME", "CUBE_NAME", "MEASUREGROUP_NAME", "KPI_NAME", "KPI_CAPTION", "KPI_DESCRIPTION", "KPI_DISPLAY_FOLDER", "KPI_VALUE", "KPI_GOAL", "KPI_STATUS", "KPI_TREND", "KPI_STATUS_GRAPHIC", "KPI_TREND_GRAPHIC", "KPI_WEIGHT", "KPI_CURRENT_TIME_MEMBER", "KPI_PARENT_KPI_NAME" },
                new[] { "CATALOG_NAME", "SCHEMA_NAME", "CUBE_NAME", "KPI_NAME" } } },
            { "Functions", new[] { new[] { "FUNCTION_NAME", "DESCRIPTION", "PARAMETER_LIST", "RETURN_TYPE", "ORIGIN", "INTERFACE_NAME", "LIBRARY_NAME" }, new[] { "LIBRARY_NAME" } } },
        };

        /// <summary>
        /// Builds the named schema rowset ("Cubes", "Members", ...) filtered by the restrictions,
        /// which follow the rowset's restriction columns in order; a null entry restricts nothing.
        /// </summary>
        public DataTable Rowset(string name, object[] restrictions)
        {
            string[][] layout;
            if (!layouts.TryGetValue(name, out layout)) throw new OlapException("Schema rowset '" + name + "' is not supported.");
            DataTable t = new DataTable(name);
            foreach (string c in layout[0]) t.Columns.Add(c, typeof(object));
            object[] r = new object[layout[1].Length];
            if (restrictions != null)
                for (int i = 0; i < restrictions.Length && i < r.Length; i++)
                    r[i] = restrictions[i] is DBNull ? null : restrictions[i];
            Func<string, object> R = col => r[Array.IndexOf(layout[1], col)];
            foreach (object[] row in Rows(name.ToUpperInvariant(), R))
            {
                bool keep = true;
                for (int i = 0; i < r.Length && keep; i++)
                {
                    if (r[i] == null || layout[1][i] == "TREE_OP" || (layout[1][i] == "MEMBER_UNIQUE_NAME" && R("TREE_OP") != null)) continue;
                    int ci = Array.IndexOf(layout[0], layout[1][i]);
                    keep = ci >= 0 && Names.Eq(Convert.ToString(row[ci]), Convert.ToString(r[i]));
                }
                if (keep) t.Rows.Add(row.Select(v => v ?? DBNull.Value).ToArray());
            }
            return t;
        }

        IEnumerable<OlapCube> Cubes(Func<string, object> R)
        {
            foreach (OlapCatalog cat in Server.Catalogs)
            {
                if (R("CATALOG_NAME") == null && !Names.Eq(cat.Name, Catalog)) continue;
                foreach (OlapCube c in cat.Cubes) yield return c;
            }
        }

        IEnumerable<object[]> Rows(string name, Func<string, object> R)
        {
            switch (name)
            {
                case "CATALOGS":
                    foreach (OlapCatalog c in Server.Catalogs)
                        yield return new object[] { c.Name, c.Description, null, c.LastProcessed };
                    break;
                case "CUBES":
                    foreach (OlapCube c in Cubes(R))
                        yield return new object[] { c.Catalog.Name, null, c.Name, "CUBE", null, null, null, null, c.LastProcessed, null, c.Description, true, false };
                    break;
                case "DIMENSIONS":
                    foreach (OlapCube c in Cubes(R))
                        foreach (OlapDimension d in c.Dimensions)
                            yield return new object[] { c.Catalog.Name, null, c.Name, d.Name, d.UniqueName, null, d.Name, d.Ordinal, d.IsMeasures ? 2 : 3, d.AllMembers.Count(), d.UniqueName, null };
                    break;
                case "HIERARCHIES":
                    foreach (OlapCube c in Cubes(R))
                        foreach (OlapDimension d in c.Dimensions)
                            yield return new object[] { c.Catalog.Name, null, c.Name, d.UniqueName, d.Name, d.UniqueName, null, d.Name, d.IsMeasures ? 2 : 3, d.AllMembers.Count(), d.DefaultMember == null ? null : d.DefaultMember.UniqueName, d.AllMember == null ? null : d.AllMember.UniqueName, null };
                    break;
                case "LEVELS":
                    foreach (OlapCube c in Cubes(R))
                        foreach (OlapDimension d in c.Dimensions)
                            foreach (OlapLevel l in d.Levels)
                                yield return new object[] { c.Catalog.Name, null, c.Name, d.UniqueName, d.UniqueName, l.Name, l.UniqueName, null, l.Name, l.Number, l.Members.Count, l.Number == 0 && !d.IsMeasures ? 1 : 0, null };
                    break;
                case "MEASURES":
                    foreach (OlapCube c in Cubes(R))
                        foreach (OlapMember m in c.Measures.Levels[0].Members)
                            yield return new object[] { c.Catalog.Name, null, c.Name, m.Name, m.UniqueName, m.Caption, null, Aggregator(m.Aggregator), 5, 15, 0, null, null, m.Expression, true, m.FormatString, c.Name };
                    break;
                case "MEMBERS":
                    foreach (OlapCube c in Cubes(R))
                        // The session's calculated members are listed whole, or alone when asked for by unique name (TREE_OP SELF).
                        foreach (OlapMember m in MembersFor(c, R).Concat(new MdxQuery(this, null).Prepare(c, new Expr[0]).CalculatedMembers.Where(x => R("TREE_OP") == null
                            || ((Convert.ToInt32(R("TREE_OP")) & 8) != 0 && Names.Eq(x.UniqueName, Convert.ToString(R("MEMBER_UNIQUE_NAME")))))))
                            yield return new object[] { c.Catalog.Name, null, c.Name, m.Dimension.UniqueName, m.Dimension.UniqueName, m.Level.UniqueName, m.Level.Number, m.Ordinal, m.Name, m.UniqueName,
                                m.IsCalculated ? 4 : m.Dimension.IsMeasures ? 3 : m.Parent == null && m.Dimension.AllMember == m ? 2 : 1, null, m.Caption, m.Children.Count,
                                m.Parent == null ? (object)null : m.Parent.Level.Number, m.Parent == null ? null : m.Parent.UniqueName, m.Parent == null ? 0 : 1, null, m.Expression, m.Name, false, false };
                    break;
                case "MEASUREGROUPS":
                    foreach (OlapCube c in Cubes(R))
                        yield return new object[] { c.Catalog.Name, null, c.Name, c.Name, c.Description, false, c.Name };
                    break;
                case "FUNCTIONS":
                    foreach (string[] f in MdxQuery.Functions.Select(x => x.Split('|')))
                        yield return new object[] { f[0], null, f[2], 0, 1, f[1], "MDX" };
                    break;
                case "SETS":
                    foreach (OlapCube c in Cubes(R))
                        foreach (Expr d in Definitions.Where(d => Names.Eq(d.Key, c.Name) && d.Value.Kind == "set").Select(d => d.Value))
                            yield return new object[] { c.Catalog.Name, null, c.Name, string.Join(".", d.Parts), 2, null, d.Source, null };
                    break;
                // No member properties, actions or KPIs are defined in a data file.
                case "PROPERTIES":
                case "ACTIONS":
                case "KPIS":
                    break;
            }
        }

        static IEnumerable<OlapMember> MembersFor(OlapCube c, Func<string, object> R)
        {
            object op = R("TREE_OP"), un = R("MEMBER_UNIQUE_NAME");
            if (op == null || un == null) return c.AllMembers;
            OlapMember m = c.AllMembers.FirstOrDefault(x => Names.Eq(x.UniqueName, Convert.ToString(un)));
            if (m == null) return new OlapMember[0];
            int flags = Convert.ToInt32(op);
            List<OlapMember> list = new List<OlapMember>();
            IEnumerable<OlapMember> dim = m.Dimension.AllMembers.OrderBy(x => x.Order);
            foreach (OlapMember x in dim)
            {
                if (((flags & 1) != 0 && x.Parent == m) ||
                    ((flags & 2) != 0 && x != m && x.Parent == m.Parent && x.Level == m.Level) ||
                    ((flags & 4) != 0 && x == m.Parent) ||
                    ((flags & 8) != 0 && x == m) ||
                    ((flags & 16) != 0 && m.IsAncestorOf(x)) ||
                    ((flags & 32) != 0 && x.IsAncestorOf(m)))
                    list.Add(x);
            }
            return list;
        }

        static int Aggregator(string a)
        {
            switch ((a ?? "Sum").ToUpperInvariant())
            {
                case "COUNT": return 2;
                case "MIN": return 3;
                case "MAX": return 4;
                default: return 1;
            }
        }
    }
}
