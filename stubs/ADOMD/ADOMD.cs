// Stand-in for the ADOMD COM library (ADO MD 2.x interop): the catalog, cube, cell set, axis,
// position, member, level and cell members that ValmeVex.AdomdProxy calls, answered by the
// stand-in OLAP server (stubs/OlapStandIn) through an open ADODB stand-in connection.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using OlapStandIn;
using MemberTypeEnum = Microsoft.AnalysisServices.AdomdClient.MemberTypeEnum;

namespace ADOMD
{
    public enum SchemaObjectTypeEnum
    {
        adschemaLevel = 3,
        adschemaMember = 4,
    }

    public class Catalog
    {
        ADODB.Connection connection;

        public object ActiveConnection
        {
            get { return connection; }
            set { connection = (ADODB.Connection)value; }
        }

        public CubeDefs CubeDefs
        {
            get
            {
                OlapSession s = connection.OpenSession;
                return new CubeDefs(s.CurrentCatalog.Cubes.Select(c => new CubeDef(c, s)).ToList());
            }
        }
    }

    public class CatalogClass : Catalog
    {
    }

    public class CubeDefs
    {
        readonly List<CubeDef> list;

        internal CubeDefs(List<CubeDef> list) { this.list = list; }

        public CubeDef this[object Index]
        {
            get
            {
                CubeDef c = Index is string ? list.FirstOrDefault(x => Names.Eq(x.Name, Names.Strip((string)Index))) : list[Convert.ToInt32(Index)];
                if (c == null) throw new IndexOutOfRangeException("Item cannot be found in the collection corresponding to the requested name or ordinal.");
                return c;
            }
        }

    }

    public class CubeDef
    {
        readonly OlapCube cube;
        readonly OlapSession session;

        internal CubeDef(OlapCube cube, OlapSession session)
        {
            this.cube = cube;
            this.session = session;
        }

        public string Name { get { return cube.Name; } }

        /// <summary>The level or member of this cube with the given unique name.</summary>
        public object GetSchemaObject(SchemaObjectTypeEnum eObjType, string bsUniqueName)
        {
            if (eObjType == SchemaObjectTypeEnum.adschemaLevel)
            {
                OlapLevel l = cube.Dimensions.SelectMany(d => d.Levels).FirstOrDefault(x => Names.Eq(x.UniqueName, bsUniqueName));
                if (l == null) throw new OlapException("Level '" + bsUniqueName + "' not found in cube '" + cube.Name + "'.");
                return new Level(l);
            }
            OlapMember m = cube.AllMembers.FirstOrDefault(x => Names.Eq(x.UniqueName, bsUniqueName));
            if (m == null) throw new OlapException("Member '" + bsUniqueName + "' not found in cube '" + cube.Name + "'.");
            return new Member(m, cube);
        }
    }

    public class Level
    {
        readonly OlapLevel level;

        internal Level(OlapLevel level) { this.level = level; }

        public ADODB.Properties Properties
        {
            get
            {
                return new ADODB.Properties(new Dictionary<string, object>
                {
                    { "DIMENSION_UNIQUE_NAME", level.Dimension.UniqueName },
                    { "HIERARCHY_UNIQUE_NAME", level.Dimension.UniqueName },
                    { "LEVEL_UNIQUE_NAME", level.UniqueName },
                    { "LEVEL_NAME", level.Name },
                    { "LEVEL_NUMBER", level.Number },
                });
            }
        }
    }

    public class Member
    {
        readonly OlapMember member;
        readonly OlapCube cube;

        readonly OlapMember next;

        internal Member(OlapMember member, OlapCube cube) : this(member, cube, null) { }

        /// <param name="next">the member of the same dimension at the next position of the axis, if any</param>
        internal Member(OlapMember member, OlapCube cube, OlapMember next)
        {
            this.member = member;
            this.cube = cube;
            this.next = next;
        }

        /// <summary>True when the next position of the axis holds a child of this member.</summary>
        public bool DrilledDown { get { return next != null && next.Parent == member; } }

        public string Name { get { return member.Name; } }
        public string UniqueName { get { return member.UniqueName; } }
        public string Caption { get { return member.Caption; } }
        public string Description { get { return ""; } }
        public int LevelDepth { get { return member.Level.Number; } }
        /// <summary>The unique name of the member's level.</summary>
        public string LevelName { get { return member.Level.UniqueName; } }
        public int ChildCount { get { return member.Children.Count; } }

        public MemberTypeEnum Type
        {
            get
            {
                if (member.IsCalculated) return MemberTypeEnum.Formula;
                if (member.Dimension.IsMeasures) return MemberTypeEnum.Measure;
                return member == member.Dimension.AllMember ? MemberTypeEnum.All : MemberTypeEnum.Regular;
            }
        }
    }

    public class Members : IEnumerable
    {
        readonly List<Member> list;

        internal Members(List<Member> list) { this.list = list; }

        public int Count { get { return list.Count; } }
        public Member this[object Index] { get { return Index is string ? list.First(m => Names.Eq(m.UniqueName, (string)Index)) : list[Convert.ToInt32(Index)]; } }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public interface ICellset
    {
        Axes Axes { get; }
        Axis FilterAxis { get; }
        int State { get; }
        void Open(object DataSource, object ActiveConnection);
        void Close();
    }

    /// <summary>The answer of one MDX SELECT; cells are addressed by ordinal or by one position per axis.</summary>
    public class Cellset : ICellset
    {
        CellSetData data;

        public int State { get { return data == null ? (int)ADODB.ObjectStateEnum.adStateClosed : (int)ADODB.ObjectStateEnum.adStateOpen; } }

        public void Open(object DataSource, object ActiveConnection)
        {
            data = ((ADODB.Connection)ActiveConnection).OpenSession.Execute((string)DataSource);
        }

        public void Close()
        {
            Data.ToString();
            data = null;
        }

        CellSetData Data
        {
            get
            {
                if (data == null) throw new InvalidOperationException("Operation is not allowed when the object is closed.");
                return data;
            }
        }

        public Axes Axes { get { return new Axes(Data.Axes.Select(a => new Axis(a, Data.Cube)).ToList()); } }
        public Axis FilterAxis { get { return new Axis(Data.FilterAxis, Data.Cube); } }

        public Cell this[params object[] idx]
        {
            get
            {
                int ordinal;
                if (idx.Length == 1) ordinal = Convert.ToInt32(idx[0]);
                else
                {
                    if (idx.Length != Data.Axes.Count) throw new ArgumentException("One position is needed for each axis.");
                    int[] coords = idx.Select(Convert.ToInt32).ToArray();
                    for (int i = 0; i < coords.Length; i++)
                        if (coords[i] < 0 || coords[i] >= Data.Axes[i].Positions.Count) throw new ArgumentOutOfRangeException("idx");
                    ordinal = Data.Ordinal(coords);
                }
                if (ordinal < 0 || ordinal >= Data.Values.Length) throw new ArgumentOutOfRangeException("idx");
                return new Cell(Data, ordinal);
            }
        }
    }

    public class CellsetClass : Cellset
    {
    }

    public class Axes
    {
        readonly List<Axis> list;

        internal Axes(List<Axis> list) { this.list = list; }

        public int Count { get { return list.Count; } }
        public Axis this[object Index] { get { return list[Convert.ToInt32(Index)]; } }
    }

    public class Axis
    {
        readonly AxisData axis;
        readonly OlapCube cube;

        internal Axis(AxisData axis, OlapCube cube)
        {
            this.axis = axis;
            this.cube = cube;
        }

        public string Name { get { return axis.Name; } }
        public Positions Positions
        {
            get { return new Positions(axis.Positions.Select((t, i) => new Position(t, i < axis.Positions.Count - 1 ? axis.Positions[i + 1] : null, i, cube)).ToList()); }
        }
    }

    public class Positions : IEnumerable
    {
        readonly List<Position> list;

        internal Positions(List<Position> list) { this.list = list; }

        public int Count { get { return list.Count; } }
        public Position this[object Index] { get { return list[Convert.ToInt32(Index)]; } }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class Position
    {
        readonly OlapMember[] tuple, next;
        readonly OlapCube cube;

        internal Position(OlapMember[] tuple, OlapMember[] next, int ordinal, OlapCube cube)
        {
            this.tuple = tuple;
            this.next = next;
            this.cube = cube;
            Ordinal = ordinal;
        }

        public int Ordinal { get; private set; }
        public Members Members { get { return new Members(tuple.Select((m, i) => new Member(m, cube, next == null ? null : next[i])).ToList()); } }
    }

    public class Cell
    {
        readonly CellSetData data;

        internal Cell(CellSetData data, int ordinal)
        {
            this.data = data;
            this.ordinal = ordinal;
        }

        readonly int ordinal;
        public object Value { get { return data.Values[ordinal]; } }
        public string FormattedValue { get { return data.FormattedValues[ordinal]; } }

        public ADODB.Properties Properties
        {
            get
            {
                return new ADODB.Properties(new Dictionary<string, object>
                {
                    { "VALUE", Value },
                    { "FORMATTED_VALUE", FormattedValue },
                    { "FORMAT_STRING", data.FormatStrings == null ? null : data.FormatStrings[ordinal] },
                    { "CELL_ORDINAL", ordinal },
                });
            }
        }
    }
}
