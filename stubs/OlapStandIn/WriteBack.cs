// Stand-in for an OLAP server (Analysis Services): cell write-back (UPDATE CUBE) and DRILLTHROUGH over
// the fact rows of the cube data file.
using System;
using System.Collections.Generic;
using System.Linq;

namespace OlapStandIn
{
    public partial class MdxQuery
    {
        /// <summary>
        /// UPDATE [CUBE] [cube] SET tuple = value [USE_allocation [BY expr]] [, ...]. A leaf cell of a
        /// summed measure takes the new value as a delta row beside the facts, as a write-back table
        /// holds it; on a leaf every allocation comes to the same value.
        /// </summary>
        void Update(MdxParser ps)
        {
            ps.Accept("CUBE");
            Prepare(FindCube(ps.Next()), new Expr[0]);
            ps.Expect("SET");
            do
            {
                OlapMember[] coord = With(Tuple1(Eval(ps.Term())));
                ps.Expect("=");
                double? value = Number(Eval(ps.Expression()));
                if (ps.Peek.StartsWith("USE_", StringComparison.OrdinalIgnoreCase))
                {
                    ps.Next();
                    if (ps.Accept("BY")) ps.Expression();
                }
                OlapMember measure = coord[0];
                if (coord.Any(m => m.IsCalculated) || !Names.Eq(measure.Aggregator ?? "Sum", "Sum"))
                    throw new OlapException("UPDATE CUBE: the cell of '" + measure.UniqueName + "' can't be written back.");
                if (coord.Skip(1).Any(m => m.Children.Count > 0))
                    throw new OlapException("UPDATE CUBE: only leaf cells can be written back on this server.");
                OlapFact f = new OlapFact { Keys = (OlapMember[])coord.Clone(), Values = new double?[cube.Measures.Levels[0].Members.Count] };
                f.Keys[0] = null;
                f.Values[measure.Ordinal] = (value ?? 0) - (Number(cube.Aggregate(coord)) ?? 0);
                session.Write(cube, f);
            } while (ps.Accept(","));
            if (!ps.AtEnd) throw new OlapException("MDX syntax error near '" + ps.Peek + "'.");
        }

        /// <summary>
        /// DRILLTHROUGH [MAXROWS n] [FIRSTROWSET n] SELECT ... FROM [cube] [WHERE ...] [RETURN ...]: the fact
        /// rows under the one cell the SELECT names, one column per dimension (its lowest level) and
        /// per measure.
        /// </summary>
        CellSetData DrillThrough(MdxParser ps)
        {
            int maxRows = int.MaxValue, n;
            while (ps.Is("MAXROWS") || ps.Is("FIRSTROWSET"))
            {
                bool max = ps.Next().Equals("MAXROWS", StringComparison.OrdinalIgnoreCase);
                if (int.TryParse(ps.Peek, out n)) { ps.Next(); if (max && n > 0) maxRows = n; }
            }
            string select = ps.Rest();
            int ret = select.IndexOf(" RETURN ", StringComparison.OrdinalIgnoreCase);
            if (ret >= 0) select = select.Substring(0, ret);
            CellSetData cell = new MdxQuery(session, select).Run();
            if (cell == null || cell.Axes.Any(a => a.Positions.Count != 1))
                throw new OlapException("DRILLTHROUGH needs a query that names one cell.");
            cube = cell.Cube;
            OlapMember[] coord = cube.Dimensions.Select(d => d.DefaultMember).ToArray();
            foreach (OlapMember m in cell.FilterAxis.Positions[0].Concat(cell.Axes.SelectMany(a => a.Positions[0])))
                coord[m.Dimension.Ordinal] = m;
            if (coord.Any(m => m.IsCalculated)) throw new OlapException("DRILLTHROUGH can't drill on a calculated member.");

            List<OlapMember> measures = cube.Measures.Levels[0].Members;
            List<OlapDimension> dims = cube.Dimensions.Skip(1).ToList();
            AxisData columns = new AxisData { Name = "Axis0" };
            foreach (OlapDimension d in dims)
            {
                OlapLevel l = d.Levels[d.Levels.Count - 1];
                columns.Positions.Add(new[] { new OlapMember { Name = l.Name, Caption = l.Name, UniqueName = l.UniqueName, Level = l } });
            }
            foreach (OlapMember m in measures) columns.Positions.Add(new[] { m });
            List<OlapFact> facts = cube.Facts.Where(f => coord.Skip(1).All(m => m == m.Dimension.AllMember
                || (f.Keys[m.Dimension.Ordinal] != null && (f.Keys[m.Dimension.Ordinal] == m || m.IsAncestorOf(f.Keys[m.Dimension.Ordinal]))))).Take(maxRows).ToList();
            AxisData rows = new AxisData { Name = "Axis1" };
            List<object> values = new List<object>();
            foreach (OlapFact f in facts)
            {
                rows.Positions.Add(new OlapMember[0]);
                values.AddRange(dims.Select(d => f.Keys[d.Ordinal] == null ? null : (object)f.Keys[d.Ordinal].Name));
                values.AddRange(measures.Select(m => (object)f.Values[m.Ordinal]));
            }
            CellSetData result = new CellSetData { Cube = cube, Values = values.ToArray(), FilterAxis = new AxisData { Name = "FilterAxis" } };
            result.Axes.Add(columns);
            result.Axes.Add(rows);
            result.FilterAxis.Positions.Add(new OlapMember[0]);
            result.FormattedValues = result.Values.Select(v => Format(v, new OlapMember[0])).ToArray();
            return result;
        }
    }
}
