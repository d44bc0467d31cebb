// Stand-in report server: one published report definition (RDL) as the service reads it - its
// parameters with their valid and default values, worked out from the values the caller sends, and
// the plain expressions of its text boxes (literals, Parameters!Name.Value/.Label, joined by & or +).
using System;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;

namespace ReportServer
{
    internal class Report
    {
        static readonly Regex _paramRef = new Regex(@"Parameters!(\w+)");
        internal readonly string Path;
        internal readonly XmlDocument Rdl;
        internal readonly string Name;

        internal Report(string path, XmlDocument rdl)
        {
            Path = path;
            Rdl = rdl;
            Name = path.Substring(path.LastIndexOf('/') + 1);
        }

        internal static XmlNode Child(XmlNode n, string name)
        {
            if (n == null) return null;
            foreach (XmlNode c in n.ChildNodes)
                if (c.LocalName == name) return c;
            return null;
        }

        internal static IEnumerable<XmlNode> Children(XmlNode n, string name)
        {
            if (n != null)
                foreach (XmlNode c in n.ChildNodes)
                    if (c.LocalName == name) yield return c;
        }

        internal static string Text(XmlNode n, string name)
        {
            XmlNode c = Child(n, name);
            return c == null ? null : c.InnerText;
        }

        /// <summary>The report's parameters as the server states them for these values.</summary>
        internal ReportParameter[] Parameters(ParameterValue[] values)
        {
            Dictionary<string, string> given = new Dictionary<string, string>();
            if (values != null)
                foreach (ParameterValue v in values)
                    if (v != null && v.Name != null) given[v.Name] = v.Value;

            List<ReportParameter> list = new List<ReportParameter>();
            Dictionary<string, ValidValue> current = new Dictionary<string, ValidValue>();
            XmlNode all = Child(Rdl.DocumentElement, "ReportParameters");
            foreach (XmlNode p in Children(all, "ReportParameter"))
            {
                ReportParameter rp = new ReportParameter();
                rp.Name = p.Attributes["Name"].Value;
                string type = Text(p, "DataType") ?? "String";
                rp.Type = (ParameterTypeEnum)Enum.Parse(typeof(ParameterTypeEnum), type, true);
                rp.Nullable = Text(p, "Nullable") == "true";
                rp.AllowBlank = Text(p, "AllowBlank") == "true";
                rp.MultiValue = Text(p, "MultiValue") == "true";
                rp.Prompt = Text(p, "Prompt");
                rp.PromptUser = rp.Prompt != null;
                rp.PromptUserSpecified = true;

                XmlNode valid = Child(p, "ValidValues"), dflt = Child(p, "DefaultValue");
                List<string> deps = new List<string>();
                foreach (XmlNode n in new[] { valid, dflt })
                    if (n != null)
                        foreach (Match m in _paramRef.Matches(n.InnerXml))
                            if (m.Groups[1].Value != rp.Name && current.ContainsKey(m.Groups[1].Value) && !deps.Contains(m.Groups[1].Value))
                                deps.Add(m.Groups[1].Value);
                rp.Dependencies = deps.Count > 0 ? deps.ToArray() : null;

                bool waiting = deps.Exists(d => current[d] == null);
                rp.ValidValuesQueryBased = Child(valid, "DataSetReference") != null;
                rp.DefaultValuesQueryBased = Child(dflt, "DataSetReference") != null;
                if (!waiting && Child(valid, "ParameterValues") != null)
                {
                    List<ValidValue> vv = new List<ValidValue>();
                    foreach (XmlNode pv in Children(Child(valid, "ParameterValues"), "ParameterValue"))
                    {
                        ValidValue v = new ValidValue();
                        v.Value = Evaluate(Text(pv, "Value"), current);
                        v.Label = Text(pv, "Label") == null ? v.Value : Evaluate(Text(pv, "Label"), current);
                        vv.Add(v);
                    }
                    rp.ValidValues = vv.ToArray();
                }
                if (!waiting && Child(dflt, "Values") != null)
                {
                    List<string> dv = new List<string>();
                    foreach (XmlNode v in Children(Child(dflt, "Values"), "Value"))
                        dv.Add(Evaluate(v.InnerText, current));
                    rp.DefaultValues = dv.ToArray();
                }

                string value;
                if (!given.TryGetValue(rp.Name, out value))
                    value = rp.DefaultValues != null && rp.DefaultValues.Length > 0 ? rp.DefaultValues[0] : null;
                ValidValue chosen = null;
                if (waiting)
                    rp.State = ParameterStateEnum.HasOutstandingDependencies;
                else if (rp.ValidValuesQueryBased || rp.DefaultValuesQueryBased)
                    rp.State = ParameterStateEnum.DynamicValuesUnavailable;
                else if (value == null && !rp.Nullable)
                    rp.State = ParameterStateEnum.MissingValidValue;
                else if (rp.ValidValues != null && (chosen = Array.Find(rp.ValidValues, v => v.Value == value)) == null)
                    rp.State = ParameterStateEnum.MissingValidValue;
                else if (value == "" && !rp.AllowBlank)
                    rp.State = ParameterStateEnum.MissingValidValue;
                else
                    rp.State = ParameterStateEnum.HasValidValue;
                if (rp.State != ParameterStateEnum.HasValidValue)
                    rp.ErrorMessage = "The parameter '" + rp.Name + "' is " + rp.State + ".";
                current[rp.Name] = rp.State == ParameterStateEnum.HasValidValue ? (chosen ?? new ValidValue { Value = value, Label = value }) : null;
                list.Add(rp);
            }
            return list.ToArray();
        }

        /// <summary>The values a render runs with: every parameter must have a valid one.</summary>
        internal ParameterValue[] Values(ParameterValue[] values)
        {
            List<ParameterValue> used = new List<ParameterValue>();
            foreach (ReportParameter p in Parameters(values))
            {
                if (p.State != ParameterStateEnum.HasValidValue)
                    throw ReportService.Fault(p.State == ParameterStateEnum.MissingValidValue && (values == null || !Array.Exists(values, v => v != null && v.Name == p.Name))
                        ? "rsReportParameterValueNotSet" : "rsInvalidReportParameter",
                        "This report requires a valid value for the report parameter '" + p.Name + "' (" + p.State + ").");
                string value = null;
                if (values != null) { ParameterValue g = Array.Find(values, v => v != null && v.Name == p.Name); if (g != null) value = g.Value; }
                if (value == null && p.DefaultValues != null && p.DefaultValues.Length > 0) value = p.DefaultValues[0];
                ParameterValue pv = new ParameterValue();
                pv.Name = p.Name;
                pv.Value = value;
                ValidValue vv = p.ValidValues == null ? null : Array.Find(p.ValidValues, v => v.Value == value);
                pv.Label = vv == null ? value : vv.Label;
                used.Add(pv);
            }
            return used.ToArray();
        }

        internal static Dictionary<string, ValidValue> Current(ParameterValue[] used)
        {
            Dictionary<string, ValidValue> current = new Dictionary<string, ValidValue>();
            foreach (ParameterValue p in used) current[p.Name] = new ValidValue { Value = p.Value, Label = p.Label };
            return current;
        }

        /// <summary>
        /// A value not starting with "=" is itself; an expression joins its terms: "text", a number,
        /// Parameters!Name.Value or .Label. Any other term (a field of a data set, which the stand-in
        /// does not run) gives nothing.
        /// </summary>
        internal static string Evaluate(string expr, Dictionary<string, ValidValue> current)
        {
            if (expr == null || !expr.StartsWith("=")) return expr;
            StringBuilder sb = new StringBuilder();
            foreach (Match t in Regex.Matches(expr.Substring(1), "\"((?:[^\"]|\"\")*)\"|[^&+\"]+"))
            {
                string term = t.Value.Trim();
                if (t.Groups[1].Success) { sb.Append(t.Groups[1].Value.Replace("\"\"", "\"")); continue; }
                Match p = Regex.Match(term, @"^Parameters!(\w+)\.(Value|Label)$");
                ValidValue v;
                if (p.Success && current.TryGetValue(p.Groups[1].Value, out v) && v != null)
                    sb.Append(p.Groups[2].Value == "Value" ? v.Value : v.Label);
                else if (Regex.IsMatch(term, @"^-?\d+(\.\d+)?$"))
                    sb.Append(term);
            }
            return sb.ToString();
        }
    }
}
