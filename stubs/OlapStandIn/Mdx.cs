// Stand-in for an OLAP server (Analysis Services): a small MDX subset, parsed and evaluated over the
// fact rows of the cube data file.
//   [WITH {MEMBER name AS 'expr' [, SOLVE_ORDER = n] [, FORMAT_STRING = 'f'] | SET name AS 'expr'}]
//   SELECT [NON EMPTY] set [DIMENSION PROPERTIES ...] ON COLUMNS|ROWS|PAGES|SECTIONS|CHAPTERS|AXIS(n)|n, ...
//   FROM [cube] [WHERE tuple] [CELL PROPERTIES ...]
// Set functions: {..}, (..), *, .Members, .AllMembers, .Children, .Siblings, CrossJoin, NonEmptyCrossJoin,
// Union, Except, Intersect, Distinct, Hierarchize [POST], Filter, Subset, Head, Tail, TopCount, BottomCount,
// Order, Descendants, AddCalculatedMembers. Members: .Parent, .FirstChild, .LastChild, .Lead(n), .Lag(n), .CurrentMember,
// .DefaultMember. Values: numbers, strings, + - * /, comparisons, AND OR NOT, IIF, IsEmpty, Count, Sum,
// Avg, Min, Max, Aggregate, .Name, .UniqueName, .Caption, .Properties("..."), InStr, LCase.
//   UPDATE CUBE [cube] SET tuple = value [USE_allocation [BY expr]] and DRILLTHROUGH (WriteBack.cs).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

namespace OlapStandIn
{
    public class AxisData
    {
        public string Name;
        public List<OlapMember[]> Positions = new List<OlapMember[]>();
    }

    /// <summary>A query's answer: its axes, the slicer tuple and the cells, first axis varying fastest.</summary>
    public class CellSetData
    {
        public OlapCube Cube;
        public List<AxisData> Axes = new List<AxisData>();
        public AxisData FilterAxis;
        public object[] Values;
        public string[] FormattedValues;
        /// <summary>The cube's format of each cell (its FORMAT_STRING property), or null.</summary>
        public string[] FormatStrings;

        public int Ordinal(int[] coords)
        {
            int ord = 0, mul = 1;
            for (int i = 0; i < coords.Length; i++) { ord += coords[i] * mul; mul *= Axes[i].Positions.Count; }
            return ord;
        }
    }

    public class Expr
    {
        public string Kind;        // num, str, name, func, method, prop, set, tuple, op, neg, not
        public string Text;        // number/string text, function or operator name
        public List<string> Parts; // name parts
        public List<Expr> Args = new List<Expr>();
        public string Source;      // a definition's expression text
    }

    class MdxParser
    {
        readonly List<string> toks = new List<string>();
        int p;

        public MdxParser(string text)
        {
            int i = 0;
            while (i < text.Length)
            {
                char c = text[i];
                if (char.IsWhiteSpace(c)) { i++; continue; }
                if (c == '/' && i + 1 < text.Length && text[i + 1] == '/') { while (i < text.Length && text[i] != '\n') i++; continue; }
                if (c == '-' && i + 1 < text.Length && text[i + 1] == '-') { while (i < text.Length && text[i] != '\n') i++; continue; }
                int s = i;
                if (c == '[')
                {
                    i++;
                    while (i < text.Length && !(text[i] == ']' && (i + 1 >= text.Length || text[i + 1] != ']'))) i += text[i] == ']' ? 2 : 1;
                    i++;
                }
                else if (c == '"' || c == '\'')
                {
                    i++;
                    while (i < text.Length && !(text[i] == c && (i + 1 >= text.Length || text[i + 1] != c))) i += text[i] == c ? 2 : 1;
                    i++;
                }
                else if (char.IsDigit(c) || (c == '.' && i + 1 < text.Length && char.IsDigit(text[i + 1]) && (toks.Count == 0 || !IsOperand(toks[toks.Count - 1]))))
                    while (i < text.Length && (char.IsDigit(text[i]) || text[i] == '.' || text[i] == 'E' || text[i] == 'e')) i++;
                else if (char.IsLetter(c) || c == '_' || c == '@' || c == '$')
                    while (i < text.Length && (char.IsLetterOrDigit(text[i]) || text[i] == '_' || text[i] == '$')) i++;
                else if ((c == '<' || c == '>') && i + 1 < text.Length && (text[i + 1] == '=' || text[i + 1] == '>')) i += 2;
                else i++;
                toks.Add(text.Substring(s, i - s));
            }
        }

        static bool IsOperand(string t) { return t == "]" || t == ")" || t.StartsWith("[") || char.IsLetterOrDigit(t[0]); }

        public string Peek { get { return p < toks.Count ? toks[p] : ""; } }
        public bool AtEnd { get { return p >= toks.Count; } }
        public bool Is(string w) { return Names.Eq(Peek, w); }
        public bool Accept(string w) { if (Is(w)) { p++; return true; } return false; }
        public string Next() { return toks[p++]; }
        public void Expect(string w) { if (!Accept(w)) throw new OlapException("MDX syntax error: expected '" + w + "' near '" + Peek + "'."); }

        public static string Unquote(string t)
        {
            if (t.Length >= 2 && (t[0] == '"' || t[0] == '\'')) return t.Substring(1, t.Length - 2).Replace(new string(t[0], 2), t[0].ToString());
            return t;
        }

        public Expr Expression() { return Or(); }
        public Expr Term() { return Add(); }
        /// <summary>The tokens not read yet, as text.</summary>
        public string Rest() { string r = string.Join(" ", toks.Skip(p)); p = toks.Count; return r; }

        Expr Bin(string op, Expr a, Expr b) { Expr e = new Expr { Kind = "op", Text = op.ToUpperInvariant() }; e.Args.Add(a); e.Args.Add(b); return e; }

        Expr Or() { Expr e = And(); while (Is("OR") || Is("XOR")) e = Bin(Next(), e, And()); return e; }
        Expr And() { Expr e = Not(); while (Is("AND")) e = Bin(Next(), e, Not()); return e; }
        Expr Not()
        {
            if (Accept("NOT")) { Expr e = new Expr { Kind = "not" }; e.Args.Add(Not()); return e; }
            Expr a = Add();
            if (Peek == "=" || Peek == "<>" || Peek == "<" || Peek == ">" || Peek == "<=" || Peek == ">=") a = Bin(Next(), a, Add());
            return a;
        }
        Expr Add() { Expr e = Mul(); while (Peek == "+" || Peek == "-") e = Bin(Next(), e, Mul()); return e; }
        Expr Mul() { Expr e = Unary(); while (Peek == "*" || Peek == "/") e = Bin(Next(), e, Unary()); return e; }
        Expr Unary()
        {
            if (Accept("-")) { Expr e = new Expr { Kind = "neg" }; e.Args.Add(Unary()); return e; }
            return Postfix(Primary());
        }

        Expr Postfix(Expr e)
        {
            while (Peek == ".")
            {
                p++;
                string t = Next();
                if (t.StartsWith("["))
                {
                    if (e.Kind != "name") throw new OlapException("MDX syntax error near '" + t + "'.");
                    e.Parts.Add(t);
                    continue;
                }
                Expr m = new Expr { Kind = "method", Text = t.ToUpperInvariant() };
                m.Args.Add(e);
                if (Accept("(")) { if (!Accept(")")) { do m.Args.Add(Expression()); while (Accept(",")); Expect(")"); } }
                e = m;
            }
            return e;
        }

        Expr Primary()
        {
            string t = Next();
            if (t == "(")
            {
                Expr first = Expression();
                if (Accept(")")) return first;
                Expr tuple = new Expr { Kind = "tuple" };
                tuple.Args.Add(first);
                while (Accept(",")) tuple.Args.Add(Expression());
                Expect(")");
                return tuple;
            }
            if (t == "{")
            {
                Expr set = new Expr { Kind = "set" };
                if (!Accept("}")) { do set.Args.Add(Expression()); while (Accept(",")); Expect("}"); }
                return set;
            }
            if (t[0] == '"' || t[0] == '\'') return new Expr { Kind = "str", Text = Unquote(t) };
            if (char.IsDigit(t[0]) || t[0] == '.') return new Expr { Kind = "num", Text = t };
            if (t.StartsWith("[")) return new Expr { Kind = "name", Parts = new List<string> { t } };
            if (Peek == "(")
            {
                p++;
                Expr f = new Expr { Kind = "func", Text = t.ToUpperInvariant() };
                if (!Accept(")")) { do f.Args.Add(Expression()); while (Accept(",")); Expect(")"); }
                return f;
            }
            return new Expr { Kind = "name", Parts = new List<string> { t } };
        }
    }

    /// <summary>One MDX statement run against the session's current catalog.</summary>
    public partial class MdxQuery
    {
        /// <summary>
        /// The functions run here as the FUNCTIONS rowset lists them: name | interface, the kind of value it
        /// gives (the category 015 files it under) | parameter list, "(none)" for a method that takes none.
        /// </summary>
        public static readonly string[] Functions =
        {
            "MEMBERS|Set|(none)", "ALLMEMBERS|Set|(none)", "CHILDREN|Set|(none)", "SIBLINGS|Set|(none)",
            "CROSSJOIN|Set|Set1, Set2", "NONEMPTYCROSSJOIN|Set|Set1, Set2", "UNION|Set|Set1, Set2[, ALL]", "EXCEPT|Set|Set1, Set2",
            "INTERSECT|Set|Set1, Set2", "DISTINCT|Set|Set", "HIERARCHIZE|Set|Set[, POST]", "FILTER|Set|Set, Logical_Expression",
            "SUBSET|Set|Set, Start[, Count]", "HEAD|Set|Set[, Count]", "TAIL|Set|Set[, Count]", "TOPCOUNT|Set|Set, Count[, Numeric_Expression]",
            "BOTTOMCOUNT|Set|Set, Count[, Numeric_Expression]", "ORDER|Set|Set, Value_Expression[, ASC | DESC | BASC | BDESC]",
            "DESCENDANTS|Set|Member[, Level[, Flag]]", "ADDCALCULATEDMEMBERS|Set|Set",
            "PARENT|Member|(none)", "FIRSTCHILD|Member|(none)", "LASTCHILD|Member|(none)", "LEAD|Member|Index", "LAG|Member|Index",
            "CURRENTMEMBER|Member|(none)", "DEFAULTMEMBER|Member|(none)", "DIMENSION|Dimension|(none)", "HIERARCHY|Hierarchy|(none)",
            "LEVEL|Level|(none)", "NAME|String|(none)", "UNIQUENAME|String|(none)", "CAPTION|String|(none)", "PROPERTIES|String|Property_Name",
            "LCASE|String|String", "ORDINAL|Numeric|(none)", "VALUE|Numeric|(none)", "INSTR|Numeric|[Start, ]String1, String2",
            "COUNT|Numeric|Set[, EXCLUDEEMPTY]", "SUM|Numeric|Set[, Numeric_Expression]", "AVG|Numeric|Set[, Numeric_Expression]",
            "MIN|Numeric|Set[, Numeric_Expression]", "MAX|Numeric|Set[, Numeric_Expression]", "AGGREGATE|Numeric|Set[, Numeric_Expression]",
            "IIF|Numeric|Logical_Expression, True_Expression, False_Expression", "ISEMPTY|Logical|Value_Expression"
        };

        readonly OlapSession session;
        readonly string text;
        OlapCube cube;
        readonly Dictionary<string, List<OlapMember[]>> sets = new Dictionary<string, List<OlapMember[]>>(StringComparer.OrdinalIgnoreCase);
        readonly List<OlapMember> calcs = new List<OlapMember>();
        OlapMember[] context;
        int depth;
        readonly HashSet<OlapMember> evaluating = new HashSet<OlapMember>();

        public MdxQuery(OlapSession session, string text) { this.session = session; this.text = text; }

        public CellSetData Run()
        {
            MdxParser ps = new MdxParser(text);
            if (ps.Is("CREATE") || ps.Is("DROP") || ps.Is("ALTER"))
            {
                Ddl(ps);
                return null;
            }
            if (ps.Accept("UPDATE"))
            {
                Update(ps);
                return null;
            }
            if (ps.Accept("DRILLTHROUGH")) return DrillThrough(ps);
            List<Expr> withDefs = new List<Expr>();
            if (ps.Accept("WITH"))
                while (ps.Is("MEMBER") || ps.Is("SET"))
                    withDefs.Add(Definition(ps));
            ps.Expect("SELECT");
            List<Tuple<Expr, bool, int>> axes = new List<Tuple<Expr, bool, int>>();
            if (!ps.Is("FROM"))
            {
                do
                {
                    bool nonEmpty = false;
                    if (ps.Accept("NON")) { ps.Expect("EMPTY"); nonEmpty = true; }
                    Expr set = ps.Expression();
                    if (ps.Accept("DIMENSION") || ps.Is("PROPERTIES"))
                    {
                        ps.Expect("PROPERTIES");
                        while (!ps.Is("ON") && !ps.AtEnd) ps.Next();
                    }
                    ps.Expect("ON");
                    axes.Add(Tuple.Create(set, nonEmpty, AxisNumber(ps)));
                } while (ps.Accept(","));
            }
            ps.Expect("FROM");
            string cubeName = ps.Next();
            Prepare(FindCube(cubeName), withDefs);
            Expr where = null;
            if (ps.Accept("WHERE")) where = ps.Expression();
            if (ps.Accept("CELL")) { ps.Expect("PROPERTIES"); while (!ps.AtEnd) ps.Next(); }
            if (!ps.AtEnd) throw new OlapException("MDX syntax error near '" + ps.Peek + "'.");


            CellSetData result = new CellSetData { Cube = cube };
            OlapMember[] slicer = where == null ? new OlapMember[0] : Tuple1(Eval(where));
            foreach (OlapMember m in slicer) context[m.Dimension.Ordinal] = m;
            foreach (Tuple<Expr, bool, int> a in axes.OrderBy(a => a.Item3))
            {
                if (a.Item3 != result.Axes.Count) throw new OlapException("Axis numbers must start at 0 and have no gaps.");
                result.Axes.Add(new AxisData { Name = "Axis" + a.Item3, Positions = Set(Eval(a.Item1)) });
            }
            HashSet<OlapDimension> used = new HashSet<OlapDimension>(result.Axes.SelectMany(a => a.Positions.Take(1).SelectMany(t => t.Select(m => m.Dimension))));
            result.FilterAxis = new AxisData { Name = "FilterAxis" };
            result.FilterAxis.Positions.Add(cube.Dimensions.Where(d => !used.Contains(d)).Select(d => context[d.Ordinal]).ToArray());

            foreach (Tuple<Expr, bool, int> a in axes.Where(a => a.Item2))
                result.Axes[a.Item3].Positions = result.Axes[a.Item3].Positions.Where((t, i) => HasData(result, a.Item3, i)).ToList();
            int n = result.Axes.Aggregate(1, (x, a) => x * a.Positions.Count);
            result.Values = new object[n];
            result.FormattedValues = new string[n];
            result.FormatStrings = new string[n];
            for (int ord = 0; ord < n; ord++)
            {
                OlapMember[] coord = Coordinate(result, ord, -1, -1);
                result.Values[ord] = Cell(coord);
                result.FormattedValues[ord] = Format(result.Values[ord], coord);
                result.FormatStrings[ord] = coord.Where(m => m.FormatString != null).Select(m => m.FormatString).FirstOrDefault();
            }
            return result;
        }

        OlapCube FindCube(string name)
        {
            OlapCube c = session.CurrentCatalog.FindCube(name);
            if (c == null) throw new OlapException("Cube '" + Names.Strip(name) + "' does not exist in database '" + session.Catalog + "'.");
            return c;
        }

        /// <summary>
        /// Sets the cube and defines the session's calculated members and named sets for it, then
        /// the query's own (WITH); members before sets.
        /// </summary>
        internal MdxQuery Prepare(OlapCube cube, IEnumerable<Expr> withDefs)
        {
            this.cube = cube;
            context = cube.Dimensions.Select(d => d.DefaultMember).ToArray();
            List<Expr> defs = session.Definitions.Where(d => Names.Eq(d.Key, cube.Name)).Select(d => d.Value).Concat(withDefs).ToList();
            foreach (Expr def in defs.Where(d => d.Kind == "member")) calcs.Add(DefineMember(def));
            foreach (Expr def in defs.Where(d => d.Kind == "set")) sets[Names.Strip(string.Join(".", def.Parts))] = Set(Eval(def.Args[0]));
            return this;
        }

        internal List<OlapMember> CalculatedMembers { get { return calcs; } }

        /// <summary>MEMBER|SET name AS 'expr' [, SOLVE_ORDER = n] [, FORMAT_STRING = 'f']</summary>
        static Expr Definition(MdxParser ps)
        {
            bool isSet = ps.Next().Equals("SET", StringComparison.OrdinalIgnoreCase);
            Expr name = ps.Expression();
            if (name.Kind != "name") throw new OlapException("MDX syntax error: a name was expected after " + (isSet ? "SET" : "MEMBER") + ".");
            ps.Expect("AS");
            string t = ps.Peek;
            Expr def = new Expr { Kind = isSet ? "set" : "member", Parts = name.Parts, Source = t.StartsWith("'") ? MdxParser.Unquote(t) : null };
            if (t.StartsWith("'")) { ps.Next(); def.Args.Add(new MdxParser(def.Source).Expression()); }
            else def.Args.Add(ps.Expression());
            while (ps.Accept(","))
            {
                string prop = ps.Next().ToUpperInvariant();
                ps.Expect("=");
                string v = MdxParser.Unquote(ps.Next());
                if (v == "-") v += ps.Next();
                if (prop == "SOLVE_ORDER") def.Text = v;
                else if (prop == "FORMAT_STRING") def.Args.Add(new Expr { Kind = "str", Text = v });
            }
            return def;
        }

        /// <summary>
        /// CREATE [SESSION|USER|GLOBAL] MEMBER|SET [cube].name AS ..., DROP SESSION MEMBER|SET [cube].name,
        /// ALTER CUBE [cube] DROP MEMBER|SET name: definitions kept by the session for that cube.
        /// </summary>
        void Ddl(MdxParser ps)
        {
            string verb = ps.Next().ToUpperInvariant();
            string cubeName = null;
            if (verb == "ALTER")
            {
                ps.Expect("CUBE");
                cubeName = ps.Next();
                ps.Expect("DROP");
                verb = "DROP";
            }
            // USER scope (the engine's per-user definitions) is kept like SESSION: one user per connection here.
            else if (!ps.Accept("SESSION") && !ps.Accept("USER")) ps.Accept("GLOBAL");
            if (!ps.Is("MEMBER") && !ps.Is("SET")) throw new OlapException("MDX syntax error near '" + ps.Peek + "'.");
            Expr def;
            if (verb == "CREATE") def = Definition(ps);
            else
            {
                string kind = ps.Next().ToLowerInvariant();
                def = ps.Expression();
                def.Kind = kind;
            }
            if (!ps.AtEnd) throw new OlapException("MDX syntax error near '" + ps.Peek + "'.");
            if (cubeName == null)
            {
                cubeName = def.Parts[0];
                def.Parts = def.Parts.Skip(1).ToList();
            }
            OlapCube c = FindCube(cubeName);
            string key = string.Join(".", def.Parts);
            int found = session.Definitions.FindIndex(d => Names.Eq(d.Key, c.Name) && d.Value.Kind == def.Kind && Names.Eq(string.Join(".", d.Value.Parts), key));
            if (verb == "DROP")
            {
                if (found < 0) throw new OlapException("The " + def.Kind + " '" + key + "' is not defined in cube '" + c.Name + "'.");
                session.Definitions.RemoveAt(found);
                return;
            }
            Prepare(c, new[] { def });
            if (found >= 0) session.Definitions.RemoveAt(found);
            session.Definitions.Add(new KeyValuePair<string, Expr>(c.Name, def));
        }

        static int AxisNumber(MdxParser ps)
        {
            string t = ps.Next().ToUpperInvariant();
            switch (t)
            {
                case "COLUMNS": return 0;
                case "ROWS": return 1;
                case "PAGES": return 2;
                case "SECTIONS": return 3;
                case "CHAPTERS": return 4;
                case "AXIS": { ps.Expect("("); int n = int.Parse(ps.Next()); ps.Expect(")"); return n; }
                default: return int.Parse(t);
            }
        }

        OlapMember DefineMember(Expr def)
        {
            List<string> parts = def.Parts;
            OlapDimension dim = cube.FindDimension(parts[0]);
            if (dim == null) throw new OlapException("Calculated member '" + string.Join(".", parts) + "' names no dimension.");
            OlapMember parent = parts.Count > 2 ? Resolve(parts.Take(parts.Count - 1).ToList()) as OlapMember : null;
            string name = Names.Strip(parts[parts.Count - 1]);
            OlapLevel level = parent != null && parent.Level.Number + 1 < dim.Levels.Count ? dim.Levels[parent.Level.Number + 1] : parent != null ? parent.Level : dim.Levels[0];
            OlapMember m = new OlapMember
            {
                Name = name, Caption = name, UniqueName = (parent != null ? parent.UniqueName : dim.UniqueName) + ".[" + name + "]", Level = level, Parent = parent,
                Formula = def.Args[0], Expression = def.Source, SolveOrder = def.Text == null ? 0 : int.Parse(def.Text),
                FormatString = def.Args.Count > 1 ? def.Args[1].Text : null, Order = int.MaxValue - 1000 + calcs.Count, PostOrder = int.MaxValue - 1000 + calcs.Count
            };
            return m;
        }

        bool HasData(CellSetData r, int axis, int pos)
        {
            int others = r.Axes.Where((a, i) => i != axis).Aggregate(1, (x, a) => x * a.Positions.Count);
            for (int o = 0; o < others; o++)
                if (Cell(Coordinate(r, o, axis, pos)) != null) return true;
            return false;
        }

        /// <summary>The full coordinate of a cell; with fixAxis set, ord counts over the other axes only.</summary>
        OlapMember[] Coordinate(CellSetData r, int ord, int fixAxis, int fixPos)
        {
            OlapMember[] coord = (OlapMember[])context.Clone();
            for (int i = 0; i < r.Axes.Count; i++)
            {
                int idx;
                if (i == fixAxis) idx = fixPos;
                else { int c = r.Axes[i].Positions.Count; idx = ord % c; ord /= c; }
                foreach (OlapMember m in r.Axes[i].Positions[idx]) coord[m.Dimension.Ordinal] = m;
            }
            return coord;
        }

        object Cell(OlapMember[] coord)
        {
            // A calculated member met again while it is being evaluated (COUNT(set, EXCLUDEEMPTY)
            // inside a calculated measure) stands for its dimension's default member.
            if (evaluating.Count > 0)
            {
                coord = (OlapMember[])coord.Clone();
                for (int i = 0; i < coord.Length; i++)
                    if (evaluating.Contains(coord[i])) coord[i] = cube.Dimensions[i].DefaultMember;
            }
            OlapMember calc = coord.Where(m => m.IsCalculated).OrderByDescending(m => m.SolveOrder).FirstOrDefault();
            if (calc == null) return cube.Aggregate(coord);
            if (++depth > 64) { depth = 0; throw new OlapException("Infinite recursion in calculated member '" + calc.UniqueName + "'."); }
            OlapMember[] saved = context;
            context = coord;
            evaluating.Add(calc);
            try { return Scalar(Eval(calc.Formula)); }
            finally { context = saved; depth--; evaluating.Remove(calc); }
        }

        static string Format(object v, OlapMember[] coord)
        {
            if (v == null) return "";
            if (!(v is double)) return Convert.ToString(v, CultureInfo.InvariantCulture);
            string f = coord.Where(m => m.FormatString != null).Select(m => m.FormatString).FirstOrDefault();
            if (f == null || Names.Eq(f, "Standard")) f = Names.Eq(f, "Standard") ? "#,##0.00" : null;
            else if (Names.Eq(f, "Currency")) f = "C";
            else if (Names.Eq(f, "Percent")) f = "0.00%";
            return f == null ? ((double)v).ToString(CultureInfo.InvariantCulture) : ((double)v).ToString(f, CultureInfo.InvariantCulture);
        }

        // ---- name resolution ----

        object Resolve(List<string> parts)
        {
            string full = string.Join(".", parts);
            List<OlapMember[]> named;
            if (sets.TryGetValue(Names.Strip(full), out named)) return named;
            OlapMember calc = calcs.FirstOrDefault(c => Names.Eq(c.UniqueName, full));
            if (calc != null) return calc;
            OlapDimension dim = cube.FindDimension(parts[0]);
            if (dim == null) throw new OlapException("Unknown name '" + full + "' in cube '" + cube.Name + "'.");
            object cur = dim;
            for (int i = 1; i < parts.Count; i++)
            {
                string n = Names.Strip(parts[i]);
                object next = null;
                if (cur is OlapDimension)
                {
                    OlapDimension d = (OlapDimension)cur;
                    if (Names.Eq(d.Name, n) && parts.Count > 2) next = d;
                    next = next ?? d.Levels.FirstOrDefault(l => Names.Eq(l.Name, n)) ?? (object)calcs.FirstOrDefault(c => c.Dimension == d && c.Parent == null && Names.Eq(c.Name, n))
                        ?? d.AllMembers.FirstOrDefault(m => Names.Eq(m.Name, n)) ?? (Names.Eq(d.Name, n) ? (object)d : null);
                }
                else if (cur is OlapLevel)
                    next = ((OlapLevel)cur).Members.FirstOrDefault(m => Names.Eq(m.Name, n));
                else if (cur is OlapMember)
                    next = ((OlapMember)cur).Children.FirstOrDefault(m => Names.Eq(m.Name, n)) ?? (object)calcs.FirstOrDefault(c => c.Parent == cur && Names.Eq(c.Name, n));
                if (next == null) throw new OlapException("Unknown name '" + full + "' in cube '" + cube.Name + "'.");
                cur = next;
            }
            return cur;
        }

        // ---- evaluation ----

        object Eval(Expr e)
        {
            switch (e.Kind)
            {
                case "num": return double.Parse(e.Text, CultureInfo.InvariantCulture);
                case "str": return e.Text;
                case "name": return Resolve(e.Parts);
                case "tuple": return e.Args.Select(a => Member(Eval(a))).ToArray();
                case "set":
                    {
                        List<OlapMember[]> s = new List<OlapMember[]>();
                        foreach (Expr a in e.Args) s.AddRange(Set(Eval(a)));
                        return s;
                    }
                case "neg": { double? v = Number(Eval(e.Args[0])); return v.HasValue ? (object)(-v.Value) : null; }
                case "not": return !Bool(Eval(e.Args[0]));
                case "op": return Op(e);
                case "method": return Method(e);
                case "func": return Func(e);
            }
            throw new OlapException("MDX expression not supported.");
        }

        object Op(Expr e)
        {
            string op = e.Text;
            if (op == "AND") return Bool(Eval(e.Args[0])) && Bool(Eval(e.Args[1]));
            if (op == "OR") return Bool(Eval(e.Args[0])) || Bool(Eval(e.Args[1]));
            if (op == "XOR") return Bool(Eval(e.Args[0])) ^ Bool(Eval(e.Args[1]));
            object a = Eval(e.Args[0]), b = Eval(e.Args[1]);
            if (op == "*" && IsSetLike(a) && IsSetLike(b)) return Cross(Set(a), Set(b));
            if (op == "+" && a is List<OlapMember[]> && b is List<OlapMember[]>) return Set(a).Concat(Set(b)).ToList();
            if (a is string || b is string)
            {
                string sa = Convert.ToString(Scalar(a), CultureInfo.InvariantCulture), sb = Convert.ToString(Scalar(b), CultureInfo.InvariantCulture);
                switch (op)
                {
                    case "=": return Names.Eq(sa, sb);
                    case "<>": return !Names.Eq(sa, sb);
                    case "+": return sa + sb;
                }
                int c = string.Compare(sa, sb, StringComparison.OrdinalIgnoreCase);
                return op == "<" ? c < 0 : op == ">" ? c > 0 : op == "<=" ? c <= 0 : c >= 0;
            }
            double? x = Number(a), y = Number(b);
            switch (op)
            {
                case "+": return x.HasValue || y.HasValue ? (object)((x ?? 0) + (y ?? 0)) : null;
                case "-": return x.HasValue || y.HasValue ? (object)((x ?? 0) - (y ?? 0)) : null;
                case "*": return x.HasValue && y.HasValue ? (object)(x.Value * y.Value) : null;
                case "/": return x.HasValue && y.HasValue ? (object)(x.Value / y.Value) : null;
                case "=": return (x ?? 0) == (y ?? 0);
                case "<>": return (x ?? 0) != (y ?? 0);
                case "<": return (x ?? 0) < (y ?? 0);
                case ">": return (x ?? 0) > (y ?? 0);
                case "<=": return (x ?? 0) <= (y ?? 0);
                case ">=": return (x ?? 0) >= (y ?? 0);
            }
            throw new OlapException("Operator '" + op + "' not supported.");
        }

        object Method(Expr e)
        {
            object o = Eval(e.Args[0]);
            switch (e.Text)
            {
                case "MEMBERS":
                case "ALLMEMBERS":
                    {
                        IEnumerable<OlapMember> ms = o is OlapLevel ? ((OlapLevel)o).Members : Dim(o).AllMembers.OrderBy(m => m.Order);
                        IEnumerable<OlapMember> extra = e.Text == "ALLMEMBERS" ? calcs.Where(c => o is OlapLevel ? c.Level == o : c.Dimension == Dim(o)) : new OlapMember[0];
                        return ms.Concat(extra).Select(m => new[] { m }).ToList();
                    }
                case "CHILDREN": return Member(o).Children.Select(m => new[] { m }).ToList();
                case "SIBLINGS":
                    {
                        OlapMember m = Member(o);
                        return (m.Parent == null ? m.Level.Members : m.Parent.Children).Select(x => new[] { x }).ToList();
                    }
                case "PARENT": return Member(o).Parent;
                case "FIRSTCHILD": return Member(o).Children.FirstOrDefault();
                case "LASTCHILD": return Member(o).Children.LastOrDefault();
                case "LEAD":
                case "LAG":
                    {
                        OlapMember m = Member(o);
                        int i = m.Level.Members.IndexOf(m) + (e.Text == "LEAD" ? 1 : -1) * (int)(Number(Eval(e.Args[1])) ?? 0);
                        return i >= 0 && i < m.Level.Members.Count ? (object)m.Level.Members[i] : new List<OlapMember[]>();
                    }
                case "CURRENTMEMBER": return context[Dim(o).Ordinal];
                case "DEFAULTMEMBER": return Dim(o).DefaultMember;
                case "DIMENSION":
                case "HIERARCHY": return Dim(o);
                case "LEVEL": return Member(o).Level;
                case "NAME": return o is OlapMember ? ((OlapMember)o).Name : o is OlapLevel ? ((OlapLevel)o).Name : Dim(o).Name;
                case "UNIQUENAME": return o is OlapMember ? ((OlapMember)o).UniqueName : o is OlapLevel ? ((OlapLevel)o).UniqueName : Dim(o).UniqueName;
                case "CAPTION": return Member(o).Caption;
                case "ORDINAL": return (double)(o is OlapLevel ? ((OlapLevel)o).Number : Member(o).Ordinal);
                case "VALUE": return Scalar(o);
                case "PROPERTIES":
                    {
                        OlapMember m = Member(o);
                        string p = Convert.ToString(Eval(e.Args[1])).ToUpperInvariant();
                        switch (p)
                        {
                            case "NAME": case "KEY": case "MEMBER_NAME": return m.Name;
                            case "CAPTION": case "MEMBER_CAPTION": return m.Caption;
                            case "UNIQUE_NAME": case "MEMBER_UNIQUE_NAME": return m.UniqueName;
                            case "LEVEL_NUMBER": return (double)m.Level.Number;
                            case "CHILDREN_CARDINALITY": return (double)m.Children.Count;
                            case "PARENT_UNIQUE_NAME": return m.Parent == null ? null : m.Parent.UniqueName;
                        }
                        throw new OlapException("Property '" + p + "' not found.");
                    }
            }
            throw new OlapException("MDX function '" + e.Text + "' not supported.");
        }

        object Func(Expr e)
        {
            List<Expr> a = e.Args;
            switch (e.Text)
            {
                case "CROSSJOIN": return a.Skip(1).Aggregate(Set(Eval(a[0])), (s, x) => Cross(s, Set(Eval(x))));
                case "NONEMPTYCROSSJOIN":
                    {
                        List<Expr> sets = a.Where(x => x.Kind != "num").ToList();
                        List<OlapMember[]> s = sets.Skip(1).Aggregate(Set(Eval(sets[0])), (r, x) => Cross(r, Set(Eval(x))));
                        return s.Where(t => Cell(With(t)) != null).ToList();
                    }
                case "UNION":
                    {
                        bool all = a.Count > 2 && Keyword(a[2]) == "ALL";
                        List<OlapMember[]> s = Set(Eval(a[0])).Concat(Set(Eval(a[1]))).ToList();
                        return all ? s : Distinct(s);
                    }
                case "EXCEPT":
                    {
                        List<OlapMember[]> b = Set(Eval(a[1]));
                        return Set(Eval(a[0])).Where(t => !b.Any(x => Same(x, t))).ToList();
                    }
                case "INTERSECT":
                    {
                        List<OlapMember[]> b = Set(Eval(a[1]));
                        return Distinct(Set(Eval(a[0])).Where(t => b.Any(x => Same(x, t))).ToList());
                    }
                case "DISTINCT": return Distinct(Set(Eval(a[0])));
                case "ADDCALCULATEDMEMBERS":
                    {
                        List<OlapMember[]> s = Set(Eval(a[0]));
                        HashSet<OlapLevel> levels = new HashSet<OlapLevel>(s.Where(t => t.Length == 1).Select(t => t[0].Level));
                        return s.Concat(calcs.Where(c => levels.Contains(c.Level) && !s.Any(t => t[0] == c)).Select(c => new[] { c })).ToList();
                    }
                case "HIERARCHIZE":
                    {
                        bool post = a.Count > 1 && Keyword(a[1]) == "POST";
                        List<OlapMember[]> s = Set(Eval(a[0]));
                        return s.Select((t, i) => new { t, i }).OrderBy(x => x.t, Comparer<OlapMember[]>.Create((p, q) => Compare(p, q, post))).ThenBy(x => x.i).Select(x => x.t).ToList();
                    }
                case "FILTER": return Set(Eval(a[0])).Where(t => Bool(Under(t, a[1]))).ToList();
                case "SUBSET":
                    {
                        List<OlapMember[]> s = Set(Eval(a[0]));
                        int start = (int)(Number(Eval(a[1])) ?? 0);
                        int count = a.Count > 2 ? (int)(Number(Eval(a[2])) ?? 0) : s.Count;
                        return s.Skip(start).Take(count).ToList();
                    }
                case "HEAD": return Set(Eval(a[0])).Take(a.Count > 1 ? (int)(Number(Eval(a[1])) ?? 0) : 1).ToList();
                case "TAIL":
                    {
                        List<OlapMember[]> s = Set(Eval(a[0]));
                        int n = a.Count > 1 ? (int)(Number(Eval(a[1])) ?? 0) : 1;
                        return s.Skip(Math.Max(0, s.Count - n)).ToList();
                    }
                case "TOPCOUNT":
                case "BOTTOMCOUNT":
                    {
                        List<OlapMember[]> s = Set(Eval(a[0]));
                        int n = (int)(Number(Eval(a[1])) ?? 0);
                        Func<OlapMember[], double> key = t => Number(a.Count > 2 ? Under(t, a[2]) : Cell(With(t))) ?? double.MinValue;
                        return (e.Text == "TOPCOUNT" ? s.OrderByDescending(key) : s.OrderBy(key)).Take(n).ToList();
                    }
                case "ORDER":
                    {
                        List<OlapMember[]> s = Set(Eval(a[0]));
                        string dir = a.Count > 2 ? Keyword(a[2]) : "ASC";
                        bool desc = dir.EndsWith("DESC");
                        Func<OlapMember[], object> key = t => Scalar(Under(t, a[1]));
                        IComparer<object> cmp = Comparer<object>.Create((x, y) =>
                            x is string || y is string ? string.Compare(Convert.ToString(x), Convert.ToString(y), StringComparison.OrdinalIgnoreCase)
                            : (Number(x) ?? double.MinValue).CompareTo(Number(y) ?? double.MinValue));
                        return (desc ? s.OrderByDescending(key, cmp) : s.OrderBy(key, cmp)).ToList();
                    }
                case "DESCENDANTS": return Descendants(a);
                case "LCASE": return Convert.ToString(Scalar(Eval(a[0])), CultureInfo.InvariantCulture).ToLowerInvariant();
                case "INSTR":
                    {
                        // INSTR([start,] text, part): the 1-based place of part in text, 0 when absent.
                        int start = a.Count > 2 ? (int)(Number(Eval(a[0])) ?? 1) : 1;
                        string t = Convert.ToString(Scalar(Eval(a[a.Count - 2])), CultureInfo.InvariantCulture);
                        string part = Convert.ToString(Scalar(Eval(a[a.Count - 1])), CultureInfo.InvariantCulture);
                        return start > t.Length + 1 ? 0.0 : (double)(t.IndexOf(part, start - 1, StringComparison.Ordinal) + 1);
                    }
                case "IIF": return Bool(Eval(a[0])) ? Eval(a[1]) : Eval(a[2]);
                case "ISEMPTY": return Scalar(Eval(a[0])) == null;
                case "COUNT":
                    {
                        List<OlapMember[]> s = Set(Eval(a[0]));
                        bool exclude = a.Count > 1 && Keyword(a[1]) == "EXCLUDEEMPTY";
                        return (double)(exclude ? s.Count(t => Cell(With(t)) != null) : s.Count);
                    }
                case "SUM":
                case "AGGREGATE":
                case "AVG":
                case "MIN":
                case "MAX":
                    {
                        List<double> vs = Set(Eval(a[0])).Select(t => Number(a.Count > 1 ? Under(t, a[1]) : Cell(With(t)))).Where(v => v.HasValue).Select(v => v.Value).ToList();
                        if (vs.Count == 0) return null;
                        switch (e.Text)
                        {
                            case "AVG": return vs.Average();
                            case "MIN": return vs.Min();
                            case "MAX": return vs.Max();
                            default: return vs.Sum();
                        }
                    }
            }
            throw new OlapException("MDX function '" + e.Text + "' not supported.");
        }

        List<OlapMember[]> Descendants(List<Expr> a)
        {
            List<OlapMember[]> result = new List<OlapMember[]>();
            string flag = a.Count > 2 ? Keyword(a[2]) : null;
            foreach (OlapMember[] t in Set(Eval(a[0])))
            {
                OlapMember m = t[0];
                int target;
                if (a.Count < 2) { target = m.Level.Number; flag = flag ?? "SELF_AND_AFTER"; }
                else
                {
                    object l = Eval(a[1]);
                    target = l is OlapLevel ? ((OlapLevel)l).Number : m.Level.Number + (int)(Number(l) ?? 0);
                }
                flag = flag ?? "SELF";
                foreach (OlapMember x in m.Dimension.AllMembers.Where(x => x == m || m.IsAncestorOf(x)).OrderBy(x => x.Order))
                {
                    int n = x.Level.Number;
                    bool leaf = x.Children.Count == 0;
                    bool keep;
                    switch (flag)
                    {
                        case "AFTER": keep = n > target; break;
                        case "BEFORE": keep = n < target; break;
                        case "BEFORE_AND_AFTER": keep = n != target; break;
                        case "SELF_AND_AFTER": keep = n >= target; break;
                        case "SELF_AND_BEFORE": keep = n <= target; break;
                        case "SELF_BEFORE_AFTER": keep = true; break;
                        case "LEAVES": keep = leaf && n <= target; break;
                        default: keep = n == target; break;
                    }
                    if (keep) result.Add(new[] { x });
                }
            }
            return result;
        }

        /// <summary>Evaluates e with the members of t as the current members.</summary>
        object Under(OlapMember[] t, Expr e)
        {
            OlapMember[] saved = context;
            context = With(t);
            // A member or tuple is read as its cell while t is current.
            try { return Scalar(Eval(e)); }
            finally { context = saved; }
        }

        OlapMember[] With(OlapMember[] t)
        {
            OlapMember[] c = (OlapMember[])context.Clone();
            foreach (OlapMember m in t) c[m.Dimension.Ordinal] = m;
            return c;
        }

        static string Keyword(Expr e) { return e.Kind == "name" && e.Parts.Count == 1 ? Names.Strip(e.Parts[0]).ToUpperInvariant() : ""; }

        // ---- conversions ----

        static bool IsSetLike(object o) { return o is List<OlapMember[]> || o is OlapMember || o is OlapMember[]; }

        static List<OlapMember[]> Set(object o)
        {
            if (o is List<OlapMember[]>) return (List<OlapMember[]>)o;
            if (o is OlapMember[]) return new List<OlapMember[]> { (OlapMember[])o };
            if (o is OlapMember) return new List<OlapMember[]> { new[] { (OlapMember)o } };
            if (o is OlapLevel) return ((OlapLevel)o).Members.Select(m => new[] { m }).ToList();
            if (o is OlapDimension) return new List<OlapMember[]> { new[] { ((OlapDimension)o).DefaultMember } };
            throw new OlapException("A set was expected.");
        }

        static OlapMember[] Tuple1(object o)
        {
            if (o is OlapMember[]) return (OlapMember[])o;
            if (o is OlapMember) return new[] { (OlapMember)o };
            List<OlapMember[]> s = Set(o);
            if (s.Count != 1) throw new OlapException("The WHERE clause must name one tuple.");
            return s[0];
        }

        static OlapMember Member(object o)
        {
            if (o is OlapMember) return (OlapMember)o;
            if (o is OlapDimension) return ((OlapDimension)o).DefaultMember;
            if (o is OlapMember[] && ((OlapMember[])o).Length == 1) return ((OlapMember[])o)[0];
            throw new OlapException("A member was expected.");
        }

        static OlapDimension Dim(object o)
        {
            if (o is OlapDimension) return (OlapDimension)o;
            if (o is OlapLevel) return ((OlapLevel)o).Dimension;
            return Member(o).Dimension;
        }

        /// <summary>A member or tuple in a value context is the cell at that coordinate.</summary>
        object Scalar(object o)
        {
            if (o is OlapMember) return Cell(With(new[] { (OlapMember)o }));
            if (o is OlapMember[]) return Cell(With((OlapMember[])o));
            return o;
        }

        double? Number(object o)
        {
            o = Scalar(o);
            if (o == null) return null;
            if (o is bool) return (bool)o ? 1 : 0;
            if (o is string) { double d; return double.TryParse((string)o, NumberStyles.Any, CultureInfo.InvariantCulture, out d) ? d : (double?)null; }
            return Convert.ToDouble(o, CultureInfo.InvariantCulture);
        }

        bool Bool(object o)
        {
            o = Scalar(o);
            if (o is bool) return (bool)o;
            double? d = Number(o);
            return d.HasValue && d.Value != 0;
        }

        static List<OlapMember[]> Cross(List<OlapMember[]> a, List<OlapMember[]> b)
        {
            return a.SelectMany(x => b.Select(y => x.Concat(y).ToArray())).ToList();
        }

        static bool Same(OlapMember[] a, OlapMember[] b) { return a.Length == b.Length && a.Zip(b, (x, y) => x == y).All(v => v); }

        static List<OlapMember[]> Distinct(List<OlapMember[]> s)
        {
            List<OlapMember[]> r = new List<OlapMember[]>();
            foreach (OlapMember[] t in s) if (!r.Any(x => Same(x, t))) r.Add(t);
            return r;
        }

        static int Compare(OlapMember[] p, OlapMember[] q, bool post)
        {
            for (int i = 0; i < Math.Min(p.Length, q.Length); i++)
            {
                int c = post ? p[i].PostOrder.CompareTo(q[i].PostOrder) : p[i].Order.CompareTo(q[i].Order);
                if (c != 0) return c;
            }
            return 0;
        }
    }
}
