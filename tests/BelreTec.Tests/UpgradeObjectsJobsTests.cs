using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using IADimensionTree.Tests;
using Xunit;

namespace BelreTec.Tests
{
    public class UpgradeObjectsJobsTests : IDisposable
    {
        readonly ControlHost h = new ControlHost();

        public void Dispose()
        {
            h.Dispose();
        }

        // A calculated member as sessions saved it before members named their hierarchy (IACalcMember._xmlsave
        // without the Hierarchy line).
        static string Saved(string name, string dim, string mdx)
        {
            return "<SessionCalcMember><CalcMember><ID name=\"" + name + "\"/><ID caption=\"" + name + "\"/><ID uniquename=\"" + dim + ".[" + name + "]\"/>"
                + "<ID desc=\"\"/><Expression value=\"" + mdx + "\"/><Parent name=\"\"/><Dimension value=\"" + dim + "\"/><ID PID=\"\"/>"
                + "<SOLVEORDER value=\"0\"/><Format value=\"\"/><Visible bool=\"True\"/><Scope value_asint=\"1\"/></CalcMember></SessionCalcMember>";
        }

        // Each member's dialog shows its expression in the editor over the cube and its dimension's hierarchies;
        // the first is edited and taken with OK, the second cancelled: both get a hierarchy, only the first a new expression.
        [Fact]
        public void UpgradeObjectsAsksForEachMembersHierarchyAndExpression()
        {
            List<string> shown = new List<string>();
            Func<Form, string> seen = f => f.Text + " | " + string.Join(",", ControlHost.Find<ComboBox>(f).Items.Cast<string>()) + " | "
                + ControlHost.Find<RichTextBox>(f).Text + " | " + string.Join(",", ControlHost.Find<TreeView>(f).Nodes[0].Nodes.Cast<TreeNode>().Select(n => n.Text));
            ControlHost.OnDialog<UpgradeCalcMember>(f =>
            {
                shown.Add(seen(f));
                ControlHost.Find<RichTextBox>(f).Text = "[Product].[Bikes].[Road] / [Product].[All Product]";
                ControlHost.Click(f, "OK");
                ControlHost.OnDialog<UpgradeCalcMember>(g => { shown.Add(seen(g)); ControlHost.Click(g, "Cancel"); });
            });

            string xml = MIDENIAUpgradeObjects.UpgradeObjects("Review", h.Session, "<Session>"
                + Saved("Road share", "[Product]", "[Product].[Bikes].[Road] / [Product].[Bikes]") + Saved("Growth", "[Year]", "[Year].[2024] - [Year].[2023]") + "</Session>");

            Assert.Empty(ControlHost.Messages);
            Assert.Equal(new[] {
                "Report- Review - Road share | [Product] | [Product].[Bikes].[Road] / [Product].[Bikes] | Measures,Product,Year",
                "Report- Review - Growth | [Year] | [Year].[2024] - [Year].[2023] | Measures,Product,Year" }, shown);
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(xml);
            Assert.Equal(new[] {
                "[Product].[Road share] [Product].[Bikes].[Road] / [Product].[All Product] [Product] [Product]",
                "[Year].[Growth] [Year].[2024] - [Year].[2023] [Year] [Year]" },
                doc.GetElementsByTagName("CalcMember").Cast<XmlNode>().Select(m => string.Join(" ", m.ChildNodes[2].Attributes["uniquename"].Value,
                    m.ChildNodes[4].Attributes["value"].Value, m.ChildNodes[6].Attributes["value"].Value, m["Hierarchy"].Attributes["value"].Value)));
        }
    }
}
