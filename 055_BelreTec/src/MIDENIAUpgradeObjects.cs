/*
 * Reads session XML and, for each SessionCalcMember element, shows a modal UpgradeCalcMember
 * dialog seeded with that member's MDX and dimension. It then writes the dialog's new MDX back
 * into the element. When no Hierarchy element follows the dimension node, it inserts one holding
 * the chosen hierarchy and re-prefixes the unique name with it. The whole edited document is
 * returned as a string.
 */
using System.Collections.Generic;
using System.Xml;
using IAEngine.IAUserSession;
using System.Windows.Forms;

namespace BelreTec
{
    public class MIDENIAUpgradeObjects
    {
        public static string UpgradeObjects(string Title, IASession aSession, string xmlSessionData)
        {
            UpgradeCalcMember myForm;
            XmlDocument aDoc = new XmlDocument();

            aDoc.LoadXml(xmlSessionData);

            XmlNodeList theCalcMembers = aDoc.GetElementsByTagName("SessionCalcMember");

            XmlNode aNode = null;
            XmlNode hierarchyNode = null;
            XmlNode newHierarchyNode = null;

            for (int i = 0; i < theCalcMembers.Count; i++)
            {
                //Get the mdx for the current Calc
                aNode = theCalcMembers.Item(i).FirstChild;
                // The layout of each member's first child is fixed by position: name at 0, caption
                // at 1, unique name at 2, MDX at 4, dimension at 6 and optionally Hierarchy at 7.
                // A missing node or attribute ends in a NullReferenceException.
                string Name = aNode.ChildNodes[0].Attributes.GetNamedItem("name").Value;
                string Caption = aNode.ChildNodes[1].Attributes.GetNamedItem("caption").Value;
                string UniqueName = aNode.ChildNodes[2].Attributes.GetNamedItem("uniquename").Value;
                string mdxText = aNode.ChildNodes[4].Attributes.GetNamedItem("value").Value;

                hierarchyNode = aNode.ChildNodes[6];
                string aDimName = hierarchyNode.Attributes.GetNamedItem("value").Value;

                myForm = new UpgradeCalcMember();
                myForm.Text = "Report- " + Title + " - " + Caption;
                myForm.Connect(aSession, aDimName, mdxText);
                // ShowDialog blocks until the user closes the dialog, so newMDX and TheHierarchy
                // are read only after that.
                myForm.ShowDialog();

                // Set the converted value:
                aNode.ChildNodes[4].Attributes.GetNamedItem("value").Value = myForm.newMDX;

                // insert new hierarchy node
                newHierarchyNode = aNode.ChildNodes[7];

                // The new element is inserted directly after the dimension node and becomes child
                // 7. Running this again therefore finds a Hierarchy there and skips this branch.
                if (newHierarchyNode.Name != "Hierarchy")
                {
                    newHierarchyNode = aDoc.CreateElement("Hierarchy");

                    XmlAttribute valueAttrib = aDoc.CreateAttribute("value");
                    valueAttrib.Value = myForm.TheHierarchy;

                    newHierarchyNode.Attributes.Append(valueAttrib);

                    aNode.InsertAfter(newHierarchyNode, hierarchyNode);

                    // Only the dimension name's length is used. For example, "[Time].[Calc]" with
                    // dimension "[Time]" leaves ".[Calc]", and a hierarchy "[Time].[Cal]" gives
                    // "[Time].[Cal].[Calc]".
                    UniqueName = UniqueName.Remove(0, aDimName.Length);
                    UniqueName = myForm.TheHierarchy + UniqueName;
                    aNode.ChildNodes[2].Attributes.GetNamedItem("uniquename").Value = UniqueName;

                    myForm.Close();
                    myForm.Dispose();
                    myForm = null;
                }
            }

            // The document is returned even when it holds no calculated members, unchanged apart
            // from serialization.
            return aDoc.OuterXml;
        }
    }
}
